' Builds a report filter form, applies defaults and access limits, and hands the chosen filters to
' IzvMater.ProdBtNtOdobrPLI. NacrtajEkran lays the fields out in two panels. DrugoLoad fills in
' default values, renames the controls, sets the privilege filters and loads the document-type
' list. IzvrsiPredPrikaz records which org units the report may cover, and IzvrsiPrikaz gathers
' the field values into the report call. Validation handlers keep paired fields exclusive: org
' unit against org group, and typed document type against checked list entries. Editing either
' date clears chSite.
Partial Public Class PodgProdBtNtOdobr
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Created and used once in PostaviPrivFilt, then kept for the life of the form.
    ''' </summary>
    Private cPrivFilt As PrivFilt

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


#Region "od Povikuvam_(ta)"


#End Region

#Region "od PodgOpst"


    Protected Overloads Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ProdBtNtOdobr"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function


    Protected Overrides Sub NacrtajEkran()
        ' The error provider is attached to this form before any fields are added.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The left panel holds org unit, org group, the date range, chSite, the document type and
        ' the type list.
        NovContainer(Me.pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes on the same row to the right of txtOd and shares the lblOd label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 9, lblch, chSite)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

        NadoluTekMe(5)

        ZavrsiNovBezGroup()

        ' The right panel holds the partner range and the seven division fields.
        NovContainer(Me.pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-kom_od", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe("p-kom_do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)

        NadoluTekMe(1)

        ' Captions for the seven division fields come from AltIm.NajdiOpcImeMaska rather than
        ' fixed resource keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd


        chSite.Text = resTek.GetStrRob("p-check")

        txtOd.Value = PrvDatumGod(Now)

        ' Precedence for the default is: a restriction from Zemi.OgraniciSamoNaOrgedIzv, which
        ' also makes both org fields read-only; then TekParam.DefOrg; then TekParam.DefGrOrg in
        ' the group field; otherwise "1".
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If

        ' Controls are renamed before PostaviPrivFilt passes the whole form to RazresiPrivil.
        IminjataPostavi()
        PostaviPrivFilt()

        ' The checkable document-type list is filled from the stored procedure sp_PodigniMatTipDok
        ' and then given a fixed size.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 190

    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtTipDok.Name = "tTipDok"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
        txtKomint.Name = "tKomint"
        txtKomintDo.Name = "tKomintDo"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
    End Sub

    ''' <summary>
    ''' After confirmation, focus goes back to the org unit field, as it does on load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' DajOrgEdPrivil turns the org unit or group text into an access array. That array is stored
    ''' in SakamIzvZaOrgEd, and the report is flagged as org-unit scoped. The function always
    ''' returns True.
    ''' </summary>
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean

        Dim lDaliImaAccOrgEd() As String

        DajOrgEdPrivil(lDaliImaAccOrgEd, txtOrgEd.Text, txtGOrgEd.Text, "", "", "", "")

        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = lDaliImaAccOrgEd
        Return True

    End Function


    Protected Overrides Sub IzvrsiPrikaz()

        Dim lMozno As Boolean = True

        Dim lDatumOd As String, lDatumDo As String, lOrgEd As String

        Dim lisTipovi As String

        ' The checked list entries are the default types. A non-empty txtTipDok replaces them
        ' further down.
        lisTipovi = lstTipDokProd.DajCekiraniPoNovo

        ' Date values are set only while chSite is unchecked. If it is checked, lDatumOd and
        ' lDatumDo stay Nothing.
        If chSite.CheckState = CheckState.Unchecked Then
            lDatumOd = Convert.ToString(txtOd.Value)
            lDatumDo = Convert.ToString(txtDo.Value)

        End If


        ' A typed org unit wins. Only when it is blank is the group loaded through BazaGrOrg and
        ' expanded with DajNizaOrgEd. If Podigni returns False, lOrgEd stays Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            lOrgEd = txtOrgEd.Text.Trim
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim cgo As New BazaGrOrg
            lMozno = cgo.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing)
            If lMozno = True Then
                lOrgEd = cgo.DajNizaOrgEd
            End If
        End If

        If txtTipDok.Text <> "" Then
            lisTipovi = txtTipDok.Text
        End If


        ' All filters are passed by position with KadeIzv. The division and partner texts are
        ' passed untrimmed.
        IzvMater.ProdBtNtOdobrPLI(KadeIzv, lisTipovi, lOrgEd, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, lDatumOd, lDatumDo, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtKomint.Text, txtKomintDo.Text)

    End Sub

#End Region

    ''' <summary>
    ''' Handles both date pickers, so changing either end of the range unchecks chSite and brings
    ''' the dates back into the report call.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

        chSite.CheckState = CheckState.Unchecked

    End Sub


    ''' <summary>
    ''' Entering a group clears the single org unit, so IzvrsiPrikaz falls through to the group
    ''' branch.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The reverse of the group handler: a typed org unit clears the group.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A typed type code unchecks every list entry.
    ''' </summary>
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        If txtTipDok.Text <> "" Then
            lstTipDokProd.Decekiraj()
        End If
    End Sub


    ''' <summary>
    ''' Checking any list entry clears the typed code, so at most one source stays filled.
    ''' </summary>
    Private Sub lstTipDokProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokProd.Validated
        If lstTipDokProd.DaliECekirano Then
            txtTipDok.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each division field gets its privilege name before RazresiPrivil applies the restrictions
    ''' for AktMoznost to this form.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' Returns twelve menu keys: nine "a-" entries (some left empty) followed by three "h-"
    ''' entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sViewInfo(11) As String

        SViewInfo(0) = ""
        SViewInfo(1) = "a-ispfakt"
        SViewInfo(2) = "a-kalk"
        SViewInfo(3) = ""
        SViewInfo(4) = "a-anal_devfakt"
        SViewInfo(5) = "a-anal_devkalk"
        SViewInfo(6) = "a-anal_naracki"
        SViewInfo(7) = ""
        SViewInfo(8) = "a-kartart"
        sViewInfo(9) = "h-F8p"
        sViewInfo(10) = "h-F11"
        sViewInfo(11) = "h-F12"

        Return SViewInfo
    End Function

End Class
