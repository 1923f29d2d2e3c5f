' Supplies the shared load, save and delete logic for record objects that derived classes bind to
' SQL Server stored procedures. The derived class provides parameters, row reading, validation and
' extra steps through the MustOverride and Overridable hooks, and this base runs the commands and
' transactions and keeps the object's state. The pair eSostojba and eCepnat records whether the
' object is undefined, new or loaded from the database, and whether it has changed; changes to it
' are announced through MojRaise. Podigni runs a single-row lookup and, depending on whether the
' row exists and on the PodigniOpcii value, makes the object a loaded or a new record. Zacuvaj
' validates with VoRed and then inserts or updates according to that state, and Brisi deletes.
' Writes either join a transaction the caller supplies, which the caller then commits or rolls
' back, or open their own once SlobodnoTransakcija confirms that no transaction is open.
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Public MustInherit Class BazaOpstObj

    ''' <summary>
    ''' Raised through PodignavRaise after Podigni turns the object into a new or loaded record, and
    ''' at the end of Odnovo once the fields are cleared; it carries only the state.
    ''' </summary>
    Public Event Podignav(ByVal Sostojba As SostDataObj)
    ''' <summary>
    ''' Raised by MojRaise with the current state and changed flag whenever the base changes them
    ''' through a path that announces the change, including the direct setters and
    ''' VratiPrethSostojba.
    ''' </summary>
    Public Event NovaSostojba(ByVal Sostojba As SostDataObj, ByVal DaliCepnat As Boolean)
    Public Event Cepnat(ByVal Sostojba As SostDataObj, ByVal DaliCepnat As Boolean)

    ''' <summary>
    ''' A stored-procedure return value that NovZacuvaj checks when the insert call throws; with
    ''' this value it carries on with the post-insert steps and commits instead of failing.
    ''' </summary>
    Public Const GreskaPovekeObidiSepakUspesno As Integer = 55500
    Public Const GreskaNasaPriGreska As Integer = 55590

    ''' <summary>
    ''' Current state: Nedefiniran after a reset, DefiniranNov for a record not yet in the database,
    ''' DefiniranOdBaza once it is loaded or saved. CistoZacuvaj uses it to choose between insert
    ''' and update.
    ''' </summary>
    Protected eSostojba As SostDataObj
    ''' <summary>
    ''' Changed flag. Reset, a successful load and a successful save clear it; ObrabCepnat sets it,
    ''' and so does Podigni when FiksiranaSostojba is not NeFiksiran.
    ''' </summary>
    Protected eCepnat As Boolean

    ''' <summary>
    ''' Snapshot of state and changed flag taken after each successful save or delete, so that
    ''' VratiPrethSostojba can restore the pair.
    ''' </summary>
    Protected eBeseSostojba As SostDataObj
    Protected eBeseCepnat As Boolean

    ''' <summary>
    ''' Its Poraka is cleared by SebesiReset and at the start of every save and delete; CistoZacuvaj
    ''' copies the VoRed message into it.
    ''' </summary>
    Private bPrvaGreska As Greski
    ''' <summary>
    ''' When set, the short Podigni overloads load through this connection instead of cn;
    ''' SebesiReset clears it.
    ''' </summary>
    Public KonekcijaOpc As SqlClient.SqlConnection

    ''' <summary>
    ''' When True, Podigni skips the database lookup and makes the object new straight away, but
    ''' only for options that allow a missing record.
    ''' </summary>
    Protected bForsNov As Boolean = False

    Protected bIzbrisan As Boolean = False
    ''' <summary>
    ''' When True, Podigni calls DrugoReset before a missing row turns the object into a new record,
    ''' so field values left from an earlier record are cleared.
    ''' </summary>
    Public bResetirajDrugoPriNov As Boolean = True

    ''' <summary>
    ''' Limits the states Podigni may produce. NeFiksiran allows both outcomes, Nov refuses to load
    ''' an existing row, and OdBaza refuses to create a new record. Any value other than NeFiksiran
    ''' also blocks a load once the state is defined, and marks the result as changed.
    ''' </summary>
    Public Enum FiksiraniSostojbi
        NeFiksiran = 0 ' Ne fiksirana 
        Nov = 1 ' Samo novi
        OdBaza = 2 ' Samo Od Baza
    End Enum

    Private bFiksiranaSostojba As FiksiraniSostojbi = FiksiraniSostojbi.NeFiksiran
    ''' <summary>
    ''' Makes CistoZacuvaj take the update path even when the state is DefiniranNov.
    ''' </summary>
    Protected bForsIzmPriAzur As Boolean = False

    Private bImeTugaSifra As Boolean = False

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Potrebni funkcii vo derived class

    Public MustOverride Sub DrugoReset()
    ''' <summary>
    ''' The first step of every save. False stops the save before any connection or transaction
    ''' work, and its NasaGreska.Poraka is copied into PrvaGreska.
    ''' </summary>
    Public MustOverride Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean ' proverka dali ima znak vo Vid data  

    Public MustOverride Function InternoIme() As String

    ''' <summary>
    ''' Called from SebesiReset after the first event and before DrugoReset.
    ''' </summary>
    Protected MustOverride Sub KlucReset()

    ''' <summary>
    ''' Copies the current reader row into the object. DaliSifra is False for the string-key Podigni
    ''' and Not SebePodigni for the self-load.
    ''' </summary>
    Protected MustOverride Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
    ''' <summary>
    ''' Runs after a successful load, after the PodigniDodatno hooks and before NovaSostojba and
    ''' Podignav fire.
    ''' </summary>
    Protected MustOverride Sub DodatnoRaise()

    Protected MustOverride Sub ParamNov(ByVal SqlKomanda As SqlClient.SqlCommand)
    ''' <summary>
    ''' Receives the same command that StaroDodatnoBrisi and StaroDodatnoBrisiParal have already
    ''' used in IzmZacuvaj.
    ''' </summary>
    Protected MustOverride Sub ParamIzm(ByVal SqlKomanda As SqlClient.SqlCommand)
    ''' <summary>
    ''' Called only after BrisiExtraDodatnoNajprvo and DodatnoBrisi have both returned True.
    ''' </summary>
    Protected MustOverride Sub ParamBrisi(ByVal SqlKomanda As SqlClient.SqlCommand)


    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Roditelski aktivnosti

    Public Overridable Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)

    End Sub

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    ' Parelelni Dokumenti 
    ' Istra zapis vo doveden table (ima dovelen kluc) 
    Protected Overridable Sub ParamNovParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean)

    End Sub

    ''' <summary>
    ''' Prepares the parallel-document update on the shared command; it is called only when
    ''' ImaParalDok is True and the main update and DodatnoIzm succeeded.
    ''' </summary>
    Protected Overridable Sub ParamIzmParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean)

    End Sub

    ''' <summary>
    ''' Prepares the parallel delete; it runs only after the main delete and DodatnoBrisiParal
    ''' succeeded.
    ''' </summary>
    Protected Overridable Sub ParamBrisiParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean)

    End Sub


    ''' <summary>
    ''' Both SebePodigni load paths stop with "Prazna sifra" when this returns False. With this base
    ''' default, a self-load with SebePodigni True, or with ForsNov set, always fails.
    ''' </summary>
    Public Overridable Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' proverka dali ima sifra ili Site potrebni Identifikaciski Brojki se vo red 
        Return False
    End Function


    ''' <summary>
    ''' Turns on the parallel-document steps in insert, update and delete; the base default leaves
    ''' them off.
    ''' </summary>
    Public Overridable Function ImaParalDok() As Boolean
        Return False
    End Function

    ' if we work with pardoks and we have to save something also on a diferent table
    Protected Overridable Function DodatnoNovParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        ' Runs after the parallel insert procedure returned 0, on the same command and
        ' transaction; False rolls back an own transaction.
        Return True
    End Function

    ''' <summary>
    ''' Runs after the parallel update procedure returned 0; False aborts the update.
    ''' </summary>
    Protected Overridable Function DodatnoIzmParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Unlike the insert and update hooks, this runs before the parallel delete procedure, and
    ''' False skips that procedure.
    ''' </summary>
    Protected Overridable Function DodatnoBrisiParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs in IzmZacuvaj right after StaroDodatnoBrisi and before the main update, only when
    ''' ImaParalDok is True.
    ''' </summary>
    Protected Overridable Function StaroDodatnoBrisiParal(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Return True
    End Function


    ' --------------------------------------------------------------------------------
    ' if we save on different tables
    ' can not be used from the same transaction 
    ' daliPripada∑e konekcija
    Protected Overridable Function DodatnoNov(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        ' Runs on the same command and transaction right after the main insert returns 0 and
        ' before the parallel step, so its work commits or rolls back together with the insert.
        Return True
        ' zemi go iz param sto se stavaat kako param nov
    End Function

    ' toa ne mora da bide ista konekcija
    ' Zatoa ke ja cuva vo nova transakcija, pa ne treba da ima param vo koja se cuva
    Protected Overridable Function ZasebnaTransDodatnoNov() As Boolean
        ' Called only after the method's own transaction has committed, outside that transaction.
        ' With a caller-supplied transaction it is never called, and a False result makes the save
        ' return False while the commit stays in place.
        Return True
    End Function

    Protected Overridable Function DodatnoIzm(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        ' Runs after the main update succeeded and before the parallel update, inside the same
        ' transaction.
        Return True
    End Function

    ''' <summary>
    ''' The update counterpart of ZasebnaTransDodatnoNov, called only after an own transaction has
    ''' committed.
    ''' </summary>
    Protected Overridable Function ZasebnaTransDodatnoIzm() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs after BrisiExtraDodatnoNajprvo and before the main delete procedure; False skips the
    ''' delete and rolls back.
    ''' </summary>
    Protected Overridable Function DodatnoBrisi(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Called after an own delete transaction has committed; with a caller-supplied transaction it
    ''' is skipped.
    ''' </summary>
    Protected Overridable Function ZasebnaTransDodatnoBrisi() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The first step of IzmZacuvaj, run before ParamIzm; False skips the update and rolls back an
    ''' own transaction.
    ''' </summary>
    Protected Overridable Function StaroDodatnoBrisi(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        Return True
    End Function


    ' --------------------------------------------------------------------------------

    Protected Overridable Sub ParamPodigni(ByVal SqlKomanda As SqlClient.SqlCommand, ByRef Sifra As String)

    End Sub

    Protected Overridable Sub ParamPodigni(ByVal SqlKomanda As SqlClient.SqlCommand, ByRef intSifra As Integer)

    End Sub

    ''' <summary>
    ''' Used by the SebePodigni load, where the key comes from the object's own fields and not from
    ''' an argument.
    ''' </summary>
    Protected Overridable Sub ParamPodigni(ByVal SqlKomanda As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

    End Sub


    ''' <summary>
    ''' Called after a successful self-load, once the state is DefiniranOdBaza, before
    ''' PodigniExtraDodatno.
    ''' </summary>
    Protected Overridable Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        ' pokani ja sekogas kako ke se pretvori vo definiransta sostojba

    End Sub

    ''' <summary>
    ''' Called after a successful string-key load, once the state is DefiniranOdBaza, before
    ''' PodigniExtraDodatno and DodatnoRaise.
    ''' </summary>
    Protected Overridable Sub PodigniDodatno(ByVal Sifra As String, ByVal cnTek As SqlClient.SqlConnection)
        ' pokani ja sekogas kako ke se pretvori vo definiransta sostojba

    End Sub

    Protected Overridable Sub PodigniDodatno(ByVal intSifra As Integer, ByVal cnTek As SqlClient.SqlConnection)
        ' pokani ja sekogas kako ke se pretvori vo definiransta sostojba

    End Sub
    Protected Overridable Sub PodigniExtraDodatno(ByVal Sifra As String, ByVal cnTek As SqlClient.SqlConnection)
        ' 14.02.2011         SSTransDodNov
        ' sekojnevna extra dodatna funkcija na samata klasa pokana od podigni
        ' ne se override

    End Sub

    Protected Overridable Sub PodigniExtraDodatno(ByVal cnTek As SqlClient.SqlConnection)
        ' 14.02.2011         SSTransDodNov
        ' sekojnevna extra dodatna funkcija na samata klasa pokana od podigni
        ' ne se override

    End Sub

    ''' <summary>
    ''' Called only on the self-load path, after PodigniExtraDodatno and before DodatnoRaise.
    ''' </summary>
    Protected Overridable Sub PodigniVoPodKlasaDodatno(ByVal cnTek As SqlClient.SqlConnection)
        ' 14.02.2011         SSTransDodNov
        ' sekojnevna extra dodatna funkcija na samata klasa pokana od podigni
        ' ne se override

    End Sub

    ' --------------------------------------------------------------------------------

    ' vo zacuvaj 
    '   ovde moze da se zemat dodatni Params i da se zacuvaat
    ' vo izmeni moze da se zacuvaat novi (ums)
    ' od vo brisi se brisi (ums)
    Protected Overridable Function ZacuvajExtraDodatno(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        ' The last step inside the insert transaction, after the main and parallel inserts; False
        ' still rolls everything back.
        Return True
    End Function

    ''' <summary>
    ''' The last step inside the update transaction; False rolls back the update and the hooks
    ''' before it.
    ''' </summary>
    Protected Overridable Function IzmeniExtraDodatno(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        Return True

    End Function

    ''' <summary>
    ''' The last step inside the delete transaction, after the main and parallel deletes.
    ''' </summary>
    Protected Overridable Function BrisiExtraDodatno(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        Return True
    End Function

    ' t.e. It deletes master records, before the details
    Protected Overridable Function BrisiExtraDodatnoNajprvo(ByVal SqlKomanda As SqlClient.SqlCommand) As Boolean
        ' The first step of CistoBrisi, before DodatnoBrisi and the main delete procedure, on the
        ' same transaction.
        Return True
    End Function

    ' For FaktNaracBroj 
    Protected Overridable Sub SmestiKluc(ByVal Sifra As String)

    End Sub
    Protected Overridable Sub SmestiKluc(ByVal intSifra As Integer)

    End Sub

    Protected Overridable Sub SmestiKluc(ByVal MnoguKlucevi As PolinjaZaKluc)

    End Sub

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Protected Overridable Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)

    End Sub


    ''' <summary>
    ''' Runs in the constructor before SebesiReset, so KlucReset and DrugoReset run after anything
    ''' it sets.
    ''' </summary>
    Protected Overridable Sub DodatnoNew()
        ' za extra New funkcii, sekoja pokanana so Ime Class.New tuka

    End Sub

    ''' <summary>
    ''' These overrides run during base construction, before the derived class's own field
    ''' initializers and constructor body. The reset raises no events here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DodatnoNew()

        SebesiReset(False)
    End Sub


    ''' <summary>
    ''' Like construction, but NovaSostojba fires with the undefined state before the key and other
    ''' fields are cleared, and Podignav fires after.
    ''' </summary>
    Public Sub Odnovo()
        SebesiReset(True)
    End Sub


    Protected Sub MojRaise()
        RaiseEvent NovaSostojba(eSostojba, eCepnat)
    End Sub

    Protected Sub PodignavRaise()
        RaiseEvent Podignav(eSostojba)
    End Sub

    Protected Sub SebesiReset(ByVal DaliRaise As Boolean)

        eSostojba = SostDataObj.Nedefiniran
        eCepnat = False

        bPrvaGreska.Poraka = ""
        ' After this, the short Podigni overloads use cn again until KonekcijaOpc is set.
        KonekcijaOpc = Nothing

        ' Fires before KlucReset and DrugoReset, while the old field values are still present;
        ' Podignav follows once they are cleared.
        If DaliRaise = True Then MojRaise()
        KlucReset()
        DrugoReset()
        If DaliRaise = True Then PodignavRaise()

    End Sub

    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Svojstva
    ReadOnly Property SostObj() As SostDataObj
        Get
            Return eSostojba
        End Get
    End Property

    ''' <summary>
    ''' Sets the state with no database check and always raises NovaSostojba, even when the value
    ''' does not change.
    ''' </summary>
    Public Sub PostaviSostojbaKogaVekeMoras(ByVal NovaSostojba As SostDataObj)
        eSostojba = NovaSostojba
        MojRaise()
    End Sub

    ''' <summary>
    ''' Sets the changed flag directly; unlike ObrabCepnat, it raises the event even when the flag
    ''' already had this value.
    ''' </summary>
    Public Sub PostaviCepnatKogaVekeMoras(ByVal NovCepnat As Boolean)
        eCepnat = NovCepnat
        MojRaise()
    End Sub

    ''' <summary>
    ''' Sets both values and raises a single NovaSostojba.
    ''' </summary>
    Public Sub PostaviSostojbaICepnatKogaVekeMoras(ByVal NovaSostojba As SostDataObj, ByVal NovCepnat As Boolean)
        eSostojba = NovaSostojba
        eCepnat = NovCepnat
        MojRaise()
    End Sub

    ReadOnly Property CepnatObj() As Boolean
        Get
            Return eCepnat
        End Get
    End Property


    Public Property ForsNov() As Boolean
        Get
            Return bForsNov
        End Get
        Set(ByVal Value As Boolean)
            bForsNov = Value
        End Set
    End Property

    Public Property Izbrisan() As Boolean
        Get
            Return bIzbrisan
        End Get
        Set(ByVal Value As Boolean)
            bIzbrisan = Value
        End Set
    End Property


    Public Property FiksiranaSostojba() As FiksiraniSostojbi
        Get
            Return bFiksiranaSostojba
        End Get
        Set(ByVal Value As FiksiraniSostojbi)
            bFiksiranaSostojba = Value
        End Set
    End Property

    Public Property ForsIzmPriAzur() As Boolean
        Get
            Return bForsIzmPriAzur
        End Get
        Set(ByVal Value As Boolean)
            bForsIzmPriAzur = Value
        End Set
    End Property

    Public Property PrvaGreska() As Greski
        Get
            Return bPrvaGreska
        End Get
        Set(ByVal Value As Greski)
            bPrvaGreska = Value
        End Set
    End Property

    ''' <summary>
    ''' Raises NovaSostojba only when the flag actually flips. For example, two calls in a row with
    ''' True fire one event, and a following call with False fires a second.
    ''' </summary>
    Protected Sub ObrabCepnat(Optional ByVal Cepnat As Boolean = True)
        If Cepnat = eCepnat Then Exit Sub
        eCepnat = Cepnat

        MojRaise()
    End Sub

    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public Function Zacuvaj(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction) As Boolean
        ' Overloads without a connection use cn; overloads without a transaction pass Nothing, so
        ' the save opens its own transaction.
        Return CistoZacuvaj(NasaGreska, GolTrans, cn)
    End Function

    Public Function Zacuvaj(ByRef NasaGreska As Greski) As Boolean
        Return CistoZacuvaj(NasaGreska, Nothing, cn)
    End Function

    Public Function Zacuvaj(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Return CistoZacuvaj(NasaGreska, GolTrans, cnTek)
    End Function

    Public Function Zacuvaj(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Return CistoZacuvaj(NasaGreska, Nothing, cnTek)
    End Function

    Private Function CistoZacuvaj(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        ' Cleared so that PrvaGreska reflects only this save.
        bPrvaGreska.Poraka = ""

        If (VoRed(NasaGreska, cnTek) = False) Then
            bPrvaGreska.Poraka = NasaGreska.Poraka
            Return False
        End If

        ' Update when the object was loaded or ForsIzmPriAzur is set, insert when it is
        ' DefiniranNov. Nedefiniran fails, and only that branch writes NasaGreska, because the
        ' insert and update paths never set it.
        If eSostojba = SostDataObj.DefiniranOdBaza OrElse bForsIzmPriAzur Then
            CistoZacuvaj = IzmZacuvaj(NasaGreska, GolTrans, cnTek)
        ElseIf eSostojba = SostDataObj.DefiniranNov Then
            CistoZacuvaj = NovZacuvaj(NasaGreska, GolTrans, cnTek)
        Else
            CistoZacuvaj = False
            NasaGreska.Poraka = "Nedefiniran objekt"
        End If

        If CistoZacuvaj Then
            ' After success, the pre-save pair is kept for VratiPrethSostojba and the object
            ' becomes an unchanged database record. For example, DefiniranNov with eCepnat True
            ' becomes DefiniranOdBaza with eCepnat False, and the old pair is kept in eBese
            ' fields.
            eBeseSostojba = eSostojba
            eBeseCepnat = eCepnat
            eSostojba = SostDataObj.DefiniranOdBaza
            eCepnat = False
            MojRaise()
        End If

        Return CistoZacuvaj
    End Function

    ''' <summary>
    ''' Insert on one command and transaction: main procedure, SmestiID, DodatnoNov, then optionally
    ''' the parallel procedure and DodatnoNovParal, and finally ZacuvajExtraDodatno, stopping at the
    ''' first False.
    ''' </summary>
    Private Function NovZacuvaj(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim DoRetValue As Integer
        Dim NovCmd As New SqlCommand

        If (ImaKon() = False) Then Return False

        Dim MojaTransakcija As SqlClient.SqlTransaction
        Dim MojDaliOK As Boolean
        Dim DaliGolTrans As Boolean

        ' With no outer transaction, it refuses when SlobodnoTransakcija finds one open and
        ' otherwise begins its own, which it commits or rolls back. With GolTrans the caller owns
        ' commit and rollback, and this method never calls either.
        If GolTrans Is Nothing Then
            If (SlobodnoTransakcija() = False) Then
                Return False
            End If

            ' The open-transaction count is taken on cn, whichever connection cnTek is.
            MojaTransakcija = cnTek.BeginTransaction
            DaliGolTrans = False
        Else
            MojaTransakcija = GolTrans
            DaliGolTrans = True
        End If

        Try
            With NovCmd
                .Connection = cnTek
                .CommandTimeout = TekParam.DefTimeOut
                .Transaction = MojaTransakcija
                .CommandType = CommandType.StoredProcedure

                ParamNov(NovCmd)

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                DoRetValue = Convert.ToInt32(.Parameters("@Greska").Value)
                ' SmestiID runs before the return value is checked, so the derived class can read
                ' output parameters even on a nonzero code.
                SmestiID(NovCmd, False)

                If DoRetValue = 0 Then
                    MojDaliOK = True
                Else
                    MojDaliOK = False
                End If

                If MojDaliOK = True Then
                    MojDaliOK = DodatnoNov(NovCmd)
                End If

                If MojDaliOK AndAlso ImaParalDok() Then

                    ParamNovParal(NovCmd, True)
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    DoRetValue = Convert.ToInt32(.Parameters("@Greska").Value)
                    SmestiID(NovCmd, True)

                    If DoRetValue = 0 Then
                        MojDaliOK = True
                    Else
                        MojDaliOK = False
                    End If

                    If MojDaliOK = True Then
                        MojDaliOK = DodatnoNovParal(NovCmd, True)
                    End If

                End If

                If MojDaliOK = True Then
                    MojDaliOK = ZacuvajExtraDodatno(NovCmd)
                End If

                ' On any False, only an own transaction is rolled back, rollback errors are
                ' swallowed, and False is returned without a message.
                If MojDaliOK = False Then
                    If DaliGolTrans = False Then
                        Try
                            MojaTransakcija.Rollback()
                        Catch
                        End Try
                    End If

                    NovZacuvaj = MojDaliOK
                    Exit Function
                End If

                If DaliGolTrans = False Then MojaTransakcija.Commit()
            End With

        Catch Ex As Exception

            ' The return value may still be readable after the exception; if reading it throws,
            ' 55590 is used instead.
            Try
                DoRetValue = Convert.ToInt32(NovCmd.Parameters("@Greska").Value)
            Catch ExParam As Exception
                DoRetValue = GreskaNasaPriGreska
            End Try

            ' For 55500 the insert counts as done despite the exception. SmestiID, DodatnoNov, the
            ' optional parallel insert and ZacuvajExtraDodatno then run on the same transaction,
            ' and it is committed.
            If DoRetValue = GreskaPovekeObidiSepakUspesno Then
                Try
                    SmestiID(NovCmd, False)
                    MojDaliOK = DodatnoNov(NovCmd)

                    If MojDaliOK AndAlso ImaParalDok() Then

                        ParamNovParal(NovCmd, True)
                        NovCmd.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                        NovCmd.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                        NovCmd.ExecuteNonQuery()
                        DoRetValue = Convert.ToInt32(NovCmd.Parameters("@Greska").Value)
                        SmestiID(NovCmd, True)

                        If DoRetValue = 0 Then
                            MojDaliOK = True
                        Else
                            MojDaliOK = False
                        End If
                        If MojDaliOK Then MojDaliOK = DodatnoNovParal(NovCmd, True)
                    End If

                    If MojDaliOK = True Then MojDaliOK = ZacuvajExtraDodatno(NovCmd)

                    If MojDaliOK = False Then
                        If DaliGolTrans = False Then
                            Try
                                MojaTransakcija.Rollback()
                            Catch
                            End Try
                        End If

                        NovZacuvaj = MojDaliOK
                        Exit Function
                    End If

                    If DaliGolTrans = False Then MojaTransakcija.Commit()

                Catch ExPoveke As Exception
                    ' A failure during recovery rolls back an own transaction and shows the code
                    ' with the B prefix; the result is False.
                    If DaliGolTrans = False Then
                        Try
                            MojaTransakcija.Rollback()
                        Catch
                        End Try
                    End If

                    MojDaliOK = False
                    MessageBox.Show("Greska-B: " + DoRetValue.ToString() + " " + ExPoveke.Message)
                End Try
            Else
                ' Any other code rolls back an own transaction and shows the code with the A
                ' prefix. NasaGreska is not filled in, so the message box and the False result are
                ' the only report.
                If DaliGolTrans = False Then
                    Try
                        MojaTransakcija.Rollback()
                    Catch
                    End Try
                End If

                MojDaliOK = False
                MessageBox.Show("Greska-A: " + DoRetValue.ToString() + " " + Ex.Message)
            End If
        End Try

        ' Skipped when the caller supplies a transaction, so that extra work does not happen for
        ' saves inside an outer transaction.
        If MojDaliOK = True AndAlso GolTrans Is Nothing Then
            MojDaliOK = ZasebnaTransDodatnoNov()
        End If

        Return MojDaliOK
    End Function

    ''' <summary>
    ''' The update counterpart of NovZacuvaj. It runs StaroDodatnoBrisi and its parallel form, the
    ''' update procedure, DodatnoIzm, the optional parallel update and IzmeniExtraDodatno on one
    ''' command, stopping at the first False.
    ''' </summary>
    Private Function IzmZacuvaj(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NovCmd As New SqlCommand


        If (ImaKon() = False) Then Return False

        Dim MojaTransakcija As SqlClient.SqlTransaction
        Dim MojDaliOK As Boolean
        Dim DaliGolTrans As Boolean

        If GolTrans Is Nothing Then
            If (SlobodnoTransakcija() = False) Then
                Return False
            End If

            MojaTransakcija = cnTek.BeginTransaction
            DaliGolTrans = False
        Else
            MojaTransakcija = GolTrans
            DaliGolTrans = True
        End If

        Try
            With NovCmd
                .Connection = cnTek
                .CommandTimeout = TekParam.DefTimeOut
                .Transaction = MojaTransakcija
                .CommandType = CommandType.StoredProcedure

                ' The pre-update hooks run first; if they fail, the update procedure is never
                ' executed.
                MojDaliOK = StaroDodatnoBrisi(NovCmd)
                If MojDaliOK AndAlso ImaParalDok() Then
                    MojDaliOK = StaroDodatnoBrisiParal(NovCmd, True)
                End If

                If MojDaliOK Then

                    ParamIzm(NovCmd)

                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()

                    ' A return value of 0 is success; any other value fails the update without a
                    ' message.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        MojDaliOK = True
                    Else
                        MojDaliOK = False
                    End If
                End If

                If MojDaliOK Then MojDaliOK = DodatnoIzm(NovCmd)

                If MojDaliOK AndAlso ImaParalDok() Then

                    ParamIzmParal(NovCmd, True)

                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()

                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        MojDaliOK = True
                    Else
                        MojDaliOK = False
                    End If
                    If MojDaliOK Then MojDaliOK = DodatnoIzmParal(NovCmd, True)
                End If

                If MojDaliOK = True Then MojDaliOK = IzmeniExtraDodatno(NovCmd)

                If MojDaliOK = False Then
                    If DaliGolTrans = False Then
                        Try
                            MojaTransakcija.Rollback()
                        Catch
                        End Try
                    End If
                    IzmZacuvaj = MojDaliOK
                    Exit Function
                End If

                If DaliGolTrans = False Then MojaTransakcija.Commit()
            End With

        Catch Ex As Exception
            ' Unlike NovZacuvaj there is no 55500 recovery here: any exception rolls back an own
            ' transaction, shows its message and returns False.
            If DaliGolTrans = False Then
                Try
                    MojaTransakcija.Rollback()
                Catch
                End Try
            End If

            MojDaliOK = False
            MsgBox(Ex.Message)
        End Try

        ' Runs ZasebnaTransDodatnoIzm only after an own transaction has committed.
        If MojDaliOK = True AndAlso GolTrans Is Nothing Then
            MojDaliOK = ZasebnaTransDodatnoIzm()
        End If

        Return MojDaliOK
    End Function


    ' -----------------------------------------------------------------------------

    Public Function Brisi(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction) As Boolean
        ' Same overload pattern as Zacuvaj: cn when no connection is given, and an own transaction
        ' when none is given. No VoRed validation is run for deletes.
        Return CistoBrisi(NasaGreska, GolTrans, cn)
    End Function

    Public Function Brisi(ByRef NasaGreska As Greski) As Boolean
        Return CistoBrisi(NasaGreska, Nothing, cn)
    End Function

    Public Function Brisi(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Return CistoBrisi(NasaGreska, GolTrans, cnTek)
    End Function

    Public Function Brisi(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Return CistoBrisi(NasaGreska, Nothing, cnTek)
    End Function

    ' --------------------------------------------------------------------------------


    Private Function CistoBrisi(ByRef NasaGreska As Greski, ByVal GolTrans As SqlClient.SqlTransaction, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        ' Gets extra explanatory text only for SQL error 547, which is raised for a constraint
        ' conflict.
        Dim [cstr] As String
        Dim NovCmd As New SqlCommand

        bPrvaGreska.Poraka = ""

        If (ImaKon() = False) Then Return False

        Dim MojaTransakcija As SqlClient.SqlTransaction
        Dim DODaliOK As Boolean
        Dim DaliGolTrans As Boolean

        ' Same transaction rule as the save paths: an own transaction only when no other is open,
        ' and a caller-supplied one is never committed or rolled back here.
        If (GolTrans Is Nothing) Then

            If (SlobodnoTransakcija() = False) Then
                Return False
            End If

            MojaTransakcija = cnTek.BeginTransaction
            DaliGolTrans = False
        Else
            MojaTransakcija = GolTrans
            DaliGolTrans = True
        End If

        Try
            With NovCmd
                .Connection = cnTek
                .CommandTimeout = TekParam.DefTimeOut
                .Transaction = MojaTransakcija
                .CommandType = CommandType.StoredProcedure

                ' Delete order: BrisiExtraDodatnoNajprvo, DodatnoBrisi, the main procedure, then
                ' for parallel documents DodatnoBrisiParal and the parallel procedure, and
                ' BrisiExtraDodatno last. Each step runs only if everything before it succeeded.
                DODaliOK = BrisiExtraDodatnoNajprvo(NovCmd)

                If DODaliOK Then DODaliOK = DodatnoBrisi(NovCmd)

                If DODaliOK Then

                    ParamBrisi(NovCmd)

                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()

                    ' A return value of 0 is success; a nonzero value skips the parallel steps and
                    ' BrisiExtraDodatno, then rolls back.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        DODaliOK = True
                    Else
                        DODaliOK = False
                    End If

                    If DODaliOK AndAlso ImaParalDok() Then

                        DODaliOK = DodatnoBrisiParal(NovCmd, True)
                        If DODaliOK = True Then
                            ParamBrisiParal(NovCmd, True)

                            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                            .ExecuteNonQuery()

                            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                                DODaliOK = True
                            Else
                                DODaliOK = False
                            End If
                        End If
                    End If
                End If

                If DODaliOK = True Then
                    DODaliOK = BrisiExtraDodatno(NovCmd)
                End If

                If DODaliOK = False Then
                    If DaliGolTrans = False Then
                        Try
                            MojaTransakcija.Rollback()
                        Catch
                        End Try
                    End If
                    CistoBrisi = DODaliOK
                    Exit Function
                End If

                If DaliGolTrans = False Then MojaTransakcija.Commit()
            End With


        Catch ex As SqlException
            If DaliGolTrans = False Then
                Try
                    MojaTransakcija.Rollback()
                Catch
                End Try
            End If
            DODaliOK = False


            If ex.Number = 547 Then
                [cstr] = "PODATOKOT NE MOZE DA BIDE IZBRISAN BIDEJKI GO KORISTAT DRUGI TABELI" & vbCr & vbCr
            End If

            System.Windows.Forms.MessageBox.Show("Server:       " & ex.Server & vbCr & _
                     "Greska Broj:  " & ex.Number & vbCr & _
                     "Greska Tekst: " & [cstr] & ex.Message)
        Catch exDrugo As Exception
            If DaliGolTrans = False Then
                Try
                    MojaTransakcija.Rollback()
                Catch
                End Try
            End If
            Throw
        End Try

        ' Runs ZasebnaTransDodatnoBrisi only after an own transaction has committed.
        If DODaliOK = True AndAlso GolTrans Is Nothing Then
            DODaliOK = ZasebnaTransDodatnoBrisi()
        End If

        If DODaliOK Then
            ' Only the snapshot is taken; eSostojba and eCepnat are left as they were, so the
            ' object keeps its pre-delete state until the caller resets it.
            eBeseSostojba = eSostojba
            eBeseCepnat = eCepnat
        End If

        Return DODaliOK
    End Function

    Public Function Podigni(ByRef Sifra As String, Optional ByVal OpcPostoi As PodigniOpcii = PodigniOpcii.Postoecki, Optional ByRef NasaGreska As Greski = Nothing) As Boolean
        If KonekcijaOpc Is Nothing Then
            ' Uses KonekcijaOpc when it is set, otherwise cn.
            Podigni = Podigni(Sifra, OpcPostoi, NasaGreska, cn)
        Else
            Podigni = Podigni(Sifra, OpcPostoi, NasaGreska, KonekcijaOpc)
        End If
    End Function

    ' Functions ima isti kako ke raboti so Konekcija i bez konekcija

    Public Function Podigni(ByRef Sifra As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim NovCmd As New SqlCommand

        If (ImaKon() = False) Then Return False

        Dim SQLRead As SqlDataReader
        Dim DaliOK As Boolean


        Try
            ' An empty key fails before any database call.
            If Sifra = "" Then
                NasaGreska.Poraka = "Prazna sifra"
                Return False
            End If

            ' With a fixed state, a load is allowed only onto an undefined object, for example
            ' right after Odnovo.
            If bFiksiranaSostojba <> FiksiraniSostojbi.NeFiksiran Then
                If eSostojba <> SostDataObj.Nedefiniran Then
                    DaliOK = False
                    NasaGreska.Poraka = "Ne moze da se menuva sostojbata"
                    Return DaliOK
                End If
            End If


            ' ForsNov skips the lookup. For options that allow a missing record, the object
            ' becomes new with this key and NovaSostojba fires, but Podignav does not; Postoecki
            ' fails with "Ne postoi".
            If bForsNov = True Then

                If OpcPostoi = PodigniOpcii.PostoiNepostoi OrElse OpcPostoi = PodigniOpcii.Nepostoecki Then
                    DrugoReset()
                    DaliOK = True
                    eSostojba = SostDataObj.DefiniranNov

                    SmestiKluc(Sifra)
                    ' Nov CepnatObj 
                    MojRaise()
                Else
                    DaliOK = False
                    NasaGreska.Poraka = "Ne postoi"
                End If

                Return DaliOK
            End If

            With NovCmd
                .Connection = cnTek
                .CommandTimeout = TekParam.DefTimeOut
                .CommandType = CommandType.StoredProcedure

                ' Sifra is ByRef here and in the caller, so ParamPodigni may change the caller's
                ' key.
                ParamPodigni(NovCmd, Sifra)

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            ' SingleRow asks the provider for at most one row, and only the first row is read.
            SQLRead = NovCmd.ExecuteReader(CommandBehavior.Default + CommandBehavior.SingleRow)

            ' A missing row leads here. The reader is closed before @Greska is read, because
            ' return values of a reader command are filled in only once it is closed; a nonzero
            ' value fails without a message.
            If SQLRead.Read = False Then
                ' t.e. not exists
                SQLRead.Close()

                If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then
                    DaliOK = False
                    Return DaliOK
                End If

                If OpcPostoi = PodigniOpcii.PostoiNepostoi OrElse OpcPostoi = PodigniOpcii.Nepostoecki Then
                    If bResetirajDrugoPriNov Then
                        DrugoReset()
                    End If

                    ' A changed DefiniranOdBaza object is refused with "Ne postoi-A" instead of
                    ' being turned into a new record for a key that does not exist.
                    If eSostojba = SostDataObj.DefiniranOdBaza And eCepnat Then
                        DaliOK = False
                        NasaGreska.Poraka = "Ne postoi-A"
                    Else
                        If bFiksiranaSostojba = FiksiraniSostojbi.OdBaza Then
                            DaliOK = False
                            NasaGreska.Poraka = "Ne e dozvolen NOV podatok"
                            Return DaliOK
                        End If

                        DaliOK = True
                        eSostojba = SostDataObj.DefiniranNov

                        SmestiKluc(Sifra)

                        ' A fixed state marks the result as changed. For example,
                        ' FiksiranaSostojba Nov with a missing row gives DefiniranNov with eCepnat
                        ' True.
                        If bFiksiranaSostojba <> FiksiraniSostojbi.NeFiksiran Then eCepnat = True
                        MojRaise()
                        PodignavRaise()
                    End If
                Else
                    DaliOK = False
                    NasaGreska.Poraka = "Ne postoi"
                End If

                Return DaliOK
            End If


            ' When the row exists, the key is stored before any check, so it is set even when the
            ' load is then refused.
            SmestiKluc(Sifra)

            If (OpcPostoi = PodigniOpcii.PostoiNepostoi OrElse OpcPostoi = PodigniOpcii.Postoecki) Then
                ' A changed new object is not overwritten by an existing row; the message text is
                ' looked up under "postoi".
                If eSostojba = SostDataObj.DefiniranNov And eCepnat Then
                    SQLRead.Close()
                    DaliOK = False
                    NasaGreska.Poraka = resTek.GetStrRob("postoi")
                Else
                    If bFiksiranaSostojba = FiksiraniSostojbi.Nov Then
                        DaliOK = False
                        NasaGreska.Poraka = "Ne e dozvolena IZMENA na podatok"
                        SQLRead.Close()
                        Return DaliOK
                    End If

                    ' Fields are copied before the return value is checked, so on a nonzero code
                    ' the object holds the row data while its state stays unchanged.
                    Smesti(SQLRead, False)
                    SQLRead.Close()

                    If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then
                        DaliOK = False
                        Return DaliOK
                    End If

                    DaliOK = True
                    eSostojba = SostDataObj.DefiniranOdBaza
                    eCepnat = False

                    If bFiksiranaSostojba <> FiksiraniSostojbi.NeFiksiran Then eCepnat = True

                    ' Order after a load: the two PodigniDodatno hooks, DodatnoRaise, then
                    ' NovaSostojba and Podignav, so listeners are notified after all hooks have
                    ' run.
                    PodigniDodatno(Sifra, cnTek)
                    PodigniExtraDodatno(Sifra, cnTek)
                    DodatnoRaise()

                    MojRaise()
                    PodignavRaise()
                End If
            Else
                ' The row exists, but the option was Nepostoecki, which requires a missing record.
                SQLRead.Close()
                DaliOK = False
                NasaGreska.Poraka = resTek.GetStrRob("postoi")
            End If
        Catch ex As Exception
            ' Exceptions close the reader if it is still open, set NasaGreska.ImaException, show
            ' the error and give False.
            Try
                If SQLRead IsNot Nothing AndAlso Not SQLRead.IsClosed Then SQLRead.Close()
            Catch
            End Try
            DaliOK = False
            NasaGreska.ImaException = True
            MessageBox.Show(ex.GetBaseException().ToString & " " & ex.Message)
        End Try

        Return DaliOK
    End Function

    ' --------------------------------------------------------------------------------

    Public Function Podigni(ByVal SebePodigni As Boolean, Optional ByVal OpcPostoi As PodigniOpcii = PodigniOpcii.PostoiNepostoi, Optional ByRef NasaGreska As Greski = Nothing) As Boolean
        ' Same connection choice as the string-key overload.
        If KonekcijaOpc Is Nothing Then
            Podigni = Podigni(SebePodigni, OpcPostoi, NasaGreska, cn)
        Else
            Podigni = Podigni(SebePodigni, OpcPostoi, NasaGreska, KonekcijaOpc)
        End If
    End Function


    ' --------------------------------------------------------------------------------

    Public Function Podigni(ByVal SebePodigni As Boolean, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim NovCmd As New SqlCommand

        If (ImaKon() = False) Then Return False

        Dim SQLRead As SqlDataReader
        Dim DaliOK As Boolean


        Try
            ' A self-load needs KompletenKluc(True) to report a complete key in the object's
            ' fields.
            If SebePodigni = True Then
                If KompletenKluc(True) = False Then
                    NasaGreska.Poraka = "Prazna sifra"
                    Return False
                End If
            End If

            If bFiksiranaSostojba <> FiksiraniSostojbi.NeFiksiran Then
                If eSostojba <> SostDataObj.Nedefiniran Then
                    DaliOK = False
                    NasaGreska.Poraka = "Ne moze da se menuva sostojbata"
                    Return DaliOK
                End If
            End If


            ' The ForsNov path checks the key even when SebePodigni is False. Unlike the string
            ' overload, it stores no key and raises no Podignav.
            If bForsNov = True Then
                If KompletenKluc(True) = False Then
                    NasaGreska.Poraka = "Prazna sifra"
                    Return False
                End If

                If OpcPostoi = PodigniOpcii.PostoiNepostoi OrElse OpcPostoi = PodigniOpcii.Nepostoecki Then
                    DrugoReset()
                    DaliOK = True
                    eSostojba = SostDataObj.DefiniranNov
                    MojRaise()
                Else
                    DaliOK = False
                    NasaGreska.Poraka = "Ne postoi"
                End If

                Return DaliOK
            End If

            With NovCmd
                .Connection = cnTek
                .CommandTimeout = TekParam.DefTimeOut
                .CommandType = CommandType.StoredProcedure

                ' The key parameters come from the object itself; the rest of the flow matches the
                ' string-key Podigni.
                ParamPodigni(NovCmd, SebePodigni)

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            SQLRead = NovCmd.ExecuteReader(CommandBehavior.Default + CommandBehavior.SingleRow)

            ' As in the string overload, @Greska is read only after the reader is closed.
            If SQLRead.Read = False Then
                ' t.e. not exists
                SQLRead.Close()

                If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then
                    DaliOK = False
                    Return DaliOK
                End If

                If OpcPostoi = PodigniOpcii.PostoiNepostoi OrElse OpcPostoi = PodigniOpcii.Nepostoecki Then
                    If bResetirajDrugoPriNov Then
                        DrugoReset()
                    End If

                    ' Refuses to turn a changed database record into a new one, as in the string
                    ' overload.
                    If eSostojba = SostDataObj.DefiniranOdBaza And eCepnat Then
                        DaliOK = False
                        NasaGreska.Poraka = "Ne postoi-A"
                    Else
                        If bFiksiranaSostojba = FiksiraniSostojbi.OdBaza Then
                            DaliOK = False
                            NasaGreska.Poraka = "Ne e dozvolen NOV podatok"
                            Return DaliOK
                        End If

                        DaliOK = True
                        eSostojba = SostDataObj.DefiniranNov
                        If bFiksiranaSostojba <> FiksiraniSostojbi.NeFiksiran Then eCepnat = True
                        MojRaise()
                        PodignavRaise()
                    End If
                Else
                    DaliOK = False
                    NasaGreska.Poraka = "Ne postoi"
                End If

                Return DaliOK
            End If


            If (OpcPostoi = PodigniOpcii.PostoiNepostoi OrElse OpcPostoi = PodigniOpcii.Postoecki) Then
                If eSostojba = SostDataObj.DefiniranNov And eCepnat Then
                    SQLRead.Close()
                    DaliOK = False
                    NasaGreska.Poraka = resTek.GetStrRob("postoi")
                Else
                    If bFiksiranaSostojba = FiksiraniSostojbi.Nov Then
                        DaliOK = False
                        NasaGreska.Poraka = "Ne e dozvolena IZMENA na podatok"
                        SQLRead.Close()
                        Return DaliOK
                    End If

                    ' DaliSifra is True when SebePodigni is False.
                    Smesti(SQLRead, Not SebePodigni)
                    SQLRead.Close()

                    If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then
                        DaliOK = False
                        Return DaliOK
                    End If

                    DaliOK = True
                    eSostojba = SostDataObj.DefiniranOdBaza
                    eCepnat = False

                    If bFiksiranaSostojba <> FiksiraniSostojbi.NeFiksiran Then eCepnat = True

                    ' Besides the string-path hooks, this path also calls PodigniVoPodKlasaDodatno
                    ' before DodatnoRaise.
                    PodigniDodatno(cnTek)
                    PodigniExtraDodatno(cnTek)
                    PodigniVoPodKlasaDodatno(cnTek)
                    DodatnoRaise()

                    MojRaise()
                    PodignavRaise()
                End If
            Else
                ' The row exists, but the option requires a missing record.
                SQLRead.Close()
                DaliOK = False
                NasaGreska.Poraka = resTek.GetStrRob("postoi")
            End If
        Catch ex As Exception
            Try
                If SQLRead IsNot Nothing AndAlso Not SQLRead.IsClosed Then SQLRead.Close()
            Catch
            End Try
            DaliOK = False
            NasaGreska.ImaException = True
            MessageBox.Show(ex.GetBaseException().ToString & " " & ex.Message)
        End Try

        Return DaliOK
    End Function


    ''' <summary>
    ''' Check run before opening an own transaction. It fails with a message box if the count cannot
    ''' be read, or if one or more transactions are already open; for example, a count of 1 gives
    ''' "ima 1 aktivni transakcii".
    ''' </summary>
    Public Shared Function SlobodnoTransakcija() As Boolean
        Dim KolkuOtvoreniTransakcii As Integer

        If (ProveriBrojAktivniTransakcii(KolkuOtvoreniTransakcii) = False) Then
            MsgBox("Greska -- proverka na aktivni transkacii")
            Return False
        End If

        If (KolkuOtvoreniTransakcii >= 1) Then
            MsgBox("Greska -- ima " + KolkuOtvoreniTransakcii.ToString + " aktivni transakcii")
            Return False
        End If

        Return True
    End Function

    Public Shared Function ProveriBrojAktivniTransakcii(ByRef KolkuOtvoreniTransakcii As Integer) As Boolean

        Dim NovCmd As System.Data.SqlClient.SqlCommand
        Dim [cstr] As String

        Try
            NovCmd = New System.Data.SqlClient.SqlCommand

            [cstr] = "SP_TranCount"

            With NovCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = [cstr]

                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@AktivniTransakcii", SqlDbType.Int))
                .Parameters("@AktivniTransakcii").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If (Convert.ToInt32(.Parameters("@Greska").Value) = 0) Then
                    KolkuOtvoreniTransakcii = Konv.ObjVoInt(NovCmd.Parameters("@AktivniTransakcii").Value)
                    ProveriBrojAktivniTransakcii = True
                Else
                    ProveriBrojAktivniTransakcii = False
                End If
            End With

        Catch Ex As Exception
            ProveriBrojAktivniTransakcii = False
        End Try
    End Function

    ' --------------------------------------------------------------------------------

    Public Sub VratiPrethSostojba()
        ' Restores the pair saved by the last successful save or delete and raises NovaSostojba.
        ' Before any such call, both hold their field defaults.
        eSostojba = eBeseSostojba
        eCepnat = eBeseCepnat

        MojRaise()
    End Sub


    Public Property ImeTugaSifra() As Boolean
        Get
            Return bImeTugaSifra
        End Get
        Set(ByVal Value As Boolean)
            bImeTugaSifra = Value
        End Set
    End Property

End Class
