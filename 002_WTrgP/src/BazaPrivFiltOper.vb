' Holds one privilege-filter record, keyed by user, privilege type, subtype and menu option,
' together with the item rows stored under that key. The inherited base class drives loading,
' validation, saving and deleting through the overridden hooks here. ParamPodigni and Smesti load
' the key, PodigniDodatno reads the item rows, and DodatnoNov writes them back. An edit deletes
' every row for the key and then reinserts the current items. Setting a key property reloads the
' object once user and type are both non-empty, and DodeliOdObj is raised after resets and loads.
Imports System.Data
Imports System.Data.SqlClient

Public Class BazaPrivFiltOper
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after DrugoReset, DodatnoRaise and both load paths, so listeners can refresh their
    ''' copies of the values.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Current key, sent by ParamKluc for the self-load, the delete and every item save.
    ''' </summary>
    Private bNIme_User As String
    Private bTipPrivil As String
    Private bPodTipPrivil As String
    Private bOpcMeni As String

    ''' <summary>
    ''' Item rows: an empty array after DrugoReset, and sized to the exact row count after
    ''' PodigniDodatno.
    ''' </summary>
    Private bStavki() As PrivFiltOper

    ''' <summary>
    ''' Alternate key, sent only by ParamKluc_OdParam when the base load is called with False.
    ''' </summary>
    Private pNIme_User As String
    Private pTipPrivil As String
    Private pPodTipPrivil As String
    Private pOpcMeni As String

    ''' <summary>
    ''' Filled by Smesti only when ImeTugaSifra is true; otherwise PrazniTugiSifri clears it.
    ''' </summary>
    Private tOpisTipPrivil As String

    Public Overrides Function InternoIme() As String
        Return "PrivFiltOper"
    End Function

    ''' <summary>
    ''' Clears only the key; the items are reset separately by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bNIme_User = "" : bTipPrivil = "" : bPodTipPrivil = "" : bOpcMeni = ""
    End Sub

    Private Sub PrazniTugiSifri()
        tOpisTipPrivil = ""
    End Sub

    Public Overrides Sub DrugoReset()
        ' An upper bound of -1 gives an empty array, so UBound returns -1 and the save loop runs
        ' zero times.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub


    ''' <summary>
    ''' SebePodigni True binds the current key and False binds the p fields; both helpers clear the
    ''' parameters again.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPrivFiltOper"
            .Parameters.Clear()
            If SebePodigni = True Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Makes the same ObrabCepnat(True) call the Stavki setter makes when an item changes.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' The main insert command gets only a procedure name and no parameters; the row data is
    ''' written by DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiPrivFiltOper"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Reuses one command for each item. ParamKluc clears the parameters on every pass, so each
    ''' call sends the object's own key plus the item's two values. Items with an empty user or type
    ''' are skipped, and the result is True either way. Example: with three items where the second
    ''' has an empty TipPrivil, the procedure runs twice.
    ''' </summary>
    Protected Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim Br As Integer
        With MojCmd

            For Br = 0 To UBound(bStavki)
                If bStavki(Br).NIme_User <> "" And bStavki(Br).TipPrivil <> "" Then
                    .CommandText = "sp_ZacuvajPrivFiltOper"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@ImePrivil", bStavki(Br).ImePrivil))
                    .Parameters.Add(New SqlParameter("@PrivilSodrz", bStavki(Br).PrivilSodrz))

                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function


    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function


    ''' <summary>
    ''' Deletes the rows for the current key and returns True only when the procedure returns 0. An
    ''' exception is shown in a message box and the result stays False.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim Greska As Integer
        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiPrivFiltOper"
                ParamKluc(MojCmd)
                ' Added after ParamKluc, because ParamKluc clears the collection.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                If Greska = 0 Then DodBrs = True Else DodBrs = False
            End With
        Catch ex As Exception
            MsgBox("DodBrs: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' An edit deletes and then reinserts. The delete result is ignored, so the insert runs even
    ''' when the delete reports a nonzero code.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodBrs(MojCmd)
        Return DodatnoNov(MojCmd)
    End Function


    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd)
    End Function


    ''' <summary>
    ''' Only the first missing field is reported: the user first, then the type. The message joins
    ''' the "nevneseno" and "pole" resources with the field's resource.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim LocNes As String, LocPol As String, LocGr2 As String

        LocNes = modPrv.resTek.GetStrRob("nevneseno")
        LocPol = modPrv.resTek.GetStrRob("pole")
        LocGr2 = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        With Me
            If .bNIme_User = "" Then
                LocGr2 = modPrv.resTek.GetStrRob("operator")
            ElseIf .bTipPrivil = "" Then
                LocGr2 = modPrv.resTek.GetStrRob("m-tipprivil")
            End If

        End With

        If LocGr2 <> "" Then
            NasaGreska.Poraka = LocNes + LocPol + LocGr2
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Key columns are read only when DaliSifra is true. On an exception, fields assigned before
    ''' the failure keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim PrivBr As Integer = -1
        Try
            With Me
                If DaliSifra = True Then
                    .bNIme_User = Konv.ObjVoStr(sqlRead.Item("NIme_User"))
                    .bTipPrivil = Konv.ObjVoStr(sqlRead.Item("TipPrivil"))
                    .bPodTipPrivil = Konv.ObjVoStr(sqlRead.Item("PodTipPrivil"))
                    .bOpcMeni = Konv.ObjVoStr(sqlRead.Item("OpcMeni"))

                End If

                If Me.ImeTugaSifra = True Then
                    .tOpisTipPrivil = Konv.ObjVoStr(sqlRead.Item("OpisTipPrivil"))
                Else
                    PrazniTugiSifri()
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Uses its own command on the given connection. The array starts with 21 slots (0 to 20),
    ''' grows by 100 when full and is trimmed at the end. Example: with 25 rows, the 22nd row raises
    ''' the upper bound to 120, and the final trim leaves 25 items. With no rows, the trim gives an
    ''' empty array.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim prCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim PrivBr, PrivDolz, Br As Integer

        PrivBr = -1
        PrivDolz = 20

        ReDim bStavki(PrivDolz)

        With prCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPrivFiltOper"
            ParamKluc(prCmd)
        End With

        sqlRead = prCmd.ExecuteReader

        With sqlRead
            While .Read()
                PrivBr = PrivBr + 1
                If PrivBr > PrivDolz Then
                    PrivDolz = PrivDolz + 100
                    ReDim Preserve bStavki(PrivDolz)
                End If
                Br = PrivBr
                bStavki(Br).NIme_User = Konv.ObjVoStr(.Item("NIme_User"))
                bStavki(Br).TipPrivil = Konv.ObjVoStr(.Item("TipPrivil"))
                bStavki(Br).PodTipPrivil = Konv.ObjVoStr(.Item("PodTipPrivil"))
                bStavki(Br).OpcMeni = Konv.ObjVoStr(.Item("OpcMeni"))
                bStavki(Br).ImePrivil = Konv.ObjVoStr(.Item("ImePrivil"))
                bStavki(Br).PrivilSodrz = Konv.ObjVoStr(.Item("PrivilSodrz"))

            End While
            .Close()
        End With
        ReDim Preserve bStavki(PrivBr)
    End Sub


    ''' <summary>
    ''' Clears first, so one command can be reused across calls.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@NIme_User", bNIme_User))
            .Parameters.Add(New SqlParameter("@TipPrivil", bTipPrivil))
            .Parameters.Add(New SqlParameter("@PodTipPrivil", bPodTipPrivil))
            .Parameters.Add(New SqlParameter("@OpcMeni", bOpcMeni))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@NIme_User", pNIme_User))
            .Parameters.Add(New SqlParameter("@TipPrivil", pTipPrivil))
            .Parameters.Add(New SqlParameter("@PodTipPrivil", pPodTipPrivil))
            .Parameters.Add(New SqlParameter("@OpcMeni", pOpcMeni))
        End With
    End Sub

    ''' <summary>
    ''' Only user and type are required, so subtype and option may be empty; GledajBroj is not read.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bNIme_User = "" Or _
            bTipPrivil = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Passes False, so ParamPodigni binds the p fields; the event fires whether the load succeeds
    ''' or not.
    ''' </summary>
    Public Shadows Function Podigni(ByVal OpcPostoi As WTrgP.PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    'Procedura za samopodiganje preku set na lookup property
    Private Function SebePodigni() As Boolean
        ' Used by the key setters: loads by the current key with PostoiNepostoi and discards both
        ' the result and the error details.
        Dim NasaGreska As Greski
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Public Property NIme_User() As String
        Get
            Return bNIme_User
        End Get
        Set(ByVal Value As String)
            ' Each setter reloads whenever the key is complete. Example: setting user then type
            ' triggers the first load; setting subtype and option afterwards loads once for each.
            bNIme_User = Value.Trim
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

    Public Property TipPrivil() As String
        Get
            Return bTipPrivil
        End Get
        Set(ByVal Value As String)
            bTipPrivil = Value
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

    Public Property PodTipPrivil() As String
        Get
            Return bPodTipPrivil
        End Get
        Set(ByVal Value As String)
            bPodTipPrivil = Value.Trim
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

    Public Property OpcMeni() As String
        Get
            Return bOpcMeni
        End Get
        Set(ByVal Value As String)
            bOpcMeni = Value.Trim
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Nothing clears the items. Otherwise the value is copied into a new array first. When the
    ''' length differs, bStavki is redimensioned without Preserve, so every position is compared
    ''' against a default element. ObrabCepnat(True) runs once for each differing element, so an
    ''' unchanged array triggers no call.
    ''' </summary>
    Public Property Stavki() As PrivFiltOper()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As PrivFiltOper())
            Dim Br, UBrStavki As Integer
            Dim Pomosna() As PrivFiltOper

            If Value Is Nothing Then
                bStavki = Nothing
                Return
            End If

            UBrStavki = UBound(Value)

            ReDim Pomosna(UBrStavki)
            Array.Copy(Value, Pomosna, UBrStavki + 1)

            If bStavki Is Nothing OrElse Pomosna.Length <> bStavki.Length Then
                ReDim bStavki(UBrStavki)
            End If

            For Br = 0 To UBrStavki
                If Not Pomosna(Br).Equals(bStavki(Br)) Then
                    bStavki(Br) = Pomosna(Br)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Read-only; set only through Smesti.
    ''' </summary>
    Public ReadOnly Property OpisTipPrivil() As String
        Get
            Return tOpisTipPrivil
        End Get
    End Property
End Class
