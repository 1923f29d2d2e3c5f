' Keeps one customer group in memory: its code, name, active flag, a list of division codes and a
' list of customer rows, each row with an optional object. The group is loaded and saved through
' stored procedures. The Param overrides build the commands for the group record itself. The
' Dodatno overrides handle the child rows: a new group inserts its division and customer rows, a
' deletion removes them, and an edit removes them all and inserts the current ones again. Loading
' fills the main fields through Smesti, then PodigniDodatno reads the customer rows and the
' division codes. The setters call ObrabCepnat(True) only when a value actually differs.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaGrKupObj
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after DrugoReset clears the fields and whenever the base class calls DodatnoRaise.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' One customer row of the group. An empty Sifra_Obj means no object and is saved as NULL.
    ''' </summary>
    Public Structure KomintSta
        Dim Sifra_Kup As String
        Dim ImeKup As String
        Dim Sifra_Obj As String
        Dim imeObj As String
    End Structure

    Private bSif_GrKup As String
    Private bImeGrKup As String
    Private bAktivna As String
    ''' <summary>
    ''' Division codes. DrugoReset and SmestiOrgEd always leave at least one slot, which holds an
    ''' empty string when there are no divisions. Empty entries are skipped when saving and in
    ''' DajNizaOrgEd.
    ''' </summary>
    Private bDivizija() As String
    Private pSif_GrKup As String
    ''' <summary>
    ''' Customer rows. An empty array means the group has none. Nothing, which can only come through
    ''' the StavkiKomint setter, makes saving and deleting customer rows do nothing.
    ''' </summary>
    Private bStavkiKomint() As KomintSta

    Public Overrides Function InternoIme() As String
        Return "GrKup"
    End Function

    Protected Overrides Sub KlucReset()
        bSif_GrKup = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_GrKup = Sifra.Trim()
    End Sub

    ''' <summary>
    ''' bStavkiKomint becomes an empty array rather than Nothing, so a later delete still clears the
    ''' customer rows stored for the group.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeGrKup = ""
        bAktivna = ""
        ReDim bDivizija(0)
        bDivizija(0) = ""
        ReDim bStavkiKomint(-1)

        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Runs sp_ZacuvajGrKupDiv once per non-empty division code on the caller's command, then saves
    ''' the customer rows. For {"01","","03"} two calls run. The StoredProcedure command type set
    ''' here stays in force for ZacuvajKomintStavki.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim MojDiv As Integer, MaxDiv As Integer
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajGrKupDiv"
            For MojDiv = 0 To UBound(bDivizija)
                If bDivizija(MojDiv) <> "" Then
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Div", bDivizija(MojDiv)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        ZacuvajKomintStavki(MojCmd)
        Return True
    End Function

    Private Function ZacuvajKomintStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bStavkiKomint Is Nothing Then Return True
        Dim i As Integer, iMax As Integer
        With MojCmd
            For i = 0 To UBound(bStavkiKomint)
                If bStavkiKomint(i).Sifra_Kup <> "" Then
                    .CommandText = "sp_ZacuvajSGrKupObj"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bStavkiKomint(i).Sifra_Kup))
                    ' IIf yields an Object, so an empty object code can be sent as DBNull and the
                    ' column gets NULL.
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(bStavkiKomint(i).Sifra_Obj = "", DBNull.Value, bStavkiKomint(i).Sifra_Obj)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' An edit replaces the child rows wholesale: every division and customer row of the group is
    ''' deleted first, then the current arrays are inserted. Reversing the two calls would delete
    ''' the rows just saved.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiGrKupDiv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
            .ExecuteNonQuery()
        End With
        BrisiKomintStavki(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes all customer rows of the group in one call. The command type comes from
    ''' DodatnoBrisi, which sets it before calling here.
    ''' </summary>
    Private Function BrisiKomintStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bStavkiKomint Is Nothing Then Return True
        With MojCmd
            .CommandText = "SP_BrisiSGrKupObj"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Customer rows are looked up by bSif_GrKup, so that field must already hold the group's code.
    ''' The division reader opens only after PodigniKomintStavki has closed its own reader, because
    ''' a SqlConnection without multiple active result sets allows one open reader at a time.
    ''' Finally closes this reader even if SmestiOrgEd throws.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSif_GrKup As String, ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand
        Dim sqlRead As SqlDataReader
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrKupDiv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrKup", pSif_GrKup))
        End With
        PodigniKomintStavki(cnTek)
        sqlRead = MojCmd.ExecuteReader()
        Try
            SmestiOrgEd(sqlRead)
        Finally
            sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The array starts with 101 slots (0 to 100) and grows by 100. The 102nd row makes MojRed 101,
    ''' which raises MaxRed to 200. At the end the array is trimmed to MojRed, so no rows leaves an
    ''' empty array rather than Nothing.
    ''' </summary>
    Private Sub PodigniKomintStavki(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand
        Dim MojRed As Integer = -1
        Dim MaxRed As Integer = 100
        ReDim bStavkiKomint(MaxRed)
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSGrKupObj"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
        End With
        Dim Cit As SqlDataReader = MojCmd.ExecuteReader
        Dim iStavka As Integer
        While (Cit.Read())
            MojRed += 1
            If MojRed > MaxRed Then
                MaxRed += 100
                ReDim Preserve bStavkiKomint(MaxRed)
            End If
            iStavka = MojRed
            With bStavkiKomint(iStavka)
                ' CType to String throws on a NULL customer code or name. The object columns go
                ' through ObjVoStr instead.
                .Sifra_Kup = CType(Cit.Item("Sifra_Kup"), String)
                .ImeKup = CType(Cit.Item("ImeKup"), String)
                .Sifra_Obj = ObjVoStr(Cit.Item("Sifra_Obj"))
                .imeObj = ObjVoStr(Cit.Item("ImeObj"))
            End With
        End While
        ReDim Preserve bStavkiKomint(MojRed)
        Cit.Close()
    End Sub

    ''' <summary>
    ''' Loads the main record through the shared sp_PodigniMatic procedure, naming the table GrKup.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSif_GrKup As String)
        With MojCmd
            pSif_GrKup = pSif_GrKup
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSif_GrKup))
            .Parameters.Add(New SqlParameter("@Tabela", "GrKup"))
        End With
    End Sub

    ''' <summary>
    ''' These parameters are shared by insert and update. Both callers clear the collection before
    ''' adding them.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
            .Parameters.Add(New SqlParameter("@Ime_GrKup", bImeGrKup))
            .Parameters.Add(New SqlParameter("@Aktivna", bAktivna))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrKup"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrKup"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_GrKup))
            .Parameters.Add(New SqlParameter("@Tabela", "GrKup"))
        End With
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure: undefined state, then an empty code,
    ''' then an empty name. For an empty name the message joins the nevneseno and pole texts with
    ''' the Ime label, all taken from resTek.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim sPoranaPrefix As String
        Dim sPoranaSufix As String
        Dim sMoze As String

        sPoranaPrefix = resTek.GetStrRob("nevneseno")
        sPoranaSufix = resTek.GetStrRob("pole")

        sMoze = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSif_GrKup = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged")
            Return False
        End If


        If bImeGrKup = "" Then sMoze = resTek.GetStrRob("Ime")

        If sMoze <> "" Then
            NasaGreska.Poraka = sPoranaPrefix & sPoranaSufix & sMoze
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' A NULL in sif_GrKup or ime_GrKup makes CType throw. The catch then shows a message box, and
    ''' the fields after the failing one keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_GrKup = CType(sqlRead.Item("sif_GrKup"), String).Trim
            bImeGrKup = CType(sqlRead.Item("ime_GrKup"), String).Trim
            bAktivna = ObjVoStr(sqlRead.Item("Aktivna"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Private Sub SmestiOrgEd(ByVal sqlReadbark As SqlDataReader)
        Dim MojRed As Integer = -1
        Dim MaxRed As Integer = 300
        ' The array starts with 301 slots, indexes 0 to 300, grows 100 slots at a time and is
        ' trimmed to the rows read. No rows leave the same single empty slot as DrugoReset.
        ReDim bDivizija(MaxRed)
        While (sqlReadbark.Read())
            MojRed += 1
            If MojRed > MaxRed Then
                MaxRed += 100
                ReDim Preserve bDivizija(MaxRed)
            End If
            bDivizija(MojRed) = CType(sqlReadbark.Item("Sifra_Div"), String)
        End While
        If MojRed < 0 Then
            ReDim bDivizija(0)
            bDivizija(0) = ""
        Else
            ReDim Preserve bDivizija(MojRed)
        End If
    End Sub

    Public ReadOnly Property Sif_GrKup() As String
        Get
            Sif_GrKup = bSif_GrKup
        End Get
    End Property
    Public Property ImeGrKup() As String
        Get
            ImeGrKup = bImeGrKup
        End Get
        Set(ByVal Value As String)
            Dim pbImeGrKup As String
            pbImeGrKup = Trim(Value)
            If pbImeGrKup <> bImeGrKup Then
                bImeGrKup = pbImeGrKup
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Aktivna() As String
        Get
            Aktivna = bAktivna
        End Get
        Set(ByVal Value As String)
            Dim pbAktivna As String
            pbAktivna = Value
            ' The change test uses the value as passed, while the stored value is upper-cased.
            ' Setting "a" over a stored "A" therefore counts as a change and stores "A" again.
            If pbAktivna <> bAktivna Then
                bAktivna = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored array itself, so edits made through it do not reach
    ''' ObrabCepnat.
    ''' </summary>
    Public Property Divizii() As String()
        Get
            Divizii = bDivizija
        End Get
        Set(ByVal Value As String())
            Dim pbDivizija() As String
            Dim MaxRed As Integer
            Dim MojRed As Integer

            ' Value is copied first. If the lengths differ, the stored array is reallocated with
            ' empty slots, so every new non-empty entry counts as changed. Example: stored
            ' {"A","B"} and new {"A","C"} keep the array, and only index 1 is updated. ObrabCepnat
            ' runs once per differing entry.
            MaxRed = UBound(Value)
            ReDim pbDivizija(MaxRed)
            Array.Copy(Value, pbDivizija, MaxRed + 1)

            If pbDivizija.Length <> bDivizija.Length Then
                ReDim bDivizija(MaxRed)
            End If
            For MojRed = 0 To MaxRed
                If pbDivizija(MojRed) <> bDivizija(MojRed) Then
                    bDivizija(MojRed) = pbDivizija(MojRed).Trim()
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property


    ''' <summary>
    ''' Joins the non-empty division codes with ", ". For {"01","","03"} this gives "01, 03", and no
    ''' codes give an empty string.
    ''' </summary>
    Public ReadOnly Property DajNizaOrgEd() As String
        Get
            Dim MojRed As Integer
            DajNizaOrgEd = ""
            For MojRed = 0 To UBound(bDivizija)
                If bDivizija(MojRed) <> "" Then
                    If DajNizaOrgEd <> "" Then DajNizaOrgEd += ", "
                    DajNizaOrgEd += bDivizija(MojRed)
                End If
            Next
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the stored array itself. The setter copies element by element and reuses
    ''' the stored array when the length matches. Unlike the other setters, it does not call
    ''' ObrabCepnat.
    ''' </summary>
    Public Property StavkiKomint() As KomintSta()
        Get
            StavkiKomint = bStavkiKomint
        End Get
        Set(ByVal Value As KomintSta())
            If Value Is Nothing Then
                bStavkiKomint = Nothing
                Return
            End If
            Dim i As Integer
            Dim MaxRed As Integer = UBound(Value)

            If bStavkiKomint Is Nothing OrElse Value.Length <> bStavkiKomint.Length Then
                ReDim bStavkiKomint(MaxRed)
            End If

            For i = 0 To MaxRed
                bStavkiKomint(i) = Value(i)
            Next
        End Set
    End Property

End Class
