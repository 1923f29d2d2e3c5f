Partial Public Class MaskElekLabeli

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
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblSifOE As New System.Windows.Forms.Label
    Private lblImeOE As New System.Windows.Forms.Label
    Private WithEvents txtSifOE As TugaSifra = New TugaSifra("OrgEd", 3, Me.lblImeOE, Me.GreskaProv)
    Private lblSifArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifArt As TugaSifra = New TugaSifra("KatArt", 6, Me.lblImeArt, Me.GreskaProv)
    Private lblIDLabela As New System.Windows.Forms.Label
    Private WithEvents txtIDLabela As New OpstTextBox
    Private lblBrAntena As New System.Windows.Forms.Label
    Private WithEvents txtBrAntena As New OpstTextBox

    ' This method is required by the Windows Form Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskDefNormi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDefNormi"
    End Sub

End Class
