Partial Class PodgSpecKomRok
    Inherits WTrgP.PodgOpst 

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgSpecKomRok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

#Region " Komponenti za formata "

    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    '====== Dopolnitelni labeli za Komint ============
    Private lblKonta As New Label
    Private WithEvents lstKonta As New OpstChkListBox

    Private lblSifra As New Label
    Private lblSifraDo As New Label

    Private lblImeSifraOd As New Label
    Private lblImeSifraDo As New Label

    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, Me.lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, Me.lblImeSifraDo, Nothing)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label

    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, Me.lblImeOrgEd, Nothing)

    '======= Grupa org.edinecija =============
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, Me.lblGImeOrgEd, True, Nothing)

    '====== Dopolnitelni labeli za statusite ========
    Private lblOd As New Label
    Private lblDo As New Label

    '=== Datumska komponenta
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    '===== Checkbox za tekovna godina Statusi
    Private chSite As New OpstCheckBox
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label

    '===  Datumska Komponenta Statusi
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite1 As New OpstCheckBox
    Private lblch As New Label
    Private lblch1 As New Label

    '====== Dopolinetelni labeli za Patnici
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, Me.lblImePat, Nothing, True)

    '====== Dopolnitelni labeli za Istorija
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label

    '====== Dopolnitelni labeli za TtorOdg
    Private lblTipKup As New Label
    Private WithEvents lstTipKup As New OpstChkListBox
    Private lblChTipKup As New Label
    Private WithEvents chTipKup As New OpstCheckBox

    'KDrugo1
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, Me.lblImePod1, Nothing, True)

    'KDrugo2
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, Me.lblImePod2, Nothing, True)

    'KDrugo3
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, Me.lblImePod3, Nothing, True)

    'KDrugo4
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, Me.lblImePod4, Nothing, True)

    'KDrugo5
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, Me.lblImePod5, Nothing, True)

    '====== Dopolnitelni labeli za Tip Komint
    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, Me.lblImeSifraTip, True, Nothing)

    '====== Dopolnitelni labeli za Nivo
    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, Me.lblImeNivo, True, Nothing)

    '===== Checkbox za kontra Podelbi
    Private lblChPod2 As New Label
    Private WithEvents chPod2 As New OpstCheckBox
    Private lblChPod3 As New Label
    Private WithEvents chPod3 As New OpstCheckBox
    Private lblChPod4 As New Label
    Private WithEvents chPod4 As New OpstCheckBox
    Private lblChPod5 As New Label
    Private WithEvents chPod5 As New OpstCheckBox
    Private lblChPod1 As New Label
    Private WithEvents chPod1 As New OpstCheckBox

    Private grboxKomint As New GroupBox

    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox

    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, Me.lblImeDivizija, GreskaProv)
#End Region

End Class
