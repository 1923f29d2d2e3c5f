Partial Class MaskNadvKor
    Inherits MaskOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblImeKor As New System.Windows.Forms.Label
    Private lblSifra_Kup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblLozinka As New System.Windows.Forms.Label
    Private lblLozinka1 As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblAktiven_Od As New System.Windows.Forms.Label
    Private lblAktiven_Do As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtLozinka As New StrTextBox(15, "", False, Nothing)
    Private WithEvents txtLozinka1 As New StrTextBox(15, "", False, Nothing)
    Private WithEvents txtAktiven As New StrTextBox(1, "DN", False, Nothing)
    Private WithEvents txtAktiven_Od As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtAktiven_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxAktiven As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc

    'Required by the Windows Form Designer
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
        'MaskNadvKor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

End Class
