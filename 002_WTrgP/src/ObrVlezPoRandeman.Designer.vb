Partial Public Class ObrVlezPoRandeman
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider

    Private lblSifGOe As New Label
    Private lblDatum As New Label
    Private lblDatOdSur As New Label
    Private lblDatDoSur As New Label
    Private lblIzberi As New Label
    Private lblImeGOrg As New Label
    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, False)
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtDatOdSur As New DatumTextBox
    Private WithEvents txtDatDoSur As New DatumTextBox
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private lblPrimTez As New Label
    Private lblPrimBr As New Label
    Private txtPrimTez As New NumTextBox
    Private txtPrimBr As New NumTextBox
    Private lblPrimTezSt As New Label
    Private lblPrimBrSt As New Label
    Private txtPrimTezSt As New Label
    Private txtPrimBrSt As New Label
    Private WithEvents cmdPrik As New Button
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private lblIsporacano As New Label
    Private txtSifArt As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtSifTar As New OpstTextBox
    Private txtPOsn As New OpstTextBox
    Private WithEvents txtIspBr As New NumTextBox
    Private WithEvents txtIspTez As New NumTextBox
    Private WithEvents txtProcRand As New NumTextBox
    Private WithEvents txtTezZiva As New NumTextBox
    Private txtDokrID As New OpstTextBox
    Private txtSifOe As New OpstTextBox
    Private txtSifDok As New OpstTextBox
    Private txtBrDok As New OpstTextBox
    Private txtDatDok As New OpstTextBox
    Private txtAltKolic As New OpstTextBox
    Private WithEvents txtOK As New OpstTextBox
    Private WithEvents cmdPrikVlez As New Button
    Private pnlStavki As New Panel

    Private WithEvents MojList As NasLstEd
    Private WithEvents lstSur As NasLstEd

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
