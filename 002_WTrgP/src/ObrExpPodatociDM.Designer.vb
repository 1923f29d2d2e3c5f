Partial Public Class ObrExpPodatociDM
    Inherits ObrOpst

    Dim lblImeOrg As New Label
    Dim lblOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, Nothing, True)

    Dim lblPrOrgEd As New Label
    Dim lblPrImeOrgEd As New Label
    Dim WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing, True)

    Dim lblDatum_Od As New Label
    Dim WithEvents txtDatum_Od As New DatumTextBox
    Dim lblDatum_Do As New Label
    Dim WithEvents txtDatum_Do As New DatumTextBox
    Dim grboxIzv As New GroupBox
    Dim WithEvents chDnProm As New OpstCheckBox
    Dim WithEvents chPriemi As New OpstCheckBox
    Dim WithEvents chProd As New OpstCheckBox
    Dim WithEvents chNivel As New OpstCheckBox
    Dim WithEvents chPrenosnici As New OpstCheckBox
    Dim WithEvents chDevKalk As New OpstCheckBox
    Dim WithEvents chRazno As New OpstCheckBox
    Dim WithEvents btnSiteChk As New System.Windows.Forms.Button
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Dim WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing, True)

    Dim lblTipNal As New Label
    Dim lblImeTipNal As New Label
    Dim WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)

    Dim lblEksportVoFolder As New Label
    Dim txtEksportVoFolder As New OpstTextBox
    Dim lblMozeEksport As New Label
    Dim chkMozeEksport As New OpstCheckBox

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ObrExpPodatociDM
        '
        components = New System.ComponentModel.Container

    End Sub

End Class
