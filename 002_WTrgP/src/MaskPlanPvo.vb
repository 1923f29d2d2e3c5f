''' <summary>
''' Edits a plan held in a BazaPlanAz object: three header fields (org-unit code, plan name, year)
''' and a grid of per-article quantities. When the object raises DodeliOdObj, the header boxes are
''' filled and its PlanStav entries become grid rows, one row per run of consecutive entries with
''' the same article code. Header edits go back to the object as each box fires Validated. The grid
''' goes back only when the base class calls DrugoProveriAkc, which rejects duplicate article codes
''' and rebuilds PlanStav from the rows. bGridAktiven records whether the grid or a header box last
''' got focus, and that decides whether preview navigation is allowed.
''' </summary>
Public Class MaskPlanPvo

    ''' <summary>
    ''' Declared WithEvents so that MojPlanAz_DodeliOdObj runs whenever this object raises
    ''' DodeliOdObj. The handler is hooked when the constructor assigns the field.
    ''' </summary>
    Public WithEvents MojPlanAz As WTrgP.BazaPlanAz

    Private Const SirinaForma As Int32 = 570
    Private Const VisinaForma As Int32 = 625


    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private lblGodina As New Label
    Private lblImePlan As New Label
    Private resMat As ResN = ResNasi.ResMatDaj()
    ''' <summary>
    ''' Set to True by the grid's Enter handler and back to False by each header box's Enter
    ''' handler.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' Backing table of the grid, created in OtvoriLista. DodeliMatStavki and ProveriStavki both
    ''' read it, so the screen must be built before either of them runs.
    ''' </summary>
    Private TekTabela As System.Data.DataTable

    ''' <summary>
    ''' The three edit boxes are created before InitializeComponent. MojPlanAz is assigned last,
    ''' which hooks the DodeliOdObj handler only once the form exists.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPlanAz, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        '
        ' Required for Windows Form Designer support
        '
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        txtGodina = New NumTextBox(4)
        txtImePlan = New OpstTextBox
        InitializeComponent()
        MojPlanAz = LokObj 'gi sekavme poraneinicijalizacii
    End Sub

    Protected Overrides Sub NacrtajEkran()
        'ova ne go runat prethodno zatoa sto go deklariram objektot kako propaga od 
        'bazniot mi eran objekt. Ovie resursi ne se neshto tesko za da se alociraat
        Dim ToolXS As New ToolTip()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("p-ime_plan", 10, lblImePlan, txtImePlan)
        DodPole("m-godina", 4, lblGodina, txtGodina)
        ZavrsiGroup(530)
        Dim YLoc As Integer = lblImePlan.Top

        Dim MojFont As Font
        MojFont = New Font(TekProm.fontTekNum, 9)


        txtOrgEd.DelOdKluc = True
        txtImePlan.DelOdKluc = True
        txtGodina.DelOdKluc = True

        ' The grid is opened after the header group is finished. It sits at y 141, below that
        ' group.
        OtvoriLista()
    End Sub

    ''' <summary>
    ''' The table is named Az_Plan, the same as the grid. Its only quantity column is Plan1, so
    ''' every "Plan" &amp; month name used elsewhere must resolve to a column that exists here.
    ''' </summary>
    Private Sub OtvoriLista()
        Dim ImePlain As String = "Az_Plan"
        pnlIzv = New NasEditGrid(Me, Me, ImePlain)
        pnlIzv.Location = New System.Drawing.Point(0, 141)
        pnlIzv.Size = New System.Drawing.Size(890, 375)
        Me.Controls.Add(pnlIzv) 'ja sakavme ovaa rabota

        ' This must follow the creation of pnlIzv, because it hooks pnlIzv.Enter.
        DodajHandleri()

        Dim PrivTabela As New System.Data.DataSet
        Dim MojaKol As System.Data.DataColumn
        TekTabela = New System.Data.DataTable(ImePlain)
        MojaKol = New System.Data.DataColumn("Sifra_Art", GetType(System.String))
        TekTabela.Columns.Add(MojaKol)
        MojaKol = New System.Data.DataColumn("ImeArt", GetType(System.String))
        TekTabela.Columns.Add(MojaKol)
        MojaKol = New System.Data.DataColumn("Plan1", GetType(Decimal))
        TekTabela.Columns.Add(MojaKol)

        PrivTabela.Tables.Add(TekTabela)
        Try
            ' PostTekRep takes the DataSet wrapping TekTabela, plus the two callbacks the grid
            ' calls on field exit and on key presses.
            pnlIzv.PostTekRep(PrivTabela, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()
            ' When the P_KirLatImeArt setting is "L", the article-name column is shown in the
            ' fontTekNum font.
            If TekParam.P_KirLatImeArt = "L" Then pnlIzv.PostaviFontKolona("ImeArt", TekProm.fontTekNum)
            pnlIzv.Show()
        Catch Ex As Exception
            MsgBox(Ex.Message)
        End Try
    End Sub


    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtImePlan.Enter, AddressOf Pole_Enter
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler pnlIzv.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while a header box, not the grid, has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Calls Odnovo on the object, then calls the refill handler directly instead of waiting for
    ''' the event. Focus returns to the org-unit box only if that box can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPlanAz.Odnovo()
        MojPlanAz_DodeliOdObj()
        If txtOrgEd.Visible And txtOrgEd.Enabled Then
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    Private Sub MojPlanAz_DodeliOdObj() Handles MojPlanAz.DodeliOdObj
        With MojPlanAz
            txtOrgEd.Text = .Sifra_oe
            txtImePlan.Text = .ImePlan
            ' A year of 0 is shown as an empty box.
            If .Godina = 0 Then
                txtGodina.Text = ""
            Else
                txtGodina.Text = .Godina.ToString
            End If
        End With
        DodeliMatStavki()
    End Sub

    ''' <summary>
    ''' Rows are grouped by consecutive article code. For example, entries with codes A, A, B give
    ''' two rows, while A, B, A gives three. If PlanStav is Nothing, the method returns before
    ''' touching the grid.
    ''' </summary>
    Private Sub DodeliMatStavki()
        If MojPlanAz.PlanStav Is Nothing Then Exit Sub
        Dim MaxI As Int32 = UBound(MojPlanAz.PlanStav)
        pnlIzv.Izbrisi()
        Dim i As Int32
        Dim NRed As System.Data.DataRow
        Dim PredhArtLeft As String = ""
        Dim IzborKolona As String
        Dim ArtLeft As String
        Dim PlanI As Int32 = -1

        Try
            For i = 0 To MaxI
                With MojPlanAz.PlanStav(i)
                    ArtLeft = .StSifra_Art
                    If ArtLeft <> PredhArtLeft Then
                        PredhArtLeft = ArtLeft

                        ' PlanI is the zero-based index of the row about to be added, and it is
                        ' handed to PostaviNestabilno before the row is created.
                        PlanI += 1
                        pnlIzv.PostaviNestabilno(PlanI)
                        NRed = TekTabela.NewRow()
                        TekTabela.Rows.Add(NRed)
                        NRed("Sifra_Art") = .StSifra_Art
                        NRed("ImeArt") = .StImeArt
                    End If
                    IzborKolona = "Plan" & .StMesec.ToString
                    ' NRed still points at the last new row, so later entries for the same article
                    ' fill that same row. An entry with StMesec 1 and StKolic 12 sets Plan1 to 12.
                    ' A month with no matching column throws, and the Catch below reports it.
                    NRed(IzborKolona) = .StKolic
                End With
            Next i
            ' An empty result still leaves the user one blank row to type into.
            If TekTabela.Rows.Count < 1 Then pnlIzv.DodajPrazenRed()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub IzlezOdPole(ByVal DataRedica As System.Data.DataRow, _
                           ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        If ImePole.ToLower.StartsWith("plan") Then
        End If
    End Sub

    ''' <summary>
    ''' Plan1 is the only quantity column, so the row total is just that cell converted to Decimal.
    ''' </summary>
    Private Function SumaRed(ByVal EveRedica As DataRow) As Decimal
        With EveRedica
            Return Konv.ObjVoDec(.Item("plan1"))
        End With
    End Function

    ''' <summary>
    ''' Key callback from the grid. F7 refreshes the grid. F5 on any "plan…" column writes the typed
    ''' text, converted to Decimal, into Plan1 of that row.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, _
                             ByVal ImeNaPoleto As String, _
                             ByVal MojKey As Keys, _
                             ByVal EveVrednost As String, _
                          ByVal EveRedica As DataRow) 'ja vadi keypressot doadeno preku SpecifikaFunk na gridot
        If MojKey = Keys.F7 Then
            CistoRefresh()
        ElseIf MojKey = Keys.F5 Then
            If ImeNaPoleto.ToLower.StartsWith("plan") Then
                With EveRedica
                    .Item("plan1") = Konv.TxtVoDec(EveVrednost)
                End With
            End If

        End If
    End Sub

    ''' <summary>
    ''' The base class calls this before accepting the object; returning False stops the accept.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Rows with blank codes are skipped in both passes. Codes are compared after trimming, so rows
    ''' "A " and "A" count as a duplicate: the method shows the message and returns False, leaving
    ''' PlanStav unchanged.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim LastR As Int32 = TekTabela.Rows.Count - 1
        Dim i As Int32
        Dim j As Int32
        Dim NovKol As DataRow
        Dim PlanI As Int32 = -1
        Dim Kolic As Decimal
        Dim PlanStav() As WTrgP.BazaPlanAz.PlanStavkiStrukt
        Dim RBR As Int32 = 0
        Dim BrMes As Int32
        Dim PredArt As String
        Dim TekRedica As DataRow
        Dim IzborKol As String

        For i = 0 To LastR 'nema da dojde do -1
            TekRedica = TekTabela.Rows(i)
            PredArt = TekRedica("Sifra_Art").ToString.Trim
            If PredArt <> "" Then
                For j = i + 1 To LastR
                    TekRedica = TekTabela.Rows(j)
                    If PredArt <> "" AndAlso PredArt = TekRedica("Sifra_Art").ToString.Trim Then
                        MsgBox("Ima dva isti artikli " & PredArt)
                        Return False
                    End If
                Next j
            End If
        Next i
        ' An empty array, rather than Nothing, is what results when every row has a blank code.
        ReDim PlanStav(-1)
        For i = 0 To LastR
            TekRedica = TekTabela.Rows(i)
            PredArt = TekRedica("Sifra_Art").ToString.Trim
            If PredArt <> "" Then
                ' RBR counts only non-blank rows, so rows A, blank, B get sequence numbers 1 and
                ' 2.
                RBR += 1
                NovKol = TekRedica
                BrMes = 1
                ' BrMes starts at 1 and the loop stops once it exceeds 1, so each article yields
                ' exactly one item: month 1 with the Plan1 quantity, and price and percent set to
                ' zero.
                Do
                    IzborKol = "Plan" & BrMes.ToString
                    Kolic = Konv.ObjVoDec(TekRedica(IzborKol))
                    PlanI += 1
                    ReDim Preserve PlanStav(PlanI)
                    With PlanStav(PlanI)
                        .StSifra_Art = PredArt
                        .StMesec = BrMes
                        .StRbr = RBR
                        .StKolic = Kolic
                        .StProc = 0
                        .StCena = 0
                    End With
                    BrMes += 1
                Loop Until BrMes > 1
                NovKol = Nothing
            End If
        Next i
        ' The object's list is replaced as a whole, and only after the duplicate check has passed.
        MojPlanAz.PlanStav = PlanStav
        Return True
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojPlanAz.Sifra_oe = txtOrgEd.Text
    End Sub

    Private Sub txtImePlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePlan.Validated
        MojPlanAz.ImePlan = txtImePlan.Text
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim GodChi As Int32 = Konv.TxtVoInt(txtGodina.Text)
        Dim GodSeg As Int32 = Date.Today.Year
        ' With current year Y, any value from Y-5 to Y+10 is kept. Anything else, such as Y+11,
        ' beeps and becomes Y.
        If GodChi < GodSeg - 5 OrElse GodChi > (GodSeg + 10) Then
            Beep()
            GodChi = GodSeg
        End If
        txtGodina.Text = GodChi.ToString

        ' The box is re-read so that the object receives the corrected year, not the typed one.
        MojPlanAz.Godina = Konv.TxtVoInt(txtGodina.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-zprerab", "a-anal_rabnal", "a-pec_rabnal", "a-potr_norm", "a-potr_sur", "a-plan_pvosur"}
    End Function

    Protected Overrides Sub PecatiTekObjekt()
        Dim KolkuDok As Int32 = 1
        ' KolkuDok starts at 1, so printing depends only on Izbor.Opcii returning True. DoEvents
        ' lets the form repaint before the report runs.
        If KolkuDok > 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDok) Then
            System.Windows.Forms.Application.DoEvents()
            Try
                IzvPlan.PreglPlanSur("P", MojPlanAz.Godina, txtOrgEd.Text, MojPlanAz.ImePlan)
            Catch ex As ArithmeticException
                Exit Sub
            Catch eghj As Exception
                MsgBox(eghj.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
            End Try
        End If
    End Sub
    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub
End Class
