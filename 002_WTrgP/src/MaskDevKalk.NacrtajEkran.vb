' Builds the entry screen for a calculation document that carries currency, exchange rate,
' discount, customs and price fields. NacrtajEkran overrides the base form's drawing step and
' follows a fixed order: it sizes the form from configuration flags, fills a header group, builds
' the item grid lstStavki with its editor controls, and then adds the side buttons. The grid's
' column widths, headers and editability come from the same flags that widen the form.
' PostaviNumParam and SrediDesnoMeni run only after the grid editors exist. The menu item added by
' SrediDesnoMeni calls OdiNaStavka, which reads and moves within lstStavki.
Partial Public Class MaskDevKalk
    Inherits WTrgP.MaskOpstSoTab

    ''' <summary>
    ''' The width additions below are added to whatever OpstiPodatociForma and SetirajParamForma
    ''' have set, so those two calls must come first.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim toolTip1 As New ToolTip()
        Dim fontStavki, fontLabSt, fontVoz As System.Drawing.Font
        Dim lab As System.Windows.Forms.Label
        ' fontVoz uses the numeric face and goes to code and amount cells, while fontLabSt goes to
        ' name and unit cells; both are size 10.
        fontStavki = New Font(fontTek, 10)
        fontLabSt = New Font(fontTek, 10)
        fontVoz = New Font(fontTekNum, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-devkalk", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Gusta)
        ' The form widens with the same flags that widen the grid below, so the extra grid columns
        ' fit. For example, KonvZelezo and DaliPelveLin both "D" add 490 to the form and 310 to the
        ' grid.
        If TekParam.KonvZelezo = "D" Then Me.Width = Me.Width + 260 Else Me.Width = Me.Width + 160
        If TekParam.DaliPelveLin = "D" Then Me.Width = Me.Width + 230
        ' The height grows by 70 whatever the flags are, unlike the width.
        Me.Height = Me.Height + 70
        If TekParam.FirmaRPT = "TXTL" Then
            Me.Width = Me.Width + 260
        End If
        NovTabCel(MojTabCel, 515)
        NovTabEden("m-devkalk", MojTab1, MojTabCel)

        NovContainer(MojTab1)
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 15)
        DodPole("m-brdok", 6, lblBrKalk, txtBrKalk)
        DodPoleDesno("m-datdok", 10, lblDatDok, txtDatDok)
        NadoluTekMe(0.1)
        DodPole("m-ecd", 30, lblECD, txtECD)
        DodPole("m-opis", 30, lblOpis, txtOpis)
        ' The same DevOpcTros test decides whether cmdProvCar is added further down, so a form
        ' shows either these extra cost fields or that button, never both.
        If DevOpcTros <> "N" Then
            DodPole("m-trosok-dod", 6, lblNeFaktTr, txtNeFaktTr)
            DodPoleDesno("m-danok12", 7, lblNeFaktD1, txtNeFaktD1)
            ' txtNeFaktD2 is added next to txtNeFaktD1 and reuses the label lblNeFaktD1 instead of
            ' getting one of its own.
            DodPoleDesnoTxt(1, 6, lblNeFaktD1, txtNeFaktD2)
        End If
        DodPoleOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)
        DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)
        NadoluTekMe(0.1)
        DodPole("mp-Uces", 5, lblGenUces, txtGenUces)
        ' When MarzaRedDali is "D", the label and box are placed by hand just right of txtGenUces.
        ' For example, with txtGenUces at Left 100 and Width 50, the label starts at 155 and is 60
        ' wide, so the box starts at 217. The same flag adds the visible procmarza grid column.
        If MarzaRedDali = "D" Then
            DodPoleDesno("izn-dev-fra", 8, lblMojaSuma, txtMojaSuma)
            lblMojaSuma.Left = txtGenUces.Left + txtGenUces.Width + 5 : lblMojaSuma.Width = 60
            lblMojaSuma.Height += 7
            txtMojaSuma.Left = lblMojaSuma.Left + lblMojaSuma.Width + 2
        End If
        DodPoleDesno("mp-Kasa", 5, lblKasa, txtKasa)

        DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 15)
        lab = lblSifNal : lab.Height += 7
        DodPoleDesno("m-brdok-kratok", 6, lblBrDok, txtBrDok)

        ZavrsiGroup(600)

        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrKalk.DelOdKluc = True
        ' With AutoSize off, these name labels keep the size they were given when added, so a long
        ' name cannot push them wider.
        lblImeDok.AutoSize = False
        lblImeNal.AutoSize = False

        txtSifArt.VoForma = Me
        txtSifArt.Font = fontVoz
        txtImeArt.Font = fontLabSt
        txtEdM.Font = fontLabSt
        txtKatBr.Font = fontVoz
        txtKolic.Font = fontVoz
        txtCenaKgr.Font = fontVoz
        txtDevCena.Font = fontVoz
        txtUces.Font = fontVoz
        txtKasa.Font = fontVoz
        txtProdCena.Font = fontVoz
        txtPakuv.Font = fontVoz
        txtAltKolic.Font = fontVoz

        txtSifBoja.Font = fontVoz : lblImeBoja.Font = fontLabSt
        txtSifVel.Font = fontVoz : lblImeVel.Font = fontVoz
        ' The Telnevex mask takes precedence over P_KirLatImeArt for the font of the article name.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            txtImeArt.Font = New Font(fontTekLatYU, txtImeArt.Font.Size, FontStyle.Regular)
        ElseIf TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(fontTekNum, txtImeArt.Font.Size)
        End If

        Dim sirGridOsn As Int32

        NovBezGroup()
        ' The grid starts from KonfSirGridSirok and grows with the same three flags used for the
        ' form. For example, KonvZelezo "D" together with FirmaRPT "TXTL" adds 360.
        sirGridOsn = KonfSirGridSirok
        If TekParam.KonvZelezo = "D" Then sirGridOsn = sirGridOsn + 100
        If TekParam.DaliPelveLin = "D" Then sirGridOsn = sirGridOsn + 210
        If TekParam.FirmaRPT = "TXTL" Then sirGridOsn = sirGridOsn + 260
        ' The grid sits 60 pixels below the top of the last header row, which is the txtSifNal
        ' row.
        lstStavki = New WTrgP.NasLstEd(resTek.GetStrRob("meni-art"), 10, txtSifNal.Top + 60, sirGridOsn, 130, Nothing, True, fontStavki, fontLabSt)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The first matching test sets the code column width, in the order ArtSir > 12 (130),
            ' ArtSir > 9 (110), AlfaKatNad8 (100), ArtSir > 7 (90), and 70 otherwise. For example,
            ' ArtSir 10 with AlfaKatNad8 "D" gives 110, while ArtSir 8 with "D" gives 100.
            Dim sirKolSifArt As Int32
            sirKolSifArt = 70
            If TekParam.ArtSir > 12 Then
                sirKolSifArt = 130
            ElseIf TekParam.ArtSir > 9 Then
                sirKolSifArt = 110
            ElseIf TekParam.AlfaKatNad8 = "D" Then
                sirKolSifArt = 100
            ElseIf TekParam.ArtSir > 7 Then
                sirKolSifArt = 90
            End If

            ' Each column key is added under every combination of flags. Flags only change a
            ' column's header, its width (0 or 1 when switched off) and the fifth argument, so the
            ' grid always has the same set of named columns.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), Me.txtSifArt, sirKolSifArt, False, AddressOf txtSifArt_Izlez)
            If TekParam.FirmaRPT = "TXTL" Then
                .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), Me.txtImeArt, 460, True)
            Else
                .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), Me.txtImeArt, 200, True)
            End If
            If TekParam.KatalBrSys = "D" Then
                .DodajKolona("katbr", "Kat.br", Me.txtKatBr, 120, True)
            Else
                .DodajKolona("katbr", resTek.GetStrRob("katbr"), Me.txtKatBr, 0, True)
            End If
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), Me.txtEdM, 48, True)

            ' The colour and size code columns are shown and editable only with DaliPelveLin "D".
            ' Their name columns are labels and always get True. IIf returns Object, which is why
            ' Konv.ObjVoInt wraps each width.
            Dim daliVidBojaVel As Boolean = False
            If TekParam.DaliPelveLin = "D" Then daliVidBojaVel = True

            .DodajKolona("boja", resMat.GetStrRob("boja"), Me.txtSifBoja, Konv.ObjVoInt(IIf(daliVidBojaVel, 47, 0)), Not daliVidBojaVel)
            .DodajKolona("imeboja", resMat.GetStrRob("m-ime"), Me.lblImeBoja, Konv.ObjVoInt(IIf(daliVidBojaVel, 70, 0)), True)
            .DodajKolona("vel", resMat.GetStrRob("m-velicina"), Me.txtSifVel, Konv.ObjVoInt(IIf(daliVidBojaVel, 47, 0)), Not daliVidBojaVel)
            .DodajKolona("imevel", resMat.GetStrRob("m-ime"), Me.lblImeVel, Konv.ObjVoInt(IIf(daliVidBojaVel, 70, 0)), True)

            Dim sirKolPakuv As Int32
            Dim NemaKolPakuv As Boolean
            ' Unlike most switched-off columns, pakuv (and kaloproc below) get width 1 rather than
            ' 0 when turned off.
            If PakuvMaska = "D" Then
                sirKolPakuv = KonfSirPakuv
                NemaKolPakuv = False
            Else
                sirKolPakuv = 1
                NemaKolPakuv = True
            End If
            Dim naslKolonaProc As String
            If TekParam.Kgr_AltKolic = "D" Then
                naslKolonaProc = resMat.GetStrRob("mt-kgr")
            Else
                naslKolonaProc = resMat.GetStrRob("mt-broevi")
            End If
            ' altkolic always has width 0 here. Only its header changes, between the mt-kgr and
            ' mt-broevi captions, depending on Kgr_AltKolic.
            .DodajKolona("altkolic", naslKolonaProc, Me.txtAltKolic, 0, True, AddressOf txtAltKolic_Izlez, AddressOf txtAltKolic_Vlez)
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), Me.txtPakuv, sirKolPakuv, NemaKolPakuv, AddressOf txtPakuv_Izlez, AddressOf txtPakuv_Vlez)

            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), Me.txtKolic, 80, False, AddressOf txtKolic_Izlez, AddressOf txtKolic_Vlez)

            ' KonvZelezo takes precedence over DevRealCena. Both visible variants are 95 wide with
            ' the same handlers and differ only in header; otherwise the column has width 0 and no
            ' handlers.
            If TekParam.KonvZelezo = "D" Then
                lstStavki.DodajKolona("cenakgr", resMat.GetStrRob("mt-cenakgr"), Me.txtCenaKgr, 95, False, AddressOf txtCenaKgr_Izlez, AddressOf txtCenaKgr_Vlez)
            Else
                If DevRealCena = "D" Then
                    lstStavki.DodajKolona("cenakgr", resMat.GetStrRob("mt-spec-cena"), Me.txtCenaKgr, 95, False, AddressOf txtCenaKgr_Izlez, AddressOf txtCenaKgr_Vlez)
                Else
                    lstStavki.DodajKolona("cenakgr", resMat.GetStrRob("mt-cenakgr"), Me.txtCenaKgr, 0, True)
                End If
            End If

            .DodajKolona("devcena", resMat.GetStrRob("mt-devcena"), Me.txtDevCena, 70, False, AddressOf txtDevCena_Izlez, AddressOf txtDevCena_Vlez)
            .DodajKolona("uces", resMat.GetStrRob("mt-rabat"), Me.txtUces, 38, False, AddressOf txtUces_Izlez, AddressOf txtUces_Vlez)

            ' CarAktSekogas "D" passes False as the fifth argument here, and it also keeps carproc
            ' editable further down when SiteKolVnes is not "D".
            Dim daliSekCarWid As Boolean = False
            If CarAktSekogas = "D" Then daliSekCarWid = True
            .DodajKolona("carproc", resMat.GetStrRob("mt-car"), Me.txtCarProc, 47, Not daliSekCarWid, AddressOf txtCarProc_Izlez, AddressOf txtCarProc_Vlez)

            Dim naslKolPrelMarza As String
            If PrelevEdm = "D" Then
                naslKolPrelMarza = "mt-prelev-edm"
            Else
                naslKolPrelMarza = "mt-prelev"
            End If


            ' PrelevKolona "N" hides the column. If PrelevmVoAkciza is "D", the fixed header
            ' "Akc/ed" replaces the resource text chosen from PrelevEdm.
            Dim sirKolPremMarza As Int32
            Dim wPrelevKolona As Boolean
            If PrelevKolona = "N" Then
                sirKolPremMarza = 0 : wPrelevKolona = True
            Else
                sirKolPremMarza = 65 : wPrelevKolona = False
            End If
            If TekParam.PrelevmVoAkciza = "D" Then
                .DodajKolona("prelev", "Akc/ed", Me.txtPrelev, sirKolPremMarza, wPrelevKolona, AddressOf txtPrelev_Izlez, AddressOf txtPrelev_Vlez)
            Else
                .DodajKolona("prelev", resMat.GetStrRob(naslKolPrelMarza), Me.txtPrelev, sirKolPremMarza, wPrelevKolona, AddressOf txtPrelev_Izlez, AddressOf txtPrelev_Vlez)
            End If

            Dim sirKolKalo As Int32
            Dim nemaKolKalo As Boolean
            If KaloDev = "D" Then
                sirKolKalo = KonfSirKalo
                nemaKolKalo = False
            Else
                sirKolKalo = 1
                nemaKolKalo = True
            End If
            .DodajKolona("kaloproc", resMat.GetStrRob("mt-kaloproc"), Me.txtKalo, sirKolKalo, nemaKolKalo, AddressOf txtKalo_Izlez, AddressOf txtKalo_Vlez)

            If MarzaRedDali = "D" Then
                .DodajKolona("procmarza", resMat.GetStrRob("md-marza-lat"), Me.txtProcMarza, 75, False, AddressOf txtProcMarza_Izlez, AddressOf txtProcMarza_Vlez)
            Else
                .DodajKolona("procmarza", "", Me.txtProcMarza, 0, True)
            End If


            .DodajKolona("prodcena", resMat.GetStrRob("mt-prodcena"), Me.txtProdCena, KonfSirinaPCena, False, AddressOf txtProdCena_Izlez, AddressOf txtProdCena_Vlez)

            ' The columns from here on have no header, width 0 and no handlers. They exist only so
            ' the grid carries these values per row alongside the visible ones.
            .DodajKolona("carbr", "", Me.txtCarBroj, 0, True)
            .DodajKolona("trpred", "", Me.txtTrPredCar, 0, True)
            .DodajKolona("trpo", "", Me.txtTrPoCar, 0, True)
            .DodajKolona("ptar", "", Me.txtSifTar, 0, True)
            .DodajKolona("posn", "", Me.txtPOsn, 0, True)
            .DodajKolona("zaliha", "", Me.txtPloviTekSost, 0, True)
            .DodajKolona("tekcena", "", Me.txtPloviTekCena, 0, True)
            .DodajKolona("kontrser", "", Me.txtPloviKontrSer, 0, True)
            ' All columns are defined between PocniCrtanje and ZavrsiCrtanje. The row callback
            ' OdiVoNovRed and the main handlers are attached before Pocni starts the grid.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleriGlavni()
            .Pocni()
            .Refresh()
        End With
        ' The editor controls become children of the same tab page as lstStavki, next to the grid
        ' that positions them.
        MojTab1.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, _
                txtSifArt, txtImeArt, Me.txtKatBr, Me.txtEdM, Me.txtSifBoja, _
                Me.lblImeBoja, txtSifVel, Me.lblImeVel, _
                Me.txtAltKolic, Me.txtPakuv, Me.txtKolic, Me.txtCenaKgr, Me.txtDevCena, Me.txtUces, _
                Me.txtCarProc, Me.txtPrelev, Me.txtKalo, Me.txtProcMarza, Me.txtProdCena, _
                Me.txtCarBroj, Me.txtTrPredCar, Me.txtTrPoCar, Me.txtSifTar, Me.txtPOsn})

        ' Extra item controls are drawn before ZavrsiNovBezGroup closes the ungrouped area opened
        ' by NovBezGroup.
        NacrtajDodStavki()
        ZavrsiNovBezGroup()

        TabZaCarNaim()
        TabZaProbna()


        ' Number formats are applied only now, because the editors were configured as grid columns
        ' first.
        PostaviNumParam()

        SrediDesnoMeni()

        txtDatDok.ForsEnabled = True

        ' SiteKolVnes "D" makes discount, customs and prelev editable. Otherwise all three are
        ' read-only, except carproc when CarAktSekogas is "D", which matches the carproc column
        ' setup above.
        If SiteKolVnes = "D" Then
            lstStavki.PoleSetReadOnly("uces", False)
            lstStavki.PoleSetReadOnly("carproc", False)
            lstStavki.PoleSetReadOnly("prelev", False)
        Else
            lstStavki.PoleSetReadOnly("uces", True)
            lstStavki.PoleSetReadOnly("carproc", True)
            If CarAktSekogas = "D" Then lstStavki.PoleSetReadOnly("carproc", False)
            lstStavki.PoleSetReadOnly("prelev", True)
        End If

        ' cmdImport is always configured but is placed on the tab only when ImportNar is "D".
        With cmdImport
            .Location = New Point(650, 2)
            .Size = New Size(120, 33)
            .Text = resTek.GetStrRob("m-importiraj")
            .TabStop = False
            .BackColor = PodgOpst.BojaPozadinaPodg
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If TekParam.ImportNar = "D" Then
                MojTab1.Controls.Add(cmdImport)
            End If
        End With

        If AutoSysCeni = "D" Then
            With cmdAnaliza
                .Location = New Point(650, 5)
                .Size = New Size(120, 35)
                .Text = resTek.GetStrRob("analiza-ceni")
                .TabStop = False
                .BackColor = Color.LightYellow
                .FlatStyle = Windows.Forms.FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                MojTab1.Controls.Add(cmdAnaliza)

            End With
        End If

        ' cmdProvCar appears only when the extra cost fields in the header were left out.
        If DevOpcTros = "N" Then
            With cmdProvCar
                .Location = New Point(650, 50)
                .Size = New Size(120, 35)
                .Text = resTek.GetStrRob("proverka") + " (F10)"
                .TabStop = False
                .BackColor = Color.LightYellow
                .FlatStyle = Windows.Forms.FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                MojTab1.Controls.Add(cmdProvCar)

            End With
        End If

        ' The side buttons are stacked in a column at x 650, each 35 high and 50 pixels apart.
        With cmdPrevz
            .Location = New Point(650, 100)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevz")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            MojTab1.Controls.Add(cmdPrevz)

        End With


        With cmdPrevzProfra
            .Location = New Point(650, 150)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("cmd-od-nar")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            MojTab1.Controls.Add(cmdPrevzProfra)

        End With

        ' This small "..." button sits at x 775, just right of cmdPrevzProfra, which spans x 650
        ' to 770 and y 150 to 185.
        If TekParam.DM5 = "D" Then
            With cmdPrikNar
                .Location = New Point(775, 165)
                .Size = New Size(25, 20)
                .Text = "..."
                .TabStop = False
                MojTab1.Controls.Add(cmdPrikNar)
            End With
        End If

        With cmdPrevzKons
            .Location = New Point(650, 200)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevz-kons")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            MojTab1.Controls.Add(cmdPrevzKons)

        End With


        EscapeZatvoriForma = False
    End Sub

    ''' <summary>
    ''' PostaviFormat is applied to the price, packing, quantity and alternate-quantity editors.
    ''' txtAltKolic is passed Nothing where the others are passed their own b* format field.
    ''' bSumaFormat is computed from NumTextBox.NajdiFormat(2, 2) rather than through an editor.
    ''' </summary>
    Private Sub PostaviNumParam()
        txtProdCena.PostaviFormat(2, 6, 100000000, bPCenaFormat)
        txtPakuv.PostaviFormat(0, 1, 99999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 99999999, bKolicFormat)
        txtAltKolic.PostaviFormat(0, 3, 9999999, Nothing)
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        bGranDanok = 12
    End Sub

    ''' <summary>
    ''' Each call appends another "Odi na stavka br." item to DesnoMeni, so it is meant to run once
    ''' per form. The menu is attached only to txtSifArt, the editor of the code column.
    ''' </summary>
    Private Sub SrediDesnoMeni()

        With DesnoMeni.MenuItems
            .Add(New MenuItem("Odi na stavka br.", New EventHandler(AddressOf OdiNaStavka)))
        End With

        txtSifArt.ContextMenu = DesnoMeni



    End Sub
    ''' <summary>
    ''' Finds the last row with a non-blank article code to build the range hint. For example, with
    ''' 20 rows and codes filled in rows 1 to 7, the prompt shows "(1 - 7)". If every code is blank,
    ''' the loop ends with i = 0 and the hint reads "(1 - 0)".
    ''' </summary>
    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer
        Dim maxRed As Integer
        maxRed = lstStavki.BrojNaRedici
        For i = maxRed To 1 Step -1
            If lstStavki.Pole("sifart", i).Trim <> "" Then
                Exit For
            End If
        Next
        maxRed = i

        Dim izbRed As Integer
        Dim vmetniRed As String = "N"
        ' vmetniRed starts as "N", so inserting a row is off unless the answer changes it. izbRed
        ' and vmetniRed are read as the user's answers only when Izbor.Opcii returns True.
        If Izbor.Opcii("prebaraj", "odi-na-stavka", izbRed, "(1 - " & maxRed.ToString & ")", "cmd-vmetni-red", vmetniRed) Then
            ' The range check uses the full row count, not the last filled row. A row past the
            ' hint is accepted; for example, row 15 is accepted when the hint is "(1 - 7)" and the
            ' grid has 20 rows.
            If izbRed >= 1 AndAlso izbRed <= lstStavki.BrojNaRedici Then
                ' The answer is compared in upper case, so "d" also inserts. The list is refreshed
                ' before the cursor moves to the code cell of that row.
                If vmetniRed.ToUpper = "D" Then
                    lstStavki.InsertRedica(izbRed)
                    lstStavki.OsveziOdLista()
                End If
                lstStavki.OdiNaRedicaKolona(izbRed, "sifart")
            Else
                Msg.Por("nerbr")
            End If
        End If
    End Sub


End Class
