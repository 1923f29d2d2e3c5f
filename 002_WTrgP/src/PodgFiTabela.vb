' Builds the parameter screen for a report driven by a table definition code (txtFiTabela), in a
' mode chosen by KojIzv. In "DEF" mode only the code is asked for, and PreglFiTab is called. Other
' modes add date ranges, org unit and group filters and layout options, and pass them to
' IzvFin.PrFiTabela, or to FinIzvDriv when TekParam.FinIzvSys is set. NacrtajEkran reads sKojIzv,
' the firm code and FinIzvSys to decide which controls exist, and DrugoLoad then sets defaults and
' visibility. The Validated and CheckedChanged handlers keep competing filters from being filled
' in together.
Imports WTrgP.DatVre, ADODB
Imports WTrgP.AltIm


Public Class PodgFiTabela
    Inherits PodgOpst

#Region " Kontroli "
    ''' <summary>
    ''' Passed to several TugaSifra fields and bound to this form in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' Checklist of unit groups on the second tab in "P" mode, filled from "GrOrg" in DrugoLoad. It
    ''' is shown only while optPoGOrgEd is checked, and its checked items become GrOEd.
    ''' </summary>
    Private WithEvents lstGOrgEd As OpstChkListBox

    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Checklist of org units shown only while optPoOrgEd is checked; its checked items are saved
    ''' as the COSTMO group before the report runs.
    ''' </summary>
    Private WithEvents lstOrgEd As OpstChkListBox

    Private WithEvents txtGOrgEd As TugaSifra

    ''' <summary>
    ''' Second tab, created only in "P" mode outside FinIzvSys, holding lstGOrgEd.
    ''' </summary>
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' txtOd and txtDo must fall in the same year, and in the same month for optPoPrethTekMes, or
    ''' IzvrsiPrikaz stops with a message.
    ''' </summary>
    Private WithEvents txtOd As DatumTextBox, txtDo As DatumTextBox, txtOrgEd As TugaSifra
    Private WithEvents txtGrupa As TugaSifra

    Private WithEvents optPoOrgEd As OpstRadioButton, optStand As OpstRadioButton

    Private WithEvents txtDivizija As TugaSifra, txtFiTabela As TugaSifra, txtKto As TugaSifra
    ''' <summary>
    ''' Second period, laid out for one firm code only and shown only while optDvaPer is checked.
    ''' </summary>
    Private WithEvents txtOd2 As DatumTextBox, txtDo2 As DatumTextBox
    Private WithEvents chkSiteArt As OpstCheckBox

    Private WithEvents chMinat As OpstCheckBox, chKumul As OpstCheckBox
    Private WithEvents txtPodOblast As TugaSifra

    Private WithEvents optKonta As OpstRadioButton
    Private WithEvents chkSiteOrg As OpstCheckBox
    Private WithEvents optPoMes As OpstRadioButton
    Private WithEvents optPoPer As OpstRadioButton
    Private WithEvents optPodOblast As OpstRadioButton
    Private WithEvents optPoPrethTekMes As OpstRadioButton
    Private WithEvents optPoGOrgEd As OpstRadioButton
    Private WithEvents optDvaPer As OpstRadioButton
    Private WithEvents optGrupa As OpstRadioButton
    Private WithEvents txtOblast As TugaSifra
    Private WithEvents optArtIzvor As OpstRadioButton
    Private WithEvents txtKtoFilter As TugaSifra
    Private WithEvents optGrOrg As OpstRadioButton
    Private WithEvents optOrgIzvor As OpstRadioButton
    Private WithEvents optOrg As OpstRadioButton
#End Region


    ''' <summary>
    ''' KojaFirma is the trimmed firm code that switches several layout branches and defaults;
    ''' DaliDivizii equal to "D" enables the division field.
    ''' </summary>
    Private KojaFirma As String, DaliDivizii As String


    '---lblizmeni
    Private lblOrgEd As Label, lblImeOrgEd As Label, lblGOrgEd As Label, lblGImeOrgEd As Label
    Private lblKto As Label, lblImeKto As Label, lblFiTabela As Label, lblImeFiTabela As Label
    Private lblOd As Label, lblDo As Label, lblOd2 As Label, lblDo2 As Label
    Private lblSiteOrg As Label
    Private lblSiteArt As Label
    Private lblgLstOE As Label
    Private lblDivizija As Label, lblImeDivizija As Label
    Private lblLstOE As Label
    Private grboxMesPer As GroupBox, grboxOpt As GroupBox, grboxMinKum As GroupBox
    '---
    Private lblOblast As Label, lblImeOblast As Label
    Private lblPodOblast As Label, lblImePodOblast As Label
    Private lblGrupa As Label, lblImeGrupa As Label
    Private lblKtoFilter As Label, lblImeKtoFilter As Label
    Private grboxOrg As GroupBox, grboxOstanato As GroupBox, grboxGrpFin As GroupBox

#Region " Koi izvestai treba da se pecatat "
    ''' <summary>
    ''' Mode code compared against "DEF", "PER" and "P"; any other value gets the last report title
    ''' and none of the mode-specific layout.
    ''' </summary>
    Private sKojIzv As String

    '---
    Public Property KojIzv() As String
      Get
        Return sKojIzv
      End Get
      Set(ByVal Value As String)
        sKojIzv = Value
      End Set
    End Property
#End Region

    '------------------Konstruktor, moze da se prenesi i odredenata tabela------------------
    Public Sub New(ByVal AktMoznost As String)
      ' TekParam.FinIzvSys is passed to the base as well as steering the layout and the report
      ' call.
      MyBase.New("", AktMoznost, TekParam.FinIzvSys)


      KojaFirma = TekParam.KojaFirma.Trim
      DaliDivizii = TekParam.ZemiStr("DaliDivizii")

      '---Izgled na Ekran na Podg
      lblOrgEd = New Label()
      lblImeOrgEd = New Label()
      ' Each TugaSifra gets a lookup name, a width and the label that shows the name found for the
      ' entered code.
      txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd)
      lblGOrgEd = New Label()
      lblGImeOrgEd = New Label()
      txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
      lblKto = New Label()
      lblImeKto = New Label()
      txtKto = New TugaSifra("Anal", 10, lblImeKto, True)
      lblFiTabela = New Label()
      lblImeFiTabela = New Label()
      txtFiTabela = New TugaSifra("FiTabela", 6, lblImeFiTabela)
      lblOd = New Label()
      lblDo = New Label()

      txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
      txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
      lblOd2 = New Label()
      lblDo2 = New Label()

      txtOd2 = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
      txtDo2 = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

      '----
      chMinat = New OpstCheckBox
      chKumul = New OpstCheckBox
      grboxMinKum = New GroupBox

      grboxOrg = New GroupBox
      lblSiteOrg = New Label
      chkSiteOrg = New OpstCheckBox
      lblSiteArt = New Label
      chkSiteArt = New OpstCheckBox
      optPoMes = New OpstRadioButton
      optPoPer = New OpstRadioButton
      optPoPrethTekMes = New OpstRadioButton
      grboxMesPer = New GroupBox
      optStand = New OpstRadioButton
      optPoOrgEd = New OpstRadioButton()
      optPoGOrgEd = New OpstRadioButton()
      optDvaPer = New OpstRadioButton()
      grboxOpt = New GroupBox()
      lblgLstOE = New Label
      lstGOrgEd = New OpstChkListBox
      lblDivizija = New Label
      lblImeDivizija = New Label
      ' Division, Oblast, PodOblast and Grupa fields also receive GreskaProv, so their lookup
      ' errors can be flagged on this form.
      txtDivizija = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
      lblLstOE = New Label
      lstOrgEd = New OpstChkListBox

      '----
      lblOblast = New Label
      lblImeOblast = New Label
      txtOblast = New TugaSifra("Oblast", 10, lblImeOblast, True, GreskaProv, True)
      lblPodOblast = New Label
      lblImePodOblast = New Label
      txtPodOblast = New TugaSifra("PodOblast", 10, lblImePodOblast, True, GreskaProv, True)
      lblGrupa = New Label
      lblImeGrupa = New Label
      txtGrupa = New TugaSifra("Grupi", 3, lblImeGrupa, GreskaProv, True)
      grboxOstanato = New GroupBox
      lblKtoFilter = New Label
      lblImeKtoFilter = New Label
      txtKtoFilter = New TugaSifra("Anal", 10, lblImeKtoFilter, True)

      grboxGrpFin = New GroupBox
      optOrgIzvor = New OpstRadioButton
      optOrg = New OpstRadioButton
      optGrOrg = New OpstRadioButton
      optArtIzvor = New OpstRadioButton
      optGrupa = New OpstRadioButton
      optPodOblast = New OpstRadioButton
      optKonta = New OpstRadioButton

      InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
      ' User name, mode and a fixed suffix are concatenated, so one user gets a different name for
      ' each mode.
      Return modPrv.ImeNaUserot & Me.sKojIzv & "FiTabela"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
      ' The title is chosen by mode; "P" and any unknown mode share the final branch.
      If Me.sKojIzv = "DEF" Then
        Return "PREGLED NA DEFINICIJA NA KORISNI^KITE IZVE[TAI"
      ElseIf Me.sKojIzv = "PER" Then
        Return "PREGLED NA DEFINIRANI KORISNI^KI IZVE[TAI PO PERIOD"
      Else
        Return "PREGLED NA DEFINIRANI KORISNI^KI IZVE[TAI"
      End If
    End Function

    '----------------------Izgledot na Ekranot---------------------------
    Protected Overrides Sub NacrtajEkran()
      Me.GreskaProv.ContainerControl = Me
      Me.OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

      SetirajParamForma(TekProm.TipoviMaski.Gusta)
      '-----
      NovContainer(Me.pnlLev)

      ' The tab area on the left panel gets a fixed height of 380.
      NovTabCelAnchorGore(Me.MojTabCel, 380)
      NovTabEden("prazen", Me.MojTabPrv, Me.MojTabCel)
      NovContainer(Me.MojTabPrv)

      NovBezGroup()
      NadoluTekMe(0.01)
      DodPoleOpisMe("p-koj_izv", 6, Me.lblFiTabela, Me.txtFiTabela, Me.lblImeFiTabela, 10)

      ' In "DEF" mode nothing past the table code field is drawn, matching IzvrsiPrikaz, which
      ' then uses only txtFiTabela.
      If Me.sKojIzv <> "DEF" Then

        ' Outside FinIzvSys the unit and group fields sit in the top block; with FinIzvSys they
        ' are added after the block closes.
        If Not TekParam.FinIzvSys Then
          DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
          DodPoleOpisMe("p-gr_orged", 6, Me.lblGOrgEd, Me.txtGOrgEd, Me.lblGImeOrgEd, 10)
        End If

        DodPoleMe("m-datdok", 8, Me.lblOd, Me.txtOd)
        DodPoleMeDesnoTxt(1, 8, Me.lblOd, Me.txtDo)

        ' The second date pair is added for one firm code only; DrugoLoad hides it until optDvaPer
        ' is checked.
        If KojaFirma = "ELLEBEX" Then
          DodPoleMe("m-datdok", 8, Me.lblOd2, Me.txtOd2)
          DodPoleMeDesnoTxt(1, 8, Me.lblOd2, Me.txtDo2)
        End If
        If Not TekParam.FinIzvSys Then
          DodPoleOpisMe("p-kluc_rasp", 8, Me.lblKto, Me.txtKto, Me.lblImeKto, 10)
        End If

        ' The division field appears only in "P" mode, and only when DaliDivizii is "D" or
        ' DivizSpec is "D" or "T".
        If Me.sKojIzv = "P" Then
          If DaliDivizii = "D" OrElse TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, Me.lblDivizija, Me.txtDivizija, Me.lblImeDivizija, 20)
          End If
        End If

        ZavrsiNovBezGroup()

        If TekParam.FinIzvSys Then
          DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
          DodPoleOpisMe("p-gr_orged", 6, Me.lblGOrgEd, Me.txtGOrgEd, Me.lblGImeOrgEd, 10)
        ElseIf Me.sKojIzv = "PER" Then
          ' "PER" mode offers monthly or period output. The previous/current month option is left
          ' out for one firm code, and the two-period option is added for another.
          NovGroupRadio(Me.grboxMesPer, Me.MojTabPrv, "p-prik")
          DodPoleRadio("p-po_meseci", Me.optPoMes)
          DodPoleRadio("p-za_period", Me.optPoPer)

          If KojaFirma <> "TX" Then
            DodPoleRadio("p-zaprethtek_mes", Me.optPoPrethTekMes)
          End If

          If KojaFirma = "ELLEBEX" Then
            DodPoleRadio("p-spor2per", Me.optDvaPer)
          End If

          ZavrsiGroupRadio(190)

          ' This box group is shown only while optPoPer is checked, through
          ' optPoPer_CheckedChanged.
          NovGroupCheckBox(Me.grboxMinKum, Me.MojTabPrv, "prazen")
          DodPoleCheckBox("p-i_minat", Me.chMinat)
          DodPoleCheckBox("p-i_kumul", Me.chKumul)
          ZavrsiGroupCheckBox(190)
        ElseIf Me.sKojIzv = "P" Then
          ' In "P" mode optStand is the default set in DrugoLoad; choosing optPoGOrgEd or
          ' optPoOrgEd reveals the matching list.
          NovGroupRadio(Me.grboxOpt, Me.MojTabPrv, "p-prik_po")
          DodPoleRadio("p-po_meseci", Me.optStand)
          DodPoleRadio("p-po_orged", Me.optPoOrgEd)
          DodPoleRadio("p-po_grorged", Me.optPoGOrgEd)
          ZavrsiGroupRadio(190)

          NovTabEden("p-gr_orged", Me.MojTabVtor, Me.MojTabCel)
          NovContainer(Me.MojTabVtor)
          NovBezGroup()
          DodPoleMe("p-gr_orged", 18, Me.lblgLstOE, Me.lstGOrgEd)
          ZavrsiNovBezGroup()

        End If

      End If

      NovContainer(Me.pnlDesen)

      If Me.sKojIzv = "P" Then
        If TekParam.FinIzvSys Then
          NovGroup(Me.grboxOrg, "p-po_orged")
          DodPole("m-za_site", 10, Me.lblSiteOrg, Me.chkSiteOrg)

          ' Checking this raises chkSiteOrg_CheckedChanged, which clears chkSiteArt, so the form
          ' starts with the org "all" box on.
          Me.chkSiteOrg.Checked = True

          DodPoleOpis("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
          DodPoleOpis("p-gr_orged", 6, Me.lblGOrgEd, Me.txtGOrgEd, Me.lblGImeOrgEd, 10)
          ZavrsiGroup(390)
        Else
          DodPoleMe("p-OE", 10, Me.lblLstOE, Me.lstOrgEd)
        End If

        If TekParam.FinIzvSys Then 'grupa, podoblast
          NovGroup(Me.grboxOstanato, "p-po_art")
          DodPole("m-za_site", 10, Me.lblSiteArt, Me.chkSiteArt)
          DodPoleOpis(AltIm.NajdiOpcImeMaska("p-podoblast"), 6, Me.lblPodOblast, Me.txtPodOblast, Me.lblImePodOblast, 10)
          DodPoleOpis(AltIm.NajdiOpcImeMaska("Grupa"), 6, Me.lblGrupa, Me.txtGrupa, Me.lblImeGrupa, 10)
          ZavrsiGroup(390)

          ' The groups are stacked by hand: each is placed below the previous one's bottom edge,
          ' with gaps of 40, 10 and 30.
          Me.grboxOstanato.Top = Me.grboxOrg.Top + Me.grboxOrg.Height + 40
          NovBezGroup()
          DodPoleOpisMe("p-filt_konto", 8, Me.lblKtoFilter, Me.txtKtoFilter, Me.lblImeKtoFilter, 10)

          Me.lblKtoFilter.Top = Me.grboxOstanato.Top + Me.grboxOstanato.Height + 10
          Me.txtKtoFilter.Top = Me.lblKtoFilter.Top
          Me.lblImeKtoFilter.Top = Me.lblKtoFilter.Top
          ZavrsiNovBezGroup()

          'grupiraj
          NovGroupRadio(Me.grboxGrpFin, pnlDesen, "p-grp_po")
          ' The radio column is widened by 120 for this group only, before its options are added.
          KonfSirinaTockiRadio = KonfSirinaTockiRadio + 120

          DodPoleRadio("izvor_trosok_org", Me.optOrgIzvor)
          ' The default choice; when none of the other six options is checked, FinIzvSysDriv sends
          ' "ORGTROS".
          Me.optOrgIzvor.Checked = True
          DodPoleRadio("p-OE", Me.optOrg)
          DodPoleRadio("p-gr_orged", Me.optGrOrg)
          NadoluTek(0.5)

          DodPoleRadio("izvor_trosok_art", Me.optArtIzvor)
          DodPoleRadio(AltIm.NajdiOpcImeMaska("Grupa"), Me.optGrupa)
          DodPoleRadio(AltIm.NajdiOpcImeMaska("p-podoblast"), Me.optPodOblast)
          NadoluTek(0.5)
          DodPoleRadio("m-kto_anal", Me.optKonta)

          ZavrsiGroupRadio(390)
          Me.grboxGrpFin.Top = Me.grboxOstanato.Top + Me.grboxOstanato.Height + 30
        End If

      End If
      DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
      Me.ActiveControl = Me.txtFiTabela

      ' txtOd gets PrvDatumGod(Now) for every firm except one, which keeps the control's own
      ' initial value.
      If Me.KojaFirma <> "CALNOREL" Then
        Me.txtOd.Value = PrvDatumGod(Now)
      End If

      ' Checking optPoPer raises its handler, which shows grboxMinKum and checks both boxes; the
      ' next two lines set the same defaults.
      Me.optPoPer.Checked = True
      chMinat.Checked = True
      chKumul.Checked = True

      Me.lblImeFiTabela.Font = New Font(TekProm.fontTekNum, 9)
      Me.lstGOrgEd.PopolniLista("GrOrg")
      Me.lstGOrgEd.Height = 120

      Me.optStand.Checked = True

      ' The group list stays hidden until optPoGOrgEd is chosen, even in "P" mode.
      Me.lblgLstOE.Visible = False
      Me.lstGOrgEd.Visible = False

      ' txtOd2 is filled while hidden, so DoIDPer carries a value even when optDvaPer is never
      ' used.
      Me.txtOd2.Visible = False
      Me.txtDo2.Visible = False
      Me.lblOd2.Visible = False
      Me.txtOd2.Value = PrvDatumGod(Now)
      IminjataPostavi()


      Me.lstOrgEd.Height = 100
      Me.lstOrgEd.Width = 200
      Me.lstOrgEd.PopolniLista("OrgEd")
      Me.lstOrgEd.Visible = False
      Me.lblLstOE.Visible = False
      ' With FinIzvSys only screen output is possible: btnEkran is forced on and the other output
      ' buttons are hidden.
      If TekParam.FinIzvSys Then
        Me.btnEkran.Checked = True
        Me.btnPreview.Visible = False
        Me.btnPrint.Visible = False
        Me.btnXLS.Visible = False
      End If
    End Sub
    ''' <summary>
    ''' Gives fixed Name strings to the thirteen controls listed here; other controls keep the names
    ''' they already have.
    ''' </summary>
    Private Sub IminjataPostavi()
      Me.txtOrgEd.Name = "tOrgEd"
      Me.txtGOrgEd.Name = "tGOrgEd"
      Me.txtKto.Name = "tKto"
      Me.txtFiTabela.Name = "tFiTabela"
      Me.optPoMes.Name = "oPoMes"
      Me.optPoPer.Name = "oPoPer"
      Me.optPoPrethTekMes.Name = "oPoPrethTekMes"
      Me.chMinat.Name = "cMinat"
      Me.chKumul.Name = "cKumul"
      Me.optStand.Name = "oStand"
      Me.optPoOrgEd.Name = "oPoOrgEd"
      Me.optPoGOrgEd.Name = "oPoGOrgEd"
      Me.lstGOrgEd.Name = "lcGOrgEd"

      '---
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
      ' Form height comes from ZgolemenaVisina with factor 2.9.
      Return ZgolemenaVisina(2.9)
    End Function

    '---------------------Naopaga na stanje po nacrtuvanje na potvrda----------------------------
    Protected Overrides Sub NaknPoPotv()
      ' After confirmation, focus returns to the table code field.
      Me.ActiveControl = Me.txtFiTabela
    End Sub

    '---------------------------------------Prikaz---------------------------------------
    Protected Overrides Sub IzvrsiPrikaz()
      Dim Zabelski As String
      Dim PrevzemiGrORg As BazaGrOrg
      Dim KoiRed_S As Greski

      ' Dispatch order: in a non-"DEF" mode with FinIzvSys, control leaves through FinIzvSysDriv
      ' and skips all checks below. In other non-"DEF" modes the checks run and PrFiTabela is
      ' called, while "DEF" goes straight to PreglFiTab.
      If sKojIzv <> "DEF" Then
        If TekParam.FinIzvSys Then
          FinIzvSysDriv()
          Exit Sub
        End If

      Dim IDPer As String, IMPer As String
      Dim DoIDPer As String, DoIMPer As String
      Dim vidPer As String, poeniPer As DaNe, kumuliNa As DaNe, SoKol1 As DaNe, Linija As DaNe
      Dim GrOEd As String, CekiraniGOrgEd As String
      Dim ArrOE() As String
      Dim dDo As String
      Dim god2 As Integer
      Dim god1 As Integer

      IDPer = ""
      IMPer = ""
      Zabelski = ""

      ' The years are compared after the table code check. For example, a range from December of
      ' one year to January of the next gives a difference of 1 and is rejected.
      god1 = DatePart(DateInterval.Year, Me.txtOd.Value)
      god2 = DatePart(DateInterval.Year, Me.txtDo.Value)

      ' Defaults before the options are read: poeniPer and kumuliNa are Da unless their boxes are
      ' unchecked, SoKol1 is Ne unless optPoMes is checked, and vidPer is "X" unless a grouping
      ' option is chosen.
      poeniPer = DaNe.Da
      kumuliNa = DaNe.Da
      SoKol1 = DaNe.Ne
      ' dDo is the end date moved back one year and formatted day/month/year; DateAdd turns 29
      ' February into 28 February.
      dDo = Format(DateAdd(DateInterval.Year, -1, Me.txtDo.Value), "dd/MM/yyyy")
      vidPer = "X"
      CekiraniGOrgEd = Me.lstGOrgEd.DajCekiraniPoNovo
      GrOEd = Me.txtGOrgEd.Text
      Linija = DaNe.Ne

      DoIDPer = ""
      DoIMPer = ""

      ' Read in every mode; a non-empty result drives both the COSTMO save and the delete after
      ' the report.
      ArrOE = Me.lstOrgEd.DajListaCekirani()


      PrevzemiGrORg = New BazaGrOrg

      If Me.txtFiTabela.Text = "" Then
        Msg.Por("VnKojIzv")
        Exit Sub
      End If

      If god2 - god1 <> 0 Then
        Msg.Por("IstaGodina")
        Exit Sub
      End If

      Dim FiTab As New BazaFiTab

      ' When the definition loads, its two names are joined by CR LF as the header text; if it
      ' does not load, Zabelski stays empty and the report still runs.
      If FiTab.Podigni(Me.txtFiTabela.Text, PodigniOpcii.Postoecki, KoiRed_S) Then
        Zabelski = FiTab.Ime & Chr(13) & Chr(10) & FiTab.Ime2
      End If

      ' Convert.ToString formats the dates using the current culture.
      IDPer = System.Convert.ToString(Me.txtOd.Value)
      IMPer = System.Convert.ToString(Me.txtDo.Value)
      DoIDPer = System.Convert.ToString(Me.txtOd2.Value)
      DoIMPer = System.Convert.ToString(Me.txtDo2.Value)
      If Me.chMinat.Checked = False Then poeniPer = DaNe.Ne
      If Me.chKumul.Checked = False Then kumuliNa = DaNe.Ne


      If Me.optPoMes.Checked = True Then SoKol1 = DaNe.Da


      If Me.optPoPrethTekMes.Checked = True Then
        Linija = DaNe.Da

        ' DateDiff in months counts month boundaries crossed. Two days in the same month give 0
        ' and pass, while the last day of a month and the first of the next give 1 and are
        ' rejected.
        Dim Razlika As Long = DateDiff(DateInterval.Month, Me.txtOd.Value, Me.txtDo.Value)

        If Razlika <> 0 Then
          Msg.Por("IstMesec")
          Exit Sub
        End If
      End If

      ' vidPer codes: "O" for checked units, "G" for checked unit groups, "S" for two periods,
      ' otherwise "X".
      If Me.optPoOrgEd.Checked = True Then
        vidPer = "O"
        ' With at least one unit checked, the units are saved as a unit group under the fixed
        ' code COSTMO. Only when that save succeeds is GrOEd switched to COSTMO. If a
        ' group with that code already exists, it is deleted and saved again.
        If ArrOE.Length > 0 Then
          With PrevzemiGrORg
            .Odnovo()
            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            .Sif_GrOrg = "COSTMO"
            .ImeGrOrg = "Cost.Model"
            .OrgEdinici = ArrOE
            If .Podigni(True, PodigniOpcii.Postoecki, KoiRed_S) Then
              .Brisi(KoiRed_S)
              If .Zacuvaj(KoiRed_S) = True Then GrOEd = "COSTMO"
            Else
              If .Zacuvaj(KoiRed_S) = True Then
                GrOEd = "COSTMO"
              Else
                MsgBox(KoiRed_S)
              End If
            End If
          End With
        End If
      ElseIf Me.optPoGOrgEd.Checked = True Then
        vidPer = "G"
        ' Spaces are removed and a comma is appended, so "A, B" becomes "A,B,". The empty check
        ' comes after this, and on empty input the built value is discarded by the exit.
        GrOEd = Replace(CekiraniGOrgEd, " ", "", 1, -1, CompareMethod.Binary) & ","

        If CekiraniGOrgEd = "" Then
          Msg.Por("VnOrgEd")
          Exit Sub
        End If
      ElseIf Me.optDvaPer.Checked = True Then
        vidPer = "S"
      End If

      ' txtDivizija is passed even when it was never laid out; DoIDPer and DoIMPer are passed in
      ' every mode.
      IzvFin.PrFiTabela(Me.KadeIzv, Me.txtOrgEd.Text, GrOEd, IDPer, IMPer, Me.txtKto.Text, Me.txtFiTabela.Text, _
                        Zabelski, vidPer, poeniPer, kumuliNa, SoKol1, Me.sKojIzv, dDo, Linija, Me.txtDivizija.Text, DoIDPer, DoIMPer)

      ' Whenever any unit was checked, the COSTMO group is deleted after the report. The object is
      ' reset and given the code again first, so the delete targets that code alone.
      If ArrOE.Length > 0 Then
        With PrevzemiGrORg
          .Odnovo()
          .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
          .Sif_GrOrg = "COSTMO"

          .Brisi(KoiRed_S)
        End With
      End If

    Else
      IzvMatic.PreglFiTab(Me.KadeIzv, Me.txtFiTabela.Text)

    End If

  End Sub

  ''' <summary>
  ''' Maps the chosen grouping radio to a code, checking the options in this order; the first
  ''' checked one wins, and "ORGTROS" is the fallback.
  ''' </summary>
  Private Sub FinIzvSysDriv()
    Dim KojIzv As String

    If Me.optArtIzvor.Checked Then
      KojIzv = "ARTTROS"
    ElseIf Me.optOrg.Checked Then
      KojIzv = "ORG"
    ElseIf Me.optGrOrg.Checked Then
      KojIzv = "GRORG"
    ElseIf Me.optPodOblast.Checked Then
      KojIzv = "PODOBLAST"
    ElseIf Me.optGrupa.Checked Then
      KojIzv = "GRUPA"
    ElseIf Me.optKonta.Checked Then
      KojIzv = "KONTO"
    Else
      KojIzv = "ORGTROS"
    End If

    ' Both "all" flags, all filters and the raw date values go to FinIzvDriv; the trailing
    ' arguments are fixed values.
    IzvFin.FinIzvDriv(Me.KadeIzv, Me.chkSiteOrg.Checked, Me.chkSiteArt.Checked, Me.txtOrgEd.Text, Me.txtGOrgEd.Text, _
    Me.txtKtoFilter.Text, Me.txtOd.Value, Me.txtDo.Value, Me.txtFiTabela.Text, "", Me.txtGrupa.Text, Me.txtPodOblast.Text, _
     KojIzv, 0, 0, "")

  End Sub

  ''' <summary>
  ''' A single unit and a unit group are exclusive: entering a unit clears the group code, its name
  ''' label and every check in lstGOrgEd.
  ''' </summary>
  Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
    If Me.txtOrgEd.Text.Trim <> "" Then
      Me.txtGOrgEd.Text = ""
      Me.lblGImeOrgEd.Text = ""
      Me.lstGOrgEd.Decekiraj()
    End If
  End Sub
  ''' <summary>
  ''' This mirrors txtOrgEd_Validated: entering a group clears the single unit and unchecks the
  ''' group list.
  ''' </summary>
  Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
    If txtGOrgEd.Text.Trim <> "" Then
      Me.txtOrgEd.Text = ""
      Me.lblImeOrgEd.Text = ""
      Me.lstGOrgEd.Decekiraj()
    End If
  End Sub

  ''' <summary>
  ''' Grupa and PodOblast are exclusive filters; entering one clears the other along with its name
  ''' label.
  ''' </summary>
  Private Sub txtGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa.Validated
    If txtGrupa.Text.Trim <> "" Then
      Me.txtPodOblast.Text = ""
      Me.lblImePodOblast.Text = ""
    End If
  End Sub
  Private Sub txtPodOblast_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodOblast.Validated
    If Me.txtPodOblast.Text.Trim <> "" Then
      Me.txtGrupa.Text = ""
      Me.lblImeGrupa.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' In group-list mode, checking any list item clears both single code fields, so only the list is
  ''' sent as GrOEd.
  ''' </summary>
  Private Sub lstgOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGOrgEd.Validated
    If Me.optPoGOrgEd.Checked = True AndAlso Me.lstGOrgEd.DaliECekirano() = True Then
      Me.txtGOrgEd.Text = ""
      Me.txtOrgEd.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' Each switch to period output re-checks both boxes, undoing the unchecks made by
  ''' optPoPrethTekMes_CheckedChanged.
  ''' </summary>
  Private Sub optPoPer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoPer.CheckedChanged
    If Me.optPoPer.Checked = True Then
      Me.grboxMinKum.Visible = True
      Me.chMinat.Checked = True
      Me.chKumul.Checked = True
    Else
      Me.grboxMinKum.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' The list replaces the single unit and group fields only in "P" mode. Any other state takes the
  ''' else branch, which unchecks the list before hiding it, so stale checks never reach
  ''' CekiraniGOrgEd.
  ''' </summary>
  Private Sub optPoGOrgEd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoGOrgEd.CheckedChanged
    If Me.sKojIzv = "P" AndAlso Me.optPoGOrgEd.Checked = True Then
      Me.lblgLstOE.Visible = True
      Me.lstGOrgEd.Visible = True
      Me.txtOrgEd.Text = ""
      Me.txtOrgEd.Visible = False
      Me.lblOrgEd.Visible = False
      Me.lblImeOrgEd.Visible = False
      Me.txtGOrgEd.Text = ""
      Me.lblGOrgEd.Visible = False
      Me.lblGImeOrgEd.Visible = False
      Me.txtGOrgEd.Visible = False
    Else
      Me.lstGOrgEd.Decekiraj()
      Me.lblgLstOE.Visible = False
      Me.lstGOrgEd.Visible = False
      Me.txtOrgEd.Visible = True
      Me.lblOrgEd.Visible = True
      Me.lblImeOrgEd.Visible = True
      Me.lblGOrgEd.Visible = True
      Me.lblGImeOrgEd.Visible = True
      Me.txtGOrgEd.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' txtOrgEd is cleared when the unit list appears, so a typed unit is not sent alongside the
  ''' checked units.
  ''' </summary>
  Private Sub optPoOrgEd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoOrgEd.CheckedChanged
    If Me.optPoOrgEd.Checked = True Then
      Me.txtOrgEd.Text = ""
      Me.lstOrgEd.Visible = True
      Me.lblLstOE.Visible = True
    Else
      Me.lstOrgEd.Visible = False
      Me.lblLstOE.Visible = False
    End If
  End Sub


  ''' <summary>
  ''' Previous/current month output clears both boxes, so poeniPer and kumuliNa are sent as Ne in
  ''' that mode.
  ''' </summary>
  Private Sub optPoPrethTekMes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoPrethTekMes.CheckedChanged
    If Me.optPoPrethTekMes.Checked = True Then
      chMinat.Checked = False
      chKumul.Checked = False
    End If
  End Sub

  ''' <summary>
  ''' The two-period comparison forces screen output; leaving it unchecks btnEkran again.
  ''' </summary>
  Private Sub optDvaPer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDvaPer.CheckedChanged
    If Me.optDvaPer.Checked = True Then
      Me.txtOd2.Visible = True
      Me.txtDo2.Visible = True
      Me.lblOd2.Visible = True
      Me.btnEkran.Checked = True
    Else
      Me.txtOd2.Visible = False
      Me.txtDo2.Visible = False
      Me.lblOd2.Visible = False
      Me.btnEkran.Checked = False
    End If
  End Sub
  ''' <summary>
  ''' The two "all" boxes are exclusive; either may be on, or neither.
  ''' </summary>
  Private Sub chkSiteOrg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSiteOrg.CheckedChanged
    If Me.chkSiteOrg.Checked Then
      Me.chkSiteArt.Checked = False
    End If
  End Sub

  Private Sub chkSiteArt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSiteArt.CheckedChanged
    If Me.chkSiteArt.Checked Then
      Me.chkSiteOrg.Checked = False
    End If
  End Sub

End Class
