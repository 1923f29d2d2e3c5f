' Keeps a set of fixed-price rows under one code, held in bProizSema, and plugs them into the base
' object's load, save and delete cycle. The header carries no data of its own. Its save command
' gets no parameters and its load command is sp_PodigniNisto, while PodigniDodatno reads the rows
' and DodatnoNov writes them, all keyed by @Proiz_Sema. An edit deletes every row for the code and
' then reinserts the whole array. Assigning a non-empty ProizSema loads the record at once, and
' StavkiSema and ForsCepnat call ObrabCepnat(True) to flag a change.
Option Strict On
Option Explicit On 
Public Class BazaSemiFix
    Inherits BazaOpstObj
    Public Event DodeliOdObj(ByVal ImeArt As String)
    Public Event SmenetBroj()
    Private bProizSema As String
    ''' <summary>
    ''' DrugoReset, a Nothing assignment to StavkiSema and a load that returns no rows all leave
    ''' this as an empty array with bound -1 rather than Nothing, so the UBound-based loops run zero
    ''' times.
    ''' </summary>
    Private bStavki() As SemiFix      'Collection of Stavki

    Public Structure SemiFix
        Dim Sifra_art As String
        Dim ImeArt As String
        Dim Cena As Decimal
        Dim PoVodeckiArtikl As String
    End Structure

    Public Overrides Function InternoIme() As String
        Return "ProizvTrosFix"
    End Function

    Protected Overrides Sub KlucReset()
        bProizSema = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bProizSema = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bProizSema = ""
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj("")
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj("")
    End Sub

    Public Sub ForsCepnat()
        ' Lets callers flag a change after editing rows through the array returned by StavkiSema,
        ' which the setter's comparison never sees.
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The header save sends no parameters; DodatnoNov stores the rows separately.
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With

    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Protected Sub ParamOpstSpec(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ' The row load and both row deletes need only the code, so this clears any earlier
            ' parameters and sends @Proiz_Sema alone.
            .Parameters.Add(New SqlClient.SqlParameter("@Proiz_Sema", bProizSema))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiProizvTrosFix"
            ParamOpstSpec(MojCmd)

        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim MozniGreski As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim Pole As String = modPrv.resTek.GetStrRob("pole")
        Dim Prasanje As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the code is required; the message joins the 'nevneseno' and 'pole' resource strings
        ' with the 'sema' one, after an undefined state has already failed with the fixed text
        ' Nedefiniran.
        If bProizSema = "" Then
            Prasanje = modPrv.resTek.GetStrRob("sema")
        End If
        If Prasanje <> "" Then
            NasaGreska.Poraka = MozniGreski & Pole & Prasanje
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim brC As Integer = -1
        Try
            ' Only the code column is read here; the rows come from PodigniDodatno.
            If DaliSifra = True Then
                bProizSema = Convert.ToString(sqlRead("Proiz_Sema"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim bBroev As Integer
        Dim PomCmd As New SqlClient.SqlCommand
        Dim sdr As SqlClient.SqlDataReader
        Dim brota As Integer = -1

        ' Starts with 21 slots and grows by 100 whenever the next index passes the bound. With 25
        ' rows the bound moves from 20 to 120 at the 22nd row, and the final ReDim trims it to 24,
        ' giving 25 entries. With no rows brota stays -1 and the array ends empty.
        bBroev = 20
        ReDim bStavki(bBroev)
        With PomCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniProizvTrosFix"
            ParamOpstSpec(PomCmd)
            sdr = .ExecuteReader
        End With
        While sdr.Read
            brota += 1
            If brota > bBroev Then
                bBroev += 100
                ReDim Preserve bStavki(bBroev)
            End If
            With bStavki(brota)
                .Sifra_art = Convert.ToString(sdr("Sifra_art"))
                .ImeArt = Convert.ToString(sdr("ImeArt"))
                .Cena = Convert.ToDecimal(sdr("Cena"))
                .PoVodeckiArtikl = Konv.ObjVoStr(sdr("PoVodeckiArtikal"))
            End With
        End While
        sdr.Close()
        ReDim Preserve bStavki(brota)
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNisto"

        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim i As Integer
        With MojCmd
            ' Rows with an empty Sifra_art are skipped; the one command object is reused, so its
            ' text and parameters are reset for each row before it runs.
            For i = 0 To UBound(bStavki)
                    If bStavki(i).Sifra_art <> "" Then
                        .CommandText = "SP_ZacuvajProizvTrosFix"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Proiz_Sema", bProizSema))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bStavki(i).Sifra_art))
                        .Parameters.Add(New SqlClient.SqlParameter("@Cena", bStavki(i).Cena))
                        .Parameters.Add(New SqlClient.SqlParameter("@PoVodeckiArtikal", bStavki(i).PoVodeckiArtikl))
                        .ExecuteNonQuery()

                    End If
                Next
            End With
            Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Delete comes before insert so the rows for the code are replaced as a whole; reversing
        ' the order would remove the rows just written.
        Call DodatnoBrisi(MojCmd)
        Call DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiProizvTrosFix"
            ParamOpstSpec(MojCmd)

            .ExecuteNonQuery()

        End With
        Return True
    End Function

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' GledajBroj is not used; the key is complete as soon as the code is non-empty.
        If bProizSema = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The requested code is stored in bProizSema before the shared Podigni runs.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wProizSema As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bProizSema = wProizSema
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        ' Passes True with PodigniOpcii.PostoiNepostoi and Nothing for the error holder; the
        ' ProizSema setter uses this.
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function

    Private pProizSema As String
    Public Property StavkiSema() As SemiFix()
        Get
            ' Returns the stored array itself, not a copy.
            Return bStavki
        End Get
        Set(ByVal Value() As SemiFix)

            ' A Nothing value empties the rows without flagging a change.
            If Value Is Nothing Then
                ReDim bStavki(-1)
                Exit Property
            End If

            Dim brStavki As Integer = UBound(Value)
            Dim bStavkiNovo(brStavki) As SemiFix
            Dim i As Integer
            ' The incoming array is copied first, so later edits to the caller's array do not
            ' reach bStavki.
            Array.Copy(Value, bStavkiNovo, brStavki + 1)

            ' When the count differs, bStavki is reallocated with default entries and flagged, and
            ' the loop below then fills it. For 3 old rows and 2 new ones, bStavki becomes 2 empty
            ' entries, and then both are copied in.
            If bStavki Is Nothing OrElse bStavkiNovo.Length <> bStavki.Length Then
                ReDim bStavki(brStavki)
                ObrabCepnat(True)
            End If
            For i = 0 To brStavki
                ' Equals on the structure compares field by field, so only rows that really differ
                ' are copied and flagged.
                If Not bStavkiNovo(i).Equals(bStavki(i)) Then
                    bStavki(i) = bStavkiNovo(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    Public Property ProizSema() As String

        Get
            Return bProizSema
        End Get
        Set(ByVal Value As String)

            bProizSema = Value

            ' Any non-empty value triggers a load through SebePodigni, even when it equals the
            ' current code; an empty code only clears the key.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set

    End Property
End Class
