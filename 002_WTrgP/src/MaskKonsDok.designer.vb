Partial Public Class MaskKonsDok
    Inherits WTrgP.MaskOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents SlobTekst As New OpstTextMultBox("D")

    Private GreskaProv As New ErrorProvider

    Private lblSifOE As New Label
    Private lblImeOrg As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label

    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private lblSifKom As New Label
    Private lblImeKom As New Label
    Private lblDatDok As New Label
    Private lblDatMag As New Label
    Private lblRok As New Label

    Private lblIznos As New Label
    Private lblECD As New Label
    Private lblVozilo As New Label
    Private lblKoleti As New Label
    Private lblPaleti As New Label
    Private lblBruto As New Label
    Private lblNeto As New Label
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblKurs As New Label
    Private lblIspratnica As New Label
    Private lblIdentif As New Label
    Private lblKojaSmetka As New Label

    Private lblSwift As New Label
    Private lblZBroj As New Label
    Private lblSBroj As New Label

    Private lblEcdVlezZaedn As New Label
    Private lblSifDokVlezZaedn As New Label
    Private lblBrDokVlezZaedn As New Label
    Private lblImeDokVlezZaedn As New Label

    Private WithEvents txtEcdVlezZaedn As New OpstTextBox

    Private WithEvents txtSifDokVlezZaedn As New TugaSifra("TipDok", 3, lblImeDokVlezZaedn, GreskaProv)

    Private WithEvents txtBrDokVlezZaedn As New NumTextBox(True)

    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)

    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

    Private WithEvents txtBrDok As New NumTextBox(True)

    Private lblDatum_dosp As New Label

    Private WithEvents txtDatum_dosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)

    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)

    Private WithEvents txtRok As New NumTextBox(True)

    Private WithEvents txtDatDok As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents txtDatMag As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)

    Private WithEvents txtKurs As New NumTextBox

    Private WithEvents txtECD As New StrTextBox(40, "", True, GreskaProv)

    Private WithEvents txtVozilo As New OpstTextBox

    Private WithEvents txtKoleti As New NumTextBox

    Private WithEvents txtPaleti As New NumTextBox

    Private WithEvents txtBrutoStav As New NumTextBox

    Private WithEvents txtNetoStav As New NumTextBox

    Private lblGenUces As New Label

    Private WithEvents txtGenUces As New NumTextBox

    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

    Private WithEvents txtIspratnica As New OpstTextBox

    Private WithEvents txtIdentif As New OpstTextBox

    Public WithEvents txtKojaSmetka As New StrTextBox(1, "", True, GreskaProv)

    Public WithEvents txtSwift As New OpstTextBox

    Private WithEvents txtZBroj As New OpstTextBox

    Private WithEvents txtSBroj As New OpstTextBox

    Private grboxOsn As New GroupBox
    Private txtImeArt As New OpstTextBox

    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)

    Private WithEvents txtPakuv As New NumTextBox("+0")

    Private WithEvents txtKolic As New NumTextBox

    Private WithEvents txtDevCena As New NumTextBox

    Private WithEvents txtSifTar As New OpstTextBox

    Private WithEvents txtPOsn As New NumTextBox

    Private WithEvents txtUces As New NumTextBox

    Private WithEvents txtSifDokVlezStav As New OpstTextBox

    Private WithEvents txtBrojKonsVlezStav As New OpstTextBox

    Private WithEvents txtNeto As New NumTextBox

    Private WithEvents txtBruto As New NumTextBox

    Private WithEvents txtCenaPak As New NumTextBox

    Private WithEvents txtPloviTekSost As New OpstTextBox

    Private WithEvents txtPloviTekCena As New OpstTextBox

    Private WithEvents txtPloviKontrSer As New OpstTextBox

    Private grboxDodStavki As New GroupBox
    Private lblSifTar As New Label
    Private lblImeTar As New Label

    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)

    Private WithEvents lblDDvProc As New System.Windows.Forms.Label

    Private WithEvents lblDPOsn As New System.Windows.Forms.Label

    Private lblpDevVr As New Label
    Private lblDevVr As New Label

    Private lblpTekSost As New Label
    Private lblTekSost As New Label

    Private lblpTekSostZbirna As New Label
    Private lblTekSostZbirna As New Label

    Private lblpTekCena As New Label
    Private lblTekCena As New Label

    Private lblpZbirNeto As New Label
    Private lblZbirNeto As New Label

    Private lblpZbirBruto As New Label
    Private lblZbirBruto As New Label

    Private lblpZbirPak As New Label
    Private lblZbirPak As New Label

    Private pnlStavki As New Panel

    Private WithEvents lstStavki As NasLstEd

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
