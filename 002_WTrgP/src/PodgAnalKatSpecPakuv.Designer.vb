Partial Public Class PodgAnalKatSpecPakuv
    Inherits PodgOpst

    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtPod5 As TugaSifra
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtVlIz As StrTextBox
    Private WithEvents txtOperator As OpstTextBox
    Private WithEvents optPoArt As OpstRadioButton
    Private WithEvents lstOrgEd As OpstChkListBox
    Private WithEvents optPoDok As OpstRadioButton
    Private WithEvents txtKomint As TugaSifra
    Private WithEvents txtNivo As TugaSifra
    Private WithEvents txtBrend As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents txtPrOrgEd As TugaSifra
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtKom As TugaSifra
    Private WithEvents MojTabIznos As OpstEdenTabPage
    Private WithEvents txtBrDokOd As OpstTextBox
    Private WithEvents MojTabRabat As OpstEdenTabPage
    Private WithEvents txtDatNalOd As DatumTextBox
    Private WithEvents txtBrDokDo As OpstTextBox
    Private WithEvents MojTabKDrugo As OpstEdenTabPage
    Private WithEvents chKFNivo As OpstCheckBox
    Private WithEvents txtGr As TugaSifra
    Private WithEvents chNemaKomint As OpstCheckBox
    Private WithEvents lstObj As OpstSifComboBox
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents chNemaPatnik As OpstCheckBox
    Private WithEvents txtPod4 As TugaSifra
    Private WithEvents txtPrev As TugaSifra
    Private WithEvents txtPod6 As TugaSifra
    Private WithEvents txtSpremac As TugaSifra
    Private WithEvents txtPod7 As TugaSifra
    Private WithEvents txtRegion As TugaSifra
    Private WithEvents optPoDokSkr As OpstRadioButton
    Private WithEvents chPrikIme As OpstCheckBox
    Private WithEvents txtDatNalDo As DatumTextBox
    Private WithEvents optArtSoProdBezPakuv As OpstRadioButton
    Private WithEvents txtSpremil As OpstTextBox
    Private WithEvents txtDrugo1 As TugaSifra
    Private WithEvents lstOrgEdDevVl As OpstChkListBox
    Private WithEvents txtDrugo2 As TugaSifra
    Private WithEvents txtDrugo3 As TugaSifra
    Private WithEvents txtDrugo4 As TugaSifra
    Private WithEvents txtDrugo5 As TugaSifra
    Private WithEvents txtPod3 As TugaSifra
    Private WithEvents txtDrugo6 As TugaSifra
    Private WithEvents MojTabVtor As OpstEdenTabPage
    Private WithEvents txtDrugo7 As TugaSifra
    Private WithEvents txtBrNalOd As OpstTextBox
    Private WithEvents txtKto As TugaSifra
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents MojTabPodelba As OpstEdenTabPage
    Private WithEvents txtDogBr As OpstTextBox
    Private WithEvents MojTabPrv As OpstEdenTabPage
    Private WithEvents txtPod1 As TugaSifra
    Private WithEvents txtPat As TugaSifra
    Private WithEvents txtPod2 As TugaSifra
    Private WithEvents txtBrNalDo As OpstTextBox
    Private WithEvents lstTipKomint As OpstListBox
    Private WithEvents lstTipDok As OpstChkListBox
    Private WithEvents chTipKup As OpstCheckBox
    Private WithEvents txtDivizija As TugaSifra
    Private WithEvents txtSifMest As TugaSifra
    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents txtTipNal As TugaSifra

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ClientSize = New System.Drawing.Size(656, 365)
        Name = "MaskTarifi"
    End Sub

End Class
