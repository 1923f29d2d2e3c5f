Partial Class PodgAnal1450
    Inherits WTrgP.PodgOpst

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblValOd As New Label
    Private WithEvents txtValOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtValDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSiteVal As New OpstCheckBox
    Private lblchVal As New Label
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblNal As New Label
    Private lblImeNal As New Label
    Private WithEvents txtNal As New TugaSifra("Komint", 6, lblImeNal, Nothing)

    Private lblBanka As New Label
    Private lblImeBanka As New Label
    Private WithEvents txtBanka As New TugaSifra("Komint", 6, lblImeBanka, Nothing)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgAnal1450
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub	'InitializeComponent

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class	'PodgAnal1450
