Partial Class IzvPreglOpstBrz
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected WithEvents dgIzv As NasDataGrid = New NasDataGrid(False)
    Private WithEvents btnPecati As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents btnExcel As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents btnPreview As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents btnIzlez As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents btnPreglDok As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents lblNaslovGrid1 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private pnlGore As System.Windows.Forms.Panel = New System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        '
        'IzvPreglOpstBrz
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "IzvPreglOpstBrz"

    End Sub

End Class
