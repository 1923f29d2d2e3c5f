''' <summary>
''' Stores one measurement, a value and a protein amount, for a composite key made of a text code, a
''' date and a second text code. Two copies of the key exist: the b-fields describe the current
''' object, and the p-fields hold a key handed to the public Podigni overload. ParamPodigni picks
''' between them by its flag. Setting any key property reloads the record once both codes are
''' non-empty. The date never blocks this, because KlucReset sets it to today. DodeliOdObj passes
''' the current Vrednost to its listeners.
''' </summary>
Public Class BazaMerenjaZaArt
    Inherits BazaOpstObj
    Public Event SmenetBroj()
    Public Event DodeliOdObj(ByVal Vrednost As Decimal)

#Region " Bazni Properties "
    Private bSifra_Kup As String
    Private bDatum As Date
    Private bSifra_Art As String
    Private bVrednost As Decimal
    Private bProteini As Decimal
#End Region
    ''' <summary>
    ''' Key given to the public Podigni overload, read only by ParamKluc_OdParam; the b-fields stay
    ''' untouched until a loaded row fills them.
    ''' </summary>
    Private pSifra_Kup As String
    Private pDatum As Date
    Private pSifra_Art As String

    Public Overrides Function InternoIme() As String
        Return "MerenjaZaArt"
    End Function

    ''' <summary>
    ''' The date resets to today rather than to an empty value, so a fresh object becomes loadable
    ''' as soon as both codes are set.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
        bDatum = Date.Today
        bSifra_Art = ""
    End Sub
    ''' <summary>
    ''' Does nothing; an integer identifier has no place in this composite key.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub

    ''' <summary>
    ''' Zeroes both amounts and raises DodeliOdObj with the new 0.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bVrednost = 0D
        bProteini = 0D
        RaiseEvent DodeliOdObj(bVrednost)
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj(bVrednost)
    End Sub

    ''' <summary>
    ''' Insert and update share ParamOpst, and each sends all five fields, the three key parts
    ''' included.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajMerenjaZaArt"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniMerenjaZaArt"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the collection first, then adds the key parts followed by the two amounts.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Vrednost", bVrednost))
            .Parameters.Add(New SqlClient.SqlParameter("@Proteini", bProteini))
        End With
    End Sub

    ''' <summary>
    ''' Clears here because ParamKluc only appends.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMerenjaZaArt"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' The undefined state is rejected first. Then only the first missing code is reported: with
    ''' both codes empty the message is built from the "nevneseno", "pole" and "p-Kup" resources.
    ''' The date is never checked.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim StrPoraka As String

        Dim sPedic As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sKraj As String = modPrv.resTek.GetStrRob("pole")
        StrPoraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        'Proverka na klucot
        If bSifra_Kup = "" Then
            StrPoraka = modPrv.resTek.GetStrRob("p-Kup")
        ElseIf bSifra_Art = "" Then
            StrPoraka = modPrv.resTek.GetStrRob("p-Art")
        End If
        If StrPoraka <> "" Then
            NasaGreska.Poraka = sPedic & sKraj & StrPoraka
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' With DaliSifra False the three key fields are kept and only the two amounts are read from
    ''' the row.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            With sqlRead
                If DaliSifra Then
                    bSifra_Kup = Convert.ToString(.Item("Sifra_Kup"))
                    ' A NULL Datum column makes Convert.ToDateTime throw; the Catch below shows
                    ' the error, and Sifra_Art and both amounts keep their earlier values.
                    bDatum = Convert.ToDateTime(.Item("Datum"))
                    bSifra_Art = Convert.ToString(.Item("Sifra_Art"))
                End If

                bVrednost = Konv.ObjVoDec(.Item("Vrednost"))
                bProteini = Konv.ObjVoDec(.Item("Proteini"))
            End With

        Catch ex As Exception

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try
    End Sub
    ''' <summary>
    ''' True sends the object's own key, for a reload from the setters; False sends the p-fields
    ''' stored by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniMerenjaZaArt"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Appends the three key parts without clearing; each caller clears the collection first.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", pDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is ignored, and the date is not part of the test. Example: Sifra_Kup = "K1" with
    ''' Sifra_Art = "" gives False.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Kup = "" Or bSifra_Art = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Stores the requested key in the p-fields before loading. Those values are what
    ''' ParamKluc_OdParam sends whenever ParamPodigni receives False.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Kup As String, ByVal Datum As Date, ByVal Sifra_Art As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Kup = Sifra_Kup
        pDatum = Datum
        pSifra_Art = Sifra_Art
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Passes True and PostoiNepostoi; unlike the public overload, it raises no event itself.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function
#Region " Propetry function "
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Dim Sifra As String = Value.Trim
            bSifra_Kup = Sifra

            ' Example: with Sifra_Art already "A7", setting Sifra_Kup = "K1" loads the row for K1,
            ' the current date and A7.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Datum() As Date
        Get
            Return bDatum
        End Get
        Set(ByVal Value As Date)
            ' Changing only the date reloads whenever both codes are present, fetching the
            ' measurement for the new day.
            bDatum = Value

            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            Dim Sifra As String = Value.Trim
            bSifra_Art = Sifra

            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Vrednost() As Decimal
        Get
            Return bVrednost
        End Get
        Set(ByVal Value As Decimal)
            Dim NVar As Decimal = Value

            ' Only a real change is stored and passed to ObrabCepnat; assigning the same amount
            ' does nothing.
            If NVar <> bVrednost Then
                bVrednost = NVar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Proteini() As Decimal
        Get
            Return bProteini
        End Get
        Set(ByVal Value As Decimal)
            Dim NVar As Decimal = Value

            If NVar <> bProteini Then
                bProteini = NVar
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region

End Class
