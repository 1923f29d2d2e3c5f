Imports WTrgP.TextBoxPlus

Partial Class MaskPocNabCeni
    Inherits MaskOpst

    Dim lblSifra_Oe As New System.Windows.Forms.Label
    Dim lblImeOrg As New System.Windows.Forms.Label
    Dim lblSifra_Art As New System.Windows.Forms.Label
    Dim lblImeArt As New System.Windows.Forms.Label
    Dim lblNabCena As New System.Windows.Forms.Label
    Dim lblDatum_Dok As New System.Windows.Forms.Label


    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Dim WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, CType(lblImeOrg, Control), GreskaProv)
    Dim WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, CType(lblImeArt, Control), GreskaProv)
    Dim WithEvents txtNabCena As New NumTextBox(0)
    Dim WithEvents txtDatum_Dok As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim grboxDrPod As New System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskPocNabCeni
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPocNabCeni"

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
