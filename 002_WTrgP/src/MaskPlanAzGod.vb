''' <summary>
''' Form for editing one yearly plan held in a BazaPlanAz object: the header fields (org unit code,
''' plan name, year) and a grid of article rows with a planned quantity and value. When the object
''' raises DodeliOdObj, its values are copied into the fields and the grid. Each header field writes
''' back to the object as soon as it is validated. On accept, ProveriStavki turns the grid rows back
''' into the object's PlanStav array. TekTabela is the DataTable under the grid, and all of these
''' steps share it; bGridAktiven records whether focus was last in the grid or in a header field.
''' </summary>
Public Class MaskPlanAzGod

    Public WithEvents MojPlanAzGod As BazaPlanAz

    ''' <summary>
    ''' InitializeComponent runs before MojPlanAzGod is assigned. Because the field is WithEvents,
    ''' assigning it is what connects MojPlanAzGod_DodeliOdObj to this object's DodeliOdObj event.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPlanAz, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojPlanAzGod = LokObj
    End Sub

    Private Const SirinaForma As Integer = 800
    Private Const VisinaForma As Integer = 610

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox(4)
    Private lblImePlan As New Label
    Private WithEvents txtImePlan As New OpstTextBox
    ''' <summary>
    ''' Stays Nothing until OtvoriLista creates it, so nothing may touch the grid before
    ''' NacrtajEkran has run.
    ''' </summary>
    Private WithEvents pnlIzv As NasEditGrid

    Private resMat As ResN = ResMatDaj()

    ''' <summary>
    ''' Set by the Enter handlers and read by MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private WithEvents lblOsvezi As New System.Windows.Forms.LinkLabel

    Protected Overrides Sub NacrtajEkran()

        Dim toolTip1 As New ToolTip()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", VisinaForma, fontTekNum, 9, SirinaForma)
        SetirajParamForma(TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("p-ime_plan", 10, lblImePlan, txtImePlan)
        DodPole("m-godina", 4, lblGodina, txtGodina)
        ZavrsiGroup(600)

        ' Read after DodPole has placed lblImePlan, so the refresh link ends up 18 pixels below
        ' that label's top.
        Dim lBotTop As Integer = lblImePlan.Top
        Dim lblFont As New Font(fontTekNum, 9)
        With lblOsvezi
            .Location = New System.Drawing.Point(620, lBotTop + 18)
            .Text = resTek.GetStrRob("OsveziTabela")
            .AutoSize = True
            .Font = lblFont
            .TabStop = False
        End With

        Me.Controls.AddRange(New Control() {lblOsvezi})

        txtOrgEd.DelOdKluc = True
        txtImePlan.DelOdKluc = True
        txtGodina.DelOdKluc = True
        ' OtvoriLista comes last because it adds the grid under the header group built above.
        OtvoriLista()
    End Sub
    ''' <summary>
    ''' Builds the grid and its DataTable. The column names set here must match the ones
    ''' DodeliMatStavki and ProveriStavki use. A failure during grid setup is shown in a message box
    ''' and the form stays open.
    ''' </summary>
    Private Sub OtvoriLista()
        Dim staNaziv As String = "Az_PlanGod"
        pnlIzv = New NasEditGrid(Me, Me, staNaziv)
        With pnlIzv
            .Location = New Drawing.Point(0, 141)
            .Size = New Drawing.Size(890, 375)
        End With
        Me.Controls.Add(pnlIzv)
        ' Must come after pnlIzv is created, because it attaches a handler to the grid's Enter
        ' event.
        DodajHandleri()

        Dim staTekPodat As New DataSet
        TekTabela = New DataTable(staNaziv)


        Dim TekKolona As DataColumn
        TekKolona = New DataColumn("Sifra_Art", GetType(String))
        TekTabela.Columns.Add(TekKolona)
        TekKolona = New DataColumn("ImeArt", GetType(String))
        TekTabela.Columns.Add(TekKolona)
        TekKolona = New DataColumn("PlanKol", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)
        TekKolona = New DataColumn("PlanVred", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)
        staTekPodat.Tables.Add(TekTabela)

        Try
            ' Hands the DataSet to the grid and registers IzlezOdPole and SprovediFunk as
            ' callbacks for field exit and key presses.
            pnlIzv.PostTekRep(staTekPodat, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()
            If P_KirLatImeArt = "L" Then
                pnlIzv.PostaviFontKolona("ImeArt", fontTekNum)
            End If
            pnlIzv.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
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
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' While focus is in the grid this returns False; after any header field gets focus it returns
    ''' True.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Resets the object, marks it as a yearly plan ("G"), and then shows the reset values through
    ''' the same routine the DodeliOdObj event uses.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPlanAzGod.Odnovo()
        MojPlanAzGod.PlanGodMes = "G"
        MojPlanAzGod_DodeliOdObj()
        If txtOrgEd.Visible And txtOrgEd.Enabled Then Me.ActiveControl = txtOrgEd
    End Sub
    Private Sub MojPlanAzGod_DodeliOdObj() Handles MojPlanAzGod.DodeliOdObj
        With MojPlanAzGod
            txtOrgEd.Text = .Sifra_oe
            txtImePlan.Text = .ImePlan
            ' A year of 0 is shown as an empty box rather than "0".
            If .Godina = 0 Then
                txtGodina.Text = ""
            Else
                txtGodina.Text = .Godina.ToString
            End If
        End With
        DodeliMatStavki()
    End Sub

    ''' <summary>
    ''' Loads PlanStav into the grid, one row per run of identical consecutive article codes, taking
    ''' the values from the first entry of each run. For codes A, A, B, A it adds three rows, A, B,
    ''' A, with k = 0, 1, 2. If PlanStav is Nothing, the grid is left untouched.
    ''' </summary>
    Private Sub DodeliMatStavki()
        If MojPlanAzGod.PlanStav Is Nothing Then Exit Sub
        Dim iPolMax As Integer = UBound(MojPlanAzGod.PlanStav)
        pnlIzv.Izbrisi()
        Dim i As Integer
        Dim TekRed As DataRow
        Dim Poedna, StarPoedna As String
        StarPoedna = ""
        Dim k As Integer = -1
        Try
            For i = 0 To iPolMax
                Poedna = MojPlanAzGod.PlanStav(i).StSifra_Art
                If Poedna <> StarPoedna Then
                    StarPoedna = Poedna
                    k = k + 1
                    pnlIzv.PostaviNestabilno(k)
                    TekRed = TekTabela.NewRow
                    TekTabela.Rows.Add(TekRed)
                    With MojPlanAzGod.PlanStav(i)
                        TekRed("Sifra_Art") = .StSifra_Art
                        TekRed("ImeArt") = .StImeArt
                        TekRed("PlanKol") = .StKolic
                        TekRed("PlanVred") = .StVred
                    End With
                End If
            Next i

            ' For a zero-length PlanStav (UBound is -1) the loop adds nothing, so the grid gets
            ' one blank row.
            If TekTabela.Rows.Count < 1 Then
                pnlIzv.DodajPrazenRed()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Field exits need no handling here; the routine only fills the callback slot that PostTekRep
    ''' requires.
    ''' </summary>
    Private Sub IzlezOdPole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
    End Sub

    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        If MojKey = 118 Then 'F7
            CistoRefresh()
        ElseIf MojKey = 116 Then 'F5
            If ImeNaPoleto.ToLower.StartsWith("plan") Then
                With EveRedica
                    Dim MojaVred As Decimal = TxtVoDec(EveVrednost)
                    .Item("plankol") = MojaVred
                    .Item("planvred") = MojaVred
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acceptance depends entirely on the grid check and rebuild.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function


    Private TekTabela As DataTable
    ''' <summary>
    ''' First rejects duplicate article codes, comparing trimmed codes and skipping blanks. On a
    ''' duplicate it returns False and PlanStav stays unchanged. Otherwise it rebuilds PlanStav from
    ''' the non-blank rows. For rows A, blank, B the result is A with StRbr 1 and B with StRbr 2.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iRedMax As Integer = TekTabela.Rows.Count - 1
        Dim i, j As Integer

        Dim TekRed As DataRow
        Dim IndStavki As Integer = -1
        Dim MojKol, MojVred As Decimal
        Dim IndDojdeni As Integer = 0

        For i = 0 To iRedMax
            TekRed = TekTabela.Rows(i)
            Dim MatSifra As String = TekRed("Sifra_Art").ToString.Trim
            If MatSifra <> "" Then
                For j = (i + 1) To iRedMax
                    TekRed = TekTabela.Rows(j)
                    If (MatSifra <> "") AndAlso (MatSifra = TekRed("Sifra_Art").ToString.Trim) Then
                        MsgBox("Ima dva isti artikli " & MatSifra)
                        Return False
                    End If
                Next j
            End If
        Next i

        ' Starts as a zero-length array, so a grid with no codes stores an empty PlanStav rather
        ' than Nothing.
        Dim Stav(-1) As BazaPlanAz.PlanStavkiStrukt
        For i = 0 To iRedMax
            TekRed = TekTabela.Rows(i)
            Dim staMatSifra As String = TekRed("Sifra_Art").ToString.Trim
            If staMatSifra <> "" Then
                IndDojdeni = IndDojdeni + 1
                With TekRed
                    MojKol = ObjVoDec(TekRed("PlanKol"))
                    MojVred = ObjVoDec(TekRed("PlanVred"))
                End With
                ' IndStavki always stays one below IndDojdeni: the first is the array index and
                ' the second the 1-based StRbr.
                IndStavki = IndStavki + 1
                ReDim Preserve Stav(IndStavki)
                Stav(IndStavki).StSifra_Art = staMatSifra
                ' Month, percent and price are always stored as zero for the yearly form; only
                ' quantity and value come from the grid.
                Stav(IndStavki).StMesec = 0
                Stav(IndStavki).StRbr = IndDojdeni
                Stav(IndStavki).StKolic = MojKol
                Stav(IndStavki).StVred = MojVred
                Stav(IndStavki).StProc = 0
                Stav(IndStavki).StCena = 0
            End If
        Next i

        MojPlanAzGod.PlanStav = Stav
        Return True
    End Function

    ''' <summary>
    ''' Each header field writes back on validation and marks the plan as yearly again.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojPlanAzGod.PlanGodMes = "G"
        MojPlanAzGod.Sifra_oe = txtOrgEd.Text
    End Sub

    Private Sub txtImePlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePlan.Validated
        MojPlanAzGod.PlanGodMes = "G"
        MojPlanAzGod.ImePlan = txtImePlan.Text
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim MojBroj As Integer = TxtVoInt(txtGodina.Text)
        Dim GodTek As Integer = Date.Today.Year
        ' Accepts only years from five before to ten after the current year. Any other value beeps
        ' and is replaced with the current year.
        If MojBroj < (GodTek - 5) OrElse MojBroj > (GodTek + 10) Then
            Beep()
            MojBroj = GodTek
        End If
        txtGodina.Text = MojBroj.ToString
        MojPlanAzGod.PlanGodMes = "G"
        ' Reparses the normalised text, so Godina always matches what the box shows.
        MojPlanAzGod.Godina = TxtVoInt(txtGodina.Text)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-kartart", "a-tekzal", "a-pregl_finrazl", "a-upr_kart", "a-anal_finrazl"}
    End Function

    Protected Overrides Sub PecatiTekObjekt()
        Dim Pokasadok, Cpok As Integer
        Cpok = 1
        Pokasadok = 1
        ' The copy count is taken from Izbor.Opcii; if it returns False, printing is skipped.
        If Pokasadok > 0 Then
            If Not Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", Cpok) Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        ' Lets pending window messages be processed before the report call starts.
        Application.DoEvents()
        Try
            IzvPlan.PreglPlanPoMes("P", MojPlanAzGod.Godina, "", txtOrgEd.Text, "", PodreduvanjeKomerc.PoVrednost, MojPlanAzGod.ImePlan, DaNe.Ne, PrikaziSto.Kolicina)

        Catch Ero As ArithmeticException
            ' An ArithmeticException triggers one retry with the same arguments. If the retry also
            ' throws, the exception leaves this method, because the other Catch does not handle
            ' errors raised inside a Catch block.
            IzvPlan.PreglPlanPoMes("P", MojPlanAzGod.Godina, "", txtOrgEd.Text, "", PodreduvanjeKomerc.PoVrednost, MojPlanAzGod.ImePlan, DaNe.Ne, PrikaziSto.Kolicina)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
        End Try
    End Sub
    Private Sub lblOsvezi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblOsvezi.Click
        CistoRefresh()
    End Sub
    ''' <summary>
    ''' Shared by the refresh link and F7 in the grid.
    ''' </summary>
    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub

End Class
