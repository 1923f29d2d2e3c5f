' Lays out the form's header and its item grid. NacrtajEkran fills two field groups and adds
' buttons according to global settings. It then hands pnlStavki to OtvoriLista, which defines the
' grid columns and calls NacrtajDodStavki for the total and stock labels under the grid. Column
' keys set there, such as "kolic" and "zaliha", are what PrikSumi and PrikDodPolinja read back by
' name. The settings flags are compared to "D" (or "N" or "P"), so any other value takes the
' alternative branch; when EtikMagPoDekl is "D", DodajLstDekl adds a second grid.
Imports WTrgP.mdGlobs


Partial Public Class MaskMagStavr : Inherits MaskOpst

    ''' <summary>
    ''' Fields are added between NovGroup and ZavrsiGroup calls. PakuvMaska is set to "D" before
    ''' OtvoriLista because the grid reads it when sizing the "pakuv" column. KomintIliPrima runs
    ''' near the end, so the visibility it sets on the txtSifra_kup and txtSifOEPrim controls is
    ''' what the form starts with.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 5
        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 25)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 25)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleDesno("m-brnal", 6, lblBrRabNal, txtBrRabNal)

        ' The label and the box are both shifted 40 pixels left so they stay aligned, then hidden,
        ' so the controls exist at this position even while not shown.
        With lblBrRabNal
            .Left -= 40
        End With

        With txtBrRabNal
            .Left -= 40
        End With
        lblBrRabNal.Visible = False
        txtBrRabNal.Visible = False

        ZavrsiGroup(500)

        NovGroup(grboxDrugo)

        DodPoleOpis("m-SifPrim", 3, lblSifOEPrim, txtSifOEPrim, lblImeOrgPrim, 25)
        NadoluTek(-1)
        DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 25)
        DodPole("m-datdok", 8, lblDatDok, txtDatDok)

        ' The chAvtPecEtik checkbox, its F9 or F5 companion and cmdOdVaga are only added when
        ' MagSerBr is not "D". In that case grboxDrugo is also made 20 pixels shorter.
        If MagSerBr <> "D" Then
            DodPoleDesno("p-avtpecetik", 2, lblAvtPecEtik, chAvtPecEtik)

            With lblAvtPecEtik
                .Left -= 40
                .Top -= 10
            End With

            lblAvtPecEtik.AutoSize = True

            With chAvtPecEtik
                .Top -= 10
                .Left -= 25
            End With
            chAvtPecEtik.TabStop = False

            ' At most one companion checkbox is placed. If EtikMagPoDekl is "D" it is
            ' chAvtPecEtikF9; otherwise it is chCitajVagaF5, but only when the trimmed
            ' KopceZaDirPrevzVaga is "P". Either one takes chAvtPecEtik's Top and sits 25 pixels
            ' to its right.
            If EtikMagPoDekl = "D" Then
                DodPoleDesnoTxt(1, 4, lblAvtPecEtikF9, chAvtPecEtikF9)
                lblAvtPecEtikF9.SendToBack()
                chAvtPecEtikF9.Top = chAvtPecEtik.Top
                chAvtPecEtikF9.Left = chAvtPecEtik.Left + 25
                chAvtPecEtikF9.Text = "F9"
                chAvtPecEtikF9.TabStop = False
            Else
                '12.03.2020
                If KopceZaDirPrevzVaga.Trim = "P" Then
                    DodPoleDesnoTxt(1, 4, lblCitajVagaF5, chCitajVagaF5)
                    lblCitajVagaF5.SendToBack()
                    chCitajVagaF5.Top = chAvtPecEtik.Top
                    chCitajVagaF5.Left = chAvtPecEtik.Left + 25
                    chCitajVagaF5.Text = "F5"
                    chCitajVagaF5.TabStop = False
                End If


            End If

            DodButton("p-odvaga", 10, cmdOdVaga)
            ' The button takes the label's already shifted Left, so it lines up under
            ' lblAvtPecEtik.
            cmdOdVaga.Left = lblAvtPecEtik.Left

            With cmdOdVaga
                .Top -= 15
            End With

            cmdOdVaga.TabStop = False

            With grboxDrugo
                .Height -= 20
            End With
        End If

        If MaskMagVnesPatn = "D" Then 'Patna
            DodPole("m-opis", 20, lblIdentif_br, txtIdentif_br)
            DodPoleOpis("mp-Sifra_pat", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 9)

            With lblImePat
                .Top -= 3
            End With
        End If
        ' chIdentifKart is added in every configuration, shifted left by 40 and 25 pixels like the
        ' checkbox above, but moved 10 pixels down instead of up.
        DodPoleDesno("p-identifkart", 2, lblIdentifKart, chIdentifKart)
        With lblIdentifKart
            .Left -= 40
            .Top += 10
        End With
        lblIdentifKart.AutoSize = True

        With chIdentifKart
            .Top += 10
            .Left -= 25
        End With
        chIdentifKart.TabStop = False
        ZavrsiGroup(500)

        ' SlobTekst is added to the form itself, outside both groups, so it can be shifted 100
        ' pixels left further down when lstDekl is added.
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)

        'TROSKOVNO MESTO...
        txtSifOETros.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True
        lblImeDok.AutoSize = False

        ' These buttons use fixed form coordinates: cmdPrevz at (550,103) and cmdPrevzDok 140
        ' pixels to its right at (690,103), both 130 by 35.
        With cmdPrevz
            .Location = New Point(550, 103)
            .Size = New Size(130, 35)
            .Text = resTek.GetStrRob("cmd-prevz-dokoe")
            .TabStop = False
            '25.06.2020
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        ' cmdPrevz is configured either way but only placed on the form when MaskMagMozePrevz1Dok
        ' is anything other than "N".
        If MaskMagMozePrevz1Dok <> "N" Then

            Me.Controls.Add(cmdPrevz)
        End If

        With cmdPrevzDok
            .Location = New Point(690, 103)
            .Size = New Size(130, 35)
            .Text = resTek.GetStrRob("cmd-prevz-dok")
            .TabStop = False
            '25.06.2020
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzDok)

        With cmdPrevzNar
            .Location = New Point(550, 143)
            .Size = New Size(130, 35)
            .Text = resTek.GetStrRob("cmd-od-profra")
            .TabStop = False
            '25.06.2020
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzNar)

        ' The 25 by 20 "..." button at X 681 starts one pixel past cmdPrevzNar's right edge (550 +
        ' 130 = 680).
        With cmdPrikNar
            .Location = New Point(681, 143)
            .Size = New Size(25, 20)
            .Text = "..."
            .TabStop = False
        End With
        Me.Controls.Add(cmdPrikNar)

        '26.06.2010
        If TekParam.Whm = "D" Then
            ' These four controls exist on the form only when TekParam.Whm is "D".
            With cmdOdScanLista
                .Location = New Point(650, 180)
                .Size = New Size(130, 35)
                .Text = resTek.GetStrRob("cmd-prevz-scanl")
                .TabStop = False
                .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
                .FlatStyle = Windows.Forms.FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
            End With
            Me.Controls.Add(cmdOdScanLista)

            With chkSiteScanListi
                .Location = New Point(530, 185)
                .Size = New Size(130, 35)
                .Text = resTek.GetStrRob("site-scan-listi")
                .TabStop = False
            End With
            Me.Controls.Add(chkSiteScanListi)

            With cmdPrSporedba
                ' Placed from cmdOdScanLista's width: with the 130 set above it lands at X 660 +
                ' 130 = 790, ten pixels past that button's right edge at 650 + 130 = 780.
                .Location = New Point(660 + cmdOdScanLista.Width, 180)
                .Size = New Size(130, 35)
                .Text = resTek.GetStrRob("p-pregl_sporedba")
                .TabStop = False
                .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
                .FlatStyle = Windows.Forms.FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
            End With
            Me.Controls.Add(cmdPrSporedba)

            With lblSSCCDokr
                .Location = New Point(820, 30)
                .Size = New Size(250, 22)
                .Text = ""
                .TabStop = False
                .Font = New Font(TekProm.fontTekNum, 11)
            End With
            Me.Controls.Add(lblSSCCDokr)

        End If
        ' Must be set before OtvoriLista. When it is "D" the "pakuv" column gets KonfSirPakuv
        ' width and stays visible; otherwise it would get width 0 and be hidden.
        PakuvMaska = "D"

        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)
        PostaviNumParam()

        txtDatDok.ForsEnabled = True
        EscapeZatvoriForma = False

        ' "K" shows the txtSifra_kup field with its labels and hides the txtSifOEPrim trio.
        KomintIliPrima("K")

        ' SlobTekst is moved 100 pixels left before lstDekl is built and added to the form.
        If EtikMagPoDekl = "D" Then
            SlobTekst.Left -= 100
            DodajLstDekl()
        End If


    End Sub
    ''' <summary>
    ''' Builds lstStavki inside the given panel. Each DodajKolona binds a key, a header, an editor
    ''' box and a width, and optionally an exit handler. Columns added with width 0 and the flag
    ''' True still keep their keys, so values such as "zaliha" can be read by name.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim FSizeBaza As Integer = 12
        ' All three fonts are size 12; the two from fontTek are separate objects, one passed to
        ' the NasLstEd constructor and one set on the name and unit editors.
        Dim fntRedPokBaza As New Font(TekProm.fontTek, FSizeBaza)
        Dim fntRedPokSekundArt As New Font(TekProm.fontTek, FSizeBaza)
        Dim fntRedPokSekundBroj As New Font(TekProm.fontTekNum, FSizeBaza)
        With VoPanel
            .Location = New Point(0, 170)
            .Size = New Size(1200, 365)
        End With

        txtSifArt.Font = fntRedPokSekundBroj
        txtImeArt.Font = fntRedPokSekundArt
        txtEdM.Font = fntRedPokSekundArt
        txtKolic.Font = fntRedPokSekundBroj
        txtPakuv.Font = fntRedPokSekundBroj
        txtLot.Font = fntRedPokSekundBroj

        txtRokRed.Font = fntRedPokSekundBroj
        txtLokac.Font = fntRedPokSekundBroj
        txtKatStatus.Font = fntRedPokSekundBroj
        txtKatPak.Font = fntRedPokSekundBroj

        txtAltSerBr.Font = fntRedPokSekundBroj
        txtSifra_Oe_WHM.Font = fntRedPokSekundBroj
        txtSifra_Oper.Font = fntRedPokSekundBroj
        txtNarID.Font = fntRedPokSekundBroj
        txtLokacPrima.Font = fntRedPokSekundBroj

        ' When P_KirLatImeArt is "L", the name editor switches to the fontTekNum family at the
        ' same size, overriding the assignment above.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 50,
                                                1190, 265, Nothing, True, fntRedPokBaza, fntRedPokSekundArt)
        lstStavki.MozeBrisenjeRed = True


        ' Columns are added between PocniCrtanje and ZavrsiCrtanje, followed by the callback and
        ' DodajHandleri, with Pocni last; DodajLstDekl uses the same sequence.
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 90, False,
                            AddressOf Me.txtSifArt_Izlez)

            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 300, True)


            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True)


            Dim SirPakuv As Integer
            Dim NevidPakuv As Boolean
            ' NacrtajEkran sets PakuvMaska to "D" before calling here, so from that path the
            ' "pakuv" column gets KonfSirPakuv width.
            If PakuvMaska = "D" Then
                SirPakuv = KonfSirPakuv
                NevidPakuv = False
            Else
                SirPakuv = 0
                NevidPakuv = True
            End If

            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, SirPakuv,
                            NevidPakuv, AddressOf Me.txtPakuv_Izlez)

            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 95, False,
                           AddressOf Me.txtKolic_Izlez)

            ' The lot column width is 125 by default and 200 for GS1-128 with bar-code form "LKL".
            ' It is 220 whenever MagSerBr is "D", which overrides the GS1 value and also changes
            ' the header to "Seriski broj".
            Dim SirProp As Integer = 125




            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                If TekParam.FormaBarGS1.FormaBarKod = "LKL" Then
                    SirProp = 200

                End If

            End If

            If MagSerBr = "D" Then
                SirProp = 220

                .DodajKolona("lot", "Seriski broj", txtLot, SirProp, False, AddressOf Me.txtLot_Izlez)
            Else

                .DodajKolona("lot", "Lot", txtLot, SirProp, False, AddressOf Me.txtLot_Izlez)
            End If


            .DodajKolona("faktor", "", txtFaktor, 0, True)

            Dim NevidWM As Boolean
            Dim SirPosebni As Integer

            ' TekParam.Whm decides both the flag and the width (75 or 0) for the four columns from
            ' "rokred" to "katpak".
            If TekParam.Whm = "D" Then
                NevidWM = False
                SirPosebni = 75
            Else
                NevidWM = True
                SirPosebni = 0
            End If

            .DodajKolona("rokred", resMat.GetStrRob("rokred"), txtRokRed, SirPosebni, NevidWM, AddressOf Me.txtRokRed_Izlez)
            .DodajKolona("lokac", resMat.GetStrRob("mt-lokacija"), txtLokac, SirPosebni, NevidWM, AddressOf Me.txtLokac_Izlez)
            .DodajKolona("katstatus", resMat.GetStrRob("katstatus"), txtKatStatus, SirPosebni, NevidWM)
            .DodajKolona("katpak", resMat.GetStrRob("katpak"), txtKatPak, SirPosebni, NevidWM)

            .DodajKolona("lokprima", resMat.GetStrRob("m-lokprima"), txtLokacPrima, 0, True, AddressOf Me.txtLokacPrim_Izlez)
            .DodajKolona("altserbr", resMat.GetStrRob("mt-broevi"), txtAltSerBr, 0, True)
            '27.09.2016
            .DodajKolona("specozn", "SpecOzn", txtSpecOzn, 0, True)

            .DodajKolona("sscc", "SSCC", txtSSCC, 0, True, AddressOf Me.txtSSCC_Izlez)

            ' With WHMNov10 the column gets header "Mag" and width 25, but it still passes True
            ' like the zero-width columns.
            If TekParam.WHMNov10 Then
                .DodajKolona("sifra_oe_whm", "Mag", txtSifra_Oe_WHM, 25, True)

                '01.02.2023
            Else
                .DodajKolona("sifra_oe_whm", "", txtSifra_Oe_WHM, 0, True)
            End If

            ' "zaliha" is bound to txtPloviTekSost and is the value PrikDodPolinja copies into
            ' lblTekSost.
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True)
            .DodajKolona("sifra_oper", "", txtSifra_Oper, 0, True)
            .DodajKolona("narid", "", txtNarID, 0, True)

            .DodajRedica()

            .ZavrsiCrtanje()

            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed2)
            Me.DodajHandleri()
            .Pocni()

        End With

        ' The editor boxes go into the same panel as the grid, so their positions are in the
        ' panel's coordinates. NacrtajDodStavki runs afterwards because it positions its group
        ' from lstStavki.Top.
        VoPanel.Controls.AddRange(New Control() {lstStavki,
        txtSifArt, txtImeArt, txtEdM, txtPakuv, txtKolic, txtLot,
        txtFaktor, txtRokRed, txtLokac, txtKatStatus, txtKatPak, txtLokacPrima,
        txtAltSerBr, txtSpecOzn, txtSSCC, txtSifra_Oe_WHM, txtPloviTekSost, txtSifra_Oper, txtNarID})
        NacrtajDodStavki(VoPanel)
    End Sub

    ''' <summary>
    ''' Runs only when EtikMagPoDekl is "D". It builds lstDekl with three columns, the third with
    ''' width 0, and adds it to the form itself rather than to pnlStavki.
    ''' </summary>
    Private Sub DodajLstDekl()
        Dim fntRed As New Font(TekProm.fontTekNum, 9)
        Dim fntPok As New Font(TekProm.fontTek, 9)

        lstDekl = New NasLstEd( "dekl", 710, 30, 365, 160, Nothing, True, fntRed, fntPok)

        With lstDekl
            .PocniCrtanje()
            .DodajKolona( "Opis", resTek.GetStrRob( "m-opis"), txtDeklOpis, 210, False)
            .DodajKolona( "Tekst", resTek.GetStrRob( "p-dop_txt"), txtDekl, 140, False)
            .DodajKolona("tekstst", "", txtMozeIzm, 0, True)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)
            Me.DodajHandleri()
            .Pocni()
        End With

        lstDekl.MozeBrisenjeRed = True

        Me.Controls.AddRange(New Control() { lstDekl, txtDeklOpis, txtDekl, txtMozeIzm})
        lstDekl.BringToFront() 'zatoa sto nestanuva stavkata In ...
    End Sub
    ''' <summary>
    ''' Returns True for any OdRed, including 0 or negative values.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Both editors get the same upper bound of 9999999, while the second argument differs: 1 for
    ''' "pakuv" and 3 for "kolic".
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim tmpTxt As New NumTextBox
        With txtPakuv
            .PostaviFormat(0, 1, 9999999, bPakuvFormat)
        End With
        With txtKolic
            .PostaviFormat(0, 3, 9999999, bKolicFormat)
        End With
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
    End Sub
    ''' <summary>
    ''' Places grboxDodStavki 270 pixels below lstStavki.Top, so it must run after lstStavki exists.
    ''' The labels are offset with += from their current positions, so a second call would move them
    ''' again.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim pomFntTotal As New Font(TekProm.fontTek, 10)
        Dim pomFntVredDod As New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki
            .Location = New Point(5, lstStavki.Top + 270)
            .Size = New Size(780, 36)
        End With

        With lblImeSum
            .Text = resTek.GetStrRob("vk-kolic")
            .Font = pomFntVredDod
            .Top += 15
            .Left += 390
            .AutoSize = True
        End With
        With lblSum
            .Text = ""
            .Top += 10
            .Left += 500
            .BorderStyle = BorderStyle.FixedSingle

            .TextAlign = ContentAlignment.MiddleRight
        End With

        With lblpTekSost
            .Text = resMat.GetStrRob("md-teksost")
            .Location = New Point(100, 13)
            .AutoSize = True
            .Font = pomFntVredDod
        End With
        With lblTekSost

            .Location = New Point(150, 12)
            .Size = New Size(70, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = pomFntVredDod
        End With


        grboxDodStavki.Controls.AddRange(New Control() { lblImeSum, lblSum, lblpTekSost, lblTekSost})

        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})
    End Sub

    ''' <summary>
    ''' Adds the "kolic" values of rows 1 through BrojNaRedici as Decimal. For example, rows holding
    ''' "2" and "3" give 5; with no rows the loop does not run and the label shows "0".
    ''' </summary>
    Private Sub PrikSumi()
        Dim BrStav As Integer = lstStavki.BrojNaRedici
        Dim iRed As Integer
        Dim Sum As Decimal = 0
        For iRed = 1 To BrStav
            Sum = Sum + Konv.TxtVoDec(lstStavki.Pole("kolic", iRed))
        Next
        lblSum.Text = Sum.ToString
    End Sub
    ''' <summary>
    ''' Toggles two trios so that one is visible and the other hidden: "K" shows txtSifra_kup with
    ''' its labels, and any other value shows txtSifOEPrim with its labels.
    ''' </summary>
    Private Sub KomintIliPrima(ByVal KomPrima As String)
        If KomPrima = "K" Then 'komitent
            txtSifOEPrim.Visible = False
            lblSifOEPrim.Visible = False
            lblImeOrgPrim.Visible = False
            txtSifra_kup.Visible = True
            lblSifra_kup.Visible = True
            lblImeKup.Visible = True
        Else            'prima
            txtSifra_kup.Visible = False
            lblSifra_kup.Visible = False
            lblImeKup.Visible = False
            txtSifOEPrim.Visible = True
            lblSifOEPrim.Visible = True
            lblImeOrgPrim.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Uses the Pole overload without a row number to copy the "zaliha" column into lblTekSost.
    ''' </summary>
    Private Sub PrikDodPolinja()
        lblTekSost.Text = lstStavki.Pole("zaliha")
    End Sub
End Class
