Partial Class PodgFinNal
    Inherits WTrgP.PodgOpst

    Dim GreskaProv As New ErrorProvider
    Dim lblTipNal As New Label
    Dim lblImeTipNal As New Label
    Private WithEvents txtTipNal As New WTrgP.TugaSifra("TipNal", 6, lblImeTipNal, GreskaProv)
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private WithEvents txtBrNal As New WTrgP.OpstTextBox
    Dim lblBrNal As New Label
    Private WithEvents optPoDatum As New WTrgP.OpstRadioButton
    Private WithEvents optPoDatNal As New WTrgP.OpstRadioButton
    Private WithEvents optPoKomint As New WTrgP.OpstRadioButton
    Private WithEvents optPoIznos As New WTrgP.OpstRadioButton
    Dim lblSoDDV As New Label
    Private WithEvents chSoDDV As New WTrgP.OpstCheckBox
    Private WithEvents chKup As New WTrgP.OpstCheckBox
    Private WithEvents chDob As New WTrgP.OpstCheckBox
    Dim grboxKupDob As New GroupBox
    Dim lblDatNal As New Label
    Private WithEvents txtDatNal As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim grboxPodr As New GroupBox
    Dim grboxSelect As New GroupBox
    Dim grboxNalog As New GroupBox

#Region " Windows Form Designer generated code "


    'Form overrides dispose to clean up the component list.
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    'Can be modified using the Windows Form Designer.  
    'Do not modify using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region


End Class
