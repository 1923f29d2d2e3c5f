' Handles one row of a serial-number catalog, keyed by article code (Sifra_Art) and serial
' (KontrSer), by filling in the hooks that BazaOpstObj declares: stored-procedure names, parameter
' lists, the key check and the mapping from a reader row to fields. The private b… fields hold the
' current row. Assigning both key parts through the properties loads the row at once, while the
' other setters only store the value and call ObrabCepnat(True). The shared functions skip the
' instance state: they run procedures on the shared connection cn, fill KatSerKlasStru values, and
' work out the next serial in the CD-<article>-nnnnn format.
Imports System.Data.SqlClient

Public Class BazaKatSerKlas
    Inherits BazaOpstObj

    ''' <summary>
    ''' Detached copy of one catalog row, used by the shared methods. When DaliNov is "D",
    ''' ZacuvajIzmeniKatSerKlas inserts; any other value sends the row to the second procedure, and
    ''' every loader here sets it to "N". ImeArt and ImeBoja are only read back and are never sent
    ''' when saving.
    ''' </summary>
    Public Structure KatSerKlasStru
        Public DaliNov As String

        Public Sifra_Art As String
        Public ImeArt As String
        Public KontrSer As String
        Public KontrSerExt As String
        Public AltKontrSer As String
        Public GodProiz As Integer
        Public Opis As String
        Public Masa_Kgr As Decimal
        Public Sila_KW As Decimal

        Public Sifra_Boja As String
        Public ImeBoja As String
    End Structure

#Region "Override metodi"
    Public Overrides Function InternoIme() As String
        Return "KatSerKlas"
    End Function
    ''' <summary>
    ''' Clears only the two key parts; DrugoReset clears the remaining fields, including the
    ''' read-only color name.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Art = "" : bKontrSer = ""
    End Sub
    ''' <summary>
    ''' Left empty: the key reaches the fields through the property setters, through Smesti when
    ''' DaliSifra is True, or as staged p fields for the Podigni overload.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
    End Sub
    Public Overrides Sub DrugoReset()
        bKontrSerExt = ""
        bAltKontrSer = ""
        bOpis = ""
        bGodProiz = 0

        bSifra_Boja = "" : bImeBoja = ""
        bMasa_Kgr = 0D : bSila_KW = 0D
    End Sub
    ''' <summary>
    ''' Raises the same DodeliOdObj event that Podigni and SebePodigni raise after each load, so
    ''' every listener sees a single notification type.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' ParamNov and ParamIzm differ only in the procedure name and share ParamOpst, so the insert
    ''' and update procedures must accept the same parameter list.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajKatSerKlas"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKatSerKlas"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            Dim oPar As SqlParameter

            ' Clearing first lets one SqlCommand be reused between calls without duplicate
            ' parameter names.
            .Parameters.Clear()
            ParamKluc(MojCmd)
            oPar = .Parameters.Add(New SqlParameter("@KontrSerExt", bKontrSerExt))
            oPar = .Parameters.Add(New SqlParameter("@AltKontrSer", bAltKontrSer))
            oPar = .Parameters.Add(New SqlParameter("@Opis", bOpis))
            oPar = .Parameters.Add(New SqlParameter("@GodProiz", bGodProiz))
            ' An empty color code is sent as DBNull under @Sifra_3, so the column gets NULL rather
            ' than an empty string. ImeBoja is never sent, because it is read back from Ime_3.
            If bSifra_Boja = "" Then
                oPar = .Parameters.Add(New SqlParameter("@Sifra_3", System.DBNull.Value))
            Else
                oPar = .Parameters.Add(New SqlParameter("@Sifra_3", bSifra_Boja))
            End If
            oPar = .Parameters.Add(New SqlParameter("@Masa_Kgr", bMasa_Kgr))
            oPar = .Parameters.Add(New SqlParameter("@Sila_KW", bSila_KW))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Delete needs only the two key parameters.
            .CommandText = "SP_BrisiKatSerKlas"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Pre-save check: it fails with the message "Nedefiniran" while eSostojba is Nedefiniran, and
    ''' otherwise returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim sGreska As String
        Dim sNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim sNemaVist As String = resTek.GetStrRob("pole")

        sGreska = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        If sGreska <> "" Then
            NasaGreska.Poraka = sNevneseno & sNemaVist & sGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the reader's current row into the fields. The key columns are read only when
    ''' DaliSifra is True, so a load by a known key keeps the key already held. Text columns are
    ''' trimmed, and the color code and name come from the columns Sifra_3 and Ime_3.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            With sqlRead
                If DaliSifra Then
                    bSifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
                    bKontrSer = Konv.ObjVoStr(.Item("KontrSer"))
                End If
                bKontrSerExt = Konv.ObjVoStr(.Item("KontrSerExt")).Trim()
                bAltKontrSer = Konv.ObjVoStr(.Item("AltKontrSer")).Trim()
                bOpis = Konv.ObjVoStr(.Item("Opis")).Trim()
                bGodProiz = Konv.ObjVoInt(.Item("GodProiz"))

                bSifra_Boja = Konv.ObjVoStr(.Item("Sifra_3")).Trim()
                bImeBoja = Konv.ObjVoStr(.Item("Ime_3")).Trim()
                bMasa_Kgr = Konv.ObjVoDec(.Item("Masa_Kgr"))
                bSila_KW = Konv.ObjVoDec(.Item("Sila_KW"))
            End With
        Catch sqlExc As Exception
            ' Any failure, such as a missing column, is shown in a message box and swallowed.
            ' Fields assigned before the failing column keep their new values and later ones keep
            ' their old values.
            MsgBox(sqlExc.Message & sqlExc.Source & sqlExc.GetBaseException.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' SebePodigni = True takes the key from the current b fields, as set through the properties.
    ''' False takes it from pSifra_Art/pKontrSer, which the public Podigni overload stages just
    ''' before calling the base Podigni.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKatSerKlas"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            Dim oPar As SqlParameter
            oPar = .Parameters.Add(New SqlParameter("@Sifra_Art", bSifra_Art))
            oPar = .Parameters.Add(New SqlParameter("@KontrSer", bKontrSer))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            Dim oPar As SqlParameter
            oPar = .Parameters.Add(New SqlParameter("@Sifra_Art", pSifra_Art))
            oPar = .Parameters.Add(New SqlParameter("@KontrSer", pKontrSer))
        End With
    End Sub

    ''' <summary>
    ''' The key counts as complete only when both the article code and the serial are non-empty. The
    ''' Sifra_Art and KontrSer setters use this to decide whether to load immediately.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Art = "" OrElse bKontrSer = "" Then
            Return (False)
        End If

        Return True
    End Function
#End Region

#Region "Custom metodi"
    ''' <summary>
    ''' Staging fields read only by ParamKluc_OdParam. The overload must assign them before calling
    ''' Podigni(False, ...), or the lookup would use the previous key.
    ''' </summary>
    Private pSifra_Art As String
    Private pKontrSer As String
    ''' <summary>
    ''' Loads by an explicit key without going through the key property setters, so their automatic
    ''' load does not also run. DodeliOdObj is raised whether or not the load succeeded, and the
    ''' result is returned to the caller.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_Art As String, ByVal wKontrSer As String, _
        ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim bOk As Boolean

        pSifra_Art = wSifra_Art : pKontrSer = wKontrSer
        bOk = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

        Return bOk
    End Function

    ''' <summary>
    ''' Called by the key setters once KompletenKluc is True. It uses PodigniOpcii.PostoiNepostoi
    ''' and discards the Greski details. The setters ignore the Boolean result, so a failed load
    ''' shows only through the object's state.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NeMiTrebaNasaGreska As Greski
        Dim bOk As Boolean

        bOk = Podigni(True, PodigniOpcii.PostoiNepostoi, NeMiTrebaNasaGreska)
        RaiseEvent DodeliOdObj()

        Return bOk
    End Function
#End Region

#Region "OE properties"
    Public Event SmenetBroj()
    ''' <summary>
    ''' Raised after every load path and from DodatnoRaise, so listeners can copy the freshly loaded
    ''' values.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Current row values. Smesti, KlucReset and DrugoReset write these directly, bypassing the
    ''' setters and ObrabCepnat.
    ''' </summary>
    Private bSifra_Art As String
    Private bKontrSer As String
    Private bKontrSerExt As String
    Private bAltKontrSer As String
    Private bOpis As String
    Private bGodProiz As Integer
    Private bSifra_Boja As String
    Private bImeBoja As String
    Private bMasa_Kgr As Decimal
    Private bSila_KW As Decimal

    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            ' There is no equality check here, so assigning the same code again reloads the row
            ' whenever the key is complete. Example: setting Sifra_Art = "A1" while KontrSer is
            ' empty loads nothing; setting KontrSer afterwards triggers the load.
            bSifra_Art = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property KontrSer() As String
        Get
            Return bKontrSer
        End Get
        Set(ByVal Value As String)
            ' Completes the key from the other side: if Sifra_Art is already non-empty, this
            ' assignment loads the row immediately.
            bKontrSer = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property KontrSerExt() As String
        Get
            Return bKontrSerExt
        End Get
        Set(ByVal Value As String)
            ' The incoming value is trimmed for the comparison but stored untrimmed. With "X"
            ' stored, assigning "X " is ignored, while assigning "Y " stores "Y " with the space.
            ' ObrabCepnat(True) runs only when the comparison sees a change.
            If Value.Trim() <> bKontrSerExt Then
                bKontrSerExt = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property AltKontrSer() As String
        Get
            Return bAltKontrSer
        End Get
        Set(ByVal Value As String)
            If Value.Trim() <> bAltKontrSer Then
                bAltKontrSer = Value
                ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value.Trim() <> bOpis Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property GodProiz() As Integer
        Get
            Return bGodProiz
        End Get
        Set(ByVal Value As Integer)
            ' Numeric fields compare the value directly, so only a real change reaches
            ' ObrabCepnat.
            If Value <> bGodProiz Then
                bGodProiz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Boja() As String
        Get
            Return bSifra_Boja
        End Get
        Set(ByVal Value As String)
            If Value.Trim() <> bSifra_Boja Then
                bSifra_Boja = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled only by Smesti from Ime_3. Changing Sifra_Boja does not update this name until the
    ''' row is loaded again.
    ''' </summary>
    Public ReadOnly Property ImeBoja() As String
        Get
            Return bImeBoja
        End Get
    End Property

    Public Property Masa_Kgr() As Decimal
        Get
            Return bMasa_Kgr
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bMasa_Kgr Then
                bMasa_Kgr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sila_KW() As Decimal
        Get
            Return bSila_KW
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bSila_KW Then
                bSila_KW = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region

#Region "Shared metodi"
    ''' <summary>
    ''' Saves a structure without an instance. It inserts when DaliNov is "D" and otherwise runs the
    ''' second procedure. It returns True only if ExecuteNonQuery completes; any exception is shown
    ''' in a message box and yields False. The command is not opened here, so cn must already be
    ''' open.
    ''' </summary>
    Public Shared Function ZacuvajIzmeniKatSerKlas(ByVal cKatSer As KatSerKlasStru) As Boolean
        Dim MojCmd As New SqlCommand
        Dim bOk As Boolean = False

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                If cKatSer.DaliNov = "D" Then
                    .CommandText = "SP_ZacuvajKatSerKlas"
                Else
                    .CommandText = "SP_ZacuvajIzmeni_KatSerKlas"
                End If
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", cKatSer.Sifra_Art))
                .Parameters.Add(New SqlParameter("@KontrSer", cKatSer.KontrSer))
                .Parameters.Add(New SqlParameter("@KontrSerExt", cKatSer.KontrSerExt))
                .Parameters.Add(New SqlParameter("@AltKontrSer", cKatSer.AltKontrSer))
                .Parameters.Add(New SqlParameter("@Opis", cKatSer.Opis))
                .Parameters.Add(New SqlParameter("@GodProiz", cKatSer.GodProiz))
                ' Same rule as ParamOpst: an empty color code is stored as NULL under @Sifra_3.
                If Konv.ObjVoStr(cKatSer.Sifra_Boja) = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_3", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_3", cKatSer.Sifra_Boja))
                End If
                .Parameters.Add(New SqlParameter("@Masa_Kgr", cKatSer.Masa_Kgr))
                .Parameters.Add(New SqlParameter("@Sila_KW", cKatSer.Sila_KW))

                .ExecuteNonQuery()
                bOk = True
            End With
        Catch sqlExc As Exception
            MsgBox(sqlExc.Message)
        End Try

        Return bOk
    End Function

    Public Shared Function NajdiPosledenKontrSer(ByVal wSifArt As String, ByRef wPoslKontrSer As String) As Boolean
        Dim MojCmd As New SqlCommand
        Dim bOk As Boolean = False

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_NajdiPosl_KatSerKlas"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@PoslKontrSer", System.Data.SqlDbType.VarChar, 30))
                .Parameters("@PoslKontrSer").Direction = System.Data.ParameterDirection.Output

                .ExecuteNonQuery()
                wPoslKontrSer = Konv.ObjVoStr(MojCmd.Parameters("@PoslKontrSer").Value).Trim()
                bOk = True
            End With
        Catch sqlExc As Exception
            MsgBox(sqlExc.Message)
        End Try

        Return bOk
    End Function

    ''' <summary>
    ''' Returns the number in the last serial, which is the counter already used, so the next serial
    ''' is wInicBrojac + 1. Example: article "123" gives prefix "CD-123-"; a last serial of
    ''' "CD-123-00042" leaves suffix "00042", which converts to 42.
    ''' </summary>
    Public Shared Function NajdiInicBrojac(ByVal wSifArt As String, ByRef wInicBrojac As Integer) As Boolean
        Dim sPoslKontrSer As String
        Dim sPoslPrefix As String
        Dim sPoslBroj As String

        If Not NajdiPosledenKontrSer(wSifArt, sPoslKontrSer) Then Return False
        sPoslPrefix = Prefix_KontrSer_Za_Art(wSifArt)
        ' If the article has no serial yet, the counter starts at 0.
        If sPoslKontrSer = "" Then
            wInicBrojac = 0
        ElseIf sPoslKontrSer.StartsWith(sPoslPrefix) Then
            sPoslBroj = sPoslKontrSer.Substring(sPoslPrefix.Length)
            wInicBrojac = Konv.TxtVoInt(sPoslBroj)
            ' A suffix that converts to zero or less is rejected with a message, so no counter is
            ' derived from it.
            If wInicBrojac <= 0 Then
                MsgBox("Neocekuvan prethoden seriski broj " & sPoslKontrSer)
                Return False
            End If
        Else
            ' A last serial that does not start with this article's prefix cannot be parsed, so
            ' the function reports it and stops.
            MsgBox("Neocekuvan prethoden seriski broj " & sPoslKontrSer)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Must build the same prefix as KontrSer_Za_Art. If the two differ, NajdiInicBrojac's
    ''' StartsWith test fails for every serial this class creates.
    ''' </summary>
    Public Shared Function Prefix_KontrSer_Za_Art(ByVal wSifArt As String) As String
        Return "CD-" & wSifArt & "-"
    End Function
    Public Shared Function KontrSer_Za_Art(ByVal wSifArt As String, ByVal wReden As Integer) As String
        ' Pads the counter to five digits: ("123", 43) gives "CD-123-00043". PadLeft does not
        ' truncate, so 123456 gives "CD-123-123456", and NajdiInicBrojac still reads it because it
        ' takes everything after the prefix.
        Return "CD-" & wSifArt & "-" & wReden.ToString.PadLeft(5, "0"c)
    End Function

    ''' <summary>
    ''' Runs the command prepared by SpremiKomandaSerBrOdZaliha and returns one structure per row in
    ''' acSerBr. It returns True when the reader finished without an exception, even if no rows came
    ''' back.
    ''' </summary>
    Public Shared Function PodigniSerBrOdZaliha(ByVal wSifOe As String, ByVal wDodOe As String, ByVal wSifArt As String, ByVal wKolku As Integer, _
        ByRef acSerBr() As KatSerKlasStru) As Boolean
        Dim MojCmd As New SqlCommand
        Dim MojRead As SqlDataReader
        Dim bOk As Boolean = False

        Try
            SpremiKomandaSerBrOdZaliha(MojCmd, wSifOe, wDodOe, wSifArt, wKolku)
            MojRead = MojCmd.ExecuteReader()
            Dim iRow As Integer = -1

            ' An upper bound of -1 makes a zero-length array, so the caller gets an empty array
            ' rather than Nothing when no rows arrive.
            ReDim acSerBr(iRow) ' za iRow vo sprotivno ne prodolzuva
            With MojRead
                While .Read()
                    iRow += 1
                    ' The array grows by one slot per row, and each ReDim Preserve copies the
                    ' existing rows.
                    ReDim Preserve acSerBr(iRow)
                    With acSerBr(iRow)
                        .DaliNov = "N"
                        ' The article code comes from the argument, not from the row. Only the
                        ' color code and name are trimmed here, unlike Smesti, which trims every
                        ' text column.
                        .Sifra_Art = wSifArt
                        .ImeArt = Konv.ObjVoStr(MojRead.Item("ImeArt"))
                        .KontrSer = Konv.ObjVoStr(MojRead.Item("KontrSer"))
                        .KontrSerExt = Konv.ObjVoStr(MojRead.Item("KontrSerExt"))
                        .AltKontrSer = Konv.ObjVoStr(MojRead.Item("AltKontrSer"))
                        .GodProiz = Konv.ObjVoInt(MojRead.Item("GodProiz"))
                        .Opis = Konv.ObjVoStr(MojRead.Item("Opis"))
                        .Sifra_Boja = Konv.ObjVoStr(MojRead.Item("Sifra_3")).Trim()
                        .ImeBoja = Konv.ObjVoStr(MojRead.Item("Ime_3")).Trim()
                        .Masa_Kgr = Konv.ObjVoDec(MojRead.Item("Masa_Kgr"))
                        .Sila_KW = Konv.ObjVoDec(MojRead.Item("Sila_KW"))
                    End With
                End While
                .Close()
                bOk = True
            End With
        Catch sqlExc As Exception
            ' The reader may be Nothing if ExecuteReader itself failed, so errors from Close are
            ' swallowed so the message still appears. Rows read before the failure stay in
            ' acSerBr, but the result is False.
            Try
                MojRead.Close()
            Catch ex As Exception

            End Try
            MsgBox(sqlExc.Message)
        End Try

        Return bOk
    End Function

    Public Shared Sub SpremiKomandaSerBrOdZaliha(ByVal MojCmd As SqlCommand, ByVal wSifOe As String, ByVal wDodOe As String, ByVal wSifArt As String, ByVal wKolku As Integer)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_Daj_KatSerKlas_Od_SoMag"
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
            If wDodOe <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Dod", wDodOe))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
            .Parameters.Add(New SqlParameter("@Kolku", wKolku))
        End With
    End Sub

    ''' <summary>
    ''' Same command shape as SpremiKomandaSerBrOdZaliha, but without the organizational-unit
    ''' parameters.
    ''' </summary>
    Public Shared Sub SpremiKomandaSerBrOdBiloKade(ByVal MojCmd As SqlCommand, ByVal wSifArt As String, ByVal wKolku As Integer)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_Daj_KatSerKlas_Od_BiloKade"
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
            .Parameters.Add(New SqlParameter("@Kolku", wKolku))
        End With
    End Sub

    Public Shared Sub SpremiKomandaSerBrOdBiloKadeBiloKojArt(ByVal MojCmd As SqlCommand, ByVal wKolku As Integer)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_Daj_KatSerKlas_CelaBaza"
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Kolku", wKolku))
        End With
    End Sub

    ''' <summary>
    ''' Looks up one row by article and external serial. Blank arguments return False without
    ''' querying. True means the query ran, not that a row was found: when nothing matches, cSerBr
    ''' is left exactly as the caller passed it.
    ''' </summary>
    Public Shared Function PodigniSporedKontrSerExt(ByVal wSifArt As String, ByVal wKontrSerExt As String, ByRef cSerBr As KatSerKlasStru) As Boolean
        Dim MojCmd As New SqlCommand
        Dim MojRead As SqlDataReader
        Dim bOk As Boolean = False

        If wSifArt.Trim() = "" OrElse wKontrSerExt.Trim() = "" Then
            Return False
        End If

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_Spored_KontrSerExt"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@KontrSerExt", wKontrSerExt))
                MojRead = .ExecuteReader()
            End With
            With MojRead
                ' Only the first row is used; any further matches are ignored.
                If .Read() Then
                    cSerBr.DaliNov = "N"
                    cSerBr.Sifra_Art = Konv.ObjVoStr(MojRead.Item("Sifra_Art"))
                    cSerBr.ImeArt = Konv.ObjVoStr(MojRead.Item("ImeArt"))
                    cSerBr.KontrSer = Konv.ObjVoStr(MojRead.Item("KontrSer"))
                    cSerBr.KontrSerExt = Konv.ObjVoStr(MojRead.Item("KontrSerExt"))
                    cSerBr.AltKontrSer = Konv.ObjVoStr(MojRead.Item("AltKontrSer"))
                    cSerBr.GodProiz = Konv.ObjVoInt(MojRead.Item("GodProiz"))
                    cSerBr.Opis = Konv.ObjVoStr(MojRead.Item("Opis"))
                    cSerBr.Sifra_Boja = Konv.ObjVoStr(MojRead.Item("Sifra_3")).Trim()
                    cSerBr.ImeBoja = Konv.ObjVoStr(MojRead.Item("Ime_3")).Trim()
                    cSerBr.Masa_Kgr = Konv.ObjVoDec(MojRead.Item("Masa_Kgr"))
                    cSerBr.Sila_KW = Konv.ObjVoDec(MojRead.Item("Sila_KW"))
                End If
                .Close()
                bOk = True
            End With
        Catch sqlExc As Exception
            Try
                MojRead.Close()
            Catch ex As Exception

            End Try
            MsgBox(sqlExc.Message)
        End Try

        Return bOk
    End Function

    ''' <summary>
    ''' Same pattern as PodigniSporedKontrSerExt, but it searches every article by serial alone. The
    ''' article code is taken from the returned row.
    ''' </summary>
    Public Shared Function PodigniSporedKontrSer_SiteArt(ByVal wKontrSer As String, ByRef cSerBr As KatSerKlasStru) As Boolean
        Dim MojCmd As New SqlCommand
        Dim MojRead As SqlDataReader
        Dim bOk As Boolean = False

        If wKontrSer.Trim() = "" Then
            Return False
        End If

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_Spored_KontrSer_SiteArt"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KontrSer", wKontrSer))
                MojRead = .ExecuteReader()
            End With
            With MojRead
                If .Read() Then
                    cSerBr.DaliNov = "N"
                    cSerBr.Sifra_Art = Konv.ObjVoStr(MojRead.Item("Sifra_Art"))
                    cSerBr.ImeArt = Konv.ObjVoStr(MojRead.Item("ImeArt"))
                    cSerBr.KontrSer = Konv.ObjVoStr(MojRead.Item("KontrSer"))
                    cSerBr.KontrSerExt = Konv.ObjVoStr(MojRead.Item("KontrSerExt"))
                    cSerBr.AltKontrSer = Konv.ObjVoStr(MojRead.Item("AltKontrSer"))
                    cSerBr.GodProiz = Konv.ObjVoInt(MojRead.Item("GodProiz"))
                    cSerBr.Opis = Konv.ObjVoStr(MojRead.Item("Opis"))
                    cSerBr.Sifra_Boja = Konv.ObjVoStr(MojRead.Item("Sifra_3")).Trim()
                    cSerBr.ImeBoja = Konv.ObjVoStr(MojRead.Item("Ime_3")).Trim()
                    cSerBr.Masa_Kgr = Konv.ObjVoDec(MojRead.Item("Masa_Kgr"))
                    cSerBr.Sila_KW = Konv.ObjVoDec(MojRead.Item("Sila_KW"))
                End If
                .Close()
                bOk = True
            End With
        Catch sqlExc As Exception
            Try
                MojRead.Close()
            Catch ex As Exception

            End Try
            MsgBox(sqlExc.Message)
        End Try

        Return bOk
    End Function

    ''' <summary>
    ''' Searches every article by external serial. As in the other lookups, a True result with no
    ''' matching row leaves cSerBr unchanged.
    ''' </summary>
    Public Shared Function PodigniSporedKontrSerExt_SiteArt(ByVal wKontrSerExt As String, ByRef cSerBr As KatSerKlasStru) As Boolean
        Dim MojCmd As New SqlCommand
        Dim MojRead As SqlDataReader
        Dim bOk As Boolean = False

        If wKontrSerExt.Trim() = "" Then
            Return False
        End If

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_Spored_KontrSerExt_SiteArt"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KontrSerExt", wKontrSerExt))
                MojRead = .ExecuteReader()
            End With
            With MojRead
                If .Read() Then
                    cSerBr.DaliNov = "N"
                    cSerBr.Sifra_Art = Konv.ObjVoStr(MojRead.Item("Sifra_Art"))
                    cSerBr.ImeArt = Konv.ObjVoStr(MojRead.Item("ImeArt"))
                    cSerBr.KontrSer = Konv.ObjVoStr(MojRead.Item("KontrSer"))
                    cSerBr.KontrSerExt = Konv.ObjVoStr(MojRead.Item("KontrSerExt"))
                    cSerBr.AltKontrSer = Konv.ObjVoStr(MojRead.Item("AltKontrSer"))
                    cSerBr.GodProiz = Konv.ObjVoInt(MojRead.Item("GodProiz"))
                    cSerBr.Opis = Konv.ObjVoStr(MojRead.Item("Opis"))
                    cSerBr.Sifra_Boja = Konv.ObjVoStr(MojRead.Item("Sifra_3")).Trim()
                    cSerBr.ImeBoja = Konv.ObjVoStr(MojRead.Item("Ime_3")).Trim()
                    cSerBr.Masa_Kgr = Konv.ObjVoDec(MojRead.Item("Masa_Kgr"))
                    cSerBr.Sila_KW = Konv.ObjVoDec(MojRead.Item("Sila_KW"))
                End If
                .Close()
                bOk = True
            End With
        Catch sqlExc As Exception
            Try
                MojRead.Close()
            Catch ex As Exception

            End Try
            MsgBox(sqlExc.Message)
        End Try

        Return bOk
    End Function

    ''' <summary>
    ''' Reuses the instance logic rather than a reader. Assigning Sifra_Art first does not load
    ''' because KontrSer is still empty; assigning KontrSer then completes the key and loads through
    ''' SebePodigni. Blank arguments return False.
    ''' </summary>
    Public Shared Function PodigniSporedKontrSer(ByVal wSifArt As String, ByVal wKontrSer As String, ByRef cSerBr As KatSerKlasStru) As Boolean
        Dim cBazaKatSer As BazaKatSerKlas
        Dim bOk As Boolean = False

        If wSifArt.Trim() = "" OrElse wKontrSer.Trim() = "" Then
            Return False
        End If

        cBazaKatSer = New BazaKatSerKlas()
        With cBazaKatSer
            .Sifra_Art = wSifArt
            .KontrSer = wKontrSer
            ' Fills the structure only when the instance reports the row came from the database,
            ' so a missing serial returns False and leaves cSerBr untouched.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                cSerBr.DaliNov = "N"
                cSerBr.Sifra_Art = wSifArt
                ' The instance does not carry the article name, so ImeArt is returned empty on
                ' this path.
                cSerBr.ImeArt = ""
                cSerBr.KontrSer = wKontrSer
                cSerBr.KontrSerExt = .KontrSerExt
                cSerBr.AltKontrSer = .AltKontrSer
                cSerBr.GodProiz = .GodProiz
                cSerBr.Opis = .Opis
                cSerBr.Sifra_Boja = .Sifra_Boja
                cSerBr.ImeBoja = .ImeBoja
                cSerBr.Masa_Kgr = .Masa_Kgr
                cSerBr.Sila_KW = .Sila_KW
                bOk = True
            End If
        End With

        Return bOk
    End Function
#End Region

End Class
