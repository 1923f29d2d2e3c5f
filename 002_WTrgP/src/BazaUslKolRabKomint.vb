' Holds per-customer rebate rows keyed by bSifra_Kup and loads and saves them through stored
' procedures on top of BazaOpstObj. Each row has a group code, a group name, a group type and a
' Decimal rebate. Setting Sifra_Kup trims the key and, because KompletenKluc always returns True,
' reloads the rows at once through SebePodigni. PodigniDodatno fills bStavki, Stavki replaces it
' and calls ObrabCepnat(True) on changes, and DodatnoIzm rewrites the stored rows by
' delete-then-insert. ParamKluc builds the key parameters that loading and deleting share.
Option Strict On
Option Explicit On 
Public Class BazaUslKolRabKomint
    Inherits BazaOpstObj

    Public Event SmenetBroj()

    ''' <summary>
    ''' Rabat is Decimal here. ImePodelba is only loaded; DodatnoNov never sends it.
    ''' </summary>
    Public Structure StrUslKolRabKomint
        Dim Sifra_Podelba As String
        Dim ImePodelba As String
        Dim Tip_Podelba As String
        Dim Rabat As Decimal
    End Structure

    Public Overrides Function InternoIme() As String
       Return "Usl_KolRab_Komint"
    End Function
    'KLUC
    Private bSifra_Kup As String
    Protected Overrides Sub KlucReset()
        ' While the key is empty, DodatnoNov writes nothing.
        bSifra_Kup = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)

    End Sub

    '*************************************************************************

    Private bStavki() As StrUslKolRabKomint
    Public Event DodeliOdObj()
    Public Overrides Sub DrugoReset()
        ' An empty array rather than Nothing, so UBound in DodatnoNov gives -1 and no rows are
        ' saved.
        bStavki = New StrUslKolRabKomint() {}
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    '*************************************************************************

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The save command carries no row data; DodatnoNov writes each row itself.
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
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Called with the same key parameters as the load, @Sifra_Kup and @Tip_Podelba.
            .CommandText = "sp_BrisiUslKolRabKomint"
            ParamKluc(MojCmd)
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim imaGreska As String
        Dim ocgreska As String
        Dim ocpole As String
        ocgreska = modPrv.resTek.GetStrRob("nevneseno")
        ocpole = modPrv.resTek.GetStrRob("pole")
        imaGreska = ""
        ' Only the Nedefiniran state fails; any other state passes.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If imaGreska <> "" Then
            NasaGreska.Poraka = ocgreska & ocpole & imaGreska
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim i As Integer
        i = -1
        Try
            If DaliSifra Then
            End If


        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim sqlRead As SqlClient.SqlDataReader
        Dim MojCmd As New SqlClient.SqlCommand
        Dim bPosledno As Integer
        Dim bAlocirano As Integer

        bPosledno = -1
        ' 101 slots at first, then growth by 100. The 102nd row raises the bound to 200, with
        ' Preserve keeping earlier rows.
        bAlocirano = 100
        ReDim bStavki(bAlocirano)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniUslKolRabKomint"

            ParamKluc(MojCmd)
        End With

        sqlRead = MojCmd.ExecuteReader
        While sqlRead.Read
            bPosledno = bPosledno + 1

            If bPosledno > bAlocirano Then
                bAlocirano = bAlocirano + 100
                ReDim Preserve bStavki(bAlocirano)
            End If
            With bStavki(bPosledno)
                .Sifra_Podelba = ObjVoStr(sqlRead("Sifra_Podelba"))
                .ImePodelba = ObjVoStr(sqlRead("ImePodelba"))
                .Tip_Podelba = ObjVoStr(sqlRead("Tip_Podelba"))
                ' Rabat is converted to Decimal by ObjVoDec rather than kept as text.
                .Rabat = ObjVoDec(sqlRead("Rabat"))
            End With
        End While
        ' Trims to the rows read; with no rows the bound is -1 and the array is empty.
        ReDim Preserve bStavki(bPosledno)
        sqlRead.Close()
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd

            .CommandText = "sp_PodigniUslKolRabKomint"

            ParamKluc(MojCmd)
        End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                ' With no customer key nothing is written, and rows with an empty group code are
                ' skipped.
                If bSifra_Kup <> "" AndAlso bStavki(i).Sifra_Podelba <> "" Then
                    .CommandText = "SP_ZacuvajUslKolRabKomint"
                    ' Parameters are rebuilt for each row because the same command is reused
                    ' across iterations.
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podelba", bStavki(i).Sifra_Podelba))
                    ' Each row's own Tip_Podelba is sent, not the TekParam value that ParamKluc
                    ' uses.
                    .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podelba", bStavki(i).Tip_Podelba))
                    .Parameters.Add(New SqlClient.SqlParameter("@Rabat", bStavki(i).Rabat))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' Delete first and then insert the full list, so rows dropped from bStavki also leave the
        ' table.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiUslKolRabKomint"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    '*************************************************************************

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            ' Both load and delete receive the trimmed customer key set through Sifra_Kup.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))

            ' For example, if PodelArtZaRabat is empty, the procedures receive @Tip_Podelba = A.
            If TekParam.PodelArtZaRabat <> String.Empty Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podelba", TekParam.PodelArtZaRabat))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podelba", "A"))
            End If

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
        Dim Rezultat As Boolean
        ' False selects the plain load in the base overload, and DodeliOdObj follows regardless of
        ' the result.
        Rezultat = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return Rezultat
    End Function

    Public Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim bv As Boolean
        ' The error details in the local NasaGreska are discarded; only the Boolean is returned.
        bv = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return bv
    End Function

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            bSifra_Kup = Value.Trim
            ' KompletenKluc always returns True, so every assignment reloads, even with an empty
            ' key. For example, setting " K1 " stores K1 and reloads its rows.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Stavki() As StrUslKolRabKomint()
        Get
            Return bStavki
        End Get
        Set(ByVal Value() As StrUslKolRabKomint)
            ' Nothing is stored as an empty array and does not call ObrabCepnat.
            If Value Is Nothing Then
                bStavki = New StrUslKolRabKomint() {}
                Exit Property
            End If
            Dim i As Integer
            Dim j As Integer
            j = UBound(Value)

            ' Copies the incoming rows so the caller's array stays separate from bStavki.
            Dim JSP(j) As StrUslKolRabKomint
            Array.Copy(Value, JSP, j + 1)

            If bStavki Is Nothing OrElse JSP.Length <> bStavki.Length Then
                ' Removing existing rows counts as a change.
                If Not bStavki Is Nothing AndAlso bStavki.Length > 0 Then
                    ObrabCepnat(True)
                End If
                ' Resets all slots to Nothing strings and Rabat 0 before the comparison below.
                ReDim bStavki(j)
            End If
            For i = 0 To j
                ' Boxed Equals compares every field. For example, rows equal except for Rabat 5
                ' versus 7 trigger one ObrabCepnat call, and identical arrays trigger none.
                If CType(JSP(i), ValueType).Equals(bStavki(i)) = False Then
                    bStavki(i) = JSP(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property


End Class
