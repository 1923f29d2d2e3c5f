' Data-entry form for one credit transaction, built on the shared MaskOpst form. The screen is
' laid out in NacrtajEkran, and the DodeliOdObj handler copies the object's properties into the
' boxes. Each box's Validated handler writes its value back to the object, so the object is
' current by the time DrugoProveriAkc checks it before acceptance. OdPocetok resets the object and
' repaints the screen from it.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Public Class MaskKreditTrans
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event runs the handler that refills the
    ''' boxes.
    ''' </summary>
    Private WithEvents MojaKreditTrans As BazaKreditTrans

    Private GreskaProv As New ErrorProvider
    Private lblSifOrg As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' The org-unit code box receives the name label and the form's shared error provider.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblBrKredit As New Label
    Private WithEvents txtBrKredit As New NumTextBox
    Private lblRbrTrans As New Label
    Private WithEvents txtRbrTrans As New NumTextBox
    Private lblDolzi As New Label
    Private WithEvents txtDolzi As New NumTextBox
    Private lblPobaruva As New Label
    Private WithEvents txtPobaruva As New NumTextBox
    Private lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox
    Private lblDosp As New Label
    Private WithEvents txtDatDosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    ''' <summary>
    ''' Read once when the form is created and applied only to objects in the DefiniranNov state.
    ''' </summary>
    Private KreditDefKurs As Decimal = TekParam.ZemiDec("kredit_def_kurs")
    Private grboxOsn As New GroupBox


    ''' <summary>
    ''' The base form receives the same object. The typed copy kept here lets the handlers reach the
    ''' credit-specific properties.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKreditTrans, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        MojaKreditTrans = LokObj
    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()

        ' The error provider shows its icons relative to this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        ' Org unit, credit number and transaction number make up the first group. All three are
        ' flagged DelOdKluc at the end of this method.
        DodPoleOpis("p-OE", 4, lblSifOrg, txtOrgEd, lblImeOrgEd, 30)
        DodPole("m-brkredit", 7, lblBrKredit, txtBrKredit)
        DodPole("broj", 4, lblRbrTrans, txtRbrTrans)
        ZavrsiGroup(624)

        NovBezGroup()
        DodPoleMe("zadolz-rata", 10, lblDolzi, txtDolzi)
        DodPoleMe("p-upl", 10, lblPobaruva, txtPobaruva)
        NadoluTek(1)
        DodPoleMe("m-kurs", 6, lblKurs, txtKurs)
        DodPoleMe("m-datdosp", 8, lblDosp, txtDatDosp)

        ZavrsiNovBezGroup()

        txtOrgEd.DelOdKluc = True
        txtBrKredit.DelOdKluc = True
        txtRbrTrans.DelOdKluc = True

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Sub OdPocetok()
        ' After Odnovo the refresh handler is called directly so the boxes show the reset object.
        ' Focus moves back to the org-unit box only if it is visible and enabled.
        MojaKreditTrans.Odnovo()
        MojaKreditTrans_DodeliOdObj()
        If txtOrgEd.Visible And txtOrgEd.Enabled Then
            Me.ActiveControl = txtOrgEd
        End If
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    ''' <summary>
    ''' Broj_kredit goes through an Integer and ToString, while the other values go through
    ''' Konv.ObjVoStr.
    ''' </summary>
    Private Sub MojaKreditTrans_DodeliOdObj() Handles MojaKreditTrans.DodeliOdObj
        Dim d1 As Decimal
        Dim BrKr As Integer

        With MojaKreditTrans

            txtOrgEd.Text = .Sifra_OE
            BrKr = .Broj_kredit
            txtBrKredit.Text = BrKr.ToString

            txtRbrTrans.Text = Konv.ObjVoStr(.Rbr_KreditTrans)
            txtDolzi.Text = Konv.ObjVoStr(.Dolzi)
            txtPobaruva.Text = Konv.ObjVoStr(.Pobaruva)
            txtKurs.Text = Konv.ObjVoStr(.Kurs)

            ' A new object always gets the default rate, replacing the value written just above.
            ' The format keeps every significant decimal and drops trailing zeros: 61.537 shows as
            ' "61.537" and 1 shows as "1", so validating txtKurs stores the same rate.
            If .SostObj = SostDataObj.DefiniranNov Then
                .Kurs = Me.KreditDefKurs
                d1 = .Kurs
                txtKurs.Text = d1.ToString("0.############################")
            End If
            txtDatDosp.Value = .Datum_Dosp
        End With

    End Sub
    ''' <summary>
    ''' These flags control the base form's buttons: navigation and overview buttons are off, and
    ''' preview navigation is on.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        Return True
    End Function
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bVnesVal As Boolean = True

        With MojaKreditTrans

            ' Exactly one of debit and payment must be non-zero. For example, Dolzi 100 with
            ' Pobaruva 0 passes, but both 50 or both 0 show the message and reject. The check
            ' reads the object, so it relies on the Validated handlers having stored the typed
            ' values.
            If (.Dolzi <> 0 AndAlso .Pobaruva <> 0) OrElse (.Dolzi = 0 AndAlso .Pobaruva = 0) Then
                Msg.Kazi("ili-rata-ili-uplata")
                Return False
            End If

        End With
        Return bVnesVal
    End Function
    ''' <summary>
    ''' Each Validated handler copies its box back into the object.
    ''' </summary>
    Private Sub txtBrKredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKredit.Validated
        MojaKreditTrans.Broj_kredit = Konv.ObjVoInt(txtBrKredit.Text)

    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojaKreditTrans.Sifra_OE = txtOrgEd.Text

    End Sub
    Private Sub txtRbrTrans_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbrTrans.Validated
        MojaKreditTrans.Rbr_KreditTrans = Konv.ObjVoInt(txtRbrTrans.Text)

    End Sub
    Private Sub txtRbrTrans_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbrTrans.Enter
        ' On every entry the box is overwritten with SledenBroj for the current org unit and
        ' credit number. Those two must therefore be validated first, and anything typed here
        ' earlier is replaced.
        txtRbrTrans.Text = Konv.ObjVoStr(BazaKreditTrans.SledenBroj(MojaKreditTrans.Sifra_OE, MojaKreditTrans.Broj_kredit, cn))
    End Sub
    Private Sub txtDolzi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolzi.Validated
        MojaKreditTrans.Dolzi = Konv.ObjVoDec(txtDolzi.Text)
    End Sub
    Private Sub txtPobaruva_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPobaruva.Validated
        MojaKreditTrans.Pobaruva = Konv.ObjVoDec(txtPobaruva.Text)
    End Sub
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        ' A typed rate replaces the default set for a new object.
        MojaKreditTrans.Kurs = Konv.ObjVoDec(txtKurs.Text)
    End Sub
    Private Sub txtDatDosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDosp.Validated
        MojaKreditTrans.Datum_Dosp = txtDatDosp.Value
    End Sub
End Class
