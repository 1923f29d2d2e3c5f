Partial Class MaskSostavKontr
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifArt As New Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblKontrSer As New Label
    Private WithEvents txtKontrSer As New OpstTextBox
    Private lblDatSostav As New Label
    Private WithEvents txtDatSostav As New DatumTextBox
    Private grboxOsn As New GroupBox
    Private lblZa_Kolku As New Label
    Private WithEvents txtZa_Kolku As New NumTextBox
    Private lblZa_Kolku_Dod As New System.Windows.Forms.Label
    Private txtImeSur As New OpstTextBox
    Private WithEvents txtSifSur As New TugaSifra("KatArt", 6, txtImeSur, Nothing)
    Private txtEdMeraSur As New OpstTextBox
    Private txtKolicina As New NumTextBox
    Private txtVodeckiArtikl As New StrTextBox(1, "DN", False, Nothing)
    Private lblZbirOp As New Label
    Private lblZbir As New Label
    Private WithEvents lstSostav As NasLstEd
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskSostavKontr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

End Class
