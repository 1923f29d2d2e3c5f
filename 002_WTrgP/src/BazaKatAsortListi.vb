' Keeps one numbered assortment-category list in memory as an array of KatAsortLst rows and plugs
' it into the load, validate and save cycle of BazaOpstObj. Loading the header restores only the
' list number, and PodigniDodatno then fetches the rows from sp_PodigniKatAsortListi, filtered by
' the value given to KatAsortPoSto, so that value must be set before loading. Saving sends a
' parameterless SP_ZacuvajNisto for the header, after which DodatnoNov writes each valid row. An
' edit deletes all rows for the number and writes them again. Assigning a nonzero Broj_ALista
' reloads the object at once.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaKatAsortListi
	Inherits BazaOpstObj

	Public Event DodeliOdObj()
	
	Private bBroj_Lista As Integer
    Private bKatAsortPoSto As String

    ''' <summary>
    ''' Row buffer. After a reset or a load it is sized to exactly the rows held, so a zero-length
    ''' array (upper bound -1) means no rows.
    ''' </summary>
    Private bKatAsortLst1() As KatAsortLst

    ''' <summary>
    ''' One list row: a required first code, an optional second code, their names and an order
    ''' number. Only the codes and the order number are written back.
    ''' </summary>
    Public Structure KatAsortLst
        Dim Sifra1 As String
        Dim Ime1 As String
        Dim Sifra2 As String
        Dim Ime2 As String
        Dim Reden_Broj As Integer
    End Structure


    Public Overrides Function InternoIme() As String
        InternoIme = "KatAsortListi"
    End Function
    Protected Overrides Sub KlucReset()
        bBroj_Lista = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bBroj_Lista = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        ' Upper bound -1 gives an empty array rather than Nothing, so UBound in DodatnoNov still
        ' works on it.
        ReDim bKatAsortLst1(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    ''' <summary>
    ''' The header itself stores nothing. Both new and edit use SP_ZacuvajNisto with no parameters,
    ''' and the rows are written by DodatnoNov and DodatnoIzm.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
        End With

    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_BrisiKatAsortListi"
            ParamKluc(MojCmd)
        End With

    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim sTmp As String
        Dim Msg As String
        Dim MsgPole As String
        Msg = resTek.GetStrRob("nevneseno")
        MsgPole = resTek.GetStrRob("pole")

        sTmp = ""
        ' An undefined object fails first. After that the only required field is the list number,
        ' and the message joins the not-entered text, the field word and the field label.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If

        If bBroj_Lista = 0 Then
            sTmp = resTek.GetStrRob("m-brlista")
        End If

        If sTmp <> "" Then
            NasaGreska.Poraka = Msg & MsgPole & sTmp
            VoRed = False
            Exit Function
        End If
        VoRed = True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key column is read only when asked for. Any read error is shown in a message box
            ' and swallowed, so the fields stay as they were.
            If DaliSifra = True Then bBroj_Lista = Convert.ToInt32(sqlRead.Item("Broj_ALista"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim CmdSMaster As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
      
        Dim nStavka, nMaxStavka As Integer
    
        ' Starts with 201 slots, grows by 100 when full, then trims to the rows read. For example,
        ' 250 rows fill indices 0 to 200, row 202 raises the bound to 300, and the final ReDim
        ' cuts it to 249. With no rows nStavka stays -1 and the array ends up empty.
        nStavka = -1
        nMaxStavka = 200
        ReDim bKatAsortLst1(nMaxStavka)
      
        With CmdSMaster
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatAsortListi"
            ParamKluc(CmdSMaster)
            .Parameters.Add(New SqlParameter("@KatAsortPoSto", bKatAsortPoSto))
        End With

        sqlRead = CmdSMaster.ExecuteReader()
        Do While sqlRead.Read
            nStavka = nStavka + 1
            If nStavka > nMaxStavka Then
                nMaxStavka = nMaxStavka + 100
                ReDim Preserve bKatAsortLst1(nMaxStavka)
            End If
            With bKatAsortLst1(nStavka)
                .Sifra1 = Convert.ToString(sqlRead.Item("Sifra1"))
                .Ime1 = Konv.ObjVoStr(sqlRead.Item("Ime1"))
                .Sifra2 = Konv.ObjVoStr(sqlRead.Item("Sifra2"))
                .Ime2 = Konv.ObjVoStr(sqlRead.Item("Ime2"))
                .Reden_Broj = Konv.ObjVoInt(sqlRead.Item("Reden_broj"))
            End With
        Loop
        sqlRead.Close()
        ReDim Preserve bKatAsortLst1(nStavka)

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKatAsortListi"
            ' The flag chooses the key: either the current list number, or pBroj_Lista stored by
            ' the public Podigni overload.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
            .Parameters.Add(New SqlParameter("@KatAsortPoSto", bKatAsortPoSto))
        End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim I As Integer
        With MojCmd

            For I = 0 To UBound(bKatAsortLst1)
                ' Rows with an empty first code or an order number of zero or less are skipped.
                ' ParamKluc clears the parameters each time, so each row's call starts from the
                ' key alone.
                If bKatAsortLst1(I).Sifra1 <> "" AndAlso bKatAsortLst1(I).Reden_Broj > 0 Then
                    .CommandText = "sp_ZacuvajKatAsortListi"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Sifra1", bKatAsortLst1(I).Sifra1))
                    ' A blank or spaces-only second code is stored as NULL.
                    .Parameters.Add(New SqlParameter("@Sifra2", IIf(Trim(bKatAsortLst1(I).Sifra2) = "", DBNull.Value, bKatAsortLst1(I).Sifra2)))
                    .Parameters.Add(New SqlParameter("@Reden_broj", bKatAsortLst1(I).Reden_Broj))
                    .ExecuteNonQuery()
                End If
            Next I


        End With
        DodatnoNov = True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' Edits replace the rows wholesale: every row for this list number is deleted, then the
        ' current array is written again.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        DodatnoIzm = True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiKatAsortListi"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        DodatnoBrisi = True
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Broj_ALista", bBroj_Lista))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Broj_ALista", pBroj_Lista))
        End With
    End Sub
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' The list number is the whole key, and zero means no key. The flag is ignored.
        If bBroj_Lista = 0 Then Return False
        Return True
    End Function
    Private pBroj_Lista As Integer
    ''' <summary>
    ''' Loads a list by number without first changing this object's key. The number waits in
    ''' pBroj_Lista for ParamKluc_OdParam.
    ''' </summary>
    Public Overloads Function Podigni(ByRef Broj_Lista As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pBroj_Lista = Broj_Lista
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' Reloads by the object's own key, and the error details are discarded.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function
    Public Property Broj_ALista() As Integer
        Get
            Broj_ALista = bBroj_Lista
        End Get
        Set(ByVal Value As Integer)
            bBroj_Lista = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set

    End Property
    Public Property KatArtLista() As KatAsortLst()
        Get
            ' Returns the stored array itself, not a copy, so changes made directly in it pass
            ' none of the setter's checks.
            KatArtLista = bKatAsortLst1
        End Get
        Set(ByVal Value As KatAsortLst())
            If Value Is Nothing Then
                bKatAsortLst1 = Nothing
            Else
                Dim N As Integer
                Dim I As Integer
                Dim tBoc() As KatAsortLst
                ' The input is copied first. A length change reallocates the buffer and marks the
                ' object changed, and then each row that differs is overwritten and marks it
                ' again. Assigning an identical array marks nothing, and an empty array (bound -1)
                ' copies nothing and leaves an empty buffer.
                N = UBound(Value)
                ReDim tBoc(N)

                Array.Copy(Value, tBoc, N + 1)

                If bKatAsortLst1 Is Nothing OrElse tBoc.Length <> bKatAsortLst1.Length Then
                    ReDim bKatAsortLst1(N)
                    ObrabCepnat(True)
                End If

                For I = 0 To N
                    If Not tBoc(I).Equals(bKatAsortLst1(I)) Then
                        bKatAsortLst1(I) = tBoc(I)
                        ObrabCepnat(True)
                    End If
                Next I

            End If

        End Set
    End Property
  
    Public WriteOnly Property KatAsortPoSto() As String
        Set(ByVal Value As String)
            bKatAsortPoSto = Value
        End Set
    End Property

End Class
