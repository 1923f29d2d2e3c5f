' Builds the order-line editing grid and the detail panel beneath it for this form, placing every
' control at fixed pixel coordinates. OtvoriLista first lays out the caption and value labels of
' pnlDodPod in three rows. It then registers the editor boxes as columns of the NasLstEd grid
' between PocniCrtanje and ZavrsiCrtanje, and finishes by wiring the callback and handlers and
' calling Pocni. Flags on bVoForma (PrikTezStavka, PodTipNar, PakuvMaska, KutijaNar), TekParam
' settings and the current user's NabavniCeni privilege choose captions, positions, widths and
' read-only states.
Partial Public Class MaskNarStavBO

  ''' <summary>
  ''' Only txtSifraArt and MojList are created here. Every other control must already exist as a
  ''' field, because this method only sets its properties and adds it to a container.
  ''' </summary>
  Private Sub OtvoriLista(ByVal VoPanel As Windows.Forms.Panel)
    ' Size 11 is used for the grid and editor fonts, while the detail-panel labels use a fixed
    ' size of 9.
    Dim VelFont As Integer = 11
    Dim fontR As New System.Drawing.Font(TekProm.fontTek, VelFont)
    Dim fontRNS As New System.Drawing.Font(TekProm.fontTekNum, VelFont)

    Dim fontNasLst As System.Drawing.Font
    Dim labFont As System.Drawing.Font

    fontNasLst = New Drawing.Font(TekProm.fontTekNum, VelFont)
    labFont = New Drawing.Font(TekProm.fontTekNum, 9)

    ' txtSifraArt is linked to txtImeArt at construction. It has to exist before the sifra_art
    ' column is registered further down.
    txtSifraArt = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    txtSifraArt.VoForma = bVoForma

    ' The panel starts at y 233. The grid starts at y 5 and is 225 high, ending at 230, so the two
    ' do not overlap.
    With pnlDodPod
        .Location = New Point(16, 233)
    End With
    pnlDodPod.Size = New Size(590, 90)

    ' The detail panel has three rows, with value boxes at y 12, 38 and 64. Each caption label
    ' sits one pixel lower than its value box so the text lines up.
    With lblpSifraTar
      .Text = resMat.GetStrRob("md-sifra_tar")
      .Location = New Point(4, 13)
      .Font = labFont
      .AutoSize = True
    End With
    With txtSifraTar
      .Location = New Point(54, 12)
      .Size = New Size(30, 18)
      .Font = labFont
    End With

    With lblpProcOsn
      .Text = resMat.GetStrRob("md-procosn")
      .Location = New Point(104, 13)
      .Font = labFont
      .AutoSize = True
    End With
    With lblProcOsn
      .Location = New Point(150, 12)
      .Size = New Size(30, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    With lblpTekRez
      .Text = resMat.GetStrRob("md-rezsost")
      .Location = New Point(197, 13)
      .Font = labFont
      .AutoSize = True
    End With

    With lblTekRez
      .Location = New Point(255, 12)
      .Size = New Size(60, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
      .Font = labFont
    End With


    With lblpTekSost
      .Text = resMat.GetStrRob("md-teksost")
      .Location = New Point(315, 13)
      .Font = labFont
      .AutoSize = True
    End With
    With lblTekSost
      .Location = New Point(363, 12)
      .Size = New Size(80, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
      .BackColor = System.Drawing.Color.GreenYellow
    End With

    With lblpTekCena
      .Text = resMat.GetStrRob("md-tekcena")
      .Location = New Point(455, 13)
      .Font = labFont
      .AutoSize = True
    End With

    With lblTekCena
      .Location = New Point(502, 12)
      .Size = New Size(80, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    ' lblTenderska gets no text in this method and takes the left end of the second row.
    With lblTenderska
      .Location = New Point(4, 38)
      .Font = labFont
      .AutoSize = True
    End With


    With lblpOstat
      .Text = resMat.GetStrRob("md-ostsost")
      .Location = New Point(199, 39)
      .Font = labFont
      .AutoSize = True
    End With
    With lblOstat
      .Location = New Point(255, 38)
      .Size = New Size(60, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    With lblpDanEd
      .Text = resMat.GetStrRob("md-daned")
      .Location = New Point(100, 39)
      .Font = labFont
      .AutoSize = True
    End With
    With lblDanEd
      .Location = New Point(150, 38)
      .Size = New Size(47, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    With lblpDanEd
      .Text = resMat.GetStrRob("md-daned")
      .Location = New Point(100, 39)
      .Font = labFont
      .AutoSize = True
    End With
    With lblDanEd
      .Location = New Point(150, 38)
      .Size = New Size(47, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With


    With lblpNabVr
      .Text = resMat.GetStrRob("md-nabvr")
      .Location = New Point(315, 39)
      .Font = labFont
      .AutoSize = True
    End With
    With lblNabVr
      .Location = New Point(363, 38)
      .Size = New Size(80, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
      .BackColor = System.Drawing.Color.Yellow
    End With

    With lblpMagVr
      .Text = resMat.GetStrRob("md-magvr")
      .Location = New Point(455, 39)
      .Font = labFont
      .AutoSize = True
    End With
    With lblMagVr
      .Location = New Point(502, 38)
      .Size = New Size(80, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    ' When PrikTezStavka is "D", the item-amount caption switches to the tez-ed text and its box
    ' turns pink, matching the pink box of the second pair set up below.
    If bVoForma.PrikTezStavka = "D" Then
      lblpIznosStavka.Text = resMat.GetStrRob("tez-ed")
      lblIznosStavka.BackColor = Drawing.Color.LightPink
    Else
      lblpIznosStavka.Text = resMat.GetStrRob("md-iznos-stavka")
    End If

    With lblpIznosStavka
      .Location = New Point(4, 65)
      .Font = labFont
      .AutoSize = True
    End With
    With lblIznosStavka
      .Location = New Point(54, 64)
      .Size = New Size(60, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    ' In the "D" layout the tax pair spans x 117 to 264, so the 38-wide button goes at 272 and
    ' ends at 310, before the tar1 caption at 315. Otherwise it goes at 118, between the item
    ' amount (ending at 114) and the tax caption at 156.
    If bVoForma.PrikTezStavka = "D" Then
      cmdAktRabat.Location = New Point(272, 61)
    Else
      cmdAktRabat.Location = New Point(118, 61)
    End If
    cmdAktRabat.Size = New System.Drawing.Size(38, 20)
    cmdAktRabat.Text = resTek.GetStrRob("akt-rabat")
    cmdAktRabat.TabStop = False
    cmdAktRabat.BackColor = Drawing.Color.FromArgb(189, 189, 214)
    cmdAktRabat.FlatStyle = Windows.Forms.FlatStyle.Popup
    cmdAktRabat.TextAlign = Drawing.ContentAlignment.MiddleCenter
    ' The button is configured in every case, but with PodTipNar "S" it is never placed on the
    ' panel.
    If bVoForma.PodTipNar <> "S" Then
      pnlDodPod.Controls.Add(cmdAktRabat)
    End If

    If bVoForma.PrikTezStavka = "D" Then
      lblpIznosDanok.Text = resMat.GetStrRob("vk-tez")
      With lblpIznosDanok
        .Location = New Point(117, 65)
        .Font = labFont
        .AutoSize = True
      End With
      With lblIznosDanok
        .Location = New Point(187, 64)
        .Size = New Size(77, 17)
        .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        .BackColor = Drawing.Color.LightPink
      End With
    Else
      lblpIznosDanok.Text = resMat.GetStrRob("md-iznos-danok")
      With lblpIznosDanok
        .Location = New Point(156, 65)
        .Font = labFont
        .AutoSize = True
      End With
      With lblIznosDanok
        .Location = New Point(215, 64)
        .Size = New Size(80, 17)
        .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
      End With
    End If

    With lblpIznosTar1
      .Text = resMat.GetStrRob("md-iznos-tar1")
      .Location = New Point(315, 65)
      .Font = labFont
      .AutoSize = True
    End With
    With lblIznosTar1
      .Location = New Point(363, 64)
      .Size = New Size(80, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    With lblpIznosTar2
      .Text = resMat.GetStrRob("md-iznos-tar2")
      .Location = New Point(465, 65)
      .Font = labFont
      .AutoSize = True
    End With
    With lblIznosTar2
      .Location = New Point(502, 64)
      .Size = New Size(80, 17)
      .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End With

    ' All the other detail controls are added in one batch after positioning. cmdAktRabat was
    ' added on its own above because of its condition.
    pnlDodPod.Controls.AddRange(New Windows.Forms.Control() {lblpSifraTar, txtSifraTar, _
                      lblpProcOsn, lblProcOsn, lblTenderska, lblpTekRez, lblTekRez, _
                      lblpTekSost, lblTekSost, lblpTekCena, lblTekCena, _
                      lblpDanEd, lblDanEd, lblpOstat, lblOstat, _
                      lblpNabVr, lblNabVr, lblpMagVr, lblMagVr, _
                      lblpIznosStavka, lblIznosStavka, lblpIznosDanok, lblIznosDanok, _
                      lblpIznosTar1, lblIznosTar1, lblpIznosTar2, lblIznosTar2})


    ' When the privilege check returns "N", the current-price and store-value pairs are hidden.
    ' They stay in the panel, only invisible.
    If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
      lblpTekCena.Visible = False
      lblTekCena.Visible = False
      lblpMagVr.Visible = False
      lblMagVr.Visible = False
    End If

    ' This is called with the regular font. pnlKoiCeni is only added to VoPanel at the end, when
    ' CeniFixKolku is positive.
    DodajPanelKoiCeni(fontR)

    ' Code and numeric editors use fontTekNum and text editors use fontTek, both at size 11.
    txtSifraArt.Font = fontRNS
    txtImeArt.Font = fontR
    txtEdMera.Font = fontR


    txtKolic.Font = fontRNS
    txtCena.Font = fontRNS
    txtRabat.Font = fontRNS
    txtPCena.Font = fontRNS

    txtStatus.Font = fontRNS
    txtPakuv.Font = fontRNS
    txtNarIdOdNar.Font = fontRNS
    txtLokacija.Font = fontRNS
    txtRezerKolic.Font = fontRNS
    txtKolicBO.Font = fontRNS


    ' With PodTipNar "P", the box column gets the mt-opis caption below, so it uses the text font
    ' instead of the numeric one.
    If bVoForma.PodTipNar = "P" Then
      txtKutijaBr.Font = fontR
    Else
      txtKutijaBr.Font = fontRNS
    End If
    ' This must follow the font assignment above, because it overrides it. Telnevex wins over
    ' P_KirLatImeArt when both apply.
    If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
        txtImeArt.Font = New Font(TekProm.fontTekLatYU, txtImeArt.Font.Size, FontStyle.Regular)
    ElseIf TekParam.P_KirLatImeArt = "L" Then
        txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
    End If
    ' The price box is marked SoBezDanok and given TekArtFaktorDanok as a delegate, so it calls
    ' back into this class for its tax factor.
    txtCena.SoBezDanok = True
    txtCena.FaktorDanok = AddressOf TekArtFaktorDanok

    Dim dodPak As Integer = 0
    Dim IzborVoListSir As Integer
    Dim ArtSifSir As Integer

    ' With the packaging mask on, the grid widens by KonfSirPakuv, the same width the pakuv column
    ' receives, so the other columns keep their sizes.
    If bVoForma.PakuvMaska = "D" Then dodPak = KonfSirPakuv

    MojList = New NasLstEd("Mojlist", 2, 5, 810 + dodPak, 225, Nothing, True, fontNasLst, fontR)

    MojList.TabIndex = 0

    MojList.MozeBrisenjeRed = True

    ' Columns and the first row are added between PocniCrtanje and ZavrsiCrtanje. The callback and
    ' Pocni come only after drawing ends.
    MojList.PocniCrtanje()
    MojList.SpecFontKoloni = True
    ' The code column width follows the article-code length. For example, ArtSir 12 gives 120,
    ' ArtSir 8 gives 90 and ArtSir 5 gives 70. SifAvtoDel "D" overrides everything with 160, and
    ' AlfaKatartPoc "68" raises any width below 90 to 90.
    If TekParam.SifAvtoDel = "D" Then
      ArtSifSir = 160
    ElseIf TekParam.ArtSir > 14 Then
      ArtSifSir = 150
    ElseIf TekParam.ArtSir > 10 Then
      ArtSifSir = 120
    ElseIf (TekParam.ArtSir > 7) OrElse (TekParam.AlfaKatartPoc = "68") Then
      ArtSifSir = 90
    ElseIf TekParam.ArtSir > 6 Then
      ArtSifSir = 80
    Else
      ArtSifSir = 70
    End If
    ' From its use here, each call takes a field name, a caption, the editor control, a width, a
    ' read-only flag and an optional exit handler, or Nothing.
    MojList.DodajKolona("sifra_art", resTek.GetStrRob("m-sifra"), txtSifraArt, ArtSifSir, False, AddressOf txtSifraArt_Izlez)
    MojList.DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 325, True, Nothing)
    MojList.DodajKolona("edmera", resTek.GetStrRob("edm"), txtEdMera, 70, True, Nothing)

    ' Without the packaging mask, the pakuv column still exists but is 1 wide and read-only, so
    ' the column set is the same in both cases.
    If bVoForma.PakuvMaska = "D" Then
      IzborVoListSir = KonfSirPakuv
      MojList.DodajKolona("pakuv", resTek.GetStrRob("p-pak"), txtPakuv, KonfSirPakuv, False, Nothing)
    Else
      IzborVoListSir = 1
      MojList.DodajKolona("pakuv", resTek.GetStrRob("p-pak"), txtPakuv, 1, True, Nothing)
    End If
    MojList.DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 70, False, AddressOf txtKolic_Izlez)
    MojList.DodajKolona("rezkol", resTek.GetStrRob("m-rezerv"), txtRezerKolic, 70, True, Nothing)

    MojList.DodajKolona("nakn", resTek.GetStrRob("m-backorder"), txtKolicBO, 70, False, AddressOf txtKolicBO_Izlez)

    Dim kutijanarlab As String = resMat.GetStrRob("mt-kutijabr")
    ' By default price is 80 wide and rebate 40, both editable. pcena, naridodnar, lokacija and
    ' kutijabr start zero-width, and pcena, naridodnar and lokacija are read-only.
    Dim CenaSir As Integer = 80
    Dim PCenaSir As Integer = 0
    Dim RabatSir As Integer = 40
    Dim NarIdOdNarSir As Integer = 0
    Dim KutijaSir As Integer = 0
    Dim CenaReadOnly As Boolean = False
    Dim PCenaReadOnly As Boolean = True
    Dim NarIdOdNarReadOnly As Boolean = True
    Dim KutijaReadOnly As Boolean = True

    ' KutijaNar "D" makes the box column editable and 95 wide with an empty caption. Otherwise the
    ' column stays zero-width and read-only, and PodTipNar "P" only changes its caption.
    If bVoForma.KutijaNar = "D" Then
      KutijaReadOnly = False
      KutijaSir = 95
      kutijanarlab = ""
    ElseIf bVoForma.PodTipNar = "P" Then
      kutijanarlab = resMat.GetStrRob("mt-opis")
    End If

    MojList.DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, CenaSir, CenaReadOnly, AddressOf txtCena_Izlez)
    ' The rebate column reuses CenaReadOnly, so price and rebate are always editable or read-only
    ' together.
    MojList.DodajKolona("rabat", resTek.GetStrRob("mp-Uces"), txtRabat, RabatSir, CenaReadOnly, AddressOf txtRabat_Izlez)
    MojList.DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena, PCenaSir, PCenaReadOnly, AddressOf txtPCena_Izlez)
    MojList.DodajKolona("naridodnar", resMat.GetStrRob("mt-naridodnar"), txtNarIdOdNar, NarIdOdNarSir, NarIdOdNarReadOnly, Nothing)
    ' lokacija shares the naridodnar width and read-only flag, so both end up zero-width and
    ' read-only.
    MojList.DodajKolona("lokacija", resMat.GetStrRob("mt-lokacija"), txtLokacija, NarIdOdNarSir, NarIdOdNarReadOnly, Nothing)

    MojList.DodajKolona("kutijabr", kutijanarlab, txtKutijaBr, KutijaSir, KutijaReadOnly, Nothing)
    ' These columns are captionless, zero-width and read-only, and are bound to the txtStatus and
    ' txtPlovi boxes. Unlike the visible editors, those boxes are not added to VoPanel below.
    MojList.DodajKolona("rstatus", "", txtStatus, 0, True, Nothing)
    MojList.DodajKolona("sifra_tar", "", txtPloviSifraTar, 0, True, Nothing)
    MojList.DodajKolona("procosn", "", txtPloviProcOsn, 0, True, Nothing)
    MojList.DodajKolona("marza", "", txtPloviMarza, 0, True, Nothing)
    MojList.DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
    MojList.DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
    MojList.DodajKolona("imemat", "", txtPloviImeMat, 0, True, Nothing)
    MojList.DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)
    MojList.DodajKolona("tezina", "", txtPloviTez, 0, True, Nothing)

    ' The first row is added while drawing is still open, before ZavrsiCrtanje.
    MojList.DodajRedica()

    MojList.ZavrsiCrtanje()

    ' OdiVoNovRed is registered only after ZavrsiCrtanje, once every column and the first row
    ' exist.
    MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)


    ' The editor boxes are added to VoPanel next to the grid itself, with pnlDodPod last.
    VoPanel.Controls.AddRange(New Windows.Forms.Control() {MojList, _
                                  txtSifraArt, txtImeArt, txtEdMera, txtRezerKolic, txtPakuv, _
                                  txtKolic, txtKolicBO, txtCena, txtRabat, txtPCena, _
                                  txtNarIdOdNar, txtLokacija, txtKutijaBr, _
                                  pnlDodPod})

    ' pnlFce goes onto the form itself and pnlKoiCeni into VoPanel, both only when CeniFixKolku is
    ' positive.
    If TekParam.CeniFixKolku > 0 Then
      bVoForma.Controls.Add(pnlFce)
      VoPanel.Controls.Add(pnlKoiCeni)
    End If

    ' Handlers are attached after every control exists, and Pocni runs last to start the finished
    ' grid.
    DodajHandleri()
    MojList.Pocni()
  End Sub

End Class
