' Edits one financial document record through a data-entry form built on MaskOpst. NacrtajEkran
' lays out a single group of fields, and each field's Validated handler copies its value into the
' shared BazaFinDok object MojFinDok. The DodeliOdObj event handler copies the object back into
' the fields. OdPocetok resets the object and repaints from it when unit, document type and
' document number are all filled. A record already loaded from the database can be cancelled after
' a confirmation prompt, or by its Odnadvor marker.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class MaskSkrFinDok
    Inherits MaskOpst

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblSifOE As New System.Windows.Forms.Label
    Dim lblImeOrg As New System.Windows.Forms.Label
    Dim lblSifDok As New System.Windows.Forms.Label
    Dim lblImeDok As New System.Windows.Forms.Label
    Dim lblBrDok As New System.Windows.Forms.Label
    Dim lblDatDok As New System.Windows.Forms.Label
    Dim lblIznos As New System.Windows.Forms.Label
    Dim lblImeKom As New System.Windows.Forms.Label
    Dim lblImeKto As New System.Windows.Forms.Label
    Dim lblOpis As New System.Windows.Forms.Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents MojFinDok As BazaFinDok

    Dim grboxOsn As New GroupBox
    Dim sPoraka As String = ""
    ''' <summary>
    ''' Sign factor, 1 or -1, taken from the type's bTDPlusMinus when the type code validates, and
    ''' reset to 1 in OdPocetok.
    ''' </summary>
    Dim iZnak As Integer = 1
    ''' <summary>
    ''' Order number captured from the object when the type code validates; DodeliOdObj shows it
    ''' whenever the object's own Broj_Nal is 0.
    ''' </summary>
    Dim iBrNal As Integer
    Dim MojStavkiZatv() As FinZatv
    Public Sub New(ByVal LokObj As BazaFinDok, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        '---------
        InitializeComponent()
        '---------
        MojFinDok = LokObj

    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-findok", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        DodPole("m-datdok", 10, lblDatDok, txtDatDok)
        DodPole("m-iznos", 7, lblIznos, txtIznos)
        DodPole("m-opis", 30, lblOpis, txtOpis)
        ZavrsiGroup(24 * 25)
        ' Set only on the same three fields that OdPocetok requires to be filled before it
        ' repaints from the object.
        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE
    End Sub


    Protected Overrides Sub OdPocetok()
        MojFinDok.Odnovo()
        ' The current label captions are passed back so the names already shown stay; the handler
        ' ignores ImeOrg and the last two arguments.
        If txtSifOE.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then
            MojFinDok_DodeliOdObj(lblImeOrg.Text, lblImeDok.Text, lblImeKom.Text, lblImeKto.Text, "", "")
        End If
        If txtSifOE.Visible And txtSifOE.Enabled Then
            Me.ActiveControl = txtSifOE
        End If
        iZnak = 1
    End Sub

    Private Sub MojFinDok_DodeliOdObj(ByVal ImeOrg As String, ByVal ImeDok As String, ByVal ImeKom As String, ByVal ImeKto As String, ByVal ImeVal As String, ByVal ImePat As String) Handles MojFinDok.DodeliOdObj
        With MojFinDok
            txtSifOE.Text = .Sifra_OE
            txtSifDok.Text = .Sifra_Dok
            txtBrDok.Text = .Broj_dok
            txtOpis.Text = .Opis
            ' A zero order number on the object falls back to iBrNal, the value captured when the
            ' type code was last validated.
            If .Broj_Nal = 0 Then
                txtBrNal.Text = iBrNal
            Else
                txtBrNal.Text = .Broj_Nal
            End If
            Dim decDolzi, decPobaruva As Decimal
            txtDatDok.Value = .Datum_Dok
            decDolzi = .Dolzi
            decPobaruva = .Pobaruva
            ' Shows Dolzi when it is nonzero, else Pobaruva; e.g. Dolzi 0 and Pobaruva 250.00
            ' displays 250.00. Editing the field writes back through Iznos, not through either
            ' side directly.
            If decDolzi <> 0 Then
                txtIznos.Text = CStr(decDolzi)
            Else
                txtIznos.Text = CStr(decPobaruva)
            End If
            ' For a newly defined object the account, partner code and order number are filled
            ' here; this comes after txtBrNal is set above, so Broj_Nal takes the displayed
            ' fallback.
            If .SostObj = SostDataObj.DefiniranNov Then
                .Kto = BazaTipDok.PrvoKonto(.Sifra_Dok)
                .Sifra_Kup = "000001"
                .Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
            End If
            lblImeDok.Text = ImeDok
            lblImeKom.Text = ImeKom
            lblImeKto.Text = ImeKto

        End With
        If MojFinDok.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.IzmFinPredupredi Then
                If Not DaliDaProdolziSoIzm() Then
                    Ponisti_Akc(True)
                End If
            End If
            If MojFinDok.Odnadvor = "F" Then
                Msg.Por("fin-doagaodglk", MojFinDok.Sifra_Nal & "/" & MojFinDok.Broj_Nal)
                Ponisti_Akc(True)
            ElseIf MojFinDok.Odnadvor = "I" Then
                Msg.Por("fin-doagaoddevfra")
                Ponisti_Akc(True)
            ElseIf MojFinDok.Odnadvor = "D" Then
                Msg.Por("fin-doagaoddevkalk")
                Ponisti_Akc(True)
            End If
        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return True
    End Function

    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        ' Only an empty field is filled, so a number typed or loaded earlier is kept; a positive
        ' SledenBrFinDokDo selects the bounded query in DajSledenBroj.
        If txtBrDok.Text = "" Then
            If TekParam.SledenBrFinDokDo > 0 Then
                txtBrDok.Text = DajSledenBroj()
            Else
                txtBrDok.Text = MojFinDok.SledenBroj()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the highest Broj_Dok below SledenBrFinDokDo for the current unit and type, plus one;
    ''' e.g. existing numbers 5 and 12 with a limit of 10 give 6. It returns an empty string when
    ''' the unit or type is blank. It uses the shared connection cn, which must already be open.
    ''' </summary>
    Private Function DajSledenBroj() As String
        If txtSifOE.Text = "" Or txtSifDok.Text = "" Then Return ""
        Dim MyReader As SqlDataReader
        Dim MyCommand As New SqlCommand
        Dim iBroj As Integer = 0

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Broj_Dok) FROM AnFinDok WHERE Sifra_OE = @SifraOE AND Sifra_Dok = @SifraDok AND Broj_Dok < @BrojDo"
            .Parameters.AddWithValue("@SifraOE", Konv.TxtVoInt(txtSifOE.Text))
            .Parameters.AddWithValue("@SifraDok", Konv.TxtVoInt(txtSifDok.Text))
            .Parameters.AddWithValue("@BrojDo", TekParam.SledenBrFinDokDo)
            MyReader = .ExecuteReader
        End With

        If MyReader.Read Then
            If Not MyReader(0) Is DBNull.Value Then
                iBroj = CType(MyReader(0), Integer) + 1
            End If
        End If
        MyReader.Close()
        ' A NULL MAX (no matching documents) leaves iBroj at 0, which becomes 1.
        If iBroj = 0 Then iBroj = 1
        Return iBroj.ToString

    End Function

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojFinDok.Broj_dok = txtBrDok.Text
    End Sub
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojFinDok.Datum_Dok = txtDatDok.Value
    End Sub
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        MojFinDok.Iznos = Konv.TxtVoDec(txtIznos.Text)
    End Sub
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        ' Any type code other than 450 is replaced by 450 and its name label cleared, so this form
        ' works only with that type.
        If txtSifDok.Text <> "450" Then
            txtSifDok.Text = "450"
            lblImeDok.Text = ""
        End If

        MojFinDok.Sifra_Dok = txtSifDok.Text


        ' The type flags are read after Sifra_Dok is assigned. When bTDDaliMater is D, the code is
        ' rejected with a message and cleared in both the field and the object. Otherwise the
        ' sign, document number and order number are taken from the object.
        If MojFinDok.bTDDaliMater <> "D" Then
            If MojFinDok.bTDPlusMinus = "-" Then iZnak = -1 Else iZnak = 1
            txtBrDok.Text = MojFinDok.Broj_dok
            iBrNal = MojFinDok.Broj_Nal
        Else
            MsgBox(resTek.GetStrRob("nematerdok"))
            txtSifDok.Text = ""
            MojFinDok.Sifra_Dok = ""
        End If

    End Sub

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojFinDok.Sifra_OE = txtSifOE.Text
    End Sub
    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        ' Pre-fills an empty type code with the same value that the Validated handler enforces.
        If txtSifDok.Text = "" Then
            txtSifDok.Text = "450"
        End If

    End Sub
    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojFinDok.Opis = txtOpis.Text
    End Sub

End Class
