' Holds one record keyed by an integer internal number, with two dates, a text Broj, a
' description, six decimal amounts and a Sifra_OE code, and maps it to SQL Server stored
' procedures. The inherited base class runs loading, saving and deleting and calls these
' overrides. ParamNov, ParamIzm, ParamBrisi and the two ParamPodigni overloads fill commands,
' Smesti copies a row into the fields, and VoRed checks the record before it is saved. The field
' setters, except InterenBr, compare against the stored value and call ObrabCepnat(True) only on a
' real change.
Option Strict On
Option Explicit On 
Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class BazaKnigaTrg
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()
    Public Overrides Function InternoIme() As String
        Return "KnigaTrg"
    End Function

    ''' <summary>
    ''' Clears only the key; DrugoReset handles the remaining fields.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bInterenBr = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bInterenBr = CInt(Sifra)
    End Sub

    ''' <summary>
    ''' Dates go to today, strings to empty and all six amounts to zero before DodeliOdObj is
    ''' raised. Sifra_OE becomes empty, which VoRed rejects until it is set again.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDatum_Dok = Today
        bDatum_Knz = Today
        bBroj = ""
        bOpis = ""
        bProdVredn = CDec(0)
        bNabVred = CDec(0)
        bVkalkDan = CDec(0)
        bObvrskaDan = 0
        bVrednProd = 0
        bSifraOE = ""
        bUplata_DR = 0

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Insert and update differ only in the procedure name; both use the twelve parameters from
    ''' ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKnigaTrg"
        End With
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKnigaTrg"
        End With
        ParamOpst(MojCmd)
    End Sub

    ''' <summary>
    ''' Clears the list and sends every field, key included, by name. Sifra_OE is held as text but
    ''' passed through CInt, so it must hold a whole number; "12" is sent as 12, while a non-numeric
    ''' value throws here.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@InterenBr", bInterenBr))
            .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
            .Parameters.Add(New SqlParameter("@Datum_knz", bDatum_Knz))
            .Parameters.Add(New SqlParameter("@Broj", bBroj))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@ProdVredn", bProdVredn))
            .Parameters.Add(New SqlParameter("@VkalkDan", bVkalkDan))
            .Parameters.Add(New SqlParameter("@ObvrskaDan", bObvrskaDan))
            .Parameters.Add(New SqlParameter("@VrednProd", bVrednProd))
            .Parameters.Add(New SqlParameter("@Sifra_OE", CInt(bSifraOE)))
            .Parameters.Add(New SqlParameter("@NabVred", bNabVred))
            .Parameters.Add(New SqlParameter("@Uplata_DR", bUplata_DR))
        End With
    End Sub

    ''' <summary>
    ''' Deleting needs only the key.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKnigaTrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@InterenBr", bInterenBr))
        End With
    End Sub


    ''' <summary>
    ''' An undefined object fails at once. Otherwise Sifra_OE is the only required field, and an
    ''' empty one gives a message joined from the 'nevneseno', 'pole' and 'p-OE' resource strings.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim lokGreska As String
        Dim lokKomp As String = resTek.GetStrRob("nevneseno")
        Dim lokPole As String = resTek.GetStrRob("pole")

        lokGreska = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifraOE = "" Then lokGreska = resTek.GetStrRob("p-OE")

        If lokGreska <> "" Then
            NasaGreska.Poraka = lokKomp + lokPole + lokGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies one row into the fields through the ObjVo* helpers; DaliSifra decides whether
    ''' interenbr is also taken. If a conversion throws, the message box shows the error and the
    ''' fields after the failing one keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bInterenBr = CInt(sqlRead("interenbr"))
            End If

            bDatum_Dok = ObjVoDate(sqlRead("Datum_Dok"))
            bDatum_Knz = ObjVoDate(sqlRead("Datum_knz"))
            bBroj = ObjVoStr(sqlRead("Broj"))
            bOpis = ObjVoStr(sqlRead("opis"))
            bProdVredn = ObjVoDec(sqlRead("ProdVredn"))
            bVkalkDan = ObjVoDec(sqlRead("VkalkDan"))
            bObvrskaDan = ObjVoDec(sqlRead("ObvrskaDan"))
            bVrednProd = ObjVoDec(sqlRead("VrednProd"))
            bSifraOE = ObjVoStr(sqlRead("Sifra_OE"))
            bNabVred = ObjVoDec(sqlRead("NabVred"))
            bUplata_DR = ObjVoDec(sqlRead("Uplata_DR"))

        Catch e As Exception
            MsgBox(e.Message + e.Source + e.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With SebePodigni True the current bInterenBr is sent; otherwise pInterenBr, which the public
    ''' Podigni overload sets first.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKnigaTrg"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads by a key given as a string, which must convert with CInt; "17" is sent as 17.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pBroj As String)
        With MojCmd
            .CommandText = "sp_PodigniKnigaTrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@InterenBr", CInt(pBroj)))
        End With
    End Sub

    ''' <summary>
    ''' Adds without clearing, so it relies on ParamPodigni having cleared the list just before.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@InterenBr", CInt(bInterenBr)))
        End With
    End Sub

    ''' <summary>
    ''' Also adds without clearing; it is reached only through ParamPodigni.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@InterenBr", CInt(pInterenBr)))
        End With
    End Sub

    ''' <summary>
    ''' True only when the key is non-zero and GledajBroj is False; with GledajBroj True the result
    ''' is always False.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bInterenBr = 0 Then Return False
        If GledajBroj Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Loads by number without touching bInterenBr first: the value goes to pInterenBr and the base
    ''' class is told to use the parameter key.
    ''' </summary>
    Public Overloads Function Podigni(ByVal InterenBr As Integer, ByVal OpcPostoi As PodigniOpcii, _
        ByRef NasaGreska As Greski) As Boolean
        pInterenBr = InterenBr
        Return MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Reloads by the object's own key with PostoiNepostoi; the error detail is discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim lokGreska As Greski
        Return MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, lokGreska)
    End Function

    Private Sub SrediBroj()
    End Sub

    ''' <summary>
    ''' Next internal number on the given connection: the largest InterenBr plus one, so 99 gives
    ''' 100. An empty table returns NULL, which leaves lokBr at 0 and turns it into 1.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As SqlClient.SqlConnection) As Integer
        Dim lokCmd As SqlClient.SqlCommand
        Dim lokRead As SqlClient.SqlDataReader
        Dim lokBr As Integer = 0

        lokCmd = New SqlClient.SqlCommand
        With lokCmd
            .Connection = cnTek
            .CommandType = System.Data.CommandType.Text
            .CommandText = "SELECT MAX(InterenBr) FROM KnigaTrg"

            lokRead = .ExecuteReader
        End With

        If lokRead.Read Then
            If Not lokRead.Item(0) Is DBNull.Value Then
                lokBr = CInt(lokRead.Item(0)) + 1
            End If
        End If

        lokRead.Close()

        If lokBr = 0 Then lokBr = 1

        Return lokBr
    End Function

    Private bInterenBr As Integer
    Private bDatum_Dok As Date
    Private bDatum_Knz As Date
    Private bBroj As String
    Private bOpis As String
    Private bProdVredn As Decimal
    Private bVkalkDan As Decimal
    Private bObvrskaDan As Decimal
    Private bVrednProd As Decimal
    Private bNabVred As Decimal
    Private bSifraOE As String
    Private bUplata_DR As Decimal

    ''' <summary>
    ''' Key requested through the public Podigni overload, kept apart from bInterenBr.
    ''' </summary>
    Private pInterenBr As Integer

#Region " Properties "

    ''' <summary>
    ''' Unlike the other setters, this one stores the value without comparing it and without calling
    ''' ObrabCepnat.
    ''' </summary>
    Public Property InterenBr() As Integer
        Get
            Return bInterenBr
        End Get
        Set(ByVal Value As Integer)
            bInterenBr = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setters below follow one rule: only a value that differs from the stored one is written
    ''' and flags the object through ObrabCepnat(True), so assigning the same value again leaves the
    ''' object unflagged.
    ''' </summary>
    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Knz() As Date
        Get
            Return bDatum_Knz
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Knz Then
                bDatum_Knz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj() As String
        Get
            Return bBroj
        End Get
        Set(ByVal Value As String)
            If Value <> bBroj Then
                bBroj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VkalkDan() As Decimal
        Get
            Return bVkalkDan
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bVkalkDan Then
                bVkalkDan = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ObvrskaDan() As Decimal
        Get
            Return bObvrskaDan
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bObvrskaDan Then
                bObvrskaDan = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ProdVredn() As Decimal
        Get
            Return bProdVredn
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bProdVredn Then
                bProdVredn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VrednProd() As Decimal
        Get
            Return bVrednProd
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bVrednProd Then
                bVrednProd = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NabVred() As Decimal
        Get
            Return bNabVred
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNabVred Then
                bNabVred = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string but must hold an integer, since ParamOpst converts it with CInt before
    ''' sending it.
    ''' </summary>
    Public Property Sifra_OE() As String
        Get
            Return bSifraOE
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraOE Then
                bSifraOE = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Uplata_DR() As Decimal
        Get
            Return bUplata_DR
        End Get
        Set(ByVal Value As Decimal)
            ' Like the other setters, this one compares and calls ObrabCepnat. Changing
            ' it alone flags the object.
            If Value <> bUplata_DR Then
                bUplata_DR = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

End Class
