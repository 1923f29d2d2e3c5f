' Two data objects load and save price rows through stored procedures: the first holds per-article
' cost prices for one year and month, optionally narrowed by Sifra_Podg, and the second holds
' price and discount rows for one string key. In both, setting a key property runs SebePodigni
' once KompletenKluc accepts the key, and the loaded rows land in an array exposed by a property.
' The ParamNov, ParamIzm and ParamBrisi overrides point at sp_ZacuvajNisto with no parameters, so
' the real row writes happen in the Dodatno* overrides. An edit first deletes the stored rows with
' DodBrs and then inserts every row whose article code is not empty.
Imports System.Web.HttpUtility
Imports System.Data.SqlClient
Imports System.Data

''' <summary>
''' Cost prices per article, keyed by year (bGodina) and month (bMesec) rather than by a single
''' code.
''' </summary>
Public Class BazaCenNabPoArt

    Inherits BazaOpstObj

#Region " Internal objekti "

    ''' <summary>
    ''' One article's costs for one month, split into five components; rows with an empty Sifra_Art
    ''' are skipped when saving.
    ''' </summary>
    Public Structure StaCeni
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim Godina As Integer
        Dim Mesec As Integer
        Dim Cena_Surovini As Decimal
        Dim Cena_Energ As Decimal
        Dim Cena_Amort As Decimal
        Dim Cena_Plata As Decimal
        Dim Cena_Dr As Decimal
    End Structure


#End Region

#Region " Eventi "

    ''' <summary>
    ''' Raised after a reset, after either load path and from DodatnoRaise, so listeners can re-read
    ''' StavkiCeni.
    ''' </summary>
    Public Event DodeliOdObj()

#End Region

#Region " Property-izi "

    Private bGodina As Integer
    Private bMesec As Integer
    ''' <summary>
    ''' An empty value is sent to the procedures as DBNull, which passes no filter.
    ''' </summary>
    Private bSifra_Podg As String = ""
    ''' <summary>
    ''' Nothing means no rows are held; a load with no result leaves a zero-length array instead.
    ''' </summary>
    Private bStavkiCeni() As StaCeni

#End Region

#Region " Privatni progXX "

    Public Overrides Function InternoIme() As String
        Return "CenNabPoArt"
    End Function
    ''' <summary>
    ''' Month 0 makes KompletenKluc fail, so no load runs until a month from 1 to 12 is set.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bGodina = Date.Today.Year
        bMesec = 0
    End Sub

    ''' <summary>
    ''' The key is never taken from a single code here; it only arrives through Godina and Mesec.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
    End Sub

    Public Overrides Sub DrugoReset()
        bStavkiCeni = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Deleting and saving the rows happens in DodatnoBrisi, DodatnoNov and DodatnoIzm, not through
    ''' this command text.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto" 'overriten VBX
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto" 'overriten VBX
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto" 'overriten VBX
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Uses the object's own key; ParamKluc_OdParam below uses the values passed to the public
    ''' Podigni. Both clear first, so callers add extra parameters afterwards.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Godina", bGodina))
            .Parameters.Add(New SqlParameter("@Mesec", bMesec))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Godina", pGodina))
            .Parameters.Add(New SqlParameter("@Mesec", pMesec))
        End With
    End Sub

    ''' <summary>
    ''' Runs one sp_ZacuvajCenNabPoArt call per row, each with the row's own Godina and Mesec rather
    ''' than bGodina/bMesec. For example, three rows with an empty middle code give two calls.
    ''' Nothing to save returns True, and database errors are not caught here.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        If bStavkiCeni Is Nothing Then Return True
        Dim I As Integer
        With MojCmd
            For I = 0 To UBound(bStavkiCeni)
                If bStavkiCeni(I).Sifra_Art = "" Then Continue For
                .CommandText = "sp_ZacuvajCenNabPoArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", bStavkiCeni(I).Sifra_Art))
                .Parameters.Add(New SqlParameter("@Godina", bStavkiCeni(I).Godina))
                .Parameters.Add(New SqlParameter("@Mesec", bStavkiCeni(I).Mesec))
                .Parameters.Add(New SqlParameter("@Cena_Surovini", bStavkiCeni(I).Cena_Surovini))
                .Parameters.Add(New SqlParameter("@Cena_Energ", bStavkiCeni(I).Cena_Energ))
                .Parameters.Add(New SqlParameter("@Cena_Amort", bStavkiCeni(I).Cena_Amort))
                .Parameters.Add(New SqlParameter("@Cena_Plata", bStavkiCeni(I).Cena_Plata))
                .Parameters.Add(New SqlParameter("@Cena_Dr", bStavkiCeni(I).Cena_Dr))
                .ExecuteNonQuery()
            Next I
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        Dim Greska As Integer
        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiCenNabPoArt"
                ParamOpst(MojCmd)
                .Parameters.Add( _
                    New SqlParameter( _
                        "@Sifra_Podg", IIf(bSifra_Podg = "", DBNull.Value, bSifra_Podg)))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                DodBrs = (Greska = 0)
            End With
        Catch exp As Exception
            MsgBox("DodBrs: " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' AndAlso stops the inserts when the delete fails, so rows are re-inserted only after the old
    ''' set for that key is gone.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return DodBrs(MojCmd) AndAlso DodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return DodBrs(MojCmd)
    End Function

    ''' <summary>
    ''' With SebePodigni the current key plus Sifra_Podg is sent; otherwise only pGodina/pMesec from
    ''' the Podigni overload are sent.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, _
                ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniCenNabPoArt" 'overriten VBX
            If SebePodigni Then
                ParamOpst(MojCmd)
                .Parameters.Add( _
                    New SqlParameter( _
                        "@Sifra_Podg", IIf(bSifra_Podg = "", DBNull.Value, bSifra_Podg))) 'Nemav
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand
        Dim sqlRead As SqlDataReader
        Dim Uspeh As Boolean
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniCenNabPoArt"
                If bOdParam Then ParamKluc_OdParam(MojCmd) Else ParamOpst(MojCmd)
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(bSifra_Podg = "", DBNull.Value, bSifra_Podg)))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
            End With
            sqlRead = MojCmd.ExecuteReader
            DodeliStavkiOdReader(sqlRead)
            ' The reader must be closed before an output parameter such as @Greska holds its
            ' value.
            sqlRead.Close()
            ' The procedure may leave @Greska unset (NULL); that counts as no error.
            If Konv.ObjVoInt(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Dodaj ")
                Exit Sub
            End If
        Catch exp As Exception
            Uspeh = False
            MessageBox.Show(exp.GetBaseException.ToString & " " & exp.Message)
            If Not sqlRead Is Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Starts from a zero-length array and grows it by one element per row. With no rows, TSt stays
    ''' -1 and the array stays empty rather than Nothing.
    ''' </summary>
    Private Sub DodeliStavkiOdReader( _
            ByVal sqlRead As SqlDataReader)
        Dim TSt As Integer = -1

        ReDim bStavkiCeni(-1)
        While Not sqlRead.Read = False
            TSt += 1 : ReDim Preserve bStavkiCeni(TSt)
            With bStavkiCeni(TSt)
                .Sifra_Art = Konv.ObjVoStr(sqlRead.Item("Sifra_Art"))
                .ImeArt = Konv.ObjVoStr(sqlRead.Item("ImeArt"))
                .Godina = Konv.ObjVoInt(sqlRead.Item("Godina"))
                .Mesec = Konv.ObjVoInt(sqlRead.Item("Mesec"))
                .Cena_Surovini = Konv.ObjVoDec(sqlRead.Item("Cena_Surovini"))
                .Cena_Energ = Konv.ObjVoDec(sqlRead.Item("Cena_Energ"))
                .Cena_Amort = Konv.ObjVoDec(sqlRead.Item("Cena_Amort"))
                .Cena_Plata = Konv.ObjVoDec(sqlRead.Item("Cena_Plata"))
                .Cena_Dr = Konv.ObjVoDec(sqlRead.Item("Cena_Dr"))
            End With
        End While
        ReDim Preserve bStavkiCeni(TSt)
    End Sub

    ''' <summary>
    ''' Only the undefined state is rejected; TekPol is never filled here, so the field check below
    ''' does not fire.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
        ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim strPrn As String = resTek.GetStrRob("nevneseno")
        Dim strPol As String = resTek.GetStrRob("pole")
        Dim TekPol As String

        TekPol = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If TekPol <> "" Then
            NasaGreska.Poraka = strPrn & strPol & TekPol
            Return False
        End If

        Return True
    End Function
    Protected Overrides Sub Smesti( _
            ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
        Catch exp As Exception
            MsgBox(exp.Message & exp.Source & exp.GetBaseException.ToString)
        End Try
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' GledajBroj is ignored. For example, year 2024 with month 0 fails and month 3 passes;
        ' years outside 1950 to 2050 also fail.
        If bGodina < 1950 Or bGodina > 2050 Or bMesec < 1 Or bMesec > 12 Then Return False
        Return True
    End Function


    ''' <summary>
    ''' pGodina and pMesec hold the key passed to the Podigni overload, and bOdParam is True only
    ''' while that overload's inner load runs.
    ''' </summary>
    Private pGodina As Integer
    Private pMesec As Integer
    Private bOdParam As Boolean
    ''' <summary>
    ''' Passes False so the load reads pGodina/pMesec instead of bGodina/bMesec. The flag is reset
    ''' afterwards so later self-loads use the object's own key.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Godina As Integer, ByVal Mesec As Integer, _
            ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pGodina = Godina
        pMesec = Mesec
        bOdParam = True
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        bOdParam = False
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Loads with the current key and PostoiNepostoi; the error details in NasaGreska are
    ''' discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

#End Region

#Region " Javni progXX (Get-Set) "

    Public Property Godina() As Integer
        Get
            Return bGodina
        End Get
        Set(ByVal Value As Integer)
            bGodina = Value
            ' Setting the year and then the month with a valid month already held loads twice,
            ' once per setter.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Mesec() As Integer
        Get
            Return bMesec
        End Get
        Set(ByVal Value As Integer)
            bMesec = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not reload, so set it before Godina or Mesec to get a filtered load.
    ''' </summary>
    Public Property Sifra_Podg() As String
        Get
            Return bSifra_Podg
        End Get
        Set(ByVal Value As String)
            bSifra_Podg = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the held array itself, so changes made by the caller reach the object.
    ''' The setter copies element by element and reallocates only when the lengths differ; Nothing
    ''' clears the rows.
    ''' </summary>
    Public Property StavkiCeni() As StaCeni()
        Get
            Return bStavkiCeni
        End Get
        Set(ByVal Stav() As StaCeni)
            Dim I As Integer, V As Integer
            If Stav Is Nothing Then : bStavkiCeni = Nothing : Exit Property : End If
            V = UBound(Stav)
            If bStavkiCeni Is Nothing OrElse Stav.Length <> bStavkiCeni.Length Then
                ReDim bStavkiCeni(V)
            End If

            For I = 0 To V
                bStavkiCeni(I) = Stav(I)
            Next I
        End Set
    End Property

#End Region

End Class


Public Class BazaCenKartKor
    Inherits BazaOpstObj
#Region " Enumi "
    ''' <summary>
    ''' One article's price and discount; rows with an empty SifArt are skipped when saving.
    ''' </summary>
    Public Structure StCenKartKor
        Dim SifArt As String
        Dim ImeArt As String
        Dim Cena As Decimal
        Dim Popust As Decimal
    End Structure

#End Region
#Region " Eventi "
    Public Event DodeliOdObj()
    Public Event SmenetBroj()
#End Region
#Region " Property-izi "
    Private bSifKor As String
    ''' <summary>
    ''' This is the key passed to the Podigni overload; ParamPodigni uses it when not loading by the
    ''' object's own key.
    ''' </summary>
    Private pSifKor As String
    Private bStavki() As StCenKartKor


#End Region

    Public Overrides Function InternoIme() As String
        Return "CenKartKor"
    End Function
    Protected Overrides Sub KlucReset()
        bSifKor = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifKor = Sifra
    End Sub

    ''' <summary>
    ''' Leaves a zero-length array, unlike a Nothing value, so UBound loops over it do nothing.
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
    ''' The rows themselves are written by DodatnoNov and DodatnoIzm, so this command only clears
    ''' its parameters.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto" 'overriten VBX
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto" 'overriten VBX
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto" 'overriten VBX
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        MojCmd.Parameters.Clear()
    End Sub

    ''' <summary>
    ''' Besides the undefined state, an empty key is reported through the "m-cenkartkor" resource
    ''' text.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
        ByVal cnTek As SqlConnection) As Boolean

        Dim strPrn As String = resTek.GetStrRob("nevneseno")
        Dim strPol As String = resTek.GetStrRob("pole")
        Dim TekPol As String

        TekPol = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSifKor = "" Then
            TekPol = resTek.GetStrRob("m-cenkartkor")
        End If

        If TekPol <> "" Then
            NasaGreska.Poraka = strPrn & strPol & TekPol
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, _
                ByVal DaliSifra As Boolean)
        Try
        Catch exp As Exception
            MsgBox(exp.Message & exp.Source & exp.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The array starts with 21 slots and grows by 100 whenever the row index passes Lim. It is
    ''' then trimmed to the rows read: for 25 rows, index 21 raises Lim to 120 and the final ReDim
    ''' keeps indexes 0 to 24. Zero rows leave an empty array.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim Tr As Integer, Lim As Integer
        Dim MojCmd As New SqlCommand
        Dim Citac As SqlDataReader
        Dim TekSt As Integer

        Tr = -1 : Lim = 20
        ReDim bStavki(Lim)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniCenKartKor" 'overriten VBX
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", bSifKor))
        End With
        Citac = MojCmd.ExecuteReader

        Try
            While Not Citac.Read = False
                Tr += 1
                If Tr > Lim Then
                    Lim = Lim + 100 : ReDim Preserve bStavki(Lim)
                End If
                TekSt = Tr
                bStavki(TekSt).SifArt = Convert.ToString(Citac.Item("Sifra_art"))
                bStavki(TekSt).ImeArt = Convert.ToString(Citac.Item("ImeArt"))
                bStavki(TekSt).Cena = Convert.ToDecimal(Citac.Item("Cena"))
                bStavki(TekSt).Popust = Convert.ToDecimal(Citac.Item("Popust"))
            End While
        Finally
            ' Closing in Finally keeps the connection usable even when a conversion throws; the
            ' exception itself still propagates.
            Citac.Close()
        End Try
        ReDim Preserve bStavki(Tr)
    End Sub

    ''' <summary>
    ''' The key comes from bSifKor for a self-load and from pSifKor otherwise.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, _
            ByVal SebePodigni As Boolean)

        With MojCmd
            .CommandText = "sp_PodigniCenKartKor" 'overriten VBX
            .Parameters.Clear()
            If SebePodigni Then
                .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", bSifKor))
            Else

                .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", pSifKor))
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function
    ''' <summary>
    ''' The delete must succeed before the rows are re-inserted; either failure returns False.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd) Then ' - Mi mora pred dodatnonovizmena -
            If Not DodatnoNovIzm(MojCmd) Then Return False
        Else : Return False
        End If
        Return True
    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Each row with a non-empty SifArt becomes one SP_ZacuvajCenKartKor call under the current
    ''' key. Nothing to save returns True.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim I As Integer

        If bStavki Is Nothing Then Return True
        With MojCmd
            For I = 0 To UBound(bStavki)
                If bStavki(I).SifArt = "" Then Continue For
                .CommandText = "SP_ZacuvajCenKartKor" 'overriten VBX
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", bSifKor))
                .Parameters.Add(New SqlParameter("@Sifra_art", bStavki(I).SifArt))
                .Parameters.Add(New SqlParameter("@Cena", bStavki(I).Cena))
                .Parameters.Add(New SqlParameter("@Popust", bStavki(I).Popust))
                .ExecuteNonQuery()
            Next I
        End With
        Return True
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        Dim Greska As Integer
        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiCenKartKor"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", bSifKor))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' The procedure may leave @Greska unset (NULL); that counts as no error.
                Greska = Konv.ObjVoInt(.Parameters("@Greska").Value)
                DodBrs = (Greska = 0)
            End With
        Catch exp As Exception
            MsgBox("DodBrs: " & exp.Message)
        End Try
        Return DodBrs
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKor))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifKor = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Stores the key for ParamPodigni's non-self branch; unlike the first class's overload, it
    ''' raises no DodeliOdObj itself.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wSifra_Kor As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifKor = wSifra_Kor
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function
#Region " Javni progXX (Get-Set) "

    Public Property Sifra_Kor() As String
        Get
            Return bSifKor
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before the check, so a key of only spaces counts as empty and
            ' triggers no load; a Nothing value makes Trim throw.
            bSifKor = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Same semantics as StavkiCeni: the getter shares the array, and the setter copies elements
    ''' and reallocates only on a length change.
    ''' </summary>
    Public Property StavkiCen() As StCenKartKor()
        Get
            Return bStavki
        End Get
        Set(ByVal Stav() As StCenKartKor)
            Dim I As Integer, V As Integer
            If Stav Is Nothing Then : bStavki = Nothing : Exit Property : End If
            V = UBound(Stav)
            If bStavki Is Nothing OrElse Stav.Length <> bStavki.Length Then
                ReDim bStavki(V)
            End If
            For I = 0 To V
                bStavki(I) = Stav(I)
            Next I
        End Set
    End Property

#End Region
End Class
