' Builds the control set for a form that derives from MaskOpst. It creates four OpstEdenTabPage
' pages and many labels, text boxes, check boxes, radio buttons, group boxes and combo boxes, all
' as WithEvents fields so handlers in the rest of the partial class can attach to them. A single
' ErrorProvider is shared by every TugaSifra lookup field, and KomBanSif is read from TekParam
' when the instance is created. The constructor requires a fixed order: the MaskOpst constructor
' runs first, then the field initializers, then InitializeComponent. After that, LokObj is stored
' in MoiDozn, and only then is the txtBrDozn key field built around it together with the four
' navigation buttons.
Partial Public Class MaskDoznakiTX
    Inherits MaskOpst

    ''' <summary>
    ''' This page is built with an empty string, while the three pages below all take "NC", so keep
    ''' each argument with its page if the pages are reordered.
    ''' </summary>
    Private WithEvents MojTabOsn As New OpstEdenTabPage("")
    Private WithEvents MojTabPrv As New OpstEdenTabPage("NC")
    Private WithEvents MojTabVtor As New OpstEdenTabPage("NC")
    Private WithEvents MojTabKoord As New OpstEdenTabPage("NC")

    ''' <summary>
    ''' The value is read once when the instance is created and kept in this field, so a later
    ''' change in TekParam is not seen by an already open form.
    ''' </summary>
    Private KomBanSif As String = TekParam.ZemiStr("kom_banki_sifr")

    ''' <summary>
    ''' This one ErrorProvider instance is passed to every TugaSifra below (txtKom, txtKom2,
    ''' txtVal), so all of them report their errors through the same provider. It is declared above
    ''' them because field initializers run in declaration order.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblSifra As New Label
    Private lblKom As New Label
    Private WithEvents lblImeKom As New Label
    ''' <summary>
    ''' lblImeKom is declared on the line above so it already exists when it is passed here. If the
    ''' two lines were swapped, Nothing would be passed instead of the label.
    ''' </summary>
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv, True)
    Private lblKom2 As New Label
    Private WithEvents lblImeKom2 As New Label
    ''' <summary>
    ''' This uses the same "Komint" and 6 as txtKom, but it has its own label lblImeKom2, so the two
    ''' lookups fill separate labels and do not share state.
    ''' </summary>
    Private WithEvents txtKom2 As New TugaSifra("Komint", 6, lblImeKom2, GreskaProv, True)
    Private lblNalOpis As New Label
    Private WithEvents txtNalOpis As New OpstTextBox
    Private WithEvents txtNalBroj As New OpstTextBox
    Private lblNacPlak As New Label
    Private WithEvents txtNacPlak As New OpstTextBox
    Private WithEvents txtNacSif As New OpstTextBox
    Private lblVoKorist As New Label
    Private WithEvents txtVoKorist As New OpstTextMultBox("N")
    Private WithEvents txtVoKoristSif As New OpstTextBox
    Private lblKojaBanka As New Label
    Private WithEvents txtKojaBanka As New OpstTextMultBox("N")
    Private WithEvents txtKojaBankaSif As New OpstTextBox
    Private lblVal As New Label
    Private lblImeVal As New Label
    ''' <summary>
    ''' lblImeVal is declared just above for the same initializer-order reason as the txtKom pair.
    ''' This lookup uses "KrsLista" with 3, not "Komint" with 6.
    ''' </summary>
    Private WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv, True)
    Private WithEvents lblIznos As New Label
    Private WithEvents txtDatVal As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPecDatVal As New Label
    Private WithEvents chPecDatVal As New OpstCheckBox
    Private lblStavki As New Label

    ''' <summary>
    ''' Five parallel rows, suffixed 1 to 5, start here. Each row has a description box, two more
    ''' text boxes and a NumTextBox amount, so a change to one row's fields normally has to be
    ''' repeated for the other four.
    ''' </summary>
    Private WithEvents txtOpisTr1 As New OpstTextBox
    Private WithEvents txtSifOsn1 As New OpstTextBox
    Private WithEvents txtBrOsn1 As New OpstTextBox
    Private WithEvents txtIzn1 As New NumTextBox
    Private WithEvents txtOpisTr2 As New OpstTextBox
    Private WithEvents txtSifOsn2 As New OpstTextBox
    Private WithEvents txtBrOsn2 As New OpstTextBox
    Private WithEvents txtIzn2 As New NumTextBox
    Private WithEvents txtOpisTr3 As New OpstTextBox
    Private WithEvents txtSifOsn3 As New OpstTextBox
    Private WithEvents txtBrOsn3 As New OpstTextBox
    Private WithEvents txtIzn3 As New NumTextBox
    Private WithEvents txtOpisTr4 As New OpstTextBox
    Private WithEvents txtSifOsn4 As New OpstTextBox
    Private WithEvents txtBrOsn4 As New OpstTextBox
    Private WithEvents txtIzn4 As New NumTextBox
    Private WithEvents txtOpisTr5 As New OpstTextBox
    Private WithEvents txtSifOsn5 As New OpstTextBox
    Private WithEvents txtBrOsn5 As New OpstTextBox
    Private WithEvents txtIzn5 As New NumTextBox

    Private WithEvents lblIznos2 As New Label
    Private WithEvents lblMatBr As New Label
    Private WithEvents lblMatBr2 As New Label
    Private WithEvents lblIznos3 As New Label
    Private WithEvents txtZabeleska As New OpstTextMultBox("N")
    Private lblU As New Label
    Private WithEvents grboxNacPlak As New GroupBox
    Private WithEvents grboxAkr As New GroupBox
    Private WithEvents optPoVid As New OpstRadioButton
    Private WithEvents optSoAkc As New OpstRadioButton
    Private WithEvents optOdloz As New OpstRadioButton
    Private WithEvents optSoNeg As New OpstRadioButton
    Private WithEvents txtVo As New OpstTextBox
    Private WithEvents optTel As New OpstRadioButton
    Private WithEvents optPosta As New OpstRadioButton
    Private WithEvents optAviza As New OpstRadioButton
    Private WithEvents grboxSoSto As New GroupBox
    Private WithEvents grboxDS As New GroupBox
    Private WithEvents grboxPR As New GroupBox
    Private WithEvents grboxPTS As New GroupBox
    Private WithEvents txtNajkasnoDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtPodFirma As New OpstTextBox
    Private WithEvents txtStrBanka As New OpstTextMultBox("N")
    Private WithEvents txtImeKor As New OpstTextMultBox("N")
    Private WithEvents grd_Data As New DataGrid
    Private WithEvents cmdXML As New Button
    Private lblKir As New Label
    Private WithEvents chKir As New OpstCheckBox
    Private lblTrosNaBanki As New Label
    Private WithEvents chTrosNaBankiN As New OpstCheckBox
    Private WithEvents chTrosNaBankiK As New OpstCheckBox
    Private WithEvents chTrosNaBankiP As New OpstCheckBox
    Private WithEvents grbox1 As New GroupBox
    Private lblKontakt As New Label
    Private WithEvents txtKontakt As New OpstTextBox
    Private WithEvents grbox3 As New GroupBox
    Private lblMesto As New Label
    Private WithEvents txtMesto As New OpstTextBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents grbox4 As New GroupBox
    Private lblBrAkr As New Label
    Private WithEvents txtBrAkr As New OpstTextBox
    Private WithEvents grbox5 As New GroupBox
    Private lblDatRokDo As New Label
    Private WithEvents txtDatRokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblMestoRokDo As New Label
    Private WithEvents txtMestoRokDo As New OpstTextBox
    Private WithEvents grbox6 As New GroupBox
    Private lblRok As New Label
    ''' <summary>
    ''' txtRok and txtOdlPlakDen both take the "0+" string argument, while txtOtstapProc further
    ''' down uses the FormatirackiOpcii.NulaKakoBlank option instead. The three numeric fields are
    ''' therefore not configured alike.
    ''' </summary>
    Private WithEvents txtRok As New NumTextBox("0+")
    Private WithEvents grbox7 As New GroupBox
    Private lblChAkr As New Label
    Private WithEvents chNeOtp As New OpstCheckBox
    Private WithEvents chOtp As New OpstCheckBox
    Private WithEvents chNeKonf As New OpstCheckBox
    Private WithEvents chKonf As New OpstCheckBox
    Private WithEvents chNePren As New OpstCheckBox
    Private WithEvents chPren As New OpstCheckBox
    Private WithEvents grbox9 As New GroupBox
    Private lblDatIspor As New Label
    Private WithEvents txtDatIspor As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents grbox11 As New GroupBox
    Private lblChAkr11 As New Label
    Private WithEvents chPoVid As New OpstCheckBox
    Private WithEvents chSoNeg As New OpstCheckBox
    Private WithEvents chOdlPlak As New OpstCheckBox
    Private WithEvents txtOdlPlakDen As New NumTextBox("0+")
    Private WithEvents txtOdlPlakOpis As New OpstTextBox
    Private WithEvents chSoKomb As New OpstCheckBox
    Private WithEvents txtSoKombOpis As New OpstTextBox
    Private WithEvents grbox12 As New GroupBox
    Private lblMestoPriem As New Label
    Private WithEvents txtMestoPriem As New OpstTextBox
    Private WithEvents txtMestoTov As New OpstTextBox
    Private lblMestoIstov As New Label
    Private WithEvents txtPrevozDo As New OpstTextBox
    Private WithEvents txtMestoIstov As New OpstTextBox
    Private WithEvents grbox13 As New GroupBox
    Private lblOtstap As New Label
    Private WithEvents chOtstap As New OpstCheckBox
    Private lblOtstapProc As New Label
    ''' <summary>
    ''' NulaKakoBlank is chosen through the enum-based constructor overload, unlike the
    ''' string-argument NumTextBox fields above.
    ''' </summary>
    Private WithEvents txtOtstapProc As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents grbox14 As New GroupBox
    ''' <summary>
    ''' These and the optPR and optNal/optKor/optDrugoProv fields carry the opt prefix but are
    ''' OpstCheckBox, not OpstRadioButton like optPoVid and its neighbours. The control type itself
    ''' therefore gives them no mutual exclusion.
    ''' </summary>
    Private WithEvents optDSDozv As New OpstCheckBox
    Private WithEvents optDSNedozv As New OpstCheckBox
    Private WithEvents grbox15 As New GroupBox
    Private WithEvents optPRDozv As New OpstCheckBox
    Private WithEvents optPRNedozv As New OpstCheckBox
    Private WithEvents grbox16 As New GroupBox
    Private lblPrezDok As New Label
    Private WithEvents txtPrezDok As New OpstTextMultBox("N")
    Private WithEvents grbox17 As New GroupBox
    Private WithEvents txtStrJaz As New OpstTextMultBox("N")
    Private WithEvents chProf As New OpstCheckBox
    Private WithEvents chDog As New OpstCheckBox
    Private WithEvents chDrugo As New OpstCheckBox
    Private WithEvents txtDrugo As New OpstTextBox
    Private WithEvents txtDrugoBr As New OpstTextBox
    Private WithEvents txtDrugoDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblFOB As New Label
    Private WithEvents txtFOB As New OpstTextBox
    Private WithEvents txtCF As New OpstTextBox
    Private WithEvents txtCIF As New OpstTextBox
    Private WithEvents grbox18 As New GroupBox
    Private WithEvents optNal As New OpstCheckBox
    Private WithEvents optKor As New OpstCheckBox
    Private WithEvents optDrugoProv As New OpstCheckBox
    Private WithEvents txtDrugoProvOpis As New OpstTextBox
    Private WithEvents grbox19 As New GroupBox
    Private WithEvents txtPosZabel As New OpstTextMultBox("N")
    Private WithEvents grbox20 As New GroupBox
    Private WithEvents txtBankObezb As New OpstTextMultBox("N")
    Private lblMesto1450 As New Label
    Private lblMesto1451 As New Label
    Private WithEvents txtMesto1450 As New OpstTextBox
    Private WithEvents txtMesto1451 As New OpstTextBox
    Private WithEvents chPecPrvaStr1451 As New OpstCheckBox
    Private WithEvents chPecAkrBanka1451 As New OpstCheckBox
    ''' <summary>
    ''' lstBan and lstPBan are built with identical arguments, and each is paired with the label
    ''' declared right after it.
    ''' </summary>
    Private WithEvents lstBan As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Ban As New Label
    Private WithEvents lstPBan As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblPSifra_Ban As New Label

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Both conditions are needed. On the finalizer path disposing is False and managed
        ' components must not be touched, and components may be Nothing when no designer component
        ' was ever added.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs on every path, so MaskOpst always gets to release its own resources whatever
        ' the branch above did.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

#Region " Constructor "

    ''' <summary>
    ''' LokObj is used twice: it goes to the base constructor and is also kept in MoiDozn for the
    ''' key field built below.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDoznaki, ByVal AktMoznost As String)
        ' The call to MyBase.New must come first. VB runs all the field initializers above right
        ' after it, so every control already exists when InitializeComponent runs. LokObj, 625,
        ' 610, True and AktMoznost are handed to MaskOpst unchanged.
        MyBase.New(LokObj, 625, 610, True, AktMoznost)

        InitializeComponent()

        ' MoiDozn must be assigned before the next line, because its current value is passed into
        ' the Kluc constructor. Swapping the two lines would hand Kluc whatever MoiDozn held
        ' before.
        MoiDozn = LokObj
        ' txtBrDozn is created last with "Doznaki", 6, MoiDozn and the four buttons cmdNazad,
        ' cmdNapred, cmdPrv and cmdPosleden. These buttons are passed as they stand at this point,
        ' so they must already exist before this line runs.
        txtBrDozn = New Kluc("Doznaki", 6, MoiDozn, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

#End Region

End Class
