Partial Class ObrZbMarkPrevNarac
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifOe As New Label
    Private lblSifGrOe As New Label
    Private lblSifGrOeIsporaka As New Label
    Private lblSifDok As New Label
    Private lblSifDok2 As New Label
    Private lblSifDok3 As New Label
    Private lblSifDok4 As New Label
    Private lblDatumPrev As New Label
    Private lblSifraPrevStavi As New Label
    Private lblSifraPrevFilter As New Label
    Private lblMarkirani As New Label
    Private lblMarkiraniOpis As New Label
    Private lblIzberi As New Label
    Private lblImeOe As New Label
    Private lblImeGrOe As New Label
    Private lblImeGrOeIsporaka As New Label
    Private lblImeDok As New Label
    Private lblImeDok2 As New Label
    Private lblImeDok3 As New Label
    Private lblImeDok4 As New Label
    Private lblImePrevStavi As New Label
    Private lblImePrevFilter As New Label
    Private WithEvents txtSifraPrevStavi As New TugaSifra("Prevoznik", 6, lblImePrevStavi, GreskaProv)
    Private WithEvents txtSifraPrevFilter As New TugaSifra("Prevoznik", 6, lblImePrevFilter, GreskaProv)
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private WithEvents txtSifGrOe As New TugaSifra("GrOrg", 6, lblImeGrOe, True, Nothing)
    Private WithEvents txtSifGrOeIsporaka As New TugaSifra("GrOrg", 6, lblImeGrOeIsporaka, True, Nothing)
    Private WithEvents txtSifNarac As New TugaSifra("TipNarac", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifNarac2 As New TugaSifra("TipNarac", 3, lblImeDok2, Nothing)
    Private WithEvents txtSifNarac3 As New TugaSifra("TipNarac", 3, lblImeDok3, Nothing)
    Private WithEvents txtSifNarac4 As New TugaSifra("TipNarac", 3, lblImeDok4, Nothing)
    Private WithEvents txtDatumPrev As New DatumTextBox
    Private WithEvents txtDatPrevDo As New DatumTextBox
    Private lblSifKomerc As New Label
    Private lblImeKomerc As New Label
    Private WithEvents txtSifKomerc As New TugaSifra("Patnici", lblImeKomerc, Nothing, True)
    Private lblTezOp As New Label
    Private lblPakOp As New Label
    Private lblVolOp As New Label
    Private lblTezina As New Label
    Private lblPaketi As New Label
    Private lblVolumen As New Label
    Private lblRaspr As New Label
    Private lblLista As New Label
    Private WithEvents cmdRaspr As New Button
    Private WithEvents cmdSiteIsprat As New Button
    Private WithEvents cmdSiteMarkirani As New Button
    Private WithEvents cmdLista As New Button
    Private WithEvents cmdListaSite As New Button
    Private WithEvents cmdListaMarkirani As New Button
    Private WithEvents cmdNapraviDok As New Button
    Private WithEvents cmdPecTranspNal As New Button
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtImePrev As New OpstTextBox
    Private WithEvents txtSifPrev As New TugaSifra("Prevoznik", 6, txtImePrev, Nothing)
    Private txtSifPrevStar As New OpstTextBox
    Private WithEvents txtOeDokBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private WithEvents txtIznos As New NumTextBox
    Private txtSifKup As New OpstTextBox
    Private txtSifObj As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private txtAdresa As New OpstTextBox
    Private txtPatnik As New OpstTextBox
    Private txtOe As New OpstTextBox
    Private txtDok As New OpstTextBox
    Private txtBroj As New OpstTextBox
    Private txtDokrID As New OpstTextBox
    Private txtTezina As New NumTextBox
    Private txtPaketi As New NumTextBox
    Private txtVolumen As New OpstTextBox
    Private txtOpis As New OpstTextBox
    Private txtDev As New OpstTextBox
    Private txtLokacSt As New OpstTextBox
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblReg As New Label
    Private lblImeReg As New Label
    Private WithEvents txtReg As New TugaSifra("Gregion", 4, lblImeReg, Nothing, True)
    Private lblGrad As New Label
    Private lblImeGrad As New Label
    Private WithEvents txtGrad As New TugaSifra("Grad", 4, lblImeGrad, Nothing, True)
    Private lblOdmaPecNar As New Label
    Private chkOdmaPecNar As New OpstCheckBox
    Private pnlStavki As New System.Windows.Forms.Panel
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private WithEvents cmdTovarenList As New Button
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing, True)
    Private lblKojDatum As New Label
    Private WithEvents chKojDatum As New OpstCheckBox
    Private lblLokacija As New Label
    Private txtLokacija As New OpstTextBox
    Private lblImeGrNar As New Label
    Private lblGrNar As New Label
    Private WithEvents txtGrNar As New TugaSifra("GrDok", 6, lblImeGrNar, True, Nothing)
    Private lblIsporaka As New Label
    Private txtIsporaka As New OpstTextBox
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Private lblLegenda As New Label
    Private lblSamoRealiz As New Label
    Private WithEvents chSamoRealiz As New OpstCheckBox
    Private WithEvents cmdAvtPodelNar As New Button
    Private WithEvents MojList As NasLstEd

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
