Partial Public Class MaskBrojacVlezDen

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        '*****BEGIN WINDOWS FORM DESIGNER ****
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        '*****END WINDOWS FORM DESIGNER ****
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer. 
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskBrojacVlezDen
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskBrojacVlezDen"

    End Sub

End Class
