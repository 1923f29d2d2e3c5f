' Keeps one agreement record in memory, made of header fields plus an array of item rows, and
' loads, saves and deletes it through stored procedures by overriding hooks of BazaOpstObj. The
' customer code or customer type, together with the agreement number, form the key, and ParamKluc
' adds it to every command. Header writes go through ParamNov, ParamIzm and ParamBrisi. Item rows
' are handled by DodatnoNov, DodatnoIzm and DodatnoBrisi, and a load fills the header in Smesti
' and the items in PodigniDodatno. Setting any key property reloads the record once KompletenKluc
' accepts the key. Two shared functions query agreements valid for a customer on a date, and the
' price, discount and active flag of one article under one agreement.
Imports System.Data.SqlClient
''' <summary>
''' The b fields hold the current values. bSifra_Kup, bTipKup and bDogBr are the key, the other
''' header b fields map one to one onto the parameters in ParamOpst and the columns read in Smesti,
''' and bStavki holds the item rows.
''' </summary>
Public Class BazaCenovnikDog
    Inherits BazaOpstObj

    '   Header
    Private bSifra_Kup As String
    Private pSifra_Kup As String ' privremeni promenlivi pri vlez od korisnikot
    Private bTipKup As String
    Private pTipKup As String
    Private bDogBr As String
    Private pDogBr As String

    Private bTip_Cenovnik As String  'D - dnevni, T tendenciozen, I - individualen
    ''' <summary>
    ''' Stored start and end of the agreement. CenaTendDogNajdi applies an inclusive range check of
    ''' the same kind to the dates its procedure returns.
    ''' </summary>
    Private bPocDatum As Date
    Private bKrajDatum As Date
    Private bRok_Dosp As Integer
    Private bPrioritet As Integer
    Private bAktiven As String
    Private bNaslovDok As String
    Private bOpisDog As String
    Private bSifra_Pat As Integer
    Private bIznosDog As Decimal

    '   Stavki
    Structure StCenovnikDog
        ''' <summary>
        ''' PodigniDodatno fills every field of this row. CistoDodatnoNov writes back only Rbr,
        ''' Sifra_Art, Cena, DanCena, Uces, Kolic_Dog, AktivenSta and Opis_Cena, so ImeArt, EdMera,
        ''' KatBr and ProcOsn are read-only here.
        ''' </summary>
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim EdMera As String
        Dim KatBr As String
        Dim Rbr As Integer
        Dim Cena As Decimal
        Dim DanCena As String
        Dim Uces As Decimal
        Dim Kolic_Dog As Decimal
        Dim AktivenSta As String
        Dim Opis_Cena As String
        Dim ProcOsn As Decimal
    End Structure

    ''' <summary>
    ''' Zero-based. After DrugoReset or a load with no rows it is an empty array with upper bound
    ''' -1. Only the StavkiCen setter can make it Nothing, and CistoDodatnoNov allows for that.
    ''' </summary>
    Private bStavki() As StCenovnikDog

    Public Event DodeliOdObj()
    Public Event SmenetBroj()
#Region "baza"
    Public Overrides Function InternoIme() As String
        Return "CenovnikDok"
    End Function

    ''' <summary>
    ''' Clears only the three key fields. The header and the items are reset separately in
    ''' DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
        bTipKup = ""
        bDogBr = ""
    End Sub

    ''' <summary>
    ''' Only the agreement number takes the passed code. Customer code and type keep their current
    ''' values.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bDogBr = Sifra
    End Sub

    ''' <summary>
    ''' Sets the defaults for a new record. ReDim to -1 leaves an empty, non-Nothing item array. The
    ''' strings are set to "" rather than Nothing because ParamOpst and ParamKluc call Trim on them.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        ReDim bStavki(-1)
        bTip_Cenovnik = "I"
        bPocDatum = PrvDatumGod(Now)
        bKrajDatum = Today
        bRok_Dosp = 0
        bPrioritet = 0
        bAktiven = "D"
        bNaslovDok = ""
        bOpisDog = ""
        bSifra_Pat = 0
        bIznosDog = 0
        ' Raised last, so handlers of DodeliOdObj see the reset values.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Calls ObrabCepnat(True) unconditionally, while the header setters below call it only when
    ''' the new value differs from the stored one.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
#End Region

#Region "baza cvrsta"
    ''' <summary>
    ''' Insert command: the parameters are cleared first, then 3 key parameters and 10 header
    ''' parameters are added, 13 in all.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajCenDog"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Same key and header parameters as ParamNov, sent under the update procedure name.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniCenDog"
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiCenDog"
        End With
    End Sub

    ''' <summary>
    ''' Adds the 10 header parameters. The three key parameters named in the trailing comment come
    ''' from ParamKluc, which callers add first.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd '@DogBr, @Sifra_Kup, @TipKup
            .Parameters.Add(New SqlParameter("@Tip_Cenovnik", bTip_Cenovnik.Trim))
            .Parameters.Add(New SqlParameter("@PocDatum", bPocDatum))
            .Parameters.Add(New SqlParameter("@KrajDatum", bKrajDatum))
            .Parameters.Add(New SqlParameter("@Rok_Dosp", bRok_Dosp))
            .Parameters.Add(New SqlParameter("@Prioritet", bPrioritet))
            .Parameters.Add(New SqlParameter("@Aktiven", bAktiven.Trim))
            ' A blank title, a zero Sifra_Pat and a zero IznosDog are sent as DBNull, so they
            ' reach the procedure as NULL instead of "" or 0. Example: with IznosDog = 0,
            ' @IznosDog is NULL.
            .Parameters.Add(New SqlParameter("@NaslovDok", IIf(bNaslovDok.Trim = "", DBNull.Value, bNaslovDok.Trim)))
            .Parameters.Add(New SqlParameter("@OpisDog", bOpisDog.Trim))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(bSifra_Pat = 0, DBNull.Value, bSifra_Pat)))
            .Parameters.Add(New SqlParameter("@IznosDog", IIf(bIznosDog = 0, DBNull.Value, bIznosDog)))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with a message in NasaGreska when the object is still Nedefiniran or the
    ''' agreement number is empty. The message is built from three resource strings: the "nevneseno"
    ''' text, the "pole" text and the field name.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim PorPole As String
        Dim Opis As String
        Dim Prov As String

        Opis = resTek.GetStrRob("nevneseno")
        PorPole = resTek.GetStrRob("pole")
        Prov = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bDogBr = "" Then
            Prov = resTek.GetStrRob("dogbr")
        End If

        ' Prov stays "" unless a required field was found missing, so only a filled Prov blocks
        ' the save.
        If Prov <> "" Then
            NasaGreska.Poraka = Opis + PorPole + Prov
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the header columns of the current reader row into the b fields, each converted by
    ''' Konv and trimmed where it is a string.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, _
            ByVal DaliSifra As Boolean)

        Try
            bTip_Cenovnik = Konv.ObjVoStr(sqlRead("Tip_Cenovnik")).Trim
            bPocDatum = Konv.ObjVoDate(sqlRead("PocDatum"))
            bKrajDatum = Konv.ObjVoDate(sqlRead("KrajDatum"))
            bRok_Dosp = Konv.ObjVoInt(sqlRead("Rok_Dosp"))
            bPrioritet = Konv.ObjVoInt(sqlRead("Prioritet"))
            bAktiven = Konv.ObjVoStr(sqlRead("Aktiven")).Trim
            bNaslovDok = Konv.ObjVoStr(sqlRead("NaslovDok")).Trim
            bOpisDog = Konv.ObjVoStr(sqlRead("OpisDog")).Trim
            bSifra_Pat = Konv.ObjVoInt(sqlRead("Sifra_Pat"))
            bIznosDog = Konv.ObjVoDec(sqlRead("IznosDog"))
        Catch ex As Exception
            ' The exception is shown and swallowed. Fields assigned before the failing column keep
            ' their new values, and later ones keep their old values.
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

#End Region

#Region "baza spojuvanje"
    ''' <summary>
    ''' Load command for the header: the parameters are cleared and only the three key parameters
    ''' are sent.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, _
            ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniCenDog"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Reads all item rows for the key into bStavki, using its own command on the passed
    ''' connection.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        'bStavki

        Dim MojCmd As New SqlClient.SqlCommand
        Dim PocetniNaStav As Integer = -1
        Dim PocetniGol As Integer = 20
        Dim MojRead As SqlClient.SqlDataReader
        Dim Tekoven As Integer

        ' The array starts with 21 slots (0..20) and grows in steps of 100. PocetniNaStav counts
        ' the rows read so far minus one.
        ReDim bStavki(PocetniGol)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniCenDogSta"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With

        MojRead = MojCmd.ExecuteReader
        With MojRead
            Do While .Read
                PocetniNaStav += 1
                ' Example: on the 21st row the counter reaches 21, which is more than 20, so the
                ' array grows to 0..120 while keeping the rows already read.
                If PocetniNaStav > PocetniGol Then
                    PocetniGol += 100
                    ReDim Preserve bStavki(PocetniGol)
                End If

                Tekoven = PocetniNaStav
                bStavki(Tekoven).Sifra_Art = Konv.ObjVoStr(.Item("Sifra_art")).Trim
                bStavki(Tekoven).ImeArt = Konv.ObjVoStr(.Item("ImeArt")).Trim
                bStavki(Tekoven).Rbr = Konv.ObjVoInt(.Item("Rbr"))
                bStavki(Tekoven).Cena = Konv.ObjVoDec(.Item("Cena"))
                bStavki(Tekoven).DanCena = Konv.ObjVoStr(.Item("DanCena"))
                bStavki(Tekoven).Uces = Konv.ObjVoDec(.Item("Uces"))
                bStavki(Tekoven).Kolic_Dog = Konv.ObjVoDec(.Item("Kolic_Dog"))
                bStavki(Tekoven).AktivenSta = Konv.ObjVoStr(.Item("AktivenSta")).Trim
                bStavki(Tekoven).Opis_Cena = Konv.ObjVoStr(.Item("Opis_Cena")).Trim
                bStavki(Tekoven).KatBr = Konv.ObjVoStr(.Item("KatBr")).Trim
                bStavki(Tekoven).EdMera = Konv.ObjVoStr(.Item("EdMera")).Trim
                bStavki(Tekoven).ProcOsn = Konv.ObjVoDec(.Item("ProcOsn"))
            Loop
        End With
        MojRead.Close()

        ' Trims the spare slots. With 5 rows the counter is 4, so the array becomes 0..4. With no
        ' rows it stays -1 and the array becomes empty.
        ReDim Preserve bStavki(PocetniNaStav)
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) _
            As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' Deletes every stored item for the key first and then inserts the current array, so the
    ''' stored items end up matching bStavki. If the delete fails, nothing is inserted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) _
            As Boolean
        If Not DodBrs(MojCmd) Then Return False
        If Not DodatnoNovIzm(MojCmd) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Shared by insert and update. Both end by writing the items through CistoDodatnoNov.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) _
            As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Deletes the item rows for the key. The header delete itself is the ParamBrisi command.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) _
            As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function
#End Region

#Region "baza spojuvanje za cvrsto"
    ''' <summary>
    ''' Inserts each item that has an article code, reusing the caller's command. Parameters are
    ''' cleared and rebuilt for every row, so no values carry over between rows.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) _
            As Boolean
        Dim Tekov As Integer

        With MojCmd
            ' A Nothing array, which only the StavkiCen setter can produce, means there are no
            ' items to write, and that counts as success.
            If bStavki Is Nothing Then Return True
            For Tekov = 0 To UBound(bStavki)
                ' Rows with an empty article code are skipped, so they are silently dropped from
                ' the saved agreement.
                If bStavki(Tekov).Sifra_Art <> "" Then
                    .CommandText = "SP_ZacuvajCenDogSta"
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    ' The stored position comes from the Rbr field of the row, not from its index
                    ' in the array.
                    .Parameters.Add(New SqlParameter("@Rbr", bStavki(Tekov).Rbr))
                    .Parameters.Add(New SqlParameter("@Sifra_art", bStavki(Tekov).Sifra_Art))
                    .Parameters.Add(New SqlParameter("@Cena", bStavki(Tekov).Cena))
                    .Parameters.Add(New SqlParameter("@DanCena", bStavki(Tekov).DanCena))
                    .Parameters.Add(New SqlParameter("@Uces", bStavki(Tekov).Uces))
                    .Parameters.Add(New SqlParameter("@Kolic_Dog", bStavki(Tekov).Kolic_Dog))
                    .Parameters.Add(New SqlParameter("@AktivenSta", bStavki(Tekov).AktivenSta))
                    .Parameters.Add(New SqlParameter("@Opis_Cena", bStavki(Tekov).Opis_Cena))
                    .ExecuteNonQuery()
                End If
            Next

        End With

        ' Returns True whenever the loop ends. A failing ExecuteNonQuery raises an exception
        ' instead of returning False.
        Return True
    End Function

    ''' <summary>
    ''' One procedure call removes all item rows for the current key. Its result decides whether
    ''' DodatnoIzm and DodatnoBrisi continue.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim uvid As Boolean = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiCenDogSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .ExecuteNonQuery()
            End With
            uvid = True
        Catch ex As Exception
            MsgBox("DodBrs: " & ex.Message)
        End Try

        ' A failed delete shows a message box and returns False, so DodatnoIzm and DodatnoBrisi
        ' stop.
        Return uvid
    End Function


#End Region

    ''' <summary>
    ''' Adds the three key parameters to any command. An empty customer code and an empty customer
    ''' type are each replaced by a fixed literal before sending, and the agreement number is sent
    ''' trimmed as it is.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(bSifra_Kup.Trim = "", "999000", bSifra_Kup.Trim)))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(bTipKup.Trim = "", "ALL", bTipKup.Trim)))
            .Parameters.Add(New SqlParameter("@DogBr", bDogBr.Trim))
        End With

    End Sub

#Region "konstruktor"
    ''' <summary>
    ''' Requires exactly one of customer code and customer type to be filled, and, when GledajBroj
    ''' is True, a non-empty agreement number. Example: Sifra_Kup "C1", TipKup "" and DogBr "7" give
    ''' True, while both filled or both empty give False.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Kup = "" AndAlso bTipKup = "" Then Return False
        If bSifra_Kup <> "" AndAlso bTipKup <> "" Then Return False
        If GledajBroj = True Then
            If bDogBr = "" Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads by an explicit key, without the reload that the key setters trigger.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wSifra_Kup As String, ByRef wTipKup As String, _
           ByRef wDogBr As String, ByVal OpcPostoi As PodigniOpcii, _
            ByRef NasaGreska As Greski) As Boolean
        ' The inputs are held in the p fields and copied to the b fields used by ParamKluc. DodeliOdObj is
        ' raised whether or not the load succeeded.
        pSifra_Kup = wSifra_Kup
        pTipKup = wTipKup
        pDogBr = wDogBr
        bSifra_Kup = wSifra_Kup
        bTipKup = wTipKup
        bDogBr = wDogBr
        Podigni = Podigni(False, OpcPostoi, NasaGreska)  'samo zacuvuvanje, ne konstruiranje na objektot
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reloads using the key already in the b fields. Called by the three key setters with the
    ''' PostoiNepostoi option, then raises DodeliOdObj.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
#End Region

#Region "Svojstva"
    ''' <summary>
    ''' Setting any of the three key properties stores the trimmed value and reloads the whole
    ''' record at once when KompletenKluc(True) holds. Setting customer code and agreement number in
    ''' either order therefore loads once the second one arrives.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)
            bSifra_Kup = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property TipKup() As String
        Get
            TipKup = bTipKup
        End Get
        Set(ByVal Value As String)
            bTipKup = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property DogBr() As String
        Get
            DogBr = bDogBr
        End Get
        Set(ByVal Value As String)
            bDogBr = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property


    ''' <summary>
    ''' The getter returns the internal array itself, so changing its elements changes bStavki
    ''' directly.
    ''' </summary>
    Public Property StavkiCen() As StCenovnikDog()
        Get
            StavkiCen = bStavki
        End Get
        Set(ByVal Value As StCenovnikDog())
            Dim Gnov As Integer, c As Integer
            ' Setting Nothing clears the items. A non-Nothing value is copied element by element,
            ' and because StCenovnikDog is a structure, each row is copied by value.
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                Gnov = UBound(Value)
                ' Reallocates only when the length differs. Otherwise the existing array is
                ' overwritten in place. Example: an empty Value has UBound -1, so a non-empty
                ' bStavki becomes empty and the loop does not run.
                If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                    ReDim bStavki(Gnov)
                End If
                For c = 0 To Gnov
                    bStavki(c) = Value(c)
                Next
            End If
        End Set
    End Property


    ''' <summary>
    ''' Each header setter trims string input, stores it, and calls ObrabCepnat(True) only if the
    ''' value changed. Assigning the same value again leaves ObrabCepnat uncalled.
    ''' </summary>
    Public Property Tip_Cenovnik() As String
        Get
            Return bTip_Cenovnik
        End Get
        Set(ByVal Value As String)
            Dim l As String
            l = Trim(Value)
            If l <> bTip_Cenovnik Then
                bTip_Cenovnik = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PocDatum() As Date
        Get
            Return bPocDatum
        End Get
        Set(ByVal Value As Date)
            Dim l As Date
            l = Value
            If l <> bPocDatum Then
                bPocDatum = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KrajDatum() As Date
        Get
            Return bKrajDatum
        End Get
        Set(ByVal Value As Date)
            Dim l As Date
            l = Value
            If l <> bKrajDatum Then
                bKrajDatum = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Rok_Dosp() As Integer
        Get
            Return bRok_Dosp
        End Get
        Set(ByVal Value As Integer)
            Dim l As Integer
            l = Value
            If l <> bRok_Dosp Then
                bRok_Dosp = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Prioritet() As Integer
        Get
            Return bPrioritet
        End Get
        Set(ByVal Value As Integer)
            Dim l As Integer
            l = Value
            If l <> bPrioritet Then
                bPrioritet = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            Dim l As String
            l = Trim(Value)
            If l <> bAktiven Then
                bAktiven = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NaslovDok() As String
        Get
            Return bNaslovDok
        End Get
        Set(ByVal Value As String)
            Dim l As String
            l = Trim(Value)
            If l <> bNaslovDok Then
                bNaslovDok = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OpisDog() As String
        Get
            Return bOpisDog
        End Get
        Set(ByVal Value As String)
            Dim l As String
            l = Trim(Value)
            If l <> bOpisDog Then
                bOpisDog = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Pat() As Integer
        Get
            Return bSifra_Pat
        End Get
        Set(ByVal Value As Integer)
            Dim l As Integer
            l = Value
            If l <> bSifra_Pat Then
                bSifra_Pat = l
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property IznosDog() As Decimal
        Get
            Return bIznosDog
        End Get
        Set(ByVal Value As Decimal)
            Dim l As Decimal
            l = Value
            If l <> bIznosDog Then
                bIznosDog = l
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region


    'vraka cenovnici vo koi vazi dogovor vo datum
    Public Shared Function ZemiCenDogZaEdenKom(ByVal Sifra_Kup As String, _
            ByVal Datum As Date, ByVal VlIzl As String, _
            ByRef SiteDog As CenDogList()) As Boolean
        ' Lists the agreement numbers and start dates that SP_Daj_Dog_Kup returns for a customer,
        ' a date and a Tip_Cenovnik value, using the connection in cn. Only DogBr and PocDatum are
        ' filled in each CenDogList entry.
        Dim PostojatVo As Boolean = False
        Dim cmd As SqlCommand
        Dim rdr As SqlDataReader = Nothing
        Dim Tekoven As Integer
        Dim Golemina As Integer
        Dim BrDog As String
        Dim PocDat As Date

        Try
            cmd = New SqlCommand
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_Dog_Kup"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Tip_Cenovnik", VlIzl))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Sifra_Kup))
                .Parameters.Add(New SqlParameter("@Datum", Datum))
                rdr = .ExecuteReader()


                ' The result array starts at 21 slots and grows by 20 whenever Tekoven passes the
                ' current upper bound.
                Golemina = 20
                Tekoven = -1
                ReDim SiteDog(Golemina)
                Do While rdr.Read
                    PostojatVo = True
                    With rdr
                        BrDog = Konv.ObjVoStr(.Item("DogBr"))
                        PocDat = Konv.ObjVoDate(.Item("PocDatum"))
                    End With
                    Tekoven += 1
                    If Tekoven > Golemina Then
                        Golemina += 20
                        ReDim Preserve SiteDog(Golemina)
                    End If
                    With SiteDog(Tekoven)
                        .DogBr = BrDog
                        .PocDatum = PocDat
                    End With
                Loop
                ' Trims SiteDog to the rows read. With no rows Tekoven is -1, so SiteDog becomes
                ' empty and the function returns False.
                ReDim Preserve SiteDog(Tekoven)
                rdr.Close()
            End With
        Catch ex As Exception
            ' Closing is attempted in its own Try because rdr may still be Nothing if the failure
            ' came before ExecuteReader. Any error from Close is ignored.
            Try
                rdr.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try

        ' True only if at least one row was read. After an exception the message is shown and the
        ' value reflects only the rows read before the failure.
        Return PostojatVo
    End Function

    'kje ja najde cenata koja vazi za dogovor za artikl vo dadeno datum
    Public Shared Function CenaTendDogNajdi(ByVal wSifArt As String, _
            ByVal wSifKup As String, ByVal wDogBr As String, _
            ByVal wDatum As Date, ByRef wRabat As Decimal, _
            ByRef wDanCena As String, ByRef wKolic_Dog As Decimal, _
            ByRef wOpis_Cena As String, ByRef wAktiven As String, _
            ByRef wPOsn As Decimal, ByRef wNajdovZapis As Boolean, _
            ByVal wProvRealiz As String, ByRef wRealizirano As Decimal) As Decimal
        ' Calls sp_Daj_Cen_Kup_Art_Dog once with four inputs and reads eleven output parameters.
        ' It returns the price and passes discount, DanCena, base percentage, agreed quantity,
        ' price note and realised amount back through the ByRef arguments, then derives wAktiven
        ' and wNajdovZapis.
        Dim najden As Boolean = False
        Dim cena As Decimal
        wNajdovZapis = False
        Dim cmd As SqlCommand = New SqlCommand
        Dim Proc As String
        Proc = "sp_Daj_Cen_Kup_Art_Dog"

        Dim Vlez As String
        Dim Izlez As String
        Dim izPocDatum As Date
        Dim izKrajDatum As Date
        Dim Sifra_Art_Cen As String

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = Proc  'sp
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@DogBr", wDogBr))
                .Parameters.Add(New SqlParameter("@ProvRealiz", wProvRealiz))

                'realnovrednost, odnesuvanje na baza
                .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal))
                .Parameters("@cena").Direction = ParameterDirection.Output
                ' Each Decimal output has a scale set (4 for the price, 2 for discount and base
                ' percentage, 6 for the quantities) so the returned values keep those decimal
                ' places.
                .Parameters("@cena").Scale = 4

                'uces
                .Parameters.Add(New SqlParameter("@Uces", SqlDbType.Decimal))
                .Parameters("@Uces").Direction = ParameterDirection.Output
                .Parameters("@Uces").Scale = 2

                'posto na osnova
                .Parameters.Add(New SqlParameter("@POsn", SqlDbType.Decimal))
                .Parameters("@POsn").Direction = ParameterDirection.Output
                .Parameters("@POsn").Scale = 2

                'kolic_dog
                .Parameters.Add(New SqlParameter("@Kolic_Dog", SqlDbType.Decimal))
                .Parameters("@Kolic_Dog").Direction = ParameterDirection.Output
                .Parameters("@Kolic_Dog").Scale = 6

                'Realizirano
                .Parameters.Add(New SqlParameter("@Realizirano", SqlDbType.Decimal))
                .Parameters("@Realizirano").Direction = ParameterDirection.Output
                .Parameters("@Realizirano").Scale = 6

                'poc datum
                .Parameters.Add(New SqlParameter("@PocDatum", SqlDbType.DateTime))
                .Parameters("@PocDatum").Direction = ParameterDirection.Output

                'kraj datum
                .Parameters.Add(New SqlParameter("@KrajDatum", SqlDbType.DateTime))
                .Parameters("@KrajDatum").Direction = ParameterDirection.Output

                'danCena
                .Parameters.Add(New SqlParameter("@DanCena", SqlDbType.Char, 1))
                .Parameters("@DanCena").Direction = ParameterDirection.Output

                'Aktiven
                .Parameters.Add(New SqlParameter("@Aktiven", SqlDbType.Char, 1))
                .Parameters("@Aktiven").Direction = ParameterDirection.Output

                'AktivenSta
                .Parameters.Add(New SqlParameter("@AktivenSta", SqlDbType.Char, 1))
                .Parameters("@AktivenSta").Direction = ParameterDirection.Output

                'opis_Cena
                .Parameters.Add(New SqlParameter("@Opis_Cena", SqlDbType.VarChar, 30))
                .Parameters("@Opis_Cena").Direction = ParameterDirection.Output


                'Sifra_Art_Cen
                .Parameters.Add(New SqlParameter("@Sifra_Art_Cen", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_Art_Cen").Direction = ParameterDirection.Output


                .ExecuteNonQuery()

                cena = Konv.ObjVoDec(cmd.Parameters("@cena").Value)

                wRabat = Konv.ObjVoDec(cmd.Parameters("@Uces").Value)
                wDanCena = Konv.ObjVoStr(cmd.Parameters("@DanCena").Value)
                wPOsn = Konv.ObjVoDec(cmd.Parameters("@POsn").Value)
                wKolic_Dog = Konv.ObjVoDec(cmd.Parameters("@Kolic_Dog").Value)
                wOpis_Cena = Konv.ObjVoStr(cmd.Parameters("@Opis_Cena").Value)
                wRealizirano = Konv.ObjVoDec(cmd.Parameters("@Realizirano").Value)

                Vlez = Konv.ObjVoStr(cmd.Parameters("@Aktiven").Value)
                Izlez = Konv.ObjVoStr(cmd.Parameters("@AktivenSta").Value)
                izPocDatum = Konv.ObjVoDate(cmd.Parameters("@PocDatum").Value)
                izKrajDatum = Konv.ObjVoDate(cmd.Parameters("@KrajDatum").Value)

                ' "N" in either the header flag or the item flag makes the price inactive.
                ' Otherwise Konv.DefDatum marks a date the check treats as open: an open end tests
                ' only the start, an open start tests only the end, and two real dates need wDatum
                ' inside the inclusive range. Example: start on day 10, end on day 20, wDatum on
                ' day 20 gives "D", and day 21 gives "N".
                If Vlez = "N" OrElse Izlez = "N" Then
                    wAktiven = "N"
                ElseIf izKrajDatum = Konv.DefDatum Then
                    If izPocDatum = Konv.DefDatum OrElse izPocDatum <= wDatum Then
                        wAktiven = "D"
                    Else
                        wAktiven = "N"
                    End If
                ElseIf izPocDatum = Konv.DefDatum Then
                    If izKrajDatum >= wDatum Then
                        wAktiven = "D"
                    Else
                        wAktiven = "N"
                    End If
                Else
                    If wDatum >= izPocDatum AndAlso _
                            wDatum <= izKrajDatum Then
                        wAktiven = "D"
                    Else
                        wAktiven = "N"
                    End If
                End If

                ' An inactive result zeroes only the price and the discount. DanCena, POsn,
                ' Kolic_Dog, Opis_Cena and Realizirano keep the values the procedure returned.
                If wAktiven = "N" Then
                    cena = 0
                    wRabat = 0
                End If

                Sifra_Art_Cen = Konv.ObjVoStr(cmd.Parameters("@Sifra_Art_Cen").Value).Trim

                ' wNajdovZapis reports whether the procedure returned an article code, independent
                ' of whether the price is active.
                If Sifra_Art_Cen <> "" Then
                    wNajdovZapis = True
                Else
                    wNajdovZapis = False
                End If

                najden = True
            End With
        Catch ex As Exception
            najden = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

        ' If the call fails before the price is read, cena is still 0, so 0 is returned after the
        ' message. wAktiven and the other ByRef outputs keep the values they had on entry.
        Return cena

    End Function


    ''' <summary>
    ''' Entry type for ZemiCenDogZaEdenKom results. That function fills only DogBr and PocDatum.
    ''' </summary>
    Public Structure CenDogList
        Dim Sifra_Kup As String
        Dim TipKup As String
        Dim DogBr As String
        Dim PocDatum As Date
    End Structure
End Class
