' Holds, for one key, a list of discount rows (StavkiCeni) that pair a sub-group code with a buyer
' type code, loads them through stored procedures and saves them by deleting and re-inserting. The
' Invertiran_TipKup flag decides which side is the key: with "D" the key is bTipKup and each row's
' Sifra is a sub-group code, otherwise the key is bSifPodg and each row's Sifra is a buyer type
' code. Setting Sifra_Podg or TipKup reloads through SebePodigni once KompletenKluc accepts the
' key. KompletenKluc reads the flag, so the write-only options should be set before the key.
' PodigniDodatno fills bRabati through SmestiCeni, and the Dodatno* methods write it back.
Imports System.Data.SqlClient

Public Class BazaCenPodgr
	Inherits BazaOpstObj

    Public Event DodeliOdObj()

	Private bSifPodg As String
	''' <summary>
	''' Nothing when no rows were read or none were assigned; each entry's Sifra holds the code of
	''' the side that is not the key.
	''' </summary>
	Private bRabati() As StavkiCeni
	Private bTipKup As String
    ''' <summary>
    ''' Only "D" selects inverted mode; any other value, including the default "", keeps normal
    ''' mode.
    ''' </summary>
    Private bInvertiran_TipKup As String = ""
    Private bTipTipKup As String = "T"
    ''' <summary>
    ''' Lookups send "B" only for "B" and "P" for anything else, but saving and deleting send this
    ''' value unchanged, e.g. "X" is read as "P" and written as "X".
    ''' </summary>
    Private bTipTipArt As String = "P"
    Private bSamoOdCenPoPodgr As String = "N"

	Public Overrides Function InternoIme() As String
		Return "CenPodgr"
	End Function

    ''' <summary>
    ''' Both keys are cleared whatever the mode.
    ''' </summary>
    Protected Overrides Sub KlucReset()
		bSifPodg = "" : bTipKup = ""
    End Sub

    ''' <summary>
    ''' The key always goes to bSifPodg, even in inverted mode.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifPodg = Sifra
    End Sub

    ''' <summary>
    ''' Drops the rows and raises DodeliOdObj so that listeners can refresh.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bRabati = Nothing
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' Runs sp_ZacuvajCenPoPodgr once per usable row on the caller's command; with no rows it
    ''' writes nothing and still returns True.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bRabati Is Nothing Then Return True
        Dim i As Integer

        With MojCmd

            .CommandType = CommandType.StoredProcedure

            For i = 0 To UBound(bRabati)
                ' Rows with an empty code or a negative Iznos are skipped without an error; VoRed
                ' is the step that reports negative values.
                If bRabati(i).Sifra <> "" And bRabati(i).Iznos >= 0 Then
                    .CommandText = "sp_ZacuvajCenPoPodgr"
                    .Parameters.Clear()
                    ' In inverted mode the key goes to @TipKup and the row code to @Sifra_podelba;
                    ' normal mode swaps them.
                    If bInvertiran_TipKup = "D" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_podelba", bRabati(i).Sifra))
                        .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bTipKup))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_podelba", bSifPodg))
                        .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bRabati(i).Sifra))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", 0.0))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uces", bRabati(i).Iznos))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uces2", bRabati(i).Uces2))
                    .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podelba", bTipTipArt))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' The rows are replaced as a whole: the key's rows are deleted first, then reinserted. The
    ''' reverse order would delete the rows just written.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True

    End Function

    ''' <summary>
    ''' Deletes every row for the active key and bTipTipArt; inverted mode uses the _Inv procedure
    ''' keyed by buyer type.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            If bInvertiran_TipKup = "D" Then
                .CommandText = "sp_BrisiCenPoPodgr_Inv"
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bTipKup))
            Else
                .CommandText = "sp_BrisiCenPoPodgr"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_podelba", bSifPodg))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@tip_podelba", bTipTipArt))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Uses its own command on the given connection, reads all rows into bRabati through
    ''' SmestiCeni, then closes the reader.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand()
        Dim sqlRead As SqlClient.SqlDataReader

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            If bInvertiran_TipKup = "D" Then
                .CommandText = "sp_lkpCenPodgr_Inv"
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bTipKup))
            Else
                .CommandText = "sp_lkpCenPodgr"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_podelba", bSifPodg))
                .Parameters.Add(New SqlClient.SqlParameter("@TipTipKup", bTipTipKup))
            End If
            If bTipTipArt = "B" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_podelba", "B"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_podelba", "P"))
            End If
            If bSamoOdCenPoPodgr = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@SamoOdCenPoPodgr", "D"))
        End With
        sqlRead = MojCmd.ExecuteReader

        SmestiCeni(sqlRead)

        sqlRead.Close()

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()
            If bInvertiran_TipKup = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bTipKup))
                If bTipTipKup = "1" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo1"))
                ElseIf bTipTipKup = "2" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo2"))
                ElseIf bTipTipKup = "3" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo3"))
                ElseIf bTipTipKup = "4" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo4"))
                ElseIf bTipTipKup = "5" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo5"))
                ElseIf bTipTipKup = "6" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo6"))
                ElseIf bTipTipKup = "7" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo7"))
                ElseIf bTipTipKup = "K" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Komint"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Gtipkup"))
                End If
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifPodg))
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Podgrupi"))
            End If

        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		ParamOpst(MojCmd)
    End Sub

	''' <summary>
	''' Both insert and update name SP_ZacuvajNisto with no parameters; the rows themselves are
	''' written by DodatnoNov and DodatnoIzm.
	''' </summary>
	Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"

			.Parameters.Clear()

		End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"

            .Parameters.Clear()

        End With
    End Sub

    ''' <summary>
    ''' Fails when the object is undefined or any row has a negative Iznos; the message is built
    ''' from resource strings.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim StrPorG As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        Dim lokGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If lokGreska <> "" Then
            NasaGreska.Poraka = StrPorG & StrPole & lokGreska
            Return False
        End If
        If bRabati Is Nothing = False Then
            For i As Integer = 0 To UBound(bRabati)
                If bRabati(i).Iznos < 0 Then
                    NasaGreska.Poraka = resTek.GetStrRob("mp-Uces") & " " & resTek.GetStrRob("nenegat")
                    Return False
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' The key is complete when the key of the active mode is non-empty; the other key is not
    ''' checked.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bInvertiran_TipKup = "D" Then
            If bTipKup = "" Then Return False
        Else
            If bSifPodg = "" Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The Greski result of Podigni is discarded; only the success flag is returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim lokGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, lokGreska)
    End Function

    ''' <summary>
    ''' When DaliSifra is set, reads the key column that matches the mode, trimmed. Errors are shown
    ''' in a message box and not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                If bInvertiran_TipKup = "D" Then
                    bTipKup = Convert.ToString(sqlRead("TipKup")).Trim
                Else
                    bSifPodg = Convert.ToString(sqlRead("Sifra_podg")).Trim
                End If
            End If

        Catch Ex As Exception
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Grows the array by one slot per row. ReDim to -1 starts it empty, and zero rows leave
    ''' bRabati as Nothing, so callers test for Nothing rather than for length. For example, 3 rows
    ''' give indices 0..2.
    ''' </summary>
    Private Sub SmestiCeni(ByVal sqlReadbark As SqlClient.SqlDataReader)

        Dim i As Integer = -1

        ReDim bRabati(i)

        While sqlReadbark.Read
            i += 1
            ReDim Preserve bRabati(i)
            ' Row codes are stored untrimmed, unlike the key in Smesti.
            If bInvertiran_TipKup = "D" Then
                bRabati(i).Sifra = Convert.ToString(sqlReadbark("Sifra_Podelba"))
                bRabati(i).Ime = Konv.ObjVoStr(sqlReadbark("ImePodelba"))
            Else
                bRabati(i).Sifra = Convert.ToString(sqlReadbark("TipKup"))
                bRabati(i).Ime = Konv.ObjVoStr(sqlReadbark("ImeTipKup"))
            End If
            bRabati(i).Iznos = Konv.ObjVoDec(sqlReadbark("Uces"))
            bRabati(i).Uces2 = Konv.ObjVoDec(sqlReadbark("Uces2"))
        End While
        If i < 0 Then
            bRabati = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The setter reloads only when the value changes and the key is complete; assigning the same
    ''' value does nothing.
    ''' </summary>
    Public Property Sifra_Podg() As String
        Get
            Return bSifPodg
        End Get
        Set(ByVal Value As String)
            If Value <> bSifPodg Then
                bSifPodg = Value
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property TipKup() As String
        Get
            Return bTipKup
        End Get
        Set(ByVal Value As String)
            If Value <> bTipKup Then
                bTipKup = Value
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' None of these write-only options reloads anything by itself; they take effect on the next
    ''' key change, load or save.
    ''' </summary>
    Public WriteOnly Property Invertiran_TipKup() As String
        Set(ByVal Value As String)
            bInvertiran_TipKup = Value
        End Set
    End Property

    Public WriteOnly Property CenPoPodgrTipKup() As String
        Set(ByVal Value As String)
            bTipTipKup = Value

        End Set
    End Property

    Public WriteOnly Property CenPoPodgrTipArt() As String
        Set(ByVal Value As String)
            bTipTipArt = Value
        End Set
    End Property

    Public WriteOnly Property SamoOdCenPoPodgr() As String
        Set(ByVal Value As String)
            bSamoOdCenPoPodgr = Value

        End Set
    End Property

    ''' <summary>
    ''' The setter compares the incoming entries one by one with Equals and overwrites and calls
    ''' ObrabCepnat(True) only for entries that differ. For example, assigning the same three
    ''' entries calls nothing.
    ''' </summary>
    Public Property StavkiCeni() As StavkiCeni()
        Get
            Return bRabati

        End Get
        Set(ByVal Value As StavkiCeni())
            ' Assigning Nothing calls ObrabCepnat only if rows existed before.
            If Value Is Nothing Then
                If bRabati IsNot Nothing Then ObrabCepnat(True)
                bRabati = Nothing
            Else
                Dim i As Integer
                Dim ugMax As Integer = UBound(Value)
                Dim ugVal(ugMax) As StavkiCeni

                Array.Copy(Value, ugVal, ugMax + 1)
                If bRabati Is Nothing Then
                    ReDim bRabati(ugMax)
                ElseIf ugVal.Length <> bRabati.Length Then
                    ReDim bRabati(ugMax)
                    ObrabCepnat(True)
                End If
                For i = 0 To ugMax
                    If Not ugVal(i).Equals(bRabati(i)) Then
                        bRabati(i) = ugVal(i)
                        ObrabCepnat(True)
                    End If
                Next

            End If

        End Set
    End Property


End Class
