Option Explicit On 
Option Strict On

Imports System.Data.SqlClient

''' <summary>
''' Data object for one route plan, keyed by route code, start date and weekday. Its customer rows
''' in bStavki are loaded and saved one row per stored procedure call.
''' </summary>
Public Class BazaRutiPlan
    Inherits BazaOpstObj

#Region "Svojstva i atributi"

    'Klucni polinja
    Private bSifra_Pat As String
    ''' <summary>
    ''' Starts as today, and KompletenKluc never checks the date, so only the two string parts
    ''' decide whether the key is complete.
    ''' </summary>
    Private bDatum_Od As Date = Date.Today
    Private bDenOdNedela As String

    'Sekundarni polinja
    Private bStavki() As RutiPlan

    Private pSifra_Pat As String
    Private pDatum_Od As Date
    Private pDenOdNedela As String

    'RAISE EVENT
    Public Event DodeliOdObj()

#End Region

#Region "Konstruktori"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Zatvori"

#Region "Metodi overide-ani"

    Public Overrides Function InternoIme() As String
        'Ova e za oporaka na porakite pri nastanuvanje greska
        Return "RutiPlan"
    End Function

    ''' <summary>
    ''' Only the two string key parts are cleared; bDatum_Od keeps whatever value it last had.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Pat = ""
        bDenOdNedela = ""
    End Sub

    Public Overrides Sub DrugoReset()
        ' An empty array (upper bound -1), not Nothing, so loops up to UBound(bStavki) run zero
        ' times.
        ReDim bStavki(-1)

        'Dodela nastan
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Both branches add the same three key parameters, so which one runs makes no difference to
    ''' the command here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniRutiPlan"
            .Parameters.Clear()
            'KluceviPodigni
            If SebePodigni = True Then 'Ova zavisi od toa dali bazata si se podiga sebe si vo pozadina
                ParamKluc(MojCmd)
            Else 'Od nekoja druga, Objekt Baza, so pomos na Kluc2
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub DodatnoRaise()
        'Dodela nastan
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' Insert and update send only this command text and add no parameters; the customer rows are
    ''' written separately in DodatnoNov and DodatnoIzm.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiRutiPlan"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Rows with an empty Rbr or an empty Sifra_Kup are skipped. The result is True once the loop
    ''' ends, and an exception from ExecuteNonQuery is not caught here.
    ''' </summary>
    Protected Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim PromZbir As Integer
        With MojCmd

            For PromZbir = 0 To UBound(bStavki)

                If Not bStavki(PromZbir).Rbr = "" And Not bStavki(PromZbir).Sifra_Kup = "" Then
                    .CommandText = "sp_ZacuvajRutiPlan"
                    ' ParamKluc clears the collection, so each row starts from the three key
                    ' parameters with nothing left over from the previous row.
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Rbr", bStavki(PromZbir).Rbr))
                    ' Sifra_Obj, added next, is sent as DBNull when it is an empty string.
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bStavki(PromZbir).Sifra_Kup))
                    '***********************************
                    '**Dali treba da stoi ili Sql NULL**
                    '***********************************
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", _
                                    CObj(IIf(bStavki(PromZbir).Sifra_Obj = "", DBNull.Value, bStavki(PromZbir).Sifra_Obj))))

                    .ExecuteNonQuery()
                End If

            Next
        End With

        CistoDodatnoNov = True

    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean

        DodatnoNov = CistoDodatnoNov(MojCmd)

    End Function

    ''' <summary>
    ''' Deletes every row under the current key and returns True only when the procedure's return
    ''' value is 0. An exception is shown in a message box, and the result then stays False.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean

        Dim KodVrat As Integer

        DodBrs = False

        Try
            With MojCmd

                .CommandText = "sp_BrisiRutiPlan"

                ParamKluc(MojCmd)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                'Vrakja error messageBox vo slucaj na greska
                .ExecuteNonQuery()
                KodVrat = CInt(.Parameters("@Greska").Value)

                If KodVrat = 0 Then

                    DodBrs = True

                Else 'Ako ima greska, zapri go ova
                    DodBrs = False
                End If

            End With

        Catch ex As System.Exception
            MsgBox("DodBrs: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Update replaces the whole list by deleting first and then reinserting from bStavki. In the
    ''' other order the delete would remove the rows just inserted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean

        DodatnoIzm = DodBrs(MojCmd) AndAlso DodatnoNov(MojCmd)

    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean

        DodatnoBrisi = DodBrs(MojCmd)

    End Function

    ''' <summary>
    ''' Fails when the object is undefined or a key string is empty. The message is put together
    ''' from resource strings.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        Dim SeuUstvari As String 'Ova zavisi od toa dali ja gleda ova bazata SIFRA ili navistina si bara brojce.
        Dim StrNev As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        SeuUstvari = "" 'Prevzemi deka ne nema

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifra_Pat = "" Then
            SeuUstvari = resTek.GetStrRob("meni-OE")
        ElseIf bDenOdNedela = "" Then
            SeuUstvari = resTek.GetStrRob("m-denodnedela")

        End If

        If Not SeuUstvari = "" Then
            NasaGreska.Poraka = StrNev & StrPole & SeuUstvari
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Key fields are taken from the reader only when DaliSifra is set. Errors go to a message box
    ''' and are not passed on.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Dim PromZbir As Integer = -1 'Counter

        Try

            If DaliSifra Then 'Ako e ova bazata ja gledala, ne i nejzinata
                'Gi smestuvame klucni vrednostite kako glavni
                bSifra_Pat = CStr(sqlRead.Item("Sifra_Pat"))
                bDatum_Od = ObjVoDate(sqlRead.Item("Datum_Od"))
                bDenOdNedela = ObjVoStr(sqlRead.Item("DenOdNedela"))
            End If

        Catch ex As System.Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Starts with 21 slots, grows by 100 when full, then trims to the rows read. Example: for 25
    ''' rows the bound grows to 120 at row 22 and is trimmed to 24. With no rows it ends as an empty
    ''' array.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        'Tuka sodrzi se opisano dodatnito sto treba bazata si da go napravi
        'OSven osnovniot model na SQL samo za bazata. Tuka treba da se pravi
        'podigane na podstavkite
        Dim MyCmd As New SqlCommand 'Dim na lokalen cmd ob
        Dim Brojac As Integer
        Dim LimA As Integer 'Gornata granica za brojot na redovi

        Brojac = -1
        LimA = 20
        ReDim bStavki(LimA)

        With MyCmd

            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniRutiPlan"

            'Go napolnuvame so potrebnite parametri
            ParamKluc(MyCmd)

        End With

        Dim DrPom As SqlDataReader
        DrPom = MyCmd.ExecuteReader

        Do While DrPom.Read

            'Brojot treba da odi so eden pobrzo zatoa sto on zapocnuva so -1
            Brojac += 1
            'Pomosna promenliva za smestuvanje
            Dim BrNaRed As Integer

            'Ova e na pocetokot od sekoj cask, ako brojkata na redovi poveke ovde niz
            'postoevkiot broj zarad SPEED.
            If Brojac > LimA Then
                LimA += 100
                ReDim Preserve bStavki(LimA)
            End If

            BrNaRed = Brojac

            'Punenje na stavkata kluc so potokot od SQL Serverot.
            bStavki(BrNaRed).Rbr = ObjVoStr(DrPom.Item("Rbr"))
            bStavki(BrNaRed).Sifra_Kup = ObjVoStr(DrPom.Item("Sifra_Kup"))
            bStavki(BrNaRed).ImeKup = ObjVoStr(DrPom.Item("ImeKup"))
            bStavki(BrNaRed).Sifra_Obj = ObjVoStr(DrPom.Item("Sifra_Obj"))
            bStavki(BrNaRed).ImeObj = ObjVoStr(DrPom.Item("ImeObj"))
            bStavki(BrNaRed).Adresa = ObjVoStr(DrPom.Item("Adresa"))

        Loop

        'Zatvaranje na citacot.
        DrPom.Close()

        'Gi zema vistinskito nagolemava nadminuva vo paket od 100
        ReDim Preserve bStavki(Brojac)

    End Sub

    ''' <summary>
    ''' Clears first, so one command can be reused across several calls.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)

        With MojCmd

            'Da se iscisti parametar kolekcijata 
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_Pat", bSifra_Pat))
            .Parameters.Add(New SqlParameter("@Datum_Od", bDatum_Od))
            .Parameters.Add(New SqlParameter("@DenOdNedela", bDenOdNedela))
        End With

    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)

        With MojCmd

            'Da se iscisti parametar kolekcijata 
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_Pat", bSifra_Pat))
            .Parameters.Add(New SqlParameter("@Datum_Od", bDatum_Od))
            .Parameters.Add(New SqlParameter("@DenOdNedela", bDenOdNedela))
        End With

    End Sub

#End Region

    ''' <summary>
    ''' GledajBroj is not used here, and the date is not part of the check.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        'True ako e kompletiran klucot

        If bSifra_Pat = "" Or bDenOdNedela = "" Then
            KompletenKluc = False
        Else
            KompletenKluc = True
        End If

    End Function

#End Region

#Region "Podigni"

    ''' <summary>
    ''' DodeliOdObj is raised after the load whatever the load returned.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        'Dodela nastan
        RaiseEvent DodeliOdObj()
    End Function

    'Za podigni sebesi vo pozadina
    Private Function SebePodigni() As Boolean
        ' Greska only fills the ByRef argument; it is not read afterwards.
        Dim Greska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
        'Dodela nastan
        RaiseEvent DodeliOdObj()
    End Function

#End Region

#Region "Vmetnuvanje"
    '******************************************************************

    'Kluc
    Public Property Sifra_Pat() As String
        Get
            Return bSifra_Pat
        End Get
        Set(ByVal vsSifra_Pat As String)
            ' Filling the last missing key part starts a background load, which can replace
            ' bStavki.
            bSifra_Pat = vsSifra_Pat.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Datum_Od() As Date
        Get
            Datum_Od = bDatum_Od
        End Get
        Set(ByVal vdDatum_Od As Date)
            bDatum_Od = vdDatum_Od
            If KompletenKluc(True) Then SebePodigni() 'Ako se kompletiran klucot
        End Set
    End Property

    Public Property DenOdNedela() As String
        Get
            Return bDenOdNedela
        End Get
        Set(ByVal vsDenOdNedela As String)
            bDenOdNedela = vsDenOdNedela.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

#End Region

#Region "Pristapi samo do STAVKI, secondarni podaloci"

    ''' <summary>
    ''' The getter returns the internal array itself, so changes made through it do not go through
    ''' ObrabCepnat.
    ''' </summary>
    Public Property Stavki() As RutiPlan()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As RutiPlan())
            Dim PromZbir As Integer
            Dim KrajPom As Integer
            Dim KopijaStavki() As RutiPlan

            'VOID
            If Value Is Nothing Then
                ReDim bStavki(-1)
                Exit Property
            End If

            'Prvo go napravi kopijata od vistinitata i izvornata stavka
            KrajPom = UBound(Value)
            ' Nothing clears the list. An empty input has bound -1, so nothing is copied.
            ReDim KopijaStavki(KrajPom)
            Array.Copy(Value, KopijaStavki, KrajPom + 1)

            'Ako se razlikuvaat brojki na nastavki, nanovo go pravi nizot
            If bStavki Is Nothing OrElse KopijaStavki.Length <> bStavki.Length Then
                ' After the array is recreated, every element is compared against a fresh default
                ' slot.
                ReDim bStavki(KrajPom)
                ObrabCepnat(True)
            End If

            'POSLE ja zacuvuva vo objektot
            For PromZbir = 0 To KrajPom
                'Dokolku ima promena, napravi ja promena.
                If Not KopijaStavki(PromZbir).Equals(bStavki(PromZbir)) Then

                    bStavki(PromZbir) = KopijaStavki(PromZbir)

                    ' Called once for each element that differs, and once more when the length changes.
                    ObrabCepnat(True)

                End If

            Next

        End Set
    End Property

#End Region

End Class
