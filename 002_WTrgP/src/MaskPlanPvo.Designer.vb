Partial Class MaskPlanPvo
    Inherits MaskOpst

    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtGodina As WTrgP.NumTextBox
    Private WithEvents pnlIzv As WTrgP.NasEditGrid
    Private WithEvents txtImePlan As WTrgP.OpstTextBox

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
        'MaskFinRazl
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinRazl"

    End Sub

End Class
