''' <summary>
''' Plan po meseci za org. edinica, ime na plan i godina, po podelba na artiklite (Drugo1 ili
''' podgrupa, spored parametarot PlanTipArt) namesto po artikl: MaskPlanAz vrz BazaPlanAzPodel.
''' </summary>
Public Class MaskPlanAzPodel
    '-------------------------- Objekti ---------------------------------
#Region "Variables"

    ''' <summary>
    ''' The editable grid is created in OtvoriLista, not here, so every method that touches pnlIzv
    ''' depends on NacrtajEkran having already run.
    ''' </summary>
    Private WithEvents pnlIzv As NasEditGrid

    ''' <summary>
    ''' The plan object being edited. Its DodeliOdObj event refills the header fields and the grid,
    ''' and ProveriStavki rebuilds its PlanStav array from the grid before saving.
    ''' </summary>
    Public WithEvents MojPlanAz As BazaPlanAzPodel

    ''' <summary>
    ''' Read once per form instance. "D" makes ImePodel look names up in Drugo1 and any other value
    ''' makes it use subgroups. The constructor also copies it into MojPlanAz.KojaPodel so the
    ''' object works on the same division.
    ''' </summary>
    Private PlanTipArt As String = TekParam.ZemiStr("PlanTipArt")

    ''' <summary>
    ''' The form width and height are passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Private Const SirinaForma As Integer = 860
    Private Const VisinaForma As Integer = 610

    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    ''' <summary>
    ''' Built with lblImeOrgEd so that the org unit code field has its name label paired with it.
    ''' </summary>
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblGodina As Label = New Label
    Private WithEvents txtGodina As NumTextBox = New NumTextBox(4)

    Private lblImePlan As Label = New Label
    Private WithEvents txtImePlan As OpstTextBox = New OpstTextBox
    '-------------------------- Kraj na Objekti -------------------------

    ' za vo program
    Private resMat As ResN = ResNasi.ResMatDaj
    '-------------------------- Sporedni Stvari -------------------------
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Its ContainerControl is set to this form at the start of NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider   ' za up kontr.

    '-------------------------- Strukturi -------------------------------
    '-------------------------- Kraj na Strukturi -----------------------

    Private grboxOsn As New GroupBox

    ''' <summary>
    ''' Both links are placed beside the header group in NacrtajEkran. Clicking lblOsvezi refreshes
    ''' the grid through CistoRefresh.
    ''' </summary>
    Private WithEvents lblStaviNaSite As LinkLabel = New LinkLabel
    Private WithEvents lblOsvezi As LinkLabel = New LinkLabel

#End Region


#Region "NacrtajEkran"

    ''' <summary>
    ''' Holds one row per division code, with the code, its name, the VkupKol total and the columns
    ''' Plan1 to Plan12, one per month. DodeliMatStavki writes it and ProveriStavki reads it.
    ''' </summary>
    Private TekTabela As DataTable

    ''' <summary>
    ''' The base form receives the plan object. KojaPodel is set only after Me.MojPlanAz is
    ''' assigned, because it is set through that field.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPlanAzPodel, ByVal AktMoznost As String)

        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        Me.MojPlanAz = LokObj
        ' Objektot znae koja podelba ja ureduva ovaa maska.
        Me.MojPlanAz.KojaPodel = PlanTipArt

    End Sub

    ''' <summary>
    ''' Lays out the header group first, then the two links, then the grid through OtvoriLista,
    ''' which also wires the focus handlers.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim PomFont As Font
        Dim PomTooltip As New ToolTip

        ' Momentalen Error-checking (up kontr)
        Me.GreskaProv.ContainerControl = Me


        ' Passes the form height, font and size, and width to the shared form setup.
        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(Me.grboxOsn)

        ' Adds the org unit code field together with its label and its name label. The 6 matches
        ' the code length given to TugaSifra.
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("p-ime_plan", 10, lblImePlan, txtImePlan)
        DodPole("m-godina", 4, lblGodina, txtGodina)

        ' Closes the header group that NovGroup opened. Every field added between the two calls
        ' belongs to it.
        ZavrsiGroup(600)

        ' The links line up with the plan name label. The second link sits 18 pixels below the
        ' first, at the same x of 620 just right of the group.
        Dim PomNum As Integer = lblImePlan.Top
        PomFont = New Font(TekProm.fontTekNum, 9)
        lblStaviNaSite.Location = New Point(620, PomNum)
        lblStaviNaSite.Text = modPrv.resTek.GetStrRob("RasprPoMes")
        lblStaviNaSite.AutoSize = True
        lblStaviNaSite.Font = PomFont
        ' Keeping the links out of the tab order lets the keyboard move from the header fields
        ' straight to the grid.
        lblStaviNaSite.TabStop = False
        lblOsvezi.Location = New Point(620, PomNum + 18)
        lblOsvezi.Text = modPrv.resTek.GetStrRob("OsveziTabela")
        lblOsvezi.AutoSize = True
        lblOsvezi.Font = PomFont
        lblOsvezi.TabStop = False

        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblStaviNaSite, Me.lblOsvezi})

        ' ==============================================================================================
        ' KOJ PRAI DEFINIRA HEADERET VO GRIDOT DRUGA TABELA OD GORE TREBA DA SE DEFINIRA
        ' =============================================================================================

        txtOrgEd.DelOdKluc = True
        txtImePlan.DelOdKluc = True
        txtGodina.DelOdKluc = True


        ' ----- TEKOVNA TABELA --------
        OtvoriLista()

    End Sub


    ''' <summary>
    ''' Creates the grid, wires the focus handlers, builds the empty table and hands both the table
    ''' and the callbacks to the grid.
    ''' </summary>
    Private Sub OtvoriLista()
        Dim MeGrid As String = "Az_PlanPoMesPodel"
        Dim TekDataSet As DataSet


        ' The grid name "Az_PlanPoMesPodel" is also used as the DataTable name below.
        pnlIzv = New NasEditGrid(CType(Me, EkranOpst), Me, MeGrid)
        ' Puts the grid below the header at y 141. Its width of 890 is larger than SirinaForma.
        pnlIzv.Location = New System.Drawing.Point(0, 141)
        pnlIzv.Size = New System.Drawing.Size(890, 375)
        Me.Controls.Add(pnlIzv)

        ' Must run after pnlIzv is created, because it attaches a handler to pnlIzv.Enter.
        DodajHandleri()
        TekDataSet = New DataSet
        Dim PomKoloni As DataColumn  ' za novite tabeli
        TekTabela = New DataTable(MeGrid)
        ' These column names are relied on by DodeliMatStavki, IzlezOdPole, SumaRed, SprovediFunk
        ' and ProveriStavki. Month k always maps to the column "Plan" & k.
        PomKoloni = New DataColumn("Sifra_Podel", GetType(System.String))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("ImePodel", GetType(System.String))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("VkupKol", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan1", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan2", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan3", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan4", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan5", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan6", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan7", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan8", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan9", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan10", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan11", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Plan12", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        PomKoloni = New DataColumn("Qwe", GetType(System.Decimal))
        TekTabela.Columns.Add(PomKoloni)
        TekDataSet.Tables.Add(TekTabela)

        Try

            ' IzlezOdPole and SprovediFunk are passed as callbacks. Their parameters carry the
            ' row, the field name and the entered value or pressed key.
            pnlIzv.PostTekRep(TekDataSet, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()

            pnlIzv.Show()
        Catch ex As Exception
            ' A failure here is only shown in a message box. The form stays open.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The Enter handlers keep bGridAktiven true while focus is in the grid and false while it is
    ''' in a header field. MozePreviewNavig reads this flag.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtImePlan.Enter, AddressOf Pole_Enter
        AddHandler txtGodina.Enter, AddressOf Pole_Enter

        AddHandler pnlIzv.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False

    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True

    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False    '  nikogas za dopolnitelnite podatoci ?
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' While the grid has focus, preview navigation is refused.
        If bGridAktiven Then
            Return False    ' ja vrakjam kontrolata za moze
        Else
            Return True
        End If
    End Function

#End Region

#Region "Load-Data-Store"

    ' Al za tukja vo slucaj na transakcija na pr proveri dali ima zaklucnato period
    ' i slicno ne spomnuvam cudesa
    Protected Overrides Sub DrugoLoad()
        ' Runs on load and puts focus on the org unit code field.
        ForsirajNajlevo()
        Me.ActiveControl = txtOrgEd


    End Sub

    ' Tuka se naodjat inicijalizacii od ovoj instanciran objekt
    ' vo slucaj da ima vekje naodena prv zapis i da se vice vo 
    ' karticka forma(vo sprotivno ova ne mora da bide overriden)
    ' Ama NE SE POVIKUVA OD INIC-IZBOR()
    Protected Overrides Sub OdPocetok()

        ' vo MojBetTrans.NoviTrans FillMe.MojTransVid.IdTransVid ke go setira
        ' filter so ovoj (proveri dali e prvo Inic-Izbor() napravena)

        MojPlanAz.Odnovo()

        ' Called directly after Odnovo, so the fields and the grid show the reset object without
        ' waiting for the event.
        MojPlanAz_DodeliOdObj()

        ' ako e kartica da pocne ona.. sinc ke vidam
        If txtOrgEd.Visible And txtOrgEd.Enabled Then
            Me.ActiveControl = txtOrgEd
        End If

    End Sub

#End Region


#Region "DodeliMatStavki"

    ''' <summary>
    ''' Also runs as the handler of MojPlanAz.DodeliOdObj. It copies the header values first and
    ''' then fills the grid.
    ''' </summary>
    Private Sub MojPlanAz_DodeliOdObj() Handles MojPlanAz.DodeliOdObj
        ' se koristi od DodeliVred(ObjTS,)

        Dim LokObj As BazaPlanAzPodel = MojPlanAz

        txtOrgEd.Text = LokObj.Sifra_oe
        txtImePlan.Text = LokObj.ImePlan
        ' A year of 0 is shown as an empty field rather than "0".
        If LokObj.Godina = 0 Then
            txtGodina.Text = ""
        Else
            txtGodina.Text = CInt(LokObj.Godina).ToString
        End If

        ' Clears only the local reference. MojPlanAz is unchanged.
        LokObj = Nothing

        DodeliMatStavki()

    End Sub

    ''' <summary>
    ''' Groups PlanStav entries into one grid row for each run of consecutive equal StSifra_Podel.
    ''' For example, A/month1=5, A/month2=3, B/month1=4 gives row A with Plan1=5, Plan2=3, VkupKol=8
    ''' and row B with Plan1=4, VkupKol=4. A code that appears again after another code gets a
    ''' second row.
    ''' </summary>
    Private Sub DodeliMatStavki()
        ' ja dodeluva PlanStav vo grid


        If MojPlanAz.PlanStav Is Nothing Then Exit Sub

        ' UBound gives the last index. An empty array with bound -1 skips the loop and leads to
        ' the empty row added below.
        Dim LenStavki As Integer = UBound(MojPlanAz.PlanStav)
        Dim i As Integer
        pnlIzv.Izbrisi()

        Dim TekRed As DataRow = Nothing

        Dim SifraTeku As String = ""
        Dim SifraNova As String
        Dim KolonaKol As String
        ' Starts at -1 so that the first new row gets index 0.
        Dim TekRb As Integer = -1


        Try

            For i = 0 To LenStavki
                SifraNova = MojPlanAz.PlanStav(i).StSifra_Podel
                If SifraNova <> SifraTeku Then
                    SifraTeku = SifraNova
                    TekRb = TekRb + 1
                    pnlIzv.PostaviNestabilno(TekRb)

                    TekRed = TekTabela.NewRow
                    TekTabela.Rows.Add(TekRed)
                    TekRed("Sifra_Podel") = MojPlanAz.PlanStav(i).StSifra_Podel
                    TekRed("ImePodel") = MojPlanAz.PlanStav(i).StImePodel
                    TekRed("VkupKol") = 0
                End If
                ' StMesec selects the column. A month outside 1 to 12 names no column and throws,
                ' which the Catch reports, and the remaining entries are skipped.
                KolonaKol = "Plan" & MojPlanAz.PlanStav(i).StMesec.ToString
                TekRed(KolonaKol) = MojPlanAz.PlanStav(i).StKolic
                ' The total accumulates every entry. If one code has the same month twice, the
                ' cell keeps the last amount but VkupKol counts both.
                TekRed("VkupKol") = Konv.ObjVoDec(TekRed("VkupKol")) + MojPlanAz.PlanStav(i).StKolic

            Next

            If TekTabela.Rows.Count < 1 Then
                pnlIzv.DodajPrazenRed()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Any field whose name starts with "plan", in any letter case, recalculates the row total.
    ''' Leaving the code field looks up the division name for the trimmed code.
    ''' </summary>
    Private Sub IzlezOdPole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        ' dali ke pravime nesto koga ke izleze odreden pole
        If ImePole.ToLower.StartsWith("plan") Then
            DataRedica("VkupKol") = SumaRed(DataRedica)
        ElseIf ImePole = "Sifra_Podel" Then
            DataRedica("ImePodel") = ImePodel(VrednostNaPoleto.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Imeto na podelbata: Drugo1 koga PlanTipArt e "D", inaku podgrupa; nepostoecka sifra dava "".
    ''' </summary>
    Private Function ImePodel(ByVal Sifra As String) As String
        Dim Gr As Greski
        If Sifra = "" Then Return ""
        If PlanTipArt = "D" Then
            Dim Dr As New BazaDrugoX
            ' KoeDrugo is set before Podigni so that the lookup searches the first Drugo set.
            Dr.KoeDrugo = "1"
            If Dr.Podigni(Sifra, PodigniOpcii.Postoecki, Gr) Then Return Dr.Ime
        Else
            Dim Pg As New BazaPodgrupi
            If Pg.Podigni(Sifra, PodigniOpcii.Postoecki, Gr) Then Return Pg.ImePodGr
        End If
        Return ""
    End Function

    Private Function SumaRed(ByVal EveRedica As DataRow) As Decimal
        With EveRedica
            ' The lowercase names still find the columns Plan1 to Plan12, because a DataRow lookup
            ' by name falls back to a case-insensitive match. For example, 10 in Plan1, 5 in Plan2
            ' and zero in the other months gives 15.
            Return Konv.ObjVoDec(.Item("plan1")) + Konv.ObjVoDec(.Item("plan2")) + Konv.ObjVoDec(.Item("plan3")) + Konv.ObjVoDec(.Item("plan4")) + Konv.ObjVoDec(.Item("plan5")) + Konv.ObjVoDec(.Item("plan6")) + Konv.ObjVoDec(.Item("plan7")) + Konv.ObjVoDec(.Item("plan8")) + Konv.ObjVoDec(.Item("plan9")) + Konv.ObjVoDec(.Item("plan10")) + Konv.ObjVoDec(.Item("plan11")) + Konv.ObjVoDec(.Item("plan12"))
        End With
    End Function

    ''' <summary>
    ''' F7 refreshes the grid from any cell. F5 in a month cell copies the typed value to all twelve
    ''' months, so 20 gives VkupKol 240.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        ' dali ke napravi popreceni kluci
        If MojKey = Keys.F7 Then
            CistoRefresh()
        ElseIf MojKey = Keys.F5 AndAlso ImeNaPoleto.ToLower.StartsWith("plan") Then
            Dim PomDec As Decimal
            With EveRedica
                ' Takes the value as typed (EveVrednost), not what the row currently holds.
                PomDec = Konv.TxtVoDec(EveVrednost)
                .Item("plan1") = PomDec
                .Item("plan2") = PomDec
                .Item("plan3") = PomDec
                .Item("plan4") = PomDec
                .Item("plan5") = PomDec
                .Item("plan6") = PomDec
                .Item("plan7") = PomDec
                .Item("plan8") = PomDec
                .Item("plan9") = PomDec
                .Item("plan10") = PomDec
                .Item("plan11") = PomDec
                .Item("plan12") = PomDec
                .Item("VkupKol") = SumaRed(EveRedica)
            End With
        End If
    End Sub

#End Region

#Region "Kontrola"

    Protected Overrides Function DrugoProveriAkc() As Boolean

        ' Saving continues only if the grid rows pass ProveriStavki, which also loads them into
        ' the object.
        If Not ProveriStavki() Then
            Return False
        End If
        Return True


    End Function

    ''' <summary>
    ''' Makes two passes. The first rejects duplicate codes. The second turns every row that has a
    ''' code into twelve month entries in MojPlanAz.PlanStav.
    ''' </summary>
    Private Function ProveriStavki() As Boolean


        Dim RbNajdolen As Integer = TekTabela.Rows.Count - 1
        Dim i, j As Integer
        Dim SifraTeku As String

        Dim EveRedica As DataRow
        Dim EveRedicaNova As DataRow

        Dim BrStavki As Integer = -1

        Dim BrSmetki As Integer = 0

        Dim KolonaKol As String

        Dim Kolicina As Decimal

        Dim MapaKluci As BazaPlanAzPodel.PlanStavkiStrukt()


        ' Compares every pair of trimmed, non-blank codes. The first duplicate shows a message and
        ' returns False before PlanStav is touched.
        For i = 0 To RbNajdolen

            EveRedica = TekTabela.Rows(i)
            SifraTeku = EveRedica("Sifra_Podel").ToString.Trim
            If SifraTeku <> "" Then

                For j = i + 1 To RbNajdolen
                    EveRedicaNova = TekTabela.Rows(j)
                    If SifraTeku <> "" Then
                        If SifraTeku = EveRedicaNova("Sifra_Podel").ToString.Trim Then
                            ' vekje postoi
                            MsgBox("Ima dve isti podelbi " & SifraTeku)
                            Return False
                        End If
                    End If
                Next

            End If

        Next

        ' Starts from an empty array, so a grid with no codes saves an empty PlanStav instead of
        ' Nothing.
        ReDim MapaKluci(-1)

        ' go dolvuvam RBr na stavka za da mi go sporedam

        For i = 0 To RbNajdolen
            EveRedica = TekTabela.Rows(i)
            SifraTeku = EveRedica("Sifra_Podel").ToString.Trim

            If SifraTeku <> "" Then

                ' Counts the rows that have a code, starting at 1. The count becomes StRbr, so
                ' blank rows leave no gaps.
                BrSmetki = BrSmetki + 1

                EveRedicaNova = EveRedica
                ' Every month is stored, even when it is zero. Two coded rows give 24 entries,
                ' with BrStavki ending at 23 and the second row's entries carrying StRbr 2.
                For k As Integer = 1 To 12
                    KolonaKol = "Plan" & k.ToString
                    Kolicina = Konv.ObjVoDec(EveRedica(KolonaKol))

                    BrStavki = BrStavki + 1
                    ReDim Preserve MapaKluci(BrStavki)

                    MapaKluci(BrStavki).StSifra_Podel = SifraTeku
                    MapaKluci(BrStavki).StMesec = k
                    MapaKluci(BrStavki).StRbr = BrSmetki
                    MapaKluci(BrStavki).StKolic = Kolicina
                    ' The grid has no columns for percent or price, so both are stored as zero.
                    MapaKluci(BrStavki).StProc = 0
                    MapaKluci(BrStavki).StCena = 0

                Next
                EveRedicaNova = Nothing 'za ke vidam dal ke ima zoshto da vadi error


            End If
        Next

        ' Replaced only after both passes succeed.
        MojPlanAz.PlanStav = MapaKluci
        Return True

    End Function

    ' Validacija  vo Transakcii za ovaa polinja od Transakcija
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' Each header field copies its text into the object once validated, so the object follows
        ' the screen.
        MojPlanAz.Sifra_oe = txtOrgEd.Text

    End Sub

    Private Sub txtImePlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePlan.Validated

        MojPlanAz.ImePlan = txtImePlan.Text

    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated

        Dim PomInt As Integer = Konv.TxtVoInt(txtGodina.Text)
        Dim GodinaTeku As Integer = DateTime.Today.Year

        ' Accepts years from five years before to ten years after the current year. Any other
        ' value beeps and is replaced by the current year.
        If PomInt < GodinaTeku - 5 OrElse PomInt > GodinaTeku + 10 Then
            Beep()
            PomInt = GodinaTeku
        End If
        ' pak vo objektot
        txtGodina.Text = PomInt.ToString
        ' Reads the value back from the field so that the object and the screen hold the same
        ' year.
        MojPlanAz.Godina = Konv.TxtVoInt(txtGodina.Text)

    End Sub

#End Region

#Region "Pecatenje"

    ''' <summary>
    ''' Keys of the options listed in the left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-kartart", "a-tekzal", "a-pregl_finrazl", _
            "a-upr_kart", "a-anal_finrazl"}
    End Function

    Protected Overrides Sub PecatiTekObjekt()

        Dim BrKopii As Integer = 1
        ' The report runs only when Izbor.Opcii returns True.
        If BrKopii > 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", BrKopii) Then

            ' Processes pending window messages so the options dialog is repainted or closed
            ' before the report starts.
            Application.DoEvents()

            Try
                ' Year and plan name come from the object. The org unit code comes from the text
                ' field.
                IzvPlan.PreglPlanPoMesPodel("P", MojPlanAz.Godina, "", txtOrgEd.Text, PodreduvanjeKomerc.PoVrednost, MojPlanAz.ImePlan, DaNe.Ne, PrikaziSto.Kolicina)
            Catch ea As ArithmeticException

                ' After an ArithmeticException the same report is tried once more. An exception
                ' thrown here is not caught by the Catch below and leaves the method.
                IzvPlan.PreglPlanPoMesPodel("P", MojPlanAz.Godina, "", txtOrgEd.Text, PodreduvanjeKomerc.PoVrednost, MojPlanAz.ImePlan, DaNe.Ne, PrikaziSto.Kolicina)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
            End Try
        End If

    End Sub

#End Region


    ' ----------------- Sporedni stvari --------------
    Private Sub lblOsvezi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblOsvezi.Click
        CistoRefresh()

    End Sub
    Private Sub CistoRefresh()
        ' Shared by the refresh link and the F7 key in the grid.
        pnlIzv.Refreshiraj()  ' go pominuvam samo Header Area

    End Sub

End Class
