' Builds a parameter form for the recipe overview report. NacrtajEkran places the article, the
' date range with its "all" checkbox and the control number, then a radio group that picks which
' price to show, along with the tax checkbox, price date and unit code. DrugoLoad sets the focus,
' the January 1 default and the "Ne" price option. IzvrsiPrikaz turns these choices into arguments
' for IzvProizvodstvo.PreglSostavGR. Its only early exit is when a price is requested without a
' unit code. Editing either date clears the "all" checkbox, so any date the user picks is
' honoured.
Imports WTrgp.modPrv

Public Class PodgSostavGR

   Public Sub New(ByVal AktMoznost As String)
      MyBase.New("", AktMoznost)

      'This call is required by the Windows Form Designer.
      InitializeComponent()

   End Sub

   Protected Overrides Function ImeIzvestaj() As String
      Return "PREGLED NA RECEPTURI"
   End Function
   Protected Overrides Function ImeInterno() As String
      Return ImeNaUserot & "SostavGR"
   End Function

   Protected Overrides Sub NacrtajEkran()
      GreskaProv.ContainerControl() = Me
      OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
      SetirajParamForma(TekProm.TipoviMaski.Gusta)

      'LEVO
      NovContainer(pnlLev)

      NovBezGroup()
      NadoluTekMe(0.01)
      DodPoleOpisMe("p-art_od", 6, lblArt, txtArt, lblImeArt, 10)
      '********** OD / DO DATUM ****************************
      DodPoleMe("datum", 8, lblOd, txtOd)
      ' The end date goes on the same row as the start date, to the right of txtOd, and reuses
      ' lblOd instead of a label of its own.
      DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
      DodPoleMe("prazen", 10, lblch, chSite)
      '****************************************************
      DodPoleMe("p-kontr_br", 18, lblKontrSer, txtKontrSer)
      ZavrsiNovBezGroup()

      NovGroupRadio(grboxOpt, pnlLev, "p-prik_cena")
      DodPoleRadio("p-ne", optNe)
      DodPoleRadio("p-posl_nab", optPoslNab)
      DodPoleRadio("p-pros_nab", optProsNab)
      DodPoleRadio("p-planska", optPlanska)
      DodPoleCheckBox("p-cena_so_danok", chSoDanok)
      DodPole("cenanadat", 8, lblDatCena, txtDatCena)
      ' The price-date label is narrowed by 65 and the field moved to 5 pixels past its new right
      ' edge, so the date control fits inside the radio group.
      lblDatCena.Width -= 65
      txtDatCena.Left = lblDatCena.Left + lblDatCena.Width + 5
      DodPole("m-oe", 6, lblSifOE, txtSifOE)
      lblSifOE.Width -= 85
      ' The unit-code field is lined up with the price-date field above it, so both inputs start
      ' at the same x position.
      txtSifOE.Left = txtDatCena.Left
      ZavrsiGroupRadio(190)

      NovContainer(pnlDesen)
      DefContainer()

   End Sub
   Protected Overrides Sub DrugoLoad()
      Me.ActiveControl = txtArt

      chSite.Text = resTek.GetStrRob("p-check")

      ' The range starts on the first day of the current year. If this assignment raises
      ' ValueChanged, the handler below also unticks chSite.
      txtOd.Value = DatVre.PrvDatumGod(Now)
      optNe.Checked = True
      grboxOpt.Width += 30
      IminjataPostavi()
   End Sub

   Private Sub IminjataPostavi()
      txtKontrSer.Name = "tKontrSer"
      txtArt.Name = "tArt"
      optPoslNab.Name = "oPoslNab"
      optProsNab.Name = "oProsNab"
      optPlanska.Name = "oPlanska"
      chSoDanok.Name = "cSoDanok"
      optNe.Name = "oNe"
      txtSifOE.Name = "tSifOe"
   End Sub

   Protected Overrides Sub NaknPoPotv()
      Me.ActiveControl = txtArt
   End Sub

   Protected Overrides Function TocnaVisina() As Integer
      Return ZgolemenaVisina(2.9)
   End Function

   Protected Overrides Sub IzvrsiPrikaz()
      Const Da As Boolean = True
      Dim OdDat As String
      Dim DoDat As String
      ' Krajna is kept when "Ne" is selected, and also if none of the three price radios is
      ' checked.
      Dim KojaCena As KojaCena = KojaCena.Krajna
      Dim DatCena As String
      Dim SifOE As String
      Dim SoDanok As DaNe = DaNe.Da
      OdDat = ""
      DoDat = ""
      ' The price date and unit code are only read when a price column is requested; with "Ne"
      ' they are passed on unset.
      If optNe.Checked = False Then
         DatCena = txtDatCena.Value.ToString
         SifOE = txtSifOE.Text

         ' A price needs a unit code, so a blank code shows the "VnOrgEd" message and stops
         ' without running the report.
         If SifOE = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
         End If
         If optProsNab.Checked = Da Then
            KojaCena = KojaCena.NNabCena
         ElseIf optPlanska.Checked = Da Then
            KojaCena = KojaCena.SpeCena
         ElseIf optPoslNab.Checked = Da Then
            KojaCena = KojaCena.NabCena
         End If
         If chSoDanok.Checked = False Then SoDanok = DaNe.Ne
      End If
      ' When chSite is ticked, OdDat and DoDat stay as empty strings instead of carrying the
      ' picker values.
      If chSite.Checked = False Then
         OdDat = Convert.ToString(txtOd.Value)
         DoDat = Convert.ToString(txtDo.Value)
      End If


      ' The control number is trimmed, so an entry of only spaces is passed as an empty string.
      IzvProizvodstvo.PreglSostavGR(KadeIzv, txtArt.Text, OdDat, DoDat, txtKontrSer.Text.Trim, KojaCena, SoDanok, DatCena, SifOE)

   End Sub

   ''' <summary>
   ''' Any change to a date boundary means the user wants a range, so the "all" option is cleared.
   ''' </summary>
   Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
      chSite.Checked = False
   End Sub

   Private Sub txtDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
      chSite.Checked = False
   End Sub
   ''' <summary>
   ''' Returns ten resource keys. Slot 0 is empty, and the slots are filled in the fixed order 0 to
   ''' 9.
   ''' </summary>
   Protected Overrides Function DefMeniLevo() As String()

      Dim Strip(9) As String
      Strip(0) = ""
      Strip(1) = "a-recepturi"
      Strip(2) = "a-plan-pro-tre"
      Strip(3) = "a-rand_GR"
      Strip(4) = "a-rand_plan_GR"
      Strip(5) = "a-pec_treb_GR"
      Strip(6) = "a-preg_sost_GR"
      Strip(7) = "h-F8p"
      Strip(8) = "h-F11"
      Strip(9) = "h-F12"
      Return Strip
   End Function

End Class
