''' <summary>
''' Holds the exchange-rate list for one date: one KursnaLista row per currency with buying,
''' selling, market and middle rates. The record has no header columns of its own. Rows are loaded
''' in PodigniDodatno and written by DodatnoNov, DodatnoIzm and DodatnoBrisi.
''' </summary>
Public Class BazaKrsVaznost : Inherits BazaOpstObj

    '**************************************************************************************************
    '*
    '*           Klasata zatvara vo sebe iminja na kolonite(index-i) vo bazata korisnicki
    '*           Adapteri,TableMappings, iminja na funkciite i query so
    '*           ? za ParameterMappings i podatocno skup
    '*
    '**************************************************************************************************

#Region " Windows Form Designer generated code "


#End Region

#Region " Dodatni Nastani... Events "


    '**************************************************************************************************
    '*
    '*           Dodatni Nastani vrzani za ovaa klasa
    '*
    '**************************************************************************************************
    Public Event DodeliOdObj()

#End Region

#Region " Dodatni Datasoodvetnici... Parameters "

    '**************************************************************************************************
    '*
    '*           Dodatni Povekekratno pristapni polinja(podatoci/svojstva) vrzani za ovaa klasa
    '*
    '**************************************************************************************************

    '**Mesto-Pratelka=Labava Veza kolekcija vo pato pracanokot
    Private bDatum As Date
    ''' <summary>
    ''' Empty after a load that returns no rows. Nothing after DrugoReset or after Nothing is
    ''' assigned to StavkiKursnaL. DodatnoNov writes no rows in either case.
    ''' </summary>
    Private bStavkiKurs() As KursnaLista
    Private pDatum As Date

#End Region

#Region " Korisnicki povikuvaci zasnovani na ovaa klasa... Functions "

    '**************************************************************************************************
    '*
    '*           Ne pocnuvaat SIGURNO so "Ov..." za da ne se pobrkaat so od ovaa klasa
    '*
    '**************************************************************************************************

#Region " Dodatni Povikuvaci vrzani za ovaa klasa... Functions "

    '*-----------------------------------------------------------------------------------------------*
    '*
    '*           Proverete dali se od ovaa klasa
    '*           PREMu podponuvanja od 11.09.2008
    '*           bi bilo poubavo tuka i da ne postoi
    '*
    '*-----------------------------------------------------------------------------------------------*
    Public Overrides Function InternoIme() As String

        Return "KrsVaznost"

    End Function

    '*-----------------------------------------------------------------------------------------------*
    '*           Povikete samo dodatoci-,bazirani(ke gi overaiduvam se zavisno poso nemozno=
    '*           ? da se stavi kod vo mestata ni baca greski(golemi)
    '*
    '*-----------------------------------------------------------------------------------------------*
    Public Overloads Sub ForsCepnat()

        ' Lets callers make the same ObrabCepnat(True) call that the StavkiKursnaL setter makes
        ' for each changed row.
        ObrabCepnat(True)

    End Sub

#End Region

#End Region

#Region " Tehnicki Podobjekti... Private SubObjects "

#Region " Dopolnitelni Tehnicki Metodi... Private SubFunctions "

#Region "    Bazirano 'VoInterno' "

    Protected Overrides Sub KlucReset()

        ' Only the date is reset here; the rows stay until DrugoReset clears them.
        bDatum = DateTime.Today


    End Sub

    '**************************************************************************************************
    '*
    '*           Novite objekti se nesigurni sredeni
    '*           Do kraj vo sopstven kod, dokolku ne odi prazno
    '*
    '**************************************************************************************************
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Ova ostanuva prazno za kluc-ovite bazirani vo zapisi tietovi
        '*
        '*-----------------------------------------------------------------------------------------------*

    End Sub

    Public Overrides Sub DrugoReset()

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*            Vo bControl vo WBazaOpstObj sekogas proveruvam dali e bControl za da ne pravam
        '*            RaiseEvent vrzano so Ova i ova Adminstrativno,dokolku ne e tukuju
        '*
        '*-----------------------------------------------------------------------------------------------*

        bStavkiKurs = Nothing
        '*-----------------------------------------------------------------------------------------------*
        '*
        '*            Raise i Klasata sama
        '*
        '*-----------------------------------------------------------------------------------------------*
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()

        '*-----------------------------------------------------------------------------------------------*
        '*           Ne smee da ima bControl zatoa sto se menuva za vreme na brkanje
        '*
        '*-----------------------------------------------------------------------------------------------*

        RaiseEvent DodeliOdObj()

    End Sub

#End Region

#Region "    Bazirano 'VoNovo' i 'VoIzmena' "

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' The header write carries no parameters; every rate row is written separately in
            ' DodatnoNov.
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With

    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' Same header procedure as ParamNov; rows are replaced in DodatnoIzm.
            .CommandText = "sp_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With

    End Sub

    '**************************************************************************************************
    '*
    '*            Vo bControl vo WBazaOpstObj sekogas proveruvam dali e bControl za da ne
    '*            pravam RaiseEvent vrzano so Ova i ova Adminstrativno,dokolku ne e tukuju
    '*
    '**************************************************************************************************
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' Left empty: the list has no header fields to send.
            .Parameters.Clear()

        End With

    End Sub

#End Region

#Region "    Bazirano 'VoBrisenje' "

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_BrisiKrsVaznost"
            .Parameters.Clear()
            ' Deletes by @Datum. Datum returns bDatum, so this is the same date the rows were
            ' saved under.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))
        End With

    End Sub

#End Region

#Region "    Bazirano 'VoRed' i 'VoPravoVreme' "

    '**************************************************************************************************
    '*
    '*           Metodi nagolemi od 11.09.2008 zatoa sto se bazirano na
    '*           Vnatre,VoRed i voPravoVreme
    '*
    '**************************************************************************************************
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        ' Same check as in the other record classes: only an undefined state or a non-empty JavDef
        ' fails.
        Dim NevnZBG As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim PolseZBG As String = modPrv.resTek.GetStrRob("pole")
        Dim JavDef As String = ""

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Server-ot mozebi ima i nesto posebno
        '*
        '*-----------------------------------------------------------------------------------------------*

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Tuka se pravat proverki if..else za sekoe pole posebno,
        '*           i vo NasaGreska.poraka se stava poraka
        '*
        '*-----------------------------------------------------------------------------------------------*

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Nikogas ne treba da se sluci
        '*
        '*-----------------------------------------------------------------------------------------------*
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Dali ima greski pri izgradba na objektot
        '*
        '*-----------------------------------------------------------------------------------------------*
        If JavDef <> "" Then
            NasaGreska.Poraka = NevnZBG & PolseZBG & JavDef
            Return False
        End If

        Return True

    End Function

#End Region

#Region "    Bazirano 'VoZnaci' "

    '**************************************************************************************************
    '*
    '*           Konvertor od objekti iz baza vo strukturirani podatoci
    '*
    '**************************************************************************************************
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        ' Reads nothing. The date comes from the key set before the load, and the rows come from
        ' PodigniDodatno.
        Dim regb As Integer = -1
        Try
            If DaliSifra Then

                '*-----------------------------------------------------------------------------------------------*
                '*
                '*           Bidejki ova e objekt od memorija i klic:vrednos direktno se zema od tupanica
                '*           i nema stavka za Datum,ne se zema,TVRDO se vnessuva
                '*
                '*-----------------------------------------------------------------------------------------------*

            End If

        Catch err As Exception
            MsgBox(err.Message + err.Source + err.GetBaseException.ToString)
        End Try

    End Sub

#End Region

#Region "    Bazirano 'VoPodigni' i 'VoPodigni SebePodigni Kluc' "

    '**************************************************************************************************
    '*
    '*           Primer za FillAll
    '*
    '**************************************************************************************************
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)

        ' Fills bStavkiKurs with one element per row returned by sp_PodigniKrsVaznost for Datum,
        ' using the connection passed in.
        Dim cmdfa As New SqlClient.SqlCommand
        Dim regb As Integer
        regb = -1

        Dim RedBr As Integer = 100
        ' Starts with 101 slots, indexes 0 to 100, so regb tracks the last filled index.
        ReDim bStavkiKurs(RedBr)
        With cmdfa
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PodigniKrsVaznost"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))

        End With

        Dim dreader As SqlClient.SqlDataReader
        dreader = cmdfa.ExecuteReader()
        Dim rr As Integer

        While dreader.Read()

            regb = regb + 1
            If regb > RedBr Then
                RedBr = RedBr + 100
                ReDim Preserve bStavkiKurs(RedBr)
            End If

            rr = regb
            '*-----------------------------------------------------------------------------------------------*
            '*
            '*            Bidejki ova e objekt od memorija i klic:vrednos direktno se zema od tupanica
            '*           i nema stavka za Datum,ne se zema,TVRDO se vnessuva
            '*
            '*-----------------------------------------------------------------------------------------------*
            bStavkiKurs(rr).KojaVal = Convert.ToString(dreader("SImeVal"))
            bStavkiKurs(rr).ImeVal = Konv.ObjVoStr(dreader("ImeVal"))
            bStavkiKurs(rr).Kupoven = Konv.ObjVoDec(dreader("KursKupoven"))
            bStavkiKurs(rr).Prodazen = Konv.ObjVoDec(dreader("KursProdazen"))
            bStavkiKurs(rr).Pazaren = Konv.ObjVoDec(dreader("KursPazaren"))
            bStavkiKurs(rr).Sreden = Konv.ObjVoDec(dreader("KursSreden"))
        End While
        ' Trims to exactly the rows read. With no rows, regb is -1 and this leaves an empty array,
        ' not Nothing.
        ReDim Preserve bStavkiKurs(regb)
        ' ADO.NET allows one open reader per connection unless multiple active result sets are
        ' enabled. The reader must be closed before the same connection runs another command.
        dreader.Close()

    End Sub


    '**************************************************************************************************
    '*
    '*           Najnov 11.09.2008 SebePodigni=True i pri sekoe dodeluvanje na
    '*           Kluc preku konstruktor se SebePodiga poleto.
    '*           SebePodiga ova (svoite objekti do eden svoj objekt vo memorija) ili brisi se posto=
    '*           ? nema dovolno podatoci za zemanje.
    '*           VO SebePodigni=False VO RIDO NE SMEE UPIT ZA SEBE OBJEKT
    '*           No ako postoi nova logika pri vekekratni punenja na RIDO ovaa logikva treba da
    '*           se republikuva
    '*
    '**************************************************************************************************
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, _
            ByVal SebePodigni As Boolean)

        With MojCmd
            ' The header load has no parameters; the rate rows are loaded in PodigniDodatno.
            .CommandText = "sp_PodigniNisto"
            .Parameters.Clear()
        End With

    End Sub


    ''' <summary>
    ''' Writes one sp_ZacuvajKrsVaznost call per usable row. When the list is Nothing the function
    ''' falls through and returns False, the Boolean default, and nothing is written.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If bStavkiKurs IsNot Nothing Then

            Dim rb As Integer
            Dim al As String
            Dim kupoven As Decimal
            Dim prodazen As Decimal
            Dim pazaren As Decimal
            Dim sreden As Decimal

            ' For an empty array UBound is -1, so the loop runs zero times and the function
            ' returns True.
            For rb = 0 To UBound(bStavkiKurs)
                al = bStavkiKurs(rb).KojaVal
                kupoven = bStavkiKurs(rb).Kupoven
                prodazen = bStavkiKurs(rb).Prodazen
                sreden = bStavkiKurs(rb).Sreden
                pazaren = bStavkiKurs(rb).Pazaren
                ' A row is saved only with a non-empty currency code and at least one rate above
                ' zero. A row with only a market rate of 61.5 is saved; a row whose four rates are
                ' all 0 is skipped. And/Or evaluate every operand, and that is harmless here.
                If al <> "" And (kupoven > 0 Or prodazen > 0 Or sreden > 0 Or pazaren > 0) Then

                    With MojCmd
                        ' The command text and parameters are set again for every row because one
                        ' command object is reused for all of them.
                        .CommandText = "sp_ZacuvajKrsVaznost"
                        .Parameters.Clear()
                        ' Every row is saved under bDatum, the same date that DodatnoBrisi deletes
                        ' by.
                        .Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
                        .Parameters.Add(New SqlClient.SqlParameter("@SImeVal", al))
                        .Parameters.Add(New SqlClient.SqlParameter("@KursKupoven", kupoven))
                        .Parameters.Add(New SqlClient.SqlParameter("@KursProdazen", prodazen))
                        .Parameters.Add(New SqlClient.SqlParameter("@KursSreden", sreden))
                        .Parameters.Add(New SqlClient.SqlParameter("@KursPazaren", pazaren))
                        .ExecuteNonQuery()
                    End With
                End If
            Next rb

            Return True
        End If

    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Delete must run before insert; in the other order the delete would remove the rows just
        ' written. Both results are ignored and True is always returned. With a list of Nothing,
        ' saving leaves the date with no rows.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True

    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            ' Removes every rate row for the date, not just the rows in the current list.
            .CommandText = "sp_BrisiKrsVaznost"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))

            .ExecuteNonQuery()
        End With
        Return True

    End Function

    '**************************************************************************************************
    '*
    '*           Ne pocnuva so Sifra zatoa sto moze da ima pove=
    '*           ? kje <Param>K1</Param>.... </Param>Kn</Param>,i   Ke se stavi
    '*           e potrebno da se napravi kluc kako dvo dimencionalno pole
    '*           sledstveno da ovia funkcii da primaat ToPole(n) vo zavisnost od brojot
    '*           na K vo klucot
    '*
    '**************************************************************************************************
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
        End With

    End Sub

    '**************************************************************************************************
    '*
    '*           Ne pocnuva so Sifra zatoa sto moze da ima pove=
    '*           ? kje <Param>K1</Param>.... </Param>Kn</Param>
    '*           (sekoj za sebe)
    '*
    '**************************************************************************************************
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", pDatum))
        End With

    End Sub

#End Region

#Region "    Bazirano 'Kluc' "

    ''' <summary>
    ''' Always True, so the Datum setter always reloads.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Sekoj kluc i unique atribut vo binarno stablo moze da ima posebno kluc_kompl(div,razn)
        '*           da vrakja true/false vo zavisnost dali podatocite se vsusnost mozat da se potpuecat
        '*           so default od konstrukcii i sistemski,artikli vo sif. partneri vo sif. grupa
        '*-----------------------------------------------------------------------------------------------*

        Return True

    End Function

#End Region

#Region "    Bazirano 'Svoi' "

    '**************************************************************************************************
    '*
    '*           DokolkuSekogasTribaPodiga 0;SebePodigni(True) (vo SLUCAJ DOKOLKU)
    '*           Postoi logika na Podigni(KlucNePostoi) i realno objektot se Podiga
    '*           So S-to za Ovoj Podobjekt.
    '*           Pri konstruktor na klucot (no) mozebi triba u so klasa Podiga i
    '*           Kluc da bidat nevidlivi 
    '*
    '**************************************************************************************************
    Private Function SebePodigni() As Boolean

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Ako ima operacija pri Setiraj,a podigni se povikuva od parametar
        '*           i vo memorija napravi promenet kluc(Sifra),so pomos na set property-to,
        '*           napravi promena na Atribut i vo tablata, idealno e da se povika
        '*           f-ijata od objektot za Update od datata tablata,potoa set da bide u redu
        '*           ,potoa atribut i da se napravi vrska i da go nema pri setiranje na kluc.
        '*           Ova e potrebno pred ova KLUC DA BIDE SAMO ZA PODIGANJE OD 2.0
        '*           MEMORISKI TIPOVI.NE POSTOI i bi trebalo setiranje na kluc
        '*           da ima vo set-Ot na Kluc-ot da se povikuva podigni a ne pak vo dokumenti vo forma
        '*           da ima ARGUMENTI GORE DOLU ZOSTO
        '*
        '*-----------------------------------------------------------------------------------------------*
        Dim eGreska As Greski
        ' Reloads the rows for the current date. The error details in eGreska are dropped; only
        ' the Boolean is returned.
        Dim VoRet As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, eGreska)
        Return VoRet

    End Function

#End Region

#End Region

#End Region

#Region " Funkcii za ova oblast..."

    '**************************************************************************************************
    '*
    '*           Ne set-iraj ja so Konstruktor
    '*           PUBLIC           FUNKCII ZA OVA OBLAST...
    '*
    '**************************************************************************************************

#Region " Vo Rido... JUST-IN-TIME Funkcii za ova oblast..."

    Public Shared Function DajKursZaDatum(ByVal KojaVal As String, ByVal Datum As Date, _
                                          ByRef KursKupoven As Decimal, ByRef KursProdazen As Decimal, _
                                          ByRef KursPazaren As Decimal) As Decimal

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Ne set-iraj ja so Konstruktor ovaa Funkcija
        '*           Poso toa zatoa sto cnTek moze i treba da se dodel za da se izbegne
        '*           Otvaranje na vtora konekcija...
        '*
        '*-----------------------------------------------------------------------------------------------*
        Dim cmd As New SqlClient.SqlCommand
        Dim bprof As Decimal = 0

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_DajKursZaDatum"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", KojaVal))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))
            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", SqlDbType.Decimal))
            .Parameters("@Kurs").Direction = ParameterDirection.Output
            ' Scale 6 on each decimal output keeps up to six decimal places in the returned rate.
            .Parameters("@Kurs").Scale = 6
            .Parameters("@Kurs").Value = 0
            .Parameters.Add(New SqlClient.SqlParameter("@KursKupoven", SqlDbType.Decimal))
            .Parameters("@KursKupoven").Direction = ParameterDirection.Output
            .Parameters("@KursKupoven").Scale = 6
            .Parameters("@KursKupoven").Value = 0
            .Parameters.Add(New SqlClient.SqlParameter("@KursProdazen", SqlDbType.Decimal))
            .Parameters("@KursProdazen").Direction = ParameterDirection.Output
            .Parameters("@KursProdazen").Scale = 6
            .Parameters("@KursProdazen").Value = 0
            .Parameters.Add(New SqlClient.SqlParameter("@KursPazaren", SqlDbType.Decimal))
            .Parameters("@KursPazaren").Direction = ParameterDirection.Output
            .Parameters("@KursPazaren").Scale = 6
            .Parameters("@KursPazaren").Value = 0
            .ExecuteNonQuery()

            ' The output values are only filled once ExecuteNonQuery has run, so they are read
            ' after it.
            bprof = Konv.ObjVoDec(.Parameters("@Kurs").Value)
            KursKupoven = Konv.ObjVoDec(.Parameters("@KursKupoven").Value)
            KursProdazen = Konv.ObjVoDec(.Parameters("@KursProdazen").Value)
            KursPazaren = Konv.ObjVoDec(.Parameters("@KursPazaren").Value)
        End With
        DajKursZaDatum = bprof


    End Function

#End Region

#End Region

#Region " Svojstva... Properties "

    '**************************************************************************************************
    '*
    '*           Polinjatata(podatoci) na klasata pristapni do nadvorsniot svet
    '*           Prvin sekogas TVRDO (so Friend) se dodeluva(dokolku ima) nivna vrednost
    '*           vo pole za BazaPodobjект i potoa podobjekt za manipulacija vo memorija
    '*
    '**************************************************************************************************

    Public Property Datum() As Date
        Get
            Return bDatum
        End Get
        Set(ByVal Value As Date)
            ' Every assignment reloads the list for the new date. Any unsaved rows in bStavkiKurs
            ' are replaced.
            bDatum = Value
            '*---------------------------------------------------------------------------------------*
            '*
            '*           Bidejki ova e objekt od memorija i klic:vrednos direktno se zema od tupanica bez
            '*           nikakov DataView vrz selektiran timstamp,vo RAM proveruvame dali e
            '*           objektot realno Podigni
            '*
            '*---------------------------------------------------------------------------------------*
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property StavkiKursnaL() As KursnaLista()
        Get
            Return bStavkiKurs
        End Get
        Set(ByVal Value As KursnaLista())
            ' Clearing with Nothing does not call ObrabCepnat.
            If Value Is Nothing Then
                bStavkiKurs = Nothing
                Exit Property
            End If

            ' The values are copied into a new array, so the field is never the caller's array
            ' object. An empty array gives lg = -1 and a zero-length tmp.
            Dim lg As Integer = UBound(Value)
            Dim tmp(lg) As KursnaLista
            Array.Copy(Value, tmp, lg + 1)

            'Prv vnes ako e prazno ili ne e soodvetna dimenzija
            If bStavkiKurs Is Nothing OrElse tmp.Length <> bStavkiKurs.Length Then
                ' ReDim without Preserve resets every slot to its default. After a length change,
                ' nearly every row therefore compares unequal and is treated as changed.
                ReDim bStavkiKurs(lg)
            End If

            'Setiraj ama proveri raise na chng dali ima promeni
            Dim rel As Integer,
                chk As Boolean

            ' Only differing rows are copied. ObrabCepnat(True) runs once per changed row: three
            ' changed rows make three calls, and an identical list makes none.
            For rel = 0 To lg
                chk = tmp(rel).Equals(bStavkiKurs(rel))
                If Not chk Then
                    bStavkiKurs(rel) = tmp(rel)

                    ObrabCepnat(True)
                End If
            Next

        End Set

    End Property

#End Region

End Class
