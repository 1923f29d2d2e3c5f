Partial Class IzvPreglOpstPick
    Inherits System.Windows.Forms.Form

    Protected WithEvents dgIzv As NasDataGrid = New NasDataGrid(False)
    Private WithEvents btnPecati As New System.Windows.Forms.Button
    Private WithEvents btnExcel As New System.Windows.Forms.Button
    Private WithEvents btnPreview As New System.Windows.Forms.Button
    Private WithEvents btnIzlez As New System.Windows.Forms.Button
    Private WithEvents btnPreglDok As New System.Windows.Forms.Button
    Private WithEvents lblNaslovGrid1 As New System.Windows.Forms.Label
    Private WithEvents txtSearch As New System.Windows.Forms.Label

    'Form overrides Dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "IzvPreglOpstBrz"

    End Sub

End Class
