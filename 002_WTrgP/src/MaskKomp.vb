' Edits a BazaKomp object through a form built on MaskOpst. NacrtajEkran lays out two group boxes
' of fields. DrugoLoad then creates the MaskKompStavki item grid, which the navigation, entry,
' saving and proposal code all use, so it must exist before any of them runs. Each field's
' Validated handler copies its value into MojKomp, and the DodeliOdObj event copies the object
' back into the fields. The cmdRaspr button clears the items, runs sp_KartIOS_Komint once with the
' "K" side and once with the "D" side, feeds each result to MatStavki, and then calls
' PredloziKomp. Saving passes through DrugoProveriAkc, which needs MatStavki.ProvSaldo to succeed.
Partial Public Class MaskKomp
    Inherits MaskOpst

    ''' <summary>
    ''' A single error provider is shared by the code boxes below. NacrtajEkran binds it to this
    ''' form as its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Friend WithEvents MojKomp As BazaKomp

    ''' <summary>
    ''' This is Nothing until DrugoLoad runs. MozePreviewNavig, Pole_Enter, OdPocetok and the
    ''' DodeliOdObj handler all dereference it.
    ''' </summary>
    Private MatStavki As MaskKompStavki
    Private Const SirinaForma As Integer = 860
    Private Const VisinaForma As Integer = 610

    Private lblBroj_Komp As Label = New Label
    Private lblSifra_kup As Label = New Label
    Private lblSifOe As Label = New Label
    Private lblSifGOe As Label = New Label
    Private lblOpis As Label = New Label
    Private lblDatum_Komp As Label = New Label
    Private lblDatumDo As Label = New Label
    Private lblKtoKup As Label = New Label
    Private lblKtoDob As Label = New Label
    Private lblImeKup As Label = New Label
    Private lblImeOrg As Label = New Label
    Private lblImeGOrg As Label = New Label
    Private lblImeKtoKup As Label = New Label
    Private lblImeKtoDob As Label = New Label

    Friend WithEvents txtBroj_Komp As New wTrgP.NumTextBox

    ''' <summary>
    ''' Each code box gets the description label that DodPoleOpis later places beside it.
    ''' MojKomp_DodeliOdObj clears this label whenever the object is reloaded.
    ''' </summary>
    Public WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Public WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, True)
    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, True)
    Private lblDivizija As Label = New Label
    Private lblImeDivizija As Label = New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Public WithEvents txtKtoKup As New TugaSifra("Anal", 6, lblImeKtoKup, GreskaProv)
    Public WithEvents txtKtoDob As New TugaSifra("Anal", 6, lblImeKtoDob, GreskaProv)

    Public WithEvents txtDatum_Komp As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents cmdRaspr As New System.Windows.Forms.Button
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents MeniKomint As New System.Windows.Forms.ContextMenu

    ''' <summary>
    ''' The same object is passed to the base as BazaOpstObj and also kept in the WithEvents field.
    ''' That way, the DodeliOdObj and SmenetBroj handlers listen to the instance the base works on.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKomp, ByVal AktMoznost As String)
        MyBase.New(CType(LokObj, BazaOpstObj), True, AktMoznost)
        Me.InitializeComponent()
        Me.MojKomp = LokObj
    End Sub

    ''' <summary>
    ''' Both this override and MozeKopcePregled return False unconditionally, for every state of the
    ''' object.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while the item grid is not active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If MatStavki.bAktiven Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Fields added between NovGroup and ZavrsiGroup go into that group box. DodajHandleri later
    ''' walks exactly these two boxes to attach the Enter handlers.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kompenz", VisinaForma, fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-brdok", 6, lblBroj_Komp, txtBroj_Komp)
        DodPoleOpis("mp-Sifra_komint", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        DodPoleOpis("m-SifOE", 3, lblSifOe, txtSifOE, lblImeOrg, 30)
        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)

        ZavrsiGroup(770)
        NovGroup(grboxEkst)

        DodPole("mp-datum_komp", 8, lblDatum_Komp, txtDatum_Komp)
        DodPole("m-opis", 35, lblOpis, txtOpis)
        DodPoleOpis("mp-kto-kup", 8, lblKtoKup, txtKtoKup, lblImeKtoKup, 30)
        DodPoleOpis("mp-kto-dob", 8, lblKtoDob, txtKtoDob, lblImeKtoDob, 30)
        DodPole("mp-zaklucno-so", 8, lblDatumDo, txtDatumDo)
        ' The caption key for the division field comes from AltIm.NajdiOpcImeMaska rather than
        ' being fixed. The field is 3 wide with a 20-wide description.
        DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ' Places the proposal button to the right of the closing-date field. DrugoLoad later
        ' overrides its horizontal position.
        DodPoleDesnoBezLbl(10, cmdRaspr, lblDatumDo, 27)
        cmdRaspr.Text = resTek.GetStrRob("cmd-predlozi")

        ZavrsiGroup(770)
        NovBezGroup()

        txtBroj_Komp.DelOdKluc = True
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The grid is built here, after the screen is drawn, and not in the constructor, so every
        ' method that uses MatStavki depends on DrugoLoad having run.
        MatStavki = New MaskKompStavki(Me)
        DodajHandleri()
        ForsirajMinLocation()
        Me.ActiveControl = txtBroj_Komp
        SrediDesnoMeniKomint()
        ' This fixed Left replaces the position set by DodPoleDesnoBezLbl in NacrtajEkran.
        cmdRaspr.Left = 640
    End Sub

    ''' <summary>
    ''' Attaches a two-item context menu to the customer code box. Both items open the same card
    ''' report for the typed code: one with the Kupuvac side and one with the Dobavuvac side.
    ''' </summary>
    Private Sub SrediDesnoMeniKomint()

        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-kupuvac"), New EventHandler(AddressOf KartKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-dobavuvac"), New EventHandler(AddressOf KartDob)))
        End With
        txtSifra_kup.ContextMenu = MeniKomint
    End Sub

    ''' <summary>
    ''' This differs from KartDob only in the KupuvacDobavuvac value. The code is trimmed, and all
    ''' other filters are empty or DaNe.Ne.
    ''' </summary>
    Public Sub KartKup(ByVal sender As Object, ByVal e As EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Public Sub KartDob(ByVal sender As Object, ByVal e As EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    ''' <summary>
    ''' The object is reset and the items are cleared before the fields are refreshed, so the fields
    ''' show the emptied object and not stale values.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojKomp.Odnovo()
        MatStavki.StavkiOdPocetok()
        MojKomp_DodeliOdObj()
        If txtBroj_Komp.Visible And txtBroj_Komp.Enabled Then Me.ActiveControl = txtBroj_Komp
    End Sub

    ''' <summary>
    ''' Runs both on the object's DodeliOdObj event and directly from OdPocetok. Items are loaded
    ''' only for an object in the DefiniranOdBaza state. If IzmMatPredupredi is set and
    ''' DaliDaProdolziSoIzm returns False, Ponisti_Akc cancels the action.
    ''' </summary>
    Private Sub MojKomp_DodeliOdObj() Handles MojKomp.DodeliOdObj
        With MojKomp
            txtBroj_Komp.Text = .Broj_Komp
            txtSifra_kup.Text = .Sifra_Kup
            txtKtoKup.Text = .KtoKup
            txtKtoDob.Text = .KtoDob
            txtDatum_Komp.Value = .Datum_Komp
            txtDatumDo.Value = .DatumDo
            txtOpis.Text = .Opis

            txtKtoKup.Text = .KtoKup
            lblImeKup.Text = ""
            lblImeKtoKup.Text = ""
            lblImeKtoDob.Text = ""
            If MojKomp.SostObj = SostDataObj.DefiniranOdBaza Then
                MatStavki.ZemiStavkiOdObj(MojKomp)
            End If
            If MojKomp.SostObj = SostDataObj.DefiniranOdBaza AndAlso TekParam.IzmMatPredupredi Then
                If DaliDaProdolziSoIzm() = False Then
                    Ponisti_Akc()
                    Exit Sub
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' When the number box is entered while empty, it is filled from SledenBroj. A number that is
    ''' already present is left alone.
    ''' </summary>
    Private Sub txtBroj_Komp_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Komp.Enter
        If txtBroj_Komp.Text = "" Then
            txtBroj_Komp.Text = MojKomp.SledenBroj()
        End If
    End Sub

    Private Sub MojKomp_SmenetBroj() Handles MojKomp.SmenetBroj
        txtBroj_Komp.Text = MojKomp.Broj_Komp
    End Sub

    ''' <summary>
    ''' Writes the number into the object, then reads it back, so the box shows whatever Broj_Komp
    ''' holds after the assignment. It also sets bGledajStavki on the grid.
    ''' </summary>
    Private Sub txtBroj_Komp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Komp.Validated

        MojKomp.Broj_Komp = txtBroj_Komp.Text
        txtBroj_Komp.Text = MojKomp.Broj_Komp
        MatStavki.bGledajStavki = True

    End Sub

    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        With MojKomp
            .Sifra_Kup = txtSifra_kup.Text
        End With
    End Sub

    Private Sub txtDatum_Komp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Komp.Validated
        MojKomp.Datum_Komp = txtDatum_Komp.Value
    End Sub

    Private Sub txtDatumDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDo.Validated
        MojKomp.DatumDo = txtDatumDo.Value
    End Sub

    Private Sub txtKtoKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoKup.Validated
        MojKomp.KtoKup = txtKtoKup.Text
    End Sub

    Private Sub txtKtoDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoDob.Validated
        MojKomp.KtoDob = txtKtoDob.Text
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojKomp.Opis = txtOpis.Text
    End Sub

    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grboxEkst)
    End Sub

    ''' <summary>
    ''' Only OpstTextBox controls that sit directly in the given box get the Enter handler. Controls
    ''' of other types are skipped.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim MojaKontrola As Control
        For Each MojaKontrola In MojBlok.Controls
            If TypeOf (MojaKontrola) Is OpstTextBox Then
                AddHandler MojaKontrola.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    ''' <summary>
    ''' Entering any hooked header field calls ProbajNazadStavki on the grid.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        MatStavki.ProbajNazadStavki()
    End Sub

    ''' <summary>
    ''' If ProvSaldo fails, this returns False and the items are not copied into the object.
    ''' Otherwise the items are saved into MojKomp before the base continues.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If Not MatStavki.ProvSaldo() Then Return False

        MatStavki.ZacuvajStavkiVoObj(MojKomp)
        Return True
    End Function

    ''' <summary>
    ''' VoKolku starts at 1 and is passed to Izbor.Opcii, and printing runs only when that returns
    ''' True. Convert.ToInt32 throws if Broj_Komp is not numeric.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim VoKolku As Integer = 1
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", VoKolku) Then

            Application.DoEvents()
            IzvFin.PecKomp("P", Convert.ToInt32(MojKomp.Broj_Komp), String.Empty, VoKolku)
        End If
    End Sub

    Private Sub SpremiKomp(ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal KupDob As String, _
            ByVal Prv As Boolean, ByVal DatumDo As Date, ByVal Divizija As String)

        Dim MojSqlDataReader As SqlClient.SqlDataReader = Nothing
        Dim ProcComan As New SqlClient.SqlCommand
        Dim koifri As String
        Dim sifra_kup As String
        Dim MojBKomint As BazaKomint
        Dim MojaGreska As Greski = Nothing
        Dim SifraZa As String
        Dim ImePro As String = "sp_KartIOS_Komint"


        If SifKomint = "" Then
            Msg.Por("VnKomint") : Exit Sub
        End If
        MojBKomint = New BazaKomint
        With MojBKomint
            If Not .Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, MojaGreska) Then
                Msg.Por("NepozKomint") : Exit Sub
            End If
        End With
        koifri = "N"


        If KupDob = "K" Then
            SifraZa = "1"
        Else
            SifraZa = "2"
        End If

        Try
            With ProcComan
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = ImePro

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifraZa))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", koifri))

                ' Only the upper document date is bounded, by DatumDo. The lower document date and
                ' both order dates are sent as DBNull.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DatumDo))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))

                ' These two values are read straight from the form boxes, not from the SifOrgEd
                ' argument. An empty box is sent as DBNull.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(txtSifOE.Text = "", DBNull.Value, txtSifOE.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(txtSifGOe.Text = "", DBNull.Value, txtSifGOe.Text)))
                If Konto = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
                End If
                ' @Sifra_Div is omitted entirely when no division is given, unlike the other
                ' filters, which are sent as DBNull.
                If Divizija <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Divizija))
                End If

                MojSqlDataReader = .ExecuteReader()
            End With
            ' The reader goes to ProcitajKomp with the side and the Prv flag.
            MatStavki.ProcitajKomp(KupDob, MojSqlDataReader, Prv)

        Catch MojaGrUcit As Exception
            ' If ExecuteReader itself failed, MojSqlDataReader is still Nothing. The inner Catch
            ' swallows that error so the original message is still shown.
            Try
                MojSqlDataReader.Close()
            Catch
            End Try
            MessageBox.Show(MojaGrUcit.Message)
        End Try


    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint", "a-kartkup", "a-kartdob", "a-analfindok"}
    End Function

    ''' <summary>
    ''' The items are cleared first. The "K" call uses Prv True and the buyer account, and the "D"
    ''' call uses Prv False and the supplier account. If the first SpremiKomp exits early with a
    ''' message, the second call and PredloziKomp still run.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        MatStavki.StavkiOdPocetok()
        SpremiKomp(txtSifra_kup.Text.Trim, txtSifOE.Text.Trim, txtKtoKup.Text.Trim, "K", True, txtDatumDo.Value, txtDivizija.Text.Trim)
        SpremiKomp(txtSifra_kup.Text.Trim, txtSifOE.Text.Trim, txtKtoDob.Text.Trim, "D", False, txtDatumDo.Value, txtDivizija.Text.Trim)
        MatStavki.PredloziKomp()
    End Sub

    ''' <summary>
    ''' The org unit and the org group exclude each other. For example, entering "001" here clears
    ''' txtSifGOe, and the handler below does the reverse.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        If txtSifOE.Text <> "" Then
            txtSifGOe.Text = ""
        End If
    End Sub

    Private Sub txtSifGOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGOe.Validated
        If txtSifGOe.Text <> "" Then
            txtSifOE.Text = ""
        End If
    End Sub

End Class
