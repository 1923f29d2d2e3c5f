Partial Class NorrelorDevKalkAnaliza
    Inherits NorrelorOpst

#Region " Windows Form Designer generated code "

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorDevKalkAnaliza
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorDevKalkAnaliza"

    End Sub

#End Region

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblPoMatDok As New Label
    Private txtPoMatDok As New Label
    Private lblPoFinDok As New Label
    Private txtPoFinDok As New Label
    Private lblRazlika As New Label
    Private txtRazlika As New Label

    Private lblCarPoMatDok As New Label
    Private txtCarPoMatDok As New Label
    Private lblCarPoFinDok As New Label
    Private txtCarPoFinDok As New Label
    Private lblCarRazlika As New Label
    Private txtCarRazlika As New Label

End Class
