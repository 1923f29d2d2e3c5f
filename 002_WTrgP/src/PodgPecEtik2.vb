' Builds a label-printing form whose fields depend on Etik ("Razl", "Kalk", "Zal" or "Nar"), so
' Etik must be set before NacrtajEkran runs. NacrtajEkran adds one radio button per XML layout
' file in PatekaXML. Checking a button sets ImeXML and loads that file into the grid on the second
' tab, and cmdXML writes grid edits back to the file and reloads it. IzvrsiPrikaz turns the
' checkboxes, radio buttons and text fields into DaNe, KojaCena and similar values. It passes
' them, with the layout path, printer name and exchange rate, to the PecEtikNov constructor that
' matches Etik. cmdTest runs the same path with PecEtik.bTestEtiketa raised, and cmdPrikNar copies
' a chosen order's unit, type and number into the fields.
Imports System.ServiceProcess
Imports System.Web
Imports System.Web.Services
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.Odbc

Imports Microsoft.VisualBasic
Imports System.Math
Imports ADODB
Imports System.Data

''' <summary>
''' Form built on PodgOpst that collects label options and hands them to PecEtikNov. It overrides
''' the base members for layout, defaults and the print action.
''' </summary>
Public Class PodgPecEtik2
    Inherits PodgOpst

#Region "Pole za pecateweto"

    ''' <summary>
    ''' Shared by txtOrgEd, txtKolkuMesta and txtSifraDok; the other code fields get Nothing
    ''' instead. NacrtajEkran points its ContainerControl at this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Trimmed once at construction. DrugoLoad compares it with a fixed company code to pick the
    ''' default price radios, and the "Zal" branch of IzvrsiPrikaz uses it to skip the article range
    ''' check.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private ProcitajKonfig As New Zemi
    ''' <summary>
    ''' Holds the Etik-specific fields. NacrtajEkran makes it the first page of MojTabCel.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Organisational unit code, six characters, whose name is shown in lblImeOrgEd. DrugoLoad
    ''' fills it and may lock it, and every print mode passes its text on.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    ''' <summary>
    ''' In "Razl" the Text of each checked box among opt902, opt903 and opt904 becomes one quoted
    ''' item of strNisPar. IminjataPostavi renames the three boxes.
    ''' </summary>
    Private WithEvents opt902 As New OpstCheckBox
    Private WithEvents opt903 As New OpstCheckBox
    Private WithEvents opt904 As New OpstCheckBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private lblCh As New Label
    ''' <summary>
    ''' In "Razl" only the From date is read: its Value, converted to a string, becomes strPoDok.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblArt As New Label
    Private lblArt2 As New Label
    Private lblImeArt As New Label
    Private lblImeArt2 As New Label
    ''' <summary>
    ''' Article range bounds. In "Zal" they are also parsed as integers for the range-size check
    ''' before printing.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing, True)
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArt2, Nothing, True)
    Private lblBrEtik As New Label
    ''' <summary>
    ''' Number of labels per article. DrugoLoad sets it to "1", and IzvrsiPrikaz reads it with CInt,
    ''' so the text has to convert to a whole number.
    ''' </summary>
    Private WithEvents txtBrEtik As New NumTextBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblKolkuMesta As New Label
    ''' <summary>
    ''' Holds the place count passed as strKolkuMesta. DrugoLoad sets it to "6", and IzvrsiPrikaz
    ''' reads it only when chPocnuvaSo is checked.
    ''' </summary>
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New OpstCheckBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSamoNaZal As New Label
    Private WithEvents chSamoNaZal As New OpstCheckBox
    Private lblZgol As New Label
    Private lblNamal As New Label
    Private lblSoDanok As New Label
    Private WithEvents chZgol As New OpstCheckBox
    Private WithEvents chNamal As New OpstCheckBox
    Private WithEvents chSoDanok As New OpstCheckBox
    Private grboxPecati As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    ''' <summary>
    ''' Backing value of Etik. It selects the screen layout in NacrtajEkran and the PecEtikNov
    ''' overload in IzvrsiPrikaz, and it is part of the name returned by ImeInterno.
    ''' </summary>
    Private sEtik As String
    Private lblSifraDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblTipNar As New Label
    Private lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblBrDok As New Label
    ''' <summary>
    ''' In "Razl" these two boxes give the document number range; an empty upper bound is replaced
    ''' by the lower one. "Nar" reuses txtBrDok for the order number.
    ''' </summary>
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrDokDo As New Label
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrOrgEd As New Label
    Private lblPrImeOrgEd As New Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    ''' <summary>
    ''' Stock filter for "Zal", mapped in IzvrsiPrikaz to KojaZaliha.Site, NeNula, Pozitivni or
    ''' Negativni. NacrtajEkran pre-checks optNeNula.
    ''' </summary>
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNeNula As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNeg As New OpstRadioButton
    Private bGridAktiven As Boolean = False
    Private lblPoIzbor As New Label
    ''' <summary>
    ''' IzvrsiPrikaz prints in "Zal" only while this box is unchecked.
    ''' </summary>
    Private chPoIzbor As New OpstCheckBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private lblRbr As New Label
    Private WithEvents txtRBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtRBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblCeni As New Label
    Private WithEvents lstCeni As New OpstChkListBox
    Private lblCenaPak As New Label
    Private WithEvents lstCenaPak As New OpstChkListBox
    Private lblKolicPoDok As New Label
    ''' <summary>
    ''' Read as eKolicPoDok and passed to PecEtikNov in the "Kalk" and "Nar" modes.
    ''' </summary>
    Private WithEvents chKolicPoDok As New OpstCheckBox
    Private lblKolicPoZaliha As New Label
    Private WithEvents chKolicPoZaliha As New OpstCheckBox
    ''' <summary>
    ''' When this setting equals "D", the "Zal" screen shows chPocnuvaSo and txtKolkuMesta, and
    ''' txtPodg_Validated may tick chPocnuvaSo.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    ''' <summary>
    ''' Price source for the current price. IzvrsiPrikaz maps each button to a KojaCena value;
    ''' rbKatal is not in that chain and leaves eKojaCena at KojaCena.Osnovna.
    ''' </summary>
    Private WithEvents rbKatal As New OpstRadioButton
    Private WithEvents rbNPSCena As New OpstRadioButton
    Private WithEvents rbCenaNsl1 As New OpstRadioButton
    Private WithEvents rbCenaNsl2 As New OpstRadioButton
    Private WithEvents rbCenaNsl3 As New OpstRadioButton
    Private WithEvents rbCenaSpe As New OpstRadioButton
    Private WithEvents rbCenaKasa As New OpstRadioButton
    Private WithEvents rbKatalOdPriemDok As New OpstRadioButton

    Private grboxKojaCena As New GroupBox
    ''' <summary>
    ''' The "St" buttons choose the old-price source. Their values go into eKojaCenaSt, and
    ''' rbCenaKasaSt goes separately into ePecCenaKasaSt.
    ''' </summary>
    Private WithEvents rbKatalSt As New OpstRadioButton
    Private WithEvents rbNPSCenaSt As New OpstRadioButton
    Private WithEvents rbCenaNsl1St As New OpstRadioButton
    Private WithEvents rbCenaNsl2St As New OpstRadioButton
    Private WithEvents rbCenaNsl3St As New OpstRadioButton
    Private WithEvents rbCenaSpeSt As New OpstRadioButton
    Private WithEvents rbCenaKasaSt As New OpstRadioButton
    Private grboxKojaCenaSt As New GroupBox

    ''' <summary>
    ''' Map to eZgolNamalCeni: optSiteCeni leaves DaNe.Nisto, optZgolCeni gives DaNe.Da and
    ''' optNamCeni gives DaNe.Ne.
    ''' </summary>
    Private WithEvents optSiteCeni As New OpstRadioButton
    Private WithEvents optZgolCeni As New OpstRadioButton
    Private WithEvents optNamCeni As New OpstRadioButton

    ''' <summary>
    ''' Filled by PolniArtStruktura with one element for each label to print, so an article printed
    ''' three times has three entries.
    ''' </summary>
    Private KojTekstEtiketa() As TxtEtik
    Private WithEvents cmdTest As New System.Windows.Forms.Button
    Private grboxKojaEtiketa As New GroupBox

    ''' <summary>
    ''' Second tab holding grd_Data and cmdXML, used to edit the selected layout file.
    ''' </summary>
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents cmdXML As New System.Windows.Forms.Button
    Private WithEvents grd_Data As New System.Windows.Forms.DataGrid


    ''' <summary>
    ''' The layout folder is Shared by every open instance of this form; the selected file name
    ''' belongs to each instance.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\wtrg\Etiketi\"
    ''' <summary>
    ''' Set by OPT_CheckedChanged to the button text plus ".xml", and empty until a layout button is
    ''' checked. PodigniXML does nothing while it is empty, and IzvrsiPrikaz appends it to
    ''' PatekaXML.
    ''' </summary>
    Private ImeXML As String = ""
    ''' <summary>
    ''' file, FI and opt are fields reused as loop variables by NacrtajEkran; after the loop, opt
    ''' refers to the last radio button created.
    ''' </summary>
    Dim file As String
    Dim FI As IO.FileInfo
    Dim opt As OpstRadioButton
    ''' <summary>
    ''' DataSet of the loaded layout file, bound to grd_Data. PromeniXML disposes it and sets it to
    ''' Nothing, and PodigniXML creates a new one.
    ''' </summary>
    Private oDS As DataSet

    ''Za narackite
    Dim KojaCenaNar As String = Zemi.ZemiKonfig("EtikNarCena")
    Private WithEvents optTekCena As New OpstRadioButton
    Private WithEvents optCenaOdNar As New OpstRadioButton

    Private grboxKojaCenaNar As New GroupBox

    Dim cmdPrikNarSamoNerealiz As String = TekParam.ZemiStr("cmdPrikNarSamoNerealiz")
    Private WithEvents cmdPrikNar As New Button
    Private lblAltIme2 As New Label
    Private WithEvents txtAltIme2 As New OpstTextBox

    ''' <summary>
    ''' First item is an empty string, followed by the installed printers. The trimmed Text becomes
    ''' PrintName, so the empty choice passes "".
    ''' </summary>
    Private cboPrinteri As New System.Windows.Forms.ComboBox
    Private lblKurs As New Label
    Private WithEvents txtKurs As New OpstTextBox
    ''' <summary>
    ''' Stays 0 unless VrziValutaEtik is set, in which case IzvrsiPrikaz fills it again on every
    ''' print for the server date.
    ''' </summary>
    Dim Kurs As Decimal = 0

    ''' <summary>
    ''' A non-empty value adds the read-only rate field txtKurs and turns on the rate lookup.
    ''' </summary>
    Dim VrziValutaEtik As String = TekParam.ZemiStr("VrziValutaEtik")

    ''' <summary>
    ''' Read row by row in PolniArtStruktura through Pole("Sifra", row), where the row numbers start
    ''' at 1.
    ''' </summary>
    Private WithEvents lstArt As NasLstEd

#End Region

    ''' <summary>
    ''' Passes an empty string, AktMoznost and True to the PodgOpst constructor before the designer
    ''' setup runs.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#Region "Model za acceptance"

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True

    End Function
    Protected Overrides Function DaliSamoPrinter() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The result joins the user name, sEtik and a fixed suffix, so it differs by user and by
        ' mode. For Etik "Zal" it ends in "ZalPecEtik2".
        Return ImeNaUserot & sEtik & "PecEtik2"
    End Function
    ''' <summary>
    ''' Lays out the left panel with one radio button per layout file and the optional rate field.
    ''' It then adds the first tab with the fields for sEtik, and finally the coordinates tab with
    ''' the grid and save button.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Lets the error provider shared by the code fields show its marks on this form.
        GreskaProv.ContainerControl = Me

        ''Definirano Isto za prv i vtor tab page
        Dim fontNumTek As Font
        fontNumTek = New Font(fontTekNum, 10)

        Dim font2Tek As Font
        font2Tek = New Font(fontTek, 10)

        OpstiPodatociForma("meni-zal_po_oe", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        ' pecati ja listata
        Controls.AddRange(New Control() {cboPrinteri, cmdTest})

        NovContainer(pnlLev)
        NovGroupRadio(grboxKojaEtiketa, pnlLev, "p-pecati")

        ' row counts every file that GetFiles returns, XML or not, and only the file at row 0 is
        ' pre-checked. If that file is an XML one, checking it fires OPT_CheckedChanged, which
        ' sets ImeXML and loads the grid.
        Dim row As Integer = -1
        ' When the folder does not exist, no layout buttons are added and ImeXML stays empty.
        If System.IO.Directory.Exists(PatekaXML) Then
        For Each file In System.IO.Directory.GetFiles(PatekaXML)
            row = row + 1
            FI = New System.IO.FileInfo(file)
            ' The extension comparison ignores case, so a file ending in ".XML" also gets a radio
            ' button.
            If String.Equals(FI.Extension, ".xml", StringComparison.OrdinalIgnoreCase) Then

                opt = New OpstRadioButton
                DodPoleRadio("prazen", opt)
                ' Removes every ".xml" in the name, ignoring case (start 1, count -1). For
                ' example, "Shelf.XML" shows as "Shelf", and OPT_CheckedChanged later rebuilds
                ' "Shelf.xml" from that text.
                opt.Text = Replace(FI.Name, ".xml", "", 1, -1, CompareMethod.Text)
                opt.Name = opt.Text
                ' Each layout button gets the same handler, which works only on the button that
                ' becomes checked.
                AddHandler opt.CheckedChanged, AddressOf OPT_CheckedChanged
                If row = 0 Then
                    opt.Checked = True
                End If
            End If
        Next
        End If

        ZavrsiGroupRadio(230)

        ' The rate row appears only when a currency is configured in VrziValutaEtik.
        If VrziValutaEtik.Trim <> "" Then
            DodPoleMe("m-kurs", 6, lblKurs, txtKurs)
        End If

        NovContainer(pnlDesen)

        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        ' Each mode builds its own set of fields. A value other than the four listed leaves the
        ' first tab without fields.
        If sEtik = "Razl" Then
            NovBezGroup()

            Nadolutekme(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2, 10)
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)

            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
            DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)

            ' The label text is "prazen" here; DrugoLoad later sets the checkbox text itself.
            DodPoleMe("prazen", 18, lblSamoNaZal, chSamoNaZal)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)
            ZavrsiNovBezGroup()

            Nadolutekme(0.01)

            ' The change-code boxes for "Razl"; DrugoLoad checks opt902 by default.
            NovGroupCheckBox(grboxKoiArt, MojTabOsnoven, "p-sif_prom")
            DodPoleCheckBox("p-902", opt902)
            DodPoleCheckBox("p-903", opt903)
            DodPoleCheckBox("p-904", opt904)
            ZavrsiGroupCheckBox(190)

            ' DrugoLoad checks both boxes. IzvrsiPrikaz narrows eZgolNamal only when exactly one
            ' of them is checked.
            NovGroupCheckBox(grboxPecati, MojTabOsnoven, "p-pecati")
            DodPoleCheckBox("p-zgol", chZgol)
            DodPoleCheckBox("p-namal", chNamal)
            ZavrsiGroupCheckBox(190)

            NovGroup(grboxSelect, MojTabOsnoven, "prazen")
            DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPole("Lokacija", 10, lblLok, txtLok)

            ZavrsiGroup(400)

        ElseIf sEtik = "Kalk" Then
            ' Prikaz na podatocite koi se dolu vo kalkulacii i popisi 
            NovBezGroup()

            Nadolutekme(0.01)

            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
            DodPoleMe("m-rbr", 3, lblRbr, txtRBr)
            DodPoleMeDesnoTxt(1, 3, lblRbr, txtRBrDo)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)
            DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)

            ZavrsiNovBezGroup()

            ' Caption-based price buttons are added only when their TekParam caption is not blank.
            ' Buttons not added stay on the form object and can still be checked from code.
            NovGroupRadio(grboxKojaCena, MojTabOsnoven, "m-cena")
            DodPoleRadio("p-po_dok", rbKatal)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpe)
            End If
            DodPoleRadio("p-ceni_kasa", rbCenaKasa)
            ' The KojaCena.Kataloska choice from the receipt document exists only in "Kalk".
            DodPoleRadio("p-katal_cena", rbKatalOdPriemDok)
            ZavrsiGroupRadio(190)

            ''za ona so pecati

            NovGroupRadio(grboxPecati, MojTabOsnoven, "p-pecati")
            DodPoleRadio("p-site_ceni", optSiteCeni)
            DodPoleRadio("p-zgol_ceni", optZgolCeni)
            DodPoleRadio("p-nam_ceni", optNamCeni)
            ZavrsiGroupRadio(190)


            ''mok za stara cena
            NovBezGroup()

            Nadolutekme(0.01)

            ' Only "Kalk" asks for this second unit, which is passed to PecEtikNov as txtPrOrgEd.
            DodPoleOpisMe("p-org_ed_prim", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)

            ZavrsiNovBezGroup()

            NovGroupRadio(grboxKojaCenaSt, MojTabOsnoven, "stara_cena")
            DodPoleRadio("p-po_dok", rbKatalSt)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1St)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2St)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3St)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpeSt)
            End If

            ZavrsiGroupRadio(190)
        ElseIf sEtik = "Zal" Then
            ' Prikaz na site koi se dolu vo zaliha 

            NovBezGroup()


            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2, 10)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)

            ''za grupi
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

            ' The "starts with" checkbox and its place-count field appear only when PocnuvaSo is
            ' "D".
            If PocnuvaSo = "D" Then
                DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
            End If

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            If PocnuvaSo = "D" Then
                DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
            End If
            DodPoleMe("Lokacija", 10, lblLok, txtLok) ''mora vo baza edno pole da postoi
            ZavrsiNovBezGroup()


            ' In "Zal" this group holds the stock-quantity checkbox together with the four stock
            ' filter buttons.
            NovGroupRadio(grboxKoiArt, MojTabOsnoven, "prazen")


            DodPoleCheckBox("p-etik_pozal", chKolicPoZaliha)

            DodPoleRadio("m-za_site", optSite)
            DodPoleRadio("p-nenula", optNeNula)
            DodPoleRadio("p-poz", optPoz)
            DodPoleRadio("p-neg", optNeg)
            ' NeNula is the default filter, so without user action only articles with non-zero
            ' stock are selected.
            optNeNula.Checked = True


            ZavrsiGroupRadio(190)


            NovGroupRadio(grboxKojaCena, MojTabOsnoven, "m-cena")
            DodPoleRadio("p-katal_cena", rbKatal)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpe)
            End If
            DodPoleRadio("p-ceni_kasa", rbCenaKasa)
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxKojaCenaSt, MojTabOsnoven, "stara_cena")
            DodPoleRadio("p-katal_cena", rbKatalSt)
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1St)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2St)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3St)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpeSt)
            End If
            ' rbCenaKasaSt is added only in "Zal", so ePecCenaKasaSt can become DaNe.Da only
            ' there.
            DodPoleRadio("p-ceni_kasa", rbCenaKasaSt)
            ZavrsiGroupRadio(190)
        ElseIf sEtik = "Nar" Then
            'Prikaz na narackite
            NovBezGroup()
            Nadolutekme(0.01)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("m-SifNar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
            DodPoleMe("p-br_naracka", 6, lblBrDok, txtBrDok)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)
            ' The label text comes from AltIm.NajdiOpcImeMaska; the field value is passed trimmed
            ' to the "Nar" PecEtikNov call.
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-alt_ime"), 15, lblAltIme2, txtAltIme2)
            DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)
            ZavrsiNovBezGroup()

            NovGroupRadio(grboxKojaCenaNar, MojTabOsnoven, "m-cena")
            ' The pre-checked button depends on KojaCenaNar, which DrugoLoad reads.
            DodPoleRadio("cena_od_nar", optCenaOdNar)
            DodPoleRadio("tekcena", optTekCena)

            ZavrsiGroupRadio(190)

        End If

        ' The coordinates tab is added in every mode, after the mode-specific page.
        NovTabEden("p-koordinati", MojTabProba, MojTabCel)

        NovContainer(MojTabProba)

        MojTabProba.Controls.AddRange(New Control() {cmdXML, grd_Data})

        DefContainer()

    End Sub


    ' Pomosni sluzbi za pecateweto
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' A unit restriction from Zemi fixes the unit and makes it read-only. Otherwise the field
        ' gets TekParam.DefOrg, or "1" when that is empty.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
        Else
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If

        txtBrEtik.Text = "1"

        ' Image.FromFile throws if the icon file is missing from PatekaExe.
        cmdPrikazi.Image = Image.FromFile(PatekaExe & "printers2.ico")

        cmdPrikazi.Text = resTek.GetStrRob("p-pecati")
        chSamoNaZal.Text = resTek.GetStrRob("p-kolic_razl_odnula")

        ' This move works together with the one further down: in "Zal" the group moves up 220 and
        ' then down 205, a net 15 pixels up. Other modes move up 140, and "Razl" is left as it is.
        If sEtik = "Zal" Then
            grboxKoiArt.Top = grboxKoiArt.Top - 220
        ElseIf sEtik = "Razl" Then
        Else
            grboxKoiArt.Top = grboxKoiArt.Top - 140
        End If

        chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")

        If sEtik = "Razl" Then
            lblBrEtik.Text = resTek.GetStrRob("p-br_lab1")
        End If

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        ' radiobuttons
        chPoIzbor.Text = resTek.GetStrRob("p-po_izbor")

        rbKatal.Font = New Font(fontTek, 10)
        rbKatalSt.Font = New Font(fontTek, 10)

        ' For one company code the second caption price is the default for both current and old
        ' price, even when that button was not added because its caption is blank.
        If KojaFirma = "TAC" Then
            rbCenaNsl2.Checked = True
            rbCenaNsl2St.Checked = True
        Else
            rbKatal.Checked = True
            rbKatalSt.Checked = True
        End If

        ' Caption buttons take their text from the TekParam price captions, the same values
        ' NacrtajEkran tested to decide whether to add them.
        rbCenaNsl1.Font = New Font(fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Font(fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New Font(fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New Font(fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe

        rbCenaNsl1St.Font = New Font(fontTek, 10)
        rbCenaNsl1St.Text = TekParam.CenaNaslov1
        rbCenaNsl2St.Font = New Font(fontTek, 10)
        rbCenaNsl2St.Text = TekParam.CenaNaslov2
        rbCenaNsl3St.Font = New Font(fontTek, 10)
        rbCenaNsl3St.Text = TekParam.CenaNaslov3
        rbCenaSpeSt.Font = New Font(fontTek, 10)
        rbCenaSpeSt.Text = TekParam.CenaNaslovSpe


        ' "Kalk" keeps the positions NacrtajEkran gave. "Razl" and "Nar" put the price group level
        ' with grboxKoiArt and 10 pixels to its right.
        If sEtik = "Kalk" Then
        ElseIf sEtik = "Zal" Then
            grboxKoiArt.Top = grboxKoiArt.Top + 205
            grboxKojaCena.Top = grboxKojaCena.Top - 20

        Else
            grboxKojaCena.Top = grboxKoiArt.Top
            grboxKojaCena.Left = grboxKoiArt.Left + grboxKoiArt.Width + 10
        End If

        ' The test button sits 40 pixels right of cmdKraj, on the same row, and stays anchored to
        ' the bottom left.
        With cmdTest
            .Text = resTek.GetStrRob("p-test_etik")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup

            .Image = Image.FromFile(PatekaExe & "58.ico")

            .Top = cmdKraj.Top
            .Left = cmdKraj.Left + cmdKraj.Width + 40
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        End With

        ' With optSiteCeni checked, eZgolNamalCeni stays DaNe.Nisto in IzvrsiPrikaz.
        optSiteCeni.Checked = True

        ' The old-price group is placed level with the current-price group and 10 pixels to its
        ' right.
        If sEtik = "Zal" Then
            grboxKojaCenaSt.Top = grboxKojaCena.Top
            grboxKojaCenaSt.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10

        Else
            grboxKojaCenaSt.Top = grboxKojaCena.Top
            grboxKojaCenaSt.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10

        End If

        chZgol.Checked = True
        chNamal.Checked = True

        ' Hides the base form's output choices and shrinks their group by 70 pixels, leaving only
        ' printing.
        btnEkran.Visible = False
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False
        btnTxt.Visible = False
        grpKadePrikazi.Height = grpKadePrikazi.Height - 70
        grpKadePrikazi.Text = ""

        ''xml

        opt902.Checked = True
        ' The grid is sized here, and cmdXML is placed 20 pixels below it, so the size must be set
        ' first.
        grd_Data.Width = 420
        grd_Data.Height = 200

        With cmdXML
            .Text = resTek.GetStrRob("p-zap_koord")
            .TabIndex = 102
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup

            .Image = Image.FromFile(PatekaExe & "67.ico")

            .Top = grd_Data.Top + grd_Data.Height + 20
            .Left = grd_Data.Left + 20
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        End With

        With cboPrinteri
            .Left = cmdPrikazi.Left
            ' The printer list sits 80 pixels above cmdDirPecati, aligned with cmdPrikazi.
            .Top = cmdDirPecati.Top - 80
            .Width = 250
            .Height = 25
            .Font = New Font(fontTekNum, 10)
        End With

        If KojaCenaNar = "T" Then
            optTekCena.Checked = True
        Else
            optCenaOdNar.Checked = True
        End If

        ' The order preview button exists only in "Nar", placed 10 pixels under the order price
        ' group.
        If sEtik = "Nar" Then
            With cmdPrikNar
                .Location = New Point(grboxKojaCenaNar.Left, grboxKojaCenaNar.Top + grboxKojaCenaNar.Height + 10)
                .Size = New Size(120, 35)
                .Text = resTek.GetStrRob("pregled")
                .TabStop = False
                .BackColor = Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                MojTabOsnoven.Controls.Add(cmdPrikNar)
            End With
        End If

        ' PocKurs starts at 0 and is given as the last argument of the rate lookup for the server
        ' date. Its value after the call is shown in txtKurs, which the user cannot edit.
        If VrziValutaEtik.Trim <> "" Then
            txtKurs.ReadOnly = True

            Dim PocKurs As Decimal = 0

            BazaKrsVaznost.DajKursZaDatum(VrziValutaEtik.Trim, DatVre.DatumNaServerot(True), 0.0, 0.0, PocKurs)

            txtKurs.Text = Konv.ObjVoStr(PocKurs)
        End If
        ' Run last, after every control has its position and text.
        PopolniPrinteri()
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives fixed Name values to four controls.
    ''' </summary>
    Private Sub IminjataPostavi()

        opt902.Name = "o902"
        opt903.Name = "o903"
        opt904.Name = "o904"
        txtTipNar.Name = "tTipNar"

    End Sub

    ''' <summary>
    ''' Adds an empty entry first, then one entry per installed printer. With two printers the list
    ''' has three items, and index 0 is the empty choice.
    ''' </summary>
    Private Sub PopolniPrinteri()
        Dim cena As Integer
        Dim pd As New System.Drawing.Printing.PrintDocument()

        cena = 0

        Dim instPrinter As String = ""
        cboPrinteri.Items.Add(instPrinter)

        For cena = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            instPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(cena)
            cboPrinteri.Items.Add(instPrinter)
        Next

        pd = Nothing
    End Sub

    ''' <summary>
    ''' Returns focus to the unit field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    ''' <summary>
    ''' Turns the screen state into the arguments of one PecEtikNov constructor, picked by sEtik.
    ''' mRes is True, so each "= mRes" test simply checks whether the control is checked. The
    ''' PecEtikNov objects are not used after construction, so each mode's output comes from
    ''' constructing them.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim mRes As Boolean = True

        Dim strBrDok As String = ""
        Dim strBrDokDo As String = ""
        Dim Podredi2 As Podreduvanje

        Dim strPoDok As String
        Dim strNisPar As String = ""
        Dim strRBrOd As String

        Dim eKojaZaliha As KojaZaliha

        ' Defaults used when no control changes them: both increase and decrease, DaNe.Da for tax,
        ' and DaNe.Ne for every flag.
        Dim eZgolNamal As ZgolemNamal = ZgolemNamal.ZgolNamal
        Dim eDaliSoDDV As DaNe = DaNe.Da

        Dim lArtOd As Integer = 0
        Dim lArtDo As Integer = 0

        Dim eSamoNaZal As DaNe = DaNe.Ne
        Dim eKolicPoDok As DaNe = DaNe.Ne
        Dim eKolicPoZaliha As DaNe = DaNe.Ne
        Dim ePocnuvaSo As DaNe = DaNe.Ne

        Dim strKolkuMesta As String = "6"
        Dim eKojaCena As KojaCena = KojaCena.Osnovna

        Dim PrintName As String

        Dim eKojaCenaSt As KojaCena = KojaCena.Osnovna


        ' DaNe.Nisto stands for optSiteCeni, which has no branch below.
        Dim eZgolNamalCeni As DaNe = DaNe.Nisto

        Dim eKolkuEtiketi As Integer

        Dim ePecCenaKasa As DaNe
        Dim ePecCenaKasaSt As DaNe

        Dim bCenaSoDDV As DaNe

        ePecCenaKasa = DaNe.Ne
        ePecCenaKasaSt = DaNe.Ne

        bCenaSoDDV = DaNe.Ne

        ' An empty printer choice gives PrintName "".
        PrintName = cboPrinteri.Text.Trim

        If chKolicPoDok.Checked = mRes Then
            eKolicPoDok = DaNe.Da
        End If
        If chKolicPoZaliha.Checked = mRes Then
            eKolicPoZaliha = DaNe.Da
        End If
        If chSamoNaZal.Checked = mRes Then
            eSamoNaZal = DaNe.Da
        End If

        If optZgolCeni.Checked = mRes Then
            eZgolNamalCeni = DaNe.Da
        ElseIf optNamCeni.Checked = mRes Then
            eZgolNamalCeni = DaNe.Ne
        End If

        If rbCenaKasa.Checked = mRes Then
            ePecCenaKasa = DaNe.Da
        End If

        If rbCenaKasaSt.Checked = mRes Then
            ePecCenaKasaSt = DaNe.Da
        End If

        ' Read here for every mode, but "Nar" passes Konv.ObjVoInt of the same text instead.
        eKolkuEtiketi = CInt(txtBrEtik.Text)

        ' Only one current-price source is taken, in the order of this chain; rbCenaKasa is
        ' recorded separately in ePecCenaKasa.
        If rbCenaNsl1.Checked = mRes Then
            eKojaCena = KojaCena.DogCena
        ElseIf rbCenaNsl2.Checked = mRes Then
            eKojaCena = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = mRes Then
            eKojaCena = KojaCena.GotCena
        ElseIf rbCenaSpe.Checked = mRes Then
            eKojaCena = KojaCena.SpeCena
        ElseIf rbKatalOdPriemDok.Checked = mRes Then
            eKojaCena = KojaCena.Kataloska
        End If
        ' Same mapping for the old price, without a Kataloska case; rbKatalSt leaves
        ' KojaCena.Osnovna.
        If rbCenaNsl1St.Checked = mRes Then
            eKojaCenaSt = KojaCena.DogCena
        ElseIf rbCenaNsl2St.Checked = mRes Then
            eKojaCenaSt = KojaCena.MalCena
        ElseIf rbCenaNsl3St.Checked = mRes Then
            eKojaCenaSt = KojaCena.GotCena
        ElseIf rbCenaSpeSt.Checked = mRes Then
            eKojaCenaSt = KojaCena.SpeCena
        End If

        ' The rate is fetched again for the server date on every print, not read from txtKurs.
        ' Without a configured currency Kurs stays 0.
        If VrziValutaEtik.Trim <> "" Then
            BazaKrsVaznost.DajKursZaDatum(VrziValutaEtik.Trim, DatVre.DatumNaServerot(True), 0.0, 0.0, Kurs)

        End If

        If sEtik = "Razl" Then
            ' strPoDok carries the chosen date converted to a string.
            strPoDok = Convert.ToString(txtOd.Value)

            If opt902.Checked = mRes Then
                strNisPar = "'" & opt902.Text.Trim & "',"
            End If
            If opt903.Checked = mRes Then
                strNisPar = strNisPar & "'" & opt903.Text.Trim & "',"
            End If
            If opt904.Checked = mRes Then
                strNisPar = strNisPar & "'" & opt904.Text.Trim & "',"
            End If

            ' Drops the trailing comma of the quoted list. For example, boxes with texts A and B
            ' give "'A','B',", which becomes "'A','B'". With none checked it stays empty, and
            ' PecEtikNov asks for a change code.
            If strNisPar <> "" Then strNisPar = strNisPar.Remove(Len(strNisPar) - 1, 1)

            ' If only the lower document number is given, it becomes the upper one too: "15" and
            ' blank give the range 15 to 15.
            strBrDok = txtBrDok.Text
            strBrDokDo = txtBrDokDo.Text

            If strBrDok.Trim <> "" AndAlso strBrDokDo.Trim = "" Then
                strBrDokDo = strBrDok
            End If
            eDaliSoDDV = DaNe.Da
            Podredi2 = Podreduvanje.PoSifra
            ' Both checked, or both unchecked, keep ZgolemNamal.ZgolNamal. Only increase checked
            ' gives Zgolemuvanje, and only decrease checked gives Namaluvanje.
            If chZgol.Checked = mRes And chNamal.Checked = False Then
                eZgolNamal = ZgolemNamal.Zgolemuvanje
            ElseIf chZgol.Checked = False And chNamal.Checked = mRes Then
                eZgolNamal = ZgolemNamal.Namaluvanje
            End If

            ' The layout path is PatekaXML joined with ImeXML; if no layout was chosen, it is just
            ' the folder.
            Dim pRazl As New PecEtikNov(Me, txtOrgEd.Text.Trim, strPoDok, strRBrOd, txtArtOd.Text.Trim,
                                    txtArtDo.Text.Trim, txtKom.Text.Trim, Podredi2, txtGr.Text.Trim,
                                    txtPodg.Text.Trim, txtLok.Text.Trim, strNisPar,
                                    eZgolNamal, eDaliSoDDV, eKolkuEtiketi, eSamoNaZal,
                                    PatekaXML & ImeXML, txtSifraDok.Text, strBrDok, strBrDokDo, DaNe.Ne, PrintName, Kurs)

        ElseIf sEtik = "Kalk" Then
            ' When ItiDali is "D", "Kalk" goes to MaskNarPak.PecatiOdnadvor instead. That call
            ' gets only the unit, document and row range, not the label count, prices, printer or
            ' rate.
            If TekParam.ItiDali = "D" Then
                MaskNarPak.PecatiOdnadvor(txtOrgEd.Text.Trim, txtSifraDok.Text, txtBrDok.Text, txtRBr.Text, txtRBrDo.Text, Me)
            Else
                Dim pKalk As New PecEtikNov(Me, txtOrgEd.Text.Trim, txtSifraDok.Text.Trim, txtBrDok.Text.Trim, txtPrOrgEd.Text.Trim,
                                            eKolkuEtiketi, PatekaXML & ImeXML, eKolicPoDok, eKojaCena,
                                            txtRBr.Text, txtRBrDo.Text, eZgolNamalCeni, ePecCenaKasa,
                                            eKojaCenaSt, PrintName, Kurs)
            End If

        ElseIf sEtik = "Zal" Then

            If chPoIzbor.Checked = False Then

                If chPocnuvaSo.Checked = mRes Then
                    ePocnuvaSo = DaNe.Da
                    strKolkuMesta = txtKolkuMesta.Text
                End If

                ' The range check is skipped for the fixed company code and when AlfaKatart is
                ' "D". Otherwise both bounds go through Convert.ToInt32, so they must be numeric
                ' codes.
                If KojaFirma <> "TAC" AndAlso TekParam.AlfaKatart <> "D" Then
                    If txtArtOd.Text.Trim <> "" Then

                        lArtOd = Convert.ToInt32(txtArtOd.Text)
                    Else
                        lArtOd = 0
                    End If
                    If txtArtDo.Text.Trim <> "" Then

                        lArtDo = Convert.ToInt32(txtArtDo.Text)
                    Else
                        lArtDo = 999999
                    End If

                    ' Blank bounds give 0 to 999999, a span of 999999 that needs confirmation
                    ' through Msg.Norrelor. 10 to 60 (span 50) prints without asking, and 120 to
                    ' 100 (span -20) leaves without printing.
                    If lArtDo - lArtOd > 100 Then
                        If Not Msg.Norrelor("pec-etik", "", DaNe.Da) Then
                            Exit Sub
                        End If
                    ElseIf lArtDo - lArtOd < 0 Then
                        Exit Sub
                    End If
                End If

                ' Any state not caught by the first three buttons falls to Negativni.
                If optSite.Checked = mRes Then
                    eKojaZaliha = KojaZaliha.Site
                ElseIf optNeNula.Checked = mRes Then
                    eKojaZaliha = KojaZaliha.NeNula
                ElseIf optPoz.Checked = mRes Then
                    eKojaZaliha = KojaZaliha.Pozitivni
                Else
                    eKojaZaliha = KojaZaliha.Negativni
                End If
                Podredi2 = Podreduvanje.PoSifra
                ' The trimmed article texts are passed, not the parsed integers; the two empty
                ' strings fill fixed parameters of this overload.
                Dim pZal As New PecEtikNov(Me, txtOrgEd.Text.Trim, eKojaZaliha, txtArtOd.Text.Trim, txtArtDo.Text.Trim,
                                           txtKom.Text.Trim, Podredi2, txtGr.Text.Trim, txtPodg.Text.Trim,
                                           txtLok.Text.Trim, eKolkuEtiketi, PatekaXML & ImeXML, ePocnuvaSo, strKolkuMesta,
                                           eKojaCena, eKolicPoZaliha, ePecCenaKasa, eKojaCenaSt, ePecCenaKasaSt, PrintName, "", "", Kurs)
            End If
        ElseIf sEtik = "Nar" Then
            ' "Nar" replaces the earlier price choice: the current price gives KojaCena.Krajna,
            ' and the price from the order gives KojaCena.Kataloska.
            If optTekCena.Checked = mRes Then
                eKojaCena = KojaCena.Krajna
            Else
                eKojaCena = KojaCena.Kataloska
            End If
            ''kurs i Printer
            Dim pNar As New PecEtikNov(Me, txtOrgEd.Text, txtTipNar.Text, txtBrDok.Text, Konv.ObjVoInt(txtBrEtik.Text), eKolicPoDok,
                                       eKojaCena, PatekaXML & ImeXML, PrintName, txtAltIme2.Text.Trim, Kurs)
        End If

        ' Reached only when no Exit Sub ran in the "Zal" range check.
        PecEtik.bTestEtiketa = DaNe.Ne

    End Sub
    ''' <summary>
    ''' A subgroup code shorter than six characters ticks chPocnuvaSo when PocnuvaSo is "D". For
    ''' example, "12" ticks it and "123456" leaves it as it is; the box is never unticked here.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated

        If txtPodg.Text.Trim <> "" AndAlso Len(txtPodg.Text.Trim) < 6 AndAlso PocnuvaSo = "D" Then
            chPocnuvaSo.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Must be set before NacrtajEkran and ImeInterno use sEtik.
    ''' </summary>
    Public Property Etik() As String
        Get
            Return sEtik
        End Get
        Set(ByVal Value As String)
            sEtik = Value
        End Set
    End Property

#End Region

#Region "Polni artikli"
    ''' <summary>
    ''' For each non-empty article code in lstArt it runs sp_EtiketiArt for the unit in txtOrgEd.
    ''' For every row returned it appends one KojTekstEtiketa element per requested label. Prices
    ''' are computed with and without tax from the selected price column.
    ''' </summary>
    Private Function PolniArtStruktura() As Boolean
        Dim mRes As Boolean = True
        ' count is the last zero-based row, and Pole takes redica + 1 because lstArt rows start at
        ' 1.
        Dim count As Integer = lstArt.BrojNaRedici - 1
        Dim redica As Integer
        Dim intArtCount As Integer
        Dim IDLab As Integer
        Dim strArtSifra As String = ""
        Dim intTotalArtCount As Integer = 0

        Dim SoDanocna1 As String
        Dim SoDanocna2 As String
        Dim cenaSoDDV As String
        Dim cmd As New SqlCommand

        SoDanocna2 = TekParam.Cena2SoDanok.ToString.Trim
        SoDanocna1 = TekParam.Cena1SoDanok.ToString.Trim

        ' Uses the tax flag of the selected caption price. rbKatal does not use this value; it
        ' reads each row's DanCena instead.
        cenaSoDDV = "N"
        If rbCenaNsl1.Checked = mRes Then
            cenaSoDDV = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf rbCenaNsl2.Checked = mRes Then
            cenaSoDDV = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf rbCenaNsl3.Checked = mRes Then
            cenaSoDDV = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf rbCenaSpe.Checked = mRes Then
            cenaSoDDV = TekParam.CenaSpeSoDanok.ToString.Trim

        End If


        If count >= 0 Then

            ' Both counters start at -1 so the first increment gives index 0. intTotalArtCount
            ' runs over all articles and copies.
            intTotalArtCount = -1
            intArtCount = -1


            For redica = 0 To count
                If lstArt.Pole("Sifra", redica + 1).Trim <> "" Then

                    intArtCount = intArtCount + 1
                    strArtSifra = lstArt.Pole("Sifra", redica + 1).Trim


                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_EtiketiArt"

                        .Parameters.Clear()
                        ' Convert.ToInt16 requires the unit text to be numeric.
                        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(txtOrgEd.Text)))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", strArtSifra))
                    End With ' cmd


                    Dim dr As SqlDataReader = cmd.ExecuteReader
                    While dr.Read()

                        ' With 3 in txtBrEtik and two rows returned, six elements are appended for
                        ' this article.
                        For IDLab = 1 To Konv.ObjVoInt(txtBrEtik.Text)

                            intTotalArtCount = intTotalArtCount + 1
                            ' The array grows by one element per label. On a later call the index
                            ' starts again at 0, so ReDim Preserve shrinks the array to that index
                            ' and the elements are refilled from the start.
                            If KojTekstEtiketa Is Nothing Then
                                ReDim KojTekstEtiketa(intTotalArtCount)
                            Else
                                ReDim Preserve KojTekstEtiketa(intTotalArtCount)
                            End If
                            With KojTekstEtiketa(intTotalArtCount)
                                .bSif_art = Konv.ObjVoStr(dr.Item("Sifra_Art")).Trim
                                .bSif_bar = Konv.ObjVoStr(dr.Item("Nom")).Trim
                                .bImeart = UCase(Konv.ObjVoStr(dr.Item("ImeArt"))).Trim
                                .bImeart2 = UCase(Konv.ObjVoStr(dr.Item("ImeArt2"))).Trim
                                .bImaKomerc = Konv.ObjVoDouble(dr.Item("ImaKomerc"))
                                .bDDVProc = Konv.ObjVoDouble(dr.Item("ProcOsn"))

                                If rbKatal.Checked = mRes Then
                                    .bCena = Konv.ObjVoDouble(dr.Item("Cena"))
                                    If Konv.ObjVoStr(dr.Item("DanCena")) = "D" Then
                                        ' A price that already includes tax is divided out and one
                                        ' that excludes tax is multiplied up. With 18 percent, 118
                                        ' including tax gives 100 and 118, and 100 excluding tax
                                        ' gives 100 and 118.
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("Cena")) / (1 + (.bDDVProc) / 100), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("Cena")), 2)
                                    Else
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("Cena")), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("Cena")) * (1 + (.bDDVProc) / 100), 2)
                                    End If
                                ElseIf rbCenaNsl1.Checked = mRes Then
                                    .bCena = Konv.ObjVoDouble(dr.Item("DogCena"))
                                    If cenaSoDDV = "D" Then
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("DogCena")) / (1 + (.bDDVProc) / 100), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                                    Else
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("DogCena")) * (1 + (.bDDVProc) / 100), 2)
                                    End If
                                ElseIf rbCenaNsl2.Checked = mRes Then
                                    .bCena = Konv.ObjVoDouble(dr.Item("MalCena"))
                                    If cenaSoDDV = "D" Then
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("MalCena")) / (1 + (.bDDVProc) / 100), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                                    Else
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("MalCena")) * (1 + (.bDDVProc) / 100), 2)
                                    End If
                                ElseIf rbCenaNsl3.Checked = mRes Then
                                    .bCena = Konv.ObjVoDouble(dr.Item("GotCena"))
                                    If cenaSoDDV = "D" Then
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("GotCena")) / (1 + (.bDDVProc) / 100), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("GotCena")), 2)
                                    Else
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("GotCena")), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("GotCena")) * (1 + (.bDDVProc) / 100), 2)
                                    End If
                                ElseIf rbCenaSpe.Checked = mRes Then
                                    .bCena = Konv.ObjVoDouble(dr.Item("SpeCena"))
                                    If cenaSoDDV = "D" Then
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("SpeCena")) / (1 + (.bDDVProc) / 100), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("SpeCena")), 2)
                                    Else
                                        .bCenaBezDDV = Round(Konv.ObjVoDouble(dr.Item("SpeCena")), 2)
                                        .bCenaSoDDV = Round(Konv.ObjVoDouble(dr.Item("SpeCena")) * (1 + (.bDDVProc) / 100), 2)
                                    End If
                                End If


                                ' Package price is the taxed unit price times ImaKomerc, rounded
                                ' to two places; for example 118 times 6 gives 708.
                                .bCenaPak = Round(.bCenaSoDDV * .bImaKomerc, 2)

                                ' MalCena and DogCena are always stored including tax, whatever
                                ' price was selected. Their own caption tax flags decide whether
                                ' to multiply: untaxed 100 at 18 percent becomes 118.
                                If SoDanocna2 = "D" Then
                                    .bMalCena = Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                                Else
                                    .bMalCena = Round(Konv.ObjVoDouble(dr.Item("MalCena")) * (1 + (.bDDVProc) / 100), 2)


                                End If
                                If SoDanocna1 = "D" Then
                                    .bDogCena = Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                                Else
                                    .bDogCena = Round(Konv.ObjVoDouble(dr.Item("DogCena")) * (1 + (.bDDVProc) / 100), 2)


                                End If
                            End With
                        Next IDLab
                    End While
                    ' The reader is closed before the next article, because the same command and
                    ' connection are used again.
                    dr.Close()

                End If
            Next redica
        End If

    End Function
#End Region

#Region " XML "

    ''' <summary>
    ''' Prints through the same path as the print button, but marked as a test label.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        ' The flag must be set before IzvrsiPrikaz runs, and is cleared again after it, also when it
        ' returns early.
        PecEtik.bTestEtiketa = DaNe.Da
        IzvrsiPrikaz()
        PecEtik.bTestEtiketa = DaNe.Ne

    End Sub

    ''' <summary>
    ''' Discards any previous DataSet and reads the layout file into a new one. A read error is
    ''' ignored, which leaves an empty DataSet bound to the grid. Nothing happens while no layout is
    ''' selected.
    ''' </summary>
    Private Sub PodigniXML()

        If ImeXML = "" Then Exit Sub

        If IsNothing(oDS) Then
            oDS = New DataSet
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet
        End If
        Try
            oDS.ReadXml(PatekaXML & ImeXML)
        Catch
        End Try


        ' The grid is always bound to the DataSet just created, passing through Nothing when it
        ' was already bound.
        If IsNothing(grd_Data.DataSource) Then
            grd_Data.DataSource = oDS
        Else
            grd_Data.DataSource = Nothing
            grd_Data.DataSource = oDS
        End If
    End Sub

    ''' <summary>
    ''' Writes the grid contents over the current layout file and then releases oDS. With no layout
    ''' loaded oDS is Nothing, and there is nothing to write.
    ''' </summary>
    Private Sub PromeniXML()

        If IsNothing(oDS) Then Exit Sub
        ' Pending row states are accepted before the file is written.
        oDS.AcceptChanges()
        Try
            ' A write error is ignored; the DataSet is disposed either way.
            oDS.WriteXml(PatekaXML & ImeXML)

        Catch ex As Exception
        End Try
        oDS.Dispose()
        oDS = Nothing
    End Sub

    ''' <summary>
    ''' Saves first, then reloads from disk, so the grid shows what the file holds after the write.
    ''' </summary>
    Private Sub cmdXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdXML.Click

        PromeniXML()
        PodigniXML()
    End Sub

    ''' <summary>
    ''' Fires for the button losing the check as well as the one gaining it; only the newly checked
    ''' one sets ImeXML and reloads the grid.
    ''' </summary>
    Private Sub OPT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim radio As OpstRadioButton

        radio = CType(sender, OpstRadioButton)

        If radio.Checked = True Then
            ImeXML = radio.Text.Trim & ".xml"
            PodigniXML()
        End If

    End Sub


    ''' <summary>
    ''' Shows orders from the 15 days before today through today for the entered unit, with all
    ''' order types. The chosen order's unit, type and number are then copied into the fields.
    ''' </summary>
    Private Sub cmdPrikNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikNar.Click

        Dim cmd As New SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglNarKratok"

            .Parameters.Clear()

            ' An empty unit is sent as DBNull; otherwise it is the integer from Konv.ObjVoInt.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", DBNull.Value, Konv.ObjVoInt(txtOrgEd.Text))))

            .Parameters.Add(New SqlParameter("@Koi_TipNar", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Od", DateTime.Today.AddDays(-15)))
            .Parameters.Add(New SqlParameter("@Datum_Do", DateTime.Today))

            ' Only the value "N" adds @Realiz; for any other value the parameter is left out.
            If cmdPrikNarSamoNerealiz = "N" Then
                .Parameters.Add(New SqlParameter("@Realiz", "N"))
            End If

        End With

        Dim frm As frmMatic
        Dim mSifCel As String

        ' The modal dialog returns its choice in Sifra, which is read before the form is closed.
        frm = New frmMatic("NARACKI", cmd)
        frm.ShowDialog()
        If Not (frm.NarednaForma Is Nothing) Then
            oForm.ActiveControl = frm.NarednaForma
        End If
        mSifCel = frm.Sifra
        frm.Close()

        Dim dr As SqlDataReader
        Dim intNarID As Integer

        ' An empty Sifra means nothing was chosen, and the fields are left unchanged.
        If mSifCel <> "" Then
            intNarID = Konv.TxtVoInt(mSifCel)
            cmd = New SqlCommand

            Try

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniNarackiSkrSoID"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@NarID", intNarID))

                End With ' cmd

                dr = cmd.ExecuteReader

                ' Only the first row is used to fill the unit, order type and order number.
                If dr.Read Then

                    txtOrgEd.Text = Konv.ObjVoStr(dr.Item("Sifra_OE"))
                    txtTipNar.Text = Konv.ObjVoStr(dr.Item("Sifra_Nar"))
                    txtBrDok.Text = Konv.ObjVoStr(dr.Item("Broj_Nar"))

                End If

                dr.Close()

            Catch ex As Exception

                ' dr is still Nothing if ExecuteReader threw, so its Close is guarded by a Try of
                ' its own.
                Try
                    dr.Close()
                Catch Exx As Exception

                End Try

                MessageBox.Show(ex.Message)

            End Try

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Data for one printed label, filled by PolniArtStruktura. bCena holds the raw column value,
    ''' and the other price fields are rounded to two places.
    ''' </summary>
    Public Structure TxtEtik
        Public bSif_art As String
        Public bImeart As String
        Public bImeart2 As String
        Public bSif_bar As String
        Public bCena As Double
        Public bCenaBezDDV As Double
        Public bCenaSoDDV As Double
        Public bCenaPak As Double
        Public bImaKomerc As Double
        Public bImaBroevi As Double
        Public bDDVProc As Double
        Public bDogCena As Double
        Public bMalCena As Double
        Public bGotCena As Double
        Public bSpeCena As Double
    End Structure

End Class
