Partial Class PodgAnPr
    Inherits PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblLstOE As New Label

    Private lblDatumOd As New Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblDatumDo As New Label
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)

    Private lblSifGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblSifPodgr As New Label
    Private lblImePodgr As New Label
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)

    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private lblDenovi As New Label
    Private lblOpisDenovi As New Label
    Private WithEvents txtDenovi As New NumTextBox

    Private lblPlan As New Label
    Private lblOpisPlan As New Label
    Private WithEvents txtPlan As New NumTextBox

    Private lblKojIzv As New Label
    Private lblImeKojIzv As New Label
    Private WithEvents txtKojIzv As New OpstTextBox

    Private lblBrojNaDenovi As New Label
    Private WithEvents txtBrojNaDenovi As New OpstTextBox

    Private lblDatumIsporaka As New Label
    Private WithEvents txtDatumIsporaka As New DatumTextBox

    Private lblZadolz As New Label

    Private grbox1 As New GroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#Region " Windows Form Designer generated code "

    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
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
