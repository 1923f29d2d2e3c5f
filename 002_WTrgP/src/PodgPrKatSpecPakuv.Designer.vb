Partial Class PodgPrKatSpecPakuv
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

#Region "Labeli"
    Dim lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, True, Nothing)
    Dim lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblBrands As New Label, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Dim lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Dim lblDivizija As New Label, lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim lblZBrand As New Label, lblImeZBrand As New Label
    Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)
    Dim lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label
    Dim lblImeDr4 As New Label, lblImeDr5 As New Label, lblImeDr6 As New Label
    Dim lblImeDr7 As New Label
    Dim lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label
    Dim lblDr4 As New Label, lblDr5 As New Label, lblDr6 As New Label
    Dim lblDr7 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Dim lblTipMat As New Label, lblImeTipMat As New Label
    Private WithEvents txtTipMat As New TugaSifra("KatSpecTipMat", 4, lblImeTipMat, Nothing, True)
#End Region
End Class
