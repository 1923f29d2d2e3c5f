' Builds and wires the item grid of a partial form class that inherits MaskOpst. OtvoriLista
' creates lstStavki inside a panel and registers its columns, each bound to an editor control,
' with widths taken from TekParam and form flags. It then attaches the focus and key handlers and
' calls NacrtajDodStavki, which lays out a detail group box under the grid. PrikDodPolinja copies
' the current row's zero-width columns into that box. OdiVoNovRed is the grid's callback for
' leaving a row: it stores the free text and weight into the row, then blocks the move when the
' price or quantity checks fail.
Imports Izvestai, Utils, System.Drawing, System.Windows.Forms

Partial Public Class MaskDevFra
    Inherits MaskOpst

#Region "Interface kon korisnikot"

    ''' <summary>
    ''' Must run before NacrtajDodStavki and DodajHandleriGlavni, because both use lstStavki and the
    ''' editors this method sets up. It sets every editor font first, so each column's control has
    ''' its final font before the column is registered.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Const febr As Integer = 12
        Dim TekFont As Font
        Dim NumFont As Font
        Dim ListaFont As Font = New Font(TekProm.fontTek, febr)

        TekFont = New Font(TekProm.fontTek, febr)
        NumFont = New Font(TekProm.fontTekNum, febr)
        txtSifArt.VoForma = Me
        txtSifArt.Font = NumFont

        txtImeArt.Font = TekFont
        txtEdM.Font = TekFont
        txtKolic.Font = NumFont
        txtDevCena.Font = NumFont
        txtUces.Font = NumFont
        txtRabat2.Font = NumFont
        txtPakuv.Font = NumFont
        txtPCena.Font = NumFont
        txtPaletiSta.Font = NumFont

        txtAltKolic.Font = NumFont


        txtDobav.Font = NumFont
        txtImeDobav.Font = TekFont

        txtSifBoja.Font = NumFont
        lblImeBoja.Font = TekFont
        txtSifVel.Font = NumFont
        lblImeVel.Font = NumFont

        txtVoIzjava.Font = TekFont
        txtEdmSto.Font = TekFont

        ' When P_KirLatImeArt is "L", the article-name editor switches to the numeric font family
        ' but keeps its size of 12.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        ' The list width grows with the optional column groups. Base 960, plus 215 when
        ' DaliPelveLin is "D", plus 100 when DaliVoIzjava is "D"; with both set the width is 1275.
        Dim SirListaImeArt As Integer = 960
        If TekParam.DaliPelveLin = "D" Then
            SirListaImeArt = SirListaImeArt + 215
        End If
        If DaliVoIzjava.Trim = "D" Then
            SirListaImeArt = SirListaImeArt + 100
        End If
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 17, 5, SirListaImeArt, 190, Nothing, True, ListaFont, TekFont)

        lstStavki.MozeBrisenjeRed = True
        'sekoja kolona ima svoe ime sto vo tekstualen oblik ja sodrzi sodrzinata
        'dodade kolona, startpozicija i sirina (ne go vbroi space 2px sto vo nego e vkluchen)

        With lstStavki
            ' Columns are added between PocniCrtanje and ZavrsiCrtanje. Their order here is the
            ' order in which they are registered in the grid.
            .PocniCrtanje()
            .SpecFontKoloni = True
            Dim sirs As Integer
            ' SifAvtoDel "D" takes priority over ArtSir. Otherwise ArtSir 12 gives 120, ArtSir 8
            ' gives 90 and ArtSir 7 or less gives 70.
            If TekParam.SifAvtoDel = "D" Then '123-123-12-3123
                sirs = 160
            ElseIf TekParam.ArtSir > 10 Then
                sirs = 120
            ElseIf TekParam.ArtSir > 7 Then
                sirs = 90
            Else
                sirs = 70
            End If
            ' The article-code column is the first of the three columns that get an exit callback.
            ' The others are pakuv and kolic.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, sirs, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 350, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)

            Dim VKolic As Boolean = False
            If TekParam.DaliPelveLin = "D" Then
                VKolic = True
            End If
            ' IIf returns Object, so the width goes through Konv.ObjVoInt. When DaliPelveLin is not
            ' "D", colour and size get width 0 and the flag True, like the other hidden columns.
            .DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(VKolic, 55, 0)), Not VKolic, Nothing)
            .DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(VKolic, 75, 0)), True, Nothing)
            .DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(VKolic, 55, 0)), Not VKolic, Nothing)
            .DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(VKolic, 75, 0)), True, Nothing)

            ' altkolic always has width 0 and the flag True. txtAltKolic still gets formatting and
            ' handlers elsewhere in this class.
            .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True, Nothing)

            Dim TekSir As Integer
            Dim TekMoze As Boolean

            ' The pallet column is shown at KonfSirPakuv + 20 only when bDaliPaleti is "D";
            ' otherwise it has width 0 and the flag True, like the other hidden columns.
            If bDaliPaleti = "D" Then
                TekSir = KonfSirPakuv + 20
                TekMoze = False
            Else
                TekSir = 0
                TekMoze = True
            End If
            .DodajKolona("paleti", resMat.GetStrRob("mt-paleti"), txtPaletiSta, TekSir, TekMoze, Nothing)


            ' When PakuvMaska is not "D", the packaging column gets width 1 rather than 0, with
            ' the flag True. It is the only column registered with both an exit and an enter
            ' callback.
            If PakuvMaska = "D" Then
                TekSir = KonfSirPakuv
                TekMoze = False
            Else
                TekSir = 1
                TekMoze = True
            End If
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, TekSir, TekMoze, AddressOf txtPakuv_Izlez, AddressOf txtPakuv_Vlez)

            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, False, AddressOf txtKolic_Izlez)
            .DodajKolona("devcena", resMat.GetStrRob("mt-devcena"), txtDevCena, 80, False, Nothing)
            .DodajKolona("uces", resMat.GetStrRob("mt-rabat"), txtUces, 50, False, Nothing)
            .DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena, 80, True, Nothing)
            ' Zero-width columns from here on keep per-row data that is not typed into the grid.
            ' PrikDodPolinja reads ptar, posn, zaliha, tekcena and imemat back out. OdiVoNovRed
            ' writes imemat and tezina.
            .DodajKolona("ucesdod", resMat.GetStrRob("mt-rabat") & " 2", txtRabat2, 0, True, Nothing)
            .DodajKolona("dobav", resMat.GetStrRob("mt-dobav"), txtDobav, 0, True, Nothing)
            .DodajKolona("dobavime", resMat.GetStrRob("mt-dobav"), txtImeDobav, 0, True, Nothing)
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
            .DodajKolona("imemat", "", txtPloviImeMat, 0, True, Nothing)
            .DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)
            .DodajKolona("tezina", "", txtPloviTez, 0, True, Nothing)

            ' The "dalivoizjava" and "edmsto" columns share one rule. Each is 35 wide with the
            ' flag False when DaliVoIzjava trims to "D", and 0 wide with the flag True otherwise.
            ' The values are reset at the second block before they are reused.
            Dim TekShir As Integer = 0
            Dim NePrikazMasta As Boolean = True
            If DaliVoIzjava.Trim() = "D" Then
                TekShir = 35
                NePrikazMasta = False
            End If
            .DodajKolona("dalivoizjava", "IZ", txtVoIzjava, TekShir, NePrikazMasta, Nothing)

            NePrikazMasta = True
            TekShir = 0
            If DaliVoIzjava.Trim() = "D" Then
                NePrikazMasta = False
                TekShir = 35
            End If
            .DodajKolona("edmsto", "BN ", txtEdmSto, TekShir, NePrikazMasta, Nothing)

            .DodajKolona("smatusl", "", txtPloviUsl, 0, True, Nothing)

            ' One row is added before drawing finishes. StavkiOdPocetok repeats the same sequence
            ' after clearing the list.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is the callback registered for moving to a new row. Its Boolean result
            ' decides whether the move goes ahead.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached once, here, after all columns exist. AddHandler does not check
            ' for duplicates, so a second call would make each handler run twice.
            DodajHandleriGlavni()

            .Pocni()
        End With

        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdM, txtSifBoja, lblImeBoja, txtSifVel, lblImeVel, txtAltKolic, txtPaletiSta, txtPakuv, txtKolic, txtDevCena, txtUces, txtPCena, txtRabat2, txtSifTar, txtPOsn, txtDobav, txtImeDobav, txtVoIzjava, txtEdmSto, txtPloviUsl})

        ' Called after lstStavki is placed, because NacrtajDodStavki positions the group box from
        ' lstStavki.Top.
        NacrtajDodStavki(VoPanel)

    End Sub

    ''' <summary>
    ''' Resets the grid to a single row using the same PocniCrtanje/ZavrsiCrtanje bracket as
    ''' OtvoriLista. It then calls NazadStavki.
    ''' </summary>
    Public Sub StavkiOdPocetok()
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        NazadStavki()
    End Sub

    ''' <summary>
    ''' All six header controls receive the same Font object that txtSifOE already uses, so they
    ''' always match that field's font.
    ''' </summary>
    Private Sub PostaviLatFontovi()
        Dim NumFont As Font = txtSifOE.Font
        txtSwift.Font = NumFont
        txtVozilo.Font = NumFont
        txtECD.Font = NumFont
        txtIspratnica.Font = NumFont
        txtOpis.Font = NumFont
        lblImeKup.Font = NumFont
    End Sub

    Private Sub PostaviNumParam()
        Dim mmx As New NumTextBox
        mmx.PostaviFormat(2, 5, 100000, bPCenaFormat)

        ' Pallets and packaging use the same limits and the shared bPakuvFormat. Quantity takes
        ' its second argument from TekParam.KDec. altKolic is set without a format variable.
        txtPakuv.PostaviFormat(0, 1, 99999999, bPakuvFormat)
        txtPaletiSta.PostaviFormat(0, 1, 99999999, bPakuvFormat)

        txtAltKolic.PostaviFormat(0, 3, 9999999)

        txtKolic.PostaviFormat(0, TekParam.KDec, 99999999, bKolicFormat)
        ' bSumaFormat comes straight from NumTextBox.NajdiFormat rather than from a configured
        ' text box.
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)

        bGranDanok = 12
    End Sub

    ''' <summary>
    ''' Fixed pixel layout inside a 600x65 group box placed 205 px below the top of the grid. The
    ''' first row of labels sits at y about 12–13 and the second at y about 38–41. Each caption is
    ''' followed by a bordered value label.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim TekFont As Font = New Font(TekProm.fontTek, 10)
        Dim TekFont9 As Font = New Font(TekProm.fontTekNum, 9)

        grboxDodStavki.Location = New Point(17, lstStavki.Top + 205)
        grboxDodStavki.Size = New Size(600, 65)

        lblSifTar.Text = resTek.GetStrRob("tarifa")
        lblSifTar.Location = New Point(6, 13)
        lblSifTar.AutoSize = True
        lblSifTar.Font = TekFont9


        txtDSifTar.Location = New System.Drawing.Point(54, 12)
        txtDSifTar.Size = New System.Drawing.Size(30, 18)

        lblDDvProc.Text = resTek.GetStrRob("m-ProcOsn")
        lblDDvProc.Location = New Point(160, 13)
        lblDDvProc.Size = New Size(55, 18)
        lblDDvProc.Font = TekFont9

        lblDPOsn.Location = New Point(220, 13)
        lblDPOsn.Size = New Size(30, 17)
        lblDPOsn.BorderStyle = BorderStyle.FixedSingle
        lblDPOsn.Font = TekFont9


        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New Point(297, 13)
        lblpTekSost.AutoSize = True
        lblpTekSost.Font = TekFont9

        lblTekSost.Location = New Point(350, 12)
        lblTekSost.Size = New Size(80, 17)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.Font = TekFont9
        lblTekSost.BackColor = Color.GreenYellow

        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        lblpTekCena.Location = New Point(455, 13)
        lblpTekCena.AutoSize = True
        lblpTekCena.Font = TekFont9

        lblTekCena.Location = New Point(504, 12)
        lblTekCena.Size = New System.Drawing.Size(70, 18)
        lblTekCena.BorderStyle = BorderStyle.FixedSingle
        lblTekCena.Font = TekFont9


        ' lblTenderska gets no text here, only position and font.
        lblTenderska.Location = New Point(4, 38)
        lblTenderska.Font = TekFont9
        lblTenderska.AutoSize = True

        lblpDevVr.Text = resMat.GetStrRob("md-deviz-vr")
        lblpDevVr.Location = New Point(278, 41)
        lblpDevVr.AutoSize = True
        lblpDevVr.Font = TekFont9


        lblDevVr.Location = New Point(350, 38)
        lblDevVr.Size = New Size(90, 18)
        lblDevVr.BorderStyle = BorderStyle.FixedSingle
        lblDevVr.Font = TekFont9
        lblDevVr.BackColor = Color.Yellow

        lblpDenarVr.Text = resMat.GetStrRob("md-denar-vr")
        lblpDenarVr.Location = New Point(455, 39)
        lblpDenarVr.AutoSize = True
        lblpDenarVr.Font = TekFont9

        lblDenarVr.Location = New Point(504, 38)
        lblDenarVr.Size = New Size(90, 18)
        lblDenarVr.BorderStyle = BorderStyle.FixedSingle
        lblDenarVr.Font = TekFont9


        ' The weight labels are created only when PrikTezStavka is "D". They are added to the
        ' group box before the fixed set below.
        If PrikTezStavka = "D" Then

            lblpTezEd.Text = resMat.GetStrRob("tez-ed")
            lblpTezEd.Location = New Point(4, 39)
            lblpTezEd.Font = TekFont9
            lblpTezEd.AutoSize = True

            lblTezEd.Location = New Point(54, 38)
            lblTezEd.Size = New Size(60, 17)
            lblTezEd.BorderStyle = BorderStyle.FixedSingle
            lblTezEd.BackColor = Color.LightPink

            lblpTezVkupno.Text = resMat.GetStrRob("vk-tez")
            lblpTezVkupno.Location = New Point(117, 38)
            lblpTezVkupno.Font = TekFont9
            lblpTezVkupno.AutoSize = True

            lblTezVkupno.Location = New Point(187, 39)

            lblTezVkupno.Size = New Size(87, 17)
            lblTezVkupno.BorderStyle = BorderStyle.FixedSingle
            lblTezVkupno.BackColor = Color.LightPink

            grboxDodStavki.Controls.AddRange(New Control() {lblpTezEd, lblTezEd, lblpTezVkupno, lblTezVkupno})
        End If

        ' These controls are added in every case, whatever PrikTezStavka holds.
        grboxDodStavki.Controls.AddRange(New Control() {lblSifTar, txtDSifTar, lblDDvProc, lblDPOsn, _
                                                     lblpDevVr, lblDevVr, lblTenderska, _
                                                     lblpDenarVr, lblDenarVr, lblpTekSost, lblTekSost, lblpTekCena, lblTekCena})

        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})
    End Sub

    ''' <summary>
    ''' Reads the hidden columns of the row lstStavki is on into the detail box. imemat goes into
    ''' SlobTekstUsl, which OdiVoNovRed writes back into the row it leaves, so the free text travels
    ''' with each row.
    ''' </summary>
    Private Sub PrikDodPolinja()
        With lstStavki
            txtDSifTar.Text = .Pole("ptar")
            lblDPOsn.Text = .Pole("posn")
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")
            SlobTekstUsl.Text = lstStavki.Pole("imemat")
        End With
    End Sub

    ''' <summary>
    ''' Header fields get Pole_Enter, which returns focus handling to the header. Item editors get
    ''' Pole_Enter1 plus Pole_KeyDown. txtVoIzjava and txtEdmSto get only KeyDown, with no Enter
    ''' handler.
    ''' </summary>
    Private Sub DodajHandleriGlavni()

        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtBrDevF.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtStorno.Enter, AddressOf Pole_Enter
        AddHandler txtECD.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtVozilo.Enter, AddressOf Pole_Enter
        AddHandler txtIspratnica.Enter, AddressOf Pole_Enter
        AddHandler txtSwift.Enter, AddressOf Pole_Enter
        AddHandler txtKojaSmetka.Enter, AddressOf Pole_Enter
        AddHandler txtKoleti.Enter, AddressOf Pole_Enter
        AddHandler txtPaleti.Enter, AddressOf Pole_Enter
        AddHandler txtBruto.Enter, AddressOf Pole_Enter
        AddHandler txtNeto.Enter, AddressOf Pole_Enter

        AddHandler txtSifKup.Enter, AddressOf Pole_Enter
        AddHandler txtGenUces.Enter, AddressOf Pole_Enter

        AddHandler txtSifVal.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtParitet.Enter, AddressOf Pole_Enter
        AddHandler txtSifraPat.Enter, AddressOf Pole_Enter
        AddHandler txtIznPrevoz.Enter, AddressOf Pole_Enter
        AddHandler lstObj.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDevCena.Enter, AddressOf Pole_Enter1
        AddHandler txtUces.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat2.Enter, AddressOf Pole_Enter1
        AddHandler txtPaletiSta.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtDSifTar.Enter, AddressOf Pole_Enter1
        AddHandler txtPCena.Enter, AddressOf Pole_Enter1
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDobav.Enter, AddressOf Pole_Enter1
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDevCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtUces.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtRabat2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPaletiSta.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAltKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDobav.KeyDown, AddressOf Pole_KeyDown

        AddHandler txtSifBoja.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifVel.KeyDown, AddressOf Pole_KeyDown

        AddHandler txtVoIzjava.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtEdmSto.KeyDown, AddressOf Pole_KeyDown
    End Sub

#End Region

    ''' <summary>
    ''' Both switches return False unconditionally on this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while the item grid is not active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function


    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ProbajNazadStavki()
    End Sub

    ''' <summary>
    ''' Does nothing unless bGledajStavki is set. NapredStavki runs only when the grid is not
    ''' already active, so moving focus between item editors does not call it again.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not bGledajStavki Then Exit Sub

        If Not bGridAktiven Then
            NapredStavki()
        End If

    End Sub

    ''' <summary>
    ''' OdRed is the row being left. Free text and weight are stored into it before any check runs,
    ''' so they are kept even when the move is refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        lstStavki.Stavi("imemat", OdRed, SlobTekstUsl.Text)
        ' The weight is rounded to three decimals before it becomes text; for example, 2.34567
        ' becomes "2.346". ToString follows the current culture's decimal separator.
        lstStavki.Stavi("tezina", OdRed, Math.Round(bTekTezina, 3).ToString)

        With lstStavki

            Dim TxtSifartPom As String
            TxtSifartPom = txtSifArt.Text.Trim()

            Dim TxtDevCPom As Decimal

            ' The price check runs only for MozeC0Izlez "N" or "Z" and only when an article code
            ' is entered. A negative price is always refused. A zero price is refused outright
            ' under "Z". Under "N", Norrelor asks the user, with Ne as the default, and the move
            ' is refused if the answer is not yes.
            If MozeC0Izlez = "N" OrElse MozeC0Izlez = "Z" Then
                TxtDevCPom = Konv.TxtVoDec(txtDevCena.Text)
                If TxtDevCPom <= 0 AndAlso txtSifArt.Text.Trim() <> "" Then
                    If TxtDevCPom < 0 OrElse MozeC0Izlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        Return False
                    End If
                    If Not Msg.Norrelor("nema-cena", DaNe.Ne, True) Then Return False
                End If
            End If
            ' The quantity check runs in every mode. For example, a row with an article code and a
            ' quantity of 0 shows "nema-kolic" and stays put. A row with an empty code passes both
            ' checks.
            Dim TxtKolPom As Decimal = Konv.TxtVoDec(txtKolic.Text)

            If TxtKolPom <= 0 AndAlso TxtSifartPom <> "" Then
                Msg.Kazi("nema-kolic")
                Return False
            End If
        End With
        Return True
    End Function

End Class
