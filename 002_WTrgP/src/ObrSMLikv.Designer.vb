Partial Class ObrSMLikv
    Inherits ObrOpst

    Private lblSifOe As New Label, lblImeOe As New Label, lblDatumOd As New Label, lblPrikazi As New Label, lblKopii As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private lblSifDok As New Label, lblImeDok As New Label
    Private WithEvents txtSifra_Dok As New TugaSifra("TipDok", 3, lblImeDok, Nothing)
    Private lblSifKup As New Label, lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private txtKopii As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot, 1)
    Private WithEvents cmdPrik As New Button
    Private WithEvents cmdOtvori As New Button
    Private WithEvents optOtvoreni As New OpstCheckBox
    Private WithEvents optZatvoreni As New OpstCheckBox
    Private grboxOsn As New GroupBox, grboxEkst As New GroupBox
    Private WithEvents optNisto As New OpstRadioButton
    Private WithEvents optEkr As New OpstRadioButton
    Private WithEvents optPrn As New OpstRadioButton
    Private WithEvents grboxPec As New GroupBox
    Private lblSuma As New Label, lbltxtSuma As New Label, lblLegenda As New Label
    Private WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtBeseSt As New OpstTextBox
    Private WithEvents txtOeDokBroj As New OpstTextBox
    Private WithEvents txtDatum As New OpstTextBox
    Private WithEvents txtSifKup As New OpstTextBox
    Private WithEvents txtSifObj As New OpstTextBox
    Private WithEvents txtImeKup As New OpstTextBox
    Private WithEvents txtDokrID As New OpstTextBox
    Private WithEvents txtToc200 As New NumTextBox
    Private WithEvents txtSifDok As New OpstTextBox
    Private WithEvents txtBrDok As New OpstTextBox
    Private WithEvents txtIdentif_Br As New OpstTextBox
    Private WithEvents txtDanok1 As New NumTextBox
    Private WithEvents txtDanok2 As New NumTextBox
    Private WithEvents txtMagVrDan As New NumTextBox
    Private WithEvents txtMarza As New NumTextBox
    Private WithEvents txtRok As New NumTextBox
    Private txtProveren As New OpstTextBox
    Private pnlStavki As New Panel
    Private WithEvents MojList As NasLstEd
    Private lblSUMIznos As New Label, lblSUMTar1 As New Label, lblSUMTar2 As New Label, lblSUMMarza As New Label, lblSUMProdVred As New Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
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
        components = New System.ComponentModel.Container
    End Sub

End Class
