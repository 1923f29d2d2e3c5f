' Data-entry form for a single BazaKartProm record, run in one of two modes set by the wPodTip
' argument, "U" or "F", which change the fields shown, the field that gets focus and where the
' amount is stored. Each field's Validated handler writes its value into MojKartProm, and the
' DodeliOdObj handler copies the object's values back into the fields. In "U" mode an empty
' document number gets the next number proposed, and a typed number is looked up in a pick list
' that fills in date and user. DrugoProveriAkc re-checks the mode, the date and the required
' client code before a record is accepted.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Public Class MaskKartProm
    Inherits MaskOpst
    ''' <summary>
    ''' Read once when the form is built and trimmed; DrugoProveriAkc compares it with "D".
    ''' </summary>
    Private bProvKom_KartPromSka As String = TekParam.ZemiStr("ProvKom_KartPromSka").Trim
    ''' <summary>
    ''' Written into the payment-method field and passed to the pick list whenever the object's
    ''' FraUpl is "U".
    ''' </summary>
    Private bUplSifraNac As String = "99"
    Private WithEvents MojKartProm As BazaKartProm
    Private bPodTip As String = ""
    Private bPromKom As String = ""
    ''' <summary>
    ''' Not trimmed, unlike bProvKom_KartPromSka; an empty value brings back the Oe field in "U"
    ''' mode.
    ''' </summary>
    Private bDefOrgKartProm As String = TekParam.ZemiStr("DefOrgKartProm")

    Public Sub New(ByVal LokObj As BazaKartProm, ByVal AktMoznost As String _
            , ByVal wPodTip As String, ByVal wPromKom As String)
        MyBase.New(LokObj, True, AktMoznost)
        'This call is required by the Windows Form Designer.


        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        bPodTip = wPodTip
        bPromKom = wPromKom
        ' Assigning the WithEvents field after InitializeComponent is what connects the
        ' DodeliOdObj and SmenetBroj handlers to this object.
        MojKartProm = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-nalozi", 350, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        ' ********** Poddetali
        NovGroup(grboxOsn)
        ' ********** Oddel
        If bDefOrgKartProm = "" OrElse bPodTip = "F" Then
            DodPoleOpis("p-OE", 6, lblSifOe, txtSifraOe, lblImeOe, 30) '30 so proverka
        End If
        ' The order of the DodPole calls sets the field order: "U" starts with number and date,
        ' other modes start with the user.
        If bPodTip = "U" Then
            DodPole("m-brdok", 6, lblBrojSka, txtBrojSka)
            DodPole("m-datdok", 10, lblDatSka, txtDatumSka)
            If TekParam.NorrelorKomintZaKart = "D" Then
                DodPoleOpis("komint-filt", 6, lblFiltKomint, txtFiltKomint, lblFiltImeKomint, 20)
            End If
            DodPoleOpis("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblSifKor, txtSifraKor, lblImeKor, 30) '30 so proverka
        Else
            DodPoleOpis("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblSifKor, txtSifraKor, lblImeKor, 30) '30 so proverka
            DodPole("m-datdok", 10, lblDatSka, txtDatumSka)
            If bPodTip = "F" Then
                DodPole("nacin-plak", 4, lblSifNac, txtSifraNac)
            End If
            DodPole("m-brdok", 6, lblBrojSka, txtBrojSka)
        End If
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 20)
        DodPole("m-iznos", 7, lblIznos, txtIznos)
        ZavrsiGroup(624)
        ' txtKomint and txtIznos are the only added fields left without DelOdKluc.
        Me.txtSifraOe.DelOdKluc = True
        Me.txtSifraKor.DelOdKluc = True
        Me.txtDatumSka.DelOdKluc = True
        Me.txtSifraNac.DelOdKluc = True
        Me.txtBrojSka.DelOdKluc = True
        Me.txtFiltKomint.DelOdKluc = True

    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Sub DrugoLoad()   'bira datum pri vnesuvanje na fakturi
        If bPodTip = "U" Then
            txtSifraOe.Text = bDefOrgKartProm
            ' Calling the handler directly pushes Oe, Sifra_Mark, FraUpl and, in "U" mode, the
            ' "99" payment method into the object without waiting for a focus change.
            txtSifraOe_Validated(Nothing, Nothing)
        End If

        txtDatumSka.Value = Date.Today


        DefKontrola()

        If bPodTip = "U" Then
            txtSifraKor.SpecFiltPrasaj = False
            SledenBrojPredlozi()
        End If
        If bPromKom = "D" Then
            txtIznos.Enabled = False
            MojKartProm.PromenuvamSamoKomint = "D"
        End If
        ' With this parameter on, "U" mode shows the filter field and takes the client field out
        ' of the tab order.
        If TekParam.NorrelorKomintZaKart = "D" Then
            If bPodTip = "U" Then
                txtKomint.TabStop = False
            End If
        End If

    End Sub
    Protected Overrides Sub OdPocetok()
        ' The object is reset first, then DodeliOdObj reloads the cleared values into the fields
        ' before the default Oe is applied again.
        MojKartProm.Odnovo()
        lblImeOe.Text = ""
        lblImeKor.Text = ""
        MojKartProm_DodeliOdObj()
        If bPodTip = "U" Then
            txtSifraOe.Text = bDefOrgKartProm
            txtSifraOe_Validated(Nothing, Nothing)
        End If
        MojKartProm.FraUpl = bPodTip
        DefKontrola()

        If bPodTip = "U" Then
            SledenBrojPredlozi()
        End If

    End Sub
    Private Sub DefKontrola()
        ' Any exception from moving focus is swallowed, so a focus failure never stops loading or
        ' resetting.
        Try
            If bDefOrgKartProm = "" OrElse bPodTip = "F" Then
                Me.ActiveControl = txtSifraOe
            Else
                Me.ActiveControl = txtBrojSka
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub MojKartProm_DodeliOdObj() Handles MojKartProm.DodeliOdObj
        With MojKartProm

            If .SostObj = SostDataObj.Nedefiniran OrElse _
                    .SostObj = SostDataObj.DefiniranNov Then
                .FraUpl = bPodTip
            End If
            txtSifraOe.Text = Convert.ToString(.Sifra_Oe)

            txtSifraKor.Text = Convert.ToString(.Sifra_Kor)
            txtKomint.Text = Convert.ToString(.Sifra_Kup)
            lblImeKomint.Text = ""

            ' For a record that is not loaded from the database the form's date goes into the
            ' object, so the date in use is kept after OdPocetok starts a new record.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                txtDatumSka.Value = .Datum_Ska
            Else 'smena od User
                .Datum_Ska = txtDatumSka.Value
            End If

            txtSifraNac.Text = .Sifra_Nac

            txtBrojSka.Text = .Broj_Ska
            ' The single amount field maps to Pobaruva for "U" and to Dolzi otherwise;
            ' txtIznos_Validated uses the same split when writing back.
            If .FraUpl = "U" Then
                txtIznos.Text = .Pobaruva.ToString
            Else
                txtIznos.Text = .Dolzi.ToString
            End If
        End With
    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        With MojKartProm
            ' FraUpl is set from bPodTip only while the object is undefined or new, so a loaded
            ' record of the other kind is rejected here.
            If .FraUpl <> bPodTip Then
                MsgBox("(Interna greska) Smetka ili Uplata ?")
                Return False

            End If
            ' Repeats the check in txtDatumSka_Validated, since the date can also be set by code
            ' without that event firing.
            If bPodTip = "U" AndAlso Zemi.MozePromDatUplKor = "N" AndAlso txtDatumSka.Value <> Date.Today Then
                Msg.Por("NeMozeStDat")
                Return False
            End If
            If bPodTip = "F" AndAlso bProvKom_KartPromSka = "D" AndAlso MojKartProm.Sifra_Kup = "" Then
                Msg.Por("VnKomint")
                Return False
            End If
        End With
        Return True
    End Function
    Private Sub txtBrojSka_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojSka.Enter
        SledenBrojPredlozi()
    End Sub
    Private Sub SledenBrojPredlozi()
        ' A proposal replaces only a value below 1, for example 0, so a number the user typed is
        ' kept when focus comes back.
        If Konv.TxtVoInt(txtBrojSka.Text) < 1 Then
            txtBrojSka.Text = MojKartProm.SledenBroj(cn)
        End If
    End Sub
    Private Sub txtBroj_Ska_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojSka.Validated
        MojKartProm.Broj_Ska = txtBrojSka.Text
        If bPodTip = "U" Then
            UplatiOdmaPodigni()
        End If

    End Sub
    Private Sub txtSifraOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOe.Validated
        With MojKartProm
            .Sifra_Oe = txtSifraOe.Text
            ' Sifra_Mark takes the same text as Sifra_Oe; PecatiTekObjekt later converts both to
            ' integers.
            .Sifra_Mark = txtSifraOe.Text
            If .SostObj = SostDataObj.Nedefiniran OrElse _
                    .SostObj = SostDataObj.DefiniranNov Then
                .FraUpl = bPodTip
            End If
            If .FraUpl = "U" Then
                txtSifraNac.Text = bUplSifraNac
                txtSifraNac_Validated(Nothing, Nothing)
            End If
        End With
    End Sub
    Private Sub txtSifraKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKor.Validated
        MojKartProm.Sifra_Kor = txtSifraKor.Text

        ' The client code is copied from the user's card only while the client field is still
        ' empty, so a client entered by hand is never overwritten.
        If txtKomint.Text = "" AndAlso txtSifraKor.Text <> "" Then
            Dim wKK As New BazaKartKor
            Dim grsl As Greski
            If wKK.Podigni("1", txtSifraKor.Text, PodigniOpcii.Postoecki, grsl) Then
                txtKomint.Text = wKK.Sifra_Kup
                MojKartProm.Sifra_Kup = wKK.Sifra_Kup
            End If
        End If

    End Sub
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        MojKartProm.Sifra_Kup = txtKomint.Text
    End Sub
    Private Sub txtDatumSka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumSka.Validated
        ' Without permission, a date other than today in "U" mode is reset to today before it
        ' reaches the object.
        If bPodTip = "U" AndAlso Zemi.MozePromDatUplKor = "N" AndAlso txtDatumSka.Value <> Date.Today Then
            Msg.Por("NeMozeStDat")
            txtDatumSka.Value = Date.Today
        End If
        MojKartProm.Datum_Ska = txtDatumSka.Value

    End Sub
    Private Sub txtSifraNac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraNac.Validated
        MojKartProm.Sifra_Nac = txtSifraNac.Text
    End Sub
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        If MojKartProm.FraUpl = "U" Then
            MojKartProm.Pobaruva = Konv.TxtVoDec(txtIznos.Text)
        Else
            MojKartProm.Dolzi = Konv.TxtVoDec(txtIznos.Text)
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim wVrati As String() = New String(15) {"a-vnes_kor", "a-tipkartkor", " ", "a-nivocenikartkor", "a-cenkartkor", _
            " ", "a-pregl_kor", "", "a-dnizv_kor", "a-spec_kor", "a-kart_kor", "a-kart_kontr_pregl", _
            " ", "a-kartprom", "a-kartupl", "a-grpuplkor"}
        Return wVrati
    End Function
    Private Sub txtKomint_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Enter
        ' Unlike txtSifraKor_Validated this only fills the text box; the object gets the value
        ' when txtKomint_Validated runs.
        If txtKomint.Text = "" AndAlso txtSifraKor.Text <> "" Then
            Dim wKK As New BazaKartKor
            Dim grsl As Greski
            If wKK.Podigni("1", txtSifraKor.Text, PodigniOpcii.Postoecki, grsl) Then
                txtKomint.Text = wKK.Sifra_Kup
            End If
        End If
    End Sub

    Private Sub txtFiltKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFiltKomint.Validated
        ' The trimmed filter goes to the user field, which uses it when the user is chosen.
        txtSifraKor.SifKupKartFilt = txtFiltKomint.Text.Trim()

    End Sub

    Private Sub UplatiOdmaPodigni()
        Dim wLink As String = txtBrojSka.Text.Trim
        If wLink = "" Then Exit Sub
        ' Using disposes the pick-list form on every way out, including the early Exit Sub lines
        ' below.
        Using frmPickKP As New PickListKartProm

        frmPickKP.SrediGrid(200, 100, 800, 400, bDefOrgKartProm, bDefOrgKartProm, bUplSifraNac, "U", txtBrojSka.Text)
        If frmPickKP.BrojNaRediciVoGrid = 0 Then Exit Sub
        Dim wSifraKor As String, wImeKor As String, wDatum As Date
        ' With exactly one matching row its values are taken without showing the list; with more
        ' rows the user picks one in the dialog.
        If frmPickKP.BrojNaRediciVoGrid = 1 Then
            wSifraKor = frmPickKP.OdbrSifraKor_Prv
            wImeKor = frmPickKP.OdbrImeKor_Prv
            wDatum = frmPickKP.OdbrDatum_Prv
        Else
            frmPickKP.ShowDialog()
            wSifraKor = frmPickKP.OdbrSifraKor
            wImeKor = frmPickKP.OdbrImeKor
            wDatum = frmPickKP.OdbrDatum
        End If
        With MojKartProm
            .Datum_Ska = wDatum
            .Sifra_Kor = wSifraKor
            txtDatumSka.Value = wDatum
            txtSifraKor.Text = wSifraKor
            lblImeKor.Text = wImeKor
            ' Only a record already loaded from the database gets
            ' PostaviCepnatKogaVekeMoras(True), and focus then moves to the client field.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                .PostaviCepnatKogaVekeMoras(True)
                Me.ActiveControl = txtKomint
            End If
        End With
        End Using

        Exit Sub


    End Sub

    Private Sub MojKartProm_SmenetBroj() Handles MojKartProm.SmenetBroj
        ' Keeps the number field in step when the object changes its number itself.
        txtBrojSka.Text = MojKartProm.Broj_Ska
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
        Dim koliku As Integer = 1
        If koliku Then
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", koliku) Then
                ' Lets pending window messages run, so the form repaints before the print call
                ' starts.
                System.Windows.Forms.Application.DoEvents()
                ' Mark, Oe, payment method and number are converted to integers for the print
                ' call; user code and date are passed unchanged.
                IzvFin.PecUplKart("P", Konv.ObjVoInt(MojKartProm.Sifra_Mark), Konv.ObjVoInt(MojKartProm.Sifra_Oe), MojKartProm.Sifra_Kor, Konv.ObjVoInt(MojKartProm.Sifra_Nac), MojKartProm.Datum_Ska, Konv.ObjVoInt(MojKartProm.Broj_Ska), MojKartProm.FraUpl, koliku)
            End If
        End If
    End Sub

End Class
