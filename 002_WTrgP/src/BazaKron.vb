' Two data objects built on BazaOpstObj handle cost records through SQL Server stored procedures.
' BazaTrosPatn holds a list of cost rows for one Sifra_Oe over a date range. It loads them with
' sp_PodigniTrosPatn and saves them by deleting the whole range through sp_BrisiTrosPatn, then
' inserting each row again through SP_ZacuvajTrosPatn. Its own save and load commands carry no
' parameters, so the real work sits in its Dodatno overrides. BazaTrosokVid is a single record
' with an integer code, a name and a type, saved through its own insert and update procedures and
' loaded or deleted through shared procedures that take the table name TROSOKVID. In both classes,
' changing a key or a field through a property setter reacts at once, by reloading or by calling
' ObrabCepnat(True).
Option Explicit On 

Imports System.Data.SqlClient

''' <summary>
''' The key is Sifra_Oe plus the PocDat..KrDat range, not a single code, which is why SmestiKluc and
''' Smesti are empty.
''' </summary>
Public Class BazaTrosPatn
    Inherits BazaOpstObj


#Region " Eventi "

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

#End Region

#Region " Struktura "

    ''' <summary>
    ''' One cost row. PocKM and KrKM stay strings because they are read with Convert.ToString and
    ''' sent back unchanged.
    ''' </summary>
    Structure StTrosPatn
        Dim Sif_Tros As String
        Dim Opis As String
        Dim Iznos As Decimal
        Dim PocKM As String
        Dim KrKM As String
        Dim Datum_Dok As Date
    End Structure

#End Region

    Private bSifra_Oe As String
    Private bPocDat As Date
    Private bKrDat As Date
    Private pSifra_Oe As String
    Private pPocDat As Date
    Private pKrDat As Date
    Private bKojCen As String
    ''' <summary>
    ''' Rows for the current key. After a load it has exactly as many elements as rows returned, and
    ''' after DrugoReset it is an empty array, not Nothing.
    ''' </summary>
    Private bStavki() As StTrosPatn

    Public Overrides Function InternoIme() As String
        Return "Trospatn"
    End Function


    Protected Overrides Sub KlucReset()
        ' The default range is the 30 days before today through today; the empty Sifra_Oe keeps
        ' KompletenKluc False until a unit is set.
        bSifra_Oe = "" : bPocDat = Date.Today.AddDays(-30) : bKrDat = Date.Today
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
    End Sub

    Public Overrides Sub DrugoReset()
        ' Clearing to an empty array keeps UBound(bStavki) at -1, so CistoDodatnoNov's loop runs
        ' zero times.
        bStavki = New StTrosPatn() {} : RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Lets callers run ObrabCepnat(True) after editing rows in place, since neither the StavkiTros
    ''' setter nor element edits through its getter call it.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' ParamNov, ParamIzm and ParamBrisi all send SP_ZacuvajNisto with no parameters; the rows
    ''' themselves are written by DodatnoNov, DodatnoIzm and DodatnoBrisi.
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

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Fails when the object is undefined or Sifra_Oe is blank. The message joins two resource
    ''' strings with the field's resource name; the dates and rows are not checked.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim ZborPole, ZborGreska, PomGreska As String
        Dim LK As Integer

        ZborPole = resTek.GetStrRob("nevneseno") : ZborGreska = resTek.GetStrRob("pole")
        PomGreska = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        If bSifra_Oe = "" Then
            PomGreska = resTek.GetStrRob("m-oe")
        End If

        If PomGreska <> "" Then
            NasaGreska.Poraka = ZborPole & ZborGreska & PomGreska
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlDataReader
        Dim i, k, Nas As Integer

        ' Nas is the index of the last filled slot, and -1 means none. The array starts with 21
        ' slots (0..20).
        Nas = -1 : k = 20 : ReDim bStavki(k)

        With MojCmd
            .Connection = cnTek : .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniTrosPatn" : .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Datum_Od", CDate(bPocDat)))
            ' The upper bound sent is the day after KrDat. DodBrs sends KrDat itself.
            .Parameters.Add(New SqlParameter("@Datum_Do", CDate(bKrDat).AddDays(1)))
        End With

        sqlRead = MojCmd.ExecuteReader()
        Do While sqlRead.Read
            Nas = Nas + 1
            ' Grows by 100 slots at a time. With 25 rows, the 22nd row makes Nas 21 > 20, so k
            ' becomes 120 (121 slots); the final ReDim trims to indices 0..24.
            If Nas > k Then
                k = k + 100 : ReDim Preserve bStavki(k)
            End If
            With bStavki(Nas)
                .Opis = Convert.ToString(sqlRead("Opis"))
                .PocKM = Convert.ToString(sqlRead("Poc_KM"))
                .KrKM = Convert.ToString(sqlRead("Kr_KM"))
                .Iznos = Convert.ToDecimal(sqlRead("Iznos"))
                .Datum_Dok = Konv.ObjVoDate(sqlRead("Datum_Dok"))
                .Sif_Tros = Konv.ObjVoStr(sqlRead("Sif_Tros"))
            End With
        Loop
        sqlRead.Close()
        ' With no rows, Nas is still -1 and ReDim Preserve bStavki(-1) leaves a zero-length array.
        ReDim Preserve bStavki(Nas)
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNisto" : .Parameters.Clear()
        End With
    End Sub


    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' An update deletes the stored rows for the key range first and re-inserts only if that delete
    ''' reported success, so a failed delete leaves the old rows untouched.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                Return False
            End If
        Else
            Return False
        End If

        Return True
    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Deleting removes only the rows for Sifra_Oe and the dates; the header command from
    ''' ParamBrisi carries nothing.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function

    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim NP As Integer

        With MojCmd

            ' Rows with a blank Sif_Tros are skipped. The result is always True: an error from
            ' ExecuteNonQuery is not caught here and goes to the caller.
            For NP = 0 To UBound(bStavki)

                If bStavki(NP).Sif_Tros <> "" Then
                    ' CommandText and the parameters are reset for every row because the same
                    ' command object is reused for each insert.
                    .CommandText = "SP_ZacuvajTrosPatn"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
                    .Parameters.Add(New SqlParameter("@Iznos", bStavki(NP).Iznos))
                    .Parameters.Add(New SqlParameter("@Opis", bStavki(NP).Opis))
                    .Parameters.Add(New SqlParameter("@Poc_Km", bStavki(NP).PocKM))
                    .Parameters.Add(New SqlParameter("@Kr_Km", bStavki(NP).KrKM))
                    .Parameters.Add(New SqlParameter("@Datum_Dok", bStavki(NP).Datum_Dok))
                    .Parameters.Add(New SqlParameter("@Sif_Tros", bStavki(NP).Sif_Tros))

                    .ExecuteNonQuery()

                End If

            Next

        End With

        Return True
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        Dim RVal As Integer
        Dim rVal2 As Boolean = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiTrosPatn" : .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
                .Parameters.Add(New SqlParameter("@Datum_Od", bPocDat))
                .Parameters.Add(New SqlParameter("@Datum_Do", bKrDat))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' The parameter with direction ReturnValue receives the procedure's RETURN value,
                ' not a result set.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery() : RVal = Convert.ToInt32(.Parameters("@Greska").Value)

                If RVal = 0 Then rVal2 = True Else rVal2 = False
            End With
        Catch ex As System.Exception
            MsgBox("DodBrs: " & ex.Message)
        End Try

        Return (rVal2)
    End Function

    ''' <summary>
    ''' Only Sifra_Oe decides whether the key is complete; the dates always hold a value, and
    ''' GledajBroj is not used.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Oe = "" Then Return False Else Return True

    End Function

    Public Overloads Function Podigni(ByRef wSifra_Oe As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

    End Function

    ''' <summary>
    ''' Reloads the current key through the base Podigni, with an option that accepts a key that
    ''' exists or does not, and discards the error details.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NG As Greski

        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NG)

    End Function

    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            ' Each of the three key setters reloads once Sifra_Oe is set, so setting Sifra_Oe and
            ' then both dates loads three times. A Nothing value throws on Trim.
            bSifra_Oe = Value.Trim()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property PocDat() As Date
        Get
            Return bPocDat
        End Get
        Set(ByVal Value As Date)
            bPocDat = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property KrDat() As Date
        Get
            Return bKrDat
        End Get
        Set(ByVal Value As Date)
            bKrDat = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so changing its elements changes this object's
    ''' rows directly.
    ''' </summary>
    Public Property StavkiTros() As StTrosPatn()
        Get
            Return bStavki
        End Get

        Set(ByVal Value As StTrosPatn())
            Dim DT As DataTable
            Dim rw As DataRow
            Dim Nas, i As Integer

            ' Nothing clears the rows instead of throwing on UBound.
            If Value Is Nothing Then
                bStavki = New StTrosPatn() {} : Exit Property
            End If

            Nas = UBound(Value)
            ' The internal array is reused when the lengths match and replaced otherwise. Since
            ' StTrosPatn is a structure, the loop copies each row by value, so later changes to
            ' the caller's array do not reach bStavki.
            If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then ReDim bStavki(Nas)


            For i = 0 To Nas
                bStavki(i) = Value(i)
            Next

        End Set
    End Property

End Class

''' <summary>
''' A single cost-type record keyed by an integer code, with a name and an optional type.
''' </summary>
Public Class BazaTrosokVid
    Inherits BazaOpstObj


#Region " Eventi "

    Public Event DodeliOdObj()

#End Region

    ''' <summary>
    ''' A value of 0 means no key; VoRed rejects it.
    ''' </summary>
    Private bSifra_trosV As Integer
    Private bImeTrosV As String
    Private bTip As String


    Public Overrides Function InternoIme() As String
        Return "TrosokVid"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_trosV = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_trosV = Sifra
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Text keys go through Konv.TxtVoInt so that the same integer key is kept whichever
        ' SmestiKluc overload is used.
        bSifra_trosV = Konv.TxtVoInt(Sifra)
    End Sub

    Public Overrides Sub DrugoReset()
        bImeTrosV = "" : bTip = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTrosokVid"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTrosokVid"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Insert and update send the same three parameters and differ only in the procedure name.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_TrosV", bSifra_trosV))
            .Parameters.Add(New SqlParameter("@ImeTrosV", bImeTrosV))
            ' A blank or spaces-only type is stored as NULL instead of an empty string.
            .Parameters.Add(New SqlParameter("@Tip", IIf(bTip.Trim = "", DBNull.Value, bTip)))
        End With
    End Sub

    ''' <summary>
    ''' Uses a shared delete procedure, picked by the table name TROSOKVID.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_trosV))
            .Parameters.Add(New SqlParameter("@Tabela", "TROSOKVID"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim VoRedGreska As Boolean = False
        Dim ZborPole, ZborGreska, PomGreska As String

        ZborPole = resTek.GetStrRob("nevneseno") : ZborGreska = resTek.GetStrRob("pole")
        PomGreska = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        ' Only the first missing field is reported: when the code is 0, a missing name is not
        ' mentioned.
        If bSifra_trosV = 0 Then
            PomGreska = resTek.GetStrRob("Sifra") : VoRedGreska = True
        ElseIf bImeTrosV = "" Then
            PomGreska = resTek.GetStrRob("Ime") : VoRedGreska = True
        End If


        If PomGreska <> "" OrElse VoRedGreska Then
            NasaGreska.Poraka = ZborPole & ZborGreska & PomGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The code is read only when DaliSifra is True; otherwise the key already set is kept. The
    ''' name is trimmed, but the type is stored as read. An error is shown in a message box and
    ''' leaves any fields assigned before it.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_trosV = Konv.ObjVoInt(sqlRead("Sifra_TrosV"))
            End If
            bImeTrosV = Konv.ObjVoStr(sqlRead("ImeTrosV")).Trim()
            bTip = Konv.ObjVoStr(sqlRead("Tip"))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Both overloads load through the shared sp_PodigniMatic by table name; the string overload
    ''' converts the text key the same way SmestiKluc does.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_TrosV As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_TrosV))
            .Parameters.Add(New SqlParameter("@Tabela", "TROSOKVID"))
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_TrosV As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", Konv.TxtVoInt(pSifra_TrosV)))
            .Parameters.Add(New SqlParameter("@Tabela", "TROSOKVID"))
        End With
    End Sub

    Public ReadOnly Property Sifra_TrosV() As Integer
        Get
            Return bSifra_trosV
        End Get
    End Property

    Public Property ImeTrosV() As String
        Get
            Return bImeTrosV
        End Get
        Set(ByVal Value As String)
            Dim PomStr As String
            PomStr = Value.Trim
            ' ObrabCepnat(True) runs only when the trimmed value really differs, so assigning the
            ' same text again does nothing.
            If PomStr <> bImeTrosV Then
                bImeTrosV = PomStr : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Tip() As String
        Get
            Return bTip
        End Get
        Set(ByVal Value As String)
            Dim PomStr As String
            PomStr = Value.Trim
            If PomStr <> bTip Then
                bTip = PomStr : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Looks up a cost type's name by code on a fresh instance that must already exist. It returns
    ''' "" for a blank code or when the load fails.
    ''' </summary>
    Public Shared Function DajIme(ByVal SifTrosV As String) As String
        Dim BazaTrosV As BazaTrosokVid
        Dim NasaGreska As Greski

        If SifTrosV.Trim = "" Then Return ""

        BazaTrosV = New BazaTrosokVid
        If BazaTrosV.Podigni(SifTrosV, PodigniOpcii.Postoecki, NasaGreska) Then
            Return BazaTrosV.ImeTrosV
        Else
            Return ""
        End If

    End Function

End Class
