' Sends master data, documents and price changes from the database reached through cn to every
' object listed in the grid, and brings each object's orders back. The constructor lays out the
' controls by hand and fills lvwStatus with one row per object from sp_DajObjektiZaPrenos.
' cmdPocni walks every row through RabotiEdenObjekt, and a click in a row's column 6 reruns just
' that row. For each row, RabotiEdenObjekt sets TekOrgEd and opens cnObj with PovrziSoObj, then
' RabotiSoObj calls the Vnesi*, ZemiNaracki and VnesiRazliki steps in a fixed order, all of which
' read those two fields. Progress bars, count labels, the status column and row colours are
' updated as work goes on, with Application.DoEvents so the window repaints during the synchronous
' run.
Imports System.Data.SqlClient
Imports WTrgP.modPrv

Public Class PrefDokVoObj

    ''' <summary>
    ''' Login pair written into every connection string that PovrziSoObj builds, so every row of the
    ''' grid connects with the same credentials and only the server and database differ.
    ''' </summary>
    Private ObjImeNaUserot As String = "korisnik"
    Private ObjPasswordot As String = "<db-password>"
    ''' <summary>
    ''' Connection to the object of the row being processed, replaced by PovrziSoObj for each row
    ''' and closed by RabotiEdenObjekt when that row ends; every KomandaObj command in the Vnesi*
    ''' steps binds to it, so it must be open before RabotiSoObj runs.
    ''' </summary>
    Private cnObj As SqlConnection
    ''' <summary>
    ''' True while a full run or a single-row run is in progress; because the run pumps messages
    ''' with DoEvents, lvwStatus_MouseUp checks this flag to refuse starting a second run inside the
    ''' first.
    ''' </summary>
    Private PostapkataVoTek As Boolean = False

    ''' <summary>
    ''' Running count of rows added by DodajVoGrid, used as the row number shown in column 0 and, by
    ''' Raboti, as the number of items to walk; it equals the item count because DodajVoGrid is the
    ''' only place that adds items.
    ''' </summary>
    Private Rbr As Integer = 0
    Private TekOrgEd As String

    ''' <summary>
    ''' Outcome of one row: RabotiEdenObjekt colours the row yellow for NemaNisto, light green for
    ''' Gotovo and red otherwise, and Raboti stops the whole pass only on FatalnaGreska.
    ''' </summary>
    Private Enum RezultatiPrefrlanje
        Neuspeh
        NemaNisto
        Gotovo
        FatalnaGreska
    End Enum

    ''' <summary>
    ''' NacrtajEkran runs after InitializeComponent because it positions and captions controls that
    ''' must already exist, and it ends by loading the grid, so the list is filled as soon as the
    ''' form is constructed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()

    End Sub

    ''' <summary>
    ''' Places every control by fixed coordinates, takes captions from resTek, adds all controls to
    ''' the form, and finally calls PopolniGrid; the column headers added here must stay in the same
    ''' order as the subitems DodajVoGrid creates, since later code reads subitems by index.
    ''' </summary>
    Private Sub NacrtajEkran()
        With cmdPocni
            .Location = New Point(5, 5)
            .Size = New Size(80, 25)
            .TabIndex = 1
            .Text = resTek.GetStrRob("cmd-prenesi")
        End With

        ' Order options: only orders, orders included (the default) or no orders; RabotiSoObj
        ' reads these three buttons to decide whether the master-data, document and order steps
        ' run.
        With optSamoNar
            .Location = New Point(5, 8)
            .Size = New Size(70, 20)
            .Text = resTek.GetStrRob("o-samonar")
        End With
        With optSoNar
            .Location = New Point(5, 24)
            .Size = New Size(70, 20)
            .Text = resTek.GetStrRob("o-vklnar")
            .Checked = True
        End With
        With optBezNar
            .Location = New Point(5, 39)
            .Size = New Size(70, 20)
            .Text = resTek.GetStrRob("o-nenar")
        End With
        ' The group box owns the three order buttons, so checking one clears the others in the
        ' same box.
        With grboxNar
            .Location = New Point(100, 1)
            .Size = New Size(80, 60)
            .Font = New Font(TekProm.fontTekNum, 8)
            .Text = resTek.GetStrRob("opcii")
            .Controls.AddRange(New Control() {optSamoNar, optSoNar, optBezNar})
            .SendToBack()
        End With

        With lblDatOd
            .Location = New Point(180, 15)
            .Size = New Size(80, 16)
            .Text = resTek.GetStrRob("datum-nar-od")
            .Font = New Font(TekProm.fontTekNum, 9)
        End With
        With lblDatDo
            .Location = New Point(180, 35)
            .Size = New Size(80, 16)
            .Text = resTek.GetStrRob("datum-nar-do")
            .Font = New Font(TekProm.fontTekNum, 9)
        End With
        ' Date range passed as @DatumOd and @DatumDo to sp_NarackiVoPeriod when orders are
        ' collected from each object.
        With txtDatOd
            .Location = New Point(265, 15)
            .Size = New Size(60, 16)
        End With
        With txtDatDo
            .Location = New Point(265, 35)
            .Size = New Size(60, 16)
        End With

        ' Difference options: only differences, differences included (the default) or no
        ' differences, read by RabotiSoObj and RabotiEdenObjekt in the same way as the order
        ' options.
        With optSamoRazl
            .Location = New Point(5, 8)
            .Size = New Size(90, 20)
            .Text = resTek.GetStrRob("o-samorazl")
        End With
        With optSoRazl
            .Location = New Point(5, 24)
            .Size = New Size(90, 20)
            .Text = resTek.GetStrRob("o-vklrazl")
            .Checked = True
        End With
        With optBezRazl
            .Location = New Point(5, 39)
            .Size = New Size(90, 20)
            .Text = resTek.GetStrRob("o-nerazl")
        End With
        With grboxRazl
            .Location = New Point(340, 1)
            .Size = New Size(100, 60)
            .Font = New Font(TekProm.fontTekNum, 8)
            .Text = resTek.GetStrRob("opcii")
            .Controls.AddRange(New Control() {optSamoRazl, optSoRazl, optBezRazl})
            .SendToBack()
        End With

        ' When checked, RabotiSoObj skips groups, brands, customers and articles and goes straight
        ' to documents, orders and differences.
        With chkBezMatic
            .Location = New Point(570, 35)
            .Size = New Size(75, 16)
            .Text = "Bez maticni"
        End With

        With lblArtOd
            .Location = New Point(440, 15)
            .Size = New Size(55, 16)
            .Text = resTek.GetStrRob("p-art_od")
            .Font = New Font(TekProm.fontTekNum, 9)
        End With
        With lblArtDo
            .Location = New Point(440, 35)
            .Size = New Size(55, 16)
            .Text = resTek.GetStrRob("p-art_do")
            .Font = New Font(TekProm.fontTekNum, 9)
        End With

        ' MaxLength 6 matches the length SrediSifra pads the article codes to before they are sent
        ' as @Sifra_Art_Od and @Sifra_Art_Do in VnesiRazliki.
        With txtArtOd
            .Location = New Point(500, 15)
            .Size = New Size(45, 16)
            .MaxLength = 6
        End With
        With txtArtDo
            .Location = New Point(500, 35)
            .Size = New Size(45, 16)
            ' The upper article bound is preset from the parameter artdo_prenosceni, while the
            ' lower bound starts blank and is then sent as DBNull.
            .Text = TekParam.ZemiStr("artdo_prenosceni")
            .MaxLength = 6
        End With

        With cmdKraj
            .Location = New Point(570, 5)
            .Size = New Size(80, 25)
            .TabIndex = 1
            .Text = resTek.GetStrRob("cmd-kraj")
        End With

        ' Twelve columns; index 2 holds the OE code, 4 the server, 5 the database, 6 the clickable
        ' run cell, 7 the status, 8 the OE number on the object side, and 9 to 11 the document
        ' counters written by VnesiDokr.
        With lvwStatus
            .BorderStyle = BorderStyle.FixedSingle
            .Columns.AddRange(New Windows.Forms.ColumnHeader() {Me.cRBr, Me.cSifMark, Me.cOrgEd, Me.cImeMark, Me.cIP, Me.cBaza, Me.cRaboti, Me.cStatus, Me.cOEKnizi, Me.cIsprateni, Me.cGreski, Me.cPostoecki})
            .GridLines = True
            .HeaderStyle = ColumnHeaderStyle.Nonclickable
            .Location = New System.Drawing.Point(5, 65)
            .MultiSelect = False
            .Name = "lvwStatus"
            .Size = New System.Drawing.Size(660, 230)
            .View = View.Details
        End With

        With cRBr
            .Text = resTek.GetStrRob("m-rbr")
            .Width = 45
        End With
        With cSifMark
            .Text = resTek.GetStrRob("m-obj")
            .Width = 55
        End With
        With cOrgEd
            .Text = resTek.GetStrRob("m-oe")
            .Width = 55
        End With
        With cImeMark
            .Text = resTek.GetStrRob("Ime")
            .Width = 130
        End With
        With cIP
            .Text = resTek.GetStrRob("m-IDServer")
            .Width = 130
        End With
        With cBaza
            .Text = resTek.GetStrRob("m-imebaza")
            .Width = 80
        End With
        ' Column 6 is the cell lvwStatus_MouseUp reacts to; its header reuses the start-button
        ' caption and its subitem stays empty.
        With cRaboti
            .Text = resTek.GetStrRob("cmd-prenesi")
            .Width = 70
        End With
        With cStatus
            .Text = resTek.GetStrRob("status")
            .Width = 140
        End With
        With cOEKnizi
            .Text = resTek.GetStrRob("m-oe-tamu")
            .Width = 80
        End With
        With cIsprateni
            .Text = resTek.GetStrRob("m-isprateni")
            .Width = 60
        End With
        With cGreski
            .Text = resTek.GetStrRob("m-greski")
            .Width = 60
        End With
        With cPostoecki
            .Text = resTek.GetStrRob("m-postoecki")
            .Width = 60
        End With

        ' Each transfer category gets one row of label, progress bar, count label at x 480 and
        ' current-code label at x 575, 16 pixels below the previous row; VnesiBrandovi reuses this
        ' first row, the one for groups.
        With lblGr
            .Location = New Point(17, 300)
            .Size = New Size(80, 12)
            .Text = resTek.GetStrRob("Grupa") & "/" & resTek.GetStrRob("Podgrupa")
        End With
        With stsGr
            .Cursor = System.Windows.Forms.Cursors.Default
            .Location = New Point(100, 300)
            .Size = New Size(320, 12)
            .Step = 1
        End With
        With lblStsGr
            .Location = New Point(480, 300)
            .Size = New Size(80, 12)
            .Text = ""
        End With
        With lblTekGr
            .Location = New Point(575, 300)
            .AutoSize = True
            .Text = ""
        End With

        With lblKomint
            .Location = New Point(17, 316)
            .Size = New Size(80, 12)
            .Text = resTek.GetStrRob("meni-komint")
        End With
        With stsKomint
            .Cursor = System.Windows.Forms.Cursors.Default
            .Location = New Point(100, 316)
            .Size = New Size(320, 12)
            .Step = 1
        End With
        With lblStsKom
            .Location = New Point(480, 316)
            .Size = New Size(80, 12)
            .Text = ""
        End With
        With lblTekKom
            .Location = New Point(575, 316)
            .AutoSize = True
            .Text = ""
        End With

        With lblKatArt
            .Location = New Point(17, 332)
            .Size = New Size(80, 12)
            .Text = resTek.GetStrRob("meni-art")
        End With
        With stsKatArt
            .Location = New Point(100, 332)
            .Size = New Size(320, 12)
            .Step = 1
        End With
        With lblStsArt
            .Location = New Point(480, 332)
            .Size = New Size(80, 12)
            .Text = ""
        End With
        With lblTekArt
            .Location = New Point(575, 332)
            .AutoSize = True
            .Text = ""
        End With

        With lblDokr
            .Location = New Point(17, 348)
            .Size = New Size(80, 12)
            .Text = resTek.GetStrRob("m-dok")
        End With
        With stsDokr
            .Location = New Point(100, 348)
            .Size = New Size(320, 12)
            .Step = 1
        End With
        With lblStsDok
            .Location = New Point(480, 348)
            .Size = New Size(80, 16)
            .Text = ""
        End With
        With lblTekDok
            .Location = New Point(575, 348)
            .AutoSize = True
            .Text = ""
        End With

        With lblNar
            .Location = New Point(17, 364)
            .Size = New Size(80, 12)
            .Text = resTek.GetStrRob("m-naracki")
        End With
        With stsNar
            .Location = New Point(100, 364)
            .Size = New Size(320, 12)
            .Step = 1
        End With
        With lblStsNar
            .Location = New Point(480, 364)
            .Size = New Size(80, 16)
            .Text = ""
        End With
        With lblTekNar
            .Location = New Point(575, 364)
            .AutoSize = True
            .Text = ""
        End With

        With lblRazl
            .Location = New Point(17, 380)
            .Size = New Size(80, 12)
            .Text = resTek.GetStrRob("m-razlceni")
        End With
        With stsRazl
            .Location = New Point(100, 380)
            .Size = New Size(320, 12)
            .Step = 1
        End With
        With lblStsRazl
            .Location = New Point(480, 380)
            .Size = New Size(80, 16)
            .Text = ""
        End With
        With lblTekRazl
            .Location = New Point(575, 380)
            .AutoSize = True
            .Text = ""
        End With

        ' After all controls are added the form takes its fixed size, focus goes to the start
        ' date, and PopolniGrid fills lvwStatus last, once its columns exist.
        Me.Size = New Size(680, 427)
        Me.Controls.AddRange(New Control() {cmdPocni, grboxNar, grboxRazl, cmdKraj, lvwStatus, lblStsGr, lblStsKom, lblStsArt, _
        lblStsDok, lblStsNar, lblStsRazl, lblGr, lblKomint, lblKatArt, lblDokr, lblNar, lblRazl, stsGr, stsKomint, _
        stsKatArt, stsDokr, stsNar, stsRazl, lblTekGr, lblTekKom, lblTekArt, lblTekDok, lblTekNar, lblTekRazl, _
        lblDatOd, lblDatDo, txtDatOd, txtDatDo, _
        lblArtOd, lblArtDo, txtArtOd, txtArtDo, chkBezMatic})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Prenos na dokumenti kon objektite"
        Me.Font = New Font(TekProm.fontTekNum, 10)
        Me.ResumeLayout(False)
        Me.ActiveControl = txtDatOd
        PopolniGrid()
    End Sub


    Private Sub PrefDokVoObj_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Location = New Point(10, 40)
    End Sub

    ''' <summary>
    ''' Adds one grid row per record of sp_DajObjektiZaPrenos, run through cn; any failure shows the
    ''' message and leaves the grid with the rows added so far.
    ''' </summary>
    Private Sub PopolniGrid()
        Dim Citac As SqlDataReader
        Dim Komanda As New SqlCommand

        Try
            With Komanda
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajObjektiZaPrenos"
                Citac = .ExecuteReader()
            End With
            With Citac
                While .Read()
                    DodajVoGrid(Citac)
                End While
                .Close()
            End With
        Catch ex As Exception
            ' Citac is still Nothing if ExecuteReader itself threw, so the close is wrapped to
            ' swallow that second error.
            Try
                Citac.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one grid row from the current reader record; a null or blank Ime_Baza falls back to
    ''' WTrg and a null or blank OrgEdVoMark to 1, so columns 5 and 8 are never empty.
    ''' </summary>
    Private Sub DodajVoGrid(ByVal Citac As SqlDataReader)
        Dim TekItem As ListViewItem
        Dim ImeNaBaza As String = "WTrg"
        Dim OrgEd As String = "1"
        If Not (Citac("Ime_Baza") Is DBNull.Value) And Not Convert.ToString(Citac("Ime_Baza")).Trim = "" Then
            ImeNaBaza = Convert.ToString(Citac("Ime_Baza"))
        End If
        If Not (Citac("OrgEdVoMark") Is DBNull.Value) And Not Convert.ToString(Citac("OrgEdVoMark")).Trim = "" Then
            OrgEd = Convert.ToString(Citac("OrgEdVoMark"))
        End If

        ' Rbr grows before the item is created, so the first row shows 1, and Raboti later walks
        ' items 0 through Rbr-1.
        Rbr = Rbr + 1
        TekItem = New ListViewItem(Rbr.ToString)
        lvwStatus.Items.Add(TekItem)

        ' Subitems are added in column order after the row number: mark code, OE code, name,
        ' server, database, empty run cell, empty status, OE number, and three empty counters
        ' filled later by VnesiDokr.
        With TekItem
            .SubItems.Add(Convert.ToString(Citac("Sifra_Mark")))
            .SubItems.Add(Convert.ToString(Citac("Sifra_OE")))
            .SubItems.Add(Convert.ToString(Citac("ImeMark")).Trim)
            .SubItems.Add(Convert.ToString(Citac("ID_Server")).Trim)
            .SubItems.Add(ImeNaBaza.Trim)
            .SubItems.Add("")
            .SubItems.Add("")
            .SubItems.Add(OrgEd.Trim)
            .SubItems.Add("")
            .SubItems.Add("")
            .SubItems.Add("")
        End With
    End Sub
    ''' <summary>
    ''' Opens a new cnObj for the given server and database and returns True on success; a
    ''' SqlException shows server, error number and text and returns False, while any other
    ''' exception reaches the caller's handler.
    ''' </summary>
    Private Function PovrziSoObj(ByVal ImeNaServer As String, ByVal ImeNaBaza As String) As Boolean
        Try
            ' A fresh connection object is built on every call, so each row gets its own
            ' connection and the previous row's is not reused.
            cnObj = New SqlConnection()
            cnObj.ConnectionString = "server=" & ImeNaServer & ";database=" & ImeNaBaza & _
                ";user ID=" & ObjImeNaUserot & ";password=" & ObjPasswordot
            cnObj.Open()
        Catch megaExc As System.Data.SqlClient.SqlException
            Dim ex As SqlException = megaExc
            Dim s As String

            s = "Server:       " & ex.Server & vbCr & _
                "Greska Broj:  " & ex.Number & vbCr & _
                "Greska Tekst: " & ex.Message

            MsgBox(s)

            Return False
        End Try

        Return True

    End Function
#Region " Vnesi "
    ''' <summary>
    ''' Runs the whole list with both buttons disabled and PostapkataVoTek set; only cmdKraj is
    ''' re-enabled afterwards, so a full pass can be started once per opening of the form, while
    ''' single rows can still be rerun from column 6.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocni.Click
        PostapkataVoTek = True
        cmdPocni.Enabled = False
        cmdKraj.Enabled = False

        Raboti()

        cmdKraj.Enabled = True
        PostapkataVoTek = False
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Processes rows 0 through Rbr-1 in order; a row that fails or has nothing to send does not
    ''' stop the loop, only FatalnaGreska from the pre-check does.
    ''' </summary>
    Private Sub Raboti()
        Dim Kraj As Integer = Rbr - 1
        For I As Integer = 0 To Kraj
            If RabotiEdenObjekt(lvwStatus.Items(I)) = RezultatiPrefrlanje.FatalnaGreska Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles one grid row from start to end: clears progress, sets TekOrgEd, optionally checks
    ''' for unsent documents, connects to the row's object, runs RabotiSoObj, shows the message it
    ''' returns and colours the row by the result.
    ''' </summary>
    Private Function RabotiEdenObjekt(ByVal TekItem As ListViewItem) As RezultatiPrefrlanje
        Dim RezultatRab As RezultatiPrefrlanje
        Dim Cit As SqlDataReader
        Dim Komanda As New SqlCommand
        Dim Poraka As String

        ' All six bars and both label sets are cleared first so nothing from the previous row
        ' stays on screen; DoEvents then repaints before the first database call.
        stsGr.Value = 0
        stsKomint.Value = 0
        stsKatArt.Value = 0
        stsDokr.Value = 0
        stsNar.Value = 0
        stsRazl.Value = 0

        lblStsGr.Text = ""
        lblStsKom.Text = ""
        lblStsArt.Text = ""
        lblStsDok.Text = ""
        lblStsNar.Text = ""
        lblStsRazl.Text = ""

        lblTekGr.Text = ""
        lblTekKom.Text = ""
        lblTekArt.Text = ""
        lblTekDok.Text = ""
        lblTekNar.Text = ""
        lblTekRazl.Text = ""
        Application.DoEvents()

        ' TekOrgEd must be set before any step below, because every transfer step reads it instead
        ' of taking the OE code as an argument.
        TekOrgEd = TekItem.SubItems(2).Text

        ' The unsent-document check runs only when neither "only orders" nor "only differences" is
        ' chosen, because in those modes the row must still be processed even when no documents
        ' are waiting.
        If optSamoNar.Checked = False And optSamoRazl.Checked = False Then

            Try
                TekItem.BackColor = Color.Yellow
                PrikaziStatus(TekItem, "proverka novi dok...")
                With Komanda
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_NePrateniDok"
                    .Parameters.Clear()
                    ' A non-numeric OE code makes Convert.ToInt32 throw here, which the handler
                    ' below turns into FatalnaGreska and so ends the whole pass in Raboti.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(TekOrgEd)))
                    Cit = .ExecuteReader()
                End With

                ' With no unsent documents the row is marked yellow and returns NemaNisto without
                ' opening any connection, so groups, customers, articles, orders and differences
                ' are skipped for that row as well.
                If Not Cit.Read Then
                    Cit.Close()
                    TekItem.BackColor = Color.Yellow
                    PrikaziStatus(TekItem, "nema novi dokumenti")
                    Return RezultatiPrefrlanje.NemaNisto
                End If

                Cit.Close()
            Catch ex As Exception
                Try
                    Cit.Close()
                Catch
                End Try
                MessageBox.Show(ex.Message)
                TekItem.BackColor = Color.Red
                Return RezultatiPrefrlanje.FatalnaGreska
            End Try

        End If

        Try
            TekItem.BackColor = Color.Violet
            PrikaziStatus(TekItem, "aktiviram vrska...")

            ' Server and database come from columns 4 and 5 as filled by DodajVoGrid; a failed
            ' connection gives Neuspeh and a red row.
            If Not PovrziSoObj(TekItem.SubItems(4).Text, TekItem.SubItems(5).Text) Then
                RezultatRab = RezultatiPrefrlanje.Neuspeh
                PrikaziStatus(TekItem, "ne se povrzav")
            Else
                PrikaziStatus(TekItem, "prenos...")
                ' RabotiSoObj fills Poraka with either GOTOVO or the message of the last step that
                ' failed, and that text becomes the row's status.
                RezultatRab = RabotiSoObj(TekItem, Poraka)
                PrikaziStatus(TekItem, Poraka)
                cnObj.Close()
            End If

            ' Yellow for NemaNisto, light green for Gotovo, red for everything else; RabotiSoObj
            ' itself returns only Gotovo or Neuspeh, so yellow here can come only from the
            ' pre-check path.
            If RezultatRab = RezultatiPrefrlanje.NemaNisto Then
                TekItem.BackColor = Color.Yellow
            ElseIf RezultatRab = RezultatiPrefrlanje.Gotovo Then
                TekItem.BackColor = Color.LightGreen
            Else
                TekItem.BackColor = Color.Red
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            RezultatRab = RezultatiPrefrlanje.Neuspeh
            TekItem.BackColor = Color.Red
        Finally
            Try
                cnObj.Close()
            Catch
            End Try
        End Try

        Return RezultatRab
    End Function

    ''' <summary>
    ''' Runs the transfer steps in a fixed order and reports through Poraka; every failing step
    ''' except differences only overwrites Poraka and lets the next step run, so the status shows
    ''' the last failure and the result is Neuspeh whenever any step failed.
    ''' </summary>
    Private Function RabotiSoObj(ByVal TekItem As ListViewItem, ByRef Poraka As String) As RezultatiPrefrlanje
        Try
            Poraka = ""
            ' With "only orders" all master-data and document steps are skipped; otherwise groups
            ' and subgroups, brands, customers and articles go first, before documents, unless
            ' chkBezMatic is checked.
            If optSamoNar.Checked = False Then

                If chkBezMatic.Checked = False Then
                    If VnesiPodgrupi(TekItem) = False Then
                        Poraka = "greska-podgrupi/grupi"
                    End If
                    If VnesiBrandovi(TekItem) = False Then
                        Poraka = "greska-brandovi"
                    End If
                    If VnesiKomint(TekItem) = False Then
                        Poraka = "greska-komintenti"
                    End If
                    If VnesiArtikli(TekItem) = False Then
                        Poraka = "greska-artikli"
                    End If
                End If


                ' Documents are skipped when "only differences" is chosen, even though master data
                ' above may still have run.
                If optSamoRazl.Checked = False Then
                    If VnesiDokr(TekItem) = False Then
                        Poraka = "greska-dokumenti"
                    End If
                End If
            End If

            ' Orders run for "include orders" and "only orders"; with "no orders" this step is
            ' skipped.
            If optSoNar.Checked Or optSamoNar.Checked Then
                If ZemiNaracki(TekItem) = False Then
                    Poraka = "greska - naracki"
                End If
            End If

            ' A failed differences step returns Neuspeh immediately, which also keeps GOTOVO from
            ' being written over an earlier failure message.
            If optSoRazl.Checked Or optSamoRazl.Checked Then
                If VnesiRazliki(TekItem) = False Then
                    Poraka = "greska - razliki"
                    Return RezultatiPrefrlanje.Neuspeh
                End If
            End If
            ' An empty Poraka means every step that ran reported success.
            If Poraka <> "" Then
                Return RezultatiPrefrlanje.Neuspeh
            End If
            Poraka = "GOTOVO"
            Return RezultatiPrefrlanje.Gotovo
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return RezultatiPrefrlanje.Neuspeh

    End Function

#Region " Podgrupi "
    ''' <summary>
    ''' Reads the subgroups returned by sp_NoviPodgrupi for a date five days back, collects their
    ''' distinct group codes, then writes every group and after it every subgroup into the object
    ''' database through cnObj; returns False if any record failed to load, save or raised an
    ''' exception.
    ''' </summary>
    Private Function VnesiPodgrupi(ByVal TekItem As ListViewItem) As Boolean
        Dim NemalGreska As Boolean = True

        Dim BazaGrup As New BazaPodgrupi
        Dim BazaGrupiGlava As New BazaGrupi

        Dim i As Integer

        Dim Greska As Greski
        Dim Komanda As New SqlCommand
        Dim KomandaObj As New SqlCommand
        Dim Cit As SqlDataReader
        Dim Ispraten As Boolean

        ' Alfa is passed as @AlfaMoze for groups only, and is D only when the AlfaPodgrupa
        ' parameter is D.
        Dim Alfa As String = "N"
        If TekParam.AlfaPodgrupa = "D" Then
            Alfa = "D"
        End If

        Dim BrojPodgr As Integer
        Dim SifriPodgr() As String
        Dim BrGrupi As Integer
        Dim SifriGrupi() As String
        Dim SlednaGr As String
        Dim PostoiVoNiza As Boolean

        ' One command object is reused for every lookup; its parameters are cleared and rebuilt
        ' for each code.
        With KomandaObj
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpSleden"
        End With

        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NoviPodgrupi"

            .Parameters.Clear()
            ' The date sent is today minus five days, so the same recent subgroups are sent again
            ' on every run in that window.
            .Parameters.Add(New SqlParameter("@Datum", DateTime.Today.AddDays(-5)))

            Cit = .ExecuteReader()
        End With

        ' Arrays start with upper bound 50 for subgroups and 20 for groups and grow in steps of 30
        ' and 10; for example the 52nd subgroup gets index 51, which is above 50, so the array
        ' grows to upper bound 80.
        BrojPodgr = 50

        Dim Indeks As Integer = -1

        ReDim SifriPodgr(BrojPodgr)

        BrGrupi = 20
        Dim Indeks3 As Integer = -1
        ReDim SifriGrupi(BrGrupi)

        With Cit

            While .Read
                If Not (Cit("Sifra_podg") Is DBNull.Value) Then
                    Indeks = Indeks + 1
                    If Indeks > BrojPodgr Then
                        BrojPodgr = BrojPodgr + 30
                        ReDim Preserve SifriPodgr(BrojPodgr)
                    End If
                    SifriPodgr(Indeks) = Convert.ToString(Cit("Sifra_podg"))

                    ' Linear search keeps SifriGrupi free of duplicates; rows (101, group 10),
                    ' (102, group 10), (201, group 20) give subgroups 101, 102, 201 and groups 10,
                    ' 20.
                    PostoiVoNiza = False
                    SlednaGr = Convert.ToString(Cit("Sifra_gr"))
                    For i = 0 To Indeks3
                        If SlednaGr = SifriGrupi(i) Then
                            PostoiVoNiza = True
                            Exit For
                        End If
                    Next

                    If Not PostoiVoNiza Then
                        Indeks3 = Indeks3 + 1
                        If Indeks3 > BrGrupi Then
                            BrGrupi = BrGrupi + 10
                            ReDim Preserve SifriGrupi(BrGrupi)
                        End If
                        SifriGrupi(Indeks3) = SlednaGr
                    End If

                End If
            End While

            .Close()
        End With

        ' Arrays are cut to the number of codes actually read; with no rows the bound becomes -1,
        ' the arrays have no elements, the bar maximum is 0 and both loops below do nothing.
        BrojPodgr = Indeks
        ReDim Preserve SifriPodgr(BrojPodgr)
        BrGrupi = Indeks3
        ReDim Preserve SifriGrupi(BrGrupi)

        Cit = Nothing

        stsGr.Maximum = BrGrupi + 1

        For Indeks3 = 0 To BrGrupi
            lblTekGr.Text = SifriGrupi(Indeks3)
            Application.DoEvents()

            ' A failure on one group is reported and marked in NemalGreska, and the loop continues
            ' with the next group.
            Try
                With KomandaObj
                    .Parameters.Clear()
                    ' sp_lkpSleden is called in mode Tocen on table Grupi; only its return value
                    ' is used, and zero sets Ispraten.
                    .Parameters.Add(New SqlParameter("@Sifra", SifriGrupi(Indeks3)))
                    .Parameters.Add(New SqlParameter("@Tabela", "Grupi"))
                    .Parameters.Add(New SqlParameter("@Nacin", "Tocen"))
                    .Parameters.Add(New SqlParameter("@AlfaMoze", Alfa))
                    .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 6))
                    .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                    .Parameters("@SlednaSifra").Value = ""
                    .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 40))
                    .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                    .Parameters("@SlednoIme").Value = ""
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                        Ispraten = True
                    Else
                        Ispraten = False
                    End If
                End With

                ' The same BazaGrupi instance serves every group, so Odnovo is called before each
                ' Podigni to start from a cleared record.
                With BazaGrupiGlava
                    .Odnovo()
                    If .Podigni(SifriGrupi(Indeks3), PodigniOpcii.Postoecki, Greska) = False Then
                        MsgBox("Podigni - GRUPA " & SifriGrupi(Indeks3))
                        NemalGreska = False
                    Else
                        ' When the lookup did not return zero, the loaded record is set to
                        ' DefiniranNov before Zacuvaj writes it to cnObj; otherwise it is saved in
                        ' the state Podigni left.
                        If Ispraten = False Then
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        End If
                        If .Zacuvaj(Greska, cnObj) = False Then
                            MsgBox("Vnes - GRUPA " & SifriGrupi(Indeks3))
                            NemalGreska = False
                        End If
                    End If
                End With

                ' Count label shows position over total, such as 3/12 for the third of twelve
                ' groups, and is set only after a record finishes without an exception.
                lblStsGr.Text = (Indeks3 + 1).ToString & "/" & (BrGrupi + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemalGreska = False
            Finally
                ' The bar advances in Finally, so it reaches its maximum even when some records
                ' fail.
                stsGr.Value = Indeks3 + 1
                Application.DoEvents()
            End Try

        Next

        ' The group bar is reused for subgroups with a new maximum, so after groups finish it
        ' starts again from 0.
        stsGr.Maximum = BrojPodgr + 1

        ' Subgroups follow the same lookup, load and save steps as groups, with table Podgrupi and
        ' without an @AlfaMoze parameter.
        For Indeks = 0 To BrojPodgr
            lblTekGr.Text = SifriPodgr(Indeks)
            Application.DoEvents()

            Try
                With KomandaObj
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SifriPodgr(Indeks)))
                    .Parameters.Add(New SqlParameter("@Tabela", "Podgrupi"))
                    .Parameters.Add(New SqlParameter("@Nacin", "Tocen"))
                    .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 6))
                    .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                    .Parameters("@SlednaSifra").Value = ""
                    .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 40))
                    .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                    .Parameters("@SlednoIme").Value = ""
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                        Ispraten = True
                    Else
                        Ispraten = False
                    End If
                End With

                With BazaGrup
                    .Odnovo()
                    If .Podigni(SifriPodgr(Indeks), PodigniOpcii.Postoecki, Greska) = False Then
                        MsgBox("Podigni - PODGRUPA " & SifriPodgr(Indeks))
                        NemalGreska = False
                    Else
                        If Ispraten = False Then
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        End If
                        If .Zacuvaj(Greska, cnObj) = False Then
                            MsgBox("Vnes - PODGRUPA " & SifriPodgr(Indeks))
                            NemalGreska = False
                        End If
                    End If
                End With

                lblStsGr.Text = (Indeks + 1).ToString & "/" & (BrojPodgr + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemalGreska = False
            Finally
                stsGr.Value = Indeks + 1
                Application.DoEvents()
            End Try

        Next

        Return NemalGreska
    End Function
#End Region

#Region " Komintenti "
    ''' <summary>
    ''' Sends every customer returned by sp_KomintOdNePrateniDok for this OE and today's date to the
    ''' object, using the same lookup, load, state change and save steps as groups; returns False if
    ''' any customer failed.
    ''' </summary>
    Private Function VnesiKomint(ByVal TekItem As ListViewItem) As Boolean
        Dim NemalGreska As Boolean = True

        Dim BazaKomint As New BazaKomint

        Dim Greska As Greski
        Dim Komanda As New SqlCommand
        Dim KomandaObj As New SqlCommand
        Dim Cit As SqlDataReader
        Dim Ispraten As Boolean

        Dim BrKomit As Integer
        Dim SifriKomit() As String

        With KomandaObj
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpSleden"
        End With

        ' Timeout is raised to 300 seconds for this query, while most other commands use the
        ' default.
        With Komanda
            .Connection = cn
            .CommandTimeout = 300
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_KomintOdNePrateniDok"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(TekOrgEd)))
            .Parameters.Add(New SqlParameter("@Datum", DateTime.Today))

            Cit = .ExecuteReader()
        End With

        BrKomit = 50

        Dim Indeks As Integer = -1

        ReDim SifriKomit(BrKomit)

        With Cit

            While .Read
                ' Rows with a null customer code are skipped without taking an index, so the array
                ' holds only real codes.
                If Not (Cit("Sifra_kup") Is DBNull.Value) Then
                    Indeks = Indeks + 1
                    If Indeks > BrKomit Then
                        BrKomit = BrKomit + 30
                        ReDim Preserve SifriKomit(BrKomit)
                    End If
                    SifriKomit(Indeks) = Convert.ToString(Cit("Sifra_kup"))
                End If
            End While

            .Close()
        End With

        BrKomit = Indeks
        ReDim Preserve SifriKomit(BrKomit)
        Cit = Nothing

        stsKomint.Maximum = BrKomit + 1

        For Indeks = 0 To BrKomit
            lblTekKom.Text = SifriKomit(Indeks)
            Application.DoEvents()

            Try
                ' Customers are looked up in table Komint with @AlfaMoze fixed to N, regardless of
                ' parameters.
                With KomandaObj
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SifriKomit(Indeks)))
                    .Parameters.Add(New SqlParameter("@Tabela", "Komint"))
                    .Parameters.Add(New SqlParameter("@Nacin", "Tocen"))
                    .Parameters.Add(New SqlParameter("@AlfaMoze", "N"))
                    .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 6))
                    .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                    .Parameters("@SlednaSifra").Value = ""
                    .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 40))
                    .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                    .Parameters("@SlednoIme").Value = ""
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                        Ispraten = True
                    Else
                        Ispraten = False
                    End If
                End With

                With BazaKomint
                    .Odnovo()
                    If .Podigni(SifriKomit(Indeks), PodigniOpcii.Postoecki, Greska) = False Then
                        MsgBox("Podigni - KOMINTENT " & SifriKomit(Indeks))
                        NemalGreska = False
                    Else
                        If Ispraten = False Then
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        End If
                        If .Zacuvaj(Greska, cnObj) = False Then
                            MsgBox("Vnes - KOMINTENT " & SifriKomit(Indeks))
                            NemalGreska = False
                        End If
                    End If
                End With

                lblStsKom.Text = (Indeks + 1).ToString & "/" & (BrKomit + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemalGreska = False
            Finally
                stsKomint.Value = Indeks + 1
                Application.DoEvents()
            End Try
        Next

        Return NemalGreska
    End Function
#End Region

#Region " Artikli "
    ''' <summary>
    ''' Sends every article returned by sp_ArtOdNePrateniDok to the object; for articles the object
    ''' already has, the barcode list saved is the union of the object's and the local barcodes and
    ''' names, and duplicate barcode checking is turned off for the save.
    ''' </summary>
    Private Function VnesiArtikli(ByVal TekItem As ListViewItem) As Boolean
        Dim NemalGreska As Boolean = True
        Dim Alfa As String = "N"
        If TekParam.AlfaKatart = "D" Then
            Alfa = "D"
        End If
        Dim BazaArtikl As New BazaArtikl
        Dim BazaArtikl2 As New BazaArtikl
        Dim Indeks As Integer
        Dim ArtKodovi() As ABarKod

        Dim Greska As Greski
        Dim Komanda As New SqlCommand
        Dim KomandaObj As New SqlCommand
        Dim Cit As SqlDataReader
        Dim BrArt As Integer
        Dim SifriArt() As String
        Dim TekOK As Boolean
        Dim Ispraten As Boolean

        With KomandaObj
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpSleden"
        End With

        With Komanda
            .Connection = cn
            ' This query gets a 600-second timeout, and the article array grows by 50 at a time
            ' instead of 30.
            .CommandTimeout = 600
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ArtOdNePrateniDok"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(TekOrgEd)))
            .Parameters.Add(New SqlParameter("@Datum", DateTime.Today))

            Cit = .ExecuteReader()
        End With

        BrArt = 50
        Indeks = -1
        ReDim SifriArt(BrArt)

        With Cit

            While .Read
                If Not (Cit("Sifra_Art") Is DBNull.Value) Then
                    Indeks = Indeks + 1
                    If Indeks > BrArt Then
                        BrArt = BrArt + 50
                        ReDim Preserve SifriArt(BrArt)
                    End If
                    SifriArt(Indeks) = Convert.ToString(Cit("Sifra_Art"))
                End If
            End While

            .Close()
        End With

        BrArt = Indeks
        ReDim Preserve SifriArt(BrArt)
        Cit = Nothing

        stsKatArt.Maximum = BrArt + 1

        For Indeks = 0 To BrArt
            lblTekArt.Text = SifriArt(Indeks)
            Application.DoEvents()

            Try
                With KomandaObj
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SifriArt(Indeks)))
                    .Parameters.Add(New SqlParameter("@Tabela", "KatArt"))
                    .Parameters.Add(New SqlParameter("@Nacin", "Tocen"))
                    .Parameters.Add(New SqlParameter("@AlfaMoze", Alfa))
                    .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 6))
                    .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                    .Parameters("@SlednaSifra").Value = ""
                    .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 40))
                    .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                    .Parameters("@SlednoIme").Value = ""
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                        Ispraten = True
                    Else
                        Ispraten = False
                    End If
                End With

                ' BazaArtikl holds the local record that is finally saved; BazaArtikl2 holds the
                ' object's copy, loaded only when the lookup found the article.
                With BazaArtikl
                    .Odnovo()

                    If .Podigni(SifriArt(Indeks), PodigniOpcii.Postoecki, Greska) = False Then
                        MsgBox("Podigni - ARTIKL " & SifriArt(Indeks))
                        NemalGreska = False
                    Else
                        TekOK = True

                        If Ispraten = True Then
                            With BazaArtikl2
                                .Odnovo()

                                ' Passing cnObj to Podigni loads the article from the object
                                ' database; if that fails TekOK is cleared so the local record is
                                ' not saved at all.
                                If .Podigni(SifriArt(Indeks), PodigniOpcii.Postoecki, Greska, cnObj) = False Then
                                    MsgBox("Objekt Podigni - ARTIKL " & SifriArt(Indeks))
                                    NemalGreska = False
                                    TekOK = False
                                Else
                                    ' Merge starts from the object's barcodes, then adds the local
                                    ' Nom, the object's Nom and the local barcodes, skipping
                                    ' blanks and duplicates; object codes A, B, local Nom C,
                                    ' object Nom A and local codes B, D give A, B, C, D.
                                    Dim DodKodovi As Integer = UBound(.BarKodovi)
                                    ReDim ArtKodovi(DodKodovi)
                                    Array.Copy(.BarKodovi, ArtKodovi, DodKodovi + 1)
                                    MergajEdenKod(ArtKodovi, BazaArtikl.Nom)
                                    MergajEdenKod(ArtKodovi, .Nom)
                                    MergajKodovi(ArtKodovi, BazaArtikl.BarKodovi)
                                    BazaArtikl.BarKodovi = ArtKodovi
                                End If
                            End With
                        Else
                            ' An article the object does not have is marked DefiniranNov and saved
                            ' without any merging.
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        End If

                        If TekOK Then
                            ' ProveriIstBarKod is set to Ne before Zacuvaj, which turns off the
                            ' duplicate barcode check for this save.
                            .ProveriIstBarKod = DaNe.Ne

                            If .Zacuvaj(Greska, cnObj) = False Then
                                MsgBox("Prenos - ARTIKL " & SifriArt(Indeks))
                                NemalGreska = False
                            End If
                        End If

                    End If
                End With
                lblStsArt.Text = (Indeks + 1).ToString & "/" & (BrArt + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemalGreska = False
            Finally
                stsKatArt.Value = Indeks + 1
                Application.DoEvents()
            End Try

        Next

        Return NemalGreska
    End Function
    ''' <summary>
    ''' Appends wNom1, trimmed, to NoviKodovi unless an entry with the same trimmed Nom is already
    ''' there or the value is blank; the array must already be allocated, because UBound is taken
    ''' first.
    ''' </summary>
    Private Sub MergajEdenKod(ByRef NoviKodovi() As ABarKod, ByVal wNom1 As String)
        Dim Najgolem As Integer = UBound(NoviKodovi)
        Dim TekNom As String = wNom1.Trim
        Dim Pronajden As Boolean = False
        Dim i As Integer

        For i = 0 To Najgolem
            If NoviKodovi(i).Nom.Trim = TekNom Then
                Pronajden = True
                Exit For
            End If
        Next
        If Pronajden = False Then
            If Not TekNom.Trim = "" Then
                Najgolem = Najgolem + 1
                ReDim Preserve NoviKodovi(Najgolem)
                NoviKodovi(Najgolem).Nom = TekNom
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends each barcode of TekovniKodovi to NoviKodovi with the same trimmed, blank-skipping,
    ''' duplicate-skipping rule as MergajEdenKod; since Najgolem grows as codes are added, repeats
    ''' inside TekovniKodovi are also caught.
    ''' </summary>
    Private Sub MergajKodovi(ByRef NoviKodovi() As ABarKod, ByVal TekovniKodovi() As ABarKod)
        Dim Najgolem As Integer = UBound(NoviKodovi)
        Dim TekKod As String
        Dim Pronajden As Boolean
        Dim i As Integer

        For j As Integer = 0 To UBound(TekovniKodovi)
            TekKod = TekovniKodovi(j).Nom.Trim
            Pronajden = False
            For i = 0 To Najgolem
                If NoviKodovi(i).Nom.Trim = TekKod Then
                    Pronajden = True
                    Exit For
                End If
            Next
            If Pronajden = False Then
                If Not TekKod = "" Then
                    Najgolem = Najgolem + 1
                    ReDim Preserve NoviKodovi(Najgolem)
                    NoviKodovi(Najgolem).Nom = TekKod
                End If
            End If
        Next
    End Sub

#End Region
#Region " Dokumenti"
    ''' <summary>
    ''' Sends every document from sp_NePrateniDok for TekOrgEd to the object: documents the object
    ''' already has are only marked as sent, the rest are loaded locally, adjusted and saved through
    ''' cnObj, then marked; the counts are written to columns 9, 10 and 11 and the result is False
    ''' if any document failed.
    ''' </summary>
    Private Function VnesiDokr(ByVal TekItem As ListViewItem) As Boolean

        ' Column 8 holds the object's own OE number, which differs from TekOrgEd (column 2);
        ' documents are stored on the object under this number.
        Dim OEBr As String = TekItem.SubItems(8).Text
        Dim OrgEdBroj As Integer = Convert.ToInt32(OEBr)

        Dim BazaDokument As New BazaDokr
        Dim RezultatPrenos As String
        Dim OrgEdStav, OrgEdPrim As Integer

        Dim Greska As Greski
        Dim Komanda As New SqlCommand
        Dim KomandaObj As New SqlCommand
        Dim Cit As SqlDataReader
        Dim Zavrseno As Boolean
        Dim BrDok As Integer
        Dim DokumentiZaPrenos() As PolinjaZaKluc

        Dim IzmPren As Integer = 0
        Dim IzmVraten As Integer = 0
        Dim NemaGreski As Boolean = True
        Dim Indeks As Integer = -1
        Dim Indeks3 As Integer = 0

        ' sp_PodigniDokrKratok on the object decides, through its return value, whether a document
        ' is already there.
        With KomandaObj
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDokrKratok"
        End With

        With Komanda
            .Connection = cn
            .CommandTimeout = 300
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NePrateniDok"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(TekOrgEd)))

            Cit = .ExecuteReader()
        End With

        BrDok = 50

        Indeks = -1
        ReDim DokumentiZaPrenos(BrDok)

        With Cit
            ' Unlike the other readers, no row is skipped here, so a null Sifra_oe, Sifra_Dok or
            ' Broj_Dok would make Convert.ToInt32 throw out of the method.
            While .Read
                Indeks = Indeks + 1
                If Indeks > BrDok Then
                    BrDok = BrDok + 30
                    ReDim Preserve DokumentiZaPrenos(BrDok)
                End If

                DokumentiZaPrenos(Indeks).Sifra_OE = Convert.ToInt32(Cit("Sifra_oe"))
                DokumentiZaPrenos(Indeks).Sifra_Dok = Convert.ToInt32(Cit("Sifra_Dok"))
                DokumentiZaPrenos(Indeks).Broj_dok = Convert.ToInt32(Cit("Broj_Dok"))
                DokumentiZaPrenos(Indeks).Sifra_Prim = Konv.ObjVoInt(Cit("Sifra_Prim"))
                DokumentiZaPrenos(Indeks).ImaDodatna = Konv.ObjVoStr(Cit("ImaDodatna"))

            End While

            .Close()
        End With

        BrDok = Indeks
        ReDim Preserve DokumentiZaPrenos(BrDok)
        Cit = Nothing

        stsDokr.Maximum = BrDok + 1

        For Indeks = 0 To BrDok
            lblTekDok.Text = DokumentiZaPrenos(Indeks).Sifra_OE.ToString & "-" & DokumentiZaPrenos(Indeks).Sifra_Dok.ToString _
                    & "/" & DokumentiZaPrenos(Indeks).Broj_dok.ToString
            Application.DoEvents()

            Try

                ' OE numbers are swapped between the local and the object numbering; with TekOrgEd
                ' 7 and OrgEdBroj 1, a document from OE 3 to receiver 7 gets OE 3 and receiver 1,
                ' one from OE 7 to receiver 5 gets OE 1 and receiver 5, and one without a receiver
                ' gets OE 1 and receiver 0.
                If DokumentiZaPrenos(Indeks).Sifra_Prim > 0 Then

                    If DokumentiZaPrenos(Indeks).Sifra_Prim.ToString = TekOrgEd Then
                        OrgEdPrim = OrgEdBroj
                        OrgEdStav = DokumentiZaPrenos(Indeks).Sifra_OE
                    Else
                        OrgEdPrim = DokumentiZaPrenos(Indeks).Sifra_Prim
                        OrgEdStav = OrgEdBroj
                    End If
                Else
                    OrgEdStav = OrgEdBroj
                    OrgEdPrim = 0
                End If

                With KomandaObj
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEdStav))
                    .Parameters.Add(New SqlParameter("@Sifra_dok", DokumentiZaPrenos(Indeks).Sifra_Dok))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", DokumentiZaPrenos(Indeks).Broj_dok))
                    ' A receiver of 0 and a blank ImaDodatna are sent as DBNull, the same way
                    ' OznaciPraten sends them.
                    .Parameters.Add(New SqlParameter("@Sifra_prim", IIf(OrgEdPrim = 0, DBNull.Value, OrgEdPrim)))
                    .Parameters.Add(New SqlParameter("@ImaDodatna", IIf(DokumentiZaPrenos(Indeks).ImaDodatna.Trim = "", DBNull.Value, DokumentiZaPrenos(Indeks).ImaDodatna)))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                        Zavrseno = True
                    Else
                        Zavrseno = False
                    End If
                End With

                ' A zero return means the object already has the document; it is counted in
                ' Indeks3 and only marked as sent, without loading or saving.
                If Zavrseno Then
                    Indeks3 = Indeks3 + 1
                    OznaciPraten(DokumentiZaPrenos(Indeks))
                Else
                    With BazaDokument
                        If DokumentiZaPrenos(Indeks).Sifra_Prim > 0 Then
                            RezultatPrenos = DokumentiZaPrenos(Indeks).Sifra_Prim.ToString
                        Else
                            RezultatPrenos = ""
                        End If

                        .Odnovo()

                        ' The local document is loaded under its local key, including the receiver
                        ' as text or blank when it has none.
                        If .Podigni(DokumentiZaPrenos(Indeks).Sifra_OE.ToString, DokumentiZaPrenos(Indeks).Sifra_Dok.ToString, _
                            DokumentiZaPrenos(Indeks).Broj_dok.ToString, RezultatPrenos, DokumentiZaPrenos(Indeks).ImaDodatna, _
                            PodigniOpcii.Postoecki, Greska) = False Then

                            MsgBox("Podigni - DOK " & DokumentiZaPrenos(Indeks).Sifra_OE.ToString & "-" & DokumentiZaPrenos(Indeks).Sifra_Dok.ToString & _
                                "/" & DokumentiZaPrenos(Indeks).Broj_dok.ToString)
                            IzmPren = IzmPren + 1
                        Else
                            ' Before saving, the record is forced to DefiniranNov, its Broj_nal is
                            ' cleared, and OE and receiver are replaced by the object-side numbers
                            ' chosen above.
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                            .Broj_nal = 0

                            .PostaviOeAkoMoras(OrgEdStav.ToString)
                            .PostaviPrimaAkoMoras(OrgEdPrim.ToString)
                            .OdrediParamSporedTipdok()
                            .PovekeObidi = False

                            ' Only a successful save increments IzmVraten and marks the document;
                            ' failed loads and saves increment IzmPren instead, and the document
                            ' stays unmarked.
                            If .Zacuvaj(Greska, cnObj) = False Then
                                IzmPren = IzmPren + 1
                                MsgBox("Prenos - DOK " & DokumentiZaPrenos(Indeks).Sifra_OE.ToString & "-" & DokumentiZaPrenos(Indeks).Sifra_Dok.ToString & _
                                    "/" & DokumentiZaPrenos(Indeks).Broj_dok.ToString)

                            Else
                                IzmVraten = IzmVraten + 1
                                OznaciPraten(DokumentiZaPrenos(Indeks))
                            End If

                        End If

                    End With
                End If

                lblStsDok.Text = (Indeks + 1).ToString & "/" & (BrDok + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemaGreski = False
            Finally
                stsDokr.Value = Indeks + 1
                Application.DoEvents()
            End Try

        Next

        ' Column 9 gets the documents saved, column 10 the documents that failed, and column 11
        ' the documents the object already had.
        TekItem.SubItems(9).Text = IzmVraten.ToString
        TekItem.SubItems(10).Text = IzmPren.ToString
        TekItem.SubItems(11).Text = Indeks3.ToString
        Application.DoEvents()


        ' Any failed load or save makes the method return False even when no exception occurred.
        If IzmPren > 0 Then
            NemaGreski = False
        End If

        Return NemaGreski
    End Function

    ''' <summary>
    ''' Runs sp_OznPrateniDok with the document key in its local numbering, so both the
    ''' already-present path and the saved path leave the same mark; a receiver of 0 and a blank
    ''' ImaDodatna become DBNull.
    ''' </summary>
    Private Sub OznaciPraten(ByVal Dokument As PolinjaZaKluc)
        Dim Komanda As New SqlCommand

        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_OznPrateniDok"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Dokument.Sifra_OE))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Dokument.Sifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Dokument.Broj_dok))
            If Dokument.Sifra_Prim = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prim", Dokument.Sifra_Prim))
            End If
            If Dokument.ImaDodatna.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Imadodatna", Dokument.ImaDodatna))
            End If
            .ExecuteNonQuery()
        End With

    End Sub
#End Region

#Region " Naracki "

    ''' <summary>
    ''' Reads the orders of the date range from the object, keeps those whose Sifra_oe equals the
    ''' object-side OE number, and saves each into the database of cn under TekOrgEd; returns True
    ''' when there are none and False if any order failed.
    ''' </summary>
    Private Function ZemiNaracki(ByVal TekItem As ListViewItem) As Boolean
        Dim OEBr As String = TekItem.SubItems(8).Text
        Dim OrgEdBroj As Integer = Convert.ToInt32(OEBr)

        Dim BazaNarac As New BazaNaracki

        Dim Greska As Greski
        Dim Komanda As New SqlCommand
        Dim KomandaObj2 As New SqlCommand
        Dim Cit As SqlDataReader

        Dim IzmPren As Integer = 0
        Dim IzmVraten As Integer = 0
        Dim NemaGreski As Boolean = True
        Dim Indeks As Integer = -1

        Dim BrNar As Integer = 20
        Dim NaracDoc() As PolinjaZaKluc
        ReDim NaracDoc(BrNar)

        ' This reader runs against cnObj, the reverse direction of the other steps, because orders
        ' come from the object.
        With KomandaObj2
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NarackiVoPeriod"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@DatumOd", txtDatOd.Value))
            .Parameters.Add(New SqlParameter("@DatumDo", txtDatDo.Value))

            Cit = .ExecuteReader()
        End With

        With Cit
            While .Read
                ' Only orders of this object's own OE number are kept, so orders for other OE
                ' numbers in the same database are ignored.
                If Convert.ToInt32(Cit("Sifra_oe")) = OrgEdBroj Then
                    Indeks = Indeks + 1
                    If Indeks > BrNar Then
                        BrNar = BrNar + 10
                        ReDim Preserve NaracDoc(BrNar)
                    End If
                    NaracDoc(Indeks).Sifra_OE = Convert.ToInt32(Cit("Sifra_OE"))
                    NaracDoc(Indeks).Sifra_Dok = Convert.ToInt32(Cit("Sifra_Nar"))
                    NaracDoc(Indeks).Broj_dok = Convert.ToInt32(Cit("broj_Nar"))

                End If

            End While

            .Close()
        End With
        Cit = Nothing

        ' With no matching orders the status is set and True is returned before any array trimming
        ' or saving.
        If Indeks < 0 Then
            PrikaziStatus(TekItem, "Nema naracki")
            Return True
        Else
            BrNar = Indeks
            ReDim Preserve NaracDoc(BrNar)
        End If


        ' For each order, its local key is set on BazaNarac; when the object then reports SostObj
        ' as DefiniranOdBaza, the entry's Sifra_OE is set to 0 so the saving loop below skips it.
        For Indeks = 0 To BrNar
            With BazaNarac
                .Sifra_oe = TekOrgEd
                .Sifra_Nar = NaracDoc(Indeks).Sifra_Dok.ToString
                .Broj_Nar = NaracDoc(Indeks).Broj_dok.ToString
                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    NaracDoc(Indeks).Sifra_OE = 0
                End If
            End With
        Next

        With Komanda
            .Connection = cn
        End With

        stsNar.Maximum = BrNar + 1

        For Indeks = 0 To BrNar
            lblTekNar.Text = NaracDoc(Indeks).Sifra_OE.ToString & "-" & NaracDoc(Indeks).Sifra_Dok.ToString _
                    & "/" & NaracDoc(Indeks).Broj_dok.ToString
            Application.DoEvents()

            Try
                ' Entries zeroed above are skipped but still advance the bar and the count label.
                If NaracDoc(Indeks).Sifra_OE > 0 Then
                    With BazaNarac
                        .Odnovo()
                        ' KonekcijaOpc points BazaNarac at cnObj so Podigni reads the order from
                        ' the object under the object-side key.
                        .KonekcijaOpc = cnObj

                        If .Podigni(NaracDoc(Indeks).Sifra_OE.ToString, NaracDoc(Indeks).Sifra_Dok.ToString, _
                             NaracDoc(Indeks).Broj_dok.ToString, PodigniOpcii.Postoecki, Greska) = False Then

                            MsgBox("Podigni - NARACKA " & NaracDoc(Indeks).Sifra_OE.ToString & "-" & _
                                NaracDoc(Indeks).Sifra_Dok.ToString & "/" & NaracDoc(Indeks).Broj_dok.ToString)
                            IzmPren = IzmPren + 1
                        Else
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)

                            .PostaviOeAkoMoras(TekOrgEd)
                            .OdrediParamSporedTipNar()
                            .PovekeObidi = False

                            ' The order is saved through cn after its OE is replaced by TekOrgEd;
                            ' saved orders count in IzmVraten and failed ones in IzmPren, though
                            ' neither count is shown in the grid.
                            If .Zacuvaj(Greska, cn) = False Then
                                IzmPren = IzmPren + 1
                                MsgBox("Prenos - NARACKA " & NaracDoc(Indeks).Sifra_OE.ToString & "-" & _
                                    NaracDoc(Indeks).Sifra_Dok.ToString & "/" & NaracDoc(Indeks).Broj_dok.ToString)
                            Else
                                IzmVraten = IzmVraten + 1
                            End If

                        End If
                    End With

                End If

                lblStsNar.Text = (Indeks + 1).ToString & "/" & (BrNar + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemaGreski = False
            Finally
                stsNar.Value = Indeks + 1
                Application.DoEvents()
            End Try

        Next

        Application.DoEvents()

        If IzmPren > 0 Then
            NemaGreski = False
        End If

        Return NemaGreski

    End Function

#End Region

    ''' <summary>
    ''' Pushes new prices of the OE's organisation group to the object with sp_902 and appends
    ''' TekOrgEd to each price's Ispraten list so it is not sent to this OE again; returns True when
    ''' the OE has no group or an inactive one, and False only if an exception occurred for some
    ''' price.
    ''' </summary>
    Private Function VnesiRazliki(ByVal TekItem As ListViewItem) As Boolean
        Dim OEBr As String = TekItem.SubItems(8).Text

        Dim i As Integer

        Dim Greska As Greski
        Dim Cit As SqlDataReader
        Dim BrCen As Integer
        Dim StavCena() As StavkiCeni
        Dim Ispraten As String
        Dim SifrIspr() As String
        Dim MoreNa As String

        Dim Komanda As New SqlCommand
        Dim KomandaObj2 As New SqlCommand

        Dim NemalGreski As Boolean = False
        Dim Indeks As Integer = -1

        ' sp_DajGrOrgZaOE returns the group code of TekOrgEd in an output parameter; the variable
        ' Ispraten here holds that group code, not a flag.
        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajGrOrgZaOE"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(TekOrgEd)))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", SqlDbType.Char, 6))
            .Parameters("@Sif_GrOrg").Direction = ParameterDirection.Output
            .Parameters("@Sif_GrOrg").Value = ""
            .ExecuteNonQuery()
            Ispraten = Konv.ObjVoStr(.Parameters("@Sif_GrOrg").Value)
        End With

        ' An OE that belongs to no group is reported in the label and counts as success.
        If Ispraten = "" Then
            lblTekRazl.Text = TekOrgEd & " ne e vo grupa"
            Return True
        End If

        Dim BazaGrOrg As New BazaGrOrg

        With BazaGrOrg

            ' An inactive group also counts as success; if the group cannot be loaded, prices are
            ' still processed.
            If .Podigni(Ispraten, PodigniOpcii.Postoecki, Greska) Then

                If Not .Aktivna = "D" Then
                    Return True
                End If
            End If

        End With

        With KomandaObj2
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_902"
        End With

        ' Both article bounds are normalised to six characters and written back into the text
        ' boxes before use, so the user sees the padded values.
        txtArtOd.Text = TekProm.SrediSifra(txtArtOd.Text, 6)
        txtArtDo.Text = TekProm.SrediSifra(txtArtDo.Text, 6)

        With Komanda
            .CommandText = "sp_PodigniCeniZaOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", Ispraten))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(TekOrgEd)))
            ' A blank bound is sent as DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(txtArtOd.Text = "", DBNull.Value, txtArtOd.Text)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(txtArtDo.Text = "", DBNull.Value, txtArtDo.Text)))
            ' @Samo_Novi is always D here.
            .Parameters.Add(New SqlParameter("@Samo_Novi", "D"))
            Cit = .ExecuteReader()
        End With

        BrCen = 50
        ReDim StavCena(BrCen)

        Dim DaSe As Boolean

        With Cit
            While .Read
                DaSe = True

                ' Ispraten is a whitespace-separated list of OE codes already served; with list "3
                ' 7 12" and TekOrgEd "7" the price is skipped, with "3 12" it is kept.
                MoreNa = Konv.ObjVoStr(Cit("Ispraten")).Trim
                If Not MoreNa = "" Then
                    SifrIspr = MoreNa.Split()
                    For i = 0 To UBound(SifrIspr)
                        If SifrIspr(i).Trim = TekOrgEd Then
                            DaSe = False
                            Exit For
                        End If
                    Next
                End If

                If DaSe Then
                    Indeks = Indeks + 1
                    If Indeks > BrCen Then
                        BrCen = BrCen + 30
                        ReDim Preserve StavCena(BrCen)
                    End If

                    StavCena(Indeks).Sifra = Convert.ToString(Cit("Sifra_Art"))
                    StavCena(Indeks).Ispraten = Konv.ObjVoStr(Cit("Ispraten"))

                    ' Each kept price stores the article code, the existing list and the price as
                    ' Decimal for the later loop.
                    StavCena(Indeks).Iznos = Convert.ToDecimal(Cit("Cena"))

                End If

            End While

            .Close()
        End With

        BrCen = Indeks
        ReDim Preserve StavCena(BrCen)
        Cit = Nothing

        stsRazl.Maximum = BrCen + 1

        For Indeks = 0 To BrCen
            lblTekRazl.Text = StavCena(Indeks).Sifra
            Application.DoEvents()

            Try

                ' sp_902 on the object gets the price as @KrCena with @DanKrCena D and today's
                ' date; if it throws, the list update below is skipped, so the price is tried
                ' again on the next run.
                With KomandaObj2
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", OEBr))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", StavCena(Indeks).Sifra))
                    .Parameters.Add(New SqlParameter("@KrCena", StavCena(Indeks).Iznos))
                    .Parameters.Add(New SqlParameter("@DanKrCena", "D"))
                    .Parameters.Add(New SqlParameter("@Datum_dok", DateTime.Today))
                    .ExecuteNonQuery()
                End With

                ' The new list is the old one trimmed plus a space and TekOrgEd; "3 12" with OE 7
                ' becomes "3 12 7", and an empty list becomes just "7".
                MoreNa = StavCena(Indeks).Ispraten.Trim
                If Not StavCena(Indeks).Ispraten = "" Then
                    MoreNa = MoreNa + " "
                End If
                MoreNa = MoreNa + TekOrgEd

                ' The updated list is written back through cn with sp_IzmenicenGrOrg_Ispr for this
                ' group and article.
                With Komanda
                    .CommandText = "sp_IzmenicenGrOrg_Ispr"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrOrg", Ispraten))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", StavCena(Indeks).Sifra))
                    .Parameters.Add(New SqlParameter("@Ispraten", MoreNa))
                    .ExecuteNonQuery()
                End With

                lblStsRazl.Text = (Indeks + 1).ToString & "/" & (BrCen + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                ' The flag here starts False and becomes True on any exception; the function
                ' returns its negation, so one failure makes the whole step report False.
                NemalGreski = True
            Finally
                stsRazl.Value = Indeks + 1
                Application.DoEvents()
            End Try
        Next

        Return Not NemalGreski

    End Function

    ''' <summary>
    ''' Sends every brand returned by sp_NoviBrandovi for the last five days to the object, in the
    ''' same lookup, load, state change and save pattern as groups; the local flag starts False and
    ''' turns True on any failure, and the method returns True only if it stayed False.
    ''' </summary>
    Private Function VnesiBrandovi(ByVal TekItem As ListViewItem) As Boolean
        Dim NemalGreska As Boolean = False

        Dim BazaBrand As New BazaBrand

        Dim Greska As Greski
        Dim Komanda As New SqlCommand
        Dim KomandaObj As New SqlCommand
        Dim Cit As SqlDataReader
        Dim Ispraten As Boolean

        Dim BrojBrand As Integer
        Dim SifriBrand() As String

        With KomandaObj
            .Connection = cnObj
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpSleden"
        End With

        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NoviBrandovi"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Datum", DateTime.Today.AddDays(-5)))

            Cit = .ExecuteReader()
        End With

        BrojBrand = 50

        Dim Indeks As Integer = -1

        ReDim SifriBrand(BrojBrand)

        With Cit

            While .Read
                If Not (Cit("Sifra_Drg") Is DBNull.Value) Then
                    Indeks = Indeks + 1
                    If Indeks > BrojBrand Then
                        BrojBrand = BrojBrand + 30
                        ReDim Preserve SifriBrand(BrojBrand)
                    End If
                    SifriBrand(Indeks) = Convert.ToString(Cit("Sifra_Drg"))

                End If
            End While

            .Close()
        End With

        BrojBrand = Indeks
        ReDim Preserve SifriBrand(BrojBrand)
        Cit = Nothing

        ' Brands reuse the group progress bar and labels, so after this step they show the brand
        ' count, not the group count.
        stsGr.Maximum = BrojBrand + 1

        For Indeks = 0 To BrojBrand
            lblTekGr.Text = SifriBrand(Indeks)
            Application.DoEvents()

            Try
                With KomandaObj
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SifriBrand(Indeks)))
                    ' Brands are looked up in table DrgPodel, without an @AlfaMoze parameter.
                    .Parameters.Add(New SqlParameter("@Tabela", "DrgPodel"))
                    .Parameters.Add(New SqlParameter("@Nacin", "Tocen"))
                    .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 6))
                    .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                    .Parameters("@SlednaSifra").Value = ""
                    .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 40))
                    .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                    .Parameters("@SlednoIme").Value = ""
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                        Ispraten = True
                    Else
                        Ispraten = False
                    End If
                End With

                With BazaBrand
                    .Odnovo()
                    If .Podigni(SifriBrand(Indeks), PodigniOpcii.Postoecki, Greska) = False Then
                        MsgBox("Podigni - BRAND " & SifriBrand(Indeks))
                        NemalGreska = True
                    Else
                        If Ispraten = False Then
                            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        End If
                        If .Zacuvaj(Greska, cnObj) = False Then
                            MsgBox("Vnes - BRAND " & SifriBrand(Indeks))
                            NemalGreska = True
                        End If
                    End If
                End With

                lblStsGr.Text = (Indeks + 1).ToString & "/" & (BrojBrand + 1).ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                NemalGreska = True
            Finally
                stsGr.Value = Indeks + 1
                Application.DoEvents()
            End Try

        Next

        Return NemalGreska = False
    End Function

#End Region

    ''' <summary>
    ''' Writes the message into column 7 and repaints at once, because the run is synchronous and
    ''' the screen would not update otherwise.
    ''' </summary>
    Private Sub PrikaziStatus(ByVal TekItem As ListViewItem, ByVal Poraka As String)
        TekItem.SubItems(7).Text = Poraka
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A mouse-up on column 6 of a row reruns that row alone; during a run, or on any other cell,
    ''' it only beeps.
    ''' </summary>
    Private Sub lvwStatus_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStatus.MouseUp
        If PostapkataVoTek Then
            Beep()
            Exit Sub
        End If

        Dim SeVrakja As Boolean
        Dim OKRedica As Integer
        Dim TekRedica As ListViewItem

        OtkrijNaKojaKelija(e.X, e.Y, TekRedica, OKRedica)

        ' Kolona keeps its starting value 0 when the click is past the last column, so such clicks
        ' beep as well.
        If TekRedica Is Nothing OrElse Not OKRedica = 6 Then
            Beep()
        Else
            PostapkataVoTek = True
            ' The start button is put back to whatever state it had, so a finished full pass keeps
            ' it disabled.
            SeVrakja = cmdPocni.Enabled
            cmdPocni.Enabled = False
            cmdKraj.Enabled = False

            RabotiEdenObjekt(TekRedica)

            cmdKraj.Enabled = True

            cmdPocni.Enabled = SeVrakja
            PostapkataVoTek = False
        End If

    End Sub

    ''' <summary>
    ''' Finds the row at the click height by probing at x 5, then adds column widths from the row's
    ''' left edge until a column contains the point; with the widths set in NacrtajEkran, column 6
    ''' covers offsets 495 to 564 from that edge.
    ''' </summary>
    Private Sub OtkrijNaKojaKelija(ByVal xKoor As Integer, ByVal yKoor As Integer, ByRef ListRedica As ListViewItem, ByRef Kolona As Integer)
        Dim Koordinati As New Point(xKoor, yKoor)
        ' Probing at x 5 instead of the click's x lets a row be found wherever along its height
        ' the click falls.
        ListRedica = lvwStatus.GetItemAt(5, yKoor)

        If ListRedica Is Nothing Then
            Exit Sub
        End If

        Dim RedPoz As Rectangle = ListRedica.GetBounds(ItemBoundsPortion.ItemOnly)
        Dim TekKel As ColumnHeader
        Dim Sirina As Integer = 0
        Dim TekPoz As Rectangle

        For i As Integer = 0 To lvwStatus.Columns.Count - 1
            TekKel = lvwStatus.Columns(i)
            TekPoz = New Rectangle(RedPoz.Left + Sirina, RedPoz.Top, TekKel.Width, RedPoz.Height)

            If TekPoz.Contains(Koordinati) Then
                Kolona = i
                Exit Sub
            End If

            Sirina = Sirina + lvwStatus.Columns(i).Width
        Next

    End Sub

    ''' <summary>
    ''' Choosing only differences also selects no orders, so RabotiSoObj runs nothing but
    ''' VnesiRazliki.
    ''' </summary>
    Private Sub optSamoRazl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSamoRazl.Click
        If optSamoRazl.Checked = True Then
            optBezNar.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Choosing only orders also selects no differences, so RabotiSoObj runs nothing but
    ''' ZemiNaracki.
    ''' </summary>
    Private Sub optSamoNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSamoNar.Click
        If optSamoNar.Checked = True Then
            optBezRazl.Checked = True
        End If
    End Sub

    Private Sub txtDatOd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatOd.KeyPress
        MojKeyPress(sender, e)
    End Sub

    Private Sub txtDatDo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatDo.KeyPress
        MojKeyPress(sender, e)
    End Sub

    Private Sub txtArtOd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtArtOd.KeyPress
        MojKeyPress(sender, e)
    End Sub

    Private Sub txtArtDo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtArtDo.KeyPress
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control by sending a Tab, and Handled keeps the Enter
    ''' character from reaching the box.
    ''' </summary>
    Private Sub MojKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(vbTab)
            e.Handled = True
        End If
    End Sub
End Class
