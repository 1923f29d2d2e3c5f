Imports WTrgP.TekProm
Imports WTrgP.TekPodg
Imports WTrgP.modPrv
Imports WTrgP.IspOpsti
Imports System.ComponentModel

Partial Class PodgSpecKom_SYVETO

#Region "  UserDesignerCode "


    'Required by the Windows Form Designer
    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This method call is required by the Windows Form Designer
        'Do not modify it using the code editor.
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
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        AutoScaleBaseSize = New Size(5, 13)
        ClientSize = New Size(656, 365)
        Name = "PodgSpecKom"
    End Sub

#End Region

#Region "  Kontroli "

    Private GreskaProv As ErrorProvider = New ErrorProvider

    Private WithEvents MojTabOsnoven As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabParalBaza As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblKto As Label = New Label
    Private lblImeKto As Label = New Label
    Private WithEvents txtKto As TugaSifra = New TugaSifra("Anal", 10, lblImeKto)

    Private lblSifra As Label = New Label
    Private lblSifraDo As Label = New Label
    Private lblImeSifraOd As Label = New Label
    Private lblImeSifraDo As Label = New Label
    Private WithEvents txtSifraOd As TugaSifra = New TugaSifra("Komint", 6, lblImeSifraOd)
    Private WithEvents txtSifraDo As TugaSifra = New TugaSifra("Komint", 6, lblImeSifraDo)

    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd)

    Private lblOd As Label = New Label
    Private lblDo As Label = New Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox

    Private chSite As OpstCheckBox = New OpstCheckBox
    Private lblDatNalOd As Label = New Label
    Private lblDatNalDo As Label = New Label
    Private WithEvents txtDatNalOd As DatumTextBox = New DatumTextBox
    Private WithEvents txtDatNalDo As DatumTextBox = New DatumTextBox
    Private chSite1 As OpstCheckBox = New OpstCheckBox
    Private lblch As Label = New Label
    Private lblch1 As Label = New Label

    Private lblPatnik As Label = New Label
    Private lblImePat As Label = New Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Private lblIstTek As Label = New Label
    Private WithEvents txtIstTek As StrTextBox = New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As Label = New Label

    Private lblTipKup As Label = New Label
    Private WithEvents lstTipKup As OpstChkListBox = New OpstChkListBox

    Private lblPod1 As Label = New Label
    Private lblImePod1 As Label = New Label
    Private WithEvents txtPod1 As TugaSifra = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As Label = New Label
    Private lblImePod2 As Label = New Label
    Private WithEvents txtPod2 As TugaSifra = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As Label = New Label
    Private lblImePod3 As Label = New Label
    Private WithEvents txtPod3 As TugaSifra = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As Label = New Label
    Private lblImePod4 As Label = New Label
    Private WithEvents txtPod4 As TugaSifra = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As Label = New Label
    Private lblImePod5 As Label = New Label
    Private WithEvents txtPod5 As TugaSifra = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPod6 As Label = New Label
    Private lblImePod6 As Label = New Label
    Private WithEvents txtPod6 As TugaSifra = New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)

    Private lblPod7 As Label = New Label
    Private lblImePod7 As Label = New Label
    Private WithEvents txtPod7 As TugaSifra = New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblSifraTip As Label = New Label
    Private lblImeSifraTip As Label = New Label
    Private WithEvents txtSifraTip As TugaSifra = New TugaSifra("TipKomint", 3, lblImeSifraTip, True)

    Private lblVal As Label = New Label
    Private lblImeVal As Label = New Label
    Private WithEvents txtVal As TugaSifra = New TugaSifra("KrsLista", 3, lblImeVal)

    Private lblKupDob As Label = New Label
    Private WithEvents chKupDob As OpstCheckBox = New OpstCheckBox
    Private grboxKomint As GroupBox = New GroupBox
    Private grboxSelect As GroupBox = New GroupBox
    Private grboxOdKomint As GroupBox = New GroupBox

    Private lblDivizija As Label = New Label
    Private lblImeDivizija As Label = New Label
    Private WithEvents txtDivizija As TugaSifra = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private pnlGrArtKup As Panel = New Panel
    Private lblGrKup As Label = New Label
    Private WithEvents btnGrKup As Button = New Button

    Private WithEvents wPopUpKomint As NasPanelPopUpGrKomObj = New NasPanelPopUpGrKomObj(5, 100, , , True, "F")

    'kontrole povikani
    Private lblZemja As Label = New Label
    Private WithEvents txtZemja As StrTextBox = New StrTextBox(20, "", True, GreskaProv)
    Private lblKomKajPat As Label = New Label
    Private WithEvents chKomKajPat As OpstCheckBox = New OpstCheckBox

#End Region

End Class
