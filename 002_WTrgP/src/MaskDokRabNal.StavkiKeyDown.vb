' Drives the item-entry part of the work-order form: a form-level key handler maps function keys
' to lookup dialogs, reports, printing and focus moves, and a set of field-exit functions
' recompute derived values and check stock, lots, expiry dates and prices. Shared flags tie the
' pieces together: bGridAktiven2 says whether the item row or the header has focus,
' SlobTekstRasiren records which free-text layout is showing, and bBeseMagSoDanokTros and
' bBeseCena hold earlier values that later checks compare against. Stock and lot data come from
' stored procedures run on the shared connection cn, and lot choices go through modal selection
' forms. The exit functions return False when a check fails, so the entry is not accepted.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Imports WTrgPDll.Konverzija
Imports WTrgPDll.Strings
Imports WTrgPDll.MagacinRab
Imports WTrgPDll.Dijalozi
Imports WTrgPDll.BazaMagDB
Imports WTrgPDll.BazaPartnDB


Partial Public Class MaskDokRabNal
	Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Handles the form's own KeyDown, so each shortcut works wherever focus is, and every matched
    ''' branch sets e.Handled. F4 and plain F7 do nothing while the header is active (bGridAktiven2
    ''' False), because they need the item row's article code.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If e.KeyCode = System.Windows.Forms.Keys.F4 AndAlso e.Alt = False Then
			
            If bGridAktiven2 = True Then
                PrikKartica(txtSifOETros.Text.Trim, txtSifArt2.Text.Trim)
            End If

            e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.F7 AndAlso e.Alt = True Then
			PrikZaliha()
			e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.F7 Then
			
            If bGridAktiven2 = True Then
                PrikSiteOeZaliha(txtSifArt2.Text.Trim, txtImeArt2.Text.Trim)
            End If

            e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.F6 And e.Alt = False Then
            
            'Kod stavki
			ToggleDefKontrola(True)
			
            e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.T And e.Alt = True Then
			
            'Namerno samo na Alt-T
			If SlobTekstRasiren = True Then
				ToggleDefKontrola(False)
			Else
				OdiVoSlobTekst()
			End If
			
			e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.F9 AndAlso e.Alt = False Then
			
			PrikRabN()
			e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.F9 AndAlso e.Alt = True Then
			
			' Prints the current work order, identified by the org unit and work-order number
			' fields.
			IzvMater.PecRabNal("E", txtSifOETros.Text, txtBrRabNal.Text, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
			e.Handled = True
			
		ElseIf e.KeyCode = System.Windows.Forms.Keys.F5 Then
			
            'Pecati odmavkacko etiketi - ako e
            If chAvtPecEtik.Enabled = True Then
                PecatiOdmaEtiketa()
            End If
            e.Handled = True

        ElseIf e.KeyCode = System.Windows.Forms.Keys.F10 Then

            'Vagata
            ProbajCitajOdVaga1()
            e.Handled = True


        ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
            
            ProbajCitajOdVaga2()
            e.Handled = True

        End If

	End Sub

    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)

        Dim EkranOsn As String
        Dim EdOe As String

        EdOe = OeSega

        ' The report runs only when Izbor.Opcii returns True. It then uses EdOe, the same variable
        ' that was handed to the dialog, and the screen mode "G" or "E" comes from
        ' TekParam.EkranDef.
        If Izbor.Opcii("KartArt", "OrgEd", EdOe, "OrgEd", 3) = True Then

            If TekParam.EkranDef = "D" Then
                EkranOsn = "G"
            Else
                EkranOsn = "E"
            End If

            IzvMater.KarticaArt(EkranOsn, EdOe, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)

        End If

    End Sub

    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)

        ' With no article code there is nothing to look up, so the user only hears a beep.
        If wSifArt = "" Then
            Beep()
            Return
        End If

        Dim oP As PrikZalSiteOe = New PrikZalSiteOe(wSifArt, wImeArt)
        oP.ShowDialog()

    End Sub

    Private Sub PrikRabN()

        Dim oP As PrikRabN = New PrikRabN(txtSifOETros.Text, txtBrRabNal.Text, bTrosIliProiz, bPoluprDali)
        oP.ShowDialog()

    End Sub

    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub

    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' Switches between two fixed layouts: a 765x205 box at (16,100) in front, or a 170x70 box at
    ''' (630,30) behind the other controls. SlobTekstRasiren mirrors the choice for the Alt+T
    ''' shortcut, and clearing the selection keeps the existing text from being highlighted when the
    ''' box opens.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)

        If Rasiren = True Then
            SlobTekst.Location = New System.Drawing.Point(16, 100)
            SlobTekst.Size = New System.Drawing.Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New System.Drawing.Point(630, 30)
            SlobTekst.Size = New System.Drawing.Size(170, 70)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If

    End Sub

    Private Sub OdiVoSlobTekst(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)

        Me.ActiveControl = SlobTekst

    End Sub

    ''' <summary>
    ''' With DaliToggle True, focus flips between the item row and the header. With False, focus
    ''' goes back to whichever side is current. For example, F6 with the row active gives GridArtSo2
    ''' = 0, so focus moves to txtDatDok and bGridAktiven2 stays False.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)

        Dim GridArtSo2 As Integer

        If DaliToggle = True Then
            If bGridAktiven2 = True Then
                GridArtSo2 = 0
            Else
                GridArtSo2 = 1
            End If
        Else
            If bGridAktiven2 = True Then
                GridArtSo2 = 1
            Else
                GridArtSo2 = 0
            End If
        End If

        ' The flag is cleared first so that only the item-row branch sets it back to True.
        bGridAktiven2 = False

        If GridArtSo2 = 1 Then
            Me.ActiveControl = txtSifArt2
            bGridAktiven2 = True
        ElseIf GridArtSo2 = 0 Then
            Me.ActiveControl = txtDatDok
        End If


    End Sub

    Private Function txtKaloProc_Izlez() As Boolean


        Dim wSifArt As String
        wSifArt = txtSifArt2.Text.Trim
        ' Without an article there is nothing to recompute, and the field is accepted.
        If wSifArt = "" Then Return True

        PrikNetoCenaBrutoKolic(TxtVoDec(txtCena2.Text), TxtVoDec(txtKolic2.Text), TxtVoDec(txtKaloProc.Text))
        Return True

    End Function

    ''' <summary>
    ''' The order of steps matters: packages and displayed totals are updated first, then control
    ''' numbers, then lot selection, and only then the stock checks. Services, production mode and a
    ''' parameter that allows negative stock each end the checks early with acceptance.
    ''' </summary>
    Private Function txtKolic2_Izlez() As Boolean

        Dim wSifArt As String
        wSifArt = txtSifArt2.Text.Trim
        If wSifArt = "" Then Return True

        PresmPakuv2()
        PrikNetoCenaBrutoKolic(TxtVoDec(txtCena2.Text), TxtVoDec(txtKolic2.Text), TxtVoDec(txtKaloProc.Text))


        Dim Kontr As BazaDokr.KakviKontrolniBroevi
        ' KojKontr is copied back into the field after ResiKontrolenBroj, so whatever control
        ' number the call settles on is what the form shows.
        Kontr = UnvRokKontr.TrebaKontrSer(wSifArt, bTekRokKontrDali, MojDokRabNal.DaliRokKontr)
        If Kontr = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
            Dim KojKontr As String
            KojKontr = txtPloviKontrSer.Text
            UnvRokKontr.ResiKontrolenBroj(wSifArt, MojDokRabNal.Sifra_oe, MojDokRabNal.VlIzl, KojKontr, MojDokRabNal.Znak, MojDokRabNal.SostObj)
            txtPloviKontrSer.Text = KojKontr
        End If


        If bTekSmatUsl = "U" Then Return True 'Ako e usluga, togash zalihata ja zema kako da ima.

        'Vo slucaj da rabotime so lotovi.
        If MojDokRabNal.LotoviEvid = "S" AndAlso bTrosIliProiz = "T" Then
            PrikSostojbiPoLotovi()
        End If


        'novite kontroli deka partijata nema zaliha...
        If bTrosIliProiz = "T" Then
            If TekParam.WHMNov10 = True Then
                ' The warehouse lot check runs only for outgoing movements (Znak > 0) with lot
                ' tracking other than "X". It can run after the plain lot dialog for the same
                ' item, and a False result rejects the quantity.
                If MojDokRabNal.LotoviEvid <> "X" AndAlso MojDokRabNal.Znak > 0 Then
                    If PrikWHMSostojbiPoLotovi() = False Then Return False
                End If
            End If
        End If


        'Ako sme staveni vo proizvodnja, tozash ne treba da ja proveruvame zalihata.
        If bTrosIliProiz = "P" Then Return True

        'Dali se dozvoleni negativni zalihi?
        If TekParam.IzlezDozvNegZal = "D" Then Return True

        Dim SostNasel As Decimal, SostToguvPartn As Decimal

        'ova e vo edinicna mera koja bila definirana na skladiste
        SostNasel = TxtVoDec(txtKolic2.Text)
        ' Both values are compared as read from the screen: the typed quantity against the stock
        ' shown in lblTekSost2.
        SostToguvPartn = TxtVoDec(lblTekSost2.Text)


        If TekParam.ZabrMinusFors = "D" Then

            ' Only "Z" blocks leaving the field; with "D" the shortfall is confirmed on saving.
            If ProvNegZal(wSifArt, False) = False AndAlso MojDokRabNal.PreduprNeg = "Z" Then
                Return False
            End If

        Else

            ' The small tolerance keeps equal decimals from counting as a shortage. For example,
            ' 10 against 10 passes, while 10.5 against 10 beeps. The warning appears only for
            ' consumption with PreduprNeg "D" or "Z", and only "Z" on a newly defined object
            ' rejects the quantity.
            If SostNasel > SostToguvPartn + 0.000001 Then
                Beep()

                If bTrosIliProiz = "T" Then

                    If MojDokRabNal.PreduprNeg = "D" OrElse MojDokRabNal.PreduprNeg = "Z" Then
                        Msg.Kazi("nedovolna-zaliha")
                        If MojDokRabNal.PreduprNeg = "Z" Then
                            If MojDokRabNal.SostObj = SostDataObj.DefiniranNov Then Return False
                        End If

                    End If

                End If

            End If

        End If


        Return True

    End Function

    'Procedura za dopolnitelni funkcionalnosti pri izlez od lokacijata
    Private Function txtLokac_Izlez() As Boolean

        ' Stores the location code in upper case and always accepts it.
        txtPloviLokac.Text = txtPloviLokac.Text.ToUpper()

        Return True

    End Function

    ''' <summary>
    ''' F12 opens a location picker. The org unit comes from the document's warehouse org unit when
    ''' it is above zero. Otherwise it is the entered org unit, replaced by TekParam.WHM_Def_Org
    ''' unless that is "S" or blank. With no org unit, or an empty pick, nothing changes.
    ''' </summary>
    Private Sub txtPloviLokac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPloviLokac.KeyDown

        If e.KeyCode = Keys.F12 Then

            Dim OeSega As String, RezLok As frmMatic, LokSnema As String, Povik As Boolean
            OeSega = ""
            Povik = False
            If MojDokRabNal.Sifra_Oe_Whm > 0 Then
                OeSega = ObjVoStr(MojDokRabNal.Sifra_Oe_Whm)
                Povik = True
            Else
                OeSega = txtSifOETros.Text.Trim
                Povik = False
            End If

            If TekParam.WHM_Def_Org <> "S" AndAlso TekParam.WHM_Def_Org <> "" Then
                If Povik = False Then
                    OeSega = TekParam.WHM_Def_Org
                End If
            End If

            If OeSega.Trim = "" Then Return

            RezLok = New frmMatic("WHMLOKACIJA", OeSega, "S")
            RezLok.ShowDialog()

            LokSnema = RezLok.Odbrano
            If LokSnema = "" Then Return

            ' Only the first space-separated token is kept, so a pick of "A01 Shelf" becomes
            ' "A01". A space in the first position does not trigger the split, so the value is
            ' only trimmed.
            Dim poz As Integer
            poz = LokSnema.IndexOf(" ")
            If poz > 0 Then
                LokSnema = LokSnema.Split(" ")(0)
            End If
            LokSnema = LokSnema.Trim

            txtPloviLokac.Text = LokSnema
            ' Sends Enter as if the user had pressed it after choosing.
            SendKeys.Send(vbCr)

        End If

    End Sub


    ''' <summary>
    ''' Reads the first row returned for the document's org unit, article and lot, fills the item
    ''' fields, and copies the same values into the current row of lstStavki2. If no row comes back,
    ''' nothing on the screen changes.
    ''' </summary>
    Private Sub NajdiSeZaArt_Lot(ByVal SifArtSur As String, ByVal LotOdRabNal As String)

        Dim KomSeZalSite As SqlCommand
        Dim DrSeZalSite As SqlDataReader
        Dim lstSeZal As NasLstEd

        KomSeZalSite = New SqlCommand

        Try

            With KomSeZalSite
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_WhmSost_ArtLot"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", MojDokRabNal.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtSur))
                .Parameters.Add(New SqlParameter("@LotBr", LotOdRabNal))

                DrSeZalSite = .ExecuteReader
            End With

            If DrSeZalSite.Read Then
                txtPloviRokRed.Text = ObjVoStr(DrSeZalSite("RokRed"))
                txtPloviKatSts.Text = ObjVoStr(DrSeZalSite("Sifra_KatStatus"))
                txtKolic2.Text = ObjVoStr(DrSeZalSite("Sostojba"))
                txtImeArt2.Text = ObjVoStr(DrSeZalSite("ImeArt"))
                txtEdM2.Text = ObjVoStr(DrSeZalSite("EdMera"))
                lstSeZal = lstStavki2
                With lstSeZal
                    .Stavi("imeart", txtImeArt2.Text)
                    .Stavi("edm", txtEdM2.Text)
                    .Stavi("kolic", txtKolic2.Text)
                    .Stavi("rokred", txtPloviRokRed.Text)
                    .Stavi("sts", txtPloviKatSts.Text)
                End With
            End If


            ' The reader must be closed on every path, since cn is reused for later commands. The
            ' inner Try covers the case where the reader was never opened.
            DrSeZalSite.Close()

        Catch Ex As Exception
            Try
                DrSeZalSite.Close()
            Catch
            End Try

            MessageBox.Show(Ex.Message)
        End Try

    End Sub


    Private Function PrikWHMSostojbiPoLotovi() As Boolean

        PrikWHMSostojbiPoLotovi = True

        Dim Arr() As String
        Dim WhmKom As SqlCommand = New SqlCommand()

        ' The dialog is skipped, with acceptance, when the document has a warehouse location and
        ' the entered org unit appears in the comma list RabNOELotNeVlezi. For example, "10,20"
        ' skips org 20. Entries are not trimmed, so " 20" would not match "20".
        If RabNOELotNeVlezi <> "" Then
            If MojDokRabNal.WHM_1Lok <> "" Or MojDokRabNal.WHM_DefLok <> "" Then

                Arr = RabNOELotNeVlezi.Split(",")
                If Array.IndexOf(Arr, txtSifOETros.Text) >= 0 Then
                    Return True
                End If
            End If
        End If

        Dim KolZal As Decimal
        KolZal = TxtVoDec(txtKolic2.Text)

        Try

            With WhmKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_zal_art_od_WhmSost"

                .Parameters.Clear()


                Dim FinOe As Integer
                FinOe = 0

                ' Warehouse org priority: the document's Sifra_Oe_Whm when above zero, else
                ' TekParam.WHM_Def_Org unless it is "S" or blank, else the document's own org
                ' unit.
                If TekParam.WHM_Def_Org.Trim = "S" Or TekParam.WHM_Def_Org.Trim = "" Then
                    FinOe = ObjVoInt(MojDokRabNal.Sifra_oe)
                Else
                    FinOe = ObjVoInt(TekParam.WHM_Def_Org)
                End If

                If MojDokRabNal.Sifra_Oe_Whm > 0 Then
                    FinOe = MojDokRabNal.Sifra_Oe_Whm
                End If

                .Parameters.Add(New SqlParameter("@Sifra_OE", FinOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt2.Text))
                ' The lot parameter comes from bLotOdRabNal, not from the lot text box. The text
                ' box value goes to the form as its starting lot.
                .Parameters.Add(New SqlParameter("@LotBr", bLotOdRabNal))

                .Parameters.Add(New SqlParameter("@SamoDozvIsporaka", "D"))

            End With

            Dim RezLok As String = MojDokRabNal.WHM_1Lok
            ' The command is only prepared here and is handed to the selection form together with
            ' the current lot, status, location, quantity and movement sign.
            Dim WHMSLOTForma As frmSelektWHMLot = New frmSelektWHMLot(WhmKom, txtLot.Text, txtPloviKatSts.Text, RezLok, MojDokRabNal.SostObj, KolZal, "D", MojDokRabNal.VlIzl, MojDokRabNal.Znak)
            Dim OdbranLotBr As String
            WHMSLOTForma.ShowDialog()
            OdbranLotBr = WHMSLOTForma.OdbranLotBr

            ' When the form reports negative stock, the function returns False and the item fields
            ' keep their old values. Otherwise lot, expiry, location, status and SSCC are all
            ' taken from the selection.
            If WHMSLOTForma.NegativnaZaliha = True Then
                PrikWHMSostojbiPoLotovi = False
            Else
                txtLot.Text = OdbranLotBr
                txtPloviRokRed.Text = WHMSLOTForma.OdbranRok
                txtPloviLokac.Text = WHMSLOTForma.OdbranaLok
                txtPloviKatSts.Text = WHMSLOTForma.OdbranSts
                txtSSCC.Text = WHMSLOTForma.OdbranSSCC
                PrikWHMSostojbiPoLotovi = True
            End If

            WHMSLOTForma.Close()

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            ' Any error shows its message and rejects the entry.
            PrikWHMSostojbiPoLotovi = False
        End Try


    End Function


    ''' <summary>
    ''' Lists stock by lot for the document's org unit and article and takes only the chosen lot
    ''' number. Errors are shown but do not stop the user from moving on.
    ''' </summary>
    Private Sub PrikSostojbiPoLotovi()

        Dim KomSeZalSite As SqlCommand = New SqlCommand
        Dim KolZal As Decimal

        KolZal = TxtVoDec(txtKolic2.Text)

        Try

            With KomSeZalSite
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_DajSoMagZaArt"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", MojDokRabNal.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt2.Text))

            End With

            Dim frmSeZalLot As frmSelektLot = New frmSelektLot(KomSeZalSite, txtLot.Text, MojDokRabNal.SostObj, KolZal, "D", MojDokRabNal.VlIzl, MojDokRabNal.Znak)
            Dim OdbranLotBr As String
            frmSeZalLot.ShowDialog()
            OdbranLotBr = frmSeZalLot.OdbranLotBr
            txtLot.Text = OdbranLotBr
            frmSeZalLot.Close()

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        End Try

    End Sub

    Private Sub PresmPakuv2()

        ' Packages equal quantity divided by the factor, so 24 with a factor of 6 gives 4. The
        ' factor test also avoids dividing by zero.
        If PakuvMaska = "D" AndAlso bTekFaktor2 > 0 Then
            Dim dK As Decimal
            dK = TxtVoDec(txtKolic2.Text)
            txtPakuv2.Text = (dK / bTekFaktor2).ToString(bPakuvFormat)
        End If

    End Sub

    ''' <summary>
    ''' The inverse of PresmPakuv2: 4 packages with a factor of 6 sets the quantity to 24. A zero or
    ''' negative package count leaves the quantity unchanged.
    ''' </summary>
    Private Function txtPakuv2_Izlez() As Boolean

        If txtSifArt2.Text.Trim = "" Then Return True
        If bTekFaktor2 <= 0 Then Return True

        Dim Pakuv As Decimal
        Pakuv = TxtVoDec(txtPakuv2.Text)
        If Pakuv > 0 Then
            txtKolic2.Text = (Pakuv * bTekFaktor2).ToString(bKolicFormat)
        End If

        Return True

    End Function


    Private Sub chkMagSoDanokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanokTros.Validated
        ' When the option may not be changed during work, the checkbox is reset to the value
        ' captured by ChkMagSoDanokTros_Enter. Otherwise the choice is stored on the document as
        ' "D" or "N".
        If TekParam.MagCenaDozvDanOpc = "N" Then
            If bBeseMagSoDanokTros <> chkMagSoDanokTros.Checked Then
                Beep()
                chkMagSoDanokTros.Checked = bBeseMagSoDanokTros
                MsgBox("Opcijata ne moze da se menuva")
            End If
        Else
            'samo vo slucaj sto e dozvolena smena vo tekot na rabot
            If chkMagSoDanokTros.Checked Then
                MojDokRabNal.DanMagCena = "D"
            Else
                MojDokRabNal.DanMagCena = "N"
            End If
        End If
    End Sub


    Private Sub chkSoDanokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSoDanokTros.Validated

        If chkSoDanokTros.Checked Then
            MojDokRabNal.DanDokCena = "D"
        Else
            MojDokRabNal.DanDokCena = "N"
        End If

    End Sub

    Private Sub ChkMagSoDanokTros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanokTros.Enter
        bBeseMagSoDanokTros = chkMagSoDanokTros.Checked
    End Sub

    ''' <summary>
    ''' Removes tax from a price that includes it. For example, 118 with a rate of 18 gives 118 /
    ''' 1.18 = 100. With any flag other than "D", the price is returned unchanged.
    ''' </summary>
    Private Function PresmNabCenaNeto(ByVal wDokCena As Decimal, _
                                        ByVal wDanDokCena As String, _
                                        ByVal wPosnPren As Decimal) As Decimal

        PresmNabCenaNeto = wDokCena


        If wDanDokCena = "D" Then
            PresmNabCenaNeto = wDokCena / (1 + _
                                    (wPosnPren / 100))
        End If

    End Function

    Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Enter

        ' Fills a default only into an empty field. A semi-finished document takes precedence over
        ' the consumption and production defaults.
        If txtSifOETros.Text.Trim = "" Then
            If bPoluprDali = "D" Then
                txtSifOETros.Text = DefProizOrgPolu.ToString
            ElseIf bTrosIliProiz = "T" Then
                txtSifOETros.Text = DefProizOrgTrosok.ToString
            Else
                txtSifOETros.Text = DefProizOrgProizv.ToString
            End If
        End If

    End Sub

    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter

        If txtSifDok.Text.Trim = "" Then
            If bTrosIliProiz = "T" Then
                txtSifDok.Text = DefProizTipdTrosok.ToString
            Else
                txtSifDok.Text = DefProizTipdProizv.ToString
            End If
        End If

    End Sub

    Private Function txtLot_Izlez() As Boolean

        ' The trimmed control-serial text is what gets remembered in bPoslLot.
        bPoslLot = txtPloviKontrSer.Text.Trim

        Return True

    End Function

    Private Function txtRok_Izlez() As Boolean

        ' bPoslRok is stored before validation, so a rejected value is remembered too. A blank
        ' expiry is accepted, and any other value must be exactly six characters that ProveriDatum
        ' accepts, such as "251231".
        bPoslRok = txtPloviRokRed.Text.Trim

        If txtPloviRokRed.Text.Trim = "" Then Return True


        If txtPloviRokRed.Text.Length <> 6 Then
            Msg.Por("mora-ggmmdd")
            Return False
        End If

        If BazaMagStavr.ProveriDatum(txtPloviRokRed.Text.Substring(0, 6)) = False Then
            Msg.Por("dat-ok")
            Return False
        End If

        Return True

    End Function

    Private Function txtCena2_Izlez() As Boolean
        If TxtVoDec(txtCena2.Text) < 0 Then
            Beep()
            Return False
        End If

        Dim PredvCena As Boolean

        PredvCena = False

        ' The fixed-price warning applies for "D" in either mode, "1" only for consumption and "2"
        ' only for production. It also requires a predefined price option other than Nikoja.
        If TekParam.PreduprRazlFixc = "D" _
            OrElse (bTrosIliProiz = "T" _
                    AndAlso TekParam.PreduprRazlFixc = "1") _
            OrElse (bTrosIliProiz = "P" _
                    AndAlso TekParam.PreduprRazlFixc = "2") _
            Then


            If bPredvidenaCena <> UnvMater.FiksniCeni.Nikoja Then
                PredvCena = True
            End If

        End If

        If PredvCena = True AndAlso txtSifArt2.Text.Trim <> "" Then


            Dim NovaCena As Decimal
            NovaCena = TxtVoDec(txtCena2.Text)

            Dim RealRaz As Decimal
            RealRaz = Math.Abs(NovaCena - bBeseCena)


            ' A zero previous price never triggers the check. For example, a previous price of
            ' 100, a tolerance of 5 and a new price of 106 gives 6 > 5, so the user is asked.
            If RealRaz > TekParam.TxMaxRazlFixc AndAlso bBeseCena <> 0 Then
                Dim CetriOpcii As DaNe = DaNe.Ne

                If TekParam.PreduprRazlFixcDef = "D" OrElse TekParam.PreduprRazlFixcDef = "1" Then
                    CetriOpcii = DaNe.Da
                End If

                ' If the change is not confirmed, the user may restore the old price, but either
                ' way the field is rejected so that it can be looked at again.
                If Msg.Norrelor("smeneta-cena", CetriOpcii, True) = False Then
                    If Msg.Norrelor("vrati-cena", DaNe.Ne, True) = True Then
                        txtCena2.Text = bBeseCena.ToString
                    End If

                    Return False 'na ovoj nacin ne go pusta.
                End If

            End If

        End If

        ' Runs only after the price is accepted, so the sale price and net figures always reflect
        ' the accepted value.
        NabCenaVoProdCena()

        PrikNetoCenaBrutoKolic(TxtVoDec(txtCena2.Text), TxtVoDec(txtKolic2.Text), TxtVoDec(txtKaloProc.Text))

        Return True

    End Function

    Private Sub NabCenaVoProdCena()

        Dim ProdC As Decimal
        Dim NabVredZadCena As Decimal
        Dim KoefVoProdVred As Decimal
        Dim dPosnPoresStapka As Decimal


        If lblDPOsn2.Text.Trim = "" Then
            dPosnPoresStapka = 0
        Else
            dPosnPoresStapka = Convert.ToDecimal(lblDPOsn2.Text)
        End If


        ' The factor depends on whether document and stock prices both include tax. Same state: 1.
        ' Document with tax, stock without: divide, so 118 at 18% gives 100. Document without,
        ' stock with: multiply, so 100 gives 118.
        If chkSoDanokTros.CheckState = chkMagSoDanokTros.CheckState Then
            KoefVoProdVred = 1
        ElseIf chkSoDanokTros.CheckState = CheckState.Checked Then
            KoefVoProdVred = 1 / (1 + (dPosnPoresStapka) / 100)
        Else
            KoefVoProdVred = 1 + (dPosnPoresStapka) / 100
        End If

        If txtCena2.Text.Trim = "" Then
            NabVredZadCena = 0
        Else
            NabVredZadCena = Convert.ToDecimal(txtCena2.Text)
        End If

        ProdC = NabVredZadCena * KoefVoProdVred
        txtPCena2.Text = ProdC.ToString(bPCenaFormat)

    End Sub

    ''' <summary>
    ''' Resets the predefined-price state, then reloads it for configurations "D", "C" and "K" when
    ''' an org unit is entered. Only "D" and "C" keep fixed-price options, and "K" forces Nikoja.
    ''' </summary>
    Private Sub PredvCeniVidi()

        Dim TipCen As String

        Dim NetoVleziPred As String, NetoVleziPredM As String


        Dim KonfC As String, SoCen As Boolean

        KonfC = TekParam.KonfICeni


        TipCen = ""
        NetoVleziPred = "" : NetoVleziPredM = ""
        SoCen = False

        bPredvidenaCena = UnvMater.FiksniCeni.Nikoja
        bPredvidenaCenaM = UnvMater.FiksniCeni.Nikoja


        bVleziCena = ""
        bVleziCenaM = ""

        If KonfC = "D" OrElse KonfC = "C" OrElse KonfC = "K" Then

            If txtSifOETros.Text.Trim <> "" Then
                If UnvMater.DajKoiCeniIMoze(txtSifDok.Text, txtSifOETros.Text, "", _
                    NetoVleziPred, NetoVleziPredM, TipCen, bVleziCena, bVleziCenaM) = True Then

                    If NetoVleziPred <> "" Then
                        If KonfC = "D" OrElse KonfC = "C" Then
                            bPredvidenaCena = UnvMater.NajdiFixOpc(NetoVleziPred)
                        End If
                    End If
                    If NetoVleziPredM <> "" Then
                        If KonfC = "D" OrElse KonfC = "C" Then
                            bPredvidenaCenaM = UnvMater.NajdiFixOpc(NetoVleziPredM)
                        End If
                    End If

                    If TipCen = "N" Then SoCen = True
                End If
            End If

            If KonfC = "K" Then
                bPredvidenaCena = UnvMater.FiksniCeni.Nikoja
                bPredvidenaCenaM = UnvMater.FiksniCeni.Nikoja
            End If

        End If

        ' Makes the price column read-only when the price entry flag from DajKoiCeniIMoze is "N".
        If bVleziCena = "N" Then
            lstStavki2.PoleSetReadOnly("cena", True)
        Else
            lstStavki2.PoleSetReadOnly("cena", False)
        End If


        ' A price type of "N" marks the org unit and document type pair as not allowed, and the
        ' current action is cancelled. DoEvents lets pending window messages run before the
        ' message box appears.
        If SoCen Then
            Application.DoEvents()
            MsgBox("Nedozvolena kombinacija ORG/TIPDOK")
            MojDokRabNal.PostaviCepnatKogaVekeMoras(False)
            Ponisti_Akc(True)
        End If

    End Sub


    Private Sub PrikZaliha(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)

        Dim wNeto As DaNe
        wNeto = DaNe.Ne

        ' The stock report shows net values when the document price includes tax.
        If chkSoDanokTros.Checked Then
            wNeto = DaNe.Da
        End If

        IzvMater.ZalihaTek("E", txtSifOETros.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, wNeto, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")

    End Sub

    ''' <summary>
    ''' Both results are rounded to four places. For example, price 50, quantity 10 and 2% gives 51
    ''' in lblNetoCena and 10.2 in lblBrutoKolic.
    ''' </summary>
    Private Sub PrikNetoCenaBrutoKolic(ByVal Cena As Decimal, ByVal Kolic As Decimal, ByVal ProcKalo As Decimal)
        Dim DoKalo As Decimal
        Dim OdKalo As Decimal

        DoKalo = Math.Round(Cena * (1 + ProcKalo / 100), 4)
        OdKalo = Math.Round(Kolic * (1 + ProcKalo / 100), 4)

        lblBrutoKolic.Text = OdKalo.ToString
        lblNetoCena.Text = DoKalo.ToString
    End Sub

End Class
