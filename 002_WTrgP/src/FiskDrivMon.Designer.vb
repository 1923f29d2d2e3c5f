Partial Public Class FiskDrivMon
    Inherits System.Windows.Forms.Form

    Private lblOperacija As New System.Windows.Forms.Label
    Private lblStatusGreska As New System.Windows.Forms.Label
    Private lblStatusTekoven As New System.Windows.Forms.Label
    Private lblKod As New System.Windows.Forms.Label
    Private lblHelp As New System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'Required by the Windows Form Designer
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FiskDrivMon
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(870, 520)
        Me.Name = "FiskMon"
        Me.Text = "Fiscal operation"
        Me.ResumeLayout(False)

    End Sub
End Class
