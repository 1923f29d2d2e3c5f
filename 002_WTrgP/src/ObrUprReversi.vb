' Lists open items from stored procedure sp_DajOtvReversi in a grid for one organisational unit,
' an optional partner and a date range, and lets the user mark rows with "+" and enter how much of
' each row's quantity to take. On processing, the marked rows are checked and packed into
' StavkiSpremni records. Those records build two new BazaDokr documents: one in the chosen unit
' with the type from parameter TipD_Razdolz_Kons, and one in unit "1" with type "1" whose prices
' come from a contract or a tender lookup. Inside one SQL transaction the unit-"1" document is
' saved first and its number is written into the other document's Identif_Br before that one is
' saved. Each marked row is then linked to the new document through sp_Zacuvaj_StaVsSta, and only
' after a commit is the unit-"1" document printed and the grid reloaded. The grid state (the "+"
' marks and quantities) is shared by the summing, guard and processing methods, so reloading the
' list discards any marks.
Imports System.Data.SqlClient

Public Class ObrUprReversi

    ''' <summary>
    ''' True while focus is in one of the grid panel's text boxes and False once a header field or
    ''' button gets focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Set by CistoFormDok only after a successful commit; IzvrsiObrabotka resets it before
    ''' processing and reloads the grid only when it ends up True.
    ''' </summary>
    Private bObrabZacuvana As Boolean = False

    ''' <summary>
    ''' PorakaCekajTemp is created in DrugoLoad and shown while CistoPrik reloads the grid;
    ''' PorakaCekajPredl is never assigned here.
    ''' </summary>
    Protected PorakaCekajTemp, PorakaCekajPredl As JaviPor

    ''' <summary>
    ''' One marked grid row ready for posting. CistaObrab fills the source document keys, the row
    ''' id, the article, the entered quantity and the control serial, and the two document builders
    ''' and the link writer read them.
    ''' </summary>
    Private Structure StavkiSpremni
        Public Sifra_Dok As String
        Public Broj_Dok As String
        Public DokrId As Integer
        Public Sifra_Art As String
        Public DokCena, MagCena, Uces, Kolic As Decimal
        Public KontrSer As String
    End Structure

    ''' <summary>
    ''' Read once, when the form is constructed. If the trimmed parameter is empty, NapraviDokr
    ''' falls back to document type "16".
    ''' </summary>
    Private TipdRazdolzKons As String = TekParam.ZemiStr("TipD_Razdolz_Kons").Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Builds the header group, a hidden print-options group, and the item grid inside pnlStavki.
    ''' The grid columns are declared in a fixed order that the row arrays built in
    ''' PodigniNefakturirani must follow.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 1100)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 2

        EscapeZatvoriForma = False

        NovGroup(grboxOsn)
        DodPoleOpis("orged-kons", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)
        DodPole("p-dog_br", 23, lblDogBr, lstDogBr)

        DodPoleOpis("str-sorab", 4, lblSifPat, txtSifra_Pat, lblImePat, 9)
        DodPole("m-datdok", 8, lblDatumOd, txtDatumOd)
        ' The default range runs from the first date of the current year, as computed by
        ' PrvDatumGod, to today.
        txtDatumOd.Value = DatVre.PrvDatumGod(Date.Today)
        DodPoleDesnoBezLbl(8, txtDatumDo, lblDatumOd, 23)
        txtDatumDo.Value = Date.Today

        DodPoleDesnoBezLbl(20, cmdPrik, lblDatumOd, 45)
        With cmdPrik
            .Top -= 10
            .Height += 10
            .Font = New Font(.Font.Name, Font.Size + 3)
            .Text = resTek.GetStrRob("m-prikazi") & " (F4)"
        End With
        DodPoleDesnoBezLbl(20, cmdIzv, lblDatumOd, 45)
        With cmdIzv
            .Top -= 10
            .Height += 10
            .Font = New Font(.Font.Name, Font.Size + 3)
            .Text = resTek.GetStrRob("izvestaj")
            .Left = cmdPrik.Left + cmdPrik.Width
        End With

        DodPoleDesnoBezLbl(12, lbltxtSuma, lblDatumOd, 32)
        With lbltxtSuma
            .BorderStyle = BorderStyle.FixedSingle
            .Left = txtDatumDo.Left + txtDatumDo.Width + 10
            .BorderStyle = BorderStyle.FixedSingle
            .TextAlign = ContentAlignment.MiddleRight
            .Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)
        End With

        ZavrsiGroup(990)

        NovGroupRadio(grboxPec, Me, "p-pecati")
        DodPoleRadio("p-ne", optNisto)
        DodPoleRadio("preview", optEkr)
        DodPoleRadio("print", optPrn)

        DodPole("p-br_kopii", 3, lblKopii, txtKopii)
        ZavrsiGroupRadio(250)

        NovBezGroup()


        DodLabelaMe("help-mark", lblLegenda)
        lblLegenda.Font = New Font(lblLegenda.Font.Name, 12, FontStyle.Regular)
        lblLegenda.Top = grboxOsn.Top + grboxOsn.Height + 2

        Dim MojFontNum As New Font(TekProm.fontTek, 10)
        Dim MojFontNum4 As New Font(TekProm.fontTekNum, 10)
        Dim MojFontNum2 As New Font(TekProm.fontTekNum, 10)
        Dim MojFontNum1 As New Font(TekProm.fontTekNum, 9)

        pnlStavki.Location = New Point(5, 170)
        pnlStavki.Size = New Size(1080, 300)

        ' The editable grid. Each column is tied to an editor text box that holds the current
        ' row's value, which is why PresmVredn and txtPlus_KeyPress work on those text boxes
        ' directly.
        MojList = New NasLstEd("MojLstFakt", 1, 2, 1070, 290, Nothing, True, MojFontNum2, MojFontNum)

        With MojList
            .TabIndex = 0
            .MozeBrisenjeRed = False

            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Only "plus" and "kolicsega" are passed False here, and they are the two columns the
            ' user types into: the mark and the quantity to take.
            .DodajKolona("plus", "+-", txtPlus, 30, False)
            .DodajKolona("oedokbroj", resTek.GetStrRob("m-interen"), txtOeDokBroj, 100, True)
            ' Columns given width 0 are kept out of sight but carry values the code needs later:
            ' dokrid, sifradok, brojdok and kontrser are read back by CistaObrab.
            .DodajKolona("identif", resTek.GetStrRob("mp-Identif_br"), txtIdentif_Br, 0, True)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 80, True)

            .DodajKolona("sifra_art", resTek.GetStrRob("p-art"), txtSifArt, 100, True)
            .DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 215, True)
            .DodajKolona("alt_ime2", resTek.GetStrRob("katbr"), txtKatBr, 90, True)
            .DodajKolona("kontrserui", resTek.GetStrRob("kontr-broj"), txtKontrSerUI, 120, True)
            .DodajKolona("kontrser", "", txtKontrSer, 0, True)
            .DodajKolona("kolicina", resTek.GetStrRob("p-kolicina"), txtKolic, 65, True)

            .DodajKolona("kolicsega", resTek.GetStrRob("kolic-ispr"), txtKolicSega, 90, False, AddressOf txtKolicSega_Izlez)
            .DodajKolona("dokcena", resTek.GetStrRob("m-cena"), txtMagCena, 0, True)

            .DodajKolona("magvrdan", resTek.GetStrRob("krt-prod-so-ddv"), txtMagVrDan, 0, True)
            .DodajKolona("vrsega", resTek.GetStrRob("vr-ispr"), txtVrSega, 0, True)
            .DodajKolona("dokrid", "", txtDokrID, 0, True)
            .DodajKolona("sifradok", "", txtSifDok, 0, True)
            .DodajKolona("brojdok", "", txtBrDok, 0, True)

            .DodajKolona("sifkup", resTek.GetStrRob("Sifra"), txtSifKup, 60, True)
            .DodajKolona("imekup", resTek.GetStrRob("m-imekup"), txtImeKup, 215, True)

            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRed runs on every move to another row, so the total in lbltxtSuma is
            ' refreshed whenever the user leaves a row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With

        With pnlStavki.Controls
            .AddRange(New Control() {MojList, txtPlus, txtOeDokBroj, txtIdentif_Br, txtDatum, _
                txtSifArt, txtImeArt, txtKolic, txtKolicSega, txtMagCena, _
                txtMagVrDan, txtVrSega, txtDokrID, txtSifDok, txtBrDok})
        End With
        Me.Controls.AddRange(New Control() {pnlStavki})
        ZavrsiNovBezGroup()


        ' Handlers must be attached after the panel and group controls exist, because
        ' DodajHandleri walks their Controls collections.
        DodajHandleri()
        MojList.Pocni()

        ' The mark column holds a single character, either "+" or blank.
        txtPlus.MaxLength = 1

    End Sub

    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        CistoPrik()
    End Sub

    ''' <summary>
    ''' Sets defaults of unit "101" with its name and one copy, hides the print-option group and the
    ''' message line, and puts focus on the unit field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtSifOe.Text = "101"
        lblImeOe.Text = BazaOrgEd.ImeDaj(txtSifOe.Text)
        txtKopii.Text = "1"

        Me.Width = 1100


        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        ForsirajNajlevoNajgore()

        pnlStavki.BackColor = pnlLev.BackColor

        optEkr.Checked = True

        grboxPec.Location = New Point(grboxOsn.Left + grboxOsn.Width + 20, grboxOsn.Top)
        grboxPec.BringToFront()
        grboxPec.Visible = False

        lblKopii.Width = lblKopii.Width - 60
        txtKopii.Left = lblKopii.Left + lblKopii.Width + 5
        txtKopii.BringToFront()

        TekstPoraki.Visible = False
        TekstPoraki.Height = 30
        DefKontrola(True)
    End Sub

    ''' <summary>
    ''' The wGore argument is ignored; focus always goes to the unit code field.
    ''' </summary>
    Private Sub DefKontrola(ByVal wGore As Boolean)
        Me.ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580

    End Function

    ''' <summary>
    ''' Header controls and grid editors get different Enter handlers so that bGridAktiven tracks
    ''' which area holds focus.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)

        '--- Pak za gridot
        For Each kon As Control In pnlStavki.Controls
            If TypeOf kon Is OpstTextBox Then
                AddHandler kon.Enter, AddressOf Pole_Enter1
            End If
        Next

    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        For Each kon As Control In MojBlok.Controls
            If TypeOf kon Is OpstTextBox _
            OrElse TypeOf kon Is DatumTextBox _
            OrElse TypeOf kon Is Button Then
                AddHandler kon.Enter, AddressOf Pole_Enter
            End If
        Next

    End Sub

    ''' <summary>
    ''' Entering a header field, date box or button clears the grid flag; Pole_Enter1, attached to
    ''' the grid panel's OpstTextBox editors, sets it.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns False while focus is in the grid and True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
    End Sub
    ''' <summary>
    ''' Callback from MojList on a row change. It passes 0 to PostaviBoja and then recomputes the
    ''' marked total.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim aa As Integer

        aa = 0
        MojList.PostaviBoja(aa)
        PresmSuma()
        Return True
    End Function

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then
            e.Handled = True
            CistoPrik()
        End If
    End Sub


    ''' <summary>
    ''' Reloads the grid for the current filters. It refuses to run while any row is marked, so
    ''' marks made in a session are not lost by accident.
    ''' </summary>
    Private Sub CistoPrik()
        ' ImaNestoBelezeno returns True for the first row that has "+" and a positive dokrid.
        If ImaNestoBelezeno() Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If

        PorakaCekajTemp.Javi()
        ' Lets the wait message paint before the potentially long stored procedure call blocks the
        ' UI thread.
        System.Windows.Forms.Application.DoEvents()

        If Not txtSifOe.Text.Trim = "" Then
            Odnovo()
            If PodigniNefakturirani() Then
                Me.ActiveControl = txtPlus
            End If
        Else
            If txtSifOe.Text.Trim = "" Then Msg.Por("VnOrgEd")
        End If
        PorakaCekajTemp.Brisi()

    End Sub

    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOeDokBroj.KeyPress _
            , txtDatum.KeyPress, txtBrDok.KeyPress, txtIdentif_Br.KeyPress, txtSifDok.KeyPress, txtDokrID.KeyPress _
            , txtMagVrDan.KeyPress

        Dim aa As String = e.KeyChar

    End Sub

    'txtPlus  + -
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim aa As String = e.KeyChar
        ' "+" on a row with a real dokrid marks it and copies the full listed quantity into
        ' kolicsega. On the placeholder row (dokrid 0) the mark is cleared. Both keys are
        ' swallowed, and either way focus moves to the next row only when the row is real.
        If aa = "+" Then
            e.Handled = True
            If Konv.TxtVoInt(txtDokrID.Text) > 0 Then
                txtPlus.Text = "+"
                txtKolicSega.Text = txtKolic.Text
                PresmVredn()
                MojList.OdiVoNarednaRedica()
            Else
                txtPlus.Text = ""
            End If
        ElseIf aa = "-" Then
            e.Handled = True
            If Konv.TxtVoInt(txtDokrID.Text) > 0 Then
                ' "-" sets the quantity to 0. PresmVredn then treats 0 as invalid and clears the
                ' mark again, so the row ends up unmarked with value 0.00.
                txtPlus.Text = " "
                txtKolicSega.Text = "0"
                PresmVredn()
                MojList.OdiVoNarednaRedica()
            End If
        End If
    End Sub
    Private Sub Cepnato()
    End Sub

    ''' <summary>
    ''' Runs sp_DajOtvReversi and refills the grid with one row per result record, plus a trailing
    ''' empty row. It returns True only when the reader opened and was read without an exception.
    ''' </summary>
    Private Function PodigniNefakturirani() As Boolean
        Dim Pod1Stav(), MBroj, SifraDok, stBrDok, SifOe, SifKup, Datum As String
        Dim DokrId As Integer
        Dim Kolic, IznosRabato, Rabato As Decimal
        Dim ImeKup, ImeArt, Alt_Ime2, Kontr_Ser As String

        Dim ProcDDV, Uces As Decimal
        Dim SifArt, Identif_br As String

        Dim cmd1 As New SqlCommand
        Dim rdr1 As SqlDataReader
        Dim Podig1 As Boolean = False
        Dim KontrSerUI As String
        Try
            With cmd1
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajOtvReversi"
                ' Timeout is given in seconds, which allows a long-running procedure.
                .CommandTimeout = 2000
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text.Trim))
                ' The partner filter is sent only when a partner code is entered, so the procedure
                ' is called without @Sifra_Kup when the field is blank.
                If txtKom.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", txtKom.Text.Trim))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", txtDatumDo.Value))

                rdr1 = .ExecuteReader
                Podig1 = True

            End With

            If Podig1 Then
                MojList.PocniCrtanje()
                MojList.BrisiLista()
                While rdr1.Read
                    SifOe = Konv.ObjVoStr(rdr1("Sifra_oe"))
                    SifraDok = Konv.ObjVoStr(rdr1("Sifra_Dok"))
                    stBrDok = Konv.ObjVoStr(rdr1("Broj_Dok"))
                    MBroj = UnvFormat.OeDokBroj(SifOe, SifraDok, stBrDok)

                    DokrId = Konv.ObjVoInt(rdr1("DokrId"))

                    Kolic = Konv.ObjVoDec(rdr1("Kolic"))

                    Rabato = 0

                    IznosRabato = Kolic * Rabato
                    ProcDDV = 0
                    Uces = 0
                    Datum = Konv.ObjVoDate(rdr1("Datum_Dok")).ToShortDateString

                    Identif_br = Konv.ObjVoStr(rdr1("Identif_Br"))
                    SifArt = Konv.ObjVoStr(rdr1("Sifra_Art")).Trim
                    ImeArt = Konv.ObjVoStr(rdr1("ImeArt")).Trim
                    Alt_Ime2 = Konv.ObjVoStr(rdr1("Alt_Ime2")).Trim
                    Kontr_Ser = Konv.ObjVoStr(rdr1("KontrSer")).Trim
                    KontrSerUI = AdjKontrSer(Kontr_Ser)

                    SifKup = Konv.ObjVoStr(rdr1("Sifra_Kup")).Trim
                    ImeKup = Konv.ObjVoStr(rdr1("ImeKup")).Trim
                    ' One value per column, in the same order as the nineteen columns declared in
                    ' NacrtajEkran. The mark starts blank, and the slots after kolicina are filled
                    ' from ProcDDV, Rabato, IznosRabato and Uces, which are all zero here.
                    Pod1Stav = {" ", MBroj, _
                    Identif_br, Datum, _
                    SifArt, ImeArt, Alt_Ime2, KontrSerUI, Kontr_Ser, _
                    Kolic.ToString("0.###"), ProcDDV.ToString("0.###"), _
                    Rabato.ToString("0.###"), IznosRabato.ToString("0.00"), _
                    Uces.ToString("0.###"), Konv.ObjVoStr(DokrId), _
                    SifraDok, stBrDok, SifKup, ImeKup}

                    MojList.DodajRedica(Pod1Stav)

                End While

                rdr1.Close()
                ' The empty trailing row is added after the data rows, and it is the row whose
                ' dokrid is 0 that txtPlus_KeyPress and PresmVredn reject.
                MojList.DodajRedica()
                MojList.ZavrsiCrtanjeBezFokus()
                MojList.PocniBezFokus()

                PresmSuma()
            End If
        Catch ex As Exception
            ' rdr1 may not have been assigned if ExecuteReader failed, so the close is wrapped in
            ' its own Try and any error from it is ignored.
            Podig1 = False
            Try
                rdr1.Close()
            Catch ex1 As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return Podig1
    End Function

    ''' <summary>
    ''' Clears the grid down to a single empty row and blanks the message line; CistoPrik calls it
    ''' before reloading so a failed load leaves an empty list.
    ''' </summary>
    Protected Sub Odnovo()
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
        TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' Sums kolicsega × DokCena over rows whose mark trims to "+" and whose dokrid is positive. For
    ''' example, rows of 2 × 15.50 and 1 × 4 give 35.00 in lbltxtSuma.
    ''' </summary>
    Private Sub PresmSuma()
        Dim nRed, iRed1 As Integer
        Dim Plus As String = ""
        Dim Vred As Decimal
        Dim iDokrId As Integer

        nRed = MojList.BrojNaRedici
        Vred = 0
        For iRed1 = 1 To nRed
            Plus = ""
            iDokrId = -1
            Plus = MojList.Pole("plus", iRed1)
            If Plus.Trim = "+" Then
                iDokrId = Konv.ObjVoInt(MojList.Pole("dokrid", iRed1))
                If iDokrId > 0 Then
                    Vred = Vred + (Konv.ObjVoDec(MojList.Pole("kolicsega", iRed1)) * Konv.ObjVoDec(MojList.Pole("DokCena", iRed1)))
                End If
            End If
        Next
        lbltxtSuma.Text = Vred.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Cancelling discards all marks and entered quantities by reloading the list from the
    ''' database.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        PodigniNefakturirani()
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        If Konv.TxtVoInt(txtSifOe.Text.Trim) <= 0 Then

            Msg.Por("VnOrgEd")
            Return
        End If

        'Prvo da go staviam na neaktiven btnObrabotka
        cmdObrabotka.Enabled = False

        ' The processing button stays disabled while CistaObrab runs, which blocks a second click
        ' from posting the same rows twice.
        bObrabZacuvana = False
        CistaObrab()

        cmdObrabotka.Enabled = True

        ' The reload happens only after a commit, so rows just posted disappear from the list and
        ' an unsuccessful attempt leaves the user's marks in place.
        If bObrabZacuvana Then PodigniNefakturirani()
        Return

    End Sub
    ''' <summary>
    ''' Collects marked rows with a positive dokrid, a non-empty article and a positive quantity.
    ''' Every accepted row must share the first accepted row's partner code and dokrid, and the
    ''' first mismatch aborts with a message and posts nothing.
    ''' </summary>
    Private Sub CistaObrab()
        Dim MojSpremStavki() As StavkiSpremni

        Dim SifKupPom, iDokrId1, iRed1, nRed, DokrId As Integer
        Dim dKolic As Decimal
        Dim Plus As String = ""

        iDokrId1 = 0
        nRed = MojList.BrojNaRedici
        ' The array is sized for the worst case of every row being accepted: indices 0..nRed.
        ' SifKupPom counts from -1 as the last filled index.
        ReDim MojSpremStavki(nRed)
        SifKupPom = -1
        Dim dop As String
        Dim KontrSerPom As String
        Dim SifkupP As String = ""
        Dim SifArt As String
        For iRed1 = 1 To nRed
            Plus = MojList.Pole("plus", iRed1).Trim
            If Plus = "+" Then
                DokrId = Konv.ObjVoInt(MojList.Pole("dokrid", iRed1))
                dKolic = Konv.ObjVoDec(MojList.Pole("kolicsega", iRed1))
                SifArt = Konv.ObjVoStr(MojList.Pole("sifra_art", iRed1)).Trim
                KontrSerPom = Konv.ObjVoStr(MojList.Pole("kontrser", iRed1)).Trim
                dop = Konv.ObjVoStr(MojList.Pole("sifkup", iRed1)).Trim 'komint
                ' Marked rows that fail this test, such as a quantity of 0, are skipped silently
                ' rather than rejected.
                If DokrId > 0 AndAlso SifArt <> "" AndAlso dKolic > 0 Then

                    ' The first accepted row fixes the partner. A later row with a different
                    ' partner is rejected. A row with the same partner but a different dokrid is
                    ' also rejected, so every posting comes from one source record.
                    If SifkupP = "" Then
                        SifkupP = dop
                    Else
                        If SifkupP <> dop Then
                            Msg.Kazi("ne-moze-poveke-komint", SifkupP & "," & dop)
                            Return
                        ElseIf iDokrId1 > 0 AndAlso DokrId <> iDokrId1 Then
                            Msg.Kazi("ne-moze-poveke-dok")
                            Return
                        End If
                    End If
                    iDokrId1 = DokrId

                    SifKupPom = SifKupPom + 1
                    With MojSpremStavki(SifKupPom)
                        .Sifra_Dok = Konv.ObjVoStr(MojList.Pole("sifradok", iRed1)).Trim
                        .Broj_Dok = Konv.ObjVoStr(MojList.Pole("brojdok", iRed1)).Trim
                        .DokrId = DokrId
                        .Sifra_Art = SifArt
                        .Kolic = dKolic
                        .KontrSer = KontrSerPom
                    End With
                End If
            End If
        Next

        ' Trims the array to the filled entries. With nothing accepted, SifKupPom stays -1 and the
        ' array becomes empty, and the message below is shown instead of posting.
        ReDim Preserve MojSpremStavki(SifKupPom)

        If SifKupPom >= 0 Then
            CistoFormDok(MojSpremStavki, SifkupP)
        Else
            MsgBox("Nema sto da se raboti")
        End If

    End Sub

    ''' <summary>
    ''' Same test as PresmSuma without the arithmetic: True as soon as one row has "+" and a
    ''' positive dokrid.
    ''' </summary>
    Private Function ImaNestoBelezeno() As Boolean
        Dim nRed, iRed As Integer
        Dim Plus As String
        Dim Vred As Decimal
        Dim iDokrId As Integer

        nRed = MojList.BrojNaRedici
        Vred = 0
        For iRed = 1 To nRed
            Plus = MojList.Pole("plus", iRed)
            If Plus.Trim = "+" Then
                iDokrId = Konv.ObjVoInt(MojList.Pole("dokrid", iRed))
                If iDokrId > 0 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Exit callback for the quantity column, so a typed quantity is validated and the mark is
    ''' updated when the user leaves the cell.
    ''' </summary>
    Private Function txtKolicSega_Izlez() As Boolean
        PresmVredn()
        Return True
    End Function

    ''' <summary>
    ''' Validates the current row's entered quantity against the listed quantity. A valid amount
    ''' sets the mark, and an invalid one resets both the quantity and the mark.
    ''' </summary>
    Private Sub PresmVredn()
        Dim Kolic, KolicSega As Decimal

        KolicSega = Konv.TxtVoDec(txtKolicSega.Text)
        Kolic = Konv.TxtVoDec(txtKolic.Text)
        ' Accepted range is 0 < quantity ≤ listed quantity on a real row. With a listed quantity
        ' of 5, entering 7 or -1 resets the field to 0 and clears the mark, while entering 3 keeps
        ' it and marks the row.
        If KolicSega <= 0 OrElse KolicSega > Kolic OrElse Konv.TxtVoInt(txtDokrID.Text) <= 0 _
        Then
            txtKolicSega.Text = "0"
            KolicSega = 0
            txtPlus.Text = ""
        Else
            txtPlus.Text = "+"
        End If

        ' The row value is the (possibly reset) quantity times the price editor. For example, 3 at
        ' a price of 10 gives 30.00, and a reset row gives 0.00.
        txtVrSega.Text = (KolicSega * (Konv.TxtVoDec(txtMagCena.Text))).ToString("0.00")

    End Sub

    ''' <summary>
    ''' Builds both documents outside the transaction, then saves them and the item links inside one
    ''' transaction. Any failure rolls everything back, so neither document nor any link is kept
    ''' alone.
    ''' </summary>
    Private Sub CistoFormDok(ByVal acSpremniStavki() As StavkiSpremni, ByVal wSifKup As String)
        Dim MGreska As Greski
        Dim SqlTrans As SqlTransaction
        Dim MDokrKons, MDokrFakt As BazaDokr
        Dim MBrOe As String
        Dim MBrFakt As String

        If Not NapraviDokr(MDokrKons, txtSifOe.Text, wSifKup, acSpremniStavki) Then Exit Sub
        Dim MPoraka As String
        Dim MProblem As String = ""
        If Not NapraviDokrFakt(MDokrFakt, wSifKup, acSpremniStavki, MProblem) Then
            MsgBox(MProblem)
            Exit Sub
        End If
        ' Sets the footer text of the unit-"1" document before saving it, because the text depends
        ' on its final item count and contract.
        DodajDolu(MDokrFakt)

        MPoraka = ""

        Dim MSeZacusha As Boolean = False
        Try
            ' The transaction is opened on the shared connection cn, and every save below is
            ' passed SqlTrans so that all the steps commit or roll back together.
            SqlTrans = cn.BeginTransaction()

            ' The unit-"1" document is saved first because its formatted number is needed as
            ' Identif_Br of the other document.
            With MDokrFakt
                If .Zacuvaj(MGreska, SqlTrans) Then
                    MBrOe = UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)
                    MSeZacusha = True
                Else
                    MPoraka = MGreska.Poraka
                End If
            End With

            If MSeZacusha Then
                MSeZacusha = False

                With MDokrKons
                    ' Writes the first document's formatted number into this document, which is
                    ' what ties the two saved documents together.
                    .Identif_Br = MBrOe

                    If .Zacuvaj(MGreska, SqlTrans) Then
                        MBrFakt = UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)
                        ' The links are written against MDokrKons, and they only run if its save
                        ' succeeded; the first failing link stops the loop and leaves its message
                        ' in MPoraka.
                        If ZacuvajVrski(acSpremniStavki, MDokrKons, MPoraka, SqlTrans) Then
                            MSeZacusha = True
                        End If
                    Else
                        MPoraka = MGreska.Poraka
                    End If
                End With
            End If


            ' On success, the commit comes before the confirmation and printing, so a printing
            ' error cannot undo the saved documents.
            If MSeZacusha Then
                SqlTrans.Commit()
                bObrabZacuvana = True
                MsgBox("Zacuvano " & MBrOe & "  i  " & MBrFakt)
                Pecati(MDokrFakt)
                Exit Sub
            Else
                SqlTrans.Rollback()
                MsgBox(MPoraka)
            End If
        Catch Ex As Exception
            ' Rollback itself may fail, for example if the transaction was never started, and that
            ' error is ignored so the original message is shown.
            Try
                SqlTrans.Rollback()
            Catch ExIgn As Exception
            End Try
            MsgBox(Ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the document for the selected unit with the parameter-driven document type, today's
    ''' date, the given partner and zero totals. It always returns True.
    ''' </summary>
    Private Function NapraviDokr(ByRef wMojDokr As BazaDokr _
    , ByVal wSifOe As String _
    , ByVal wSifKup As String _
    , ByVal acStavkiSpremni() As StavkiSpremni) As Boolean
        wMojDokr = New BazaDokr
        With wMojDokr
            .ForsNov = True
            .Sifra_oe = wSifOe
            .Sifra_dok = TipdRazdolzKons
            ' An empty TipD_Razdolz_Kons parameter falls back to type "16".
            If .Sifra_dok = "" Then
                .Sifra_dok = "16"
            End If


            ' The number is taken from SledenBroj once Sifra_oe and Sifra_dok are set, so the unit
            ' and type must be assigned before this line.
            .Broj_dok = .SledenBroj
            .Sifra_prim = ""
            .Imadodatna = ""
            .Uces = 0

            .DanDokCena = "N"
            .DanMagCena = "D"

            .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
            .Sifra_Kup = wSifKup
            .Sifra_Obj = ""
            .Datum_dok = Date.Today
            .Rok = 0
            .Identif_Br = ""

            .Sifra_Pat = txtSifra_Pat.Text.Trim

            .Broj_nal = 0
            .Ispratnica = ""

            .Opis = ""
            .Kasa = 0
            .KasaPoDDV = 0

            .SerBr = ""

            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .CenaIznos = ""
            .ProcMarza = 0

            .TekstPosle = "" : .TekstPred = ""

            .Kod_Danok = ""

            ' Items must be attached before NajdiSmestiZbirovi, which computes the document totals
            ' from them using the price flags set above.
            .Stavki = AdjStavki(acStavkiSpremni, wMojDokr)

            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)

        End With
        Return True
    End Function
    ''' <summary>
    ''' Turns the prepared rows into Stavr items numbered from 1 in order, with document and stock
    ''' prices set to 0. Returns Nothing when given Nothing and an empty array for an empty input.
    ''' </summary>
    Private Function AdjStavki(ByVal acStavkiSpremni() As StavkiSpremni, ByVal wMojDokr As BazaDokr) As Stavr()
        If acStavkiSpremni Is Nothing Then Return Nothing

        Dim ianao As Integer = acStavkiSpremni.Length
        Dim MnStavki(ianao - 1) As Stavr
        Dim j As Integer

        For j = 0 To ianao - 1
            Dim wStavki As Integer = j

            Dim TarOsn As String
            Dim NovaCena, CenNaOsn As Decimal

            ' Fetches the base price and tariff for the article in the document's unit; only
            ' CenNaOsn and TarOsn are used below.
            UnvMater.NajdiCeniITar(wMojDokr.Sifra_oe, acStavkiSpremni(j).Sifra_Art, NovaCena, TarOsn, CenNaOsn _
            , "", "", "", 0, 0, 0, 0, 0, 0, 0, 0, 0)

            MnStavki(wStavki).STSifra_Art = acStavkiSpremni(j).Sifra_Art

            MnStavki(wStavki).STKolic = acStavkiSpremni(j).Kolic
            MnStavki(wStavki).STKontrSer = acStavkiSpremni(j).KontrSer
            MnStavki(wStavki).STDokCena = 0
            MnStavki(wStavki).STMagCena = 0

            MnStavki(wStavki).STUces = 0

            MnStavki(wStavki).STRBr = j + 1
            MnStavki(wStavki).STVlIzl = wMojDokr.VlIzl

            MnStavki(wStavki).STPOsn = CenNaOsn
            MnStavki(wStavki).STPOsnPren = MnStavki(wStavki).STPOsn

            MnStavki(wStavki).STPTar = TarOsn

            MnStavki(wStavki).STUcesOsn = 0
            MnStavki(wStavki).STUcesKol = 0
            MnStavki(wStavki).STUcesDod = 0

            MnStavki(wStavki).STDanDokCena = wMojDokr.DanDokCena
            MnStavki(wStavki).STDanMagCena = wMojDokr.DanMagCena
            MnStavki(wStavki).STNabCena = 0
            MnStavki(wStavki).STTrsCena = 0
            MnStavki(wStavki).STCenaIznos = "N"
            MnStavki(wStavki).STKod_Danok = "D"

            MnStavki(wStavki).STTros = ""
            MnStavki(wStavki).STAlt_Kolic = 0

            MnStavki(wStavki).STDobav = ""
            MnStavki(wStavki).STImeMat = ""
            MnStavki(wStavki).STEdMera = ""
            MnStavki(wStavki).STSMatUsl = "M"

            MnStavki(wStavki).STNarVrska = ""
            MnStavki(wStavki).STNarSifra_Nar = 0

            MnStavki(wStavki).STNabCenaZadad = ""
        Next

        Return MnStavki
    End Function

    ''' <summary>
    ''' Reformats control serials that start with "DD&gt;" and are longer than 12 characters; other
    ''' values pass through unchanged.
    ''' </summary>
    Private Function AdjKontrSer(ByVal wTekst As String) As String

        ' Keeps the 8 characters after the prefix, adds a space, and appends everything from index
        ' 12 on, dropping the character at index 11. For example, "DD>12345678X9999" becomes
        ' "12345678 9999".
        If wTekst.StartsWith("DD>") AndAlso wTekst.Length > 12 Then
            wTekst = wTekst.Substring(3, 8) + " " + wTekst.Substring(12)
        End If

        Return wTekst
    End Function

    ''' <summary>
    ''' Writes one link per prepared row inside the caller's transaction and stops at the first
    ''' failure, leaving that failure's text in wPoraka. Nothing counts as success.
    ''' </summary>
    Private Function ZacuvajVrski(ByVal acSpremniStavki() As StavkiSpremni, ByVal wMojDokr As BazaDokr _
    , ByRef wPoraka As String, ByVal VoSqlTrans As SqlTransaction) As Boolean

        If acSpremniStavki Is Nothing Then Return True

        Dim ianao As Integer = acSpremniStavki.Length
        Dim i As Integer

        For i = 0 To ianao - 1
            If Not Zacuvaj_1_Vrska(acSpremniStavki(i), wMojDokr, wPoraka, VoSqlTrans) Then
                Return False
            End If
        Next

        Return True
    End Function


    Private Function Zacuvaj_1_Vrska(ByVal cSpremnaStavka As StavkiSpremni _
    , ByVal wMojDokr As BazaDokr, ByRef wPoraka As String, ByVal VoSqlTrans As SqlTransaction) As Boolean

        Dim wZacuvano As Boolean = False
        Dim wcmd As New SqlCommand
        Try
            With wcmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Zacuvaj_StaVsSta"
                .Connection = cn
                .Transaction = VoSqlTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", cSpremnaStavka.Sifra_Dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", cSpremnaStavka.Broj_Dok))
                .Parameters.Add(New SqlParameter("@Sifra_Oe2", wMojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok2", wMojDokr.Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok2", wMojDokr.Broj_dok))
                .Parameters.Add(New SqlParameter("@Sifra_Art", cSpremnaStavka.Sifra_Art))
                .Parameters.Add(New SqlParameter("@KontrSer", cSpremnaStavka.KontrSer))
                .Parameters.Add(New SqlParameter("@Kolic", cSpremnaStavka.Kolic))
                .Parameters.Add(New SqlParameter("@Kod_Real", "D"))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Fills the contract list for the entered partner, using the date of today and the kind code
    ''' "I". This happens only when parameter CenDog is "D"; otherwise the list is left untouched.
    ''' </summary>
    Private Sub NapolniDogBr()
        Dim myAr() As BazaCenovnikDog.CenDogList
        If TekParam.CenDog = "D" Then
            BrisiListaDogBr()

            Dim Kom As String = txtKom.Text.Trim

            ' The list has already been cleared, so a blank partner leaves no contract to choose.
            If Kom = "" Then Return
            Dim Pom As Date = Date.Today

            If BazaCenovnikDog.ZemiCenDogZaEdenKom(Kom, Pom, "I", myAr) Then
                Dim myConEd As New ArrayList
                Dim j As Integer
                Dim ianao As Integer = myAr.Length

                ' A blank first entry lets the user choose no contract, which NapraviDokrFakt
                ' reads as an empty contract number.
                myConEd.Add(New ArrListBoxCenDog("prazen", "", ""))

                For j = 0 To ianao - 1
                    With myConEd
                        .Add(New ArrListBoxCenDog(myAr(j).DogBr _
                        , myAr(j).DogBr, myAr(j).PocDatum.ToShortDateString))
                    End With
                Next

                With lstDogBr
                    .DataSource = myConEd

                    .DisplayMember = "getIme"
                    .ValueMember = "getKod"


                End With

            End If
        End If
    End Sub

    Private Sub BrisiListaDogBr()
        lstDogBr.DataSource = Nothing
        lstDogBr.Items.Clear()
        lstDogBr.Text = ""
    End Sub
    ''' <summary>
    ''' Reloads the contracts each time the partner field is validated, so the choice always belongs
    ''' to the current partner.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        NapolniDogBr()
    End Sub

    ''' <summary>
    ''' Creates the unit-"1", type-"1" document for the partner. Contract number and due days come
    ''' from the selected contract, and item prices are found per article. Returns False, with the
    ''' reason in wProblem, when any article has no positive price.
    ''' </summary>
    Private Function NapraviDokrFakt(ByRef wMojDokr As BazaDokr _
    , ByVal wSifKup As String _
    , ByVal acStavkiSpremni() As StavkiSpremni _
    , ByRef wProblem As String) As Boolean
        Dim DogBr As String = ""
        Dim Rok As Integer 'Rok CenDog
        ' With no selection, SelectedItem is Nothing, and the member access throws; the Catch
        ' turns that into an empty contract number.
        Try
            DogBr = CType(lstDogBr.SelectedItem, _
            ArrListBoxCenDog).BrojDog.Trim
        Catch ex As Exception
            DogBr = ""
        End Try

        If DogBr <> "" Then
            Dim CenDog As New BazaCenovnikDog
            With CenDog
                .Sifra_Kup = wSifKup
                .DogBr = DogBr
                ' Due days are taken only when the contract is found in the database; otherwise
                ' Rok stays 0.
                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    Rok = .Rok_Dosp
                End If

            End With
        End If


        wMojDokr = New BazaDokr
        With wMojDokr
            .ForsNov = True
            ' Unit and document type are fixed here, so unlike NapraviDokr this document does not
            ' follow the header unit or any parameter.
            .Sifra_oe = "1"
            .Sifra_dok = "1"
            .Broj_dok = .SledenBroj
            .Sifra_prim = ""
            .Imadodatna = ""
            .DogBr = DogBr
            .Uces = 0

            .DanDokCena = "N"
            .DanMagCena = "D"

            .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
            .Sifra_Kup = wSifKup
            .Sifra_Obj = ""
            .Datum_dok = Date.Today
            .Rok = Rok
            .Identif_Br = ""

            .Sifra_Pat = txtSifra_Pat.Text.Trim

            .Broj_nal = 0
            .Ispratnica = ""

            .Opis = ""
            .Kasa = 0
            .KasaPoDDV = 0

            .SerBr = ""

            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .CenaIznos = ""
            .ProcMarza = 0

            .TekstPosle = "" : .TekstPred = ""

            .Kod_Danok = ""

            ' AdjStavkiFakt reports a missing price through wProblem, and the document is then
            ' abandoned before totals are computed.
            .Stavki = AdjStavkiFakt(acStavkiSpremni, wMojDokr, wProblem)
            If wProblem <> "" Then
                Return False
            End If

            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)

        End With

        Return True
    End Function

    ''' <summary>
    ''' Same item construction as AdjStavki, except that each item's document and stock price is set
    ''' to the price found by OdrCenaStavka. The first article without a price stops the loop with
    ''' wProblem set.
    ''' </summary>
    Private Function AdjStavkiFakt(ByVal acStavkiSpremni() As StavkiSpremni, ByVal wMojDokr As BazaDokr, ByRef wProblem As String) As Stavr()
        If acStavkiSpremni Is Nothing Then Return Nothing

        Dim ianao As Integer = acStavkiSpremni.Length
        Dim MnStavki(ianao - 1) As Stavr
        Dim j As Integer

        For j = 0 To ianao - 1
            Dim wStavki As Integer = j

            Dim TarOsn As String
            Dim NovaCena, CenNaOsn As Decimal

            UnvMater.NajdiCeniITar(wMojDokr.Sifra_oe, acStavkiSpremni(j).Sifra_Art, NovaCena, TarOsn, CenNaOsn _
            , "", "", "", 0, 0, 0, 0, 0, 0, 0, 0, 0)

            MnStavki(wStavki).STSifra_Art = acStavkiSpremni(j).Sifra_Art

            MnStavki(wStavki).STKolic = acStavkiSpremni(j).Kolic
            MnStavki(wStavki).STKontrSer = acStavkiSpremni(j).KontrSer
            MnStavki(wStavki).STUces = 0

            MnStavki(wStavki).STRBr = j + 1
            MnStavki(wStavki).STVlIzl = wMojDokr.VlIzl

            MnStavki(wStavki).STPOsn = CenNaOsn
            MnStavki(wStavki).STPOsnPren = MnStavki(wStavki).STPOsn

            MnStavki(wStavki).STPTar = TarOsn

            MnStavki(wStavki).STUcesOsn = 0
            MnStavki(wStavki).STUcesKol = 0
            MnStavki(wStavki).STUcesDod = 0

            MnStavki(wStavki).STDanDokCena = wMojDokr.DanDokCena
            MnStavki(wStavki).STDanMagCena = wMojDokr.DanMagCena
            MnStavki(wStavki).STNabCena = 0
            MnStavki(wStavki).STTrsCena = 0
            MnStavki(wStavki).STCenaIznos = "N"
            MnStavki(wStavki).STKod_Danok = "D"

            MnStavki(wStavki).STTros = ""
            MnStavki(wStavki).STAlt_Kolic = 0

            MnStavki(wStavki).STDobav = ""
            MnStavki(wStavki).STImeMat = ""
            MnStavki(wStavki).STEdMera = ""
            MnStavki(wStavki).STSMatUsl = "M"

            MnStavki(wStavki).STNarVrska = ""
            MnStavki(wStavki).STNarSifra_Nar = 0

            MnStavki(wStavki).STNabCenaZadad = ""

            Dim KonecnaCena As Decimal = 0
            ' Exit For leaves the remaining items unfilled, but the caller returns False whenever
            ' wProblem is set, so that partial array is not saved.
            If Not OdrCenaStavka(KonecnaCena, MnStavki(j), wMojDokr.Sifra_Kup, wMojDokr.DogBr, wMojDokr.Datum_dok, wProblem) Then
                Exit For
            End If

            ' Both prices get the same value. For example, a found price of 12.40 becomes both
            ' STDokCena and STMagCena.
            MnStavki(wStavki).STDokCena = KonecnaCena
            MnStavki(wStavki).STMagCena = KonecnaCena

        Next

        Return MnStavki
    End Function
    ''' <summary>
    ''' Builds the footer text: a line with the item count, then, when a contract is set, a line
    ''' naming the contract, plus its start date if the contract is found in the database. The lines
    ''' are separated by CRLF.
    ''' </summary>
    Private Sub DodajDolu(ByVal wMojDokr As BazaDokr)
        Dim MBroj As Integer
        Dim TekstDolu As String = ""

        If Not (wMojDokr.Stavki Is Nothing) Then
            MBroj = wMojDokr.Stavki.Length
            ' MBroj equals the last item number, because AdjStavkiFakt numbers items 1..n.
            TekstDolu = TekstDolu & "Zaklu~no so reden br." & MBroj.ToString("0")
        End If

        If wMojDokr.DogBr.Trim <> "" Then
            If TekstDolu.Trim <> "" Then
                TekstDolu = TekstDolu & vbCrLf
            End If
            TekstDolu = TekstDolu & "Isporaka soglasno Dogovor br." & wMojDokr.DogBr.Trim
            Dim CenDog As New BazaCenovnikDog
            With CenDog
                .Sifra_Kup = wMojDokr.Sifra_Kup
                .DogBr = wMojDokr.DogBr
                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    TekstDolu += " od " & .PocDatum.ToShortDateString
                End If
            End With
        End If

        wMojDokr.TekstPosle = TekstDolu
    End Sub

    Private Sub StaviCeni(ByVal acStavki() As Stavr, ByVal wSifKup As String _
        , ByVal wDogBr As String, ByRef wProbl As String)
        If acStavki Is Nothing Then Return

        Dim ianao As Integer = acStavki.Length
        Dim j As Integer
        For j = 0 To ianao - 1

        Next
    End Sub

    ''' <summary>
    ''' Returns the price for one item: from the contract when a contract number is given, otherwise
    ''' from the partner's tender price on the document date. A zero or negative result counts as no
    ''' price and sets wProbl.
    ''' </summary>
    Private Function OdrCenaStavka(ByRef wCena As Decimal _
        , ByVal cStavka As Stavr _
        , ByVal wSifKup As String _
        , ByVal wDogBr As String, ByVal wDatum_Dok As Date _
        , ByRef wProbl As String) As Boolean

        Dim wNajdeTend, wNajdeTendRabat As Boolean
        Dim wSifVal As String = ""
        Dim wRabatVoPar As Decimal

        wCena = 0


        ' With a contract, only the contract lookup is used; it does not fall back to the general
        ' tender price if the contract has none.
        If wDogBr <> "" Then
            VidiTendCenaDog(wCena, wSifKup, wDogBr, wDatum_Dok, cStavka.STSifra_Art _
            , wNajdeTend, wNajdeTendRabat, wRabatVoPar, wSifVal)

        Else
            Dim wSifTend As String = ""
            wCena = UnvMater.CenaTendNajdi(cStavka.STSifra_Art, wSifKup, wDatum_Dok, wRabatVoPar,
            False, wSifTend, wSifVal, 0, False)
        End If

        ' Only a strictly positive price is accepted.
        If wCena > 0 Then Return True

        wProbl = "Nema cena " & cStavka.STSifra_Art
        Return False


    End Function


    ''' <summary>
    ''' Looks up the contract tender price for one article. It resets every output first, so callers
    ''' get zeros and False flags when nothing is found or when no contract number is given.
    ''' </summary>
    Private Sub VidiTendCenaDog(ByRef wCena As Decimal, ByVal wSifKup As String _
    , ByVal wDogBr As String _
        , ByVal wDatum_Dok As Date _
        , ByVal wSifArt As String _
        , ByRef wNajdeTend As Boolean _
        , ByRef wNajdeTendRabat As Boolean _
        , ByRef wTendRabat As Decimal _
        , ByRef wSifVal As String)

        Dim wSifraTend As String
        Dim wOpisTend As String
        Dim wTendResult As Decimal
        Dim wGotovo As Boolean = False

        wSifVal = ""
        wNajdeTend = False
        wNajdeTendRabat = False
        wTendRabat = 0
        wCena = 0

        Dim wCom1 As New SqlCommand
        If wDogBr <> "" Then
            Dim wCenaVal As Decimal
            Dim wSifValDog As String
            Dim wKursDog, wRabatDog As Decimal
            Dim wImaVal As Boolean = False

            wTendResult = BazaCenovnikDog.CenaTendDogNajdi(wSifArt, wSifKup, wDogBr, wDatum_Dok,
                wTendRabat, wSifraTend, wCenaVal, wSifValDog, wOpisTend, wKursDog, wImaVal, "D", wRabatDog)


            wNajdeTend = False
            wNajdeTendRabat = False
            ' A positive result is taken as the price. Otherwise a positive rebate only raises the
            ' rebate flag and the price stays 0, which OdrCenaStavka treats as missing.
            If wTendResult > 0 Then
                wCena = wTendResult
                wNajdeTend = True
            Else
                If wTendRabat > 0 Then
                    wNajdeTendRabat = True
                End If
            End If

        End If
    End Sub

    Private Sub cmdIzv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIzv.Click
        CistoIzv()
    End Sub

    ''' <summary>
    ''' Runs the report for the current date range, partner and the field next to the unit code,
    ''' independent of the grid contents.
    ''' </summary>
    Private Sub CistoIzv()
        IzvCD.IzvReversi("G", txtDatumOd.Value, txtDatumDo.Value, txtKom.Text, txtSifra_Pat.Text)

    End Sub

    ''' <summary>
    ''' Asks for the number of copies and whether to show values, then prints the saved unit-"1"
    ''' document. A print error only shows a message, since the data is already committed.
    ''' </summary>
    Private Sub Pecati(ByVal wMojDokrFakt As BazaDokr)
        Dim VoKoliku As Integer = 1
        Dim VoVrDan As String = "N"

        If Izbor.Opcii("pec-dokumenti", "kolku-ispratnici", VoKoliku, "vredn-da-ne", VoVrDan) Then
            Application.DoEvents()
            Dim WTipFien As WTrgP.TipObrazec

            ' Any answer starting with "D" (case-insensitive) chooses the form with values;
            ' anything else chooses the form without values.
            If VoVrDan.ToUpper.StartsWith("D") Then
                WTipFien = WTrgP.TipObrazec.IspratnicaSoVrednost
            Else : WTipFien = WTrgP.TipObrazec.IspratnicaBezVrednost
            End If

            Try
                With wMojDokrFakt
                    IzvMater.FakturaKalkulacija("P", .Sifra_oe, .Sifra_dok, .Broj_dok, _
                    "", WTipFien, False, DaNe.Ne, VoKoliku, KojaCena.Osnovna, KojaCena.Osnovna, _
                    "", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End With
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

    End Sub

End Class
