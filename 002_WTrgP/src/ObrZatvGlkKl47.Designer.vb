Partial Class ObrZatvGlkKl47
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Private lblZaGod As New Label
    Private txtZaGod As New NumTextBox(4)
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblBrNal As New Label
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrNal As New NumTextBox("0+")
    Private lblKtoZatv4 As New Label
    Private lblKtoZatv7 As New Label
    Private lblImeKtoZatv4 As New Label
    Private lblImeKtoZatv7 As New Label
    Private lblKtoIzr7 As New Label
    Private lblImeKtoIzr7 As New Label
    Private WithEvents txtKtoZatv4 As New TugaSifra("Anal", lblImeKtoZatv4, GreskaProv, False)
    Private WithEvents txtKtoZatv7 As New TugaSifra("Anal", lblImeKtoZatv7, GreskaProv, False)
    Private WithEvents txtKtoIzr7 As New TugaSifra("Anal", lblImeKtoIzr7, GreskaProv, False)

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

End Class
