' Declares a Windows form built on MaskOpstSoTab, together with everything it holds. That includes
' settings read through TekParam for each instance, working values for items, header and item
' input controls, and buttons. The constructor passes the BazaDevKalk object to the base class,
' sizes the form, keeps a typed reference to the same object, adjusts the packaging-column
' settings and copies one setting onto the object. Field initialisers run in textual order, after
' the base constructor returns and before the rest of the constructor body. Widths and lookup
' controls therefore depend on fields declared above them.
Imports ZenveliaOOP
Imports TugaOOP


Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab

    Private bPrevzOdNar As Boolean = False
    ''' <summary>
    ''' Both start at the Nikoja value of UnvMater.FiksniCeni, as the non-M and M pair; the string
    ''' pair below likewise starts empty.
    ''' </summary>
    Private bPredvidenaCena As UnvMater.FiksniCeni = UnvMater.FiksniCeni.Nikoja
    Private bPredvidenaCenaM As UnvMater.FiksniCeni = UnvMater.FiksniCeni.Nikoja
    Private bVleziCena As String = ""
    Private bVleziCenaM As String = ""

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDevKalk"

    End Sub

    ''' <summary>
    ''' Components in the container are disposed only when disposing is True, meaning an explicit
    ''' Dispose call rather than finalisation. The base Dispose is called in both cases, so it must
    ''' stay outside the If.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' The order of work is: base constructor, then every field initialiser in this class in
    ''' textual order, then the statements below. The same LokObj goes both to the base class and
    ''' into MojDevKalk.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDevKalk, ByVal AktMoznost As String)
        ' The True flag and the four-letter array are handed to the base constructor unchanged.
        MyBase.New(LokObj, True, AktMoznost, New String() {"M", "U", "C", "D"})

        InitializeComponent()

        ' Must come before the NabCKatArtBezDDV assignment below, which reads from and writes to
        ' MojDevKalk.
        MojDevKalk = LokObj

        ' By the time this runs, the field initialisers have already read PakuvMaska and computed
        ' the grid widths from it. A "K" value therefore added no packaging width there, so this
        ' remapping adds it to both widths.
        If PakuvMaska = "K" Then
            ' After construction, a stored "K" has become "D", and the original choice survives
            ' only in PakuvOpc. Code that tests PakuvMaska = "D" therefore treats both values
            ' alike.
            PakuvMaska = "D"
            ' Example: with KaloDev = "D", the initialisers gave 700 + 60 = 760 and 600 + 60 =
            ' 660. Adding 50 here yields 810 and 710, the same widths a "D" setting would have
            ' produced.
            KonfSirGridSirok += KonfSirPakuv
            KonfSirGridSkraten += KonfSirPakuv
            PakuvOpc = "K"
        End If


        ' In VB, Not binds more loosely than =, so this reads Not (value = ""). String = also
        ' treats Nothing as equal to "". An empty or missing setting therefore leaves the object's
        ' own value untouched.
        If Not bNabCKatArtBezDDV = "" Then
            MojDevKalk.NabCKatArtBezDDV = bNabCKatArtBezDDV
        End If

    End Sub

#Region " Deklaracii "

#Region " Konstanti "

    ''' <summary>
    ''' Set to 3 here and not changed anywhere in this file.
    ''' </summary>
    Private GranicaPrelevman As Integer = 3

    ''' <summary>
    ''' All four start at 2. They are plain fields rather than constants, so other code in the class
    ''' can still reassign them.
    ''' </summary>
    Private bZaokrPCena As Integer = 2
    Private bZaokrSumaDok As Integer = 2
    Private bZaokrSumaDokInterna As Integer = 2
    Private bZaokrStavkaDok As Integer = 2


#Region "Bazni Vlezni vo Stavki"

    ''' <summary>
    ''' These item working values all start at zero for each new form instance.
    ''' </summary>
    Private bBeseCena As Decimal = 0
    Private bBesePCena As Decimal = 0
    Private bBeseKolic As Decimal = 0
    Private bBeseAltKolic As Decimal = 0
    Private bBeseCenaKgr As Decimal = 0

    Private bBeseCenaStrogo As Decimal = 0
    Private bBesePCenaStrogo As Decimal = 0


    Private bBesePakuv As Decimal = 0

    Private bBeseUces As Decimal = 0
    Private bBeseCarProc As Decimal = 0
    Private bBeseKalo As Decimal = 0
    Private bBesePrelevman As Decimal = 0
    Private bBeseRabatGlava As Decimal = 0
#End Region


    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these buttons. Each one is created with the form
    ''' instance, before InitializeComponent runs.
    ''' </summary>
    Private WithEvents cmdAnaliza As New Button
    Private WithEvents cmdProvCar As New Button
    Private WithEvents cmdPrevz As New Button
    Private WithEvents cmdPrevzKons As New Button
    Private WithEvents cmdPrevzProfra As New Button
    Private WithEvents cmdPrikNar As New Button
    Private WithEvents cmdImport As New Button

    ''' <summary>
    ''' Per-item working values: three decimals starting at zero and one flag string starting empty.
    ''' </summary>
    Private bTekFaktor As Decimal = 0
    Private bTekTezina As Decimal = 0
    Private bTekKomerc As Decimal = 0
    Private bTekRokKontrDali As String = ""

    ''' <summary>
    ''' Each setting is read once per form instance, when the instance is constructed. A later
    ''' change to a parameter affects only forms created after that change.
    ''' </summary>
    Private LikvidMag As String = TekParam.ZemiStr("likvid_mag")
    ''' <summary>
    ''' Public, and the constructor may rewrite it. It must stay declared above the width fields,
    ''' because their initialisers read it. A field initialised later in textual order would still
    ''' be Nothing at that point.
    ''' </summary>
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_maska")
    ''' <summary>
    ''' Stays empty unless the constructor saw a "K" packaging setting, in which case it holds "K".
    ''' </summary>
    Public PakuvOpc As String = ""
    Public TrosPakuv As String = TekParam.ZemiStr("tros_pakuv")
    Private KomercMnoziNeto As String = TekParam.ZemiStr("komerc_mnozi_neto")
    Public MnoziPakuvTez As String = TekParam.ZemiStr("mnozipakuvtez")
    Private KaloDev As String = TekParam.ZemiStr("kalo_dev")
    ''' <summary>
    ''' Konv.ObjVoStr is applied to some of the values, while others are used exactly as ZemiStr
    ''' returns them.
    ''' </summary>
    Private PecCeni As String = Konv.ObjVoStr(TekParam.ZemiStr("F3DevKalk_PecCeni"))
    Private DevOpcTros As String = TekParam.ZemiStr("dev_opc_tros")
    Private PrelevEdm As String = Konv.ObjVoStr(TekParam.ZemiStr("Prelev_Edm"))
    ''' <summary>
    ''' Trim removes surrounding spaces, so later comparisons against single-letter values are not
    ''' defeated by padding in the stored parameter.
    ''' </summary>
    Private PrelevKolona As String = TekParam.ZemiStr("devkalk_prelevman").Trim
    Private SiteKolVnes As String = Konv.ObjVoStr(TekParam.ZemiStr("Dev_SiteKolVnes"))
    Private BezNalMat As String = Konv.ObjVoStr(TekParam.ZemiStr("dev_kalk_beznal"))

    Private DevKalkDetal As String = TekParam.ZemiStr("dev_kalk_detal")
    Private PakuvDec As String = TekParam.ZemiStr("pakuv_dec")
    Private VleciCarinaOdCarBroj As String = TekParam.ZemiStr("vleci_car_od_carbroj")
    Private DevKalkTrosPredCar As String = TekParam.ZemiStr("dev_kalk_tros_pred_car")
    Private DevKalkPoslNab As String = TekParam.ZemiStr("dev_kalk_poslnab")
    Private DaliDivizii As String = TekParam.ZemiStr("dalidivizii").Trim
    Private DKRaspTrosNeto As String = TekParam.ZemiStr("DKRaspTrosNeto")
    Private DevKalkMoze0Suma As String = TekParam.ZemiStr("dev_kalk_moze_0_suma")
    Private ProvAzDokr As String = TekParam.ZemiStr("prov_az_dokr_devkalk").Trim
    Private DevRealCena As String = TekParam.ZemiStr("dev_real_c")
    Private DevRealP6 As String = TekParam.ZemiStr("dev_real_p6")
    Private AzNPSSoKalk As String = TekParam.ZemiStr("AzNPSSoKalk")
    Private MarzaRedDali As String = TekParam.ZemiStr("devkalk_marza_red")
    ''' <summary>
    ''' Read as an integer through ZemiInt, unlike the string settings around it.
    ''' </summary>
    Private MarzaProdCZaokr As Integer = TekParam.ZemiInt("devkalk_marza_prodc_zaokr")
    Private MarzaRedPaziIstiArt As String = TekParam.ZemiStr("devkalk_marza_pazi_ist_art")
    Private AvtFormKatPodSifra As String = TekParam.ZemiStr("avt_form_katpodsifra")
    Private PrvaProd_Vo_MalCena As String = TekParam.ZemiStr("DevKalk_PrvaProd_Vo_MalCena").Trim
    Private CarAktSekogas As String = TekParam.ZemiStr("CarAktSekogas").Trim
    ''' <summary>
    ''' The constructor copies this onto MojDevKalk.NabCKatArtBezDDV, but only when it is not empty.
    ''' </summary>
    Private bNabCKatArtBezDDV As String = TekParam.ZemiStr("NabCKatArtBezDDV")
    Private NapolniDogVoDevProd As String = TekParam.ZemiStr("Napolni_Dog_Vo_DevProd").Trim
    Private FixniCeniVlez As String = TekParam.ZemiStr("fixni_ceni_vlez").Trim
    Private AutoSysCeni As String = TekParam.ZemiStr("auto_devkalk_sysceni").Trim
    Private Zemi_Od_Dokr_132 As String = TekParam.ZemiStr("Zemi_Od_Dokr_132").Trim
    Private DevKalkProdCFixSoDan As String = TekParam.ZemiStr("DevKalkProdCFixSoDan").Trim
    Private bFakt_Stil As String = TekParam.ZemiStr("Fakt_Stil").Trim

    Private bOdMagStavr_i_Nar As Boolean = False


    ''' <summary>
    ''' Column widths added on top of the base grid widths below. They must be declared above those
    ''' fields, because they are initialised in order.
    ''' </summary>
    Private KonfSirPakuv As Integer = 50
    Private KonfSirKalo As Integer = 60
    Private KonfSirinaPCena As Integer = 80
    Private KonfSirinaSkriena As Integer = 3
    ''' <summary>
    ''' Example: with PakuvMaska = "D" and KaloDev = "D", the result is 700 + 50 + 60 = 810. With
    ''' neither setting, it is 700. IIf evaluates both branches and returns Object, which
    ''' Convert.ToInt32 turns back into an integer.
    ''' </summary>
    Private KonfSirGridSirok As Integer = 700 + Convert.ToInt32(IIf(PakuvMaska = "D", KonfSirPakuv, 0)) + Convert.ToInt32(IIf(KaloDev = "D", KonfSirKalo, 0))
    ''' <summary>
    ''' Same rule as the wide grid with a base of 600. With both settings, the result is 600 + 50 +
    ''' 60 = 710.
    ''' </summary>
    Private KonfSirGridSkraten As Integer = 600 + Convert.ToInt32(IIf(PakuvMaska = "D", KonfSirPakuv, 0)) + Convert.ToInt32(IIf(KaloDev = "D", KonfSirKalo, 0))
#End Region

    Private WithEvents cmdAktRabat As New Button
    Private WithEvents cmdAktCar As New Button

#End Region

    Private resMat As ResN = ResNasi.ResMatDaj
    Private bGridAktiven As Boolean = False
    Private TekovenTab As Integer = 0
    ''' <summary>
    ''' Created before the lookup and text controls below, which receive it in their constructors.
    ''' If it were moved beneath them, they would be built with Nothing instead.
    ''' </summary>
    Private GreskaProv As New ErrorProvider


#Region " Deklaracija na Kontrolite za pretstava zad (podoblik) "
    ''' <summary>
    ''' The tab pages are built with the form instance. Two of them receive the same "NC" argument
    ''' and the first receives an empty string.
    ''' </summary>
    Private WithEvents MojTab1 As New OpstEdenTabPage("")
    Private WithEvents MojTabCN As New OpstEdenTabPage("NC")
    Private WithEvents MojTabProbna As New OpstEdenTabPage("NC")

#Region " GLAVA "
    ''' <summary>
    ''' Each name label must be declared before the TugaSifra that receives it. A label declared
    ''' later would still be Nothing when that lookup is constructed.
    ''' </summary>
    Private lblSifOE As New Label
    Private lblImeOrg As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private lblBrKalk As New Label
    Private lblBrNal As New Label
    Private lblDrNal As New Label
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private lblSifKom As New Label
    Private lblImeKom As New Label
    Private lblDatDok As New Label
    Private lblRok As New Label
    Private lblIznos As New Label
    Private lblDatDosp As New Label
    Private lblStorno As New Label
    Private lblOpis As New Label
    Private lblECD As New Label
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblKurs As New Label
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblNeFaktTr As New Label
    Private lblNeFaktD1 As New Label
    Private lblNeFaktD2 As New Label
    Private lblDodDanok1 As New Label
    Private lblDodDanok2 As New Label

    ''' <summary>
    ''' Each lookup gets a table name, a length, the label it fills with the matching name, and the
    ''' shared error provider.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrKalk As New NumTextBox(True)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    ''' <summary>
    ''' Uses the same arguments as txtPrevozPoTez further down, so both fields accept the same
    ''' input.
    ''' </summary>
    Private WithEvents txtStorno As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtECD As New StrTextBox(40, "", True, GreskaProv)

    Private WithEvents chkMagSoDanok As New OpstCheckBox

    Private WithEvents txtNeFaktTr As New NumTextBox("0+-")
    Private WithEvents txtNeFaktD1 As New NumTextBox("0+-")
    Private WithEvents txtNeFaktD2 As New NumTextBox("0+-")
    Private WithEvents txtDodDanok1 As New NumTextBox("0+")
    Private WithEvents txtDodDanok2 As New NumTextBox("0+")

    Private lblSoDanok As New Label
    Private lblKasa As New Label
    Private WithEvents txtKasa As New NumTextBox
    Private lblMojaSuma As New Label
    Private WithEvents txtMojaSuma As New NumTextBox
    Private lblGenUces As New Label
    Private WithEvents txtGenUces As New NumTextBox
#End Region

    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox

#Region " Stavki Osnovni "

    ''' <summary>
    ''' Declared before txtSifArt, which receives it as the target for the article name. Unlike the
    ''' header lookups, the item lookups get Nothing instead of the error provider.
    ''' </summary>
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtEdM As New OpstTextBox
    Private txtKatBr As New OpstTextBox
    Private WithEvents txtDevCena As New NumTextBox

    Private WithEvents txtUces As New NumTextBox
    Private WithEvents txtSifTar As New OpstTextBox
    Private WithEvents txtPOsn As New NumTextBox


    Private WithEvents txtCarBroj As New OpstTextBox
    Private WithEvents txtCarProc As New NumTextBox
    Private WithEvents txtPrelev As New NumTextBox

    Private WithEvents txtKalo As New NumTextBox
    Private WithEvents txtTrPredCar As New NumTextBox
    Private WithEvents txtTrPoCar As New NumTextBox
    Private WithEvents txtProdCena As New NumTextBox(HorizontalAlignment.Right, "+0")
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private WithEvents txtProcMarza As New NumTextBox
    Private WithEvents txtCenaKgr As New NumTextBox("+0")

    ''' <summary>
    ''' These hold the names for the colour and size lookups on the next lines, so they must be
    ''' initialised first.
    ''' </summary>
    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)

#End Region

#Region " Drugi Stavki "

    Private grboxDodStavki As New GroupBox

#Region " DEVIZNA KALK pr "

    Private lblSifTar As New Label
    ''' <summary>
    ''' lblImeTar precedes txtDSifTar, and lblImeCarBr precedes txtDCarBroj, for the same
    ''' initialisation-order reason as the header lookups.
    ''' </summary>
    Private lblImeTar As New Label
    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)

    Private WithEvents lblDDvProc As New Label
    Private WithEvents lblDPOsn As New Label


    Private lblSifCarB As New Label
    Private lblImeCarBr As New Label

    Private lblMarza As New Label
    Private lblTrPredC As New Label
    Private lblTrPoC As New Label

    Private WithEvents txtDCarBroj As New TugaSifra("CBroevi", 10, lblImeCarBr, GreskaProv)
    ''' <summary>
    ''' Both cost fields take the NulaKakoBlank formatting option together with the same "+0"
    ''' argument.
    ''' </summary>
    Private WithEvents txtDTrPredCar As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+0")
    Private WithEvents txtDTrPoCar As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+0")

#End Region
#End Region

    Private lblMagSoDanok As New Label
    Private lblpNabVr As New Label
    Private lblNabVr As New Label
    Private lblNabVrStav As New Label
    Private lblpTekSost As New Label
    Private lblTekSost As New Label
    Private lblpTekCena As New Label
    Private lblTekCena As New Label
    Private WithEvents txtOpisSt As New OpstTextBox

    Private WithEvents txtIznos As New NumTextBox(HorizontalAlignment.Right, "+")
    ''' <summary>
    ''' Must precede txtCarBr, which writes the matching name into it. That lookup is built without
    ''' the error provider.
    ''' </summary>
    Private txtImeCB As New OpstTextBox
    Private WithEvents txtCarBr As New TugaSifra("CBroevi", 10, txtImeCB, Nothing)
    Private WithEvents txtDanok1 As New NumTextBox
    Private WithEvents txtDanok2 As New NumTextBox
    Private lblPrevoz As New Label
    Private WithEvents txtPrevoz As New NumTextBox
    Private lblPrelevman As New Label
    Private WithEvents txtPrelevman As New NumTextBox
    Private lblOsiguruv As New Label
    Private WithEvents txtOsiguruv As New NumTextBox
    Private lblCarina As New Label
    Private WithEvents txtCarina As New NumTextBox
    Private lblSpedicija As New Label
    Private WithEvents txtSpedicija As New NumTextBox
    Private lblBProvizija As New Label
    Private WithEvents txtBProvizija As New NumTextBox
    Private lblDrugo As New Label
    Private WithEvents txtDrugo As New NumTextBox
    Private lblAkciza As New Label
    Private WithEvents txtAkciza As New NumTextBox
    Private lblPrevozPoTez As New Label
    Private lblDodPrevozPoTez As New Label
    Private WithEvents txtPrevozPoTez As New StrTextBox(1, "DN", False, GreskaProv)

    ''' <summary>
    ''' WithEvents allows menu handlers to be attached with Handles clauses.
    ''' </summary>
    Private WithEvents DesnoMeni As New ContextMenu


#End Region

#Region " Propertinja "

    ''' <summary>
    ''' A message string starting empty and an integer starting at 1. Neither is changed anywhere in
    ''' this file.
    ''' </summary>
    Private sPoraka As String = ""
    Private iZnak As Integer = 1

#End Region

End Class
