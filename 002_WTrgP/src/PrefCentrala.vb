' A Windows Forms window that gathers settings and controls for taking and sending data. Its
' fields read string settings by key through TekParam.ZemiStr and create lookup boxes for
' organisational unit, city and region, progress bars with status labels, date and number inputs,
' check boxes and a status list. Field initializers run before the constructor body, so every
' control and setting field exists before InitializeComponent sets up the component container and
' client size and NacrtajEkran runs. Dispose releases that container before the base form is
' disposed.
Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form
    'Klucen zbor -  Lista na V.O. so dopolnitelni vrednosti za prenos:
    '              'Tip DLanveNex MalCena Prenos ???
    '              'Zemi od ceni na prenos ???
    '              'Prati od ceni na prenos ???
    '              'Ne prevzemaj ceni na art???(Proverka redosled na promeni na cenovnik vo preg.Pop.Cen.)
    'PrefDej za lokoli+komerc+mal+voobjekt
    Private wTipDLanveNexMalCenaPrenos As String = TekParam.ZemiStr("TipDLanveNexMalCenaPrenos")
    ''' <summary>
    ''' Each setting field is read once, when an instance is created. A form that is already open
    ''' keeps the value it read and does not see later changes to the parameter.
    ''' </summary>
    Private wZemiOdCen As String = TekParam.ZemiStr("ZemiOdCen")
    Private wPratiVoCen As String = TekParam.ZemiStr("PratiVoCen")
    Private wNePrevzCeniArt As String = TekParam.ZemiStr("NePrevzCeniArt") 'vo preg.pop.cen:Pr.KolicVal,Pr.RabVal,Pr.MarVal,Pr.ZadebVal
    ''' <summary>
    ''' Both counters start at zero for each new form and are not read from the parameters like the
    ''' string fields above.
    ''' </summary>
    Dim ZapisiKonfObj As Integer = 0
    Dim ZapisiKonfObjMatic As Integer = 0
    ''' <summary>
    ''' These bounds and the fields below are kept as the raw strings the parameter store returns.
    ''' Any code that needs numbers or dates from them must convert them itself.
    ''' </summary>
    Dim PratiArtOd As String = TekParam.ZemiStr("PratiVoCenArtOd")
    Dim PratiArtDo As String = TekParam.ZemiStr("PratiVoCenArtDo")
    Dim SamoZaDatum As String = TekParam.ZemiStr("SamoZaDatum")
    Dim Pren100Fisk As String = TekParam.ZemiStr("Pren100Fisk")
    Dim PratiSoBrojDok As String = TekParam.ZemiStr("PratiVoCenSoBrojDok")
    ''' <summary>
    ''' The connection is declared without New, so it holds Nothing until a value is assigned. Using
    ''' it before then raises a NullReferenceException.
    ''' </summary>
    Private cnCen As System.Data.SqlClient.SqlConnection

    Private PostapkataVoTek As Boolean = False
    Private grboxZemi As New System.Windows.Forms.GroupBox
    Private grboxPrati As New System.Windows.Forms.GroupBox
    Private lblSifOE As New System.Windows.Forms.Label
    Private lblImeOE As New System.Windows.Forms.Label
    ''' <summary>
    ''' Field initializers run in declaration order, so lblImeOE on the line above already exists
    ''' when it is passed here. Moving this line above the label's declaration would pass Nothing
    ''' instead of the label.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, Nothing)
    Private lblSifGrad As New System.Windows.Forms.Label
    Private lblImeGrad As New System.Windows.Forms.Label
    ''' <summary>
    ''' The same ordering rule applies: lblImeGrad is declared just above, so a real label reaches
    ''' this lookup box.
    ''' </summary>
    Private WithEvents txtSifGrad As New WTrgP.TugaSifra("Grad", 4, lblImeGrad, Nothing)
    Private lblSifReg As New System.Windows.Forms.Label
    Private lblImeReg As New System.Windows.Forms.Label
    ''' <summary>
    ''' lblImeReg must stay declared before this line for the same reason.
    ''' </summary>
    Private WithEvents txtSifReg As New WTrgP.TugaSifra("GRegion", 5, lblImeReg, Nothing)
    Friend WithEvents lblPrevzemam As New System.Windows.Forms.Label
    Friend WithEvents lblGr As New System.Windows.Forms.Label
    Friend WithEvents lblKomint As New System.Windows.Forms.Label
    Friend WithEvents lblKatArt As New System.Windows.Forms.Label
    Friend WithEvents lblDrZaArt As New System.Windows.Forms.Label
    Friend WithEvents lblNar As New System.Windows.Forms.Label
    Friend WithEvents lblDrZaKom As New System.Windows.Forms.Label
    Friend WithEvents stsGr As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsKomint As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsKatArt As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsDrZaArt As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsNar As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsDrZaKom As New System.Windows.Forms.ProgressBar
    Friend lblStsGr As New System.Windows.Forms.Label
    Friend lblStsKom As New System.Windows.Forms.Label
    Friend lblStsArt As New System.Windows.Forms.Label
    Friend lblStsDok As New System.Windows.Forms.Label
    Friend lblStsNar As New System.Windows.Forms.Label
    Friend lblstsDrZaKom As New System.Windows.Forms.Label
    Friend lblStsIOS As New System.Windows.Forms.Label
    Friend lblZal As New System.Windows.Forms.Label
    Friend lblIOS As New System.Windows.Forms.Label
    Friend lblStsZal As New System.Windows.Forms.Label
    Friend lblTekZal As New System.Windows.Forms.Label
    Friend WithEvents stsZal As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsIOS As New System.Windows.Forms.ProgressBar
    Dim lblTekGr As New Label
    Dim lblTekKom As New Label
    Dim lblTekArt As New Label
    Dim lblTekDok As New Label
    Dim lblTekNar As New Label
    Dim lblTekRazl As New Label
    Dim lblTekIOS As New Label
    'Kriterium------
    Friend WithEvents cmdPocni As New System.Windows.Forms.Button 'PocniPrenos
    Friend WithEvents cmdKraj As New System.Windows.Forms.Button
    Dim lblDatOd As New Label
    Dim lblDatDo As New Label
    Friend WithEvents txtDatOd As New WTrgP.DatumTextBox
    Friend WithEvents txtDatDo As New WTrgP.DatumTextBox
    Private lblBrDena As New System.Windows.Forms.Label
    Private WithEvents txtBrDena As New WTrgP.NumTextBox
    'Prati dokumenti------------------------  Postojan e izbor "Prezemaj" odkako e 
    Dim chPratiDok As New OpstCheckBox
    Dim chPratiNar As New OpstCheckBox
    Dim chFinDok As New OpstCheckBox
    Dim chPratiArt As New OpstCheckBox
    Dim chPratiKom As New OpstCheckBox
    Dim chPratiPodSifr As New OpstCheckBox
    'Zemi podatoci-------------------- 
    'chZemiArt, na strana na dokumentot, konektirani na ChPratiArt.
    'chZemiKom, aktivna strana onaa kade se prezemat dokumente, konektirani na ChPratiKom.
    Dim chZemiArt As New opstcheckbox
    Dim chZemiKom As New opstcheckbox
    Dim chZemiPodSifrArt As New opstcheckbox
    Dim chZemiPodSifrKom As New opstcheckbox
    'Zemi osnovni nasoki--------------
    Dim chSamoOsnPod As New OpstCheckBox


    'Zemi podatoci za provereno------  Dostapen samo kaj objekt Mal
    Dim chZemiZal As New OpstCheckBox
    Dim chZemiIOS As New OpstCheckBox
    Dim chZemiNapl As New OpstCheckBox 'za lok, isputi MOP

    Dim lblSifDok As New Label
    Dim lblImeDok As New Label
    Dim lblBrDok As New Label
    Dim lblSifPrim As New Label
    Dim lblImePrim As New Label
    ''' <summary>
    ''' This uses a different TugaSifra constructor from the boxes above: a label, Nothing and True,
    ''' with no numeric argument. lblImeDok is declared earlier, so it is not Nothing here.
    ''' </summary>
    Dim txtSifDok As New TugaSifra("TipDok", lblImeDok, Nothing, True)
    Dim txtBrDokOd As New NumTextBox
    Dim txtBrDokDo As New NumTextBox
    ''' <summary>
    ''' lblImePrim is declared above this line, so the lookup box receives the real label.
    ''' </summary>
    Dim txtSifPrim As New TugaSifra("OrgEd", lblImePrim, Nothing, True)
    Friend WithEvents cmdZemi As New Button
    Dim lblStatus As New Label

    ''' <summary>
    ''' These column headers and the list view have no New, so they stay Nothing until something
    ''' assigns them. Code that touches them must run after that assignment.
    ''' </summary>
    Friend WithEvents BrDok As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwStatus As System.Windows.Forms.ListView
    Friend WithEvents Opis As System.Windows.Forms.ColumnHeader
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents cRBr As System.Windows.Forms.ColumnHeader
    Friend WithEvents SifPrima As System.Windows.Forms.ColumnHeader
    Friend WithEvents SifDok As System.Windows.Forms.ColumnHeader
    Friend WithEvents SifOE As System.Windows.Forms.ColumnHeader
    Dim txtOznDrugObj As New OpstTextBox
    ''' <summary>
    ''' The running number starts at zero for every new instance of the form.
    ''' </summary>
    Dim Rbr As Integer = 0

    Dim TekOrgEd As String
    Dim RbrArt As Integer

    ''' <summary>
    ''' InitializeComponent runs before NacrtajEkran, so the component container and the 776 by 325
    ''' client size are already set when NacrtajEkran runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        NacrtajEkran()
    End Sub

    ''' <summary>
    ''' The component container is disposed only on an explicit dispose and only when it exists. The
    ''' base Dispose runs in every case, so the form's own resources are always released.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 325)
        Me.Name = "PrefKomerc"
    End Sub
End Class
