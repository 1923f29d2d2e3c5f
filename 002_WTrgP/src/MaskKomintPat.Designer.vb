Partial Class MaskKomintPat
    Inherits MaskOpst

    'Required by the Windows Form Designer.
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifPat As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtSifPat As New TugaSifra("Patnici", 6, lblImePat, True, Nothing)
    Private lblImeKup As New OpstTextBox
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private lblImeObj As New OpstTextBox
    Private WithEvents txtSifObj As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents cmdPocNalog As New System.Windows.Forms.Button
    Private WithEvents cmdKrNalog As New System.Windows.Forms.Button
    Private lblOdiNaRed As New System.Windows.Forms.Label
    Private WithEvents txtOdiNaRed As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+")
    Private WithEvents lstKupObj As NasLstEd
End Class
