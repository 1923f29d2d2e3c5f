' Validates and stores the line item being edited in a document-items editor before the cursor
' moves to another row, and hosts the editor's context menu and a few focus and report helpers.
' OdiVoNovRed first writes the editor values into the row of MojList and colours it, then runs a
' fixed chain of checks. Each check either stops the move with a message or shows a message
' through Msg.Norrelor and stops when that call returns False. OdrTekNabC, ProvDecimKolic and the
' fund check supply numbers and verdicts to that chain. SrediDesnoMeni wires one shared context
' menu to the editor fields, and its handlers open reports or move focus.
Option Strict Off
Option Explicit On

Partial Public Class MaskDokrStavki

#Region " LOKALNI PROCEDURI SO STAVKI "
    ''' <summary>
    ''' Stores the row before any check runs, so row OdRed keeps the written values even when False
    ''' is returned. The first failing check returns False, and True comes only when every check
    ''' passes.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean
        ' Runs before the row is written and before the margin checks below read lblRazlCena.
        PresmRazlCena()
        MojList.Stavi("sifra_tar", OdRed, txtSifraTar.Text)
        MojList.Stavi("procosn", OdRed, DirectCast(lblProcOsn, Control).Text)
        MojList.Stavi("imemat", OdRed, bVoForma.SlobTekstUsl.Text)

        ' Weight is stored with three decimals, e.g. 1.23456 becomes "1.235".
        MojList.Stavi("tezina", OdRed, Math.Round(bTekTezina, 3).ToString())

        Dim bTekSifraArt As String, bRedBoja As Int32
        bTekSifraArt = txtSifraArt.Text.Trim

        ' bRedBoja is reset to 0 before it goes to RStatus and then to PostaviBoja, so no colour
        ' carries over from an earlier row.
        bRedBoja = 0
        MojList.RStatus("rstatus", bRedBoja)
        MojList.PostaviBoja(bRedBoja)
        ZapisiFceAkoTreba()

        ' Rejects fractional quantities where ProvDecimKolic demands whole units.
        If Not ProvDecimKolic() Then
            Msg.Por("nedozvdeckol")
            Return False
        End If

        If Not ProvFixNabcRedica() Then Return False

        Dim bZemiSifraZa As String, bDecCena, bDecKolic As Decimal
        ' Zero-price check for Sifra_Za "1" or "3", and only when an article code is entered. A
        ' negative price, or a zero price in mode "Z", stops the move outright. A zero price in
        ' mode "N" shows a message, and the move stops when Msg.Norrelor returns False.
        If bVoForma.MozeC0Izlez = "N" Or bVoForma.MozeC0Izlez = "Z" Then
            bZemiSifraZa = bVoForma.MojDokr.Sifra_Za
            If bZemiSifraZa = "1" Or bZemiSifraZa = "3" Then
                bDecCena = Konv.TxtVoDec(txtCena.Text)
                If bDecCena <= 0 AndAlso bTekSifraArt <> "" Then
                    If bDecCena < 0 OrElse bVoForma.MozeC0Izlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        Return False
                    ElseIf Not Msg.Norrelor("nema-cena", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If

        ' Same zero-price rule for Sifra_Za "2", driven by MozeC0Vlez instead of MozeC0Izlez.
        If bVoForma.MozeC0Vlez = "N" Or bVoForma.MozeC0Vlez = "Z" Then
            If bVoForma.MojDokr.Sifra_Za = "2" Then
                bDecCena = Konv.TxtVoDec(txtCena.Text)
                If bDecCena <= 0 AndAlso bTekSifraArt <> "" Then
                    If bDecCena < 0 OrElse bVoForma.MozeC0Vlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        Return False
                    ElseIf Not Msg.Norrelor("nema-cena", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If

        ' Quantity check with the modes the other way round: "N" stops outright and "P" shows the
        ' message. A quantity of -1 stops in either mode, while 0 with "P" goes to Msg.Norrelor.
        If bVoForma.MozeK0Izlez = "N" OrElse bVoForma.MozeK0Izlez = "P" Then
            bZemiSifraZa = bVoForma.MojDokr.Sifra_Za
            If bZemiSifraZa = "1" OrElse bZemiSifraZa = "3" Then
                bDecKolic = Konv.TxtVoDec(txtKolic.Text)
                If bDecKolic <= 0 AndAlso bTekSifraArt <> "" Then
                    If bDecKolic < 0 OrElse bVoForma.MozeK0Izlez = "N" Then
                        Msg.Kazi("nema-kolic")
                        Return False
                    ElseIf Not Msg.Norrelor("nema-kolic", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If

        ' Margin warning runs only when all five conditions hold together.
        If bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.PreduprPodMarzaPren <> 0 AndAlso bTekSifraArt <> "" AndAlso bVoForma.MojDokr.OeGM = "G" AndAlso bVoForma.MojDokr.GolMaloPrim = "M" Then
            If bVoForma.PreduprPodMarzaPren > 0 Then
                ' A positive threshold is compared directly: threshold 10 with label "8.5" shows
                ' "marzata-e-samo" with "8.5 %".
                If Konv.TxtVoDec(DirectCast(lblRazlCena, Control).Text) < bVoForma.PreduprPodMarzaPren Then
                    If Not Msg.Norrelor("marzata-e-samo", DirectCast(lblRazlCena, Control).Text & " %", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            ElseIf bVoForma.PreduprPodMarzaPren < 0 Then
                ' A negative threshold is divided by 1000, so -5000 becomes -5. A label of -6 then
                ' triggers "neg-marza", while -4 does not.
                If Konv.TxtVoDec(DirectCast(lblRazlCena, Control).Text) < bVoForma.PreduprPodMarzaPren / 1000 Then
                    If Not Msg.Norrelor("neg-marza", DirectCast(lblRazlCena, Control).Text & " %", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If

        Dim bZborokPren As String
        ' Sifra_Za "2" rows get purchase-price, sale-price and fund or margin checks; every other
        ' row goes to the catalog-price branch further down.
        If bVoForma.MojDokr.Sifra_Za = "2" Then
            bZborokPren = TekParam.PreduprPromCVlez
            ' Enabled when the parameter is "D" or "V", and skipped for documents whose SamoNivel
            ' is "D".
            If bZborokPren = "D" OrElse bZborokPren = "V" Then
                If bVoForma.MojDokr.SamoNivel <> "D" Then
                    Dim BNabCBezDDV As Decimal
                    BNabCBezDDV = OdrTekNabC()
                    ' Skipped only when LanbeLor is "D" and bTekSmatUsl is "U" at the same time.
                    If TekParam.LanbeLor <> "D" OrElse bTekSmatUsl <> "U" Then
                        ' A previous price of 0 or less means nothing to compare with. With
                        ' previous 100, current 103.5 and TxMaxRazlNabc 2, the difference 3.5
                        ' exceeds 2 and the message appears.
                        If bBeseNabavnaKata > 0 Then
                            If Math.Abs(bBeseNabavnaKata - BNabCBezDDV) > TekParam.TxMaxRazlNabc Then
                                Dim msgPrethodnaCena As String = "prethodna "
                                ' Message prefix follows the screen language, and the previous
                                ' price is shown rounded to two decimals.
                                If Zemi.JazikEkr = "AL" Then msgPrethodnaCena = "cmimi fundit "
                                If Not Msg.Norrelor("smeneta-cena-nab", msgPrethodnaCena & Math.Round(bBeseNabavnaKata, 2).ToString, DaNe.Ne, True) Then Return False
                            End If
                        End If
                    End If
                End If

            End If
            bZborokPren = TekParam.PreduprPromCProd
            If bZborokPren = "D" OrElse bZborokPren = "V" Then
                If bVoForma.MojDokr.SamoNivel <> "D" AndAlso bBeseTekovnaSoa > 0 Then
                    If Math.Abs(bBeseTekovnaSoa - Konv.TxtVoDec(txtPCena.Text)) > TekParam.TxMaxRazlFixc Then
                        ' For Nabavni "P" the changed sale price is refused and txtPCena is put
                        ' back to the previous price. Otherwise the message appears only while
                        ' SegaEMarzaSite is False; when it is True the change is accepted without
                        ' a message.
                        If bVoForma.MojDokr.Nabavni = "P" Then
                            Msg.Kazi("smeneta-cena-prod")
                            txtPCena.Text = bBeseTekovnaSoa.ToString(bCenaFormat)
                            Return False
                        ElseIf Not bVoForma.SegaEMarzaSite Then
                            If Not Msg.Norrelor("smeneta-cena-prod", DaNe.Ne, True) Then Return False
                        End If
                    End If
                End If
            End If

            ' Three alternatives, and only the first that matches runs. The fund check covers
            ' codes starting with "8" when AptFondIntegr is False, or location "P" when it is
            ' True. Otherwise a minimum-margin warning runs when PreduprPodMarza and the sale
            ' price are both positive.
            If bVoForma.FixMarzaFond > 1 AndAlso bTekSifraArt <> "" AndAlso TekParam.AptFondIntegr = False AndAlso bTekSifraArt.StartsWith("8") AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then  'ako vlai magacin prodava vo perifericija fond da
                If ProvRazlCenaFond() = False Then
                    Return False
                End If
            ElseIf bVoForma.FixMarzaFond > 1 AndAlso bTekSifraArt <> "" AndAlso TekParam.AptFondIntegr = True AndAlso bTekLokacija = "P" AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then  'ako vlai magacin prodava vo perifericija fond da
                If ProvRazlCenaFond() = False Then
                    Return False
                End If
            ElseIf bVoForma.PreduprPodMarza > 0 AndAlso Konv.TxtVoDec(txtPCena.Text) > 0 Then
                If Konv.TxtVoDec(DirectCast(lblRazlCena, Control).Text) < bVoForma.PreduprPodMarza Then
                    If Not Msg.Norrelor("marzata-e-samo", DirectCast(lblRazlCena, Control).Text & " %", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        ElseIf (TekParam.CeniFixKolku <= 0 AndAlso PredvidenaCena <= 0) OrElse btnCena0.Checked Then
            Dim bDaliProvFKolku As String
            If bTekSifraArt <> "" Then
                bDaliProvFKolku = TekParam.PreduprPromKatC
                ' "I" checks every such row, "F" only Sifra_Za "1" and "P" only Sifra_Za "3". The
                ' 0.001 tolerance lets 10.0005 against 10 pass silently.
                If bDaliProvFKolku = "I" OrElse (bDaliProvFKolku = "F" AndAlso bVoForma.MojDokr.Sifra_Za = "1") OrElse (bDaliProvFKolku = "P" AndAlso bVoForma.MojDokr.Sifra_Za = "3") Then
                    If Math.Abs(Konv.TxtVoDec(txtCena.Text) - bBeseTekovnaSoaDok) > 0.001 Then
                        If Not Msg.Norrelor("smeneta-cena-prod", DaNe.Ne, True) Then Return False
                    End If

                End If
            End If
        End If

        Dim bSoKontrSer As BazaDokr.KakviKontrolniBroevi

        If bTekSifraArt <> "" Then
            bSoKontrSer = UnvRokKontr.TrebaKontrSer(bTekSifraArt, bTekRokKontrDali, bVoForma.MojDokr.DaliRokKontr)
            ' When control numbers are required and ZemiSamoPrvKontr is "D", an empty
            ' txtPloviKontrSer blocks the move.
            If bSoKontrSer = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi AndAlso bVoForma.ZemiSamoPrvKontr = "D" AndAlso txtPloviKontrSer.Text = "" Then
                Msg.Por("VnKontrBr")
                Return False
            End If

            Dim bOtstKolku As Decimal, bPorZelPellelor As String
            ' Alternative-quantity logic runs only when both the global and the document flag are
            ' "D".
            If TekParam.Kgr_AltKolic = "D" AndAlso bVoForma.MojDokr.AltKolicDali = "D" Then
                If Not rtnZelez.ProvLogic(bTekSifraArt, Konv.TxtVoDec(txtKolic.Text), Konv.TxtVoDec(txtAltKolic.Text), bOtstKolku, bPorZelPellelor, bTekZelPellelor) Then
                    ' The message shows bOtstKolku with bPorZelPellelor as the reference. The user can
                    ' still accept the row.
                    If Not Msg.Norrelor("kgr-m-ke-bide", bOtstKolku.ToString & " (ref " & bPorZelPellelor & ")", DaNe.Ne, True) Then Return False
                End If
            End If
        End If

        Dim bTekBoja As String, bTekVel As String
        If TekParam.DaliPelveLin = "D" AndAlso bTekSifraArt <> "" Then
            bTekBoja = Konv.ObjVoStr(txtSifBoja.Text)
            bTekVel = Konv.ObjVoStr(txtSifVel.Text)
            ' At least one of colour or size must be filled. Focus goes to the colour field so the
            ' user can enter it.
            If bTekBoja.Trim() = "" And bTekVel.Trim = "" Then
                Msg.Por("vnesi-boja")
                txtSifBoja.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a net purchase price from the price, discount, tax-percentage label and the
    ''' document's Kasa percentage, each applied as a factor and rounded to two decimals. Blank
    ''' fields count as 0, but non-numeric text makes Convert.ToDecimal throw.
    ''' </summary>
    Private Function OdrTekNabC() As Decimal 'ne se pocituva ovde ta fiksa, so vneseni parametri, za da go nadmine bug so focus
        Dim vCena As Decimal, vRabatProc As Decimal, vProcOsn As Decimal, vKasa As Decimal, vTekNabCBezDDV As Decimal
        If txtCena.Text.Trim = "" Then vCena = 0 Else vCena = Convert.ToDecimal(txtCena.Text)
        If txtRabat.Text.Trim = "" Then vRabatProc = 0 Else vRabatProc = Convert.ToDecimal(txtRabat.Text)
        vKasa = bVoForma.MojDokr.Kasa
        If DirectCast(lblProcOsn, Control).Text.Trim = "" Then vProcOsn = 0 Else vProcOsn = Convert.ToDecimal(DirectCast(lblProcOsn, Control).Text)
        ' Here the tax is divided out when chkSoDanok is checked. Price 118, tax 18, discount 10
        ' and Kasa 0 give 118/1.18 = 100, times 0.9 = 90.00.
        If TekParam.DM5 = "D" OrElse TekParam.UpMal OrElse bVoForma.bNabCKatArtBezDDV = "D" Then
            If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                vTekNabCBezDDV = Decimal.Round(vCena / (1 + vProcOsn / 100) * (1 - vRabatProc / 100) * (1 - vKasa / 100), 2)
            Else
                vTekNabCBezDDV = Decimal.Round(vCena * (1 - vRabatProc / 100) * (1 - vKasa / 100), 2)
            End If
        Else
            ' Here the tax factor is multiplied in when chkSoDanok is unchecked, and left out when
            ' it is checked.
            If bVoForma.chkSoDanok.CheckState <> CheckState.Checked Then
                vTekNabCBezDDV = Decimal.Round(vCena * (1 + vProcOsn / 100) * (1 - vRabatProc / 100) * (1 - vKasa / 100), 2)
            Else
                vTekNabCBezDDV = Decimal.Round(vCena * (1 - vRabatProc / 100) * (1 - vKasa / 100), 2)
            End If
        End If

        Return vTekNabCBezDDV
    End Function

    ''' <summary>
    ''' Applies only for one KojaFirma value and the units "KUT" and "PAR", compared trimmed and
    ''' upper-cased. A quantity of 2.5 rounds to 2, which differs, so it fails; 3 passes. Every
    ''' other case returns True.
    ''' </summary>
    Private Function ProvDecimKolic() As Boolean
        If TekParam.KojaFirma = "CALNOREL" Then
            Dim bTekMera As String, bTekKolic As Decimal
            bTekMera = txtEdMera.Text.Trim.ToUpper
            If bTekMera = "KUT" OrElse bTekMera = "PAR" Then
                bTekKolic = Konv.TxtVoDec(txtKolic.Text)
                If Math.Round(bTekKolic) <> bTekKolic Then Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' A row counts as empty when it lies past BrojNaRedici, has a blank article code, or has a
    ''' quantity within 0.0000001 of zero, so 0.00000005 counts as empty.
    ''' </summary>
    Private Function DaliEPrazenRed(ByVal KojRed As Int32) As Boolean
        Dim bTekKolic As Decimal, bKogaKolic As String
        If KojRed > MojList.BrojNaRedici Then Return True
        If MojList.Pole("sifra_art", KojRed).Trim = "" Then Return True
        bKogaKolic = MojList.Pole("kolic", KojRed)

        bTekKolic = Konv.TxtVoDec(bKogaKolic)
        If Math.Abs(bTekKolic) < 0.0000001 Then Return True
        Return False
    End Function

#End Region

#Region " STARTUVANJE "

    ''' <summary>
    ''' Builds the shared right-click menu and hangs the same instance on the eight editor fields.
    ''' Both stock entries are left out when the ZabraniPreglTekZal privilege returns "D".
    ''' </summary>
    Private Sub SrediDesnoMeni()
        With DesnoMeni.MenuItems
            .Add(New MenuItem("Kartica", AddressOf PrikKartica))
            .Add(New MenuItem("Kartica za komintent", AddressOf PrikSpecKart))
            If TekKorisnik.ProvPrivKonceptDefNe(Korisnik.PrivKoncept.ZabraniPreglTekZal) <> "D" Then
                .Add(New MenuItem("Zaliha", AddressOf PrikZaliha))
                .Add(New MenuItem("Zaliha po org.ed", AddressOf PrikSiteOeZaliha))
            End If
            .Add(New MenuItem("Prikaz fiksni ceni", AddressOf PrikFce))
            .Add(New MenuItem("Prebaraj po sifra artikl", AddressOf NajdiArtiklPoSifra))
            .Add(New MenuItem("Odi na stavka br.", AddressOf OdiNaStavka))
            .Add(New MenuItem("Sloboden tekst", AddressOf OdiVoSlobTekst))
        End With

        txtSifraArt.ContextMenu = DesnoMeni
        txtImeArt.ContextMenu = DesnoMeni
        txtEdMera.ContextMenu = DesnoMeni
        txtKolic.ContextMenu = DesnoMeni
        txtPakuv.ContextMenu = DesnoMeni
        txtCena.ContextMenu = DesnoMeni
        txtRabat.ContextMenu = DesnoMeni
        txtPCena.ContextMenu = DesnoMeni
    End Sub

    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As EventArgs)
        bVoForma.ActiveControl = bVoForma.SlobTekst
    End Sub

    Private Sub OdiVoSlobTekstG(ByVal sender As Object, ByVal e As EventArgs)
        bVoForma.ActiveControl = bVoForma.SlobTekstG
    End Sub

    Private Sub OdiVoSlobTekstUsl(ByVal sender As Object, ByVal e As EventArgs)
        bVoForma.ActiveControl = bVoForma.SlobTekstUsl
    End Sub

    ''' <summary>
    ''' Izbor.Opcii collects an org unit and start date, and the report opens only when it returns
    ''' True. A blank org unit falls back to the form's own. Screen mode is "G" when EkranDef is "D"
    ''' or DefKartEkrMaska is "E", and "E" otherwise. A cijafakt value of "JLK" selects the other
    ''' card report, which runs up to today.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As EventArgs)
        Dim bOdKorisnDB As String, bDatOd As String, bKakvaKartEkran As String
        bOdKorisnDB = bVoForma.txtSifra_oe.Text.Trim
        bDatOd = Zemi.PocDatKartEkr
        If Izbor.Opcii("KartArt", "OrgEd", bOdKorisnDB, "OrgEd", 3, "m-datod", bDatOd, 8) Then
            If bOdKorisnDB.Trim = "" Then bOdKorisnDB = bVoForma.txtSifra_oe.Text.Trim
            If TekParam.EkranDef = "D" OrElse Zemi.DefKartEkrMaska = "E" Then bKakvaKartEkran = "G" Else bKakvaKartEkran = "E"
            If TekParam.ZemiStr("cijafakt").Trim = "JLK" Then
                IzvMater.KartArtikalDALRENIA(bKakvaKartEkran, txtSifraArt.Text.Trim, bOdKorisnDB, Konv.ObjVoDate(bDatOd), Today, "")
            Else
                IzvMater.KarticaArt(bKakvaKartEkran, bOdKorisnDB, txtSifraArt.Text.Trim, "", bDatOd, "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Da)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only Sifra_Za "1" passes the document's Sifra_Kup with "I". Every other case passes a blank
    ''' partner with "V".
    ''' </summary>
    Private Sub PrikSpecKart(ByVal sender As Object, ByVal e As EventArgs)
        If bVoForma.MojDokr.Sifra_Za = "1" Then       'zgolemuvanje 'nabavna
            IzvMater.KarticaArtikalSamoVlez("G", "", txtSifraArt.Text.Trim, bVoForma.MojDokr.Sifra_Kup, "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "I")        'TEKOVNA GRUPA ORGED
        Else
            IzvMater.KarticaArtikalSamoVlez("G", "", txtSifraArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "V")        'TEKOVNA GRUPA ORGED
        End If
    End Sub

    ''' <summary>
    ''' Each call flips the panel. Showing it also refills it and sets bFceForsiran.
    ''' </summary>
    Private Sub PrikFce(ByVal sender As Object, ByVal e As EventArgs)
        bFcePrikazan = Not bFcePrikazan
        pnlFce.Visible = bFcePrikazan
        If bFcePrikazan Then PrikFceSite() : bFceForsiran = True
    End Sub

    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As EventArgs)
        IzvMater.ZalihaTek("E", bVoForma.txtSifra_oe.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, DaNe.Da, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub

    ''' <summary>
    ''' Beeps and does nothing without an article code. The dialog is modal and is disposed once it
    ''' closes.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As EventArgs)
        Dim SifraArt As String, ImeArt As String, ZaliForma As PrikZalSiteOe

        SifraArt = txtSifraArt.Text.Trim
        If SifraArt = "" Then
            Beep()
            Exit Sub
        End If
        ImeArt = txtImeArt.Text.Trim
        ZaliForma = New PrikZalSiteOe(SifraArt, ImeArt)
        ZaliForma.ShowDialog()
        ZaliForma.Dispose()
    End Sub

#Region " NA NIVO NA LIST ASPEKT "

    ''' <summary>
    ''' KeyPreview lets the form see key presses before the focused control does.
    ''' </summary>
    Private Sub Privremeno(ByVal VoForma As Form)
        VoForma.KeyPreview = True
    End Sub

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so this is true exactly when bAktiven and DaliToggle
    ''' differ, e.g. False and True sends focus to txtSifraArt. When they match, focus goes to the
    ''' header partner field: txtSifra_prim for Sifra_Za "3", txtSifra_kup otherwise.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        If Not bAktiven AndAlso DaliToggle OrElse bAktiven AndAlso Not DaliToggle Then
            bVoForma.ActiveControl = txtSifraArt
        Else
            If bVoForma.MojDokr.Sifra_Za = "3" Then bVoForma.ActiveControl = bVoForma.txtSifra_prim Else bVoForma.ActiveControl = bVoForma.txtSifra_kup
        End If
    End Sub

#End Region

#End Region

End Class
