' Holds one declaration record keyed by an organizational unit code and a declaration number, and
' binds it to stored procedures for save, change, delete and load through overrides that the base
' class calls. Each Param override clears the command's parameters and adds the key first, and
' save and change share one data parameter list. Setting a key property clears the record or loads
' it, while changing a data property passes True to ObrabCepnat. Smesti copies a reader row into
' the fields, DodeliOdObj is raised after resets and loads, and SledenBroj proposes the next
' number for the current unit.
Option Explicit On 

Public Class BazaVozIzjava
    Inherits WTrgP.BazaOpstObj


#Region "Definicija"

    Public Delegate Sub DodeliOdObjEventHandler()
    ''' <summary>
    ''' Raised without arguments after DrugoReset, DodatnoRaise and both Podigni paths, so handlers
    ''' read the new values from the properties.
    ''' </summary>
    Public Event DodeliOdObj As DodeliOdObjEventHandler

    Private bSifra_Oe As String
    Private bBroj_izjava As Integer
    Private bDelovoden_br As String
    Private bOdobr_Br As String
    Private bSifra_Art As String
    Private bDatum_Izjava As Date
    Private bOdobr_datum As Date

#End Region

#Region "Konstruktor"

    Public Overrides Function InternoIme() As String
        Return "VozIzjava"
    End Function

#End Region

#Region "Selekcija"

    ''' <summary>
    ''' Clears both key parts, while SmestiKluc below sets only the unit and leaves the number as it
    ''' is.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
        bBroj_izjava = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra
    End Sub

    ''' <summary>
    ''' Clears the non-key fields, sets both dates to today, then raises DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDelovoden_br = ""
        bOdobr_Br = ""
        bDatum_Izjava = Date.Today
        bOdobr_datum = Date.Today
        bSifra_Art = ""


        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub

#End Region


#Region "Interfejs aktivnost cepnato"


    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

#Region "Smetaj"


    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_ZacuvajVozIzjava"
            ParamOpst(MojCmd)
        End With

    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniVozIzjava"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Shared by ParamNov and ParamIzm: the two procedures get the same parameters and differ only
    ''' in CommandText. Clearing first lets one command object be reused.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Delovoden_br", bDelovoden_br))
            .Parameters.Add(New SqlClient.SqlParameter("@Odobr_Br", bOdobr_Br))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Izjava", bDatum_Izjava))
            .Parameters.Add(New SqlClient.SqlParameter("@Odobr_Datum", bOdobr_datum))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))

        End With


    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiVozIzjava"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With


    End Sub
#End Region

#Region "Vo Red"
    ''' <summary>
    ''' Fails with "Nedefiniran" in the undefined state. Otherwise the number is checked before the
    ''' unit, so when both are missing only the number is reported. The message is the two resource
    ''' strings followed by the field label.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim oblset As String
        Dim porakaone As String
        Dim porakasamo As String
        oblset = resTek.GetString("nevneseno")
        porakaone = resTek.GetString("pole")

        porakasamo = ""


        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        If bBroj_izjava = 0 Then
            MsgBox("Ne e vnesen br. na izjava")
            porakasamo = "br. na izjava"
        ElseIf bSifra_Oe = "" Then
            MsgBox("Ne e vnesena org.ed.")
            porakasamo = "org.ed."
        End If

        If porakasamo <> "" Then
            NasaGreska.Poraka = oblset & porakaone & porakasamo
            Return False
        End If

        Return True


    End Function

#End Region

#Region "Citanje"


    ''' <summary>
    ''' DaliSifra decides whether the key is read from the row as well. If a column read throws, the
    ''' exception is shown and not rethrown, so fields assigned before the failure keep their new
    ''' values and later ones keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)


        Try
            If DaliSifra Then
                bSifra_Oe = Konv.ObjVoStr(sqlRead("Sifra_Oe")).Trim
                bBroj_izjava = Konv.ObjVoInt(sqlRead("Broj_Izjava"))
            End If

            bDelovoden_br = Konv.ObjVoStr(sqlRead("Delovoden_br")).Trim
            bDatum_Izjava = Konv.ObjVoDate(sqlRead("Datum_Izjava"))
            bOdobr_Br = Konv.ObjVoStr(sqlRead("Odobr_Br"))
            bOdobr_datum = Konv.ObjVoDate(sqlRead("Odobr_Datum"))
            bSifra_Art = Konv.ObjVoStr(sqlRead("Sifra_Art")).Trim


        Catch smetka As Exception
            MsgBox(smetka.Message & smetka.Source & smetka.GetBaseException.ToString)


        End Try

    End Sub

    ''' <summary>
    ''' SebePodigni True loads by the object's own key. False uses pSifra_oe and pBroj_Izjava, which
    ''' the public Podigni overload stores before it loads.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniVozIzjava"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With

    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The unit code is kept as a string but sent after conversion through Konv.ObjVoInt.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifra_Oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Izjava", bBroj_izjava))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Izjava", pBroj_Izjava))
        End With
    End Sub


    ''' <summary>
    ''' The unit must be non-empty, and the number must be nonzero only when GledajBroj is True.
    ''' SledenBroj passes False because it needs only the unit.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Oe = "" Then
            Return False
        End If
        If GledajBroj Then
            If bBroj_izjava = 0 Then
                Return False
            End If
        End If
        Return True
    End Function

    Private pSifra_oe As String
    Private pBroj_Izjava As Integer
    ''' <summary>
    ''' Stores the requested key in the p fields rather than the key fields, loads through
    ''' ParamKluc_OdParam, then raises DodeliOdObj whatever the load returned.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_Oe As String, ByVal wBroj_Izjava As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = wSifra_Oe
        pBroj_Izjava = wBroj_Izjava
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function


    Private Function SebePodigni() As Boolean
        Dim za As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, za)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Returns an empty string when the unit is missing or the call throws, after showing the
    ''' error. Otherwise it adds one to the procedure's output value, so an output of 41 gives "42",
    ''' and a null output gives "1" if Konv.ObjVoInt maps it to 0.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As SqlClient.SqlConnection) As String
        Dim sledbr As String
        Dim MojCmd As SqlClient.SqlCommand
        sledbr = ""

        If KompletenKluc(False) = False Then
            Return ""
        End If


        Dim pdbr As Integer

        Try
            MojCmd = New SqlClient.SqlCommand
            With MojCmd
                ' The command runs on the inherited connection cn.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSledenBrIzjava"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_izjava", SqlDbType.Int))
                .Parameters("@Broj_izjava").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                pdbr = Konv.ObjVoInt(.Parameters("@Broj_izjava").Value)

            End With

            Dim shbr As Integer
            shbr = pdbr + 1
            sledbr = CStr(shbr)

        Catch eks As Exception
            MessageBox.Show(eks.Message)

        End Try

        Return sledbr

    End Function

#End Region



#Region "Prateni Properties"

    ''' <summary>
    ''' Zeroes the number and marks the object undefined, so VoRed rejects it until a full key is
    ''' set again. MojRaise then notifies the base class.
    ''' </summary>
    Private Sub SrediBroj()

        If bBroj_izjava <> 0 Then
            bBroj_izjava = 0
        End If

        eSostojba = SostDataObj.Nedefiniran
        MojRaise()

    End Sub

    Public Property Sifra_oe() As String
        Get
            Sifra_oe = bSifra_Oe
        End Get
        Set(ByVal Value As String)
            ' Setting the unit always clears the number through SrediBroj, so a record is loaded
            ' only after Broj_izjava is then set to a nonzero value.
            bSifra_Oe = Value
            SrediBroj()

            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property


    Public Property Broj_izjava() As Integer
        Get
            Broj_izjava = bBroj_izjava
        End Get
        Set(ByVal Value As Integer)
            ' An unchanged value does nothing, which avoids reloading. A new value loads the
            ' record when the unit is also set.
            If Value <> bBroj_izjava Then
                bBroj_izjava = Value
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Delovoden_br() As String
        Get
            Delovoden_br = bDelovoden_br
        End Get
        Set(ByVal Value As String)
            Dim za As String
            ' Text values are trimmed before comparison, so a value that differs only in
            ' surrounding spaces does not count as a change.
            za = Value.Trim
            If za <> bDelovoden_br Then
                bDelovoden_br = za
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Odobr_Br() As String
        Get
            Odobr_Br = bOdobr_Br
        End Get
        Set(ByVal Value As String)
            Dim za As String
            za = Value.Trim
            If za <> bOdobr_Br Then
                bOdobr_Br = za
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_izjava() As Date
        Get
            Datum_izjava = bDatum_Izjava
        End Get
        Set(ByVal Value As Date)
            ' Dates are compared as given. Only a real change passes True to ObrabCepnat.
            If Value <> bDatum_Izjava Then
                bDatum_Izjava = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Odobr_Datum() As Date
        Get
            Odobr_Datum = bOdobr_datum
        End Get
        Set(ByVal Value As Date)
            If Value <> bOdobr_datum Then
                bOdobr_datum = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Art() As String
        Get
            Sifra_Art = bSifra_Art
        End Get
        Set(ByVal Value As String)
            Dim za As String
            ' The article code is trimmed like the other text fields, and an empty value is stored
            ' as given.
            za = Value.Trim
            If za <> bSifra_Art Then
                bSifra_Art = za
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

#End Region

End Class
