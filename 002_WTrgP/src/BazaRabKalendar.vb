''' <summary>
''' Holds one calendar record keyed by a date, with one text field, and plugs it into the base
''' class's generic persistence by supplying stored-procedure names and parameters for insert,
''' update, delete and load. The base class fills commands through the Param methods, copies a read
''' row into the fields through Smesti, and checks VoRed before saving. A load uses either the
''' object's own date (when Datum is assigned) or pDatum, which the public Podigni overload sets
''' first. After each load or reset, DodeliOdObj is raised so listeners can copy the values out.
''' </summary>
Public Class BazaRabKalendar
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    Private bDatum As Date
    Private bSto As String

    ''' <summary>
    ''' Read only by ParamKluc_OdParam, so it must be set before a base load that runs with
    ''' SebePodigni False.
    ''' </summary>
    Private pDatum As Date 'parametar-datum za podigni

    Public Overrides Function InternoIme() As String
        InternoIme = "RabKalendar"
    End Function

    Protected Overrides Sub KlucReset()
        ' The key resets to today's date rather than an empty date.
        bDatum = Date.Today
    End Sub

    Public Overrides Sub DrugoReset()
        bSto = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajRabKalendar"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniRabKalendar"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first stops parameters from earlier calls piling up when the same command
            ' is reused.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Konv.ObjVoDate(bDatum)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sto", bSto))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' The date key goes to a shared delete procedure as @Sifra, with the table name
            ' telling it which table to delete from.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Konv.ObjVoDate(bDatum)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "RabKalendar"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNastani As String
        Dim sError As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        sNastani = ""

        ' A record in the undefined state is rejected before any field check.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Sto is the only required field; if it is empty, the message joins the resource strings
        ' for "not entered", "field" and the field name.
        If bSto = "" Then sNastani = resTek.GetStrRob("Ime")

        If Not sNastani = "" Then
            NasaGreska.Poraka = sError & sPole & sNastani
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' When DaliSifra is False, the current key is kept and only Sto is refreshed from
                ' the row.
                bDatum = System.Convert.ToDateTime(sqlRead.Item("Datum"))
            End If

            bSto = System.Convert.ToString(sqlRead.Item("Sto")).Trim
        Catch Ex As Exception
            ' Any exception is shown in a message box and swallowed, so a failed read does not
            ' reach the caller.
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniRabKalendar"
            .Parameters.Clear()
            ' True loads by the object's own bDatum; False loads by pDatum.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Konv.ObjVoDate(bDatum)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Konv.ObjVoDate(pDatum)))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' Because this is always True, every assignment to Datum triggers a load.
        Return True
    End Function

    Public Overloads Function Podigni(ByVal wDatum As Date, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' pDatum must be stored before the base call, because the base builds the command through
        ' ParamPodigni(False), which reads it.
        pDatum = wDatum
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        'samo go zema eden slog

        Dim Nepostoi1 As Greski
        ' The error details are discarded; only the success flag is returned.
        Dim bRez As Boolean = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Nepostoi1)
        RaiseEvent DodeliOdObj()

        Return bRez
    End Function


#Region "Svojstva"

    Public Property Datum() As Date
        Get
            Return bDatum
        End Get
        Set(ByVal Datum As Date)
            bDatum = Datum
            ' Assigning a date immediately reloads the record for that date, overwriting Sto.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sto() As String
        Get
            Sto = bSto
        End Get
        Set(ByVal Sto As String)
            Dim sVrednost As String = Trim(Sto)
            ' The value is trimmed before comparing, so " abc " over "abc" changes nothing and
            ' does not call ObrabCepnat.
            If sVrednost <> bSto Then
                bSto = sVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

End Class
