Partial Class ObrVnesUplatiZaKomint
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider()

    Private lblDatum As New System.Windows.Forms.Label()
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblSifra_KupOd As New System.Windows.Forms.Label(), lblImeKupOd As New System.Windows.Forms.Label()
    Private WithEvents txtSifra_KupOd As New TugaSifra("Komint", 6, lblImeKupOd, GreskaProv)
    Private lblSifra_KupDo As New System.Windows.Forms.Label(), lblImeKupDo As New System.Windows.Forms.Label()
    Private WithEvents txtSifra_KupDo As New TugaSifra("Komint", 6, lblImeKupDo, GreskaProv)

    Private lblIznos As New System.Windows.Forms.Label()
    Private WithEvents txtIznos As New NumTextBox()

    Private lblBrKopii As New System.Windows.Forms.Label()
    Private txtBrKopii As New NumTextBox()

    ' UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
