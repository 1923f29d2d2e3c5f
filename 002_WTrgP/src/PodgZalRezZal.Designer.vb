Partial Public Class PodgZalRezZal
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Private lblGrNar As New Label
    Private lblImeGrNar As New Label
    Private WithEvents txtGrNar As TugaSifra = New TugaSifra("GrNar", 3, lblImeGrNar, True)

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As TugaSifra = New TugaSifra("Komint", 6, lblImeKom)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As TugaSifra = New TugaSifra("Grupi", 3, lblImeGr)

    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As TugaSifra = New TugaSifra("Podgrupi", 6, lblImePodg)

    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As TugaSifra = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As TugaSifra = New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)

    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private WithEvents txtDrugo1 As TugaSifra = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As TugaSifra = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As TugaSifra = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As TugaSifra = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As TugaSifra = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private grboxSelect As New GroupBox
    Private grboxPod As New GroupBox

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

#End Region

End Class
