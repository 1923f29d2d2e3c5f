' Builds a parameter form for a report over documents and then calls one of two report routines in
' IzvNal with the chosen filters. sKojIzv, set through KojIzv, decides the layout when
' NacrtajEkran runs and the parameters IzvrsiPrikaz builds. "DTN" gives a date range and two
' checklists of units and accounts. Any other value gives a document number, a radio group for the
' level of detail and print options. An empty value also adds two footer text fields.
' CheckedChanged and Validated handlers keep paired controls mutually exclusive and show or hide
' the dependent ones, so the values read in IzvrsiPrikaz stay consistent.
Imports WTrgP.modPrv
Imports WTrgP.modMenu
Partial Public Class PodgPreglNalog
    Inherits PodgOpst


#Region "Deklaracija na kontroli, labeli i drugo"

    ''' <summary>
    ''' Shared by the two TugaSifra code fields so their lookup errors show on this form;
    ''' NacrtajEkran sets its container to the form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is built; DrugoLoad compares it with a fixed code to pre-check
    ''' chStrana.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private lblTipNal As Label = New Label
    Private lblImeTipNal As Label = New Label
    ''' <summary>
    ''' Each TugaSifra gets the label that shows the name looked up for the entered code, plus the
    ''' shared error provider.
    ''' </summary>
    Private WithEvents txtTipNal As TugaSifra = New TugaSifra("TipNal", 6, lblImeTipNal, GreskaProv)
    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private WithEvents txtBrNal As NumTextBox = New NumTextBox
    Private lblBrNal As Label = New Label
    Private lblPoOrgEd As Label = New Label
    Private WithEvents chPoOrgEd As OpstCheckBox = New OpstCheckBox
    Private lblPoOrgEdPrima As Label = New Label
    Private WithEvents chPoOrgEdPrima As OpstCheckBox = New OpstCheckBox
    Private lblStrana As Label = New Label
    Private WithEvents chStrana As OpstCheckBox = New OpstCheckBox
    Private WithEvents optStand As OpstRadioButton = New OpstRadioButton
    Private WithEvents optOpsiren As OpstRadioButton = New OpstRadioButton
    Private WithEvents optPoKta As OpstRadioButton = New OpstRadioButton
    Private WithEvents optSint As OpstRadioButton = New OpstRadioButton
    Private grboxKojIzv As GroupBox = New GroupBox
    Private lblDatNal As Label = New Label
    Private WithEvents txtDatNal As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblGrup As Label = New Label
    Private WithEvents chGrup As OpstCheckBox = New OpstCheckBox
    Private lblGrupPoOE As Label = New Label
    Private WithEvents chGrupPoOE As OpstCheckBox = New OpstCheckBox
    Private lblTDolu1 As Label = New Label
    Private lblTDolu2 As Label = New Label
    Private txtTDolu1 As OpstTextBox = New OpstTextBox
    Private txtTDolu2 As OpstTextBox = New OpstTextBox
    Private grboxTDolu As GroupBox = New GroupBox
    Private lblLstOE As Label = New Label
    Private WithEvents lstOrgEd As OpstChkListBox = New OpstChkListBox
    Private lblKoiKta As Label = New Label
    Private WithEvents lstKoiKta As OpstChkListBox = New OpstChkListBox
    Private lblPoDivizii As Label = New Label
    Private WithEvents chPoDivizii As OpstCheckBox = New OpstCheckBox
    ''' <summary>
    ''' Footer text defaults come from the parameters; they are only visible when sKojIzv is empty,
    ''' and DTN mode blanks them before printing.
    ''' </summary>
    Private sTekst1 As String = TekParam.ZemiStr("PreglNal_Tekst1")
    Private sTekst2 As String = TekParam.ZemiStr("PreglNal_Tekst2")
    ''' <summary>
    ''' Layout and report mode: "DTN" for the date-range variant, empty for the default with footer
    ''' texts; it is also part of ImeInterno.
    ''' </summary>
    Private sKojIzv As String
    Private pomOrgEd As String
    Private pomKta As String
    Private lblGOrgEd As Label = New Label
    Private lblGImeOrgEd As Label = New Label
    ''' <summary>
    ''' Declared without an initializer because the constructor creates it with a different
    ''' TugaSifra overload, with no error provider.
    ''' </summary>
    Private WithEvents txtGOrgEd As TugaSifra
#End Region
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)
        ' Created before InitializeComponent so the control already exists when the layout code
        ' adds it to the panel.
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        Me.InitializeComponent()
    End Sub

#Region "Pomosni rutini"
    ''' <summary>
    ''' The name varies by user and mode, e.g. user name + "DTN" + "PreglNalog", so each mode gets
    ''' its own internal name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot + sKojIzv + "PreglNalog"
    End Function
    Protected Overrides Function ImeIzvestaj() As String

    End Function

#End Region
#Region "Rutini za labelite, poleto i drugo"


    'Vo ovaa rutina se smestuvaat site polina, labeli i drugo od maskata
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-preglnalog", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

#Region "Smestuvanje na kontrolite vo pnlLev Panelot"
        NovContainer(pnlLev)
        ' DTN layout: document type, date from–to on one row, unit, two grouping checkboxes and
        ' the unit and account checklists that DrugoLoad hides until chGrupPoOE is checked.
        If sKojIzv = "DTN" Then
            NovBezGroup()
            DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
            DodPoleMe("p-datnal", 8, lblDatNal, txtDatNal)
            DodPoleMeDesnoTxt(1, 8, lblDatNal, txtDatNalDo)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleMe("prazen", 7, lblGrup, chGrup)
            DodPoleMe("prazen", 18, lblGrupPoOE, chGrupPoOE)
            DodPoleMe("p-gr_orged", 10, lblLstOE, lstOrgEd)
            NadoluTekMe(2.5)
            DodPoleMe("meni-anal", 10, lblKoiKta, lstKoiKta)
            NadoluTekMe(2.5)
            ZavrsiNovBezGroup()
        Else
            ' Non-DTN layout: type and number, the detail-level radio group, then the unit or unit
            ' group and the print option checkboxes.
            NovBezGroup()
            DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
            DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
            ZavrsiNovBezGroup()
            NovGroupRadio(grboxKojIzv, pnlLev, "prazen")
            DodPoleRadio("p-standard", optStand)
            DodPoleRadio("p-opsiren", optOpsiren)
            DodPoleRadio("sum-analiticki", optPoKta)
            DodPoleRadio("p-sint", optSint)
            ZavrsiGroupRadio(190)
            NovBezGroup()
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleMe("prazen", 18, lblPoOrgEd, chPoOrgEd)
            DodPoleMe("prazen", 18, lblPoOrgEdPrima, chPoOrgEdPrima)
            DodPoleMe("prazen", 18, lblStrana, chStrana)
            ' The division checkbox is added only for DivizSpec "D" or "T", the same test the
            ' radio handler uses to show it.
            If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
                DodPoleMe("prazen", 18, lblPoDivizii, chPoDivizii)
            End If
            ZavrsiNovBezGroup()
        End If

#End Region
#Region "Smestuvanie na kontrolite vo pnlDesen Panelot"
        NovContainer(pnlDesen)
        ' The footer text group exists only in the default mode with an empty sKojIzv.
        If sKojIzv = "" Then
            NovGroup(grboxTDolu, pnlDesen, "p-prik_tekst_dolu")
            DodPole("p-txt1", 10, lblTDolu1, txtTDolu1)
            DodPole("p-txt2", 10, lblTDolu2, txtTDolu2)
            ZavrsiGroup(400)
        End If
#End Region
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtTipNal
        ' Checking this option raises optPoKta_CheckedChanged, which shows or hides chPoDivizii
        ' according to DivizSpec.
        optOpsiren.Checked = True
        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
        chPoOrgEdPrima.Text = resTek.GetStrRob("p-po_orged_prima")
        chPoDivizii.Text = AltIm.NajdiOpcImeMaskaCist("p-podiv")
        ' For one firm chStrana starts checked but hidden; IzvrsiPrikaz ignores it unless
        ' chPoOrgEd or chPoOrgEdPrima is also checked.
        If KojaFirma = "CALNOREL" Then
            chStrana.Checked = True
        End If
        chStrana.Text = resTek.GetStrRob("p-strana")
        chStrana.Visible = False
        ' Footer texts are limited to 12 characters each.
        txtTDolu1.MaxLength = 12
        txtTDolu2.MaxLength = 12
        txtTDolu1.Text = sTekst1
        txtTDolu2.Text = sTekst2
        chGrup.Text = resTek.GetStrRob("p-grp_po")
        chGrupPoOE.Text = resTek.GetStrRob("p-po_orged")
        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("GrOrg")
        lstKoiKta.Height = 100
        lstKoiKta.Width = 200
        lstKoiKta.PopolniLista("Anal")
        ' Both checklists and their labels stay hidden until chGrupPoOE_CheckedChanged shows them.
        lblLstOE.Visible = False
        lstOrgEd.Visible = False
        lblKoiKta.Visible = False
        lstKoiKta.Visible = False
        IminjataPostavi()
    End Sub
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtTipNal.Name = "tTipNal"
        optStand.Name = "oStand"
        optOpsiren.Name = "oOpsiren"
        optPoKta.Name = "oPoKta"
        chPoOrgEd.Name = "cPoOrgEd"
        chPoOrgEdPrima.Name = "cPoOrgEdPrima"
        chStrana.Name = "cStrana"

        txtTDolu1.Name = "tTDolu1"
        txtTDolu2.Name = "tTDolu2"
        chGrup.Name = "cGrup"
        chGrupPoOE.Name = "cGrupPoOE"
        optSint.Name = "oSint"

    End Sub
    ''' <summary>
    ''' After confirmation, focus goes back to the document type so a new entry can start.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipNal
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.3)
    End Function
#End Region
#Region "Rutini vo vrska so Prikazot"
    ''' <summary>
    ''' Turns the control states into DaNe flags and a KakovReport value, then calls PreglNalog or
    ''' PreglNalogPoOrgEd. Outside DTN mode pocDatum and doDatum are never assigned and are passed
    ''' as Nothing.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim pocDatum, doDatum As String
        Dim KakovReportGo As KakovReport = KakovReport.Standarden
        Dim DaliPoDatum As DaNe = DaNe.Ne
        Dim DaliDaSePecatiFiksnaVrska As DaNe = DaNe.Ne
        Dim DaliDaSePecatiStandard As DaNe = DaNe.Ne
        Dim KojeNalozi As IzvNal.KoiNalozi = IzvNal.KoiNalozi.Site
        Dim DaliPecatiPeolaStrana As DaNe = DaNe.Ne
        Dim DaliPecatiPodGrupa As DaNe = DaNe.Ne
        Dim DaliPecatiPodGrupaZaOrgEd As DaNe = DaNe.Ne
        Dim DaliPecatiPodGrupaZaOrgEdPoDiv As DaNe = DaNe.Ne
        Dim ListaOrgEd As String = ""
        Dim ListaKonta As String = ""
        Dim PecatiPoDivizii As DaNe = DaNe.Ne
        Dim pomocnaOE As String = txtOrgEd.Text

        ' DTN mode turns on date filtering, clears the footer texts and reads the checked items of
        ' both lists as quoted strings.
        If sKojIzv = "DTN" Then
            DaliPoDatum = DaNe.Da
            pocDatum = txtDatNal.Value.ToString
            doDatum = txtDatNalDo.Value.ToString
            txtTDolu1.Text = ""
            txtTDolu2.Text = ""
            ListaOrgEd = lstOrgEd.DajCekiraniSoNavodnici
            ListaKonta = lstKoiKta.DajCekiraniSoNavodnici
        End If

        ' A single unit typed in txtOrgEd takes precedence over the checklist: the list string is
        ' dropped and its checks cleared.
        If pomocnaOE <> "" Then
            ListaOrgEd = ""
            lstOrgEd.Decekiraj()
        End If

        If ListaOrgEd <> "" Then
            pomocnaOE = ""
            txtOrgEd.Text = ""
        End If

        ' optStand leaves Standarden; for example optSint checked gives Skraten.
        If optOpsiren.Checked = True Then
            KakovReportGo = KakovReport.Detalen
        ElseIf optPoKta.Checked = True Then
            KakovReportGo = KakovReport.PoUplati
        ElseIf optSint.Checked = True Then
            KakovReportGo = KakovReport.Skraten
        End If


        If chPoOrgEd.Checked = True Then
            DaliDaSePecatiFiksnaVrska = DaNe.Da
        End If

        If chPoOrgEdPrima.Checked = True Then
            DaliDaSePecatiStandard = DaNe.Da
        End If

        ' The page flag is set only with one of the two per-unit options, matching the handlers
        ' that hide and clear chStrana otherwise.
        If chStrana.Checked = True AndAlso (chPoOrgEd.Checked OrElse chPoOrgEdPrima.Checked) Then
            DaliPecatiPeolaStrana = DaNe.Da
        End If

        If chGrup.Checked = True Then
            DaliPecatiPodGrupa = DaNe.Da
        End If

        If chGrupPoOE.Checked = True Then
            DaliPecatiPodGrupaZaOrgEd = DaNe.Da
        End If
        If chPoDivizii.Checked = True Then
            PecatiPoDivizii = DaNe.Da
        End If
        ' Without per-unit grouping the general routine gets the number, the flags and the unit
        ' group code; with it, the per-unit routine gets the unit, dates and both quoted lists
        ' instead.
        If Not chGrupPoOE.Checked Then

            IzvNal.PreglNalog(KadeIzv, txtTipNal.Text.Trim, txtBrNal.Text.Trim, 1, KakovReportGo, _
            txtOrgEd.Text, DaliDaSePecatiFiksnaVrska, DaliDaSePecatiStandard, DaliPecatiPeolaStrana, _
            DaliPoDatum, pocDatum, doDatum, _
            txtTDolu1.Text.Trim, txtTDolu2.Text.Trim, DaliPecatiPodGrupa, PecatiPoDivizii, txtGOrgEd.Text)
        Else
            ' Type and number are passed untrimmed here, unlike the call above.
            IzvNal.PreglNalogPoOrgEd(KadeIzv, txtTipNal.Text, txtBrNal.Text, pomocnaOE, pocDatum, doDatum, txtTDolu1.Text.Trim, txtTDolu2.Text.Trim, ListaOrgEd, ListaKonta)
        End If
    End Sub

    ''' <summary>
    ''' Checking one per-unit box unchecks the other, which raises that box's handler. chStrana is
    ''' shown while either box is checked and is unchecked and hidden when neither is.
    ''' </summary>
    Private Sub chPoOrgEd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoOrgEd.CheckedChanged
        If chPoOrgEd.Checked = True Then
            chPoOrgEdPrima.Checked = False
        End If
        If chPoOrgEd.Checked = True OrElse chPoOrgEdPrima.Checked = True Then
            chStrana.Visible = True
        Else
            chStrana.Checked = False
            chStrana.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of chPoOrgEd_CheckedChanged with the roles of the two boxes swapped.
    ''' </summary>
    Private Sub chPoOrgEdPrima_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoOrgEdPrima.CheckedChanged
        If chPoOrgEdPrima.Checked = True Then
            chPoOrgEd.Checked = False
        End If
        If chPoOrgEd.Checked = True OrElse chPoOrgEdPrima.Checked = True Then
            chStrana.Visible = True
        Else
            chStrana.Checked = False
            chStrana.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' chGrup and chGrupPoOE cannot both be checked.
    ''' </summary>
    Private Sub chGrup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chGrup.CheckedChanged
        If chGrup.Checked = True Then
            chGrupPoOE.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Unchecking also clears both checklists, so selections hidden from view are not sent as lists
    ''' by IzvrsiPrikaz.
    ''' </summary>
    Private Sub chGrupPoOE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chGrupPoOE.CheckedChanged
        If chGrupPoOE.Checked = True Then
            chGrup.Checked = False
            lblLstOE.Visible = True
            lstOrgEd.Visible = True
            lblKoiKta.Visible = True
            lstKoiKta.Visible = True
        Else
            lblLstOE.Visible = False
            lstOrgEd.Visible = False
            lstOrgEd.Decekiraj()
            lblKoiKta.Visible = False
            lstKoiKta.Visible = False
            lstKoiKta.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' optStand is not handled, but selecting it unchecks another option and raises this handler
    ''' with all three false. That path unchecks and hides chPoDivizii.
    ''' </summary>
    Private Sub optPoKta_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPoKta.CheckedChanged, optOpsiren.CheckedChanged, optSint.CheckedChanged
        If optPoKta.Checked = True OrElse optOpsiren.Checked = True OrElse optSint.Checked = True Then
            If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
                chPoDivizii.Visible = True
            Else
                chPoDivizii.Checked = False
                chPoDivizii.Visible = False
            End If
        Else
            chPoDivizii.Checked = False
            chPoDivizii.Visible = False
        End If


    End Sub
    ''' <summary>
    ''' Holds the mode that NacrtajEkran, ImeInterno and IzvrsiPrikaz read from sKojIzv.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal NovaVrednost As String)
            sKojIzv = NovaVrednost
        End Set
    End Property

#End Region

    ''' <summary>
    ''' A unit and a unit group are exclusive: validating a non-blank value in one field blanks the
    ''' other.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Returns the twelve left-menu entry keys in display order, including two empty entries at
    ''' indexes 1 and 7.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Opcii(11) As String
        Opcii(0) = "a-gknal"
        Opcii(1) = ""
        Opcii(2) = "a-preglnalog"
        Opcii(3) = "a-kartanal"
        Opcii(4) = "a-kartsint"
        Opcii(5) = "a-pregl_nalozi"
        Opcii(6) = "a-brutobilans"
        Opcii(7) = ""
        Opcii(8) = "a-pregtipnal"
        Opcii(9) = "a-ktoan"
        Opcii(10) = "h-F8p"
        Opcii(11) = "h-F12"
        Return Opcii
    End Function
End Class
