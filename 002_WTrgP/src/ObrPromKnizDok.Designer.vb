Partial Class ObrPromKnizDok
    Inherits ObrOpst

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private GreskaProv As New ErrorProvider

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxEkst As New System.Windows.Forms.GroupBox

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private lblOrgEdPr As New Label
    Private lblImeOrgEdPr As New Label
    Private WithEvents txtOrgEdPr As New TugaSifra("OrgEd", 3, lblImeOrgEdPr, Nothing, True)
    Private lblDatum As New Label
    Private lblRok As New Label
    Private lblDatum_dosp As New Label
    Private lblSifra_kup As New Label
    Private lblSifra_Obj As New Label
    Private lblIdentif_br As New Label
    Private lblIspratnica As New Label
    Private lblSifra_Pat As New Label
    Private lblKto As New Label
    Private lblImeKup As New Label
    Private lblImePat As New Label
	Private lblImeKto As New Label
    Private lblIzn As New Label
    Private WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Friend WithEvents txtIdentif_br As New OpstTextBox
    Private WithEvents txtIspratnica As New OpstTextBox
    Private WithEvents txtDatum_dok As New DatumTextBox
    Private WithEvents txtRok As New NumTextBox
    Private WithEvents txtDatum_dosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, GreskaProv)
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private txtToc200 As New NumTextBox
    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, GreskaProv, True)
    Private lblPrazen As New Label
    Private lblProdMest As New Label
    Private lblImeProdMest As New Label
    Private txtProdMest As New TugaSifra("ProdMest", 6, lblImeProdMest, GreskaProv)

End Class
