Partial Public Class PodgNeispArt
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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub _
InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#Region " Kontroli "
    Private GreskaProv As ErrorProvider = New ErrorProvider
    Private lblOrgEd As Windows.Forms.Label = New Windows.Forms.Label
    Private lblImeOrgEd As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As Windows.Forms.Label = New Windows.Forms.Label
    Private lblGImeOrgEd As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents lstOrgEd As OpstChkListBox = New OpstChkListBox
    Private grboxOrgEd As Windows.Forms.GroupBox = New Windows.Forms.GroupBox

    Private lblFaktOd As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtFaktOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtFaktDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As OpstCheckBox = New OpstCheckBox
    Private lblNarOd As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtNarOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtNarDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As OpstCheckBox = New OpstCheckBox
    Private lblch As Windows.Forms.Label = New Windows.Forms.Label
    Private lblch1 As Windows.Forms.Label = New Windows.Forms.Label
    Private lblLok As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtLok As OpstTextBox = New OpstTextBox
    Private lblChLok As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents chLok As OpstCheckBox = New OpstCheckBox

    Private lblArtOd As Windows.Forms.Label = New Windows.Forms.Label
    Private lblImeArtOd As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As Windows.Forms.Label = New Windows.Forms.Label
    Private lblImeArtDo As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblGr As Windows.Forms.Label = New Windows.Forms.Label
    Private lblImeGr As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtGr As TugaSifra = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As Windows.Forms.Label = New Windows.Forms.Label
    Private lblImePodg As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents txtPodg As TugaSifra = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private grboxArtikl As Windows.Forms.GroupBox = New Windows.Forms.GroupBox

    Private lblStPoOrgEd As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents chStPoOrgEd As OpstCheckBox = New OpstCheckBox
    Private lblZbPoArt As Windows.Forms.Label = New Windows.Forms.Label
    Private WithEvents chZbPoArt As OpstCheckBox = New OpstCheckBox
#End Region

End Class
