Partial Class PodgSpecKom2Dat
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblKto As New System.Windows.Forms.Label
    Private lblImeKto As New System.Windows.Forms.Label
    Private WithEvents txtKto As TugaSifra = New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKonta As New System.Windows.Forms.Label
    Private WithEvents lstKonta As New OpstChkListBox

    Private lblSifra As New System.Windows.Forms.Label
    Private lblSifraDo As New System.Windows.Forms.Label
    Private lblImeSifraOd As New System.Windows.Forms.Label
    Private lblImeSifraDo As New System.Windows.Forms.Label
    Private WithEvents txtSifraOd As TugaSifra = New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As TugaSifra = New TugaSifra("Komint", 6, lblImeSifraDo, Nothing)

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblOd As New System.Windows.Forms.Label
    Private lblOd2 As New System.Windows.Forms.Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtOd2 As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblGPat As New System.Windows.Forms.Label
    Private lblImeGPat As New System.Windows.Forms.Label
    Private WithEvents txtGPat As TugaSifra = New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)

    Private lblIstTek As New System.Windows.Forms.Label
    Private WithEvents txtIstTek As StrTextBox = New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New System.Windows.Forms.Label

    Private lblTipKup As New System.Windows.Forms.Label
    Private WithEvents lstTipKup As New OpstChkListBox
    Private lblChTipKup As New System.Windows.Forms.Label
    Private WithEvents chTipKup As New OpstCheckBox

    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As TugaSifra = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblChPod1 As New System.Windows.Forms.Label
    Private WithEvents chPod1 As New OpstCheckBox

    Private lblPod2 As New System.Windows.Forms.Label
    Private lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As TugaSifra = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New System.Windows.Forms.Label
    Private lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As TugaSifra = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New System.Windows.Forms.Label
    Private lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As TugaSifra = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New System.Windows.Forms.Label
    Private lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As TugaSifra = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New System.Windows.Forms.Label
    Private lblImePod6 As New System.Windows.Forms.Label
    Private WithEvents txtPod6 As TugaSifra = New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New System.Windows.Forms.Label
    Private lblImePod7 As New System.Windows.Forms.Label
    Private WithEvents txtPod7 As TugaSifra = New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblChPod2 As New System.Windows.Forms.Label
    Private WithEvents chPod2 As New OpstCheckBox
    Private lblChPod3 As New System.Windows.Forms.Label
    Private WithEvents chPod3 As New OpstCheckBox
    Private lblChPod4 As New System.Windows.Forms.Label
    Private WithEvents chPod4 As New OpstCheckBox
    Private lblChPod5 As New System.Windows.Forms.Label
    Private WithEvents chPod5 As New OpstCheckBox
    Private lblChPod6 As New System.Windows.Forms.Label
    Private WithEvents chPod6 As New OpstCheckBox
    Private lblChPod7 As New System.Windows.Forms.Label
    Private WithEvents chPod7 As New OpstCheckBox

    Private grboxKomint As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxOdKomint As New System.Windows.Forms.GroupBox

    Private lblGradovi As New System.Windows.Forms.Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New System.Windows.Forms.Label
    Private lstReg As New OpstChkListBox
    Private lblSaldo As New System.Windows.Forms.Label
    Private WithEvents txtSaldoOd As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtSaldoDo As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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

End Class
