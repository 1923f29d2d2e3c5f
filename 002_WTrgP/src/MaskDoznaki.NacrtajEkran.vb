' Declares the controls of a three-tab data-entry form and lays them out in NacrtajEkran using
' layout helpers inherited from MaskOpst. The parameter DoznSlob, read when the instance is
' created, decides the layout of the first tab. When it is "D", the form adds extra name, address,
' IBAN and ID text boxes, a txtKup code row and place/date boxes, and hides txtZabeleska.
' Otherwise it adds the multi-line txtVoKorist and txtKojaBanka boxes. The constructor hands the
' data object to the base class and builds the txtBrDozn key box, and MozeKopceNavig overrides a
' base decision with a fixed False.
Option Strict Off
Option Explicit On
Imports System
Imports WTrgP.modZaednF
Imports WTrgP.modPrv
Partial Public Class MaskDoznaki
    Inherits MaskOpst

    ''' <summary>
    ''' One tab page each for the main fields, the second page of fields and the grid; all three are
    ''' attached to MojTabCel in NacrtajEkran.
    ''' </summary>
    Private WithEvents MojTabOsn As New OpstEdenTabPage("")
    Private WithEvents MojTabPrv As New OpstEdenTabPage("NC")
    Private WithEvents MojTabKoord As New OpstEdenTabPage("NC")

    ''' <summary>
    ''' These three values are read through TekParam.ZemiStr and trimmed once per form instance, as
    ''' field initializers, before the constructor body runs, so a parameter change affects only
    ''' forms opened afterwards.
    ''' </summary>
    Dim DoznPreProces As String = TekParam.ZemiStr("dozn_preproces").Trim
    Dim SifKupNasaFirma As String = TekParam.ZemiStr("sifkup_nasafirma").Trim
    ''' <summary>
    ''' Compared with "D" exactly, so after trimming only an upper-case D switches on the extra
    ''' fields; any other value, including empty, gives the other layout.
    ''' </summary>
    Dim DoznSlob As String = TekParam.ZemiStr("dozn_slob").Trim
    ''' <summary>
    ''' One error provider is shared by every TugaSifra box below; NacrtajEkran ties it to this form
    ''' through ContainerControl.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

#Region "DEKLARACIII"
    Dim lblSifra As New Label
    Dim lblKom As New Label
    Private WithEvents lblImeKom As New Label
    ''' <summary>
    ''' Each TugaSifra box is built with a lookup name, a width value, the label it pairs with and
    ''' the shared GreskaProv, so txtKom, txtKom2 and txtKup each have their own name label.
    ''' </summary>
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv, True)
    Dim lblKom2 As New Label
    Private WithEvents lblImeKom2 As New Label
    Private WithEvents txtKom2 As New TugaSifra("Komint", 6, lblImeKom2, GreskaProv, True)
    Dim lblKup As New Label
    Private WithEvents lblImeKup As New Label
    Private WithEvents txtKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv, True)
    Dim bBeseKup As String = ""
    Dim lblNalOpis As New Label
    Private WithEvents txtNalOpis As New OpstTextBox
    Private WithEvents txtNalBroj As New OpstTextBox
    Dim lblNacPlak As New Label
    Private WithEvents txtNacPlak As New OpstTextBox
    Private WithEvents txtNacSif As New OpstTextBox
    Dim lblVoKorist As New Label
    Private WithEvents txtVoKorist As New OpstTextMultBox("N")
    Private WithEvents txtVoKoristSif As New OpstTextBox
    Dim lblKojaBanka As New Label
    Private WithEvents txtKojaBanka As New OpstTextMultBox("N")
    Private WithEvents txtKojaBankaSif As New OpstTextBox
    Dim lblVal As New Label
    Dim lblImeVal As New Label
    Private WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv, True)
    Private WithEvents lblIznos As New Label
    Private WithEvents txtDatVal As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblPecDatVal As New Label
    Private WithEvents chPecDatVal As New OpstCheckBox
    Dim lblStavki As New Label
    ''' <summary>
    ''' Five numbered rows of item fields: code, number, description and amount; NacrtajEkran lays
    ''' each row out as one DodPoleMe call followed by three to the right.
    ''' </summary>
    Private WithEvents txtOpisTr1 As New StrTextBox(45, "", True, Nothing)
    Private WithEvents txtSifOsn1 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtBrOsn1 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtIzn1 As New NumTextBox
    Private WithEvents txtOpisTr2 As New StrTextBox(45, "", True, Nothing)
    Private WithEvents txtSifOsn2 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtBrOsn2 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtIzn2 As New NumTextBox
    Private WithEvents txtOpisTr3 As New StrTextBox(45, "", True, Nothing)
    Private WithEvents txtSifOsn3 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtBrOsn3 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtIzn3 As New NumTextBox
    Private WithEvents txtOpisTr4 As New StrTextBox(45, "", True, Nothing)
    Private WithEvents txtSifOsn4 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtBrOsn4 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtIzn4 As New NumTextBox
    Private WithEvents txtOpisTr5 As New StrTextBox(45, "", True, Nothing)
    Private WithEvents txtSifOsn5 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtBrOsn5 As New StrTextBox(6, "", True, Nothing)
    Private WithEvents txtIzn5 As New NumTextBox
    Private WithEvents lblIznos2 As New Label
    Private WithEvents lblMatBr As New Label
    Private WithEvents lblMatBr2 As New Label
    Private WithEvents lblIznos3 As New Label
    Private WithEvents txtZabeleska As New OpstTextMultBox("N")
    Dim lblU As New Label
    Private WithEvents txtPodFirma As New OpstTextBox
    Private WithEvents txtMesto As New OpstTextBox
    Private WithEvents txtBrAkr As New OpstTextBox
    Private WithEvents txtVo As New OpstTextBox
    Private WithEvents txtPrevozDo As New OpstTextBox
    Private WithEvents txtFOB As New OpstTextBox
    Private WithEvents txtCF As New OpstTextBox
    Private WithEvents txtCIF As New OpstTextBox
    Private WithEvents chNeOtp As New OpstCheckBox
    Private WithEvents chOtp As New OpstCheckBox
    Private WithEvents chNeKonf As New OpstCheckBox
    Private WithEvents chKonf As New OpstCheckBox
    Private WithEvents chNePren As New OpstCheckBox
    Private WithEvents chPren As New OpstCheckBox
    Private WithEvents grboxAkr As New GroupBox
    Private WithEvents optTel As New OpstRadioButton
    Private WithEvents optPosta As New OpstRadioButton
    Private WithEvents optAviza As New OpstRadioButton
    Private WithEvents grboxSoSto As New GroupBox
    Private WithEvents optDSDozv As New OpstRadioButton
    Private WithEvents optDSNedozv As New OpstRadioButton
    Private WithEvents grboxDS As New GroupBox
    Private WithEvents optPRDozv As New OpstRadioButton
    Private WithEvents optPRNedozv As New OpstRadioButton
    Private WithEvents grboxPR As New GroupBox
    Private WithEvents optPoVid As New OpstRadioButton
    Private WithEvents optSoAkc As New OpstRadioButton
    Private WithEvents optOdloz As New OpstRadioButton
    Private WithEvents optSoNeg As New OpstRadioButton
    Private WithEvents grboxNacPlak As New GroupBox
    Private WithEvents optNal As New OpstRadioButton
    Private WithEvents optKor As New OpstRadioButton
    Private WithEvents grboxPTS As New GroupBox
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatRokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtNajkasnoDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtStrBanka As New OpstTextMultBox("N")
    Private WithEvents txtImeKor As New OpstTextMultBox("N")
    Private WithEvents txtMestoTov As New OpstTextMultBox("N")
    Private WithEvents txtPrezDok As New OpstTextMultBox("N")
    Private WithEvents txtStrJaz As New OpstTextMultBox("N")
    Private WithEvents txtPosZabel As New OpstTextMultBox("N")
    ''' <summary>
    ''' Built with the "0+" argument, unlike the other NumTextBox fields, which use the
    ''' parameterless constructor.
    ''' </summary>
    Private WithEvents txtRok As New NumTextBox("0+")
    Private WithEvents grd_Data As New DataGrid
    Private WithEvents cmdXML As New Button
    Private WithEvents cmdPick As New Button
#Region "DDV"
    Dim lblKir As New Label
    Private WithEvents chKir As New OpstCheckBox
#End Region
    ''' <summary>
    ''' Name, address, IBAN and ID boxes for the detailed layout; the ones that NacrtajEkran places
    ''' are placed only inside its DoznSlob = "D" branches.
    ''' </summary>
    Private WithEvents txtIme1Nalog As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtAdr1Nalog As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtAdr2Nalog As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIBan1Nalog As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIBan2Nalog As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIme1Banka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtAdr1Banka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtAdr2Banka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIBan1Banka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIBan2Banka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIme1Kup As New StrTextBox(100, "", True, Nothing)
    Private WithEvents txtAdr1Kup As New StrTextBox(85, "", True, Nothing)
    Private WithEvents txtAdr2Kup As New StrTextBox(100, "", True, Nothing)
    Private WithEvents txtIBan1Kup As New StrTextBox(85, "", True, Nothing)
    Private WithEvents txtIme1KBanka As New StrTextBox(52, "", True, Nothing)
    Private WithEvents txtAdr1KBanka As New StrTextBox(52, "", True, Nothing)
    Private WithEvents txtAdr2KBanka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtIBan1KBanka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtMestoPec As New StrTextBox(30, "", True, Nothing)
    Private WithEvents txtDatumPec As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtMatBrNalog As New StrTextBox(13, "", True, Nothing)
    Private WithEvents txtMatBrBanka As New StrTextBox(13, "", True, Nothing)
    Dim lblTrosNaBanki As New Label
    Private WithEvents chTrosNaBankiN As New OpstCheckBox
    Private WithEvents chTrosNaBankiK As New OpstCheckBox
    Private WithEvents chTrosNaBankiP As New OpstCheckBox

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The base constructor receives the data object, the access option and fixed size and flag
    ''' arguments before InitializeComponent runs.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDoznaki, ByVal AktMoznost As String)
        MyBase.New(LokObj, 625, 610, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Tuka dodadete bilo koja konstrukcija
        MoiDozn = LokObj
        ' MoiDozn must be assigned first, because Kluc receives it together with the four
        ' navigation buttons; swapping the two lines would hand Kluc the field's earlier value.
        txtBrDozn = New Kluc("Doznaki", 6, MoiDozn, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

        ' Add any initialization after the InitializeComponent() call


    End Sub

#End Region

    ''' <summary>
    ''' Each tab follows the same sequence: NovTabEden attaches the page to MojTabCel, NovContainer
    ''' selects it, and rows are added between NovBezGroup and ZavrsiNovBezGroup.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Without this, errors raised through GreskaProv by the code boxes would not be tied to
        ' this form.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-brand", 655, TekProm.fontTekNum, 9, 620)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovTabCel(MojTabCel, 585)
        NovTabEden("prazen", MojTabOsn, MojTabCel)
        NovContainer(MojTabOsn)
        NovBezGroup()
        ' The key box built in the constructor takes the first row of the main tab.
        DodPoleMe("prazen", 4, lblSifra, txtBrDozn)
        DodPoleOpisMe("prazen", 5, lblKom, txtKom, lblImeKom, 10)
        ' In the detailed layout, five boxes for the first code row are added to the right of
        ' lblKom, after txtKom and its name label.
        If DoznSlob = "D" Then
            DodPoleMeDesnoTxt(1, 20, lblKom, txtIme1Nalog)
            DodPoleMeDesnoTxt(1, 20, lblKom, txtAdr1Nalog)
            DodPoleMeDesnoTxt(1, 20, lblKom, txtAdr2Nalog)
            DodPoleMeDesnoTxt(1, 20, lblKom, txtIBan1Nalog)
            DodPoleMeDesnoTxt(1, 9, lblKom, txtMatBrNalog)
        End If
        DodPoleMe("prazen", 10, lblNacPlak, txtNacPlak)
        DodPoleOpisMe("prazen", 5, lblKom2, txtKom2, lblImeKom2, 10)
        If DoznSlob = "D" Then
            DodPoleMeDesnoTxt(1, 13, lblKom, txtIme1Banka)
            DodPoleMe("prazen", 3, lblNalOpis, txtNalOpis)
            DodPoleMeDesnoTxt(1, 17, lblKom, txtAdr1Banka)
            DodPoleMeDesnoTxt(1, 17, lblKom, txtAdr2Banka)
            DodPoleMeDesnoTxt(1, 9, lblKom, txtMatBrBanka)
        Else
            DodPoleMe("prazen", 3, lblNalOpis, txtNalOpis)
        End If
        ' txtNacSif joins the row of txtNacPlak, and txtNalBroj joins the txtNalOpis row.
        DodPoleMeDesnoTxt(1, 9, lblNacPlak, txtNacSif)
        DodPoleMeDesnoTxt(1, 10, lblNalOpis, txtNalBroj)
        ' The detailed layout gets a third code row (txtKup) with its name, address and IBAN
        ' boxes; the other layout gets the wide multi-line txtVoKorist instead.
        If DoznSlob = "D" Then
            DodPoleOpisMe("prazen", 5, lblKup, txtKup, lblImeKup, 10)
            DodPoleMeDesnoTxt(1, 42, lblKup, txtIme1Kup)
            DodPoleMeDesnoTxt(1, 42, lblKup, txtAdr1Kup)
            DodPoleMeDesnoTxt(1, 35, lblKup, txtIBan1Kup)
        Else
            DodPoleMe("prazen", 33, lblVoKorist, txtVoKorist)
        End If
        ' cmdPick is added straight to the tab's Controls rather than through a layout helper, so
        ' only its caption, color and size are set here; TabStop False keeps keyboard tabbing from
        ' landing on it.
        With cmdPick
            .Text = resTek.GetStrRob("m-izberi")
            .BackColor = Color.LightSalmon
            .TabStop = False
            .Width = 80
            .Height = 25
        End With
        MojTabOsn.Controls.Add(cmdPick)
        DodPoleMeDesnoTxt(1, 4, lblVoKorist, txtVoKoristSif)
        ' The detailed layout puts two bank name and address boxes to the right of lblKup where
        ' the other layout adds the multi-line txtKojaBanka.
        If DoznSlob = "D" Then
            DodPoleMeDesnoTxt(1, 40, lblKup, txtIme1KBanka)
            DodPoleMeDesnoTxt(1, 40, lblKup, txtAdr1KBanka)
        Else
            DodPoleMe("prazen", 30, lblKojaBanka, txtKojaBanka)
        End If
        DodPoleMeDesnoTxt(1, 10, lblKojaBanka, txtKojaBankaSif)
        ' The currency code box and its name label, with txtDatVal beside them.
        DodPoleOpisMe("prazen", 3, lblVal, txtVal, lblImeVal, 5)
        DodPoleMeDesnoTxt(2, 8, lblVal, txtDatVal)
        DodPoleMe("prazen", 4, lblStavki, txtSifOsn1)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn1)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr1)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn1)
        DodPoleMe("prazen", 4, lblStavki, txtSifOsn2)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn2)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr2)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn2)
        DodPoleMe("prazen", 4, lblStavki, txtSifOsn3)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn3)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr3)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn3)
        DodPoleMe("prazen", 4, lblStavki, txtSifOsn4)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn4)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr4)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn4)
        DodPoleMe("prazen", 4, lblStavki, txtSifOsn5)
        DodPoleMeDesnoTxt(1, 4, lblStavki, txtBrOsn5)
        DodPoleMeDesnoTxt(2, 24, lblStavki, txtOpisTr5)
        DodPoleMeDesnoTxt(3, 7, lblStavki, txtIzn5)
        ' Three checkboxes share one row; the last argument of 60 and 120 gives the second and
        ' third boxes different values, unlike the other DodPoleMeDesnoTxt calls here.
        DodPoleMe("prazen", 1, lblTrosNaBanki, chTrosNaBankiN)
        DodPoleMeDesnoTxt(1, 1, lblTrosNaBanki, chTrosNaBankiK, 60)
        DodPoleMeDesnoTxt(1, 1, lblTrosNaBanki, chTrosNaBankiP, 120)
        DodPoleMe("prazen", 25, lblStavki, txtZabeleska)
        ' In the detailed layout txtZabeleska is still added, so its row is laid out, but it is
        ' hidden, and the place and date boxes follow it.
        If DoznSlob = "D" Then
            txtZabeleska.Visible = False
            DodPoleMeDesnoTxt(1, 12, lblStavki, txtMestoPec)
            DodPoleMeDesnoTxt(1, 10, lblStavki, txtDatumPec)
        End If
        ' These two checkbox rows close the main tab in both layouts.
        DodPoleMe("prazen", 4, lblPecDatVal, chPecDatVal)
        DodPoleMe("prazen", 9, lblKir, chKir)
        ZavrsiNovBezGroup()
        ' These four labels are attached directly after the layout block is closed, so the helpers
        ' do not place them.
        MojTabOsn.Controls.AddRange(New Control() {lblIznos, lblIznos2, lblMatBr, lblMatBr2})

        ' The second tab uses the same helper sequence; every row shares the single label lblU.
        NovTabEden("prazen", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovBezGroup()
        DodPoleMe("prazen", 9, lblU, txtPodFirma)
        DodPoleMe("prazen", 8, lblU, txtMesto)
        DodPoleMeDesnoTxt(1, 7, lblU, txtDatum)
        DodPoleMeDesnoTxt(2, 8, lblU, txtBrAkr)
        DodPoleMe("prazen", 7, lblU, txtDatRokDo)
        DodPoleMeDesnoTxt(1, 13, lblU, txtVo)
        DodPoleMe("prazen", 27, lblU, txtStrBanka)
        DodPoleMe("prazen", 27, lblU, txtImeKor)
        DodPoleMe("prazen", 14, lblU, txtMestoTov)
        DodPoleMe("prazen", 7, lblU, txtNajkasnoDo)
        DodPoleMe("prazen", 14, lblU, txtPrevozDo)
        DodPoleMe("prazen", 30, lblU, txtPrezDok)
        DodPoleMe("prazen", 30, lblU, txtStrJaz)
        DodPoleMe("prazen", 6, lblU, txtFOB)
        DodPoleMe("prazen", 6, lblU, txtCF)
        DodPoleMe("prazen", 6, lblU, txtCIF)
        ' txtRok is the NumTextBox built with "0+".
        DodPoleMe("prazen", 3, lblU, txtRok)
        DodPoleMe("prazen", 30, lblU, txtPosZabel)
        ZavrsiNovBezGroup()

        ' The third tab opens no NovBezGroup block; its only child is grd_Data.
        NovTabEden("p-koordinati", MojTabKoord, MojTabCel)
        NovContainer(MojTabKoord)
        MojTabKoord.Controls.Add(grd_Data)
        ' The six group boxes and lblIznos3 go straight into the second tab after its layout block
        ' is closed; the radio buttons declared for them are not put into them here.
        MojTabPrv.Controls.AddRange(New Control() {grboxSoSto, grboxDS, grboxPR, grboxNacPlak, grboxPTS, grboxAkr, lblIznos3})
    End Sub

    ''' <summary>
    ''' Always returns False, whatever the form's state.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

End Class
