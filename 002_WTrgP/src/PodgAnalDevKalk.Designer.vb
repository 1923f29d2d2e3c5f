Partial Class PodgAnalDevKalk
    Inherits WTrgP.PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New System.Windows.Forms.Label
    Private WithEvents lstOrgEd As New WTrgP.OpstChkListBox
    Private lblKomint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblTipDok As New System.Windows.Forms.Label
    Private lblImeTipDok As New System.Windows.Forms.Label
    Private WithEvents txtTipDok As New WTrgP.TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New WTrgP.OpstCheckBox
    Private chDatVnes As New WTrgP.OpstCheckBox
    Private lblBrDok As New System.Windows.Forms.Label
    Private WithEvents txtBrDokOd As New WTrgP.OpstTextBox
    Private WithEvents txtBrDokDo As New WTrgP.OpstTextBox
    Private lblBrNal As New System.Windows.Forms.Label
    Private lblBrNalOd As New System.Windows.Forms.Label
    Private WithEvents txtBrNalOd As New WTrgP.OpstTextBox
    Private WithEvents txtBrNalDo As New WTrgP.OpstTextBox
    Private lblTipNal As New System.Windows.Forms.Label
    Private lblImeTipNal As New System.Windows.Forms.Label
    Private WithEvents txtTipNal As New WTrgP.TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblIznos As New System.Windows.Forms.Label
    Private WithEvents txtIznosOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtIznosDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private lblArtikli As New System.Windows.Forms.Label
    Private WithEvents chArtikli As New WTrgP.OpstCheckBox
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblch As New System.Windows.Forms.Label
    Private grboxNalog As New System.Windows.Forms.GroupBox
    Private grboxOE As New System.Windows.Forms.GroupBox
    Private lblDetalna As New System.Windows.Forms.Label
    Private WithEvents chDetalna As New WTrgP.OpstCheckBox
    Private lblKto As New System.Windows.Forms.Label
    Private lblImeKto As New System.Windows.Forms.Label
    Private WithEvents txtKto As New WTrgP.TugaSifra("Komint", 6, lblImeKto, Nothing)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgAnalDevKalk"

    End Sub

End Class
