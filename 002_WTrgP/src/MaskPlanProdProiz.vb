' Builds and drives an entry form for a plan record held in a BazaPlanProdProiz object: key
' fields, an organisational unit, a grouping choice, and a grid of article lines with quantity,
' value and rabat. NacrtajEkran lays out the controls, and DrugoLoad fills the grouping combo,
' stacks the thirteen grouping code boxes on one spot and hides them; DajVidPodelKup then shows
' only the box whose bracketed prefix the combo selects. Each field's Validated handler writes its
' value straight into the plan object, while grid rows reach the object only when ProveriStavki
' runs from DrugoProveriAkc. In the other direction, the object's DodeliOdObj event, and OdPocetok
' after Odnovo, repaint every field and rebuild the grid from the object's Stavki. The Prezemi
' button can replace the grid rows with another plan's lines read by a stored procedure.
Option Strict Off
Option Explicit On

''' <summary>
''' The base form receives the same plan object in the constructor and calls the overrides below
''' (NacrtajEkran, DrugoLoad, DrugoProveriAkc, OdPocetok, CistPregled and the navigation checks) at
''' its own points in the form's life.
''' </summary>
Public Class MaskPlanProdProiz
    Inherits WTrgP.MaskOpst
    ''' <summary>
    ''' Width passed to OpstiPodatociForma while drawing; DrugoLoad later sets Width to 800, so the
    ''' final form is narrower than this value.
    ''' </summary>
    Private Const SirinaForma As Integer = 860
    ''' <summary>
    ''' Height passed to OpstiPodatociForma together with the font and width when NacrtajEkran sets
    ''' up the form.
    ''' </summary>
    Private Const VisinaForma As Integer = 610
    ''' <summary>
    ''' Working copy of the plan lines: ProveriStavki rebuilds it from the grid before handing it to
    ''' the plan object, and DodeliOdObj refills it from the object before redrawing the grid.
    ''' </summary>
    Private Stavki() As BazaPlanProdProiz.PlanGener
    ''' <summary>
    ''' Typed reference to the same object the base form gets; WithEvents is what routes its
    ''' DodeliOdObj event to MojPlanGener_DodeliOdObj.
    ''' </summary>
    Private WithEvents MojPlanProdProiz As BazaPlanProdProiz
    ''' <summary>
    ''' Line grid built in NacrtajEkran; its five columns are edited through the txtSifra_Art,
    ''' txtImeArt, txtKolic, txtVrednost and txtRabat controls declared below.
    ''' </summary>
    Private WithEvents lstPlanProdProiz As NasLstEd

    ''' <summary>
    ''' True while one of the grid's editor controls has focus; Pole_Enter1 sets it and Pole_Enter
    ''' clears it, and MozePreviewNavig reads it. Controls without an Enter handler (the grouping
    ''' combo and the Prezemi button) leave it unchanged.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Read once from the parameter store when the form is created; DrugoLoad and
    ''' txtMesec_Validated copy it into the plan object, so it is the same for every plan edited in
    ''' this form.
    ''' </summary>
    Private VidPodelArt As String = TekParam.ZemiStr("VidPodelArt")
    Private WithEvents cmdPrevz As New Button
    ''' <summary>
    ''' One error provider shared by the line grid and by the lookup and text boxes that receive it;
    ''' NacrtajEkran binds it to this form, and ProveriStavki clears the grid's message on each
    ''' check.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Unlike the grouping boxes below, the organisational unit lookups get Nothing instead of
    ''' GreskaProv as their error provider.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, Nothing)
    Private lblGodina As New Label
    ''' <summary>
    ''' Together with txtMesec and txtBrojPlan this is marked as part of the key at the end of
    ''' NacrtajEkran.
    ''' </summary>
    Private WithEvents txtGodina As New NumTextBox(4)
    Private lblMesec As New Label
    Private WithEvents txtMesec As New NumTextBox(2)
    Private lblImePlan As New Label
    ''' <summary>
    ''' Plan name; the error provider passed here is the shared GreskaProv.
    ''' </summary>
    Private WithEvents txtImePlan As New StrTextBox(30, "", False, GreskaProv)
    Private lblBrojPlan As New Label
    ''' <summary>
    ''' Plan number box; DrugoLoad and OdPocetok fill it with the next number from
    ''' BazaPlanProdProiz.SledenBroj when it is empty.
    ''' </summary>
    Private WithEvents txtBrojPlan As New OpstTextBox
    Private lblTipKup As New Label
    Private lblImeTipKup As New Label
    ''' <summary>
    ''' First of thirteen grouping code boxes; they all share one screen position and only the one
    ''' picked in lstTipKomint is shown, and each writes its code to the same Sif_PodelKup property.
    ''' </summary>
    Private WithEvents txtTipKup As New TugaSifra("Komint", 6, lblImeTipKup, GreskaProv, True)
    Private lblRegion As New Label
    Private lblImeRegion As New Label
    Private WithEvents txtRegion As New TugaSifra("Gregion", 6, lblImeRegion, GreskaProv, True)
    Private lblGrad As New Label
    Private lblImeGrad As New Label
    Private WithEvents txtGrad As New TugaSifra("Grad", 6, lblImeGrad, GreskaProv, True)
    Private lblKDrugo1 As New Label
    Private lblImeKDrugo1 As New Label
    Private WithEvents txtKDrugo1 As New TugaSifra("KDrugo1", 6, lblImeKDrugo1, GreskaProv, True)
    Private lblKDrugo2 As New Label
    Private lblImeKDrugo2 As New Label
    Private WithEvents txtKDrugo2 As New TugaSifra("KDrugo2", 6, lblImeKDrugo2, GreskaProv, True)
    Private lblKDrugo3 As New Label
    Private lblImeKDrugo3 As New Label
    Private WithEvents txtKDrugo3 As New TugaSifra("KDrugo3", 6, lblImeKDrugo3, GreskaProv, True)
    Private lblKDrugo4 As New Label
    Private lblImeKDrugo4 As New Label
    Private WithEvents txtKDrugo4 As New TugaSifra("KDrugo4", 6, lblImeKDrugo4, GreskaProv, True)
    Private lblKDrugo5 As New Label
    Private lblImeKDrugo5 As New Label
    Private WithEvents txtKDrugo5 As New TugaSifra("KDrugo5", 6, lblImeKDrugo5, GreskaProv, True)
    Private lblKDrugo6 As New Label
    Private lblImeKDrugo6 As New Label
    Private WithEvents txtKDrugo6 As New TugaSifra("KDrugo6", 6, lblImeKDrugo6, GreskaProv, True)
    Private lblKDrugo7 As New Label
    Private lblImeKDrugo7 As New Label
    Private WithEvents txtKDrugo7 As New TugaSifra("KDrugo7", 6, lblImeKDrugo7, GreskaProv, True)
    Private lblGTipKup As New Label
    Private lblImeGTipKup As New Label
    Private WithEvents txtGTipKup As New TugaSifra("Gtipkup", 6, lblImeGTipKup, GreskaProv, True)
    Private lblVPJ As New Label
    Private lblImeVPJ As New Label
    Private WithEvents txtVPJ As New TugaSifra("VidProdObj", 6, lblImeVPJ, GreskaProv, True)
    Private lblImeTipKomint As New Label
    Private lblTipKomint As New Label
    Private WithEvents txtTipKomint As New TugaSifra("TipKomint", 6, lblImeTipKomint, GreskaProv, True)
    Private lblSoDDV As New Label
    Private lblDodSoDDV As New Label
    ''' <summary>
    ''' One-character field whose text is copied to the plan's VredSoDDV on validation and filled
    ''' back from it in DodeliOdObj.
    ''' </summary>
    Private WithEvents txtSoDDV As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Article code editor for the grid's first column; unlike the other lookups it gets txtImeArt
    ''' as its description target, so the name lands in the grid's name column editor.
    ''' </summary>
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, txtImeArt, GreskaProv, True)
    ''' <summary>
    ''' Numeric editors for the quantity, value and rabat columns; ProveriStavki converts their grid
    ''' text with TxtVoDec.
    ''' </summary>
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtVrednost As New NumTextBox
    Private WithEvents txtRabat As New NumTextBox
    Private lblTipKomint1 As New Label
    ''' <summary>
    ''' Grouping choice; its items carry a bracketed prefix that the handlers below match to decide
    ''' which code box to show and which code to store.
    ''' </summary>
    Private WithEvents lstTipKomint As New OpstComboBox(ComboBoxStyle.DropDown, False)
    Private lblDatum As New Label
    Private WithEvents txtdatum As New DatumTextBox
    ''' <summary>
    ''' Button placed beside the date in NacrtajEkran; its click copies lines from another plan into
    ''' the grid.
    ''' </summary>
    Private WithEvents cmdPredlozi As New Button
    Private lblPredlozi As New Label
    ''' <summary>
    ''' Two group frames: grBoxKey holds the key fields and plan name, grboxOsn the organisational
    ''' unit, grouping, flag and date.
    ''' </summary>
    Private grboxOsn As New GroupBox
    Private grBoxKey As New GroupBox

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The base constructor receives the plan object, True and the option string; the typed copy is
    ''' stored only after InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPlanProdProiz, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Events the object raises before this assignment do not reach this form's handlers,
        ' because WithEvents wiring follows the field's value.
        MojPlanProdProiz = LokObj


    End Sub


#End Region

    ''' <summary>
    ''' Lays out the form with the base helpers: key group, details group, then the article grid
    ''' outside any group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim PomStr As String = ""
        ' Binding the provider to this form lets SetError messages for the grid and fields appear
        ' on this form.
        GreskaProv.ContainerControl = Me
        ' Form title key, height, numeric font, font size and width; the width is overridden later
        ' in DrugoLoad.
        OpstiPodatociForma("qwe", VisinaForma, fontTekNum, 9, SirinaForma)
        SetirajParamForma(TipoviMaski.Gusta)

        Dim WFontNum As New Font(fontTekNum, 10)
        Dim WFont As New Font(fontTek, 10)

        ' Between NovGroup and ZavrsiGroup each DodPole adds a label and control on a new row and
        ' each DodPoleDesno places the next pair on the same row to the right.
        NovGroup(grBoxKey)
        DodPole("p-br_plan", 6, lblBrojPlan, txtBrojPlan)

        DodPoleDesno("m-godina", 4, lblGodina, txtGodina)

        DodPole("p-mesec", 2, lblMesec, txtMesec)
        DodPoleDesno("p-ime_plan", 15, lblImePlan, txtImePlan)
        ' Both groups are closed with the same 760 argument so their frames line up.
        ZavrsiGroup(760)

        NovGroup(grboxOsn)

        ' Organisational unit and its group sit on one row; DrugoLoad later moves the group's
        ' label, box and name by fixed 120-pixel steps.
        DodPoleOpis("m-oe", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleDesnoOpis("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)

        ' Combo row that decides which of the thirteen grouping rows below is shown.
        DodPole("vid-podel", 15, lblTipKomint1, lstTipKomint)
        DodPoleOpis("m-komint", 6, lblTipKup, txtTipKup, lblImeTipKup, 30)
        DodPoleOpis("m-region", 6, lblRegion, txtRegion, lblImeRegion, 30)
        DodPoleOpis("p-sif_grad", 6, lblGrad, txtGrad, lblImeGrad, 30)
        ' The seven numbered grouping rows all take the same resource label; DrugoLoad stacks all
        ' thirteen grouping rows onto the customer row's position, so the space reserved here for
        ' the other rows stays empty.
        DodPoleOpis("p-pod_kom", 6, lblKDrugo1, txtKDrugo1, lblImeKDrugo1, 30)
        DodPoleOpis("p-pod_kom", 6, lblKDrugo2, txtKDrugo2, lblImeKDrugo2, 30)
        DodPoleOpis("p-pod_kom", 6, lblKDrugo3, txtKDrugo3, lblImeKDrugo3, 30)
        DodPoleOpis("p-pod_kom", 6, lblKDrugo4, txtKDrugo4, lblImeKDrugo4, 30)
        DodPoleOpis("p-pod_kom", 6, lblKDrugo5, txtKDrugo5, lblImeKDrugo5, 30)
        DodPoleOpis("p-pod_kom", 6, lblKDrugo6, txtKDrugo6, lblImeKDrugo6, 30)
        DodPoleOpis("p-pod_kom", 6, lblKDrugo7, txtKDrugo7, lblImeKDrugo7, 30)
        DodPoleOpis("m-kanalprod", 6, lblTipKomint, txtTipKomint, lblImeTipKomint, 30)

        DodPoleOpis("p-tip_kup", 6, lblGTipKup, txtGTipKup, lblImeGTipKup, 30)
        DodPoleOpis("m-vidprodobj", 6, lblVPJ, txtVPJ, lblImeVPJ, 30)

        ' Moves the drawing position up by 12 before the flag row, closing the gap left before it.
        NadoluTek(-12)
        DodPole("soddv", 2, lblSoDDV, txtSoDDV, lblDodSoDDV, "m-dod-dane")
        DodPoleDesno("datum", 10, lblDatum, txtdatum)
        ' An empty-label slot used only to place the button; the label key gives it no visible
        ' caption of its own.
        DodPoleDesno("prazen", 10, lblPredlozi, cmdPredlozi)
        cmdPredlozi.Text = "Prezemi(F4)"
        ' Shifts the button right by the date box width plus 10 pixels so it does not overlap the
        ' date box.
        cmdPredlozi.Left += txtdatum.Width + 10
        cmdPredlozi.TabStop = False
        ZavrsiGroup(760)

        NovBezGroup()

        ' The grid uses the numeric font for its cells and the text font for headers or text.
        lstPlanProdProiz = New NasLstEd("lstMarkPlanOpst", 55, 210, 460, 300, Nothing, True, WFontNum, WFont)
        ' Lets the user delete grid rows.
        lstPlanProdProiz.MozeBrisenjeRed = True

        With lstPlanProdProiz
            ' Columns and the first row must be added between PocniCrtanje and ZavrsiCrtanje;
            ' DodeliOdObj and NapolniOdDrugPlan follow the same bracket when they rebuild the
            ' rows.
            .PocniCrtanje()
            ' The column names given here are the names ProveriStavki reads back with Pole; the
            ' column order is also the order of the string arrays added by DodeliOdObj and
            ' NapolniOdDrugPlan.
            .DodajKolona("Sif_PodelArt", resTek.GetStrRob("p-sif_art"), txtSifra_Art, 110, False, AddressOf DuplaStavka)
            .DodajKolona("imeArt", resTek.GetStrRob("m-imeart"), txtImeArt, 200, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 100, False, Nothing)
            .DodajKolona("Vrednost", resTek.GetStrRob("p-vrednost"), txtVrednost, 100, False, Nothing)
            .DodajKolona("Rabat", resTek.GetStrRob("m-rabat"), txtRabat, 100, False, Nothing)
            ' Starts the grid with one empty entry row.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is registered as the row-change callback; it returns True
            ' unconditionally.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Enter handlers are attached here, after the grid is finished but before it starts,
            ' so both header fields and grid editors update bGridAktiven from the first focus
            ' change.
            DodajHandleri()
            .Pocni()
        End With

        ' The grid's editor controls are added to the form itself, not to a group frame, so they
        ' share the form's coordinate space with the grid.
        Me.Controls.AddRange(New Control() {lstPlanProdProiz, txtSifra_Art, txtImeArt, txtKolic, txtVrednost, txtRabat})

        ' These three boxes are flagged as key parts; txtMesec_Validated is where all three are
        ' pushed to the object together.
        txtBrojPlan.DelOdKluc = True
        txtGodina.DelOdKluc = True
        txtMesec.DelOdKluc = True

    End Sub
    ''' <summary>
    ''' Header fields get Pole_Enter and the five grid editors get Pole_Enter1, so bGridAktiven
    ''' reflects whether the last focused control was part of the grid.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtBrojPlan.Enter, AddressOf Pole_Enter
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler txtMesec.Enter, AddressOf Pole_Enter
        AddHandler txtImePlan.Enter, AddressOf Pole_Enter
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtGrOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtTipKup.Enter, AddressOf Pole_Enter
        AddHandler txtRegion.Enter, AddressOf Pole_Enter
        AddHandler txtGrad.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo1.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo2.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo3.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo4.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo5.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo6.Enter, AddressOf Pole_Enter
        AddHandler txtKDrugo7.Enter, AddressOf Pole_Enter
        AddHandler txtGTipKup.Enter, AddressOf Pole_Enter
        AddHandler txtVPJ.Enter, AddressOf Pole_Enter
        AddHandler txtTipKomint.Enter, AddressOf Pole_Enter
        AddHandler txtSoDDV.Enter, AddressOf Pole_Enter
        AddHandler txtdatum.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtVrednost.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Leave(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' Focus on a header field means navigation keys belong to the form again.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' Focus on a grid editor blocks the base form's preview navigation through MozePreviewNavig.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Always allows moving to another grid row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs after drawing: proposes a plan number, fixes positions, fills the grouping combo and
    ''' hides every grouping row until a choice is made.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ' SledenBroj is asked with False for the next plan number and the result is shown as text;
        ' OdPocetok repeats this when the box is empty after a reset.
        txtBrojPlan.Text = IntVoStr(BazaPlanProdProiz.SledenBroj(cn, False))

        ' Each control is placed 120 pixels right of the previous one; e.g. with lblImeOrgEd.Left
        ' = 300, the group label goes to 420, its box to 540 and its name to 660.
        lblGrOrgEd.Left = lblImeOrgEd.Left + 120
        txtGrOrgEd.Left = lblGrOrgEd.Left + 120
        lblImeGrOrgEd.Left = txtGrOrgEd.Left + 120

        ' The combo items use the same 10-point numeric font as the grid.
        lstTipKomint.Font = New Font(fontTekNum, 10)
        ' The bracketed prefix is the code stored in VidPodelKup. A new grouping needs a matching
        ' entry here, in both chains of MojPlanGener_DodeliOdObj, in lstTipKomint_Validated and in
        ' DajVidPodelKup. It also needs a box placed and hidden below, and hidden for an empty
        ' code in MojPlanGener_DodeliOdObj.
        lstTipKomint.Items.Add("(K) " & resTek.GetStrRob("m-kupuvac"))
        lstTipKomint.Items.Add("(R) " & resTek.GetStrRob("m-region"))
        lstTipKomint.Items.Add("(G) " & resTek.GetStrRob("p-sif_grad"))
        lstTipKomint.Items.Add("(1) " & resTek.GetStrRob("podelba1"))
        lstTipKomint.Items.Add("(2) " & resTek.GetStrRob("podelba2"))
        lstTipKomint.Items.Add("(3) " & resTek.GetStrRob("podelba3"))
        lstTipKomint.Items.Add("(4) " & resTek.GetStrRob("podelba4"))
        lstTipKomint.Items.Add("(5) " & resTek.GetStrRob("podelba5"))
        lstTipKomint.Items.Add("(6) " & resTek.GetStrRob("podelba6"))
        lstTipKomint.Items.Add("(7) " & resTek.GetStrRob("podelba7"))
        lstTipKomint.Items.Add("(T) " & resTek.GetStrRob("m-tipkup"))
        lstTipKomint.Items.Add("(KP) " & resTek.GetStrRob("m-kanalprod"))
        lstTipKomint.Items.Add("(V) " & resTek.GetStrRob("m-vidprodobj"))

        ' Every grouping row is moved onto the customer row's position, so all thirteen overlap
        ' and only hiding the others keeps one readable.
        txtRegion.Left = txtTipKup.Left
        txtRegion.Top = txtTipKup.Top
        lblRegion.Left = lblTipKup.Left
        lblRegion.Top = lblTipKup.Top
        lblImeRegion.Left = lblImeTipKup.Left
        lblImeRegion.Top = lblImeTipKup.Top

        txtGrad.Left = txtTipKup.Left
        txtGrad.Top = txtTipKup.Top
        lblGrad.Left = lblTipKup.Left
        lblGrad.Top = lblTipKup.Top
        lblImeGrad.Left = lblImeTipKup.Left
        lblImeGrad.Top = lblImeTipKup.Top

        txtKDrugo1.Left = txtTipKup.Left
        txtKDrugo1.Top = txtTipKup.Top
        lblKDrugo1.Left = lblTipKup.Left
        lblKDrugo1.Top = lblTipKup.Top
        lblImeKDrugo1.Left = lblImeTipKup.Left
        lblImeKDrugo1.Top = lblImeTipKup.Top

        txtKDrugo2.Left = txtTipKup.Left
        txtKDrugo2.Top = txtTipKup.Top
        lblKDrugo2.Left = lblTipKup.Left
        lblKDrugo2.Top = lblTipKup.Top
        lblImeKDrugo2.Left = lblImeTipKup.Left
        lblImeKDrugo2.Top = lblImeTipKup.Top

        txtKDrugo3.Left = txtTipKup.Left
        txtKDrugo3.Top = txtTipKup.Top
        lblKDrugo3.Left = lblTipKup.Left
        lblKDrugo3.Top = lblTipKup.Top
        lblImeKDrugo3.Left = lblImeTipKup.Left
        lblImeKDrugo3.Top = lblImeTipKup.Top

        txtKDrugo4.Left = txtTipKup.Left
        txtKDrugo4.Top = txtTipKup.Top
        lblKDrugo4.Left = lblTipKup.Left
        lblKDrugo4.Top = lblTipKup.Top
        lblImeKDrugo4.Left = lblImeTipKup.Left
        lblImeKDrugo4.Top = lblImeTipKup.Top

        txtKDrugo5.Left = txtTipKup.Left
        txtKDrugo5.Top = txtTipKup.Top
        lblKDrugo5.Left = lblTipKup.Left
        lblKDrugo5.Top = lblTipKup.Top
        lblImeKDrugo5.Left = lblImeTipKup.Left
        lblImeKDrugo5.Top = lblImeTipKup.Top

        txtKDrugo6.Left = txtTipKup.Left
        txtKDrugo6.Top = txtTipKup.Top
        lblKDrugo6.Left = lblTipKup.Left
        lblKDrugo6.Top = lblTipKup.Top
        lblImeKDrugo6.Left = lblImeTipKup.Left
        lblImeKDrugo6.Top = lblImeTipKup.Top

        txtKDrugo7.Left = txtTipKup.Left
        txtKDrugo7.Top = txtTipKup.Top
        lblKDrugo7.Left = lblTipKup.Left
        lblKDrugo7.Top = lblTipKup.Top
        lblImeKDrugo7.Left = lblImeTipKup.Left
        lblImeKDrugo7.Top = lblImeTipKup.Top

        txtVPJ.Left = txtTipKup.Left
        txtVPJ.Top = txtTipKup.Top
        lblVPJ.Left = lblTipKup.Left
        lblVPJ.Top = lblTipKup.Top
        lblImeVPJ.Left = lblImeTipKup.Left
        lblImeVPJ.Top = lblImeTipKup.Top

        txtGTipKup.Left = txtTipKup.Left
        txtGTipKup.Top = txtTipKup.Top
        lblGTipKup.Left = lblTipKup.Left
        lblGTipKup.Top = lblTipKup.Top
        lblImeGTipKup.Left = lblImeTipKup.Left
        lblImeGTipKup.Top = lblImeTipKup.Top

        txtTipKomint.Left = txtTipKup.Left
        txtTipKomint.Top = txtTipKup.Top
        lblTipKomint.Left = lblTipKup.Left
        lblTipKomint.Top = lblTipKup.Top
        lblImeTipKomint.Left = lblImeTipKup.Left
        lblImeTipKomint.Top = lblImeTipKup.Top

        ' All thirteen rows start hidden; DajVidPodelKup shows one of them once the combo has a
        ' selection.
        lblTipKup.Visible = False
        lblImeTipKup.Visible = False
        txtTipKup.Visible = False
        lblRegion.Visible = False
        lblImeRegion.Visible = False
        txtRegion.Visible = False

        lblGrad.Visible = False
        lblImeGrad.Visible = False
        txtGrad.Visible = False
        lblKDrugo1.Visible = False
        lblImeKDrugo1.Visible = False
        txtKDrugo1.Visible = False
        lblKDrugo2.Visible = False
        lblImeKDrugo2.Visible = False
        txtKDrugo2.Visible = False
        lblKDrugo3.Visible = False
        lblImeKDrugo3.Visible = False
        txtKDrugo3.Visible = False
        lblKDrugo4.Visible = False
        lblImeKDrugo4.Visible = False
        txtKDrugo4.Visible = False
        lblKDrugo5.Visible = False
        lblImeKDrugo5.Visible = False
        txtKDrugo5.Visible = False
        lblKDrugo6.Visible = False
        lblImeKDrugo6.Visible = False
        txtKDrugo6.Visible = False
        lblKDrugo7.Visible = False
        lblImeKDrugo7.Visible = False
        txtKDrugo7.Visible = False
        lblGTipKup.Visible = False
        lblImeGTipKup.Visible = False
        txtGTipKup.Visible = False
        lblVPJ.Visible = False
        lblImeVPJ.Visible = False
        txtVPJ.Visible = False
        lblTipKomint.Visible = False
        lblImeTipKomint.Visible = False
        txtTipKomint.Visible = False

        ' Puts the cursor in the plan number, the first key field.
        Me.ActiveControl = txtBrojPlan
        ' Narrower than the 860 passed to OpstiPodatociForma in NacrtajEkran.
        Width = 800
        ' The stored parameter is handed to the object here, and again on every month validation.
        MojPlanProdProiz.VidPodelArt = ObjVoStr(VidPodelArt)
    End Sub

    ''' <summary>
    ''' The base form's acceptance check; it always succeeds, because ProveriStavki only gathers
    ''' lines and returns True.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Copies the grid into Stavki and gives it to the plan object, skipping rows with a blank
    ''' article code; it never rejects input.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i, j As Integer
        Dim PomStr As String = ""
        ' Grid rows are addressed from 1 through BrojNaRedici by Pole below, hence the i + 1.
        Dim BrRed As Integer = lstPlanProdProiz.BrojNaRedici
        ' An empty message clears any earlier error mark on the grid.
        GreskaProv.SetError(lstPlanProdProiz, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Starts from an empty array so a grid with no rows leaves Stavki empty; in that case the
        ' object's own Stavki is not reassigned.
        ReDim Stavki(-1)
        If BrRed > 0 Then
            ' Sized for the worst case (BrRed + 1 slots) and trimmed after the loop.
            ReDim Stavki(BrRed)
            j = -1
            For i = 0 To BrRed - 1
                ' Blank rows, such as the empty entry row, are skipped; e.g. with four rows where
                ' row 3 has no code, rows 1, 2 and 4 become Stavki(0), (1) and (2).
                If lstPlanProdProiz.Pole("Sif_PodelArt", i + 1).Trim <> "" Then
                    PomStr = ""
                    j += 1
                    ' Only code, quantity, value and rabat are read back; the name column is
                    ' display only here.
                    Stavki(j).Sif_PodelArt = ObjVoStr(lstPlanProdProiz.Pole("Sif_PodelArt", i + 1))
                    Stavki(j).Kolic = TxtVoDec(lstPlanProdProiz.Pole("kolic", i + 1))
                    Stavki(j).Vrednost = TxtVoDec(lstPlanProdProiz.Pole("Vrednost", i + 1))
                    Stavki(j).Rabat = TxtVoDec(lstPlanProdProiz.Pole("Rabat", i + 1))

                End If
            Next

            ' Trims to the filled count: j is the last filled index, so j = -1 (no coded rows)
            ' gives an empty array.
            ReDim Preserve Stavki(j)
            ' The object receives this form's array itself, and the next ProveriStavki replaces
            ' Stavki with a new array.
            MojPlanProdProiz.Stavki = Stavki
        End If

        ' No line check fails; the result is always True.
        Return True
    End Function

    ''' <summary>
    ''' Resets the plan object, repaints the form from the now-empty object, then proposes a fresh
    ''' plan number.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPlanProdProiz.Odnovo()

        ' Called directly rather than waiting for the event, so the form mirrors the reset object
        ' right away.
        MojPlanGener_DodeliOdObj()

        ' Focus goes to the plan number only when the box can take it.
        If txtBrojPlan.Visible And txtBrojPlan.Enabled Then Me.ActiveControl = txtBrojPlan

        ' If the reset left no plan number, the next one is proposed and selected so typing
        ' replaces it.
        If ObjVoStr(txtBrojPlan.Text) = "" Then
            txtBrojPlan.Text = IntVoStr(BazaPlanProdProiz.SledenBroj(cn, False))
            txtBrojPlan.SelectAll()
        End If
    End Sub


    ''' <summary>
    ''' Blocks the base form's preview navigation while a grid editor has focus, so navigation keys
    ''' stay with the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Mirrors the plan object into the form: header fields, grouping choice and code, flag, date
    ''' and the line grid.
    ''' </summary>
    Private Sub MojPlanGener_DodeliOdObj() Handles MojPlanProdProiz.DodeliOdObj
        Dim PomStr As String = ""

        ' The stored grouping code chooses the combo item below; the first bracketed prefix in
        ' each item is this code.
        PomStr = MojPlanProdProiz.VidPodelKup
        txtBrojPlan.Text = ObjVoStr(MojPlanProdProiz.Sifra_Plan)
        txtImePlan.Text = ObjVoStr(MojPlanProdProiz.ImePlan)
        txtOrgEd.Text = ObjVoStr(MojPlanProdProiz.Sifra_Oe)
        txtGrOrgEd.Text = ObjVoStr(MojPlanProdProiz.Sif_GrOrg)

        ' Each code must select an item text that equals exactly what DrugoLoad adds, with the
        ' same prefix and the same resource key. An empty code clears the selection and hides every
        ' grouping box; any other code with no branch here leaves the selection unchanged.
        If PomStr = "K" Then
            lstTipKomint.SelectedItem = "(K) " & resTek.GetStrRob("m-kupuvac")
        ElseIf PomStr = "R" Then
            lstTipKomint.SelectedItem = "(R) " & resTek.GetStrRob("m-region")
        ElseIf PomStr = "G" Then
            lstTipKomint.SelectedItem = "(G) " & resTek.GetStrRob("p-sif_grad")
        ElseIf PomStr = "1" Then
            lstTipKomint.SelectedItem = "(1) " & resTek.GetStrRob("podelba1")
        ElseIf PomStr = "2" Then
            lstTipKomint.SelectedItem = "(2) " & resTek.GetStrRob("podelba2")
        ElseIf PomStr = "3" Then
            lstTipKomint.SelectedItem = "(3) " & resTek.GetStrRob("podelba3")
        ElseIf PomStr = "4" Then
            lstTipKomint.SelectedItem = "(4) " & resTek.GetStrRob("podelba4")
        ElseIf PomStr = "5" Then
            lstTipKomint.SelectedItem = "(5) " & resTek.GetStrRob("podelba5")
        ElseIf PomStr = "6" Then
            lstTipKomint.SelectedItem = "(6) " & resTek.GetStrRob("podelba6")
        ElseIf PomStr = "7" Then
            lstTipKomint.SelectedItem = "(7) " & resTek.GetStrRob("podelba7")
        ElseIf PomStr = "T" Then
            lstTipKomint.SelectedItem = "(T) " & resTek.GetStrRob("m-tipkup")
        ElseIf PomStr = "KP" Then
            lstTipKomint.SelectedItem = "(KP) " & resTek.GetStrRob("m-kanalprod")
        ElseIf PomStr = "V" Then
            lstTipKomint.SelectedItem = "(V) " & resTek.GetStrRob("m-vidprodobj")
        ElseIf PomStr = "" Then
            ' No selection leaves DajVidPodelKup with no branch to take, which is why the rows are
            ' hidden here explicitly.
            lstTipKomint.SelectedIndex = -1
            For Each c As Control In New Control() {lblTipKup, txtTipKup, lblImeTipKup, lblRegion, txtRegion, lblImeRegion, _
                    lblGrad, txtGrad, lblImeGrad, lblKDrugo1, txtKDrugo1, lblImeKDrugo1, lblKDrugo2, txtKDrugo2, lblImeKDrugo2, _
                    lblKDrugo3, txtKDrugo3, lblImeKDrugo3, lblKDrugo4, txtKDrugo4, lblImeKDrugo4, lblKDrugo5, txtKDrugo5, lblImeKDrugo5, _
                    lblKDrugo6, txtKDrugo6, lblImeKDrugo6, lblKDrugo7, txtKDrugo7, lblImeKDrugo7, lblGTipKup, txtGTipKup, lblImeGTipKup, _
                    lblVPJ, txtVPJ, lblImeVPJ, lblTipKomint, txtTipKomint, lblImeTipKomint}
                c.Visible = False
            Next

        End If
        ' Shows the row for the chosen grouping and hides the rest before the code is written into
        ' it.
        DajVidPodelKup()
        ' The stored code goes only into the box matching the selected prefix; "(KP)" items do not
        ' match "(K)" because the third character differs, so branch order does not matter.
        If ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(K)") Then
            txtTipKup.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(R)") Then
            txtRegion.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(G)") Then
            txtGrad.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(1)") Then
            txtKDrugo1.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(2)") Then
            txtKDrugo2.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(3)") Then
            txtKDrugo3.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(4)") Then
            txtKDrugo4.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(5)") Then
            txtKDrugo5.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(6)") Then
            txtKDrugo6.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(7)") Then
            txtKDrugo7.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(T)") Then
            txtGTipKup.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(V)") Then
            txtVPJ.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(KP)") Then
            txtTipKomint.Text = ObjVoStr(MojPlanProdProiz.Sif_PodelKup)

        End If
        ' Year and month come back as text; the date box takes a converted date value.
        txtGodina.Text = ObjVoStr(MojPlanProdProiz.Godina)
        txtMesec.Text = ObjVoStr(MojPlanProdProiz.Mesec)
        txtSoDDV.Text = ObjVoStr(MojPlanProdProiz.VredSoDDV)
        txtdatum.Value = ObjVoDate(MojPlanProdProiz.Datum_Plan)
        Dim i As Integer

        With MojPlanProdProiz
            ' UBound gives the last index, -1 for an empty array, so an empty object yields an
            ' empty grid plus the entry row.
            Dim j As Integer = UBound(.Stavki)

            ReDim Stavki(j)
            ' The lines are copied into this form's own array, so later changes to Stavki here do
            ' not alter the object's array.
            Array.Copy(.Stavki, Stavki, j + 1)

            lstPlanProdProiz.PocniCrtanje()
            ' Existing rows are cleared first, so the grid shows exactly the object's lines.
            lstPlanProdProiz.BrisiLista()
            For i = 0 To j
                Dim awrBrojki() As String
                awrBrojki = {Stavki(i).Sif_PodelArt, Stavki(i).ImeArt, _
                                Stavki(i).Kolic.ToString, Stavki(i).Vrednost.ToString, Stavki(i).Rabat.ToString}
                ' Values follow the column order set in NacrtajEkran: code, name, quantity, value,
                ' rabat.
                lstPlanProdProiz.DodajRedica(awrBrojki)
            Next

            ' A trailing empty row keeps a place for the user to enter a new line.
            lstPlanProdProiz.DodajRedica()
            ' Finishes and starts the grid without moving focus to it, so focus stays where
            ' DajVidPodelKup or the caller put it.
            lstPlanProdProiz.ZavrsiCrtanjeBezFokus()
            lstPlanProdProiz.PocniBezFokus()

        End With

    End Sub

    ''' <summary>
    ''' Called by the base form for its preview action; it passes "E" to the plan preview routine.
    ''' </summary>
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglPlanProdProiz("E")
    End Sub
    ''' <summary>
    ''' Used as the article code column's callback in NacrtajEkran; it returns True unconditionally.
    ''' </summary>
    Private Function DuplaStavka() As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Always allows the base form's button navigation.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Turns the combo choice into the stored grouping code; any state without a known prefix, such
    ''' as no selection, stores an empty code.
    ''' </summary>
    Private Sub lstTipKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKomint.Validated

        Dim PomStr As String = ""
        ' Called first so the matching code box is shown and gets focus as the combo is left.
        DajVidPodelKup()
        ' Each prefix maps back to the code that DodeliOdObj uses to select the same item, so
        ' saving and reloading round-trip.
        If ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(K)") Then
            PomStr = "K"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(R)") Then
            PomStr = "R"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(G)") Then
            PomStr = "G"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(1)") Then
            PomStr = "1"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(2)") Then
            PomStr = "2"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(3)") Then
            PomStr = "3"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(4)") Then
            PomStr = "4"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(5)") Then
            PomStr = "5"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(6)") Then
            PomStr = "6"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(7)") Then
            PomStr = "7"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(T)") Then
            PomStr = "T"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(V)") Then
            PomStr = "V"
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(KP)") Then
            PomStr = "KP"
        End If

        ' The previous box's Sif_PodelKup is not cleared here; it changes only when the newly
        ' shown code box is validated.
        MojPlanProdProiz.VidPodelKup = PomStr
    End Sub

    ''' <summary>
    ''' Each header Validated handler writes its field into the plan object as soon as focus leaves
    ''' it, so the object always holds what the user last confirmed.
    ''' </summary>
    Private Sub txtBrojPlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojPlan.Validated
        MojPlanProdProiz.Sifra_Plan = ObjVoStr(txtBrojPlan.Text)
    End Sub
    Private Sub txtImePlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePlan.Validated
        MojPlanProdProiz.ImePlan = ObjVoStr(txtImePlan.Text)
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojPlanProdProiz.Sifra_Oe = txtOrgEd.Text
    End Sub


    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        MojPlanProdProiz.Sif_GrOrg = ObjVoStr(txtGrOrgEd.Text)
    End Sub
    ''' <summary>
    ''' The year text is stored as typed; txtMesec_Validated stores it again through ObjVoStr.
    ''' </summary>
    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        MojPlanProdProiz.Godina = txtGodina.Text

    End Sub

    ''' <summary>
    ''' All thirteen grouping boxes write to the same Sif_PodelKup, so the box validated last
    ''' decides the stored code; only the shown box can take focus and be validated.
    ''' </summary>
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtTipKup.Text)
    End Sub

    Private Sub txtRegion_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegion.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtRegion.Text)
    End Sub
    Private Sub txtSoDDV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSoDDV.Validated
        MojPlanProdProiz.VredSoDDV = ObjVoStr(txtSoDDV.Text)
    End Sub
    ''' <summary>
    ''' Leaving the month completes the key: the object's lines are cleared through BrisiStavki and
    ''' plan number, year, month and the parameter are pushed together.
    ''' </summary>
    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesec.Validated
        ' BrisiStavki is called first, before the key fields are set; the grid itself is not
        ' cleared here.
        MojPlanProdProiz.BrisiStavki()
        MojPlanProdProiz.Sifra_Plan = ObjVoStr(txtBrojPlan.Text)
        MojPlanProdProiz.Godina = ObjVoStr(txtGodina.Text)
        MojPlanProdProiz.Mesec = ObjVoStr(txtMesec.Text)
        ' Same parameter value that DrugoLoad handed over.
        MojPlanProdProiz.VidPodelArt = VidPodelArt.ToString

    End Sub
    Private Sub txtGrad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrad.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtGrad.Text)

    End Sub
    Private Sub txtKDrugo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo1.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo1.Text)
    End Sub
    Private Sub txtKDrugo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo2.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo2.Text)
    End Sub
    Private Sub txtKDrugo3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo3.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo3.Text)
    End Sub
    Private Sub txtKDrugo4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo4.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo4.Text)
    End Sub
    Private Sub txtKDrugo5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo5.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo5.Text)
    End Sub
    Private Sub txtKDrugo6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo6.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo6.Text)

    End Sub
    Private Sub txtKDrugo7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKDrugo7.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtKDrugo7.Text)
    End Sub
    Private Sub txtGTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGTipKup.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtGTipKup.Text)
    End Sub
    Private Sub txtTipKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKomint.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtTipKomint.Text)
    End Sub
    Private Sub txtVPJ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVPJ.Validated
        MojPlanProdProiz.Sif_PodelKup = ObjVoStr(txtVPJ.Text)
    End Sub

    ''' <summary>
    ''' The date is passed as the box's Value, not as text.
    ''' </summary>
    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdatum.Validated
        MojPlanProdProiz.Datum_Plan = txtdatum.Value

    End Sub

    ''' <summary>
    ''' Opens the selection dialog and, when the user confirms a plan, replaces the grid's lines
    ''' with that plan's lines.
    ''' </summary>
    Private Sub cmdPredlozi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click
        ' The dialog is created fresh on each click and disposed at the end whether or not a plan
        ' was chosen.
        Dim fNorrelorPlanStav As New NorrelorPlanStav("a-qwe")
        fNorrelorPlanStav.ShowDialog()
        ' Only a confirmed selection is used; its year and month go through ObjVoInt and the plan
        ' code is trimmed.
        If fNorrelorPlanStav.Izbra Then
            Dim wGodina As Integer = ObjVoInt(fNorrelorPlanStav.txtGodina.Text.Trim)
            Dim wMesec As Integer = ObjVoInt(fNorrelorPlanStav.txtMesec.Text.Trim)
            Dim wPlan As String = fNorrelorPlanStav.txtSifra_Plan.Text.Trim

            NapolniOdDrugPlan(wGodina, wMesec, wPlan)
            ' After filling, focus moves to the article code editor so the user can continue in
            ' the grid.
            txtSifra_Art.Focus()
        End If
        fNorrelorPlanStav.Dispose()
    End Sub

    ''' <summary>
    ''' Reads another plan's lines with sp_DajStavkiPlanGener and loads them into the grid; the plan
    ''' object is updated only later by ProveriStavki.
    ''' </summary>
    Private Sub NapolniOdDrugPlan(ByVal wGodina As Integer, ByVal wMesec As Integer, ByVal wPlan As String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cm As New SqlClient.SqlCommand
        Try
            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajStavkiPlanGener"
                .Parameters.Clear()
                ' An empty plan code is sent as database NULL rather than an empty string; year
                ' and month are always sent as numbers.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Plan", IIf(wPlan = "", DBNull.Value, wPlan)))
                .Parameters.Add(New SqlClient.SqlParameter("@Godina", wGodina))
                .Parameters.Add(New SqlClient.SqlParameter("@Mesec", wMesec))
                dr = .ExecuteReader

            End With

            Dim awrBrojki() As String
            ' The grid is cleared only after the reader has opened, so a failing query leaves the
            ' current rows untouched.
            lstPlanProdProiz.PocniCrtanje()
            lstPlanProdProiz.BrisiLista()

            With dr
                Do While .Read()
                    ' Each row's columns are read by name and converted to text in the grid's
                    ' column order.
                    awrBrojki = {ObjVoStr(dr("Sif_PodelArt")), ObjVoStr(dr("ImeArt")), ObjVoStr(dr("Kolic")), _
                                 ObjVoStr(dr("Vrednost")), ObjVoStr(dr("Rabat"))}
                    lstPlanProdProiz.DodajRedica(awrBrojki)
                Loop
                .Close()
            End With

            ' As in DodeliOdObj, an empty entry row is appended and the grid restarts without
            ' taking focus.
            lstPlanProdProiz.DodajRedica()
            lstPlanProdProiz.ZavrsiCrtanjeBezFokus()
            lstPlanProdProiz.PocniBezFokus()

        Catch ex As Exception
            ' On any error the reader is closed if it was opened and the full exception text is
            ' shown in a message box; rows added before the error stay in the grid.
            If dr IsNot Nothing Then dr.Close()
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the label, box and name label of the grouping picked in lstTipKomint, hides the other
    ''' twelve rows and moves focus into the shown box; with no known prefix nothing changes.
    ''' </summary>
    Private Sub DajVidPodelKup()
        ' The prefixes match the items DrugoLoad adds; because all rows share one position, hiding
        ' the others is what keeps the shown row readable.
        If ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(K)") Then
            txtTipKup.Visible = True
            lblTipKup.Visible = True
            Me.ActiveControl = txtTipKup

            ' Code labels and boxes are hidden first, then the name labels, so none of the
            ' overlapping rows shows through.
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            ' The name label belongs to the lookup box and is shown or hidden with it.
            lblImeTipKup.Visible = True
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(R)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = True
            txtRegion.Visible = True
            Me.ActiveControl = txtRegion

            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = True
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(G)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = True
            txtGrad.Visible = True
            Me.ActiveControl = txtGrad

            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = True
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(1)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = True
            txtKDrugo1.Visible = True
            Me.ActiveControl = txtKDrugo1

            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = True
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(2)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = True
            txtKDrugo2.Visible = True
            Me.ActiveControl = txtKDrugo2

            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = True
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(3)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = True
            txtKDrugo3.Visible = True
            Me.ActiveControl = txtKDrugo3

            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = True
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(4)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = True
            txtKDrugo4.Visible = True
            Me.ActiveControl = txtKDrugo4

            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = True
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(5)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = True
            txtKDrugo5.Visible = True
            Me.ActiveControl = txtKDrugo5

            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = True
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(6)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = True
            txtKDrugo6.Visible = True
            Me.ActiveControl = txtKDrugo6

            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = True
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(7)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = True
            txtKDrugo7.Visible = True
            Me.ActiveControl = txtKDrugo7

            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = True
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False

        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(T)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = True
            txtGTipKup.Visible = True
            Me.ActiveControl = txtGTipKup
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False
            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = True
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(KP)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = False
            txtVPJ.Visible = False
            lblTipKomint.Visible = True
            txtTipKomint.Visible = True
            Me.ActiveControl = txtTipKomint

            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = True
            lblImeVPJ.Visible = False
        ElseIf ObjVoStr(lstTipKomint.SelectedItem).StartsWith("(V)") Then
            txtTipKup.Visible = False
            lblTipKup.Visible = False
            lblRegion.Visible = False
            txtRegion.Visible = False
            lblGrad.Visible = False
            txtGrad.Visible = False
            lblKDrugo1.Visible = False
            txtKDrugo1.Visible = False
            lblKDrugo2.Visible = False
            txtKDrugo2.Visible = False
            lblKDrugo3.Visible = False
            txtKDrugo3.Visible = False
            lblKDrugo4.Visible = False
            txtKDrugo4.Visible = False
            lblKDrugo5.Visible = False
            txtKDrugo5.Visible = False
            lblKDrugo6.Visible = False
            txtKDrugo6.Visible = False
            lblKDrugo7.Visible = False
            txtKDrugo7.Visible = False
            lblGTipKup.Visible = False
            txtGTipKup.Visible = False
            lblVPJ.Visible = True
            txtVPJ.Visible = True
            Me.ActiveControl = txtVPJ
            lblTipKomint.Visible = False
            txtTipKomint.Visible = False
            lblImeTipKup.Visible = False
            lblImeRegion.Visible = False
            lblImeGrad.Visible = False
            lblImeKDrugo1.Visible = False
            lblImeKDrugo2.Visible = False
            lblImeKDrugo3.Visible = False
            lblImeKDrugo4.Visible = False
            lblImeKDrugo5.Visible = False
            lblImeKDrugo6.Visible = False
            lblImeKDrugo7.Visible = False
            lblImeGTipKup.Visible = False
            lblImeTipKomint.Visible = False
            lblImeVPJ.Visible = True

        End If


    End Sub


End Class
