' Maps a customer group onto the generic data-object base together with two child lists: the
' linked division codes in b and the member customers in bStavkiKomint. The header row goes
' through the usual parameter builders. The Dodatno overrides save, replace and delete the child
' rows on the command they are given, and PodigniDodatno reloads both lists for a group code. An
' update deletes all child rows and inserts them again from memory, so the in-memory lists must be
' complete before saving. After a reset or an empty load, b holds a single empty string to mean no
' divisions.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

Public Class BazaGrKup
	Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' b holds the linked division codes; entries that are empty strings are skipped when saving
    ''' and when joined by DajNizaOrgEd.
    ''' </summary>
    Private bSif_GrKup, bImeGrKup, bAktivna As String
    Private b() As String

	Private pSif_GrKup As String
    ''' <summary>
    ''' Member customers of the group: empty after a reset, Nothing if the StavkiKomint setter
    ''' receives Nothing, and the save step treats Nothing as no members.
    ''' </summary>
    Private bStavkiKomint() As KomintSta

    Public Structure KomintSta
        Dim Sifra_Kup As String
        Dim ImeKup As String
    End Structure

    Public Overrides Function InternoIme() As String
		Return "GrKup"
	End Function

	Protected Overrides Sub KlucReset()
		bSif_GrKup = ""
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSif_GrKup = Sifra.Trim
	End Sub

	Public Overrides Sub DrugoReset()
        bImeGrKup = ""
        bAktivna = ""
        ReDim b(0)
        b(0) = ""
        ' ReDim to -1 gives a zero-length array rather than Nothing, so loops over it run zero
        ' times.
        ReDim bStavkiKomint(-1)

        RaiseEvent DodeliOdObj()
	End Sub

    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Runs on the command it is given: it inserts one link row per non-empty division code,
    ''' executing each at once, then saves the member rows. Every iteration clears and rebuilds the
    ''' two parameters because the same command is reused.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean


        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajGrKupDiv"

        End With


        For i As Integer = 0 To UBound(b)

            If b(i) <> "" Then

                With MojCmd
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Div", b(i)))

                    .ExecuteNonQuery()

                End With

            End If


        Next i

        ' ZacuvajKomintStavki returns True in every path, so only an exception from
        ' ExecuteNonQuery stops the save.
        ZacuvajKomintStavki(MojCmd)

        Return True


    End Function

    ''' <summary>
    ''' Relies on the command type already being StoredProcedure from DodatnoNov; empty codes are
    ''' skipped, e.g. members {"K1", "", "K3"} produce two inserts.
    ''' </summary>
    Private Function ZacuvajKomintStavki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bStavkiKomint Is Nothing Then Return True

        With MojCmd
            For i As Integer = 0 To UBound(bStavkiKomint)
                If bStavkiKomint(i).Sifra_Kup <> "" Then
                    .CommandText = "SP_ZacuvajSGrKup"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bStavkiKomint(i).Sifra_Kup))
                    .ExecuteNonQuery()
                End If
            Next i

        End With

        Return True

    End Function

    ''' <summary>
    ''' Replaces the child rows instead of comparing them; deleting first keeps the re-insert from
    ''' meeting the rows already stored for the group.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        Return True

    End Function

    ''' <summary>
    ''' Division links are removed by group code in one call, whatever b holds, then the member
    ''' rows.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean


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

    Private Function BrisiKomintStavki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' The stored member rows are deleted by group code, whatever the in-memory list holds.
        With MojCmd
            .CommandText = "SP_BrisiSGrKup"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
            .ExecuteNonQuery()
        End With

        Return True

    End Function

    ''' <summary>
    ''' The member list is loaded first on its own command and reader, which is closed before the
    ''' division reader opens on the same cnTek. The member query takes the key from bSif_GrKup,
    ''' while the division query uses the argument. The division reader is closed in Finally even if
    ''' SmestiOrgEd throws.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSif_GrKup As String, ByVal cnTek As System.Data.SqlClient.SqlConnection)


        Dim sqlCmd1 As New SqlCommand
        Dim sqlRead As SqlDataReader


        With sqlCmd1
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrKupDiv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrKup", pSif_GrKup))

        End With
        PodigniKomintStavki(cnTek)



        sqlRead = sqlCmd1.ExecuteReader()

        Try
            SmestiOrgEd(sqlRead)
        Finally
            sqlRead.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Fills bStavkiKomint in chunks: 101 slots (0..100) at first, 100 more whenever the row index
    ''' passes the bound, then a trim to the row count. For 150 rows, row 101 pushes the bound to
    ''' 200 and the final ReDim to 149 leaves 150 entries; with no rows i stays -1 and the array
    ''' ends up empty.
    ''' </summary>
    Private Sub PodigniKomintStavki(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim i As Integer
        Dim mb As Integer
        Dim sqlCmd1 As New SqlCommand
        Dim sqlRead As SqlDataReader

        i = -1
        mb = 100


        ReDim bStavkiKomint(mb)


        With sqlCmd1
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSGrKup"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))

        End With
        sqlRead = sqlCmd1.ExecuteReader

        Dim j As Integer


        While sqlRead.Read
            i = i + 1

            If i > mb Then
                mb += 100
                ReDim Preserve bStavkiKomint(mb)
            End If

            j = i
            ' Values are stored untrimmed, unlike the header fields in Smesti.
            bStavkiKomint(j).Sifra_Kup = Convert.ToString(sqlRead("Sifra_Kup"))
            bStavkiKomint(j).ImeKup = Convert.ToString(sqlRead("ImeKup"))


        End While
        ReDim Preserve bStavkiKomint(i)

        sqlRead.Close()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_GrKup As String)


        pSif_GrKup = pSif_GrKup


        With MojCmd

            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", pSif_GrKup))
            .Parameters.Add(New SqlParameter("@Tabela", "GrKup"))

        End With

    End Sub

    ''' <summary>
    ''' Appends without clearing; ParamNov and ParamIzm clear first.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Add(New SqlParameter("@Sif_GrKup", bSif_GrKup))
            .Parameters.Add(New SqlParameter("@Ime_GrKup", bImeGrKup))
            .Parameters.Add(New SqlParameter("@Aktivna", bAktivna))


        End With

    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_ZacuvajGrKup"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)

        End With

    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_IzmeniGrKup"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)

        End With


    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_GrKup))
            .Parameters.Add(New SqlParameter("@Tabela", "GrKup"))


        End With

    End Sub

    ''' <summary>
    ''' Checks in order: undefined state, then an empty code with its own message, then an empty
    ''' name. The child lists are not validated and cnTek is not used.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPraznoPole As String
        Dim sPole As String
        Dim sPraznoIme As String


        sPraznoPole = modPrv.resTek.GetStrRob("nevneseno")
        sPole = modPrv.resTek.GetStrRob("pole")
        sPraznoIme = ""


        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        If bSif_GrKup = "" Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("neokpole") & " " & modPrv.resTek.GetStrRob("p-gr_orged")
            Return False
        End If


        If bImeGrKup = "" Then
            sPraznoIme = modPrv.resTek.GetStrRob("Ime")
        End If

        If sPraznoIme <> "" Then
            NasaGreska.Poraka = sPraznoPole & sPole & sPraznoIme
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                bSif_GrKup = Convert.ToString(sqlRead("sif_GrKup")).Trim
            End If

            bImeGrKup = Convert.ToString(sqlRead("ime_GrKup")).Trim
            ' Converted through Konv.ObjVoStr and not trimmed, unlike the other two fields.
            bAktivna = Konv.ObjVoStr(sqlRead("Aktivna"))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Example: with 305 rows, the 302nd row (i = 301) exceeds the bound of 300, so the array grows
    ''' to 401 slots, and the final trim leaves 305. With no rows the one-element empty-string
    ''' placeholder is restored instead of an empty array.
    ''' </summary>
    Private Sub SmestiOrgEd(ByVal sqlReadbark As SqlClient.SqlDataReader)
        Dim i As Integer = -1
        Dim BrojOrgEd As Integer

        ' Starts with 301 slots (indices 0..300) and grows as needed. The array is trimmed to the
        ' actual count afterwards.
        ReDim Me.b(300)


        While sqlReadbark.Read
            i += 1
            If i > UBound(b) Then
                ReDim Preserve b(i + 100)
            End If
            BrojOrgEd = i
            b(BrojOrgEd) = Convert.ToString(sqlReadbark("Sifra_Div"))

        End While

        If i < 0 Then
            ReDim b(0)
            b(0) = ""
        Else
            ReDim Preserve b(i)
        End If

    End Sub


	Public ReadOnly Property Sif_GrKup() As String
		Get
			Return bSif_GrKup
		End Get
	End Property

	Public Property ImeGrKup() As String
		Get
			Return bImeGrKup
		End Get
		Set(ByVal Value As String)
            Dim pkImeGrKup As String

            pkImeGrKup = Trim(Value)
            If pkImeGrKup <> bImeGrKup Then
                bImeGrKup = pkImeGrKup
                ObrabCepnat(True)
            End If

		End Set
	End Property

	Public Property Aktivna() As String
		Get
			Return bAktivna
		End Get
		Set(ByVal Value As String)

            ' Stored upper-cased; the change test uses the value as passed, before upper-casing.
            If Value <> bAktivna Then
                bAktivna = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
	End Property

	Public Property Divizii() As String()
		Get
			Return b
		End Get
		Set(ByVal Value As String())
            Dim i As Integer
            Dim pk_b() As String
            Dim pkMaxInd As Integer

            ' Value must not be Nothing because its bound is read directly. The input is copied
            ' first, so the caller's array is not kept; b is reallocated only when the length
            ' differs. Each differing entry is then stored trimmed and reported through
            ' ObrabCepnat, which can therefore run once per changed element.
            pkMaxInd = UBound(Value)

            ReDim pk_b(pkMaxInd)
            Array.Copy(Value, pk_b, pkMaxInd + 1)


            If pk_b.Length <> b.Length Then
                ReDim b(pkMaxInd)

            End If

            For i = 0 To pkMaxInd
                If pk_b(i) <> b(i) Then

                    b(i) = pk_b(i).Trim

                    ObrabCepnat(True)
                End If
            Next i

		End Set
	End Property


    ''' <summary>
    ''' Joins the non-empty division codes with ", ", e.g. {"01", "", "07"} gives "01, 07"; the
    ''' reset placeholder gives an empty string.
    ''' </summary>
    Public ReadOnly Property DajNizaOrgEd() As String
        Get
            Dim nizaOrgEd As String = ""
            Dim i As Integer

            For i = 0 To UBound(b)
                If b(i) <> "" Then
                    If nizaOrgEd <> "" Then
                        nizaOrgEd &= ", "
                    End If
                    nizaOrgEd &= b(i)
                End If
            Next i

            Return nizaOrgEd
        End Get
    End Property

    Public Property StavkiKomint() As KomintSta()
        Get
            Return bStavkiKomint
        End Get
        Set(ByVal Value As KomintSta())
            Dim i, MaxInd As Integer

            ' Nothing clears the list outright. Otherwise the array is reallocated only on a
            ' length change and each structure is copied by value, so later edits to the caller's
            ' array do not reach the stored list; the getter, however, returns the stored array
            ' itself.
            If Value Is Nothing Then
                bStavkiKomint = Nothing
                Exit Property
            End If

            MaxInd = UBound(Value)


            If bStavkiKomint Is Nothing OrElse Value.Length <> bStavkiKomint.Length Then
                ReDim bStavkiKomint(MaxInd)
            End If


            For i = 0 To MaxInd
                bStavkiKomint(i) = Value(i)
            Next i

        End Set
    End Property

	
End Class
