' Loads, saves and deletes a salesman's monthly plan by product division through stored
' procedures. The plan is a head row keyed by salesman, year and month, sent together with
' KojaPodel, plus one item row per division. The overrides are hooks for BazaOpstObj: the Param*
' methods select the head procedure, the Dodatno* methods write or delete items, and Smesti and
' PodigniDodatno fill the fields after a load. The key setters reload once the key is valid.
' ZacuvajPlanPatOdnadvor uses a private instance to write another month's plan without going
' through the mask's object.
Imports System.Data.SqlClient
''' <summary>
''' Plan na patnik po grupi na proizvodi za mesec (MaskPlanPatGrProiz): za sekoja podelba
''' (podgrupa ili Drugo1, spored KojaPodel) kolicina, neto prodazba i razlika vo cena. Klucot e
''' sifrata na patnikot (Sifra_oe), godinata i mesecot; KojaPodel ja postavuva maskata i ne se
''' brise so Odnovo.
''' </summary>
Public Class BazaPlanPatGrProiz
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Public Structure StaPlan
        Dim RbrVoPlan As Integer
        Dim Sifra_Podel As String
        Dim ImePodel As String
        Dim Kolicina As Decimal
        Dim NetoProd As Decimal
        Dim RazlCena As Decimal
    End Structure

    Private bSifra_oe As String
    Private bGodina As Integer
    Private bMesec As Integer
    ''' <summary>
    ''' Travels with every key but is not part of KompletenKluc, so a load can run while it is still
    ''' "".
    ''' </summary>
    Private bKojaPodel As String = ""
    Private bStavkiPlan() As StaPlan

    Public Overrides Function InternoIme() As String
        Return "PlanPatGrProiz"
    End Function

    ''' <summary>
    ''' KojaPodel is left as the mask set it.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bGodina = 0
        bMesec = 0
    End Sub

    Public Overrides Sub DrugoReset()
        bStavkiPlan = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Every procedure gets KojaPodel with the key, so it has to be set before the key is
    ''' completed. The collection is not cleared here.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Pat", bSifra_oe))
            .Parameters.Add(New SqlParameter("@Godina", bGodina))
            .Parameters.Add(New SqlParameter("@Mesec", bMesec))
            .Parameters.Add(New SqlParameter("@KojaPodel", bKojaPodel))
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPlanPatGrProiz"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajPlanPatGrProiz"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ' Glavata ima samo kluc, pa pri izmena se menuvaat samo stavkite.
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPlanPatGrProiz"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' One call per item on the shared command, with CommandText and the parameters rebuilt each
    ''' pass. Nothing or an empty array writes nothing. Exceptions are left to the caller; otherwise
    ''' the result is True.
    ''' </summary>
    Private Function ZacuvajStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bStavkiPlan Is Nothing Then Return True
        With MojCmd
            For i As Integer = 0 To UBound(bStavkiPlan)
                .CommandText = "sp_ZacuvajPlanPatGrProizSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Rbr", bStavkiPlan(i).RbrVoPlan))
                .Parameters.Add(New SqlParameter("@Sifra_Podel", bStavkiPlan(i).Sifra_Podel))
                .Parameters.Add(New SqlParameter("@Kolicina", bStavkiPlan(i).Kolicina))
                .Parameters.Add(New SqlParameter("@NetoProd", bStavkiPlan(i).NetoProd))
                .Parameters.Add(New SqlParameter("@RazlCena", bStavkiPlan(i).RazlCena))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Removes all items of this key and division in one call.
    ''' </summary>
    Private Function BrisiStavki(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPlanPatGrProizSta"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    ''' <summary>
    ''' Only an undefined object is rejected. Key checks are left to KompletenKluc.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The salesman comes from the Sifra_Pat column and is trimmed. KojaPodel is not
                ' read back.
                bSifra_oe = Konv.ObjVoStr(sqlRead("Sifra_Pat")).Trim
                bGodina = Konv.ObjVoInt(sqlRead("Godina"))
                bMesec = Konv.ObjVoInt(sqlRead("Mesec"))
            End If
        Catch ex As Exception
            ' A failed read is shown and swallowed.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader = Nothing
        Dim Ind As Integer = -1
        ' An empty array rather than Nothing, so a plan with no rows reads as an empty list.
        ReDim bStavkiPlan(-1)
        Try
            With pCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniPlanPatGrProizSta"
                ParamKluc(pCmd)
            End With
            sqlRead = pCmd.ExecuteReader
            Do While sqlRead.Read
                Ind += 1
                ' Grows by one slot per row, so n rows fill indices 0 to n-1.
                ReDim Preserve bStavkiPlan(Ind)
                With bStavkiPlan(Ind)
                    .RbrVoPlan = Konv.ObjVoInt(sqlRead("Rbr"))
                    .Sifra_Podel = Konv.ObjVoStr(sqlRead("Sifra_Podel")).Trim
                    .ImePodel = Konv.ObjVoStr(sqlRead("ImePodel"))
                    .Kolicina = Konv.ObjVoDec(sqlRead("Kolicina"))
                    .NetoProd = Konv.ObjVoDec(sqlRead("NetoProd"))
                    .RazlCena = Konv.ObjVoDec(sqlRead("RazlCena"))
                End With
            Loop
            sqlRead.Close()
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            ' On error the rows read so far stay in bStavkiPlan.
            If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' GledajBroj is ignored. A blank salesman, or a zero year or month, gives False, and the
    ''' setters then skip the load.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return bSifra_oe <> "" AndAlso bGodina > 0 AndAlso bMesec > 0
    End Function

    ''' <summary>
    ''' Reloads for the current key. The result and NasaGreska are not looked at.
    ''' </summary>
    Private Sub SebePodigni()
        Dim NasaGreska As Greski
        Me.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Sub

    ''' <summary>
    ''' Go zacuvuva planot so dadenite stavki za drug mesec (postoeckiot plan za toj mesec se
    ''' zamenuva).
    ''' </summary>
    Public Shared Function ZacuvajPlanPatOdnadvor(ByVal wSifra_Pat As String, ByVal wGodina As Integer, ByVal wMesec As Integer, _
                                                  ByVal wKojaPodel As String, ByVal wStavki() As StaPlan) As Boolean
        Dim Plan As New BazaPlanPatGrProiz
        Dim NasaGreska As Greski
        ' The fields are set directly, bypassing the setters, so no load runs after each part.
        ' KojaPodel goes first because it is sent with the key.
        Plan.bKojaPodel = wKojaPodel
        Plan.bSifra_oe = wSifra_Pat
        Plan.bGodina = wGodina
        Plan.bMesec = wMesec
        ' A single load with the full key. If it returns False, nothing is saved.
        If Not Plan.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska) Then Return False
        ' The items are assigned after the load, so wStavki replaces whatever the load put in
        ' bStavkiPlan. The caller's array is used as is.
        Plan.bStavkiPlan = wStavki
        Return Plan.Zacuvaj(NasaGreska)
    End Function

    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            bSifra_oe = Konv.ObjVoStr(Value).Trim
            ' Like Godina and Mesec, this setter loads as soon as all three key parts are valid.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Godina() As Integer
        Get
            Return bGodina
        End Get
        Set(ByVal Value As Integer)
            bGodina = Value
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

    Public Property KojaPodel() As String
        Get
            Return bKojaPodel
        End Get
        Set(ByVal Value As String)
            ' Does not reload, so the mask sets it before the key parts.
            bKojaPodel = Value
        End Set
    End Property

    ''' <summary>
    ''' Hands out and takes the array itself, so edits reach ZacuvajStavki.
    ''' </summary>
    Public Property StavkiPlan() As StaPlan()
        Get
            Return bStavkiPlan
        End Get
        Set(ByVal Value As StaPlan())
            bStavkiPlan = Value
        End Set
    End Property

End Class
