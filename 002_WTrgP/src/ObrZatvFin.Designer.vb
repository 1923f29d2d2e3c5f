Partial Class ObrZatvFin
    Private GreskaProv As New ErrorProvider
    Private lblSifra_kup As New Label
    Private lblSifOe As New Label
    Private lblSifGOe As New Label
    Private lblDatum_Zatv As New Label
    Private lblDatumDo As New Label
    Private lblKto As New Label
    Private lblKupDob As New Label
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblPatnik As New Label
    Private lblDivizija As New Label
    Private lblImeKup As New Label
    Private lblImeOrg As New Label
    Private lblImeGOrg As New Label
    Private lblImeKto As New Label
    Private lblImePatnik As New Label
    Private lblImeDiv As New Label
    Private lblTolDen As New Label
    Private WithEvents txtBroj_Zatv As New NumTextBox
    Private WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, True)
    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, True)
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, GreskaProv)
    Private WithEvents txtKojaVal As New TugaSifra("KrsLista", 3, lblImeVal, Nothing)
    Private WithEvents txtDatum_Zatv As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents txtKupDob As New StrTextBox(1, "KD", False, GreskaProv)
    Private WithEvents txtCelIznDok As New NumTextBox
    Private WithEvents txtSakamIznZatv As New NumTextBox
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 3, lblImePatnik, GreskaProv, True)
    Private WithEvents txtSifra_Div As New TugaSifra("Divizii", 3, lblImeDiv, GreskaProv, True)
    Private WithEvents cmdRaspr As New Button
    Private WithEvents cmdOznDoDat As New Button
    Private WithEvents cmdKart As New Button
    Private lblOznDoDat As New Label
    Private txtOznDoDat As New DatumTextBox
    Private grboxOsn As New GroupBox
    Private grboxPodr As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents MeniKomint As New ContextMenu
    Private txtBrojDok As New OpstTextBox
    Private txtOeDokBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private txtDatDosp As New OpstTextDatum
    Private txtOtvIznos As New NumTextBox("+0")
    Private txtDP As New OpstTextBox
    Public WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtDolzi As New NumTextBox("+0")
    Private WithEvents txtPobaruva As New NumTextBox("+0")
    Private txtOe As New OpstTextBox
    Private txtDok As New OpstTextBox
    Private txtBroj As New OpstTextBox
    Private txtAnID As New OpstTextBox
    Private txtKurs As New NumTextBox
    Private WithEvents txtProcent As New NumTextBox
    Private pnlDodPod As New GroupBox
    Private pnlStavki As New Panel
    Private lblpSaldo As New Label
    Private lblpDolzi As New Label
    Private lblpPobaruva As New Label
    Private lblSaldo As New Label
    Private lblDolzi As New Label
    Private lblPobaruva As New Label
    Private lblssSaldo As New Label
    Private lblsSaldo As New Label
    Private lblsDolzi As New Label
    Private lblsPobaruva As New Label
    Private pnlPodredi As New Panel
    Private lblDatDok As New Label
    Private lblDatDosp As New Label
    Private WithEvents rDatumDok As New OpstRadioButton
    Private WithEvents rDatumDosp As New OpstRadioButton
    Private WithEvents chPrikDenarski As New OpstCheckBox
    Private WithEvents MojList As NasLstEd

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#Region " Dispose(disposing As Boolean) Code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
