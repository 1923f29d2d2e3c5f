''' <summary>
''' Builds a parameter form for a stock-position report as of one date, valued at purchase price.
''' NacrtajEkran lays out the date, the two organisational-unit codes, the article range, the stock
''' filter radios, two checkboxes and the sort list. DrugoLoad then sets the defaults and fills the
''' sort list. IzvrsiPrikaz reads the controls into enum values and passes them with the raw text
''' fields to IzvMater.SostNabCOrgEd. The PrikVredn field, read once when the form is created,
''' decides whether the user may turn the value column on or off.
''' </summary>
Public Class PodgSostCenOe

   Public Sub New(ByVal AktMoznost As String)
      MyBase.New("", AktMoznost)

      'This call is required by the Windows Form Designer.
      InitializeComponent()

   End Sub

   Private PrikVredn As String = Zemi.PrikVredn

   Protected Overrides Function ImeIzvestaj() As String
      Return "SOSTOJBA NA DATUM (po nab. ceni)"
   End Function
   Protected Overrides Function ImeInterno() As String
      Return modPrv.ImeNaUserot & "CenovnikAvto"
   End Function

   Protected Overrides Sub NacrtajEkran()
      GreskaProv.ContainerControl() = Me
      OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
      SetirajParamForma(TekProm.TipoviMaski.Gusta)

      'LEVO
      NovContainer(pnlLev)
      NovGroup(grboxOrgEd, "prazen")
      DodPole("datum", 9, lblDatum, txtDatum)
      DodPoleOpis("p-kolic_odOE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
      DodPoleOpis("p-nabC_odOE", 6, lblOrgEdNabC, txtOrgEdNabC, lblImeOrgEdNabC, 10)
      ZavrsiGroup(390)

      NovGroup(grboxPodr, "meni-art")
      DodPoleOpis("od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
      DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtdo, 10)
      ZavrsiGroup(390)

      NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
      DodPoleRadio("m-za_site", optSite)
      DodPoleRadio("p-nenula", optNeNula)
      DodPoleRadio("p-poz", optPoz)
      DodPoleRadio("p-neg", optNeg)
      optNeNula.Checked = True
      ZavrsiGroupRadio(190)

      NovBezGroup()
      DodPoleMe("prazen", 10, lblDanok, chDanok)
      DodPoleMe("prazen", 15, lblPrikVred, chPrikVred)

      DodPoleMe("p-podr", 10, lblPodr, lstPodr)

      ZavrsiNovBezGroup()

      NovContainer(pnlDesen)
      DefContainer()

   End Sub
   Protected Overrides Sub DrugoLoad()
      Me.ActiveControl = txtDatum

      chDanok.Text = modPrv.resTek.GetStrRob("mp-So_danok")
      chPrikVred.Text = modPrv.resTek.GetStrRob("p-prik_prod")
      If PrikVredn = "N" Then
         chPrikVred.Checked = False
         chPrikVred.Enabled = False
      Else
         chPrikVred.Checked = True
      End If
      chDanok.Checked = True

      With lstPodr
         .Height += 5
      End With
      PopolniListi()
      IminjataPostavi()
   End Sub

   Private Sub IminjataPostavi()
      txtOrgEd.Name = "tOrgEd"
      txtOrgEdNabC.Name = "tOrgEdNabC"
      chDanok.Name = "cDanok"
      optSite.Name = "oSite"
      optNeNula.Name = "oNeNula"
      optPoz.Name = "oPoz"
      optNeg.Name = "oNeg"
      txtArtOd.Name = "tArtOd"
      txtArtDo.Name = "tArtDo"

   End Sub
   Private Sub PopolniListi()
      Dim ArrTipAs As New ArrayList

      lstPodr.Font = New Font(TekProm.fontTekNum, 9)

      With ArrTipAs
         .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), "artikli"))
         .Add(New ArrListBox(modPrv.resTek.GetStrRob("Ime"), "ime"))
      End With
      With lstPodr
         .DataSource = ArrTipAs
         .DisplayMember = "getIme"
         .ValueMember = "getKod"
      End With
   End Sub

   Protected Overrides Function TocnaVisina() As Integer
      Return ZgolemenaVisina(2.9)
   End Function

   Protected Overrides Sub NaknPoPotv()
      Me.ActiveControl = txtDatum
   End Sub

   Protected Overrides Sub IzvrsiPrikaz()
      Const Da As Boolean = True
      Dim KojaZal As KojaZaliha
      Dim PrikVred As DaNe
      Dim MozeNula As DaNe = DaNe.Ne
      Dim PodrVal As Podreduvanje = Podreduvanje.PoSifra
      PrikVred = DaNe.Da
      If chDanok.Checked = Da Then MozeNula = DaNe.Da
      If lstPodr.SelectedIndex = 1 Then PodrVal = Podreduvanje.PoIme
      If chPrikVred.Checked = False Then PrikVred = DaNe.Ne
      If optSite.Checked = Da Then
         KojaZal = KojaZaliha.Site
      ElseIf optNeNula.Checked = Da Then
         KojaZal = KojaZaliha.NeNula
      ElseIf optPoz.Checked = Da Then
         KojaZal = KojaZaliha.Pozitivni
      Else
         KojaZal = KojaZaliha.Negativni
      End If
      IzvMater.SostNabCOrgEd(KadeIzv, txtOrgEd.Text, txtOrgEdNabC.Text, txtDatum.Value.ToString, MozeNula, PodrVal, txtArtOd.Text, txtArtDo.Text, KojaZal, PrikVred)
   End Sub

End Class
