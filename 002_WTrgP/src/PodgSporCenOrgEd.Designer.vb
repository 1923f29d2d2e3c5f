Partial Class PodgSporCenOrgEd

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEdCeni As New System.Windows.Forms.Label
    Private lblImeOrgEdCeni As New System.Windows.Forms.Label
    Private WithEvents txtOrgEdCeni As New TugaSifra("OrgEd", 6, lblImeOrgEdCeni, Nothing, True)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblLstOE As New System.Windows.Forms.Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSamoRazl As New System.Windows.Forms.Label
    Private WithEvents chSamoRazl As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private lblBrands As New System.Windows.Forms.Label
    Private lblImeBrand As New System.Windows.Forms.Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblDivizija As New System.Windows.Forms.Label
    Private lblImeDivizija As New System.Windows.Forms.Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private lblImeDr1 As New System.Windows.Forms.Label
    Private lblImeDr2 As New System.Windows.Forms.Label
    Private lblImeDr3 As New System.Windows.Forms.Label
    Private lblImeDr4 As New System.Windows.Forms.Label
    Private lblImeDr5 As New System.Windows.Forms.Label
    Private lblImeDr6 As New System.Windows.Forms.Label
    Private lblImeDr7 As New System.Windows.Forms.Label
    Private lblDr1 As New System.Windows.Forms.Label
    Private lblDr2 As New System.Windows.Forms.Label
    Private lblDr3 As New System.Windows.Forms.Label
    Private lblDr4 As New System.Windows.Forms.Label
    Private lblDr5 As New System.Windows.Forms.Label
    Private lblDr6 As New System.Windows.Forms.Label
    Private lblDr7 As New System.Windows.Forms.Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Private lblKup1 As New System.Windows.Forms.Label
    Private lblImeKup1 As New System.Windows.Forms.Label
    Private WithEvents txtKup1 As New TugaSifra("Komint", 6, lblImeKup1)
    Private lblKup2 As New System.Windows.Forms.Label
    Private lblImeKup2 As New System.Windows.Forms.Label
    Private WithEvents txtKup2 As New TugaSifra("Komint", 6, lblImeKup2)
    Private lblKup3 As New System.Windows.Forms.Label
    Private lblImeKup3 As New System.Windows.Forms.Label
    Private WithEvents txtKup3 As New TugaSifra("Komint", 6, lblImeKup3)
    Private lblKup4 As New System.Windows.Forms.Label
    Private lblImeKup4 As New System.Windows.Forms.Label
    Private WithEvents txtKup4 As New TugaSifra("Komint", 6, lblImeKup4)
    Private lblKup5 As New System.Windows.Forms.Label
    Private lblImeKup5 As New System.Windows.Forms.Label
    Private WithEvents txtKup5 As New TugaSifra("Komint", 6, lblImeKup5)
    Private WithEvents grboxSporedba As New System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
