' Builds a screen for grouping journals (Nalozi) and their documents (DOKR) into a numbered recap
' (Rekapitular) and printing it. DrugoLoad fills lstDokum with one pre-ticked row per document
' type and journal not yet in a recap. IzvrsiPrikaz then either reprints the recap number typed in
' txtBrRekap, or calls NapraviRek and prints what it creates. NapraviRek, in one transaction,
' marks the ticked documents, stamps their journals with a new recap number and opens follow-on
' journals. PecRekap reads everything back by Nalozi.Broj_Rek, so printing depends only on what
' the database holds for that number. bGridAktiven, set by Enter handlers, tells the base form
' whether preview navigation may run.
Option Explicit On 


Partial Public Class PodgRekap

    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' True while focus last entered one of the list's cell editors. False after entering the recap
    ''' number, posting date or posting checkbox. Read only by MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private lblNslLst As New Label
    ''' <summary>
    ''' Cell editors for lstDokum, each bound to a column in NacrtajEkran. txtOk holds the tick ('+'
    ''' or blank) that decides whether the row goes into a new recap.
    ''' </summary>
    Private WithEvents txtTipDok As New OpstTextBox
    Private WithEvents txtBrDok As New OpstTextBox
    Private WithEvents txtSifNal As New OpstTextBox
    Private WithEvents txtBrNal As New OpstTextBox
    Private WithEvents txtDatNal As New OpstTextBox
    Private WithEvents txtOk As New OpstTextBox
    Private WithEvents lstDokum As NasLstEd
    Private lblDatRek As New Label
    ''' <summary>
    ''' When left empty, IzvrsiPrikaz creates a new recap instead of reprinting. When filled, its
    ''' text is converted with Convert.ToInt32.
    ''' </summary>
    Private WithEvents txtBrRekap As New TugaSifra("rekapitular", 6, lblDatRek, Nothing, True)
    Private lblBrRekap As New Label
    Private lblPostDat As New Label
    ''' <summary>
    ''' Written to Nalozi.Datum_nal by NapraviRek only while chkPost is checked.
    ''' </summary>
    Private txtPostDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chkPost As New OpstCheckBox
    Private lblChk As New Label
    Private lblStavki As New Label
    ''' <summary>
    ''' Checked by DrugoLoad. When cleared, PecRekap passes DaNe.Ne as the items flag to MatNalog.
    ''' </summary>
    Private chStavki As New OpstCheckBox
    Private WithEvents lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("0+")

    ''' <summary>
    ''' Read once at construction. DrugoLoad raises values below 1 to 1 before showing them as the
    ''' copy count.
    ''' </summary>
    Private BrKopiiMatNal As Integer = TekParam.ZemiInt("brkopii_rekap")
    ''' <summary>
    ''' PecRekap orders journal printouts by code when this is 'B', and by document date otherwise.
    ''' </summary>
    Private PodrMatNal As String = TekParam.ZemiStr("PodrMatNal").Trim


    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "REKAPITULACIJA NA NALOZI"
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = False
    End Function

    ''' <summary>
    ''' Lays out lstDokum with its six columns, then the posting date and checkbox, recap number
    ''' with its date label, copy count and items checkbox. Several positions set here are shifted
    ''' afterwards in DrugoLoad.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontBro As Font = New Font(fontTekNum, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 600, fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)

        DodLabelaMe("p-dokzarek", lblNslLst)
        Dim iTopGLab As Integer
        iTopGLab = lblNslLst.Top + lblNslLst.Height + 10

        ' The brdok column receives the per-group document count loaded in DrugoLoad, not a
        ' document number.
        lstDokum = New NasLstEd("dokum", 5, iTopGLab, 310, 200, Nothing, True, fontBro, fontBro)
        With lstDokum
            .PocniCrtanje()
            .DodajKolona("ok", " ", txtOk, 20, False, Nothing)
            .DodajKolona("tipdok", resTek.GetStrRob("m-TipDok"), txtTipDok, 100, True, Nothing)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdoki"), txtBrDok, 100, True, Nothing)
            .DodajKolona("sifnal", resTek.GetStrRob("m-SifNal"), txtSifNal, 110, True, Nothing)
            .DodajKolona("brnal", resTek.GetStrRob("m-brnal"), txtBrNal, 100, True, Nothing)
            .DodajKolona("datnal", resTek.GetStrRob("m-datnal"), txtDatNal, 105, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstDokum, txtOk, txtTipDok, txtBrDok, txtSifNal, txtBrNal, txtDatNal})

        DodPoleMe("p-postdat", 8, lblPostDat, txtPostDat)

        DodPoleMeDesno("prazen", 1, lblChk, chkPost)


        DodPoleOpisMe("p-brrekap", 6, lblBrRekap, txtBrRekap, lblDatRek, 8)

        DodPoleMeDesno("p-br_kopii", 2, lblBrKopii, txtBrKopii)

        DodPoleMeDesno("prazen", 15, lblStavki, chStavki)


        NovContainer(pnlDesen)

        DefContainer()
        ' Handlers are attached last because they need txtBrRekap, chkPost, txtPostDat and the
        ' cell editors to exist.
        DodajHandleri()
    End Sub

    ''' <summary>
    ''' Lets the list move to any row unconditionally.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True
    End Function


    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = cmdPrikazi

        pnlLev.Width += 200
        Me.Width += 200

        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")

        txtPostDat.Top = lstDokum.Top + lstDokum.Height + 10
        lblPostDat.Top = txtPostDat.Top
        chkPost.Top = txtPostDat.Top
        txtPostDat.Left += 140
        chkPost.Left += 20
        lblPostDat.Width += 140
        ' The default posting date is yesterday. chkPost starts checked, so by default NapraviRek
        ' overwrites Datum_nal of the recapped journals with this date.
        txtPostDat.Value = Date.Today.AddDays(-1)
        chkPost.Checked = True

        txtBrRekap.Top = lstDokum.Top + lstDokum.Height + 40
        lblBrRekap.Top = txtBrRekap.Top
        txtBrRekap.Left += 45
        lblBrRekap.Width += 45

        chStavki.Top = txtBrRekap.Top
        lblStavki.Top = txtBrRekap.Top
        chStavki.Left += 45
        lblStavki.Left += 45

        lblBrKopii.Top = txtBrRekap.Top
        txtBrKopii.Top = txtBrRekap.Top
        If BrKopiiMatNal < 1 Then BrKopiiMatNal = 1
        txtBrKopii.Text = BrKopiiMatNal.ToString()

        btnPrint.Checked = True

        ' One character is enough for the tick; txtOk_KeyPress interprets '+', '.', '-' and blanks
        ' itself.
        txtOk.MaxLength = 1

        Dim MySqlCommand1 As New SqlClient.SqlCommand
        Dim MySqlDataReader As SqlClient.SqlDataReader
        Dim Dok() As String
        Dim i As Integer
        Try
            lstDokum.PocniCrtanje()
            lstDokum.BrisiLista()

            With MySqlCommand1
                .Connection = cn
                .CommandType = CommandType.Text
                ' One row per document type and journal among DOKR rows not yet marked VoRekap,
                ' skipping journals flagged VleguvaVoRekap = 'N'. COUNT gives how many documents
                ' each group holds.
                .CommandText = "SELECT D.Sifra_dok, D.Sifra_Nal, D.Broj_Nal, N.Datum_Nal, COUNT(D.Broj_Dok) BrDok FROM DOKR D INNER JOIN Nalozi N ON D.Sifra_Nal=N.Sifra_Nal AND D.Broj_Nal=N.Broj_Nal WHERE D.VoRekap IS NULL AND (N.VleguvaVoRekap IS NULL OR N.VleguvaVoRekap <>'N') GROUP BY D.Sifra_dok, D.Sifra_Nal, D.Broj_Nal, N.Datum_Nal"
                MySqlDataReader = .ExecuteReader()
            End With

            With MySqlDataReader
                Do While .Read
                    ' Every loaded row starts ticked with '+', so by default all waiting groups go
                    ' into the next recap. Array order matches column order: ok, tipdok, brdok,
                    ' sifnal, brnal, datnal.
                    ReDim Dok(5)
                    Dok(0) = "+"
                    Dok(1) = Convert.ToString(MySqlDataReader("Sifra_Dok"))
                    Dok(2) = Convert.ToString(MySqlDataReader("BrDok"))
                    Dok(3) = Convert.ToString(MySqlDataReader("Sifra_Nal"))
                    Dok(4) = Convert.ToString(MySqlDataReader("Broj_Nal"))
                    Dok(5) = Convert.ToString(MySqlDataReader("Datum_Nal"))
                    lstDokum.DodajRedica(Dok)
                    i += 1
                Loop
                .Close()
            End With

            ' A blank row follows the data rows.
            lstDokum.DodajRedica()

            lstDokum.ZavrsiCrtanjeBezFokus()
            lstDokum.PocniBezFokus()

        Catch ex As Exception
            ' On failure the message is shown and the list keeps whatever rows were added before
            ' the error.
            MessageBox.Show(ex.Message)
            Return
        End Try

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtBrRekap.Enter, AddressOf Pole_Enter
        AddHandler chkPost.Enter, AddressOf Pole_Enter
        AddHandler txtPostDat.Enter, AddressOf Pole_Enter

        AddHandler txtOk.Enter, AddressOf Pole_Enter1
        AddHandler txtTipDok.Enter, AddressOf Pole_Enter1
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter1
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter1
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter1
        AddHandler txtDatNal.Enter, AddressOf Pole_Enter1
    End Sub


    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Returns the opposite of bGridAktiven: navigation is allowed only after focus last entered a
    ''' field outside the list.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' An empty box creates a new recap. NapraviRek returns 0 when nothing was ticked or the
    ''' transaction failed, and then nothing is printed.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        If txtBrRekap.Text <> "" Then
            PecRekap(Convert.ToInt32(txtBrRekap.Text))
        Else
            Dim NovRekap As Integer = NapraviRek()
            If NovRekap > 0 Then PecRekap(NovRekap)
        End If
    End Sub

    ''' <summary>
    ''' Prints recap BrRek in three passes, all keyed by Nalozi.Broj_Rek. First come material
    ''' journals per journal and OE pair. Next come optional grouped-document and separate-document
    ''' reports for journals holding 'I' rows. Last come journal reviews for journals with GStav
    ''' rows.
    ''' </summary>
    Private Sub PecRekap(ByVal BrRek As Integer)
        Dim MySqlCommand1 As New SqlClient.SqlCommand
        Dim MySqlDataReader As SqlClient.SqlDataReader
        Dim iBrojac As Integer

        Dim SifProc(), SqlStr As String
        Dim iCountNalog As Integer = -1
        Dim iCountDok As Integer = -1
        Dim iSize As Integer = 100
        Dim i, j, iKolku As Integer
        Dim PromNal() As String
        Dim bNeTrebaUst As Boolean
        Dim SifDokNal() As String
        Dim BrNalProc() As String
        Dim BrPrim() As String
        Dim pod As Podreduvanje = Podreduvanje.PoDatDok
        Dim iGrupir As String
        Dim sSifNezben, sDaliPregVoRek As String
        Dim NezbDok() As String
        Dim dnPregStav As DaNe

        ' A non-empty dokrzb_defgrorg turns on the extra per-journal reports below. tipdok_nezbdok
        ' is inserted as-is into an IN (...) list. PreglNalog_VoRekap = 'N' turns off the review
        ' pass.
        iGrupir = TekParam.ZemiStr("dokrzb_defgrorg").Trim()
        sSifNezben = TekParam.ZemiStr("tipdok_nezbdok").Trim()
        sDaliPregVoRek = TekParam.ZemiStr("PreglNalog_VoRekap")
        dnPregStav = DaNe.Da
        If chStavki.Checked = False Then dnPregStav = DaNe.Ne

        If PodrMatNal = "B" Then pod = Podreduvanje.PoSifra

        With MySqlCommand1
            .Connection = cn
            .CommandType = CommandType.Text
            ' Each row is one journal plus VIOE, the one-character VlIzl followed by Sifra_OE,
            ' split apart again below. The ordering keeps each journal's rows together.
            .CommandText = "SELECT DISTINCT D.VlIzl + CAST(D.Sifra_OE AS varchar(6)) as VIOE, N.Sifra_Nal, N.Broj_Nal FROM Nalozi N INNER JOIN Dokr D ON D.Sifra_Nal = N.Sifra_Nal AND D.Broj_Nal = N.Broj_Nal AND N.Broj_Rek = " & BrRek & " ORDER BY N.Sifra_Nal, N.Broj_Nal, VIOE"

            MySqlDataReader = .ExecuteReader
        End With

        ' All six arrays share one index and start with 101 slots, growing by 50 whenever a row
        ' would overflow. SifProc and BrNalProc grow with them, so they are never shorter than the
        ' distinct list built from the others.
        ReDim PromNal(iSize), NezbDok(iSize), BrPrim(iSize), SifDokNal(iSize), SifProc(iSize), BrNalProc(iSize)

        With MySqlDataReader
            Do While .Read
                iCountDok += 1

                If iCountDok > iSize Then
                    iSize += 50
                    ReDim Preserve PromNal(iSize), NezbDok(iSize), BrPrim(iSize), SifDokNal(iSize), SifProc(iSize), BrNalProc(iSize)
                End If

                ' Example: VIOE 'I12' gives NezbDok 'I' and PromNal '12'. BrPrim receives the
                ' journal code and SifDokNal the journal number.
                SqlStr = Convert.ToString(MySqlDataReader("VIOE"))
                NezbDok(iCountDok) = SqlStr.Substring(0, 1)
                PromNal(iCountDok) = SqlStr.Substring(1)
                BrPrim(iCountDok) = Convert.ToString(MySqlDataReader("Sifra_nal"))
                SifDokNal(iCountDok) = Convert.ToString(MySqlDataReader("Broj_nal"))
            Loop
            .Close()
        End With

        ' Trims to the rows read. With no rows the bound becomes -1, the arrays are empty and
        ' every loop over iSize below runs zero times.
        ReDim Preserve PromNal(iCountDok), NezbDok(iCountDok), BrPrim(iCountDok), SifDokNal(iCountDok)
        iSize = iCountDok

        ' Collects into SifProc/BrNalProc each distinct journal that has at least one row flagged
        ' 'I'. Rows with another flag, or whose journal is already collected, are skipped through
        ' bNeTrebaUst. iCountNalog ends as the last used index, or -1 when none.
        For iCountDok = 0 To iSize
            If NezbDok(iCountDok) = "I" Then
                bNeTrebaUst = False
            Else
                bNeTrebaUst = True
            End If

            For i = 0 To iCountNalog
                If SifProc(i) = BrPrim(iCountDok) AndAlso BrNalProc(i) = SifDokNal(iCountDok) Then
                    bNeTrebaUst = True
                    Exit For
                End If
            Next

            If bNeTrebaUst = False Then
                iCountNalog += 1
                SifProc(iCountNalog) = BrPrim(iCountDok)
                BrNalProc(iCountNalog) = SifDokNal(iCountDok)
            End If
        Next

        ReDim Preserve SifProc(iCountNalog), BrNalProc(iCountNalog)


        ' The copy count applies only when KadeIzv is 'P'; every other destination gets a single
        ' run.
        iKolku = 1
        If KadeIzv = "P" Then iKolku = Konv.TxtVoInt(txtBrKopii.Text)

        For iCountDok = 0 To iSize
            iBrojac = iKolku

            ' For one specific firm, journal code 71 always prints exactly twice regardless of the
            ' copy count.
            If TekParam.KojaFirma = "CALNOREL" Then
                If BrPrim(iCountDok).Trim = "71" Then iBrojac = 2
            End If

            ' MatNalog runs once per copy for each journal and OE pair, passing the VlIzl flag and
            ' the items choice from chStavki.
            For j = 1 To iBrojac
                IzvNal.MatNalog(KadeIzv, BrPrim(iCountDok), SifDokNal(iCountDok), PromNal(iCountDok), "", NezbDok(iCountDok), DaNe.Ne, dnPregStav, pod, "")
            Next
        Next


        ' This whole block, including the tipdok_nezbdok check nested inside it, runs only when
        ' dokrzb_defgrorg is set. It covers only the journals collected above with an 'I' row.
        If iGrupir <> "" Then
            For iCountNalog = 0 To (UBound(SifProc))
                Dim commandDokrZb As SqlClient.SqlCommand = _
                    New SqlClient.SqlCommand("SELECT Count(*) FROM DokrZb Where Sifra_Nal=@SifNal AND Broj_Nal=@BrNal", cn)
                commandDokrZb.Parameters.AddWithValue("@SifNal", SifProc(iCountNalog))
                commandDokrZb.Parameters.AddWithValue("@BrNal", BrNalProc(iCountNalog))

                Dim brPrometiZb As Integer = Konv.ObjVoInt(commandDokrZb.ExecuteScalar)

                ' The grouped-documents report is printed only when DokrZb has rows for that
                ' journal.
                If brPrometiZb > 0 Then
                    IzvMater.PregZbDokr(KadeIzv, "", CDate(Nothing), CDate(Nothing), "", "", "", "", "", "S", DaNe.Da, DaNe.Ne, SifProc(iCountNalog), BrNalProc(iCountNalog), "", Podreduvanje.Nema, "", "", DaNe.Ne, "", "", "", "", "")
                End If
                If sSifNezben.Trim <> "" Then

                    Dim CmL As SqlClient.SqlCommand = _
                    New SqlClient.SqlCommand("SELECT Count(*) FROM Dokr Where Sifra_Nal=@SifNal AND Broj_Nal=@BrNal AND Sifra_Dok IN (" & sSifNezben & ")", cn)
                    CmL.Parameters.AddWithValue("@SifNal", SifProc(iCountNalog))
                    CmL.Parameters.AddWithValue("@BrNal", BrNalProc(iCountNalog))

                    Dim BrPrometi As Integer = Konv.ObjVoInt(CmL.ExecuteScalar)

                    ' A separate MatNalog run, restricted to the tipdok_nezbdok document types, is
                    ' printed only when the journal has such documents.
                    If BrPrometi > 0 Then
                        IzvNal.MatNalog(KadeIzv, SifProc(iCountNalog), BrNalProc(iCountNalog), "", "", "I", DaNe.Ne, DaNe.Da, pod, sSifNezben)
                    End If

                End If
            Next
        End If

        With MySqlCommand1
            .Connection = cn
            .CommandType = CommandType.Text
            ' Second pass: distinct journals of this recap that have GStav rows. The same growth
            ' and trim scheme as above is reused for BrPrim and SifDokNal.
            .CommandText = "SELECT DISTINCT G.Sifra_Nal, G.Broj_Nal FROM GStav G INNER JOIN Nalozi N ON G.Sifra_Nal = N.Sifra_Nal AND G.Broj_Nal = N.Broj_Nal AND N.Broj_Rek = " & BrRek

            MySqlDataReader = .ExecuteReader
        End With

        iCountDok = -1
        iSize = 100
        ReDim BrPrim(iSize), SifDokNal(iSize)

        With MySqlDataReader
            Do While .Read
                iCountDok += 1
                If iCountDok > iSize Then
                    iSize += 50
                    ReDim Preserve BrPrim(iSize), SifDokNal(iSize)
                End If

                BrPrim(iCountDok) = Convert.ToString(MySqlDataReader("Sifra_nal"))
                SifDokNal(iCountDok) = Convert.ToString(MySqlDataReader("Broj_nal"))
            Loop
            .Close()
        End With

        ReDim Preserve BrPrim(iCountDok), SifDokNal(iCountDok)
        iSize = iCountDok

        ' Each such journal gets one review copy per print, independent of txtBrKopii.
        If sDaliPregVoRek <> "N" Then
            For iCountDok = 0 To iSize
                IzvNal.PreglNalog(KadeIzv, BrPrim(iCountDok), SifDokNal(iCountDok), 1, KakovReport.PoUplati,
                                  "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, "")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates recap MAX(Broj_Rek)+1 (1 for an empty table) from the ticked rows and returns its
    ''' number. It returns 0 when no row is ticked or any step fails. Follow-on journal numbers are
    ''' looked up before the transaction starts; all writes then run in one transaction and roll
    ''' back together on error.
    ''' </summary>
    Private Function NapraviRek() As Integer
        Dim MySqlCommand1 As New SqlClient.SqlCommand
        Dim MySqlDataReader As SqlClient.SqlDataReader

        Dim SkTrans As Boolean = False
        Dim MyTrans As SqlClient.SqlTransaction

        Dim BrRek As Integer = 0
        Dim i, j As Integer
        Dim sGreski As String

        Try
            With MySqlCommand1
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT MAX(Broj_Rek) BrRek FROM Rekapitular"

                MySqlDataReader = .ExecuteReader
                Do While MySqlDataReader.Read
                    If Not MySqlDataReader("BrRek") Is DBNull.Value Then
                        BrRek = Convert.ToInt32(MySqlDataReader("BrRek"))
                    End If
                Loop
                MySqlDataReader.Close()
            End With

            BrRek += 1

            Dim BrojNaRedica As Integer
            BrojNaRedica = lstDokum.BrojNaRedici
            Dim j1 As Integer
            ' Sized BrojNaRedica+1, which is enough since j can reach at most BrojNaRedica-1. OrgE
            ' holds document type, AdvE journal code and BroevE journal number for each ticked
            ' row.
            Dim OrgE(BrojNaRedica), AdvE(BrojNaRedica), BroevE(BrojNaRedica), i1 As Integer
            Dim idx1 As Integer = -1
            Dim NemaVo As Boolean

            j = -1

            Dim MaxNal As Integer = 30
            ' Holds the distinct journal codes among ticked rows, starting with 31 slots and
            ' growing by 20. Only Sifra_Nal is compared, so for each code the journal number of
            ' the first ticked row is kept.
            Dim Nal(MaxNal) As Nalozi
            For i = 1 To lstDokum.BrojNaRedici
                If lstDokum.Pole("ok", i) = "+" Then

                    j += 1
                    OrgE(j) = Konv.TxtVoInt(lstDokum.Pole("tipdok", i).Trim)
                    AdvE(j) = Konv.TxtVoInt(lstDokum.Pole("sifnal", i).Trim)
                    BroevE(j) = Konv.TxtVoInt(lstDokum.Pole("brnal", i).Trim)

                    NemaVo = False

                    For j1 = 0 To idx1
                        If Nal(j1).Sifra_Nal = AdvE(j).ToString Then
                            NemaVo = True
                            Exit For
                        End If
                    Next

                    If NemaVo = False Then
                        idx1 += 1

                        If idx1 > MaxNal Then
                            MaxNal += 20
                            ReDim Preserve Nal(MaxNal)
                        End If

                        Nal(idx1).Sifra_Nal = AdvE(j).ToString
                        Nal(idx1).Broj_Nal = BroevE(j).ToString
                    End If

                End If
            Next


            ' With nothing ticked j is -1, the arrays become empty, and the function exits with
            ' its default 0 before any database write.
            ReDim Preserve OrgE(j), AdvE(j), BroevE(j)

            If j < 0 Then
                Msg.Por("NemaDokRekap")
                Exit Function
            End If

            MaxNal = idx1
            ReDim Preserve Nal(MaxNal)
            Dim bw As BazaNalozi
            For i1 = 0 To MaxNal
                ' For each journal code the new journal number is searched from Broj_Nal+1 over at
                ' most 201 candidates, taking the first one BazaNalozi reports as DefiniranNov.
                ' Example: Broj_Nal 12 tries 13, 14 and so on up to 213. If none fits, Broj_Nal
                ' stays '0' and an error line is added later.
                Dim P As Integer = Konv.TxtVoInt(Nal(i1).Broj_Nal) + 1
                Nal(i1).Broj_Nal = "0"
                For j1 = 0 To 200
                    bw = New BazaNalozi
                    bw.Sifra_Nal = Nal(i1).Sifra_Nal
                    bw.Broj_Nal = P
                    If bw.SostObj = SostDataObj.DefiniranNov Then
                        Nal(i1).Broj_Nal = P.ToString
                        Exit For
                    End If
                    P += 1
                Next
            Next

            MyTrans = cn.BeginTransaction
            SkTrans = True
            ' Marking goes by document type and journal. Only unsummarized DOKR rows of a ticked
            ' type that belong to the ticked journal get 'D'.
            Dim sIzraz As String = "UPDATE DOKR SET VoRekap = 'D' WHERE VoRekap IS NULL AND BROJ_NAL IS NOT NULL AND ("
            Dim k2 As Integer
            ' Example: two ticked rows give (SIFRA_DOK = 1 AND SIFRA_NAL = 5 AND BROJ_NAL = 7) OR
            ' (...), all inside the outer parentheses. j is at least 0 here, so the condition list
            ' is never empty.
            For k2 = 0 To j
                If k2 > 0 Then sIzraz += " OR "
                sIzraz += "(SIFRA_DOK = " & Convert.ToString(OrgE(k2)) & " AND SIFRA_NAL = " & Convert.ToString(AdvE(k2)) & " AND BROJ_NAL = " & Convert.ToString(BroevE(k2)) & ")"
            Next
            sIzraz += ")"


            With MySqlCommand1
                .Transaction = MyTrans
                .CommandText = sIzraz
                .ExecuteNonQuery()

                ' The recap row is dated today, formatted by VoSqlDat as month/day/year text.
                .CommandText = "INSERT INTO Rekapitular (Broj_Rek, Datum) VALUES (" & Convert.ToString(BrRek) & ", '" & VoSqlDat(Date.Today) & "')"

                .ExecuteNonQuery()

                For k2 = 0 To j
                    ' Only rows with a positive journal code and number get the recap number. A
                    ' journal ticked under several document types is updated once per row with the
                    ' same values.
                    If (AdvE(k2) > 0 And BroevE(k2) > 0) Then
                        Dim UpdateSql1 As String = "UPDATE NALOZI SET Broj_rek = " & Convert.ToString(BrRek)
                        If chkPost.Checked = True Then UpdateSql1 += ", Datum_nal = '" & VoSqlDat(txtPostDat.Value) & "'"
                        UpdateSql1 += " WHERE Sifra_Nal = " & Convert.ToString(AdvE(k2)) & " AND Broj_Nal = " & Convert.ToString(BroevE(k2))

                        .CommandType = CommandType.Text
                        .CommandText = UpdateSql1
                        .ExecuteNonQuery()
                    End If
                Next

                sGreski = ""
                For i1 = 0 To MaxNal
                    If Konv.TxtVoInt(Nal(i1).Broj_Nal) > 0 Then
                        ' Each code whose search found a number gets a new journal dated tomorrow
                        ' with Sts_kniz 'N' and VleguvaVoRekap 'D', which DrugoLoad's filter does
                        ' not exclude. Codes without a number are listed in sGreski and shown
                        ' after the commit instead of failing the transaction.
                        .CommandText = "INSERT INTO NALOZI (Sifra_nal, Broj_nal, Datum_nal, Sts_kniz, VleguvaVoRekap) VALUES (" & Nal(i1).Sifra_Nal & ", " & Nal(i1).Broj_Nal & ", '" & VoSqlDat(Date.Today.AddDays(1)) & "', 'N', 'D')"
                        .ExecuteNonQuery()
                    Else
                        sGreski += "Ne e otvoren nov nalog za tip " + Nal(i1).Sifra_Nal + ControlChars.CrLf
                    End If
                Next

                MyTrans.Commit()
                SkTrans = False

            End With

            ' After the commit the list and editors are emptied but not reloaded, and the new
            ' number is appended to the heading label.
            lstDokum.BrisiLista()
            txtSifNal.Text = ""
            txtBrNal.Text = ""
            txtTipDok.Text = ""
            txtOk.Text = ""
            txtBrDok.Text = ""
            txtDatNal.Text = ""

            If sGreski <> "" Then MsgBox(sGreski)

            lblNslLst.Text += " " + Convert.ToString(BrRek)
            NapraviRek = BrRek
        Catch ex As Exception
            ' SkTrans is true only between BeginTransaction and Commit, so rollback runs only for
            ' failures inside that span. The function then returns 0.
            If SkTrans = True Then
                MyTrans.Rollback()
            End If
            MessageBox.Show(ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Formats a date as month/day/year text with month and day zero-padded. For example, month 3
    ''' and day 5 give '03/05/' followed by the unpadded year.
    ''' </summary>
    Private Function VoSqlDat(ByVal dDatum As Date) As String
        Dim Temp As String
        Temp = CStr(Month(dDatum))
        If Len(Temp) = 1 Then Temp = "0" & Temp
        VoSqlDat = Temp & "/"
        Temp = CStr(DateAndTime.Day(dDatum))
        If Len(Temp) = 1 Then Temp = "0" & Temp
        VoSqlDat = VoSqlDat & Temp & "/"
        Temp = CStr(Year(dDatum))
        VoSqlDat += Temp
    End Function

    ''' <summary>
    ''' Trimming keeps IzvrsiPrikaz's empty check and integer conversion from being thrown off by
    ''' surrounding spaces.
    ''' </summary>
    Private Sub txtBrRekap_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRekap.Validated
        txtBrRekap.Text = txtBrRekap.Text.Trim
    End Sub

    ''' <summary>
    ''' '+' or '.' ticks, and '-' or a whitespace key clears. Either way every row of the same
    ''' journal changes together through MarkirajDrDok, and the cursor moves to the next row. Other
    ''' keys reach the box unhandled.
    ''' </summary>
    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOk.KeyPress
        Dim Zn As String = e.KeyChar

        If Zn = "+" Or Zn = "." Then
            txtOk.Text = "+"
            MarkirajDrDok(True, lstDokum.Pole("sifnal"), lstDokum.Pole("brnal"))
            e.Handled = True
            lstDokum.OdiVoNarednaRedica()
        ElseIf Zn = "-" Or Zn.Trim = "" Then
            txtOk.Text = " "
            MarkirajDrDok(False, lstDokum.Pole("sifnal"), lstDokum.Pole("brnal"))
            e.Handled = True
            lstDokum.OdiVoNarednaRedica()
        End If
    End Sub

    ''' <summary>
    ''' Sets or clears the tick on every list row whose journal code and number match the given
    ''' values, compared as text, so all document types of one journal go into a recap together.
    ''' </summary>
    Private Sub MarkirajDrDok(ByVal Treba As Boolean, ByVal SifNal As String, ByVal BrNal As String)

        Dim i As Integer

        With lstDokum
            For i = 1 To .BrojNaRedici
                If .Pole("sifnal", i) = SifNal And .Pole("brnal", i) = BrNal Then
                    If Treba Then
                        .Stavi("ok", i, "+")
                    Else
                        .Stavi("ok", i, " ")
                    End If
                End If
            Next
        End With
    End Sub

    Private Sub txtOk_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOk.KeyDown
        If e.KeyCode = Keys.Delete Then
            e.Handled = True
        End If
    End Sub

End Class
