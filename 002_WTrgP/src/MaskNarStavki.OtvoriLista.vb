' Builds the item-entry screen of the order mask. It lays out a panel of captioned read-only
' fields below the grid and sets fonts on the editing controls. It then defines the editable grid
' MojList column by column and adds everything to the given panel. Layout depends on global
' parameters (TekParam), on settings of the owning form (bVoForma: PodTipNar, PakuvMaska,
' PrikTezStavka, KutijaNar, PrikZalWHM, AltKolicEDevCena) and on user privileges (TekKorisnik).
' Every DodajKolona call falls between MojList.PocniCrtanje and ZavrsiCrtanje, and the callback,
' DodajHandleri and MojList.Pocni follow only after all controls are added.
Imports EltaLix.Korisnici
Partial Public Class MaskNarStavki


    ''' <summary>
    ''' VoPanel receives the grid, its editor controls, pnlDodPod and, when enabled, pnlKoiCeni;
    ''' pnlFce goes onto bVoForma itself, not onto VoPanel.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        ' Size 12 is used for grid text and editors; size 9 only for the font handed to
        ' DodajPanelKoiCeni.
        Dim pFontSize As Integer = 12, pFontSizeSlUpat As Integer = 9
        Dim NormalFont As Font, AlertFont As Font, NumInfoFont As Font, EdBrojFont As Font
        Dim NumStSlupFont As Font

        Dim CenaSirina As Integer
        Dim ImaOpis As Integer
        Dim sNaslovCenaPak As String
        Dim MagNabSirina As Integer
        Dim UcesTop As Integer, UcesLeft As Integer, ImaBroevi As Integer
        Dim VidlivUcesOsn As Boolean, VidlivImaBroevi As Boolean, VidlivKolKutija As Boolean
        Dim VidliIznosCena As Boolean, VidliCenaRabCrRez As Boolean
        Dim PlusX As Integer

        ' True only when PakNarSys is "D" and PodTipNar is "K"; later blocks retest that same
        ' condition directly instead of reading this flag.
        Dim DaliPrefrlirajVoOkno As Boolean = False

        If TekParam.PakNarSys = "D" AndAlso bVoForma.PodTipNar = "K" Then
            DaliPrefrlirajVoOkno = True
        End If

        ' AlertFont is built with the same face and size as NormalFont but as its own instance;
        ' EdBrojFont, a numeric face at size 9, is used for every caption in the info panel.
        NormalFont = New Font(TekProm.fontTek, pFontSize)
        NumInfoFont = New Font(TekProm.fontTek, pFontSizeSlUpat)
        NumStSlupFont = New Font(TekProm.fontTekNum, pFontSize)
        AlertFont = New Font(TekProm.fontTek, pFontSize)
        EdBrojFont = New Font(TekProm.fontTekNum, 9)

        ' Both lookup boxes get the owning form through VoForma before they are placed in the
        ' grid; txtSifraArt pairs with txtImeArt, txtCRR with txtImeCRR.
        txtSifraArt = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
        txtSifraArt.VoForma = bVoForma
        txtCRR = New TugaSifra("CRRKodovi", txtImeCRR, Nothing, True)
        txtCRR.VoForma = bVoForma

        ' Coordinates of everything added to pnlDodPod are relative to the panel; rows sit at y
        ' 12-13, 38-39 and 64-65, captions on the left and bordered value labels to their right.
        pnlDodPod.Location = New Point(16, 233)
        pnlDodPod.Size = New Size(590, 90)

        ' The extra 150 makes room for the WHM stock pair at x 594 to 724 (644 + 80), which
        ' exceeds the base width of 590.
        If bVoForma.PrikZalWHM <> "" Then pnlDodPod.Width = pnlDodPod.Width + 150

        lblpSifraTar.Text = resMat.GetStrRob("md-sifra_tar")
        lblpSifraTar.Location = New Point(4, 13)
        lblpSifraTar.Font = EdBrojFont
        lblpSifraTar.AutoSize = True

        txtSifraTar.Location = New Point(54, 12)
        txtSifraTar.Size = New Size(30, 18)
        txtSifraTar.Font = EdBrojFont

        lblpProcOsn.Text = resMat.GetStrRob("md-procosn")
        lblpProcOsn.Location = New Point(104, 13)
        lblpProcOsn.Font = EdBrojFont
        lblpProcOsn.AutoSize = True

        lblProcOsn.Location = New Point(150, 12)
        lblProcOsn.Size = New Size(30, 17)
        lblProcOsn.BorderStyle = BorderStyle.FixedSingle

        lblpMarza.Text = resMat.GetStrRob("md-marza")
        lblpMarza.Location = New Point(197, 13)
        lblpMarza.Font = EdBrojFont
        lblpMarza.AutoSize = True

        txtMarza.Location = New Point(255, 12)
        txtMarza.Size = New Size(40, 17)
        txtMarza.Font = EdBrojFont

        ' The reservation pair occupies exactly the same spots as the margin pair (197 and 255),
        ' so the PodTipNar test below keeps only one of them visible: "S" shows reservation, every
        ' other type shows margin.
        lblpTekRez.Text = resMat.GetStrRob("md-rezsost")
        lblpTekRez.Location = New Point(197, 13)
        lblpTekRez.Font = EdBrojFont
        lblpTekRez.AutoSize = True

        lblTekRez.Location = New Point(255, 12)
        lblTekRez.Size = New Size(60, 17)
        lblTekRez.BorderStyle = BorderStyle.FixedSingle
        lblTekRez.Font = EdBrojFont

        txtCRR.Font = NumStSlupFont
        txtImeCRR.Font = NormalFont
        If bVoForma.PodTipNar = "S" Then
            lblpMarza.Visible = False
            txtMarza.Visible = False
        Else
            lblpTekRez.Visible = False
            lblTekRez.Visible = False
        End If


        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New Point(315, 13)
        lblpTekSost.Font = EdBrojFont
        lblpTekSost.AutoSize = True

        lblTekSost.Location = New Point(363, 12)
        lblTekSost.Size = New Size(80, 17)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.BackColor = Color.GreenYellow
        ' Only the value label is hidden when the privilege check returns "D"; its caption
        ' lblpTekSost stays visible.
        If TekKorisnik.ProvPrivKonceptDefNe(Korisnik.PrivKoncept.ZabraniPreglTekZal) = "D" Then
            lblTekSost.Visible = False
        Else
            lblTekSost.Visible = True
        End If


        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        lblpTekCena.Location = New Point(455, 13)
        lblpTekCena.Font = EdBrojFont
        lblpTekCena.AutoSize = True

        lblTekCena.Location = New Point(502, 12)
        lblTekCena.Size = New Size(80, 17)
        lblTekCena.BorderStyle = BorderStyle.FixedSingle

        lblpWHMSost.Text = resMat.GetStrRob("md-WMSteksost")
        lblpWHMSost.Location = New Point(594, 13)
        lblpWHMSost.Font = EdBrojFont
        lblpWHMSost.AutoSize = True

        lblWHMSost.Location = New Point(644, 12)
        lblWHMSost.Size = New Size(80, 17)
        lblWHMSost.BorderStyle = BorderStyle.FixedSingle
        lblWHMSost.BackColor = Color.Aquamarine
        ' The WHM pair is added to the panel only here, since it is not in the AddRange list
        ' below.
        If bVoForma.PrikZalWHM.Trim <> "" Then
            pnlDodPod.Controls.Add(lblpWHMSost)
            pnlDodPod.Controls.Add(lblWHMSost)
        End If

        lblTenderska.Location = New Point(4, 38)
        lblTenderska.Font = EdBrojFont
        lblTenderska.AutoSize = True

        ' The literal caption "Dispo" replaces the resource text whenever DM5 is "D" or UpMal is
        ' set.
        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
            lblpOstat.Text = "Dispo"
        Else
            lblpOstat.Text = resMat.GetStrRob("md-ostsost")
        End If
        lblpOstat.Location = New Point(199, 39)
        lblpOstat.Font = EdBrojFont
        lblpOstat.AutoSize = True

        lblOstat.Location = New Point(255, 38)
        lblOstat.Size = New Size(60, 17)
        lblOstat.BorderStyle = BorderStyle.FixedSingle

        lblpDanEd.Text = resMat.GetStrRob("md-daned")
        lblpDanEd.Location = New Point(100, 39)
        lblpDanEd.Font = EdBrojFont
        lblpDanEd.AutoSize = True

        lblDanEd.Location = New Point(150, 38)
        lblDanEd.Size = New Size(47, 17)
        lblDanEd.BorderStyle = BorderStyle.FixedSingle

        With lblpNabVr
            .Text = resMat.GetStrRob("md-nabvr")
            .Location = New Point(315, 39)
            ' In this mode the caption moves 50 left to x 265, lining it up with the "Back order"
            ' caption placed at x 265 in the next row.
            If DaliPrefrlirajVoOkno Then
                .Text = "Order"
                .Left = .Left - 50
            End If
            .Font = EdBrojFont
            .AutoSize = True
        End With

        With lblNabVr
            .Location = New Point(363, 38)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.Yellow
        End With

        ' The back-order pair sits at the same position as the lblpIznosTar1/lblIznosTar1 pair
        ' (363, 64), which the hiding block below turns off in the same mode.
        With lblpBO
            .Text = "Back order"
            .Location = New Point(265, 65)
            .Font = EdBrojFont
            .AutoSize = True
            .Visible = DaliPrefrlirajVoOkno
        End With

        With lblBO
            .Location = New Point(363, 64)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.Yellow
            .Visible = DaliPrefrlirajVoOkno
        End With

        lblpMagVr.Text = resMat.GetStrRob("md-magvr")
        lblpMagVr.Location = New Point(455, 39)
        lblpMagVr.Font = EdBrojFont
        lblpMagVr.AutoSize = True

        lblMagVr.Location = New Point(502, 38)
        lblMagVr.Size = New Size(80, 17)
        lblMagVr.BorderStyle = BorderStyle.FixedSingle

        ' In weight mode the item-amount pair shows weight in pink, and the rabat button moves
        ' from x 118 to 272 because the weight-total pair now spans x 117 to 264 (187 + 77).
        If bVoForma.PrikTezStavka = "D" Then
            lblpIznosStavka.Text = resMat.GetStrRob("tez-ed")
            lblIznosStavka.BackColor = Color.LightPink
        Else
            lblpIznosStavka.Text = resMat.GetStrRob("md-iznos-stavka")
        End If
        lblpIznosStavka.Location = New Point(4, 65)
        lblpIznosStavka.Font = EdBrojFont
        lblpIznosStavka.AutoSize = True

        lblIznosStavka.Location = New Point(54, 64)
        lblIznosStavka.Size = New Size(60, 17)
        lblIznosStavka.BorderStyle = BorderStyle.FixedSingle

        If bVoForma.PrikTezStavka = "D" Then
            cmdAktRabat.Location = New Point(272, 61)
        Else
            cmdAktRabat.Location = New Point(118, 61)
        End If
        cmdAktRabat.Size = New Size(38, 20)
        cmdAktRabat.Text = resTek.GetStrRob("akt-rabat")
        cmdAktRabat.TabStop = False
        cmdAktRabat.BackColor = Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmdAktRabat.FlatStyle = FlatStyle.Popup
        cmdAktRabat.TextAlign = ContentAlignment.MiddleCenter
        ' The button is not in the AddRange list, so for PodTipNar "S" it never appears on the
        ' panel.
        If bVoForma.PodTipNar <> "S" Then pnlDodPod.Controls.Add(cmdAktRabat)

        ' Only this branch gives the t.p. pair text and a position; in the other branch they get
        ' neither here, though they are still added to the panel below.
        If bVoForma.PrikTezStavka = "D" Then
            lblpIznosDanok.Text = resMat.GetStrRob("vk-tez")
            lblpIznosDanok.Location = New Point(117, 65)
            lblpIznosDanok.Font = EdBrojFont
            lblpIznosDanok.AutoSize = True

            lblIznosDanok.Location = New Point(187, 64)
            lblIznosDanok.Size = New Size(77, 17)
            lblIznosDanok.BorderStyle = BorderStyle.FixedSingle
            lblIznosDanok.BackColor = Color.LightPink

            lblpTransPak.Text = "t.p."
            lblpTransPak.Location = New Point(4, 39)
            lblpTransPak.Font = EdBrojFont
            lblpTransPak.AutoSize = True

            lblTransPak.Location = New Point(30, 38)
            lblTransPak.Size = New Size(68, 17)
            lblTransPak.BorderStyle = BorderStyle.FixedSingle
            lblTransPak.BackColor = Color.LightBlue
        Else
            lblpIznosDanok.Text = resMat.GetStrRob("md-iznos-danok")
            lblpIznosDanok.Location = New Point(156, 65)
            lblpIznosDanok.Font = EdBrojFont
            lblpIznosDanok.AutoSize = True

            lblIznosDanok.Location = New Point(215, 64)
            lblIznosDanok.Size = New Size(80, 17)
            lblIznosDanok.BorderStyle = BorderStyle.FixedSingle
        End If


        lblpIznosTar1.Text = resMat.GetStrRob("md-iznos-tar1")
        lblpIznosTar1.Location = New Point(315, 65)
        lblpIznosTar1.Font = EdBrojFont
        lblpIznosTar1.AutoSize = True

        lblIznosTar1.Location = New Point(363, 64)
        lblIznosTar1.Size = New Size(80, 17)
        lblIznosTar1.BorderStyle = BorderStyle.FixedSingle

        lblpIznosTar2.Text = resMat.GetStrRob("md-iznos-tar2")
        lblpIznosTar2.Location = New Point(465, 65)
        lblpIznosTar2.Font = EdBrojFont
        lblpIznosTar2.AutoSize = True

        lblIznosTar2.Location = New Point(502, 64)
        lblIznosTar2.Size = New Size(80, 17)
        lblIznosTar2.BorderStyle = BorderStyle.FixedSingle

        ' Of the panel contents, only the NabVr and back-order pairs, cmdAktRabat and, when added,
        ' the WHM pair are left visible in this mode.
        If TekParam.PakNarSys = "D" AndAlso bVoForma.PodTipNar = "K" Then
            lblpSifraTar.Visible = False
            txtSifraTar.Visible = False
            lblpProcOsn.Visible = False
            lblProcOsn.Visible = False
            lblpMarza.Visible = False
            txtMarza.Visible = False
            lblTenderska.Visible = False
            lblpTekRez.Visible = False
            lblTekRez.Visible = False
            lblpTekSost.Visible = False
            lblTekSost.Visible = False
            lblpTekCena.Visible = False
            lblTekCena.Visible = False
            lblpDanEd.Visible = False
            lblDanEd.Visible = False
            lblpOstat.Visible = False
            lblOstat.Visible = False
            lblpMagVr.Visible = False
            lblMagVr.Visible = False
            lblpIznosStavka.Visible = False
            lblIznosStavka.Visible = False
            lblpIznosDanok.Visible = False
            lblIznosDanok.Visible = False
            lblpIznosTar1.Visible = False
            lblIznosTar1.Visible = False
            lblpIznosTar2.Visible = False
            lblIznosTar2.Visible = False
            lblpTransPak.Visible = False
            lblTransPak.Visible = False

        End If
        ' Visibility is set before this single AddRange, so hidden controls are still children of
        ' the panel and can be shown later by other code.
        pnlDodPod.Controls.AddRange(New Control() {lblpSifraTar, txtSifraTar, lblpProcOsn, lblProcOsn, lblpMarza, txtMarza, _
                                lblTenderska, lblpTekRez, lblTekRez, lblpTekSost, _
                                lblTekSost, lblpTekCena, lblTekCena, lblpDanEd, _
                                lblDanEd, lblpOstat, lblOstat, lblpNabVr, _
                                lblNabVr, lblpMagVr, lblMagVr, lblpIznosStavka, _
                                lblIznosStavka, lblpIznosDanok, lblIznosDanok, lblpIznosTar1, _
                                lblIznosTar1, lblpIznosTar2, lblIznosTar2, lblpTransPak, lblTransPak, lblpBO, lblBO})

        'Prikaz kolku kupuva ovoj/ovoj vo pogled na nabivna i prodazhna cena
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            ' This check runs after AddRange and can re-hide pairs the earlier blocks left
            ' visible; it uses ProvPrivKoncept, while the stock check above uses
            ' ProvPrivKonceptDefNe.
            lblpTekCena.Visible = False
            lblTekCena.Visible = False
            lblpMagVr.Visible = False
            lblMagVr.Visible = False
        End If

        ' The two panels produced here are attached to containers only at the end, and only when
        ' CeniFixKolku is positive.
        DodajPanelKoiCeni(NumInfoFont)
        DodajPanelFce(NormalFont, NumStSlupFont)
        ' Numeric entry boxes get the numeric face at size 12 and text boxes the regular face, so
        ' digits and names differ in typeface within one row.
        txtSifraArt.Font = NumStSlupFont
        txtImeArt.Font = NormalFont
        txtBarKod.Font = NumStSlupFont
        txtNekojPodat.Font = NumStSlupFont
        txtKolic.Font = NumStSlupFont
        txtCena.Font = NumStSlupFont
        txtRabat.Font = NumStSlupFont
        txtPCena.Font = NumStSlupFont
        txtStatus.Font = NumStSlupFont
        txtPakuv.Font = NumStSlupFont
        txtNarIdOdNar.Font = NumStSlupFont
        txtLokacija.Font = NumStSlupFont
        txtAltKolic.Font = NumStSlupFont
        txtKolicBO.Font = NumStSlupFont
        txtPloviUcesOsn.Font = NumStSlupFont
        txtPloviUcesKol.Font = NumStSlupFont
        txtEdMera.Font = NormalFont
        txtSifra_KatStatus.Font = NumStSlupFont
        txtZalX.Font = NumStSlupFont
        txtRezX.Font = NumStSlupFont

        ' With DM5 all four colour/size controls share one size-10 numeric font instance;
        ' otherwise lblImeVel alone drops to a size-8 numeric font.
        If TekParam.DM5 = "D" Then
            txtSifBoja.Font = New Font(TekProm.fontTekNum, 10)
            lblImeBoja.Font = txtSifBoja.Font
            txtSifVel.Font = txtSifBoja.Font
            lblImeVel.Font = txtSifBoja.Font
        Else
            txtSifBoja.Font = NumStSlupFont
            lblImeBoja.Font = NormalFont
            txtSifVel.Font = NumStSlupFont
            lblImeVel.Font = New Font(TekProm.fontTekNum, 8)
        End If

        ' For PodTipNar "P" the kutijabr column is captioned with the description text, so it gets
        ' the text font rather than the numeric one.
        If bVoForma.PodTipNar = "P" Then
            txtKutijaBr.Font = NormalFont
        Else
            txtKutijaBr.Font = NumStSlupFont
        End If

        ' These overrides must follow the earlier txtImeArt font assignment, because they reuse
        ' its size (12) while swapping the face.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            txtImeArt.Font = New Font(TekProm.fontTekLatYU, txtImeArt.Font.Size, FontStyle.Regular)
        ElseIf TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If
        ' txtCena receives a delegate to TekArtFaktorDanok rather than a fixed value, so the
        ' factor is fetched through that method each time the box uses it.
        txtCena.SoBezDanok = True
        txtCena.FaktorDanok = AddressOf TekArtFaktorDanok

        ' The grid width is 810 + PlusX. For example, with DaliPelveLin "D" and no packaging mask it
        ' is 810 + 50 + 210 = 1070. The branches exclude each other, so the PakNarSys/"K" widening
        ' (grid +250, form +50) applies only when neither colour/size nor DM5/UpMal is on.
        PlusX = 50
        ' KonfSirPakuv is the same width the pakuv column is given below when the packaging mask
        ' is on, so the grid grows by exactly that column.
        If bVoForma.PakuvMaska = "D" Then
            PlusX += KonfSirPakuv
        End If
        If TekParam.DaliPelveLin = "D" Then
            PlusX += 210
        ElseIf TekParam.DM5 = "D" OrElse TekParam.UpMal Then
            PlusX += 290
        Else
            If TekParam.PakNarSys = "D" AndAlso bVoForma.PodTipNar = "K" Then
                PlusX += 250
                ' Only this branch also widens the owning form, by 50 pixels.
                bVoForma.Width = bVoForma.Width + 50
            End If
        End If

        ' The grid is created anew on every call and assigned to MojList, with both fonts passed
        ' in at construction.
        MojList = New NasLstEd("Mojlist", 2, 5, 810 + PlusX, 225, Nothing, True, AlertFont, NormalFont)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        ' PocniCrtanje opens the column definition phase, which ZavrsiCrtanje closes once the last
        ' column is added.
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        Dim ArtSiri As Integer
        ' First match wins. Examples: ArtSir 12 gives 120; ArtSir 10 gives 105, since 10 is not
        ' above 10; AlfaKatNad8 "D" with ArtSir 8 gives 105 before the 90 case is reached; ArtSir
        ' 7 gives 80; ArtSir 6 with neither flag gives 70.
        If TekParam.SifAvtoDel = "D" Then
            ArtSiri = 160
        ElseIf TekParam.ArtSir > 14 Then
            ArtSiri = 150
        ElseIf TekParam.ArtSir > 10 Then
            ArtSiri = 120
        ElseIf TekParam.AlfaKatNad8 = "D" OrElse TekParam.ArtSir = 10 Then
            ArtSiri = 105
        ElseIf TekParam.ArtSir > 7 OrElse TekParam.AlfaKatartPoc = "68" Then
            ArtSiri = 90
        ElseIf TekParam.ArtSir > 6 Then
            ArtSiri = 80
        Else
            ArtSiri = 70
        End If
        ' Arguments are field name, caption, editor control, width, a Boolean and an optional exit
        ' handler; a width of 0 keeps the field as a grid column without visible width.
        MojList.DodajKolona("sifra_art", resMat.GetStrRob("mt-sifra_art"), txtSifraArt, ArtSiri, False, AddressOf txtSifraArt_Izlez)
        MojList.DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 325, True)
        ' EAN/LAN/unit widths are 140/125/55 with DM5, 140/0/70 with UpMal and 0/0/70 otherwise,
        ' so LAN is shown only under DM5.
        If TekParam.DM5 = "D" Then
            MojList.DodajKolona("barkod", "EAN", txtBarKod, 140, True)
            MojList.DodajKolona("nekojpodat", "LAN", txtNekojPodat, 125, True)
            MojList.DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 55, True)
        ElseIf TekParam.UpMal Then
            MojList.DodajKolona("barkod", "EAN", txtBarKod, 140, True)
            MojList.DodajKolona("nekojpodat", "LAN", txtNekojPodat, 0, True)
            MojList.DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 70, True)
        Else
            MojList.DodajKolona("barkod", "EAN", txtBarKod, 0, True)
            MojList.DodajKolona("nekojpodat", "", txtNekojPodat, 0, True)
            MojList.DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 70, True)
        End If

        ' Although this column has zero width, it still registers an exit handler.
        MojList.DodajKolona("katstatus", resMat.GetStrRob("mt-sts"), txtSifra_KatStatus, 0, False, AddressOf txtSifra_KatStatus_Izlez)

        Dim DaliPelveLinKoloni As Boolean = False
        If TekParam.DaliPelveLin = "D" Then DaliPelveLinKoloni = True

        If TekParam.DM5 = "D" Then
            MojList.DodajKolona("boja", "n-1", txtSifBoja, 40, True)
            MojList.DodajKolona("imeboja", "n-2", lblImeBoja, 40, True)
            MojList.DodajKolona("vel", "n-3", txtSifVel, 40, True)
            MojList.DodajKolona("imevel", "n-4", lblImeVel, 40, True)
        Else
            ' IIf returns Object, so each width goes through Konv.ObjVoInt. With DaliPelveLin "D"
            ' the four widths sum to 55+75+55+35 = 220. Otherwise all four are 0.
            MojList.DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(DaliPelveLinKoloni, 55, 0)), Not DaliPelveLinKoloni)
            MojList.DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(DaliPelveLinKoloni, 75, 0)), True)
            MojList.DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(DaliPelveLinKoloni, 55, 0)), Not DaliPelveLinKoloni)
            MojList.DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(DaliPelveLinKoloni, 35, 0)), True)
        End If
        ' altkolic is added in exactly one place: here, before pakuv, when AltKolicEDevCena is not
        ' "D", or after kolic with its own caption and exit handler when it is; both positions use
        ' width 0.
        If bVoForma.AltKolicEDevCena <> "D" Then
            MojList.DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True)
        End If
        ' With the packaging mask, pakuv gets the configured width and False; without it, a width
        ' of 1 and True.
        If bVoForma.PakuvMaska = "D" Then
            ImaOpis = KonfSirPakuv
            VidlivUcesOsn = False
        Else
            ImaOpis = 1
            VidlivUcesOsn = True
        End If

        MojList.DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, ImaOpis, VidlivUcesOsn, AddressOf txtPakuv_Izlez)

        MojList.DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 85, False, AddressOf txtKolic_Izlez)
        If bVoForma.AltKolicEDevCena = "D" Then
            MojList.DodajKolona("altkolic", resMat.GetStrRob("mt-eur"), txtAltKolic, 0, True, AddressOf txtAltKolic_Izlez)
        End If
        MojList.DodajKolona("nakn", resMat.GetStrRob("nakn-ispor"), txtKolicBO, 0, True)

        ' The variable names do not match what they size: UcesTop becomes the rabat width,
        ' UcesLeft the width of naridodnar and lokacija, ImaBroevi the kutijabr width, and
        ' MagNabSirina the pcena width.
        sNaslovCenaPak = resMat.GetStrRob("mt-kutijabr")
        ' UpMal is tested first, so it wins over any PodTipNar. Example: PodTipNar "P" without
        ' UpMal gives cena KonfSirinaCena, rabat 50, pcena 0, naridodnar and lokacija 0, kutijabr
        ' 90.
        If TekParam.UpMal Then
            CenaSirina = KonfSirinaCena
            MagNabSirina = KonfSirinaCena
            UcesTop = 50
            UcesLeft = 0
            ImaBroevi = 90
            VidliIznosCena = False
            VidlivImaBroevi = False

            VidliCenaRabCrRez = True

            VidlivKolKutija = False
            sNaslovCenaPak = resMat.GetStrRob("mt-opis")
        ElseIf bVoForma.PodTipNar = "D" OrElse bVoForma.PodTipNar = "V" OrElse bVoForma.PodTipNar = "TN" Then
            CenaSirina = KonfSirinaCena
            MagNabSirina = KonfSirinaCena
            UcesTop = 50
            UcesLeft = 0
            ImaBroevi = 0
            VidliIznosCena = False
            VidlivImaBroevi = False

            VidliCenaRabCrRez = True

            VidlivKolKutija = True
        ElseIf bVoForma.PodTipNar = "P" Then
            CenaSirina = KonfSirinaCena
            MagNabSirina = 0
            UcesTop = 50
            UcesLeft = 0
            ImaBroevi = 90
            VidliIznosCena = True
            VidlivImaBroevi = True

            VidliCenaRabCrRez = True

            VidlivKolKutija = False
        ElseIf bVoForma.PodTipNar = "K" OrElse bVoForma.PodTipNar = "S" Then
            CenaSirina = 85
            MagNabSirina = 0
            UcesTop = 50
            UcesLeft = 0
            ImaBroevi = 0
            VidliIznosCena = False
            VidlivImaBroevi = True

            VidliCenaRabCrRez = True

            VidlivKolKutija = True
        Else
            CenaSirina = 0
            MagNabSirina = 0
            UcesTop = 1
            UcesLeft = 85
            ImaBroevi = 85
            VidliIznosCena = True
            VidlivImaBroevi = True

            VidliCenaRabCrRez = False
            VidlivKolKutija = False
        End If

        ' These overrides run after the ladder, and KutijaNar wins over the rest. Example:
        ' PodTipNar "K" with KolicRabat_Raspr "G" and KutijaNar not "D" turns kutijabr from width
        ' 0 into 55, captioned with the "gratis" text.
        If bVoForma.KutijaNar = "D" Then
            VidlivKolKutija = False
            ImaBroevi = 95
            sNaslovCenaPak = ""
        ElseIf bVoForma.PodTipNar = "P" Then
            sNaslovCenaPak = resMat.GetStrRob("mt-opis")
        ElseIf TekParam.KolicRabat_Raspr = "G" Then
            VidlivKolKutija = False
            ImaBroevi = 55
            sNaslovCenaPak = resMat.GetStrRob("gratis")
        End If

        MojList.DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena, CenaSirina, VidliIznosCena, AddressOf txtCena_Izlez)
        MojList.DodajKolona("rabat", resMat.GetStrRob("mt-rabat"), txtRabat, UcesTop, VidliIznosCena, AddressOf txtRabat_Izlez)
        MojList.DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena, MagNabSirina, VidlivImaBroevi, AddressOf txtPCena_Izlez)
        MojList.DodajKolona("crr", resMat.GetStrRob("mt-crr"), txtCRR, 0, True)
        MojList.DodajKolona("crrime", resMat.GetStrRob("mt-crr"), txtImeCRR, 0, True)
        MojList.DodajKolona("naridodnar", resMat.GetStrRob("mt-naridodnar"), txtNarIdOdNar, UcesLeft, VidliCenaRabCrRez)
        MojList.DodajKolona("lokacija", resMat.GetStrRob("mt-lokacija"), txtLokacija, UcesLeft, VidliCenaRabCrRez)
        MojList.DodajKolona("kutijabr", sNaslovCenaPak, txtKutijaBr, ImaBroevi, VidlivKolKutija, AddressOf txtKutBr_Izlez)
        ' rstatus is the only column in this stretch whose width does not depend on any setting.
        MojList.DodajKolona("rstatus", "", txtStatus, 35, True)

        ' These zero-width columns only carry per-row values; of their editors, only
        ' txtPloviUcesOsn, txtPloviUcesKol, txtPloviImaBroevi and txtPloviWHMSost are added to
        ' VoPanel below.
        MojList.DodajKolona("sifra_tar", "", txtPloviSifraTar, 0, True)
        MojList.DodajKolona("procosn", "", txtPloviProcOsn, 0, True)
        MojList.DodajKolona("marza", "", txtPloviMarza, 0, True)
        MojList.DodajKolona("zaliha", "", txtPloviTekSost, 0, True)
        MojList.DodajKolona("tekcena", "", txtPloviTekCena, 0, True)
        MojList.DodajKolona("imemat", "", txtPloviImeMat, 0, True)
        MojList.DodajKolona("kontrser", "", txtPloviKontrSer, 0, True)
        MojList.DodajKolona("tezina", "", txtPloviTez, 0, True)
        MojList.DodajKolona("ucesosn", resMat.GetStrRob("m-rabat-osn"), txtPloviUcesOsn, 0, True)

        MojList.DodajKolona("uceskol", resMat.GetStrRob("m-rabat-kol"), txtPloviUcesKol, 0, True)
        MojList.DodajKolona("imabroevi", "", txtPloviImaBroevi, 0, True)

        MojList.DodajKolona("zalihaWHM", "", txtPloviWHMSost, 0, True)

        ' The two stock columns get 70 pixels each only in the PakNarSys "D" / PodTipNar "K" mode;
        ' otherwise they stay as zero-width columns without captions.
        If TekParam.PakNarSys = "D" AndAlso bVoForma.PodTipNar = "K" Then
            MojList.DodajKolona("zalx", resMat.GetStrRob("zal-minus-rezerv"), txtZalX, 70, True)
            MojList.DodajKolona("rezx", resMat.GetStrRob("mt-rezsost"), txtRezX, 70, True)
        Else
            MojList.DodajKolona("zalx", "", txtZalX, 0, True)
            MojList.DodajKolona("rezx", "", txtRezX, 0, True)
        End If

        ' DodajRedica comes after the last DodajKolona and before ZavrsiCrtanje closes the
        ' definition phase.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()

        ' OdiVoNovRed is registered only after column definition has ended.
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)
        ' The editors are added as siblings of MojList on VoPanel rather than inside the grid, and
        ' pnlDodPod's location is therefore measured within VoPanel.
        VoPanel.Controls.AddRange(New Control() {MojList, txtSifra_KatStatus, txtSifraArt, txtImeArt, txtEdMera, _
                txtBarKod, txtNekojPodat, txtSifBoja, lblImeBoja, txtSifVel, lblImeVel, txtAltKolic, txtPakuv, _
                txtKolic, txtKolicBO, txtCena, txtRabat, txtPCena, txtCRR, txtImeCRR, txtNarIdOdNar, _
                txtLokacija, txtKutijaBr, pnlDodPod, txtPloviUcesOsn, txtPloviUcesKol, txtPloviImaBroevi, txtPloviWHMSost, txtZalX, txtRezX})

        ' When CeniFixKolku is 0 or less, neither panel is attached to any container, even though
        ' both were passed fonts earlier.
        If TekParam.CeniFixKolku > 0 Then
            bVoForma.Controls.Add(pnlFce)
            VoPanel.Controls.Add(pnlKoiCeni)
            ' A box taller than 90 reaches up over the grid, so it is drawn above it.
            pnlKoiCeni.BringToFront()
        End If


        ' DodajHandleri runs only after every control is created and placed, and MojList.Pocni is
        ' the final call.
        DodajHandleri()
        MojList.Pocni()
    End Sub

End Class
