' Two report parameter forms collect filter values on screen and hand them to IzvMater routines
' when the report is shown. PodgAktivnosti serves two reports, and the branches in NacrtajEkran,
' DrugoLoad and IzvrsiPrikaz all read sKojIzv, so KojIzv must hold its value before those
' overrides run. In PodgAktivnosti, GrKupObj and GrArt are filled by the popup events and read
' later in IzvrsiPrikaz. PodgAKListi is a single fixed report with a date range, a list-number
' range and a client code.
Imports System.Data.SqlClient
Imports WTrgP.IzvMater
Imports WTrgP.TekProm
Imports WTrgP.TekParam
Imports WTrgP.PecFakAdo
Imports System.Windows.Forms.Control

''' <summary>
''' Serves two reports. "PreglAkt" gets the org-unit group, a date range, the all-dates and
''' per-object checkboxes and two document-type lists. Any other sKojIzv value gets only the
''' lstPrikazi checklist next to the org unit.
''' </summary>
Public Class PodgAktivnosti

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Passed to txtOrgEd; its ContainerControl is bound to the form in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    ''' <summary>
    ''' When this group field is validated with a value, its handler clears txtOrgEd.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private lblCh As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblFinTipDok As New Label
    Private lstFinTipDok As New OpstChkListBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblPrikazi As New Label
    Private lstPrikazi As New OpstChkListBox
    Private lblPrikPoObj As New Label
    Private WithEvents chPrikPoObj As New OpstCheckBox
    ''' <summary>
    ''' With the default empty value, every branch on sKojIzv takes its non-"PreglAkt" path.
    ''' </summary>
    Private sKojIzv As String = ""
    ''' <summary>
    ''' Read once when the form object is created; only "D" makes DodajPanelGrKupArt add the group
    ''' panel.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Both stay Nothing until the matching popup raises VratiPodatoci, and they are passed to
    ''' Aktivnosti in that state.
    ''' </summary>
    Private GrKupObj, GrArt As String
    Private lblGrKup As New Label
    Private WithEvents btnGrKup As New Button
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private lblGrArt As New Label
    Private WithEvents btnGrArt As New Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Private pnlGrArtKup As New Panel

    Protected Overrides Function ImeIzvestaj() As String
        Select Case sKojIzv
            Case "PreglAkt" : Return ""
            Case "KontrIzv" : Return ""
        End Select
    End Function

    ''' <summary>
    ''' The left container gets the org unit plus either the "PreglAkt" fields or lstPrikazi. The
    ''' right container is filled only for "PreglAkt", with the two document-type lists.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        Me.SetirajParamForma(TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTek(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        If sKojIzv = "PreglAkt" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)


            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            ' txtDo sits to the right of txtOd and shares lblOd, forming a from–to pair.
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblCh, chSite)
            DodPoleMe("p-prik", 15, lblPrikPoObj, chPrikPoObj)
        Else
            DodPoleMe("p-prik", 35, lblPrikazi, lstPrikazi)
        End If

        ZavrsiNovBezGroup()
        ' The group panel is added straight to Me at fixed coordinates, outside the
        ' pnlLev/pnlDesen containers.
        DodajPanelGrKupArt()

        NovContainer(pnlDesen)
        If sKojIzv = "PreglAkt" Then

            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("meni-findok", 16, lblFinTipDok, lstFinTipDok)
            NadoluTekMe(3.5)
            DodPoleMe("meni-matdok", 16, lblTipDokProd, lstTipDokProd)
            ZavrsiNovBezGroup()
        End If
        DefContainer()
    End Sub
    ''' <summary>
    ''' Only when PrikGrKup is "D", places btnGrKup at (4,5) and btnGrArt at (4,47) on a 130x90
    ''' panel. DrugoLoad later resizes both buttons to 110x40 and replaces this back colour.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then
            With btnGrKup
                .Size = New Size(35, 20)
                .Location = New Point(4, 5)
            End With
            With btnGrArt
                .Size = New Size(35, 20)
                .Location = New Point(4, 47)
            End With

            With pnlGrArtKup
                .Size = New Size(130, 90)
                .Location = New Point(210, 440)
                .Controls.AddRange(New Control() {btnGrKup, btnGrArt})
                .BackColor = Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(231, Byte), Integer))
            End With
            Me.Controls.AddRange(New Control() {pnlGrArtKup})
        End If
    End Sub

    ''' <summary>
    ''' Sets defaults after layout: focus, captions, the start date, list contents and, for
    ''' "PreglAkt" with DefSifBrand set, a locked group value.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        'Prviot control koj treba da go dobie fokusot
        Me.ActiveControl = txtOrgEd
        chSite.Top -= 10
        chSite.Text = resTek.GetStrRob("p-check")

        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' Must follow the txtOd assignment, because txtOd_ValueChanged unchecks chSite.
        chSite.CheckState = CheckState.Checked
        ' Falls back to org unit "1" when no default org is configured.
        If TekParam.DefOrg <> "" Then txtOrgEd.Text = TekParam.DefOrg Else txtOrgEd.Text = "1"

        lstFinTipDok.Height = 150 : lstFinTipDok.Width = 200
        lstFinTipDok.PopolLstOdProcedura("sp_PodigniFinTipDok", "", "-1")
        lstTipDokProd.Height = 150 : lstTipDokProd.Width = 200
        ' Each list is filled from a stored procedure, with the two strings passed as given.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        chPrikPoObj.Text = resTek.GetStrRob("p-po_obj")
        PopolniLista()
        ' PopolniLista runs first so the list has its final height before it is placed 10 px below
        ' its label.
        lstPrikazi.Top = lblPrikazi.Top + lblPrikazi.Height + 10
        lstPrikazi.Left = lblPrikazi.Left
        If sKojIzv = "PreglAkt" Then
            If TekParam.DefSifBrand <> "" Then
                ' Setting Text in code does not raise Validated, so txtOrgEd keeps its default
                ' here alongside the locked group.
                txtGOrgEd.Text = "WRG" : txtGOrgEd.Enabled = False
            End If
        End If

        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        ' These sizes apply whether or not the panel was added.
        btnGrKup.Height = 40 : btnGrKup.Width = 110

        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40 : btnGrArt.Width = 110
        pnlGrArtKup.BackColor = Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(214, Byte), Integer))
    End Sub

    ''' <summary>
    ''' Binds six entries with codes "1" to "6" to lstPrikazi. DisplayMember and ValueMember name
    ''' ArrListBox members, and the list grows 100 px taller.
    ''' </summary>
    Private Sub PopolniLista()
        Dim lstIzv As New ArrayList

        With lstIzv
            .Add(New ArrListBox(resTek.GetStrRob("p-art_bezsost"), "1"))
            .Add(New ArrListBox(resTek.GetStrRob("p-art_bezcena"), "2"))
            .Add(New ArrListBox(resTek.GetStrRob("p-art_neG"), "3"))
            .Add(New ArrListBox(resTek.GetStrRob("p-sur_nessod"), "4"))
            .Add(New ArrListBox(resTek.GetStrRob("p-art_TiliG"), "5"))
            .Add(New ArrListBox(resTek.GetStrRob("p-art_nesmeeG"), "6"))
        End With
        With lstPrikazi
            .DataSource = lstIzv
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            .Height += 100
        End With
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Gathers every filter and calls the report for the current sKojIzv. For example, with chSite
    ''' unchecked and dates 1 Jan to 31 Mar, DatoDo becomes the last second of 31 Mar.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatoDo, DatoOd, TipFinDok, TipMatDok, sPrikazi As String
        Dim sPoObj As DaNe
        TipFinDok = lstFinTipDok.DajCekiraniPoNovo
        TipMatDok = lstTipDokProd.DajCekiraniPoNovo
        sPoObj = DaNe.Ne
        ' With chSite checked, DatoOd and DatoDo stay unassigned and reach Aktivnosti as Nothing.
        If Not chSite.Checked Then
            DatoOd = Convert.ToString(txtOd.Value)
            DatoDo = Convert.ToString(DatVre.PoslednaSekundaVoDatumot(txtDo.Value))
        End If

        ' Checked codes are joined with no separator; checking entries 1, 3 and 5 gives "135".
        sPrikazi = DajCekirani(lstPrikazi)
        If chPrikPoObj.Checked = True Then sPoObj = DaNe.Da
        If sKojIzv = "PreglAkt" Then
            IzvMater.Aktivnosti(KadeIzv, txtOrgEd.Text, _
                               txtGOrgEd.Text, DatoOd, DatoDo, _
                               TipFinDok, TipMatDok, sPoObj, GrKupObj, GrArt)
        Else
            ' This report uses only the org unit and the joined codes.
            IzvMater.KafArtAnomalii(KadeIzv, txtOrgEd.Text, sPrikazi)
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
    ''' <summary>
    ''' Picking either date unchecks the all-dates box so the chosen range is used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub
    ''' <summary>
    ''' Selects each checked item so SelectedValue yields its code, then appends codes in index
    ''' order. Those items stay selected afterwards. Returns "" when nothing is checked.
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Dim i As Integer : Dim Str As String = ""
        Dim daNe1 As Boolean = True
        For i = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(i) = daNe1 Then
                lst.SetSelected(i, True)
                Str &= Convert.ToString(lst.SelectedValue)
            End If
        Next
        Return Str
    End Function
    ''' <summary>
    ''' Hides both document-type lists while per-object display is checked; IzvrsiPrikaz still reads
    ''' their checked values either way.
    ''' </summary>
    Private Sub chPrikPoObj_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikPoObj.CheckedChanged
        Dim daNe As Boolean = True
        If chPrikPoObj.Checked = daNe Then
            lblFinTipDok.Visible = False : lstFinTipDok.Visible = False
            lblTipDokProd.Visible = False : lstTipDokProd.Visible = False
        Else
            lblFinTipDok.Visible = True : lstFinTipDok.Visible = True
            lblTipDokProd.Visible = True : lstTipDokProd.Visible = True
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", _
                                        "a-pregorg", _
                                        "a-pregart", _
                                        "a-tekzal", _
                                        "a-pregtipdok", _
                                        "a-analmatdok", _
                                        "a-ispfakt", _
                                        "a-kalk"}
    End Function

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub
    ''' <summary>
    ''' Ignores the event argument and reads the popup's GrKup property instead.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub
    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        GrArt = wPopUpArt.GrArt
    End Sub
End Class

''' <summary>
''' A single report form whose ImeIzvestaj returns a fixed title; it passes a date range, a
''' list-number range and a client code to IzvMater.AnalKListi.
''' </summary>
Public Class PodgAKListi

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private GreskaProv As New ErrorProvider

    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblBrKL As New Label
    Private WithEvents txtBrKL As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrKLDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Protected Overrides Function ImeIzvestaj() As String
        Return "ANALITIKA NA KAMATNI LISTI"

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        Me.SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("m-datkli", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("m-brlista", 6, lblBrKL, txtBrKL)
        DodPoleMeDesnoTxt(1, 6, lblBrKL, txtBrKLDo)
        DodPoleOpisMe("m-komint", 6, lblKom, txtKom, lblImeKom, 10)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' Only the start date is preset; txtDo keeps the control's own initial value.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        'Prviot control koj treba da go dobie fokusot
        Me.ActiveControl = txtOd
        txtOd.Value = DatVre.PrvDatumGod(Now)

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 625  'Visina tocno na Potvrdi
    End Function

    ''' <summary>
    ''' Dates go through ToString with no end-of-day adjustment, unlike PodgAktivnosti. The number
    ''' range is passed as the raw box text.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim DatoDo, DatoOd As String

        DatoOd = txtOd.Value.ToString
        DatoDo = txtDo.Value.ToString

        IzvMater.AnalKListi(KadeIzv, DatoOd, DatoDo, txtKom.Text, txtBrKL.Text, txtBrKLDo.Text)

    End Sub
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"a-kstapki", "a-klistad", "a-klpokart", "a-pecklisti", _
                                 "a-anal_kamlisti"}
    End Function
End Class
