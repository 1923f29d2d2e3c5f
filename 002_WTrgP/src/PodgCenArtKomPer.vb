''' <summary>
''' A report-parameter form that runs one of three reports depending on the mode string in sKojIzv:
''' "Ist" (price history), "Opst" (general terms per customer), or any other value (article price
''' list for a period). The same mode is read when drawing the screen, when loading defaults and
''' when running the report, so its value at each of those moments decides which fields exist and
''' which report method gets called. IzvrsiPrikaz reads the entered filters, the sort choice and the
''' five extra-field checkboxes, and passes them to IzvMater.PrCenArtPer; in "Opst" mode it passes
''' only the dates and customer code to IzvMater.PrOpstiUsloviKomint. The five extra-field
''' checkboxes stay hidden until the matching text field has content.
''' </summary>
Public Class PodgCenArtKomPer

    ''' <summary>
    ''' Mode selector set through KojIzv; it is compared only against "Ist", "Opst" and "Art".
    ''' </summary>
    Dim sKojIzv As String

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Any mode other than "Ist" or "Opst", including an unset one, falls through to the period
    ''' price list title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "Ist" Then
            Return "PREGLED NA CENOVICI (istorijat)"
        ElseIf sKojIzv = "Opst" Then
            Return "PREGLED NA OP[TI USLOVI PO KOMINTENTI"
        Else
            Return "PREGLED NA CENOVNIK NA ARTIKLI ZA PERIOD"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '---------------------------LEVI-------------------------------------
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' In "Art" mode only the start date is shown, so the report gets a single date.
        If sKojIzv <> "Art" Then
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        End If
        ' "Opst" mode skips all article filters and the sort list and shows only a customer field.
        If sKojIzv <> "Opst" Then
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
            DodPoleOpisMe("m-kupuvac", 6, lblKup, txtSifKup, lblImeKup, 15)

            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        Else
            DodPoleOpisMe("m-komint", 6, lblKup, txtSifKup, lblImeKup, 15)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        ' The group of five extra article fields with their checkboxes exists only outside "Opst"
        ' mode.
        If sKojIzv <> "Opst" Then
            NovGroup(grboxPod, "prazen")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPole("prazen", 15, lblChAPod1, chAPod1)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPole("prazen", 15, lblChAPod2, chAPod2)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPole("prazen", 15, lblChAPod3, chAPod3)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPole("prazen", 15, lblChAPod4, chAPod4)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            DodPole("prazen", 15, lblChAPod5, chAPod5)
            ZavrsiGroup(390)
        End If

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd

        ' Only the history mode replaces the start date default, using PrvDatumGod(Now).
        If sKojIzv = "Ist" Then
            txtOd.Value = PrvDatumGod(Now)
        End If

        lstPodr.Height = lstPodr.Height + 5
        txtVlIz.Text = "I"
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblVI")
        chAPod1.Text = resTek.GetStrRob("p-kontra")
        chAPod2.Text = resTek.GetStrRob("p-kontra")
        chAPod3.Text = resTek.GetStrRob("p-kontra")
        chAPod4.Text = resTek.GetStrRob("p-kontra")
        chAPod5.Text = resTek.GetStrRob("p-kontra")
        ' The checkboxes start hidden; Proveri shows each one only after its text field validates
        ' with non-blank text.
        chAPod1.Visible = False
        chAPod2.Visible = False
        chAPod3.Visible = False
        chAPod4.Visible = False
        chAPod5.Visible = False


        PopolniListi()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.9)

    End Function

    ''' <summary>
    ''' Fills the sort list. The entry order matters because IzvrsiPrikaz maps the selected index
    ''' 0..3 to a sort order.
    ''' </summary>
    Private Sub PopolniListi()
        Dim arrPodr As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With arrPodr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Grupa"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), ""))
        End With
        With lstPodr
            .DataSource = arrPodr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim Potpis As Boolean = True
        Dim sDo, sOd As String
        Dim podreduvanje As PodreduvanjeArtikli
        Dim VleziIzlezi As VlezIzlez
        Dim img As DaNe = DaNe.Ne
        Dim d1 As DaNe = DaNe.Ne
        Dim d2 As DaNe = DaNe.Ne
        Dim d3 As DaNe = DaNe.Ne
        Dim d4 As DaNe = DaNe.Ne
        Dim d5 As DaNe = DaNe.Ne


        ' Defaults cover index 0 and also no selection (-1), both sorting by code.
        podreduvanje = PodreduvanjeArtikli.PoSifra
        VleziIzlezi = VlezIzlez.Izlez

        ' Only history mode asks the report to include images (img = Da).
        If Me.sKojIzv = "Ist" Then img = DaNe.Da

        sOd = txtOd.Value
        sDo = txtDo.Value

        ' Example: picking the third entry (index 2, "Grupa") gives PoGrupa.
        If Me.lstPodr.SelectedIndex = 1 Then
            podreduvanje = PodreduvanjeArtikli.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            podreduvanje = PodreduvanjeArtikli.PoGrupa
        ElseIf lstPodr.SelectedIndex = 3 Then
            podreduvanje = PodreduvanjeArtikli.PoPodgrupa
        End If

        ' Potpis is always True, so a checked box becomes Da and an unchecked or hidden one stays
        ' Ne.
        If Me.chAPod1.Checked = Potpis Then d1 = DaNe.Da
        If Me.chAPod2.Checked = Potpis Then d2 = DaNe.Da
        If Me.chAPod3.Checked = Potpis Then d3 = DaNe.Da
        If Me.chAPod4.Checked = Potpis Then d4 = DaNe.Da
        If Me.chAPod5.Checked = Potpis Then d5 = DaNe.Da


        ' Every mode except "Opst" uses the full article report with all filters; "Opst" sends
        ' only the date range and customer code.
        If sKojIzv <> "Opst" Then
            IzvMater.PrCenArtPer(KadeIzv, sOd, sDo, VleziIzlezi, Me.txtArtOd.Text, Me.txtArtDo.Text, Me.txtGr.Text, Me.txtPodg.Text, txtBrandOd.Text, txtKom.Text, Me.txtSifKup.Text, podreduvanje, img, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, d1, d2, d3, d4, d5)
        Else
            IzvMater.PrOpstiUsloviKomint(KadeIzv, sOd, sDo, txtSifKup.Text)
        End If
    End Sub
    ''' <summary>
    ''' Each extra field re-runs Proveri after validation, so its checkbox follows whether the field
    ''' has text.
    ''' </summary>
    Private Sub txtDrugo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo1.Validated
        Proveri(txtDrugo1, Me.chAPod1)
    End Sub

    Private Sub txtDrugo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo2.Validated
        Proveri(txtDrugo2, Me.chAPod2)
    End Sub

    Private Sub txtDrugo3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo3.Validated
        Proveri(txtDrugo3, Me.chAPod3)
    End Sub

    Private Sub txtDrugo4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo4.Validated
        Proveri(txtDrugo4, Me.chAPod4)
    End Sub

    Private Sub txtDrugo5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo5.Validated
        Proveri(txtDrugo5, Me.chAPod5)
    End Sub

    ''' <summary>
    ''' Non-blank text (after trimming) shows the checkbox. Blank text unchecks it before hiding it,
    ''' so a hidden box can never send Da to the report.
    ''' </summary>
    Private Function Proveri(ByVal txt As TugaSifra, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.Checked = False
            ch.Visible = False
        End If
    End Function

    ''' <summary>
    ''' Sets the mode that ImeIzvestaj, NacrtajEkran, DrugoLoad and IzvrsiPrikaz read.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get

        Set(ByVal Value As String)
            sKojIzv = Value

        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregl_cenartper", "a-cenartper_ist", "h-F8p", "h-F11", "h-F12"}
    End Function


End Class
