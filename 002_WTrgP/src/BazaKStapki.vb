Public Class BazaKStapki : Inherits BazaOpstObj

    '**************************************************************************************************
    '*
    '*           Klasata zatvara vo sebe iminja na kolonite(index-i) vo bazata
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
    Private bGReal As Decimal
    Private bGReval As Decimal
    ''' <summary>
    ''' pDatum is set only by Podigni(Datum, ...) and read only by ParamKluc_OdParam, so a load by
    ''' parameter does not move bDatum before the row is read.
    ''' </summary>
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

        Return "KStapki"

    End Function

#End Region

#End Region

#Region " Tehnicki Podobjekti... Private SubObjects "

#Region " Dopolnitelni Tehnicki Metodi... Private SubFunctions "

#Region "    Bazirano 'VoInterno' "

    ''' <summary>
    ''' Resets to today's date with both percentages at zero. The field is set directly, not through
    ''' Datum, so no database load is triggered here.
    ''' </summary>
    Protected Overrides Sub KlucReset()

        bGReal = 0
        bGReval = 0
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

    ''' <summary>
    ''' Clears the percentages but keeps the date, then raises DodeliOdObj so anything bound to this
    ''' object can refresh.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*            Vo bControl vo WBazaOpstObj sekogas proveruvam dali e bControl za da ne pravam
        '*            RaiseEvent vrzano so Ova i ova Adminstrativno,dokolku ne e tukuju
        '*
        '*-----------------------------------------------------------------------------------------------*

        bGReal = 0
        bGReval = 0
        '*-----------------------------------------------------------------------------------------------*
        '*
        '*            Raise i Klasata sama
        '*
        '*-----------------------------------------------------------------------------------------------*
        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' Raises DodeliOdObj with no state check.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()

        '*-----------------------------------------------------------------------------------------------*
        '*           Ne smee da ima bControl zatoa sto se menuva za vreme na brkanje
        '*
        '*-----------------------------------------------------------------------------------------------*

        RaiseEvent DodeliOdObj()

    End Sub

#End Region

#Region "    Bazirano 'VoNovo' i 'VoIzmena' "

    ''' <summary>
    ''' Insert and update differ only in the procedure name; both send the same three parameters
    ''' through ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_ZacuvajKStapki"
            ParamOpst(MojCmd)
        End With

    End Sub

    ''' <summary>
    ''' Same parameters as ParamNov; only the procedure changes.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_IzmeniKStapki"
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
            ' Clear first: the command object is reused, and leftover parameters from an earlier
            ' call would also reach the procedure.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@God_Real_St", bGReal))
            .Parameters.Add(New SqlClient.SqlParameter("@God_Reval_St", bGReval))
        End With

    End Sub

#End Region

#Region "    Bazirano 'VoBrisenje' "

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' Delete needs only the key date; the percentages play no part.
            .CommandText = "sp_BrisiKStapki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum))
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

        ' The messages are fetched for the field check below, which reports only when JavDef is
        ' not empty.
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
            ' An undefined state fails validation with this fixed text, and the caller gets False.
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

        ' Any other state passes; no value range is checked for the percentages.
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

        Try
            ' The date is read only when DaliSifra is True; otherwise the key already held is kept
            ' and only the two percentages are replaced.
            If DaliSifra Then
                bDatum = Convert.ToDateTime(sqlRead("Datum_Od"))
            End If

            bGReal = Konv.ObjVoDec(sqlRead("God_Real_St"))
            bGReval = Konv.ObjVoDec(sqlRead("God_Reval_St"))
        Catch err As Exception
            ' The error is shown and not rethrown, so the caller sees no failure. If the second
            ' column fails, GReal already holds the new value while GReval keeps the old one.
            MsgBox(err.Message + err.Source + err.GetBaseException.ToString)
        End Try

    End Sub

#End Region

#Region "    Bazirano 'VoPodigni' i 'VoPodigni SebePodigni Kluc' "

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
            .CommandText = "sp_PodigniKStapki"
            .Parameters.Clear()
            ' True loads by bDatum, the key set through Datum. False loads by pDatum, the date
            ' passed to Podigni(Datum, ...).
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With

    End Sub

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
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum))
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
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", pDatum))
        End With

    End Sub

#End Region

#Region "    Bazirano 'Kluc' "

    ''' <summary>
    ''' Always True, so a date alone counts as a complete key, including today's date left by
    ''' KlucReset.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        Return True

    End Function

#End Region

#End Region

#End Region

#Region " Povikuvaci vrzani za ovaa klasa... Functions "

    ''' <summary>
    ''' Loads the record for Datum. The load runs with SebePodigni False, so the command sends
    ''' pDatum. The Boolean comes straight from the base Podigni.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Datum As Date, _
            ByVal OpcPostoi As PodigniOpcii, _
            ByRef NasaGreska As Greski) As Boolean

        '*-----------------------------------------------------------------------------------------------*
        '*
        '*           Ako se menuva vo memorija (privremeno vo ramnina premu Insert-ot vo baza)
        '*           mora da se napravi Smesti vo Atribut
        '*
        '*-----------------------------------------------------------------------------------------------*
        pDatum = Datum
        ' pDatum has to be set before this call, because the load command is built inside it.
        Dim VoRet As Boolean = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        Return VoRet

    End Function

    ''' <summary>
    ''' Reloads by the current bDatum with PostoiNepostoi. Error details in eGreska are dropped;
    ''' only the Boolean is returned.
    ''' </summary>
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
        Dim VoRet As Boolean = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, eGreska)
        Return VoRet

    End Function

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
            ' Every assignment, even of the same date, triggers a database read through
            ' SebePodigni. Assign Datum before GReal and GReval, because that load may overwrite
            ' them.
            bDatum = Value

            '*---------------------------------------------------------------------------------------*
            '*
            '*           Bidejki ova e objekt od memorija i klic:vrednos direktno se zema od tupanica bez
            '*           nikakov DataView vrz selektiran timstamp,vo RAM proveruvame dali e
            '*           objektot realno Podigni
            '*
            '*---------------------------------------------------------------------------------------*
            SebePodigni()
        End Set

    End Property

    Public Property GReal() As Decimal
        Get
            Return bGReal
        End Get
        Set(ByVal Value As Decimal)
            ' Plain setter: no reload and no DodeliOdObj event.
            bGReal = Value
        End Set

    End Property

    Public Property GReval() As Decimal
        Get
            Return bGReval
        End Get
        Set(ByVal Value As Decimal)
            ' Plain setter, same as GReal.
            bGReval = Value
        End Set

    End Property

#End Region

End Class
