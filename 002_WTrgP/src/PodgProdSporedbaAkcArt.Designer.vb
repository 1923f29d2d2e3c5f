Partial Class PodgProdSporedbaAkcArt
    Inherits WTrgP.PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrged As New System.Windows.Forms.Label
    Private lblImeOrged As New System.Windows.Forms.Label
    Private txtOrged As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrged, GreskaProv, True)
    Private lblGrOrged As New System.Windows.Forms.Label
    Private lblImeGrOrged As New System.Windows.Forms.Label
    Private txtGrOrged As New WTrgP.TugaSifra("GrOrg", 6, lblImeGrOrged, True, GreskaProv, True)
    Private lblDatOd As New System.Windows.Forms.Label
    Private lblDatDo As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatOd2 As New System.Windows.Forms.Label
    Private lblDatDo2 As New System.Windows.Forms.Label
    Private WithEvents txtDatOd2 As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo2 As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblArtOd As New System.Windows.Forms.Label
    Private lblImeArtOd As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 20, lblImeArtOd, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 20, lblImeArtDo, Nothing)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblBrend As New System.Windows.Forms.Label
    Private lblImeBrend As New System.Windows.Forms.Label
    Private WithEvents txtBrend As New TugaSifra("DrgPodel", 6, lblImeBrend, Nothing)
    Private lblLokac As New System.Windows.Forms.Label
    Private WithEvents txtLokac As New OpstTextBox
    Private lblSifDob As New System.Windows.Forms.Label
    Private lblImeDob As New System.Windows.Forms.Label
    Private txtSifDob As New WTrgP.TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblTipDokProd As New System.Windows.Forms.Label
    Private lstTipDokProd As New WTrgP.OpstChkListBox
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
    Private lblSifDiv As New System.Windows.Forms.Label
    Private lblImeDiv As New System.Windows.Forms.Label
    Private txtSifDiv As New WTrgP.TugaSifra("Divizii", 6, lblImeDiv, GreskaProv)
    Private lblZbPoOE As New System.Windows.Forms.Label
    Private chZbPoOE As New WTrgP.OpstCheckBox

    'Required by the Windows Form Designer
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
