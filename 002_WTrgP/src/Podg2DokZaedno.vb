''' <summary>
''' A report-selection form that collects an organizational unit, a document type and a document
''' number, and hands them to IzvMater.DvaDokZaedno when the report is run. NacrtajEkran places all
''' three fields in the left panel and leaves the right panel empty. Focus returns to the unit field
''' on load and after each confirmation.
''' </summary>
Public Class Podg2DokZaedno
  Inherits WTrgP.PodgOpst

  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)
    'MaskTarifi
    InitializeComponent()
  End Sub


  Protected Overrides Function ImeIzvestaj() As String
    Return "PE^ATEWE NA DOKUMENT ZA DISTRIBUTER"
  End Function
  Protected Overrides Sub NacrtajEkran()
    Me.GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Mala)
    NovContainer(pnlLev)
    NovBezGroup()
    NadoluTekMe(0.01F)
    DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
    DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
    ZavrsiNovBezGroup()
    NovContainer(pnlDesen)
    DefContainer()
  End Sub
  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = Me.txtOrgEd
  End Sub
  Protected Overrides Sub NaknPoPotv()
    Me.ActiveControl = Me.txtOrgEd
  End Sub
  Protected Overrides Function TocnaVisina() As Integer
    Return ZgolemenaVisina(1.0F)
  End Function

  Protected Overrides Sub IzvrsiPrikaz()
    ' Each value is trimmed again here because txtTipDok has no Validating handler of its own, so
    ' only this call trims it.
    IzvMater.DvaDokZaedno(KadeIzv, txtOrgEd.Text.Trim, txtTipDok.Text.Trim, txtBrDokOd.Text.Trim)
  End Sub

  ''' <summary>
  ''' Trimming on Validating means the text shown matches what the report receives once the user
  ''' leaves the field.
  ''' </summary>
  Private Sub txtorged_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
    txtOrgEd.Text = Trim(txtOrgEd.Text)
  End Sub

  Private Sub txtbrdokod_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrDokOd.Validating
    txtBrDokOd.Text = Trim(txtBrDokOd.Text)
  End Sub

  Protected Overrides Function DefMeniLevo() As String()

    ' The leading empty string is kept as the first entry of the returned menu keys.
    Return (New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"})

  End Function

End Class
