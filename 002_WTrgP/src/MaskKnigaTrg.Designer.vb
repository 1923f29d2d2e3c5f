Partial Class MaskKnigaTrg

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblIntBr As New Label
    Private lblIntBr1 As New Label
    Private lblDatDok As New Label
    Private lblDatKnz As New Label
    Private lblBr As New Label
    Private lblOpis As New Label
    Private lblPV As New Label
    Private lblVD As New Label
    Private lblOD As New Label
    Private lblVP As New Label
    Private lblNV As New Label
    Private lblDR As New Label
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private WithEvents txtSifraOE As New WTrgP.TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtDatDok As New WTrgP.DatumTextBox
    Private WithEvents txtDatKnz As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtBroj As New WTrgP.StrTextBox(15, "", True, GreskaProv)
    Private WithEvents txtOpis As New WTrgP.StrTextBox(50, "", True, GreskaProv)
    Private WithEvents txtProdVred As New WTrgP.NumTextBox
    Private WithEvents txtVkalkDan As New WTrgP.NumTextBox
    Private WithEvents txtObvrskaDan As New WTrgP.NumTextBox
    Private WithEvents txtVredProd As New WTrgP.NumTextBox
    Private WithEvents txtNabVred As New WTrgP.NumTextBox
    Private WithEvents txtUplata_DR As New WTrgP.NumTextBox
    Private grboxOsn As New GroupBox
    Private WithEvents txtInterenBr As WTrgP.Kluc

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

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
