Partial Public Class MaskEkvivDezen

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblGrpEkviv As New System.Windows.Forms.Label
    Private lblImeGrArt As New System.Windows.Forms.Label
    Private WithEvents txtGrpEkviv As StrTextBox = New StrTextBox(10, "", False, Nothing)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private txtRbr As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtImeArtMap As New OpstTextBox
    Private txtSifra_Art_Osn As TugaSifra = New TugaSifra("KatArt", 6, Me.txtImeArt, Nothing)
    Private WithEvents txtDezen As StrTextBox = New StrTextBox(10, "", True, Nothing)
    Private txtSifra_Art_Map As TugaSifra = New TugaSifra("KatArt", 6, Me.txtImeArtMap, Nothing)
    Private WithEvents lstStavki As NasLstEd

    ' This method is required by the Windows Form Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskDefNormi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskEkvivArtDezen"
    End Sub

End Class
