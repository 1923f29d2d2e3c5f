Partial Class ObrSMCenArtNab
    Inherits WTrgP.ObrOpst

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxTek As New System.Windows.Forms.GroupBox
    Private grboxUslovi As New System.Windows.Forms.GroupBox
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblIDCen As New System.Windows.Forms.Label
    Private WithEvents txtIDCen As New System.Windows.Forms.Label
    Private lblImeCen As New System.Windows.Forms.Label
    Private WithEvents txtImeCen As New WTrgP.OpstTextBox
    Private lblVaziOd As New System.Windows.Forms.Label
    Private WithEvents txtVaziOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblVaziDo As New System.Windows.Forms.Label
    Private WithEvents txtVaziDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents optRedoven As New WTrgP.OpstRadioButton
    Private lblAkciski As New System.Windows.Forms.Label
    Private WithEvents optAkciski As New WTrgP.OpstRadioButton
    Private lblAktiven As New System.Windows.Forms.Label
    Private WithEvents chkAktiven As New WTrgP.OpstCheckBox
    Private WithEvents cmdNovCen As New System.Windows.Forms.Button
    Private WithEvents cmdEditCen As New System.Windows.Forms.Button
    Private WithEvents cmdBrowse As New System.Windows.Forms.Button
    Private WithEvents cmdIstorNabC As New System.Windows.Forms.Button
    Private WithEvents cmdIstorDobC As New System.Windows.Forms.Button
    Private lblTekOperac As New System.Windows.Forms.Label
    Private lblCenaNab As New System.Windows.Forms.Label
    Private lblRabat11 As New System.Windows.Forms.Label
    Private lblFors11 As New System.Windows.Forms.Label
    Private lblDodaj11 As New System.Windows.Forms.Label
    Private lblRabat22 As New System.Windows.Forms.Label
    Private lblFors22 As New System.Windows.Forms.Label
    Private lblDodaj22 As New System.Windows.Forms.Label
    Private lblRabat33 As New System.Windows.Forms.Label
    Private lblFors33 As New System.Windows.Forms.Label
    Private lblDodaj33 As New System.Windows.Forms.Label
    Private lblRabat44 As New System.Windows.Forms.Label
    Private lblFors44 As New System.Windows.Forms.Label
    Private lblDodaj44 As New System.Windows.Forms.Label
    Private lblRabat55 As New System.Windows.Forms.Label
    Private lblFors55 As New System.Windows.Forms.Label
    Private lblDodaj55 As New System.Windows.Forms.Label
    Private lblKursEUR As New System.Windows.Forms.Label
    Private lbltxtKursEUR As New System.Windows.Forms.Label
    Private lblCenaEUR As New System.Windows.Forms.Label
    Private lbltxtCenaEUR As New System.Windows.Forms.Label
    Private WithEvents txtCenaNab As New WTrgP.NumTextBox("+0")
    Private WithEvents txtRabat11 As New WTrgP.NumTextBox("+0")
    Private WithEvents txtRabat22 As New WTrgP.NumTextBox("+0")
    Private WithEvents txtRabat33 As New WTrgP.NumTextBox("+0")
    Private WithEvents txtRabat44 As New WTrgP.NumTextBox("+0")
    Private WithEvents txtRabat55 As New WTrgP.NumTextBox("+0")
    Private grBox11 As New System.Windows.Forms.GroupBox
    Private grBox22 As New System.Windows.Forms.GroupBox
    Private grBox33 As New System.Windows.Forms.GroupBox
    Private grBox44 As New System.Windows.Forms.GroupBox
    Private grBox55 As New System.Windows.Forms.GroupBox
    Private WithEvents optFors11 As New WTrgP.OpstRadioButton
    Private WithEvents optFors22 As New WTrgP.OpstRadioButton
    Private WithEvents OptFors33 As New WTrgP.OpstRadioButton
    Private WithEvents OptFors44 As New WTrgP.OpstRadioButton
    Private WithEvents OptFors55 As New WTrgP.OpstRadioButton
    Private WithEvents optDodaj11 As New WTrgP.OpstRadioButton
    Private WithEvents optDodaj22 As New WTrgP.OpstRadioButton
    Private WithEvents optDodaj33 As New WTrgP.OpstRadioButton
    Private WithEvents optDodaj44 As New WTrgP.OpstRadioButton
    Private WithEvents optDodaj55 As New WTrgP.OpstRadioButton
    Private WithEvents txtId1 As New WTrgP.OpstTextBox
    Private WithEvents txtIme1 As New WTrgP.OpstTextBox
    Private WithEvents txtRedAkc1 As New WTrgP.OpstTextBox
    Private WithEvents txtAktiven1 As New WTrgP.OpstTextBox
    Private WithEvents txtPrazen1 As New WTrgP.OpstTextBox
    Private WithEvents txtCenaNab1 As New WTrgP.NumTextBox
    Private WithEvents txtRabat1 As New WTrgP.NumTextBox
    Private WithEvents txtRabat2 As New WTrgP.NumTextBox
    Private WithEvents txtRabat3 As New WTrgP.NumTextBox
    Private WithEvents txtRabat4 As New WTrgP.NumTextBox
    Private WithEvents txtRabat5 As New WTrgP.NumTextBox
    Private WithEvents txtVaziOd1 As New WTrgP.OpstTextBox
    Private WithEvents txtVaziDo1 As New WTrgP.OpstTextBox
    Private lblKolic44 As New System.Windows.Forms.Label
    Private lblKolic55 As New System.Windows.Forms.Label
    Private txtKolic44 As New WTrgP.NumTextBox("+0")
    Private txtKolic55 As New WTrgP.NumTextBox("+0")
    Private lblIznos44 As New System.Windows.Forms.Label
    Private lblIznos55 As New System.Windows.Forms.Label
    Private txtIznos44 As New WTrgP.NumTextBox("+0")
    Private txtIznos55 As New WTrgP.NumTextBox("+0")
    Private lbltxtImeKup As New System.Windows.Forms.Label
    Private lbltxtPresmGrupa As New System.Windows.Forms.Label
    Private WithEvents lstCenDob As WTrgP.NasLstEd
End Class
