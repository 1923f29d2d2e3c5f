' Handles printing of the current document, the form's shortcut keys, growing and shrinking of the
' two free-text boxes, quantity and packing conversions when fields are left, price derivation
' with tax adjustment, loading a customer's sites into lstObj, and checks of allowed org units and
' document types. The pieces share form state: MojIspr and DGen hold the document and its
' generator settings, and bGridAktiven records whether focus belongs to the item entry area. The
' *_Vlez functions store a field's value on entry in bBeseKolic or bBeseAltKolic. The matching
' *_Izlez functions compare against that stored value, so the entry function must run first.
Imports System.Data.SqlClient

Partial Public Class MaskDGen
    Inherits MaskOpst

    'deklaracija na kontrolite od Masklata



    Protected Overrides Sub PecatiTekObjekt()

        ' KolkuKolku starts at one copy, and DGen.Obrazec1Kolku replaces it only when positive, so
        ' a configured zero or negative still proposes one copy; the KolkuKolku > 0 test further
        ' down guards the actual print call.
        Dim KolkuKolku As Integer = 1, TKolkuKolku As Integer
        Dim TekDokPec, TekSDok, TekSifDok, TekBroj As String
        Dim TekObrazec As TipObrazec
        Dim bPecatiBezDan As DaNe

        TKolkuKolku = DGen.Obrazec1Kolku
        If TKolkuKolku > 0 Then
            KolkuKolku = TKolkuKolku
        End If
        ' bPecatiBezDan is Da only for MojIspr.Obrazec "M" and is passed to every
        ' FakturaKalkulacija call below, including the second form.
        If MojIspr.Obrazec = "M" Then
            bPecatiBezDan = DaNe.Da
        Else
            bPecatiBezDan = DaNe.Ne
        End If

        ' Only the first form depends on this dialog returning True; the fiscal step and the
        ' second form below run whatever it returns.
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuKolku) Then
            ' Default form and org unit: a transfer prints a Priemnica for the receiving unit
            ' SifraPrimTros, VlIzlez1 "V" prints a Priemnica for Sifra_OeTros, and anything else
            ' prints a Trebuvanje for Sifra_OeTros.
            If DGen.DaliPrenosnica Then
                TekObrazec = TipObrazec.Priemnica
                TekSDok = MojIspr.SifraPrimTros
            ElseIf MojIspr.VlIzlez1 = "V" Then
                TekObrazec = TipObrazec.Priemnica
                TekSDok = MojIspr.Sifra_OeTros
            Else
                TekObrazec = TipObrazec.Trebuvanje
                TekSDok = MojIspr.Sifra_OeTros
            End If
            ' A non-blank Obrazec1Pec overrides the default form; for a transfer the org unit
            ' switches from SifraPrimTros to Sifra_OeTros only when UnvMater.IzlObrazec accepts
            ' the configured form.
            TekDokPec = DGen.Obrazec1Pec.Trim
            If TekDokPec <> "" Then
                TekObrazec = UnvMater.ObrazecVoKod(TekDokPec)
                If (DGen.DaliPrenosnica AndAlso UnvMater.IzlObrazec(TekObrazec)) Then 'ako e TEK od Prenosnica, a pecati obrazecVIZ
                    TekSDok = MojIspr.Sifra_OeTros
                End If
            End If
            TekSifDok = MojIspr.Sifra_Dok_Tros
            TekBroj = MojIspr.BrojDokDok

            ' Lets pending window messages run before the possibly long print call starts.
            System.Windows.Forms.Application.DoEvents()
            If KolkuKolku > 0 Then
                Try
                    ' DvaDok goes through DvaDokZaedno, which takes no copy count; every other
                    ' form goes through FakturaKalkulacija with KolkuKolku copies.
                    If TekObrazec = TipObrazec.DvaDok Then
                        IzvMater.DvaDokZaedno("P", TekSDok, TekSifDok, TekBroj)
                    Else
                        IzvMater.FakturaKalkulacija("P", TekSDok, TekSifDok, TekBroj, "", TekObrazec, False, bPecatiBezDan, KolkuKolku, KojaCena.Osnovna, KojaCena.Osnovna, Chr(88), DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                Catch nasl As ArithmeticException
                    ' An ArithmeticException makes the same call run once more; an exception from
                    ' this second attempt is not caught here and leaves the method.
                    If TekObrazec = TipObrazec.DvaDok Then
                        IzvMater.DvaDokZaedno("P", TekSDok, TekSifDok, TekBroj)
                    Else
                        IzvMater.FakturaKalkulacija("P", TekSDok, TekSifDok, TekBroj, "", TekObrazec, False, bPecatiBezDan, KolkuKolku, KojaCena.Osnovna, KojaCena.Osnovna, Chr(88), DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                Catch exc As Exception
                    ' Any other failure is only shown, and the method goes on to the fiscal step.
                    MsgBox(exc.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            End If
        End If
        ' The fiscal step has its own Try so that a failure there shows Msg.Por("grpecfisk") and
        ' still lets the second form print.
        Try
            Dim DefNacinPec As String = TekParam.ZemiStr("Fisc_DefPec")

            ' A fiscal receipt is offered only when VlIzl is "I" and DaliFisc is "V".
            If MojIspr.VlIzl = "I" AndAlso MojIspr.DaliFisc = "V" Then 'Fiskalet e samo za izlez
                Dim TekaNaPoq As DaNe = DaNe.Ne

                ' Fisc_DefPec "D" preselects yes in the prompt; any other value preselects no.
                If DefNacinPec = "D" Then 'Default e Pecatij
                    TekaNaPoq = DaNe.Da
                End If
                If Msg.Norrelor("pec-fisc", TekaNaPoq) Then
                    IzvFiscGeneralen.FiscSmetka(MojIspr.Sifra_OeTros, MojIspr.Sifra_Dok_Tros, MojIspr.BrojDokDok, False)
                End If
            End If
        Catch e As Exception
            Msg.Por("grpecfisk")
        End Try

        ' A second form prints only when Obrazec2Pec is ISP or ISB. Its copy count is taken from
        ' Obrazec2Kolku without the fallback to one, and this block has no Try, so its exceptions
        ' reach the caller.
        Dim ImaKnigov As String = Me.DGen.Obrazec2Pec.Trim
        If ImaKnigov = "ISP" OrElse ImaKnigov = "ISB" Then
            KolkuKolku = Me.DGen.Obrazec2Kolku
            ' Form, unit, type and number are set again because the first block may have been
            ' skipped and left them unassigned.
            TekObrazec = UnvMater.ObrazecVoKod(ImaKnigov)
            TekSDok = MojIspr.Sifra_OeTros
            TekSifDok = MojIspr.Sifra_Dok_Tros
            TekBroj = MojIspr.BrojDokDok

            If Izbor.Opcii("pec-dokumenti", "kolku-ispratnici", KolkuKolku) Then
                System.Windows.Forms.Application.DoEvents()
                If KolkuKolku > 0 Then
                    IzvMater.FakturaKalkulacija("P", TekSDok, TekSifDok, TekBroj, "", TekObrazec, False, bPecatiBezDan, KolkuKolku, KojaCena.Osnovna, KojaCena.Osnovna, Chr(88), DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each handled key sets e.Handled even when its action is skipped, so F4 and F7 are consumed
    ''' while the grid is inactive.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F4 without Alt opens the article card only while bGridAktiven is True.
        If e.KeyCode = System.Windows.Forms.Keys.F4 AndAlso Not e.Alt Then 'Kartica
            If bGridAktiven Then
                PrikKartica(Me.txtSifOETros.Text.Trim, Me.txtSifArt.Text.Trim)
            End If
            e.Handled = True
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F7 Then 'Lager soostojba za MalOE i Arikl 
            If bGridAktiven Then
                PrikSiteOeZaliha(Me.txtSifArt.Text.Trim, Me.txtImeArt.Text.Trim)
            Else
                PrevzOdProfraAct()
            End If
            e.Handled = True
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F6 And Not e.Alt Then 'DefKontr
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = System.Windows.Forms.Keys.T And e.Alt Then 'slobtekst
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = System.Windows.Forms.Keys.G And e.Alt Then 'slobtekst
            If SlobTekstRasirenG Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekstG(Nothing, Nothing)
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)
        ' The article card opens only when the options dialog confirms. Its first argument is "G"
        ' when TekParam.EkranDef is "D" and "E" otherwise.
        If Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) Then
            Dim bPecClen As String
            If TekParam.EkranDef = "D" Then
                bPecClen = "G"
            Else
                bPecClen = "E"
            End If
            IzvMater.KarticaArt(bPecClen, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
        ' A blank article code gives a beep instead of opening the modal stock dialog.
        If wSifArt = "" Then
            Beep()
        Else
            Dim Zalihi As New PrikZalSiteOe(wSifArt, wImeArt)
            Zalihi.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' The Enter and Leave handlers keep SlobTekstRasiren and SlobTekstRasirenG in step with the
    ''' box sizes, which the Alt+T and Alt+G handling relies on.
    ''' </summary>
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub

    Private Sub SlobTekstG_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Enter
        SlobTekstLokG(True)
    End Sub

    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    Private Sub SlobTekstG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Leave
        SlobTekstLokG(False)
    End Sub

    ''' <summary>
    ''' When expanded, both boxes take the same 765x205 area at (16,100) and come to the front. When
    ''' shrunk, SlobTekst goes to (650,30) and SlobTekstG to (650,170), both 170x70 and sent back.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            Me.SlobTekst.Location = New System.Drawing.Point(16, 100)
            Me.SlobTekst.Size = New System.Drawing.Size(765, 205)
            Me.SlobTekst.BringToFront()
            ' Clearing SelectionLength keeps the existing text from being selected on entry, so
            ' typing does not overwrite it.
            Me.SlobTekst.SelectionLength = 0
            Me.SlobTekstRasiren = True
        Else
            Me.SlobTekst.Location = New System.Drawing.Point(650, 30)
            Me.SlobTekst.Size = New System.Drawing.Size(170, 70)
            Me.SlobTekst.SendToBack()
            Me.SlobTekstRasiren = False
        End If
    End Sub

    Private Sub SlobTekstLokG(ByVal Rasiren As Boolean)
        If Rasiren Then
            Me.SlobTekstG.Location = New System.Drawing.Point(16, 100)
            Me.SlobTekstG.Size = New System.Drawing.Size(765, 205)
            Me.SlobTekstG.BringToFront()
            Me.SlobTekstG.SelectionLength = 0
            Me.SlobTekstRasirenG = True
        Else
            Me.SlobTekstG.Location = New System.Drawing.Point(650, 170)
            Me.SlobTekstG.Size = New System.Drawing.Size(170, 70)
            Me.SlobTekstG.SendToBack()
            Me.SlobTekstRasirenG = False
        End If
    End Sub

    ''' <summary>
    ''' These two helpers have the EventHandler shape and are called with Nothing arguments from the
    ''' key handler; setting ActiveControl fires the box's Enter handler.
    ''' </summary>
    Private Sub OdiVoSlobTekst(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ActiveControl = Me.SlobTekst
    End Sub
    Private Sub OdiVoSlobTekstG(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ActiveControl = Me.SlobTekstG
    End Sub

    ''' <summary>
    ''' The target is chosen from bGridAktiven. In toggle mode, an active grid goes to the default
    ''' control (1) and an inactive grid goes to txtSifArt (0); with DaliToggle False the side the
    ''' flag names is re-entered. For example, F6 with the grid active gives 1 and
    ''' PostaviDefControl(False).
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        Dim VPriklVoDef As Integer
        If DaliToggle Then ' Toggle
            If bGridAktiven Then
                VPriklVoDef = 1
            Else
                VPriklVoDef = 0
            End If
        Else
            If bGridAktiven Then
                VPriklVoDef = 0
            Else
                VPriklVoDef = 1
            End If
        End If
        ' The flag is cleared first and set True only on the txtSifArt path, so it is False after
        ' moving to the default control.
        bGridAktiven = False
        If VPriklVoDef = 0 Then 'Vlez vo KoriguvajDG
            Me.ActiveControl = Me.txtSifArt
            bGridAktiven = True
        ElseIf VPriklVoDef = 1 Then 'Vlez vo Default kontrola
            PostaviDefControl(False)
        End If
    End Sub

    ''' <summary>
    ''' A base price is picked by the code in bPredlKojaCena, along with whether it includes tax
    ''' ("D" or "N") in KakaCenaSoDanok, and then converted to match wBaraDan. Codes V and W and
    ''' unknown codes never assign the flag, so the final conversion is skipped for them. An unknown
    ''' code also leaves Cena as the caller passed it.
    ''' </summary>
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlCommand, ByVal OrgEdSoa As String, _
                        ByVal wSifArt As String, ByVal bPredlKojaCena As String, ByVal wBaraDan As Boolean, ByVal wDatum As Date)
        Dim PromProcDanok As Decimal
        Dim KakaCenaSoDanok As String, bTipDogovor As String
        Dim bTipCenaDog As Boolean, bProcenCenaDog As Decimal, bKojaCenaDog As String


        ' Codes 1, 2 and 3 read @dogcena, @malcena and @gotcena from selCmd with their TekParam
        ' tax flags. N reads @nabavna counted as with tax, and P reads @nnabcena counted as
        ' without tax.
        If bPredlKojaCena = "1" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
            KakaCenaSoDanok = TekParam.Cena1SoDanok
        ElseIf bPredlKojaCena = "2" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
            KakaCenaSoDanok = TekParam.Cena2SoDanok
        ElseIf bPredlKojaCena = "3" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
            KakaCenaSoDanok = TekParam.Cena3SoDanok
        ElseIf bPredlKojaCena = "N" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@nabavna").Value)
            KakaCenaSoDanok = "D"
        ElseIf bPredlKojaCena = "P" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@nnabcena").Value)
            KakaCenaSoDanok = "N"
        ElseIf bPredlKojaCena = "L" Then
            ' For L, Cena and its flag start at 0 and "D" before being handed to NajdiPlanskaCena
            ' with the unit, article and date.
            Cena = 0
            KakaCenaSoDanok = "D"
            ' samo za zbinir planska cena
            UnvMater.NajdiPlanskaCena(OrgEdSoa, wSifArt, wDatum, Cena, KakaCenaSoDanok)
        ElseIf bPredlKojaCena = "T" Then
            ' For T, the tender price for this article and customer is tried first; a zero result
            ' falls back to @malcena with the Cena2SoDanok flag.
            Cena = Konv.ObjVoDec(UnvMater.CenaTendNajdi(wSifArt, Me.txtSifra_kup.Text, wDatum, bProcenCenaDog, _
                               bTipCenaDog, bTipDogovor, bKojaCenaDog))
            KakaCenaSoDanok = "D"
            If Cena = 0 Then
                Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
                KakaCenaSoDanok = TekParam.Cena2SoDanok
            End If
        ElseIf bPredlKojaCena = "V" Then
            ' V and W do nothing when TxTipdPredlNabC is blank, leaving Cena untouched.
            If TekParam.TxTipdPredlNabC <> "" Then
                NajdiFixNabCena(Cena, KakaCenaSoDanok, selCmd)
            End If
        ElseIf bPredlKojaCena = "W" Then
            If TekParam.TxTipdPredlNabC <> "" Then
                Cena = 0
                MaskDokrStavki.OdrProvFixCenaTX(OrgEdSoa, wSifArt, Cena, "", False, True)
            End If
        ElseIf bPredlKojaCena = "Z" Then
            ' For Z, the flag is "D" only when DanCenaTros is "D" and TipdImaDanokTros is not "N".
            ' The last sale price is looked up by receiving and issuing units for a transfer, and
            ' by the customer in txtSifra_kup otherwise.
            If Me.MojIspr.DanCenaTros = "D" Then
                KakaCenaSoDanok = "D"
                If Me.MojIspr.TipdImaDanokTros = "N" Then
                    KakaCenaSoDanok = "N"
                End If
            Else
                KakaCenaSoDanok = "N"
            End If
            If Me.DGen.DaliPrenosnica Then
                UnvMater.NajdiPoslProdCenaZaOrg(Me.MojIspr.SifraPrimTros, Me.MojIspr.Sifra_OeTros, wSifArt, Cena, KakaCenaSoDanok)
            Else
                Dim NabPromPok As Decimal = 0
                UnvMater.NajdiPoslProdCenaZaKup(Me.txtSifra_kup.Text, "", wSifArt, Cena, KakaCenaSoDanok, "I", NabPromPok)
            End If
        End If
        ' The price is converted with @procosn. With 18, a with-tax price of 118 becomes 118 /
        ' 1.18 = 100 when no tax is wanted, and a net 100 becomes 118 when tax is wanted; matching
        ' flag and need leave it unchanged.
        If KakaCenaSoDanok = "D" And Not wBaraDan Then
            PromProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
            Cena = Cena / (1 + PromProcDanok / 100)
        ElseIf KakaCenaSoDanok = "N" And wBaraDan Then
            PromProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
            Cena = Cena * (1 + PromProcDanok / 100)
        End If
    End Sub

    ''' <summary>
    ''' With IstiKolic "D", the second quantity is copied into txtKolic and packing is recalculated;
    ''' it always returns True, so leaving the field is never blocked.
    ''' </summary>
    Private Function txtKolic2_Izlez() As Boolean
        If Me.DGen.IstiKolic = "D" Then
            Me.txtKolic.Text = Me.txtDrgKolic.Text

            If Me.txtSifArt.Text.Trim <> "" Then
                PresmPakuv()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The entry value lets txtKolic_Izlez tell whether the quantity was edited before it
    ''' recalculates the alternate quantity.
    ''' </summary>
    Private Function txtKolic_Vlez() As Boolean
        Me.bBeseKolic = Konv.TxtVoDec(txtKolic.Text)
        Return True
    End Function

    ''' <summary>
    ''' The entry value lets txtAltKolic_Izlez tell whether the alternate quantity was edited.
    ''' </summary>
    Private Function txtAltKolic_Vlez() As Boolean
        Me.bBeseAltKolic = Konv.TxtVoDec(Me.txtAltKolic.Text)
        Return True
    End Function


    ''' <summary>
    ''' It returns False, keeping the user in the field, only when all of these hold: the quantity
    ''' exceeds stock on an output, negative stock is not allowed, PreduprNeg is "Z", bTekSmatUsl is
    ''' not "U", and the record is DefiniranNov. Every other path returns True.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim wNeg As Decimal
        Dim bTekBroj As String
        Dim bTekSerVr As BazaDokr.KakviKontrolniBroevi
        Dim bVnesResen As String

        If Me.DGen.IstiKolic = "D" Then
            Me.txtDrgKolic.Text = Me.txtKolic.Text
        End If

        ' vo slu~aj da vo fm-DG e dodeleno pakuvanje
        bTekBroj = Me.txtSifArt.Text.Trim
        If bTekBroj <> "" Then
            PresmPakuv()
        End If
        ' The alternate quantity is recalculated only when the quantity differs from the entry
        ' value and the article factor is non-zero, and it is shown with up to three decimals.
        If TekParam.Kgr_AltKolic = "P" Then
            ' prepresmetka
            Dim NovaAlt As Decimal, NovaVnes As Decimal
            NovaAlt = Konv.TxtVoDec(Me.txtAltKolic.Text)
            NovaVnes = Konv.TxtVoDec(Me.txtKolic.Text)
            If NovaVnes <> Me.bBeseKolic AndAlso Me.bTekKoefArt.FaktorEgzakten <> 0 Then
                Me.txtAltKolic.Text = rtnZelez.Predlozi_AltKolic(Me.txtSifArt.Text, NovaVnes, Me.bTekKoefArt).ToString("0.###")
            End If
        End If

        ' Serial and control numbers are handled unless RokKontrSer is "E" or the article is
        ' blank. Sequential serials always open ResiKontrSer, random ones only when
        ' bTekRokKontrDali is "D", and control numbers are resolved from the current field text
        ' and quantity.
        If Me.DGen.RokKontrSer <> "E" AndAlso bTekBroj <> "" Then
            bTekSerVr = UnvRokKontr.TrebaKontrSer(bTekBroj, Me.bTekRokKontrDali, Me.MojIspr.DaliRokKontr)

            If bTekSerVr = BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni Then
                ResiKontrSer(bTekBroj)
            ElseIf bTekSerVr = BazaDokr.KakviKontrolniBroevi.SeriskiBroeviRandom Then
                ' sega e sekvenicajlen format i vo dialog ...
                If Me.bTekRokKontrDali = "D" Then
                    ResiKontrSer(bTekBroj)
                End If
            ElseIf bTekSerVr = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
                bVnesResen = Me.txtPloviKontrSer1.Text
                wNeg = Konv.TxtVoDec(Me.txtKolic.Text)
                UnvRokKontr.ResiKontrolenBroj(bTekBroj, Me.MojIspr.Sifra_OeTros, Me.MojIspr.VlIzl, bVnesResen, _
                                Me.MojIspr.Znak, Me.MojIspr.SostObj, wNeg, _
                                Me.MojIspr.PreduprNeg, Me.ZemiSamoPrvKontr)
                ' The resolved control number is written back into the field.
                Me.txtPloviKontrSer1.Text = bVnesResen
            End If
        End If

        ' Ako e Podatni - prodazi
        If Me.MojIspr.VlIzl = "V" OrElse Me.MojIspr.Znak < 0 Then
            Return True
        End If

        If TekParam.IzlezDozvNegZal = "D" Then
            Return True
        End If
        wNeg = Konv.TxtVoDec(Me.txtKolic.Text)
        ' The small tolerance keeps a quantity equal to stock from being flagged through rounding;
        ' with 5 in stock, 5 passes and 6 beeps.
        If CDbl(wNeg) > CDbl(Konv.TxtVoDec(Me.lblTekSost.Text)) + 0.000001 Then
            Beep()
            If MojIspr.PreduprNeg = "D" OrElse MojIspr.PreduprNeg = "Z" Then
                ' bTekSmatUsl "U" suppresses the message while keeping the beep, and PreduprNeg
                ' "D" only warns.
                If bTekSmatUsl <> "U" Then
                    Msg.Kazi("nedovolna-zaliha")
                    If MojIspr.PreduprNeg = "Z" AndAlso MojIspr.SostObj = SostDataObj.DefiniranNov Then
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function

    Private Sub PresmPakuv()
        ' Paku: ako ima pakuvanje 
        Dim veKol As Decimal
        ' The packing count is quantity divided by factor and runs only for a positive factor: 24
        ' with factor 6 shows 4 in bPakuvFormat.
        If Me.PakuvMaska = "D" AndAlso Me.bTekFaktor > 0 Then
            veKol = Konv.TxtVoDec(Me.txtKolic.Text)
            Me.txtPakuv.Text = (veKol / Me.bTekFaktor).ToString(Me.bPakuvFormat)
        End If
    End Sub

    ''' <summary>
    ''' This is the reverse of PresmPakuv: 4 packs with factor 6 set the quantity to 24. A blank
    ''' article, a non-positive factor or a non-positive pack count leaves the quantity alone.
    ''' </summary>
    Private Sub txtPakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPakuv.Validated
        Dim Pakuv As Decimal

        If Me.txtSifArt.Text.Trim = "" Then Exit Sub
        If Me.bTekFaktor <= 0 Then Exit Sub

        Pakuv = Konv.TxtVoDec(Me.txtPakuv.Text)
        If Pakuv > 0 Then
            Me.txtKolic.Text = (Pakuv * Me.bTekFaktor).ToString(Me.bKolicFormat)
        End If
    End Sub


    ''' <summary>
    ''' An edited alternate quantity recalculates txtKolic through Predlozi_Kolic, but only with
    ''' Kgr_AltKolic "P" and a non-zero factor; the result uses default formatting, not
    ''' bKolicFormat.
    ''' </summary>
    Private Function txtAltKolic_Izlez() As Boolean
        Dim AltKolic As Decimal, AltVnes As Decimal
        If TekParam.Kgr_AltKolic = "P" Then
            ' prepresmetka
            AltKolic = Konv.TxtVoDec(Me.txtAltKolic.Text)
            AltVnes = Konv.TxtVoDec(Me.txtKolic.Text)
            If AltKolic <> Me.bBeseAltKolic Then
                If Me.bTekKoefArt.FaktorEgzakten <> 0 Then
                    Me.txtKolic.Text = rtnZelez.Predlozi_Kolic(Me.txtSifArt.Text, AltKolic, Me.bTekKoefArt).ToString
                End If
            End If
        End If
        Return True
    End Function


    Private Function txtCena_Izlez() As Boolean
        ' With StaviNabcVoProd "D", the purchase price is copied unchanged into the sale price in
        ' bPCenaFormat, and no margin is applied.
        If Me.DGen.StaviNabcVoProd = "D" Then
            NabCenaVoProdCena()
        End If
        Return True
    End Function


    Private Sub NabCenaVoProdCena()
        Dim NabProcen As Decimal, ProdCena As Decimal
        NabProcen = Konv.TxtVoDec(Me.txtCena.Text)
        ProdCena = NabProcen
        Me.txtPCena.Text = ProdCena.ToString(Me.bPCenaFormat)
    End Sub

    ''' <summary>
    ''' The site controls are shown on entry, and the current customer code is kept so that
    ''' Validated can tell whether the customer changed.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Enter
        Me.lblSifra_Obj.Visible = True
        Me.lstObj.Visible = True
        Me.bBeseSifraKup = Me.txtSifra_kup.Text.Trim
    End Sub

    ''' <summary>
    ''' A blank customer code leaves the site list untouched. DrugoKomint is False only when the
    ''' code equals the one kept on entry, and the current Sifra_Obj is passed so it can be
    ''' reselected.
    ''' </summary>
    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        Dim DrugoKomint As Boolean
        With Me.MojIspr
            .Sifra_Kup = Me.txtSifra_kup.Text
            Dim TekSif As String = .Sifra_Kup.Trim
            If TekSif <> "" Then
                DrugoKomint = True
                If TekSif = Me.bBeseSifraKup Then
                    DrugoKomint = False
                End If
                ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj, DrugoKomint)
            End If
        End With
    End Sub

    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
        Me.bBeseSifraObj = Me.MojIspr.Sifra_Obj
    End Sub

    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        Me.MojIspr.Sifra_Obj = Me.lstObj.SelektiranaSifra
    End Sub

    ''' <summary>
    ''' The list is cleared first, then the customer is loaded. A customer that cannot be loaded is
    ''' treated as having no sites, which hides the list below.
    ''' </summary>
    Private Sub ZemiListaObjIDrugo(ByVal SifKup As String, ByVal SifObj As String, ByVal DrugKomint As Boolean)
        Dim ImaObj As String
        Dim oBazaK As New BazaKomint
        Dim Greski As Greski
        Dim ImaObjekti As Integer = 0

        Me.lstObj.BrisiCelaLista()

        Dim ImeObj As String = "", vRed As String
        Dim selCmd As SqlClient.SqlCommand, selStr As String
        Dim tbl As SqlClient.SqlDataReader = Nothing, OK As Boolean


        ' Vlez vo lstObj , zemi links
        If oBazaK.Podigni(SifKup, PodigniOpcii.Postoecki, Greski) Then
            With oBazaK
                ImaObj = .ImaObj
                ' With Rok_Od_Kom "D", the customer's due days go into txtRok and its Validated
                ' handler runs as if the user had typed them.
                If Me.DGen.Rok_Od_Kom = "D" Then 'rok
                    Me.txtRok.Text = .Rok_Dosp.ToString
                    txtRok_Validated(Nothing, Nothing)
                End If
            End With
        Else
            ImaObj = "N"
            vRed = ""
        End If
        ' Sites are read only for customers whose ImaObj is "D", through the stored procedure
        ' SP_PregledKObjekti.
        If ImaObj = "D" Then
            ' da vidime koj kup. objekti ima za ovoj kup.
            selCmd = New SqlClient.SqlCommand
            selStr = "SP_PregledKObjekti"
            Try
                With selCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = selStr
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    ' Pronajdi soodvetna Greska
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                    ' The rows are buffered and the reader is closed before the return value is
                    ' tested, because ADO.NET fills return values only after the reader closes.
                    tbl = .ExecuteReader(CommandBehavior.Default)
                    Dim Redovi As New System.Collections.Generic.List(Of String())
                    While tbl.Read
                        Redovi.Add(New String() {tbl.Item("Sifra_Obj").ToString, tbl.Item("ImeObj").ToString})
                    End While
                    tbl.Close()
                    ' A nonzero return value means the rows are not added, so the list stays
                    ' empty and the sites are hidden below.
                    If Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0 Then
                        OK = True
                    Else
                        OK = False
                    End If

                    If OK Then
                        For Each Red As String() In Redovi
                            vRed = Red(0)
                            ImeObj = Red(1)
                            ' vo kontrolata (ogui list box) vo koja sto se loadiraat
                            ' podatocite
                            Me.lstObj.Dodaj(vRed, ImeObj)
                            ' A site code "0" is listed but not counted, so a customer whose only
                            ' row is "0" is handled as having no sites.
                            If vRed <> "0" Then
                                ImaObjekti += 1
                            End If

                        Next
                        ' Odi na soodvetniot objekt, ne nasliluvaj
                        ' Ne menuvaj na default objektot
                        Me.lstObj.OdberiZapis(SifObj, False)
                    End If

                End With
            Catch exc As Exception
                ' On failure the exception details are shown, and the reader is closed if it was
                ' opened and is still open.
                OK = False
                MessageBox.Show(exc.GetBaseException().ToString() + " " + exc.Message)
                If TypeOf tbl Is Object Then
                    If Not tbl.IsClosed Then
                        tbl.Close()
                    End If
                End If
            End Try
        End If
        ' With at least one real site, Sifra_Obj follows the list selection. Otherwise it is
        ' cleared, a Tab keystroke moves focus forward if the list has it, and the list and its
        ' label are hidden.
        If ImaObjekti > 0 Then
            Me.MojIspr.Sifra_Obj = Me.lstObj.SelektiranaSifra
            Me.lstObj.Visible = True
            Me.lblSifra_Obj.Visible = True
        Else
            Me.MojIspr.Sifra_Obj = ""
            If Me.ActiveControl Is Me.lstObj Then
                System.Windows.Forms.SendKeys.Send(Chr(9))
            End If
            Me.lstObj.Visible = False
            Me.lblSifra_Obj.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' The field passes through UnvStr.IscistiOdChar with a space argument and is split on commas.
    ''' A blank result gives Nothing and Nema, one element gives TocnoEden, and more give Poveke; a
    ''' trailing comma, as in "01,", yields two elements and so counts as Poveke.
    ''' </summary>
    Private Function RazdeliProveri(ByVal wPole As String, ByRef wOgranic As DGenOgranic) As String()
        ' celata vo grupa ne sodrzi ; 
        Dim Reski As String() = Nothing
        Dim Slovozborovi As String = UnvStr.IscistiOdChar(wPole.Trim, " ")
        Reski = Slovozborovi.Split(","c)
        If Slovozborovi = "" Then
            Reski = Nothing
        End If
        If Reski Is Nothing OrElse UBound(Reski) < 0 Then
            wOgranic = DGenOgranic.Nema
        ElseIf UBound(Reski) = 0 Then
            wOgranic = DGenOgranic.TocnoEden
        Else
            wOgranic = DGenOgranic.Poveke
        End If
        Return Reski
    End Function

    ''' <summary>
    ''' Membership is checked only for Poveke restrictions, with an exact Array.IndexOf match; Nema
    ''' and TocnoEden pass here. The first failing code is shown and stops the check with False.
    ''' </summary>
    Private Function ProvOgranPrima() As Boolean
        If Me.DGen.DaliPrima1 = DGenOgranic.Poveke Then
            If (Array.IndexOf(Me.DGen.Prima1, Me.MojIspr.SifraPrimTros) < 0) Then
                MsgBox("Nedozvolena prima org.edinica " & Me.MojIspr.SifraPrimTros, , Nothing)
                Return False
            End If
        End If
        If Me.DGen.DaliPrima2 = DGenOgranic.Poveke Then
            If (Array.IndexOf(Me.DGen.Prima2, Me.MojIspr.SifraPrimProiz) < 0) Then
                MsgBox("Nedozvolena prima org.edinica " & Me.MojIspr.SifraPrimProiz, , Nothing)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Issuing and producing units are checked first, then both document types, each only when
    ''' restricted to several values and each stopping at the first mismatch.
    ''' </summary>
    Private Function ProvOgranOeDok() As Boolean
        If Me.DGen.DaliOrgEd1 = DGenOgranic.Poveke Then
            If (Array.IndexOf(Me.DGen.OrgEd1, Me.MojIspr.Sifra_OeTros) < 0) Then
                MsgBox("Nedozvolena org.edinica " & Me.MojIspr.Sifra_OeTros, , Nothing)
                Return False
            End If
        End If
        If Me.DGen.DaliOrgEd2 = DGenOgranic.Poveke Then
            If (Array.IndexOf(Me.DGen.OrgEd2, Me.MojIspr.Sifra_OeProiz) < 0) Then
                MsgBox("Nedozvolena org.edinica " & Me.MojIspr.Sifra_OeProiz, , Nothing)
                Return False
            End If
        End If
        If Me.DGen.DaliTipDok1 = DGenOgranic.Poveke Then
            If (Array.IndexOf(Me.DGen.TipDok1, Me.MojIspr.Sifra_Dok_Tros) < 0) Then
                MsgBox("Nedozvolen tip na dokument " & Me.MojIspr.Sifra_Dok_Tros, , Nothing)
                Return False
            End If
        End If
        If Me.DGen.DaliTipDok2 = DGenOgranic.Poveke Then
            If (Array.IndexOf(Me.DGen.TipDok2, Me.MojIspr.Sifra_Dok_Proiz) < 0) Then
                MsgBox("Nedozvolena tip na dokument " & Me.MojIspr.Sifra_Dok_Proiz, , Nothing)
                Return False
            End If
        End If
        Return True
    End Function


End Class
