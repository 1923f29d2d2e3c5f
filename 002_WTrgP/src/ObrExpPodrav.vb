' Collects a firm code, organisational units, a date range, an exchange rate, document types and
' two options, then writes up to four text files into the PatekaRaskn folder. Eksportiraj checks
' the rate and the firm code first. It then optionally exports PATNICI to PUTNIK.txt and stock
' quantities to ZALIHE.txt. It always exports KOMINT to PARTNER.TXT and sales to FPRODAJA.txt. A
' single SqlCommand on the shared connection cn is reused for every step. Because of that, each
' step resets its command type, text and parameters.
Imports System.Data.SqlClient
Public Class ObrExpPodrav

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' The comma-separated TekParam.TipDokProd is split once, so "A,B" becomes {"A","B"}; DrugoLoad
    ''' uses it to pre-check document types.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox("+")
    Private WithEvents txtKojaFirma As New StrTextBox(2, "1433", False, Nothing)
    Private lblKojaFirma As New Label
    Private lblOpisFirma As New Label
    Private WithEvents chkPat As New OpstCheckBox
    Private WithEvents chkZaliha As New OpstCheckBox
    Private WithEvents txtDatZal As New DatumTextBox
    Private lblPat As New Label
    Private lblZaliha As New Label
    Private lblDatZal As New Label
    Private iGreska As Integer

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
        Return True
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
            NadoluTekMe()
            DodPoleOpisMe("prazen", 2, lblKojaFirma, txtKojaFirma, lblOpisFirma, 30)

            NadoluTekMe()
            DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)

            NadoluTekMe(3.2)
            DodPoleMe("m-datdok", 8, lblDatOd, txtDatOd)
            ' The end date goes to the right of the start date and reuses lblDatOd, so the range
            ' appears as one labelled row.
            DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
            DodPoleMe("m-kurs", 8, lblKurs, txtKurs)

            NadoluTekMe(0.5)
            DodPoleMe("prazen", 16, lblZaliha, chkZaliha)
            DodPoleMe("prazen", 16, lblPat, chkPat)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.9)
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' The document type list must be filled from sp_PodigniMatTipDok before CekirajOdLista can
    ''' check the defaults held in sTipDokProd.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        lstOrgEd.Height = 110
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)

        lblZaliha.Text = resTek.GetStrRob("cmd-prik")
        chkZaliha.Text = resTek.GetStrRob("p-zaliha")
        chkPat.Text = resTek.GetStrRob("m-patnici")
        lblOpisFirma.Text = resTek.GetStrRob("m-podr_bel")

        ' The message area moves down by 50 and shrinks by 50, so its bottom edge stays where it
        ' was.
        TekstPoraki.Top += 50
        TekstPoraki.Height -= 50

        Me.ActiveControl = txtKojaFirma
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
        Me.ActiveControl = cmdKraj
    End Sub

    Private Sub Eksportiraj()
        Dim cmdDt As New SqlCommand
        Dim cmdTmp As SqlCommand
        Dim sTipDk As String
        Dim SoKoi As String
        Dim KojaFirma As String
        Dim StrPom As String
        Dim bImaPat As Boolean = False
        Dim bImaKomint As Boolean = False

        sTipDk = lstTipDokProd.DajCekirani
        SoKoi = lstOrgEd.DajCekirani
        KojaFirma = txtKojaFirma.Text

        ' A rate below 1, such as 0 or 0.5, stops the export before any database work is done.
        If Konv.TxtVoDec(txtKurs.Text) < 1 Then
            MsgBox("VNESI KURS")
            Exit Sub
        End If

        If txtKojaFirma.Text = "" Then
            MsgBox("VNESI KOJA FIRMA")
            Exit Sub
        End If

        Try
            If chkPat.Checked Then
                With cmdDt
                    .Connection = cn
                    .CommandTimeout = 500
                    .CommandType = CommandType.Text
                    ' Global (##) temp tables are shared by all sessions, so this CREATE fails if
                    ' one is left over; bImaPat is set only after it succeeds, so the handler
                    ' drops only what this run made.
                    .CommandText = "CREATE TABLE ##tmpPat " _
                                & "(Firma CHAR(6), Sifra_Pat CHAR(8), ImePat CHAR(40), " _
                                & "Mesto CHAR(35), Zemja CHAR(3), OrgEd CHAR(8), " _
                                & "DatDo CHAR(8), DatOd char(8), OznG char(1), OznSm char(1))"
                    .ExecuteNonQuery()
                    bImaPat = True
                    ' Each PATNICI row gets the firm code in the first column and 'MK' as its
                    ' country; the remaining columns are empty strings.
                    .CommandText = "INSERT INTO ##tmpPat " _
                                & "SELECT @KojaFirma, SIFRA_Pat, IMEPAT, SMESTO, 'MK', '', '', '', '', '' " _
                                & "FROM PATNICI"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@KojaFirma", KojaFirma))

                    .ExecuteNonQuery()

                    ' bcp runs as a separate process under its own login, and it can read this
                    ' table only because the table is global; -c writes character data.
                    StrPom = "bcp ##tmpPat out " _
                    & PatekaRaskn & "PUTNIK.txt -c -C850 -S" _
                    & ImeNaSQLServerot _
                    & " -U" & ImeNaUserot & " -P" & Passwordot
                    ' With Wait set to True, Shell blocks until bcp exits, so the file is finished
                    ' before the next step starts.
                    Shell(StrPom, AppWinStyle.MaximizedFocus, True)
                
                    TekstPoraki.Text &= "Prefrleni se patnici" & vbCrLf
                    ' DoEvents lets the progress text repaint during the long export.
                    Application.DoEvents()
                End With
            End If

            If chkZaliha.Checked Then
                ' cmdTmp refers to the same object as cmdDt, so everything set here carries over
                ' into the later steps.
                cmdTmp = cmdDt
                With cmdTmp
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Citaj_ZalihaNaDatSamoKolic"
                    .Parameters.Clear()
                    ' An empty selection is sent as NULL rather than as an empty string.
                    .Parameters.Add(New SqlParameter("@KoiOE", IIf(SoKoi = "", DBNull.Value, SoKoi)))
                    .Parameters.Add(New SqlParameter("@Datum", txtDatDo.Value))
                    .Parameters.Add(New SqlParameter("@KojaFirma", KojaFirma))
                End With
                ' The procedure's result set is written to ZALIHE.txt with commas between fields.
                SrvTxt.StaviVoTxt(cmdDt, PatekaRaskn & "ZALIHE.txt", DaNe.Ne, ",")

                TekstPoraki.Text &= "Prefrleni se zalihi" & vbCrLf
                Application.DoEvents()
                cmdTmp = Nothing
            End If

            'frlbanje kominti
            With cmdDt
                ' The partner export runs on every pass, whatever the checkboxes say.
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                .CommandText = "CREATE TABLE ##TMPKomint " _
                            & "(SIFRA_Kup CHAR(10), Sifra_3K CHAR(4), GRAD CHAR(35), " _
                            & "ZEMJA CHAR(3), IMEKUP CHAR(40), PRET CHAR(6), " _
                            & "TELEFON CHAR(16), FAH CHAR(10), POSTA CHAR(10), " _
                            & " REGION CHAR(3), ADRESA CHAR(35), DDV CHAR(16), DOBAV CHAR(10))"
                .ExecuteNonQuery()
                bImaKomint = True
                ' Codes are prefixed with the firm code and a hyphen, so firm "12" and code "100"
                ' give "12-100"; rows whose KDrugo3 is null are skipped, and SUBSTRING trims
                ' values to the column widths.
                .CommandText = "INSERT INTO ##TMPKomint " _
                            & "SELECT @KojaFirma + '-'+SIFRA_KUP, CAST(KDrugo3 AS CHAR(4)), SMESTO, " _
                            & "SUBSTRING(IspZemja,1,3), IMEKUP, ' ', SUBSTRING(TELEFON,1,16), ' ', " _
                            & " POSTA, ' ', SUBSTRING(ADRESA,1,35), DANOCEN, ' ' " _
                            & "FROM KOMINT WHERE KDrugo3 IS NOT NULL "
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KojaFirma", KojaFirma))
                .ExecuteNonQuery()

                StrPom = "bcp ##TMPKomint out " _
                    & PatekaRaskn & "PARTNER.TXT -c -C850 -S" _
                    & ImeNaSQLServerot _
                    & " -U" & ImeNaUserot & " -P" & Passwordot
                Shell(StrPom, AppWinStyle.MaximizedFocus, True)

                TekstPoraki.Text &= "Prefrleni se komintentite" & vbCrLf
                Application.DoEvents()
            End With


            With cmdDt
                ' The connection is still set from before, but CommandType has to switch back
                ' because the previous block left it as Text.
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandText = "sp_ProdazbaPodrav"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KoiOE", IIf(SoKoi = "", DBNull.Value, SoKoi)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                ' The rate goes to the procedure as the text the user typed.
                .Parameters.Add(New SqlParameter("@Kurs", txtKurs.Text))
                .Parameters.Add(New SqlParameter("@TipDokProd", IIf(sTipDk = "", DBNull.Value, sTipDk)))
                .Parameters.Add(New SqlParameter("@KojaFirma", KojaFirma))
            End With
            SrvTxt.StaviVoTxt(cmdDt, PatekaRaskn & "FPRODAJA.txt", DaNe.Ne, ",")

            TekstPoraki.Text &= "Prefrlena e proda`bata" & vbCrLf
            Application.DoEvents()

            ' Dropping both tables lets the next run create them again, and clearing the flags
            ' keeps the handler from trying to drop them a second time.
            With cmdDt
                .CommandType = CommandType.Text
                ' ##TMPPat was created only when chkPat was checked.
                If chkPat.Checked Then
                    .CommandText = "DROP TABLE ##TMPPat"
                    .ExecuteNonQuery()
                    bImaPat = False
                End If

                .CommandText = "DROP TABLE ##TMPKomint"
                .ExecuteNonQuery()
                bImaKomint = False
            End With

            cmdDt = Nothing
        Catch exc As Exception
            MessageBox.Show(exc.Message)
            ' Tables made by this run are removed so the next run can create them again.
            Try
                ' Errors raised while dropping are swallowed, so the user sees only the message of
                ' the original failure.
                With cmdDt
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .Parameters.Clear()
                    If bImaPat Then
                        .CommandText = "DROP TABLE ##TMPPat"
                        .ExecuteNonQuery()
                    End If
                    If bImaKomint Then
                        .CommandText = "DROP TABLE ##TMPKomint"
                        .ExecuteNonQuery()
                    End If
                End With
            Catch
            End Try
        End Try
    End Sub

End Class
