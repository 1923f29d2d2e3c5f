Partial Class PodgOutOf
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents txtArtOd, txtArtDo As TugaSifra
    Private WithEvents txtKom As TugaSifra
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents txtZbBrand As TugaSifra
    Private WithEvents txtDrugo1, txtDrugo2, txtDrugo3, txtDrugo4 As TugaSifra
    Private WithEvents txtDrugo5 As TugaSifra
    Dim lblOrgEd, lblImeOrgEd As Label
    Dim lblGOrgEd, lblGImeOrgEd As Label
    Dim lblOd, lblDo As Label
    Private WithEvents txtOd, txtDo As DatumTextBox
    Dim chSite As OpstCheckBox
    Dim lblArt, lblImeArt, lblArtDo, lblImeArtDo As Label
    Dim lblKom, lblImeKom As Label
    Dim lblGr, lblImeGr As Label
    Dim lblPodg, lblImePodg As Label
    Dim lblLok As Label
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents lstPodr As OpstListBox
    Dim lblVred As Label
    Dim lblBrand, lblImeBrand As Label
    Dim lblZbBrand, lblImeZbBrand As Label
    Dim lblSoPodzbirovi As Label
    Private WithEvents chVred, chSoPodZbirovi As OpstCheckBox
    Dim lblch, lblch1 As Label
    Dim lblIzvDost As Label

    Dim grboxPodArt, grboxProsProd As GroupBox
    Dim lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5 As Label
    Dim lblDr1, lblDr2, lblDr3, lblDr4, lblDr5 As Label

    Dim lblPodr As Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
