' Manages parts of a document-entry form: three free-text boxes that switch between an enlarged
' and a compact layout, quantity-to-package conversion, tender prices and a customer's object
' list. It also fills the document's lines from another order or from a work-order stored
' procedure. Each fill routine checks the document state in MojDevFra.SostObj, asks the user for
' the source key through Izbor.Opcii and loads data into MojDevFra. It then calls StavkiOdPocetok
' and MojDevFra_DodeliOdObj, in that order, to redraw the screen. Form-level state is shared
' between the routines, such as bTekFaktor, SegaCeniKomintTend and the three Rasiren flags.
Imports WTrgP.ModPrv
Partial Public Class MaskDevFra
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "
#End Region

#Region " Obrabotka na slobodni tekstovi "

    ''' <summary>
    ''' Rasiren True moves SlobTekst to the large area at (16,100), 745x205, and brings it to the
    ''' front; False puts it back at the 170x70 corner and sends it behind the other controls.
    ''' SlobTekstRasiren records which layout is showing.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(745, 205)
            SlobTekst.BringToFront()
            ' Setting the selection length to zero clears any highlight, so the enlarged text does
            ' not appear selected.
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New Point(630, 110)
            SlobTekst.Size = New Size(170, 70)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub
    ''' <summary>
    ''' Same switch as SlobTekstLok but for SlobTekstG. The enlarged layout is identical; the
    ''' compact box sits at y=30 instead of y=110.
    ''' </summary>
    Private Sub SlobTekstLokG(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstG.Location = New Point(16, 100)
            SlobTekstG.Size = New Size(745, 205)
            SlobTekstG.BringToFront()
            SlobTekstG.SelectionLength = 0
            SlobTekstRasirenG = True
        Else
            SlobTekstG.Location = New Point(630, 30)
            SlobTekstG.Size = New Size(170, 70)
            SlobTekstG.SendToBack()
            SlobTekstRasirenG = False
        End If
    End Sub
    ''' <summary>
    ''' Variant for SlobTekstUsl. Both layouts use their own geometry: enlarged at (16,435),
    ''' 265x150, and compact at (540,535), 310x55.
    ''' </summary>
    Private Sub SlobTekstLokUsl(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstUsl.Location = New Point(16, 435)
            SlobTekstUsl.Size = New Size(265, 150)
            SlobTekstUsl.BringToFront()
            SlobTekstUsl.SelectionLength = 0
            SlobTekstRasirenUsl = True
        Else
            SlobTekstUsl.Location = New Point(540, 535)
            SlobTekstUsl.Size = New Size(310, 55)
            SlobTekstUsl.SendToBack()
            SlobTekstRasirenUsl = False
        End If
    End Sub
    ''' <summary>
    ''' Has an event-handler signature but no Handles clause, so it runs only where it is attached
    ''' with AddHandler or called directly. Each of the three handlers moves focus to its own text
    ''' box.
    ''' </summary>
    Private Sub OdiVoSlobTekst(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekst
    End Sub
    Private Sub OdiVoSlobTekstG(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekstG
    End Sub
    Private Sub OdiVoSlobTekstUsl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekstUsl
    End Sub
#End Region

    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlClient.SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, ByVal bPredlKojaCena As String)
        'cita ili od zahtevite za stavka ili od dokstavki
        If bPredlKojaCena = "1" Then
            Cena = ObjVoDec(selCmd.Parameters("@dogcena").Value)
        ElseIf bPredlKojaCena = "2" Then
            Cena = ObjVoDec(selCmd.Parameters("@malcena").Value)
        ElseIf bPredlKojaCena = "3" Then
            Cena = ObjVoDec(selCmd.Parameters("@gotcena").Value)
        End If
    End Sub

    ''' <summary>
    ''' Runs when leaving the quantity field. Every path returns True, so it never keeps focus in
    ''' the field. With no article code nothing happens; otherwise the package count is recomputed
    ''' before the stock and control-number checks.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim OpreatSifArt As String = txtSifArt.Text.Trim
        If OpreatSifArt = "" Then
            Return True
        End If

        PresmPakuv()

        ' The negative-stock check runs only when the ZabrMinusFors parameter is "D".
        If TekParam.ZabrMinusFors = "D" Then
            ProvNegZal(OpreatSifArt, False)
        End If

        Dim wRezKontrSer As BazaDokr.KakviKontrolniBroevi = UnvRokKontr.TrebaKontrSer(OpreatSifArt, bTekRokKontrDali, MojDevFra.DaliRokKontr)
        ' Only the KontrolniBroevi result leads to resolving a control number; all other results
        ' fall through to the same True.
        If wRezKontrSer = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then 'mora da ima kontrolni broevi
            UnvRokKontr.ResiKontrolenBroj(OpreatSifArt, MojDevFra.Sifra_oe, "I", txtPloviKontrSer.Text, 1, MojDevFra.SostObj)
            Return True

        End If
        Return True
    End Function

    ''' <summary>
    ''' Package count = quantity / bTekFaktor, formatted with bPakuvFormat. For example, quantity 24
    ''' with factor 6 gives 4. The factor guard also prevents a division by zero.
    ''' </summary>
    Private Sub PresmPakuv()
        'na vlez na kolicina trigeruvaj presmetka na ipakuvajkata
        If PakuvMaska <> "D" OrElse bTekFaktor <= 0 Then Exit Sub
        Dim wKolic As Decimal = TxtVoDec(txtKolic.Text)
        txtPakuv.Text = (wKolic / bTekFaktor).ToString(bPakuvFormat)
    End Sub
    ''' <summary>
    ''' On entering the package field, a fractional value left there is cleared so the user starts
    ''' from a whole count.
    ''' </summary>
    Private Sub txtPakuv_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPakuv.Enter
        CistoPakuvVlez(True)
    End Sub

    Private Function txtPakuv_Vlez() As Boolean
        CistoPakuvVlez(False)
    End Function
    ''' <summary>
    ''' Only a positive non-integer value is cleared: 2.5 is removed, while 3, 0 and negative values
    ''' stay as they are.
    ''' </summary>
    Private Sub CistoPakuvVlez(ByVal wSiteOperacii As Boolean)
        Dim wPakuv As Decimal = TxtVoDec(txtPakuv.Text)
        If wPakuv > 0 Then
            If Decimal.Truncate(wPakuv) <> wPakuv Then
                txtPakuv.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' The reverse of PresmPakuv: quantity = package * bTekFaktor. For example, 3 packages with
    ''' factor 12 give 36. Always returns True. A zero or negative package count leaves the quantity
    ''' untouched.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then Return True
        If bTekFaktor <= 0 Then Return True
        Dim wPakuv As Decimal = TxtVoDec(txtPakuv.Text)
        If wPakuv > 0 Then
            Dim wKolic As Decimal = wPakuv * bTekFaktor
            ' Catches a fractional package count, such as 2.5, and also a fractional product, such
            ' as 3 * 1.5 = 4.5. Both are allowed only when PakuvDec is "D".
            If Decimal.Truncate(wPakuv) <> wPakuv OrElse Decimal.Truncate(wKolic) <> wKolic Then
                If PakuvDec <> "D" Then
                    ' za celobrojni komadi vo paket ako ima poinakvo delenje go availa komadi realen broj:
                    txtPakuv.Text = ""
                    Return True
                End If
            End If
            txtKolic.Text = wKolic.ToString(bKolicFormat)
        End If
        Return True
    End Function

    Private Sub SlobTekst_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekst.KeyDown
        ' Alt plus the numpad plus key passes the document code to SledenLista, then clears the
        ' selection that the new text would otherwise leave highlighted.
        If e.KeyCode = Keys.Add And e.Alt Then
            SlobTekst.SledenLista(txtSifDok.Text.Trim)
            SlobTekst.SelectionLength = 0
        End If
    End Sub
    Private Sub SlobTekstG_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekstG.KeyDown
        If e.KeyCode = Keys.Add And e.Alt Then
            SlobTekstG.SledenLista(txtSifDok.Text.Trim)
            SlobTekstG.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Stops at the first line that fails, so the result is True only when every line has quantity
    ''' exactly 1 and its article loads with SMatUsl "U". A missing or empty line array returns
    ''' False. Each line loads its article separately.
    ''' </summary>
    Private Function SiteUsluzni() As Boolean
        'vraka True ako site kolicini kolic=1 i site kolicini usluzni 
        If MojDevFra.MatDevFraStavki Is Nothing Then Return False
        ' UBound of an empty array is -1, so the next check treats an empty array the same as
        ' Nothing.
        Dim wUBound As Integer = UBound(MojDevFra.MatDevFraStavki)
        If wUBound < 0 Then Return False
        Dim I, r As Integer
        Dim Kolic As Decimal
        For r = 0 To wUBound
            Kolic = MojDevFra.MatDevFraStavki(r).StKolic
            If Kolic <> 1 Then
                Return False
            End If
            Dim wBAr As New BazaArtikl
            Dim wSifArt As String = MojDevFra.MatDevFraStavki(r).StSifra_Art
            Dim wpgr As Greski
            If wBAr.Podigni(wSifArt, PodigniOpcii.Postoecki, wpgr) Then
                If wBAr.SMatUsl <> "U" Then
                    Return False
                End If
            Else
                Return False
            End If
        Next
        Return True
    End Function
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        ' The condition is an exclusive-or of bGridAktiven and DaliToggle. When they differ, focus
        ' goes to txtSifArt; when they are equal, it goes to txtSifKup. For example, grid active
        ' and DaliToggle False gives txtSifArt.
        If (bGridAktiven = False AndAlso DaliToggle) OrElse (bGridAktiven AndAlso Not DaliToggle) Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtSifKup
        End If
    End Sub

    Private Sub lstStavki_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole
        ' Only the "uces" and "pcena" columns can be flipped between read-only and editable;
        ' requests for any other column are ignored.
        If KlucRedica = "uces" OrElse KlucRedica = "pcena" Then
            lstStavki.PoleSetReadOnly(KlucRedica, Not lstStavki.PoleGetReadOnly(KlucRedica))
        End If
    End Sub

    ''' <summary>
    ''' Resets SegaCeniKomintTend, then sets it True only in tender modes "D" or "2" when the
    ''' customer has at least one tender price. VidiTendCena reads this flag afterwards, so this
    ''' must run whenever the customer changes.
    ''' </summary>
    Private Sub CistoKom(ByVal SifKup As String)
        SegaCeniKomintTend = False
        If CeniKomintTend = "D" OrElse CeniKomintTend = "2" Then
            If UnvKomObj.CenKolkuZaKom(SifKup) > 0 Then
                SegaCeniKomintTend = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cena is ByRef and is replaced only in some cases. With neither the customer flag nor an
    ''' allowed document type, the label is cleared and Cena stays as it was. A found price above 0
    ''' replaces Cena and shows a pink "tend" label. With no price, Cena becomes 0 only when the
    ''' document type is allowed; otherwise it is kept.
    ''' </summary>
    Private Sub VidiTendCena(ByRef Cena As Decimal, ByVal wSifArt As String, ByVal selCmd As SqlClient.SqlCommand)
        Dim DaliImaDog, DaliImaNar, DaliImaNar2 As Boolean
        Dim wValuta, wBrDogNar As String
        Dim wCena As Decimal
        Dim DaliDozvolenaVoKom As Boolean = False
        If CeniKomintTend = "D" OrElse CeniKomintTend = "2" Then
            ' The document type counts as allowed only when TendCeniTipd is non-empty and
            ' MojDevFra.Sifra_dok appears in acTendCeniTipd.
            If TendCeniTipd <> "" AndAlso Array.IndexOf(acTendCeniTipd, MojDevFra.Sifra_dok) >= 0 Then
                DaliDozvolenaVoKom = True
            End If
        End If
        If SegaCeniKomintTend = False AndAlso Not DaliDozvolenaVoKom Then
            lblTenderska.Text = ""
            lblTenderska.BackColor = Color.WhiteSmoke
            Exit Sub
        End If
        Dim wBrojDogNar As String = ""
        ' The lookup uses the customer and document date already stored in MojDevFra, so those
        ' must be set before this is called.
        wCena = UnvMater.CenaTendNajdi(wSifArt, MojDevFra.Sifra_Kup, MojDevFra.Datum_dok, 0, DaliImaDog, wValuta, wBrojDogNar)
        If wCena > 0 OrElse DaliDozvolenaVoKom Then
            Cena = wCena
            If wCena > 0 Then
                lblTenderska.Text = "tend"
                lblTenderska.BackColor = Color.Pink
            Else
                lblTenderska.Text = ""
                lblTenderska.BackColor = Color.WhiteSmoke
            End If
        Else
            lblTenderska.Text = ""
            lblTenderska.BackColor = Color.WhiteSmoke
        End If
    End Sub
    ''' <summary>
    ''' Stores the checkbox as the flag string "D" when checked and "" otherwise.
    ''' </summary>
    Private Sub chkDenLogo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDenLogo.Validated
        If chkDenLogo.Checked = False Then
            MojDevFra.DenLogo = ""
        Else
            MojDevFra.DenLogo = "D"
        End If
    End Sub
    Private Sub PrikTezStavkaEdna()
        ' Shows the current weight after conversion by PresmTezinaZaPrikaz, always with two
        ' decimals.
        lblTezEd.Text = BazaArtikl.PresmTezinaZaPrikaz(bTekTezina).ToString("0.00")
    End Sub

    Private Sub cmdRealNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRealNar.Click
        PrevzOdRealNarAct()
    End Sub

    ''' <summary>
    ''' Public entry for loading with realised quantities. It silently does nothing when the button
    ''' is disabled, hidden or has no parent, so callers need not check the button's state.
    ''' </summary>
    Public Sub PrevzOdRealNarAct()
        If cmdRealNar.Enabled = False OrElse cmdRealNar.Visible = False Then Exit Sub
        If cmdRealNar.Parent Is Nothing Then Exit Sub

        ' Setting ActiveControl to the button first lets the previously focused control run its
        ' leave and validation events before the order is loaded.
        Me.ActiveControl = Me.cmdRealNar
        PrevzOdNar(True)
    End Sub

    ''' <summary>
    ''' A document already saved in the database is refused only when it has at least one article;
    ''' an undefined document is always refused. Other states continue to the prompt. SoReal True
    ''' replaces the order's line quantities with the realised ones before they are copied.
    ''' </summary>
    Private Sub PrevzOdNar(ByVal SoReal As Boolean)
        If MojDevFra.SostObj = SostDataObj.DefiniranOdBaza Then
            If ImaBaremEdenArtikl() Then
                Por("prevznovdok")
                Exit Sub
            End If
        ElseIf MojDevFra.SostObj = SostDataObj.Nedefiniran Then
            Por("zapnovdok")
            Exit Sub
        End If
        Dim wOeDok As String = MojDevFra.Sifra_oe
        ' The document type offered in the prompt defaults to the prof_prevz_dok parameter.
        Dim wSifDok As String = TekParam.ZemiStr("prof_prevz_dok")
        Dim wBroj As String
        If Izbor.Opcii("prevz-dok", "OrgEd", wOeDok, "OrgEd", 3, "tipdok", wSifDok, "TipNarac", 3, "prevz-dok-broj", wBroj, 8) = False Then
            Por("neizbra")
            Exit Sub
        End If
        Dim bBazaNar As New BazaDevNar
        ' The values filled in by the prompt are trimmed before being used as the order key.
        wOeDok = wOeDok.Trim
        wSifDok = wSifDok.Trim
        wBroj = wBroj.Trim
        Dim wPrGr As Greski
        If Not bBazaNar.Podigni(wOeDok, wSifDok, wBroj, PodigniOpcii.Postoecki, wPrGr) Then
            Por("profaktnarnepostoi", UnvFormat.OeDokBroj(wOeDok, wSifDok, wBroj))
            Exit Sub
        End If

        ' The source order's key is recorded whether or not realised quantities are used.
        MojDevFra.RealOe = wOeDok
        MojDevFra.RealDok = wSifDok
        MojDevFra.RealBroj = wBroj
        Dim wArtKolic() As ArtKolic
        ' When DajRealizNarPoDokr returns False, the order lines keep their original quantities.
        If SoReal AndAlso UnvNarVoDokr.DajRealizNarPoDokr(bBazaNar.Sifra_oe, bBazaNar.Sifra_Nar, bBazaNar.Broj_DevN, wArtKolic) Then
            PopolniStarNar(bBazaNar, wArtKolic)
        End If
        MojDevFra.Sifra_Kup = bBazaNar.Sifra_Kup
        MojDevFra.KojaVal = bBazaNar.KojaVal
        MojDevFra.Rok_Dosp = bBazaNar.Rok_Dosp
        MojDevFra.Sifra_Pat = bBazaNar.Sifra_Pat
        MojDevFra.TekstPosle = bBazaNar.TekstPosle
        MojDevFra.TekstPred = bBazaNar.TekstPred
        ' Copying happens after PopolniStarNar, so the copied lines carry the adjusted quantities.
        MojDevFra.KopirajStavkiOdDevNar(bBazaNar)

        ' The lines are redrawn before the header fields are assigned from the object, and then
        ' focus is put on the customer code.
        StavkiOdPocetok()
        MojDevFra_DodeliOdObj()
        Me.ActiveControl = txtSifKup
    End Sub
    ''' <summary>
    ''' First sets every order line to quantity 0, then gives each realised article's quantity to
    ''' the first line with the same article code. Example: order lines A, B, A with realised A=5
    ''' become 5, 0, 0. If the realised list holds the same article twice, the later entry
    ''' overwrites the earlier one. A Nothing list leaves all lines at zero.
    ''' </summary>
    Private Sub PopolniStarNar(ByVal StarNar As BazaDevNar, ByVal acArtKolic() As ArtKolic)
        If StarNar.MatDevNarStavki Is Nothing Then Exit Sub
        Dim wBrStarStavki As Integer = StarNar.MatDevNarStavki.Length
        Dim r, q, wBrKolic As Integer
        Dim SifArt As String
        For r = 0 To wBrStarStavki - 1
            StarNar.MatDevNarStavki(r).StKolic = 0
        Next
        If acArtKolic Is Nothing Then Exit Sub
        wBrKolic = acArtKolic.Length
        For q = 0 To wBrKolic - 1
            SifArt = acArtKolic(q).Sifra_Art
            For r = 0 To wBrStarStavki - 1
                If StarNar.MatDevNarStavki(r).StSifra_Art = SifArt Then
                    StarNar.MatDevNarStavki(r).StKolic = acArtKolic(q).Kolic
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns True in exactly the case where wDokMagSite is set to "M"; in every other case it
    ''' returns False.
    ''' </summary>
    Public Function CeniPoPodgrupiImaDevFra(ByRef wDokMagSite As String) As Boolean
        '(spored parametar)
        ' cenata se zema spored planskata cena od artikal za dadena tezinska podgrupa 
        If TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO Then
            ' Only under the IXVORO mask and org unit "121" is wDokMagSite set to "M"; all other
            ' cases get "".
            If MojDevFra.Sifra_oe = "121" Then 'pakuvanje
                wDokMagSite = "M"
                Return True
            Else
                wDokMagSite = ""
            End If
        Else
            wDokMagSite = ""
        End If
        Return False
    End Function
    ''' <summary>
    ''' Writes StMagCena straight into the passed array's elements, so the caller sees the prices. A
    ''' missing price is reported and the loop goes on, so every failing article is reported in one
    ''' pass. A Nothing array counts as success.
    ''' </summary>
    Private Function StaviCeniOdPodgrupiDevFra(ByVal wDokMagSite As String, ByVal acStavki() As WTrgP.DevFraStavki) As Boolean
        '(spored parametar)
        If acStavki Is Nothing Then Return True
        Dim I, UB, wCena As Integer
        Dim DobraCena As Boolean = True
        UB = acStavki.Length
        Dim Cena As Decimal
        For I = 0 To UB - 1
            wCena = I
            If UnvMater.NajdiCenaSporedTezPodgr(acStavki(wCena).StSifra_Art, Cena) Then
                acStavki(wCena).StMagCena = Cena
            Else
                DobraCena = False
                Por("neplancenaart", acStavki(wCena).StSifra_Art.ToString)
            End If
        Next
        Return DobraCena ' False ako ima non-specified price
    End Function
    Private Sub cmdPrevzNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzNar.Click
        PrevzOdNar(False)
    End Sub

    Private Sub cmdPrevzRabN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzRabN.Click
        PrevzOdRabNal()
    End Sub
    ''' <summary>
    ''' Unlike PrevzOdNar, a document already saved in the database is refused even when it has no
    ''' lines. The org unit offered in the prompt defaults to the proiz_org_trosok parameter.
    ''' </summary>
    Private Sub PrevzOdRabNal()
        If MojDevFra.SostObj = SostDataObj.DefiniranOdBaza Then
            Por("prevznovdok")
            Exit Sub
        ElseIf MojDevFra.SostObj = SostDataObj.Nedefiniran Then
            Por("zapnovdok")
            Exit Sub
        End If
        Dim wOeDok As String = TekParam.ZemiStr("proiz_org_trosok")
        Dim wBroj As String
        If Izbor.Opcii("prevz-rabn", "OrgEd", wOeDok, "OrgEd", 3, "prevz-dok-broj", wBroj, 6) = False Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If
        wOeDok = wOeDok.Trim
        wBroj = wBroj.Trim
        Dim wCmd As New SqlClient.SqlCommand
        Dim wrd As SqlClient.SqlDataReader
        ' wRBr holds the index of the last filled slot; it stays -1 until the first row is read.
        Dim wRBr As Integer = -1 ' brojac na redicata poceva so 0
        Dim wGornHrid, wRedica As Integer
        ' The array starts with slots 0..50 and grows by 20 when a row does not fit. The 52nd row
        ' (index 51) extends it to 0..70.
        wGornHrid = 50
        Dim wAcStavki(wGornHrid) As DevFraStavki
        With wCmd
            .Connection = cn
            ' CommandType value 4 is StoredProcedure.
            .CommandType = 4
            .CommandText = "sp_ArtGotovVkPoRabNal"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", wOeDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", wBroj))
            Try
                wrd = .ExecuteReader
                With wrd
                    Do While .Read
                        wRBr += 1
                        If wRBr > wGornHrid Then
                            wGornHrid = wGornHrid + 20
                            ReDim Preserve wAcStavki(wGornHrid)
                        End If
                        ' Article, unit, tariff, quantity, price and percentage come from the row.
                        ' Every other field gets an empty or zero default, and StCenaIznos is set
                        ' to "N".
                        wAcStavki(wRBr).StSifra_Art = Convert.ToString(wrd("Sifra_Art"))
                        wAcStavki(wRBr).StEdMera = Convert.ToString(wrd("EdMera"))
                        wAcStavki(wRBr).StPTar = Convert.ToString(wrd("Sifra_Tar"))
                        wAcStavki(wRBr).StKolic = Convert.ToDecimal(wrd("Kolic"))
                        wAcStavki(wRBr).StMagCena = Convert.ToDecimal(wrd("MagCena"))
                        wAcStavki(wRBr).StPOsn = Convert.ToDecimal(wrd("ProcOsn"))
                        wAcStavki(wRBr).StCenaIznos = "N"
                        wAcStavki(wRBr).StImeArt = Convert.ToString(wrd("ImeArt"))
                        wAcStavki(wRBr).STKolicOdZal = 0
                        wAcStavki(wRBr).STKontrSer = ""
                        wAcStavki(wRBr).StUces = 0
                        wAcStavki(wRBr).STImeMat = ""
                        wAcStavki(wRBr).STSifBoja = ""
                        wAcStavki(wRBr).STimeBoja = ""
                        wAcStavki(wRBr).STSifVelic = ""
                        wAcStavki(wRBr).StImeVelic = ""
                        wAcStavki(wRBr).SDaliVoIzjava = ""
                        wAcStavki(wRBr).STEdmSto = ""
                    Loop
                    .Close()
                End With
            Catch exc As Exception
                Try
                    wrd.Close()
                Catch exc1 As Exception
                End Try
                MessageBox.Show(exc.Message)
                Exit Sub
            End Try
            ' The array is cut down to the rows actually read. With zero rows, ReDim to index -1
            ' gives an empty array.
            wGornHrid = wRBr + 1   ' vo varijabla wGornHrid sega e brojot na procitani redici
            ReDim Preserve wAcStavki(wGornHrid - 1)
            ' Tender prices are applied only when a customer code is entered and the tender mode
            ' is "D" or "2". Each line's StDevCena is passed ByRef, so VidiTendCena writes into
            ' the array element itself.
            If txtSifKup.Text <> "" Then
                If CeniKomintTend = "D" OrElse CeniKomintTend = "2" Then
                    For wRedica = 0 To wGornHrid - 1
                        VidiTendCena(wAcStavki(wRedica).StDevCena, wAcStavki(wRedica).StSifra_Art, wCmd)
                    Next
                End If
            End If
            ' The whole line array is replaced, so any lines the document held before are dropped.
            MojDevFra.MatDevFraStavki = wAcStavki
        End With
        StavkiOdPocetok()
        MojDevFra_DodeliOdObj()
        Me.ActiveControl = txtSifKup
    End Sub

    Private Sub txtIznPrevoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznPrevoz.Validated
        ' Converts the text with TxtVoDec before storing it on the document object.
        MojDevFra.IznPrevoz = TxtVoDec(txtIznPrevoz.Text)
    End Sub
    Private Sub txtSifraPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraPat.Validated
        MojDevFra.Sifra_Pat = txtSifraPat.Text
    End Sub

    Private Sub txtBrDevF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDevF.KeyDown
        ' F12 opens the short document list for the current org unit and document type, and only
        ' when both are filled in. The choice is used to look up the document by its ID.
        If e.KeyCode = Keys.F12 Then
            If txtSifOE.Text.Trim() <> "" AndAlso txtSifDok.Text.Trim <> "" Then
                Dim cmd As New SqlClient.SqlCommand
                With cmd
                    .Connection = cn
                    .CommandType = 4
                    .CommandText = "sp_PreglDokKratok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtSifOE.Text.Trim()))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim()))
                End With

                Dim frm As New frmMatic("DOKUMENTI", cmd)

                frm.ShowDialog()
                If frm.NarednaForma IsNot Nothing Then
                    oForm.ActiveControl = frm.NarednaForma
                End If
                ' The selected key is read before the form is closed and disposed.
                Dim out As String = frm.Sifra
                frm.Close()
                frm.Dispose()
                If out <> "" Then
                    Dim DokID As Integer = TxtVoInt(out)
                    Dim rd As SqlClient.SqlDataReader
                    Dim sifdok, sifoe, BrDok As String
                    Dim cm As New SqlClient.SqlCommand
                    Try
                        With cm
                            .Connection = cn
                            .CommandType = 4
                            .CommandText = "sp_PodigniDokumentiSkrSoID"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokID))
                            rd = .ExecuteReader()
                        End With
                        ' Only the first returned row is read; the document lookup by ID expects a
                        ' single match.
                        If rd.Read() Then
                            sifoe = ObjVoStr(rd("Sifra_OE"))
                            sifdok = ObjVoStr(rd("Sifra_Dok"))
                            BrDok = ObjVoStr(rd("Broj_Dok"))
                        End If
                        rd.Close()
                    Catch ex As Exception
                        Try
                            rd.Close()
                        Catch exc As Exception
                        End Try
                        MessageBox.Show(ex.Message)
                    End Try
                    ' Only the document number is written back to the field.
                    txtBrDevF.Text = BrDok
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads grid rows 1..BrojNaRedici and skips blank article codes. At the first article whose
    ''' division differs from the previous one, it reports both codes joined together and returns
    ''' False. Example: A and B in division 3 and C in division 5 reports B and C. On success,
    ''' wDivizOut gets the division, or "" when there were no articles or the division is 0 or less.
    ''' </summary>
    Private Function IstaDivizija(ByRef wDivizOut As String) As Boolean
        'Vrakja true ako site artikli vo devfra se od istata divizija vo Divizout 
        Dim wSifArt As String
        Dim wArtPr As String = ""
        Dim wDiviz As Integer
        Dim wPrDiviz As Integer = -1
        With lstStavki
            For I As Integer = 1 To .BrojNaRedici
                wSifArt = .Pole("sifart", I).Trim
                If wSifArt <> "" Then
                    wDiviz = UnvMater.DivizArt(wSifArt)
                    If wPrDiviz <> -1 AndAlso wDiviz <> wPrDiviz Then
                        Por("artrazldiv", wArtPr + wSifArt)
                        Return False ' Si razliki
                    Else
                        wArtPr = wSifArt
                        wPrDiviz = wDiviz
                    End If
                End If
            Next
        End With
        If wPrDiviz <= 0 Then
            wDivizOut = ""
        Else
            wDivizOut = wPrDiviz.ToString
        End If
        Return True
    End Function

    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter

    End Sub

    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        ' Copies the selected object code to the document, the same value ZemiListaObj stores
        ' after filling the list.
        MojDevFra.Sifra_Obj = lstObj.SelektiranaSifra
    End Sub

    ''' <summary>
    ''' Always clears the list first. A customer that is not found is treated like one without
    ''' objects. The list is filled only when the customer's ImaObj is "D". Afterwards the list and
    ''' its label are shown only when at least one code other than "0" was read; otherwise Sifra_Obj
    ''' is cleared.
    ''' </summary>
    Private Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String)
        Dim DaliKlientImaKupciMhs As String
        Dim BazK As New BazaKomint
        Dim pgm As Greski
        Dim brObj As Integer = 0
        lstObj.BrisiCelaLista()
        If BazK.Podigni(SifKup, PodigniOpcii.Postoecki, pgm) Then
            DaliKlientImaKupciMhs = BazK.ImaObj
        Else
            DaliKlientImaKupciMhs = "N"
        End If
        If DaliKlientImaKupciMhs = "D" Then
            Dim SelectObjekti As New SqlClient.SqlCommand
            Dim selCmd As String = "SP_PregledKObjekti"
            Dim rdObjekti As SqlClient.SqlDataReader
            Dim ImeObj, SifraObj As String
            Dim wProcVrat As Boolean

            Try
                With SelectObjekti
                    .CommandType = 4
                    .CommandText = selCmd
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = 6 'ReturnValue
                End With
                rdObjekti = SelectObjekti.ExecuteReader(CommandBehavior.Default)
                While rdObjekti.Read
                    SifraObj = rdObjekti.Item("Sifra_Obj").ToString
                    ImeObj = rdObjekti.Item("ImeObj").ToString
                    lstObj.Dodaj(SifraObj, ImeObj)
                    ' An entry with code "0" is added to the list but not counted, so a list
                    ' holding only that entry is hidden.
                    If SifraObj <> "0" Then brObj += 1
                End While
                rdObjekti.Close()
                ' The return value is set only after the reader is closed.
                If Convert.ToInt32(SelectObjekti.Parameters("@Greska").Value) = 0 Then
                    wProcVrat = True
                Else
                    wProcVrat = False
                End If

                ' A non-zero return value from the procedure discards the rows already added and
                ' resets the count. Only a zero return selects the requested SifObj.
                If wProcVrat Then
                    lstObj.OdberiZapis(SifObj, False)
                Else
                    lstObj.BrisiCelaLista()
                    brObj = 0
                End If

            Catch exc As Exception
                wProcVrat = False
                System.Windows.Forms.MessageBox.Show(exc.GetBaseException.ToString & " " & exc.Message)
                If rdObjekti IsNot Nothing AndAlso Not rdObjekti.IsClosed Then
                    rdObjekti.Close()
                End If
            End Try
        End If
        If brObj > 0 Then
            MojDevFra.Sifra_Obj = lstObj.SelektiranaSifra()
            lstObj.Visible = True
            lblObj.Visible = True

        Else
            MojDevFra.Sifra_Obj = ""
            ' If focus is on the list, sending Tab moves it to the next control before the list is
            ' hidden.
            If Me.ActiveControl Is lstObj Then
                System.Windows.Forms.SendKeys.Send(vbTab)
            End If
            lstObj.Visible = False
            lblObj.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Delegates to PrevzOdDok; this handler itself makes no state check.
    ''' </summary>
    Private Sub cmdPrevz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevz.Click
        PrevzOdDok()
    End Sub
End Class
