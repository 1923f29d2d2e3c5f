Partial Class ObrZbMarkPrevNalog

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private GreskaProv As New ErrorProvider

    Private lblSifOe As New System.Windows.Forms.Label
    Private lblSifGrOe As New System.Windows.Forms.Label
    Private lblLegenda As New System.Windows.Forms.Label
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblSifDok2 As New System.Windows.Forms.Label
    Private lblSifDok3 As New System.Windows.Forms.Label
    Private lblSifDok4 As New System.Windows.Forms.Label
    Private lblDatumPrev As New System.Windows.Forms.Label
    Private lblSifraPrevStavi As New System.Windows.Forms.Label
    Private lblSifraPrevFilter As New System.Windows.Forms.Label
    Private lblMarkirani As New System.Windows.Forms.Label
    Private lblMarkiraniOpis As New System.Windows.Forms.Label
    Private lblIzberi As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private lblImeGrOe As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblImeDok2 As New System.Windows.Forms.Label
    Private lblImeDok3 As New System.Windows.Forms.Label
    Private lblImeDok4 As New System.Windows.Forms.Label
    Private lblImePrevStavi As New System.Windows.Forms.Label
    Private lblImePrevFilter As New System.Windows.Forms.Label

    Private WithEvents txtSifraPrevStavi As New WTrgP.TugaSifra("Prevoznik", 6, lblImePrevStavi, GreskaProv)
    Private WithEvents txtSifraPrevFilter As New WTrgP.TugaSifra("Prevoznik", 6, lblImePrevFilter, GreskaProv)
    Private WithEvents txtSifOe As New WTrgP.TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private WithEvents txtSifGrOe As New WTrgP.TugaSifra("GrOrg", 6, lblImeGrOe, True, Nothing)
    Private WithEvents txtDatumPrev As New WTrgP.DatumTextBox
    Private WithEvents txtDatPrevDo As New WTrgP.DatumTextBox

    Private lblSifKomerc As New System.Windows.Forms.Label
    Private lblImeKomerc As New System.Windows.Forms.Label
    Private WithEvents txtSifKomerc As New WTrgP.TugaSifra("Patnici", lblImeKomerc, Nothing, True)

    Private lblTezOp As New System.Windows.Forms.Label
    Private lblVolOp As New System.Windows.Forms.Label
    Private lblTezina As New System.Windows.Forms.Label
    Private lblVolumen As New System.Windows.Forms.Label
    Private lblRaspr As New System.Windows.Forms.Label
    Private lblLista As New System.Windows.Forms.Label

    Private WithEvents cmdRaspr As New System.Windows.Forms.Button
    Private WithEvents cmdSiteIsprat As New System.Windows.Forms.Button
    Private WithEvents cmdSiteMarkirani As New System.Windows.Forms.Button
    Private WithEvents cmdLista As New System.Windows.Forms.Button
    Private WithEvents cmdListaSite As New System.Windows.Forms.Button
    Private WithEvents cmdListaMarkirani As New System.Windows.Forms.Button
    Private WithEvents cmdNarArtikli As New System.Windows.Forms.Button
    Private WithEvents cmdPecTranspNal As New System.Windows.Forms.Button

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxEkst As New System.Windows.Forms.GroupBox

    Private WithEvents txtPlus As New WTrgP.OpstTextBox
    Private txtImeFakt As New WTrgP.OpstTextBox
    Private WithEvents txtSifFakt As New WTrgP.TugaSifra("TipDok", 4, txtImeFakt, Nothing)
    Private txtSifFaktStar As New WTrgP.OpstTextBox
    Private txtImeFaktOe As New WTrgP.OpstTextBox
    Private WithEvents txtFaktOE As New WTrgP.TugaSifra("OrgEd", 4, txtImeFaktOe, Nothing)
    Private txtFaktOeStar As New WTrgP.OpstTextBox
    Private txtImeFaktPrim As New WTrgP.OpstTextBox
    Private WithEvents txtFaktPrim As New WTrgP.TugaSifra("OrgEd", 4, txtImeFaktPrim, Nothing)
    Private txtFaktPrimStar As New WTrgP.OpstTextBox
    Private txtImeOperOper As New WTrgP.OpstTextBox
    Private WithEvents txtOperOper As New WTrgP.TugaSifra("Operatori", 6, txtImeOperOper, Nothing)
    Private txtOperOperStar As New WTrgP.OpstTextBox
    Private txtOeDokBroj As New WTrgP.OpstTextBox
    Private txtDatum As New WTrgP.OpstTextDatum
    Private WithEvents txtIznos As New WTrgP.NumTextBox
    Private WithEvents txtDDokr As New WTrgP.OpstTextBox
    Private txtDatIsp As New WTrgP.OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtSifKup As New WTrgP.OpstTextBox
    Private txtSifObj As New WTrgP.OpstTextBox
    Private txtImeKup As New WTrgP.OpstTextBox
    Private txtImeGrad As New WTrgP.OpstTextBox
    Private txtAdresa As New WTrgP.OpstTextBox
    Private txtPatnik As New WTrgP.OpstTextBox
    Private txtOe As New WTrgP.OpstTextBox
    Private txtDok As New WTrgP.OpstTextBox
    Private txtBroj As New WTrgP.OpstTextBox
    Private txtDokrID As New WTrgP.OpstTextBox
    Private txtTezina As New WTrgP.NumTextBox
    Private txtVolumen As New WTrgP.OpstTextBox
    Private txtOpis As New WTrgP.OpstTextBox
    Private txtOdiVoSifDok As New WTrgP.OpstTextBox
    Private txtOdiVoSifOe As New WTrgP.OpstTextBox
    Private txtSifraZa As New WTrgP.OpstTextBox
    Private txtDev As New WTrgP.OpstTextBox

    Public WithEvents SlobTekst As New WTrgP.OpstTextMultBox("D")

    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private pnlStavki As New System.Windows.Forms.Panel

    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New WTrgP.OpstListBox

    Private lblSifra_Kup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Kup As New WTrgP.TugaSifra("Komint", 6, lblImeKup, Nothing, True)

    Private lblKojDatum As New System.Windows.Forms.Label
    Private WithEvents chKojDatum As New WTrgP.OpstCheckBox
    Private WithEvents chPoRutPlan As New WTrgP.OpstCheckBox

    Private lblImeGrNar As New System.Windows.Forms.Label
    Private lblGrNar As New System.Windows.Forms.Label
    Private WithEvents txtGrNar As New WTrgP.TugaSifra("GrDok", 3, lblImeGrNar, True, Nothing)

    Private lblSifra_Oper_Oper As New System.Windows.Forms.Label
    Private lblImeOper_Oper As New System.Windows.Forms.Label
    Private txtSifraOper_OperFilter As New WTrgP.TugaSifra("Operatori", 6, lblImeOper_Oper, GreskaProv)

    Private lblSamoRealiz As New System.Windows.Forms.Label
    Private WithEvents chSamoRealiz As New WTrgP.OpstCheckBox

    Private WithEvents MojList As NasLstEd

End Class
