Partial Class ObrExpPellaria

    Private lblIme As New Label
    Private lblOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblIme, Nothing, True)

    Private lblDatum_Od As New Label
    Private WithEvents txtDatum_Od As New DatumTextBox
    Private lblDatum_Do As New Label
    Private WithEvents txtDatum_Do As New DatumTextBox

    Private lblTipDokProd As New Label
    Private txtTipDokProd As New OpstTextBox
    Private lblTipDokFin As New Label
    Private txtTipDokFin As New OpstTextBox
    Private lblKurs As New Label
    Private WithEvents txtKurs As New WTrgP.NumTextBox
    Private grboxOpt As New GroupBox
    Private optCSV As New OpstRadioButton
    Private optXML As New OpstRadioButton

    Private grboxIzv As New GroupBox
    Private WithEvents optPord As New OpstRadioButton
    Private WithEvents optTeva As New OpstRadioButton

    Private lblImePodg As New Label
    Private lblPodg As New Label
    Private WithEvents txtSifPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing, True)
    Private lblImeGr As New Label
    Private lblGr As New Label
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing, True)

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
