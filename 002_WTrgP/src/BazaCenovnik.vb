' Holds one price list under a customer code: a few header values, an array of current per-article
' rows and an array of history rows, read from and written to SQL Server through stored
' procedures. Smesti reads the header columns and PodigniDodatno reads the rows from
' sp_PreglCenovnik. Saving goes through the Dodatno hooks. A new list only inserts rows, while an
' edit first deletes every row for the code with sp_BrisiCenovnik and then inserts them all again.
' Setting Sifra_Kup loads that code. DrugPodigni makes PodigniDodatno read the rows of another
' code, while saving always writes under bSifKom.
Imports System.Data.SqlClient
Public Class BazaCenovnik
    Inherits BazaOpstObj
    'Podatoci za Cenovnikot

    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Private bSifKom As String
    ''' <summary>
    ''' Code passed to Podigni or DrugPodigni; ParamPodigni uses it only when the load is not
    ''' started by the object itself.
    ''' </summary>
    Private pSifKom As String
    Private bKojCen As String
    Private bAktiven As String
    Private bSImeVal As String
    Private bDanCeni As String
    ''' <summary>
    ''' When non-empty, PodigniDodatno reads rows of this code instead of bSifKom. Only DrugPodigni
    ''' sets it and only DrugoReset clears it.
    ''' </summary>
    Private sOdKomint As String
    ''' <summary>
    ''' Current rows, written one by one with SP_ZacuvajCenovnik.
    ''' </summary>
    Private bStavki() As StCenovnik
    ''' <summary>
    ''' Rows holding old and new values, written with SP_ZacuvajCenovnikH. PodigniDodatno never
    ''' fills this array, so it only holds what StavkiHCen was given.
    ''' </summary>
    Private bStavkiH() As StCenovnik

    Public Overrides Function InternoIme() As String
        Return "Cenovnik"
    End Function

    Protected Overloads Overrides Sub KlucReset()
        bSifKom = ""
    End Sub

    Protected Overloads Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifKom = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' ReDim to -1 gives zero-length arrays, so UBound returns -1 and the save loops in
        ' CistoDodatnoNov run zero times.
        ReDim bStavki(-1)
        ReDim bStavkiH(-1)
        bKojCen = ""
        bAktiven = ""
        bSImeVal = ""
        bDanCeni = ""
        sOdKomint = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Calls ObrabCepnat(True) even when no value changed, unlike the property setters below.
    ''' </summary>
    Public Overloads Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' The save overrides only name a command and clear its parameters; the rows themselves are
    ''' written by the Dodatno hooks through CistoDodatnoNov and DodBrs.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"

            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"


            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears parameters left on the shared command by an earlier call.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()

        End With
    End Sub

    ''' <summary>
    ''' Fails when the state is Nedefiniran or when bSifKom is empty. In the second case the message
    ''' is the resource strings nevneseno, pole and komint joined in that order. If the komint
    ''' resource returns an empty string, wPraz stays empty and the check passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        'H Cenovnikocka za sekoj artikal

        Dim wNevneseno, wPole, wPraz As String

        wNevneseno = resTek.GetStrRob("nevneseno")
        wPole = resTek.GetStrRob("pole")
        wPraz = ""

        'U slucaj da ima greska Cenovnik

        If Me.eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifKom = "" Then
            wPraz = resTek.GetStrRob("komint")
        End If


        If wPraz <> "" Then

            NasaGreska.Poraka = wNevneseno + wPole + wPraz
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reads the header columns. All of them except DanCeni are trimmed. Any read or conversion
    ''' error is shown in a message box and swallowed, so fields read before the failing column keep
    ''' their new values and later ones keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            bKojCen = CStr(Konv.ObjVoStr(sqlRead.Item("KojCenovnik"))).Trim
            bAktiven = CStr(Konv.ObjVoStr(sqlRead.Item("Aktiven"))).Trim
            bSImeVal = CStr(Konv.ObjVoStr(sqlRead.Item("SImeVal"))).Trim
            bDanCeni = CStr(Konv.ObjVoStr(sqlRead.Item("DanCeni")))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills bStavki from sp_PreglCenovnik. The reader is closed at the end but the command is left
    ''' to the caller's connection.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        'Podatoci za artiklite, TAP i kategorija 

        Dim sqlCmd As New SqlCommand
        Dim sqlReadr, IndCmd As SqlDataReader
        Dim iIndex, iInc, Ind As Integer

        ' The array starts with 21 slots (0 to 20) and grows by 100 when full. For 25 rows, index
        ' 21 raises the bound to 120, and the final ReDim trims it to 24, which leaves 25
        ' elements.
        iIndex = -1
        iInc = 20
        ReDim bStavki(iInc)

        With sqlCmd
            .Connection = cnTek
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = "sp_PreglCenovnik"
            .Parameters.Clear()
            ' A code set by DrugPodigni takes precedence over the object's own key.
            If sOdKomint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", sOdKomint))
            End If

        End With

        sqlReadr = sqlCmd.ExecuteReader


        While sqlReadr.Read
            iIndex += 1
            If iIndex > iInc Then
                iInc += 100
                ReDim Preserve bStavki(iInc)
            End If

            Ind = iIndex

            ' Cena, Popust, SpeCena and SpePopust go through Convert.ToDecimal, which throws on
            ' DBNull, so these columns must hold values. The fields after them go through Konv.
            bStavki(Ind).SifArt = Convert.ToString(sqlReadr.Item("Sifra_art"))
            bStavki(Ind).ImeArt = Convert.ToString(sqlReadr.Item("ImeArt"))
            bStavki(Ind).Cena = Convert.ToDecimal(sqlReadr.Item("Cena"))
            bStavki(Ind).Popust = Convert.ToDecimal(sqlReadr.Item("Popust"))
            bStavki(Ind).SCena = Convert.ToDecimal(sqlReadr.Item("SpeCena"))
            bStavki(Ind).SPopust = Convert.ToDecimal(sqlReadr.Item("SpePopust"))
            bStavki(Ind).PocDat = Konv.ObjVoDate(sqlReadr.Item("PocDatum"))
            bStavki(Ind).KrDat = Konv.ObjVoDate(sqlReadr.Item("KrajDatum"))
            bStavki(Ind).Tezina = Konv.ObjVoDec(sqlReadr.Item("Tezina"))
            bStavki(Ind).PopustGot = Konv.ObjVoDec(sqlReadr.Item("PopustGot"))
            bStavki(Ind).EdMera = Konv.ObjVoStr(sqlReadr.Item("Edmera"))
            bStavki(Ind).Kto = Konv.ObjVoStr(sqlReadr.Item("Kto"))
            bStavki(Ind).Nabavna = Konv.ObjVoDec(sqlReadr.Item("Nabavna"))
        End While

        sqlReadr.Close()
        ' With no rows iIndex is still -1, so the array becomes empty rather than keeping 21 blank
        ' slots.
        ReDim Preserve bStavki(iIndex)

    End Sub

    ''' <summary>
    ''' SebePodigni True means a load started by the Sifra_Kup setter, which uses bSifKom. Otherwise
    ''' the code stored in pSifKom by Podigni or DrugPodigni is used.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd
            .CommandText = "sp_PreglCenovnik"
            .Parameters.Clear()

            If SebePodigni Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifKom))
            End If

        End With

    End Sub

    ''' <summary>
    ''' A new list only inserts rows, with no delete beforehand.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        'Dali nesto sakame.

        Return DodatnoNovIzm(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                Return False
            End If
            'Nema ponovo azurirai   kaj new i kaj edit
        Else
            Return False
        End If

        Return True
    End Function
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        'For novo zacuvuvanje i novo zacuvuvanje so brishenje setap  

        Return CistoDodatnoNov(MojCmd)

    End Function

    ''' <summary>
    ''' Removing the list only runs the row delete and returns its result.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Sends each row as its own ExecuteNonQuery on the same command, clearing parameters before
    ''' each row so none carry over.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        'ova e potrebno samo pri novo zacuvuvanje
        Dim iInd, UBaza As Integer

        With MojCmd

            For iInd = 0 To UBound(bStavki)

                ' Rows whose SifArt is empty are skipped, so blank slots in the array produce no
                ' insert.
                If bStavki(iInd).SifArt <> "" Then
                    .CommandText = "SP_ZacuvajCenovnik"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
                    .Parameters.Add(New SqlParameter("@Sifra_art", bStavki(iInd).SifArt))
                    .Parameters.Add(New SqlParameter("@Cena", bStavki(iInd).Cena))
                    .Parameters.Add(New SqlParameter("@SpeCena", bStavki(iInd).SCena))
                    .Parameters.Add(New SqlParameter("@Popust", bStavki(iInd).Popust))
                    .Parameters.Add(New SqlParameter("@SpePopust", bStavki(iInd).SPopust))
                    .Parameters.Add(New SqlParameter("@PocDatum", Konv.ObjVoDate(bStavki(iInd).PocDat)))
                    .Parameters.Add(New SqlParameter("@KrajDatum", Konv.ObjVoDate(bStavki(iInd).KrDat)))
                    ' Header values are repeated on every row, so each stored row carries the
                    ' list's KojCenovnik, Aktiven, SImeVal and DanCeni.
                    .Parameters.Add(New SqlParameter("@KojCenovnik", bKojCen))
                    .Parameters.Add(New SqlParameter("@Aktiven", bAktiven))
                    ' An empty currency value is stored as NULL; otherwise the trimmed value held
                    ' by the SImeVal property is sent.
                    .Parameters.Add(New SqlParameter("@SImeVal", IIf((bSImeVal) = "", DBNull.Value, SImeVal)))
                    .Parameters.Add(New SqlParameter("@PopustGot", bStavki(iInd).PopustGot))
                    .Parameters.Add(New SqlParameter("@DanCeni", bDanCeni))
                    .ExecuteNonQuery()
                End If
            Next

            ' History rows send each value next to its Star counterpart, and take SImeVal and
            ' DanCeni from the row itself rather than from the header.
            For iInd = 0 To UBound(bStavkiH)
                If bStavkiH(iInd).SifArt <> "" Then
                    .CommandText = "SP_ZacuvajCenovnikH"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
                    .Parameters.Add(New SqlParameter("@Sifra_art", bStavkiH(iInd).SifArt))
                    .Parameters.Add(New SqlParameter("@Cena", bStavkiH(iInd).Cena))
                    .Parameters.Add(New SqlParameter("@StaraCena", bStavkiH(iInd).StaraCena))
                    .Parameters.Add(New SqlParameter("@SpeCena", bStavkiH(iInd).SCena))
                    .Parameters.Add(New SqlParameter("@StaraSpeCena", bStavkiH(iInd).StaraSCena))
                    .Parameters.Add(New SqlParameter("@Popust", bStavkiH(iInd).Popust))
                    .Parameters.Add(New SqlParameter("@StarPopust", bStavkiH(iInd).StarPopust))
                    .Parameters.Add(New SqlParameter("@SpePopust", bStavkiH(iInd).SPopust))
                    .Parameters.Add(New SqlParameter("@StarSpePopust", bStavkiH(iInd).StarSPopust))
                    .Parameters.Add(New SqlParameter("@PocDatum", Konv.ObjVoDate(bStavkiH(iInd).PocDat)))
                    .Parameters.Add(New SqlParameter("@KrajDatum", Konv.ObjVoDate(bStavkiH(iInd).KrDat)))
                    .Parameters.Add(New SqlParameter("@KojCenovnik", bKojCen))
                    .Parameters.Add(New SqlParameter("@Aktiven", bAktiven))
                    .Parameters.Add(New SqlParameter("@SImeVal", IIf(bStavkiH(iInd).SImeVal = "", DBNull.Value, bStavkiH(iInd).SImeVal)))
                    .Parameters.Add(New SqlParameter("@StarSImeVal", IIf(bStavkiH(iInd).StarSImeVal = "", DBNull.Value, bStavkiH(iInd).StarSImeVal)))
                    .Parameters.Add(New SqlParameter("@PopustGot", bStavkiH(iInd).PopustGot))
                    .Parameters.Add(New SqlParameter("@StarPopustGot", bStavkiH(iInd).StarPopustGot))
                    .Parameters.Add(New SqlParameter("@DanCeni", bStavkiH(iInd).DanCeni))
                    .Parameters.Add(New SqlParameter("@StarDanCeni", bStavkiH(iInd).StarDanCeni))

                    .ExecuteNonQuery()
                End If
            Next

        End With
        ' Returns True whenever the loops finish; an exception from ExecuteNonQuery is not caught
        ' here and reaches the caller.
        Return True
    End Function
    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        Dim Posledna As Integer
        Dim Uspeh As Boolean = False

        Try

            With MojCmd
                .CommandText = "sp_BrisiCenovnik"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
                'Ova treba da e DBNull.Value
                .Parameters.Add(New SqlParameter("@Sifra_art", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.InputOutput
                .ExecuteNonQuery()
                Posledna = Convert.ToInt32(.Parameters("@Greska").Value)
                If Posledna = 0 Then
                    Uspeh = True
                Else
                    Uspeh = False
                End If

            End With

        Catch ex As Exception
            ' Errors, including a @Greska value that cannot convert to Int32, are shown in a
            ' message box and leave Uspeh False.
            MsgBox("DodBrs: " & ex.Message)
        End Try
        Return Uspeh
    End Function

    ''' <summary>
    ''' Appends the key without clearing, so it adds to whatever parameters the command already has.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is not used: the key counts as complete exactly when bSifKom is non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        'Delovi od klucot

        If bSifKom = "" Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Loads the list stored under wSifra_Kup. Podigni(False) makes ParamPodigni use pSifKom
    ''' instead of the current key.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wSifra_Kup As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        'Vleguva so Sifra_Kup i ivadi true ako uspee se podigne


        pSifKom = wSifra_Kup

        Return Podigni(False, OpcPostoi, NasaGreska)

    End Function


    ''' <summary>
    ''' Loads the object's own key with the PostoiNepostoi option. Its error details are not
    ''' returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean

        Dim NeZask As Greski

        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NeZask)
    End Function


    ''' <summary>
    ''' Loads under wSifra_Kup and also sets sOdKomint, so PodigniDodatno reads that code's rows
    ''' until DrugoReset clears it.
    ''' </summary>
    Public Function DrugPodigni(ByRef wSifra_Kup As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        'Vleguva so sifra_Kup i izvadi true ako uspee da e podigni
        'Ako ne izvadi nasagreska

        pSifKom = wSifra_Kup
        sOdKomint = wSifra_Kup
        eCepnat = False
        Return Podigni(False, OpcPostoi, NasaGreska)

    End Function
    ''' <summary>
    ''' One article row. The Star fields hold previous values and are sent only by the history save.
    ''' </summary>
    Public Structure StCenovnik
        'Za stavki od cenovnik

        Dim SifArt As String                     'Sifra od artiklite
        Dim ImeArt As String                     'Ime od artiklite
        Dim EdMera As String                     'Edinecna mera
        Dim Cena As Decimal
        Dim StaraCena As Decimal
        Dim Popust As Decimal
        Dim StarPopust As Decimal
        Dim SCena As Decimal
        Dim StaraSCena As Decimal
        Dim SPopust As Decimal
        Dim StarSPopust As Decimal
        Dim PocDat As Date
        Dim StarPocDat As Date
        Dim KrDat As Date
        Dim StarKrDat As Date
        ''' <summary>
        ''' Tezina, Kto, Nabavna, EdMera and ImeArt are filled on load but are not sent by either
        ''' save procedure.
        ''' </summary>
        Dim Tezina As Decimal
        Dim PopustGot As Decimal
        Dim StarPopustGot As Decimal
        Dim SImeVal As String
        Dim StarSImeVal As String
        Dim DanCeni As String
        Dim StarDanCeni As String

        Dim Kto As String

        Dim Nabavna As Decimal

    End Structure

    ''' <summary>
    ''' Setting trims the value and, when it is non-empty, immediately loads that key from the
    ''' database.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Return bSifKom
        End Get
        Set(ByVal Value As String)
            bSifKom = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter copies the given elements into bStavki. It reallocates only when the lengths
    ''' differ; otherwise the existing array is overwritten in place. Structures are copied by
    ''' value, so later edits to the caller's array do not reach this object.
    ''' </summary>
    Public Property StavkiCen() As StCenovnik()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StCenovnik())
            Dim UBazna, iInd As Integer

            If Value Is Nothing Then
                bStavki = Nothing
            Else
                UBazna = UBound(Value)

                If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                    ReDim bStavki(UBazna)
                End If

                For iInd = 0 To UBazna
                    bStavki(iInd) = Value(iInd)

                Next
            End If
        End Set
    End Property
    Public Property KojCen() As String
        Get
            Return bKojCen
        End Get
        Set(ByVal Value As String)
            Dim Barana As String

            Barana = Trim(Value)
            ' Only a real change after trimming assigns the value and calls ObrabCepnat; setting "
            ' 1 " over "1" does nothing.
            If Barana <> bKojCen Then
                bKojCen = Barana
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            Dim Barana As String

            Barana = Trim(Value)
            ' Same rule as KojCen: the value is trimmed and only a change is stored and passed to
            ' ObrabCepnat.
            If Barana <> bAktiven Then
                bAktiven = Barana
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SImeVal() As String
        Get
            Return bSImeVal
        End Get
        Set(ByVal Value As String)
            Dim Barana As String

            Barana = Trim(Value)
            ' The trimmed value is what CistoDodatnoNov checks against an empty string to decide
            ' whether to send NULL.
            If Barana <> bSImeVal Then
                bSImeVal = Barana
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property DanCeni() As String
        Get
            Return bDanCeni
        End Get
        Set(ByVal Value As String)
            Dim Barana As String

            Barana = Trim(Value)
            ' Stored trimmed here, whereas Smesti stores the database value untrimmed.
            If Barana <> bDanCeni Then
                bDanCeni = Barana
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same copy rule as StavkiCen, but for the history rows saved with SP_ZacuvajCenovnikH.
    ''' </summary>
    Public Property StavkiHCen() As StCenovnik()
        Get
            Return bStavkiH
        End Get
        Set(ByVal Value As StCenovnik())
            Dim UBazna, iInd As Integer

            If Value Is Nothing Then
                bStavkiH = Nothing
            Else
                UBazna = UBound(Value)

                If bStavkiH Is Nothing OrElse Value.Length <> bStavkiH.Length Then
                    ReDim bStavkiH(UBazna)
                End If

                For iInd = 0 To UBazna
                    bStavkiH(iInd) = Value(iInd)

                Next
            End If
        End Set
    End Property


End Class
