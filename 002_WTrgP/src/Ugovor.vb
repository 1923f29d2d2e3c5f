' Two record classes sit on the shared BazaOpstObj base: BazaStaProd for rows of StaProdMest and
' BazaSpremac for the Spremac table. The base class drives the work and calls back into the
' overrides here. ParamPodigni, ParamNov, ParamIzm and ParamBrisi fill a SqlCommand with a
' stored-procedure name and parameters. Smesti copies a data-reader row into the private fields,
' and SmestiID reads back the generated key after an insert. Public property setters store trimmed
' values and call ObrabCepnat(True) only when the value differs. For BazaStaProd, assigning
' BrojDok triggers a reload of that document.
Imports System.Data.SqlClient

Public Class BazaStaProd : Inherits BazaOpstObj
    ''' <summary>
    ''' Backing store for the key; KlucReset, SmestiKluc, Smesti and SmestiID all write it, and
    ''' ParamKluc converts it to an integer.
    ''' </summary>
    Private bBrojDok As String
    Private bSifra_Mest As String
    Private bNovoMest As String
    Private bDatumDok As Date
    Private bOpis As String
    Private bSifra_Kup As String
    Private bSifra_Obj As String
    Private bSifra_Ser As String
    Private bIdentifBr As String
    Private bSifra_Pat As String
    Private bSifra_PatZal As String
    Private bVlIzlPros As String
    Private bIznos As Decimal
    ''' <summary>
    ''' Holds a key separately from bBrojDok; only the public Podigni overload sets it and only
    ''' ParamKluc_OdParam reads it.
    ''' </summary>
    Private pBrojDok As String

    Public Event SmenetBroj()


    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "StaProd"
    End Function

    Protected Overrides Sub KlucReset()
        bBrojDok = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bBrojDok = Sifra
    End Sub

    ''' <summary>
    ''' Resets every non-key field; the key itself is cleared separately by KlucReset, and the date
    ''' defaults to today rather than to an empty value.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifra_Mest = ""
        bNovoMest = ""
        bDatumDok = Date.Today
        bOpis = ""
        bSifra_Kup = ""
        bSifra_Obj = ""
        bSifra_Ser = ""
        bVlIzlPros = ""
        bIznos = 0
        bIdentifBr = ""
        bSifra_Pat = ""
        bSifra_PatZal = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
    End Sub

    ''' <summary>
    ''' With SebePodigni True the key comes from the object's own bBrojDok; otherwise it comes from
    ''' pBrojDok, as staged by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniStaProdMest"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajStaProdMest"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_SP_Greska"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_SP_Greska"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Parameters are cleared first, so the collection holds only this call's values even when the
    ''' same command object is reused across operations.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Sifra_Mest", bSifra_Mest))
            .Parameters.Add(New SqlParameter("@Datum_Dok", bDatumDok))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            ' Empty optional codes are sent as DBNull rather than "". This mirrors Smesti, where a
            ' NULL column read through Convert.ToString comes back as "", so a NULL survives a
            ' load-and-save round trip.
            If bSifra_Kup = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            If bSifra_Obj = "" Then .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Obj", bSifra_Obj))
            If bSifra_Ser = "" Then .Parameters.Add(New SqlParameter("@Sifra_Ser", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Ser", bSifra_Ser))
            .Parameters.Add(New SqlParameter("@VlIzlPros", bVlIzlPros))
            .Parameters.Add(New SqlParameter("@Iznos", bIznos))
            .Parameters.Add(New SqlParameter("@identif_br", bIdentifBr))
            If bSifra_Pat = "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Pat", bSifra_Pat))
            ' IIf evaluates both branches and returns Object, which suits this case because both
            ' candidates are plain values; the effect matches the If lines above.
            .Parameters.Add(New SqlParameter("@Sifra_Pat_Zaliha", IIf(bSifra_PatZal = "", DBNull.Value, bSifra_PatZal)))
            ' The parameter is looked up by name, so ParamKluc must already have added @Broj_Dok
            ' or this indexer throws.
            If DaliDokrId Then .Parameters("@Broj_Dok").Direction = ParameterDirection.InputOutput
        End With
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
        bBrojDok = Convert.ToString(NovCmd.Parameters("@Broj_Dok").Value)
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 throws FormatException for a non-numeric key such as "", so a key must be
    ''' set before any command using this is built.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(bBrojDok)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(pBrojDok)))
        End With
    End Sub

    ''' <summary>
    ''' NasaGreska is ByRef, so the message written here reaches the caller. The check stops at the
    ''' first problem found.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim imaGreska As Boolean = False
        Dim temp As String
        Dim imaliste As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim mesto As String = modPrv.resTek.GetStrRob("pole")
        temp = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Any key that does not convert to a positive number, for example "0", is reported as a
        ' missing "Broj dok" field.
        If Konv.TxtVoInt(bBrojDok) <= 0 Then temp = "Broj dok"
        If temp <> "" Then
            NasaGreska.Poraka = imaliste & mesto & temp
            Return False
        End If

        ' A message the caller had already placed in NasaGreska also makes validation fail, even
        ' when the key check passed.
        If NasaGreska.Poraka <> "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' DaliSifra controls whether the key column is copied too. Any conversion failure, such as a
    ''' NULL Iznos or Datum_Dok, is shown in a message box and then rethrown, so the caller still
    ''' sees the exception.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bBrojDok = Convert.ToString(sqlRead.Item("Broj_Dok"))
            bSifra_Mest = Convert.ToString(sqlRead.Item("sifra_mest"))
            bDatumDok = Convert.ToDateTime(sqlRead.Item("Datum_Dok"))
            ' The description comes from the OpisOdStaPrMest column, not a column named Opis.
            bOpis = Convert.ToString(sqlRead.Item("OpisOdStaPrMest"))
            bSifra_Kup = Convert.ToString(sqlRead.Item("sifra_kup"))
            bSifra_Obj = Convert.ToString(sqlRead.Item("sifra_obj"))
            bSifra_Ser = Convert.ToString(sqlRead.Item("sifra_ser"))
            bVlIzlPros = Convert.ToString(sqlRead.Item("VlIzlPros"))
            bIznos = Convert.ToDecimal(sqlRead.Item("Iznos"))
            bIdentifBr = Convert.ToString(sqlRead.Item("identif_br"))
            bSifra_Pat = Convert.ToString(sqlRead.Item("Sifra_Pat"))
            bSifra_PatZal = Convert.ToString(sqlRead.Item("Sifra_Pat_Zaliha"))

        Catch Egreska As Exception
            MsgBox("Smesti: " + Egreska.Message + Egreska.Source + Egreska.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The key is only tested when GledajBroj is True; with False this returns True whatever
    ''' bBrojDok holds.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If GledajBroj AndAlso bBrojDok = "" Then
            Return False
        Else
            Return True
        End If
    End Function

#Region "INTERFEJS"

    ''' <summary>
    ''' Dodeluva vrednost na site misleni promenlivi so vrednosti od baza.
    ''' </summary>
    ''' <param name="Broj_Dok">Sifra na objektot.</param>
    ''' <returns>True Ako uspee</returns>
    ''' <remarks></remarks>
    Public Overloads Function Podigni(ByVal NistoNeTreba As String, ByVal Broj_Dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        'Ova e overload-nato zatoa sto Upd istata sifra ( Fields(Sifra_Mest & Sifra_Ser) ) ima dva vo nizata,
        ' pa smeta deka ima dva istoimeni kluca
        pBrojDok = Broj_Dok
        ' The document number is staged in pBrojDok before the base load runs. DodeliOdObj is
        ' raised whether or not the load succeeded.
        Dim uspeh As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return uspeh
    End Function

    Private Function SebePodigni() As Boolean
        ' Used by the BrojDok setter. It passes Nothing for the error holder and raises
        ' DodeliOdObj after every attempt.
        Dim uspeh As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
        RaiseEvent DodeliOdObj()
        Return uspeh
    End Function


    ''' <summary>
    ''' Go dava sledniot broj na dokument
    ''' </summary>
    ''' <param name="cnTek">Konekcija</param>
    ''' <returns></returns>
    Public Function SledenBroj(ByVal cnTek As SqlClient.SqlConnection) As String
        ' Example: if MAX(Broj_Dok) is 41, the result is "42"; on an empty table MAX returns NULL,
        ' tmpBr stays "" and becomes "1". Because KompletenKluc(False) returns True, the early
        ' return is never taken. The caller must supply an open connection.
        Dim tmpBr As String = ""
        If KompletenKluc(False) = False Then Return ""
        Dim sledcmd As New SqlCommand
        With sledcmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Broj_Dok) FROM StaProdMest"
        End With
        ' The reader is closed explicitly below because the connection it holds cannot run another
        ' command while it is open.
        Dim sdr As SqlClient.SqlDataReader = sledcmd.ExecuteReader
        If sdr.Read AndAlso sdr.Item(0) IsNot DBNull.Value Then
            tmpBr = Convert.ToString(Convert.ToInt32(sdr.Item(0)) + 1)
        End If
        sdr.Close()
        If tmpBr = "" Then tmpBr = "1"
        Return tmpBr
    End Function

    ''' <summary>
    ''' @Broj_Dok --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BrojDok() As String
        Get
            Return bBrojDok
        End Get
        Set(ByVal Value As String)
            ' Value.Trim throws on Nothing. After trimming, a non-empty number triggers an
            ' immediate load of that document, so assigning a key replaces all other fields.
            ' Assigning "" only stores it.
            bBrojDok = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' @Sifra_Mest --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sifra_Mest() As String
        Get
            Return bSifra_Mest
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the raw value, but the trimmed value is stored. A change is
            ' reported through ObrabCepnat(True).
            If Value <> bSifra_Mest Then
                bSifra_Mest = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NovoMest() As String
        Get
            Return bNovoMest
        End Get
        Set(ByVal Value As String)
            If Value <> bNovoMest Then
                bNovoMest = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' @Datum_Dok --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DatumDok() As Date
        Get
            Return bDatumDok
        End Get
        Set(ByVal Value As Date)
            ' Dates are compared by their full value, so a different time of day on the same date
            ' also counts as a change.
            If Value <> bDatumDok Then
                bDatumDok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' @Opis --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' @Sifra_Kup --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            ' Trimming before comparing means padding alone is not treated as a change, so
            ' ObrabCepnat is not called for it.
            If Value.Trim <> bSifra_Kup Then
                bSifra_Kup = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' @Sifra_Obj --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_Obj Then
                bSifra_Obj = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Ser() As String
        Get
            Return bSifra_Ser
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_Ser Then
                bSifra_Ser = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' @VlIzlPros --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VlIzlPros() As String
        Get
            Return bVlIzlPros
        End Get
        Set(ByVal Value As String)
            bVlIzlPros = Value.Trim
            If Value <> bVlIzlPros Then ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' @Iznos --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Iznos() As Decimal
        Get
            Return bIznos
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal comparison ignores scale, so 5.0 and 5.00 count as the same value and
            ' trigger nothing.
            If Value <> bIznos Then
                bIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' @identif_br --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Identif_Br() As String
        Get
            Return bIdentifBr
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bIdentifBr Then
                bIdentifBr = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' @Sifra_Pat --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sifra_Pat() As String
        Get
            Return bSifra_Pat
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_Pat Then
                bSifra_Pat = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' @Sifra_Pat_Zaliha --> Vrakja zadadena vrednost
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sifra_Pat_Zaliha() As String
        Get
            Return bSifra_PatZal
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_PatZal Then
                bSifra_PatZal = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True when at least one StaProdMest row uses the given sifra_mest. It runs on the
    ''' shared modPrv.cn connection, not on a supplied one, and a Nothing argument is searched as
    ''' "".
    ''' </summary>
    Public Shared Function ImaPromeniMest(ByVal wMest As String) As Boolean
        Dim nCmd As New SqlCommand
        With nCmd
            .Connection = modPrv.cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT count(*) FROM StaProdMest where sifra_mest=@Sifra_Mest"
            .Parameters.Add(New SqlParameter("@Sifra_Mest", If(wMest, "")))
        End With
        Dim sdr As SqlClient.SqlDataReader = nCmd.ExecuteReader
        Dim bIma As Boolean = False
        If sdr.Read() Then
            If sdr.Item(0) IsNot DBNull.Value Then
                If Convert.ToInt32(sdr.Item(0)) > 0 Then bIma = True
            End If
        End If
        sdr.Close()
        Return bIma
    End Function
#End Region


End Class ' BazaStaProd


Public Class BazaSpremac : Inherits BazaOpstObj
    ''' <summary>
    ''' The key is exposed read-only; it changes only through SmestiKluc, KlucReset or Smesti with
    ''' DaliSifra True.
    ''' </summary>
    Private bSif_Spremac As String
    Private bImeSpremac As String


    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "Spremac"
    End Function

    Protected Overrides Sub KlucReset()
        bSif_Spremac = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_Spremac = Sifra
    End Sub

    ''' <summary>
    ''' Unlike BazaStaProd, a reset here raises DodeliOdObj immediately so listeners see the cleared
    ''' name.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeSpremac = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Insert and update send the same two parameters, code and name; only the procedure name
    ''' differs.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajSpremac"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniSpremac"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_Spremac", bSif_Spremac))
            .Parameters.Add(New SqlParameter("@ImeSpremac", bImeSpremac))
        End With
    End Sub

    ''' <summary>
    ''' Delete goes through a generic procedure that is told the table name alongside the code.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSif_Spremac))
            .Parameters.Add(New SqlParameter("@Tabela", "Spremac"))
        End With
    End Sub

    ''' <summary>
    ''' The name is checked before the code, so when both are empty only the missing name is
    ''' reported.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim imaGreska As Boolean = False
        Dim temp As String
        Dim imaliste As String = modPrv.resTek.GetString("nevneseno")
        Dim mesto As String = modPrv.resTek.GetString("pole")
        temp = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bImeSpremac = "" Then
            temp = modPrv.resTek.GetString("m-imespremac")
            imaGreska = True
        ElseIf bSif_Spremac = "" Then
            temp = modPrv.resTek.GetString("m-sifspremac")
            imaGreska = True
        End If

        If temp <> "" Or imaGreska Then
            NasaGreska.Poraka = imaliste & mesto & temp
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Both values are trimmed on load. Errors are shown in a message box and not rethrown, so the
    ''' caller continues with whatever fields were set before the failure.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_Spremac = Convert.ToString(sqlRead.Item("Sif_Spremac")).Trim
            bImeSpremac = Convert.ToString(sqlRead.Item("ImeSpremac")).Trim
        Catch Egreska As Exception
            MsgBox(Egreska.Message + Egreska.Source + Egreska.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Loading uses the generic sp_PodigniMatic with the code passed in and the table name
    ''' "Spremac", the same pattern as the delete procedure.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSif_Spremac As String)
        With MojCmd
            pSif_Spremac = pSif_Spremac
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSif_Spremac))
            .Parameters.Add(New SqlParameter("@Tabela", "Spremac"))
        End With
    End Sub


#Region "INTERFEJS"
    Public ReadOnly Property Sif_Spremac() As String
        Get
            Return bSif_Spremac
        End Get
    End Property

    Public Property ImeSpremac() As String
        Get
            Return bImeSpremac
        End Get
        Set(ByVal Value As String)
            ' Trim is applied before the comparison, so only a real change of name reaches
            ' ObrabCepnat(True).
            Dim Vrednost As String = Trim(Value)
            If Vrednost <> bImeSpremac Then
                bImeSpremac = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

End Class ' BazaSpremac
