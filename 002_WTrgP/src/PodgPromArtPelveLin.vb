''' <summary>
''' Builds a report filter form, sets its defaults, and hands the entered values to
''' IzvMater.PromArtPelveLin. NacrtajEkran lays out a left and a right panel of fields, DrugoLoad
''' sets captions, focus and defaults, and IzvrsiPrikaz collects the values and calls the report.
''' When TekParam.SpecIzvProdPelveLin is "D", the txtOrgEd field is not laid out or focused and its
''' argument is sent empty. Shared date handlers clear chSite whenever a date changes, and they show
''' the hour pickers only when both dates are equal.
''' </summary>
Public Class PodgPromArtPelveLin

 Public Sub New(ByVal AktMoznost As String)
  ' Passes an empty string and AktMoznost to the base constructor before the designer controls are
  ' created.
  MyBase.New("", AktMoznost)

  'This call is required by the Windows Form Designer.
  InitializeComponent()

  'Add any initialization after the InitializeComponent() call

 End Sub

#Region " Code for Report showing"
 Protected Overrides Function ImeIzvestaj() As String
  Return ""
 End Function
 Protected Overrides Function ImeInterno() As String
  ' The result is modPrv.ImeNaUserot followed by "PromArtPelveLin", e.g. "X" gives
  ' "XPromArtPelveLin".
  Return modPrv.ImeNaUserot & "PromArtPelveLin"
 End Function

 Protected Overrides Sub NacrtajEkran()
  'Framework
  GreskaProv.ContainerControl = Me
  OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
  SetirajParamForma(TekProm.TipoviMaski.Gusta)
  'Levo
  NovContainer(pnlLev)
  'Site-levo
  NovBezGroup()
  NadoluTekMe(0.01)
  ' DrugoLoad and IzvrsiPrikaz test the same flag, so in the "D" case txtOrgEd is neither focused
  ' nor read.
  If TekParam.SpecIzvProdPelveLin <> "D" Then DodPoleOpisMe("m-oe", 6, lblOrgEd, txtOrgEd, lblImeOrgEd)
  DodPoleOpisMe("p-grorg_mag", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd)
  DodPoleOpisMe("grorg-prod", 6, lblGOrgEdProd, txtGOrgEdProd, lblGImeOrgEdProd)
  DodPoleMe("m-datdok", 8, lblOd, txtOd)
  ' Puts txtDo on the same row, to the right of txtOd, so the two dates read as a from/to pair.
  DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
  DodPoleMe("prazen", 9, lblCh, chSite)
  ' The hour pickers are laid out here but hidden in DrugoLoad until txtOd_Validated finds equal
  ' dates.
  DodPoleMe("m-cas", 5, lblCasOd, txtCasOd)
  DodPoleMeDesnoTxt(1, 5, lblCasDo, txtCasDo)
  NadoluTekMe(0.5)
  'm-art,aktivnost
  DodPoleOpisMe("p-art", 8, lblArt, txtArt, lblImeArt)
  DodPoleOpisMe("boja", 5, lblSifBoja, txtSifBoja, lblImeBoja, 30)
  DodPoleOpisMe("m-velicina", 5, lblVel, txtVel, lblImeVel, 30)

  NadoluTekMe(0.5)
  'Prikazi vo valuta
  DodPoleMe("prazen", 20, lblPrikVal, chPrikVal)
  'samo promet
  DodPoleMe("prazen", 20, lblSamoPromet, chSamoPromet)

  ZavrsiNovBezGroup()


  'Desno
  NovContainer(pnlDesen)
  'Brands
  NovBezGroup()
  NadoluTekMe(0.01)
  DodPoleMe("Lokacija", 8, lblLok, txtLok)
  DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr)
  ' Captions for these fields come from AltIm.NajdiOpcImeMaska instead of fixed keys.
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand)
  NadoluTekMe(0.5)
  'site
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
  NadoluTekMe(0.5)
  'Divizija
  DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
  DodPoleOpisMe("m-val", 6, lblVal, txtVal, lblImeVal)
  ZavrsiNovBezGroup()


  DefContainer()
 End Sub

 Protected Overrides Sub DrugoLoad()
  ' Focus goes to the first field that is actually laid out for the current flag value.
  If TekParam.SpecIzvProdPelveLin <> "D" Then
   Me.ActiveControl = txtOrgEd
   btnEkran.Checked = True
  Else
   Me.ActiveControl = txtGOrgEd
  End If


  chSite.Text = resTek.GetStrRob("p-check")
  ' Setting Value can raise txtOd_ValueChanged, which clears chSite.
  txtOd.Value = PrvDatumGod(Now)
  chPrikVal.Text = resTek.GetStrRob("prik-dev-vred")
  chSamoPromet.Text = resTek.GetStrRob("samo_prodazba")
  chSamoPromet.Checked = True

  ' A custom "HH" format with up/down buttons limits each picker to choosing an hour.
  txtCasOd.Format = DateTimePickerFormat.Custom
  txtCasOd.CustomFormat = "HH"
  txtCasOd.ShowUpDown = True
  txtCasDo.Format = DateTimePickerFormat.Custom
  txtCasDo.CustomFormat = "HH"
  txtCasDo.ShowUpDown = True
  lblCasOd.Visible = False
  lblCasDo.Visible = False
  txtCasOd.Visible = False
  txtCasDo.Visible = False

  IminjataPostavi()
 End Sub

 Private Sub IminjataPostavi()
  txtGOrgEd.Name = "tGOrgEd"
  txtGOrgEdProd.Name = "tGOrgEdProd"
  txtDrugo1.Name = "tDrugo1"
  txtDrugo2.Name = "tDrugo2"
  txtDrugo3.Name = "tDrugo3"
  txtDrugo4.Name = "tDrugo4"
  txtDrugo5.Name = "tDrugo5"
  txtDrugo6.Name = "tDrugo6"
  txtDrugo7.Name = "tDrugo7"
  txtArt.Name = "tArt"
  txtSifBoja.Name = "tSifBoja"
  txtVel.Name = "tVel"
  txtPodg.Name = "tPodg"
  txtGr.Name = "tGr"
  txtBrandOd.Name = "tBrandOd"
  txtDivizija.Name = "tDivizija"
  txtVal.Name = "tVal"
  chPrikVal.Name = "cPrikVal"
  chSamoPromet.Name = "cSamoPromet"
  txtCasOd.Name = "tCasOd"
  txtCasDo.Name = "tCasDo"
 End Sub
 Protected Overrides Sub NaknPoPotv()
  Me.ActiveControl = txtGOrgEd
 End Sub

 Protected Overrides Function TocnaVisina() As Integer
  ' Asks for the form height through ZgolemenaVisina with a factor of 2.5.
  Return ZgolemenaVisina(2.5)
 End Function
 Protected Overrides Sub IzvrsiPrikaz()
  Dim Da As Boolean = True
  Dim prvpromcas As String
  Dim poslpromcas As String
  Dim prikazivalutata As DaNe = DaNe.Ne
  Dim SpecPromProd As DaNe = DaNe.Ne
  Dim orgeddog As String = ""

  prvpromcas = ""
  poslpromcas = ""
  If chPrikVal.Checked = Da Then prikazivalutata = DaNe.Da
  If TekParam.SpecIzvProdPelveLin = "D" Then
   SpecPromProd = DaNe.Da
   orgeddog = ""
  Else
   orgeddog = txtOrgEd.Text
  End If
  ' Hours are sent only for a single day, and 00 to 00 means no hour limit. For example, the same
  ' day with 08 and 17 sends "08" and "17", while different days or 00/00 send empty strings.
  If txtOd.Value = txtDo.Value Then
   If txtCasOd.Value.ToString("HH") = "00" AndAlso txtCasDo.Value.ToString("HH") = "00" Then GoTo SkipCas
   prvpromcas = txtCasOd.Value.ToString("HH")
   poslpromcas = txtCasDo.Value.ToString("HH")
SkipCas:
  End If

  ' Arguments are passed by position, so their order must match IzvMater.PromArtPelveLin. Only the
  ' location text is trimmed.
  IzvMater.PromArtPelveLin(KadeIzv, txtGOrgEd.Text, txtGOrgEdProd.Text, chSite.Checked, txtOd.Value, txtDo.Value, _
   txtArt.Text, txtSifBoja.Text, txtVel.Text, txtGr.Text, txtPodg.Text, txtBrandOd.Text, txtLok.Text.Trim, txtDivizija.Text, txtDrugo1.Text, txtDrugo2.Text, _
   txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtVal.Text, prikazivalutata, SpecPromProd, orgeddog, chSamoPromet.Checked, prvpromcas, poslpromcas)
 End Sub

 Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
  ' Both date pickers share this handler, so changing either one unchecks chSite.
  chSite.Checked = False
 End Sub

 Private Sub txtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.Validated, txtDo.Validated
  ' Hidden pickers keep their values, but IzvrsiPrikaz reads them only when the dates are equal,
  ' which matches this visibility rule.
  If txtOd.Value = txtDo.Value Then
   lblCasOd.Visible = True
   lblCasDo.Visible = True
   txtCasOd.Visible = True
   txtCasDo.Visible = True
  Else
   lblCasOd.Visible = False
   lblCasDo.Visible = False
   txtCasOd.Visible = False
   txtCasDo.Visible = False
  End If
 End Sub

#End Region

#Region " Code for Menu showing/lossing and executing"
 Protected Overrides Function DefMeniLevo() As String()
  ' These are the menu entries for the left side; the first entry is empty.
  Return New String() {"", "a-zal-pelvelin", "a-kartart-pelvelin"}
 End Function

#End Region

End Class
