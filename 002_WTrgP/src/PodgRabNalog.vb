' Builds a parameter screen that prints work-order reports, control lists and labels, and chooses
' its fields and its report call from the mode string assigned through KojIzv ("RN", "KL", "ETIK",
' "ETDEKL" or any other value). NacrtajEkran lays out the controls for the mode and for TekParam
' settings. DrugoLoad fills in defaults and hides the optional fields, which the radio-button
' handlers then show or hide as the user changes report type. When IzvrsiPredPrikaz runs the
' document check, it fills bListArt and bacBarKodSamo, and IzvrsiPrikaz later passes them to the
' label printer. IzvrsiPrikaz reads the controls and hands them to IzvMater, PecEtik or PecEtik2.
' The mode must be set before the screen is drawn, because every layout branch tests sKojIzv.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.VisualBasic

''' <summary>
''' Specialises PodgOpst by overriding its drawing, loading, height, naming and printing hooks for
''' the work-order and label reports.
''' </summary>
Public Class PodgRabNalog

    Inherits PodgOpst

    ''' <summary>
    ''' Passes an empty string and AktMoznost to the base constructor. When TekParam.Zemjod is "D"
    ''' it sets OdServis, which only the standard work-order print (PecRabNal) receives.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        If TekParam.Zemjod = "D" Then
            OdServis = True
        End If
        'Vo samiot Konstruktor ne treba da pustis Me.Load Eventi itn...
    End Sub

    '***********************************formalen del
#Region "Forma dizajn"
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Default unit code, written into txtOrgEd by DrugoLoad each time the form loads.
    ''' </summary>
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    ''' <summary>
    ''' Each setting below is read once when the form is constructed and trimmed, so the later
    ''' comparisons with "D" or "WELD" are exact and case-sensitive.
    ''' </summary>
    Private CijRabNal As String = TekParam.ZemiStr("CijRabNal").Trim
    Private KontrSerPotrSur As String = TekParam.ZemiStr("KontrSer_PotrSur").Trim
    Private RN_SmenskiIzv As String = TekParam.ZemiStr("RN_SmenskiIzv").Trim
    Private RN_SoPProces As String = TekParam.ZemiStr("RN_SoPProces").Trim

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Both unit fields report validation problems through the same GreskaProv, and NacrtajEkran
    ''' attaches it to this form.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblOrgEd2 As New Label
    Private lblImeOrgEd2 As New Label
    Private WithEvents txtOrgEd2 As New TugaSifra("OrgEd", 6, lblImeOrgEd2, GreskaProv)
    Private lblBrNalog As New Label
    Private WithEvents txtBrNalog As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private lblFixTros As New Label
    Private WithEvents txtFixTros As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSifraDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblKolicPoDok As New Label
    Private chKolicPoDok As New OpstCheckBox
    Private chZbPoArt As New OpstCheckBox
    Private WithEvents chPrikVredn As New OpstCheckBox
    'dodadeni checkboxovi i radiobutonovi
    Private WithEvents optPriemnica As New OpstRadioButton
    Private WithEvents optNalProizv As New OpstRadioButton
    Private WithEvents optPotrebniSur As New OpstRadioButton
    Private WithEvents chPrikCena As New OpstCheckBox
    Private WithEvents optStandRN As New OpstRadioButton
    Private WithEvents optSmenskiIzv As New OpstRadioButton
    Private WithEvents chPoFazi As New OpstCheckBox
    Private lblIdentifKart As New Label
    Private WithEvents chIdentifKart As New OpstCheckBox
    Private lblOznakaObr As New Label
    Private WithEvents txtOznakaObr As New OpstTextBox
    Private grboxPrikazi As New GroupBox

    'del za opcija "Podgotvi Klucen list"
    Private sKojIzv As String
    ''' <summary>
    ''' Empty means the whole document is labelled. ProveriFormirajEtiketi fills it from the
    ''' selection dialog, and its value also picks the confirmation message in IzvrsiPrikaz.
    ''' </summary>
    Private bListArt As String = ""
    Private lblRbr As New Label
    Private WithEvents txtRBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtRBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("+0")
    Private grboxKojaEtiketa As New GroupBox
    ''' <summary>
    ''' File and FI are reused as loop variables by both template-folder scans in NacrtajEkran.
    ''' </summary>
    Private file As String
    Private FI As FileInfo
    ''' <summary>
    ''' Folder scanned for ETDEKL label templates. The chosen name is later prefixed with
    ''' "DeklRabNal\" before it reaches PecEtik2.
    ''' </summary>
    Private FileDir As String = "C:\ib\Etiketi\DeklRabNal\"

    'grupa polinja za KlucniListovi
    Private lblRok As New Label
    Private WithEvents txtRok As New OpstTextBox
    Private lblKontrSer As New Label
    Private WithEvents txtKontrSer As New OpstTextBox
    Private KontrSer As String = ""
    Private lblSumarenPregled As New Label
    Private chSumarenPregled As New OpstCheckBox
    Private lblSifSmena As New Label
    Private lblImeSmena As New Label
    Private lblBrRab As New Label
    Private WithEvents txtSifSmena As New TugaSifra("Smeni", 3, lblImeSmena)
    Private lblOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblPreglNaDatum As New Label
    Private chPreglNaDatum As New OpstCheckBox
    Private lblGrArt As New Label
    Private chGrArt As New OpstCheckBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True)
    ''' <summary>
    ''' Set only in the constructor and passed as the last argument of IzvMater.PecRabNal.
    ''' </summary>
    Private OdServis As Boolean = False
    ''' <summary>
    ''' Lays out the left panel (report-type group, then the fields) and the right panel (RN extras
    ''' or the ETIK template list). Each NovContainer, NovGroupRadio and NovBezGroup call is closed
    ''' by its matching Zavrsi call before the next container starts, and DefContainer ends the
    ''' layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)



        'grupa RN, grupa RadioButtoni
        If sKojIzv = "RN" Then
            ' The RN report types depend on settings: "standard" only when CijRabNal is "WELD",
            ' phases only when RN_SoPProces is "D", and the shift report only when RN_SmenskiIzv
            ' is "D".
            NovGroupRadio(grboxPrikazi, Me.pnlLev, "p-prik")

            DodPoleRadio("p-priemnica", optPriemnica)
            If CijRabNal = "WELD" Then
                DodPoleRadio("p-standard", optStandRN)
            End If
            DodPoleCheckBox("p-zb_poart", chZbPoArt)
            DodPoleCheckBox("p-prik_vredn", chPrikVredn)
            DodPoleRadio("p-nal_za_proizv", optNalProizv)
            DodPoleRadio("potreb_surov", optPotrebniSur)
            If RN_SoPProces.Trim = "D" Then
                DodPoleCheckBox("po-fazi", chPoFazi)
            End If
            If sKojIzv = "RN" Then
                DodPoleCheckBox("m-cena", chPrikCena)
            End If

            If RN_SmenskiIzv = "D" Then
                DodPoleRadio("smenski-izvestaj", optSmenskiIzv)
            End If

            ZavrsiGroupRadio(190)
        ElseIf sKojIzv = "ETDEKL" Then
            NovGroupRadio(grboxKojaEtiketa, Me.pnlLev, "p-pecati")
            ' The counter starts at -1, so the first XML file reaches 0 and is pre-checked. With
            ' three templates the indices are 0, 1 and 2, and only the first button, in the order
            ' Directory.GetFiles returns, starts checked.
            Dim brojFajlovi As Integer = -1
            If Directory.Exists(Me.FileDir) Then
                For Each file In Directory.GetFiles(Me.FileDir)
                    FI = New FileInfo(file)
                    ' The extension test is a binary, case-sensitive comparison, so a file ending
                    ' in ".XML" does not get a button.
                    If FI.Extension = ".xml" Then
                        Dim optIme As New OpstRadioButton
                        DodPoleRadio("prazen", optIme)
                        optIme.Text = Replace(FI.Name, ".xml", "")
                        ' The Name is set to the template name because IzvrsiPrikaz finds the
                        ' chosen template by reading the Name of the checked button.
                        optIme.Name = optIme.Text
                        brojFajlovi = brojFajlovi + 1
                        If brojFajlovi = 0 Then optIme.Checked = True
                    End If
                Next
            Else
                ' When the folder is missing, the group stays empty and IzvrsiPrikaz later passes
                ' an empty template name to PecEtik2.
                Msg.Por("nema-folder-etik")
            End If
            ZavrsiGroupRadio(190)

        End If

        NovBezGroup()
        If sKojIzv <> "RN" Then
            NadoluTekMe(0.01!)
        End If
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)


        ' RN and ETDEKL identify a work order by its number alone. Every other mode needs a
        ' document code plus a document number.
        If sKojIzv = "RN" OrElse sKojIzv = "ETDEKL" Then
            DodPoleMe("p-br_rabnal", 6, lblBrNalog, txtBrNalog)
        Else
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)

            If (sKojIzv = "ETIK") Then
                ' The row range and template choice appear only when DaliPelveLin is "D", which
                ' matches the PecEtik2 path in IzvrsiPrikaz.
                If TekParam.DaliPelveLin = "D" Then
                    DodPoleMe("m-rbr", 3, lblRbr, txtRBr)
                    DodPoleMeDesnoTxt(1, 3, lblRbr, txtRBrDo)
                End If
                DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)
            Else

                ' Modes other than ETIK get a "to" number next to the "from" number. For KL,
                ' IzvrsiPrikaz turns this range into the count of documents to print.
                DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
                DodPoleMe("prazen", 18, lblIdentifKart, chIdentifKart)
            End If

        End If

        If sKojIzv = "RN" OrElse sKojIzv = "KL" Then
            DodPoleMe("p-ozn_obr", 9, lblOznakaObr, txtOznakaObr)
        ElseIf sKojIzv = "ETDEKL" Then
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleMe("m-rok", 7, lblRok, txtRok)
            NadoluTekMe(1.0!)
            DodPoleMe("p-br_kopii", 5, lblBrKopii, txtBrKopii)
            DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)

        End If
        'grupa RN za checkbox PregledIzvUtvrdeni, RadioButtoni smenski izvestaj
        If sKojIzv = "RN" AndAlso TekParam.ZemiStr("RabN_Prik_Surov") = "D" Then
            DodPoleMe("prazen", 14, lblSumarenPregled, chSumarenPregled)
        End If
        If sKojIzv = "RN" AndAlso RN_SmenskiIzv = "D" Then
            ' The caption for this field comes from AltIm.NajdiOpcImeMaska and not straight from
            ' the key.
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-sifSmena"), 3, lblSifSmena, txtSifSmena, lblImeSmena, 10)
            DodPoleMe("datum", 8, lblOd, txtOd)
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        'Grupa RN, grupa ChechBoxovi
        If sKojIzv = "RN" Then
            NovBezGroup()
            NadoluTekMe(0.01!)
            DodPoleOpisMe("p-orged_zal", 6, lblOrgEd2, txtOrgEd2, lblImeOrgEd2, 10)
            DodPoleMe("meni-gr", 9, lblGrArt, chGrArt)

            If KontrSerPotrSur = "D" Then
                DodPoleMe("m-receptura", 10, lblKontrSer, txtKontrSer)
            End If

            If RN_SmenskiIzv = "D" Then
                DodPoleMe("prazen", 15, lblPreglNaDatum, chPreglNaDatum)
                DodPoleMe("datum", 8, lblDatum, txtDatum)
            End If
            DodPoleOpisMe("m-gr_org_zaliha", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 15)

            ZavrsiNovBezGroup()

        ElseIf sKojIzv = "ETIK" AndAlso TekParam.DaliPelveLin = "D" Then
            ' The ETIK template list is built only when DaliPelveLin is "D", the same condition
            ' that shows the row range and that sends printing to PecEtik2 with ImeXML.
            NovGroupRadio(grboxKojaEtiketa, Me.pnlDesen, "p-pecati")
            Dim j As Integer = -1
            If Directory.Exists(PatekaXML) Then
            For Each file In Directory.GetFiles(PatekaXML)
                FI = New FileInfo(file)
                If FI.Extension = ".xml" Then
                    j = j + 1
                    ' The opt field is overwritten on each pass, so AddHandler is what ties every
                    ' button to OPT_CheckedChanged. It comes before Checked = True so that the
                    ' first button's change can already store its name in ImeXML.
                    opt = New OpstRadioButton
                    DodPoleRadio("prazen", opt)
                    opt.Text = Replace(FI.Name, ".xml", "")
                    opt.Name = opt.Text
                    AddHandler opt.CheckedChanged, AddressOf OPT_CheckedChanged
                    If j = 0 Then
                        opt.Checked = True
                    End If
                End If
            Next
            End If
            ZavrsiGroupRadio(190)
        End If
        DefContainer()

    End Sub

    ''' <summary>
    ''' Sets the starting state. The unit defaults to DefProizOrgTrosok, mode-specific captions are
    ''' loaded, and every field that a radio handler can reveal starts hidden, so the screen matches
    ''' the Priemnica option that is checked here.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtOrgEd.Text = DefProizOrgTrosok.ToString
        ActiveControl = txtOrgEd

        If sKojIzv = "ETDEKL" Then
            chKolicPoDok.Text = resTek.GetStrRob("p-broj_po_dok")
            ' grpKadePrikazi belongs to the base form. It is hidden for both label modes (ETDEKL
            ' here and ETIK just below).
            grpKadePrikazi.Visible = False
        Else
            chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")
        End If

        If sKojIzv = "ETIK" Then
            grpKadePrikazi.Visible = False
        End If


        chIdentifKart.Text = resTek.GetStrRob("p-identif_kart")

        ' Checking optPriemnica raises its handler, which shows chPrikVredn and chZbPoArt and
        ' ticks chPrikVredn.
        optPriemnica.Checked = True

        chPrikCena.Visible = False
        lblOrgEd2.Visible = False
        txtOrgEd2.Visible = False
        lblImeOrgEd2.Visible = False
        lblKontrSer.Visible = False
        txtKontrSer.Visible = False

        If sKojIzv = "RN" AndAlso TekParam.ZemiStr("RabN_Prik_Surov") = "D" Then
            chSumarenPregled.Text = resTek.GetStrRob("m-sumaren_izvestaj")
            ' The summary checkbox stays hidden until optNalProizv is checked, because that is the
            ' only path in IzvrsiPrikaz that reads it.
            chSumarenPregled.Visible = False
        End If
        lblSifSmena.Visible = False
        txtSifSmena.Visible = False
        lblImeSmena.Visible = False
        lblOd.Visible = False
        txtOd.Visible = False

        If sKojIzv = "RN" AndAlso RN_SmenskiIzv = "D" Then
            ' The date-based shift fields stay hidden until optSmenskiIzv_CheckedChanged shows
            ' them.
            lblDatum.Visible = False
            txtDatum.Visible = False
            lblPreglNaDatum.Visible = False
            chPreglNaDatum.Visible = False
            chPreglNaDatum.Text = resTek.GetStrRob("m-pregledn_na_datum")
        End If
        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Gives fixed Name values to the processing-mark and group-unit fields.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOznakaObr.Name = "tOznakaObr"
        txtGrOrgEd.Name = "tGrOrgEd"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Reports the form height as ZgolemenaVisina(2.9).
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9!)
    End Function

#End Region

    ''' <summary>
    ''' Returns Nothing, so no report name is given to the base form.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function
    ''' <summary>
    ''' The key joins modPrv.ImeNaUserot, the mode and the class name, so each user and mode gets
    ''' its own key. For example, "X" in RN mode gives "XRNPodgRabNalog".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & sKojIzv & "PodgRabNalog"
    End Function


    ''' <summary>
    ''' Converts checkbox and radio states into the flag values the printers expect, then branches
    ''' on the mode: RN goes to one of the IzvMater work-order reports, ETIK and ETDEKL build label
    ''' printers, and any other mode prints control lists over a document-number range.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim iTone As Integer
        Dim iTek As Integer
        Dim lBroj As String
        Dim DaliPecPoFromap As DaNe = DaNe.Ne
        Dim DaliPrikKolPoStav As DaNe = DaNe.Ne
        ' "D" unless chPrikVredn is unticked. It is passed only to PecRabNal.
        Dim DaliIdKart As String = "D"
        ' Faktura unless optPriemnica is checked. It is used only by PecRabNal, because the
        ' control-list loop always passes Faktura.
        Dim TipObr As TipObrazec = TipObrazec.Faktura
        Dim DaliBroj As DaNe = DaNe.Ne
        Dim DaliSoSekoj As DaNe = DaNe.Ne
        Dim vrski As String

        vrski = "N"
        If chPoFazi.Checked = True Then vrski = "D"

        If Not chPrikVredn.Checked Then
            DaliIdKart = "N"
        End If

        If optPriemnica.Checked = True Then TipObr = TipObrazec.Priemnica
        ' DaliBroj (from chIdentifKart) is read only by KontrListPriem, and DaliSoSekoj (from
        ' chPrikCena) only by SurovZaRabNal.
        If chIdentifKart.Checked = True Then DaliBroj = DaNe.Da
        If chPrikCena.Checked = True Then DaliSoSekoj = DaNe.Da
        If sKojIzv = "KL" Then
            ' KL needs the unit, the document code and the "from" document number before anything
            ' is printed.
            If txtOrgEd.Text = "" OrElse txtSifraDok.Text = "" OrElse txtBrDok.Text = "" Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
            ' A blank "to" number prints one document. From 10 to 12 gives (12 - 10) + 1 = 3. A
            ' "to" below the "from" gives 0 or less, and the loop at the end then prints nothing.
            ' For modes other than KL, iTone keeps its default of 0.
            If txtBrDokDo.Text.Trim = "" Then
                iTone = 1
            Else
                iTone = (Konv.TxtVoInt(txtBrDokDo.Text.Trim) - Konv.TxtVoInt(txtBrDok.Text.Trim)) + 1
            End If
        End If

        If chZbPoArt.Checked = True Then
            DaliPecPoFromap = DaNe.Da
        End If

        If chKolicPoDok.Checked = True Then
            DaliPrikKolPoStav = DaNe.Da
        End If
        Dim NEAN128 As Boolean = True
        If sKojIzv = "RN" Then
            If optNalProizv.Checked = True Then
                ' The fifth argument is "D" for the summary view and "N" otherwise. Only the
                ' checkbox state decides it, and only when the setting enables it.
                If TekParam.ZemiStr("RabN_Prik_Surov") = "D" AndAlso chSumarenPregled.Checked Then
                    IzvMater.PecRabNalOdStaRabNal(KadeIzv, txtOrgEd.Text, txtBrNalog.Text, txtOznakaObr.Text.Trim, "D")
                Else
                    IzvMater.PecRabNalOdStaRabNal(KadeIzv, txtOrgEd.Text, txtBrNalog.Text, txtOznakaObr.Text.Trim, "N")
                End If
            ElseIf optPotrebniSur.Checked = True Then
                IzvMater.SurovZaRabNal(KadeIzv, txtOrgEd.Text, txtBrNalog.Text, DaliSoSekoj, txtOrgEd2.Text, txtOznakaObr.Text.Trim, txtKontrSer.Text.Trim, chGrArt.Checked, txtGrOrgEd.Text.Trim)
            ElseIf optSmenskiIzv.Checked = True Then

                ' In by-date mode, NajdiBrojSmeni returns parallel arrays, and each index pairs a
                ' shift with a work-order number, giving one SmenskiIzv call per pair. When no
                ' rows come back, the arrays stay Nothing and nothing is printed.
                If chPreglNaDatum.Checked Then
                    Dim SmeniIs() As Integer
                    Dim BrRN() As Integer
                    NajdiBrojSmeni(SmeniIs, BrRN)
                    If Not SmeniIs Is Nothing Then
                        For SmeniVoRN As Integer = 0 To UBound(SmeniIs)
                            IzvMater.SmenskiIzv(KadeIzv, txtOrgEd.Text, BrRN(SmeniVoRN).ToString, txtOznakaObr.Text.Trim, txtDatum.Value, SmeniIs(SmeniVoRN).ToString)
                        Next
                    End If
                Else
                    ' Without the by-date option, a single shift report is printed for the typed
                    ' order, the txtOd date and the typed shift code.
                    IzvMater.SmenskiIzv(KadeIzv, txtOrgEd.Text, txtBrNalog.Text, txtOznakaObr.Text.Trim, txtOd.Value, txtSifSmena.Text)
                End If
            Else
                IzvMater.PecRabNal(KadeIzv, txtOrgEd.Text, txtBrNalog.Text, txtFixTros.Text, DaliPecPoFromap, DaliIdKart, TipObr, txtOznakaObr.Text.Trim, vrski, OdServis)
            End If
        ElseIf sKojIzv = "ETIK" Then
            Dim txtNorrelorMsg As String
            ' The message depends on bListArt: a non-empty value means the user chose specific
            ' articles in the dialog of ProveriFormirajEtiketi.
            If bListArt = "" Then
                txtNorrelorMsg = "dali-pec-etik-dok"
            Else
                txtNorrelorMsg = "dali-pec-etik-sel"
            End If


            ' Labels are printed only when the user confirms the question.
            If Msg.Norrelor(txtNorrelorMsg, DaNe.Da, True) Then

                ' Printing is done by constructing these objects, and nothing is read back from
                ' them here. GS1_128 masks use the "EAN128" layout, DaliPelveLin "D" uses the
                ' template chosen in ImeXML and the row range, and otherwise PecEtik prints the
                ' selected articles.
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                    Dim PecEtikTabs As New PecEtik2(Me, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, DaliPrikKolPoStav, "EAN128")
                ElseIf TekParam.DaliPelveLin = "D" Then
                    Dim PecEtikTabs As New PecEtik2(Me, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, DaliPrikKolPoStav, ImeXML, Podreduvanje.Nema, txtRBr.Text, txtRBrDo.Text)
                Else
                    Dim PecEtikTabsTaba As New PecEtik(Me, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, DaliPrikKolPoStav, DaNe.Da, DaNe.Ne, bListArt, DaNe.Ne, "", "")

                    ' bacBarKodSamo is Nothing until ProveriFormirajEtiketi runs and then starts
                    ' as an empty array. The extra barcode-only print happens only when the dialog
                    ' returned at least one entry.
                    If Not bacBarKodSamo Is Nothing AndAlso bacBarKodSamo.Length > 0 Then
                        Dim PecEtikTabs As New PecEtik(Me, bacBarKodSamo, 1)
                    End If

                End If

            End If
        ElseIf sKojIzv = "ETDEKL" Then
            ' Ticking the quantity-per-document box passes -1 copies. Otherwise the typed count is
            ' used, and a count of 0 is raised to 1.
            Dim BrKopii As Integer = 1
            If chKolicPoDok.Checked = True Then
                BrKopii = -1
            Else
                BrKopii = Konv.ObjVoInt(txtBrKopii.Text)
                If BrKopii = 0 Then BrKopii = 1
            End If

            Dim XMLime As String = ""
            ' Takes the first checked button in the ETDEKL group. Its Name holds the template name
            ' set in NacrtajEkran, and a blank Name is skipped.
            For Each ctl As Control In grboxKojaEtiketa.Controls
                If TypeOf ctl Is OpstRadioButton Then
                    Dim rdTest As OpstRadioButton = DirectCast(ctl, OpstRadioButton)
                    If rdTest.Checked = True AndAlso rdTest.Name.Trim() <> "" Then
                        XMLime = rdTest.Name.Trim()
                        Exit For
                    End If

                End If
            Next
            ' A template "T" becomes "DeklRabNal\T", which points into the subfolder scanned by
            ' FileDir. With no selection the name stays empty.
            If XMLime <> "" Then XMLime = "DeklRabNal\" + XMLime
            Dim PecEtikTabs As New PecEtik2(Me, txtOrgEd.Text, txtBrNalog.Text, BrKopii, XMLime, txtArtOd.Text, txtArtDo.Text, txtRok.Text.Trim)
        Else
            ' Prints consecutive document numbers starting from txtBrDok. For example, from 10
            ' with iTone = 3 it prints 10, 11 and 12.
            For iTek = 0 To iTone - 1
                lBroj = Convert.ToString(Konv.TxtVoInt(txtBrDok.Text.Trim) + iTek)
                IzvMater.KontrListPriem(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, lBroj, TipObrazec.Faktura, False, 1, "", DaliBroj)
            Next
        End If

    End Sub

    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        ' The document check runs only for ETIK when SerBrVoMagStavr is "D". Otherwise this always
        ' returns True.
        If sKojIzv <> "ETIK" OrElse TekParam.ZemiStr("SerBrVoMagStavr") <> "D" Then Return True
        Return ProveriFormirajEtiketi()
    End Function

    ''' <summary>
    ''' Barcode entries from the selection dialog, used as a second print list in IzvrsiPrikaz.
    ''' </summary>
    Dim bacBarKodSamo() As String
    ''' <summary>
    ''' Clears the previous selection, then loads the document. The selection dialog opens only when
    ''' its Sifra_Za is "2". The function returns True only if that dialog ended confirmed or
    ''' exited, and a missing document shows a message and returns False.
    ''' </summary>
    Private Function ProveriFormirajEtiketi() As Boolean

        bListArt = ""
        Dim gr As Greski
        Dim bz As New BazaDokr
        Dim MoraVoEtiketi As Boolean = False
        ' ReDim to -1 gives an empty array and not Nothing, so the Length test in IzvrsiPrikaz
        ' sees 0.
        ReDim bacBarKodSamo(-1)

        With bz
            If .Podigni(txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, "", "", PodigniOpcii.Postoecki, gr) Then
                If .Sifra_Za = "2" Then
                    Dim NorrelorForm As New NorrelorFormEtik(txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, .DokrID, .VlIzl)
                    NorrelorForm.ShowDialog()
                    If (NorrelorForm.PotvrdenDali OrElse NorrelorForm.IzlezDali) Then
                        MoraVoEtiketi = True
                        bListArt = NorrelorForm.ListArt
                        bacBarKodSamo = NorrelorForm.StavkiBarKodSamo
                    End If
                End If
            Else
                MsgBox("Nema takov dokument")
            End If
        End With

        Return MoraVoEtiketi
    End Function

    ''' <summary>
    ''' Calls sp_DajSmeniNaDatum with the unit and txtDatum. For each row, column 0 goes to Smeni
    ''' and column 1 to BrojRabN at the same index. Both arrays start as Nothing and stay Nothing
    ''' when there are no rows.
    ''' </summary>
    Private Sub NajdiBrojSmeni(ByRef Smeni() As Integer, ByRef BrojRabN() As Integer)
        Dim Ysql As New SqlCommand
        Dim Br As Integer = -1
        Dim Dr As SqlDataReader
        Smeni = Nothing
        BrojRabN = Nothing
        Try
            With Ysql
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSmeniNaDatum"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                Dr = .ExecuteReader
            End With
            With Dr
                Do While .Read
                    Br = Br + 1
                    ' Both arrays are resized together so their indices stay paired. Br starts at
                    ' -1, so the first row lands at index 0.
                    ReDim Preserve Smeni(Br), BrojRabN(Br)
                    Smeni(Br) = Konv.ObjVoInt(.Item(0))
                    BrojRabN(Br) = Konv.ObjVoInt(.Item(1))
                Loop
                .Close()
            End With
        Catch ex As Exception
            ' On an error the reader is closed and the exception text is shown. The arrays keep
            ' whatever rows were read before the failure.
            If Dr IsNot Nothing AndAlso Not Dr.IsClosed Then Dr.Close()
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' With Priemnica selected, the value and per-article options appear and values are ticked.
    ''' Leaving it unticks and hides both, so IzvrsiPrikaz cannot pass a hidden ticked option.
    ''' </summary>
    Private Sub optPriemnica_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPriemnica.CheckedChanged

        If optPriemnica.Checked = True Then
            chPrikVredn.Visible = True
            chZbPoArt.Visible = True
            chPrikVredn.Checked = True
        Else
            chPrikVredn.Checked = False
            chPrikVredn.Visible = False
            chZbPoArt.Checked = False
            chZbPoArt.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the same show-and-tick rule as the Priemnica option, for the standard work order
    ''' that exists only when CijRabNal is "WELD".
    ''' </summary>
    Private Sub optStandRN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optStandRN.CheckedChanged

        If optStandRN.Checked = True Then
            chPrikVredn.Visible = True
            chZbPoArt.Visible = True
            chPrikVredn.Checked = True
        Else
            chPrikVredn.Checked = False
            chPrikVredn.Visible = False
            chZbPoArt.Checked = False
            chZbPoArt.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The second unit and price fields are visible only for the raw-materials report, the only
    ''' path that passes them.
    ''' </summary>
    Private Sub optPotrebniSur_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPotrebniSur.CheckedChanged
        chPrikCena.Visible = optPotrebniSur.Checked
        lblOrgEd2.Visible = optPotrebniSur.Checked
        txtOrgEd2.Visible = optPotrebniSur.Checked
        lblImeOrgEd2.Visible = optPotrebniSur.Checked

        If KontrSerPotrSur = "D" Then

            lblKontrSer.Visible = optPotrebniSur.Checked
            ' Leaving the raw-materials report clears the recipe text, so an old value is not sent
            ' to SurovZaRabNal later.
            If Not optPotrebniSur.Checked Then
                txtKontrSer.Text = ""
            End If
            txtKontrSer.Visible = optPotrebniSur.Checked
        End If
    End Sub

    ''' <summary>
    ''' Shows the shift code and the date fields only while the shift report is selected. The fields
    ''' exist only when RN_SmenskiIzv is "D", so nothing changes otherwise.
    ''' </summary>
    Private Sub optSmenskiIzv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSmenskiIzv.CheckedChanged

        If RN_SmenskiIzv = "D" Then

            lblSifSmena.Visible = optSmenskiIzv.Checked
            txtSifSmena.Visible = optSmenskiIzv.Checked
            lblImeSmena.Visible = optSmenskiIzv.Checked
            lblOd.Visible = optSmenskiIzv.Checked
            txtOd.Visible = optSmenskiIzv.Checked

            If optSmenskiIzv.Checked Then
                lblDatum.Visible = True
                txtDatum.Visible = True
                lblPreglNaDatum.Visible = True
                chPreglNaDatum.Visible = True
            Else
                lblDatum.Visible = False
                txtDatum.Visible = False
                lblPreglNaDatum.Visible = False
                chPreglNaDatum.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The summary checkbox is not unticked when hidden. This does no harm, because IzvrsiPrikaz
    ''' reads it only when optNalProizv is checked.
    ''' </summary>
    Private Sub optNalProizv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNalProizv.CheckedChanged
        If sKojIzv = "RN" AndAlso TekParam.ZemiStr("RabN_Prik_Surov") = "D" Then
            If optNalProizv.Checked Then
                chSumarenPregled.Visible = True
            Else
                chSumarenPregled.Visible = False
            End If

        End If
    End Sub

    '-------------------------------------------------------------------------------------ODovde za etikete


    Private WithEvents opt As OpstRadioButton
    ''' <summary>
    ''' Folder scanned for ETIK templates. It is Shared, like ImeXML, so the value is common to
    ''' every instance of the form.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\Etiketi\"
    ''' <summary>
    ''' Being Shared, ImeXML keeps the last chosen template across instances. If the folder holds no
    ''' XML files, the value left by an earlier form is passed to PecEtik2.
    ''' </summary>
    Private Shared ImeXML As String = ""
    ''' <summary>
    ''' Stores the text of whichever template button becomes checked. Unchecking does not clear it.
    ''' </summary>
    Private Sub OPT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim optTek As OpstRadioButton = CType(sender, OpstRadioButton)
        If optTek.Checked = True Then

            ImeXML = optTek.Text.Trim
        End If
    End Sub


    ''' <summary>
    ''' Selects the screen mode. It must be assigned before NacrtajEkran runs, because layout,
    ''' loading and printing all branch on this value.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the left-menu action keys: sixteen for RN mode and six for every other mode. In the
    ''' six-entry list, the entries at 0 and 4 are empty strings.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If sKojIzv = "RN" Then
            Dim zal() As String
            ReDim zal(15)
            zal(0) = "a-proiz"
            zal(1) = "a-otv-rabnal"
            zal(2) = "a-treb-proiz"
            zal(3) = "a-priem-proiz"
            zal(4) = "a-anal_rabnal"
            zal(5) = "a-pec_rabnal"
            zal(6) = "a-sostav"
            zal(7) = "a-pr_sostav"
            zal(8) = "a-semi_fix"
            zal(9) = "a-plan_pvosur"
            zal(10) = "a-potr_repro"
            zal(11) = "a-pvopo_rabnal"
            zal(12) = "a-pregl_fixtros"
            zal(13) = "a-potr_norm"
            zal(14) = "a-potr_sur"
            zal(15) = "a-proizv_votek"
            Return zal
        Else
            Dim zal2() As String
            ReDim zal2(5)
            zal2(0) = ""
            zal2(1) = "a-pec_klist"
            zal2(2) = "a-kartart_kontrbr"
            zal2(3) = "a-zalart_kontrbr"
            zal2(4) = ""
            zal2(5) = "a-pecetik_kontrlist"
            Return zal2
        End If
    End Function
End Class
