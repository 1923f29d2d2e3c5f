' Keeps the list of calculation groups that belong to one Sifra_Kup key and moves that list to and
' from the database. The groups are loaded by running sp_PodigniPresmGrupa into a reader and
' copying its rows into bStavki. They are saved by sp_ZacuvajPresmGrupa, once for each row. An
' update first deletes the key's groups through sp_BrisiPresmGrupa and then writes the list again.
' Which key the load uses depends on bDaliSebePodigni. Podigni sets it to False, so the load uses
' pSifra_Kup, and SebePodigni sets it to True, so the load uses bSifra_Kup. Each load and reset
' raises DodeliOdObj so that listeners can refresh.
Option Strict Off
Option Explicit On 
Public Class BazaPresmGrupi
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    Private bSifra_Kup As String

    Structure StaPresmGrupi
        Dim Sifra_Kup As String
        Dim Broj_PresmGrupa As Integer
        Dim Ime_PresmGrupa As String
    End Structure


    ''' <summary>
    ''' Group rows for the current key. DodeliStavkiOdReader rebuilds it on each load, and the
    ''' StavkiPresmGrupa setter replaces it from outside.
    ''' </summary>
    Private bStavki() As StaPresmGrupi

    ''' <summary>
    ''' Key passed in through the public Podigni overload. It is used in place of bSifra_Kup when
    ''' bDaliSebePodigni is False.
    ''' </summary>
    Private pSifra_Kup As String
    Private bDaliSebePodigni As Boolean

    Public Overrides Function InternoIme() As String
        Return "PresmGrupi"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Kup = Sifra
    End Sub

    ''' <summary>
    ''' Empties the group list to a zero-length array and raises DodeliOdObj, so bound views show no
    ''' rows.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The three standard commands only name sp_ZacuvajNisto with no parameters. The group rows are
    ''' written by DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"

            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"

            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"

            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Clears the parameters before adding the key, so callers that add more parameters must do so
    ''' after calling this.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
        End With
    End Sub

    ''' <summary>
    ''' Sends one sp_ZacuvajPresmGrupa call for each row whose group number is not 0. With rows
    ''' numbered 5, 0 and 7, two calls run, for 5 and 7. If the list is Nothing, nothing is sent and
    ''' True is still returned. A failed ExecuteNonQuery throws to the caller instead of returning
    ''' False.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If Not (bStavki Is Nothing) Then
            Dim i As Integer
            With MojCmd
                For i = 0 To UBound(bStavki)
                    If bStavki(i).Broj_PresmGrupa.ToString <> "" AndAlso bStavki(i).Broj_PresmGrupa <> 0 Then
                        .Parameters.Clear()
                        .CommandText = "sp_ZacuvajPresmGrupa"
                        ParamOpst(MojCmd)
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_PresmGrupa", bStavki(i).Broj_PresmGrupa))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ime_PresmGrupa", bStavki(i).Ime_PresmGrupa))
                        .ExecuteNonQuery()
                    End If
                Next

            End With
            Return True
        End If
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim Vrateno As Integer

        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiPresmGrupa"
                ParamOpst(MojCmd)
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                .Parameters("@Greska").Direction = System.Data.ParameterDirection.ReturnValue
                .ExecuteNonQuery()


                ' The return value is only available after ExecuteNonQuery has finished, so it is
                ' read here and not earlier.
                Vrateno = Convert.ToInt32(.Parameters("@Greska").Value)
                If Vrateno = 0 Then
                    DodBrs = True
                Else
                    DodBrs = False
                End If
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Delete then re-insert. AndAlso skips the insert when the delete fails, so the old rows are
    ''' not duplicated.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False) AndAlso DodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function


    Public Overloads Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim NedostPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim ImePole As String = modPrv.resTek.GetStrRob("pole")
        Dim Poraka As String = ""
        ' No field checks follow the state check, so any state other than Nedefiniran passes.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Poraka <> "" Then
            NasaGreska.Poraka = NedostPole & ImePole & Poraka
            Return False
        Else
            Return True
        End If

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString, MsgBoxStyle.OKOnly)
        End Try
    End Sub

    ''' <summary>
    ''' SebePodigni True loads by this object's own key. False loads by the key given to the public
    ''' Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPresmGrupa"
            If SebePodigni Then
                ParamOpst(MojCmd)
            Else
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", pSifra_Kup))

            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs the load on the given connection and replaces bStavki with the returned rows. An empty
    ''' key shows a message and leaves the list untouched.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim MojReader As System.Data.SqlClient.SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_PodigniPresmGrupa"

                If bDaliSebePodigni Then
                    If bSifra_Kup.ToString = "" Then
                        MsgBox("Greska -- Sifra_Kup")
                        Exit Sub
                    End If
                    ParamOpst(MojCmd)
                Else
                    If pSifra_Kup.ToString = "" Then
                        MsgBox("Greska -- Sifra_Kup")
                        Exit Sub
                    End If
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", pSifra_Kup))

                End If
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                .Parameters("@Greska").Direction = System.Data.ParameterDirection.ReturnValue

            End With


            ' Keeps the previous array so it can be put back if the procedure reports an error.
            Dim Stari() As StaPresmGrupi = bStavki
            MojReader = MojCmd.ExecuteReader
            DodeliStavkiOdReader(MojReader)

            ' The reader is closed before @Greska is read, because a return value is only filled
            ' in after the reader is closed. A non-zero value restores the previous list.
            MojReader.Close()
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                bStavki = Stari
                MsgBox("Greska - Dodaj ")
                Exit Sub
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not (MojReader Is Nothing) AndAlso Not MojReader.IsClosed Then
                MojReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Grows the array by one element for each row read. With three rows, i ends at 2 and the array
    ''' holds indices 0 to 2. With no rows, i stays -1 and the array is left empty rather than
    ''' Nothing.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
        Dim i As Integer = -1

        ReDim bStavki(-1)
        While sqlRead.Read
            i = i + 1
            ReDim Preserve bStavki(i)

            With bStavki(i)
                .Sifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup"))
                .Broj_PresmGrupa = Konv.ObjVoInt(sqlRead.Item("Broj_PresmGrupa"))
                .Ime_PresmGrupa = Konv.ObjVoStr(sqlRead.Item("Ime_PresmGrupa"))
            End With

        End While
        ReDim Preserve bStavki(i)
    End Sub

    ''' <summary>
    ''' Only the own key counts here, whatever GledajBroj is.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Kup.ToString = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Stores the requested key and sets bDaliSebePodigni to False so the load uses pSifra_Kup. It
    ''' then calls the base Podigni with False and raises DodeliOdObj after it returns.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_Kup As String, ByVal wKolkuDaFatiMesto As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Kup = wSifra_Kup

        bDaliSebePodigni = False
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reloads by bSifra_Kup with PodigniOpcii.PostoiNepostoi and no error object, then notifies
    ''' listeners.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        bDaliSebePodigni = True
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
        RaiseEvent DodeliOdObj()
    End Function

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            bSifra_Kup = Value
            ' Setting a non-empty key immediately reloads the groups for it. An empty key only
            ' stores the value.
            If KompletenKluc(True) Then
                SebePodigni()
            End If

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, not a copy.
    ''' </summary>
    Public Property StavkiPresmGrupa() As StaPresmGrupi()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StaPresmGrupi())
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                Dim i As Integer
                Dim Posledna As Integer = UBound(Value)

                ' A new array is allocated only when the length changes. With 3 rows held and 3
                ' rows assigned, the same array is overwritten in place, so a reference taken
                ' earlier from the getter sees the new rows. Assigning 2 rows allocates a new
                ' array.
                If bStavki Is Nothing OrElse UBound(Value) <> UBound(bStavki) Then
                    ReDim bStavki(Posledna)
                End If

                For i = 0 To Posledna
                    bStavki(i) = Value(i)
                Next
            End If
        End Set
    End Property
End Class
