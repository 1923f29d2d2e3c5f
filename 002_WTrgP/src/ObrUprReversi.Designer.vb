Partial Class ObrUprReversi
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider()

    Private lblSifOe As New Label
    Private lblImeOe As New Label
    Private lblDatumOd, lblPrikazi, lblKopii As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private txtKopii As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot, 1)
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Private WithEvents cmdIzv As New System.Windows.Forms.Button
    Private lblSifPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, Nothing)
    Private WithEvents optOtvoreni As New OpstCheckBox
    Private WithEvents optZatvoreni As New OpstCheckBox
    Private grboxOsn, grboxEkst As New System.Windows.Forms.GroupBox
    Private WithEvents optNisto As New OpstRadioButton
    Private WithEvents optEkr As New OpstRadioButton
    Private WithEvents optPrn As New OpstRadioButton
    Private WithEvents grboxPec As New System.Windows.Forms.GroupBox
    Private lbltxtSuma As New System.Windows.Forms.Label
    Private lblLegenda As New System.Windows.Forms.Label
    Private WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtOeDokBroj As New OpstTextBox
    Private WithEvents txtDatum As New OpstTextBox
    Private WithEvents txtDokrID As New OpstTextBox
    Private WithEvents txtSifDok As New OpstTextBox
    Private WithEvents txtBrDok As New OpstTextBox
    Private WithEvents txtIdentif_Br As New OpstTextBox
    Private WithEvents txtMagVrDan As New NumTextBox
    Private txtSifKup, txtImeKup, txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private txtKatBr As New OpstTextBox
    Private txtKontrSer As New OpstTextBox
    Private txtKontrSerUI As New OpstTextBox
    Private WithEvents txtMagCena As New NumTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtKolicSega As New NumTextBox
    Private WithEvents txtVrSega As New NumTextBox
    Private pnlStavki As New System.Windows.Forms.Panel
    Private lblDogBr As New System.Windows.Forms.Label
    Private WithEvents lstDogBr As New OpstComboBox(ComboBoxStyle.DropDownList, False, True)

    Private WithEvents MojList As NasLstEd

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        components = New System.ComponentModel.Container()
    End Sub

End Class
