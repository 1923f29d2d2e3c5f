' Copies the MojRabNal object into the form's controls, and copies each control back into that
' object when the control is validated, so later code working with the object sees what was typed.
' MojRabNal_DodeliOdObj runs when the object raises DodeliOdObj. It fills the header controls,
' rebuilds the material, labour-hour and lstStavDog lists, and then checks the order's state. It
' may cancel the action when documents are already posted, when a new order is opened in sub-mask
' "Z", or when a closed order is not allowed or not confirmed. PecatiTekObjekt prints forms for
' the order, choosing document types from TekParam settings and from bKojaPodMaska.
Imports WTrgP.mk.BazaRe
Imports WTrgP.mk.Ref
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class MaskRabNServis
    Inherits MaskOpst

    ''' <summary>
    ''' Runs in a fixed order: header controls first, then the item lists, and only then the state
    ''' checks and EnabDisab, so the checks see an object that is already fully shown.
    ''' </summary>
    Private Sub MojRabNal_DodeliOdObj() Handles MojRabNal.DodeliOdObj
        ' Receives, through DajImeTel's second argument, the number that the lookup returns for
        ' the first worker.
        Dim BrojPonudaRab$
        With MojRabNal
            txtSifOETros.Text = .Sifra_OeTros
            txtBrRabNal.Text = .BrojRabN
            txtDatOtv.Value = .Datum_Otv
            txtDatZatv.Value = .Datum_Zatv
            ' The expense document type is shown only when Vnesi_Proiz_TipDok_Tros is "D". An
            ' order read from the database shows its stored SifraDokTrosok_OdMaska, while any
            ' other order gets the proiz_tipd_trosok parameter as a default.
            If TekParam.Vnesi_Proiz_TipDok_Tros = "D" And .SostObj = SostDataObj.DefiniranOdBaza Then
                txtSifDokTros.Text = Konv.ObjVoStr(.SifraDokTrosok_OdMaska)
            ElseIf TekParam.Vnesi_Proiz_TipDok_Tros = "D" Then
                txtSifDokTros.Text = TekParam.ZemiStr("proiz_tipd_trosok")
            End If
            txtSifKup.Text = .Sifra_Kup
            lblImeKup.Text = UnvKomObj.KomDajIme(.Sifra_Kup)
            PrikDetaliKup()
            txtSifra_Kor.Text = .Sifra_Kor
            lblImeKor.Text = BazaKartKor.ImeDaj(.Sifra_Kor)
            txtImeKlient.Text = .ImeKlient
            txtDogovor.Text = .Dogovor
            txtPonuda.Text = .PonudaBr
            txtGarancija.Text = .Garancija
            txtOpis.Text = .Opis
            txtRabotnik.Text = .Sifra_Rab
            txtRabotnik2.Text = .Sifra_Rab_2
            lblImeRab.Text = BazaRabotnik.DajImeTel(.Sifra_Rab, BrojPonudaRab)
            lblImeRab2.Text = BazaRabotnik.DajImeTel(.Sifra_Rab_2, "")
            txtZabel.Text = .Zabel
            txtOpis_RabN.Text = .Opis_RabN
            txtDatumGar.Value = .Datum_Poc_Proiz
            ' An unset date (equal to Konv.DefDatum) is replaced with today on the object itself,
            ' not only in the picker, so object and control agree from the start. The same is done
            ' for Datum_Kr_Proiz and Datum_Izdav below.
            If .Datum_Poc_Serv = Konv.DefDatum Then .Datum_Poc_Serv = Date.Today
            txtDatPocServ.Value = .Datum_Poc_Serv
            txtPocMin.Text = FormSpecVreme(.Kolic_Energ_Aktuel)
            txtKrMin.Text = FormSpecVreme(.Kolic_Energ_Alt_Aktuel)
            txtDolzMin.Text = FormSpecVreme(.Potros_EdVreme)
            If .Datum_Kr_Proiz = Konv.DefDatum Then .Datum_Kr_Proiz = Date.Today
            txtDatKrServ.Value = .Datum_Kr_Proiz
            If .Datum_Izdav = Konv.DefDatum Then .Datum_Izdav = Date.Today
            txtDatIzdav.Value = .Datum_Izdav
            txtSifProiz.Text = .Sifra_Art
            lblImeArt.Text = BazaArtikl.ImeDaj(.Sifra_Art)
            txtSerBr.Text = .KontrSer
            txtSerBr1.Text = .AltSerBr1
            txtZaNaplata.Text = .ZaNaplata.ToString
            txtProcRabat.Text = .ProcRabat.ToString

            txtPomKm.Text = .Pom_km.ToString
            ' Any ImaDDV value other than "N" checks chkPlatenDDV, so an unset value counts as
            ' checked.
            If MojRabNal.ImaDDV = "N" Then
                chkPlatenDDV.Checked = False
            Else
                chkPlatenDDV.Checked = True
            End If

            ' Tip_RabNal "A" selects optVoPogon, "C" selects optKlima and any other value selects
            ' optServis. The Validated handlers write back "A", "C" and "B", so an unknown stored
            ' code becomes "B" once optServis is validated.
            If .Tip_RabNal = "A" Then
                optVoPogon.Checked = True
            ElseIf .Tip_RabNal = "C" Then
                optKlima.Checked = True
            Else
                optServis.Checked = True
            End If

            SlobTekst.Text = .TekstPosle
            ' The operation options are set only when bSistemAlt is "D". TipOperacija "M" and "D"
            ' pick their own option, and any other value picks optAltServis, whose handler writes
            ' "S".
            If bSistemAlt = "D" Then
                If .TipOperacija = "M" Then
                    optAltMont.Checked = True
                ElseIf .TipOperacija = "D" Then
                    optAltDeMont.Checked = True
                Else
                    optAltServis.Checked = True
                End If
            End If
            ' The nine check boxes and ten text fields are filled only in the AutoAuto
            ' configuration. AdjState turns each stored RNStikl value into a check state. CHBoja
            ' runs only after all nine states are set, and boxes five to nine are passed together
            ' with their label.
            If TekParam.AutoAuto = True Then
                chRNPole1.CheckState = AdjState(.RNStikl1)
                chRNPole2.CheckState = AdjState(.RNStikl2)
                chRNPole3.CheckState = AdjState(.RNStikl3)
                chRNPole4.CheckState = AdjState(.RNStikl4)
                chRNPole5.CheckState = AdjState(.RNStikl5)
                chRNPole6.CheckState = AdjState(.RNStikl6)
                chRNPole7.CheckState = AdjState(.RNStikl7)
                chRNPole8.CheckState = AdjState(.RNStikl8)
                chRNPole9.CheckState = AdjState(.RNStikl9)

                CHBoja(chRNPole1)
                CHBoja(chRNPole2)
                CHBoja(chRNPole3)
                CHBoja(chRNPole4)
                CHBoja(chRNPole5, lblRNPole5)
                CHBoja(chRNPole6, lblRNPole6)
                CHBoja(chRNPole7, lblRNPole7)
                CHBoja(chRNPole8, lblRNPole8)
                CHBoja(chRNPole9, lblRNPole9)

                txtRNPole11.Text = .RNPole1
                txtRNPole12.Text = .RNPole2
                txtRNPole13.Text = .RNPole3
                txtRNPole14.Text = .RNPole4
                txtRNPole15.Text = .RNPole5
                txtRNPole16.Text = .RNPole6
                txtRNPole17.Text = .RNPole7
                txtRNPole18.Text = .RNPole8
                txtRNPole19.Text = .RNPole9
                txtRNPole20.Text = .RNPole10
            End If

            MojRabNal.PostaviCepnatKogaVekeMoras(False)

        End With

        ' The lists are rebuilt after the header. The labour-hour list is rebuilt only when Zemjod
        ' is "D" and lstStavDog only in AutoAuto mode; otherwise those lists are left untouched
        ' here.
        DodeliMatStavki()
        If TekParam.Zemjod = "D" Then DodeliRabCasoviStavki()
        If TekParam.AutoAuto Then DodeliDogStavki()

        Dim StrAzurZatvDok As String
        ' For an order read from the database, VidiProknDok fills StrAzurZatvDok with the
        ' documents already posted; when it returns any, the user is told and the action is
        ' cancelled. AndAlso keeps the lookup from running for orders not read from the database.
        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza AndAlso BazaRabN.VidiProknDok(MojRabNal.RabNalId, StrAzurZatvDok, "") AndAlso StrAzurZatvDok <> "" Then
            MsgBox("Dokumentite od rabotniot nalog se veke azurirani " & StrAzurZatvDok)
            Ponisti_Akc(True)
        End If

        ' In sub-mask "Z" a new order is rejected. Otherwise a defined order with DaliZatvoren "D"
        ' is refused outright without the DozvoliOtvZatvRabN privilege. With the privilege, the
        ' user must confirm with No as the default answer, and declining cancels the action.
        If bKojaPodMaska = "Z" AndAlso MojRabNal.SostObj = SostDataObj.DefiniranNov Then
            MsgBox("Rabotniot nalog ne e otvoren")
            Ponisti_Akc(True)
        ElseIf MojRabNal.SostObj <> SostDataObj.Nedefiniran AndAlso MojRabNal.DaliZatvoren = "D" Then
            If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.DozvoliOtvZatvRabN) = "N" Then
                Msg.Kazi("rab-nal-zatv-kazi")
                Ponisti_Akc(True)
            ElseIf Not Msg.Norrelor("rab-nal-zatv", DaNe.Ne, True) Then
                Ponisti_Akc(True)
            End If
        End If

        EnabDisab()   'mora zatoa sto On Enter momental ja azurira vrednosta ne vo us. ramen ja vo pozadinata
    End Sub

    ''' <summary>
    ''' Rebuilds lstRabCasovi from MojRabNal.RabCasoviStavki, one row per entry: worker code, name,
    ''' date as dd.MM.yyyy, operation, hours and hourly price.
    ''' </summary>
    Private Sub DodeliRabCasoviStavki()
        Dim RabCasovi() As BazaRabN.RabCasoviSt = MojRabNal.RabCasoviStavki
        ' A Nothing array gives an upper bound of -1, so the loop body never runs and the list
        ' ends with only the blank row. An array of three entries gives 2, which yields rows 0 to
        ' 2.
        Dim UBstavki% = If(RabCasovi Is Nothing, -1, UBound(RabCasovi))
        Dim St%

        With lstRabCasovi
            .PocniCrtanje()
            .BrisiLista()
            For St = 0 To UBstavki
                With RabCasovi(St)
                    ' The "#,##" format drops a zero value entirely: 0 hours shows as an empty
                    ' cell, and 1234 shows as 1,234 under a culture that uses comma grouping.
                    Dim PomStavki() As String = New String() {.Sifra_Rab, .ImeRab, .Datum.ToString("dd.MM.yyyy"), .Operac, .RabCasovi.ToString("#,##"), .CenaCas.ToString("#,##")}
                    lstRabCasovi.DodajRedica(PomStavki)
                End With
            Next St

            ' A trailing empty row is added after the data, and drawing ends without taking focus.
            ' The other two list builders close with the same three calls.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds lstStavki from MojRabNal.StavkiStavr and skips any item without an article code.
    ''' Each row holds code, an empty column, name, unit, StCenaIznosPrez, quantity, price, discount
    ''' percent, discounted price, unit amount and line amount.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim MatStavki() As Stavr = MojRabNal.StavkiStavr
        Dim StCenaIznosPrez$ = "", IznosPrezent As Decimal
        Dim UBstavki% = If(MatStavki Is Nothing, -1, UBound(MatStavki))
        Dim St%

        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For St = 0 To UBstavki
                With MatStavki(St)
                    If MatStavki(St).STSifra_Art <> "" Then

                        Dim NazivArtikl$ = MatStavki(St).STImeArt

                        ' In AutoAuto mode a non-empty STImeMat replaces the article name in the
                        ' row.
                        If TekParam.AutoAuto AndAlso MatStavki(St).STImeMat <> "" Then NazivArtikl = MatStavki(St).STImeMat

                        Dim Cena$, Popust@, StCena@, StIznos@

                        ' In AutoAuto mode STDokCena is treated as tax-inclusive. It is divided by
                        ' (1 + FixDDVProc/100), the STUces percent is taken off, and the tax is
                        ' added back unless ImaDDV is "N". Example: FixDDVProc 18, STDokCena 118
                        ' and STUces 10 give 100 net and 90 after discount, then 106.2 with tax or
                        ' 90 without.
                        If TekParam.AutoAuto Then

                            StCena = .STDokCena / (1 + MojRabNal.FixDDVProc / 100)
                            Cena = StCena.ToString("0.####")
                            Popust = StCena * (1 - .STUces / 100)
                            StIznos = If(MojRabNal.ImaDDV = "N", Popust, Popust * (1 + MojRabNal.FixDDVProc / 100))
                        Else
                            Cena = .STDokCena.ToString
                            Popust = 0
                            StIznos = .STDokCena * (1 - .STUces / 100)
                        End If
                        ' The line amount is the unit amount times STKolic; 106.2 with quantity 3
                        ' gives 318.6, shown as 318.60.
                        IznosPrezent = StIznos * .STKolic

                        ' The unit amount uses "#.##", so 0 shows as an empty cell and 0.5 shows
                        ' as .5. The line amount uses "#.00", which keeps two decimals but also
                        ' drops the leading zero (0.5 gives .50 and 0 gives .00).
                        Dim PomStavki() As String = New String() {MatStavki(St).STSifra_Art, "", NazivArtikl, .STSEdmera, StCenaIznosPrez, MatStavki(St).STKolic.ToString, Cena, .STUces.ToString, Popust.ToString("0.####"), StIznos.ToString("#.##"), IznosPrezent.ToString("#.00")}

                        lstStavki.DodajRedica(PomStavki)

                    End If
                End With
            Next St

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds lstStavDog from MojRabNal.RabNStav with serial, an empty column, quantity and
    ''' description. Only items with a non-empty StOpis_StaRab are listed.
    ''' </summary>
    Private Sub DodeliDogStavki()
        Dim RabStavki() As BazaRabN.RabNStavki = MojRabNal.RabNStav
        Dim UBstavki% = If(RabStavki Is Nothing, -1, UBound(RabStavki))
        Dim St%

        With lstStavDog
            .PocniCrtanje()
            .BrisiLista()
            For St = 0 To UBstavki
                With RabStavki(St)

                    If RabStavki(St).StOpis_StaRab <> "" Then
                        ' Quantity uses "0.###", so 3 shows as 3, 2.5 as 2.5, and 1.23456 is
                        ' rounded to 1.235.
                        Dim PomStavki() As String = New String() {.StKontrSer, "", .StKolic.ToString("0.###"), .StOpis_StaRab}
                        lstStavDog.DodajRedica(PomStavki)
                    End If

                End With
            Next St

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' The Validated handlers from here on copy each control into MojRabNal as the user leaves it.
    ''' This handler also moves the form to location 0,0.
    ''' </summary>
    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated
        MojRabNal.Sifra_OeTros = txtSifOETros.Text
        Me.Location = New Point(0, 0)
    End Sub

    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        ' The order number is trimmed before it is stored.
        MojRabNal.BrojRabN = txtBrRabNal.Text.Trim
    End Sub

    ''' <summary>
    ''' Accepts the typed expense document type only if it exists and has Sifra_Za "1", TipDok "1"
    ''' and Vl_Izl "I". On any rejection the local value is cleared and focus returns to the box,
    ''' with the typed text left in place.
    ''' </summary>
    Private Sub txtTipDokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDokTros.Validated

        Dim RezBaza As New BazaTipDok
        Dim BKol As Greski, StrBrFakturaTros$ = txtSifDokTros.Text.Trim

        If StrBrFakturaTros <> "" Then
            If Not RezBaza.Podigni(StrBrFakturaTros, PodigniOpcii.Postoecki, BKol) Then
                StrBrFakturaTros = ""
            ElseIf RezBaza.Sifra_Za <> "1" OrElse RezBaza.TipDok <> "1" OrElse RezBaza.Vl_Izl <> "I" Then
                Msg.Por("tipdoknesodv")
                StrBrFakturaTros = ""
            Else
                ' An order read from the database whose stored type is positive and differs from
                ' the typed one first asks, with No as default, whether to delete the existing
                ' document. The message text is built as org-type/number; for example,
                ' DefProizOrgTrosok 5, stored type 12 and order 77 give "5-12/77". Yes deletes it
                ' through IzbrisiTros and takes the new type, and No puts the stored type back in
                ' the box.
                If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
                    If MojRabNal.SifraDokTrosok_OdMaska > 0 AndAlso MojRabNal.SifraDokTrosok_OdMaska <> Konv.ObjVoInt(StrBrFakturaTros) Then

                        If Msg.Norrelor("dali-brisi-faktura", DefProizOrgTrosok.ToString & "-" & MojRabNal.SifraDokTrosok_OdMaska.ToString & "/" & MojRabNal.BrojRabN, DaNe.Ne) = True Then
                            MojRabNal.IzbrisiTros(MojRabNal.SifraDokTrosok_OdMaska)
                            MojRabNal.SifraDokTrosok_OdMaska = Konv.ObjVoInt(StrBrFakturaTros)
                            txtSifDokTros.Text = StrBrFakturaTros
                        Else
                            txtSifDokTros.Text = MojRabNal.SifraDokTrosok_OdMaska.ToString
                        End If
                    End If
                Else
                    ' Any order not read from the database simply takes the typed type, converted
                    ' by Konv.ObjVoInt.
                    MojRabNal.SifraDokTrosok_OdMaska = Konv.ObjVoInt(StrBrFakturaTros)
                End If
            End If
        End If

        ' An empty box or a rejected type sends focus back to txtSifDokTros.
        If StrBrFakturaTros = "" Then txtSifDokTros.Focus() : Exit Sub
    End Sub

    Private Sub txtDatOtv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOtv.Validated
        MojRabNal.Datum_Otv = txtDatOtv.Value
    End Sub

    Private Sub txtDatZatv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatZatv.Validated
        MojRabNal.Datum_Zatv = txtDatZatv.Value
    End Sub

    Private Sub txtDatPocServ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatPocServ.Validated
        MojRabNal.Datum_Poc_Serv = txtDatPocServ.Value
    End Sub

    Private Sub txtDatKrServ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatKrServ.Validated
        MojRabNal.Datum_Kr_Proiz = txtDatKrServ.Value
    End Sub

    Private Sub txtDatIzdav_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatIzdav.Validated
        MojRabNal.Datum_Izdav = txtDatIzdav.Value
    End Sub

    Private Sub txtZaNaplata_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZaNaplata.Validated
        MojRabNal.ZaNaplata = Konv.ObjVoDec(txtZaNaplata.Text)
    End Sub

    Private Sub txtProcRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcRabat.Validated
        MojRabNal.ProcRabat = Konv.ObjVoDec(txtProcRabat.Text)
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojRabNal.Opis = txtOpis.Text
    End Sub

    ''' <summary>
    ''' Changing the customer also refreshes the customer details and runs PredloziArt, in that
    ''' order.
    ''' </summary>
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        MojRabNal.Sifra_Kup = txtSifKup.Text
        PrikDetaliKup()
        PredloziArt()
    End Sub

    Private Sub txtImeKlient_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKlient.Validated
        MojRabNal.ImeKlient = txtImeKlient.Text
    End Sub

    Private Sub txtDogovor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogovor.Validated
        MojRabNal.Dogovor = txtDogovor.Text
    End Sub

    Private Sub txtPonuda_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPonuda.Validated
        MojRabNal.PonudaBr = txtPonuda.Text
    End Sub

    ''' <summary>
    ''' Only the option that is checked when it is validated writes its code. The three type options
    ''' write "B", "A" and "C", the codes that MojRabNal_DodeliOdObj reads back.
    ''' </summary>
    Private Sub optServis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optServis.Validated
        If optServis.Checked = True Then MojRabNal.Tip_RabNal = "B"
    End Sub

    Private Sub optVoPogon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optVoPogon.Validated
        If optVoPogon.Checked = True Then MojRabNal.Tip_RabNal = "A"
    End Sub

    Private Sub optKlima_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optKlima.Validated
        If optKlima.Checked = True Then MojRabNal.Tip_RabNal = "C"
    End Sub

    ''' <summary>
    ''' The operation options write "S", "M" and "D", which MojRabNal_DodeliOdObj maps back to the
    ''' same options.
    ''' </summary>
    Private Sub optAltServis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAltServis.Validated
        If optAltServis.Checked = True Then MojRabNal.TipOperacija = "S"
    End Sub

    Private Sub optAltMont_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAltMont.Validated
        If optAltMont.Checked = True Then MojRabNal.TipOperacija = "M"
    End Sub

    Private Sub optAltDeMont_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAltDeMont.Validated
        If optAltDeMont.Checked = True Then MojRabNal.TipOperacija = "D"
    End Sub

    Private Sub txtGarancija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGarancija.Validated
        MojRabNal.Garancija = txtGarancija.Text
    End Sub

    Private Sub txtDatumGar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumGar.Validated
        MojRabNal.Datum_Poc_Proiz = txtDatumGar.Value
    End Sub

    Private Sub txtRabotnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabotnik.Validated
        MojRabNal.Sifra_Rab = txtRabotnik.Text
        Dim BrojPonuda$
        ' In AutoAuto mode, when the worker lookup returns a non-empty name and also an offer
        ' number through BrojPonuda, that number replaces PonudaBr both on screen and on the
        ' object.
        If TekParam.AutoAuto AndAlso MojRabNal.Sifra_Rab <> "" AndAlso BazaRabotnik.DajImeTel(MojRabNal.Sifra_Rab, BrojPonuda) <> "" AndAlso BrojPonuda <> "" Then txtPonuda.Text = BrojPonuda : MojRabNal.PonudaBr = BrojPonuda
    End Sub

    Private Sub txtRabotnik2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabotnik2.Validated
        MojRabNal.Sifra_Rab_2 = txtRabotnik2.Text
    End Sub

    Private Sub txtZabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabel.Validated
        MojRabNal.Zabel = txtZabel.Text
    End Sub

    Private Sub txtOpis_RabN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis_RabN.Validated
        MojRabNal.Opis_RabN = txtOpis_RabN.Text
    End Sub

    Private Sub txtOpis_RabN_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis_RabN.Enter
        ' Entering the box sets the selection length to zero, so no existing text is highlighted.
        txtOpis_RabN.SelectionLength() = 0
    End Sub

    ''' <summary>
    ''' AutoAuto gets only the four "h-" entries. Any other configuration gets the "a-" entries, an
    ''' empty string between the two groups, and then the same four "h-" entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If TekParam.AutoAuto = True Then
            Return New String() {"h-F12", "h-MF7", "h-MF6", "h-MF4"}
        Else
            Return New String() {"a-servis_rn_tros", "a-servis_rn_zatv", "a-servis_rn_pecat", "a-servis_rn_pregl", "a-servis_rn_kartica", "", "a-ispfakt", "a-kalk", "h-F12", "h-MF7", "h-MF6", "h-MF4"}
        End If
    End Function

    Private Sub txtBrRabNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
        ' When the number box holds a value below 1 and txtSifOETros is filled, entering the box
        ' proposes the next number from SledenBroj with "N".
        If Konv.TxtVoInt(txtBrRabNal.Text) < 1 And txtSifOETros.Text <> "" Then txtBrRabNal.Text = MojRabNal.SledenBroj(cn, "N")
    End Sub

    ''' <summary>
    ''' Prints from one of three branches (AutoAuto, sub-mask "P" or sub-mask "Z") and then,
    ''' whatever branch ran, offers the rabnal form. Document prints are gated by Izbor.Opcii, which
    ''' also returns the copy count; the fiscal print is confirmed through Msg.Norrelor instead.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()

        If TekParam.AutoAuto Then
            '------------------------------------------------------------------------
            '-----------------------------FAKTURA -----------------------------------
            '-----------------------------------------------------------------------
            Dim Kolku% = 1
            Dim NovaFak As BazaDokr = New BazaDokr
            Dim StrTipDok$
            ' In AutoAuto mode a Faktura form prints only when bSistemAlt is "3" or "4". The org
            ' code is proiz_org_trosok unless Zemi.ProizOrgTrosok holds a value, which then takes
            ' precedence.
            If bSistemAlt = "3" OrElse bSistemAlt = "4" Then
                StrTipDok = TekParam.ZemiInt("proiz_tipd_trosok").ToString
                If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kolku) Then
                    Dim SifraOrgTros = TekParam.ZemiInt("proiz_org_trosok")
                    If Zemi.ProizOrgTrosok <> "" Then SifraOrgTros = Konv.TxtVoInt(Zemi.ProizOrgTrosok)
                    IzvMater.FakturaKalkulacija("P", SifraOrgTros.ToString, StrTipDok, MojRabNal.BrojRabN, "", TipObrazec.Faktura, False, DaNe.Ne, Kolku, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            End If

        ElseIf bKojaPodMaska = "P" Then
            '------------------------------------------------------------------------
            '-----------------------------PRIEMNICA -----------------------------------
            '-----------------------------------------------------------------------
            Dim Kolku%, StrTipDokKalk$
            ' Sub-mask "P" prints TipObrazec.Priemnica for txtSifOETros with the proiz_tipd_proizv
            ' type.
            StrTipDokKalk = TekParam.ZemiInt("proiz_tipd_proizv").ToString
            Kolku = 1
            If Izbor.Opcii("pec-dokumenti", "kolku-pri", Kolku) Then
                IzvMater.FakturaKalkulacija("P", txtSifOETros.Text, StrTipDokKalk, MojRabNal.BrojRabN, "", TipObrazec.Priemnica, False, DaNe.Ne, Kolku, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            End If
        ElseIf bKojaPodMaska = "Z" Then
            '------------------------------------------------------------------------
            '-----------------------------ZAPISNIK -----------------------------------
            '-----------------------------------------------------------------------
            Dim StrTipDokZapDokTros$, StrTipDokZapFak$
            StrTipDokZapFak = TekParam.ZemiInt("proiz_tipd_fra").ToString
            StrTipDokZapDokTros = TekParam.ZemiInt("proiz_tipd_trosok").ToString

            Dim Kolku% = 1
            Dim NovaZap As New BazaDokr
            Dim BKolZap As Greski
            ' With ProdAvto "D", the setting servis_vozila_ispraven_nacin decides the source. "D"
            ' looks for a proiz_tipd_fra document under txtSifOETros; any other value looks for a
            ' proiz_tipd_trosok document under DefProizOrgTrosok. In both cases, when no such
            ' document exists, the proiz_tipd_zapisn type is printed instead.
            If TekParam.ProdAvto = "D" Then
                If TekParam.ZemiStr("servis_vozila_ispraven_nacin") = "D" Then
                    If Not NovaZap.Podigni(txtSifOETros.Text, StrTipDokZapFak, MojRabNal.BrojRabN, "", "", PodigniOpcii.Postoecki, BKolZap) Then StrTipDokZapFak = TekParam.ZemiInt("proiz_tipd_zapisn").ToString
                    If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kolku) Then
                        IzvMater.FakturaKalkulacija("P", txtSifOETros.Text, StrTipDokZapFak, MojRabNal.BrojRabN, "", TipObrazec.Faktura, False, DaNe.Ne, Kolku, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                Else
                    StrTipDokZapFak = TekParam.ZemiInt("proiz_tipd_trosok").ToString
                    If Not NovaZap.Podigni(DefProizOrgTrosok.ToString, StrTipDokZapFak, MojRabNal.BrojRabN, "", "", PodigniOpcii.Postoecki, BKolZap) Then StrTipDokZapFak = TekParam.ZemiInt("proiz_tipd_zapisn").ToString
                    If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kolku) Then
                        IzvMater.FakturaKalkulacija("P", DefProizOrgTrosok.ToString, StrTipDokZapFak, MojRabNal.BrojRabN, "", TipObrazec.Faktura, False, DaNe.Ne, Kolku, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                End If
            Else
                ' Without ProdAvto, one KojaFirma value prints the proiz_tipd_trosok type under
                ' txtSifOETros with no existence check. Every other value falls back from
                ' proiz_tipd_fra to proiz_tipd_zapisn as in the branch above.
                If TekParam.KojaFirma = "TORBETOR" Then
                    StrTipDokZapFak = TekParam.ZemiInt("proiz_tipd_trosok").ToString
                Else
                    If Not NovaZap.Podigni(txtSifOETros.Text, StrTipDokZapFak, MojRabNal.BrojRabN, "", "", PodigniOpcii.Postoecki, BKolZap) Then StrTipDokZapFak = TekParam.ZemiInt("proiz_tipd_zapisn").ToString
                End If
                If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kolku) Then
                    IzvMater.FakturaKalkulacija("P", txtSifOETros.Text, StrTipDokZapFak, MojRabNal.BrojRabN, "", TipObrazec.Faktura, False, DaNe.Ne, Kolku, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            End If

            ' fisc_sto_servis picks the fiscal source. "S" (only with Vnesi_Proiz_TipDok_Tros "D")
            ' uses the type in txtSifDokTros if it exists and has DaliFisc "D". "T" uses
            ' proiz_tipd_trosok under DefProizOrgTrosok, and "F" uses proiz_tipd_fra under
            ' txtSifOETros. Any other value leaves DokTipFisc empty.
            Dim StrStoServis$ = TekParam.ZemiStr("fisc_sto_servis").Trim
            Dim DokTipFisc$ = "", OrgTrosFisc$ = ""
            If StrStoServis = "S" And TekParam.Vnesi_Proiz_TipDok_Tros = "D" Then
                Dim TipDokTros As BazaTipDok = New BazaTipDok
                Dim BKol As Greski
                DokTipFisc = txtSifDokTros.Text
                If Not TipDokTros.Podigni(DokTipFisc, PodigniOpcii.Postoecki, BKol) Then
                    DokTipFisc = ""
                ElseIf TipDokTros.DaliFisc = "D" Then
                    DokTipFisc = txtSifDokTros.Text
                    OrgTrosFisc = DefProizOrgTrosok.ToString
                Else
                    DokTipFisc = ""
                End If
            ElseIf StrStoServis = "T" Then
                DokTipFisc = TekParam.ZemiInt("proiz_tipd_trosok").ToString
                OrgTrosFisc = DefProizOrgTrosok.ToString
            ElseIf StrStoServis = "F" Then
                DokTipFisc = TekParam.ZemiInt("proiz_tipd_fra").ToString
                OrgTrosFisc = txtSifOETros.Text
            End If
            ' A type that does not convert to a positive number skips the fiscal print; otherwise
            ' the user confirms, with No as default.
            If Konv.TxtVoInt(DokTipFisc) > 0 Then
                If Msg.Norrelor("pec-fisc", DaNe.Ne) Then
                    IzvFiscGeneralen.FiscSmetka(OrgTrosFisc, DokTipFisc, MojRabNal.BrojRabN, False)
                End If
            End If
            '------------------------------------------------------------------------------------------
            '----------------------------- I S P R A T N I C I --------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------------------
            Dim KoliDoUsloven As Integer = 0, StrPoUsloven$ = "N"
            ' The dialog returns a copy count and a vredn-da-ne answer. Any answer starting with
            ' "D", in any case, prints IspratnicaSoVrednost, and anything else prints
            ' IspratnicaBezVrednost. With rabnal_ispr_tros "D" the print uses DefProizOrgTrosok
            ' and proiz_tipd_trosok; otherwise it uses txtSifOETros and proiz_tipd_izlez.
            If Izbor.Opcii("pec-dokumenti", "kolku-ispratnici", KoliDoUsloven, "vredn-da-ne", StrPoUsloven) Then
                Dim TipObrIspr As TipObrazec
                If StrPoUsloven.ToUpper.StartsWith("D") Then
                    TipObrIspr = TipObrazec.IspratnicaSoVrednost
                Else
                    TipObrIspr = TipObrazec.IspratnicaBezVrednost
                End If
                Dim StrTipDokIzl$ = TekParam.ZemiInt("proiz_tipd_izlez").ToString
                If TekParam.ZemiStr("rabnal_ispr_tros") = "D" Then
                    IzvMater.FakturaKalkulacija("P", DefProizOrgTrosok.ToString, StrTipDokZapDokTros, MojRabNal.BrojRabN, "", TipObrIspr, False, DaNe.Ne, KoliDoUsloven, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Else
                    IzvMater.FakturaKalkulacija("P", txtSifOETros.Text, StrTipDokIzl, MojRabNal.BrojRabN, "", TipObrIspr, False, DaNe.Ne, KoliDoUsloven, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            End If
        End If
        '------------------------------------------------------------------------------------------
        '----------------------------- ОБРАЗЕЦ за рабнал----------------------------------------------
        '------------------------------------------------------------------------------------------

        Dim Kolku1% = 1, StrVredn$ = "D"
        Dim DaliPec As Boolean
        ' Outside AutoAuto the dialog also asks vredn-da-ne into StrVredn, which is passed to
        ' PecRabNal; in AutoAuto mode StrVredn keeps its initial "D".
        If TekParam.AutoAuto Then
            DaliPec = Izbor.Opcii("pec-dokumenti", "kolku-rabnal", Kolku1)
        Else
            DaliPec = Izbor.Opcii("pec-dokumenti", "kolku-rabnal", Kolku1, "vredn-da-ne", StrVredn)
        End If
        If DaliPec Then
            Dim Kade$ = "P"
            If TekParam.AutoAuto Then Kade = "P"
            ' Pending window messages are processed once before the print loop starts.
            Application.DoEvents()
            For I = 1 To Kolku1
                ' Each copy is printed inside its own Try, so a failure shows its message and the
                ' loop goes on with the next copy. A Kolku1 below 1 prints nothing.
                Try
                    IzvMater.PecRabNal(Kade, txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, StrVredn, TipObrazec.Faktura, "", "N", OdServis)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            Next I
        End If
    End Sub

    Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Enter
        ' An empty txtSifOETros is filled with DefProizOrgProizv on entry. txtBrRabNal_Enter can
        ' then propose a number, since it requires this box to be filled.
        If txtSifOETros.Text.Trim = "" Then txtSifOETros.Text = DefProizOrgProizv.ToString
    End Sub
End Class
