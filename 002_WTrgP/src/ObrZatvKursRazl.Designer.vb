Partial Class ObrZatvKursRazl
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblKtoAnal As New Label
    Private lblImeKtoAnal As New Label
    Private WithEvents txtKtoAnal As New TugaSifra("Anal", 10, lblImeKtoAnal, Nothing)
    Private lblKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private lblDat As New Label
    Private WithEvents txtDat As New DatumTextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "ObrZatvKursniRazl"

    End Sub

End Class
