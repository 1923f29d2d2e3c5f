Partial Class MaskKatSpecTipMat
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblSifra As New Label
    Private lblIme As New Label
    Private grboxOsn As New GroupBox
    Private lblAkt As New Label
    Private WithEvents txtAkt As New StrTextBox(1, "DN", True, Nothing)
    Private lblPovr As New Label
    Private WithEvents txtPovr As New StrTextBox(1, "ND", True, Nothing)
    Private lblTip As New Label
    Private lblOpTip As New Label
    Private WithEvents txtTip As New StrTextBox(1, "1,2,3,4,5,6,7", False, Nothing)
    Private lblParam1 As New Label
    Private lblOpisParam1 As New Label
    Private WithEvents txtParam1 As New NumTextBox("0+")
    Private lblParam2 As New Label
    Private lblOpisParam2 As New Label
    Private WithEvents txtParam2 As New NumTextBox("0+")
    Private WithEvents txtSifra As Kluc

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKatSpecTipMat
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKatSpecTipMat"

    End Sub

End Class
