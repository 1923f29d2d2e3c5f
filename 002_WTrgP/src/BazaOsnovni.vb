' Two data classes built on BazaOpstObj each map one database record to stored procedures through
' SqlCommand objects. BazaEdmeri uses a string key in bEdmera, and BazaDrugoX uses an integer key
' in bSifra and picks its table by the KoeDrugo suffix. Each class clears its fields, fills
' command parameters for insert, update, delete and load, copies a reader row into its fields, and
' checks required fields before saving. BazaDrugoX also keeps a list of linked codes in bKarakt,
' which it reads and rewrites in a second table only when KoeDrugo equals KoeDrugoZaKarakeristiki,
' so KoeDrugo must be set before any load or save.
Option Strict On
Option Explicit On 

''' <summary>
''' Record keyed by the string bEdmera, with a name and a description; all three go to the same
''' insert and update procedures.
''' </summary>
Public Class BazaEdmeri
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after DrugoReset clears the fields and from DodatnoRaise, so listeners can reread the
    ''' current values.
    ''' </summary>
    Public Event DodeliOdObj()

    Private bEdmera As String
    Private bImeEdmera As String
    Private bOpisEdmera As String

#Region "Interno"

    ''' <summary>
    ''' Fixed internal name that does not depend on any field, unlike BazaDrugoX.InternoIme.
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "EdMeriList"
    End Function
    ''' <summary>
    ''' Clears only the key; the other fields are cleared separately by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bEdmera = ""
    End Sub
    ''' <summary>
    ''' Stores the key exactly as given, without trimming, while the reader path in Smesti trims it.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bEdmera = Sifra
    End Sub

    ''' <summary>
    ''' Clears name and description but not the key, then raises DodeliOdObj so bound listeners see
    ''' the blank values.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeEdmera = ""
        bOpisEdmera = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

#End Region

#Region "Crud"

    ''' <summary>
    ''' Insert and update differ only in the procedure name; both send the same three parameters
    ''' through ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajEdmeriList"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniEdMeriList"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Parameters are cleared first so a command reused between calls does not carry earlier
    ''' parameters into this one.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Edmera", bEdmera))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeEdmera", bImeEdmera))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@OpisEdmera", bOpisEdmera))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiEdMeriList"
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@EdMera", bEdmera))
        End With
    End Sub

#End Region

#Region "Validacija"

    'true ako e validno 
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim lVo As String
        ' Resource strings for the message parts are looked up on every call, even when validation
        ' passes.
        Dim lNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim lPole As String = resTek.GetStrRob("pole")

        lVo = ""

        ' An object still in the Nedefiniran state fails before any field check, with a literal
        ' message rather than a resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Name is checked before the key, so at most one missing field is reported; with both
        ' empty the message names only the "Ime" field.
        If bImeEdmera = "" Then
            lVo = resTek.GetStrRob("Ime")
        ElseIf bEdmera = "" Then
            lVo = resTek.GetStrRob("Sifra")
        End If

        If lVo <> "" Then
            ' Message is the plain concatenation of the three resource strings, with no separator
            ' added by this code.
            NasaGreska.Poraka = lNevneseno & lPole & lVo
            Return False
        End If

        Return True

    End Function

#End Region

#Region "Konverzija"

    ''' <summary>
    ''' Copies one reader row into the fields, trimming each value; the key is overwritten only when
    ''' DaliSifra is True. Any exception is shown in a message box and swallowed, so fields read
    ''' before the failure keep their new values and later ones keep their old ones.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then
                ' Convert.ToString turns a DBNull key into an empty string instead of throwing.
                bEdmera = Convert.ToString(sqlRead("EdMera")).Trim
            End If
            bImeEdmera = Konv.ObjVoStr(sqlRead("ImeEdMera")).Trim
            bOpisEdmera = Konv.ObjVoStr(sqlRead("OpisEdMera")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Loads by the code passed in, not by bEdmera, so it can fetch a record before the key field
    ''' is set.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_EdM As String)
        With MojCmd
            .CommandText = "sp_PodigniEdMeriList"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@EdMera", pSifra_EdM))
        End With
    End Sub
#End Region

#Region "Properties_od_Interfejs"

    Public ReadOnly Property Edmera() As String
        Get
            Return bEdmera
        End Get
    End Property

    ''' <summary>
    ''' Setter trims the input and acts only when the trimmed value differs; setting "  A1 " when
    ''' the field holds "A1" changes nothing and does not call ObrabCepnat. Passing Nothing throws
    ''' at Trim.
    ''' </summary>
    Public Property ImeEdmera() As String
        Get
            Return bImeEdmera
        End Get
        Set(ByVal Value As String)
            Dim lVrednost As String
            lVrednost = Value.Trim
            If lVrednost <> bImeEdmera Then
                bImeEdmera = lVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OpisEdmera() As String
        Get
            Return bOpisEdmera
        End Get
        Set(ByVal Value As String)
            Dim lVrednost As String
            lVrednost = Value.Trim
            If lVrednost <> bOpisEdmera Then
                bOpisEdmera = lVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

#Region "Public_Static"

    ''' <summary>
    ''' Returns the trimmed name for a key, or an empty string when the key is blank or whitespace
    ''' or Podigni with PodigniOpcii.Postoecki returns False. Each call loads a fresh BazaEdmeri
    ''' instance.
    ''' </summary>
    Public Shared Function DajIme(ByVal wEdMera As String) As String
        Dim oBaza As BazaEdmeri
        Dim lGreska As Greski
        If wEdMera.Trim = "" Then
            Return ""
        End If
        oBaza = New BazaEdmeri
        If oBaza.Podigni(wEdMera, PodigniOpcii.Postoecki, lGreska) Then
            Return oBaza.ImeEdmera.Trim
        Else
            Return ""
        End If
    End Function

#End Region

End Class

''' <summary>
''' Record whose table, procedure names and field set depend on KoeDrugo ("1", "2", "3", "4", "7")
''' and, for "2", on TekParam.PosebniMaski and TekParam.AvtoDelPL.
''' </summary>
Public Class BazaDrugoX
    Inherits BazaOpstObj


    Public Event DodeliOdObj()

    Private bSifra As Integer
    Private bIme As String
    Private bVoZem As String

    Private bKoeDrugo As String
    Private bSirina As Decimal
    Private bVisina As Decimal
    Private bTezina As Decimal
    Private bDodOzn2 As String
    Private bCenaParam As Decimal
    Private bCenaParam2 As Decimal
    Private bFormulaP As String
    Private bKompr As String
    Private bPoraka4 As String

    ''' <summary>
    ''' Linked codes held as strings; after DrugoReset it holds one empty element, and empty
    ''' elements are skipped when saving.
    ''' </summary>
    Private bKarakt() As String

    ''' <summary>
    ''' Shared and writable, so changing it affects every instance's decision to read or write the
    ''' linked codes.
    ''' </summary>
    Public Shared KoeDrugoZaKarakeristiki As String = "7"

    ''' <summary>
    ''' Name follows KoeDrugo, e.g. "Drugo2" when KoeDrugo is "2".
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "Drugo" & bKoeDrugo
    End Function
    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub
    ''' <summary>
    ''' Parses the text with Convert.ToInt32, so non-numeric text throws FormatException.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    ''' <summary>
    ''' Clears every field except the key and KoeDrugo; bKarakt becomes a one-element array holding
    ''' "", not an empty array.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        bVoZem = ""
        bSirina = 0
        bVisina = 0
        bTezina = 0
        bCenaParam = 0
        bCenaParam2 = 0
        bDodOzn2 = ""
        bFormulaP = ""
        bKompr = ""
        bPoraka4 = ""
        ReDim bKarakt(0)
        bKarakt(0) = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        Dim iUp As Integer
        If bKoeDrugo <> KoeDrugoZaKarakeristiki Then
            Return True
        End If

        With MojCmd
            ' Switches the command passed in to stored-procedure mode before reusing it for the
            ' code inserts.
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajSTipKarakt"
            iUp = UBound(bKarakt)
            For i = 0 To iUp
                If bKarakt(i) <> "" Then
                    ' Parameters are cleared inside the loop because the same command carries each
                    ' insert.
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_7", bSifra))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Karakt", Convert.ToInt16(bKarakt(i))))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' The list is updated by deleting all linked codes and then inserting the current ones;
    ''' reversing the order would remove the rows just inserted. The Boolean results of both steps
    ''' are ignored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' The generic delete procedure, given table "TIPKARAKT" and the record key, removes all linked
    ''' codes for this record.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If bKoeDrugo <> KoeDrugoZaKarakeristiki Then
            Return True
        End If

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiMatic"
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "TIPKARAKT"))

            .ExecuteNonQuery()
        End With

        Return True

    End Function


    ''' <summary>
    ''' Reads the linked codes for pSifra into bKarakt on its own command on cnTek. Errors are shown
    ''' in a message box and not rethrown; Finally closes the reader and disposes the command.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSifra As String, ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim i As Integer
        Dim iUp As Integer

        If bKoeDrugo <> KoeDrugoZaKarakeristiki Then
            Return
        End If

        Dim MojCmd As New SqlClient.SqlCommand
        Dim dtrMoj As System.Data.SqlClient.SqlDataReader = Nothing

        Try 'exceptions
            With MojCmd
                .Connection = cnTek

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_lkpSTipKarakt"       'kako e vo storedot
                .Parameters.Clear()
                ' The key text is converted with Convert.ToInt16, so a value outside the Int16
                ' range fails here and is caught below.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_7", Convert.ToInt16(pSifra)))
            End With

            dtrMoj = MojCmd.ExecuteReader

            ' iUp is the index of the last filled slot (-1 for none) and i is the current upper
            ' bound of the buffer, which starts with 201 slots.
            iUp = -1
            i = 200
            ReDim bKarakt(i)

            With dtrMoj
                While .Read
                    iUp = iUp + 1
                    ' The buffer grows by 100 slots when full. With 250 rows, row 202 makes iUp
                    ' 201, which exceeds 200, so the bound becomes 300.
                    If iUp > i Then
                        i = i + 100
                        ReDim Preserve bKarakt(i)
                    End If
                    bKarakt(iUp) = Konv.ObjVoStr(dtrMoj("Sifra_Karakt"))
                End While
            End With

            ' Trims the buffer to the rows read: 250 rows leave bound 249, and no rows leave iUp
            ' at -1, giving a zero-length array.
            ReDim Preserve bKarakt(iUp)
            dtrMoj.Close()
        Catch lerror As System.Data.SqlClient.SqlException
            MsgBox(lerror.Message, MsgBoxStyle.Critical, "SQL Exception")
        Catch lerror As Exception
            MsgBox(lerror.Message, MsgBoxStyle.Critical, "Exception")
        Finally
            If Not dtrMoj Is Nothing Then
                dtrMoj.Close()
            End If
            MojCmd.Dispose()
        End Try

    End Sub

#Region "Crud"


    'Metodi specificni za BazaDrugoX
    'Derived od Base-ot So soodvetni Stored Procedures specificni za ovaa klasa

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Procedure name carries the KoeDrugo suffix, e.g. "SP_ZacuvajDrugo2".
            .CommandText = "SP_ZacuvajDrugo" & bKoeDrugo
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDrugo" & bKoeDrugo
            ParamOpst(MojCmd)
        End With
    End Sub

    'vnesuvanje ili update na zapis
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        ' Always sends @Sifra and @Ime, then adds fields by KoeDrugo. For "2" with the HartijaKo
        ' mask it adds @Sirina, @Visina and @DodOzn2. Otherwise it adds @DodOzn2, plus @Sirina
        ' when AvtoDelPL is set, so "2" without HartijaKo and with AvtoDelPL sends @Sifra, @Ime,
        ' @DodOzn2, @Sirina.
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ime", bIme))
            If TekParam.PosebniMaski = PosebniMaskiMozni.HartijaKo Then
                If bKoeDrugo = "2" Then
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sirina", bSirina))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Visina", bVisina))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DodOzn2", bDodOzn2))
                End If
            Else
                If bKoeDrugo = "2" Then
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DodOzn2", bDodOzn2))
                End If
            End If
            If bKoeDrugo = "2" Then
                ' Excluding HartijaKo here keeps @Sirina from being added a second time after the
                ' HartijaKo branch above.
                If TekParam.AvtoDelPL AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.HartijaKo Then

                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sirina", bSirina))

                End If
            End If

            ' Only one of these branches adds fields, keyed by KoeDrugo; "2" and any other value
            ' add nothing here.
            If bKoeDrugo = "3" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tezina", bTezina))
            ElseIf bKoeDrugo = "1" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@CenaParam", bCenaParam))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@CenaParam2", bCenaParam2))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kompr", bKompr))
            ElseIf bKoeDrugo = "7" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@FormulaP", bFormulaP))
            ElseIf bKoeDrugo = "4" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Poraka", bPoraka4))
            End If
        End With
    End Sub

    ''' <summary>
    ''' One generic delete procedure serves every KoeDrugo, with the table name "Drugo" plus the
    ''' suffix passed as a parameter.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "Drugo" & bKoeDrugo))
        End With
    End Sub


#End Region

#Region "Validacija"

    'true ako e validno 
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim lVo As String
        Dim lNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim lPole As String = resTek.GetStrRob("pole")

        lVo = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the name is required; the integer key and the type-specific fields are not checked.
        If bIme = "" Then
            lVo = resTek.GetStrRob("Ime")
        End If

        If lVo <> "" Then
            NasaGreska.Poraka = lNevneseno & lPole & lVo
            Return False
        End If


        Return True

    End Function

#End Region

#Region "Konverzija"

    ''' <summary>
    ''' Column names for key and name carry the KoeDrugo suffix, e.g. "Sifra_3" and "Ime_3". Among
    ''' the other text fields only Kompr is trimmed. Exceptions are shown and swallowed, as in
    ''' BazaEdmeri.Smesti.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then
                bSifra = Convert.ToInt32(sqlRead("Sifra_" & bKoeDrugo))
            End If
            bIme = Convert.ToString(sqlRead("Ime_" & bKoeDrugo)).Trim
            If TekParam.PosebniMaski = PosebniMaskiMozni.HartijaKo Then
                If bKoeDrugo = "2" Then
                    bSirina = Konv.ObjVoDec(sqlRead("Sirina"))
                    bVisina = Konv.ObjVoDec(sqlRead("Visina"))
                    bDodOzn2 = Konv.ObjVoStr(sqlRead("DodOzn2"))
                End If
            Else
                If bKoeDrugo = "2" Then
                    bDodOzn2 = Konv.ObjVoStr(sqlRead("DodOzn2"))
                End If
            End If
            If bKoeDrugo = "2" Then
                ' Unlike ParamOpst, this check does not exclude HartijaKo, so with both settings
                ' Sirina is read twice from the same column.
                If TekParam.AvtoDelPL Then
                    bSirina = Konv.ObjVoDec(sqlRead("Sirina"))
                End If
            End If
            If bKoeDrugo = "3" Then
                bTezina = Konv.ObjVoDec(sqlRead("Tezina"))
            ElseIf bKoeDrugo = "1" Then
                bCenaParam = Konv.ObjVoDec(sqlRead("CenaParam"))
                bCenaParam2 = Konv.ObjVoDec(sqlRead("CenaParam2"))
                bKompr = Konv.ObjVoStr(sqlRead("Kompr")).Trim
            ElseIf bKoeDrugo = "7" Then
                bFormulaP = Konv.ObjVoStr(sqlRead("FormulaP"))
            ElseIf bKoeDrugo = "4" Then
                bPoraka4 = Konv.ObjVoStr(sqlRead("Poraka"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The key is sent as the string passed in, together with the suffixed table name, to the
    ''' generic load procedure.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "Drugo" & bKoeDrugo))
        End With

    End Sub
#End Region

#Region "Properties_od_Interfejs"

    Public ReadOnly Property Sifra() As Int32
        Get
            Return bSifra
        End Get
    End Property

    ''' <summary>
    ''' Unlike the BazaEdmeri setters, these setters store the value as given, with no trimming and
    ''' no ObrabCepnat call.
    ''' </summary>
    Public Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    ''' <summary>
    ''' KoeDrugo selects table and procedure names, the parameter and column sets, and linked-code
    ''' handling, so it must be set before loading or saving.
    ''' </summary>
    Public Property KoeDrugo() As String
        Get
            Return bKoeDrugo
        End Get
        Set(ByVal Value As String)
            bKoeDrugo = Value
        End Set
    End Property


    Public Property Sirina() As Decimal
        Get
            Return bSirina
        End Get
        Set(ByVal Value As Decimal)
            bSirina = Value
        End Set
    End Property

    Public Property Visina() As Decimal
        Get
            Return bVisina
        End Get
        Set(ByVal Value As Decimal)
            bVisina = Value
        End Set
    End Property

    Public Property Tezina() As Decimal
        Get
            Return bTezina
        End Get
        Set(ByVal Value As Decimal)
            bTezina = Value
        End Set
    End Property

    Public Property CenaParam() As Decimal
        Get
            Return bCenaParam
        End Get
        Set(ByVal Value As Decimal)
            bCenaParam = Value
        End Set
    End Property

    Public Property CenaParam2() As Decimal
        Get
            Return bCenaParam2
        End Get
        Set(ByVal Value As Decimal)
            bCenaParam2 = Value
        End Set
    End Property

    Public Property DodOzn2() As String
        Get
            Return bDodOzn2
        End Get
        Set(ByVal Value As String)
            bDodOzn2 = Value
        End Set
    End Property

    Public Property FormulaP() As String
        Get
            Return bFormulaP
        End Get
        Set(ByVal Value As String)
            bFormulaP = Value
        End Set
    End Property


    Public Property Kompr() As String
        Get
            Return bKompr
        End Get
        Set(ByVal Value As String)
            bKompr = Value
        End Set
    End Property

    Public Property Poraka4() As String
        Get
            Return bPoraka4
        End Get
        Set(ByVal Value As String)
            bPoraka4 = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so element edits by a caller go straight into
    ''' bKarakt without calling ObrabCepnat.
    ''' </summary>
    Public Property Karakt() As String()
        Get
            Return bKarakt
        End Get
        Set(ByVal Value As String())
            Dim Nova() As String
            Dim i, iUp As Integer

            iUp = UBound(Value)
            ReDim Nova(iUp)
            Array.Copy(Value, Nova, iUp + 1)
            ' When the lengths differ, ReDim discards the old entries, so every non-empty new
            ' entry then counts as a change.
            If Nova.Length <> bKarakt.Length Then
                ReDim bKarakt(iUp)
            End If

            For i = 0 To iUp
                ' Compares the untrimmed new value but stores it trimmed, so " 5" against a stored
                ' "5" still counts as a change; ObrabCepnat(True) is called once for each changed
                ' position.
                If Nova(i) <> bKarakt(i) Then
                    bKarakt(i) = Nova(i).Trim
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

#End Region


End Class
