Partial Class MaskCenovnikDog
    Inherits MaskOpst

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskCenovnikDog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskCenovnikDog"

    End Sub

    Dim lblKom As New Label
    Dim lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Dim lblTipKup As New Label
    Dim lblImeTipKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeTipKup, True, Nothing, True)
    Dim lblDogBr As New Label
    Private WithEvents txtDogBr As New OpstTextBox
    Dim grboxOsn As New GroupBox
    Dim lblTip_Cenovnik As New Label
    Dim lblDodTip_Cenovnik As New Label
    Private WithEvents txtTip_Cenovnik As New StrTextBox(1, "VI", False, Nothing)
    Dim lblPocDatum As New Label
    Private WithEvents txtPocDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblKrajDatum As New Label
    Private WithEvents txtKrajDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblRok_Dosp As New Label
    Private WithEvents txtRok_Dosp As New NumTextBox
    Dim lblPrioritet As New Label
    Private WithEvents txtPrioritet As New NumTextBox
    Dim lblAktiven As New Label
    Dim lblDodAktiven As New Label
    Private WithEvents txtAktiven As New StrTextBox(1, "ND", False, Nothing)
    Dim lblNaslovDok As New Label
    Private WithEvents txtNaslovDok As New OpstTextBox
    Dim lblOpisDok As New Label
    Private WithEvents txtOpisDok As New OpstTextMultBox("G")
    Dim lblPat As New Label
    Dim lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)

    Dim txtImeArt As New OpstTextBox
    Dim txtKatBr As New OpstTextBox
    Dim txtEdMera As New OpstTextBox
    Dim txtProcOsn As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtCena As New NumTextBox("+0")
    Private WithEvents txtDanCena As New StrTextBox(1, "DN", False, Nothing)
    Private WithEvents txtUces As New NumTextBox("+0")
    Private WithEvents txtKolic As New NumTextBox("+0")
    Private WithEvents txtAktivenS As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtOpis As New OpstTextBox

    Dim lblpMagVr As New Label
    Dim lblMagVr As New Label
    Dim lblpNetoVr As New Label
    Dim lblNetoVr As New Label
    Dim lblpDanokVr As New Label
    Dim lblDanokVr As New Label
    Dim lblOdKomint As New Label
    Private WithEvents cmdOdKomint As New System.Windows.Forms.Button
    Dim lblPromGrPgr As New Label
    Private WithEvents cmdPromGrPgr As New System.Windows.Forms.Button
    Dim lblOdKatalog As New Label
    Private WithEvents cmdOdKatalog As New System.Windows.Forms.Button
    Dim lblIznosDog As New Label
    Private WithEvents txtIznosDog As New NumTextBox

    Private WithEvents lstStavki As NasLstEd

End Class
