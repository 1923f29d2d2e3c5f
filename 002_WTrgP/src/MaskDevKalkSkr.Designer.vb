Partial Class MaskDevKalkSkr

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub

#End Region

#Region " Definicija na komponentite "

    Private WithEvents cmdPrevzProfra As New System.Windows.Forms.Button
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifOE As New System.Windows.Forms.Label
    Private lblImeOrg As New System.Windows.Forms.Label
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblBrDok As New System.Windows.Forms.Label
    Private lblBrKalk As New System.Windows.Forms.Label
    Private lblBrNal As New System.Windows.Forms.Label
    Private lblDrNal As New System.Windows.Forms.Label
    Private lblKto As New System.Windows.Forms.Label
    Private lblImeKto As New System.Windows.Forms.Label
    Private lblSifKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private lblDatDok As New System.Windows.Forms.Label
    Private lblRok As New System.Windows.Forms.Label
    Private lblIznos As New System.Windows.Forms.Label
    Private lblDatDosp As New System.Windows.Forms.Label
    Private lblStorno As New System.Windows.Forms.Label
    Private lblOpis As New System.Windows.Forms.Label
    Private lblECD As New System.Windows.Forms.Label
    Private lblSifVal As New System.Windows.Forms.Label
    Private lblImeVal As New System.Windows.Forms.Label
    Private lblKurs As New System.Windows.Forms.Label
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private lblNeFaktTr As New System.Windows.Forms.Label
    Private lblNeFaktD1 As New System.Windows.Forms.Label
    Private lblNeFaktD2 As New System.Windows.Forms.Label
    Private lblDodDanok1 As New System.Windows.Forms.Label
    Private lblDodDanok2 As New System.Windows.Forms.Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrKalk As New NumTextBox(True)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtStorno As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtECD As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents chkMagSoDanok As New OpstCheckBox
    Private WithEvents txtNeFaktTr As New NumTextBox("0+-")
    Private WithEvents txtNeFaktD1 As New NumTextBox("0+-")
    Private WithEvents txtNeFaktD2 As New NumTextBox("0+-")
    Private WithEvents txtDodDanok1 As New NumTextBox("0+")
    Private WithEvents txtDodDanok2 As New NumTextBox("0+")
    Private lblSoDanok As New System.Windows.Forms.Label
    Private lblKasa As New System.Windows.Forms.Label
    Private WithEvents txtKasa As New NumTextBox
    Private lblGenUces As New System.Windows.Forms.Label
    Private WithEvents txtGenUces As New NumTextBox
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDrPod As New System.Windows.Forms.GroupBox

    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtDevCena As New NumTextBox
    Private WithEvents txtUces As New NumTextBox
    Private WithEvents txtSifTar As New OpstTextBox
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtCarBroj As New OpstTextBox
    Private WithEvents txtCarProc As New NumTextBox
    Private WithEvents txtPrelev As New NumTextBox
    Private WithEvents txtKalo As New NumTextBox
    Private WithEvents txtTrPredCar As New NumTextBox
    Private WithEvents txtTrPoCar As New NumTextBox
    Private WithEvents txtProdCena As New NumTextBox(HorizontalAlignment.Right, "+0")
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private WithEvents txtFaktKolic As New NumTextBox

    Private grboxDodStavki As New System.Windows.Forms.GroupBox
    Private lblSifTar As New System.Windows.Forms.Label
    Private lblImeTar As New System.Windows.Forms.Label
    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
    Private WithEvents lblDDvProc As New System.Windows.Forms.Label
    Private WithEvents lblDPOsn As New System.Windows.Forms.Label
    Private lblSifCarB As New System.Windows.Forms.Label
    Private lblImeCarBr As New System.Windows.Forms.Label
    Private lblMarza As New System.Windows.Forms.Label
    Private lblTrPredC As New System.Windows.Forms.Label
    Private lblTrPoC As New System.Windows.Forms.Label
    Private WithEvents txtDMarza As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtDCarBroj As New TugaSifra("CBroevi", 10, lblImeCarBr, GreskaProv)
    Private WithEvents txtDTrPredCar As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+0")
    Private WithEvents txtDTrPoCar As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+0")
    Private lblMagSoDanok As New System.Windows.Forms.Label
    Private lblpNabVr As New System.Windows.Forms.Label
    Private lblNabVr As New System.Windows.Forms.Label
    Private lblpTekSost As New System.Windows.Forms.Label
    Private lblTekSost As New System.Windows.Forms.Label
    Private lblpTekCena As New System.Windows.Forms.Label
    Private lblTekCena As New System.Windows.Forms.Label

    Private WithEvents lstStavki As NasLstEd

#End Region

End Class
