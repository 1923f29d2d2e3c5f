Partial Public Class MaskMerenjaZaArt

    Private GreskaProv As New ErrorProvider
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private lblDatum As New Label
    Private lblSifra_Art As New Label
    Private lblImeArt As New Label
    Private lblVrednost As New Label
    Private lblProteini As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv, True)
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv, True)
    Private WithEvents txtVrednost As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtProteini As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private grboxOsn As New GroupBox
    Private grboxDr As New GroupBox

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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
