' Stages rows from an external file into the database so that stored procedures can turn them into
' entries, prices, orders or documents. The file can be an Excel workbook, an XML file or a text
' file. Each data row is read field by field, following a definition loaded through
' sp_podigni_importDef, and sent as one sp_import_vrednosti call tagged with a token stamp, the
' import name, the bare file name and a row number. The import button drives cmdOdnadvor_Click,
' then FizickiImportOdnadvor, then one Protrcaj* method per format, then a per-sheet or per-table
' Fizicki* reader that builds each call with GlavaPoleInsert, DodajPoleInsert and DodajRedUspeh or
' DodajRedGreska. After a successful read the file is moved into a Log subfolder. Excel reads
' leave the last token and an optional follow-up query in shared fields, and these fields feed
' CistoProcitajVoDataSet and the public properties.
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Globalization
Public Class ObrImpTxtKalk

    ''' <summary>
    ''' Starts as fixed width. The first constructor switches it to Excel when def_import_tip is
    ''' "E", and the second constructor sets it directly. Any value other than Excel_F or Xml_F goes
    ''' down the text path.
    ''' </summary>
    Private bTekImportFormat As ImportFormati = ImportFormati.Txt_FixWidth

    ''' <summary>
    ''' Txt_TabDelimited and Txt_FixWidth take the same branch in FizickiImportOdnadvor. Whether a
    ''' text line is split on tabs or cut by positions is decided by the DaliTabDel column of the
    ''' definition, not by this enum.
    ''' </summary>
    Public Enum ImportFormati
        Excel_F
        Txt_FixWidth
        Txt_TabDelimited
        Xml_F
    End Enum

    ''' <summary>
    ''' Holds one parsed field value. DodajPoleInsert reads only the member that matches
    ''' TypPoleVcit, so values left over in the other members from an earlier field are ignored.
    ''' </summary>
    Private Structure sPoleVcit
        Dim TypPoleVcit As sTypPoleVcit
        Dim PoleStr As String
        Dim PoleDat As Date
        Dim PoleNum As Decimal
    End Structure

    ''' <summary>
    ''' The reading loops set typPrazno as a reset before each field, and every branch then
    ''' overwrites it. If typPrazno ever reached DodajPoleInsert, it would be sent as a "C"
    ''' parameter carrying PoleStr.
    ''' </summary>
    Public Enum sTypPoleVcit
        typPrazno
        typString
        typDatum
        typNumeric
    End Enum

    ''' <summary>
    ''' Default folder shown in the path box. NacrtajEkran picks it according to whether an import
    ''' name was passed in from outside.
    ''' </summary>
    Private PatekaZaFajlovi As String

    ''' <summary>
    ''' Default organisational unit for orders. It is replaced by the txtOrgEd value when the
    ''' DaliOrgEd_ImpNar parameter is "D".
    ''' </summary>
    Private bSifOe As String = "1"
    Private bSifNar As String = "21"

    ''' <summary>
    ''' Field initialisers run on construction, so these parameters are read once per form instance.
    ''' Only the exact trimmed value "D" (or "E" for the import type) turns an option on.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' When this is not "D", the import button cmdOdnadvor is added to the path group. An import
    ''' name from outside also adds it.
    ''' </summary>
    Private ImpPoMaster As String = TekParam.ZemiStr("Imp_Po_Master").Trim
    ''' <summary>
    ''' "D" shows the organisational-unit field. It also makes that field mandatory in
    ''' cmdImportNar_Click and gives it the first focus in DefKontrola.
    ''' </summary>
    Private bDaliOrgEd_ImpNar As String = TekParam.ZemiStr("DaliOrgEd_ImpNar").Trim
    Private bDefImportTip As String = TekParam.ZemiStr("def_import_tip").Trim
    ''' <summary>
    ''' Non-empty only through the second constructor. It fixes the import name and hides the radio
    ''' choice, the order button and the compare button. It also selects the other default folder.
    ''' </summary>
    Private bImeImpOdnadvor As String = ""
    ''' <summary>
    ''' Taken from the VratiSoKomanda column of the first definition row while Excel rows are read.
    ''' It is never reset, so once it is non-empty, CistoProcitajVoDataSet runs after every later
    ''' sheet.
    ''' </summary>
    Private bPoslVratiSoKomanda As String = ""
    ''' <summary>
    ''' Result of the follow-up query. It stays Nothing until CistoProcitajVoDataSet runs and is
    ''' replaced by a new DataSet on each run.
    ''' </summary>
    Private bacVratiData As DataSet

    ''' <summary>
    ''' Set to each Excel sheet's own token as that sheet starts, so after a workbook it holds the
    ''' last sheet's token. The XML and text paths do not change it.
    ''' </summary>
    Private bPoslTokenStamp As Long

    ''' <summary>
    ''' Constructor for menu use. The import name then comes from the firm code or from the radio
    ''' buttons.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This runs after the field initialisers, so bDefImportTip already holds the parameter
        ' value here.
        If bDefImportTip = "E" Then bTekImportFormat = ImportFormati.Excel_F

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructor for callers that fix both the import name and the file format. Its import name
    ''' takes priority in FizickiImportOdnadvor.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wImeImp As String, ByVal wTekImportFormat As ImportFormati)
        MyBase.New("", AktMoznost)

        InitializeComponent()
        bImeImpOdnadvor = wImeImp
        bTekImportFormat = wTekImportFormat
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Builds the form top-down through the base layout helpers, so each group appears in call
    ''' order. cmdOdnadvor and cmdSporedba are positioned from cmdBrowFile and cmdImportNar, so they
    ''' must stay after those controls are placed.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 2
        NovContainer(pnlLev)

        ' Same flag as in DefKontrola and cmdImportNar_Click. All three must agree on it, or the
        ' order would be saved without the unit that was entered.
        If bDaliOrgEd_ImpNar = "D" Then
            NovGroup(grBoxOrgEd)
            DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 20)
            ZavrsiGroup(390)
        End If

        ' FizickiImportOdnadvor consults rbPriem only when both of these conditions hold, so the
        ' radio group is shown in exactly the cases where it matters.
        If bImeImpOdnadvor = "" AndAlso KojaFirma <> "ELBELIA" Then
            NovGroupRadio(grboxOpc, pnlLev, "")
            DodPoleRadio("priem", rbPriem)
            DodPoleRadio("meni-cena", rbCeni)

            ZavrsiGroupRadio(390)
        End If


        'Dodavanje na patekata-----------------------------------------------------------
        NovGroup(grboxPateka)
        NadoluTek(0.5)

        DodPole(PrefixNeKod & "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True

        ' Menu use and external use start the browse dialog in different folders.
        If bImeImpOdnadvor = "" Then
            PatekaZaFajlovi = "C:\ImpTxt\"
        Else
            PatekaZaFajlovi = "C:\ImpGen\"
        End If

        txtPatekaExcel.Font = New Font(TekProm.fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi

        txtPatekaExcel.Location = New Drawing.Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y)

        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
        End With

        ' cmdOdnadvor is the only control in the form that starts FizickiImportOdnadvor. When
        ' Imp_Po_Master is "D" and no external name is set, it is not added to the group.
        If ImpPoMaster <> "D" OrElse bImeImpOdnadvor <> "" Then
            'Ovoj button go pravam po povicok
            With cmdOdnadvor
                .Text = resTek.GetStrRob("m-importiraj")
                .BackColor = Color.LightYellow
                .Height *= 2

                ' Placed 5 pixels to the right of the browse button, on the same row, at double
                ' height.
                .Left = cmdBrowFile.Left + cmdBrowFile.Width + 5
                .Top = cmdBrowFile.Top
                .Width += 10
                grboxPateka.Controls.Add(cmdOdnadvor)
            End With
        End If
        NadoluTek(0.3)


        'Import narachka
        DodButton("spremi-predpriem", 15, cmdImportNar)
        With cmdImportNar
            .BackColor = Color.LightPink
            .Height *= 2
            ' Hidden for external use. rbPriem_CheckedChanged also toggles this button when the
            ' radio selection changes.
            If bImeImpOdnadvor <> "" Then .Visible = False
        End With


        ' The compare button exists only for menu use. Its left edge is set to the right edge of
        ' cmdImportNar.
        If bImeImpOdnadvor = "" Then
            DodButton("p-pregl_sporedba", 15, cmdSporedba)
            With cmdSporedba
                .BackColor = Color.LightYellow
                .Height *= 2

                .Left = cmdImportNar.Left + cmdImportNar.Width
                .Top = cmdImportNar.Top
            End With
        End If

        ZavrsiGroup(600)

        Dim fontGolem As Font
        ' Larger font shared by the preview line and all five counter pairs.
        fontGolem = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)

        NovBezGroup()
        ' Preview line that shows the current text line or the first field values while rows are
        ' read.
        DodLabelaMe("prazen", lbltxtNestoGledaj)
        lbltxtNestoGledaj.Font = fontGolem
        lbltxtNestoGledaj.Width = 700

        ' Counter pair 1 serves the Excel and text readers and XML table 1. Pairs 2 to 5 serve XML
        ' tables 2 to 5, and OdrediOvdeBrojac sends every later table to pair 5.
        DodPoleMe(PrefixNeKod & "#", 40, lblBrojac, lbltxtBrojac)
        lblBrojac.AutoSize = True
        lblBrojac.Font = fontGolem
        lbltxtBrojac.Left = lbltxtBrojac.Left + 5
        lbltxtBrojac.Font = fontGolem

        ' Later pairs copy pair 1's font and left edge so the five counters line up in one column.
        DodPoleMe(PrefixNeKod & " ", 40, lblBrojac2, lbltxtBrojac2)
        lblBrojac2.AutoSize = True
        lblBrojac2.Font = lblBrojac.Font
        lbltxtBrojac2.Left = lbltxtBrojac.Left
        lbltxtBrojac2.Font = lbltxtBrojac.Font


        DodPoleMe(PrefixNeKod & " ", 40, lblBrojac3, lbltxtBrojac3)
        lblBrojac3.AutoSize = True
        lblBrojac3.Font = lblBrojac.Font
        lbltxtBrojac3.Left = lbltxtBrojac.Left
        lbltxtBrojac3.Font = lbltxtBrojac.Font

        DodPoleMe(PrefixNeKod & " ", 40, lblBrojac4, lbltxtBrojac4)
        lblBrojac4.AutoSize = True
        lblBrojac4.Font = lblBrojac.Font
        lbltxtBrojac4.Left = lbltxtBrojac.Left
        lbltxtBrojac4.Font = lbltxtBrojac.Font


        DodPoleMe(PrefixNeKod & " ", 40, lblBrojac5, lbltxtBrojac5)
        lblBrojac5.AutoSize = True
        lblBrojac5.Font = lblBrojac.Font
        lbltxtBrojac5.Left = lbltxtBrojac.Left
        lbltxtBrojac5.Font = lbltxtBrojac.Font
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Widens the form by 300 pixels. It hides the base cmdObrabotka, because importing runs
    ''' through cmdOdnadvor. For the special firm code it also hides the compare and order buttons.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)

        Me.Width = Me.Width + 300
        pnlLev.Width = pnlLev.Width + 300

        cmdObrabotka.Visible = False
        If KojaFirma = "ELBELIA" Then
            cmdSporedba.Visible = False
            cmdImportNar.Visible = False
        End If

        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    ''' <summary>
    ''' The base processing action only shows a message. Imports run from cmdOdnadvor_Click instead.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        MsgBox("Function not supported")

        DefKontrola()
    End Sub

    ''' <summary>
    ''' Chooses the import name, splits the path and asks before re-importing a known file. It then
    ''' clears the counters, dispatches by format and moves the file to Log when the read succeeds.
    ''' </summary>
    Private Function FizickiImportOdnadvor() As Boolean
        lblBrojac.Text = "#"
        lbltxtBrojac.Text = ""
        lbltxtNestoGledaj.Text = ""
        Dim wImeImp As String
        ' Priority order: an external name, then the fixed name for the special firm code, then
        ' "purcm" or "price" from the radio buttons.
        If bImeImpOdnadvor <> "" Then
            wImeImp = bImeImpOdnadvor
        ElseIf KojaFirma = "ELBELIA" Then
            wImeImp = "talratix"
        Else
            If Me.rbPriem.Checked Then wImeImp = "purcm" Else wImeImp = "price"
        End If


        'Skratki mi trgna go path-ot 
        Dim wTekPath As String = txtPatekaExcel.Text.Trim
        Dim wCistoImeFile As String
        Dim wFolderot As String
        wFolderot = ""
        ' The bare file name becomes @Ext_Vrska in every staged row. The folder part is used later
        ' to build the Log path.
        wCistoImeFile = OcistiPath(wTekPath, wFolderot)

        'Proveri dali go ima importiran ovoj fajl vo baza
        Dim wToken As Long
        ' The check matches on import name and bare file name only, so the same file name in
        ' another folder counts as already imported. If the lookup call throws, ImaLiImportExt
        ' returns False and the import goes ahead without asking.
        If ImaLiImportExt(wImeImp, wCistoImeFile, wToken) AndAlso wToken > 0 Then
            ' Norrelor defaults to No here. Declining returns before any row is written.
            If Not Msg.Norrelor("import-veke-napraven", "", DaNe.Ne, True) Then
                Return False
            End If
        End If


        Dim wUspehDok As Boolean = False
        ' Clears the text and the pink error colouring that an earlier XML run may have left on
        ' the counters.
        OcistiBrojaci()

        Dim wUspeh As Boolean = False

        If bTekImportFormat = ImportFormati.Excel_F Then
            wUspeh = ProtrcajMultiSheetExcel(wTekPath, wImeImp, wCistoImeFile, wFolderot, wUspehDok)
        ElseIf bTekImportFormat = ImportFormati.Xml_F Then
            wUspeh = ProtrcajMultiTabeli_XML(wTekPath, wImeImp, wCistoImeFile, wFolderot, wUspehDok)

        Else
            wUspeh = ProtrcajZapameti_TXT(wTekPath, wImeImp, wCistoImeFile, wFolderot, wUspehDok)
        End If

        ' For text files wUspeh reflects only the staging read. It does not depend on whether the
        ' user confirmed the database step or on that step's result.
        If wUspeh Then
            ' The full path from the text box is the source of the move, and the bare name is the
            ' target name inside Log.
            staviVoLog(wFolderot, wTekPath, wCistoImeFile)
        End If

        DefKontrola()
    End Function

    ''' <summary>
    ''' Loads the sheet map and switches the thread culture to en-US for the duration of the Excel
    ''' automation. It then opens the workbook, reads every sheet through
    ''' FizickiProcitaj_Sheet_EXCEL and combines the results, and finally releases the COM objects
    ''' and restores the culture.
    ''' </summary>
    Private Function ProtrcajMultiSheetExcel(ByVal wImeFile As String, ByVal wImeImp As String, ByVal wCistoImeFile As String, ByVal wFolderot As String, ByRef wUspehDok As Boolean) As Boolean
        Dim tabelaSheet As DataTable

        tabelaSheet = VratiSheet(wImeImp)

        Dim WasChancedCulture As Boolean = False
        Dim LastCulture As String = Thread.CurrentThread.CurrentCulture.ToString()
        ' Only a culture other than en-US is switched. The original is remembered by name and
        ' rebuilt at the end.
        If Thread.CurrentThread.CurrentCulture.LCID <> New CultureInfo("en-US").LCID Then
            Dim cultMy As New CultureInfo("en-US")

            Thread.CurrentThread.CurrentCulture = cultMy
            WasChancedCulture = True
        End If

        Dim oBook As Excel.Workbook

        Dim bUspeh As Boolean = True
        Try
            Dim wApp As New Excel.Application

            Try
                wImeFile = wImeFile.Trim
                oBook = wApp.Workbooks.Open(wImeFile)

                'Za sekoj sheet
                For Each wTekSheet As Excel.Worksheet In oBook.Sheets
                    ' "And" does not short-circuit, so every sheet is still read after an earlier
                    ' one fails. The result is True only if all sheets succeed.
                    bUspeh = bUspeh And FizickiProcitaj_Sheet_EXCEL(wImeImp, wCistoImeFile, wTekSheet, tabelaSheet)
                Next wTekSheet

            Catch ex As Exception
                MsgBox(ex.Message)
                bUspeh = False
            Finally
                ' Each release has its own Try, so a failure closing the book cannot stop Excel
                ' from quitting. The empty catch also covers oBook still being Nothing when Open
                ' threw.
                Try
                    oBook.Close(False)
                    Osl_COM_Obj(oBook)
                Catch
                End Try
                Try
                    wApp.Quit()
                    Osl_COM_Obj(wApp)
                Catch
                End Try

                ' Forces collection and finalisation so that COM wrappers not released explicitly
                ' are freed and the Excel process can exit.
                GC.Collect() 'Javi GC da release-ni go site objekti koi ne gi koristam.
                GC.WaitForPendingFinalizers()
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            bUspeh = False
        End Try

        ' Both failure paths are caught above, so the culture is restored whether or not the read
        ' succeeded.
        If WasChancedCulture Then
            Thread.CurrentThread.CurrentCulture = New CultureInfo(LastCulture)
        End If

        Return bUspeh
    End Function

    ''' <summary>
    ''' Reads one worksheet into staging. The sheet is mapped by index to a definition key, and the
    ''' definition gives header rows to skip, the key column and how many consecutive blank rows end
    ''' the sheet. A row counts as blank when its key column is empty; blank rows are not inserted.
    ''' </summary>
    Private Function FizickiProcitaj_Sheet_EXCEL(ByVal wImeImp As String, ByVal wCistoImeFile As String, ByVal oWS As Excel.Worksheet, ByVal tabelaSheet As DataTable) As Boolean
        Dim wImeSheet As String = VratiSheetOdIndex(oWS.Index, tabelaSheet)

        Dim cmdInsert As SqlCommand
        Dim cTekPole As sPoleVcit

        Dim oRng As Excel.Range
        Dim wZapis As Integer
        Dim wPraznaLin As Integer
        Dim wTekTipPole As Char
        Dim wPraznoSratei As String
        Dim wTekFormatDat, wTekFormatDec As String

        Dim wNazivSheet As String = oWS.Name
        Dim wIndexSheet As Integer = oWS.Index

        ' With no matching definition, sheet 1 is an error, while any other sheet is skipped as a
        ' success. Extra sheets therefore do not fail the workbook.
        If wImeSheet = "" Then
            If oWS.Index = 1 Then
                'Prv sheet nema defnicija. Zatoa pusti error
                MsgBox("Nedefiniran import za sheet broj " & wIndexSheet & " so ime " & wNazivSheet)
                Return False
            Else
                Return True
            End If
        End If

        'Procitaj ja definicijta za ovoj sheet
        Dim TabDef As DataTable
        If Not ProcitajDef(wImeImp, TabDef, wImeSheet) Then
            MsgBox("Ne moze da se procita definicijata na importot " & wImeImp & " za sheet broj " & wIndexSheet & " so ime " & wNazivSheet)
            Return False
        End If

        Dim DaliBrojacEntering As Boolean = False

        Dim wTekImeImp As String

        InsertCmdInic(cmdInsert)


        Dim wLastRow As Integer
        Dim wLastCol As Integer
        ' Rows.Count is the full row count of the worksheet grid, not the used range. The loop
        ' therefore depends on the blank-row stop to end early.
        wLastRow = oWS.Rows.Count
        wLastCol = oWS.Columns.Count

        Dim wBrojDef As Integer
        wBrojDef = TabDef.Rows.Count

        Dim RedDef As DataRow

        ' The first definition row carries the sheet-level settings that apply to all of the
        ' sheet's rows.
        RedDef = TabDef.Rows(0)

        Dim wBrLinijiPrefatiDen As Integer = ObjVoInt(RedDef.Item("NaslovLinii_Skokni")) 'redovi-zaglava
        ' Example: with NaslovLinii_Skokni = 2, reading starts at row 3. Negative values are
        ' treated as 0.
        If wBrLinijiPrefatiDen < 0 Then wBrLinijiPrefatiDen = 0

        Dim wPrazniLin_Stop As Integer = ObjVoInt(RedDef.Item("PrazniLinii_E_Kraj")) 'Kolku prazni linii po red oznacuvaat kraj
        ' Zero or a negative value becomes 1, so the first blank key row ends the sheet. With 3,
        ' blank rows 10 and 11 followed by data on row 12 reset the run to 0, and only three blank
        ' rows in a row stop the loop.
        If wPrazniLin_Stop <= 0 Then wPrazniLin_Stop = 1

        wTekImeImp = ObjVoStr(RedDef.Item("Pole_Neprazno"))
        ' Upper-cased here and compared with ImePole.ToUpper, so the key column is matched
        ' case-insensitively.
        wTekImeImp = wTekImeImp.Trim.ToUpper
        If wTekImeImp = "" Then
            MsgBox("Ne e definirano imeto na poleto POLE_NEPRAZNO vo definicijata na importot " & wImeImp & " za sheet broj " & oWS.Index & " so ime " & wNazivSheet)
            Return False
        End If
        RedDef = Nothing


        Dim DaliImaPraznoPole As Boolean = False

        wZapis = 1
        Dim DaliProcitalUspeshno As Boolean = True

        wPraznaLin = 0

        ' Each sheet gets its own token. A workbook with three sheets therefore produces three
        ' staging batches.
        Dim wTokenCetiri As Long = ObjVoInt64(UnvTokenStamp.DajTokenStamp())
        bPoslTokenStamp = wTokenCetiri

        ' One timestamp is used for every row of the sheet.
        Dim wSegVreme As DateTime = Date.Now
        Dim wImeKolo As String = ""

        For wRedBroj As Integer = (wBrLinijiPrefatiDen + 1) To wLastRow
            DaliProcitalUspeshno = True
            DaliImaPraznoPole = False

            lbltxtBrojac.Text = wRedBroj.ToString & " (" & wNazivSheet & ")"
            lbltxtNestoGledaj.Text = ""
            Application.DoEvents()

            'Glava-ta
            GlavaPoleInsert(cmdInsert, wTokenCetiri, wImeImp, wCistoImeFile, wSegVreme, wZapis, wNazivSheet, wIndexSheet, 0)

            Try
                'Za sekoe pole, procitaj ja vrednosta.
                For wRbrDef As Integer = 0 To wBrojDef - 1
                    RedDef = TabDef.Rows(wRbrDef)
                    If wRbrDef = 0 Then
                        ' Read again from the first definition row on every data row, so the value
                        ' stays current after the loop.
                        bPoslVratiSoKomanda = ObjVoStr(RedDef.Item("VratiSoKomanda")).Trim
                    End If

                    wImeKolo = ObjVoStr(RedDef.Item("ImePole")).Trim

                    ' RbrPole is the 1-based worksheet column passed to Cells(row, column).
                    Dim wTekRbrPol As Integer = ObjVoInt(RedDef.Item("RbrPole"))

                    ' Only the first character of TipPole counts: "D" is a date, "N" is numeric,
                    ' and anything else is text. An empty TipPole makes Substring throw, and the
                    ' catch below records the row as an error.
                    wTekTipPole = Convert.ToChar(ObjVoStr(RedDef.Item("TipPole")).Substring(0, 1))

                    oRng = oWS.Cells(wRedBroj, wTekRbrPol)

                    If oRng.Value Is Nothing Then
                        wPraznoSratei = ""
                    Else
                        wPraznoSratei = oRng.Value.ToString.Trim
                        'Ako e numeric, pa e BROJ, pa nema E+5 sakavme da signalizira tekst field
                        If wTekTipPole = "C" Then
                            If wPraznoSratei.IndexOf("E+") >= 0 Or wPraznoSratei.IndexOf("E-") >= 0 Then
                                wPraznoSratei = ObjVoStr(oRng.Text).Trim
                            End If
                        End If
                    End If


                    ' An empty key column marks the whole row as blank. Fields already added for
                    ' this row are dropped by the next GlavaPoleInsert, and the row is neither
                    ' flagged nor executed. The check only fires once the key column is reached in
                    ' definition order.
                    If wPraznoSratei = "" AndAlso wImeKolo.ToUpper = wTekImeImp Then
                        DaliImaPraznoPole = True
                        Exit For
                    End If

                    cTekPole.TypPoleVcit = sTypPoleVcit.typPrazno

                    ' Only the first two fields are shown as a preview, to limit UI repaints.
                    If wRbrDef <= 1 Then
                        lbltxtNestoGledaj.Text = wPraznoSratei
                        Application.DoEvents()
                    End If

                    If wTekTipPole = "D" Then
                        cTekPole.TypPoleVcit = sTypPoleVcit.typDatum
                        wTekFormatDat = ObjVoStr(RedDef.Item("FormatDatum")).Trim
                        ' Values shorter than 10 characters, such as an 8-character value, get
                        ' DefDatum instead of being parsed.
                        If wPraznoSratei.Length >= 10 Then
                            cTekPole.PoleDat = NapraviDatumVreme(wPraznoSratei, wTekFormatDat)
                        Else
                            cTekPole.PoleDat = DefDatum
                        End If
                    ElseIf wTekTipPole = "N" Then
                        cTekPole.TypPoleVcit = sTypPoleVcit.typNumeric
                        wTekFormatDec = ObjVoStr(RedDef.Item("FormatDec")).Trim
                        ' FormatDec "Z" makes the comma the decimal separator; see NapraviNum.
                        cTekPole.PoleNum = NapraviNum(wPraznoSratei, wTekFormatDec)
                    Else
                        cTekPole.TypPoleVcit = sTypPoleVcit.typString
                        cTekPole.PoleStr = wPraznoSratei
                    End If


                    RedDef = Nothing

                    'Insert cmd, dodadi go poleto
                    DodajPoleInsert(cmdInsert, cTekPole, wRbrDef)
                Next wRbrDef


            Catch ex As Exception
                ' Any parse or range error ends the field loop for this row. The row is still
                ' inserted, flagged "N", with the column name and message.
                DaliProcitalUspeshno = False
                DodajRedGreska(cmdInsert, wImeKolo, ex.Message)
            End Try

            ' Success is flagged only for non-blank rows whose fields all parsed.
            If DaliProcitalUspeshno AndAlso Not DaliImaPraznoPole Then
                DodajRedUspeh(cmdInsert)
                lblBrojac.Text = "# " & wZapis.ToString
            End If

            ' Executes once per non-blank row, error rows included, so staging keeps a record of
            ' failures. wZapis counts only inserted rows, so row numbers stay consecutive across
            ' blank gaps.
            If Not DaliImaPraznoPole Then
                cmdInsert.ExecuteNonQuery()
                wZapis += 1
                wPraznaLin = 0
            Else
                wPraznaLin += 1
                If wPraznaLin >= wPrazniLin_Stop Then Exit For
            End If
        Next wRedBroj

        ' Releases the last cell range and the worksheet before returning to the workbook loop.
        Osl_COM_Obj(oRng)
        Osl_COM_Obj(oWS)
        ' Runs the configured follow-up query with this sheet's token. With several sheets,
        ' VratiData ends up holding the result from the last sheet processed.
        If bPoslVratiSoKomanda <> "" Then CistoProcitajVoDataSet()
        Return True
    End Function


    Private Function ProtrcajMultiTabeli_XML(ByVal wImeFile As String, ByVal wImeImp As String, ByVal wCistoImeFile As String, ByVal wFolderot As String, ByRef wUspehDok As Boolean) As Boolean
        Dim wDST As New DataSet
        Dim wMozNatamu As Boolean = False

        Try
            wImeFile = wImeFile.Trim
            Try
                wDST.ReadXml(wImeFile)
                wMozNatamu = True
            Catch ex As Exception
                MsgBox(ex.Message)

                ' On a file that cannot be read, the raw message is shown first, then the generic
                ' one, and nothing is staged.
                MessageBox.Show("Datotekata ne moze da se otvori.")
                Return False
            End Try

            Dim wNaSaSaOrig_Token_Stamp As Long
            ' The master token links the per-table batches of one XML file.
            wNaSaSaOrig_Token_Stamp = ObjVoInt64(UnvTokenStamp.DajTokenStamp())

            Dim wBrojTabeli As Integer = wDST.Tables.Count
            Dim wTable As Integer
            For wTable = 0 To wBrojTabeli - 1
                ' "And" does not short-circuit, so every table is attempted. The result is True
                ' only if every table reports success.
                wMozNatamu = wMozNatamu And FizickiProcitaj_Tabela_XML(wImeImp, wCistoImeFile, wDST.Tables(wTable), wTable, wNaSaSaOrig_Token_Stamp)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            wMozNatamu = False
        End Try
        Return wMozNatamu
    End Function

    ''' <summary>
    ''' Stages every row of one XML table. The table name is the definition key, and each defined
    ''' field's value is taken from the table column named in ImePole. There is no blank-row stop,
    ''' so every row is inserted.
    ''' </summary>
    Private Function FizickiProcitaj_Tabela_XML(ByVal wImeImp As String, ByVal wCistoImeFile As String, ByVal tabelaPodatoci As DataTable, ByVal wIndexTabela As Integer, ByVal OrigToken As Long) As Boolean
        Dim wSegVreme As Date
        Dim wTekFormatDat, wTekFormatDec As String
        Dim wBrojDef, wBrojTabelaPodatoci As Integer
        Dim cmdInsert As SqlCommand
        Dim cTekPole As sPoleVcit

        Dim wZapis As Integer
        Dim wBrPogPrazni As Integer

        Dim wNazivSheet As String = tabelaPodatoci.TableName
        Dim wBrojacNaSheet, wBrojacNaSheetVoClientTr As Windows.Forms.Label
        ' Table index 0 uses counter pair 1. Index 4 and beyond all use pair 5.
        OdrediOvdeBrojac(wIndexTabela + 1, wBrojacNaSheet, wBrojacNaSheetVoClientTr)

        'Prvo procitaj ja definicijata - za sekoja tabela mora da ima definicija
        Dim wTabelaDef As DataTable
        ' Each table needs at least one definition row. Otherwise the table fails while the other
        ' tables are still attempted.
        If Not ProcitajDef(wImeImp, wTabelaDef, wNazivSheet) OrElse wTabelaDef Is Nothing OrElse wTabelaDef.Rows.Count <= 0 Then
            MsgBox("Ne moze da se procita definicijata na importot " & wImeImp & " tabela: " & wNazivSheet)
            Return False
        End If

        wBrojDef = wTabelaDef.Rows.Count
        wBrojTabelaPodatoci = tabelaPodatoci.Rows.Count

        InsertCmdInic(cmdInsert)

        wZapis = 1

        wBrPogPrazni = 0

        wSegVreme = DateTime.Now

        wBrojacNaSheetVoClientTr.Text = wZapis.ToString
        lbltxtNestoGledaj.Text = ""
        Application.DoEvents()

        Dim wNaSaSaOrig_Token_Stamp As Long

        Dim wTekTipPole As String
        Dim wTekImeKolo As String = ""
        ' A fresh token for this table. It differs from the caller's master token, which arrives
        ' as OrigToken.
        wNaSaSaOrig_Token_Stamp = ObjVoInt64(UnvTokenStamp.DajTokenStamp())
        For wRedBroj As Integer = 0 To wBrojTabelaPodatoci - 1
            Dim DaliProcitalUspeshno As Boolean = True
            wBrojacNaSheetVoClientTr.Text = wRedBroj + 1 & " (" & wNazivSheet & ")"
            lbltxtNestoGledaj.Text = ""
            Application.DoEvents()

            'Glava-ta
            GlavaPoleInsert(cmdInsert, wNaSaSaOrig_Token_Stamp, wImeImp, wCistoImeFile, wSegVreme, wZapis, wNazivSheet, wIndexTabela + 1, OrigToken)

            DaliProcitalUspeshno = True
            Try
                'Za sekoe pole, procitaj ja vrednosta.
                Dim onePole As Data.DataRow
                For wRbrDef As Integer = 0 To wBrojDef - 1
                    cTekPole.TypPoleVcit = sTypPoleVcit.typPrazno

                    onePole = wTabelaDef.Rows(wRbrDef)
                    wTekTipPole = ObjVoStr(onePole.Item("TipPole")).Trim

                    wTekImeKolo = ObjVoStr(onePole.Item("ImePole")).Trim
                    ' A column name missing from the table throws here, and the row is then stored
                    ' as an error.
                    Dim wValVrednost As String = ObjVoStr(tabelaPodatoci.Rows(wRedBroj).Item(wTekImeKolo))

                    If wRbrDef <= 2 Then
                        lbltxtNestoGledaj.Text = wValVrednost
                        Application.DoEvents()
                    End If

                    If wTekTipPole = "D" Then
                        Dim wPocIndex As Integer = ObjVoInt(onePole.Item("PocIndex"))
                        Dim wKraenIndex As Integer = ObjVoInt(onePole.Item("KrIndex"))

                        cTekPole.TypPoleVcit = sTypPoleVcit.typDatum
                        wTekFormatDat = ObjVoStr(onePole.Item("FormatDatum")).Trim

                        ' Values shorter than 5 characters get DefDatum. PocIndex and KrIndex cut
                        ' a 1-based, inclusive slice before parsing. For example, PocIndex 1 and
                        ' KrIndex 10 on a 19-character value keep Substring(0, 10), the first 10
                        ' characters.
                        If wValVrednost.Length >= 5 Then
                            If wPocIndex > 0 AndAlso wKraenIndex >= wPocIndex Then
                                wValVrednost = wValVrednost.Substring(wPocIndex - 1, wKraenIndex - wPocIndex + 1)
                            End If
                            cTekPole.PoleDat = NapraviDatumVreme(wValVrednost, wTekFormatDat)
                        Else
                            cTekPole.PoleDat = DefDatum
                        End If
                    ElseIf wTekTipPole = "N" Then
                        cTekPole.TypPoleVcit = sTypPoleVcit.typNumeric
                        wTekFormatDec = ObjVoStr(onePole.Item("FormatDec")).Trim
                        cTekPole.PoleNum = NapraviNum(wValVrednost, wTekFormatDec)
                    Else
                        cTekPole.TypPoleVcit = sTypPoleVcit.typString
                        cTekPole.PoleStr = wValVrednost
                    End If
                    onePole = Nothing

                    'Insert cmd, dodadi go poleto
                    DodajPoleInsert(cmdInsert, cTekPole, wRbrDef)
                Next wRbrDef
            Catch ex As Exception
                DaliProcitalUspeshno = False

                DodajRedGreska(cmdInsert, wTekImeKolo, ex.Message)

                ' Both labels of this table's counter turn pink after any row error. wBrPogPrazni
                ' counts the failed rows shown as "err#".
                wBrojacNaSheet.BackColor = Color.LightPink
                wBrojacNaSheetVoClientTr.BackColor = Color.LightPink
                wBrPogPrazni += 1
            End Try
            If DaliProcitalUspeshno Then DodajRedUspeh(cmdInsert)

            If wBrPogPrazni > 0 Then
                wBrojacNaSheet.Text = "# " & wZapis.ToString & "  (err#:" & wBrPogPrazni.ToString & ")"
            Else
                wBrojacNaSheet.Text = "# " & wZapis.ToString
            End If

            ' The row number was already sent in the header, so rows are numbered 1, 2, 3, and so
            ' on.
            wZapis += 1

            ' Every row is inserted, whether it succeeded or failed.
            cmdInsert.ExecuteNonQuery()
        Next wRedBroj

        Return True
    End Function


    ''' <summary>
    ''' Calls ReleaseComObject until the reference count reaches 0, so the wrapper fully lets go of
    ''' the COM object. Errors, such as a Nothing argument, are swallowed. Setting o to Nothing
    ''' affects only this ByVal copy.
    ''' </summary>
    Private Sub Osl_COM_Obj(ByVal o As Object)
        Try
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            End While
        Catch
        Finally
            o = Nothing
        End Try
    End Sub


    Private Function VratiSheet(ByVal wImeImp As String) As DataTable
        Dim wTabelaDefSheet As New DataTable

        'Procitaj ja definicijata
        Dim cmdTabelaSheet As New SqlCommand
        Dim daTabelaSheet As New SqlDataAdapter

        Try

            With cmdTabelaSheet
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_podigni_importDef"
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
                .Parameters.Add(New SqlParameter("@VratiSheet", "D"))
            End With

            daTabelaSheet.SelectCommand = cmdTabelaSheet
            daTabelaSheet.Fill(wTabelaDefSheet)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wTabelaDefSheet
    End Function

    Private Function VratiSheetOdIndex(ByVal SheetIndex As Integer, ByVal TabelaSheet As DataTable) As String
        Dim wRedSheet As DataRow
        Dim wIme As String
        Dim wOdBroj, wDoBroj As Integer
        Dim wDelSheet() As String

        For Each wRedSheet In TabelaSheet.Rows
            wIme = wRedSheet.Item("sheet").ToString.Trim
            wDelSheet = wIme.Split("-"c)
            wOdBroj = TxtVoInt(wDelSheet(0))
            If wDelSheet.Length > 1 AndAlso wDelSheet(1).Trim <> "" Then
                ' The second part must be exactly "K", untrimmed, to mean "from n onward". Any
                ' other part is read as the upper bound.
                If wDelSheet(1) = "K" Then
                    If SheetIndex >= wOdBroj Then
                        Return wIme.Trim
                    Else
                        Continue For
                    End If
                Else
                    wDoBroj = TxtVoInt(wDelSheet(1))
                    If SheetIndex >= wOdBroj AndAlso SheetIndex <= wDoBroj Then
                        Return wIme.Trim
                    End If
                End If
            Else
                If SheetIndex = wOdBroj Then
                    Return wIme.Trim
                End If
            End If

        Next
        Return ""
    End Function

    Private Function ProcitajDef(ByVal wImeImp As String, ByRef TabelaDef As DataTable, ByVal wImeSheet As String) As Boolean
        TabelaDef = New DataTable
        Dim cmdTabelaDefinicija As New SqlCommand
        Dim daTabelaDefinicija As New SqlDataAdapter

        Try

            With cmdTabelaDefinicija
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_podigni_importDef"
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
                If wImeSheet IsNot Nothing AndAlso wImeSheet.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sheet", wImeSheet))
                End If

            End With

            daTabelaDefinicija.SelectCommand = cmdTabelaDefinicija
            TabelaDef.Rows.Clear()

            daTabelaDefinicija.Fill(TabelaDef)

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads the whole text file into staging under one token. If at least one line succeeded and
    ''' the user confirms, it runs the database step: a document build for the special firm code, or
    ''' NapraviImport otherwise. wUspehDok carries that step's result, while the return value
    ''' reports only the staging read.
    ''' </summary>
    Private Function ProtrcajZapameti_TXT(ByVal wImeFile As String, ByVal wImeImp As String, ByVal wCistoImeFile As String, ByVal wFolderot As String, ByRef wUspehDok As Boolean) As Boolean
        Dim TabDef As DataTable
        If Not ProcitajDef(wImeImp, TabDef, "") Then
            MsgBox("Ne moze da se procita definicijata na importot " & wImeImp)
            wUspehDok = False
            Return False
        End If

        Dim wTokenPoprava As Long
        Dim wMoznoTuka As Boolean = False

        Try
            wMoznoTuka = FizickiProcitaj_TXT(TabDef, wTokenPoprava, wImeImp, wCistoImeFile)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        wUspehDok = False
        ' AndAlso means the question is only asked when the read succeeded. The default answer is
        ' Yes.
        If wMoznoTuka AndAlso Msg.Norrelor("dali_vnes_baza", DaNe.Da) Then
            If KojaFirma = "ELBELIA" Then
                wUspehDok = ZacuvajDokTalraTix(wImeImp, wTokenPoprava)
            Else
                wUspehDok = NapraviImport(wImeImp, wTokenPoprava)
            End If
        End If
        Return wMoznoTuka
    End Function

    ''' <summary>
    ''' Reads the path from the text box again rather than from its caller. Each line of the file
    ''' becomes one staged row under the token it creates, and that token is returned ByRef for the
    ''' database step.
    ''' </summary>
    Private Function FizickiProcitaj_TXT(ByVal tabelaDef As DataTable, ByRef Token As Long, ByVal wImeImp As String, ByVal wCistoImeFile As String) As Boolean
        Dim wxline As String
        Dim wSegVreme As Date
        Dim wTekFormatDat, wTekFormatDec As String
        Dim wBrojDef As Integer

        Dim cmdInsert As SqlCommand
        Dim cTekPole As sPoleVcit

        Dim filename As String = txtPatekaExcel.Text.Trim

        Dim objReader As StreamReader

        Try
            ' A file that cannot be opened returns False before any token is made or any row is
            ' sent.
            objReader = New StreamReader(filename)
        Catch ex As Exception
            MessageBox.Show("Datotekata ne moze da se otvori.")
            Return False
        End Try

        Dim wZapis As Integer
        Dim wPraznoSratei As String
        Dim wPocPoz As Integer
        Dim wKrPoz As Integer
        Dim wTekTipPole As String
        Dim wTekImeKoloReal As String
        Dim wTekDanTabDelim As String
        Dim wTabDeli() As String

        Dim DaliImportOK As Boolean = False

        Try
        InsertCmdInic(cmdInsert)

        Token = ObjVoInt64(UnvTokenStamp.DajTokenStamp())
        wSegVreme = Date.Now

        ' DaliTabDel on the first definition row decides, for the whole file, whether lines are
        ' split on tabs ("D") or cut by position.
        wTekDanTabDelim = ObjVoStr(tabelaDef.Rows(0).Item("DaliTabDel"))

        wZapis = 1

        wxline = objReader.ReadLine()
        While wxline IsNot Nothing
            Dim DaliProcitalUspeshno As Boolean = True

            If wTekDanTabDelim = "D" Then
                ' In tab mode the n-th definition row takes the n-th tab field and ignores
                ' PocIndex and KrIndex. A line with fewer fields than definition rows throws, and
                ' that line is stored as an error.
                wTabDeli = wxline.Split(CChar(vbTab))
            End If
            lbltxtNestoGledaj.Text = wxline
            lbltxtBrojac.Text = wZapis.ToString
            Application.DoEvents()

            'Glava-ta
            GlavaPoleInsert(cmdInsert, Token, wImeImp, wCistoImeFile, wSegVreme, wZapis, "", 0, 0)


            'Za sekoe pole, procitaj ja vrednosta.
            Dim oneRedDef As Data.DataRow
            wBrojDef = tabelaDef.Rows.Count
            Try
                For wRbrDef As Integer = 0 To wBrojDef - 1
                    cTekPole.TypPoleVcit = sTypPoleVcit.typPrazno
                    oneRedDef = tabelaDef.Rows(wRbrDef)
                    wPocPoz = ObjVoInt(oneRedDef.Item("PocIndex"))
                    wKrPoz = ObjVoInt(oneRedDef.Item("KrIndex"))
                    wTekTipPole = ObjVoStr(oneRedDef.Item("TipPole")).Trim
                    wTekImeKoloReal = ObjVoStr(oneRedDef.Item("ImePole")).Trim
                    If wTekDanTabDelim = "D" Then
                        wPraznoSratei = wTabDeli(wRbrDef).Trim
                    Else
                        ' In fixed-width mode positions are 1-based and inclusive, and a short
                        ' line is cut at its end. Example: a 15-character line with PocIndex 11
                        ' and KrIndex 20 gives Substring(10, 5), characters 11 to 15. PocIndex 17
                        ' on that line throws and the line is stored as an error.
                        If wKrPoz > wxline.Length Then
                            wPraznoSratei = wxline.Substring(wPocPoz - 1, wxline.Length - wPocPoz + 1).Trim
                        Else
                            wPraznoSratei = wxline.Substring(wPocPoz - 1, wKrPoz - wPocPoz + 1).Trim
                        End If
                    End If

                    If wTekTipPole = "D" Then
                        cTekPole.TypPoleVcit = sTypPoleVcit.typDatum
                        wTekFormatDat = ObjVoStr(oneRedDef.Item("FormatDatum"))
                        ' As with Excel, text shorter than 10 characters gets DefDatum instead of
                        ' being parsed.
                        If wPraznoSratei.Length >= 10 Then
                            cTekPole.PoleDat = NapraviDatumVreme(wPraznoSratei, wTekFormatDat)
                        Else
                            cTekPole.PoleDat = DefDatum
                        End If
                    ElseIf wTekTipPole = "N" Then
                        cTekPole.TypPoleVcit = sTypPoleVcit.typNumeric
                        wTekFormatDec = ObjVoStr(oneRedDef.Item("FormatDec"))
                        cTekPole.PoleNum = NapraviNum(wPraznoSratei, wTekFormatDec)
                    Else
                        cTekPole.TypPoleVcit = sTypPoleVcit.typString
                        cTekPole.PoleStr = wPraznoSratei
                    End If
                    oneRedDef = Nothing

                    'Insert cmd, dodadi go poleto
                    DodajPoleInsert(cmdInsert, cTekPole, wRbrDef)
                Next wRbrDef
            Catch ex As Exception
                DaliProcitalUspeshno = False
                DodajRedGreska(cmdInsert, wTekImeKoloReal, ex.Message)
            End Try

            ' One fully read line is enough to mark the file as importable. An empty file, or one
            ' where every line failed, returns False.
            If DaliProcitalUspeshno Then
                DodajRedUspeh(cmdInsert)
                DaliImportOK = True
            End If

            ' Every line is inserted, failed ones included, flagged through DaliUspeh.
            cmdInsert.ExecuteNonQuery()

            wxline = objReader.ReadLine()
            wZapis += 1
        End While

        Finally
            ' The reader is closed even when an insert throws. That exception then reaches the
            ' catch in ProtrcajZapameti_TXT.
            objReader.Close()
        End Try

        Return DaliImportOK
    End Function

    ''' <summary>
    ''' One command per sheet, table or file, reused for every row. GlavaPoleInsert clears its
    ''' parameters before each row.
    ''' </summary>
    Private Sub InsertCmdInic(ByRef cmdInsert As SqlCommand)
        cmdInsert = New SqlCommand
        With cmdInsert
            .Connection = cn
            .CommandText = "sp_import_vrednosti"
            .CommandType = CommandType.StoredProcedure
        End With
    End Sub

    ''' <summary>
    ''' Appended after the field parameters once every field has parsed.
    ''' </summary>
    Private Sub DodajRedUspeh(ByVal cmdInsert As SqlCommand)
        With cmdInsert
            .Parameters.Add(New SqlParameter("@DaliUspeh", "D"))
        End With
    End Sub

    Private Sub DodajRedGreska(ByVal cmdInsert As SqlCommand, ByVal wTekImePole As String, ByVal wMessage As String)
        With cmdInsert
            .Parameters.Add(New SqlParameter("@DaliUspeh", "N"))
            ' Stores "ImePole::message" cut to 1000 characters, so a long exception text still
            ' fits.
            .Parameters.Add(New SqlParameter("@OpisGreska", ClipToDolz(wTekImePole & "::" & wMessage, 1000)))
        End With
    End Sub


    ''' <summary>
    ''' Must be the first call for each row because it clears the parameters. Sheet name and index
    ''' are sent only for index above 0, so text rows omit them. The master token is sent only when
    ''' above 0.
    ''' </summary>
    Private Sub GlavaPoleInsert(ByVal cmdInsert As SqlCommand, ByRef Token As Long, ByVal wImeImp As String, ByVal wCistoImeFile As String, ByVal Datum As Date, ByVal brZapis As Integer, Optional ByVal wSheetIme As String = "", Optional ByVal wSheetIndex As Integer = 0, Optional ByVal wTokenMaster As Long = 0)
        With cmdInsert
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
            .Parameters.Add(New SqlParameter("@RbrZapis", brZapis))
            .Parameters.Add(New SqlParameter("@TokenStamp", Token))
            .Parameters.Add(New SqlParameter("@Ext_Vrska", wCistoImeFile))
            .Parameters.Add(New SqlParameter("@Datum_Vnes", Datum))
            If wSheetIndex > 0 Then
                .Parameters.Add(New SqlParameter("@SheetIme", wSheetIme))
                .Parameters.Add(New SqlParameter("@SheetIndex", wSheetIndex))
            End If

            If wTokenMaster > 0 Then
                .Parameters.Add(New SqlParameter("@TokenMaster", wTokenMaster))
            End If
        End With
    End Sub

    Private Sub DodajPoleInsert(ByVal cmdInsert As SqlCommand, ByVal cTekPole As sPoleVcit, ByVal wRbrPole As Integer)
        With cmdInsert
            If cTekPole.TypPoleVcit = sTypPoleVcit.typDatum Then
                .Parameters.Add(New SqlParameter("@Pole" & (wRbrPole + 1).ToString & "D", cTekPole.PoleDat))
            ElseIf cTekPole.TypPoleVcit = sTypPoleVcit.typNumeric Then
                .Parameters.Add(New SqlParameter("@Pole" & (wRbrPole + 1).ToString & "N", cTekPole.PoleNum))
            Else
                .Parameters.Add(New SqlParameter("@Pole" & (wRbrPole + 1).ToString & "C", cTekPole.PoleStr))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs the entries procedure, or the prices procedure when rbCeni is checked, on the staged
    ''' batch identified by import name and token. An error shows the full exception text.
    ''' </summary>
    Private Function NapraviImport(ByVal wImeImp As String, ByVal wTokenStamp As Long) As Boolean
        Dim cmdInsert As New SqlCommand

        Dim wCmd As String = "sp_Import_ZemiVlez_Mig"

        If Me.rbCeni.Checked Then wCmd = "sp_Import_ZemiCeni_Mig"

        Try

            With cmdInsert
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = wCmd
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
                .Parameters.Add(New SqlParameter("@TokenStamp", wTokenStamp))
                .ExecuteNonQuery()
                Return True
            End With

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Moves the imported file into a Log subfolder of its own folder, creating the folder first if
    ''' needed. File.Move throws when the target already exists, for example a same-named file
    ''' logged earlier. The message is then shown and the file stays where it was.
    ''' </summary>
    Private Sub staviVoLog(ByVal wFolderot As String, ByVal wImeFile As String, ByVal wCistoImeFile As String)
        Dim wBacPathLOG As String
        Try
            wBacPathLOG = wFolderot & Path.DirectorySeparatorChar & "Log" & Path.DirectorySeparatorChar
            If Directory.Exists(wBacPathLOG) = False Then
                Directory.CreateDirectory(wBacPathLOG)
            End If
            Dim wFinPatLOG As String = wBacPathLOG.Trim & wCistoImeFile
            File.Move(wImeFile, wFinPatLOG)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fills a new DataSet with the staged batches for one import name. There is no Try here, so
    ''' errors reach the caller.
    ''' </summary>
    Private Sub zemiStavki(ByVal wImeImp As String, ByRef dsLista As DataSet)
        Dim cmdSpor As New SqlCommand
        Dim daSpor As New SqlDataAdapter
        dsLista = New DataSet

        With cmdSpor
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_zemiSporedImeImp"
            .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
        End With

        daSpor.SelectCommand = cmdSpor

        daSpor.Fill(dsLista)
    End Sub

    Private Sub zemiStavkiSporedImportIToken(ByVal wImeImp As String, ByVal TokenStamp As Long)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_zemiSporedIme_i_Token"
            .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
            .Parameters.Add(New SqlParameter("@TokenStamp", TokenStamp))
        End With

        da.SelectCommand = cmd

        da.Fill(dt)
    End Sub

    ''' <summary>
    ''' Focus priority: the organisational-unit field when enabled, then, for menu use, the browse
    ''' button for the special firm code or rbPriem otherwise. External use without the unit field
    ''' leaves focus unchanged.
    ''' </summary>
    Private Sub DefKontrola()
        If bDaliOrgEd_ImpNar = "D" Then
            Me.ActiveControl = txtOrgEd
        ElseIf bImeImpOdnadvor = "" Then
            If KojaFirma = "ELBELIA" Then
                Me.ActiveControl = cmdBrowFile
            Else
                Me.ActiveControl = rbPriem
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a staged batch and turn it into an order. The unit is checked first and
    ''' comes from txtOrgEd when enabled. The dialog lists batches for the chosen import name and
    ''' returns the picked token, and the order type comes from impifc_tipnar, defaulting to "21".
    ''' </summary>
    Private Sub cmdImportNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportNar.Click
        Dim wImeImp As String = "purcm"
        Dim cmdNar As New SqlCommand
        Dim wSifNar, wSifOe As String
        Dim wToken As Long = 0

        wSifOe = bSifOe
        If bDaliOrgEd_ImpNar = "D" Then
            If txtOrgEd.Text.Trim = "" Then
                Msg.Kazi("VnOrgEd")
                Exit Sub
            End If
            wSifOe = txtOrgEd.Text.Trim
        End If

        If rbCeni.Checked Then wImeImp = "price"

        Dim wStaNar() As StaNaracki

        Try
            With cmdNar
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zemiSporedImeImp"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
            End With

            Dim wSelNarac As New frmSelectNarac(cmdNar)
            ' frmSelectNarac receives the prepared command without running it here. OdbranToken
            ' stays 0 when nothing is chosen.
            wSelNarac.ShowDialog()
            wToken = wSelNarac.OdbranToken
            wSelNarac.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        wSifNar = TekParam.ZemiStr("impifc_tipnar").Trim
        If wSifNar = "" Then wSifNar = "21"

        ' An order is built only for a non-zero token in receipts mode and only when the items
        ' load. With prices selected the dialog still opens, but nothing is saved.
        If wToken <> 0 AndAlso rbPriem.Checked AndAlso ZemiPodatociZaNaracka(wImeImp, wToken, wStaNar) Then
            ZacuvajNaracki(wSifOe, wSifNar, wToken, wStaNar)
        End If
    End Sub

    ''' <summary>
    ''' The dialog starts in the folder shown in the text box, and the full chosen path replaces the
    ''' text.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        Try
            Dim dlgOtvori As New OpenFileDialog
            With dlgOtvori
                .RestoreDirectory = True
                .InitialDirectory = txtPatekaExcel.Text
                .FileName = ""
                .Filter = "All files (*.*)|*.*"
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    txtPatekaExcel.Text = .FileName
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cuts a string to a maximum length. For example, a 1200-character text becomes its first 1000
    ''' characters, and shorter text is returned unchanged.
    ''' </summary>
    Private Shared Function ClipToDolz(ByVal wStr As String, ByVal wMaxDolz As Integer) As String
        Dim wDolzinaStr As Integer
        wDolzinaStr = wStr.Length
        If wDolzinaStr > wMaxDolz Then
            Return wStr.Substring(0, wMaxDolz)
        Else
            Return wStr
        End If
    End Function

    ''' <summary>
    ''' Appends a midnight time and clones the current culture's date format with ShortDatePattern
    ''' set to the definition's format. It then parses with Date.Parse, where the pattern guides
    ''' field order but is not matched exactly as ParseExact would. Parse failures propagate and
    ''' become row errors.
    ''' </summary>
    Private Shared Function NapraviDatumVreme(ByVal cDatum As String, ByVal cFormat As String) As Date
        Dim wDatumVreme As String
        Dim wFormatDat As New DateTimeFormatInfo

        wDatumVreme = cDatum & " 00:00:00"
        wFormatDat = CType(DateTimeFormatInfo.CurrentInfo.Clone, DateTimeFormatInfo)
        wFormatDat.ShortDatePattern = cFormat
        wFormatDat.LongTimePattern = "HH:mm:ss"
        Return Date.Parse(wDatumVreme, wFormatDat)
    End Function

    ''' <summary>
    ''' Empty text gives 0. Format "Z" means a comma decimal separator and a dot group separator,
    ''' and any other value means the reverse. Examples: "1.234,5" with "Z" gives 1234.5, and
    ''' "1,234.5" otherwise also gives 1234.5. Exponent text such as "1E+5" throws and becomes a row
    ''' error.
    ''' </summary>
    Private Shared Function NapraviNum(ByVal cNum As String, ByVal cOznDec As String) As Decimal
        If cNum = "" Then Return 0

        Dim wDecZnak, wGrupZnak As String
        Dim wFormatNum As New NumberFormatInfo

        wFormatNum = CType(NumberFormatInfo.CurrentInfo.Clone, NumberFormatInfo)
        wDecZnak = "."
        wGrupZnak = ","
        If cOznDec = "Z" Then
            wDecZnak = ","
            wGrupZnak = "."
        End If
        wFormatNum.CurrencyDecimalSeparator = wDecZnak
        wFormatNum.CurrencyGroupSeparator = wGrupZnak
        wFormatNum.NumberDecimalSeparator = wDecZnak
        wFormatNum.NumberGroupSeparator = wGrupZnak
        Return Decimal.Parse(cNum, wFormatNum)
    End Function

    ''' <summary>
    ''' Splits at the last backslash (or the system's separator). "C:\IMPTXT\A.TXT" gives the folder "C:\IMPTXT\" (with trailing
    ''' backslash) and returns "A.TXT". With no backslash, the folder is empty.
    ''' </summary>
    Private Shared Function OcistiPath(ByVal wImeFileSoPath As String, ByRef wFolderot As String) As String

        Dim i, dolz As Integer
        Dim wLDelim As Integer = -1
        dolz = wImeFileSoPath.Length
        For i = 0 To dolz - 1
            If wImeFileSoPath.Substring(i, 1) = "\" OrElse wImeFileSoPath.Substring(i, 1) = Path.DirectorySeparatorChar Then wLDelim = i
        Next i

        If wLDelim >= 0 Then
            wFolderot = wImeFileSoPath.Substring(0, wLDelim + 1)
            Return wImeFileSoPath.Substring(wLDelim + 1)
        Else
            wFolderot = ""
            Return wImeFileSoPath
        End If

    End Function

    ''' <summary>
    ''' Returns the token of an earlier import of this file through an output parameter. True means
    ''' the call succeeded, not that a match exists, so the caller also checks for a token above 0.
    ''' </summary>
    Private Shared Function ImaLiImportExt(ByVal wImeImp As String, ByVal wExtVrska As String, ByRef wTokenStamp As Long) As Boolean
        Dim cmd As New SqlCommand

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_import_imali_Ext"
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
                .Parameters.Add(New SqlParameter("@Ext_Vrska", wExtVrska))
                .Parameters.Add(New SqlParameter("@TokenStamp", SqlDbType.BigInt))
                .Parameters("@TokenStamp").Direction = Data.ParameterDirection.Output
                .ExecuteNonQuery()
                wTokenStamp = TxtVoLong(ObjVoStr(cmd.Parameters("@TokenStamp").Value).Trim)
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds an order header with the next number, today's date and the batch token as identifier.
    ''' NajdiSmestiZbirovi computes the totals from the items before Zacuvaj, and the outcome is
    ''' appended to TekstPoraki.
    ''' </summary>
    Private Sub ZacuvajNaracki(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wToken As Long, ByVal StaNar() As StaNaracki)
        Dim Greski As Greski
        Dim NarBase As New BazaNaracki

        With NarBase
            .Sifra_oe = wSifOe
            .Sifra_Nar = wSifNar
            .Broj_Nar = NarBase.SledenBroj
            .Datum_dok = Today.Date
            .Identif_Br = wToken.ToString
            .Sifra_Kup = ""
            .Sifra_Obj = ""
            .Uces = 0
            .Rok = 0
            .Sifra_Pat = ""
            .DanDokCena = "D"
            .DanMagCena = "D"
            .CenaIznos = ""

            .Stavki = StaNar
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            If .Zacuvaj(Greski) Then
                TekstPoraki.Text &= vbCrLf & "Prevzemeno vo dokument " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar)
            Else
                TekstPoraki.Text &= vbCrLf & "Ne e zacuvano"
            End If
        End With

    End Sub

    Private Function ZemiPodatociZaNaracka(ByVal wImeImp As String, ByVal wTokenStamp As Long, ByRef StaNar() As StaNaracki) As Boolean
        Dim cmdInsert As New SqlCommand
        Dim daArtikli As New SqlDataAdapter

        Dim baArtX As New BazaArtikl
        Dim baTar As New BazaTarifi

        lbltxtNestoGledaj.Text = ""
        lbltxtBrojac.Text = "0"
        Application.DoEvents()


        Dim drArtikli As SqlDataReader
        Dim wIdx As Integer
        Dim wImeKoloCitaj As String

        Dim wCenaVlez As Decimal

        Dim wKolicina As Decimal
        Dim wSifraArt As String

        Dim wRabat As Decimal

        Dim wPoSifra As String = TekParam.ZemiStr("ImpNar_Po_Sifra").Trim

        Dim cTekVred As Decimal

        Try
            With cmdInsert
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Import_ZemiNarac_Mig"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
                .Parameters.Add(New SqlParameter("@TokenStamp", wTokenStamp))

                If wPoSifra <> "" Then .Parameters.Add(New SqlParameter("@PoSifra", wPoSifra))
                drArtikli = .ExecuteReader()

            End With

            wIdx = -1

            With drArtikli
                While .Read
                    wIdx += 1

                    wImeKoloCitaj = ObjVoStr(.Item("NOM"))
                    wKolicina = ObjVoDec(.Item("Kolicina"))
                    cTekVred = ObjVoDec(.Item("Vrednost"))
                    wRabat = ObjVoDec(.Item("Rabat"))
                    wSifraArt = ObjVoStr(.Item("Sifra_Art"))

                    wCenaVlez = 0
                    ' The unit price comes from the row's value divided by its quantity. Example:
                    ' Vrednost 150 and Kolicina 4 give 37.5. A zero quantity gives price 0 and
                    ' avoids the division.
                    If wKolicina <> 0 Then wCenaVlez = cTekVred / wKolicina


                    ReDim Preserve StaNar(wIdx)

                    ' Item numbers start at 1 and follow reader order.
                    StaNar(wIdx).STRBr = wIdx + 1

                    StaNar(wIdx).STSifra_Art = wSifraArt

                    StaNar(wIdx).STKolic = wKolicina
                    StaNar(wIdx).STDokCena = wCenaVlez
                    StaNar(wIdx).STMagCena = wCenaVlez

                    StaNar(wIdx).STPOsn = ObjVoDec(.Item("ProcOsn"))
                    StaNar(wIdx).STPTar = ObjVoStr(.Item("Sifra_Tar"))
                    StaNar(wIdx).STUces = wRabat

                    StaNar(wIdx).STDanDokCena = "N"
                    StaNar(wIdx).STDanMagCena = "D"
                    StaNar(wIdx).STCenaIznos = "N"
                    StaNar(wIdx).STImeMat = ""

                    StaNar(wIdx).STEdMera = ObjVoStr(.Item("EdMera"))

                    StaNar(wIdx).STKontrSer = ""
                    StaNar(wIdx).STUcesOsn = 0
                    StaNar(wIdx).STUcesDod = 0
                    StaNar(wIdx).STUcesKol = 0
                    StaNar(wIdx).STAlt_Kolic = 0
                    StaNar(wIdx).STKolic_BO = 0
                    StaNar(wIdx).STKolicOdZal = 0

                    StaNar(wIdx).STCrr = ""
                    StaNar(wIdx).STSifBoja = ""
                    StaNar(wIdx).STSifVelic = ""
                    StaNar(wIdx).STSifra_KatStatus = ""

                    StaNar(wIdx).STOzn_Dekl = ""

                    ' Shows the item code, name, quantity and value of each row as it is read.
                    lbltxtNestoGledaj.Text = StaNar(wIdx).STSifra_Art & " " & wImeKoloCitaj & "  K=" & wKolicina.ToString("0.###") & " V=" & cTekVred.ToString("0.##")
                    lbltxtBrojac.Text = (wIdx + 1).ToString
                    Application.DoEvents()
                End While

                .Close()
            End With

            Return True


        Catch ex As Exception
            If drArtikli IsNot Nothing AndAlso Not drArtikli.IsClosed Then drArtikli.Close()
            MsgBox(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Loads the document header and items for the batch, then saves them. True means only that
    ''' loading succeeded; the save result is written to TekstPoraki and does not affect the return
    ''' value.
    ''' </summary>
    Private Function ZacuvajDokTalraTix(ByVal wImeImp As String, ByVal wToken As Long) As Boolean

        Dim kol As Integer
        Dim wDateTimeDokDat As DateTime


        Dim wSdok As String
        Dim wIdentBr, wSifKup As String

        Dim wStaDok() As Stavr
        Dim ProcReturn As Boolean

        If ZemiPodatociZaDok(wImeImp, wToken, wSdok, kol, wSifKup, wDateTimeDokDat, wIdentBr, wStaDok) Then
            ZacuvajDokument(wSdok, kol, wSifKup, wDateTimeDokDat, wIdentBr, wToken, wStaDok)
            ProcReturn = True
        End If

        Return ProcReturn

    End Function

    ''' <summary>
    ''' Looks up an existing document by identifier number and outputs its unit, type and number.
    ''' When several rows match, the last one read wins. It returns False when nothing is found or
    ''' the call throws.
    ''' </summary>
    Private Function ProveriDaliPostoiDok(ByVal wIdentif_Br As String, ByRef Sifra_Oe As String, ByRef Sifra_dok As String, ByRef Broj_Dok As String) As Boolean
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader

        Sifra_Oe = ""
        Sifra_dok = ""
        Broj_Dok = ""
        Dim wDaliImaDok As Boolean

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_import_proveri_dok_ElbeLia"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Identif_Br", wIdentif_Br))

                dr = .ExecuteReader
            End With


            With dr

                While .Read
                    wDaliImaDok = True
                    Sifra_Oe = ObjVoStr(.Item("Sifra_Oe"))
                    Sifra_dok = ObjVoStr(.Item("Sifra_Dok"))
                    Broj_Dok = ObjVoStr(.Item("Broj_Dok"))
                End While
                .Close()
            End With

        Catch ex As Exception
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        Return wDaliImaDok
    End Function

    ''' <summary>
    ''' If a document with the same identifier exists and loads, it is updated in place and keeps
    ''' its unit, type and number. Otherwise a new document is created with the passed unit, type
    ''' and the next number. Header fields and items are then overwritten and saved.
    ''' </summary>
    Private Sub ZacuvajDokument(ByVal wSifOe As String, ByVal wSifDok As Integer, ByVal wSifKup As String, ByVal wDatDok As Date, ByVal wIdentif_Br As String, ByVal Token As Long, ByVal StavkiDok() As Stavr)
        Dim wBroj_dok As String
        Dim Greski As Greski
        Dim DokBase As New BazaDokr

        Dim wSifOe_DokExist, wSifDok_DokExist As String
        Dim wDaliBaziNov As Boolean = True
        If ProveriDaliPostoiDok(wIdentif_Br, wSifOe_DokExist, wSifDok_DokExist, wBroj_dok) Then
            If DokBase.Podigni(wSifOe_DokExist, wSifDok_DokExist, wBroj_dok, "", "", PodigniOpcii.Postoecki, Greski) Then
                wDaliBaziNov = False
            End If
        End If

        With DokBase
            If wDaliBaziNov Then
                .Odnovo()
                .ForsNov = True

                .Sifra_oe = wSifOe
                .Sifra_dok = wSifDok.ToString
                .Broj_dok = .SledenBroj

            Else
                Dim wTipDok As New BazaTipDok
                ' The sign comes from the imported document type wSifDok, not from the existing
                ' document's own type.
                If wTipDok.Podigni(wSifDok.ToString, PodigniOpcii.Postoecki, Greski) Then
                    If wTipDok.Plus_Minus = "+" Then
                        .Znak = 1
                    Else
                        .Znak = -1
                    End If
                End If
            End If

            .Datum_dok = wDatDok
            .Identif_Br = wIdentif_Br
            ' Storing the token in Opis ties the saved document back to its staging batch.
            .Opis = Token.ToString
            .Sifra_Kup = wSifKup
            .Sifra_Obj = ""
            .Uces = 0
            .Rok = 0
            .Sifra_Pat = ""
            .DanDokCena = "D"
            .DanMagCena = "D"
            .CenaIznos = ""

            .Stavki = StavkiDok
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            If .Zacuvaj(Greski) Then
                TekstPoraki.Text &= vbCrLf & "Prevzemeno vo dokument " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)
            Else
                TekstPoraki.Text &= vbCrLf & "Ne e zacuvano"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Header values are taken from the first row only, and every row becomes an incoming ("V")
    ''' item. With no rows it returns True with the outputs left unset.
    ''' </summary>
    Private Function ZemiPodatociZaDok(ByVal wImeImp As String, ByVal wTokenStamp As Long, ByRef wSifOe As String, ByRef wSifDok As Integer, ByRef wSifKup As String, ByRef wDatDok As Date, ByRef wIdentif_Br As String, ByRef StavkiDok() As Stavr) As Boolean
        Dim cmdInsert As New SqlCommand
        Dim daArtikli As New SqlDataAdapter

        Dim baArtX As New BazaArtikl
        Dim baTar As New BazaTarifi

        lbltxtNestoGledaj.Text = ""
        lbltxtBrojac.Text = "0"
        Application.DoEvents()

        Dim drArtikli As SqlDataReader
        Dim wIdx As Integer

        Dim wCenaVlez As Decimal
        Dim wMagCena As Decimal
        Dim wKolicina As Decimal
        Dim wSifraArt As String
        Dim wUces As Decimal

        Try
            With cmdInsert
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Import_ZemiDok_ElbeLia"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
                .Parameters.Add(New SqlParameter("@TokenStamp", wTokenStamp))

                drArtikli = .ExecuteReader()

            End With

            wIdx = -1

            With drArtikli
                While .Read
                    wIdx += 1

                    If wIdx = 0 Then
                        wSifOe = ObjVoStr(.Item("Sifra_Oe"))
                        wSifDok = ObjVoInt(.Item("Sifra_Dok"))
                        wSifKup = ObjVoStr(.Item("Sifra_Kup"))
                        wDatDok = ObjVoDate(.Item("Datum_Dok"))
                        wIdentif_Br = ObjVoStr(.Item("Identif_Br"))
                    End If

                    wSifraArt = ObjVoStr(.Item("Sifra_Art"))
                    wKolicina = ObjVoDec(.Item("Kolic"))
                    wCenaVlez = ObjVoDec(.Item("DokCena"))
                    wMagCena = ObjVoDec(.Item("MagCena"))
                    wUces = ObjVoDec(.Item("Uces"))


                    ReDim Preserve StavkiDok(wIdx)

                    StavkiDok(wIdx).STRBr = wIdx + 1

                    StavkiDok(wIdx).STSifra_Art = wSifraArt

                    StavkiDok(wIdx).STKolic = wKolicina
                    StavkiDok(wIdx).STDokCena = wCenaVlez
                    StavkiDok(wIdx).STMagCena = wMagCena
                    StavkiDok(wIdx).STVlIzl = "V"

                    StavkiDok(wIdx).STPOsn = ObjVoDec(.Item("ProcOsn"))
                    StavkiDok(wIdx).STPTar = ObjVoStr(.Item("Sifra_Tar"))
                    StavkiDok(wIdx).STUces = wUces

                    StavkiDok(wIdx).STDanDokCena = "D"
                    StavkiDok(wIdx).STDanMagCena = "D"
                    StavkiDok(wIdx).STCenaIznos = "N"
                    StavkiDok(wIdx).STImeMat = ""

                    StavkiDok(wIdx).STEdMera = ObjVoStr(.Item("EdMera"))

                    StavkiDok(wIdx).STKontrSer = ""
                    StavkiDok(wIdx).STUcesOsn = 0
                    StavkiDok(wIdx).STUcesDod = 0
                    StavkiDok(wIdx).STUcesKol = 0
                    StavkiDok(wIdx).STAlt_Kolic = 0

                    StavkiDok(wIdx).STCrr = ""
                    StavkiDok(wIdx).STSifBoja = ""
                    StavkiDok(wIdx).STSifVelic = ""
                    StavkiDok(wIdx).STSifra_KatStatus = ""

                    StavkiDok(wIdx).STDobav = ""
                    StavkiDok(wIdx).STKaloProc = 0
                    StavkiDok(wIdx).STTrsCena = 0
                    StavkiDok(wIdx).STKolku_Akcii = 0
                    StavkiDok(wIdx).STKod_Danok = ""
                    StavkiDok(wIdx).STTros = ""

                    lbltxtNestoGledaj.Text = StavkiDok(wIdx).STSifra_Art & " " & "  K=" & wKolicina.ToString("0.###") & " C=" & wCenaVlez.ToString("0.##")

                    lbltxtBrojac.Text = (wIdx + 1).ToString
                    Application.DoEvents()
                End While

                .Close()
            End With

            Return True


        Catch ex As Exception
            If drArtikli IsNot Nothing AndAlso Not drArtikli.IsClosed Then drArtikli.Close()
            MsgBox(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' One handler for both radio buttons. The order button is visible only while receipts mode is
    ''' selected.
    ''' </summary>
    Private Sub rbPriem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPriem.CheckedChanged, rbCeni.CheckedChanged
        If rbPriem.Checked Then cmdImportNar.Visible = True Else cmdImportNar.Visible = False
    End Sub

    Private Sub cmdSporedba_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSporedba.Click
        Dim wSporScan As New NorrelorSporKolicDokScan("a-spor_kolic_dok_scan")

        wSporScan.ShowDialog()

    End Sub

    ''' <summary>
    ''' Entry point for every import format.
    ''' </summary>
    Private Sub cmdOdnadvor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdnadvor.Click
        FizickiImportOdnadvor()

    End Sub

    ''' <summary>
    ''' Maps a 1-based table number to a counter pair. Tables 1 to 4 get their own pair, and any
    ''' higher number shares pair 5.
    ''' </summary>
    Private Sub OdrediOvdeBrojac(ByVal wKojaTabela As Integer, ByRef lblOvdeBrojac As Label, ByRef lbltxtOvdeBrojac As Label)
        If wKojaTabela = 1 Then
            lblOvdeBrojac = lblBrojac
            lbltxtOvdeBrojac = lbltxtBrojac
        ElseIf wKojaTabela = 2 Then
            lblOvdeBrojac = lblBrojac2
            lbltxtOvdeBrojac = lbltxtBrojac2
        ElseIf wKojaTabela = 3 Then
            lblOvdeBrojac = lblBrojac3
            lbltxtOvdeBrojac = lbltxtBrojac3
        ElseIf wKojaTabela = 4 Then
            lblOvdeBrojac = lblBrojac4
            lbltxtOvdeBrojac = lbltxtBrojac4
        Else
            lblOvdeBrojac = lblBrojac5
            lbltxtOvdeBrojac = lbltxtBrojac5
        End If

    End Sub

    ''' <summary>
    ''' Clears all five counters and restores the form colour that XML row errors turned pink.
    ''' </summary>
    Private Sub OcistiBrojaci()
        lblBrojac.Text = ""
        lbltxtBrojac.Text = ""
        lblBrojac.BackColor = Me.BackColor
        lbltxtBrojac.BackColor = Me.BackColor

        lblBrojac2.Text = ""
        lbltxtBrojac2.Text = ""
        lblBrojac2.BackColor = Me.BackColor
        lbltxtBrojac2.BackColor = Me.BackColor

        lblBrojac3.Text = ""
        lbltxtBrojac3.Text = ""
        lblBrojac3.BackColor = Me.BackColor
        lbltxtBrojac3.BackColor = Me.BackColor

        lblBrojac4.Text = ""
        lbltxtBrojac4.Text = ""
        lblBrojac4.BackColor = Me.BackColor
        lbltxtBrojac4.BackColor = Me.BackColor


        lblBrojac5.Text = ""
        lbltxtBrojac5.Text = ""
        lblBrojac5.BackColor = Me.BackColor
        lbltxtBrojac5.BackColor = Me.BackColor
    End Sub

    ''' <summary>
    ''' Token of the last Excel sheet read. A caller using the second constructor can use it to find
    ''' the staged rows.
    ''' </summary>
    Public ReadOnly Property PoslTokenStamp() As Long
        Get
            Return bPoslTokenStamp
        End Get
    End Property

    Public ReadOnly Property VratiData() As DataSet
        Get
            Return bacVratiData
        End Get
    End Property

    ''' <summary>
    ''' Runs the configured follow-up query as plain SQL with every "%1" replaced by the token. For
    ''' example, "exec x %1" with token 123 becomes "exec x 123". An empty command returns False.
    ''' Otherwise a new DataSet replaces any earlier result, even when filling throws.
    ''' </summary>
    Private Function CistoProcitajVoDataSet() As Boolean
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter

        Dim wCmdText As String = bPoslVratiSoKomanda.Trim.Replace("%1", bPoslTokenStamp.ToString("0"))
        Dim DaliProcitalo As Boolean = False

        If wCmdText = "" Then Return False

        bacVratiData = New DataSet

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = wCmdText

                da.SelectCommand = cmd

                da.Fill(bacVratiData)
                DaliProcitalo = True
            End With
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try
        Return DaliProcitalo
    End Function

End Class
