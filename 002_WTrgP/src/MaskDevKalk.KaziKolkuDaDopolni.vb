' Handles the order-import and cost-check parts of a foreign-currency costing form, on top of the
' MojDevKalk object and the lstStavki grid. An order is picked in a lookup dialog, loaded by ID,
' and checked for realisation, locations and prices. It is then either copied over the document or
' appended to it, after which the new items' foreign prices are rescaled and contract prices
' applied. Field enter handlers save the old values so the exit and validated handlers can warn
' about price changes and call ReKalkMarzi only when a value really changed. Two cost-analysis
' routines total the attached finance documents by type.
Imports System.Data.SqlClient

Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab

    Private Sub cmdPrikNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikNar.Click

        ' Import is refused both for a document already loaded from the database and for one not
        ' yet started, so only a new document in progress can take an order.
        If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok") : Exit Sub
        ElseIf MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok") : Exit Sub
        End If

        ' The default lookup window is the last 30 days with no order-type filter. In the DM5 mode
        ' the type is fixed to "24" and the window widens to 60 days. Otherwise a non-blank
        ' devkalk_prevz_profra setting supplies the type.
        Dim tipNar As String = "" : Dim Deklar As Integer = -30
        If TekParam.DM5 = "D" Then
            tipNar = "24" : Deklar = -60
        Else
            Dim beseTip As String = TekParam.ZemiStr("devkalk_prevz_profra").Trim()
            If beseTip <> "" Then tipNar = beseTip
        End If

        Dim MySqlComm As New SqlCommand

        With MySqlComm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglNarKratok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", MojDevKalk.Sifra_oe))
            ' An empty type is sent as DBNull so the procedure gets no type filter rather than an
            ' empty string.
            If tipNar = "" Then
                .Parameters.Add(New SqlParameter("@Koi_TipNar", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_TipNar", tipNar))
            End If
            ' The window runs from Deklar days before today up to today; e.g. Deklar -30 on the
            ' 31st of a month starts on the 1st.
            .Parameters.Add(New SqlParameter("@Datum_Od", Date.Today.AddDays(Deklar)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Date.Today))

        End With

        Dim FrmVr As New frmMatic("NARACKI", MySqlComm)

        FrmVr.ShowDialog()
        ' Whatever control the lookup form hands back becomes the active control of oForm before
        ' the dialog is released.
        If Not FrmVr.NarednaForma Is Nothing Then oForm.ActiveControl = FrmVr.NarednaForma

        ' The chosen code is read before Close and Dispose, because the form is not touched
        ' afterwards.
        Dim VratenaSifra As String = FrmVr.Sifra
        FrmVr.Close()
        FrmVr.Dispose()

        If VratenaSifra <> "" Then

            Dim BR As SqlDataReader
            Dim MySqlComm2 As New SqlCommand
            Dim nar_broj As String
            Dim nar_tip As String
            Dim nar_oe As String
            Dim GarbageL As Integer

            ' The text code from the lookup is the order's numeric ID, which
            ' sp_PodigniNarackiSkrSoID uses to return its unit, type and number.
            GarbageL = Konv.TxtVoInt(VratenaSifra)

            Try
                With MySqlComm2
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniNarackiSkrSoID"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@NarID", GarbageL))
                    BR = .ExecuteReader
                End With

                If BR.Read Then

                    nar_oe = Konv.ObjVoStr(BR("Sifra_OE"))
                    nar_tip = Konv.ObjVoStr(BR("Sifra_Nar"))
                    nar_broj = Konv.ObjVoStr(BR("Broj_Nar"))

                End If
                BR.Close()
            Catch ex As Exception
                ' The reader may not have been opened when the error happened, so closing it is
                ' wrapped in its own empty Try.
                Try
                    BR.Close()
                Catch ex2 As Exception
                End Try
                MessageBox.Show(ex.Message)
                Exit Sub
            End Try

            ' The three key parts read from the row identify the order for the full load done by
            ' CistoPrevOdProfra.
            CistoPrevOdProfra(nar_oe, nar_tip, nar_broj)

        End If
    End Sub
    ''' <summary>
    ''' Loads the order as an existing document and rejects realised ones. With SifAvtoDel "D" it
    ''' also checks locations and prices. It then replaces or extends the document items and runs
    ''' the price passes in order.
    ''' </summary>
    Private Sub CistoPrevOdProfra(ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String)

        Dim GG As Greski
        Dim NekojNar As New BazaNaracki

        If Not NekojNar.Podigni(wOe, wDok, wBroj, PodigniOpcii.Postoecki, GG) Then
            Msg.Por("doknepost", UnvFormat.OeDokBroj(wOe, wDok, wBroj)) : Exit Sub
        End If

        If NekojNar.Realiziran = "D" Then
            Msg.Por("dokreal") : Exit Sub
        End If

        ' The location check is skipped when AutoRelax is on. A missing price shows a message but
        ' still lets the import go ahead when AutoSysCeni is "D".
        If TekParam.SifAvtoDel = "D" Then
            Dim SpecArt As String
            If TekParam.AutoRelax = False AndAlso Not ProvSiteImaatLok(NekojNar, SpecArt) Then
                Msg.Por("artlokac") : Exit Sub
            End If
            If Not ProvSiteImaatProdC(NekojNar, SpecArt) Then
                Msg.Por("neprodcena", SpecArt)
                If AutoSysCeni <> "D" Then
                    Exit Sub
                End If
            End If
        End If

        ' The loaded order is kept in bPrevzNar; AzurDogCeni later reads its items from there.
        bPrevzOdNar = True
        bPrevzNar = NekojNar

        Dim NovDok As Boolean = True
        Dim BeseStavki As Integer = 0

        ' Only a filled article code in the first grid row counts as existing content. In that
        ' case the user chooses to append; otherwise the order replaces the items.
        If lstStavki.Pole("sifart", 1).Trim() <> "" Then
            If Msg.Norrelor("da-se-dodade-dok", DaNe.Da, False) Then
                NovDok = False
                ' ProveriStavki runs before appending so that the object holds the current grid
                ' rows when the order items are added.
                ProveriStavki(False)
            End If
        End If

        If NovDok Then
            MojDevKalk.KopirajOdDrugaNar(NekojNar, True, chkMagSoDanok.Checked, DevKalkPoslNab)
        Else
            ' BeseStavki holds the item count before appending, so SkalDevCeni rescales only the
            ' new items. For example, 3 existing rows plus a 2-item order scales indices 3 and 4.
            ' A fresh copy passes 0 and scales all of them.
            If Not MojDevKalk.MatDevStavki Is Nothing Then BeseStavki = MojDevKalk.MatDevStavki.Length()
            MojDevKalk.DodajOdDrugaNar(NekojNar, True, chkMagSoDanok.Checked, DevKalkPoslNab)
        End If

        SkalDevCeni(BeseStavki)

        If TekParam.DM5 = "D" Then
            PostaviDogCeniDM5()
        End If

        If NapolniDogVoDevProd = "D" Then
            PostaviDogCeniVoProdCena()
        End If

        ' The object is pushed back to the form only after all price passes, so the screen shows
        ' the final values.
        MojDevKalk_DodeliOdObj()
        Me.ActiveControl = txtDatDok

    End Sub
    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole

        ' Only these four columns toggle between read-only and editable; requests for any other
        ' column are ignored.
        If KlucRedica = "uces" OrElse KlucRedica = "carproc" OrElse KlucRedica = "prelev" OrElse KlucRedica = "kaloproc" Then
            lstStavki.PoleSetReadOnly(KlucRedica, Not (lstStavki.PoleGetReadOnly(KlucRedica)))
        End If

    End Sub
    ''' <summary>
    ''' Each header cost box from here on parses its text to a decimal, stores it on MojDevKalk and
    ''' calls ReKalkMarzi, so totals follow every confirmed edit.
    ''' </summary>
    Private Sub txtPrelevman_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrelevman.Validated
        MojDevKalk.PrelevmanDod = Konv.TxtVoDec(txtPrelevman.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtOsiguruv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOsiguruv.Validated
        MojDevKalk.OsiguruvDod = Konv.TxtVoDec(txtOsiguruv.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtAkciza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAkciza.Validated
        MojDevKalk.Akciza = Konv.TxtVoDec(txtAkciza.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtPrevoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrevoz.Validated
        MojDevKalk.PrevozDod = Konv.TxtVoDec(txtPrevoz.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtSpedicija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpedicija.Validated
        MojDevKalk.SpedicijaDod = Konv.TxtVoDec(txtSpedicija.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtBProvizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBProvizija.Validated
        MojDevKalk.BProvizijaDod = Konv.TxtVoDec(txtBProvizija.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtPrevozPoTez_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrevozPoTez.Validated

        ' Unlike the other cost boxes, the per-weight transport value is stored as raw text with
        ' no decimal conversion.
        MojDevKalk.PrevozPoTez = txtPrevozPoTez.Text
        ReKalkMarzi()

    End Sub
    Private Sub txtCarina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCarina.Validated

        MojDevKalk.CarinaDod = Konv.TxtVoDec(txtCarina.Text)
        ReKalkMarzi()

    End Sub
    Private Sub txtDrugo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo.Validated

        MojDevKalk.DrugoDod = Konv.TxtVoDec(txtDrugo.Text)
        ReKalkMarzi()

    End Sub
    ''' <summary>
    ''' Returns True when the order has no items. Otherwise it returns False at the first item with
    ''' a blank location, with that item's article code in wSpecArt. An empty array gives UBound -1,
    ''' so the loop does not run.
    ''' </summary>
    Function ProvSiteImaatLok(ByVal NekojNar As BazaNaracki, ByRef wSpecArt As String) As Boolean

        Dim Siste As StaNaracki()
        Dim Kolku, ii As Integer

        wSpecArt = ""

        Siste = NekojNar.Stavki
        If Siste Is Nothing Then Return True

        Kolku = UBound(Siste)

        For ii = 0 To Kolku
            If Siste(ii).STLokacija.Trim() = "" Then
                wSpecArt = Siste(ii).STSifra_Art : Return False
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' Items with STPrifPredlog "D" need a positive STMagCena; all others need a positive
    ''' STKatDogCena. The first item that fails puts " (label:code)" into wSpecArt for the message
    ''' and ends the check.
    ''' </summary>
    Function ProvSiteImaatProdC(ByVal NekojNar As BazaNaracki, ByRef wSpecArt As String) As Boolean

        Dim Siste As StaNaracki()
        Dim Kolku, ii As Integer

        wSpecArt = ""

        Siste = NekojNar.Stavki
        If Siste Is Nothing Then Return True

        Kolku = UBound(Siste)

        For ii = 0 To Kolku
            If Siste(ii).STPrifPredlog = "D" Then
                If Siste(ii).STMagCena <= 0 Then
                    wSpecArt = " (" & modPrv.resTek.GetStrRob("na-primer") & ":" & Siste(ii).STSifra_Art & ")"
                    Return False
                End If
            ElseIf Siste(ii).STKatDogCena <= 0 Then
                wSpecArt = " (" & modPrv.resTek.GetStrRob("na-primer") & ":" & Siste(ii).STSifra_Art & ")"
                Return False
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' For each order item with STPrifPredlog "D", writes its STMagCena as the article's contract
    ''' price. It stops at the first non-positive price or failed update, and updates already done
    ''' stay written. It reads the order saved in bPrevzNar by CistoPrevOdProfra.
    ''' </summary>
    Private Function AzurDogCeni() As Boolean
        Dim Siste As StaNaracki()
        Dim Kolku, ii As Integer
        Dim SegaDogCena As Decimal
        Dim SegaSifArt As String

        Siste = bPrevzNar.Stavki
        If Siste Is Nothing Then Return True

        Kolku = UBound(Siste)

        For ii = 0 To Kolku
            If Siste(ii).STPrifPredlog = "D" Then

                SegaSifArt = Siste(ii).STSifra_Art
                SegaDogCena = Siste(ii).STMagCena

                If SegaDogCena <= 0 Then
                    Msg.Por("artnenovcena", SegaSifArt)
                    Return False
                End If

                ' Math.Round on a Decimal rounds halves to even, so 12.345 is sent as 12.34 and
                ' 12.355 as 12.36.
                If Not Azur1Cena(SegaSifArt, Math.Round(SegaDogCena, 2)) Then Return False

            End If
        Next

        Return True
    End Function
    Private Function Azur1Cena(ByVal wSifArt As String, _
                                ByVal SegaDogCena As Decimal) As Boolean

        ' A blank article code or non-positive price counts as success without calling the
        ' database.
        If wSifArt.Trim() = "" OrElse SegaDogCena <= 0 Then Return True

        Dim MySqlComm As New SqlCommand
        Dim SqlNar As String
        Dim grs As Integer

        SqlNar = "SP_IzmeniDogCena"

        With MySqlComm
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlNar
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@dogcena", SegaDogCena))
            ' Scale and precision are set explicitly so the decimal reaches the procedure with 4
            ' decimal places.
            .Parameters("@dogcena").Scale = 4
            .Parameters("@dogcena").Precision = 18
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            ' The procedure's return value is read as an error code; any non-zero code shows a
            ' message and fails. Exceptions from ExecuteNonQuery are not caught here.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            grs = Convert.ToInt32(.Parameters("@Greska").Value)
        End With

        If grs <> 0 Then
            Msg.Por("grvnprodcena", wSifArt)
            Return False
        End If

        Return True
    End Function
    Private Sub KaziKolkuDaDopolni(ByVal MatDevStav As DevStavki())

        ' When DevOpcTros is "N" the detailed analysis form is used instead of the single
        ' shortfall message.
        If DevOpcTros = "N" Then
            KaziKolkuDaDopolniGen() : Exit Sub
        End If

        Dim Kolku, ii As Integer
        Dim SSS As BazaFinDok
        Dim Tros, Dug, Promet As Decimal

        Tros = 0
        Dug = 0
        Promet = 0

        Dim NabVr, ProcDDV, ProcDDV_vid, TrosEden, TrosVkupno, VkSite As Decimal

        If MojDevKalk.SiteFinDok Is Nothing Then
            MsgBox("Nema vneseni dokumenti za trosoci") : Exit Sub
        End If

        Kolku = UBound(MojDevKalk.SiteFinDok)

        For ii = 0 To Kolku
            SSS = MojDevKalk.SiteFinDok(ii)
            ' Deleted documents are skipped. Types "D" and "C" add their net amount to Tros and
            ' their two tax amounts to Dug and Promet. Type "U" adds the full amount with no tax
            ' split. For example, Dolzi 1180 with Danok1 180 adds 1000 to Tros and 180 to Dug.
            If SSS.Izbrisan = True Then Continue For
            If SSS.TipDevKalk = "D" Then
                Tros += SSS.Dolzi + SSS.Pobaruva - SSS.Danok1 - SSS.Danok2
                Dug += SSS.Danok1
                Promet += SSS.Danok2
            ElseIf SSS.TipDevKalk = "C" Then
                Tros += SSS.Dolzi + SSS.Pobaruva - SSS.Danok1 - SSS.Danok2
                Dug += SSS.Danok1
                Promet += SSS.Danok2
            ElseIf SSS.TipDevKalk = "U" Then
                Tros += SSS.Dolzi + SSS.Pobaruva
            End If
        Next

        ' The label value is in foreign currency and is converted at the document rate; e.g. 1000
        ' at Kurs 61.5 gives 61500.
        NabVr = Konv.TxtVoDec(lblNabVr.Text) * MojDevKalk.Kurs
        ' Both rates get start values before the lookup for the document date. Only ProcDDV_vid is
        ' used in the calculation below.
        ProcDDV_vid = 18 : ProcDDV = 5
        BazaDDVStapki.VazeckiStapkiZaDatum(MojDevKalk.Datum_dok, ProcDDV_vid, ProcDDV)
        VkSite = NabVr + Tros
        ' Expected tax on goods plus costs; e.g. NabVr 50000 and Tros 13500 at 18 give 63500 * 18
        ' / 100 = 11430.
        TrosEden = (VkSite * ProcDDV_vid) / 100

        ' Shortfall is the tax already booked (Dug + Promet) minus the expected tax, grossed up by
        ' dividing by the VAT rate (ProcDDV_vid / 100) and rounded to 2 places. Example at 18%:
        ' Dug + Promet 12000 and TrosEden 11430 give (12000 - 11430) / 0.18 = 3166.67.
        If ProcDDV_vid > 0 Then TrosVkupno = CDec(Math.Round(CDbl((Dug + Promet) - TrosEden) / (CDbl(ProcDDV_vid) / 100), 2))

        ' With no positive rate, TrosVkupno is never computed, so a separate message is shown
        ' instead of a zero amount.
        If ProcDDV_vid <= 0 Then
            Msg.Por("neprocddv")
        Else
            Msg.Por("dodtros", TrosVkupno.ToString())
        End If

    End Sub
    Private Sub KaziKolkuDaDopolniGen()

        Dim Kolku, ii As Integer
        Dim SSS As BazaFinDok
        Dim Tros, Dug, Promet, CarPromet, Tros_Avans As Decimal

        Tros = 0
        Dug = 0
        Promet = 0
        CarPromet = 0
        Tros_Avans = 0

        Dim PrUkup, PrUkupCar As Decimal

        If MojDevKalk.SiteFinDok Is Nothing Then
            MsgBox("Nema vneseni dokumenti za carina/trosoci") : Exit Sub
        End If

        ' ProveriStavki receives PrUkup and PrUkupCar, which are then shown on the form as
        ' PoMatDok and CarPoMatDok.
        Dim Ok As Boolean = ProveriStavki(False, PrUkup, PrUkupCar, True)

        Kolku = UBound(MojDevKalk.SiteFinDok)

        For ii = 0 To Kolku
            SSS = MojDevKalk.SiteFinDok(ii)
            If SSS.Izbrisan = True Then Continue For
            If SSS.TipDevKalk = "D" Then
                Tros += SSS.Dolzi + SSS.Pobaruva - SSS.Danok1 - SSS.Danok2
                Dug += SSS.Danok1
                Promet += SSS.Danok2
            ElseIf SSS.TipDevKalk = "C" Then
                Tros += SSS.Dolzi + SSS.Pobaruva - SSS.Danok1 - SSS.Danok2
                Dug += SSS.Danok1
                Promet += SSS.Danok2
                ' Type "C" documents also add their net amount to CarPromet, which the form shows
                ' next to the item-side figure.
                CarPromet += SSS.Dolzi + SSS.Pobaruva - SSS.Danok1 - SSS.Danok2
            ElseIf SSS.TipDevKalk = "U" Then
                Tros += SSS.Dolzi + SSS.Pobaruva
            ElseIf SSS.TipDevKalk = "M" Then
                ' Type "M" documents are summed from their foreign-currency columns, not the local
                ' ones, into Tros_Avans, which the form shows as PoFinDok.
                Tros_Avans += SSS.Dev_Dolzi + SSS.Dev_Pobaruva
            End If
        Next

        Dim AnalizaForm As New NorrelorDevKalkAnaliza("")
        With AnalizaForm
            .PoFinDok = Tros_Avans
            .PoMatDok = PrUkup
            .CarPoFinDok = CarPromet
            .CarPoMatDok = PrUkupCar
        End With

        AnalizaForm.ShowDialog()

    End Sub
    ''' <summary>
    ''' Fills the fixed-price options for purchase and sale prices from the unit's price setup. It
    ''' runs only for KonfICeni "D", "C" or "K" and only when a unit code is entered.
    ''' </summary>
    Private Sub PredvCeniVidi()

        Dim KonfIZiet As String = TekParam.KonfICeni
        Dim KoiCena, KoiCenaM, KoiTek As String

        KoiCena = "" : KoiCenaM = "" : KoiTek = ""

        Dim RizikNab As Boolean = False
        ' Both options start as Nikoja, and bVleziCena and bVleziCenaM start blank, before they
        ' are passed to the lookup.
        bPredvidenaCena = UnvMater.FiksniCeni.Nikoja
        bPredvidenaCenaM = UnvMater.FiksniCeni.Nikoja
        bVleziCena = "" : bVleziCenaM = ""

        If KonfIZiet = "D" OrElse KonfIZiet = "C" OrElse KonfIZiet = "K" Then

            If txtSifOE.Text.Trim() <> "" Then
                If UnvMater.DajKoiCeniIMoze("132", txtSifOE.Text, "", KoiCena, KoiCenaM, KoiTek, bVleziCena, bVleziCenaM) Then

                    If KoiCena <> "" Then
                        If KonfIZiet = "D" OrElse KonfIZiet = "C" Then
                            bPredvidenaCena = UnvMater.NajdiFixOpc(KoiCena)
                        End If
                    End If

                    If KoiCenaM <> "" Then
                        If KonfIZiet = "D" OrElse KonfIZiet = "C" Then
                            bPredvidenaCenaM = UnvMater.NajdiFixOpc(KoiCenaM)
                        End If
                    End If

                    If KoiTek = "N" Then RizikNab = True

                End If
            End If
        End If

        ' Under "K" both options end as Nikoja whatever the lookup gave; only the KoiTek result
        ' still matters.
        If KonfIZiet = "K" Then
            bPredvidenaCena = UnvMater.FiksniCeni.Nikoja
            bPredvidenaCenaM = UnvMater.FiksniCeni.Nikoja
        End If

        ' A KoiTek of "N" shows a message and calls PostaviCepnatKogaVekeMoras(False) and
        ' Ponisti_Akc(True), then leaves. DoEvents runs first so pending window messages are
        ' handled before the message box.
        If RizikNab Then
            System.Windows.Forms.Application.DoEvents()
            Msg.Por("nedkomb") : MojDevKalk.PostaviCepnatKogaVekeMoras(False)
            Ponisti_Akc(True)
            Exit Sub
        End If

    End Sub
    Private Sub txtGenUces_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGenUces.Enter
        ' The header discount on entry is saved so that Validated can tell whether it really
        ' changed.
        bBeseRabatGlava = Konv.TxtVoDec(txtGenUces.Text)
    End Sub
    Private Sub txtGenUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGenUces.Validated
        Dim SegaRabGlava As Decimal = Konv.TxtVoDec(txtGenUces.Text)
        ' An unchanged value does nothing. A changed one is copied to every item only if the grid
        ' has an article and the user agrees (default No). Margins are recalculated either way;
        ' e.g. 5 changed to 7 and confirmed writes "7" on each item.
        If SegaRabGlava = bBeseRabatGlava Then Exit Sub
        If ImaBaremEdenArtikl() AndAlso Msg.Norrelor("rabat-na-site", DaNe.Ne) Then PostaviRabatNaSiteStavki(SegaRabGlava)
        ReKalkMarzi()
    End Sub
    ''' <summary>
    ''' Sets the edit box and every grid row with an article code to the new discount. The rows are
    ''' 1-based up to BrojNaRedici, and rows with a blank code keep their value.
    ''' </summary>
    Sub PostaviRabatNaSiteStavki(ByVal NovUces As Decimal)
        Dim tss As String = NovUces.ToString()
        txtUces.Text = tss
        With lstStavki
            Dim ii As Integer
            For ii = 1 To .BrojNaRedici
                Dim SifraArt As String = .Pole("sifart", ii).Trim()
                If SifraArt <> "" Then .Stavi("uces", ii, tss)
            Next
        End With
    End Sub
    ''' <summary>
    ''' The _Vlez functions save the field's value on entry and always return True; the price exit
    ''' checks below compare against these saved values.
    ''' </summary>
    Private Function txtUces_Vlez() As Boolean

        bBeseUces = Konv.TxtVoDec(txtUces.Text)

        Return True

    End Function
    Private Function txtCarProc_Vlez() As Boolean

        bBeseCarProc = Konv.TxtVoDec(txtCarProc.Text)

        Return True

    End Function
    Private Function txtPrelev_Vlez() As Boolean

        bBesePrelevman = Konv.TxtVoDec(txtPrelev.Text)

        Return True

    End Function
    Private Function txtKalo_Vlez() As Boolean

        bBeseKalo = Konv.TxtVoDec(txtKalo.Text)

        Return True

    End Function
    Private Function txtDevCena_Vlez() As Boolean

        bBeseCenaStrogo = Konv.TxtVoDec(txtDevCena.Text)

        Return True

    End Function
    Private Function txtProdCena_Vlez() As Boolean

        bBesePCenaStrogo = Konv.TxtVoDec(txtProdCena.Text)

        Return True

    End Function
    Private Function txtDevCena_Izlez() As Boolean

        ' A negative price beeps and returns False.
        If Konv.TxtVoDec(txtDevCena.Text) < 0 Then Beep() : Return False

        Dim PreduprDevCena As Boolean = False

        ' The warning applies when PreduprRazlFixc is "D" or "2" and a fixed purchase-price option
        ' is set, or whenever DevKalkPoslNab is "D".
        If TekParam.PreduprRazlFixc = "D" OrElse TekParam.PreduprRazlFixc = "2" Then
            If bPredvidenaCena <> UnvMater.FiksniCeni.Nikoja Then
                PreduprDevCena = True
            End If
        End If

        If DevKalkPoslNab = "D" Then PreduprDevCena = True

        If PreduprDevCena AndAlso txtSifArt.Text.Trim() <> "" Then
            Dim SegaCena As Decimal = Konv.TxtVoDec(txtDevCena.Text)
            ' It is checked against bBeseCena, not the entry value, and only when that is
            ' non-zero; e.g. old 10, new 10.8, allowed 0.5 gives 0.8 > 0.5 and asks. The default
            ' answer is Yes when PreduprRazlFixcDef is "D" or "1".
            If Math.Abs(SegaCena - bBeseCena) > TekParam.TxMaxRazlFixc AndAlso bBeseCena <> 0 Then
                Dim NekojDef As DaNe = DaNe.Ne
                If TekParam.PreduprRazlFixcDef = "D" OrElse TekParam.PreduprRazlFixcDef = "1" Then NekojDef = DaNe.Da
                ' Refusing the change can optionally restore the old price, and either way returns
                ' False.
                If Not Msg.Norrelor("smeneta-cena", NekojDef, True) Then
                    If Msg.Norrelor("vrati-cena", DaNe.Ne, True) Then txtDevCena.Text = bBeseCena.ToString()
                    Return False
                End If
            End If
        End If

        If TekParam.Kgr_AltKolic = "D" Then
            Dim NekojaCena, CenaKgr As Decimal
            NekojaCena = Konv.TxtVoDec(txtDevCena.Text)
            CenaKgr = Konv.TxtVoDec(txtCenaKgr.Text)
            ' The per-kg price is recomputed when it is still zero or the price differs from its
            ' entry value, using the grid row's posn value.
            If CenaKgr = 0 OrElse NekojaCena <> bBeseCenaStrogo Then CenaKgrPresm(NekojaCena, Konv.TxtVoDec(lstStavki.Pole("posn")), False)
        End If

        ' Margins are recalculated only when the price differs from the value saved on entry.
        If bBeseCenaStrogo <> Konv.TxtVoDec(txtDevCena.Text) Then ReKalkMarzi()

        Return True

    End Function
    Private Function txtProdCena_Izlez() As Boolean

        ' Same flow as the purchase price check, based on the sale-price option and the bBesePCena
        ' values. DevKalkPoslNab plays no part here.
        If Konv.TxtVoDec(txtProdCena.Text) < 0 Then Beep() : Return False

        Dim PreduprProdCena As Boolean = False

        If TekParam.PreduprRazlFixc = "D" OrElse TekParam.PreduprRazlFixc = "2" Then
            If bPredvidenaCenaM <> UnvMater.FiksniCeni.Nikoja Then
                PreduprProdCena = True
            End If
        End If

        If PreduprProdCena AndAlso txtSifArt.Text.Trim() <> "" Then
            Dim SegaCena As Decimal = Konv.TxtVoDec(txtProdCena.Text)
            If Math.Abs(SegaCena - bBesePCena) > TekParam.TxMaxRazlFixc AndAlso bBesePCena <> 0 Then
                ' When Nabavni is "P", a sale price that differs beyond the tolerance is never
                ' accepted: the old value is put back and False returned without asking.
                If MojDevKalk.Nabavni = "P" Then
                    Msg.Kazi("smeneta-cena-prod") : txtProdCena.Text = bBesePCena.ToString() : Return False
                End If
                Dim NekojDef As DaNe = DaNe.Ne
                If TekParam.PreduprRazlFixcDef = "D" OrElse TekParam.PreduprRazlFixcDef = "1" Then NekojDef = DaNe.Da
                If Not Msg.Norrelor("smeneta-cena", NekojDef, True) Then
                    If Msg.Norrelor("vrati-cena", DaNe.Ne, True) Then txtProdCena.Text = bBesePCena.ToString()
                    Return False
                End If
            End If
        End If

        If bBesePCenaStrogo <> Konv.TxtVoDec(txtProdCena.Text) Then ReKalkMarzi()

        Return True

    End Function
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)

        ' This acts as an exclusive-or: txtSifArt gets focus when exactly one of bGridAktiven and
        ' DaliToggle is True, otherwise txtECD.
        If (bGridAktiven = False AndAlso DaliToggle = True) OrElse (bGridAktiven AndAlso DaliToggle = False) Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtECD
        End If

    End Sub
    Private Sub PresmKalkCena()
        Dim SifArt As String = txtSifArt.Text.Trim()
        If SifArt = "" Then Exit Sub
        Dim SegaDevCena As Decimal = Konv.TxtVoDec(txtDevCena.Text)
        Dim NabCena As Decimal = 0
        ' ProveriStavki runs before MatDevStavki is searched.
        ProveriStavki(False)

        If Not MojDevKalk.MatDevStavki Is Nothing Then
            Dim KolkuA As Integer = UBound(MojDevKalk.MatDevStavki)
            Dim KorA As Integer
            ' The purchase price comes from the first item whose article code and foreign price
            ' both match; if none match, NabCena stays 0.
            For KorA = 0 To KolkuA
                With MojDevKalk.MatDevStavki(KorA)
                    If .StSifra_Art = SifArt AndAlso .StDevCena = SegaDevCena Then NabCena = .StNabCena : Exit For
                End With
            Next
        End If

        Dim NorrelorForm As NorrelorFce = New NorrelorFce(resMat, SifArt, NabCena, "N", Konv.TxtVoDec(txtPOsn.Text))
        NorrelorForm.ShowDialog()
        ' Changes from the dialog are saved only when the user confirmed a choice in it.
        If NorrelorForm.Izbra = True Then NorrelorForm.ZacuvajAkoTreba()
    End Sub
    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        ' Unlike the cost boxes, this value is stored without calling ReKalkMarzi.
        MojDevKalk.Kasa = Konv.TxtVoDec(txtKasa.Text)
    End Sub
    ''' <summary>
    ''' Runs only when dev_nar_kurs_kalk is "D" and Kurs is positive, so there is never a division
    ''' by zero. Each item's foreign price is divided by the rate and kept to 4 places, e.g. 615 /
    ''' 61.5 = 10.0000. Every call divides the items from index Od on again, so two calls scale
    ''' them twice.
    ''' </summary>
    Private Sub SkalDevCeni(Optional ByVal Od As Integer = 0)

        If TekParam.ZemiStr("dev_nar_kurs_kalk") <> "D" OrElse MojDevKalk.Kurs <= 0 Then Exit Sub

        Dim ii As Integer
        For ii = Od To MojDevKalk.MatDevStavki.Length() - 1
            MojDevKalk.MatDevStavki(ii).StDevCena = Math.Round(MojDevKalk.MatDevStavki(ii).StDevCena / MojDevKalk.Kurs, 4)
        Next

    End Sub
End Class
