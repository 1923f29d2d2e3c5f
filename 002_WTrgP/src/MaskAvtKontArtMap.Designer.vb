Partial Class MaskAvtKontArtMap
    Inherits WTrgP.MaskOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private txtImeKontAvtKont As New OpstTextBox
    Private txtImeKontArt As New OpstTextBox
    Private txtImeKontKnizi As New OpstTextBox
    Private WithEvents txtKontAvtKont As New WTrgP.TugaSifra("Anal", 10, txtImeKontAvtKont, GreskaProv, True)
    Private WithEvents txtKontArt As New WTrgP.TugaSifra("Anal", 10, txtImeKontArt, GreskaProv, True)
    Private WithEvents txtKontKniz As New WTrgP.TugaSifra("Anal", 10, txtImeKontKnizi, GreskaProv, True)
    Private WithEvents lstSostav As WTrgP.NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

End Class
