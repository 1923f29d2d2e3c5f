''' <summary>
''' Keeps one list of account mappings, each row holding three account codes with their names, and
''' loads and saves the whole list through stored procedures. It has no key: ParamKluc only clears
''' parameters, KompletenKluc always returns True, and every load reads all rows into bStavki.
''' Saving the header runs SP_ZacuvajNisto with no parameters, while an edit deletes the stored
''' mappings and inserts the current rows again. Both Podigni and SebePodigni raise DodeliOdObj
''' after the base load returns, and so does every reset.
''' </summary>
Public Class BazaAvtKontArtMap
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Holds an empty array (upper bound -1) after DrugoReset. Only rows with a non-empty
    ''' KtoAvtKont are saved.
    ''' </summary>
    Private bStavki() As StrArtKontMap

#Region "Vovedi nadvor BaseObj rutini"
    Public Overrides Function InternoIme() As String
        InternoIme = "AvtKontArtMap"
    End Function

    Protected Overrides Sub KlucReset()
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        ' There is no option to keep values here, so every reset empties the rows.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

#Region "ParamNovIzm"
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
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

#End Region

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiAvtKontArtMap"
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NevJaz As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim srzPole As String = modPrv.resTek.GetStrRob("pole")
        Dim PoleBukv As String = ""

        ' Only the Nedefiniran state fails validation, because no field is required.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Not PoleBukv = "" Then
            NasaGreska.Poraka = NevJaz + srzPole + PoleBukv
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim I As Integer = -1

        Try
            If DaliSifra Then
            End If

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try


    End Sub


    ''' <summary>
    ''' Reads all mappings into bStavki. The array starts at 0..100, grows by 100 slots when the
    ''' 102nd, 202nd and later such rows arrive, and is trimmed at the end; with no rows it is left
    ''' empty.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)


        Dim MojCmd As New SqlClient.SqlCommand
        Dim I As Integer = -1
        Dim Cnt As Integer = 100

        ReDim bStavki(Cnt)

        With MojCmd

            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniAvtKontArtMap"

            ParamKluc(MojCmd)
        End With

        Dim sqlRead As SqlClient.SqlDataReader = MojCmd.ExecuteReader()

        While sqlRead.Read()
            I = I + 1
            If I > Cnt Then
                Cnt = Cnt + 100
                ReDim Preserve bStavki(Cnt)
            End If
            With bStavki(I)
                .KtoAvtKont = Konv.ObjVoStr(sqlRead("Kto_Anal_OdAvtKont"))
                .ImeKtoAvtKont = Konv.ObjVoStr(sqlRead("ImeKtoAvtKont"))
                .KtoArt = Konv.ObjVoStr(sqlRead("Kto_Anal_Art"))
                .ImeKtoArt = Konv.ObjVoStr(sqlRead("ImeKtoArt"))
                .KtoKniz = Konv.ObjVoStr(sqlRead("Kto_Anal_Kniz"))
                .ImeKtoKniz = Konv.ObjVoStr(sqlRead("ImeKtoKniz"))
            End With
        End While
        ReDim Preserve bStavki(I)
        sqlRead.Close()
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniAvtKontArtMap"

            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim I As Integer

        With MojCmd
            ' ParamKluc clears the parameters for each row, so each call sends only that row's
            ' three accounts. Rows with an empty KtoAvtKont are skipped, and the names are never
            ' sent.
            For I = 0 To UBound(bStavki)
                If Not bStavki(I).KtoAvtKont = "" Then

                    .CommandText = "SP_ZacuvajAvtKontArtMap"

                    ParamKluc(MojCmd)

                    .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_OdAvtKont", bStavki(I).KtoAvtKont))
                    ' An empty article account is sent as NULL, while KtoKniz is sent as it is.
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Art", IIf(bStavki(I).KtoArt = "", DBNull.Value, bStavki(I).KtoArt)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Kniz", bStavki(I).KtoKniz))

                    .ExecuteNonQuery()
                End If
            Next I
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Replaces the stored mappings by running the delete first and then inserting the current
        ' rows.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiAvtKontArtMap"
            .Parameters.Clear()

            ParamKluc(MojCmd)

            .ExecuteNonQuery()
        End With
        Return True
    End Function


#End Region

    ''' <summary>
    ''' There are no key columns, so this only clears the parameters left from the previous call.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function

    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Loads all mappings and then raises DodeliOdObj whatever the result.
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    Public Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Public Structure StrArtKontMap
        Public KtoAvtKont As String
        Public ImeKtoAvtKont As String
        Public KtoArt As String
        Public ImeKtoArt As String
        Public KtoKniz As String
        Public ImeKtoKniz As String
    End Structure

    Public Property Stavki() As StrArtKontMap()
        Get
            Return bStavki
        End Get

        Set(ByVal Value As StrArtKontMap())
            If Value Is Nothing Then
                ' Nothing empties the rows to an empty array rather than Nothing, and marks the
                ' object changed only if there were rows before.
                If bStavki IsNot Nothing AndAlso bStavki.Length > 0 Then ObrabCepnat(True)
                ReDim bStavki(-1)
            Else
                Dim Ubnt As Integer = UBound(Value)
                Dim ValT(Ubnt) As StrArtKontMap
                Array.Copy(Value, ValT, Ubnt + 1)

                ' A length change resizes to blank elements without marking the object changed by
                ' itself. Each non-blank element then differs in the loop below, is copied field
                ' by field, and marks the object changed.
                If bStavki Is Nothing OrElse ValT.Length <> bStavki.Length Then
                    ReDim bStavki(Ubnt)
                End If

                Dim I As Integer
                For I = 0 To Ubnt
                    If Not ValT(I).Equals(bStavki(I)) Then
                        With bStavki(I)
                            .KtoAvtKont = ValT(I).KtoAvtKont
                            .ImeKtoAvtKont = ValT(I).ImeKtoAvtKont
                            .KtoArt = ValT(I).KtoArt
                            .ImeKtoArt = ValT(I).ImeKtoArt
                            .KtoKniz = ValT(I).KtoKniz
                            .ImeKtoKniz = ValT(I).ImeKtoKniz
                        End With
                        ObrabCepnat(True)
                    End If
                Next I
            End If
        End Set

    End Property


End Class
