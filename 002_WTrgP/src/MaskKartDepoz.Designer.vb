Partial Class MaskKartDepoz
    Inherits WTrgP.MaskOpst

    Private GreskaProv As System.Windows.Forms.ErrorProvider = New System.Windows.Forms.ErrorProvider

    Private grboxOsn As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox

    Private WithEvents txtBroj_Depoz As WTrgP.NumTextBox = New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot, 8)
    Private lblBroj_Depoz As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeKup As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeKor As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblSifra_Kup As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblSifra_Kor As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtSifra_kup As WTrgP.TugaSifra = New WTrgP.TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtSifra_Kor As WTrgP.TugaSifra = New WTrgP.TugaSifra("KartKor", 8, lblImeKor, GreskaProv)
    Private WithEvents txtDatum As WTrgP.DatumTextBox = New WTrgP.DatumTextBox
    Private lblDatum As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblPrimen_Izn As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblVraten_Izn As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtPrimen_Izn As WTrgP.NumTextBox = New WTrgP.NumTextBox
    Private WithEvents txtVraten_Izn As WTrgP.NumTextBox = New WTrgP.NumTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKartDepoz
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
