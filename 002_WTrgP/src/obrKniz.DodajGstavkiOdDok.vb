' Turns one source document into posting data. DodajGstavkiOdDok adds one GStavki row per call to
' an array the caller owns, and fills it from an AvtKontOE rule, the MatDokumenti document and the
' running Knizi state. It also adds the amount into the caller's wDolzi or wPobaruva total.
' SmestiVoFinDok fills a BazaFinDok record for the same document, and NajdiUsoglFinKto picks the
' rule account it can use as an override. Knizi travels ByRef, so its TekRbr counter keeps rising
' from call to call. ZafatiNalog, JaviNemozeNalog and OslobTekNalog reserve and release a
' Sifra_Nal/Broj_Nal pair through SrvGlk, and the Validated handlers keep the form's filter fields
' consistent.
Partial Public Class obrKniz
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

#End Region


    Public Structure GlavaDok 'Ne se koristi vo slednava
        Public DokrID As Integer
        Public Sifra_OE As Integer
        Public Sifra_Dok As Integer
        Public Broj_Dok As Integer
    End Structure

    ''' <summary>
    ''' Rule row read by DodajGstavkiOdDok and NajdiUsoglFinKto. Its flags are compared only against
    ''' one-letter strings such as "D", "K", "N" or "M", so an empty or other value falls through to
    ''' the default branches.
    ''' </summary>
    Public Structure AvtKontOE
        Public Sifra_OE As String
        Public Sifra_Dok As String
        Public Sifra_Prim As String 'dodedeno na 09.02.2002 za konsignacija
        Public Sifra_Nal As String
        Public Broj_Nal As String
        Public Datum_Nal As Date
        Public Kto_Anal As String
        Public DP As String
        Public Kumul As String
        Public FillRazl As String
        Public OrgEd_OdPrima As String
        Public Kto_OdDok As String
        Public POsn As Decimal
        ''' <summary>
        ''' NajdiUsoglFinKto selects rows whose value ends with "fin-iznos".
        ''' </summary>
        Public KojIznos As String
        Public PlusMinus As String
        Public DaliOrg As String
        Public DaliKupuv As String
        Public DaliDev As String
        Public Knizi_VoOE As String
        Public Po_Art_Kto As String
        Public DetalDiv As String 'dodedeno zatoa sto inaku vo Finansijata ne vidit ako ima otkaj da zema od avtomat.
        Public SoTrosok As String 'dodedeno zatoa sto inaku vo Finansijata ne vidit ako ima otkaj da zema od avtomat.
    End Structure

    ''' <summary>
    ''' Output row built by DodajGstavkiOdDok. Only one of the Dolzi/Pobaruva pairs is set per row;
    ''' the other keeps the zero default of a freshly grown array slot.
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
        Public Sifra_OE As String
        Public AnID As Integer
        Public Opis As String
        Public Opis2 As String
        Public RbrNalog As Integer
        Public DaliOrg As String
        Public DaliKup As String
        Public DaliDev As String
        ''' <summary>
        ''' Holds "N" only when the rule has DaliKupuv "K"/"D" or Kumul "D" and no description text
        ''' was passed; every other row gets "D".
        ''' </summary>
        Public MoraNova As String
        ''' <summary>
        ''' DodajGstavkiOdDok fills at most one of these two: DokrZbID when wDokrZbID is positive,
        ''' otherwise DokrID from the document.
        ''' </summary>
        Public DokrID As Integer
        Public DokrZbID As Integer
        Public Sifra_Div As String
        Public Sifra_TrosM As String
        Public Sifra_Dok As String
    End Structure

    ''' <summary>
    ''' Running state for one order. It is passed ByRef so that changes to TekRbr made in
    ''' DodajGstavkiOdDok survive between calls.
    ''' </summary>
    Private Structure Knizi
        Public iTipDok As Integer
        Public iSifNal As String
        Public iBrNal As Integer
        Public VoAnalKupDob As String
        Public Konto As String
        Public DatNal As Date
        Public BrojRek As Integer
        Public SifGrDok As String
        Public AvtKont As String 'Dodadeno na 07.05.2002 -  zatoa - DaliMora
        Public OrgEdinici As String 'Dodadeno na 07.05.2002 -  zatoa - DaliMora
        ''' <summary>
        ''' Incremented before each row is stored, so a Knizi starting at 0 numbers its rows from 1.
        ''' </summary>
        Public TekRbr As Integer
        Public Dev As String
        Public VlIzl As String 'dodedeno na 14.11.2000 zatoa sto po zatvaranje se brise oti ne e Tekovno
        Public ImaDanok As String 'dodedeno na 11.09.2003 zatoa sto ke se pravi dodaten izvozen finansiski dok.
        Public VoRed As Boolean 'dodedeno na 11.09.2003 zatoa sto ke se pravi dodaten izvozen finansiski dok.
        Public DaliZbiren As String 'dodedeno na 23.12.2003 zatoa sto se staveni Izvozi od realizacija za sostav stoka
        Public Kom_I_Prim As String 'dodedeno na 03.03.2004 zatoa za Salonot na javni komunalni uslugi
        Public Dali_DK As String ' dodedeno na 28.12.2004
        Public DaliMater As String ' dodedeno na 21.11.2005
        Public Sifra_Za As String 'dodedeno na  13.01.2006
    End Structure

    ''' <summary>
    ''' Appends one row and fills it from the rule, the document and the order state. The array is
    ''' grown and the total is updated before the Sifra_Div and Sifra_TrosM checks run. A False
    ''' return therefore still leaves the new row and the added amount in place.
    ''' </summary>
    Private Shared Function DodajGstavkiOdDok(ByRef GstavkiOdDok() As GStavki, _
                             ByRef MAvtKont As AvtKontOE, ByVal TekMatDok As MatDokumenti, _
                             ByRef TekNalog As Knizi, ByVal Izn As Decimal, _
                             ByVal IznDev As Decimal, ByVal KojaVal As String, _
                             ByVal OpisZaGstav As String, ByVal KniziNakonto As String, _
                             ByVal bAzurIParal As Boolean, ByRef wDolzi As Decimal, _
                             ByRef wPobaruva As Decimal, ByRef KtoZaIzr() As String, _
                             ByVal wDokrZbID As Integer, ByVal OpcZaDivizii As String) As Boolean

        Dim ii As Integer, TekSifNal As String, TekKto As String
        ' Index of the slot that this call fills.
        Dim ItemArrray As Integer

        '---- 
        ii = 0

        ' A Nothing array starts with a single element at index 0. Otherwise the array grows by
        ' one and ItemArrray points at the new last slot; for example, UBound 2 becomes 3 and the
        ' row goes to index 3.
        If GstavkiOdDok Is Nothing Then
            ItemArrray = 0
            ReDim GstavkiOdDok(ItemArrray)
            'za da moze binary search koja se koristi vo dalniot pres
        Else
            ItemArrray = UBound(GstavkiOdDok) + 1
            ReDim Preserve GstavkiOdDok(ItemArrray)
            'za da moze binary search koja se koristi vo dalniot proces
        End If

        ' An empty OpisZaGstav gives "N" only for DaliKupuv "K"/"D" or Kumul "D" rules; any
        ' description text, or any other rule, forces "D".
        If (MAvtKont.DaliKupuv = "K" Or MAvtKont.DaliKupuv = "D" Or MAvtKont.Kumul = "D") Then
            If (OpisZaGstav = "") Then
                GstavkiOdDok(ItemArrray).MoraNova = "N" 'treba da najde ili nova ili sumirana ako ne sumiranje ne vrakja
            Else
                GstavkiOdDok(ItemArrray).MoraNova = "D" 'treba da stavi nova
            End If
        Else
            GstavkiOdDok(ItemArrray).MoraNova = "D" 'treba da stavi nova
        End If

        GstavkiOdDok(ItemArrray).DaliKup = MAvtKont.DaliKupuv
        ' Sifra_OE starts empty. It is filled further down only when DaliOrg is "D" or DaliKupuv
        ' is "D"/"K".
        GstavkiOdDok(ItemArrray).Sifra_OE = ""
        GstavkiOdDok(ItemArrray).AnID = 0
        GstavkiOdDok(ItemArrray).Opis = ""
        GstavkiOdDok(ItemArrray).Opis2 = ""
        GstavkiOdDok(ItemArrray).KojaVal = ""
        ' A wDokrZbID above zero links the row to that id and clears DokrID. Zero or a negative
        ' value falls back to the document's own DokrID.
        If wDokrZbID > 0 Then
            'Ne briznik
            GstavkiOdDok(ItemArrray).DokrZbID = wDokrZbID
            GstavkiOdDok(ItemArrray).DokrID = 0
        Else
            GstavkiOdDok(ItemArrray).DokrZbID = 0
            GstavkiOdDok(ItemArrray).DokrID = TekMatDok.DokrID
        End If

        ' TekNalog is ByRef, so the counter carries over to the next call. A Knizi with TekRbr 4
        ' gives this row RbrNalog 5 and leaves TekRbr at 5.
        TekNalog.TekRbr = TekNalog.TekRbr + 1
        GstavkiOdDok(ItemArrray).RbrNalog = TekNalog.TekRbr

        TekSifNal = MAvtKont.Sifra_Nal.Trim

        ' The rule's own Sifra_Nal, Broj_Nal and Datum_Nal are used only when its trimmed
        ' Sifra_Nal is non-empty and differs from the trimmed iSifNal. A blank or equal code keeps
        ' the row on TekNalog, with iBrNal turned into text.
        If TekSifNal <> TekNalog.iSifNal.Trim And TekSifNal <> "" Then
            GstavkiOdDok(ItemArrray).Sifra_Nal = TekSifNal
            GstavkiOdDok(ItemArrray).Broj_nal = MAvtKont.Broj_Nal
            GstavkiOdDok(ItemArrray).Datum_Nal = MAvtKont.Datum_Nal
        Else
            GstavkiOdDok(ItemArrray).Sifra_Nal = TekNalog.iSifNal
            GstavkiOdDok(ItemArrray).Broj_nal = TekNalog.iBrNal.ToString
            GstavkiOdDok(ItemArrray).Datum_Nal = TekNalog.DatNal
        End If

        GstavkiOdDok(ItemArrray).Datum_dok = TekMatDok.dDatDok

        'Ako namesto org.ed od dokumentat se bara nekoja druga org.ed. Vo konkretniov
        'slucaj Obedinuvach Ja Sifra_OE so Sifra_Podred....
        'Vo vremestvo da se plushka kontot na kupuvac.....

        If MAvtKont.DaliOrg = "D" Or MAvtKont.DaliKupuv = "D" Or MAvtKont.DaliKupuv = "K" Then
            ' Order of precedence: a non-empty Knizi_VoOE comes first. Next, for documents with
            ' sSifZa "3" or sImaDodatna "Z", OrgEd_OdPrima "D" takes sOEPrim. OrgEd_OdPrima "M"
            ' takes Sifra_OE_Mas when it is set. Everything else takes sOEDok.
            If MAvtKont.Knizi_VoOE <> "" Then
                GstavkiOdDok(ItemArrray).Sifra_OE = MAvtKont.Knizi_VoOE
            ElseIf TekMatDok.sSifZa = "3" Or TekMatDok.sImaDodatna = "Z" Then
                If MAvtKont.OrgEd_OdPrima = "D" Then
                    GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.sOEPrim
                ElseIf MAvtKont.OrgEd_OdPrima = "M" Then 'dodedeno 23.04.2005
                    ' A blank Sifra_Out_Mas makes "M" fall back to sOEDok instead of leaving
                    ' Sifra_OE empty.
                    If TekMatDok.Sifra_OE_Mas = "" Then
                        GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.sOEDok
                    Else
                        GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.Sifra_OE_Mas
                    End If
                Else
                    GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.sOEDok
                End If
            ElseIf MAvtKont.OrgEd_OdPrima = "M" Then 'dodedeno 23.04.2005
                If TekMatDok.Sifra_OE_Mas = "" Then
                    GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.sOEDok
                Else
                    GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.Sifra_OE_Mas
                End If
            Else
                GstavkiOdDok(ItemArrray).Sifra_OE = TekMatDok.sOEDok
            End If
        End If

        TekKto = MAvtKont.Kto_Anal
        ' A non-empty KniziNakonto replaces the rule's Kto_Anal for this row. The replacement is
        ' also what gets added to KtoZaIzr below.
        If KniziNakonto <> "" Then
            TekKto = KniziNakonto
        End If

        GstavkiOdDok(ItemArrray).Kto = TekKto

        'Dodadeno 29.08.2001 - Koga treba da se prasat red po red izvadocite od IOS
        If MAvtKont.FillRazl = "D" AndAlso MAvtKont.DaliKupuv <> "D" AndAlso MAvtKont.DaliKupuv <> "K" Then 'Dodedeno na 23.11.2004 zatoa sto inaku ne puni rezerviranosta so obaveski po kupuvaci
            ' Runs only for FillRazl "D" rules whose DaliKupuv is neither "D" nor "K". Each call
            ' appends one entry, so an account can appear more than once. KtoZaIzr must already be
            ' allocated, because UBound throws on Nothing.
            Dim uGornaGraniKtoZaIzr As Integer
            uGornaGraniKtoZaIzr = UBound(KtoZaIzr) + 1
            ReDim Preserve KtoZaIzr(uGornaGraniKtoZaIzr)
            KtoZaIzr(uGornaGraniKtoZaIzr) = TekKto
        End If


        ' An empty KojaVal leaves the row's KojaVal as the empty string set earlier.
        If KojaVal <> "" Then GstavkiOdDok(ItemArrray).KojaVal = KojaVal

        ' Only DaliKupuv "N" rules that are not cumulative get the sOEDok/iTipDok/sBrDok prefix.
        ' Every non-cumulative rule then has OpisZaGstav appended, while Kumul "D" rows keep Opis
        ' empty.
        If MAvtKont.DaliKupuv = "N" And MAvtKont.Kumul <> "D" Then
            GstavkiOdDok(ItemArrray).Opis = UnvFormat.OeDokBroj(TekMatDok.sOEDok, _
                                                                TekNalog.iTipDok.ToString, _
                                                                TekMatDok.sBrDok)
        End If

        If MAvtKont.Kumul <> "D" Then GstavkiOdDok(ItemArrray).Opis = GstavkiOdDok(ItemArrray).Opis + OpisZaGstav

        ' DP "D" puts both amounts on the Dolzi side and adds Izn into wDolzi; any other value
        ' uses the Pobaruva side. Only Izn enters the totals: Izn 100 with IznDev 1.6 adds 100.
        If MAvtKont.DP = "D" Then 'dolzi
            GstavkiOdDok(ItemArrray).Dolzi = Izn
            GstavkiOdDok(ItemArrray).Dev_Dolzi = IznDev
            wDolzi = wDolzi + Izn
        Else                            'pobaruva
            GstavkiOdDok(ItemArrray).Pobaruva = Izn
            GstavkiOdDok(ItemArrray).Dev_Pobaruva = IznDev
            wPobaruva = wPobaruva + Izn
        End If

        ' Sifra_Div is copied for OpcZaDivizii "G" or "O", for "D" with DetalDiv "D", or for "T"
        ' with DetalDiv or SoTrosok "D". AndAlso binds tighter than OrElse, so the Zemjod test
        ' applies only to the "T" case.
        If OpcZaDivizii = "G" Or OpcZaDivizii = "O" OrElse _
            (OpcZaDivizii = "D" AndAlso MAvtKont.DetalDiv = "D" OrElse _
             OpcZaDivizii = "T" AndAlso (MAvtKont.DetalDiv = "D" OrElse MAvtKont.SoTrosok = "D") AndAlso _
             TekParam.Zemjod <> "D") Then
            GstavkiOdDok(ItemArrray).Sifra_Div = TekMatDok.Sifra_Div
            'TOVA E ZAMISLENO ZA GRESKAT KOJ E NAPRAVEN SO FINANSISKA RZLIVAFINASISKI NALOG ZA FAKTUROT PRED SOFTVER ZA DIVIZII
            'da ovozmozi ovozmozi da bide povtorlivo raskniizuvanje samo na matica bez smena na brojot na finansiskiot nalog
            If (OpcZaDivizii = "G" OrElse TekMatDok.BrRazlDiv = 1) AndAlso _
                TekMatDok.Sifra_Div = "" Then
                Msg.Por("nedefdivizija", UnvFormat.OeDokBroj(TekMatDok.sOEDok, _
                                TekNalog.iTipDok.ToString, TekMatDok.sBrDok))
                Return False
            End If
        Else
            GstavkiOdDok(ItemArrray).Sifra_Div = ""
        End If

        ' Sifra_TrosM is required only for OpcZaDivizii "T" with SoTrosok "D" when Zemjod is not
        ' "D". A blank value is copied first and then rejected with a message.
        If OpcZaDivizii = "T" AndAlso MAvtKont.SoTrosok = "D" AndAlso TekParam.Zemjod <> "D" Then
            GstavkiOdDok(ItemArrray).Sifra_TrosM = TekMatDok.Sifra_TrosM
            If TekMatDok.Sifra_TrosM = "" Then
                Msg.Por("nedefmestotros", UnvFormat.OeDokBroj(TekMatDok.sOEDok, _
                                TekNalog.iTipDok.ToString, TekMatDok.sBrDok))
                Return False
            End If
        Else
            GstavkiOdDok(ItemArrray).Sifra_TrosM = ""
        End If

        '------
        GstavkiOdDok(ItemArrray).Sifra_Dok = TekNalog.iTipDok.ToString

        ' Sifra_Dok, written just above from iTipDok, is set only on this successful path.
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the trimmed OE equals one of the whitespace-separated codes in OrgEdinici.
    ''' A Nothing or blank list gives False.
    ''' </summary>
    Private Shared Function ImaAvtKont(ByVal OrgEdinici As String, ByVal OE As String) As Boolean
        Dim i As Integer
        ' Split replaces this 101-slot allocation with an array of its own size.
        Dim drEdLista(100) As String

        ImaAvtKont = False

        If OrgEdinici Is Nothing Then Return False
        If OrgEdinici.Trim <> "" Then
            drEdLista = OrgEdinici.Trim.Split
            For i = 0 To UBound(drEdLista)
                If OE.Trim = drEdLista(i).Trim Then
                    Return True
                End If
            Next
        End If

    End Function


    ''' <summary>
    ''' Resets MojFinDok with Odnovo and fills it for one document. It returns False early when,
    ''' after the key fields are set, SostObj reports DefiniranOdBaza.
    ''' </summary>
    Private Shared Function SmestiVoFinDok(ByRef MojFinDok As BazaFinDok, ByRef MatDok As MatDokumenti, _
                          ByRef Nalog As Knizi, ByVal AzFinDokOEOdPat As String, _
                          ByVal wUsoglFinKto As String) As Boolean

        Dim WSifTipDok As String

        ' WSifTipDok also feeds the Opis prefix below, so the "ICN" override changes both
        ' Sifra_Dok and that prefix.
        WSifTipDok = Convert.ToString(Nalog.iTipDok)
        Dim wSifKup As String = MatDok.sSifKup

        Dim wKto1 As String
        ' For Sif_GrDok "ICN" the type becomes "831" and the Sifra_Kup comes from the @Sifra_kup
        ' output of sp_DajKtoOdArtZaDok. The account comes from BazaTipDok.PrvoKonto("831"). wKto1
        ' is assigned only here and read only under the same condition below.
        If MatDok.Sif_GrDok = "ICN" Then
            WSifTipDok = "831"
            Dim cmdOtvoreno As SqlClient.SqlCommand
            cmdOtvoreno = New SqlClient.SqlCommand
            With cmdOtvoreno
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKtoOdArtZaDok"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", MatDok.DokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", SqlDbType.Char, 6))
                .Parameters("@Sifra_kup").Direction = ParameterDirection.Output
                .Parameters("@Sifra_kup").Value = ""
                .ExecuteNonQuery()
                wSifKup = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value)
            End With
            Dim Tdf As BazaTipDok
            Tdf = New BazaTipDok
            wKto1 = BazaTipDok.PrvoKonto("831")
        End If

        With MojFinDok
            .Odnovo()
            ' AzFinDokOEOdPat "D" together with a non-empty SifPat takes Sifra_OE from SifPat. The
            ' same condition below switches Opis to the prefixed form.
            If AzFinDokOEOdPat = "D" AndAlso MatDok.SifPat <> "" Then
                .Sifra_OE = MatDok.SifPat
            Else
                .Sifra_OE = MatDok.sOEDok
            End If
            .Sifra_Dok = WSifTipDok
            .Broj_dok = MatDok.sBrDok
            ' On this early False, MojFinDok holds only what Odnovo left plus the three key fields
            ' just assigned.
            If .SostObj = SostDataObj.DefiniranOdBaza Then Return False 'Oti EOE treba da bide unikat , a finalniot indeks za dok e unikat nema objasnuvanje
            .Sifra_Nal = Nalog.iSifNal
            .Broj_Nal_BezProv = Nalog.iBrNal
            .Brojdok = MatDok.sIdenBr
            .Datum_Dok = MatDok.dDatDok
            .Danok1 = MatDok.dDanok1
            .Danok2 = MatDok.dDanok2
            .Datum_Nal = Nalog.DatNal

            Dim lToc200 As Decimal
            ' Math.Round on a Decimal rounds half to even, so 2.345 becomes 2.34. A non-zero
            ' dKasaPoDDV lowers the amount by that percentage and rounds to whole units: 1234.56
            ' with 10 gives 1111.104, which becomes 1111.
            lToc200 = Math.Round(MatDok.dToc200, 2)
            If MatDok.dKasaPoDDV <> 0 Then
                lToc200 = Math.Round(MatDok.dToc200 * (1 - (MatDok.dKasaPoDDV / 100)), 0)
            End If

            ' Dev "D" fills only Kurs, KojaVal, Iznos and Odnadvor and leaves Dolzi/Pobaruva as
            ' Odnovo set them. Otherwise sSifZa "1", or sSifZa "3" with Kom_I_Prim "D" and sVlIzl
            ' "I", puts lToc200 on Dolzi; every other document puts it on Pobaruva.
            If Nalog.Dev = "D" Then
                .Kurs = MatDok.Kurs
                .KojaVal = MatDok.KojaVal
                .Iznos = MatDok.DevIznos
                .Odnadvor = "I"
            ElseIf MatDok.sSifZa = "1" OrElse _
                    (MatDok.sSifZa = "3" AndAlso Nalog.Kom_I_Prim = "D" AndAlso MatDok.sVlIzl = "I") Then
                .Dolzi = lToc200
                .Pobaruva = 0
                ' Only the sSifZa "3" branch of that condition also sets SifraZa to "1".
                If MatDok.sSifZa = "3" AndAlso Nalog.Kom_I_Prim = "D" AndAlso MatDok.sVlIzl = "I" Then
                    '13.01.2006 Dodedeno
                    .SifraZa = "1"
                End If
            Else
                .Dolzi = 0
                .Pobaruva = lToc200
            End If

            ' Account precedence: wKto1 for "ICN" documents, then a non-empty wUsoglFinKto, then
            ' Nalog.Konto when the document has no sKonto, and otherwise sKonto.
            If MatDok.Sif_GrDok = "ICN" Then
                .Kto = wKto1
            ElseIf wUsoglFinKto <> "" Then
                .Kto = wUsoglFinKto
            ElseIf MatDok.sKonto = "" Then
                .Kto = Nalog.Konto
            Else
                .Kto = MatDok.sKonto
            End If
            .Sifra_pat = MatDok.SifPat
            .Rok = MatDok.iRok

            If AzFinDokOEOdPat = "D" AndAlso MatDok.SifPat <> "" Then
                .Opis = UnvFormat.OeDokBroj(MatDok.sOEDok, WSifTipDok, MatDok.sBrDok) + " " + MatDok.sOpis
                ' Only the prefixed form is cut to 40 characters; a plain sOpis passes through at
                ' any length.
                If .Opis.Length > 40 Then
                    .Opis = .Opis.Substring(0, 40)
                End If
            Else
                .Opis = MatDok.sOpis
            End If

            .PlatDolzi = 0
            .PlatPobar = 0
            ' Holds MatDok.sSifKup unless the "ICN" branch replaced it with the stored procedure's
            ' output.
            .Sifra_Kup = wSifKup
            .Sifra_Nivo = MatDok.sSifra_Nivo
            .Sifra_Div = MatDok.Sifra_Div
            'ova nera bi trebalo da se provereva
            .bOKTipDok = True

        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_StaviDogVoMagCena for one DokrID on the shared cn connection and joins sqlTrans when
    ''' one is given. Any exception is shown in a message box and returned as False rather than
    ''' propagated.
    ''' </summary>
    Private Shared Function StaviMagCenaOdKatArt(ByVal wDokrID As Integer, ByVal sqlTrans As SqlClient.SqlTransaction, ByVal DanMagCena As String) As Boolean

        Dim sqlCmd As SqlClient.SqlCommand

        sqlCmd = New SqlClient.SqlCommand
        Try
            With sqlCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_StaviDogVoMagCena"
                .Connection = cn
                .CommandTimeout = 500
                If sqlTrans IsNot Nothing Then
                    .Transaction = sqlTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@DanMagCena", DanMagCena))
                .ExecuteNonQuery()
            End With
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' A number below 1 is rejected with the "MoraBrNal" message only when the moraazsobrnal
    ''' parameter is "D"; otherwise every value passes.
    ''' </summary>
    Private Shared Function Proverki(ByVal TekBrNal As String) As Boolean
        Dim brNal As Integer

        brNal = Konv.TxtVoInt(TekBrNal)
        If brNal < 1 Then
            If TekParam.ZemiStr("moraazsobrnal") = "D" Then
                Msg.Por("MoraBrNal")
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Text in txtOrgEd clears txtGrOrgEd, and txtGrOrgEd_Validated does the reverse, so the field
    ''' validated last keeps its value. The message area is reset on every validation.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGrOrgEd.Text = ""
        End If
        TekstPoraki.Text = "" 'dodadeno
        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' A blank code makes txtBrNal read-only. Otherwise the type is loaded, Sifra_Za "3" turns on
    ''' chIParalDok, and the code's Sifra_Nal/Broj_Nal is appended to lblImeDok when a number
    ''' exists.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifDok.Validated
        Dim IParal As Boolean = False
        If txtSifDok.Text.Trim = "" Then
            txtBrNal.ReadOnly = True
        Else
            txtBrNal.ReadOnly = False
            Dim GreskaPult As Greski
            Dim TekTipDok As New BazaTipDok
            TekTipDok.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, GreskaPult)
            If TekTipDok.Sifra_Za = "3" Then IParal = True
            Dim drOznBrNal As SqlClient.SqlDataReader
            Dim cmdOznBrNal As New SqlClient.SqlCommand
            With cmdOznBrNal
                .Connection = cn
                .CommandType = CommandType.Text
                ' The LEFT OUTER JOIN still returns the TipDok row when no BrNal row matches its
                ' Sifra_Nal.
                .CommandText = "SELECT T.Sifra_Nal, B.Broj_Nal " & _
                               "FROM TipDok T LEFT OUTER JOIN BrNal B ON T.Sifra_Nal = B.Sifra_Nal " & _
                               "WHERE T.Sifra_Dok=@Sifra_Dok"
                .Parameters.AddWithValue("@Sifra_Dok", txtSifDok.Text)
                drOznBrNal = .ExecuteReader()
            End With
            Dim wBrNal As String
            If drOznBrNal.Read Then
                wBrNal = Konv.ObjVoStr(drOznBrNal("Broj_Nal"))
                If wBrNal <> "" Then
                    ' Appends to the current label text rather than replacing it.
                    lblImeDok.Text += "  nal." + Convert.ToString(drOznBrNal("Sifra_Nal")) + _
                        "/" + wBrNal
                End If
            End If
            drOznBrNal.Close()
        End If

        ' For a blank code or any Sifra_Za other than "3" the checkbox is hidden and unchecked, so
        ' it never stays checked while hidden.
        If IParal Then
            chIParalDok.Visible = True
            chIParalDok.Checked = True
        Else
            chIParalDok.Visible = False
            chIParalDok.Checked = False
        End If

        ' With AvtAltKniz "D", lstAltKniz is refilled for the entered code even when that code is
        ' blank.
        If TekParam.AvtAltKniz = "D" Then
            BazaTenokAvtAltKniz.NapolniLista(txtSifDok.Text, lstAltKniz)
            lstAltKniz.Refresh()
        End If


    End Sub

    Private Sub txtBrDokOd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrDokOd.Validated
        txtBrDokOd.Text = txtBrDokOd.Text.Trim

    End Sub

    Private Sub txtBrDokDo_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrDokDo.Validated
        txtBrDokDo.Text = txtBrDokDo.Text.Trim

    End Sub

    ''' <summary>
    ''' A Nothing list accepts every code. Otherwise the code must equal an element exactly, case
    ''' and spaces included, so an empty array rejects everything.
    ''' </summary>
    Private Shared Function SpecKonsVlezDok(ByVal wSifDok As String, _
                                            ByVal wacKonsVlezDok() As String) As Boolean

        If wacKonsVlezDok Is Nothing Then
            Return True
        Else
            If Array.IndexOf(wacKonsVlezDok, wSifDok) > -1 Then Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' DoEvents lets pending UI messages run before the SrvGlk check. Greska and Zafaten return
    ''' False after the reason is appended to txtZaPor; any other status counts as success.
    ''' </summary>
    Public Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, _
                             ByVal Sifra_Nal As String, _
                             ByVal Broj_Nal As String) As Boolean
        Dim Ok As SrvGlk.ZafatenNalog

        Application.DoEvents()

        Ok = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        If Ok = SrvGlk.ZafatenNalog.Greska OrElse Ok = SrvGlk.ZafatenNalog.Zafaten Then
            JaviNemozeNalog(txtZaPor, Ok, Sifra_Nal, Broj_Nal)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Appends to whatever txtZaPor already shows. Statuses other than Zafaten and Greska add
    ''' nothing.
    ''' </summary>
    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, _
                                  ByVal wStatus As SrvGlk.ZafatenNalog, _
                                  ByVal Sifra_Nal As String, _
                                  ByVal Broj_Nal As String)

        'poradi sto ne mozev od ovoj metod da pristapam do stnikot bez da ja napravam vo Shared,
        'ja napravivme funkcijava

        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            txtZaPor.Text += "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica"
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            txtZaPor.Text += "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal

        End If


    End Sub

    ''' <summary>
    ''' Shared wrapper that releases the Sifra_Nal/Broj_Nal pair through SrvGlk.Oslobodi_Nalog.
    ''' </summary>
    Public Shared Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)

    End Sub

    ''' <summary>
    ''' Mirror of txtOrgEd_Validated: text here clears txtOrgEd.
    ''' </summary>
    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGrOrgEd.Validated
        If txtGrOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A row with Sifra_OE "1" and Sifra_Dok "6" shows a message box and has Sifra_OE changed to
    ''' "101". Because the row is passed ByRef, the change lands in the caller's array; every other
    ''' row stays unchanged.
    ''' </summary>
    Private Shared Sub ALTEVAN_Org_I_Drugo(ByRef wGstavkiOdDok As GStavki)

        Dim wSifDok As String

        Dim wOrgEd As String = wGstavkiOdDok.Sifra_OE
        wSifDok = wGstavkiOdDok.Sifra_Dok

        If wOrgEd = "1" AndAlso wSifDok = "6" Then
            MsgBox("Twist again")
            wGstavkiOdDok.Sifra_OE = "101"
        End If

    End Sub

    ''' <summary>
    ''' Copies into the ByRef outputs only the entries whose trimmed KtoOdArt equals the trimmed
    ''' argument, keeping their order. Each output is first sized like its input and then shrunk to
    ''' the matched count. Inputs with accounts A, B, A filtered on A give two entries.
    ''' </summary>
    Private Shared Sub DajArraySamoZa1Konto(ByVal VredPOsnDivPoArtKto() As VredOdDok, _
                                            ByVal VredDivPoArtKto() As VredOdDok, _
                                            ByRef wVredPOsnDivPoArtKto() As VredOdDok, _
                                            ByRef wVredDivPoArtKto() As VredOdDok, _
                                            ByVal KtoOdArt As String)

        ReDim wVredPOsnDivPoArtKto(UBound(VredPOsnDivPoArtKto))
        ReDim wVredDivPoArtKto(UBound(VredDivPoArtKto))

        Dim i, ii As Integer

        ii = -1

        For i = 0 To UBound(VredPOsnDivPoArtKto)
            If VredPOsnDivPoArtKto(i).KtoOdArt.Trim = KtoOdArt.Trim Then
                ii = ii + 1
                wVredPOsnDivPoArtKto(ii) = VredPOsnDivPoArtKto(i)
            End If
        Next
        ' With no match, ii stays -1 and ReDim Preserve to -1 leaves a zero-length array rather
        ' than Nothing.
        ReDim Preserve wVredPOsnDivPoArtKto(ii)

        ii = -1

        For i = 0 To UBound(VredDivPoArtKto)
            If VredDivPoArtKto(i).KtoOdArt.Trim = KtoOdArt.Trim Then
                ii = ii + 1
                wVredDivPoArtKto(ii) = VredDivPoArtKto(i)
            End If
        Next
        ReDim Preserve wVredDivPoArtKto(ii)


    End Sub

    ''' <summary>
    ''' Returns Kto_Anal of the first rule whose Sifra_Dok equals iTipDok as text, whose Sifra_OE
    ''' equals sOEDok and whose KojIznos ends with "fin-iznos". With no match the result is the
    ''' empty string, which SmestiVoFinDok's wUsoglFinKto test passes over.
    ''' </summary>
    Private Shared Function NajdiUsoglFinKto(ByVal TekNalog As Knizi, ByVal MAvtKont() As AvtKontOE, ByVal TekMatDok As MatDokumenti) As String

        Dim i As Integer

        NajdiUsoglFinKto = ""

        For i = 0 To UBound(MAvtKont)
            If MAvtKont(i).Sifra_Dok = TekNalog.iTipDok.ToString AndAlso _
               MAvtKont(i).Sifra_OE = TekMatDok.sOEDok AndAlso _
               MAvtKont(i).KojIznos.EndsWith("fin-iznos") Then
                NajdiUsoglFinKto = MAvtKont(i).Kto_Anal
                Exit For
            End If
        Next


    End Function

    ''' <summary>
    ''' Trims the code and returns True when it equals one of the comma-separated entries of
    ''' TekParam.KtoOdGrpKnizGrDok. A blank code always gives False.
    ''' </summary>
    Private Shared Function GrpKnizGrDok(ByVal wSifGrDok As String) As Boolean
        wSifGrDok = wSifGrDok.Trim
        If wSifGrDok = "" Then Return False

        Dim drKtoOdGrpKnizGrDok() As String
        Dim bb As String = TekParam.KtoOdGrpKnizGrDok.Trim
        ' The pieces are not trimmed: the list "A, B" matches "A" but not "B", because the second
        ' piece is " B".
        drKtoOdGrpKnizGrDok = bb.Split(","c)


        If Array.IndexOf(drKtoOdGrpKnizGrDok, wSifGrDok) > -1 Then Return True

        Return False


    End Function


End Class
