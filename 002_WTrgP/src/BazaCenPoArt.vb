' Keeps the full list of per-article prices and discounts for one price type, which is held as the
' key, and loads and saves that list as one unit through stored procedures. Loading runs
' sp_PreglCenPoArt with the price type and fills the item array row by row. The base record is
' saved through SP_ZacuvajNisto with no parameters, and the rows go through the Dodatno hooks. A
' change deletes every row of the price type through sp_BrisiCenPoArt and then writes each row
' again through SP_ZacuvajCenPoArt. Setting Tip_Cena to a non-empty value starts a self-load at
' once, and DodeliOdObj is raised on reset and from DodatnoRaise.
Option Strict Off
Option Explicit On 

Public Class BazaCenPoArt
Inherits BazaOpstObj

    ''' <summary>
    ''' Each field maps one-to-one onto a column read in PodigniDodatno and a parameter of
    ''' SP_ZacuvajCenPoArt; CistoDodatnoNov does not write a row whose SifArt is empty.
    ''' </summary>
    Public Structure StCenovnik
        Dim SifArt As String
        Dim ImeArt As String
        Dim Opis As String
        Dim Cena As Decimal
        Dim Popust As Decimal
        Dim SCena As Decimal
        Dim SPopust As Decimal
        Dim PocDat As Date
        Dim KrDat As Date
    End Structure

    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Private bKojCen As String ' tip cena
    ''' <summary>
    ''' Holds the price type given to the public Podigni overload; ParamPodigni sends it instead of
    ''' bKojCen when the load is not a self-load.
    ''' </summary>
    Private pKojCen As String ' parametar za podigni
    ''' <summary>
    ''' PodigniDodatno leaves this array sized to exactly the rows read, or empty when there are
    ''' none. The StavkiCen getter hands out this same array, so edits to its elements change the
    ''' object.
    ''' </summary>
    Private bStavki() As StCenovnik



    Public Overrides Function InternoIme() As String
        InternoIme = "CenPoArt"
    End Function

    Protected Overrides Sub KlucReset()
        bKojCen = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKojCen = Sifra
    End Sub

    ''' <summary>
    ''' Empties the item list to a zero-length array rather than Nothing, so UBound gives -1 and the
    ''' save loop runs zero times; DodeliOdObj listeners are notified after the clear.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    ''' <summary>
    ''' New, change and delete all send SP_ZacuvajNisto with an empty parameter list; the rows
    ''' themselves are written by DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        MojCmd.CommandText = "SP_ZacuvajNisto"
        ParamOpst(MojCmd)
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        MojCmd.CommandText = "SP_ZacuvajNisto"
        ParamOpst(MojCmd)
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        MojCmd.CommandText = "SP_ZacuvajNisto"
        ParamOpst(MojCmd)
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        MojCmd.Parameters.Clear()
    End Sub

    ''' <summary>
    ''' Fails with "Nedefiniran" while the base state is undefined. It then fails with the resource
    ''' texts for a missing field when no price type is set. The rows themselves are not checked
    ''' here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        ' Izvrsuva bazno ogranicuvanje na poleta
        Dim sPorOsn As String
        Dim AktivnoP As String = resTek.GetStrRob("nevneseno")
        Dim ObvezenoP As String = resTek.GetStrRob("pole")
        sPorOsn = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bKojCen = "" Then
            sPorOsn = resTek.GetStrRob("m-kojcen")
        End If

        If sPorOsn <> "" Then
            NasaGreska.Poraka = AktivnoP + ObvezenoP + sPorOsn
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads all rows with its own command on the given connection. The array starts with 21 slots
    ''' (0 to 20) and grows by 100 whenever the next index passes the current upper bound.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim cmTekov As New SqlClient.SqlCommand
        Dim CitajCen As SqlClient.SqlDataReader
        Dim iStavka As Integer
        Dim iVkupno As Integer
        Dim StaviCeni As Integer
        iStavka = -1
        iVkupno = 20
        ReDim bStavki(iVkupno)
        With cmTekov
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglCenPoArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Cena", bKojCen))
        End With
        CitajCen = cmTekov.ExecuteReader
        Do While CitajCen.Read()
            iStavka += 1
            ' Example with 25 rows: the 22nd row makes iStavka 21, which exceeds 20, so the upper
            ' bound becomes 120. After the loop the array is trimmed to 24, leaving 25 elements.
            ' With no rows, iStavka stays -1 and the array ends empty.
            If iStavka > iVkupno Then
                iVkupno += 100
                ReDim Preserve bStavki(iVkupno)
            End If
            StaviCeni = iStavka
            bStavki(StaviCeni).SifArt = Convert.ToString(CitajCen.Item("Sifra_art"))

            bStavki(StaviCeni).ImeArt = Convert.ToString(CitajCen.Item("ImeArt"))

            bStavki(StaviCeni).Opis = Convert.ToString(CitajCen.Item("Opis_Cena"))
            bStavki(StaviCeni).Cena = Convert.ToDecimal(CitajCen.Item("Cena"))
            bStavki(StaviCeni).Popust = Convert.ToDecimal(CitajCen.Item("Popust"))
            bStavki(StaviCeni).SCena = Convert.ToDecimal(CitajCen.Item("SpeCena"))
            bStavki(StaviCeni).SPopust = Convert.ToDecimal(CitajCen.Item("SpePopust"))


            bStavki(StaviCeni).PocDat = Konv.ObjVoDate(CitajCen.Item("PocDatum"))
            bStavki(StaviCeni).KrDat = Konv.ObjVoDate(CitajCen.Item("KrajDatum"))

        Loop
        ' The reader is closed before the final resize so the connection is free for further
        ' commands.
        CitajCen.Close()
        ReDim Preserve bStavki(iStavka)
    End Sub

    ''' <summary>
    ''' When SebePodigni is True the current key bKojCen is sent, otherwise pKojCen; the public
    ''' Podigni overload sets both to the same value just before it loads.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            'za kursor
            .CommandText = "sp_PreglCenPoArt"
            .Parameters.Clear()
            If SebePodigni Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_Cena", bKojCen))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_Cena", pKojCen))
            End If

        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' A change replaces the stored list. DodBrs first deletes every row of the price type, and the
    ''' rows are written again only if that procedure reports success. Any failure returns False.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) Then

            If Not DodatnoNovIzm(MojCmd) Then Return False
        Else
            Return False
        End If

        Return True

    End Function
    Protected Function DodatnoNovIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function
    ''' <summary>
    ''' Deleting the object only removes its rows; the result of DodBrs is returned unchanged.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) Then
        Else
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Sends one SP_ZacuvajCenPoArt call per row on the caller's command. It clears the parameters
    ''' each time so a row carries no values from the one before. Rows with an empty SifArt are
    ''' passed over, and True is returned once the loop ends. Exceptions from ExecuteNonQuery are
    ''' not caught here.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim cmTekov As SqlClient.SqlCommand, lPom As Integer
        cmTekov = MojCmd
        For lPom = 0 To UBound(bStavki)
            If bStavki(lPom).SifArt <> "" Then

                With cmTekov
                    .CommandText = "SP_ZacuvajCenPoArt"
                    .Parameters.Clear()

                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_Cena", bKojCen))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Opis_Cena", bStavki(lPom).Opis))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art", bStavki(lPom).SifArt))


                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cena", bStavki(lPom).Cena))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SpeCena", bStavki(lPom).SCena))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Popust", bStavki(lPom).Popust))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SpePopust", bStavki(lPom).SPopust))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PocDatum", Konv.ObjVoDate(bStavki(lPom).PocDat)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KrajDatum", Konv.ObjVoDate(bStavki(lPom).KrDat)))

                    .ExecuteNonQuery()

                End With
            End If
        Next
        Return True
    End Function
    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim cmTekov As SqlClient.SqlCommand, lGreska As Integer
        Dim bUspeh As Boolean = False
        Try
            cmTekov = MojCmd
            With cmTekov
                .CommandText = "sp_BrisiCenPoArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Cena", bKojCen))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                lGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If lGreska = 0 Then
                    bUspeh = True
                Else
                    bUspeh = False
                End If
            End With
        Catch eDoc As Exception
            MsgBox("DodBrs: " & eDoc.Message)
        End Try

        Return bUspeh
    End Function

    ''' <summary>
    ''' Adds only the key parameter and does not clear the collection first, so any parameters
    ''' already on the command stay.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Cena", bKojCen))
        End With
    End Sub

    ''' <summary>
    ''' The key counts as complete as soon as a price type is set; GledajBroj is not consulted.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bKojCen = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets both the stored key and pKojCen to the given type, so the commands built in
    ''' ParamPodigni and PodigniDodatno send the same value. It then hands over to the base Podigni
    ''' with SebePodigni False.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wKojCen As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pKojCen = wKojCen
        bKojCen = wKojCen
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Self-loads by the current key with PostoiNepostoi; the error details it receives are
    ''' discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function


    Public Property Tip_Cena() As String
        Get
            Tip_Cena = bKojCen
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before it is stored, so "  A " and "A" give the same key. A
            ' non-empty result triggers a self-load through SebePodigni.
            bKojCen = Value.Trim

            If Me.KompletenKluc(True) Then SebePodigni()

        End Set
    End Property

    Public Property StavkiCen() As StCenovnik()
        Get
            StavkiCen = bStavki
        End Get
        Set(ByVal Value As StCenovnik())
            Dim iBrojSt As Integer, iStavka As Integer
            Dim lGorna As Integer
            ' The caller's rows are copied element by element, and because StCenovnik is a
            ' structure, later changes to the caller's array do not reach this object. The
            ' internal array is reallocated only when the lengths differ, so a same-length
            ' assignment overwrites in place. Nothing sets the list to Nothing.
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                iBrojSt = UBound(Value)
                If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                    ReDim bStavki(iBrojSt)
                End If
                lGorna = UBound(Value)
                For iStavka = 0 To lGorna
                    bStavki(iStavka) = Value(iStavka)
                Next
            End If
        End Set
    End Property


End Class
