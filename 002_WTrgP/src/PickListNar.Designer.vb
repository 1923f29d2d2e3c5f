Partial Class PickListNar
    Inherits System.Windows.Forms.Form

    Private WithEvents txtPlovi1 As New OpstTextBox
    Private WithEvents txtPlovi2 As New OpstTextBox
    Private WithEvents txtPlovi3 As New OpstTextBox
    Private WithEvents txtPlovi4 As New OpstTextBox
    Private WithEvents txtPlovi5 As New OpstTextBox
    Private WithEvents txtPlovi6 As New OpstTextBox
    Private WithEvents txtPlovi7 As New OpstTextBox
    Private WithEvents lsvMatic As NasLstEd

    'Forma overrides dispose to clean up the component list.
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
        'PickListNar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(616, 365)
        Me.Text = ""

    End Sub

End Class
