' Holds a list of article-mapping rows on top of the shared BazaOpstObj persistence flow and moves
' the list between the bStavki array and stored procedures. Each row carries an import code, an
' article code and a name. Loading runs sp_PodigniMapArtImport and fills bStavki in blocks of 100,
' then trims it to the row count. Saving replaces the stored rows: sp_BrisiMapArtImport deletes
' them, then sp_ZacuvajMapArtImport runs once for each row that has a code. DodeliOdObj is raised
' after every reset and load so that listeners can refresh from Stavki.
Option Strict On
Public Class BazaArtMapImport
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised after DrugoReset, after DodatnoRaise and after both Podigni paths, whether or not the
    ''' load succeeded.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Event SmenetBroj()


    ''' <summary>
    ''' One mapping row. Sifra is loaded from the column Sifra_Art_Import, and a row is saved only
    ''' when Sifra is non-empty. ImeArt is read on load but is never sent on save.
    ''' </summary>
    Public Structure StrMapArt
        Public Sifra As String
        Public Sifra_art As String
        Public ImeArt As String
    End Structure

    Public Overrides Function InternoIme() As String
        Return "MapArtImport"
    End Function

    ''' <summary>
    ''' The object keeps no key fields, so resetting or storing a key has nothing to do.
    ''' KompletenKluc likewise always reports True.
    ''' </summary>
    Protected Overrides Sub KlucReset()
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub
#Region "Reset i Raise"
    ''' <summary>
    ''' Uses an empty array rather than Nothing, so UBound gives -1 and the loop in DodatnoNov runs
    ''' zero times.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bStavki = New StrMapArt() {}
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Makes the same ObrabCepnat(True) call that the Stavki setter makes for each changed row.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
#End Region

#Region "Param:Nov-Izm-Opst-Brisi  "
    ''' <summary>
    ''' The header save for both new and edited objects points at SP_ZacuvajNisto with an empty
    ''' parameter list. The rows themselves are written by DodatnoNov.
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

    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub
    ''' <summary>
    ''' ParamKluc only clears the parameters, so the delete procedure runs with no arguments.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMapArtImport"
            ParamKluc(MojCmd)
        End With
    End Sub
#End Region

#Region "VoRed"
    ''' <summary>
    ''' Poraka is never filled here, so the result is False only when eSostojba is Nedefiniran. In
    ''' that case the message is "Nedefiniran"; nev and pol would only prefix a non-empty Poraka.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim nev As String = resTek.GetStrRob("nevneseno"), pol As String = resTek.GetStrRob("pole")
        Dim Poraka As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Poraka <> "" Then
            NasaGreska.Poraka = nev & pol & Poraka
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Smesti"
    ''' <summary>
    ''' Reads nothing from the reader, because rows are filled in PodigniDodatno. Exceptions are
    ''' shown in a message box and not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim I As Integer = -1
        Try
            If DaliSifra Then
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException().ToString)
        End Try
    End Sub
#End Region

#Region "ParamPodigni - Podigni"
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim DR As System.Data.SqlClient.SqlDataReader

        ' MaxI is the index of the last filled row, with -1 meaning none. StepBr is the current
        ' upper bound of bStavki.
        Dim MaxI As Integer = -1
        Dim StepBr As Integer = 100


        ' Starts with 101 slots, indices 0 to 100.
        ReDim bStavki(StepBr) 'da ne-re-dim-a-nme sekoe malo

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniMapArtImport"
            ParamKluc(MojCmd)
        End With


        DR = MojCmd.ExecuteReader()
        While (DR.Read)
            MaxI += 1

            ' For example, the 101st row gives MaxI = 100, which still fits. The 102nd row gives
            ' MaxI = 101, which exceeds 100, so the bound grows to 200 with the existing rows
            ' preserved.
            If MaxI > StepBr Then
                StepBr += 100
                ReDim Preserve bStavki(StepBr)
            End If

            With bStavki(MaxI)
                .Sifra = Konv.ObjVoStr(DR("Sifra_Art_Import"))
                .Sifra_art = Konv.ObjVoStr(DR("Sifra_art"))
                .ImeArt = Konv.ObjVoStr(DR("ImeArt"))
            End With
        End While
        ' Trims the unused slots. With no rows MaxI stays -1, and ReDim to -1 leaves a zero-length
        ' array.
        ReDim Preserve bStavki(MaxI)
        DR.Close()

    End Sub
    ''' <summary>
    ''' Uses the same load procedure without parameters, because ParamKluc only clears them.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniMapArtImport"
            ParamKluc(MojCmd)
        End With
    End Sub
#End Region

#Region "Dodatno: Nov-Izm-Brisi"
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            Dim I As Integer
            For I = 0 To UBound(bStavki)

                If bStavki(I).Sifra <> "" Then
                    .CommandText = "sp_ZacuvajMapArtImport"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Import", bStavki(I).Sifra))
                    ' An empty article code is stored as database NULL rather than as an empty
                    ' string.
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art", IIf(bStavki(I).Sifra_art = "", System.DBNull.Value, bStavki(I).Sifra_art)))

                    .ExecuteNonQuery()
                End If

            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' An edit is a full replacement: all stored rows are deleted, then the current rows are
    ''' inserted. Reversing the order would delete the rows just saved.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiMapArtImport"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

#End Region

#Region "ParamKluc - Kompletenkluc"
    ''' <summary>
    ''' Adds no key parameters, so every command built with it carries no arguments.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
        End With

    End Sub

    Public Overloads Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function
#End Region

#Region "Podigni"
    ''' <summary>
    ''' Loads through the base class with False, then raises DodeliOdObj regardless of the returned
    ''' result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Loads through the base class with True and PostoiNepostoi. Error details land in a local
    ''' variable and are dropped; only the Boolean is returned.
    ''' </summary>
    Public Function SebePodigni() As Boolean
        Dim nasaGreska2 As Greski
        Dim Pom As Boolean = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, nasaGreska2)
        RaiseEvent DodeliOdObj()
        Return Pom
    End Function
#End Region


    Private bStavki() As StrMapArt
    ''' <summary>
    ''' The getter hands out the internal array itself. Writing to its elements changes bStavki
    ''' directly, without the change handling in the setter.
    ''' </summary>
    Public Property Stavki() As StrMapArt()
        Get
            Stavki = bStavki
        End Get
        Set(ByVal Stavk() As StrMapArt)
            ' Nothing clears the list outright, without calling ObrabCepnat.
            If Stavk Is Nothing Then
                bStavki = Nothing
                Exit Property
            Else

                ' Copies the input into Stari so that later edits to the caller's array do not
                ' reach bStavki. When the length differs, bStavki is reallocated with default
                ' rows, so every non-default row then counts as changed.
                Dim I As Integer = UBound(Stavk)
                Dim Stari(I) As StrMapArt

                Array.Copy(Stavk, Stari, I + 1)
                If bStavki Is Nothing OrElse Stari.Length <> bStavki.Length Then
                    'Donesuvanje NOV Array
                    ReDim bStavki(I)
                End If

                For I = 0 To UBound(Stavk)
                    'Ako ima razlika
                    If Stari(I).Equals(bStavki(I)) = False Then
                        bStavki(I) = Stari(I)
                        ObrabCepnat(True)


                    End If
                Next



            End If

        End Set
    End Property
End Class
