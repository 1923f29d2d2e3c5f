''' <summary>
''' A filter form for a report: it lays out filter fields, fills in defaults, and passes the
''' collected values to IzvEdnost.AMDBrz when the display runs. The organisational unit can come
''' from a single code, a group code or a checked list, and the Validated handlers keep only one of
''' these filled. Each date range has an "all" checkbox, and editing either date of the range
''' unchecks it. The objects list depends on the partner code, and bBeseKom remembers the last code
''' loaded so the list is only rebuilt when that code changes.
''' </summary>
Public Class PodgAMDBrz
    Inherits PodgOpst

    ''' <summary>
    ''' Last trimmed partner code used to fill lstObj. It starts as Nothing, which VB compares as
    ''' equal to "", so an empty first entry does not clear the list.
    ''' </summary>
    Dim bBeseKom As String

    ''' <summary>
    ''' Passes an empty first argument and the given option to the base form before the designer
    ''' builds the controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The internal name is the user name with "AMDBrz" appended.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "AMDBrz"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        ' Sets the resource key, sizes and font for the form, and applies the dense mask layout
        ' before any fields are added.
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(0.5)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        ' The right panel has two groups: general document filters, then the order filters,
        ' followed by the unit group and unit list outside any group.
        NovGroup(grboxDesnoDrugo, pnlDesen, "prazen")
        DodPoleOpis("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPole("m-obj", 18, lblSifra_Obj, lstObj)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPole("p-operator", 8, lblOperator, txtOperator)
        ZavrsiGroup(400)

        NovGroup(grboxPodr, pnlDesen, "p-nalog")
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch1, chSite1)
        ZavrsiGroup(400)
        NovBezGroup()
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets the defaults for the filters and limits output to the screen, because the preview,
    ''' print and XLS buttons are hidden.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        chSite1.Text = resTek.GetStrRob("p-check")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = Today
        ' Setting txtDatNalOd.Value above can fire its ValueChanged handler, which unchecks
        ' chSite1, so the checkbox has to be checked after that assignment.
        chSite1.CheckState = CheckState.Checked
        txtVlIz.Text = "S"

        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60


        btnEkran.Checked = True

        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives the filter text boxes fixed Name values, including txtSifMest, which is not placed on
    ''' the layout.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtTipDok.Name = "tTipDok"
        txtVlIz.Name = "tVlIz"
        txtTipNal.Name = "tTipNal"
        txtBrNalOd.Name = "tBrNalOd"
        txtBrNalDo.Name = "tBrNalDo"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
        txtKomint.Name = "tKomint"
        txtPat.Name = "tPat"
        txtNivo.Name = "tNivo"
        txtSifMest.Name = "tSifMest"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    ''' <summary>
    ''' Builds the arguments from the controls and calls the report. Any variable left unassigned
    ''' reaches the call as Nothing.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim RazmetkaCrta As DaNe = DaNe.Ne
        Dim vPoDatu As String = "D"
        Dim DatObj As String
        Dim GrupPo As GrupirajPo = GrupirajPo.PoDatum
        Dim aktVl As VlezIzlez
        Dim lst As String = lstOrgEd.DajCekiraniPoNovo
        Dim DoIzv As String
        Dim OdIzv As String
        Dim DoIzvNal As String
        Dim OdIzvNal As String
        Dim Ops As String
        Dim tmpGreski As Greski
        DatObj = ""
        ' An object is only passed when a code other than "" or "0" is selected. Otherwise DatObj
        ' stays "".
        If lstObj.SelektiranaSifra <> "" And lstObj.SelektiranaSifra <> "0" Then
            DatObj = lstObj.SelektiranaSifra
        End If
        ' "D" and "V" choose the date filter. Checking chDatVnes switches it to "V".
        If chDatVnes.Checked = True Then
            vPoDatu = "V"
        End If
        ' Only "V", "I" and "S" are mapped. Any other text leaves aktVl at the enum's default
        ' value.
        If txtVlIz.Text = "V" Then
            aktVl = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            aktVl = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            aktVl = VlezIzlez.Site
        End If
        ' A checked "all" box leaves both bounds as Nothing, so no document date range is sent.
        ' The same holds for the order dates below.
        If chSite.CheckState = CheckState.Unchecked Then
            OdIzv = Convert.ToString(txtOd.Value)
            DoIzv = Convert.ToString(txtDo.Value)
        End If
        If chSite1.CheckState = CheckState.Unchecked Then
            OdIzvNal = Convert.ToString(txtDatNalOd.Value)
            DoIzvNal = Convert.ToString(txtDatNalDo.Value)
        End If

        ' A single unit code takes priority and empties the list. A group code replaces the list
        ' with the group's units, but only if loading the group succeeds. If both are empty, Ops
        ' stays Nothing and the checked list is used.
        If txtOrgEd.Text.Trim <> "" Then
            Ops = txtOrgEd.Text.Trim
            lst = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            Dim Gr As New BazaGrOrg
            If Gr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, tmpGreski) Then
                lst = Gr.DajNizaOrgEd
            End If
            Ops = ""
        End If
        IzvEdnost.AMDBrz(KadeIzv, txtTipNal.Text, txtTipDok.Text, Ops, lst, txtBrNalOd.Text, txtBrNalDo.Text,
        txtBrDokOd.Text, txtBrDokDo.Text, OdIzv, DoIzv, OdIzvNal, DoIzvNal, txtKomint.Text, DatObj, aktVl,
        txtSifMest.Text, RazmetkaCrta, txtNivo.Text, txtPat.Text, txtOperator.Text, vPoDatu, GrupPo)
    End Sub

    ''' <summary>
    ''' Editing either bound means the user wants a range, so the matching "all" checkbox is
    ''' cleared. The other three date handlers do the same.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' These three handlers keep the unit sources mutually exclusive. Filling one clears the other
    ''' two.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtGOrgEd.Text = ""
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtKomint_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim NoviKom As String = txtKomint.Text.Trim

        ' The list is rebuilt only on a real change. An emptied code just clears it, without
        ' loading anything.
        If bBeseKom <> NoviKom Then
            lstObj.BrisiCelaLista()
            If NoviKom <> "" Then
                UnvKomObj.KomObjZemi(NoviKom, lstObj)
            End If
            bBeseKom = txtKomint.Text.Trim
        End If
    End Sub

    ''' <summary>
    ''' Keys for the left menu entries, starting with an empty entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok",
                            "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
