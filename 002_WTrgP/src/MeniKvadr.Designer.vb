Partial Public Class MeniKvadr
    Inherits System.Windows.Forms.Form

    Private WithEvents DesnoMeni As New System.Windows.Forms.ContextMenu
    Private WithEvents Meni1 As New System.Windows.Forms.Panel
    Private WithEvents Meni2 As New System.Windows.Forms.Panel
    Private WithEvents Meni3 As New System.Windows.Forms.Panel
    Private WithEvents Meni4 As New System.Windows.Forms.Panel
    Private WithEvents Meni5 As New System.Windows.Forms.Panel
    Private WithEvents Meni6 As New System.Windows.Forms.Panel
    Private WithEvents Meni7 As New System.Windows.Forms.Panel
    Private WithEvents Meni8 As New System.Windows.Forms.Panel
    Private WithEvents Meni9 As New System.Windows.Forms.Panel

    Private Sub InitializeComponent()
        'MeniKvadr
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "MeniKvadr"
    End Sub 'InitializeComponent

End Class
