' Two record classes built on BazaOpstObj move a coded record and its child lists between their
' fields and SQL Server stored procedures. The Param* overrides fill a shared SqlCommand for
' insert, update, delete and load of the main row. The Dodatno* overrides write child rows, and
' Smesti and PodigniDodatno read the record back. On edit, child lists are rebuilt: every stored
' child row for the key is deleted, then the in-memory rows are inserted again. Setters call
' ObrabCepnat(True) when a value changes, and VoRed rejects a record with no key or name.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.ServiceProcess


''' <summary>
''' Record keyed by bSif_GrArt with a name, an Aktivna flag, a list of Sifra_Div codes in b and a
''' list of article rows in bStavkiArt.
''' </summary>
Public Class BazaGrArt
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised by DrugoReset and by DodatnoRaise so that listeners can refresh from the object.
    ''' </summary>
    Public Event DodeliOdObj()
    Dim bSif_GrArt As String  'index1
    Dim bImeGrArt As String
    Dim bAktivna As String
    ''' <summary>
    ''' Sifra_Div codes; after a reset or a load this array holds at least one element, "" when
    ''' there are none, so the UBound loops never see an empty array.
    ''' </summary>
    Private b() As String
    Dim pSif_GrArt As String
    ''' <summary>
    ''' Article rows; a reset leaves a zero-length array, while the StavkiArt setter can make it
    ''' Nothing.
    ''' </summary>
    Private bStavkiArt() As ArtSta
    Structure ArtSta
        Dim Sifra_Art As String
        Dim ImeArt As String
    End Structure
    Public Overrides Function InternoIme() As String
        Return "GrArt"
    End Function
    Protected Overrides Sub KlucReset()
        bSif_GrArt = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_GrArt = Sifra.Trim
    End Sub
    Public Overrides Sub DrugoReset()
        bImeGrArt = ""
        bAktivna = ""
        ReDim b(0)
        b(0) = ""
        ' ReDim to -1 gives a zero-length array, not Nothing, so a later edit still deletes the
        ' stored articles and then inserts none.
        ReDim bStavkiArt(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Saves each non-empty Sifra_Div code as its own row for this key, then the article rows, all
    ''' through the one command the caller passes in.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            Dim i As Integer
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajGrArtDiv"
            For i = 0 To UBound(b)
                If Not b(i) = "" Then
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrArt", bSif_GrArt))
                    .Parameters.Add(New SqlParameter("@Sifra_Div", b(i)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        ' ZacuvajArtStavki does not set CommandType and relies on the StoredProcedure value set
        ' above, so it must run after that line.
        ZacuvajArtStavki(MojCmd)
        Return True
    End Function
    Private Function ZacuvajArtStavki(ByVal MojCmd As SqlCommand) As Boolean
        Dim i As Integer
        ' With Nothing, no article rows are written and the call still reports success.
        If bStavkiArt Is Nothing Then Return True
        With MojCmd
            For i = 0 To UBound(bStavkiArt)
                If Not bStavkiArt(i).Sifra_Art = "" Then
                    .CommandText = "SP_ZacuvajSGrArt"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrArt", bSif_GrArt))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", bStavkiArt(i).Sifra_Art))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Edit rewrites both child lists: the delete removes every stored division and article row for
    ''' the key, and the insert writes the current lists back, so removed entries disappear and kept
    ''' ones are not duplicated.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiGrArtDiv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrArt", bSif_GrArt))
            .ExecuteNonQuery()
        End With
        ' BrisiArtStavki reuses the StoredProcedure type set at the start of this method.
        BrisiArtStavki(MojCmd)
        Return True
    End Function
    Private Function BrisiArtStavki(ByVal MojCmd As SqlCommand) As Boolean
        ' The stored article rows are deleted by group code, whatever the in-memory list holds.
        With MojCmd
            .CommandText = "SP_BrisiSGrArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrArt", bSif_GrArt))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    ''' <summary>
    ''' Loads both child lists. The division query uses the pSif_GrArt argument, while
    ''' PodigniArtStavki reads the bSif_GrArt field, so the field must already hold the key.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSif_GrArt As String, ByVal cnTek As SqlConnection)
        Dim cmdTek As New SqlCommand
        Dim sqlReadbark As SqlDataReader
        With cmdTek
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrArtDiv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrArt", pSif_GrArt))
        End With
        ' The article reader is opened and closed inside this call before the division reader
        ' opens on the same connection; SqlClient allows only one open reader per connection
        ' unless multiple active result sets are enabled.
        PodigniArtStavki(cnTek)
        sqlReadbark = cmdTek.ExecuteReader
        Try
            SmestiOrgEd(sqlReadbark)
        Finally
            sqlReadbark.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Fills bStavkiArt in blocks of 100 and trims it to the row count. For 150 rows, index 101
    ''' passes NovDim 100, so the array grows to 201 slots, and the final ReDim cuts it to 150
    ''' elements.
    ''' </summary>
    Private Sub PodigniArtStavki(ByVal cnTek As SqlConnection)
        Dim i As Integer
        Dim cmdTek As New SqlCommand
        i = -1
        Dim NovDim As Integer = 100
        ReDim bStavkiArt(NovDim)
        Dim sqlRead As SqlDataReader
        With cmdTek
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSGrArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrArt", bSif_GrArt))
        End With
        sqlRead = cmdTek.ExecuteReader
        While sqlRead.Read
            i += 1
            If i > NovDim Then
                NovDim += 100
                ReDim Preserve bStavkiArt(NovDim)
            End If
            With bStavkiArt(i)
                .Sifra_Art = Convert.ToString(sqlRead("Sifra_Art"))
                .ImeArt = Convert.ToString(sqlRead("ImeArt"))
            End With
        End While
        ' With no rows, i is still -1, so the result is a zero-length array.
        ReDim Preserve bStavkiArt(i)
        sqlRead.Close()
    End Sub
    ''' <summary>
    ''' Loads the main row through the shared sp_PodigniMatic procedure, selected by the table name
    ''' "GrArt". The key goes into the pSif_GrArt field, not into bSif_GrArt.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSif_GrArt As String)
        With MojCmd
            Me.pSif_GrArt = pSif_GrArt
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSif_GrArt))
            .Parameters.Add(New SqlParameter("@Tabela", "GrArt"))
        End With
    End Sub
    ''' <summary>
    ''' Parameters shared by insert and update; the callers clear the collection first, so each name
    ''' appears once.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sif_GrArt", bSif_GrArt))
            .Parameters.Add(New SqlParameter("@Ime_GrArt", bImeGrArt))
            .Parameters.Add(New SqlParameter("@Aktivna", bAktivna))
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrArt"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrArt"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_GrArt))
            .Parameters.Add(New SqlParameter("@Tabela", "GrArt"))
        End With
    End Sub
    ''' <summary>
    ''' Checks run in order and stop at the first failure: undefined state, then an empty key, then
    ''' an empty name. Each failure puts a resource-based message in NasaGreska.Poraka and returns
    ''' False.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Opis As String
        Dim nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim pole As String = resTek.GetStrRob("pole")
        Opis = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSif_GrArt = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") + " " + resTek.GetStrRob("p-gr_orged")
            Return False
        End If
        If bImeGrArt = "" Then Opis = resTek.GetStrRob("Ime")
        If Not Opis = "" Then
            NasaGreska.Poraka = nevneseno + pole + Opis
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' When DaliSifra is False the current key is kept. Any read error is shown in a message box
    ''' and swallowed, so the fields read before the failure keep their new values.
    ''' </summary>
    Protected Overloads Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_GrArt = Convert.ToString(sqlRead("sif_GrArt")).Trim
            bImeGrArt = Convert.ToString(sqlRead("ime_GrArt")).Trim
            bAktivna = Konv.ObjVoStr(sqlRead("Aktivna"))
        Catch err As Exception
            MsgBox(err.Message + err.Source + err.GetBaseException.ToString)
        End Try
    End Sub
    Private Sub SmestiOrgEd(ByVal sqlReadbark As SqlDataReader)
        Dim i As Integer
        i = -1
        ' Starts with 301 slots (indices 0 to 300) and grows as needed. The array is trimmed to
        ' the actual count afterwards.
        ReDim b(300)
        While sqlReadbark.Read
            i += 1
            If i > UBound(b) Then
                ReDim Preserve b(i + 100)
            End If
            b(i) = Convert.ToString(sqlReadbark("Sifra_Div"))
        End While
        ' No rows gives the same single "" element as DrugoReset; otherwise the array is trimmed
        ' to the row count.
        If i < 0 Then
            ReDim b(0)
            b(0) = ""
        Else
            ReDim Preserve b(i)
        End If
    End Sub
    ReadOnly Property Sif_GrArt() As String
        Get
            Return bSif_GrArt
        End Get
    End Property
    Property ImeGrArt() As String
        Get
            Return bImeGrArt
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Not (Value = bImeGrArt) Then
                bImeGrArt = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Property Aktivna() As String
        Get
            Return bAktivna
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the raw value before upper-casing. With "D" stored, setting "d"
            ' counts as a change, stores "D" again and still calls ObrabCepnat.
            If Not (Value = bAktivna) Then
                bAktivna = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the internal array itself. The setter copies Value, clears b when the
    ''' length differs, and then stores each differing element trimmed, calling ObrabCepnat once per
    ''' changed element.
    ''' </summary>
    Property Divizii() As String()
        Get
            Return b
        End Get
        Set(ByVal Value As String())
            Dim i As Integer
            Dim iKrajko As Integer = UBound(Value)
            Dim pom(iKrajko) As String
            Array.Copy(Value, pom, iKrajko + 1)
            ' ReDim without Preserve leaves every slot Nothing. VB treats Nothing as equal to "",
            ' so an empty incoming entry stays Nothing, which the later = "" tests also skip.
            If pom.Length <> b.Length Then
                ReDim b(iKrajko)
            End If
            For i = 0 To iKrajko
                If Not pom(i) = b(i) Then
                    b(i) = pom(i).Trim
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Joins the non-empty codes with ", "; for b = {"01", "", "03"} the result is "01, 03".
    ''' </summary>
    ReadOnly Property DajNizaOrgEd() As String
        Get
            Dim rez As String
            Dim i As Integer
            rez = ""
            For i = 0 To UBound(b)
                If Not b(i) = "" Then
                    If Not rez = "" Then rez = rez + ", "
                    rez = rez + b(i)
                End If

            Next
            Return rez
        End Get
    End Property
    ''' <summary>
    ''' The getter hands out the internal array, so element changes made by a caller reach the
    ''' object and the next save.
    ''' </summary>
    Property StavkiArt() As ArtSta()
        Get
            Return bStavkiArt
        End Get
        Set(ByVal Value As ArtSta())
            ' Nothing clears the list; saving then writes no articles, and an edit removes the
            ' stored ones. Otherwise the elements are copied into the object's own array.
            ' ObrabCepnat is not called here.
            If Value Is Nothing Then
                bStavkiArt = Nothing
                Return
            End If
            Dim iKrajko As Integer = UBound(Value)
            If bStavkiArt Is Nothing OrElse Value.Length <> bStavkiArt.Length Then
                ReDim bStavkiArt(iKrajko)
            End If
            Dim I As Integer
            For I = 0 To iKrajko
                bStavkiArt(I) = Value(I)
            Next
        End Set
    End Property
End Class
''' <summary>
''' Record keyed by bSif_GrAnalPlan with a name, two subtotal values and a list of account rows in
''' bStavkiKonto. Unlike BazaGrArt, its b array is only reset here and never saved or loaded.
''' </summary>
Public Class BazaGrAnalPlan
    Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Dim bSif_GrAnalPlan As String  'index1
    Dim bIme_GrAnalPlan As String
    Dim bSubtotal1 As String
    Dim bSubtotal2 As String
    Private b() As String
    Dim pKto_Anal As String
    Private bStavkiKonto() As KontoSta
    Structure KontoSta
        Dim Kto_anal As String
        Dim ImeAnal As String
        Dim D_P_SD_SP As String
    End Structure
    Public Overrides Function InternoIme() As String
        Return "GrAnalPlan"
    End Function
    Protected Overrides Sub KlucReset()
        bSif_GrAnalPlan = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_GrAnalPlan = Sifra.Trim
    End Sub
    Public Overrides Sub DrugoReset()
        bIme_GrAnalPlan = ""
        bSubtotal1 = ""
        bSubtotal2 = ""
        ReDim b(0)
        b(0) = ""
        ReDim bStavkiKonto(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Writes only the account rows. CommandType is not set here and comes from whatever the
    ''' command already holds.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean

        Dim i As Integer
        If bStavkiKonto Is Nothing Then Return True
        With MojCmd
            For i = 0 To UBound(bStavkiKonto)
                If Not bStavkiKonto(i).Kto_anal = "" Then
                    .CommandText = "sp_ZacuvajGrAnalPlanSt"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrAnalPlan", bSif_GrAnalPlan))
                    .Parameters.Add(New SqlParameter("@Kto_anal", bStavkiKonto(i).Kto_anal))
                    ' An empty D_P_SD_SP is sent as DBNull; a value such as "D" is passed through
                    ' as text.
                    .Parameters.Add(New SqlParameter("@D_P_SD_SP", IIf(bStavkiKonto(i).D_P_SD_SP = "", DBNull.Value, bStavkiKonto(i).D_P_SD_SP)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Edit is a delete of every stored account row for the key followed by a fresh insert of the
    ''' current list.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        ' With bStavkiKonto set to Nothing, both the delete and the insert are skipped, so an edit
        ' keeps the stored account rows. After DrugoReset the list is empty but not Nothing, so
        ' the stored rows are removed.
        If bStavkiKonto Is Nothing Then Return True
        With MojCmd
            .CommandText = "SP_BrisiGrAnalPlanSt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrAnalPlan", bSif_GrAnalPlan))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    ''' <summary>
    ''' The pKto_Anal argument is not used; the query is keyed by the bSif_GrAnalPlan field, which
    ''' ParamPodigni sets. Rows are read in blocks of 100 and trimmed to the count, as in BazaGrArt.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pKto_Anal As String, ByVal cnTek As SqlConnection)
        Dim i As Integer
        Dim cmdTek As New SqlCommand
        i = -1
        Dim NovDim As Integer = 100
        ReDim bStavkiKonto(NovDim)
        Dim sqlRead As SqlDataReader
        With cmdTek
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrAnalPlanSt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrAnalPlan", bSif_GrAnalPlan))
        End With
        sqlRead = cmdTek.ExecuteReader
        While sqlRead.Read
            i += 1
            If i > NovDim Then
                NovDim += 100
                ReDim Preserve bStavkiKonto(NovDim)
            End If
            With bStavkiKonto(i)
                .Kto_anal = Convert.ToString(sqlRead("Kto_anal"))
                .ImeAnal = Convert.ToString(sqlRead("ImeAnal"))
                .D_P_SD_SP = Konv.ObjVoStr(sqlRead("D_P_SD_SP"))
            End With
        End While
        ReDim Preserve bStavkiKonto(i)
        sqlRead.Close()
    End Sub
    ''' <summary>
    ''' Unlike BazaGrArt, this stores the key in bSif_GrAnalPlan, which PodigniDodatno then uses,
    ''' and it calls a dedicated load procedure.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef Sif_GrAnalPlan As String)
        With MojCmd
            Me.bSif_GrAnalPlan = Sif_GrAnalPlan
            .CommandText = "sp_PodigniGrAnalPLan"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrAnalPlan", Sif_GrAnalPlan))
        End With
    End Sub
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sif_GrAnalPlan", bSif_GrAnalPlan))
            .Parameters.Add(New SqlParameter("@Ime_GrAnalPlan", bIme_GrAnalPlan))
            .Parameters.Add(New SqlParameter("@Subtotal1", bSubtotal1))
            .Parameters.Add(New SqlParameter("@Subtotal2", bSubtotal2))
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrAnalPlan"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrAnalPlan"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Deletes the main row by key through its own procedure; child rows are handled by
    ''' DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiGrAnalPlan"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrAnalPLan", bSif_GrAnalPlan))
        End With
    End Sub
    ''' <summary>
    ''' Same checks and messages as in BazaGrArt, including the same "p-gr_orged" resource key for a
    ''' missing key.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Opis As String
        Dim nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim pole As String = resTek.GetStrRob("pole")
        Opis = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSif_GrAnalPlan = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") + " " + resTek.GetStrRob("p-gr_orged")
            Return False
        End If
        If bIme_GrAnalPlan = "" Then Opis = resTek.GetStrRob("Ime")
        If Not Opis = "" Then
            NasaGreska.Poraka = nevneseno + pole + Opis
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Every text column is trimmed; errors are shown and swallowed, as in BazaGrArt.
    ''' </summary>
    Protected Overloads Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_GrAnalPlan = Convert.ToString(sqlRead("sif_GrAnalPlan")).Trim
            bIme_GrAnalPlan = Convert.ToString(sqlRead("ime_GrAnalPlan")).Trim
            bSubtotal1 = Convert.ToString(sqlRead("Subtotal1")).Trim
            bSubtotal2 = Convert.ToString(sqlRead("Subtotal2")).Trim
        Catch err As Exception
            MsgBox(err.Message + err.Source + err.GetBaseException.ToString)
        End Try
    End Sub
    ReadOnly Property Sif_GrAnalPlan() As String
        Get
            Return bSif_GrAnalPlan
        End Get
    End Property
    Property ImeGrAnalPlan() As String
        Get
            Return bIme_GrAnalPlan
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Not (Value = bIme_GrAnalPlan) Then
                bIme_GrAnalPlan = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Property Subtotal1() As String
        Get
            Return bSubtotal1
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Not (Value = bSubtotal1) Then
                bSubtotal1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Property Subtotal2() As String
        Get
            Return bSubtotal2
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Not (Value = bSubtotal2) Then
                bSubtotal2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property StavkiKonto() As KontoSta()
        Get
            Return bStavkiKonto
        End Get
        Set(ByVal Value As KontoSta())
            ' Nothing makes both DodatnoNov and DodatnoBrisi skip their work. A non-null array is
            ' copied element by element into the object's own array, without calling ObrabCepnat.
            If Value Is Nothing Then
                bStavkiKonto = Nothing
                Return
            End If
            Dim iKrajko As Integer = UBound(Value)
            If bStavkiKonto Is Nothing OrElse Value.Length <> bStavkiKonto.Length Then
                ReDim bStavkiKonto(iKrajko)
            End If
            Dim I As Integer
            For I = 0 To iKrajko
                bStavkiKonto(I) = Value(I)
            Next
        End Set
    End Property
End Class
