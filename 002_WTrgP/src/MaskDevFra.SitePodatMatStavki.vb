' Part of the foreign-currency invoice form: it loads article data and prices into an array of
' invoice items, keeps the form's document object in step with edited fields, totals the item grid
' and prints the invoice with its extra documents. SitePodatMatStavki fills each item from the
' article lookup and can then take prices from a linked order. Grid navigation calls
' NajdiDodPolinja, PrikDodPolinja and PrikSumi, and PrikSumi calls IznosRed once per row. The grid
' flag bGridAktiven is set by NapredStavki and NazadStavki and is read by the key handler to
' decide which shortcuts work. Most Validated handlers copy one control value into MojDevFra.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Font
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports WTrg

Partial Public Class MaskDevFra
    Inherits MaskOpst

    ''' <summary>
    ''' Fills name, unit, tax and prices on each item in place. A Nothing array is ignored.
    ''' </summary>
    Public Sub SitePodatMatStavki(ByVal Stavkite() As DevFraStavki)
        If Stavkite Is Nothing Then Exit Sub

        Dim KrajStavki As Integer = UBound(Stavkite)
        Dim I As Integer
        Dim j As Integer

        Dim VrednostStavka As Decimal


        Dim com As New SqlClient.SqlCommand

        Dim CenaSoDDV As String = "N"
        Dim KalkulPoMPCena As String = "N"

        Dim podT As String
        Dim PodatokTar As Decimal
        Dim sif_tar As String
        Dim EdMera As String
        Dim ImeArt As String

        For I = 0 To KrajStavki
            ' If the lookup fails, the whole method returns at once. Earlier items keep their new
            ' values, later items stay untouched and the order-price step at the end is skipped.
            If Not NajdiCeniITar(txtSifOE.Text, Stavkite(I).StSifra_Art, VrednostStavka, sif_tar, PodatokTar, ImeArt, EdMera, podT) Then
                Exit Sub
            End If
            Stavkite(I).StEdMera = EdMera
            Stavkite(I).StImeArt = ImeArt


            ' Discount and currency price start at zero for each item, so a price comes only from
            ' the tender lookup below or from the linked order.
            Stavkite(I).StUces = 0
            Stavkite(I).StDevCena = 0

            ' The tender price is looked up only when a customer code is entered and
            ' CeniKomintTend is "D" or "2". VidiTendCena writes into StDevCena by reference.
            If txtSifKup.Text <> "" Then
                If CeniKomintTend = "D" Or CeniKomintTend = "2" Then
                    Call VidiTendCena(Stavkite(I).StDevCena, Stavkite(I).StSifra_Art, com)
                End If
            End If

            Stavkite(I).StMagCena = VrednostStavka

            ' CenaSoDDV is set to "N" above, so when the lookup reports a tax-inclusive price
            ' (podT "D") the tax is taken out. For example, 118 at a rate of 18 gives 118 / 1.18 =
            ' 100.
            If podT = "D" And CenaSoDDV = "N" Then
                Stavkite(I).StMagCena = VrednostStavka / (1 + PodatokTar / 100)
            ElseIf podT = "N" And CenaSoDDV = "D" Then
                Stavkite(I).StMagCena = VrednostStavka * (1 + PodatokTar / 100)
            End If

            'Vo slucaj na planski cenovnik
            If MojDevFra.VleciPlanskaC = "D" Then
                Dim PCena As Decimal = 0
                Dim PCenaSoDDV As String = "D"
                Call NajdiPlanskaCena(txtSifOE.Text, Stavkite(I).StSifra_Art, txtDatDok.Value, PCena, PCenaSoDDV)
                If PCenaSoDDV = "D" Then
                    PCena = PCena / (1 + PodatokTar / 100)
                End If
                Stavkite(I).StMagCena = PCena
            End If

            Stavkite(I).StPOsn = PodatokTar
            Stavkite(I).StPTar = sif_tar

            ' Resets the remaining descriptive fields so no values carry over from an earlier fill
            ' of the same array.
            Stavkite(I).STImeMat = ""
            Stavkite(I).StEdMera = EdMera
            Stavkite(I).StDobav = ""
            Stavkite(I).StImeDobav = ""
            Stavkite(I).STSifBoja = ""
            Stavkite(I).STimeBoja = ""
            Stavkite(I).STSifVelic = ""
            Stavkite(I).StImeVelic = ""
            Stavkite(I).STKontrSer = ""
            Stavkite(I).StTezina = 0
            Stavkite(I).SDaliVoIzjava = ""
            Stavkite(I).STEdmSto = ""


        Next I

        ' The order prices are copied only when all three references to the linked order are
        ' filled in. The ParcZatvNar flag is then set whether or not the order loads.
        If MojDevFra.RealOe <> "" And MojDevFra.RealDok <> "" And MojDevFra.RealBroj <> "" Then
            MojDevFra.ParcZatvNar = "D"
            Dim Bnar As New BazaDevNar
            Dim gr As Greski
            If Bnar.Podigni(MojDevFra.RealOe, MojDevFra.RealDok, MojDevFra.RealBroj, PodigniOpcii.Postoecki, gr) = True Then
                ' For each order line, every item with the same article code takes its currency
                ' price. If an article appears on several order lines, the last of those lines
                ' wins.
                For j = 0 To UBound(Bnar.MatDevNarStavki)
                    For I = 0 To UBound(Stavkite)
                        If Stavkite(I).StSifra_Art = Bnar.MatDevNarStavki(j).StSifra_Art Then
                            Stavkite(I).StDevCena = Bnar.MatDevNarStavki(j).StDevCena
                        End If
                    Next
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' Stores the trimmed code, then shows the object's Broj_nal in the number box.
    ''' </summary>
    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        MojDevFra.Sifra_nal = txtSifNal.Text.Trim
        txtBrNal.Text = MojDevFra.Broj_nal.ToString
    End Sub

    Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MojDevFra.KojaSmetka = txtKojaSmetka.Text
    End Sub

    Private Sub txtVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozilo.Validated
        MojDevFra.Vozilo = txtVozilo.Text
    End Sub

    Private Sub txtSwift_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSwift.Validated
        MojDevFra.Swift = txtSwift.Text
    End Sub

    Private Sub txtKoleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoleti.Validated
        ' The numeric fields below pass through TxtVoDec before they are stored on the document
        ' object.
        MojDevFra.Koleti = TxtVoDec(txtKoleti.Text)
    End Sub

    Private Sub txtPaleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPaleti.Validated
        MojDevFra.Paleti = TxtVoDec(txtPaleti.Text)
    End Sub

    Private Sub txtBruto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBruto.Validated
        MojDevFra.Bruto = TxtVoDec(txtBruto.Text)
    End Sub

    Private Sub txtNeto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeto.Validated
        MojDevFra.Neto = TxtVoDec(txtNeto.Text)
    End Sub

    Private Sub txtStorno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStorno.Validated
        MojDevFra.Storno = txtStorno.Text
    End Sub

    Private Sub txtParitet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParitet.Validated
        MojDevFra.Paritet = txtParitet.Text
    End Sub

    ''' <summary>
    ''' The currency code is always stored. An exchange rate is proposed only for a document still
    ''' in the DefiniranNov state, so rates on existing documents are not overwritten.
    ''' </summary>
    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated

        MojDevFra.KojaVal = txtSifVal.Text.Trim

        If txtSifVal.Text <> "" Then
            If MojDevFra.SostObj = SostDataObj.DefiniranNov Then
                Dim KursDen As Decimal = 0
                Dim OznM As Decimal = 0
                Dim OznS As Decimal = 0
                ' The rate is taken for the document date. A result of 0 leaves the rate box as it
                ' is.
                KursDen = BazaKrsVaznost.DajKursZaDatum(txtSifVal.Text, txtDatDok.Value, 0, 0, 0)
                If KursDen <> 0 Then
                    txtKurs.Text = KursDen.ToString
                End If
            End If
        End If
    End Sub

    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojDevFra.Kurs = Konv.TxtVoDec(txtKurs.Text)

    End Sub

    ''' <summary>
    ''' After the due-days box is edited, the due date is computed from the days, and then the days
    ''' are stored.
    ''' </summary>
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        Call PresmDospevanje(True)
        MojDevFra.Rok_Dosp = TxtVoInt(txtRok.Text)
    End Sub

    ''' <summary>
    ''' After the due date is edited, the days are computed back from the date, and then those days
    ''' are stored.
    ''' </summary>
    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        Call PresmDospevanje(False)
        MojDevFra.Rok_Dosp = TxtVoInt(txtRok.Text)
    End Sub
    ''' <summary>
    ''' True gives date = document date + days, for example 30 days on the first of a month gives
    ''' the 31st. False gives days = number of days from the document date to the due date, and that
    ''' can be negative.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = Convert.ToString(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatum_dosp.Value))
        End If

    End Sub

    Private Sub txtBrDevF_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDevF.Enter
        ' A new number is suggested only when the current one converts below 1 and an org unit is
        ' set, so a number already entered is kept.
        If TxtVoInt(txtBrDevF.Text) < 1 And txtSifOE.Text <> "" Then txtBrDevF.Text = MojDevFra.SledenBroj(cn)

    End Sub

    Private Sub txtSifra_kor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKlient.Validated
        MojDevFra.Sifra_Kor = Convert.ToString(txtSifKlient.Text)
    End Sub

    ''' <summary>
    ''' Loads the base percentage for the entered tariff code through a stored procedure on the
    ''' shared connection cn.
    ''' </summary>
    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDSifTar.Validated
        Dim dr As SqlClient.SqlDataReader
        Try

            Dim com As New SqlClient.SqlCommand
            With com
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", txtDSifTar.Text))

                dr = .ExecuteReader
            End With

            With dr
                ' If more than one row comes back, the last row's procosn stays in the label.
                While .Read()
                    lblDPOsn.Text = Convert.ToString(.Item("procosn"))
                End While
                .Close()
            End With

        Catch ex As Exception

            ' The inner Try hides any error from closing the reader, including when the reader was
            ' never opened.
            Try
                MessageBox.Show(ex.Message)
                dr.Close()
            Catch

            End Try
        End Try
        ' This runs even after an error. The grid and the detail boxes then get the typed code
        ' with whatever the label already held.
        lstStavki.Stavi("ptar", txtDSifTar.Text)
        lstStavki.Stavi("posn", lblDPOsn.Text)
        txtSifTar.Text = txtDSifTar.Text
        txtPOsn.Text = lblDPOsn.Text
    End Sub

    ''' <summary>
    ''' Runs when the article field is left. It loads the article's extra fields, sets the discount
    ''' default and then shows them.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        NajdiRabat()


        PrikDodPolinja()

        Return True
    End Function
    ''' <summary>
    ''' An empty article clears the discount. A discount of zero is replaced by the general discount
    ''' from txtGenUces. A non-zero value is kept.
    ''' </summary>
    Private Sub NajdiRabat()
        If txtSifArt.Text.Trim = "" Then
            txtUces.Text = ""
        Else
            If TxtVoDec(txtUces.Text.Trim) = 0 Then
                txtUces.Text = txtGenUces.Text
            End If
        End If

    End Sub

    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' Moving to another grid row reloads that row's article fields and recomputes packing and
    ''' totals.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PresmPakuv()
        PrikSumi()
    End Sub
    ''' <summary>
    ''' Totals go over grid rows 1 to BrojNaRedici, and the start value is the transport amount. The
    ''' currency total is rounded to bZaokrSumaDok places and both tax sums to 2 places.
    ''' </summary>
    Private Sub PrikSumi()
        Dim bKolRed As Integer = lstStavki.BrojNaRedici
        Dim I As Integer

        Dim IznosVaksoDan As Decimal
        Dim IznosVDan As Decimal
        Dim IznosSoDDV As Decimal


        Dim VkupnoIznosSoDan As Decimal = TxtVoDec(txtIznPrevoz.Text)
        Dim VkupnoIznosDanok1 As Decimal = 0
        Dim VkupnoIznosDanok2 As Decimal = 0
        Dim VkupnoTezina As Decimal = 0

        For I = 1 To bKolRed
            Dim iTezina As Decimal
            Call IznosRed(IznosVaksoDan, I, IznosVDan, IznosSoDDV, iTezina)
            VkupnoIznosSoDan = VkupnoIznosSoDan + IznosVaksoDan
            VkupnoIznosDanok1 = VkupnoIznosDanok1 + IznosVDan
            VkupnoIznosDanok2 = VkupnoIznosDanok2 + IznosSoDDV
            VkupnoTezina = VkupnoTezina + iTezina
        Next I
        VkupnoIznosSoDan = Decimal.Round(VkupnoIznosSoDan, bZaokrSumaDok)
        VkupnoIznosDanok1 = Decimal.Round(VkupnoIznosDanok1, 2)
        VkupnoIznosDanok2 = Decimal.Round(VkupnoIznosDanok2, 2)
        ' The local-currency total is the rounded currency total times the rate. For example, 1000
        ' at a rate of 61.5 gives 61500, rounded to bZaokrSumaDokDen places.
        Dim VkupnoIznosSoDanM As Decimal = Decimal.Round(VkupnoIznosSoDan * TxtVoDec(txtKurs.Text), bZaokrSumaDokDen)

        lblDevVr.Text = VkupnoIznosSoDan.ToString(bSumaFormat)
        lblDenarVr.Text = VkupnoIznosSoDanM.ToString(bSumaFormat)
        If PrikTezStavka = "D" Then
            lblTezVkupno.Text = BazaArtikl.PresmTezinaZaPrikaz(VkupnoTezina).ToString("0.00")
        End If

    End Sub
    ''' <summary>
    ''' Returns one row's tax-inclusive currency amount, its two tax parts and its weight through
    ''' ByRef parameters. A row without an article code returns all zeros.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosSoDanDevizen As Decimal, ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByRef wTezina As Decimal)
        If ObjVoStr(lstStavki.Pole("sifart", KojRed)).Trim = "" Then
            IznosSoDanDevizen = 0
            Danok1 = 0
            Danok2 = 0
            wTezina = 0
            Exit Sub
        End If
        Dim Cena As Decimal
        Dim Danok As Decimal
        Dim Kolic As Decimal
        Dim RebatPros As Decimal
        ' With both settings active, two discounts are chained and not added. 10% and 5% give (1 -
        ' 0.9 * 0.95) * 100 = 14.5%.
        If PovRabatiVoGrid = "2" And rabati3 = "3" Then
            Dim RebatPros1 As Decimal = TxtVoDec(lstStavki.Pole("uces", KojRed))
            Dim RebatPros2 As Decimal = TxtVoDec(lstStavki.Pole("ucesdod", KojRed))
            RebatPros = (1 - (1 - RebatPros1 / 100) * (1 - RebatPros2 / 100)) * 100
        Else
            RebatPros = TxtVoDec(lstStavki.Pole("uces", KojRed))
        End If

        ' When the tax checkbox is cleared, the rate is 0, so both tax parts are 0 and the amount
        ' has no tax.
        If chkSoDanok.Checked = True Then
            Danok = TxtVoDec(lstStavki.Pole("posn", KojRed))
        Else
            Danok = 0
        End If
        Dim kKoefDanok As Decimal = 1 + Danok / 100
        Kolic = TxtVoDec(lstStavki.Pole("kolic", KojRed))

        Cena = TxtVoDec(lstStavki.Pole("devcena", KojRed))


        ' The tax goes to Danok1 when the rate is above bGranDanok and to Danok2 otherwise. The
        ' other part is set to 0.
        If Danok > bGranDanok Then
            Danok2 = 0
            Danok1 = Kolic * Cena * (1 - RebatPros / 100) * Danok / 100

        Else
            Danok1 = 0
            Danok2 = Kolic * Cena * (1 - RebatPros / 100) * Danok / 100
        End If


        wTezina = ObjVoDec(lstStavki.Pole("tezina", KojRed)) * Kolic

        ' For example, quantity 2, price 50, discount 10% and tax 18% give 2 * 50 * 0.9 * 1.18 =
        ' 106.2, rounded to bZaokrStavkaDok places.
        IznosSoDanDevizen = Kolic * Cena * (1 - RebatPros / 100) * (1 + Danok / 100)
        IznosSoDanDevizen = Decimal.Round(IznosSoDanDevizen, bZaokrStavkaDok)
    End Sub

    ''' <summary>
    ''' Prints the invoice, then either the packing list and the delivery note for one company code,
    ''' or the extra documents listed in DopDokDevFakt.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim AltJ As String = TekParam.ZemiStr("devfra_altjazik")
        Dim AltJ2 As DaNe

        Dim Kol As Integer = 1
        Dim Kol1 As Integer = 1
        Kol = TekParam.F3FriFri
        AltJ2 = DaNe.Ne
        Dim bKojJaz As String = "E"
        If bFakt_Stil = "D" Then
            AltJ2 = PrasajDaliPoStilovi()
        End If

        ' The integer copy count is used as a condition here, so nothing is printed when it is 0.
        ' When devfra_altjazik is set, the user also picks the language, and an empty choice falls
        ' back to "E".
        If Kol Then
            If AltJ <> "" Then
                If Kol > 0 Then
                    If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kol, "koj-jazik", bKojJaz) Then
                        If bKojJaz = "" Then bKojJaz = "E"
                        Application.DoEvents()
                        Try
                            IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Faktura, False, Kol, UCase(bKojJaz), txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                        Catch ex As ArithmeticException
                            IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Faktura, False, Kol, UCase(bKojJaz), txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Information, resTek.GetStrRob("grespec-izl"))
                        End Try
                    End If
                End If
            Else
                If Kol > 0 Then
                    If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kol) Then
                        Application.DoEvents()
                        Try
                            IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Faktura, False, Kol, "E", txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, AltJ2, "", "N")
                        Catch ex As ArithmeticException
                            IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Faktura, False, Kol, "E", txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Information, resTek.GetStrRob("grespec-izl"))
                        End Try
                    End If

                End If
            End If
        End If
        If KojaFirma = "DALNOLIN" Then
            Kol = TekParam.F3FriFri
            Kol1 = TekParam.F3FriFri
            ' The user sets two copy counts: Kol for the packing list and Kol1 for the delivery
            ' note without values.
            If Izbor.Opcii("pec-packlist", "kolku-packl", Kol, "kolku-ispratnici", Kol1) Then
                Application.DoEvents()
                Try
                    IzvMater.PackingListAPod("P", txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Faktura, txtSifDok.Text, Kol)
                    IzvMater.FakturaKalkulacija("P", txtSifOE.Text, txtSifDok.Text, MojDevFra.Broj_DevF, "", TipObrazec.IspratnicaBezVrednost, False, DaNe.Ne, Kol1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As ArithmeticException
                    IzvMater.PackingListAPod("P", txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Faktura, txtSifDok.Text, Kol)
                    IzvMater.FakturaKalkulacija("P", txtSifOE.Text, txtSifDok.Text, MojDevFra.Broj_DevF, "", TipObrazec.IspratnicaBezVrednost, False, DaNe.Ne, Kol1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, resTek.GetStrRob("grespec-izl"))
                End Try
            End If
        Else
            ' Each marker in DopDokDevFakt ("*I", "*Q", "*C", "*D") prints its own document. The
            ' copy count is reset before each one, so one choice does not carry into the next. The
            ' "*D" document uses language "M", and the others use "E".
            If DopDokDevFakt <> "" Then
                Kol = TekParam.F3FriFri
                If DopDokDevFakt.IndexOf("*I") > -1 Then
                    If Izbor.Opcii("pecati", "kolku-izjavi", Kol, "") Then
                        Application.DoEvents()
                        IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Izjava, False, Kol, "E", txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                    End If
                End If
                Kol = TekParam.F3FriFri
                If DopDokDevFakt.IndexOf("*Q") > -1 Then
                    If Izbor.Opcii("pecati", "kolku-sertif", Kol, "") Then
                        Application.DoEvents()
                        IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.QualCertif, False, Kol, "E", txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                    End If
                End If
                Kol = TekParam.F3FriFri
                If DopDokDevFakt.IndexOf("*C") > -1 Then
                    If Izbor.Opcii("pecati", "kolku-potv", Kol, "") Then
                        Application.DoEvents()
                        IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.ConfirmStatement, False, Kol, "E", txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                    End If
                End If
                Kol = TekParam.F3FriFri
                If DopDokDevFakt.IndexOf("*D") > -1 Then
                    If Izbor.Opcii("pecati", "kolku-dekl", Kol, "") Then
                        Application.DoEvents()
                        IzvMater.DevFra("P", Me.txtSifOE.Text, MojDevFra.Broj_DevF, TipObrazec.Deklaracija, False, Kol, "M", txtSifDok.Text, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, Izvestai.DaNe.Ne, "", "N")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the form's KeyDown, not the grid's. F4 and F7 are marked handled even when the grid
    ''' is not active, so they do nothing outside it.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If bGridAktiven = True Then
                PrikKartica(sender, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F12 Then
            If Me.ActiveControl Is txtKolic OrElse Me.ActiveControl Is txtDevCena Then
                Me.ActiveControl = SlobTekstUsl
                e.Handled = True
            ElseIf Me.ActiveControl Is SlobTekstUsl Then
                Me.ActiveControl = txtKolic
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.F9 AndAlso e.Alt = False Then

            If bGridAktiven = True Then
                e.Handled = True
            Else
                If PrevzRealNar = "D" Then
                    PrevzOdRealNarAct()
                    e.Handled = True
                End If
            End If
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven = True Then
                PrikSiteOeZaliha(sender, Nothing)
            End If
            e.Handled = True
        ElseIf (e.KeyCode = Keys.T And e.Alt = True) OrElse (e.KeyCode = Keys.D And e.Alt = True) Then
            If SlobTekstRasiren = True Then
                ToggleDefKontrola(False)
            Else
                Call OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.G And e.Alt = True Then
            If SlobTekstRasirenG = True Then
                ToggleDefKontrola(False)
            Else
                Call OdiVoSlobTekstG(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And e.Alt = False Then
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.I And e.Alt Then
            If bGridAktiven = True Then
                VmetniRed()
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Inserts an empty row at the current grid row, refreshes the grid from its list and puts
    ''' focus on the article code so the row can be filled.
    ''' </summary>
    Private Sub VmetniRed()
        lstStavki.InsertRedica(lstStavki.TekovnaRedica)
        lstStavki.OsveziOdLista()
        Me.ActiveControl = txtSifArt
    End Sub
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bOrgEd As String = txtSifOE.Text.Trim

        ' Izbor.Opcii lets the user change bOrgEd. A blank answer falls back to the form's org
        ' unit.
        If Izbor.Opcii("KartArt", "OrgEd", bOrgEd, "OrgEd", 3) = True Then
            If bOrgEd.Trim = "" Then bOrgEd = txtSifOE.Text.Trim
            Dim bEkranPec As String

            ' EkranDef "D" sends the card to "G", and any other value sends it to "E".
            If TekParam.EkranDef = "D" Then
                bEkranPec = "G"
            Else
                bEkranPec = "E"
            End If

            IzvMater.KarticaArt(bEkranPec, bOrgEd, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)

        End If

    End Sub
    ''' <summary>
    ''' Needs an article code. With none, it beeps and opens nothing.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sArtikl As String = txtSifArt.Text.Trim
        Dim sImeArt As String
        If sArtikl = "" Then
            Beep()
            Exit Sub
        End If
        sImeArt = txtImeArt.Text.Trim
        Dim W As New PrikZalSiteOe(sArtikl, sImeArt)

        W.ShowDialog()
    End Sub

    ''' <summary>
    ''' Moves the item panel back only when item viewing is on and the grid is active. Otherwise
    ''' nothing changes.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If bGledajStavki = True Then
            If bGridAktiven = True Then
                Call NazadStavki()
            Else
                Exit Sub
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shrinks the item panel to its lower strip and marks the grid inactive. This turns off the
    ''' grid-only shortcuts.
    ''' </summary>
    Private Sub NazadStavki()
        pnlStavki.Location = New Point(0, 435)
        pnlStavki.Size = New Size(wSirPnl, 95)
        pnlStavki.BringToFront()
        bGridAktiven = False
    End Sub
    ''' <summary>
    ''' Enlarges the item panel, marks the grid active and refreshes the totals. A column width of 0
    ''' together with read-only hides the alternative-quantity and supplier columns when the
    ''' document does not use them.
    ''' </summary>
    Private Sub NapredStavki()
        pnlStavki.Location = New Point(0, 241)
        pnlStavki.Size = New Size(wSirPnl, 275)
        pnlStavki.BringToFront()
        bGridAktiven = True
        PrikSumi()

        If MojDevFra.AltKolicDali = "D" Then
            lstStavki.PoleSetSirina("altkolic", 55)
            lstStavki.PoleSetReadOnly("altkolic", False)
        Else
            lstStavki.PoleSetSirina("altkolic", 0)
            lstStavki.PoleSetReadOnly("altkolic", True)
        End If

        If MojDevFra.DobavStavrKoga = "I" Then
            lstStavki.PoleSetSirina("dobav", 70)
            lstStavki.PoleSetReadOnly("dobav", False)
            lstStavki.PoleSetSirina("dobavime", 150)
            lstStavki.PoleSetSirina("pcena", 0)
            lstStavki.PoleSetSirina("imeart", 250)
        Else
            lstStavki.PoleSetSirina("dobav", 0)
            lstStavki.PoleSetReadOnly("dobav", True)
            lstStavki.PoleSetSirina("dobavime", 0)
        End If

    End Sub
    ''' <summary>
    ''' The Enter and Leave handlers for the three free-text boxes call their layout routines with
    ''' True on entry and False on exit.
    ''' </summary>
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekstG_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Enter
        SlobTekstLokG(True)
    End Sub
    Private Sub SlobTekstUsl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Enter
        SlobTekstLokUsl(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub
    Private Sub SlobTekstG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Leave
        SlobTekstLokG(False)
    End Sub
    Private Sub SlobTekstUsl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Leave
        SlobTekstLokUsl(False)
    End Sub

End Class
