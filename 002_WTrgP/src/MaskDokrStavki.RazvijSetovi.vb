' Adjusts the item grid (MojList) of a document form in three ways. It can reprice listed articles
' by the total quantity of each article on the document. It can expand set articles into read-only
' component rows, and it can count packages across the rows. Expansion writes the set code into
' "artpaket" and the number of sets into "akciikolku". OdrSumPaketiPoKolic and VekeImaVakovSet
' later read those two columns. Header values such as dates, customer and term come from
' bVoForma.MojDokr.
Option Strict Off
Option Explicit On
Partial Public Class MaskDokrStavki
    Inherits System.Windows.Forms.Form

#Region "constants and types"

    Private Structure CenaRab
        Dim Cena As Decimal
        Dim Rabat As Decimal
    End Structure

#End Region

#Region "public functions and subroutines"

    ''' <summary>
    ''' Always returns True and only changes the "cena" column. It does nothing unless
    ''' quantity-conditional pricing is switched on ("D") and the document's Sifra_Za is "1".
    ''' </summary>
    Public Function PrimeniKolicUslCeniAkoTreba(ByVal MojDokr As BazaDokr) As Boolean
        If bVoForma.KolicUslCeni <> "D" Then Return True
        If bVoForma.MojDokr.Sifra_Za <> "1" Then Return True
        Dim mSoglas() As String
        ' ZemiKolicCeniArt fills mSoglas with the article codes that have quantity prices; if it
        ' fails or the list is empty, prices stay as they are.
        If UnvRabat.ZemiKolicCeniArt(mSoglas) = False Then Return True
        If mSoglas Is Nothing Then Return True
        Dim mBr As Integer = UBound(mSoglas) + 1
        If mBr <= 0 Then Return True
        Dim wSifArt As String
        Dim wLastCena As Decimal
        Dim wVkupKol As Decimal
        Dim wCena As Decimal
        Dim wVaziLaraPazar As Boolean
        Dim wInacTrebaLaraPazar As Boolean = False
        ' Quantity-conditional prices are tried only when the document term does not exceed the
        ' configured term limit; otherwise every listed article goes straight to the fallback
        ' price.
        If bVoForma.MojDokr.Rok <= bVoForma.KolicUslCeniRok Then wInacTrebaLaraPazar = True
        For i = 1 To MojList.BrojNaRedici()
            wSifArt = MojList.Pole("sifra_art", i).Trim()
            If wSifArt = "" Then Continue For
            ' Match is exact against the trimmed code, so a code listed with different spacing or
            ' case is not repriced.
            If Array.IndexOf(mSoglas, wSifArt) < 0 Then Continue For
            wLastCena = Konv.TxtVoDec(MojList.Pole("cena", i))
            wCena = 0
            ' The price is asked for the article's total over all rows. For example, rows of 4 and
            ' 6 for the same article both ask for quantity 10, and both rows get the same price.
            wVkupKol = OdrediVkupnaKolicinaZaOvojArt(wSifArt)
            wVaziLaraPazar = False
            If wInacTrebaLaraPazar = True Then
                ' A price is written only when it is positive and differs from the current one,
                ' and a message box reports each change.
                If UnvRabat.DajKolicUslCena(wSifArt, wVkupKol, bVoForma.MojDokr.Sifra_Kup, bVoForma.MojDokr.Datum_dok, bVoForma.MojDokr.Rok, wCena) = True AndAlso wCena > 0 AndAlso wCena <> wLastCena Then
                    MojList.Stavi("cena", i, wCena.ToString("0.###"))
                    MsgBox("Stavena cena " + wCena.ToString("0.###") + " na artikl " + wSifArt + " " + BazaArtikl.ImeDaj(wSifArt))
                ElseIf wCena = 0 Then
                    wVaziLaraPazar = True
                End If
            Else
                wVaziLaraPazar = True
            End If
            If wVaziLaraPazar = True Then
                ' Daj_SrvKom_Cena supplies the fallback price from the unit, document type,
                ' receiver, article, quantity, customer, date and term.
                If UnvRabat.Daj_SrvKom_Cena(bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.Sifra_dok, bVoForma.MojDokr.Sifra_prim, wSifArt, wVkupKol, bVoForma.MojDokr.Sifra_Kup, bVoForma.MojDokr.Datum_dok, bVoForma.MojDokr.Rok, wCena) = True Then
                    If wCena > 0 AndAlso wCena <> wLastCena Then
                        MojList.Stavi("cena", i, wCena.ToString("0.###"))
                        MsgBox("Vratena cena " + wCena.ToString("0.###") + " na artikl " + wSifArt + " " + BazaArtikl.ImeDaj(wSifArt))
                    End If
                End If
            End If
        Next
        Return True
    End Function

#End Region

#Region "private functions and subroutines"

    ''' <summary>
    ''' Sums "kolic" over every row with the same trimmed article code; an empty code yields 0.
    ''' </summary>
    Private Function OdrediVkupnaKolicinaZaOvojArt(ByVal wSifArt As String) As Decimal
        Dim wResult As Decimal = 0
        Dim wTekSifArt As String
        For i = 1 To MojList.BrojNaRedici()
            wTekSifArt = MojList.Pole("sifra_art", i).Trim
            If wTekSifArt <> "" AndAlso wTekSifArt = wSifArt Then
                wResult += Konv.TxtVoDec(MojList.Pole("kolic", i))
            End If
        Next
        Return wResult
    End Function

    ''' <summary>
    ''' Counts packages on the document. Set rows add their "akciikolku" once per distinct set code,
    ''' using the first such row with a positive count. Plain rows add kolic divided by the
    ''' article's commercial pack size. Example: three rows of one set with count 2, plus 12 units
    ''' of an article packed by 6, gives 2 + 2 = 4.
    ''' </summary>
    Private Function OdrSumPaketiPoKolic() As Decimal
        Dim wResult As Decimal
        Dim wTekKolic As Decimal
        Dim tSif_Paket() As String
        Dim tSifArt As String
        Dim tKolic As Decimal
        Dim tArtPaket As String
        Dim tKomerc As Decimal
        Dim tBrPaketi As Integer
        wResult = 0
        tBrPaketi = 0
        ' Starts with an empty array so the duplicate search below runs zero times until the first
        ' package is recorded.
        ReDim tSif_Paket(-1)
        For i = 1 To MojList.BrojNaRedici
            tSifArt = MojList.Pole("sifra_art", i).Trim
            tArtPaket = MojList.Pole("artpaket", i).Trim
            If tSifArt <> "" AndAlso tArtPaket <> "" Then
                tKolic = Konv.TxtVoDec(MojList.Pole("akciikolku", i))
                If tKolic > 0 Then
                    Dim wImaVek As Boolean = False
                    For j = 0 To tBrPaketi - 1
                        If tSif_Paket(j) = tArtPaket Then
                            wImaVek = True
                            Exit For
                        End If
                    Next
                    If wImaVek = False Then
                        wResult += tKolic
                        tBrPaketi = tBrPaketi + 1
                        ReDim Preserve tSif_Paket(tBrPaketi - 1)
                        tSif_Paket(tBrPaketi - 1) = tArtPaket
                    End If
                End If
            ElseIf tSifArt <> "" Then
                wTekKolic = Konv.TxtVoDec(MojList.Pole("kolic", i))
                If wTekKolic > 0 Then
                    tKomerc = UnvMater.ImaKomercArt(tSifArt)
                    ' Articles with a zero pack size contribute nothing, which also avoids
                    ' dividing by zero.
                    If tKomerc <> 0 Then
                        wResult += wTekKolic / tKomerc
                    End If
                End If
            End If
        Next
        Return wResult
    End Function

    ''' <summary>
    ''' Replaces each set article row with its component rows. It returns False at the first set
    ''' that is inactive on the document date, already expanded, or cannot be loaded; sets expanded
    ''' before that point stay expanded.
    ''' </summary>
    Public Function RazvijSetoviAkoTreba(ByVal MojDokr As BazaDokr) As Boolean
        Dim i As Integer
        Dim wTekSifArt As String
        Dim AktivenSet As Boolean
        Dim wKolic As Integer
        Dim wSetovi() As AkciiPromoStavki
        i = 1
        ' A Do While is used because inserting rows raises the row count during the loop.
        Do While i <= MojList.BrojNaRedici
            wTekSifArt = MojList.Pole("sifra_art", i).Trim
            If wTekSifArt <> "" AndAlso SetEArtiklot(wTekSifArt, MojDokr.Datum_dok, AktivenSet) Then
                If AktivenSet = False Then
                    MsgBox("Artiklot " + wTekSifArt + " e set no NE E AKTIVEN NA DATUMOT -- ne mozam da go razvijam na poedinecni artikli")
                    Return False
                End If
                ' Component rows carry the set code in "artpaket", so a second row of the same set
                ' is refused.
                If VekeImaVakovSet(wTekSifArt) = True Then
                    MsgBox("Setot " + wTekSifArt + " veke go ima na dokumentot")
                    Return False
                End If
                ' The set quantity is read as an integer and becomes the "akciikolku" value of
                ' every component row.
                wKolic = Konv.TxtVoInt(MojList.Pole("kolic", i))
                If BazaTenokAkciiPromo.Set_Podigni(wTekSifArt, MojDokr.Datum_dok, wSetovi) = False OrElse wSetovi Is Nothing OrElse UBound(wSetovi) < 0 Then
                    MsgBox("Greska pri razvivanje na artiklot " + wTekSifArt + " na poedinecni artikli")
                    Return False
                End If
                ' The set row keeps its place but loses its code, so later passes and
                ' VekeImaVakovSet ignore it.
                MojList.Stavi("sifra_art", i, "")
                ' Components are inserted last to first at the same index i, and each one is
                ' filled at row i.
                For j = UBound(wSetovi) To 0 Step -1
                    MojList.InsertRedica(i)
                    NapolniPodatociRedicaOdSet(wTekSifArt, wKolic, wSetovi(j).Sifra_Art_Osn, wSetovi(j).Kolicina, wSetovi(j).Rabat, i)
                    ' Component rows are locked so their quantities and prices stay as derived
                    ' from the set.
                    MojList.ReadOnlyStavi(i, True)
                Next
                MojList.OsveziOdLista()
            End If
            i += 1
        Loop
        Return True
    End Function

    ''' <summary>
    ''' True when any row with an article code has this code as its "artpaket", meaning the set was
    ''' already expanded.
    ''' </summary>
    Private Function VekeImaVakovSet(ByVal wSifArt As String) As Boolean
        For r = 1 To MojList.BrojNaRedici
            If MojList.Pole("sifra_art", r).Trim <> "" AndAlso MojList.Pole("artpaket", r).Trim = wSifArt Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Fills one component row with the set code, set count and component data. The remaining
    ''' columns are filled only if the price and tariff lookup for the document's unit succeeds;
    ''' otherwise the row keeps just those first three values.
    ''' </summary>
    Private Sub NapolniPodatociRedicaOdSet(ByVal wSifArtPaket As String, ByVal wKolkuAkcii As Integer, ByVal wSifArtNormalenArtikl As String, ByVal wKolicVoSet As Decimal, ByVal wUcesArtikl As Decimal, ByVal wKojaRedica As Integer)
        MojList.Stavi("sifra_art", wKojaRedica, wSifArtNormalenArtikl)
        MojList.Stavi("artpaket", wKojaRedica, wSifArtPaket)
        MojList.Stavi("akciikolku", wKojaRedica, wKolkuAkcii.ToString("0"))
        Dim wCenaOsn As Decimal = 0
        Dim wSifTar1 As String
        Dim wCenaNab As Decimal
        Dim wNazivart1 As String
        Dim wPak1 As Decimal
        Dim wEd1 As String
        Dim wProcOsn1 As Decimal
        Dim wCenaMat As Decimal
        Dim wAmortizacija As Decimal
        Dim wCenaRabat As Decimal = 0
        Dim BVoSifra_oe As String = bVoForma.MojDokr.Sifra_oe
        Dim wSifArt As String = wSifArtNormalenArtikl
        Dim wSifTar As String
        Dim wMarzaRabat As Decimal = 0
        Dim wMarzaVo As Decimal = 0
        Dim wKomplMar As Decimal = 0
        Dim wKomplRabat As Decimal = 0
        If UnvMater.NajdiCeniITar(BVoSifra_oe, wSifArt, wCenaOsn, wSifTar, wProcOsn1, wNazivart1, wEd1, wSifTar1, wCenaMat, wCenaRabat, wPak1,
                                                wCenaNab, wAmortizacija, wMarzaRabat, wKomplMar, wKomplRabat, wMarzaVo) Then
            MojList.Stavi("imeart", wKojaRedica, wNazivart1)
            MojList.Stavi("edmera", wKojaRedica, wEd1)
            MojList.Stavi("boja", wKojaRedica, "")
            MojList.Stavi("imeboja", wKojaRedica, "")
            MojList.Stavi("vel", wKojaRedica, "")
            MojList.Stavi("imevel", wKojaRedica, "")
            MojList.Stavi("altkolic", wKojaRedica, "")
            MojList.Stavi("pakuv", wKojaRedica, "")
            ' Component quantity is sets times quantity per set, e.g. 3 sets with 2 per set gives
            ' "6".
            MojList.Stavi("kolic", wKojaRedica, (wKolkuAkcii * wKolicVoSet).ToString("0.###"))
            MojList.Stavi("cenakgr", wKojaRedica, "")
            ' The row price is the discounted price from the lookup, the discount is the
            ' component's share from the set, and "pcena" keeps the base price.
            MojList.Stavi("cena", wKojaRedica, wCenaRabat.ToString("0.###"))
            MojList.Stavi("rabat", wKojaRedica, wUcesArtikl.ToString("0.##"))
            MojList.Stavi("vrednred", wKojaRedica, "")
            MojList.Stavi("pcena", wKojaRedica, wCenaOsn.ToString("0.###"))
            MojList.Stavi("razlc", wKojaRedica, "")
            MojList.Stavi("dobav", wKojaRedica, "")
            MojList.Stavi("dobavime", wKojaRedica, "")
            MojList.Stavi("crr", wKojaRedica, "")
            MojList.Stavi("crrime", wKojaRedica, "")
            MojList.Stavi("narv", wKojaRedica, "")
            MojList.Stavi("rstatus", wKojaRedica, "")
            MojList.Stavi("sifra_tar", wKojaRedica, wSifTar)
            MojList.Stavi("procosn", wKojaRedica, wProcOsn1.ToString("0.##"))
            MojList.Stavi("marza", wKojaRedica, "0")
            MojList.Stavi("zaliha", wKojaRedica, "0")
            MojList.Stavi("tekcena", wKojaRedica, "0")
            MojList.Stavi("nabcena", wKojaRedica, "0")
            MojList.Stavi("imemat", wKojaRedica, "")
            MojList.Stavi("kontrser", wKojaRedica, "")
            MojList.Stavi("ucesosn", wKojaRedica, "")
            MojList.Stavi("uceskol", wKojaRedica, "")
            MojList.Stavi("tros", wKojaRedica, "")
            MojList.Stavi("opisedm", wKojaRedica, "")
            MojList.Stavi("smatusl", wKojaRedica, "")
            MojList.Stavi("tezina", wKojaRedica, "")
        End If
    End Sub


#End Region

End Class
