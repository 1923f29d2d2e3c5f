' Fills three grid lists from the calculation object MojDevKalk, checks that calculation before it
' is accepted, and works out how booked costs and taxes are spread over its items. The item,
' tariff and tariff-line arrays are first copied from MojDevKalk into the form's own arrays, and
' each grid is built from those copies. DodeliNaim sets TekCarBr to the first tariff number, and
' DodeliNaimSt shows only the tariff lines whose Sifra equals it, so DodeliNaim has to run first.
' DrugoProveriAkc chains the currency, division, price, serial-number and order checks.
' PresmTrosDanok totals the ledger documents and hands the split to RaspredeliTrosDanok.
Option Explicit On

Partial Public Class MaskDevKalk
    Inherits WTrgP.MaskOpstSoTab

    ''' <summary>
    ''' Rebuilds lstStavki from a fresh copy of MojDevKalk.MatDevStavki that has gone through
    ''' SpoiMultiSifri; each item with a non-blank article code becomes one 27-column row, and items
    ''' with a blank code are skipped.
    ''' </summary>
    Private Sub DodeliMatStavki()

        Dim Pom1 As Integer
        With MojDevKalk
            ' UBound gives the last index, so Pom1 + 1 elements are copied: UBound 4 makes ReDim
            ' (4) create 5 slots, and all 5 are copied. An array with upper bound -1 gives an
            ' empty copy and no rows.
            Pom1 = UBound(.MatDevStavki)
            ReDim MatStavki(Pom1)
            Array.Copy(.MatDevStavki, MatStavki, Pom1 + 1)
        End With

        ' SpoiMultiSifri receives the copy and its last index before any row is built, so the grid
        ' shows the items as they are after that call.
        SpoiMultiSifri(MatStavki, Pom1)

        Dim Pat As String = ""

        Dim Pres_Carina As Decimal = 0
        Dim StPRELEV As Decimal

        Dim KumZemi As Decimal = 0

        Dim Pom7 As String

        Dim Sod_Meri As String

        ' PocniCrtanje and ZavrsiCrtanjeBezFokus bracket the whole refill, and the list is cleared
        ' inside that bracket so old rows never mix with new ones.
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        Dim i As Integer, Pom6 As Integer
        For Pom6 = 0 To Pom1
            i = Pom6
            With MatStavki(i)
                If Not .StSifra_Art = "" Then
                    ' A missing serial control value is shown as an empty string.
                    If .StKontrSer Is Nothing Then
                        Pom7 = ""
                    Else
                        Pom7 = .StKontrSer
                    End If

                    StPRELEV = .StPrelev
                    ' When PrelevEdm is "D" the levy is shown per unit, so StPrelev 120 on StKolic
                    ' 4 gives 30; a zero quantity keeps the total and avoids a division by zero.
                    If PrelevEdm = "D" And Not .StKolic = 0 Then StPRELEV = StPRELEV / .StKolic

                    ' Reset for each item so a previous item's value never carries over.
                    ' Alternate-quantity pricing wins over the special price when both flags are
                    ' "D", and with neither flag set the column shows 0.
                    Pres_Carina = 0
                    If TekParam.Kgr_AltKolic = "D" Then
                        Pres_Carina = PresmCenaKgrNeTekovenRed(.StSifra_Art, .StDevCena, _
                            False, .StPOsn, .StKolic, .STAlt_Kolic)
                    ElseIf DevRealCena = "D" Then
                        Pres_Carina = .STSpecCena
                    End If

                    ' Sod_Meri starts empty for each item and is only handed to DajEdmKatBr when
                    ' KatalBrSys is "D"; the Boolean result is ignored, and TekEdmBrKatnik and Ddv
                    ' are not used afterwards.
                    Sod_Meri = ""
                    If TekParam.KatalBrSys = "D" Then
                        Dim TekEdmBrKatnik As String
                        Dim Ddv As Decimal
                        If UnvMater.DajEdmKatBr(.StSifra_Art, TekEdmBrKatnik, Sod_Meri, Ddv) Then
                        End If
                    End If

                    ' Column positions are fixed by this order. Pat is always empty, KumZemi is
                    ' always 0 and columns 25 and 26 are the literal "0"; alternate quantity is
                    ' formatted with bKolicFormat, and the other columns go through Konv.ObjVoStr.
                    Dim MatRedica() As String = New String() { _
                        Konv.ObjVoStr(.StSifra_Art), _
                        Konv.ObjVoStr(.StImeArt), _
                        Sod_Meri, _
                        Konv.ObjVoStr(.StEdMera), _
                        Konv.ObjVoStr(.STSifBoja), _
                        Konv.ObjVoStr(.STimeBoja), _
                        Konv.ObjVoStr(.STSifVelic), _
                        Konv.ObjVoStr(.StImeVelic), _
                        Format(.STAlt_Kolic, bKolicFormat), _
                        Konv.ObjVoStr(Pat), _
                        Konv.ObjVoStr(.StKolic), _
                        Konv.ObjVoStr(Pres_Carina), _
                        Konv.ObjVoStr(.StDevCena), _
                        Konv.ObjVoStr(.StUces), _
                        Konv.ObjVoStr(.StCarProc), _
                        Konv.ObjVoStr(StPRELEV), _
                        Konv.ObjVoStr(.StKaloProc), _
                        Format(KumZemi, "0.####"), _
                        Konv.ObjVoStr(.StProdCena), _
                        Konv.ObjVoStr(.StCarBroj), _
                        Konv.ObjVoStr(.StTrPredCar), _
                        Konv.ObjVoStr(.StTrPoCar), _
                        Konv.ObjVoStr(.StPTar), _
                        Konv.ObjVoStr(.StPOsn), _
                        "0", _
                        "0", _
                        Konv.ObjVoStr(Pom7)}

                    lstStavki.DodajRedica(MatRedica)
                End If
            End With
        Next

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' Rebuilds lstNaim from a copy of MojDevKalk.DevNaim, showing tariff number, name and both tax
    ''' values for each entry with a non-blank CarBroj, and picks the current tariff TekCarBr.
    ''' </summary>
    Private Sub DodeliNaim()

        Dim Pom1 As Integer, i As Integer, Pom6 As Integer
        With MojDevKalk
            Pom1 = UBound(.DevNaim)
            ReDim CarNaim(Pom1)
            Array.Copy(.DevNaim, CarNaim, Pom1 + 1)
        End With

        ' TekCarBr is cleared and then takes the first non-blank CarBroj; if every entry is blank
        ' it stays "", and DodeliNaimSt then shows only lines whose Sifra is "".
        TekCarBr = ""

        lstNaim.PocniCrtanje()
        lstNaim.BrisiLista()

        For Pom6 = 0 To Pom1
            i = Pom6
            With CarNaim(i)
                If Not .CarBroj = "" Then
                    If TekCarBr = "" Then TekCarBr = CarNaim(i).CarBroj

                    Dim MatRedica() As String = New String() { _
                        CarNaim(i).CarBroj, CarNaim(i).Ime, CarNaim(i).Danok1, CarNaim(i).Danok2}

                    lstNaim.DodajRedica(MatRedica)
                End If
            End With
        Next

        lstNaim.DodajRedica()
        lstNaim.ZavrsiCrtanjeBezFokus()
        lstNaim.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' Shows in lstNaimSt the description and amount of each tariff line whose Sifra equals
    ''' TekCarBr. With OdBaza True the lines are recopied from MojDevKalk.DevNaimSt; with False the
    ''' existing CarNaimSt is redrawn as it is.
    ''' </summary>
    Private Sub DodeliNaimSt(ByVal OdBaza As Boolean)

        Dim Pom1 As Integer
        If OdBaza Then
            With MojDevKalk
                Pom1 = UBound(.DevNaimSt)
                ReDim CarNaimSt(Pom1)
                Array.Copy(.DevNaimSt, CarNaimSt, Pom1 + 1)
            End With
        Else
            ' Without a reload, CarNaimSt must already be dimensioned, since UBound is taken on it
            ' directly.
            Pom1 = UBound(CarNaimSt)
        End If

        lstNaimSt.PocniCrtanje()
        lstNaimSt.BrisiLista()

        Dim i As Integer, Pom6 As Integer
        For Pom6 = 0 To Pom1
            i = Pom6
            With CarNaimSt(i)
                If .Sifra = TekCarBr Then
                    Dim MatRedica() As String = New String() {.Opis, .Iznos}
                    lstNaimSt.DodajRedica(MatRedica)
                End If
            End With
        Next

        lstNaimSt.DodajRedica()
        lstNaimSt.ZavrsiCrtanjeBezFokus()
        lstNaimSt.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' Acceptance check for the calculation, where False stops acceptance. After the currency,
    ''' division, serial-number and posting checks pass, it returns the ProveriStavki result, which
    ''' AzurDogCeni may replace, and it writes several fields onto MojDevKalk along the way.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        ' With DM5 "D", a positive rate, a currency and an ECD value are required; a rate of
        ' exactly 1 is allowed only after the user confirms, with No as the default answer.
        If TekParam.DM5 = "D" Then
            If MojDevKalk.Kurs <= 0 Then
                Msg.Kazi("nema-kurs")
                Return False
            End If
            If MojDevKalk.KojaVal.Trim = "" Then
                Msg.Kazi("nema-valuta")
                Return False
            End If
            If MojDevKalk.ECD.Trim = "" Then
                Msg.Kazi("nema-ecd")
                Return False
            End If
            If MojDevKalk.Kurs = 1 Then
                If Not Msg.Norrelor("nema-kurs-1", DaNe.Ne, True) Then Return False
            End If
        End If

        If DaliDivizii = "D" Then
            Dim TekDiv As String
            ' IstaDivizija supplies the division code that is copied into Sifra_Div, and a False
            ' result ends the check.
            If Not IstaDivizija(TekDiv) Then Return False
            MojDevKalk.Sifra_Div = TekDiv
        End If

        MojDevKalk.AzNPSSoKalk = AzNPSSoKalk

        ' DaliCenaSoa starts as "D". It becomes "N" when Norrelor_Tek_Ceni is "X" after the
        ' lookup, or when a calculation loaded from the database gets a refusal at the prompt
        ' whose default is Da; other calculations keep "D" without a prompt.
        MojDevKalk.DaliCenaSoa = "D"
        MojDevKalk.Najdi_Sigurno_Norrelor_Tek_Ceni()
        If MojDevKalk.Norrelor_Tek_Ceni = "X" Then
            'ne smee - dali da se smeni podatokot
            MojDevKalk.DaliCenaSoa = "N"
        ElseIf MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not Msg.Norrelor("prifati-ceni-izm", _
                EkranOpst.PrefixDaKod & "da-stanat-tek", _
                DaNe.Da, True, "KopceDA") Then
                MojDevKalk.DaliCenaSoa = "N"
            End If
        End If

        ' The item check result is kept rather than returned at once, so serial numbers are still
        ' checked and saved, and the posted-document check still runs, even when the items fail.
        Dim DaliSigFaktoriRazbieni As Boolean = ProveriStavki(False)

        Dim PomKatSerKlas() As BazaKatSerKlas.KatSerKlasStru
        ' The serial-number buffer starts as an empty array, goes to ProveriPoSeriskiBroevi with
        ' the document and organisational unit, and the same buffer is then passed to
        ' ZacuvajSeriskiBroevi, so the save must follow the check.
        ReDim PomKatSerKlas(-1)
        If Not SrvKatSerKlas.ProveriPoSeriskiBroevi(MojDevKalk.DokrVrati_SamoAkoMoras, _
            PomKatSerKlas, MojDevKalk.Sifra_oe) Then Return False
        If Not SrvKatSerKlas.ZacuvajSeriskiBroevi(MojDevKalk.DokrVrati_SamoAkoMoras, _
            PomKatSerKlas) Then Return False

        If Not ProveriMozeLiPotvrdaZaradiProknizenDok() Then Return False

        ' RazbijMultiSifri runs only when the item check passed.
        If DaliSigFaktoriRazbieni Then RazbijMultiSifri()

        ' The Real* link fields are cleared unless bOdMagStavr_i_Nar is set. They are refilled
        ' from bPrevzNar only when the items passed, SifAvtoDel is "D", the document came from an
        ' order and AzurDogCeni succeeds; the AzurDogCeni result also becomes the return value.
        If Not bOdMagStavr_i_Nar Then
            MojDevKalk.RealOe = ""
            MojDevKalk.RealDok = ""
            MojDevKalk.RealBroj = ""
        End If

        If DaliSigFaktoriRazbieni AndAlso TekParam.SifAvtoDel = "D" Then
            If bPrevzOdNar Then
                DaliSigFaktoriRazbieni = AzurDogCeni()
                If DaliSigFaktoriRazbieni Then
                    MojDevKalk.RealOe = bPrevzNar.Sifra_oe
                    MojDevKalk.RealDok = bPrevzNar.Sifra_Nar
                    MojDevKalk.RealBroj = bPrevzNar.Broj_Nar
                End If
            End If
        End If

        ' With LikvidMag other than "D", Likvid keeps whatever value it already had.
        If LikvidMag = "D" Then MojDevKalk.Likvid = "K"

        Return DaliSigFaktoriRazbieni

    End Function

    ''' <summary>
    ''' Totals the non-deleted financial documents of MojDevKalk by TipDevKalk and gets the item
    ''' value in denars from OdrediSumaDeviznaVoDenari. It then checks the header's added costs
    ''' against the ledger items and calls RaspredeliTrosDanok in one of four modes, returning its
    ''' result; wKONTR_DevIznos receives the currency amount.
    ''' </summary>
    Private Function PresmTrosDanok(ByVal MatDevStav() As DevStavki, _
        ByVal DaliZemiServiranaSuma As Boolean, _
        ByRef wKONTR_DevIznos As Decimal, _
        ByRef wKONTR_CarEgzaktno As Decimal, _
        ByVal wSamoKontrolno As Boolean) As Boolean
        'vrakjanje True-mora da pobara tros... False-dodeli nula

        With MojDevKalk

            Dim Presmetaj As Boolean

            Dim SiteFin_Dev As Decimal = 0
            Dim SiteFin_CarOsn As Decimal = 0
            Dim SiteFin_CarOsnKtoCar As Decimal = 0

            Dim KalkStavr_Carina_Bez_Prelev As Decimal = 0
            Dim KalkStavr_DDV As Decimal = 0

            Dim KalkStavr_Carina As Decimal = 0
            Dim KalkStavr_Prelev As Decimal
            Dim Iznos_TFU As Decimal
            Dim KalkStavr_Vkupno As Decimal = 0

            Dim i As Integer
            For i = 0 To UBound(.SiteFinDok)
                With .SiteFinDok(i)
                    If Not .Izbrisan Then
                        ' A document with an amount but no customer shows its type and amount.
                        ' Unless DaliZemiServiranaSuma is set the method returns False; otherwise
                        ' the document is left out of all totals.
                        If (.Dolzi > 0 OrElse .Pobaruva > 0) AndAlso .Sifra_Kup.Trim = "" Then
                            Msg.Kazi("dok-nema-kup", _
                                ".Tip:" & .Sifra_Dok & " (= " & (.Dolzi + .Pobaruva).ToString("0.00") & ")")
                            If Not DaliZemiServiranaSuma Then Return False
                        ' Type D adds its amount net of both taxes. Dolzi 1000 with Danok1 180 and
                        ' Danok2 50 adds 770 to the total, 180 to DDV and 50 to customs without
                        ' levy, and contra account CAROSN also adds the 770 to
                        ' SiteFin_CarOsnKtoCar.
                        ElseIf .TipDevKalk = "D" Then
                            KalkStavr_Vkupno += .Dolzi + .Pobaruva - .Danok1 - .Danok2
                            KalkStavr_DDV += .Danok1
                            KalkStavr_Carina_Bez_Prelev += .Danok2
                            If Konv.ObjVoStr(.Kto_Kontra).Trim = "CAROSN" Then
                                SiteFin_CarOsnKtoCar += .Dolzi + .Pobaruva - .Danok1 - .Danok2
                            End If
                        ' Type C is counted like D, but its net amount also goes into
                        ' KalkStavr_Carina, and it is not checked for CAROSN.
                        ElseIf .TipDevKalk = "C" Then 'TRGC
                            KalkStavr_Vkupno += .Dolzi + .Pobaruva - .Danok1 - .Danok2
                            KalkStavr_Carina += .Dolzi + .Pobaruva - .Danok1 - .Danok2
                            KalkStavr_DDV += .Danok1
                            KalkStavr_Carina_Bez_Prelev += .Danok2
                        ' Type M gives the customs base in denars and in currency; type U adds its
                        ' gross amount with no tax deduction.
                        ElseIf .TipDevKalk = "M" Then
                            SiteFin_CarOsn += .Dolzi + .Pobaruva
                            SiteFin_Dev += .Dev_Dolzi + .Dev_Pobaruva
                        ElseIf .TipDevKalk = "U" Then
                            KalkStavr_Vkupno += .Dolzi + .Pobaruva
                            If Konv.ObjVoStr(.Kto_Kontra).Trim = "CAROSN" Then
                                SiteFin_CarOsnKtoCar += .Dolzi + .Pobaruva
                            End If
                        End If
                    End If
                End With
            Next

            Dim DEVIZEN_IZNOS As Decimal = 0

            ' KalkStavr_Prelev and DEVIZEN_IZNOS start at 0 and are read after this call, so they
            ' carry whatever OdrediSumaDeviznaVoDenari leaves in them.
            Iznos_TFU = OdrediSumaDeviznaVoDenari( _
                MatDevStav, _
                KalkStavr_Prelev, _
                DEVIZEN_IZNOS)

            wKONTR_DevIznos = DEVIZEN_IZNOS

            Dim MozeNula As String = "N"
            ' A zero item value returns True at once unless DevKalkMoze0Suma is "D", in which case
            ' MozeNula "D" lets the split go on with a zero base.
            If Iznos_TFU = 0 AndAlso DevKalkMoze0Suma = "D" Then
                MozeNula = "D"
            End If

            If Iznos_TFU = 0 AndAlso MozeNula = "N" Then Return True

            'PRESMETAJ CARINA
            Dim KumZemi As Boolean
            ' Any non-zero added-cost field on the header switches to distributing the header
            ' totals; KumZemi later becomes Presmetaj.
            If .PrelevmanDod <> 0 OrElse .PrevozDod <> 0 OrElse _
                .SpedicijaDod <> 0 OrElse .BProvizijaDod <> 0 OrElse _
                .CarinaDod <> 0 OrElse .DrugoDod <> 0 OrElse _
                .OsiguruvDod <> 0 OrElse .Akciza <> 0 Then
                'cele carinata se aplicira na eden
                KumZemi = True
            Else : KumZemi = False
            End If

            If KumZemi Then
                ' With header costs, the levy from the items must lie within GranicaPrelevman of
                ' PrelevmanDod; 1000 against 1005 with a limit of 2 differs by 5 and fails.
                If Math.Abs(KalkStavr_Prelev - .PrelevmanDod) > GranicaPrelevman Then
                    Msg.Por("prevneodg")
                    Return False
                End If
            End If

            Dim ToleranciaIznos As Decimal = 1

            'da ja spreci odbivkata
            Dim KalkStavrPresm_TackCar As Boolean
            ' KalkStavrPresm_TackCar is True only when ledger cost items exist and a comparison
            ' misses by 1 or more. The comparisons require that all costs are type C, that they
            ' equal CarinaDod plus PrelevmanDod, and that DDV and customs without levy match
            ' Danok1Opc and Danok2Opc; Vkupno 500, Carina 500, CarinaDod 450 and PrelevmanDod 50
            ' with matching taxes gives False.
            If Not (KalkStavr_Vkupno = 0 AndAlso KalkStavr_DDV = 0 AndAlso KalkStavr_Carina_Bez_Prelev = 0) Then
                'imame stavki so tros
                If Math.Abs(KalkStavr_Carina - KalkStavr_Vkupno) < ToleranciaIznos AndAlso _
                    Math.Abs(KalkStavr_Carina - .CarinaDod - .PrelevmanDod) < ToleranciaIznos AndAlso _
                    Math.Abs(KalkStavr_DDV - .Danok1Opc) < ToleranciaIznos AndAlso _
                    Math.Abs(KalkStavr_Carina_Bez_Prelev - .Danok2Opc) < ToleranciaIznos Then
                    'sekoja stavka kalk (bez sporedni) dokolku ima iznos, ima tros
                    KalkStavrPresm_TackCar = False
                Else
                    KalkStavrPresm_TackCar = True
                End If
            Else
                KalkStavrPresm_TackCar = False
            End If

            ' Header costs combined with ledger cost items that do not match them are refused with
            ' a message.
            If KalkStavrPresm_TackCar And KumZemi Then
                Msg.Por("cardan")
                Return False
            End If

            Presmetaj = KumZemi

            If Presmetaj Then
                Dim Av2 As BazaDevKalk = MojDevKalk
                ' The total passed is the sum of all eight header fields. The breakdown groups
                ' transport, insurance and excise into one argument, and both currency sums go as
                ' 0.
                Dim CARDAN_mk As Decimal = Av2.PrelevmanDod + Av2.PrevozDod _
                    + Av2.SpedicijaDod + Av2.BProvizijaDod + _
                    Av2.CarinaDod + Av2.DrugoDod + _
                    Av2.OsiguruvDod + Av2.Akciza

                Return RaspredeliTrosDanok(Presmetaj, Iznos_TFU, KalkStavr_Prelev, CARDAN_mk, _
                    KalkStavr_DDV, KalkStavr_Carina_Bez_Prelev, MatDevStav, _
                    SiteFin_CarOsn, Av2.CarinaDod, Av2.PrelevmanDod, _
                    Av2.PrevozDod + Av2.OsiguruvDod + Av2.Akciza, Av2.SpedicijaDod, Av2.BProvizijaDod, Av2.DrugoDod, _
                    0, 0, MozeNula, DaliZemiServiranaSuma, wKONTR_CarEgzaktno, wSamoKontrolno)

            ElseIf TekParam.DokCarOsn = "D" Then
                'na sekoja stavka vo CarOsn se dodava Udel * (-CarOsnKtoCar / TFU_38) 
                If SiteFin_CarOsn = 0 Then SiteFin_CarOsn = Iznos_TFU
                ' The base falls back to Iznos_TFU when the M total is 0, and the difference is
                ' rounded to whole units with Math.Round's default banker's rounding. For example,
                ' SiteFin_CarOsn 10,250, Iznos_TFU 10,000, NeFaktTros 100 and SiteFin_CarOsnKtoCar
                ' 30 give 250 + 100 + 30 = 380 to spread.
                Dim TMPCarOsnPoMag As Decimal = _
                    Math.Round(SiteFin_CarOsn - Iznos_TFU, 0)
                Dim Iznos_KunrNaFaktTroskovi As Decimal = _
                    TMPCarOsnPoMag + .NeFaktTros + SiteFin_CarOsnKtoCar
                Return RaspredeliTrosDanok(Presmetaj, Iznos_TFU, KalkStavr_Prelev, _
                    KalkStavr_Vkupno, KalkStavr_DDV, KalkStavr_Carina_Bez_Prelev, MatDevStav, _
                    SiteFin_CarOsn, KalkStavr_Carina - KalkStavr_Prelev, KalkStavr_Prelev, Iznos_KunrNaFaktTroskovi, 0, 0, 0, _
                    SiteFin_Dev, DEVIZEN_IZNOS, MozeNula, DaliZemiServiranaSuma, wKONTR_CarEgzaktno, wSamoKontrolno)

            ElseIf DevKalkTrosPredCar = "D" Then
                'na sekoja stavka vo VkupTros se dodava Udel * NazemiVkTros
                If SiteFin_CarOsn = 0 Then SiteFin_CarOsn = Iznos_TFU
                Dim TMPCarOsnPoMag As Decimal = _
                    Math.Round(SiteFin_CarOsn - Iznos_TFU, 0)
                ' The two subtracted terms net to KalkStavr_Carina, so the amount spread is the
                ' ledger total plus the rounded base difference and NeFaktTros, minus customs.
                ' Vkupno 900, difference 250, NeFaktTros 100 and Carina 500 give 750.
                Dim NazemiVkTros As Decimal = KalkStavr_Vkupno + TMPCarOsnPoMag + .NeFaktTros - _
                    (KalkStavr_Carina - KalkStavr_Prelev) - KalkStavr_Prelev
                Return RaspredeliTrosDanok(Presmetaj, Iznos_TFU, KalkStavr_Prelev, _
                    KalkStavr_Vkupno, KalkStavr_DDV, KalkStavr_Carina_Bez_Prelev, MatDevStav, _
                    SiteFin_CarOsn, (KalkStavr_Carina - KalkStavr_Prelev), KalkStavr_Prelev, NazemiVkTros, 0, 0, 0, _
                    SiteFin_Dev, DEVIZEN_IZNOS, MozeNula, DaliZemiServiranaSuma, wKONTR_CarEgzaktno, wSamoKontrolno)
            Else
                'BEZ TROS - STAVKITE U KALK SE ISTI KAKO VO NARACKA
                Return RaspredeliTrosDanok(Presmetaj, Iznos_TFU, KalkStavr_Prelev, _
                    KalkStavr_Vkupno, KalkStavr_DDV, KalkStavr_Carina_Bez_Prelev, MatDevStav, _
                    SiteFin_CarOsn, KalkStavr_Carina - KalkStavr_Prelev, KalkStavr_Prelev, _
                    0, 0, 0, 0, _
                    SiteFin_Dev, DEVIZEN_IZNOS, MozeNula, DaliZemiServiranaSuma, wKONTR_CarEgzaktno, wSamoKontrolno)
            End If

        End With

    End Function

End Class
