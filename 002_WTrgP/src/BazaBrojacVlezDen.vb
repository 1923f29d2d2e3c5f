' Maintains a record keyed by three texts (bSifra_Oe, bKapija and bBiznis_Den) that holds a count
' text and a description. Setting any key property reloads the record as soon as all three key
' parts are non-empty, so callers fill the key and then read the loaded values. Loading and
' deleting send the three key parts, with the day converted through Konv.ObjVoDate, while saving
' and updating send all five fields. The public Podigni overload stages a key in the p-fields.
' Both load routes raise DodeliOdObj after the load.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient
Public Class BazaBrojacVlezDen
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Dim bSifra_Oe, bKapija, bBiznis_Den As String
    Dim bBrVlezovi, bOpisVlez As String

    Dim pSifra_Oe, pKapija, pBiznis_Den As String


    Public Overrides Function InternoIme() As String
        Return "BrojacVlezDen"
    End Function
    ''' <summary>
    ''' Only the three key parts are cleared here; the count and description are cleared separately
    ''' in DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
        bKapija = ""
        bBiznis_Den = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bBrVlezovi = ""
        bOpisVlez = ""
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' This method does not clear the parameters itself. ParamKluc and ParamKluc_OdParam each clear
    ''' before adding, so either branch starts from an empty collection.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, _
            ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniBrojacVlezDen"
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajBrojacVlezDen"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBrojacVlezDen"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Clears the command and sends all five fields. The day text passes through Konv.ObjVoDate,
    ''' while the count and description go as plain strings.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Kapija", bKapija))
            .Parameters.Add(New SqlParameter("@Biznis_Den", Konv.ObjVoDate(bBiznis_Den)))
            .Parameters.Add(New SqlParameter("@BrVlezovi", bBrVlezovi))
            .Parameters.Add(New SqlParameter("@OpisVlez", bOpisVlez))
        End With
    End Sub
    ''' <summary>
    ''' Sends the live three-part key. ParamBrisi reuses this method, so a delete targets the
    ''' current bSifra_Oe, bKapija and bBiznis_Den.
    ''' </summary>
    Protected Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Kapija", bKapija))
            .Parameters.Add(New SqlParameter("@Biznis_Den", Konv.ObjVoDate(bBiznis_Den)))
        End With

    End Sub
    ''' <summary>
    ''' Sends the same three parameters as ParamKluc, but takes them from the staged p-fields filled
    ''' by the public Podigni overload.
    ''' </summary>
    Protected Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", pSifra_Oe))
            .Parameters.Add(New SqlParameter("@Kapija", pKapija))
            .Parameters.Add(New SqlParameter("@Biznis_Den", Konv.ObjVoDate(pBiznis_Den)))
        End With

    End Sub
    ''' <summary>
    ''' GledajBroj is not consulted; all three key parts must be non-empty. Example: Sifra_Oe "1",
    ''' Kapija "2" and Biznis_Den "" give False, so the setters do not load yet.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Oe = "" Then Return False
        If bKapija = "" Then Return False
        If bBiznis_Den = "" Then Return False

        Return True

    End Function
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiBrojacVlezDen"
            ParamKluc(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Only an undefined state and an empty bKapija are rejected. The message joins the nevneseno,
    ''' pole and m-ImePodGr resource texts in that order.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Nevnes As String = resTek.GetString("nevneseno")
        Dim PorPole As String = resTek.GetString("pole")
        Dim SoGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bKapija = "" Then
            SoGreska = resTek.GetString("m-ImePodGr")
        End If

        If SoGreska <> "" Then
            NasaGreska.Poraka = Nevnes & PorPole & SoGreska
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' DaliSifra is not consulted: every call overwrites both the key and the data from the row,
    ''' trimming each value. A failure is shown in a message box and swallowed. For example, if
    ''' reading Kapija fails, bSifra_Oe has already been replaced while the other four fields stay
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            bSifra_Oe = Konv.ObjVoStr(sqlRead("Sifra_Oe")).Trim
            bKapija = Konv.ObjVoStr(sqlRead("Kapija")).Trim
            bBiznis_Den = Konv.ObjVoStr(sqlRead("Biznis_Den")).Trim
            bBrVlezovi = Konv.ObjVoStr(sqlRead("BrVLezovi")).Trim
            bOpisVlez = Konv.ObjVoStr(sqlRead("OpisVlez")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Stages the three key parts and runs the inherited load with False, so ParamKluc_OdParam
    ''' supplies the staged key. DodeliOdObj is then raised whatever the load returned.
    ''' </summary>
    Public Overloads Function Podigni(ByRef Sifra_OE As String, ByRef Kapija As String, _
        ByVal Biznis_Den As String, _
     ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        pKapija = Kapija
        pSifra_Oe = Sifra_OE
        pBiznis_Den = Biznis_Den

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    ''' <summary>
    ''' Runs the inherited load with True, under which ParamPodigni sends the live key, then raises
    ''' DodeliOdObj even if the load failed.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)

        RaiseEvent DodeliOdObj()
    End Function
    Public Property Sifra_OE() As String
        Get
            Sifra_OE = bSifra_Oe
        End Get

        Set(ByVal Sifra As String)
            ' Each key setter reloads as soon as the key is complete. Setting Sifra_OE, Kapija and
            ' Biznis_Den in that order triggers one load, on the third setter. Changing any key
            ' part afterwards triggers another load. Assigning Nothing throws
            ' NullReferenceException from Trim.
            bSifra_Oe = Sifra.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Kapija() As String
        Get
            Kapija = bKapija
        End Get

        Set(ByVal val As String)
            bKapija = val.Trim
            If KompletenKluc(True) Then SebePodigni()

        End Set
    End Property
    Public Property Biznis_Den() As String
        Get
            Biznis_Den = bBiznis_Den
        End Get

        Set(ByVal Biz_D As String)
            bBiznis_Den = Biz_D.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property BrVlezovi() As String
        Get
            BrVlezovi = bBrVlezovi
        End Get

        Set(ByVal BrVV As String)
            ' Strings.Trim turns Nothing into "", so this setter, unlike the key setters, accepts
            ' Nothing. ObrabCepnat(True) runs only when the trimmed text differs. For example,
            ' setting " 12 " when bBrVlezovi is already "12" does nothing.
            Dim nBrVV As String = Trim(BrVV)
            If nBrVV <> bBrVlezovi Then
                bBrVlezovi = nBrVV
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property OpisVlez() As String
        Get
            OpisVlez = bOpisVlez
        End Get

        Set(ByVal OpV As String)
            ' Uses the same change check as BrVlezovi: assigning the current description again,
            ' even padded with spaces, does not call ObrabCepnat.
            Dim nOpV As String = Trim(OpV)
            If nOpV <> bOpisVlez Then
                bOpisVlez = nOpV
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
