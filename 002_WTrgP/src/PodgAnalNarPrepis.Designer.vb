<global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PodgAnalNarPrepis
    Inherits WTrgP.PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#Region "Kreiranje na labeli i polinja"
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    'Patnik i nivni grupacii
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblPatnik, lblImePat As New Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 4, lblImePat, , True)
    Private lblGPat, lblImeGPat As New Label
    Private WithEvents txtGPat As TugaSifra = New TugaSifra("GrPat", 6, lblImeGPat, True)

    'Vreme
    Private lblOd, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipNar, lblImeTipNar As New Label
    Private WithEvents txtTipNar As TugaSifra = New TugaSifra("TipNarac", 6, lblImeTipNar)
    Private lblKomint, lblImeKomint As New Label
    Private WithEvents txtKomint As TugaSifra = New TugaSifra("Komint", 6, lblImeKomint)
    Private WithEvents lstObj As OpstSifComboBox = New OpstSifComboBox(, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
#End Region
    Private lblch As New System.Windows.Forms.Label
    Private lblch1 As New System.Windows.Forms.Label
    Private lblch2 As New System.Windows.Forms.Label
    Private grboxNaracka As New System.Windows.Forms.GroupBox
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New OpstTextBox
    Private WithEvents optRealiz As New OpstRadioButton
    Private WithEvents optNeRealiz As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optCelaNeRealiz As New OpstRadioButton
    Private WithEvents optPrepis As New OpstRadioButton
    Private grboxOPT As New System.Windows.Forms.GroupBox
    Private lblArtOd As New System.Windows.Forms.Label
    Private lblImeArtOd As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtOd)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As TugaSifra = New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As TugaSifra = New TugaSifra("Podgrupi", 6, lblImePodg)
    Private grboxArtikl As New System.Windows.Forms.GroupBox
    Private lblLstTipNar As New System.Windows.Forms.Label
    Private WithEvents lstTipNar As New OpstChkListBox
    Private chSoDanok As New WTrgP.OpstCheckBox
    Private chZbPoArt As New WTrgP.OpstCheckBox
End Class
