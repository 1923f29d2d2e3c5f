Partial Class PodgPregZbDokr
    Inherits WTrgP.PodgOpst

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd)

    Private lblGOrgEd As Label = New Label
    Private lblGImeOrgEd As Label = New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox

    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As TugaSifra = New TugaSifra("TipDok", 6, lblImeTipDok)

    Private lblTipDok2 As New Label
    Private lblImeTipDok2 As New Label
    Private WithEvents txtTipDok2 As TugaSifra = New TugaSifra("TipDok", 6, lblImeTipDok2)

    Private lblTipDok3 As New Label
    Private lblImeTipDok3 As New Label
    Private WithEvents txtTipDok3 As TugaSifra = New TugaSifra("TipDok", 6, lblImeTipDok3)

    Private lblBrDok As New Label
    Private WithEvents txtBrDokOd As OpstTextBox = New OpstTextBox
    Private WithEvents txtBrDokDo As OpstTextBox = New OpstTextBox

    Private lblPrev As New Label
    Private lblImePrev As New Label
    Private WithEvents txtPrev As TugaSifra = New TugaSifra("Prevoznik", 6, lblImePrev)

    Private lblMarkiran As New Label
    Private lblMarkiranOpis As New Label
    Private WithEvents txtMarkiran As StrTextBox = New StrTextBox(1, "DN ", True, GreskaProv)

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As TugaSifra = New TugaSifra("Komint", 6, lblImeKomint)

    Private lblStavki As New Label
    Private WithEvents chStavki As OpstCheckBox = New OpstCheckBox
    Private lblPotpis As New Label
    Private WithEvents chPotpis As OpstCheckBox = New OpstCheckBox
    Private lblPrikKDrugo1 As New Label
    Private WithEvents chPrikKDrugo1 As OpstCheckBox = New OpstCheckBox

    Private lblGrad As New Label
    Private lblImeGrad As New Label
    Private WithEvents txtGrad As TugaSifra = New TugaSifra("Grad", 4, lblImeGrad, Nothing, True)

    Private lblPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 3, lblImePat)

    Private lblPodr As New Label
    Private WithEvents lstPodr As OpstListBox = New OpstListBox
    Private lblPodrPoPrev As New Label
    Private WithEvents chPodrPoPrev As OpstCheckBox = New OpstCheckBox
    Private lblNaslov As New Label
    Private WithEvents txtNaslov As OpstTextBox = New OpstTextBox
    Private lblPrevoznik As New Label
    Private WithEvents txtPrevoznik As OpstTextBox = New OpstTextBox
    Private lblDest As New Label
    Private WithEvents txtDest As OpstTextBox = New OpstTextBox
    Private lblPecTovList As New Label
    Private WithEvents chPecTovList As OpstCheckBox = New OpstCheckBox
    Private lblPecKomdokHrana As New Label
    Private WithEvents chPecKomDokHrana As OpstCheckBox = New OpstCheckBox

    'Form overrides dispose to clean up the component list.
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
