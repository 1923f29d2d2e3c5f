Partial Public Class Podg_SM_AMD
    Inherits WTrgP.PodgOpst

    Private WithEvents lstOrgEd As WTrgP.OpstChkListBox
    Private WithEvents txtTipNal As WTrgP.TugaSifra
    Private WithEvents txtTipDok As WTrgP.TugaSifra
    Private WithEvents txtPat As WTrgP.TugaSifra
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents txtBrDokDo As WTrgP.OpstTextBox
    Private WithEvents txtBrDokOd As WTrgP.OpstTextBox
    Private WithEvents txtOperator As WTrgP.OpstTextBox
    Private WithEvents txtKomint As WTrgP.TugaSifra
    Private WithEvents lstObj As WTrgP.OpstSifComboBox
    Private WithEvents txtBrNalOd As WTrgP.OpstTextBox
    Private WithEvents chArtikli As WTrgP.OpstCheckBox
    Private WithEvents txtVlIz As WTrgP.StrTextBox
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtDatNalOd As WTrgP.DatumTextBox
    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents txtDatNalDo As WTrgP.DatumTextBox
    Private WithEvents txtSifMest As WTrgP.TugaSifra
    Private WithEvents txtBrNalDo As WTrgP.OpstTextBox
    Private WithEvents txtNivo As WTrgP.TugaSifra

    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGOrgEd As System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label
    Private lblLstOE As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private chSite As WTrgP.OpstCheckBox
    Private chDatVnes As WTrgP.OpstCheckBox
    Private lblTipDok As System.Windows.Forms.Label
    Private lblImeTipDok As System.Windows.Forms.Label
    Private lblVlIz As System.Windows.Forms.Label
    Private lblOpisVlIz As System.Windows.Forms.Label
    Private lblTipNal As System.Windows.Forms.Label
    Private lblImeTipNal As System.Windows.Forms.Label
    Private lblBrNalOd As System.Windows.Forms.Label
    Private lblBrNalDo As System.Windows.Forms.Label
    Private lblDatNalOd As System.Windows.Forms.Label
    Private lblDatNalDo As System.Windows.Forms.Label
    Private chSite1 As WTrgP.OpstCheckBox
    Private lblBrDok As System.Windows.Forms.Label
    Private lblKomint As System.Windows.Forms.Label
    Private lblImeKomint As System.Windows.Forms.Label
    Private lblSifra_Obj As System.Windows.Forms.Label
    Private lblch As System.Windows.Forms.Label
    Private lblch1 As System.Windows.Forms.Label
    Private lblSamoFisc As System.Windows.Forms.Label
    Private chSamoFisc As WTrgP.OpstCheckBox
    Private lblPatnik As System.Windows.Forms.Label
    Private lblImePat As System.Windows.Forms.Label
    Private lblNivo As System.Windows.Forms.Label
    Private lblImeNivo As System.Windows.Forms.Label
    Private lblSifMst As System.Windows.Forms.Label
    Private lblImeMst As System.Windows.Forms.Label
    Private lblOperator As System.Windows.Forms.Label
    Private optPoTipDok As WTrgP.OpstRadioButton
    Private optPoDatum As WTrgP.OpstRadioButton
    Private grboxPodr As System.Windows.Forms.GroupBox
    Private grboxOrgEd As System.Windows.Forms.GroupBox
    Private grboxDesnoDrugo As System.Windows.Forms.GroupBox
    Private grboxGrpBy As System.Windows.Forms.GroupBox
    Private grboxCh As System.Windows.Forms.GroupBox
    Private lblSamoNeFisc As System.Windows.Forms.Label
    Private chSamoNeFisc As WTrgP.OpstCheckBox
    Private lblArtikli As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'Podg_SM_AMD
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "Podg_SM_AMD"

    End Sub

End Class
