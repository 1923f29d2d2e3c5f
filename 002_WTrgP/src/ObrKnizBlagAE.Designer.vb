Partial Class ObrKnizBlagAE
    Inherits WTrgP.ObrOpst

    Private WithEvents txtSreden As WTrgP.NumTextBox
    Private WithEvents txtSifNal As WTrgP.TugaSifra
    Private WithEvents txtBrDokDo As WTrgP.NumTextBox
    Private WithEvents txtBrDokOd As WTrgP.NumTextBox
    Private WithEvents txtDatOd As WTrgP.DatumTextBox
    Private WithEvents txtBrNal As WTrgP.NumTextBox
    Private WithEvents txtDatDo As WTrgP.DatumTextBox
    Private WithEvents txtKojaVal As WTrgP.TugaSifra
    Private WithEvents lstKrsVaznost As WTrgP.NasLstEd
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblSifNal As System.Windows.Forms.Label
    Private lblImeNal As System.Windows.Forms.Label
    Private lblBrDokOd As System.Windows.Forms.Label
    Private lblDatOd As System.Windows.Forms.Label
    Private lblPrazen As System.Windows.Forms.Label
    Private lblBrNal As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private lblDatum As System.Windows.Forms.Label
    Private txtImeVal As WTrgP.OpstTextBox
    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
