''' <summary>
''' Books the cash documents of one order (a type code plus a number) into GStav ledger lines, and
''' can then close that order and open the next one. IzvrsiObrabotka calls the shared AzurBlag.
''' AzurBlag checks the order through Proverki and locks it through ZafatiNalog. It can delete
''' earlier lines, reads the documents through sp_DajKasoviZaKniz, adds up cash totals per division
''' or org unit and per currency, and builds GStavki entries through NapraviGStav. It then saves
''' each entry with SrvGlk.AzStavka, adding contra pairs where needed, and releases the lock. Every
''' step reports into the shared message box and uses the shared connection cn.
''' </summary>
Public Class ObrKnizBlag

    ''' <summary>
    ''' Shown against txtSifNal, which receives this provider in its constructor; NacrtajEkran binds
    ''' it to this form before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Read once when the form is built; DrugoLoad compares it with "D" to decide whether the two
    ''' VAT accounts come from parameters and whether opening a new order is pre-checked.
    ''' </summary>
    Private SlozBlag As String = TekParam.ZemiStr("SlozBlag")
    ''' <summary>
    ''' Default account for the Danok1 lines; DrugoLoad replaces it only when SlozBlag is "D" and
    ''' the KtoVlDDV1 parameter is non-empty. It reaches AzurBlag as wKtoVlDDV1.
    ''' </summary>
    Private KtoVlDDV1 As String = "1300"
    ''' <summary>
    ''' Same rule as KtoVlDDV1, for the Danok2 lines through the KtoVlDDV2 parameter.
    ''' </summary>
    Private KtoVlDDV2 As String = "1301"

    ''~~~~~~~~~~~~ OBJEKTI NA EKRANOT ~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private lblSifNal As New Label()
    Private lblImeNal As New Label()
    ''' <summary>
    ''' Order type code; its text is the Sifra_Nal sent to every query and stored procedure here.
    ''' lblImeNal and GreskaProv are passed in so the control can fill the description and flag
    ''' errors.
    ''' </summary>
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, True)
    Private lblBrDokOd As New Label()
    Private WithEvents txtBrDokOd As New NumTextBox(True)
    Private WithEvents txtBrDokDo As New NumTextBox(True)
    Private lblDatOd As New Label()
    Private WithEvents txtDatOd As New DatumTextBox()
    Private WithEvents txtDatDo As New DatumTextBox()
    Private lblPrazen As New Label()
    Private lblBrNal As New Label()
    ''' <summary>
    ''' Order number; txtBrNal_Enter fills it on entry when it is empty. AzurBlag receives it as
    ''' text, and OtvNovNal receives it converted and incremented.
    ''' </summary>
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private grbOpcii As New GroupBox()
    Private lblZatvNal As New Label()
    Private lblOtvNovNal As New Label()
    ''' <summary>
    ''' Checked in DrugoLoad, so by default a successful posting is followed by ZatvoriGoNalogot.
    ''' </summary>
    Private chZatvNal As New OpstCheckBox()
    ''' <summary>
    ''' Pre-checked in DrugoLoad only when SlozBlag is "D".
    ''' </summary>
    Private chOtvNovNal As New OpstCheckBox()
    ''~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~


    Private iGreska As Integer

    ''' <summary>
    ''' The empty first argument and AktMoznost go to the base form; InitializeComponent runs after
    ''' the base constructor.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        ' The form height comes from TocnaVisina, so the two overrides must agree.
        OpstiPodatociForma("meni-azurdok", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        ' Code field of width 3 with its description label next to it, then the order number field
        ' of width 6.
        DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        ZavrsiNovBezGroup()

        ' The two option check boxes sit in one group placed in the left panel; ZavrsiGroupRadio
        ' closes it with the width given.
        NovGroupRadio(grbOpcii, pnlLev, "opcii")
        DodPoleCheckBox("m-zatvnalog", chZatvNal)
        DodPoleCheckBox("m-otvnovnal", chOtvNovNal)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Starting focus is the type code, because txtBrNal_Enter needs a code before it can
        ' propose a number.
        Me.ActiveControl = txtSifNal
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

        ' Closing the order is the default for every run; the user may uncheck it before
        ' processing.
        chZatvNal.Checked = True

        Dim sKtoVlDDV1, sKtoVlDDV2 As String
        ' Only with SlozBlag "D" are the fixed account defaults replaced; an empty parameter keeps
        ' the default rather than blanking it.
        If SlozBlag = "D" Then
            sKtoVlDDV1 = TekParam.ZemiStr("KtoVlDDV1")
            If sKtoVlDDV1 <> "" Then
                KtoVlDDV1 = sKtoVlDDV1
            End If

            sKtoVlDDV2 = TekParam.ZemiStr("KtoVlDDV2")
            If sKtoVlDDV2 <> "" Then
                KtoVlDDV2 = sKtoVlDDV2
            End If

            chOtvNovNal.Checked = True
        End If

        ' Moves the options group 90 units lower after NacrtajEkran has placed it.
        grbOpcii.Top += 90

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    ''' <summary>
    ''' After confirmation, focus returns to the order number so another order of the same type can
    ''' be entered.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtBrNal
    End Sub

    ''' <summary>
    ''' DatNal starts as Today, but AzurBlag overwrites it by reference with the order date once
    ''' Proverki succeeds. When AzurBlag returns False, neither closing nor opening runs, so a
    ''' failed posting never closes the order.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim DatNal As Date = Today
        If AzurBlag(txtSifNal.Text, txtBrNal.Text, TekstPoraki, KtoVlDDV1, KtoVlDDV2, DatNal) Then
            If chZatvNal.Checked Then
                ZatvoriGoNalogot()
            End If

            If chOtvNovNal.Checked Then
                ' The new order gets the next number, e.g. order 57 leads to 58. Its date is
                ' derived from the posted order's date inside OtvNovNal.
                OtvNovNal(txtSifNal.Text, Konv.TxtVoInt(txtBrNal.Text) + 1, DatNal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dates the new order one day after DatNal, and one more day if that lands on Sunday. For
    ''' example, an order dated Saturday gives a new order dated Monday, while one dated Friday
    ''' gives Saturday.
    ''' </summary>
    Private Sub OtvNovNal(ByVal SifNal As String, ByVal BrNal As Integer, ByVal DatNal As Date)
        DatNal = DatNal.AddDays(1)
        If DatNal.DayOfWeek = DayOfWeek.Sunday Then
            DatNal = DatNal.AddDays(1)
        End If

        Dim cmd As New SqlClient.SqlCommand

        Try

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajNalozi"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", BrNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", DatNal))
                ' The new order is created with Sts_kniz "N", so Proverki will accept it for
                ' booking later; Proverki rejects only "D".
                .Parameters.Add(New SqlClient.SqlParameter("@Sts_kniz", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@VleguvaVoRekap", "D"))

                .ExecuteNonQuery()
            End With

            TekstPoraki.Text += "Nalogot " & SifNal & "/" & BrNal.ToString & " e otvoren"

        Catch ex As Exception
            TekstPoraki.Text += "Ne moze da se otvori nov nalog"
        End Try
    End Sub

    ''' <summary>
    ''' Calls sp_ZatvNalozi with the same number as both lower and upper bound and null dates, so
    ''' the range covers only this order. Every row it returns names an order left open because of a
    ''' balance; the success message appears only when no row came back.
    ''' </summary>
    Private Sub ZatvoriGoNalogot()
        Dim dr As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand()
        Dim DrgDatum As Boolean = True

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZatvNalozi"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", txtSifNal.Text))
            ' The number is passed as the raw text of txtBrNal for both bounds.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", txtBrNal.Text))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_NalDo", txtBrNal.Text))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sts_Kniz", "D"))
            dr = .ExecuteReader()
        End With

        Dim br As String
        Dim nal As String
        With dr
            While .Read
                nal = Konv.ObjVoStr(.Item("Sifra_Nal"))
                br = Konv.ObjVoStr(.Item("Broj_Nal"))

                TekstPoraki.Text += vbCrLf & "Nal " & nal & "/" & br & " ima saldo i ne e zatvoren" & vbCrLf
                ' One returned row is enough to suppress the closed message below.
                DrgDatum = False
            End While
            .Close()
        End With

        If DrgDatum Then
            TekstPoraki.Text += vbCrLf & "Nalogot e zatvoren " & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when at least one document was read and no line failed to save. Returns
    ''' False on failed checks, a failed lock, a failed delete, no documents, or a save failure.
    ''' Being Shared, it uses only its arguments, the shared connection and SrvGlk, not this form's
    ''' controls.
    ''' </summary>
    Public Shared Function AzurBlag(ByVal SifNal As String, ByVal BrNalog As String, ByRef txZaPoraki As OpstTextBox, ByVal wKtoVlDDV1 As String, ByVal wKtoVlDDV2 As String, ByRef wDatNal As Date) As Boolean
        Dim BazaNal As New Data.SqlClient.SqlCommand()
        Dim Baza As New Data.SqlClient.SqlCommand()

        Dim dr As Data.SqlClient.SqlDataReader
        ' Loop indices; ia must keep its value after the search at 452 because it then addresses
        ' the matching currency total.
        Dim j, k, i1, i2, ib, iv, ia As Integer
        Dim ImaZaPrenesVoGlK As Boolean = False

        Dim ImaKtaBlag, ImaGetValuta, ImaVoAnVal, ImaVoDokum As Boolean
        Dim DatNal As Date
        ' Each Kolk_ counter holds the upper bound of its array, so -1 means the array is empty.
        Dim Kolk_RekapDen, Kolk_RekapVal, Kolk_KtaBlag, Kolk_KtoV As Integer
        Dim ZapSocStav As Integer

        Dim Kto_Blag As String = Nothing
        Dim Kto_PoOrgEd As String = Nothing
        Dim Kto_Anal_Kontra_Avt As String = Nothing
        Dim BrisiStGStav As Boolean
        Dim AnDen() As RekapDen
        Dim AnVal() As RekapVal
        Dim VNal() As KasDokumenti
        Dim KtoVrZdr() As String
        Dim KtaBlagovi() As KtaBlag

        Dim Kurs, DanokPov, DanokOdr, OsnZaGK, OsnZaGKd, ZagraniV, ZagraniP, VdVp, VdVpZdan, KojVO As Decimal
        Dim KojVOs As String

        Dim StrKnigPoStav, StrKontra As String

        ' BezGreska changes only on a failed delete of old lines; SsPrevz marks any failure while
        ' saving the built lines.
        Dim BezGreska As Boolean = True
        Dim SsPrevz As Boolean = False

        StrKnigPoStav = TekParam.ZemiStr("KnizBlagPoStavki")
        StrKontra = TekParam.ZemiStr("KasStavDetal")

        BazaNal.Connection = cn
        Baza.Connection = cn

        ' Clears earlier messages; every later step appends to this box.
        txZaPoraki.Text = ""
        ' Proverki fills DatNal, Kto_Blag, BrisiStGStav, Kto_PoOrgEd and Kto_Anal_Kontra_Avt. It
        ' returns False for a missing or already booked order, or when the user declines to
        ' continue, and then nothing is locked or written.
        If Not Proverki(SifNal, Konv.ObjVoInt(BrNalog), DatNal, Kto_Blag, txZaPoraki, BrisiStGStav, Kto_PoOrgEd, Kto_Anal_Kontra_Avt) Then
            Return False
        End If

        wDatNal = DatNal

        Dim StapkaDDV As Decimal = New Decimal(18)
        Dim VoVal_StapkaDDV As Decimal = New Decimal(5)
        BazaDDVStapki.VazeckiStapkiZaDatum(DatNal, StapkaDDV, VoVal_StapkaDDV)

        ' ReDim to -1 gives zero-length arrays, so the For loops over 0 To -1 below run no times
        ' until something is added.
        Kolk_RekapVal = -1
        ReDim AnVal(Kolk_RekapVal)

        Kolk_RekapDen = -1
        ReDim AnDen(Kolk_RekapDen)

        Kolk_KtaBlag = -1
        ReDim KtaBlagovi(Kolk_KtaBlag)

        Kolk_KtoV = -1
        ReDim KtoVrZdr(Kolk_KtoV)

        ' Unless the cash account is split by org unit, one total with empty OE and division is
        ' seeded first. Denar documents without a division add into it, and it is posted even when
        ' nothing adds into it.
        If Kto_PoOrgEd <> "D" Then
            Kolk_RekapDen = 0
            ReDim AnDen(Kolk_RekapDen)
            AnDen(0).Sifra_OE = ""
            AnDen(0).Sifra_Div = ""
            AnDen(0).Dolzi = 0
            AnDen(0).Pobaruva = 0
        End If

        ' Runs exactly once. Continue For jumps past OslobTekNalog, so an order that could not be
        ' locked is not released; ImaZaPrenesVoGlK then stays False and the function reports that
        ' there is nothing to post.
        For ZapSocStav = 0 To 0
            If ZafatiNalog(txZaPoraki, SifNal, BrNalog) = False Then
                Continue For
            End If

            ' Set only when Proverki found existing lines and the user agreed to delete them; only
            ' lines with OdKade 'S' are removed.
            If BrisiStGStav Then
                Try
                    With Baza
                        '@@@@@@@@@@@@@@@@ Brise stavki ........................
                        .CommandType = CommandType.Text
                        .CommandText = "DELETE FROM GStav WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal AND OdKade='S'"
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", BrNalog))
                        .ExecuteNonQuery()
                    End With

                Catch ex As Exception
                    BezGreska = False
                    txZaPoraki.Text += "Gr.pri brisenje na stavki od nalogot " & ex.Message & vbCrLf
                    txZaPoraki.BackColor = Color.Red
                End Try
            End If


            Dim br_stav, RbrNalog As Integer

            ' After a failed delete, the lock is released and Exit Function returns the Boolean
            ' default, False.
            If BezGreska = False Then
                OslobTekNalog(SifNal, BrNalog)
                Exit Function
            End If

            RbrNalog = 0

            ' VNal grows in steps of 100. With 101 slots (0..100), the 102nd row gives k = 101 >
            ' 100, and the array grows to 0..200.
            br_stav = 100
            ReDim VNal(br_stav)
            With BazaNal
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKasoviZaKniz"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", BrNalog))
                If StrKontra = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KnizBlagPoStavki", "S"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KnizBlagPoStavki", StrKnigPoStav))
                End If
                dr = .ExecuteReader()
            End With

            k = -1
            Dim StrKtoOsn As String

            While dr.Read
                k += 1
                If k > br_stav Then
                    br_stav += 100
                    ReDim Preserve VNal(br_stav)
                End If

                With VNal(k)
                    .Sifra_oe = Konv.ObjVoStr(dr("Sifra_OE"))
                    .Konto = Konv.ObjVoStr(dr("Kto_Anal"))
                    .KojaVal = Konv.ObjVoStr(dr("KojaVal")).Trim
                    .Sifra_Div = Konv.ObjVoStr(dr("Sifra_Div"))
                    .Dolzi = Konv.ObjVoDec(dr("Dolzi"))
                    .Pobaruva = Konv.ObjVoDec(dr("Pobaruva"))
                    .Dev_Dolzi = Konv.ObjVoDec(dr("Dev_Dolzi"))
                    .Dev_Pobar = Konv.ObjVoDec(dr("Dev_Pobar"))
                    .Opis = Konv.ObjVoStr(dr("Opis"))
                    .Kto_Osnovica = Konv.ObjVoStr(dr("Kto_Osnovica"))
                    .Kto_Blag = Konv.ObjVoStr(dr("Kto_Blag")).Trim
                    .Danok1 = Konv.ObjVoDec(dr("Danok1"))
                    .Danok2 = Konv.ObjVoDec(dr("Danok2"))
                    .Kto_Osn_DaliDev = Konv.ObjVoStr(dr("Kto_Osn_DaliDev"))
                    .Kto_Osn_DaliKup = Konv.ObjVoStr(dr("Kto_Osn_DaliKup"))

                    ' A document without its own cash account falls back to the order type's
                    ' Kto_Blag; the same rule is repeated at 446 so both passes find the same key.
                    If .Kto_Blag = "" Then
                        StrKtoOsn = Kto_Blag
                    Else
                        StrKtoOsn = .Kto_Blag
                    End If

                    ' Collects each distinct cash account once, by linear search.
                    ImaKtaBlag = False
                    For ib = 0 To Kolk_KtaBlag
                        If KtaBlagovi(ib).Kto_Blag = StrKtoOsn Then
                            ImaKtaBlag = True
                            Exit For
                        End If
                    Next ib

                    If Not ImaKtaBlag Then
                        Kolk_KtaBlag += 1
                        ReDim Preserve KtaBlagovi(Kolk_KtaBlag)
                        KtaBlagovi(Kolk_KtaBlag).Kto_Blag = StrKtoOsn
                    End If

                    ' Collects each distinct non-empty currency once; denar rows add none.
                    If .KojaVal <> "" Then
                        ImaGetValuta = False
                        For iv = 0 To Kolk_KtoV
                            If KtoVrZdr(iv) = .KojaVal Then
                                ImaGetValuta = True
                                Exit For
                            End If
                        Next iv
                        If Not ImaGetValuta Then
                            Kolk_KtoV += 1
                            ReDim Preserve KtoVrZdr(Kolk_KtoV)
                            KtoVrZdr(Kolk_KtoV) = .KojaVal
                        End If
                    End If
                End With


            End While

            dr.Close()
            ' Trims VNal to the rows read; with no rows k is -1, and the array becomes empty.
            br_stav = k
            ReDim Preserve VNal(br_stav)

            If k > -1 Then
                ImaZaPrenesVoGlK = True
            End If

            ' Creates a zeroed total for every cash account and currency pair. For example, 2
            ' accounts and 3 currencies give 6 totals, including pairs no document uses. The
            ' search at 452 always finds its pair because both lists were filled from the same
            ' rows.
            If Kolk_KtoV > -1 Then
                For ib = 0 To Kolk_KtaBlag
                    For iv = 0 To Kolk_KtoV
                        Kolk_RekapVal += 1
                        ReDim Preserve AnVal(Kolk_RekapVal)
                        AnVal(Kolk_RekapVal).Kto_Blag = KtaBlagovi(ib).Kto_Blag
                        AnVal(Kolk_RekapVal).KojaVal = KtoVrZdr(iv)
                        AnVal(Kolk_RekapVal).Dolzi = 0
                        AnVal(Kolk_RekapVal).Pobaruva = 0
                        AnVal(Kolk_RekapVal).Dev_Dolzi = 0
                        AnVal(Kolk_RekapVal).Dev_Pobar = 0
                    Next iv
                Next ib
            End If

            If ImaZaPrenesVoGlK Then

                i2 = 0
                Dim GStavkiKnizBlag() As GStavki = Nothing

                ' Second pass over the documents read: totals, document lines, tax lines and base
                ' lines.
                For i1 = 0 To br_stav

                    ' A row with neither Konto nor Kto_Osnovica adds nothing to any total and
                    ' produces no line.
                    If VNal(i1).Konto = "" AndAlso VNal(i1).Kto_Osnovica = "" Then
                        Continue For
                    End If

                    ' Denar rows add to AnDen, keyed by division alone or by org unit plus
                    ' division when the account is split by org unit. Foreign rows add to AnVal,
                    ' keyed by cash account and currency.
                    If VNal(i1).KojaVal = "" Then
                        If Kto_PoOrgEd <> "D" Then

                            ImaVoDokum = False
                            For j = 0 To Kolk_RekapDen
                                ' Here only the division is compared; the seeded row at index 0
                                ' collects documents whose division is empty.
                                If AnDen(j).Sifra_Div = VNal(i1).Sifra_Div Then
                                    ImaVoDokum = True
                                    Exit For
                                End If
                            Next

                            If Not ImaVoDokum Then
                                Kolk_RekapDen += 1
                                ReDim Preserve AnDen(Kolk_RekapDen)
                                j = Kolk_RekapDen
                                AnDen(j).Sifra_OE = ""
                                AnDen(j).Sifra_Div = VNal(i1).Sifra_Div
                                AnDen(j).Dolzi = 0
                                AnDen(j).Pobaruva = 0
                            End If
                            AnDen(j).Dolzi += VNal(i1).Dolzi
                            AnDen(j).Pobaruva += VNal(i1).Pobaruva
                        Else

                            ImaVoDokum = False
                            For j = 0 To Kolk_RekapDen
                                ' Split by org unit: a new total is opened for each new OE and
                                ' division pair.
                                If AnDen(j).Sifra_OE = VNal(i1).Sifra_oe AndAlso AnDen(j).Sifra_Div = VNal(i1).Sifra_Div Then
                                    ImaVoDokum = True
                                    Exit For
                                End If
                            Next

                            If Not ImaVoDokum Then
                                Kolk_RekapDen += 1
                                ReDim Preserve AnDen(Kolk_RekapDen)
                                j = Kolk_RekapDen
                                AnDen(j).Sifra_OE = VNal(i1).Sifra_oe
                                AnDen(j).Sifra_Div = VNal(i1).Sifra_Div
                                AnDen(j).Dolzi = 0
                                AnDen(j).Pobaruva = 0
                            End If
                            AnDen(j).Dolzi += VNal(i1).Dolzi
                            AnDen(j).Pobaruva += VNal(i1).Pobaruva
                        End If
                    Else

                        If VNal(i1).Kto_Blag = "" Then
                            StrKtoOsn = Kto_Blag
                        Else
                            StrKtoOsn = VNal(i1).Kto_Blag
                        End If

                        For ia = 0 To Kolk_RekapVal
                            If AnVal(ia).KojaVal = VNal(i1).KojaVal AndAlso AnVal(ia).Kto_Blag = StrKtoOsn Then
                                ImaVoAnVal = True
                                Exit For
                            End If
                        Next ia

                        ' ia still points at the pair found by the search above, so all four
                        ' amounts, local and foreign, are added there.
                        AnVal(ia).Dolzi += VNal(i1).Dolzi
                        AnVal(ia).Pobaruva += VNal(i1).Pobaruva
                        AnVal(ia).Dev_Dolzi += VNal(i1).Dev_Dolzi
                        AnVal(ia).Dev_Pobar += VNal(i1).Dev_Pobar
                    End If

                    ' The document's own line swaps sides. Its Pobaruva goes in as Dolzi and its
                    ' Dolzi as Pobaruva, so a document with Dolzi 100 gives a line with Pobaruva
                    ' 100 on Konto. The cash totals are posted unswapped at 547 and 553.
                    If VNal(i1).Konto <> "" Then
                        NapraviGStav(GStavkiKnizBlag, VNal(i1).Konto, VNal(i1).Sifra_oe, VNal(i1).Pobaruva, VNal(i1).Dolzi, SifNal, BrNalog, DatNal, RbrNalog, VNal(i1).KojaVal, VNal(i1).Dev_Pobar, VNal(i1).Dev_Dolzi, VNal(i1).Sifra_Div, DatNal, VNal(i1).Opis)
                    End If

                    ' A row with a base account is split into tax lines and a base line, with the
                    ' taxes taken out of the base.
                    If VNal(i1).Kto_Osnovica <> "" Then

                        Kurs = 1
                        If VNal(i1).KojaVal <> "" Then
                            If VNal(i1).Dev_Dolzi <> 0 Then
                                Kurs = VNal(i1).Dolzi / VNal(i1).Dev_Dolzi
                            ElseIf VNal(i1).Dev_Pobar <> 0 Then
                                Kurs = VNal(i1).Pobaruva / VNal(i1).Dev_Pobar
                            End If
                        End If

                        DanokPov = 0
                        DanokOdr = 0
                        OsnZaGK = VNal(i1).Dolzi
                        OsnZaGKd = VNal(i1).Pobaruva


                        ' The Danok1 line goes to the VAT account opposite the document's side.
                        ' With Dolzi non-zero the tax is passed as Pobaruva, otherwise as Dolzi;
                        ' it always carries no currency.
                        If VNal(i1).Danok1 <> 0 Then
                            ZagraniV = 0 : ZagraniP = 0
                            If VNal(i1).Dolzi <> 0 Then
                                ZagraniV = VNal(i1).Danok1
                            Else
                                ZagraniP = VNal(i1).Danok1

                            End If
                            NapraviGStav(GStavkiKnizBlag, wKtoVlDDV1, VNal(i1).Sifra_oe, ZagraniP, ZagraniV, SifNal, BrNalog, DatNal, RbrNalog, "", 0, 0, VNal(i1).Sifra_Div, DatNal, VNal(i1).Opis)
                            DanokPov = VNal(i1).Danok1
                        End If

                        ' Same rule as Danok1, on the second VAT account.
                        If VNal(i1).Danok2 <> 0 Then
                            ZagraniV = 0 : ZagraniP = 0
                            If VNal(i1).Dolzi <> 0 Then
                                ZagraniV = VNal(i1).Danok2
                            Else
                                ZagraniP = VNal(i1).Danok2
                            End If

                            NapraviGStav(GStavkiKnizBlag, wKtoVlDDV2, VNal(i1).Sifra_oe, ZagraniP, ZagraniV, SifNal, BrNalog, DatNal, RbrNalog, "", 0, 0, VNal(i1).Sifra_Div, DatNal, VNal(i1).Opis)
                            DanokOdr = VNal(i1).Danok2

                        End If


                        ' Both taxes come off the side that holds the amount. For example, Dolzi
                        ' 118 with Danok1 18 leaves a base of 100; with Dolzi zero, the Pobaruva
                        ' side is reduced instead.
                        If OsnZaGK <> 0 Then
                            OsnZaGK -= (DanokPov + DanokOdr)
                        Else
                            OsnZaGKd -= (DanokPov + DanokOdr)
                        End If

                        VdVp = 0
                        VdVpZdan = 0
                        KojVO = 1
                        KojVOs = ""

                        ' Only when the base account is marked "D" does the base line carry the
                        ' document's currency. KojVO is the ratio of local to foreign amounts,
                        ' e.g. 615 / 10 = 61.5, and stays 1 when both foreign amounts are zero.
                        If VNal(i1).Kto_Osn_DaliDev = "D" Then
                            KojVOs = VNal(i1).KojaVal
                            If (VNal(i1).Dev_Dolzi + VNal(i1).Dev_Pobar) <> 0 Then
                                KojVO = (VNal(i1).Dolzi + VNal(i1).Pobaruva) / (VNal(i1).Dev_Dolzi + VNal(i1).Dev_Pobar)
                            End If

                            VdVp = OsnZaGK * KojVO
                            VdVpZdan = OsnZaGKd * KojVO

                        End If

                        ' With a Konto present, the base line keeps the document's own sides;
                        ' without one, it is swapped like the document and tax lines.
                        If VNal(i1).Konto <> "" Then
                            NapraviGStav(GStavkiKnizBlag, VNal(i1).Kto_Osnovica, VNal(i1).Sifra_oe, OsnZaGK, OsnZaGKd, SifNal, BrNalog, DatNal, RbrNalog, KojVOs, VdVp, VdVpZdan, VNal(i1).Sifra_Div, DatNal, VNal(i1).Opis)
                        Else
                            NapraviGStav(GStavkiKnizBlag, VNal(i1).Kto_Osnovica, VNal(i1).Sifra_oe, OsnZaGKd, OsnZaGK, SifNal, BrNalog, DatNal, RbrNalog, KojVOs, VdVpZdan, VdVp, VNal(i1).Sifra_Div, DatNal, VNal(i1).Opis)
                        End If


                    End If

                Next i1

                ' One cash-account line per AnDen total, with the summed Dolzi and Pobaruva on the
                ' same sides and no currency.
                If Kolk_RekapDen > -1 Then
                    For j = 0 To Kolk_RekapDen
                        NapraviGStav(GStavkiKnizBlag, Kto_Blag, AnDen(j).Sifra_OE, AnDen(j).Dolzi, AnDen(j).Pobaruva, SifNal, BrNalog, DatNal, RbrNalog, "", 0, 0, AnDen(j).Sifra_Div, DatNal, "")
                    Next j
                End If

                ' One line per cash account and currency, with empty org unit and division;
                ' NapraviGStav derives its rate from the summed amounts.
                If Kolk_RekapVal > -1 Then
                    For ia = 0 To Kolk_RekapVal
                        NapraviGStav(GStavkiKnizBlag, AnVal(ia).Kto_Blag, "", AnVal(ia).Dolzi, AnVal(ia).Pobaruva, SifNal, BrNalog, DatNal, RbrNalog, AnVal(ia).KojaVal, AnVal(ia).Dev_Dolzi, AnVal(ia).Dev_Pobar, "", DatNal, "")
                    Next ia
                End If

                Dim vsDog As Integer = 0
                If Not GStavkiKnizBlag Is Nothing Then

                    Try
                        ' Lines are saved in build order; the first not-saved result stops the
                        ' loop, and lines already saved stay.
                        For i2 = 0 To UBound(GStavkiKnizBlag)

                            With GStavkiKnizBlag(i2)

                                Dim RezAz As SrvGlk.RezAzStavkaGlk = SrvGlk.AzStavka(.Sifra_Nal, .Broj_nal, .Datum_Nal, .RbrNalog + vsDog, .Kto, .Datum_dok, "0", "", .Sifra_OE, "", .Dolzi.ToString, .Pobaruva.ToString, .Opis, "P", "",
                                                0, 0, "", "", .KojaVal, .Kurs.ToString, .Dev_Dolzi.ToString, .Dev_Pobaruva.ToString, Nothing, "", .Sifra_Div, "", "")
                                ' A zero line comes back Izbrisano (nothing to write); only a not-saved result stops.
                                If RezAz = SrvGlk.RezAzStavkaGlk.NeEZacuvano OrElse RezAz = SrvGlk.RezAzStavkaGlk.NeEZacuvanoGreska Then
                                    txZaPoraki.BackColor = Color.Red
                                    SsPrevz = True
                                    Exit For
                                End If

                                ' Contra pairs are added only when the order type defines a contra
                                ' account.
                                If Kto_Anal_Kontra_Avt.Trim <> "" Then
                                    If Not Doknizi_Kontra_Stavki(Kto_Blag, Kto_Anal_Kontra_Avt, GStavkiKnizBlag(i2), vsDog) Then
                                        txZaPoraki.BackColor = Color.Red
                                        SsPrevz = True
                                        Exit For
                                    End If
                                End If

                            End With

                        Next i2

                    Catch ex As Exception
                        txZaPoraki.Text += ex.Message & vbCrLf
                        txZaPoraki.BackColor = Color.Red
                        SsPrevz = True
                    End Try


                    ' After a full loop i2 equals the number of built lines. After an early stop
                    ' it is the index of the failing line, so the count covers only the lines
                    ' before it, plus contra lines.
                    txZaPoraki.Text += "Vneseni " & (i2 + vsDog).ToString & " stavki vo nalog " & SifNal & "/" & BrNalog

                End If

            End If

            ' Runs after the Try, so the order is released even when a posting step
            ' failed or there was nothing to post.
            OslobTekNalog(SifNal, BrNalog)

        Next ZapSocStav

        ' With no documents the function returns False even though the lock was taken and
        ' released; with documents, any save failure also gives False.
        If ImaZaPrenesVoGlK = False Then
            txZaPoraki.Text += vbCrLf & "NEMA NI EDEN DOKUMENT ZA A@URIRAWE."
            Return False
        Else
            If SsPrevz Then Return False

            Return True
        End If

    End Function
    ''' <summary>
    ''' Appends one line to the array passed by reference, creating it when it is Nothing. RbrNal is
    ''' incremented by reference, so lines are numbered 1, 2, 3 in the order they are built.
    ''' </summary>
    Public Shared Sub NapraviGStav(ByRef GstavkiOdDok() As GStavki, ByVal Konto As String, ByVal Sifra_OE As String, ByVal Dolzi As Decimal, ByVal Pobaruva As Decimal,
    ByVal Sifra_nal As String, ByVal Broj_nal As String, ByVal Datum_nal As Date, ByRef RbrNal As Integer, ByVal KojaVal As String, ByVal Dev_Dolzi As Decimal, ByVal Dev_Pobar As Decimal,
    ByVal Sifra_Div As String, ByVal Datum_Dok As Date, ByVal wOpis As String)

        Dim k As Integer

        If GstavkiOdDok Is Nothing Then
            k = 0
            ReDim GstavkiOdDok(k)
        Else
            k = UBound(GstavkiOdDok) + 1
            ReDim Preserve GstavkiOdDok(k)
        End If


        GstavkiOdDok(k).MoraNova = "D"
        GstavkiOdDok(k).DaliKup = "N"
        GstavkiOdDok(k).Sifra_OE = Sifra_OE
        GstavkiOdDok(k).Sifra_Div = Sifra_Div
        GstavkiOdDok(k).AnID = 0

        GstavkiOdDok(k).Opis = wOpis
        GstavkiOdDok(k).Opis2 = ""
        GstavkiOdDok(k).KojaVal = KojaVal
        RbrNal += 1
        GstavkiOdDok(k).RbrNalog = RbrNal
        GstavkiOdDok(k).Sifra_Nal = Sifra_nal
        GstavkiOdDok(k).Broj_nal = Broj_nal
        GstavkiOdDok(k).Datum_Nal = Datum_nal
        GstavkiOdDok(k).Datum_dok = Datum_Dok
        GstavkiOdDok(k).Kto = Konto
        GstavkiOdDok(k).Dolzi = Dolzi
        GstavkiOdDok(k).Dev_Dolzi = Dev_Dolzi
        GstavkiOdDok(k).Pobaruva = Pobaruva
        GstavkiOdDok(k).Dev_Pobaruva = Dev_Pobar

        ' The rate is the local total divided by the foreign total, rounded to 6 places, e.g. (615
        ' + 0) / (10 + 0) = 61.5. Lines without foreign amounts get 0.
        If Dev_Dolzi + Dev_Pobar <> 0 Then
            GstavkiOdDok(k).Kurs = Math.Round((Dolzi + Pobaruva) / (Dev_Dolzi + Dev_Pobar), 6)
        Else
            GstavkiOdDok(k).Kurs = 0
        End If

    End Sub
    ''' <summary>
    ''' Loads the order and rejects it when it is missing or its Sts_kniz is "D". It then reads the
    ''' cash and contra accounts from the order type and the org-unit flag from the cash account. A
    ''' failed load of type or account leaves those ByRef values as the caller passed them.
    ''' </summary>
    Private Shared Function Proverki(ByVal SifNal As String, ByVal TekBrNal As Integer, ByRef DatNal As Date, ByRef Kto_Blag As String, ByRef txZaPoraki As OpstTextBox,
                                     ByRef BrisiStGStav As Boolean, ByRef Kto_PoOrgEd As String, ByRef Kto_Anal_Kontra_Avt As String) As Boolean
        Dim Baza As New BazaNalozi()
        Dim cmd As Data.SqlClient.SqlCommand
        Dim wGreski As Greski = Nothing
        Dim Prodolzi As Boolean = True
        Dim Pos As String
        Dim KolkuStGSt As Integer

        BrisiStGStav = False

        With Baza
            .Sifra_Nal = SifNal
            .Broj_Nal = TekBrNal
            If Not .Podigni(True, PodigniOpcii.Postoecki, wGreski) Then
                txZaPoraki.Text = resTek.GetStrRob("otvorinal")
                Return False
            Else
                If .Sts_kniz = "D" Then
                    txZaPoraki.Text = resTek.GetStrRob("proknal")
                    Return False
                End If
            End If

            DatNal = .Datum_Nal
            Dim BazaTipN As New BazaTipNal()
            With BazaTipN
                If .Podigni(SifNal, PodigniOpcii.Postoecki, wGreski) Then
                    Kto_Blag = .Kto_Blag
                    Kto_Anal_Kontra_Avt = .Kto_Anal_Kontra_Avt
                End If
            End With


            Dim BazaAnaliti As New BazaAnal()
            If BazaAnaliti.Podigni(Kto_Blag, PodigniOpcii.Postoecki, wGreski) Then
                Kto_PoOrgEd = BazaAnaliti.DaliOrg
            End If


        End With

        ' Counts every GStav line of the order, of any origin, although only 'S' lines are deleted
        ' later.
        cmd = New Data.SqlClient.SqlCommand("SELECT Count(*) FROM GStav Where Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal", cn)
        cmd.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
        cmd.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", TekBrNal))
        KolkuStGSt = Konv.ObjVoInt(cmd.ExecuteScalar)
        ' When lines exist, the first question defaults to Ne, and declining makes the function
        ' return False. Only after agreeing is the delete question asked, and that one defaults to
        ' Da.
        If KolkuStGSt > 0 Then
            Dim RNorrelor As ResN = ResNasi.ResNorrelorDaj

            Pos = RNorrelor.GetStrRob("prodolzi")
            Prodolzi = Msg.Norrelor("knizvogstav", Pos, DaNe.Ne)


            If Prodolzi Then
                BrisiStGStav = Msg.Norrelor("BrisiStaroKniz", DaNe.Da)
            End If
        End If

        Return Prodolzi

    End Function

    ''' <summary>
    ''' DoEvents lets the message box repaint before the lock call. Only the Greska and Zafaten
    ''' results are treated as failure; any other result counts as locked.
    ''' </summary>
    Private Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean
        Application.DoEvents()

        Dim Rez As SrvGlk.ZafatenNalog = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)

        If Rez = SrvGlk.ZafatenNalog.Greska OrElse Rez = SrvGlk.ZafatenNalog.Zafaten Then
            JaviNemozeNalog(txtZaPor, Rez, Sifra_Nal, Broj_Nal)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Appends a message that tells apart an order held by another station from a failed check;
    ''' other statuses add nothing.
    ''' </summary>
    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            txtZaPor.Text += "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica"
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            txtZaPor.Text += "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal
        End If
    End Sub

    Private Shared Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)
    End Sub


    ''' <summary>
    ''' Only a line on the order type's cash account gets a contra pair; any other line returns True
    ''' with nothing saved. The first copy has its sides swapped, and the second keeps the original
    ''' sides on the contra account. The second is saved only if the first was. GStavki is a
    ''' Structure, so the copies leave the array entry unchanged.
    ''' </summary>
    Private Shared Function Doknizi_Kontra_Stavki(ByVal wKto_Blag As String, ByVal wKto_Anal_Kontra_Avt As String, ByVal wStavkaOdDok As GStavki,
                                                  ByRef KolkuKontraStavki As Integer) As Boolean

        'Dopolnitelno, ako kontro-izvrsnata smetka e ista kako analitikata na nalogot (t.e. analitikata i naslovot se ista lica),
        'tada e potrebno da se evidentiraat i kontro-iznosite (pr: a na "obvrski", a kontra na oba konta i naslovot)
        'a ne kako sto momentalno stanuva da se evidentiraat kontro-iznosite samo kontra na t.r.(analitikata)
        'tuku se brojkata se gubi.....



        If wStavkaOdDok.Kto.Trim <> wKto_Blag.Trim Then
            'Ova znaci od analitikata vo nalogot nema kontra stavki 
            'a kontra izvrsnata analitika e samo ovaa smetka.
            Return True
        Else

            'Gi vadi stavkata PoStranaKontra 
            Dim wStavkaPoStrKontra As GStavki = wStavkaOdDok
            Swap_D_P(wStavkaPoStrKontra)

            ' The offset is incremented before each save, so the pair lands at RbrNalog plus the
            ' new offset; the caller's counter keeps both increments.
            KolkuKontraStavki += 1
            Dim Prodolzi As Boolean = CistoZacuvajStavka(wStavkaPoStrKontra, KolkuKontraStavki)
            If Prodolzi Then

                Dim wStavkaOglavenoNaSmetka As GStavki = wStavkaOdDok
                wStavkaOglavenoNaSmetka.Kto = wKto_Anal_Kontra_Avt

                KolkuKontraStavki += 1
                Prodolzi = CistoZacuvajStavka(wStavkaOglavenoNaSmetka, KolkuKontraStavki)
            End If
            Return Prodolzi

        End If
    End Function

    ''' <summary>
    ''' Swaps both the local and the foreign amounts, so the rate in Kurs still fits the swapped
    ''' line.
    ''' </summary>
    Private Shared Sub Swap_D_P(ByRef wGStavka As GStavki)
        Dim staraVal As Decimal
        staraVal = wGStavka.Dolzi
        wGStavka.Dolzi = wGStavka.Pobaruva
        wGStavka.Pobaruva = staraVal

        staraVal = wGStavka.Dev_Dolzi
        wGStavka.Dev_Dolzi = wGStavka.Dev_Pobaruva
        wGStavka.Dev_Pobaruva = staraVal
    End Sub


    ''' <summary>
    ''' Saves at RbrNalog plus the offset. Returns False only when AzStavka reports the line not
    ''' saved; a zero line (Izbrisano) goes on.
    ''' </summary>
    Private Shared Function CistoZacuvajStavka(ByVal wGStavka As GStavki, ByVal wOffset_Rbr As Integer) As Boolean
        'Zacuva stavka predhodno generirana na dadeniot RbrNalog

        Dim wRbrNaloga As Integer = wGStavka.RbrNalog + wOffset_Rbr
        ' Copies the line's fields into the argument order AzStavka expects; the fixed values
        ' match the ones AzurBlag passes for a main line.
        Dim SifNal As String = wGStavka.Sifra_Nal
        Dim BrNal As String = wGStavka.Broj_nal
        Dim DatNal As Date = wGStavka.Datum_Nal
        Dim RbNal As Integer = wRbrNaloga
        Dim Kto As String = wGStavka.Kto
        Dim DatDok As Date = wGStavka.Datum_dok
        Dim St As String = "0"
        Dim DP As String = ""
        Dim SifOrg As String = wGStavka.Sifra_OE
        Dim TDok As String = ""
        Dim SDolzi As String = wGStavka.Dolzi.ToString
        Dim SPobaruva As String = wGStavka.Pobaruva.ToString
        Dim WOpis As String = wGStavka.Opis
        Dim DevDP As String = "P"
        Dim BrInterenNal As String = ""

        Dim RvalRv As Integer = 0

        Dim RezAz As SrvGlk.RezAzStavkaGlk = SrvGlk.AzStavka(SifNal, BrNal, DatNal, RbNal, Kto, DatDok, St, DP, SifOrg, TDok, SDolzi, SPobaruva, WOpis, DevDP, BrInterenNal, RvalRv, 0, "", "",
                           wGStavka.KojaVal, wGStavka.Kurs.ToString, wGStavka.Dev_Dolzi.ToString, wGStavka.Dev_Pobaruva.ToString, Nothing, "", wGStavka.Sifra_Div, "", "")
        If RezAz = SrvGlk.RezAzStavkaGlk.NeEZacuvano OrElse RezAz = SrvGlk.RezAzStavkaGlk.NeEZacuvanoGreska Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' One built ledger line; AzurBlag and CistoZacuvajStavka send its fields to SrvGlk.AzStavka,
    ''' with amounts and rate converted to text.
    ''' </summary>
    Public Structure GStavki
        Public Sifra_Nal As String
        Public Broj_nal As String
        Public Datum_Nal As Date
        Public Kto As String
        Public Datum_dok As Date
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobaruva As Decimal
        Public KojaVal As String
        Public Kurs As Decimal
        Public Sifra_OE As String
        Public AnID As Integer
        Public Opis As String
        Public Opis2 As String
        Public RbrNalog As Integer
        Public DaliOrg As String
        Public DaliKup As String
        Public DaliDev As String
        Public MoraNova As String
        Public Sifra_Div As String
    End Structure

    ''' <summary>
    ''' One distinct cash account found among the documents.
    ''' </summary>
    Private Structure KtaBlag
        Public Kto_Blag As String
        Public PoOrgEd As String
    End Structure
    ''' <summary>
    ''' Foreign-currency total for one cash account and currency, with both local and foreign
    ''' amounts.
    ''' </summary>
    Private Structure RekapVal
        Public Kto_Blag As String
        Public Sifra_OE As String
        Public KojaVal As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobar As Decimal
    End Structure


    ''' <summary>
    ''' One document row returned by sp_DajKasoviZaKniz, filled field by field from the reader.
    ''' </summary>
    Private Structure KasDokumenti
        Public Sifra_oe As String
        Public Opis As String
        Public Konto As String
        Public KojaVal As String
        Public Sifra_Div As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobar As Decimal
        Public Danok1 As Decimal
        Public Danok2 As Decimal
        Public Kto_Osnovica As String
        Public Kto_Osn_DaliDev As String
        Public Kto_Osn_DaliKup As String
        Public Kto_Blag As String
    End Structure


    ''' <summary>
    ''' Denar total keyed by division, or by org unit plus division when the cash account is split
    ''' by org unit.
    ''' </summary>
    Private Structure RekapDen
        Public Kto_Blag As String
        Public Sifra_OE As String
        Public Sifra_Div As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
    End Structure

    ''' <summary>
    ''' Proposes a number only when a type code is entered and the number is still empty; a failed
    ''' load leaves the field blank.
    ''' </summary>
    Private Sub txtBrNal_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        If txtSifNal.Text.Trim <> "" AndAlso txtBrNal.Text.Trim = "" Then
            Dim br = New BazaBrNal
            br.Sifra_Nal = txtSifNal.Text
            Dim wGreski As Greski = Nothing
            If br.Podigni(True, PodigniOpcii.Postoecki, wGreski) Then
                txtBrNal.Text = br.Broj_nal.ToString
            End If

        End If
    End Sub

End Class
