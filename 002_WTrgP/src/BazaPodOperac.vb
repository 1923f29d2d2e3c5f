Option Strict Off
Option Explicit On 

#Region " BazaPodOperac "
''' <summary>
''' Holds one named sub-operation keyed by two codes, the operation and the sub-operation. Both are
''' kept as strings and always sent as integers through ObjVoInt.
''' </summary>
Public Class BazaPodOperac
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    Private bSif_Oper As String
    Private bSif_PodOper As String
    Private bImePodOper As String

    Public Overrides Function InternoIme() As String
        InternoIme = "PodOperac"
    End Function

    Protected Overrides Sub KlucReset()
        bSif_Oper = ""
        bSif_PodOper = ""
    End Sub

    ''' <summary>
    ''' Only the operation code is filled; the sub-operation code keeps its previous value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_Oper = Sifra
    End Sub

    ''' <summary>
    ''' Clears only the name and, unlike the key setters, raises no DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImePodOper = ""
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_ZacuvajPodOperac"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_IzmeniMarkPodOperac"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_Oper", ObjVoInt(bSif_Oper)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_PodOper", ObjVoInt(bSif_PodOper)))
            ' The name is sent as given; an empty name stays an empty string, not NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImePodOper", bImePodOper))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMarkPodOperac"
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_Oper", ObjVoInt(bSif_Oper)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_PodOper", ObjVoInt(bSif_PodOper)))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        ' Za sekoe pole vneseno vo objektot posebno se javuvaat razlicni poraki za greska (vo slucaj za greska )
        ' Vo ovaa rutina treba da se navede posebna poraka za sekoe pole i brojka za greska (vo slucaj da ima greska )
        ' Prvin se zema poraka za deloven objekt, zatoa sto ke se vazi za sekoe pole od slogot posebno
        ' i potoa se dodava porakata na konkretnoto pole
        Dim nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim pole As String = resTek.GetStrRob("pole")
        Dim Polinja As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Vo ovoj slucaj kontrolata treba da odi po primarniot klvuc odnosno sifra na objekt operacija 
        If bSif_Oper = "" Then
            Polinja = resTek.GetStrRob("m-ImeAmb")
        ElseIf bSif_PodOper = "" Then
            Polinja = resTek.GetStrRob("m-SifAmb")
        End If

        If Polinja <> "" Then
            NasaGreska.Poraka = nevneseno + pole + Polinja
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Values are trimmed so they compare equal to what the trimming property setters store.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSif_Oper = ObjVoStr(sqlRead.Item("Sif_Oper")).Trim
                bSif_PodOper = ObjVoStr(sqlRead.Item("Sif_PodOper")).Trim
            End If
            bImePodOper = ObjVoStr(sqlRead.Item("ImePodOper")).Trim
        Catch err As Exception
            MsgBox(err.Message + err.Source + err.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal DaliSebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPodOperac"
            .Parameters.Clear()
            ' True loads by the object's own key; False loads by the key stored in pSif_Oper and
            ' pSif_PodOper by the public Podigni overload.
            If DaliSebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_Oper", ObjVoInt(bSif_Oper)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_PodOper", ObjVoInt(bSif_PodOper)))
        End With
    End Sub

    ''' <summary>
    ''' Holds the key given to Podigni until ParamPodigni builds the command; it does not change the
    ''' object's own key.
    ''' </summary>
    Private pSif_Oper As String
    Private pSif_PodOper As String
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_Oper", ObjVoInt(pSif_Oper)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_PodOper", ObjVoInt(pSif_PodOper)))
        End With
    End Sub
    ''' <summary>
    ''' The operation code is always required. The sub-operation code is required only when
    ''' GledajBroj is True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' vo slucaj da ima sloz kluc vo ovaa rutina treba da napisete kod za proverka dali vekje kluca/ite e/se 
        ' vnesen/i - taka sto ke proveruvate dali samo eden/samo nekoi ili pak vekje komplet kluc/evi ste vnele
        ' Namnenata na ovaa rutina/provera : Ako nema komplet kluc - se napusta podprogramot - zatoa sto nema podatok
        ' ako ima komlet kluc se pojavuvaat 2 mozni opcii:
        '            ili se treba da se napravi nov slog (vo ovoj slucaj go gleda potoa tocka-broj na sekoe pole vo kluc dali e popolneto)
        '            ili se treba podigni postoecki slog

        If bSif_Oper = "" Then Return False

        If (GledajBroj) Then
            If bSif_PodOper = "" Then Return False
        End If
        Return True
    End Function
    Public Overloads Function Podigni(ByVal wSif_Oper As String, ByVal wSif_PodOper As String, Optional ByVal OpcPostoi As PodigniOpcii = PodigniOpcii.Postoecki, Optional ByRef NasaGreska As Greski = Nothing) As Boolean
        ' These must be set before the call below, because ParamPodigni reads them when
        ' DaliSebePodigni is False.
        pSif_Oper = wSif_Oper
        pSif_PodOper = wSif_PodOper
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        ' Raised whatever the load returned, so the screen refreshes on failure too.
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' The error filled in here stays local; callers of SebePodigni see only the Boolean.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
#Region " Properties "

    Public Property Sif_Oper() As String
        Get
            Sif_Oper = bSif_Oper
        End Get
        Set(ByVal NovaVrednost As String)
            ' There is no equality check, so setting the same code again reloads once both codes
            ' are filled. Setting the codes one after the other triggers one load, after the
            ' second.
            bSif_Oper = NovaVrednost.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sif_PodOper() As String
        Get
            Sif_PodOper = bSif_PodOper
        End Get
        Set(ByVal NovaVrednost As String)
            bSif_PodOper = NovaVrednost.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property ImePodOper() As String
        Get
            ImePodOper = bImePodOper
        End Get
        Set(ByVal NovaVrednost As String)
            ' Values equal after trimming return early, so padding alone never reaches
            ' ObrabCepnat.
            Dim Temp As String = Trim(NovaVrednost)
            If Temp = bImePodOper Then
                Exit Property
            End If
            bImePodOper = Temp
            ObrabCepnat(True)
        End Set
    End Property

#End Region

End Class
#End Region
