' Windows form for entering a production plan held in a BazaPlanPro object: a header (group,
' ordering code, plan number, plan date and period) and two editable grids, the upper one for
' finished products with planned quantities and the lower one for raw materials. Header fields are
' written into MojPlanPro as each one validates, while grid rows are copied back only in
' DrugoProveriAkc, and MojPlanPro_DodeliOdObj refills the whole screen from the object. The sum of
' the upper grid's quantities drives the lower grid: each raw-material row turns its percentage
' coefficient into a needed amount and a proposal after stock. The recipe button rebuilds the
' lower grid from a stored procedure fed through a global temporary table. Two focus flags record
' which grid is active and steer previews, Escape, F6 and F7.
Imports System.Data.SqlClient


Public Class MaskPlanPro
    ''' <summary>
    ''' Form width and height handed to OpstiPodatociForma when the screen is built.
    ''' </summary>
    Private Const SirinaForma As Integer = 860
    Private Const VisinaForma As Integer = 610

    ''' <summary>
    ''' Counts calls to PresmDolenGrid; the first two return early, and nothing in this class resets
    ''' the counter, so every later call recalculates the lower grid.
    ''' </summary>
    Private PrvNavrat As Integer = 0
    ''' <summary>
    ''' Defaults written into the group and ordering-code fields when they are entered blank (see
    ''' txtSifGrOrg_Enter and txtSifNar_Enter).
    ''' </summary>
    Private DefGrOrg As String = "GRADSK"
    Private DefSifNar As String = "1"
    ''' <summary>
    ''' Units found for the current group by NajdiDefOrgEd: the last one with TipMag "G" and the
    ''' last one with TipMag "S". Stock lookups use the first for the upper grid and the second for
    ''' the lower; both stay empty until a validated group yields such units.
    ''' </summary>
    Private KojaOrgEdGotov As String = ""
    Private KojaOrgEdSurov As String = ""

    ''' <summary>
    ''' Format argument passed to both quantity editors in PostaviNumParam.
    ''' </summary>
    Private bKolicFormat As String
    Private bTekFaktor As Decimal = 0
    Private bTekFaktor2 As Decimal = 0
    ''' <summary>
    ''' Both flags are passed to UnvRokKontr.TrebaKontrSer when leaving the upper quantity cell.
    ''' </summary>
    Private bSurRokKontrDali As String = ""
    Private bProizRokKontrDali As String = ""
    Private resMat As ResN = ResNasi.ResMatDaj()

    ''' <summary>
    ''' Focus flags: bGridAktiven is set while an upper-grid editor has focus and bGridAktiven2
    ''' while a lower-grid editor has it; the Enter handlers and ToggleDefKontrola keep at most one
    ''' of them True. Previews, Escape, F6 and F7 branch on them.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so that MojPlanPro_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj.
    ''' </summary>
    Public WithEvents MojPlanPro As BazaPlanPro

    ''' <summary>
    ''' The base form receives the same object; it is also kept here under its concrete type so its
    ''' fields, methods and events are reachable from this form.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPlanPro, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        MojPlanPro = LokObj
    End Sub
    ''' <summary>
    ''' Builds the screen in a fixed order: header group, then the two grid panels, then the extra
    ''' controls of the upper panel, then numeric formats. NacrtajDrugiPodatoci places controls into
    ''' pnlStavki, so it comes after OtvoriLista has positioned that panel.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ToolTip As ToolTip = New ToolTip()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-devkalk", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '* PRVA GRUPA
        NovGroup(grboxOsn)
        DodPoleOpis("p-pogon", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)
        DodPoleOpis("m-SifPlan", 3, lblSifNar, txtSifNar, lblImeNar, 30)
        DodPole("p-br_plan", 9, lblBrPlan, txtBrPlan)
        DodPoleDesno("m-DatPlan", 8, lblDatPlan, txtDatPlan)
        DodPole("p-za_period", 8, lblZaDatumOd, txtZaDatumOd)
        DodPoleDesnoBezLbl(8, txtZaDatumDo, lblZaDatumOd, 23)
        NadoluTekMe(0.1)

        ZavrsiGroup(600)

        ' Group, ordering code and plan number are marked DelOdKluc; txtBrPlan_Enter proposes a
        ' plan number only once the first two are filled.
        txtSifGrOrg.DelOdKluc = True
        txtSifNar.DelOdKluc = True
        txtBrPlan.DelOdKluc = True
        ' With AutoSize off the name labels keep the size given by DodPoleOpis, however long the
        ' looked-up name is.
        lblImeGrOrg.AutoSize = False
        lblImeNar.AutoSize = False
        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)
        OtvoriLista2(pnlStavki2)
        Me.Controls.Add(pnlStavki2)

        NacrtajDrugiPodatoci()
        PostaviNumParam()

        txtDatPlan.ForsEnabled = True

    End Sub


    Private Sub NacrtajDrugiPodatoci()

        Dim fntTek10 As New Font(TekProm.fontTekNum, 10)
        Dim fntTekN10 As New Font(TekProm.fontTek, 10)

        ' Caption, total and recipe button sit at y=165 in pnlStavki, just under the upper grid,
        ' which starts at y=35 with height 123 and so ends at y=158.
        With lblpSumPlan
            .Text = resMat.GetStrRob("mt-plan")
            .Location = New Point(520, 165)
            .AutoSize = True
            .Font = fntTekN10
        End With

        With lblSumPlan
            .Location = New Point(560, 165)
            .Size = New Size(90, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fntTek10
        End With

        ' Recipe button; MojPlanPro_DodeliOdObj leaves it enabled only for a newly defined object,
        ' and OdPocetok enables it again after a reset.
        With cmdPoRecept
            .Text = resTek.GetStrRob("m-porecept")
            .Location = New Point(40, 165)
            .Size = New Size(130, 24)
        End With

        pnlStavki.Controls.AddRange(New Control() {lblpSumPlan, lblSumPlan, cmdPoRecept})


    End Sub


#Region "OTVARANJE NA GRID"

    '* OTVARANJE NA GRIDOT
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        ' Builds the upper (finished product) grid. Each column is bound to an editor textbox;
        ' only the article code and planned quantity columns are passed False and given exit
        ' callbacks, and coefficient, needed and proposal get width 0.
        Dim VelFont As Integer = 11
        Dim fntLista As New Font(TekProm.fontTek, VelFont)
        Dim fntNasl As New Font(TekProm.fontTek, VelFont)
        Dim fntTekN As New Font(TekProm.fontTekNum, VelFont)

        With VoPanel
            .Location = New Point(0, 145)
            .Size = New Size(890, 195)
        End With

        Dim lbl As New Label()

        With lbl
            .Text = resTek.GetStrRob("p-got_proizv")
            .Location = New Point(6, 10)
            .AutoSize = True
            .Font = fntTekN
        End With
        VoPanel.Controls.Add(lbl)

        txtSifArt.Font = fntTekN
        txtImeArt.Font = fntNasl
        txtEdM.Font = fntNasl
        txtZaliha.Font = fntTekN
        txtKoefic.Font = fntTekN
        txtPresm_Kolic.Font = fntTekN
        txtPotrebno.Font = fntTekN
        txtKolic.Font = fntTekN
        txtKontrSer.Font = fntTekN

        ' With TekParam.P_KirLatImeArt set to "L" the article name editor switches to the numeric
        ' font, keeping its size.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, 815, 123, Nothing, True, fntLista, fntNasl)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            Dim Sir As Integer

            ' The code column width follows the configured article-code length; see OdrSirArt.
            Sir = OdrSirArt()
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, Sir, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("kontrser", resMat.GetStrRob("mt-recept"), txtKontrSer, 110, True, Nothing)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 310, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)
            .DodajKolona("zaliha", resMat.GetStrRob("mt-zaliha"), txtZaliha, 100, True, Nothing)
            .DodajKolona("koefic", resMat.GetStrRob("mt-koefic"), txtKoefic, 0, True, Nothing)
            .DodajKolona("potrebno", resMat.GetStrRob("mt-potrebno"), txtPotrebno, 0, True, Nothing)
            .DodajKolona("presm", resMat.GetStrRob("mt-presm"), txtPresm_Kolic, 0, True, Nothing)
            .DodajKolona("kolic", resMat.GetStrRob("mt-plan"), txtKolic, 100, False, AddressOf txtKolic_Izlez)


            ' A blank row is appended after the columns so there is a row to type into; the
            ' row-change callback and the editor handlers are attached before Pocni starts the
            ' grid.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleriGlavni()
            .Pocni()
        End With

        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtKontrSer, txtImeArt, txtEdM, txtZaliha, txtKoefic, txtPotrebno, txtPresm_Kolic, txtKolic})

    End Sub

    ''' <summary>
    ''' Maps TekParam.ArtSir to a pixel width: above 10 gives 120, above 7 gives 90, above 6 gives
    ''' 80, otherwise 70. For example ArtSir = 8 fails the first test and passes the second, giving
    ''' 90.
    ''' </summary>
    Private Function OdrSirArt() As Integer
        If TekParam.ArtSir > 10 Then
            Return 120
        ElseIf TekParam.ArtSir > 7 Then
            Return 90
        ElseIf TekParam.ArtSir > 6 Then
            Return 80

        Else
            Return 70
        End If
    End Function
    ''' <summary>
    ''' Builds the lower (raw material) grid the same way, in a panel at y=330 with a 160-high grid.
    ''' Here the coefficient column is editable with txtKoefic2_Izlez as its exit callback, so
    ''' typing a percentage recalculates that row, and the recipe column gets width 0.
    ''' </summary>
    Private Sub OtvoriLista2(ByVal VoPanel As Panel)
        Dim VelFont As Integer = 11
        Dim fntLista As New Font(TekProm.fontTek, VelFont)
        Dim fntNasl As New Font(TekProm.fontTek, VelFont)
        Dim fntTekN As New Font(TekProm.fontTekNum, VelFont)

        With VoPanel
            .Location = New Point(0, 330)
            .Size = New Size(890, 210)
        End With

        Dim lbl As New Label()

        With lbl
            .Text = resTek.GetStrRob("p-repro")
            .Location = New Point(6, 10)
            .AutoSize = True
            .Font = fntTekN
        End With
        VoPanel.Controls.Add(lbl)

        txtSifArt2.Font = fntTekN
        txtImeArt2.Font = fntNasl
        txtEdM2.Font = fntNasl
        txtZaliha2.Font = fntTekN
        txtKoefic2.Font = fntTekN
        txtPotrebno2.Font = fntTekN
        txtPresm_Kolic2.Font = fntTekN
        txtKolic2.Font = fntTekN
        txtKontrSer.Font = fntTekN

        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt2.Font = New Font(TekProm.fontTekNum, txtImeArt2.Font.Size)
        End If

        lstStavki2 = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, 815, 160, Nothing, True, fntLista, fntNasl)
        lstStavki2.MozeBrisenjeRed = True
        With lstStavki2
            .PocniCrtanje()
            .SpecFontKoloni = True
            Dim Sir As Integer

            Sir = OdrSirArt()
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt2, Sir, False, AddressOf txtSifArt2_Izlez)
            .DodajKolona("kontrser", resMat.GetStrRob("mt-recept"), txtKontrSer2, 0, True, Nothing)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt2, 230, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM2, 52, True, Nothing)
            .DodajKolona("zaliha", resMat.GetStrRob("mt-zaliha"), txtZaliha2, 90, True, Nothing)
            .DodajKolona("koefic", resMat.GetStrRob("mt-koefic"), txtKoefic2, 75, False, AddressOf txtKoefic2_Izlez)
            .DodajKolona("potrebno", resMat.GetStrRob("mt-potrebno"), txtPotrebno2, 90, True, Nothing)
            .DodajKolona("presm", resMat.GetStrRob("mt-presm"), txtPresm_Kolic2, 90, True, Nothing)
            .DodajKolona("kolic", resMat.GetStrRob("mt-trebuv"), txtKolic2, 90, False, AddressOf txtKolic2_Izlez)


            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed2)
            DodajHandleriLista2()
            .Pocni()
        End With

        VoPanel.Controls.AddRange(New Control() {lstStavki2, txtSifArt2, txtKontrSer2, txtImeArt2, txtEdM2, txtZaliha2, txtKoefic2, txtPotrebno2, txtPresm_Kolic2, txtKolic2})

    End Sub

    ''' <summary>
    ''' Both quantity editors receive identical format arguments, so planned and requested amounts
    ''' are entered under the same limits.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim txtObrazec As New NumTextBox

        txtKolic.PostaviFormat(0, 3, 9999999999D, bKolicFormat)

        With txtKolic2
            .PostaviFormat(0, 3, 9999999999D, bKolicFormat)
        End With
    End Sub

#End Region

    '* HANDLER-I NA KONTROLI
    Private Sub DodajHandleriGlavni()
        '* PRVA GRUPA
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        ' Header fields clear both focus flags on entry; upper-grid editors set bGridAktiven
        ' (Pole_Enter1) and lower ones bGridAktiven2 (Pole_Enter2).
        AddHandler txtSifNar.Enter, AddressOf Pole_Enter
        AddHandler txtBrPlan.Enter, AddressOf Pole_Enter
        AddHandler txtDatPlan.Enter, AddressOf Pole_Enter
        AddHandler txtZaDatumOd.Enter, AddressOf Pole_Enter
        AddHandler txtZaDatumDo.Enter, AddressOf Pole_Enter
        AddHandler txtZabelPlan.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKontrSer.Enter, AddressOf Pole_Enter1
        AddHandler txtZaliha.Enter, AddressOf Pole_Enter1
        AddHandler txtKoefic.Enter, AddressOf Pole_Enter1
        AddHandler txtPotrebno.Enter, AddressOf Pole_Enter1
        AddHandler txtPresm_Kolic.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1


        ' Editors of both grids share Pole_KeyDown, which decides from the focus flags which grid
        ' Escape applies to.
        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKontrSer.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtZaliha.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKoefic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPotrebno.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPresm_Kolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown

    End Sub

    ''' <summary>
    ''' Mirror of DodajHandleriGlavni for the lower grid; OtvoriLista2 calls it before that grid
    ''' starts.
    ''' </summary>
    Private Sub DodajHandleriLista2()
        AddHandler txtSifArt2.Enter, AddressOf Pole_Enter2
        AddHandler txtKontrSer2.Enter, AddressOf Pole_Enter2
        AddHandler txtZaliha2.Enter, AddressOf Pole_Enter2
        AddHandler txtKoefic2.Enter, AddressOf Pole_Enter2
        AddHandler txtPotrebno2.Enter, AddressOf Pole_Enter2
        AddHandler txtPresm_Kolic2.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic2.Enter, AddressOf Pole_Enter2


        AddHandler txtSifArt2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKontrSer2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtZaliha2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKoefic2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPotrebno2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPresm_Kolic2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic2.KeyDown, AddressOf Pole_KeyDown

    End Sub


#Region "OPCII POTPIS"

    '* PRIKAZI KNOPKI ZA NAVIGACIJA NA 
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    '* PRIKAZI KOPCE ZA PRIKAZ
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Previews are allowed only while focus is outside both grids, i.e. neither grid flag is set.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True OrElse bGridAktiven2 = True Then
            Return False
        End If
        Return True
    End Function

#End Region

#Region "FOKUS (HANDLER-I I FUNKC.)"

    ''' <summary>
    ''' Entering any header field means neither grid is active.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False

    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False

    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven2 = True
        bGridAktiven = False

    End Sub

#End Region

#Region "PRIVATNI FUNKCII"

    ''' <summary>
    ''' Row-change callbacks given to PostaviCallBackRutini; returning True for every row means no
    ''' move between rows is ever refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Stock lookup for the row being edited; a blank or whitespace-only code does nothing, and row
    ''' 0 tells SpecDodPolinja to write into the editor textbox rather than into a stored row.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then
            Exit Sub
        End If

        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, KojGrid, 0)
    End Sub

    ''' <summary>
    ''' Looks up the article in the unit of the chosen grid (1 = upper with KojaOrgEdGotov, any
    ''' other value = lower with KojaOrgEdSurov) through UnvMater.NajdiCeniITar and uses only the
    ''' remaining stock OstZal from its results. With KojRed 0 the stock goes into that grid's stock
    ''' editor, otherwise into the zaliha cell of row KojRed via Stavi; when the lookup returns
    ''' False nothing is written and the previous stock stays.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer, ByVal KojRed As Integer)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then
            Exit Sub
        End If

        Dim wStavkiOty As NasLstEd
        Dim KojaOrgEd As String
        If KojGrid = 1 Then
            KojaOrgEd = KojaOrgEdGotov
            wStavkiOty = lstStavki
        Else
            KojaOrgEd = KojaOrgEdSurov
            wStavkiOty = lstStavki2
        End If

        Dim RezB As Boolean
        Dim VrCena As Decimal
        Dim EdM, ProcZaSm As String
        Dim Danok, EdMFaktorZal As Decimal
        Dim SifTar, SifTarStara, OznakaCena As String
        Dim OstZal As Decimal

        If UnvMater.NajdiCeniITar(KojaOrgEd, wSifArt, VrCena, EdM, Danok, ProcZaSm, SifTar, SifTarStara, OstZal, OznakaCena, EdMFaktorZal) = True Then
            RezB = True
            With wStavkiOty
                If KojRed = 0 Then
                    If KojGrid = 1 Then
                        txtZaliha.Text = OstZal.ToString

                    Else
                        txtZaliha2.Text = OstZal.ToString

                    End If

                Else
                    .Stavi("zaliha", KojRed, OstZal.ToString)
                End If
            End With
        Else
            RezB = False
        End If
    End Sub

    ''' <summary>
    ''' Runs after load: the cursor starts on the group field and the editors of both grids are
    ''' switched out of read-only mode.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ForsirajNajlevo()
        Me.ActiveControl = txtSifGrOrg

        txtSifArt.MozeReadOnly = False
        txtKontrSer.MozeReadOnly = False
        txtZaliha.MozeReadOnly = False
        txtKoefic.MozeReadOnly = False
        txtPotrebno.MozeReadOnly = False
        txtPresm_Kolic.MozeReadOnly = False
        txtKolic.MozeReadOnly = False

        txtSifArt2.MozeReadOnly = False
        txtKontrSer2.MozeReadOnly = False
        txtZaliha2.MozeReadOnly = False
        txtKoefic2.MozeReadOnly = False
        txtPotrebno2.MozeReadOnly = False
        txtPresm_Kolic2.MozeReadOnly = False
        txtKolic2.MozeReadOnly = False

    End Sub

#End Region

#Region "PODATOCI"

    ''' <summary>
    ''' Clears MojPlanPro and repaints the form from it, calling MojPlanPro_DodeliOdObj directly
    ''' rather than through the event. Enabling cmdPoRecept afterwards overrides the state that call
    ''' just set. Focus goes to the group field only when that field can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPlanPro.Odnovo()
        MojPlanPro_DodeliOdObj()
        cmdPoRecept.Enabled = True

        If txtSifGrOrg.Visible = True And txtSifGrOrg.Enabled = True Then
            Me.ActiveControl = txtSifGrOrg
        End If
    End Sub
    ''' <summary>
    ''' Copies header values into the fields, then fills both grids from the one Stavki array, rows
    ''' marked "G" to the upper grid and "S" to the lower. PrikSumi runs last so the total, and
    ''' after its first two calls the lower grid's needed and proposal columns, reflect the loaded
    ''' rows.
    ''' </summary>
    Private Sub MojPlanPro_DodeliOdObj() Handles MojPlanPro.DodeliOdObj
        With MojPlanPro
            txtSifGrOrg.Text = .Sifra_GrOrg
            txtSifNar.Text = .Sifra_Nar
            txtBrPlan.Text = .Broj_Plan
            txtDatPlan.Value = .Datum_Plan
            txtZaDatumOd.Value = .Za_Datum_Od
            txtZaDatumDo.Value = .Za_Datum_Do
        End With

        DodeliMat(lstStavki, MojPlanPro.Stavki, "G")
        DodeliMat(lstStavki2, MojPlanPro.Stavki, "S")

        If MojPlanPro.SostObj = SostDataObj.DefiniranNov Then
            cmdPoRecept.Enabled = True
        Else
            cmdPoRecept.Enabled = False
        End If

        PrikSumi()

    End Sub

    ''' <summary>
    ''' Rebuilds a grid from MatStavki, keeping only rows with a non-empty article code whose
    ''' STGotovSur equals wGotovSurov. A Nothing array gives an upper bound of -1, so the loop is
    ''' skipped and only the blank row is added. A Nothing STKontrSer is shown as an empty string,
    ''' and the needed column is filled with "0"; PresmDolenGrid or the recipe button recomputes it.
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki() As BazaPlanPro.PlanProSta, ByVal wGotovSurov As String)
        Dim UBMatStavki As Integer

        If MatStavki Is Nothing Then
            UBMatStavki = -1
        Else
            UBMatStavki = UBound(MatStavki)
        End If

        Dim StavArr() As String
        Dim i As Integer
        Dim StavkaPolinja2 As String

        With lstOpst
            .PocniCrtanje()
            .BrisiLista()

            For i = 0 To UBMatStavki
                If Not MatStavki(i).STSifra_Art = "" Then
                    If MatStavki(i).STGotovSur = wGotovSurov Then
                        If MatStavki(i).STKontrSer Is Nothing Then
                            StavkaPolinja2 = ""
                        Else
                            StavkaPolinja2 = MatStavki(i).STKontrSer
                        End If

                        ' Values follow the grid's column order: sifart, kontrser, imeart, edm,
                        ' zaliha, koefic, potrebno, presm, kolic.
                        StavArr = New String() {MatStavki(i).STSifra_Art, StavkaPolinja2, MatStavki(i).STImeArt, MatStavki(i).STSEdmera, MatStavki(i).STZaliha.ToString, MatStavki(i).STKoefic.ToString, "0", MatStavki(i).STPresm_Kolic.ToString, MatStavki(i).STKolic.ToString}
                        .DodajRedica(StavArr)
                    End If
                End If
            Next i

            ' A trailing blank row for new entries; the grid is finished without taking focus,
            ' since this runs while the form is being refilled.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Writes both grids back into MojPlanPro.Stavki. The order matters: the "G" pass starts from
    ''' an empty array and replaces Stavki, and the "S" pass then appends after whatever that left,
    ''' so swapping the calls would drop the raw-material rows. ProveriStavki returns True on every
    ''' path, so this never rejects on its own.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If Not ProveriStavki(lstStavki, "G") Then
            Return False
        End If
        If Not ProveriStavki(lstStavki2, "S") Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Converts grid rows into PlanProSta records. For "G" it starts from an empty array; for "S"
    ''' it starts from the current Stavki and continues numbering after them. Example: 3 finished
    ''' rows already stored give Ind = 2 and PovekeStavki = 3; with 2 raw rows in the grid the array
    ''' grows to index 5, the rows land at indexes 3 and 4 with STRbr 4 and 5, and the final ReDim
    ''' trims it to index 4.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd, ByVal wGotovSurov As String) As Boolean
        Dim BrNaStavki As Integer = lstOpst.BrojNaRedici
        Dim i As Integer
        Dim Ind As Integer
        Dim StaraStavka() As BazaPlanPro.PlanProSta

        Dim PovekeStavki As Integer = 0

        If wGotovSurov = "G" Then
            ReDim StaraStavka(-1)
            Ind = -1
        Else
            StaraStavka = MojPlanPro.Stavki
            If StaraStavka Is Nothing Then
                Ind = -1
            Else
                Ind = UBound(StaraStavka)
                PovekeStavki = Ind + 1
            End If
        End If

        ' An empty grid leaves StaraStavka untouched, so for "G" Stavki becomes an empty array and
        ' for "S" it stays as the "G" pass left it.
        If BrNaStavki > 0 Then
            ' Sized as if every row were filled; the ReDim after the loop cuts off slots left
            ' unused by rows with a blank code.
            ReDim Preserve StaraStavka(BrNaStavki + PovekeStavki)

            For i = 0 To BrNaStavki - 1

                ' Grid rows are addressed from 1, hence i + 1.
                If Not lstOpst.Pole("sifart", i + 1).Trim = "" Then
                    Ind += 1
                    With StaraStavka(Ind)
                        .STRbr = Ind + 1
                        .STSifra_Art = lstOpst.Pole("sifart", i + 1).Trim
                        .STKontrSer = lstOpst.Pole("kontrser", i + 1).Trim
                        .STGotovSur = wGotovSurov
                        .STZaliha = Konv.TxtVoDec(lstOpst.Pole("zaliha", i + 1))
                        .STKoefic = Konv.TxtVoDec(lstOpst.Pole("koefic", i + 1))
                        .STPresm_Kolic = Konv.TxtVoDec(lstOpst.Pole("presm", i + 1))
                        .STKolic = Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))


                    End With
                End If
            Next
            ReDim Preserve StaraStavka(Ind)
        End If
        MojPlanPro.Stavki = StaraStavka
        Return True
    End Function


#End Region

    ''' <summary>
    ''' Header dates go into MojPlanPro as soon as each field validates, unlike grid rows, which
    ''' wait for DrugoProveriAkc.
    ''' </summary>
    Private Sub txtDatPlan_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatPlan.Validated
        MojPlanPro.Datum_Plan = txtDatPlan.Value
    End Sub

    Private Sub txtZaDatumOd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtZaDatumOd.Validated
        MojPlanPro.Za_Datum_Od = txtZaDatumOd.Value
    End Sub
    Private Sub txtZaDatumDo_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtZaDatumDo.Validated
        MojPlanPro.Za_Datum_Do = txtZaDatumDo.Value
    End Sub
    ''' <summary>
    ''' Shared key handler for every grid editor. Any key press on a defined object calls
    ''' PostaviCepnatKogaVekeMoras(True) while CepnatObj is still False. Escape leaves the grid:
    ''' with the lower grid active the work goes to Pole_KeyDown2, otherwise the upper grid returns
    ''' to its code cell and focus moves to the plan date.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        If Not MojPlanPro.SostObj = SostDataObj.Nedefiniran Then
            If MojPlanPro.CepnatObj = False Then
                MojPlanPro.PostaviCepnatKogaVekeMoras(True)
            End If
        End If

        If e.KeyValue = Keys.Escape Then
            If bGridAktiven2 Then
                Pole_KeyDown2(sender, e)
                Exit Sub
            End If
            lstStavki.VratiSeVoKelija("sifart")
            Me.ActiveControl = txtDatPlan
        End If
    End Sub

    ''' <summary>
    ''' Escape handling for the lower grid, reached only from Pole_KeyDown.
    ''' </summary>
    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            lstStavki2.VratiSeVoKelija("sifart")
            Me.ActiveControl = txtDatPlan
        End If
    End Sub

    ''' <summary>
    ''' Besides storing the group, re-resolves the finished and raw-material units that later stock
    ''' lookups use.
    ''' </summary>
    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifGrOrg.Validated
        MojPlanPro.Sifra_GrOrg = txtSifGrOrg.Text
        NajdiDefOrgEd(MojPlanPro.Sifra_GrOrg)
    End Sub
    Private Sub txtSifNar_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifNar.Validated
        MojPlanPro.Sifra_Nar = txtSifNar.Text
    End Sub


    ''' <summary>
    ''' Stores the trimmed number and shows it back, so the field and the object agree.
    ''' </summary>
    Private Sub txtBrPlan_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrPlan.Validated
        MojPlanPro.Broj_Plan = txtBrPlan.Text.Trim
        txtBrPlan.Text = MojPlanPro.Broj_Plan

    End Sub

    ''' <summary>
    ''' Each time the field is entered with group and ordering code filled, its text is replaced by
    ''' MojPlanPro.SledenBroj(), including any number typed there before.
    ''' </summary>
    Private Sub txtBrPlan_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrPlan.Enter
        If Not (txtSifGrOrg.Text = "") AndAlso Not (txtSifNar.Text = "") Then
            txtBrPlan.Text = MojPlanPro.SledenBroj()
        End If
    End Sub


    ''' <summary>
    ''' A blank group field is prefilled with DefGrOrg on entry; Pole_Enter also handles this Enter
    ''' event and clears the grid flags.
    ''' </summary>
    Private Sub txtSifGrOrg_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifGrOrg.Enter
        If txtSifGrOrg.Text.Trim = "" Then
            txtSifGrOrg.Text = DefGrOrg
        End If
    End Sub

    Private Sub txtSifNar_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifNar.Enter
        If txtSifNar.Text.Trim = "" Then
            txtSifNar.Text = DefSifNar
        End If
    End Sub

    ''' <summary>
    ''' Exit callback of the upper code column: refreshes the stock, then for a non-blank code lets
    ''' UnvRokKontr.OdberiRecepturaOdLista choose a recipe, given the current one, and writes its
    ''' choice into the recipe editor. Returns True in every case.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        Dim TekSA As String = txtSifArt.Text.Trim
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)

        Dim KontrolSer As String
        If Not TekSA = "" Then
            UnvRokKontr.OdberiRecepturaOdLista(TekSA, txtKontrSer.Text, KontrolSer)
            txtKontrSer.Text = KontrolSer

        End If
        Return True
    End Function
    ''' <summary>
    ''' Lower-grid counterpart: only the stock is refreshed, no recipe is chosen.
    ''' </summary>
    Private Function txtSifArt2_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, 2)
        Return True
    End Function

    ''' <summary>
    ''' The same stock lookup runs when the code editor raises ImamPrivrVrednost.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)
    End Sub

    Private Sub txtSifArt2_ImamVrednost() Handles txtSifArt2.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, 2)
    End Sub

    ''' <summary>
    ''' On moving to another upper row the stock for the current row's code is refreshed and the
    ''' totals recomputed, which in turn recalculates the lower grid.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False, 1)
        PrikSumi()
    End Sub
    ''' <summary>
    ''' A lower-grid row change refreshes only stock; the total depends on the upper grid alone.
    ''' </summary>
    Private Sub lstStavki2_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki2.VoNovaRedica
        NajdiDodPolinja(lstStavki2.Pole("sifart"), False, 2)

    End Sub

    ''' <summary>
    ''' Adds the planned quantity of every upper row with a non-blank code, e.g. rows of 500 and 700
    ''' give 1200, shows it in lblSumPlan and passes it on to PresmDolenGrid.
    ''' </summary>
    Private Sub PrikSumi()
        Dim TekRed As Integer
        Dim MaxRed As Integer
        Dim SumPlan As Decimal = 0

        MaxRed = lstStavki.BrojNaRedici

        With lstStavki
            For TekRed = 1 To MaxRed
                If Not .Pole("sifart", TekRed).Trim = "" Then
                    SumPlan += Konv.ObjVoDec(.Pole("kolic", TekRed))
                End If
            Next TekRed
        End With
        lblSumPlan.Text = SumPlan.ToString
        PresmDolenGrid(SumPlan)
    End Sub

    ''' <summary>
    ''' Recomputes needed amount and proposal for every lower row with a code, from its stock, its
    ''' coefficient and the planned total, then refreshes the grid display. The first two calls,
    ''' counted in PrvNavrat, return without changing anything.
    ''' </summary>
    Private Sub PresmDolenGrid(ByVal wSumPlan As Decimal)
        If PrvNavrat < 2 Then
            PrvNavrat += 1
            Exit Sub
        End If

        Dim TekRed As Integer
        Dim MaxRed As Integer
        Dim Potrebno, Predlog As Decimal
        MaxRed = lstStavki2.BrojNaRedici
        With lstStavki2
            For TekRed = 1 To MaxRed
                If Not .Pole("sifart", TekRed).Trim = "" Then
                    KalkRed(Konv.TxtVoDec(.Pole("zaliha", TekRed)), Konv.TxtVoDec(.Pole("koefic", TekRed)), wSumPlan, Potrebno, Predlog)
                    .Stavi("potrebno", TekRed, Potrebno.ToString)
                    .Stavi("presm", TekRed, Predlog.ToString)
                End If
            Next TekRed
            .OsveziOdLista()
        End With
    End Sub

#Region " PECATENJE NA FIN DOK "

    ''' <summary>
    ''' Asks how many copies to print (default 1) and prints the plan's requisition once per copy.
    ''' An ArithmeticException on a copy leads to one repeat of the same call; any other exception
    ''' is shown and ends the loop. DoEvents lets pending window messages be handled before printing
    ''' starts.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim KolkuDok As Integer = 1

        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDok) = True Then

            Dim TekPokusi As Integer
            Dim AritExc As ArithmeticException

            Application.DoEvents()

            With MojPlanPro
                For TekPokusi = 1 To KolkuDok
                    Try

                        IzvProizvodstvo.PecTrebGR("P", .Sifra_GrOrg, "", "", .Sifra_Nar, .Broj_Plan, 1, KojaCena.Krajna, DaNe.Ne, "", "")
                    Catch AritExc
                        IzvProizvodstvo.PecTrebGR("P", .Sifra_GrOrg, "", "", .Sifra_Nar, .Broj_Plan, 1, KojaCena.Krajna, DaNe.Ne, "", "")

                    Catch exc As Exception
                        MsgBox(exc.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                        Exit For

                    End Try

                Next TekPokusi
            End With
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Form-level key handler (it handles MyBase.KeyDown). Alt+F7 opens the stock report for
    ''' KojaOrgEdGotov; F7 alone shows stock in all units for the article in the active grid's code
    ''' editor and does nothing with no grid active; F6 moves focus per ToggleDefKontrola; F11 calls
    ''' PresmPoSostav; F4 without Alt is consumed.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If Not bGridAktiven AndAlso bGridAktiven2 Then
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt = True Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then
                PrikSiteOeZaliha(txtSifArt.Text.Trim, txtImeArt.Text.Trim)
            ElseIf bGridAktiven2 Then
                PrikSiteOeZaliha(txtSifArt2.Text.Trim, txtImeArt2.Text.Trim)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And e.Alt = False Then
            ToggleDefKontrola(True)
            e.Handled = True

        ElseIf e.KeyCode = Keys.F11 AndAlso e.Alt = False Then
            PresmPoSostav()

        End If
    End Sub
    ''' <summary>
    ''' Article card report for one unit chosen in the Izbor.Opcii dialog, which starts from OeSega;
    ''' the first report argument is "G" when TekParam.EkranDef is "D" and "E" otherwise.
    ''' </summary>
    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)
        If Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) = True Then

            Dim KakoPaGo As String
            If TekParam.EkranDef = "D" Then
                KakoPaGo = "G"
            Else
                KakoPaGo = "E"
            End If
            IzvMater.KarticaArt(KakoPaGo, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

    ''' <summary>
    ''' A blank code only beeps. The dialog is modal and is disposed once it closes.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
        If wSifArt = "" Then
            Beep()
            Exit Sub
        End If
        Dim PrikSite As PrikZalSiteOe
        PrikSite = New PrikZalSiteOe(wSifArt, wImeArt)
        PrikSite.ShowDialog()
        PrikSite.Dispose()
    End Sub

    ''' <summary>
    ''' With DaliToggle True focus cycles header → upper grid → lower grid → plan date: upper active
    ''' gives 2, lower active gives 0, neither gives 1. With False the active grid's code cell is
    ''' refocused (1 or 2), and with neither active 3 matches no branch, so focus stays put. Both
    ''' flags are cleared first and only the chosen grid's flag is set again.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        Dim Kontrola As Integer
        If DaliToggle = True Then
            If bGridAktiven Then
                Kontrola = 2
            ElseIf bGridAktiven2 Then
                Kontrola = 0
            Else
                Kontrola = 1
            End If
        Else
            If bGridAktiven Then
                Kontrola = 1
            ElseIf bGridAktiven2 Then
                Kontrola = 2
            Else
                Kontrola = 3
            End If

        End If
        bGridAktiven = False
        bGridAktiven2 = False
        If Kontrola = 1 Then
            Me.ActiveControl = txtSifArt
            bGridAktiven = True
        ElseIf Kontrola = 2 Then
            Me.ActiveControl = txtSifArt2
            bGridAktiven2 = True
        ElseIf Kontrola = 0 Then
            Me.ActiveControl = txtDatPlan
        End If
    End Sub


    Private Function txtKolic_Izlez() As Boolean
        Dim TSA As String = txtSifArt.Text.Trim
        Dim kRezat As BazaDokr.KakviKontrolniBroevi
        kRezat = UnvRokKontr.TrebaKontrSer(TSA, bSurRokKontrDali, bProizRokKontrDali)
        If kRezat = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
        End If
        Return True
    End Function
    Private Function txtKolic2_Izlez() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' Needed = planned total × coefficient / 100, rounded to a whole number; proposal = needed −
    ''' stock, negative when stock exceeds the need. Example: total 1200, coefficient 2.5 and stock
    ''' 12 give needed 30 and proposal 18. Math.Round on Decimal rounds halves to even, so 12.5
    ''' becomes 12.
    ''' </summary>
    Private Sub KalkRed(ByVal wZaliha As Decimal, ByVal wKoefic As Decimal, ByVal wSumPlan As Decimal, ByRef wPotrebno As Decimal, ByRef wPredlog As Decimal)
        wPotrebno = Math.Round((wSumPlan * wKoefic) / 100, 0)
        wPredlog = wPotrebno - wZaliha
    End Sub

    ''' <summary>
    ''' Exit callback of the lower coefficient column: recalculates only the current row from its
    ''' editors and the total shown in lblSumPlan; unlike PresmDolenGrid it is not held back by
    ''' PrvNavrat.
    ''' </summary>
    Private Function txtKoefic2_Izlez() As Boolean
        Dim Potrebno, Predlog As Decimal
        KalkRed(Konv.TxtVoDec(txtZaliha2.Text), Konv.TxtVoDec(txtKoefic2.Text), Konv.TxtVoDec(lblSumPlan.Text), Potrebno, Predlog)
        txtPotrebno2.Text = Potrebno.ToString
        txtPresm_Kolic2.Text = Predlog.ToString

        Return True
    End Function

    Private Sub cmdPoSostav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoSostav.Click
        PresmPoSostav()
    End Sub

    Private Sub PresmPoSostav()

    End Sub


    ''' <summary>
    ''' Stock report for the finished-goods unit (KojaOrgEdGotov), with every other argument fixed.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As EventArgs)
        Dim DaliExtra As DaNe = DaNe.Ne
        IzvMater.ZalihaTek("E", KojaOrgEdGotov, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, DaliExtra, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub

    ''' <summary>
    ''' Clears both units, then loads the group and each of its units. A unit whose TipMag is "S"
    ''' becomes KojaOrgEdSurov and one with "G" becomes KojaOrgEdGotov; when several match, the last
    ''' in OrgEdinici wins. A blank group, a failed load or no unit list leave both empty, and units
    ''' that fail to load are skipped.
    ''' </summary>
    Private Sub NajdiDefOrgEd(ByVal wGrOrg As String)
        KojaOrgEdGotov = ""
        KojaOrgEdSurov = ""
        If wGrOrg.Trim = "" Then Exit Sub

        Dim Greska As Greski

        Dim LokPodig As New BazaGrOrg
        Dim i As Integer
        Dim Defekt As Greski
        With LokPodig
            If .Podigni(wGrOrg, PodigniOpcii.Postoecki, Greska) = True Then
                If .OrgEdinici Is Nothing Then
                    Exit Sub
                End If
                For i = 0 To UBound(.OrgEdinici)
                    Dim wOrgEd As String = .OrgEdinici(i)
                    Dim TekLokOpstOE As New BazaOrgEd
                    If TekLokOpstOE.Podigni(wOrgEd, PodigniOpcii.Postoecki, Defekt) = True Then
                        If TekLokOpstOE.TipMag = "S" Then
                            KojaOrgEdSurov = wOrgEd
                        ElseIf TekLokOpstOE.TipMag = "G" Then
                            KojaOrgEdGotov = wOrgEd
                        End If
                    End If
                Next i
            End If
        End With
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"", "a-recepturi", "a-plan-pro-tre", "a-rand_GR", "a-rand_plan_GR", "a-pec_treb_GR", "a-preg_sost_GR", "h-F8p", "h-F11", "h-F12"}

    End Function

    ''' <summary>
    ''' Rebuilds the lower grid from the recipes of the planned products. Upper rows with a code and
    ''' a positive quantity go with their recipe into the global temporary table ##TmpSurPoSKontr,
    ''' and the stored procedure sp_DajZbirSuroviniPoSostavKontr returns raw materials with summed
    ''' quantities. Each returned quantity becomes the needed amount and, relative to the planned
    ''' total, the coefficient; stock is then looked up per row and the proposal set to needed minus
    ''' stock. Any failure is shown in a message box.
    ''' </summary>
    Private Sub cmdPoRecept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoRecept.Click

        Dim DrC As SqlDataReader
        Dim CmC As New SqlCommand
        Dim i As Integer

        Dim Stavka() As String

        With CmC
            .Connection = cn
            Try
                With CmC
                    .CommandType = CommandType.Text
                    ' A table left from an earlier click would make CREATE fail, so it is dropped
                    ' first; the error raised when there is none is ignored.
                    .CommandText = "DROP TABLE ##TmpSurPoSKontr"
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
            End Try

            Try
                With CmC
                    .CommandType = CommandType.Text
                    .CommandText = "CREATE TABLE ##TmpSurPoSKontr (Sifra_Art varchar(20), Kontr varchar(25), Kolic decimal(18,6))"
                    .ExecuteNonQuery()

                    Dim wSifArt, wKontrSer As String
                    Dim wKolic As Decimal

                    For i = 1 To lstStavki.BrojNaRedici

                        wSifArt = lstStavki.Pole("sifart", i).Trim
                        If Not wSifArt = "" Then
                            wKontrSer = lstStavki.Pole("kontrser", i)
                            wKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))

                            If wKolic > 0 Then
                                .CommandText = "INSERT INTO ##TmpSurPoSKontr VALUES (@SifArt, @Kontr, @Kolic)"
                                ' Parameters are cleared for each row because the same command
                                ' object is reused; a Nothing recipe is sent as an empty string.
                                .Parameters.Clear()
                                .Parameters.AddWithValue("@SifArt", wSifArt)
                                .Parameters.AddWithValue("@Kontr", If(wKontrSer, ""))
                                .Parameters.AddWithValue("@Kolic", wKolic)
                                .ExecuteNonQuery()
                            End If
                        End If
                    Next

                    ' The procedure runs through the same command and connection as the inserts,
                    ' after the last of them.
                    .Parameters.Clear()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajZbirSuroviniPoSostavKontr"
                    DrC = .ExecuteReader
                End With

                Dim SumPlan As Decimal = Konv.TxtVoDec(lblSumPlan.Text)

                Dim Kolic, udelkg, Potrebno, Zaliha As Decimal

                Dim sifra_art, EdM_Dr, ImeArt As String

                With lstStavki2

                    If SumPlan = 0 AndAlso DrC.HasRows Then
                        Throw New DivideByZeroException()
                    End If
                    .PocniCrtanje()
                    .BrisiLista()

                    Do While DrC.Read
                        sifra_art = Konv.ObjVoStr(DrC.Item("Sifra_Sur"))
                        ImeArt = Konv.ObjVoStr(DrC.Item("ImeArt"))
                        EdM_Dr = Konv.ObjVoStr(DrC.Item("EdMera"))
                        Kolic = Konv.ObjVoDec(DrC.Item("Kolic"))
                        ' Inverse of KalkRed: the raw-material quantity as a percentage of the
                        ' summed plan, to five decimals. Example: 30 out of a plan of 1200 gives
                        ' 2.5. A plan total of 0 is rejected before the grid is cleared, and the
                        ' outer Catch reports it.
                        udelkg = Math.Round((Kolic * 100) / SumPlan, 5)

                        If Not sifra_art = "" Then

                            ' Stock, proposal and quantity are left blank here; the loop below
                            ' fills stock and proposal. With coefficient 2.5 and total 1200,
                            ' KalkRed would give back the needed 30.
                            Stavka = New String() {sifra_art, "", ImeArt, EdM_Dr, "", udelkg.ToString, Kolic.ToString, "", ""}

                            .DodajRedica(Stavka)
                        End If
                    Loop

                    DrC.Close()

                    .DodajRedica()
                    .ZavrsiCrtanjeBezFokus()
                    .PocniBezFokus()

                End With

                ' Second pass: row i gets its stock written straight into its zaliha cell
                ' (SpecDodPolinja with KojRed = i), and the proposal is computed from the cells,
                ' e.g. needed 30 and stock 12 give 18.
                For i = 1 To lstStavki2.BrojNaRedici

                    sifra_art = lstStavki2.Pole("sifart", i).Trim
                    If Not sifra_art = "" Then

                        SpecDodPolinja(sifra_art, False, 2, i)

                        Zaliha = Konv.TxtVoDec(lstStavki2.Pole("zaliha", i))
                        Potrebno = Konv.TxtVoDec(lstStavki2.Pole("potrebno", i))

                        lstStavki2.Stavi("presm", i, (Potrebno - Zaliha).ToString)
                    End If
                Next
            Catch ex As Exception
                ' If the failure came before ExecuteReader, DrC is Nothing and the exception from
                ' Close is swallowed by the inner Catch.
                MessageBox.Show("GRESKA PRI PRESMETKA PO RECEPT" & vbCrLf & ex.Message)
                Try
                    DrC.Close()

                Catch exx As Exception

                End Try
            End Try
        End With
    End Sub
End Class
