Partial Class ObrKnizIzvod
    Inherits ObrOpst

    Dim GreskaProv As New ErrorProvider
    Dim OFD As New OpenFileDialog
    Dim lblKnizVoNal As New Label
    Dim lblZemiVir As New Label
    Dim lblSifNal As New Label
    Dim lblImeNal As New Label
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, True)
    Dim lblBrNal As New Label
    Dim lblDatNal As New Label
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtDatNal As New DatumTextBox
    Dim lblSifBan As New Label
    Dim lblImeBan As New Label
    Dim txtSifBan As New TugaSifra("Banki", 6, lblImeBan, GreskaProv, True)
    Dim lblDatOd As New Label
    Dim lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Dim lblSifKto As New Label
    Dim lblImeKto As New Label
    Dim lblSifKtoKup As New Label
    Dim lblImeKtoKup As New Label
    Dim txtKtoAnalDob As New TugaSifra("Anal", 10, lblImeKto, GreskaProv)
    Dim txtKtoAnalKup As New TugaSifra("Anal", 10, lblImeKtoKup, GreskaProv)
    Dim lblProcitaj As New Label
    Private WithEvents cmdPecGreski As New System.Windows.Forms.Button
    Private WithEvents cmdBrowse As New System.Windows.Forms.Button
    Dim lblVir As New Label
    Dim lblKom As New Label
    Dim lblTut As New Label
    Dim lblSto As New Label
    Dim lblOhr As New Label
    Private WithEvents rbVir As New OpstRadioButton
    Private WithEvents rbKom As New OpstRadioButton
    Private WithEvents rbTut As New OpstRadioButton
    Private WithEvents rbSto As New OpstRadioButton
    Private WithEvents rbOhr As New OpstRadioButton
    Dim pnlBanki As New Panel
    Dim grOsn As New GroupBox
    Dim grDod As New GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        components = New System.ComponentModel.Container()
    End Sub

End Class
