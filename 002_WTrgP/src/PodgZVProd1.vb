''' <summary>
''' A report parameter form that draws one of two layouts depending on sKojIzv and passes the
''' entered values to a report routine in IzvKomerc. When sKojIzv is "PerFinIzv", NacrtajEkran adds
''' a from/to date pair, two consumption fields and a second tab with external and internal
''' document-type checklists; any other value gets a single month/year picker instead. DrugoLoad
''' fills and pre-checks the checklists, formats the month picker and leaves screen output as the
''' only option. IzvrsiPrikaz reads the controls and calls ZV_PerFinIzv or ZV_OpstiTros. Both calls
''' get the same four org-unit codes and employee count.
''' </summary>
Public Class PodgZVProd1 : Inherits WTrgP.PodgOpst

    Dim GreskaProv As New ErrorProvider()
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' The default checked document types come from comma-separated parameters, split once when the
    ''' form is constructed; a value such as "A,B" becomes {"A","B"} and is later handed to
    ''' CekirajOdLista in DrugoLoad.
    ''' </summary>
    Dim sTipDokInt() As String = Split(TekParam.ZemiStr("ZV_Cek_TipDokInt"), ",")
    Dim sTipDokEkst() As String = Split(TekParam.ZemiStr("ZV_Cek_TipDokEkst"), ",")

    Dim lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New BridanoSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblGOrgEdMen As New Label, lblGImeOrgEdMen As New Label
    Dim WithEvents txtGOrgEdMen As New BridanoSifra("GrOrg", 6, lblGImeOrgEdMen, True, Nothing)
    Dim lblGOrgEdTrans As New Label, lblGImeOrgEdTrans As New Label
    Dim WithEvents txtGOrgEdTrans As New BridanoSifra("GrOrg", 6, lblGImeOrgEdTrans, True, Nothing)
    Dim lblGOrgEdOdr As New Label, lblGImeOrgEdOdr As New Label
    Dim WithEvents txtGOrgEdOdr As New BridanoSifra("GrOrg", 6, lblGImeOrgEdOdr, True, Nothing)
    Dim lblOd As New Label, lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim grboxSelect As New GroupBox
    Dim grboxKoiArt As New GroupBox
    Dim lblTipDokEkst As New Label, lstTipDokEkst As New OpstChkListBox, lblTipDokInt As New Label, lstTipDokInt As New OpstChkListBox
    Dim lblBrVrab As New Label
    Dim WithEvents txtBrVrab As New NumTextBox("+0")
    Dim lblPotrSurMes As New Label
    Dim WithEvents txtPotrSurMes As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblPotrSurKumul As New Label
    Dim WithEvents txtPotrSurKumul As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblGodMes As New Label
    Dim WithEvents txtGodMes As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


    ''' <summary>
    ''' Only the exact value "PerFinIzv" is ever compared, so any other value, including Nothing,
    ''' produces the month/year variant of both the layout and the report call.
    ''' </summary>
    Dim sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overloads Overrides Function ImeInterno() As String
        ' The internal name joins the user name, the variant and a fixed suffix, so each user and
        ' variant pair gets a distinct name, e.g. variant "PerFinIzv" gives the user name followed
        ' by "PerFinIzvZVProd1".
        Return modPrv.ImeNaUserot & sKojIzv & "ZVProd1"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 370)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()

        DodPoleOpisMe("skr_grorg", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("skr_grorg", 6, lblGOrgEdMen, txtGOrgEdMen, lblGImeOrgEdMen, 10)
        DodPoleOpisMe("skr_grorg", 6, lblGOrgEdTrans, txtGOrgEdTrans, lblGImeOrgEdTrans, 10)
        DodPoleOpisMe("skr_grorg", 6, lblGOrgEdOdr, txtGOrgEdOdr, lblGImeOrgEdOdr, 10)

        NadoluTekMe(1)

        ' The layout follows the value sKojIzv holds when NacrtajEkran runs; all period controls
        ' exist as fields either way, but only one set is placed on the form.
        If sKojIzv = "PerFinIzv" Then
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        Else
            DodPoleMe("p-mes_god", 7, lblGodMes, txtGodMes)
        End If
        NadoluTekMe(1)
        DodPoleMe("p-br_vrab", 5, lblBrVrab, txtBrVrab)

        If sKojIzv = "PerFinIzv" Then
            DodPoleMe("potrsurmes", 6, lblPotrSurMes, txtPotrSurMes)
            DodPoleMe("potrsurkumul", 6, lblPotrSurKumul, txtPotrSurKumul)
        End If
        ZavrsiNovBezGroup()


        ' The document-type tab is created only for the "PerFinIzv" variant, matching the only
        ' report call that uses the checked lists.
        If sKojIzv = "PerFinIzv" Then

            NovTabEden("meni-TD", MojTabPrv, MojTabCel)
            NovContainer(MojTabPrv)
            NovBezGroup()

            NadoluTekMe(0.01)
            DodPoleMe("eksterni", 16, lblTipDokEkst, lstTipDokEkst)
            NadoluTekMe(4)
            DodPoleMe("interni", 16, lblTipDokInt, lstTipDokInt)
            ZavrsiNovBezGroup()
        End If

        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtGOrgEd

        ' Only the start date is given a default here; txtDo keeps whatever default the control
        ' itself provides.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        ' Both lists are filled from the same procedure with the same arguments, so they offer
        ' identical items and differ only in which entries the parameters pre-check.
        lstTipDokEkst.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokInt.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        lstTipDokEkst.Height = 130
        lstTipDokEkst.Width = 200
        lstTipDokEkst.CekirajOdLista(sTipDokEkst)
        lstTipDokInt.Height = 130
        lstTipDokInt.Width = 200
        lstTipDokInt.CekirajOdLista(sTipDokInt)
        ' All four org-unit fields share the "skr_grorg" caption, so the three extra labels get a
        ' resource-based suffix to tell them apart.
        lblGOrgEdMen.Text &= "-" & UCase(modPrv.resTek.GetStrRob("menza"))
        lblGOrgEdTrans.Text &= "-" & UCase(modPrv.resTek.GetStrRob("transport"))
        lblGOrgEdOdr.Text &= "-" & UCase(modPrv.resTek.GetStrRob("odrzuvanje"))

        ' The picker shows only month and year with up/down spinning, because IzvrsiPrikaz reads
        ' just Value.Year and Value.Month from it.
        txtGodMes.Format = DateTimePickerFormat.Custom
        txtGodMes.CustomFormat = "MM/yyyy"
        txtGodMes.ShowUpDown = True

        ' Screen output is forced, and the preview, print and XLS buttons are hidden so no other
        ' output target can be chosen.
        btnEkran.Checked = True
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtGOrgEd.Name = "tGOrgEd"
        txtGOrgEdMen.Name = "tGOrgEdMen"
        txtGOrgEdTrans.Name = "tGOrgEdGTrans"
        txtGOrgEdOdr.Name = "tGOrgEdOdr"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        lstTipDokEkst.Name = "chkTipDokEkst"
        lstTipDokInt.Name = "chkTipDokInt"
        txtBrVrab.Name = "tBrVrab"
        txtPotrSurMes.Name = "tPotrSurMes"
        txtPotrSurKumul.Name = "tPotrSurMes"

    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the first org-unit field, just as it does after
        ' load.
        Me.ActiveControl = txtGOrgEd
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

#Region "Izvestaj"

    Protected Overrides Sub IzvrsiPrikaz()

        ' The dates and checked lists are read before the branch, even in the variant whose report
        ' call does not use them.
        Dim dtOd As String = Convert.ToString(txtOd.Value)
        Dim dtDo As String = Convert.ToString(txtDo.Value)
        Dim chkTipDokEkst As String = lstTipDokEkst.DajCekiraniPoNovo()
        Dim chkTipDokInt As String = lstTipDokInt.DajCekiraniPoNovo()

        If sKojIzv = "PerFinIzv" Then
            ' The employee count is converted with Konv.ObjVoInt, while the two consumption fields
            ' are passed as their raw text.
            IzvKomerc.ZV_PerFinIzv(KadeIzv, txtGOrgEd.Text, txtGOrgEdMen.Text, txtGOrgEdTrans.Text, txtGOrgEdOdr.Text, dtOd, dtDo, chkTipDokEkst, chkTipDokInt, Konv.ObjVoInt(txtBrVrab.Text), txtPotrSurMes.Text, txtPotrSurKumul.Text)
        Else
            ' This variant passes the chosen year and month as separate numbers and applies no
            ' document-type filter.
            IzvKomerc.ZV_OpstiTros(KadeIzv, txtGOrgEd.Text, txtGOrgEdMen.Text, txtGOrgEdTrans.Text, txtGOrgEdOdr.Text, txtGodMes.Value.Year, txtGodMes.Value.Month, Konv.ObjVoInt(txtBrVrab.Text))
        End If


    End Sub


#End Region
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' These keys define the left-hand menu, which lists several related report entries alongside
    ''' help keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo() As String = _
                {"a-prodZV_ekst_int", "a-intreal_mes", "a-zv_perfinizv", "a-zv_zalpomes", "a-zv_proizpomes", "a-zv_opstitros", "a-zv_realizacija", "h-F8p", "h-F11", "h-F12"}

        Return MeniLevo
    End Function

End Class
