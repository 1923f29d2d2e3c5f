' Builds the two editable item lists of the form, each in its own panel, and sets the numeric
' formats of their editor boxes. OtvoriLista and OtvoriLista2 follow the same path. Each one
' places its panel, sets fonts on the editor text boxes and adds header labels, check boxes and
' buttons. It then registers columns on a NasLstEd between PocniCrtanje and ZavrsiCrtanje, hooks a
' row callback and handlers, starts the list, and finally adds the list and every editor box to
' the panel. Column widths and flags come from form-level fields such as bPomosen, PakuvMaska,
' bVleziProCena, bVleziTroCena and TekParam warehouse settings.
Imports VB = Microsoft.VisualBasic
Partial Public Class MaskZapPrerab
  Inherits MaskOpst


  Private Sub OtvoriLista(ByVal VoPanel As Panel)
    Dim VelFont As Integer = 12
    Dim lblProizv As Label, oFont As Font, oFontGolem As Font
    Dim oFontGolemBroj As Font
    Dim oFontSitnPar As Font
    Dim SirPakuvCol As Integer
    Dim PopPakuv As Boolean
    oFontGolem = New Font(TekProm.fontTek, VelFont)
    oFontGolemBroj = New Font(TekProm.fontTekNum, VelFont)
    oFont = New Font(TekProm.fontTek, VelFont)
    oFontSitnPar = New Font(TekProm.fontTekNum, 9.0!)

    ' The two panels swap vertical order with bPomosen: for "D" this panel sits at y 320 and the
    ' second list's panel at y 150, otherwise this one is at 145 and the second at 350.
    If bPomosen = "D" Then
      VoPanel.Location = New Point(0, 320)
      VoPanel.Size = New Size(SirinaForma - 24, 205)
    Else
      VoPanel.Location = New Point(0, 145)
      VoPanel.Size = New Size(SirinaForma - 24, 200)
    End If

    lblProizv = New Label
    lblProizv.Text = resTek.GetStrRob("mp-proizvedeno")
    lblProizv.Location = New Point(6, 10)
    lblProizv.AutoSize = True
    lblProizv.Font = oFontGolemBroj
    VoPanel.Controls.Add(lblProizv)

    lblpRazlVr.Text = resMat.GetStrRob("mp-razl_cena_neto")
    lblpRazlVr.Location = New Point(223, 9)
    lblpRazlVr.AutoSize = True
    lblpRazlVr.Font = oFontSitnPar
    VoPanel.Controls.Add(lblpRazlVr)

    lblRazlVr.Location = New Point(372, 9)
    lblRazlVr.Size = New Size(90, 18)
    lblRazlVr.BorderStyle = BorderStyle.FixedSingle
    lblRazlVr.Font = oFontSitnPar
    VoPanel.Controls.Add(lblRazlVr)

    chkSoDanokProiz.Text = resTek.GetStrRob("mp-So_danok")
    chkSoDanokProiz.Location = New Point(480, 5)
    chkSoDanokProiz.Size = New Size(80, 15)
    chkSoDanokProiz.TabStop = False
    VoPanel.Controls.Add(chkSoDanokProiz)

    chkMagSoDanokProiz.Text = resTek.GetStrRob("mp-So_magdanok")
    chkMagSoDanokProiz.Location = New Point(560, 5)
    chkMagSoDanokProiz.Size = New Size(120, 15)
    chkMagSoDanokProiz.TabStop = False
    VoPanel.Controls.Add(chkMagSoDanokProiz)


    txtSifArt.Font = oFontGolemBroj
    txtImeArt.Font = oFont
    txtEdM.Font = oFont
    txtKolic.Font = oFontGolemBroj
    txtCena.Font = oFontGolemBroj
    txtPCena.Font = oFontGolemBroj
    txtPakuv.Font = oFontGolemBroj
    txtAltKolic.Font = oFontGolemBroj
    txtPloviKontrSer.Font = oFontGolemBroj
    txtPloviRokRed.Font = oFontGolemBroj

    ' With P_KirLatImeArt set to "L", the name box switches to the numeric font family but keeps
    ' the size just assigned (12).
    If TekParam.P_KirLatImeArt = "L" Then
      txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
    End If

    ' The list starts at y 35, below the header row whose controls sit at y 5 to 10. It is one
    ' pixel narrower than the panel (SirinaForma - 25 against SirinaForma - 24).
    lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, SirinaForma - 25, 123, _
                            Nothing, True, oFontGolem, oFont)
    lstStavki.MozeBrisenjeRed = True
    With lstStavki
      .PocniCrtanje()
      .SpecFontKoloni = True
      ' SirPakuvCol first holds the article code width from OdrSirArt and is overwritten a few
      ' lines later with the packaging width, so the order of these assignments matters.
      SirPakuvCol = OdrSirArt()
      .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, SirPakuvCol, False, AddressOf txtSifArt_Izlez)
      .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 340, True, Nothing)
      .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)
      ' The packaging column gets KonfSirPakuv width and a False flag only when PakuvMaska is "D"
      ' in a non-bPomosen form or PakuvMaskaZap is "D". Otherwise it is squeezed to width 1 with
      ' the flag True.
      If (PakuvMaska = "D" AndAlso bPomosen = "N") OrElse PakuvMaskaZap = "D" Then
        SirPakuvCol = KonfSirPakuv
        PopPakuv = False
      Else
        SirPakuvCol = 1
        PopPakuv = True
      End If
      ' Zero-width columns with the flag True register their text boxes under a key without giving
      ' them visible width. This lets code elsewhere address them by key, as PoleSetReadOnly does
      ' with "pcena".
      .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True, Nothing)
      .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, SirPakuvCol, PopPakuv, Nothing)
      .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, False, AddressOf txtKolic_Izlez)
      .DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena, 95, Not bVleziProCena, AddressOf txtCena_Izlez)
      ' PopPakuv is reused here for the pcena flag: always True for bPomosen "D", otherwise the
      ' same value the cena column received (Not bVleziProCena).
      If bPomosen = "D" Then PopPakuv = True Else PopPakuv = Not bVleziProCena
      .DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena, 100, PopPakuv, Nothing)
      .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
      .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
      .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
      .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)

      ' In the warehouse case (WHMNov10 on and PocDatWHM10 later than Konv.DefDatum), "kontrser"
      ' is a 110-wide "Lot" column with an exit handler. Otherwise the width and caption come from
      ' the branches below. Every branch registers "kontrser", so the key always exists.
      If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
        .DodajKolona("kontrser", "Lot", txtPloviKontrSer, 110, False, AddressOf txtKontrSer_Izlez)
      Else
        ' Example: LotVoZPrerab "D" with OrgTrosSoLot empty gives caption "mt-ozn" at width 60.
        ' Any non-empty OrgTrosSoLot switches to "mt-lot" at width 100, whatever LotVoZPrerab is.
        If LotVoZPrerab = "D" OrElse Zemi.OrgTrosSoLot <> "" Then
          Dim colNaziv As String
          Dim colSir As Integer
          colNaziv = "mt-ozn"
          colSir = 60
          If Zemi.OrgTrosSoLot <> "" Then
            colNaziv = "mt-lot"
            colSir = 100
          End If
          .DodajKolona("kontrser", resMat.GetStrRob(colNaziv), txtPloviKontrSer, colSir, False, AddressOf txtKontrSer_Izlez)
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Talija Then
          .DodajKolona("kontrser", resMat.GetStrRob("dezen"), txtPloviKontrSer, 50, False, Nothing)
        Else
          .DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)
        End If
      End If

      .DodajKolona("tokenkontr", "", txtTokenKontr, 0, True, Nothing)
      .DodajKolona("zaldat", "", txtPloviSostDat, 0, True, Nothing)
      ' All four of these columns are zero width either way. The warehouse condition only decides
      ' whether rokred and whmlokac get exit handlers.
      If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
        .DodajKolona("rokred", resMat.GetStrRob("rokred"), txtPloviRokRed, 0, True, AddressOf txtRok_Izlez)
        .DodajKolona("whmlokac", resMat.GetStrRob("mt-lokacija"), txtLokac, 0, True, AddressOf txtLokac_Izlez)
        .DodajKolona("sts", resMat.GetStrRob("katstatus"), txtPloviKatSts, 0, True, Nothing)
        .DodajKolona("imests", resMat.GetStrRob("m-ime"), txtPloviImeSts, 0, True, Nothing)
      Else
        .DodajKolona("rokred", resMat.GetStrRob("rokred"), txtPloviRokRed, 0, True, Nothing)
        .DodajKolona("whmlokac", resMat.GetStrRob("mt-lokacija"), txtLokac, 0, True, Nothing)
        .DodajKolona("sts", resMat.GetStrRob("katstatus"), txtPloviKatSts, 0, True, Nothing)
        .DodajKolona("imests", resMat.GetStrRob("m-ime"), txtPloviImeSts, 0, True, Nothing)
      End If

      ' Columns are all registered before DodajRedica and ZavrsiCrtanje close the drawing phase.
      ' The row callback and DodajHandleriGlavni are attached before Pocni starts the list.
      .DodajRedica()
      .ZavrsiCrtanje()
      .PostaviCallBackRutini(AddressOf OdiVoNovRed)
      DodajHandleriGlavni()
      .Pocni()
    End With

    ' The editor boxes are added to the panel alongside the list, so they share its coordinate
    ' space.
    VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdM, txtAltKolic, _
       txtPakuv, txtKolic, txtCena, txtPCena, txtSifTar, txtPOsn, txtPloviKontrSer, _
       txtTokenKontr, txtPloviSostDat, txtPloviRokRed, txtLokac, txtPloviKatSts, txtPloviImeSts})

    ' This runs after the list is built and locks "pcena" regardless of the flag chosen for it at
    ' registration.
    If NabVoProdProiz = "D" Then
      lstStavki.PoleSetReadOnly("pcena", True)
    End If

    NacrtajDodStavki(VoPanel)
  End Sub

  ''' <summary>
  ''' Maps TekParam.ArtSir to an article code column width in pixels: above 10 gives 120, above 7
  ''' gives 90, above 6 gives 80, anything else 70. For example, ArtSir 9 gives 90 and ArtSir 7
  ''' gives 80.
  ''' </summary>
  Private Function OdrSirArt() As Integer
    If TekParam.ArtSir > 10 Then
      Return 120
    ElseIf TekParam.ArtSir > 7 Then
      Return 90
    ElseIf TekParam.ArtSir > 6 Then
      Return 80
    Else
      Return 70
    End If
  End Function

  ''' <summary>
  ''' Mirrors OtvoriLista for the second list, with a shorter grid (105 high against 123) and extra
  ''' buttons. Its "kontrser" choice differs: a non-empty OrgTrosSoLot wins over the warehouse case,
  ''' and the warehouse case leaves the column at zero width with no handler.
  ''' </summary>
  Private Sub OtvoriLista2(ByVal VoPanel As Panel)
    Dim VelFont As Integer = 12
    Dim lblPotrosen As Label, oFont As Font
    Dim oFontGolem As Font, oFontGolemBroj As Font
    Dim SirPakuvCol As Integer
    Dim PopPakuv As Boolean

    oFontGolem = New Font(TekProm.fontTek, VelFont)
    oFont = New Font(TekProm.fontTek, VelFont)
    oFontGolemBroj = New Font(TekProm.fontTekNum, VelFont)

    If bPomosen = "D" Then
      VoPanel.Location = New Point(0, 150)
      VoPanel.Size = New Size(SirinaForma - 24, 178)
    Else
      VoPanel.Location = New Point(0, 350)
      VoPanel.Size = New Size(SirinaForma - 24, 188)
    End If

    txtSifArt2.Font = oFontGolemBroj
    txtImeArt2.Font = oFont
    txtEdM2.Font = oFont
    txtKolic2.Font = oFontGolemBroj
    txtCena2.Font = oFontGolemBroj
    txtPCena2.Font = oFontGolemBroj
    txtPakuv2.Font = oFontGolemBroj
    txtAltKolic2.Font = oFontGolemBroj
    txtPloviKontrSer2.Font = oFontGolemBroj
    txtPloviRokRed2.Font = oFontGolemBroj
    If TekParam.P_KirLatImeArt = "L" Then
      txtImeArt2.Font = New Font(TekProm.fontTekNum, txtImeArt2.Font.Size)
    End If

    lblPotrosen = New Label
    lblPotrosen.Text = resTek.GetStrRob("mp-potroseno")
    lblPotrosen.Location = New Point(6, 10)
    lblPotrosen.AutoSize = True
    lblPotrosen.Font = oFontGolemBroj
    VoPanel.Controls.Add(lblPotrosen)

    ' Both buttons are configured on every call but reach the panel only when bPomosen is "N".
    ' cmdPoSostav spans x 200 to 460, next to cmdPoMapArt at 115 to 195.
    cmdRasturnica.Location = New Point(670, 5)
    cmdRasturnica.Text = resTek.GetStrRob("m-rasturnica")
    cmdRasturnica.Size = New Size(150, 25)
    cmdRasturnica.Font = oFontGolemBroj

    cmdPoSostav.Location = New Point(200, 5)
    cmdPoSostav.Text = resTek.GetStrRob("mp-po_sostav")
    cmdPoSostav.Size = New Size(260, 25)
    cmdPoSostav.Font = oFontGolemBroj
    If bPomosen = "N" Then
      VoPanel.Controls.Add(cmdPoSostav)
      VoPanel.Controls.Add(cmdRasturnica)
    End If

    cmdPoMapArt.Location = New Point(115, 5)
    cmdPoMapArt.Text = resTek.GetStrRob("cmd-predlozi")
    cmdPoMapArt.Size = New Size(80, 25)
    ' cmdPoMapArt is added only when wMapArtPrerab is "D". Unlike the other buttons it keeps its
    ' default font.
    If wMapArtPrerab = "D" Then
      VoPanel.Controls.Add(cmdPoMapArt)
    End If

    chkSoDanokTros.Text = resTek.GetStrRob("mp-So_danok")
    chkSoDanokTros.Location = New Point(480, 5)
    chkSoDanokTros.Size = New Size(80, 15)
    chkSoDanokTros.TabStop = False
    VoPanel.Controls.Add(chkSoDanokTros)

    chkMagSoDanokTros.Text = resTek.GetStrRob("mp-So_magdanok")
    chkMagSoDanokTros.Location = New Point(560, 5)
    chkMagSoDanokTros.Size = New Size(120, 15)
    chkMagSoDanokTros.TabStop = False
    VoPanel.Controls.Add(chkMagSoDanokTros)

    lstStavki2 = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, SirinaForma - 25, 105, _
                              Nothing, True, oFontGolem, oFont)
    lstStavki2.MozeBrisenjeRed = True
    With lstStavki2
      .PocniCrtanje()
      .SpecFontKoloni = True
      SirPakuvCol = OdrSirArt()
      .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt2, SirPakuvCol, False, AddressOf txtSifArt2_Izlez)
      .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt2, 340, True, Nothing)
      .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM2, 52, True, Nothing)
      ' Uses the same packaging rule as the first list, so both lists show or squeeze the
      ' packaging column together.
      If (PakuvMaska = "D" AndAlso bPomosen = "N") OrElse PakuvMaskaZap = "D" Then
        SirPakuvCol = KonfSirPakuv
        PopPakuv = False
      Else
        SirPakuvCol = 1
        PopPakuv = True
      End If
      .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic2, 0, True, Nothing)
      .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv2, SirPakuvCol, PopPakuv, Nothing)
      .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic2, 80, False, AddressOf txtKolic2_Izlez)
      ' The price flags follow bVleziTroCena here, where the first list uses bVleziProCena, so
      ' each list can open its prices separately.
      .DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena2, 95, Not bVleziTroCena, AddressOf txtCena2_Izlez)
      If bPomosen = "D" Then PopPakuv = True Else PopPakuv = Not bVleziTroCena
      .DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena2, 100, PopPakuv, Nothing)
      .DodajKolona("ptar", "", txtSifTar2, 0, True, Nothing)
      .DodajKolona("posn", "", txtPOsn2, 0, True, Nothing)
      .DodajKolona("zaliha", "", txtPloviTekSost2, 0, True, Nothing)
      .DodajKolona("tekcena", "", txtPloviTekCena2, 0, True, Nothing)

      ' Only this branch gives the second list a visible lot column (100 wide, "mt-lot"). It gets
      ' no exit handler, unlike the first list's lot column.
      If Zemi.OrgTrosSoLot <> "" Then
        .DodajKolona("kontrser", resMat.GetStrRob("mt-lot"), txtPloviKontrSer2, 100, False, Nothing)
      ElseIf TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
        .DodajKolona("kontrser", "Lot", txtPloviKontrSer2, 0, True, Nothing)
      Else
        .DodajKolona("kontrser", "", txtPloviKontrSer2, 0, True, Nothing)
      End If

      .DodajKolona("tokenkontr", "", txtTokenKontr2, 0, True, Nothing)
      .DodajKolona("zaldat", "", txtPloviSostDat2, 0, True, Nothing)
      ' In the warehouse case only rokred gets an exit handler here. whmlokac has none, unlike in
      ' the first list.
      If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
        .DodajKolona("rokred", resMat.GetStrRob("rokred"), txtPloviRokRed2, 0, True, AddressOf txtRok2_Izlez)
        .DodajKolona("whmlokac", resMat.GetStrRob("mt-lokacija"), txtLokac2, 0, True, Nothing)
        .DodajKolona("sts", resMat.GetStrRob("katstatus"), txtPloviKatSts2, 0, True, Nothing)
        .DodajKolona("imests", resMat.GetStrRob("m-ime"), txtPloviImeSts2, 0, True, Nothing)
      Else
        .DodajKolona("rokred", resMat.GetStrRob("rokred"), txtPloviRokRed2, 0, True, Nothing)
        .DodajKolona("whmlokac", resMat.GetStrRob("mt-lokacija"), txtLokac2, 0, True, Nothing)
        .DodajKolona("sts", resMat.GetStrRob("katstatus"), txtPloviKatSts2, 0, True, Nothing)
        .DodajKolona("imests", resMat.GetStrRob("m-ime"), txtPloviImeSts2, 0, True, Nothing)
      End If

      .DodajRedica()
      .ZavrsiCrtanje()
      .PostaviCallBackRutini(AddressOf OdiVoNovRed2)
      DodajHandleriLista2()
      .Pocni()
    End With

    VoPanel.Controls.AddRange(New Control() {lstStavki2, txtSifArt2, txtImeArt2, txtEdM2, txtAltKolic2, _
       txtPakuv2, txtKolic2, txtCena2, txtPCena2, txtSifTar2, txtPOsn2, txtPloviKontrSer2, _
       txtTokenKontr2, txtPloviSostDat2, txtPloviRokRed2, txtLokac2, txtPloviKatSts2, txtPloviImeSts2})

    ' NabVoProdTros controls this list's "pcena" lock the same way NabVoProdProiz does for the
    ' first list.
    If NabVoProdTros = "D" Then
      lstStavki2.PoleSetReadOnly("pcena", True)
    End If

    NacrtajDodStavki2(VoPanel)
  End Sub

  ''' <summary>
  ''' Sets the formats of the numeric editor boxes. Quantity boxes in both lists share bKolicFormat
  ''' and packaging boxes share bPakuvFormat, so the two grids format alike.
  ''' </summary>
  Private Sub PostaviNumParam()
    ' txtNum is never placed on a panel. Its only use is the PostaviFormat call that receives
    ' bPCenaFormat.
    Dim txtNum As New NumTextBox
    txtNum.PostaviFormat(2, 5, 100000, bPCenaFormat)
    txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
    txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
    txtPakuv2.PostaviFormat(0, 1, 9999999, bPakuvFormat)
    txtKolic2.PostaviFormat(0, 3, 9999999, bKolicFormat)
    bSumaFormat = NumTextBox.NajdiFormat(2, 2)
    bGranDanok = 12
    ' The alternate quantity boxes get the same numeric arguments as the quantity boxes but are
    ' passed Nothing in place of a shared format field.
    txtAltKolic.PostaviFormat(0, 3, 9999999, Nothing)
    txtAltKolic2.PostaviFormat(0, 3, 9999999, Nothing)
  End Sub

End Class
