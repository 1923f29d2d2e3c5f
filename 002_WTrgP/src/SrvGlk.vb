' Shared routines that save, move and delete one GStav row of a Nalog (Sifra_Nal plus Broj_Nal),
' along with an optional BazaFinDok record, division split rows, FinKluc rows and the automatic
' links between them, all through the shared connection cn. AzStavka converts text input into
' typed values, drops calls that need no work and hands off to CistoAzStavka. CistoAzStavka works
' out from the incoming IDs and amounts which old rows to delete, checks whether an existing
' BazaFinDok still fits, then runs the deletes and saves in a fixed order inside one transaction
' that it commits or rolls back. The GStav and AnFin IDs are passed ByRef, so a successful save
' hands new IDs back to the caller and a failed one puts the old ones back. AzStavkaAvt and
' CistoAzStavkaAvt write rows inside a transaction the caller already owns and never commit it.
' Smaller helpers create a Nalog header, change its date, read its status, and check, take and
' release it through stored procedures.
Imports WTrgP.Konv
Imports WTrgP.modPrv


''' <summary>
''' Every member is Shared and the class holds no fields, so each routine works only from its
''' parameters, the shared connection cn and the TekParam switches.
''' </summary>
Public Class SrvGlk

#Region " Promena"

    ''' <summary>
    ''' Result codes returned by the save routines. Inside a transaction each step runs only while
    ''' the result is still Zacuvano, and only Zacuvano or Izbrisano leads to a commit and keeps the
    ''' new IDs; every other value means nothing was written or the work was rolled back.
    ''' </summary>
    Public Enum RezAzStavkaGlk
        NeEZacuvano = 0 ' se inicira so ova
        NemaPotrebaOdAvt
        NemaPotrebaNemaPromena
        NemaPotrebaNovPrazen
        NeEZacuvanoGreska
        Zacuvano
        Izbrisano ' naknadno za nulev iznos ako e vo pitanje avtomatska vrska
    End Enum

    ''' <summary>
    ''' Creates a new Nalog header with status "N" and returns Zacuvano only when BazaNalozi.Zacuvaj
    ''' succeeds; if the object does not report itself as new, nothing is saved and NeEZacuvano
    ''' comes back.
    ''' </summary>
    Public Shared Function KreirajNalog(ByVal wSifNal As String, _
                                        ByVal wBrNal As String, _
                                        ByVal wDatNal As Date, _
                                        ByVal DaliForsNov_ZaSekojSlucaj_BiTrebaloDaEFalseSekogas As Boolean) As RezAzStavkaGlk

        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim MojNalog As New BazaNalozi()
        Dim AkoGreska As Greski
        Dim uspesno As Boolean

        With MojNalog

            ' ForsNov is set only when the flag is True; when the flag is False the property is
            ' left at whatever default BazaNalozi gives it.
            If DaliForsNov_ZaSekojSlucaj_BiTrebaloDaEFalseSekogas Then
                .ForsNov = True
            End If

            .Sifra_Nal = wSifNal
            ' The number comes in as text and goes through Konv.TxtVoInt before being stored on
            ' the object.
            .Broj_Nal = TxtVoInt(wBrNal)
            .Sts_kniz = "N"
            .Datum_Nal = wDatNal

            ' The save runs only when, after the key fields are set, the object is in the
            ' DefiniranNov state; in any other state the routine returns NeEZacuvano without
            ' writing anything.
            If MojNalog.SostObj = SostDataObj.DefiniranNov Then


                uspesno = .Zacuvaj(AkoGreska)
                If Not uspesno Then
                    ' The error is only shown to the user; the routine still returns NeEZacuvano,
                    ' so callers need to check the result themselves.
                    MsgBox(AkoGreska.Poraka)
                Else
                    Rez = RezAzStavkaGlk.Zacuvano
                End If

            End If

        End With
        Return Rez

    End Function

    ''' <summary>
    ''' Changes only the date of a Nalog that already exists; it uses the same key-setting steps as
    ''' KreirajNalog but requires the object to come from the database.
    ''' </summary>
    Public Shared Function PromeniDatNal(ByVal wSifNal As String, _
                                         ByVal wBrNal As String, _
                                         ByVal wDatNal As Date) As RezAzStavkaGlk

        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim MojNalog As New BazaNalozi()
        Dim AkoGreska As Greski
        Dim uspesno As Boolean

        With MojNalog


            .Sifra_Nal = wSifNal
            .Broj_Nal = TxtVoInt(wBrNal)
            .Datum_Nal = wDatNal

            ' When the key does not match a stored Nalog the state is something other than
            ' DefiniranOdBaza, and the routine returns NeEZacuvano without saving.
            If MojNalog.SostObj = SostDataObj.DefiniranOdBaza Then


                uspesno = .Zacuvaj(AkoGreska)
                If Not uspesno Then
                    MsgBox(AkoGreska.Poraka)
                Else
                    Rez = RezAzStavkaGlk.Zacuvano
                End If

            End If

        End With
        Return Rez

    End Function

    ''' <summary>
    ''' Short overload for callers that have no division split text, no currency-closing value and
    ''' no extra FDrugo or key fields; every one of those arguments is sent on as an empty string.
    ''' </summary>
    Public Shared Function AzStavka(ByVal wSifNal As String, _
                                    ByVal wBrNal As String, _
                                    ByVal wDatNal As Date, _
                                    ByVal OdRed As Integer, _
                                    ByVal wKtoStr As String, _
                                    ByVal wDatDok As Date, _
                                    ByVal wRokStr As String, _
                                    ByVal wBrDokStr As String, _
                                    ByVal wSifOeStr As String, _
                                    ByVal wSifKupStr As String, _
                                    ByVal wDolziStr As String, _
                                    ByVal wPobarStr As String, _
                                    ByVal wOpisStr As String, _
                                    ByVal wImaPromStr As String, _
                                    ByVal wOdAvtStr As String, _
                                    ByRef wGstId As Integer, _
                                    ByRef wAnId As Integer, _
                                    ByVal wDanok1Str As String, _
                                    ByVal wDanok2Str As String, _
                                    ByVal wKojaValStr As String, _
                                    ByVal wKursStr As String, _
                                    ByVal wDolziDevStr As String, _
                                    ByVal wPobarDevStr As String, _
                                    ByVal acPoNovoZatv() As FinZatv, _
                                    ByVal StaviPatVoDokKup As String, _
                                    ByVal wSifra_Div As String, _
                                    ByVal wSifra_Pat As String, _
                                    ByVal wDanokNeOdbStr As String) As RezAzStavkaGlk

        ' Arguments are positional: the first "" fills wDivBStr, the second fills DevZatvDen, and
        ' the thirteen after wDanokNeOdbStr fill FDrugo1 to FDrugo5, FGrOrg, FDr1Kluc to FDr5Kluc,
        ' FGrKluc and wFinKlucStr in that order.
        Return AzStavka(wSifNal, wBrNal, wDatNal, OdRed, wKtoStr, wDatDok, wRokStr, wBrDokStr, _
                        wSifOeStr, wSifKupStr, wDolziStr, wPobarStr, wOpisStr, wImaPromStr, wOdAvtStr, _
                        wGstId, wAnId, wDanok1Str, wDanok2Str, wKojaValStr, wKursStr, _
                        wDolziDevStr, wPobarDevStr, acPoNovoZatv, StaviPatVoDokKup, wSifra_Div, _
                        "", wSifra_Pat, _
                        "", wDanokNeOdbStr, _
                        "", "", "", "", "", _
                        "", _
                        "", "", "", "", "", _
                        "", _
                        "")
    End Function

    ''' <summary>
    ''' Entry point for saving one row entered as text. It skips rows marked automatic, rows without
    ''' a change, and new rows with no konto, converts the text fields and calls CistoAzStavka with
    ''' origin "S". wGstId and wAnId are ByRef and carry the saved IDs back to the caller.
    ''' </summary>
    Public Shared Function AzStavka(ByVal wSifNal As String, _
                                    ByVal wBrNal As String, _
                                    ByVal wDatNal As Date, _
                                    ByVal OdRed As Integer, _
                                    ByVal wKtoStr As String, _
                                    ByVal wDatDok As Date, _
                                    ByVal wRokStr As String, _
                                    ByVal wBrDokStr As String, _
                                    ByVal wSifOeStr As String, _
                                    ByVal wSifKupStr As String, _
                                    ByVal wDolziStr As String, _
                                    ByVal wPobarStr As String, _
                                    ByVal wOpisStr As String, _
                                    ByVal wImaPromStr As String, _
                                    ByVal wOdAvtStr As String, _
                                    ByRef wGstId As Integer, _
                                    ByRef wAnId As Integer, _
                                    ByVal wDanok1Str As String, _
                                    ByVal wDanok2Str As String, _
                                    ByVal wKojaValStr As String, _
                                    ByVal wKursStr As String, _
                                    ByVal wDolziDevStr As String, _
                                    ByVal wPobarDevStr As String, _
                                    ByVal acPoNovoZatv() As FinZatv, _
                                    ByVal StaviPatVoDokKup As String, _
                                    ByVal wSifra_Div As String, _
                                    ByVal wDivBStr As String, _
                                    ByVal wSifra_Pat As String, _
                                    ByVal DevZatvDen As String, _
                                    ByVal wDanokNeOdbStr As String, _
                                    ByVal wFDrugo1 As String, _
                                    ByVal wFDrugo2 As String, _
                                    ByVal wFDrugo3 As String, _
                                    ByVal wFDrugo4 As String, _
                                    ByVal wFDrugo5 As String, _
                                    ByVal wFGrOrg As String, _
                                    ByVal wFDr1Kluc As String, _
                                    ByVal wFDr2Kluc As String, _
                                    ByVal wFDr3Kluc As String, _
                                    ByVal wFDr4Kluc As String, _
                                    ByVal wFDr5Kluc As String, _
                                    ByVal wFGrKluc As String, _
                                    ByVal wFinKlucStr As String) As RezAzStavkaGlk

        Dim wKto As String
        Dim wBrDok As String


        Dim wSifOe As String
        Dim wSifKup As String
        Dim wRok As Integer
        Dim wDanOdPart As Decimal
        Dim wDanNaPart As Decimal
        Dim wDanNeOdb As Decimal

        Dim wOpis As String
        Dim wKojaVal As String
        Dim wKurs As Decimal
        Dim wDolziDev As Decimal
        Dim wPobarDev As Decimal
        Dim wDivB As String
        Dim wFinKluc As String

        Dim wDolzi As Decimal
        Dim wPobar As Decimal


        Dim OdKade As String
        Dim Rezultat As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim wImaPromStavGst As Boolean
        Dim wOdAvt As String
        Dim wImaProm As String
        wOdAvt = wOdAvtStr
        wImaProm = wImaPromStr
        ' A row counts as new when the caller has no GStav ID yet, meaning zero or a negative
        ' value.
        If wGstId < 1 Then
            wImaPromStavGst = True
        Else
            wImaPromStavGst = False
        End If

        ' The checks run in this order, so a row with wOdAvt "A" returns NemaPotrebaOdAvt even
        ' when it is also marked "P" as changed.
        If wOdAvt = "A" Then

            Rezultat = RezAzStavkaGlk.NemaPotrebaOdAvt

        ElseIf wImaProm <> "P" Then

            Rezultat = RezAzStavkaGlk.NemaPotrebaNemaPromena

        Else

            ' Text is parsed only on this branch; on the two early-exit branches the typed locals
            ' keep their defaults and are never passed on, because Rezultat is no longer
            ' NeEZacuvano.
            wKto = wKtoStr.Trim
            wDolzi = Konv.TxtVoDec(wDolziStr)
            wPobar = Konv.TxtVoDec(wPobarStr)
            wSifOe = wSifOeStr.Trim
            wBrDok = wBrDokStr.Trim
            wOpis = wOpisStr.Trim
            wSifKup = wSifKupStr.Trim
            wRok = Konv.TxtVoInt(wRokStr)
            wDanOdPart = Konv.TxtVoDec(wDanok1Str)
            wDanNaPart = Konv.TxtVoDec(wDanok2Str)
            wKojaVal = wKojaValStr.Trim
            wKurs = Konv.TxtVoDec(wKursStr)
            wDolziDev = Konv.TxtVoDec(wDolziDevStr)
            wPobarDev = Konv.TxtVoDec(wPobarDevStr)
            ' The division split text and the FinKluc text go through ObjVoStr before Trim, unlike
            ' the other text fields, which are trimmed directly.
            wDivB = Konv.ObjVoStr(wDivBStr).Trim
            wDanNeOdb = Konv.TxtVoDec(wDanokNeOdbStr)
            wFinKluc = Konv.ObjVoStr(wFinKlucStr).Trim

            ' A new row with an empty konto needs no work. An existing row with an empty konto
            ' still goes on to CistoAzStavka, where an empty konto causes its stored rows to be
            ' deleted.
            If wImaPromStavGst And wKto = "" Then

                Rezultat = RezAzStavkaGlk.NemaPotrebaNovPrazen

            Else

                ' The row position becomes the text stored as RbrNalog, so OdRed 7 is passed on as
                ' "7".
                OdKade = OdRed.ToString.Trim

            End If
        End If

        ' CistoAzStavka runs only when none of the skip results was set; it receives "S" as the
        ' origin value of the row.
        If Rezultat = RezAzStavkaGlk.NeEZacuvano Then

            Rezultat = CistoAzStavka("S", wSifNal, wBrNal, wDatNal, OdKade, _
                                      wKto, wDatDok, wRok, wBrDok, wSifOe, wSifKup, _
                                      wDolzi, wPobar, wOpis, wImaProm, wOdAvt, _
                                      wGstId, wAnId, wDanOdPart, wDanNaPart, wKojaVal, _
                                      wKurs, wDolziDev, wPobarDev, acPoNovoZatv, _
                                      StaviPatVoDokKup, wSifra_Div, wDivB, wSifra_Pat, _
                                      DevZatvDen, wDanNeOdb, _
                                      wFDrugo1, wFDrugo2, wFDrugo3, wFDrugo4, wFDrugo5, _
                                      wFGrOrg, _
                                      wFDr1Kluc, wFDr2Kluc, wFDr3Kluc, wFDr4Kluc, wFDr5Kluc, _
                                      wFGrKluc, _
                                      wFinKluc)

        End If

        ' The result is returned through the function name; wGstId and wAnId have already been
        ' updated or restored by CistoAzStavka.
        AzStavka = Rezultat
    End Function

    ''' <summary>
    ''' Does the real work for one row: it decides which stored GStav row and BazaFinDok must be
    ''' deleted, builds a GStavUI from the inputs, prepares and checks the BazaFinDok and the
    ''' matching "V" row, then in one transaction deletes the old rows, saves the new ones and
    ''' commits or rolls back. On any result other than Zacuvano or Izbrisano the ByRef IDs are set
    ''' back to their incoming values.
    ''' </summary>
    Private Shared Function CistoAzStavka(ByVal wOdKade As String, _
                                          ByVal wSifNal As String, _
                                          ByVal wBrNal As String, _
                                          ByVal wDatNal As Date, _
                                          ByVal wKojRedNalog As String, _
                                          ByVal wKto As String, _
                                          ByVal wDatDok As Date, _
                                          ByVal wRok As Integer, _
                                          ByVal wBrDok As String, _
                                          ByVal wSifOe As String, _
                                          ByVal wSifKup As String, _
                                          ByVal wDolzi As Decimal, _
                                          ByVal wPobar As Decimal, _
                                          ByVal wOpis As String, _
                                          ByVal wImaProm As String, _
                                          ByVal wOdAvt As String, _
                                          ByRef wGstId As Integer, _
                                          ByRef wAnId As Integer, _
                                          ByVal wDanok1 As Decimal, _
                                          ByVal wDanok2 As Decimal, _
                                          ByVal wKojaVal As String, _
                                          ByVal wKurs As Decimal, _
                                          ByVal wDolziDev As Decimal, _
                                          ByVal wPobarDev As Decimal, _
                                          ByVal acPoNovoZatv() As FinZatv, _
                                          ByVal StaviPatVoDokKup As String, _
                                          ByVal wSifra_Div As String, _
                                          ByVal wDivB As String, _
                                          ByVal wSifra_Pat As String, _
                                          ByVal DevZatvDen As String, _
                                          ByVal wDanokNeOdb As Decimal, _
                                          ByVal wFDrugo1 As String, _
                                          ByVal wFDrugo2 As String, _
                                          ByVal wFDrugo3 As String, _
                                          ByVal wFDrugo4 As String, _
                                          ByVal wFDrugo5 As String, _
                                          ByVal wFGrOrg As String, _
                                          ByVal wFDr1Kluc As String, _
                                          ByVal wFDr2Kluc As String, _
                                          ByVal wFDr3Kluc As String, _
                                          ByVal wFDr4Kluc As String, _
                                          ByVal wFDr5Kluc As String, _
                                          ByVal wFGrKluc As String, _
                                          ByVal wFinKluc As String) As RezAzStavkaGlk

        ' GStavID and YukAnID hold the old GStav and AnFin IDs whose rows have to be deleted
        ' inside the transaction; zero means nothing to delete.
        Dim GStavID As Integer = 0
        Dim YukAnID As Integer = 0

        Dim AnFind As BazaFinDok = Nothing

        Dim uspesno As Boolean
        Dim PrvaGreskaTekst As String

        Dim sqlTrans As SqlClient.SqlTransaction
        Dim NovGstId As Integer

        Dim Rezultat As RezAzStavkaGlk

        ' StarGstId and StarAnId keep the incoming IDs so they can be written back at the end if
        ' the save fails, because wGstId and wAnId are changed along the way.
        Dim MorZapisBezFin As Boolean = False
        Dim StarGstId As Integer = wGstId
        Dim StarAnId As Integer = wAnId


        Rezultat = RezAzStavkaGlk.NeEZacuvano

        PrvaGreskaTekst = ""
        GStavID = 0

        ' An existing BazaFinDok is loaded first so it can be compared with the new values and, if
        ' needed, deleted later; if it cannot be found the routine stops before any transaction is
        ' opened.
        If wAnId > 0 Then
            AnFind = New BazaFinDok()
            If Not PodigniFindokSoId(AnFind, wAnId) Then
                Return RezAzStavkaGlk.NeEZacuvanoGreska
            End If
        End If

        ' An empty konto, or all four amounts at zero, means the row should no longer exist: for
        ' example konto "1200" with Dolzi, Pobaruva and both currency amounts 0 marks the stored
        ' rows for deletion and nothing new is written.
        If (wKto = "") OrElse ((wDolzi = 0) AndAlso (wPobar = 0) AndAlso (wDolziDev = 0) And (wPobarDev = 0)) Then
            MorZapisBezFin = True
            If wAnId > 0 Then
                YukAnID = wAnId
            End If
            If (wGstId > 0) Then
                GStavID = wGstId
            End If
            ' The caller's IDs are cleared so that, once the deletion succeeds with Izbrisano, the
            ' caller no longer points at the removed rows.
            wGstId = 0
            wAnId = 0
        Else
            ' With no Sifra_Kup the row is saved without a BazaFinDok. If it had one before, the
            ' old pair is queued for deletion and a new plain row will be created because wGstId
            ' becomes 0.
            If wSifKup = "" Then

                ' When wAnId is 0 on this path, wGstId is kept, so the existing plain row is
                ' updated in place.
                If wAnId > 0 Then

                    GStavID = wGstId
                    YukAnID = wAnId
                    wGstId = 0
                    wAnId = 0

                End If

            Else

                ' A row that was plain but now has a Sifra_Kup: its old plain row is queued for
                ' deletion and a new row with a BazaFinDok is built.
                If wAnId = 0 Then

                    GStavID = wGstId
                    wGstId = 0

                Else

                    '' tekoviot anfindok ne e validen za ova zapisuvanje

                    If Not KompatibilenFindok(AnFind, wKto, wDolzi, wPobar, wSifOe, _
                                             wKojaVal, wSifra_Div) Then

                        ' The loaded BazaFinDok no longer fits the new konto, side, OE, currency
                        ' or division, so the whole old pair is queued for deletion and both IDs
                        ' are cleared to force new records.
                        GStavID = wGstId
                        YukAnID = wAnId
                        wGstId = 0
                        wAnId = 0

                    End If

                End If

            End If


            ' When the existing BazaFinDok is compatible, neither ID is cleared and both records
            ' are updated in place.
            MorZapisBezFin = False
        End If


        Dim TekGstav As GStavUI
        Dim ImaPromStavGstav As Boolean


        ' ImaPromStavGstav decides whether a new GStav row and a new BazaFinDok are created; it is
        ' read before ProvStavkaGst overwrites wGstId below, so it still reflects the IDs left
        ' after the deletion decisions above.
        If MorZapisBezFin Then
            ImaPromStavGstav = False
        Else
            If wGstId < 1 Then
                ImaPromStavGstav = True
            Else
                ImaPromStavGstav = False
            End If
        End If


        ' TekGstav collects every value to be written; sGStID and sAnID come from the IDs after
        ' the deletion decisions, so they are zero whenever new records are needed.
        With TekGstav

            .sGStID = wGstId
            .sAnID = wAnId
            .sDokrID = 0

            .sDatum_Dok = wDatDok
            .sSifra_OE = wSifOe
            .sFDrugo1 = wFDrugo1
            .sFDrugo2 = wFDrugo2
            .sFDrugo3 = wFDrugo3
            .sKto_Anal = wKto
            .sDolzi = wDolzi
            .sPobaruva = wPobar
            .sDev_Dolzi = wDolziDev
            .sDev_Pobaruva = wPobarDev

            ' Bazna amounts are always written as zero from this path.
            .sBazna_Dolzi = 0
            .sBazna_Pobaruva = 0
            .sKojaVal = wKojaVal
            .sKurs = wKurs
            .sStr_Kto = ""
            ' The origin value is the "S" passed in by AzStavka, and RbrNalog is the row-position
            ' text.
            .sOdKade = wOdKade
            .sSts_Kniz = "N"
            .sRbrNalog = wKojRedNalog
            .sOpis = wOpis
            ' The document number is stored in Opis2 on the GStav row and is also passed
            ' separately to ZacuvajAnFin as Brojdok.
            .sOpis2 = wBrDok

            .sDanok1 = wDanok1
            .sDanok2 = wDanok2


            ' With StaviPatVoDokKup "D" the OE code is copied into Sifra_Pat; with any other value
            ' the Sifra_Pat argument is used.
            If StaviPatVoDokKup = "D" Then
                .sSifra_Pat = wSifOe
            Else
                .sSifra_Pat = wSifra_Pat
            End If
            .sSifra_Div = wSifra_Div
            .sKolkuVrski = 0
            .sDivB = wDivB
            .sDanokNeOdb = wDanokNeOdb

            .sFDrugo4 = wFDrugo4
            .sFDrugo5 = wFDrugo5
            .sFGrOrg = wFGrOrg
            .sFDr1Kluc = wFDr1Kluc
            .sFDr2Kluc = wFDr2Kluc
            .sFDr3Kluc = wFDr3Kluc
            .sFDr4Kluc = wFDr4Kluc
            .sFDr5Kluc = wFDr5Kluc
            .sFGrKluc = wFGrKluc
            .sFinKluc = wFinKluc


        End With

        'Existencija:

        Dim TekFinDok As New BazaFinDok()

        ' Plain rows and rows being deleted skip the BazaFinDok preparation; Rezultat stays
        ' NeEZacuvano, which still lets the writing step run because only NeEZacuvanoGreska blocks
        ' it.
        If wSifKup = "" OrElse MorZapisBezFin Then

            Rezultat = RezAzStavkaGlk.NeEZacuvano

        Else
            ' ImaPromStavGstav True starts a new BazaFinDok with a fresh number; False loads the
            ' existing one by TekGstav.sAnID. The closing items in acPoNovoZatv are attached
            ' either way.
            If Not PodgotviFindok(TekFinDok, ImaPromStavGstav, TekGstav, acPoNovoZatv) Then
                Rezultat = RezAzStavkaGlk.NeEZacuvanoGreska
            End If

            If Rezultat <> RezAzStavkaGlk.NeEZacuvanoGreska Then
                Dim DP As String
                ' The side is "D" when the row has a local debit amount and "P" otherwise, so a
                ' row with Dolzi 0 and Pobaruva 300 looks up the "P" side.
                If TekGstav.sDolzi <> 0 Then
                    DP = "D"
                Else
                    DP = "P"
                End If
                Dim tddev As String = TekFinDok.bTDDev
                Dim KVal As String = TekGstav.sKojaVal
                ' Looks for the one existing "V" row on this Nalog for the same konto, OE,
                ' currency flag, side, currency and division. wGstId is overwritten with its ID,
                ' or 0 if none exists, and this also changes the caller's ByRef variable until the
                ' end of the routine. Several matches, or an exception, stop the save with
                ' NeEZacuvanoGreska. The lookup runs on cn before the transaction is opened.
                uspesno = ProvStavkaGst(wGstId, wSifNal, wBrNal, wKto, wSifOe, "V", _
                                        tddev, DP, KVal, wSifra_Div)
                If Not uspesno Then
                    Rezultat = RezAzStavkaGlk.NeEZacuvanoGreska
                End If
            End If

        End If

        'Zapisuvanje:
        If Rezultat <> RezAzStavkaGlk.NeEZacuvanoGreska Then

            Dim NeZavrseno As Boolean = False

            Try

                ' All deletes and saves from here on use this one transaction on cn, so a failure
                ' in any step rolls back the steps before it.
                sqlTrans = cn.BeginTransaction()

                ' NeZavrseno marks a transaction that is open but not yet committed or rolled
                ' back, so the Catch block rolls back only when there is still something to roll
                ' back.
                NeZavrseno = True

                ' The result starts at Zacuvano so each following step runs only while every
                ' earlier step has succeeded.
                Rezultat = RezAzStavkaGlk.Zacuvano


                ' For an old plain row the division rows and FinKluc rows are deleted before the
                ' GStav row itself.
                If GStavID > 0 AndAlso YukAnID = 0 Then
                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                        Rezultat = BrisiGstAnDiv(sqlTrans, _
                                                  GStavID, 0)
                    End If
                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                        Rezultat = BrisiGstFinKluc(sqlTrans, GStavID)
                    End If
                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                        Rezultat = BrisiGStav(GStavID, sqlTrans, PrvaGreskaTekst)
                    End If
                ElseIf GStavID > 0 Then
                    ' For an old pair the division rows for both IDs, the automatic links and then
                    ' the BazaFinDok are deleted in that order; the GStav row itself is left to
                    ' sp_Brisi_Gst_AkoE_0 below.
                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                        Rezultat = BrisiGstAnDiv(sqlTrans, _
                                                  GStavID, YukAnID)
                    End If
                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                        Rezultat = BrisiAvtVrski(GStavID, YukAnID, sqlTrans, PrvaGreskaTekst)
                    End If
                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                        ' AnFind is the BazaFinDok loaded at the start from the incoming wAnId;
                        ' this branch is reached only when YukAnID is set, and YukAnID is set only
                        ' from a positive wAnId, so AnFind has been loaded.
                        Rezultat = BrisiAnFin(AnFind, sqlTrans, PrvaGreskaTekst)
                    End If
                    ' The stored procedure runs only when the old row is not the one ProvStavkaGst
                    ' just found; its Boolean result is not used, so whatever it returns does not
                    ' change Rezultat.
                    If Rezultat = RezAzStavkaGlk.Zacuvano AndAlso GStavID <> wGstId Then
                        If BrisiNulevGstVrzan(GStavID, sqlTrans, PrvaGreskaTekst) Then
                        End If
                    End If
                End If

                If Rezultat = RezAzStavkaGlk.Zacuvano Then

                    ' On the delete-only path nothing new is written and Izbrisano, which still
                    ' commits, is returned.
                    If MorZapisBezFin Then
                        Rezultat = RezAzStavkaGlk.Izbrisano
                    Else
                        If wSifKup = "" Then

                            ' Plain path: the GStav row carries the amounts itself and is created
                            ' when ImaPromStavGstav is True and updated otherwise; only on success
                            ' does the new ID go back to the caller.
                            Rezultat = ZacuvajGStav(ImaPromStavGstav, wSifNal, wBrNal, wDatNal, TekGstav, sqlTrans, PrvaGreskaTekst)
                            If ImaPromStavGstav AndAlso Rezultat = RezAzStavkaGlk.Zacuvano Then
                                wGstId = TekGstav.sGStID
                            End If

                            If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                ' Division rows and FinKluc rows are written only after the GStav
                                ' row has its final ID; FinKluc rows are written on this plain
                                ' path only.
                                Rezultat = ZacuvajGstAnDiv(sqlTrans, wGstId, 0, _
                                                            TekGstav.sDolzi, TekGstav.sPobaruva, wDivB)
                            End If
                            If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                Rezultat = ZacuvajGstFinKluc(sqlTrans, wGstId, _
                                                              TekGstav.sDolzi, TekGstav.sPobaruva, wFinKluc)
                            End If

                        Else

                            ' NalogGstav is the "V" row that goes with the BazaFinDok: it keeps
                            ' the konto, OE, currency and division of TekGstav, but all amounts
                            ' and texts are cleared and its ID is the one ProvStavkaGst found.
                            Dim NalogGstav As GStavUI = TekGstav

                            With NalogGstav
                                .sGStID = wGstId

                                ' The "V" row is dated with the Nalog date, not the document date.
                                .sDatum_Dok = wDatNal
                                .sDolzi = 0
                                .sPobaruva = 0
                                .sBazna_Dolzi = 0
                                .sBazna_Pobaruva = 0
                                .sDev_Dolzi = 0
                                .sDev_Pobaruva = 0
                                .sOdKade = "V"
                                .sRbrNalog = ""
                                .sOpis = ""
                                .sBrojDok = ""
                            End With


                            ' For an existing pair the old automatic links are removed first,
                            ' using the original GStav and AnFin IDs still held in TekGstav,
                            ' before they are written again below.
                            If Not ImaPromStavGstav Then
                                Rezultat = BrisiAvtVrski(TekGstav.sGStID, TekGstav.sAnID, sqlTrans, PrvaGreskaTekst)
                            End If
                            If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                Dim NewGStav As Boolean
                                ' A new "V" row is created only when ProvStavkaGst found none;
                                ' otherwise the one found is reused as it is, with no save.
                                If wGstId = 0 Then
                                    NewGStav = True
                                Else
                                    NewGStav = False
                                End If

                                If NewGStav Then
                                    Rezultat = ZacuvajGStav(NewGStav, wSifNal, wBrNal, wDatNal, NalogGstav, sqlTrans, PrvaGreskaTekst)
                                    If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                        NovGstId = NalogGstav.sGStID
                                    End If
                                Else
                                    Rezultat = RezAzStavkaGlk.Zacuvano
                                    NovGstId = wGstId
                                End If


                            End If
                            If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                ' From here on TekGstav points at the "V" row, so the BazaFinDok
                                ' and the automatic links are tied to that row and not to the
                                ' original row ID.
                                TekGstav.sGStID = NovGstId
                                Dim NewFindok As Boolean

                                ' The BazaFinDok is inserted when there is no AnFin ID at this
                                ' point and updated otherwise; on insert ZacuvajAnFin writes the
                                ' new ID into TekGstav.sAnID.
                                If wAnId = 0 Then
                                    NewFindok = True
                                Else
                                    NewFindok = False
                                End If
                                Rezultat = ZacuvajAnFin(NewFindok, wSifNal, wBrNal, wDatNal, _
                                     wSifKup, wBrDok, wRok, TekGstav, sqlTrans, _
                                     TekFinDok, PrvaGreskaTekst, DevZatvDen)

                            End If
                            If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                ' The links are written only after both the "V" row and the
                                ' BazaFinDok have their IDs.
                                Rezultat = ZacuvajAvtVrski(TekGstav, sqlTrans, PrvaGreskaTekst)
                            End If

                            ' For a new row the caller gets back the "V" row ID and the new AnFin
                            ' ID.
                            If ImaPromStavGstav AndAlso Rezultat = RezAzStavkaGlk.Zacuvano Then
                                wGstId = NalogGstav.sGStID
                                wAnId = TekGstav.sAnID
                            End If

                            If Rezultat = RezAzStavkaGlk.Zacuvano Then
                                ' The division rows are keyed on the GStav and AnFin IDs held in
                                ' wGstId and wAnId at this point.
                                Rezultat = ZacuvajGstAnDiv(sqlTrans, wGstId, wAnId, _
                                                            TekGstav.sDolzi, TekGstav.sPobaruva, wDivB)
                            End If

                        End If

                    End If
                End If

                ' Izbrisano commits as well as Zacuvano, because on the delete path the deletions
                ' are the whole of the work.
                If Rezultat = RezAzStavkaGlk.Zacuvano OrElse Rezultat = RezAzStavkaGlk.Izbrisano Then

                    sqlTrans.Commit()

                Else

                    sqlTrans.Rollback()


                    ' Only the first error message collected by the helpers is shown; if a step
                    ' failed without recording a message, the text shown is empty.
                    MsgBox(PrvaGreskaTekst)


                End If

                NeZavrseno = False

            Catch ex As Exception

                ' An exception after the transaction was opened rolls it back; an exception from
                ' BeginTransaction itself leaves NeZavrseno False and nothing is rolled back.
                If NeZavrseno Then
                    sqlTrans.Rollback()
                    MsgBox(PrvaGreskaTekst)
                    NeZavrseno = False
                End If

                Rezultat = RezAzStavkaGlk.NeEZacuvanoGreska

            End Try

        End If

        ' On any failure the caller's IDs go back to their incoming values, undoing both the
        ' clearing done above and the overwrite by ProvStavkaGst.
        If Rezultat <> RezAzStavkaGlk.Zacuvano AndAlso Rezultat <> RezAzStavkaGlk.Izbrisano Then
            wGstId = StarGstId
            wAnId = StarAnId
        End If

        CistoAzStavka = Rezultat

    End Function

#End Region


#Region "Gst"
    ''' <summary>
    ''' Deletes one GStav row by ID, inside the given transaction when there is one; on failure the
    ''' error text is kept only if no earlier error was recorded.
    ''' </summary>
    Private Shared Function BrisiGStav(ByVal wGstId As Integer, _
                                       ByVal VoTrans As SqlClient.SqlTransaction, _
                                       ByRef PrvaGreskaTekst As String) As RezAzStavkaGlk

        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim MojGst As New BazaGStav()
        Dim AkoGreska As Greski
        Dim uspesno As Boolean

        With MojGst

            ' The ID is set and the object is forced into the DefiniranOdBaza state without
            ' loading the row, so Brisi acts on that ID directly.
            .PostGstIDAkoMoras = wGstId
            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranOdBaza)

            If VoTrans Is Nothing Then
                uspesno = .Brisi(AkoGreska)
            Else
                uspesno = .Brisi(AkoGreska, VoTrans)
            End If

            If uspesno Then
                Rez = RezAzStavkaGlk.Zacuvano
            Else
                Rez = RezAzStavkaGlk.NeEZacuvanoGreska

                ' PrvaGreskaTekst keeps only the first failure of a chain, so later errors do not
                ' hide the one that started the rollback.
                If PrvaGreskaTekst = "" Then
                    PrvaGreskaTekst = AkoGreska.Poraka
                End If

            End If

        End With
        Return Rez

    End Function

    ''' <summary>
    ''' Inserts or updates one GStav row from a GStavUI. On insert the database ID is written back
    ''' into TekGStavUI.sGStID, which is why that parameter is ByRef.
    ''' </summary>
    Private Shared Function ZacuvajGStav(ByVal Nov As Boolean,
                                         ByVal wSifNal As String, _
                                         ByVal wBrNal As String, _
                                         ByVal wDatNal As Date, _
                                         ByRef TekGStavUI As GStavUI, _
                                         ByVal VoTrans As SqlClient.SqlTransaction, _
                                         ByRef PrvaGreskaTekst As String) As RezAzStavkaGlk

        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim MojGst As New BazaGStav()
        Dim AkoGreska As Greski
        Dim uspesno As Boolean

        With MojGst

            ' An insert starts from ID 0 with the new state forced; an update sets the given ID
            ' and forces the DefiniranOdBaza state without reloading the row.
            If Nov Then

                .ForsNov = True
                .GStID = 0
                .PostSostNovAkoMoras = SostDataObj.DefiniranNov
                .KolkuVrski = 0

            Else

                .PostGstIDAkoMoras = TekGStavUI.sGStID
                .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranOdBaza)

            End If

            .Sifra_Nal = wSifNal
            .Broj_Nal = wBrNal
            .Datum_Nal = wDatNal
            .Datum_Dok = TekGStavUI.sDatum_Dok
            .Sifra_OE = TekGStavUI.sSifra_OE

            ' Inside a transaction the konto parameter check is switched off; without a
            ' transaction it is switched on.
            If VoTrans IsNot Nothing Then
                .GledajParamKto = False
            Else
                .GledajParamKto = True
            End If

            .Kto_Anal = TekGStavUI.sKto_Anal
            .Dolzi = TekGStavUI.sDolzi
            .Pobaruva = TekGStavUI.sPobaruva
            .Dev_Dolzi = TekGStavUI.sDev_Dolzi
            .Dev_Pobaruva = TekGStavUI.sDev_Pobaruva
            .Bazna_Dolzi = TekGStavUI.sBazna_Dolzi
            .Bazna_Pobaruva = TekGStavUI.sBazna_Pobaruva
            .KojaVal = TekGStavUI.sKojaVal
            .Kurs = TekGStavUI.sKurs
            .Str_Kto = TekGStavUI.sStr_Kto
            .OdKade = TekGStavUI.sOdKade
            .Sts_Kniz = "N"
            .RbrNalog = TekGStavUI.sRbrNalog
            .Opis = TekGStavUI.sOpis

            .Opis2 = TekGStavUI.sOpis2
            .Sifra_Div = TekGStavUI.sSifra_Div


            ' The extra fields are blanked first and filled only when TekParam.FinIzvSys is set,
            ' so with that switch off they are saved empty whatever the input held.
            .FDrugo1 = ""
            .FDrugo2 = ""
            .FDrugo3 = ""
            .FDrugo4 = ""
            .FDrugo5 = ""
            .FGrOrg = ""
            .FDr1Kluc = ""
            .FDr2Kluc = ""
            .FDr3Kluc = ""
            .FDr4Kluc = ""
            .FDr5Kluc = ""
            .FGrKluc = ""
            If TekParam.FinIzvSys Then
                .FDrugo1 = TekGStavUI.sFDrugo1
                .FDrugo2 = TekGStavUI.sFDrugo2
                .FDrugo3 = TekGStavUI.sFDrugo3
                .FDrugo4 = TekGStavUI.sFDrugo4
                .FDrugo5 = TekGStavUI.sFDrugo5
                .FGrOrg = TekGStavUI.sFGrOrg
                .FDr1Kluc = TekGStavUI.sFDr1Kluc
                .FDr2Kluc = TekGStavUI.sFDr2Kluc
                .FDr3Kluc = TekGStavUI.sFDr3Kluc
                .FDr4Kluc = TekGStavUI.sFDr4Kluc
                .FDr5Kluc = TekGStavUI.sFDr5Kluc
                .FGrKluc = TekGStavUI.sFGrKluc
            End If


            ' The link count on the row is always saved as zero from here.
            .KolkuVrski = 0




            If VoTrans Is Nothing Then
                uspesno = .Zacuvaj(AkoGreska)
            Else
                uspesno = .Zacuvaj(AkoGreska, VoTrans)
            End If

            If uspesno Then
                Rez = RezAzStavkaGlk.Zacuvano
                ' Only an insert copies the new ID back; on update the ID already in TekGStavUI is
                ' left as it is.
                If Nov Then
                    TekGStavUI.sGStID = .GStID
                End If
            Else
                Rez = RezAzStavkaGlk.NeEZacuvanoGreska

                If PrvaGreskaTekst = "" Then
                    PrvaGreskaTekst = AkoGreska.Poraka
                End If

            End If

        End With
        Return Rez

    End Function

    ''' <summary>
    ''' Looks up existing GStav rows with sp_PodigniGst_Kto_Oe_Odk on cn, outside any transaction.
    ''' It returns True with wGstId 0 when no row matches, True with the row ID when exactly one
    ''' matches, and False when several match or the query throws.
    ''' </summary>
    Public Shared Function ProvStavkaGst(ByRef wGstId As Integer, _
                                         ByVal wSifNal As String, _
                                         ByVal wBrNal As String, _
                                         ByVal wKto As String, _
                                         ByVal wSifOe As String, _
                                         ByVal wOdKade As String, _
                                         ByVal wDaliDev As String, _
                                         ByVal wDP As String, _
                                         ByVal wKojaVal As String, _
                                         ByVal wSifDiv As String) As Boolean

        Dim myCommand As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        Dim Uspeh As Boolean = True
        Dim BrojRed As Integer

        ' wGstId is cleared first so that a failed or empty lookup never leaves the caller's old
        ' value in place.
        wGstId = 0

        With myCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGst_Kto_Oe_Odk"

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@sifra_nal", TxtVoInt16(wSifNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@broj_nal", TxtVoInt(wBrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@kto_anal", wKto))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", TxtVoInt16(wSifOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@odkade", wOdKade))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliDev", wDaliDev))
            .Parameters.Add(New SqlClient.SqlParameter("@DP", wDP))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", wKojaVal))
            ' A blank division code is sent as DBNull; any other value is sent unchanged, without
            ' trimming.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(wSifDiv.Trim = "", DBNull.Value, wSifDiv)))


        End With

        BrojRed = 0
        Try
            myReader = myCommand.ExecuteReader

            ' If several rows come back, wGstId ends up holding the ID from the last row read, but
            ' that case is reported as a failure below.
            While myReader.Read

                wGstId = Convert.ToInt32(myReader("gstid"))

                BrojRed = BrojRed + 1

            End While

            myReader.Close()

            ' No match is not an error: Uspeh is set False and, because the result is inverted at
            ' the end, the function returns True with wGstId 0.
            If BrojRed = 0 Then
                wGstId = 0
                Uspeh = False
                Exit Try
            End If

            ' Several matches set Uspeh True, which the final inversion turns into a False result,
            ' after a message is shown.
            If BrojRed > 1 Then
                Uspeh = True
                MsgBox("Ima poveke stavki vo GSTAV za ova konto")

                Exit Try
            End If

            ' Exactly one match also ends here with Uspeh False, giving True with wGstId set to
            ' that row's ID.
            Uspeh = False
        Catch E As Exception
            MsgBox(E.Message)
            ' An exception counts as failure: Uspeh True becomes a False result, and the reader is
            ' closed quietly if it was opened.
            Uspeh = True
            Try

                myReader.Close()

            Catch

            End Try
        End Try
        ' The local flag is inverted here, so True from this function means zero or one matching
        ' row.
        Return Not Uspeh


    End Function

#End Region

#Region "ANAL"


    ''' <summary>
    ''' Prepares a BazaFinDok for saving. A new one gets OE, a document type from the konto and
    ''' side, and the next number; an existing one is loaded by sAnID and must come from the
    ''' database. The closing items are attached only when this succeeds.
    ''' </summary>
    Private Shared Function PodgotviFindok(ByVal MojFinDok As BazaFinDok, _
                                           ByVal Nov As Boolean, _
                                           ByVal TekGstavUI As GStavUI, _
                                           ByVal acPoNovoZatv() As FinZatv) As Boolean

        Dim Uspeh As Boolean = False

        With MojFinDok

            ' The GLK check is switched off before any other property is set.
            .ProveriGLK = False

            If Nov Then
                .ForsNov = True
                .Sifra_OE = TekGstavUI.sSifra_OE
                ' The document type comes from the konto settings and the debit/credit side; an
                ' unknown konto yields "" from OdrTipdSubAnal.
                .Sifra_Dok = OdrTipdSubAnal(TekGstavUI.sKto_Anal, TekGstavUI.sDolzi, TekGstavUI.sPobaruva)
                ' SledenBroj is passed through TxtVoInt and back to text before being stored as
                ' the document number.
                .Broj_dok = Convert.ToString(TxtVoInt(.SledenBroj))
                Uspeh = True
            Else

                Uspeh = .PodigniSoID(TekGstavUI.sAnID)

                If Uspeh Then

                    ' Loading can report success while the object is not in the DefiniranOdBaza
                    ' state, so the state is checked as well and a message is shown for a missing
                    ' ID.
                    If MojFinDok.SostObj <> SostDataObj.DefiniranOdBaza Then
                        Uspeh = False
                        MsgBox("Ne najdov ANFINDOK so ID= " & TekGstavUI.sAnID)
                    End If

                End If

            End If

            If Uspeh Then
                ' StavkiZatv gets the caller's array as is, even when it is Nothing or empty.
                .StavkiZatv = acPoNovoZatv
            End If

        End With

        Return Uspeh

    End Function

    ''' <summary>
    ''' Tells whether an existing BazaFinDok can stay with a changed row: OE, konto, document type
    ''' for the new side, currency (only when bTDDev is "D") and division must all match, otherwise
    ''' the record is deleted and a new one is built.
    ''' </summary>
    Private Shared Function KompatibilenFindok(ByVal MojFinDok As BazaFinDok, _
                                               ByVal wKto As String, _
                                               ByVal wDolzi As Decimal, _
                                               ByVal wPobaruva As Decimal, _
                                               ByVal wSifOe As String, _
                                               ByVal wKojaVal As String, _
                                               ByVal wSifDiv As String) As Boolean

        If wSifOe <> MojFinDok.Sifra_OE Then Return False
        ' The stored konto is trimmed before comparison, while the input konto was already trimmed
        ' by AzStavka.
        If wKto <> MojFinDok.Kto.Trim Then Return False
        Dim wSporedStrana As String
        wSporedStrana = OdrTipdSubAnal(wKto, wDolzi, wPobaruva)
        ' Moving the amount from debit to credit can change the document type, for example Dolzi
        ' 500 becoming Pobaruva 500, and a different type makes the record incompatible.
        If wSporedStrana <> MojFinDok.Sifra_Dok Then Return False

        ' Currency is compared only when the record is flagged "D"; for any other flag a currency
        ' change alone does not make it incompatible.
        If MojFinDok.bTDDev = "D" Then

            If MojFinDok.KojaVal.Trim <> wKojaVal Then Return False

        End If

        If wSifDiv <> MojFinDok.Sifra_Div Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Loads a BazaFinDok by ID into the object passed in and returns True only when loading
    ''' succeeds and the object ends up in the DefiniranOdBaza state.
    ''' </summary>
    Public Shared Function PodigniFindokSoId(ByVal MojFinDok As BazaFinDok, _
                                             ByVal wAnId As Integer) As Boolean

        Dim Uspeh As Boolean = False

        With MojFinDok

            Uspeh = .PodigniSoID(wAnId)

            If Uspeh Then

                If MojFinDok.SostObj <> SostDataObj.DefiniranOdBaza Then
                    Uspeh = False
                    MsgBox("Ne najdov ANFINDOK so ID= " & wAnId)
                End If

            End If

        End With

        Return Uspeh

    End Function


    ''' <summary>
    ''' Finds a document type for a konto and side by loading the konto through BazaAnal and passing
    ''' its DaliDev and DaliKupuv flags with both amounts to BazaGKNal.OdrediTipDokSporedStrana.
    ''' </summary>
    Public Shared Function OdrTipdSubAnal(ByVal wKto As String, ByVal wDolzi As Decimal, _
                                          ByVal wPobaruva As Decimal) As String
        Dim KtoAnal As New BazaAnal

        With KtoAnal
            Dim AkoGreska As Greski
            Dim daliDev As String
            Dim daliA4K As String

            If .Podigni(wKto, PodigniOpcii.Postoecki, AkoGreska) Then
                daliDev = .DaliDev
                daliA4K = .DaliKupuv
                Return BazaGKNal.OdrediTipDokSporedStrana(daliDev, daliA4K, wDolzi, wPobaruva)
            End If
        End With
        ' When the konto cannot be loaded the result is an empty string, which no stored Sifra_Dok
        ' is likely to equal in KompatibilenFindok.
        Return ""
    End Function

#End Region

#Region "ZacuvajAnFin"

    ''' <summary>
    ''' Fills and saves a prepared BazaFinDok from the GStavUI and the Nalog values, inside the
    ''' given transaction when there is one. On insert the new AnID is written back into
    ''' TekGStavUI.sAnID.
    ''' </summary>
    Private Shared Function ZacuvajAnFin(ByVal Nov As Boolean, _
                                         ByVal wSifNal As String, _
                                         ByVal wBrNal As String, _
                                         ByVal wDatNal As Date, _
                                         ByVal wSifKup As String, _
                                         ByVal wBrDok As String, _
                                         ByVal wRok As Integer, _
                                         ByRef TekGStavUI As GStavUI, _
                                         ByVal VoTrans As SqlClient.SqlTransaction, _
                                         ByVal MojFinDok As BazaFinDok, _
                                         ByRef PrvaGreskaTekst As String, _
                                         ByVal DevZatvDen As String) As RezAzStavkaGlk


        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano

        Dim AkoGreska As Greski
        Dim uspesno As Boolean


        With MojFinDok



            ' The GLK check is switched off again here because the object may come from a
            ' different path than PodgotviFindok.
            .ProveriGLK = False

            .Sifra_Nal = wSifNal
            .Broj_Nal = Konv.TxtVoInt(wBrNal)
            .Datum_Nal = wDatNal
            .Datum_Dok = TekGStavUI.sDatum_Dok
            .Kto_Anal = TekGStavUI.sKto_Anal
            .DevZatvDen = DevZatvDen

            .KojaVal = TekGStavUI.sKojaVal
            .Kurs = TekGStavUI.sKurs
            .Sifra_pat = TekGStavUI.sSifra_Pat
            ' Only one side normally carries an amount, so adding the two sides gives that amount.
            ' With bTDDev "D", Dev_Dolzi 100 and Dolzi 250, Iznos is 100 and DenIznosOdDev is 250;
            ' otherwise Iznos is Dolzi plus Pobaruva.
            If .bTDDev = "D" Then
                .Iznos = TekGStavUI.sDev_Dolzi + TekGStavUI.sDev_Pobaruva
                .DenIznosOdDev = TekGStavUI.sDolzi + TekGStavUI.sPobaruva
            Else
                .Iznos = TekGStavUI.sDolzi + TekGStavUI.sPobaruva
            End If

            .Sifra_Kup = wSifKup
            .Rok = wRok
            .Brojdok = wBrDok
            .Opis = TekGStavUI.sOpis

            ' Odnadvor is always "F" for records saved from this routine.
            .Odnadvor = "F"
            .Danok1 = TekGStavUI.sDanok1
            .Danok2 = TekGStavUI.sDanok2
            .Sifra_Div = TekGStavUI.sSifra_Div
            .DanokNeOdb = TekGStavUI.sDanokNeOdb

            If VoTrans Is Nothing Then
                uspesno = .Zacuvaj(AkoGreska)
            Else
                uspesno = .Zacuvaj(AkoGreska, VoTrans)
            End If

            If uspesno Then
                Rez = RezAzStavkaGlk.Zacuvano
                ' An update keeps the existing sAnID; only an insert copies the ID given by the
                ' database.
                If Nov Then
                    TekGStavUI.sAnID = .AnID
                End If
            Else
                Rez = RezAzStavkaGlk.NeEZacuvanoGreska

                If PrvaGreskaTekst = "" Then
                    PrvaGreskaTekst = AkoGreska.Poraka
                End If

            End If

        End With
        Return Rez

    End Function

    ''' <summary>
    ''' Deletes the given BazaFinDok, which must already be loaded, inside the transaction when
    ''' there is one, and records the first error text.
    ''' </summary>
    Private Shared Function BrisiAnFin(ByVal StarFindok As BazaFinDok, _
                                       ByVal VoTrans As SqlClient.SqlTransaction, _
                                       ByRef PrvaGreskaTekst As String) As RezAzStavkaGlk

        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim AkoGreska As Greski
        Dim uspesno As Boolean

        With StarFindok

            If VoTrans Is Nothing Then
                uspesno = .Brisi(AkoGreska)
            Else
                uspesno = .Brisi(AkoGreska, VoTrans)
            End If

            If uspesno Then
                Rez = RezAzStavkaGlk.Zacuvano
            Else
                Rez = RezAzStavkaGlk.NeEZacuvanoGreska

                If PrvaGreskaTekst = "" Then
                    PrvaGreskaTekst = AkoGreska.Poraka
                End If

            End If

        End With
        Return Rez


    End Function

#End Region

#Region "Vrski"

    ''' <summary>
    ''' Writes the automatic links for the IDs in TekGStavUI through BazaGStav.ZacuvajAvtVrski and
    ''' turns its Boolean result into a result code, keeping the first error text.
    ''' </summary>
    Private Shared Function ZacuvajAvtVrski(ByRef TekGStavUI As GStavUI, _
                                     ByVal VoTrans As SqlClient.SqlTransaction, _
                                     ByRef PrvaGreskaTekst As String) As RezAzStavkaGlk


        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim AkoGreska As String = ""
        Dim uspesno As Boolean

        uspesno = BazaGStav.ZacuvajAvtVrski(TekGStavUI, VoTrans, AkoGreska)

        If uspesno Then
            Rez = RezAzStavkaGlk.Zacuvano
        Else
            Rez = RezAzStavkaGlk.NeEZacuvanoGreska

            If PrvaGreskaTekst = "" Then
                PrvaGreskaTekst = AkoGreska
            End If

        End If


        Return Rez

    End Function

    ''' <summary>
    ''' Deletes the automatic links for a GStav and AnFin ID pair; it refuses an AnFin ID of 0 with
    ''' its own error text rather than calling BazaGStav.
    ''' </summary>
    Private Shared Function BrisiAvtVrski(ByVal wGstId As Integer, _
                                          ByVal wAnId As Integer, _
                                          ByVal VoTrans As SqlClient.SqlTransaction, _
                                          ByRef PrvaGreskaTekst As String) As RezAzStavkaGlk
        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano

        Dim AkoGreska As String = ""
        Dim uspesno As Boolean

        ' AnFin ID 0 is treated as an error because links are deleted per pair; the check happens
        ' before any database call.
        If wAnId = 0 Then

            Rez = RezAzStavkaGlk.NeEZacuvanoGreska

            If PrvaGreskaTekst = "" Then
                PrvaGreskaTekst = "Ne moze da se brise VRZANA avtomatska vrska so ANID=0"
            End If


        Else

            ' The third argument is always 0 from here.
            uspesno = BazaGStav.BrisiAvtVrski(wGstId, wAnId, 0, VoTrans, AkoGreska)

            If uspesno Then
                Rez = RezAzStavkaGlk.Zacuvano
            Else
                Rez = RezAzStavkaGlk.NeEZacuvanoGreska

                If PrvaGreskaTekst = "" Then
                    PrvaGreskaTekst = AkoGreska
                End If

            End If

        End If
        Return Rez

    End Function


    ''' <summary>
    ''' Runs sp_Brisi_Gst_AkoE_0 for the old GStav ID inside the transaction and returns True only
    ''' when the procedure's return value is 0; an exception returns False and records its message
    ''' if no earlier error was kept.
    ''' </summary>
    Private Shared Function BrisiNulevGstVrzan(ByVal wStarGstId As Integer, _
                                               ByVal VoTrans As SqlClient.SqlTransaction, _
                                               ByRef PrvaGreskaTekst As String) As Boolean
        Dim MyCommand As New SqlClient.SqlCommand
        Dim Izvrseno As Boolean = False

        Try
            With MyCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Brisi_Gst_AkoE_0"
                ' The command has to join the open transaction, because the connection is already
                ' inside one when this is called.
                .Transaction = VoTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@GstId", wStarGstId))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                ' @Greska is read from the procedure's return value, not from an output parameter.
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0 Then
                    Izvrseno = True
                End If

            End With

        Catch ex As Exception
            If PrvaGreskaTekst = "" Then
                PrvaGreskaTekst = ex.Message
            End If
        End Try

        Return Izvrseno

    End Function


#End Region

#Region "Namesten Nalog i Stavki"

    ''' <summary>
    ''' Calls sp_ZgolemiRbrNalog for a Nalog from a given row position. The result code is read but
    ''' not returned, so the caller gets no signal of success or failure.
    ''' </summary>
    Public Shared Sub ZgolemiRbrOd(ByVal wSifNal As String, ByVal wBrNal As String, _
                                   ByVal wRbrOd As Integer)
        Dim MyCommand As New SqlClient.SqlCommand
        Dim Izvrseno As Boolean = False

        Try
            With MyCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZgolemiRbrNalog"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(wSifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(wBrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@RbrOd", wRbrOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0 Then
                    Izvrseno = True
                End If

            End With

        Catch ex As Exception
            ' Exceptions are shown in a message box and not rethrown, so the caller carries on
            ' either way.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Outcomes of checking and taking a Nalog: GoNema when it does not exist, Sloboden or Zafaten
    ''' from the status the procedure returns, NemaSifraIliBroj for blank input, and Greska when the
    ''' call fails.
    ''' </summary>
    Public Enum ZafatenNalog
        GoNema
        Zafaten
        Sloboden
        NemaSifraIliBroj
        Greska
    End Enum

    ''' <summary>
    ''' Checks and takes a Nalog with sp_Nal_Chk_I_Zaf and maps the one-character status it returns
    ''' onto ZafatenNalog; Oslobodi_Nalog calls the matching release procedure for the same key.
    ''' </summary>
    Public Shared Function Proveri_I_Zafati_Nalog(ByVal wSifNal As String, ByVal wBrNal As String) As ZafatenNalog
        ' Blank code or number returns at once, before any database call.
        If wSifNal.Trim = "" OrElse wBrNal.Trim = "" Then
            Return ZafatenNalog.NemaSifraIliBroj
        End If

        Dim MyCommand As New SqlClient.SqlCommand
        Dim statZ As String

        Try
            With MyCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Nal_Chk_I_Zaf"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(wSifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(wBrNal)))
                ' The status comes back as a one-character output parameter.
                .Parameters.Add(New SqlClient.SqlParameter("@StatZafaten", SqlDbType.Char, 1))
                .Parameters.Item("@StatZafaten").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ' The status is read only when the return value is 0: "X" maps to GoNema, "N" to
                ' Sloboden, and any other character to Zafaten.
                If Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0 Then
                    statZ = .Parameters.Item("@StatZafaten").Value.ToString()
                    If statZ = "X" Then
                        Return ZafatenNalog.GoNema
                    ElseIf statZ = "N" Then
                        Return ZafatenNalog.Sloboden
                    Else
                        Return ZafatenNalog.Zafaten
                    End If

                End If

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Reached when the return value is not 0 or an exception was caught.
        Return ZafatenNalog.Greska
    End Function

    ''' <summary>
    ''' Releases a Nalog with sp_Nal_Oslobodi; blank input is skipped, the return code is not
    ''' checked, and exceptions only show a message.
    ''' </summary>
    Public Shared Sub Oslobodi_Nalog(ByVal wSifNal As String, ByVal wBrNal As String)
        If wSifNal.Trim = "" OrElse wBrNal.Trim = "" Then
            Exit Sub
        End If

        Dim MyCommand As New SqlClient.SqlCommand

        Try
            With MyCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Nal_Oslobodi"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(wSifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(wBrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns the Sts_kniz status of a Nalog, or "X" when the code or number is blank or the Nalog
    ''' cannot be loaded.
    ''' </summary>
    Public Shared Function Status_Nalog_Zemi(ByVal SifNal As String, ByVal BrojNal As String) As String
        Dim GreskaNal As Greski
        Dim Uspeh As Boolean
        Dim Rez As String = "X"
        Dim NalogZad As New BazaNalozi

        If SifNal.Trim = "" OrElse BrojNal.Trim = "" Then
            Return Rez
        End If

        ' The number goes through TxtVoInt, while the code is passed as text to
        ' BazaNalozi.Podigni.
        Uspeh = NalogZad.Podigni(SifNal, Konv.TxtVoInt(BrojNal), PodigniOpcii.Postoecki, GreskaNal)
        If Uspeh Then
            Rez = NalogZad.Sts_kniz
        End If

        Return Rez
    End Function


#Region "Avtomatska promena"

    ''' <summary>
    ''' Entry point for automatically generated rows; amounts arrive already typed, and the save
    ''' runs inside the caller's GolemaTrans, which this routine neither commits nor rolls back.
    ''' </summary>
    Public Shared Function AzStavkaAvt(ByVal wSifNal As String, _
                                       ByVal wBrNal As String, _
                                       ByVal wDatNal As Date, _
                                       ByVal OdRed As Integer, _
                                       ByVal wKtoStr As String, _
                                       ByVal wDatDok As Date, _
                                       ByVal wBrDokStr As String, _
                                       ByVal wSifOeStr As String, _
                                       ByVal wDolzi As Decimal, _
                                       ByVal wPobar As Decimal, _
                                       ByVal wOpisStr As String, _
                                       ByVal wAnId As Integer, _
                                       ByVal wDokrID As Integer, _
                                       ByVal wKojaValStr As String, _
                                       ByVal wDolziDev As Decimal, _
                                       ByVal wPobarDev As Decimal, _
                                       ByVal GolemaTrans As SqlClient.SqlTransaction, _
                                       ByVal MoraNovaGstav As String, _
                                       ByVal ZapisiVrskiGlk As String, _
                                       ByVal wDokrZbID As Integer, _
                                       ByVal OpcZaDivizii As String, _
                                       ByVal Sifra_Div As String, _
                                       ByVal Sifra_TrosM As String, _
                                       ByVal wZaGstAnDiv() As obrKniz.ZaGstAnDiv) As RezAzStavkaGlk
        Dim wKto As String
        Dim wBrDok As String


        Dim wSifOe As String


        Dim wOpis As String
        Dim wKojaVal As String


        Dim wImaPromStavGst As Boolean

        Dim Rezultat As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano

        wKto = wKtoStr.Trim
        wSifOe = wSifOeStr.Trim
        wBrDok = wBrDokStr.Trim
        wOpis = wOpisStr.Trim
        wKojaVal = wKojaValStr.Trim

        Dim wOdKade As String

        ' wImaPromStavGst is never assigned here, so it keeps the default False and every call
        ' goes on to CistoAzStavkaAvt, even with an empty konto.
        If wImaPromStavGst AndAlso wKto = "" Then

            Rezultat = RezAzStavkaGlk.NemaPotrebaNovPrazen

        Else


            ' As in AzStavka, the row position becomes the text saved as RbrNalog.
            wOdKade = OdRed.ToString.Trim

        End If

        If Rezultat = RezAzStavkaGlk.NeEZacuvano Then

            Rezultat = CistoAzStavkaAvt(wSifNal, wBrNal, wDatNal, wOdKade, _
                                     wKto, wDatDok, wBrDok, wSifOe, wDolzi, _
                                     wPobar, wOpis, wAnId, wDokrID, _
                                     wKojaVal, wDolziDev, wPobarDev, _
                                     GolemaTrans, MoraNovaGstav, ZapisiVrskiGlk, _
                                     wDokrZbID, OpcZaDivizii, Sifra_Div, _
                                     Sifra_TrosM, wZaGstAnDiv)


        End If

        AzStavkaAvt = Rezultat
    End Function


    ''' <summary>
    ''' Builds a GStavUI for an automatic row and saves it either as a plain row or with automatic
    ''' links, all inside GolemaTrans. Errors are only returned as result codes and are never shown
    ''' here, leaving the caller to roll back.
    ''' </summary>
    Public Shared Function CistoAzStavkaAvt(ByVal wSifNal As String, _
                                            ByVal wBrNal As String, _
                                            ByVal wDatNal As Date, _
                                            ByVal wKojRedNalog As String, _
                                            ByVal wKto As String, _
                                            ByVal wDatDok As Date, _
                                            ByVal wBrDok As String, _
                                            ByVal wSifOe As String, _
                                            ByVal wDolzi As Decimal, _
                                            ByVal wPobar As Decimal, _
                                            ByVal wOpis As String, _
                                            ByVal wAnId As Integer, _
                                            ByVal DokrID As Integer, _
                                            ByVal wKojaVal As String, _
                                            ByVal wDolziDev As Decimal, _
                                            ByVal wPobarDev As Decimal, _
                                            ByVal GolemaTrans As SqlClient.SqlTransaction, _
                                            ByVal MoraNovaGStav As String, _
                                            ByVal ZapisiVrskiGlk As String, _
                                            ByVal wDokrZbID As Integer, _
                                            ByVal OpcZaDivizii As String, _
                                            ByVal Sifra_Div As String, _
                                            ByVal Sifra_TrosM As String, _
                                            ByVal wZaGstAnDiv() As obrKniz.ZaGstAnDiv) As RezAzStavkaGlk

        Dim PrvaGreskaTekst As String

        Dim NovGstId As Integer
        Dim TekGstav As GStavUI
        Dim Rezultat As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano


        PrvaGreskaTekst = ""


        With TekGstav

            .sAnID = wAnId
            ' When a grouped DokrZbID is given it takes the place of DokrID, and only one of the
            ' two is ever non-zero on the row.
            If wDokrZbID > 0 Then
                .sDokrID = 0
                .sDokrZbID = wDokrZbID
            Else
                .sDokrID = DokrID
                .sDokrZbID = 0
            End If

            .sDatum_Dok = wDatDok
            .sSifra_OE = wSifOe
            .sFDrugo1 = ""
            .sFDrugo2 = ""
            .sFDrugo3 = ""
        End With

        With TekGstav
            .sKto_Anal = wKto
            .sDolzi = wDolzi
            .sPobaruva = wPobar
            .sDev_Dolzi = wDolziDev
            .sDev_Pobaruva = wPobarDev

            .sBazna_Dolzi = 0
            .sBazna_Pobaruva = 0
            .sKojaVal = wKojaVal
            ' Automatic rows carry no rate, no taxes and no extra FDrugo or key fields; those
            ' values are fixed at zero or blank.
            .sKurs = 0
            .sStr_Kto = ""
            ' The same condition picks both the origin value and the save path below: "S" with no
            ' links when ZapisiVrskiGlk is "N" and no AnFin ID is given, otherwise "A" with links.
            If ZapisiVrskiGlk = "N" AndAlso wAnId <= 0 Then
                .sOdKade = "S"
            Else
                .sOdKade = "A"
            End If
            .sSts_Kniz = "N"
            .sRbrNalog = wKojRedNalog
            .sOpis = wOpis
            .sOpis2 = wBrDok

            .sDanok1 = 0
            .sDanok2 = 0
            .sSifra_Div = Sifra_Div
            .sSifra_TrosM = Sifra_TrosM
            .sKolkuVrski = 0
            .sDanokNeOdb = 0

            .sFDrugo4 = ""
            .sFDrugo5 = ""
            .sFGrOrg = ""
            .sFDr1Kluc = ""
            .sFDr2Kluc = ""
            .sFDr3Kluc = ""
            .sFDr4Kluc = ""
            .sFDr5Kluc = ""
            .sFGrKluc = ""


        End With

        'Zapisuvanje:

        If ZapisiVrskiGlk = "N" AndAlso wAnId <= 0 Then
            ' Saves the row alone through BazaGStav.ZacuvajSamoGstav; the new ID comes back in
            ' NovGstId but no links are written.
            Rezultat = ZacuvajGStavBezVrski(wSifNal, wBrNal, wDatNal, TekGstav, NovGstId, GolemaTrans, PrvaGreskaTekst)
        Else


            ' Saves or finds the row through BazaGStav.ZacuvajProveriGstav, which also receives
            ' the MoraNovaGStav and division options and the division array.
            Rezultat = ZacuvajGStavAvt(wSifNal, wBrNal, wDatNal, TekGstav, NovGstId, GolemaTrans, PrvaGreskaTekst, MoraNovaGStav, OpcZaDivizii, wZaGstAnDiv)

            If Rezultat = RezAzStavkaGlk.Zacuvano Then

                ' The ID from the save is set on TekGstav before the links are written, so they
                ' point at the saved row.
                TekGstav.sGStID = NovGstId

                Rezultat = ZacuvajAvtVrski(TekGstav, GolemaTrans, PrvaGreskaTekst)

            End If

        End If


        ' The result goes back without any commit, rollback or message; GolemaTrans is handled by
        ' the caller.
        CistoAzStavkaAvt = Rezultat

    End Function

    ''' <summary>
    ''' Wraps BazaGStav.ZacuvajProveriGstav, turning its Boolean result into a result code and
    ''' keeping the first error text; the saved ID returns through wGStID.
    ''' </summary>
    Private Shared Function ZacuvajGStavAvt(ByVal wSifNal As String, _
                                            ByVal wBrNal As String, _
                                            ByVal wDatNal As Date, _
                                            ByVal TekGStavUI As GStavUI, _
                                            ByRef wGStID As Integer, _
                                            ByVal VoTrans As SqlClient.SqlTransaction, _
                                            ByRef PrvaGreskaTekst As String, _
                                            ByVal MoraNovaGStav As String, _
                                            ByVal OpcZaDivizii As String, _
                                            ByVal wZaGstAnDiv() As obrKniz.ZaGstAnDiv) As RezAzStavkaGlk
        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim AkoGreska As String = ""
        Dim uspesno As Boolean

        uspesno = BazaGStav.ZacuvajProveriGstav(TekGStavUI, wSifNal, wBrNal, wDatNal, wGStID, VoTrans, AkoGreska, _
                                                MoraNovaGStav, OpcZaDivizii, wZaGstAnDiv)

        If uspesno Then
            Rez = RezAzStavkaGlk.Zacuvano
        Else
            Rez = RezAzStavkaGlk.NeEZacuvanoGreska

            If PrvaGreskaTekst = "" Then
                PrvaGreskaTekst = AkoGreska
            End If

        End If
        Return Rez

    End Function


    ''' <summary>
    ''' Wraps BazaGStav.ZacuvajSamoGstav in the same way, for rows saved without automatic links.
    ''' </summary>
    Private Shared Function ZacuvajGStavBezVrski(ByVal wSifNal As String, _
                                                 ByVal wBrNal As String, _
                                                 ByVal wDatNal As Date, _
                                                 ByVal TekGStavUI As GStavUI, _
                                                 ByRef wGStID As Integer, _
                                                 ByVal VoTrans As SqlClient.SqlTransaction, _
                                                 ByRef PrvaGreskaTekst As String) As RezAzStavkaGlk
        Dim Rez As RezAzStavkaGlk = RezAzStavkaGlk.NeEZacuvano
        Dim AkoGreska As String = ""
        Dim uspesno As Boolean


        uspesno = BazaGStav.ZacuvajSamoGstav(TekGStavUI, wSifNal, wBrNal, wDatNal, wGStID, VoTrans, AkoGreska)

        If uspesno Then
            Rez = RezAzStavkaGlk.Zacuvano
        Else
            Rez = RezAzStavkaGlk.NeEZacuvanoGreska

            If PrvaGreskaTekst = "" Then
                PrvaGreskaTekst = AkoGreska
            End If

        End If
        Return Rez

    End Function
#End Region

#Region "Divizija"

    ''' <summary>
    ''' Replaces the division rows of a GStav and AnFin pair: the old rows are deleted and the new
    ''' ones parsed from wDivB. All of this happens only when TekParam.DivizSpec is "D" or "T"; with
    ''' any other value it returns Zacuvano and touches nothing.
    ''' </summary>
    Private Shared Function ZacuvajGstAnDiv(ByVal sqlTrans As SqlClient.SqlTransaction, _
                                            ByVal wGstID As Integer, _
                                            ByVal wAnID As Integer, _
                                            ByVal wDolzi As Decimal, _
                                            ByVal wPobaruva As Decimal, _
                                            ByVal wDivB As String) As RezAzStavkaGlk

        Dim Snimi As RezAzStavkaGlk = RezAzStavkaGlk.Zacuvano

        ' With the switch on, the old rows are deleted even when wDivB is empty, so an empty split
        ' text clears the division rows.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then

            Snimi = BrisiGstAnDiv(sqlTrans, _
                 wGstID, wAnID)

            If Snimi = RezAzStavkaGlk.Zacuvano Then

                ' ToString leaves a String unchanged.
                wDivB = wDivB.ToString

                ' Empty split text stops after the delete, with Zacuvano.
                If wDivB <> "" Then
                    Snimi = CistoZacuvajGstAnDiv(sqlTrans, _
                        wGstID, wAnID, _
                        wDolzi, wPobaruva, wDivB)
                End If

            End If

        End If

        Return Snimi
    End Function

    ''' <summary>
    ''' Parses the division split text and saves one row per piece. The text must start and end with
    ''' "b"; the inner part is split on "a", and each piece is "key:amount" or "key:amount/x;y=z".
    ''' For example "b12:100a15:50b" gives keys 12 and 15 with amounts 100 and 50.
    ''' </summary>
    Private Shared Function CistoZacuvajGstAnDiv(ByVal sqlTrans As SqlClient.SqlTransaction, _
                                            ByVal wGstID As Integer, _
                                            ByVal wAnID As Integer, _
                                            ByVal wDolzi As Decimal, _
                                            ByVal wPobaruva As Decimal, _
                                            ByVal wDivB As String) As RezAzStavkaGlk


        Dim Snimi As RezAzStavkaGlk = RezAzStavkaGlk.Zacuvano

        ' Text without the leading and trailing "b" is ignored and still counts as success, so a
        ' malformed string saves no rows and raises no error.
        If wDivB.StartsWith("b") AndAlso wDivB.EndsWith("b") Then

            ''mora da ima bukvi ja
            wDivB = wDivB.Substring(1, wDivB.Length - 2)
        Else
            Return Snimi
        End If
        Dim sekojaStavka As String()
        Dim sekojaStavkaDodeli As String

        ' Every "a" splits the text, so a key or value containing that letter breaks into several
        ' pieces.
        sekojaStavka = wDivB.Split("a"c)

        If sekojaStavka Is Nothing Then
            Return Snimi
        End If

        Dim indStavki As Integer
        Dim TekBrStavkiInt As Integer

        Dim SekojaStavkaBezDod As String
        Dim Id1, Id2, Id3, Id4 As Integer
        Dim SekojaStavkaDodelenoDec As Decimal
        Dim SekojaStavkaNatDolzi As Decimal
        Dim SekojaStavkaNatPob As Decimal

        Dim Greska As String
        Dim ZaDanIznos As String
        Dim ZaJalFaktId As String
        Dim DivPrevod As String


        TekBrStavkiInt = sekojaStavka.Length

        For indStavki = 0 To TekBrStavkiInt - 1
            sekojaStavkaDodeli = sekojaStavka(indStavki)
            ' The positions of ":", "/", ";" and "=" mark the field boundaries; IndexOf returns -1
            ' when a separator is missing.
            Id1 = sekojaStavkaDodeli.IndexOf(":"c)
            Id2 = sekojaStavkaDodeli.IndexOf("/"c)  '/ zaDanIznos
            Id3 = sekojaStavkaDodeli.IndexOf(";"c)  '; zaJalFaktId
            Id4 = sekojaStavkaDodeli.IndexOf("="c)
            ' A piece is used only when ":" appears after at least one character, so an empty
            ' piece or one starting with ":" is skipped.
            If Id1 > 0 Then
                SekojaStavkaBezDod = sekojaStavkaDodeli.Substring(0, Id1)
                If Id2 > 0 Then
                    ' For "12:100/5;7=9" the amount is "100", ZaDanIznos "5", ZaJalFaktId "7" and
                    ' DivPrevod "9", taken between the marks found above.
                    SekojaStavkaDodelenoDec = Konv.TxtVoDec(sekojaStavkaDodeli.Substring(Id1 + 1, Id2 - Id1 - 1))
                    ZaDanIznos = sekojaStavkaDodeli.Substring(Id2 + 1, Id3 - Id2 - 1)
                    ZaJalFaktId = sekojaStavkaDodeli.Substring(Id3 + 1, Id4 - Id3 - 1)
                    DivPrevod = sekojaStavkaDodeli.Substring(Id4 + 1)
                Else
                    ' Without "/" everything after ":" is the amount and the three extra fields
                    ' are blank.
                    SekojaStavkaDodelenoDec = Konv.TxtVoDec(sekojaStavkaDodeli.Substring(Id1 + 1))
                    ZaDanIznos = ""
                    ZaJalFaktId = ""
                    DivPrevod = ""

                End If

                ' The piece amount goes to whichever side of the row is non-zero: with wDolzi 500
                ' and wPobaruva 0, piece 100 is saved as debit 100 and credit 0; if both sides are
                ' non-zero it is saved on both.
                If wDolzi <> 0 Then
                    SekojaStavkaNatDolzi = SekojaStavkaDodelenoDec
                Else
                    SekojaStavkaNatDolzi = 0
                End If
                If wPobaruva <> 0 Then
                    SekojaStavkaNatPob = SekojaStavkaDodelenoDec
                Else
                    SekojaStavkaNatPob = 0
                End If
                ' Pieces whose amount is zero, or whose row has both sides at zero, are skipped
                ' without a save.
                If SekojaStavkaNatDolzi <> 0 OrElse SekojaStavkaNatPob <> 0 Then
                    If Not BazaTenokGstAnDiv.ZacuvajGstAnDiv(sqlTrans, _
                                                             wGstID, wAnID, SekojaStavkaBezDod, _
                                                             SekojaStavkaNatDolzi, SekojaStavkaNatPob, _
                                                             Greska, ZaDanIznos, ZaJalFaktId, DivPrevod) Then

                        ' A failed save returns NeEZacuvano at once; pieces already saved stay in
                        ' the caller's transaction until it rolls back.
                        Return RezAzStavkaGlk.NeEZacuvano

                    End If
                End If


            End If

        Next


        Return Snimi

    End Function

    ''' <summary>
    ''' Deletes the division rows for a GStav and AnFin pair, again only when TekParam.DivizSpec is
    ''' "D" or "T"; with AnFin ID 0 the call is keyed on the GStav ID together with 0.
    ''' </summary>
    Private Shared Function BrisiGstAnDiv(ByVal sqlTrans As SqlClient.SqlTransaction, _
                                          ByVal wGstID As Integer, _
                                          ByVal wAnID As Integer) As RezAzStavkaGlk


        Dim Snimi As RezAzStavkaGlk = RezAzStavkaGlk.Zacuvano

        Dim Greska As String

        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            If Not BazaTenokGstAnDiv.BrisiGstAnDiv(sqlTrans, wGstID, wAnID, Greska) Then

                MsgBox(Greska)
                ' NeEZacuvano is not Zacuvano, so the caller's chain stops and the transaction is
                ' rolled back; the message is shown here rather than collected as the first error
                ' text.
                Return RezAzStavkaGlk.NeEZacuvano

            End If

        End If

        Return Snimi

    End Function

#End Region

#Region " FinKluc "

    ''' <summary>
    ''' Replaces the FinKluc rows of a GStav row, only when TekParam.FinIzvSys is set: old rows are
    ''' deleted, then new ones are written from wFinKluc when it is not empty.
    ''' </summary>
    Private Shared Function ZacuvajGstFinKluc(ByVal sqlTrans As SqlClient.SqlTransaction, _
                              ByVal wGstID As Integer, _
                              ByVal wDolzi As Decimal, _
                              ByVal wPobaruva As Decimal, _
                              ByVal wFinKluc As String) As RezAzStavkaGlk

        Dim Snimi As RezAzStavkaGlk = RezAzStavkaGlk.Zacuvano

        If TekParam.FinIzvSys Then

            Snimi = BrisiGstFinKluc(sqlTrans, wGstID)

            If Snimi = RezAzStavkaGlk.Zacuvano Then

                ' The text is passed through ObjVoStr before the empty check, so a Nothing value
                ' is handled the same way as blank text before anything is written.
                wFinKluc = ObjVoStr(wFinKluc)

                If wFinKluc <> "" Then
                    Snimi = CistoZacuvajGstFinKluc(sqlTrans, _
                                                   wGstID, wFinKluc)
                End If

            End If

        End If
        Return Snimi
    End Function

    ''' <summary>
    ''' Turns the FinKluc text into an array of items with NorrelorGstFinKluc.NapolniVrednFinKluc
    ''' and saves the array for the GStav row inside the transaction.
    ''' </summary>
    Private Shared Function CistoZacuvajGstFinKluc(ByVal sqlTrans As SqlClient.SqlTransaction, _
                                                   ByVal wGstID As Integer, _
                                                   ByVal wFinKluc As String) As RezAzStavkaGlk

        Dim Greska As String

        Dim Snimi As RezAzStavkaGlk = RezAzStavkaGlk.Zacuvano
        Dim StaviFinKluc() As BazaTenokGstFinKluc.GstFinKlucSta
        ' The array starts empty, with zero elements, so the fill routine receives an array that
        ' is not Nothing.
        ReDim StaviFinKluc(-1)


        ' The array is passed to be filled from the text.
        NorrelorGstFinKluc.NapolniVrednFinKluc(wFinKluc, StaviFinKluc)

        If Not BazaTenokGstFinKluc.ZacuvajStaFinKlucStavki(wGstID, StaviFinKluc, sqlTrans, Greska) Then

            Return RezAzStavkaGlk.NeEZacuvano

        End If

        Return Snimi

    End Function

    ''' <summary>
    ''' Deletes all FinKluc rows of one GStav row when TekParam.FinIzvSys is set; any failure
    ''' returns NeEZacuvano without a message, so the caller's first error text stays empty for this
    ''' step.
    ''' </summary>
    Private Shared Function BrisiGstFinKluc(ByVal sqlTrans As SqlClient.SqlTransaction, _
                                          ByVal wGstID As Integer) As RezAzStavkaGlk


        Dim Snimi As RezAzStavkaGlk = RezAzStavkaGlk.Zacuvano
        Dim Greska As String

        If TekParam.FinIzvSys Then
            If Not BazaTenokGstFinKluc.BrisiFinKlucStavki(wGstID, sqlTrans, Greska) Then

                Return RezAzStavkaGlk.NeEZacuvano

            End If

        End If

        Return Snimi

    End Function

#End Region


End Class
