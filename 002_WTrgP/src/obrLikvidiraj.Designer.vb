Partial Class obrLikvidiraj
Inherits ObrOpst

	Private GreskaProv As New ErrorProvider
	Private grboxOsn As New GroupBox
	Private grboxDrPod As New GroupBox
	Private lblOrgEd As New Label
	Private lblImeOrgEd As New Label
	Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
	Private lblSifDok As New Label
	Private lblImeDok As New Label
	Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
	Private lblBrDokOd As New Label
	Private WithEvents txtBrDokOd As New NumTextBox(True)
	Private lblStKomint As New Label
	Private lblStIznos As New Label
	Private lblStDanok1 As New Label
	Private lblStDanok2 As New Label
	Private lblStDatum As New Label
	Private lblIznDesno As New Label
	Private lblDatDesno As New Label
	Private lblExtBrDok As New Label
	Private lblBrNal As New Label
	Private lblDrNal As New Label
	Private lblKto As New Label
	Private lblImeKto As New Label
	Private lblPatnik As New Label
	Private lblImePatnik As New Label
	Private lblSifKom As New Label
	Private lblImeKom As New Label
	Private lblDatDok As New Label
	Private lblRok As New Label
	Private lblIznos As New Label
	Private lblDatDosp As New Label
	Private lblOpis As New Label
	Private lblDDV1 As New Label
	Private lblDDV2 As New Label
	Private lblNeodanocen As New Label
	Private lblOsnovica As New Label
	Private lblOsn1 As New Label
	Private lblOsn2 As New Label
	Private lblND As New Label
	Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, GreskaProv)
	Private WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
	Private WithEvents txtSifPat As New TugaSifra("Patnici", 3, lblImePatnik, Nothing)
	Private lblTipN As New Label
	Private lblTipNal As New Label
	Private WithEvents txtBrDok As New NumTextBox(True)
	Private WithEvents txtBrNal As New NumTextBox(True)
	Private WithEvents txtExtBrDok As New StrTextBox(25, "", True, GreskaProv)
	Private WithEvents txtRok As New NumTextBox(True)
	Private WithEvents txtDatDok As New DatumTextBox
	Private WithEvents txtDatDosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents txtIznos As New NumTextBox
	Private WithEvents txtDDV1 As New NumTextBox
	Private WithEvents txtDDV2 As New NumTextBox
	Private WithEvents txtBezDanok As New NumTextBox
	Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
	Private lblSifVal As New Label
	Private lblImeVal As New Label
	Private lblKurs As New Label
	Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
	Private WithEvents txtKurs As New NumTextBox(HorizontalAlignment.Right, "+0")
	Private lblIznDen As New Label
	Private WithEvents txtIznDenZaDevDok As New NumTextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
