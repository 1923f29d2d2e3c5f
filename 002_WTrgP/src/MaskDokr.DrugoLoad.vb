' Sets up the document-entry form at load and on each reset, and decides which partner, recipient,
' client and terms fields are shown. DrugoLoad creates the item helper, wires handlers, picks the
' starting unit and focus by mask type, sets fonts and builds a right-click menu whose items open
' partner reports for the trimmed code in txtSifra_kup. OdPocetok clears document state and, for
' retail masks, calls the unit, document-type and number handlers in order, so each one sees the
' data the previous one loaded. The visibility helpers read flags from MojDokr, so they expect its
' document data to be filled.
Imports WTrgP.ModPrv
Imports WTrgP.ModSem
Partial Public Class MaskDokr

    Inherits MaskOpst

    ''' <summary>
    ''' "K" shows the customer and object fields, plus the location field only when SladDali is "D",
    ''' and hides the recipient fields. Any other value shows the recipient fields, hides object and
    ''' location, and shows the customer fields only when both KomintIPrima and Kom_i_Prim_Tipd are
    ''' "D".
    ''' </summary>
    Private Sub KomintIliPrima(ByVal KomPrima As String)
        If KomPrima = "K" Then
            txtSifra_prim.Visible = False
            lblSifra_prim.Visible = False
            lblImePrima.Visible = False

            txtSifra_kup.Visible = True
            lblSifra_kup.Visible = True
            lblImeKup.Visible = True

            lstObj.Visible = True
            lblSifra_Obj.Visible = True
            If TekParam.SladDali = "D" Then
                txtMest.Visible = True
                lblSifra_Mest.Visible = True
            Else
                txtMest.Visible = False
                lblSifra_Mest.Visible = False
            End If
        Else
            If (KomintIPrima = "D") AndAlso (MojDokr.Kom_i_Prim_Tipd = "D") Then
                txtSifra_kup.Visible = True
                lblSifra_kup.Visible = True
                lblImeKup.Visible = True
            Else
                txtSifra_kup.Visible = False
                lblSifra_kup.Visible = False
                lblImeKup.Visible = False
            End If
            lstObj.Visible = False
            lblSifra_Obj.Visible = False

            txtMest.Visible = False
            lblSifra_Mest.Visible = False

            txtSifra_prim.Visible = True
            lblSifra_prim.Visible = True
            lblImePrima.Visible = True
        End If
        ' The description checkbox appears only for a negative document sign. When OdbOpis is not
        ' "D", these two controls keep whatever visibility they already had.
        If OdbOpis = "D" Then
            If MojDokr.Znak < 0 Then
                lblOdbOpis.Visible = True
                chkOdbOpis.Visible = True
            Else
                lblOdbOpis.Visible = False
                chkOdbOpis.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The unit code must exactly match one comma-separated entry. For example, with the setting
    ''' "01,05", unit "05" and VlIzl "I", the client fields are shown. With the setting "01, 05",
    ''' the entry is " 05" because nothing is trimmed, so unit "05" finds no match.
    ''' </summary>
    Private Sub VidliviKlient()
        If VnesKlientVoDokOdOE = "" OrElse txtSifra_oe.Text = "" OrElse _
                        txtSifra_dok.Text = "" Then
            OznVidlivKlient(False)
            Return
        End If
        Dim pom() As String
        pom = VnesKlientVoDokOdOE.Split(","c)
        If Array.IndexOf(pom, txtSifra_oe.Text) >= 0 AndAlso MojDokr.VlIzl = "I" Then
            OznVidlivKlient(True)
        Else
            OznVidlivKlient(False)
        End If
    End Sub

    ''' <summary>
    ''' Client and points fields follow the flag. The delivery note field swaps with them, and the
    ''' balance field follows them, except on a standard mask that shows the balance immediately (D,
    ''' G, K or O), where both are left unchanged.
    ''' </summary>
    Private Sub OznVidlivKlient(ByVal DaliVidliv As Boolean)
        lblSifKlient.Visible = DaliVidliv
        txtSifKlient.Visible = DaliVidliv
        lblImeKlient.Visible = DaliVidliv
        lblVnesPoeni.Visible = DaliVidliv
        txtVnesPoeni.Visible = DaliVidliv
        If bTipMaska = TipoviMaskaDokr.Standarden AndAlso _
            (bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" OrElse _
            bPrikSaldoVednas = "K" OrElse bPrikSaldoVednas = "O") Then

        Else
            lblIspratnica.Visible = Not (DaliVidliv)
            txtIspratnica.Visible = Not (DaliVidliv)

            lblSaldo.Visible = DaliVidliv
            lbltxtSaldo.Visible = DaliVidliv
        End If

        If PrikGarVednas = "D" Then
            lblGaranc.Visible = Not (DaliVidliv)
            lbltxtGaranc.Visible = Not (DaliVidliv)
        Else
            If IsklNivoDokr <> "D" Then
                lblNivo.Visible = Not (DaliVidliv)
                txtNivo.Visible = Not (DaliVidliv)
                lblImeNivo.Visible = Not (DaliVidliv)
                ' This runs after the level fields are set above, so it can hide them again when
                ' general terms apply. Calling it earlier would let the lines above override it.
                PostaviAktPoleOpstiUslovi()
            End If
        End If

    End Sub


    Protected Overrides Sub DrugoLoad()

        ' Created first because OdPocetok and other members call MatStavki's methods.
        MatStavki = New MaskDokrStavki(Me)

        DodajHandleri()

        ForsirajMinLocation()

        ' Masks with a fixed unit fill unit and document type together and start focus at the
        ' document type. Other masks preselect the default unit only when DefOeMat is above zero.
        If bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri OrElse _
            bTipMaska = TipoviMaskaDokr.VlzFri OrElse bTipMaska = TipoviMaskaDokr.Prodavnica Then
            PopolniOeDok()
            ActiveControl = txtSifra_dok
        Else
            If TekParam.DefOeMat > 0 Then
                PopolniOeDef(TekParam.DefOeMat)
                ActiveControl = txtSifra_oe
            Else
                ActiveControl = txtSifra_oe
            End If
        End If

        ' Croatia ("HR") allows 50 characters for the identification number; every other country
        ' allows 25.
        If TekParam.Drzava = "HR" Then
            txtIdentif_br.MaxLength = 50
        Else
            txtIdentif_br.MaxLength = 25
        End If

        SlobTekst.Font = New Font(TekProm.fontTek, 10)
        ' "M" gives SlobTekstG the Latin font; every other value uses the current font.
        If SlobTGMaskDokr = "M" Then
            SlobTekstG.Font = New Font(TekProm.fontTekLat, 10)
        Else
            SlobTekstG.Font = New Font(TekProm.fontTek, 10)
        End If
        SlobTekstUsl.Font = New Font(TekProm.fontTek, 10)

        SrediDesnoMeniKomint()


    End Sub

    Private Sub PostaviAktPoleOpstiUslovi()
        AktPoleOpstiUslovi(TrebaOpstiUslovi)
    End Sub

    ''' <summary>
    ''' True only when OsnUslProd is "D" and either Sifra_Za is "1" or FixOrgPrima is non-empty.
    ''' </summary>
    Private Function TrebaOpstiUslovi() As Boolean
        With MojDokr
            If .OsnUslProd = "D" Then
                If .Sifra_Za = "1" OrElse .FixOrgPrima <> "" Then Return True
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' The level fields and the general-terms list are mutually exclusive: one group is shown, the
    ''' other hidden.
    ''' </summary>
    Private Sub AktPoleOpstiUslovi(ByVal wAktPole As Boolean)
        lblNivo.Visible = Not (wAktPole)
        txtNivo.Visible = Not (wAktPole)
        lblImeNivo.Visible = Not (wAktPole)
        lblOsnUslProd.Visible = (wAktPole)
        lstOsnUslProd.Visible = (wAktPole)
    End Sub


    ''' <summary>
    ''' Items are appended to whatever the menu already holds, so this relies on running once per
    ''' form, as it does from DrugoLoad.
    ''' </summary>
    Private Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-ios") + " " + resTek.GetStrRob("m-kupuvac"), _
                New EventHandler(AddressOf IOSKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-ios") + " " + resTek.GetStrRob("m-dobavuvac"), _
                New EventHandler(AddressOf IOSDob)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") + " " + resTek.GetStrRob("m-kupuvac"), _
                New EventHandler(AddressOf KartKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") + " " + resTek.GetStrRob("m-dobavuvac"), _
                New EventHandler(AddressOf KartDob)))
            .Add(New MenuItem(resTek.GetStrRob("p-saldo") + " " + resTek.GetStrRob("m-kupuvac"), _
                New EventHandler(AddressOf SaldoKup)))

        End With
        ' One menu serves three text boxes. Each handler reads txtSifra_kup, whichever box was
        ' right-clicked.
        txtSifra_kup.ContextMenu = MeniKomint
        txtIdentif_br.ContextMenu = MeniKomint
        txtIspratnica.ContextMenu = MeniKomint

    End Sub

    ''' <summary>
    ''' The statement (IOS) and card variants differ only in the fifth argument (Da versus Ne). The
    ''' customer and supplier variants differ only in the KupuvacDobavuvac value.
    ''' </summary>
    Private Sub IOSKup(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Komint As String = txtSifra_kup.Text.Trim
        IzvFin.KartIOS("G", Komint, "", "", DaNe.Da, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", _
            Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub IOSDob(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Komint As String = txtSifra_kup.Text.Trim
        IzvFin.KartIOS("G", Komint, "", "", DaNe.Da, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", _
            Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub KartKup(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Komint As String = txtSifra_kup.Text.Trim
        IzvFin.KartIOS("G", Komint, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", _
            Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub KartDob(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Komint As String = txtSifra_kup.Text.Trim
        IzvFin.KartIOS("G", Komint, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", _
            Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    ''' <summary>
    ''' The two debt variables start at zero and are passed to UnvFin.SaldoKup; this handler does
    ''' not read them afterwards.
    ''' </summary>
    Public Sub SaldoKup(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Komint As String = txtSifra_kup.Text.Trim
        Dim Kupuvac As Boolean = True
        Dim DolgKup As Decimal = 0
        Dim DolgDob As Decimal = 0
        UnvFin.SaldoKup(Komint, Kupuvac, DolgKup, DolgDob)
    End Sub

    ''' <summary>
    ''' The document data is reset before the item, packaging and allocation lists, and
    ''' CistoMojDokrDodeli runs last, after both.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        VoModZaListanje = False
        FaktSamoPoNar = bDefSamoPoNar
        SegaEMarzaSite = False
        bDozvoliFunk = False
        SepakPecatiDivo = False
        MojDokr.Odnovo()

        MatStavki.StavkiOdPocetok()
        MatStavki.AmbOdPocetok()
        MatStavki.DokrRasprOdPocetok()
        MatStavki.MapArtNapolni(False, Nothing, 1, "", "")
        CistoMojDokrDodeli("D")

        SegaKomintKDrugo1 = ""
        SegaKomintAneks1 = ""
        SegaKomintUcesKol = 0
        TekProm.KoiOeZalF12 = ""
        ' Retail replays manual entry by calling the Validated handlers directly with Nothing. The
        ' number is cleared and its Enter handler runs before Validated, so the number is prepared
        ' before it is checked.
        If bTipMaska = TipoviMaskaDokr.NaMalo Then
            txtSifra_oe.Text = bPmalOe.Trim
            txtSifra_oe_Validated(Nothing, Nothing)

            txtSifra_dok.Text = bPmalDok.Trim
            txtSifra_dok_Validated(Nothing, Nothing)

            txtBroj_dok.Text = ""
            txtBroj_dok_Enter(Nothing, Nothing)
            txtBroj_dok_Validated(Nothing, Nothing)


            txtSifra_kup.Text = bPmalKomint.Trim
            ' A fixed price is preset only when CeniFixKolku is above zero and the document's
            ' Sifra_Za is "1" or "3".
            If TekParam.CeniFixKolku > 0 Then
                If (MojDokr.Sifra_Za = "1") OrElse (MojDokr.Sifra_Za = "3") Then
                    PostaviVoMatstavki(bPmalFixc, True)
                End If
            End If

            ActiveControl = txtSifra_kup
        ElseIf bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri OrElse _
            bTipMaska = TipoviMaskaDokr.VlzFri OrElse bTipMaska = TipoviMaskaDokr.Prodavnica Then
            PopolniOeDok()
            txtBroj_dok.Text = ""
            ActiveControl = txtSifra_dok
        Else
            If txtSifra_oe.Visible And txtSifra_oe.Enabled Then ActiveControl = txtSifra_oe
        End If

        ProcitavFiksniSega = False
        TekOpcijaFixCena = -100
        ' This runs after the mask-type branch, so a unit restriction replaces any unit filled
        ' above. Without a restriction, the default unit is applied when DefOeMat is above zero.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtSifra_oe.Text = Zemi.OgraniciSamoNaOrgedVns.Trim()
            txtSifra_oe_Validated(Nothing, Nothing)
        Else
            If TekParam.DefOeMat > 0 Then
                PopolniOeDef(TekParam.DefOeMat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reassigning from an object resets the dependent data, records the current unit in
    ''' KoiOeZalF12 and drops the cached acArtKolic.
    ''' </summary>
    Private Sub MojDokr_DodeliOdObj() Handles MojDokr.DodeliOdObj
        CistoMojDokrDodeli("D")
        TekProm.KoiOeZalF12 = txtSifra_oe.Text
        acArtKolic = Nothing
    End Sub

End Class
