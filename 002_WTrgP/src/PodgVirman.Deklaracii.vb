' Declares the controls and per-instance state of a form derived from PodgOpst, and picks the
' report title from whichever order-type option is checked. Construction follows a fixed order:
' first the PodgOpst constructor, then every field initializer here from top to bottom, then
' InitializeComponent. The initializers read the TekParam values and build each control. Lookup
' fields take their name label, and sometimes GreskaProv, as constructor arguments, so each of
' those must be declared above the field that uses it. WithEvents fields are connected to their
' Handles-clause handlers as soon as their initializers assign them.
Partial Public Class PodgVirman
    Inherits PodgOpst


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' AktMoznost is passed unchanged to PodgOpst. By the time InitializeComponent runs, the base
    ''' constructor and all the field initializers below have finished, so every control field
    ''' already exists.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor finishes before any field initializer of this class runs. If it
        ' calls an override such as ImeIzvestaj, opt30, opt10 and opt40 are still Nothing at that
        ' moment.
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call


    End Sub

#End Region

    ''' <summary>
    ''' This value is read once for each form instance, when the field initializers run. That
    ''' happens after the base constructor and before InitializeComponent. A parameter changed while
    ''' the screen is open takes effect only on a new instance. KomBanSif, VirmOstaviNalogodavac and
    ''' IOSVirmOeSifBr are read the same way.
    ''' </summary>
    Dim ExpVirZaBanka As String = TekParam.ZemiStr("ExpVirZaBanka")
    ''' <summary>
    ''' The value is split on commas with no trimming, so "a, b" gives the entries "a" and " b".
    ''' Spaces around the commas stay in the entries.
    ''' </summary>
    Private acExpVir As String() = ExpVirZaBanka.Split(",")
    
    ''' <summary>
    ''' Trimmed, so spaces around the parameter value are ignored.
    ''' </summary>
    Dim VirmOstaviNalogodavac As String = TekParam.ZemiStr("Virm_OstaviNalogodavac").Trim

    'Validacija
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Kept apart from the TugaSifra lookups, so the declaration-order rule for name labels does
    ''' not apply to it.
    ''' </summary>
    Private lblVirID As New Label

    ''' <summary>
    ''' These tab pages, like every WithEvents field, already have their handlers attached before
    ''' InitializeComponent runs. Any event raised while InitializeComponent sets properties on them
    ''' can reach those handlers.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabIzv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabIOS As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' Each bank combo box has its own code label declared next to it: lstBan with lblSifra_Ban,
    ''' lstBan1 with lblSifra_Ban1, and lstPBan with lblPSifra_Ban. None of these labels is passed
    ''' to a constructor, so their order does not matter.
    ''' </summary>
    Private WithEvents lstBan As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Ban As New Label
    
    Private WithEvents lstBan1 As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Ban1 As New Label
    
    Private WithEvents lstPBan As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblPSifra_Ban As New Label
    Private lblNalog As New Label

    ''' <summary>
    ''' Each name label is declared above the TugaSifra that receives it, for the same reason. The
    ''' lookup is built in its own initializer and would otherwise get Nothing instead of the label.
    ''' Keep this order when adding or moving a lookup and its label.
    ''' </summary>
    Private lblImeNalog As New Label

    ''' <summary>
    ''' Same lookup kind and width as txtNalog1, txtPrimac, txtINalog, txtIPrimac and txtNalIOS.
    ''' Each of them gets a separate name label, so filling one never overwrites the name shown by
    ''' another.
    ''' </summary>
    Private WithEvents txtNalog As New TugaSifra("Komint", 6, lblImeNalog, Nothing)
    Private lblNalog1 As New Label


    Private lblImeNalog1 As New Label

    Private WithEvents txtNalog1 As New TugaSifra("Komint", 6, lblImeNalog1, Nothing)
    Private lblBankaA As New Label
    ''' <summary>
    ''' OpstCheckBox pairs, not radio buttons, so these declarations do nothing to make the two
    ''' boxes of a pair exclusive.
    ''' </summary>
    Private WithEvents optBankaA1 As New OpstCheckBox
    Private WithEvents optBankaA2 As New OpstCheckBox
    Private lblBanka As New Label
    Private WithEvents optBanka1 As New OpstCheckBox
    Private WithEvents optBanka2 As New OpstCheckBox
    Private lblPBanka As New Label
    Private WithEvents optPBanka1 As New OpstCheckBox
    Private WithEvents optPBanka2 As New OpstCheckBox
    Private lblPrimac As New Label

    Private lblImePrimac As New Label

    Private WithEvents txtPrimac As New TugaSifra("Komint", 6, lblImePrimac, Nothing)

    Private lblSpecImePrimac As New Label
    Private txtSpecImePrimac As New OpstTextBox

    Private lblSpecBanka As New Label
    Private txtSpecBanka As New OpstTextBox

    Private lblSpecSmetka As New Label
    Private txtSpecSmetka As New OpstTextBox

    Private lblNivo As New Label

    Private lblImeNivo As New Label

    ''' <summary>
    ''' Built with a different argument list from the Komint lookups: a True comes before the final
    ''' Nothing.
    ''' </summary>
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
    Private lblPovNal As New Label
    Private WithEvents txtPovNal As New OpstTextBox
    Private lblPovPrim As New Label
    Private WithEvents txtPovPrim As New OpstTextBox
    Private lblCel As New Label
    Private txtCel As New OpstTextBox
    Private lblDatum As New Label
    ''' <summary>
    ''' Built with OgranicuvanjaDatum.Nema. txtDatum_Zatv, txtDatumDo and txtOznDoDat use the
    ''' parameterless constructor instead, so they get whatever DatumTextBox uses by default.
    ''' </summary>
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatum1 As New Label
    Private WithEvents txtDatum1 As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblIsklDatum As New Label
    Private chIsklDatum As New OpstCheckBox
    Private chIsklDatVal As New OpstCheckBox
    Private lblIsklDatum1 As New Label
    Private chIsklDatum1 As New OpstCheckBox
    Private chIsklDatVal1 As New OpstCheckBox
    Private lblDatVal As New Label
    Private WithEvents txtDatVal As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblIsklDatVal As New Label
    Private lblMesto As New Label
    Private txtMesto As New OpstTextBox
    Private lblMesto1 As New Label
    Private txtMesto1 As New OpstTextBox

    Private lblImePrim As New Label
    Private txtImePrim As New OpstTextBox

    Private lblBrLK As New Label
    Private WithEvents txtBrLK As New TextBox
    Private lblIznos As New Label
    Private WithEvents txtIznos As New NumTextBox(15)
    Private lblSifra As New Label
    Private WithEvents txtSifra As New TextBox
    Private lblNacin As New Label
    Private WithEvents txtNacin As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 1)
    Private WithEvents txtPrioritet As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 2)
    Private lblSifra1 As New Label
    Private WithEvents txtSifra1 As New OpstTextBox
    Private lblNacin1 As New Label
    Private WithEvents txtNacin1 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 1)
    ''' <summary>
    ''' ImeIzvestaj reads these four buttons. WinForms makes radio buttons exclusive only among
    ''' siblings in the same container, so whether two of them can be checked at once depends on
    ''' where InitializeComponent places them.
    ''' </summary>
    Private WithEvents opt10 As New OpstRadioButton
    Private WithEvents opt30 As New OpstRadioButton
    Private WithEvents opt40 As New OpstRadioButton
    Private WithEvents opt50 As New OpstRadioButton
    Private lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("+")
    Private lblGrZbKomint As New Label
    Private WithEvents optGrZbKomint As New OpstCheckBox
    Private lblUpl As New Label
    Private WithEvents txtUpla As New TextBox
    Private WithEvents txtUplb As New TextBox
    Private WithEvents txtUplc As New TextBox
    Private lblBug As New Label
    Private WithEvents txtBuga As New TextBox
    Private WithEvents txtBugb As New TextBox
    Private WithEvents txtBugc As New TextBox
    Private lblPrih As New Label
    Private WithEvents txtPriha As New TextBox
    Private WithEvents txtPrihb As New TextBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' GreskaProv is declared near the top of the class, above this and every other field that
    ''' receives it. Moving it lower would pass Nothing in its place.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
    Private lblBrDokOd As New Label
    Private WithEvents txtBrDokOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents grboxKojVirman As New System.Windows.Forms.GroupBox()
    Private WithEvents grboxPoSto As New System.Windows.Forms.GroupBox()
    Private WithEvents grboxPP50 As New System.Windows.Forms.GroupBox()
    Private WithEvents grboxPP40 As New System.Windows.Forms.GroupBox()
    Private WithEvents grboxZaProcedura As New System.Windows.Forms.GroupBox()
    Private WithEvents imgSlika As New System.Windows.Forms.PictureBox()
    Private lblstampac As New Label
    Private WithEvents lstStampac As New OpstChkListBox
    Private WithEvents cmdXML As New System.Windows.Forms.Button()
    Private WithEvents chSamoSave As New OpstCheckBox
    Private WithEvents chBrisi As New OpstCheckBox
    Private WithEvents cmdExportTut As New Button
    Private WithEvents cmdExportKom As New Button
    Private WithEvents cmdExportSto As New Button
    Private WithEvents grd_Data As New System.Windows.Forms.DataGrid()
    Private WithEvents grd_Pret As New System.Windows.Forms.DataGrid()

    ''' <summary>
    ''' Not trimmed, unlike VirmOstaviNalogodavac, so any spaces around the parameter value stay in
    ''' the string.
    ''' </summary>
    Dim KomBanSif As String = TekParam.ZemiStr("kom_banki_sifr")

#Region "Strumentalen dokument"

    Private lblINalog As New Label

    Private lblIImeNalog As New Label

    Private WithEvents txtINalog As New TugaSifra("Komint", 6, lblIImeNalog, Nothing)
    Private lblIPrimac As New Label

    Private lblIImePrimac As New Label

    Private WithEvents txtIPrimac As New TugaSifra("Komint", 6, lblIImePrimac, Nothing)
    Private lblDatPec As New Label
    Private WithEvents txtDatPecOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatPecDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblChSite As New Label
    Private chPecSite As New OpstCheckBox
    Private lblDatUpl As New Label
    Private WithEvents txtDatUplOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatUplDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chUplSite As New OpstCheckBox
    Private lblIDatVal As New Label
    Private WithEvents txtDatValOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatValDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chValSite As New OpstCheckBox
    Private lblDatDok As New Label
    Private WithEvents txtDatDokOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chDokSite As New OpstCheckBox
    Private lblIIznos As New Label
    Private WithEvents txtIznosOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtIznosDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblIOrgEd As New Label
    Private lblIImeOrgEd As New Label
    ''' <summary>
    ''' Unlike txtOrgEd and txtSifOE, this OrgEd lookup is built with 6 and Nothing instead of 3 and
    ''' GreskaProv, so it is not given the shared error provider.
    ''' </summary>
    Private WithEvents txtIOrgEd As New TugaSifra("OrgEd", 6, lblIImeOrgEd, Nothing)
    Private lblISifDok As New Label
    Private lblIImeDok As New Label
    ''' <summary>
    ''' Built with the same arguments as txtSifDok, and it shares the same GreskaProv instance.
    ''' </summary>
    Private WithEvents txtISifDok As New TugaSifra("TipDok", 3, lblIImeDok, GreskaProv, True)
    Private lblIBrDokOd As New Label
    Private WithEvents txtIBrDokOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

#End Region
    Private lblKoiVirm As New Label
    Private lstKoiVirm As New OpstListBox
    Private lblID As New Label
    ''' <summary>
    ''' A from/to pair, following the same Od/Do pattern as the date and amount ranges above.
    ''' </summary>
    Private WithEvents txtIDOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtIDDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private grboxDatum As New System.Windows.Forms.GroupBox()
    Private grboxDok As New System.Windows.Forms.GroupBox()
    Private grboxID As New System.Windows.Forms.GroupBox()

    ''' <summary>
    ''' Every new form instance starts with both flags at DaNe.Ne and with bZatvoreno and
    ''' bGridAktiven set to False. These values are set before InitializeComponent, so code reached
    ''' from there reads these defaults.
    ''' </summary>
    Private SamoSave As DaNe = DaNe.Ne
    Private SamoBrisi As DaNe = DaNe.Ne
    Private bZatvoreno As Boolean = False
    Private bGridAktiven As Boolean = False

    Private lblSifOe As New Label
    Private lblSifGOe As New Label
    Private lblDatum_Zatv As New Label
    Private lblDatumDo As New Label
    Private lblKto As New Label
    Private lblKupDob As New Label
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblImeOrg As New Label
    Private lblImeGOrg As New Label
    Private lblImeKto As New Label
    Private WithEvents txtBroj_Zatv As New NumTextBox
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, True)
    ''' <summary>
    ''' Built with a longer argument list than the other lookups: a True, then Nothing, then a
    ''' second True.
    ''' </summary>
    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, True)
    ''' <summary>
    ''' txtKto and txtKto2 both receive lblImeKto, so one name label serves the two account fields.
    ''' </summary>
    Private WithEvents txtKto As New TugaSifra("Anal", 6, lblImeKto, GreskaProv)
    Private WithEvents txtKto2 As New TugaSifra("Anal", 6, lblImeKto, GreskaProv)
    Private WithEvents txtDatum_Zatv As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    ''' <summary>
    ''' Also given GreskaProv, which is why it must be declared below that field, just like the
    ''' lookups.
    ''' </summary>
    Private WithEvents txtKupDob As New StrTextBox(1, "KD", False, GreskaProv)
    Private WithEvents cmdRaspr As New Button
    Private WithEvents cmdOznDoDat As New Button
    Private lblOznDoDat As New Label
    Private txtOznDoDat As New DatumTextBox

#Region "grboxOsn"

    ''' <summary>
    ''' At class level, Dim means Private, the same as the declarations around it. These fields are
    ''' not WithEvents, so no Handles clause can attach to them.
    ''' </summary>
    Dim grboxOsn As New GroupBox
    Dim grboxEkst As New GroupBox
    Private WithEvents MeniKomint As New ContextMenu
    Dim txtBrojDok As New OpstTextBox
    Dim txtOeDokBroj As New OpstTextBox
    Dim txtDatPoIOS As New OpstTextDatum
    Dim txtDatDosp As New OpstTextDatum

#End Region


    ''' <summary>
    ''' Built with the format string "+0", the same as txtDolzi and txtPobaruva.
    ''' </summary>
    Dim txtOtvIznos As New NumTextBox("+0")

    Dim txtDP As New OpstTextBox

    ''' <summary>
    ''' This is the only Public field in the class, so outside code can read it, replace it, or
    ''' handle its events. Because it is WithEvents, assigning a new text box moves this class's
    ''' Handles-clause handlers to the new instance.
    ''' </summary>
    Public WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtDolzi As New NumTextBox("+0")
    Private WithEvents txtPobaruva As New NumTextBox("+0")

    Dim txtOe As New OpstTextBox
    Dim txtDok As New OpstTextBox
    Dim txtBroj As New OpstTextBox
    Dim txtAnID As New OpstTextBox

#Region "Podgotvki IOS"

    ''' <summary>
    ''' Declared as a GroupBox, while pnlStavki below it is a Panel.
    ''' </summary>
    Dim pnlDodPod As New GroupBox
    Dim pnlStavki As New Panel
    Dim lblsDolzi As New Label
    Dim lblsPobaruva As New Label
    Dim lblNalIOS As New Label
    Dim lblImeNalIOS As New Label
    ''' <summary>
    ''' Has no error provider. txtSifra_kup, the other Komint lookup in this section, is given
    ''' GreskaProv.
    ''' </summary>
    Private WithEvents txtNalIOS As New TugaSifra("Komint", 6, lblImeNalIOS, Nothing)
    Private WithEvents lstBanNalIOS As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSif_BanNalIOS As New Label
    Dim lblBanNalIOS As New Label
    Private WithEvents optBanNalIOS1 As New OpstCheckBox
    Private WithEvents optBanNalIOS2 As New OpstCheckBox
    Private lblSifra_kup As New Label
    Private lblImeKup As New Label
    ''' <summary>
    ''' The fourth argument is GreskaProv here, where txtNalIOS passes Nothing.
    ''' </summary>
    Private WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents lstBanKupIOS As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_BanKupIOS As New Label
    Private lblBanKupIOS As New Label
    Private WithEvents optBanKupIOS1 As New OpstCheckBox
    Private WithEvents optBanKupIOS2 As New OpstCheckBox
    Private lblPosebniV As New Label
    Private WithEvents chPosebniV As New OpstCheckBox
    Private lblSifra_IOS As New Label


    ''' <summary>
    ''' A plain TextBox, like txtSifra. The corresponding txtSifra1 is an OpstTextBox.
    ''' </summary>
    Private WithEvents txtSifra_IOS As New TextBox

    Private WithEvents txtNacin_IOS As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 1)
#End Region

    Dim grboxSifNacIOS As New GroupBox


#Region "Istorija na zaduzuvanje"

    Private lblDatum_IOS As New Label
    ''' <summary>
    ''' Together with the IOS goal and reference fields below, this forms a separate date,
    ''' exclusion, goal and reference set. It mirrors txtDatum, chIsklDatum, txtCel and the
    ''' reference boxes on the main tab.
    ''' </summary>
    Private WithEvents txtDatum_IOS As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblIsklDatum_IOS As New Label
    Private chIsklDatum_IOS As New OpstCheckBox
    Private lblCel_IOS As New Label
    Private txtCel_IOS As New OpstTextBox
    Private lblPovik_IOS As New Label
    Private txtPovik_IOS As New OpstTextBox

#End Region


    ''' <summary>
    ''' This bank combo box, its code label and its two check boxes mirror the IOS set declared at
    ''' lstBanNalIOS. The next group does the same for the lstBanKupIOS set.
    ''' </summary>
    Private WithEvents lstBanNalIzv As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSif_BanNalIzv As New Label
    Dim lblBanNalIzv As New Label
    Private WithEvents optBanNalIzv1 As New OpstCheckBox
    Private WithEvents optBanNalIzv2 As New OpstCheckBox

    Private WithEvents lstBanKupIzv As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_BanKupIzv As New Label
    Dim lblBanKupIzv As New Label
    Private WithEvents optBanKupIzv1 As New OpstCheckBox
    Private WithEvents optBanKupIzv2 As New OpstCheckBox

    Dim lblRok As New Label
    ''' <summary>
    ''' Uses the same NulaKakoBlank option as the other numeric boxes, with 3 as its second
    ''' argument.
    ''' </summary>
    Private WithEvents txtRok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 3)
    ''' <summary>
    ''' Declared as a ListBox, not a Label, so it can hold a list of entries even though its name
    ''' starts with lbl.
    ''' </summary>
    Dim lblOpisDok As New ListBox

    ''' <summary>
    ''' False for each new instance. It is a field and not a local variable, so its value carries
    ''' over between calls made on the same form.
    ''' </summary>
    Dim bEdnasCheckTip As Boolean = False
    ''' <summary>
    ''' Not trimmed, so spaces around the IOS_Virm_OESIFBR value stay in the string. KomBanSif and
    ''' ExpVirZaBanka are read the same way.
    ''' </summary>
    Dim IOSVirmOeSifBr As String = TekParam.ZemiStr("IOS_Virm_OESIFBR")

    ''' <summary>
    ''' Select Case True returns the title for the first checked option, tested in the order opt30,
    ''' opt10, opt40. opt50 has no case of its own. When opt50 is checked, or none of the four is,
    ''' Case Else applies, so the public revenue title is also the default. A new order type needs
    ''' its own case above Case Else, or it will print under that title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        ' Checked is read at the moment of the call, so the title follows whatever option is
        ' selected each time the report name is requested. No value is stored when the form opens.
        Select Case True
            Case opt30.Checked
                Return "NALOG ZA PRENOS"
            Case opt10.Checked
                Return "UPLATNICA"
            Case opt40.Checked
                Return "NALOG ZA ISPLATA NA GOTOVINA"
            Case Else
                Return "NALOG ZA JAVNI PRIHODI"
        End Select
    End Function

End Class
