' Holds one list record keyed by an integer number, with a customer code, a date, a description
' and an array of line items, and maps it to SQL Server stored procedures. The inherited base
' class runs loading, saving and deleting and calls back into these overrides. ParamNov, ParamIzm,
' ParamBrisi and ParamPodigni fill the header command, and Smesti copies a header row into the
' fields. PodigniDodatno reads the line items, and the Dodatno* methods write them. Property
' setters flag the object as changed through ObrabCepnat, and assigning a different non-zero
' number reloads that record at once.
Option Strict On
Option Explicit On 
Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class BazaKLista
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()
    Public Overrides Function InternoIme() As String
        Return "KLista"
    End Function

    ''' <summary>
    ''' Clears only the key; DrugoReset returns the other fields to their blank state.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bBroj = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        bBroj = CInt(ID)
    End Sub

    ''' <summary>
    ''' Blanks the non-key fields (empty strings, today's date, no items) and then raises
    ''' DodeliOdObj for its handlers.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifKup = ""
        bDatumKli = Today
        bOpis = ""
        bStavkiKLista = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Lets callers mark the record as changed without setting a property, using the same
    ''' ObrabCepnat(True) call the setters use.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' Insert and update differ only in the procedure name; ParamOpst supplies the same four
    ''' parameters to both.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajKListaD"
        End With
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniKListaD"
        End With
        ParamOpst(MojCmd)
    End Sub

    Protected Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Broj", bBroj))
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKup))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@Datum_Kli", bDatumKli))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKListaD"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' An undefined object fails at once with a fixed message. Otherwise the only required field is
    ''' the number, and a zero number gives a message joined from the 'nevneseno', 'pole' and
    ''' 'm-brklista' resource strings.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim lokGreska As String
        Dim lokKomp As String = resTek.GetStrRob("nevneseno")
        Dim lokPole As String = resTek.GetStrRob("pole")

        lokGreska = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bBroj = 0 Then lokGreska = resTek.GetStrRob("m-brklista")

        If lokGreska <> "" Then
            NasaGreska.Poraka = lokKomp + lokPole + lokGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies one header row into the fields; DaliSifra says whether the Broj column is also taken,
    ''' otherwise the current key stays. A conversion error, such as CStr on a NULL Sifra_Kup, is
    ''' shown in a message box, and the fields after it keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim Broj2 As Integer = -1
        Try
            If DaliSifra Then
                bBroj = CInt(sqlRead("Broj"))
            End If

            bSifKup = CStr(sqlRead("Sifra_Kup"))
            bOpis = ObjVoStr(sqlRead("Opis"))
            bDatumKli = CDate(sqlRead("Datum_Kli"))
        Catch e As Exception
            MsgBox(e.Message + e.Source + e.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the line items for the current number with sp_PodigniKLista, growing the array in
    ''' blocks of 100. With 150 rows, the array starts at slots 0..100, row 102 brings lokInd to 101
    ''' and raises the bound to 200, and the final ReDim trims it to 0..149.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim lokCmd As SqlClient.SqlCommand
        Dim lokRead As SqlClient.SqlDataReader
        Dim lokInd As Integer = -1
        Dim lokBr As Integer = 100

        lokCmd = New SqlClient.SqlCommand()

        ReDim bStavkiKLista(lokBr)

        With lokCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKLista"
            .Parameters.Clear()
            ParamKluc(lokCmd)
            lokRead = .ExecuteReader
        End With

        While (lokRead.Read)
            lokInd = lokInd + 1
            If lokInd > lokBr Then
                lokBr = lokBr + 100
                ReDim Preserve bStavkiKLista(lokBr)
            End If

            With bStavkiKLista(lokInd)
                .BrojFak = ObjVoStr(lokRead("Identif_br"))
                .DatFak = ObjVoDate(lokRead("Datum_Fakt"))
                .Rok = CInt(ObjVoInt(lokRead("Rok_Dosp")))
                .DatUpl = ObjVoDate(lokRead("Datum_Qualerex"))
                ' The due date is not read from the row: it is the invoice date plus Rok days, so
                ' Rok 30 puts it 30 days after DatFak.
                .DatDosp = .DatFak.AddDays(.Rok)
                .Iznos = CDec(ObjVoDec(lokRead("Iznos")))
                .Ekster = ObjVoStr(lokRead("Ekster"))
                .AnIDF = CInt(ObjVoInt(lokRead("AnID1")))
                .AnIDU = CInt(ObjVoInt(lokRead("AnID2")))
            End With
        End While
        ' Trims to the rows actually read; with no rows lokInd is still -1, which leaves an empty
        ' array rather than Nothing.
        ReDim Preserve bStavkiKLista(lokInd)
        ' Closing the reader frees the connection, which without multiple active result sets
        ' cannot run another command while a reader is open.
        lokRead.Close()
    End Sub

    ''' <summary>
    ''' SebePodigni True loads by the current bBroj; False loads by pBroj, which the public Podigni
    ''' overload sets just before calling the base class.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKlistaD"
            .Parameters.Clear()
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Inserts each line item through SP_ZacuvajKLista on the command the base class passes in. No
    ''' items means nothing to write and counts as success. Items with a zero amount are skipped, so
    ''' they are not stored and are gone after a reload.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If bStavkiKLista Is Nothing Then Return True
        With MojCmd
            Dim lokStavki As Integer
            Dim i As Integer
            Dim lokCmd As SqlClient.SqlCommand

            lokStavki = UBound(bStavkiKLista)
            lokCmd = MojCmd

            For i = 0 To lokStavki
                If bStavkiKLista(i).Iznos <> CDec(0) Then
                    lokCmd.CommandText = "SP_ZacuvajKLista"
                    lokCmd.Parameters.Clear()
                    ParamKluc(MojCmd)
                    lokCmd.Parameters.Add(New SqlParameter("@Datum_Qualerex", bStavkiKLista(i).DatUpl))
                    lokCmd.Parameters.Add(New SqlParameter("@Iznos", bStavkiKLista(i).Iznos))
                    lokCmd.Parameters.Add(New SqlParameter("@Datum_Fakt", bStavkiKLista(i).DatFak))
                    lokCmd.Parameters.Add(New SqlParameter("@Rok_Dosp", bStavkiKLista(i).Rok))
                    lokCmd.Parameters.Add(New SqlParameter("@Identif_Br", bStavkiKLista(i).BrojFak))
                    lokCmd.Parameters.Add(New SqlParameter("@Ekster", bStavkiKLista(i).Ekster))
                    ' A zero ID is sent as DBNull, so the column is stored as NULL instead of 0.
                    lokCmd.Parameters.Add(New SqlParameter("@AnID1", IIf(bStavkiKLista(i).AnIDF = 0, DBNull.Value, bStavkiKLista(i).AnIDF)))
                    lokCmd.Parameters.Add(New SqlParameter("@AnID2", IIf(bStavkiKLista(i).AnIDU = 0, DBNull.Value, bStavkiKLista(i).AnIDU)))

                    lokCmd.ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Update replaces the items wholesale: every stored item for the number is deleted first, then
    ''' the current array is inserted again; the reverse order would delete the rows just written.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Deletes every stored item for the current number; the header row is deleted separately
    ''' through ParamBrisi.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiKLista"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Unlike ParamKluc this does not clear the list; ParamPodigni clears it beforehand.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Broj", pBroj))
        End With
    End Sub

    ''' <summary>
    ''' The record counts as addressable as soon as the number is non-zero; GledajBroj is not
    ''' consulted.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bBroj = 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Loads by number without changing the current key first: the number goes to pBroj and the
    ''' base class is told not to use the object's own key.
    ''' </summary>
    Public Overloads Function Podigni(ByVal BrLista As Integer, ByVal OpcPostoi As PodigniOpcii, _
        ByRef NasaGreska As Greski) As Boolean
        pBroj = BrLista
        Return MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Reloads by the object's own number with PostoiNepostoi, for the number setter; the error
    ''' detail is discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim lokGreska As Greski
        Return MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, lokGreska)
    End Function

    ''' <summary>
    ''' Proposes the largest stored Broj plus one, using the shared connection cn. A maximum of 41
    ''' gives 42; an empty table returns NULL, so lokBr stays 0 and becomes 1.
    ''' </summary>
    Public Shared Function SledenBroj() As Integer
        Dim lokCmd As SqlClient.SqlCommand
        Dim lokRead As SqlClient.SqlDataReader
        Dim lokBr As Integer = 0

        lokCmd = New SqlClient.SqlCommand
        With lokCmd
            .Connection = cn
            .CommandType = System.Data.CommandType.Text
            .CommandText = "SELECT MAX(BROJ) FROM KListaD"

            lokRead = .ExecuteReader
        End With

        If lokRead.Read Then
            If Not lokRead.Item(0) Is DBNull.Value Then
                lokBr = CInt(lokRead.Item(0)) + 1
            End If
        End If

        lokRead.Close()

        If lokBr = 0 Then lokBr = 1

        Return lokBr
    End Function

    Private bBroj As Integer
    Private bSifKup As String
    Private bDatumKli As Date
    Private bOpis As String
    ''' <summary>
    ''' Nothing means no items were set or loaded; an empty array comes from a load that found no
    ''' rows.
    ''' </summary>
    Private bStavkiKLista() As KLista
    ''' <summary>
    ''' Number requested through the public Podigni overload, kept apart from bBroj so loading by
    ''' parameter does not overwrite the current key beforehand.
    ''' </summary>
    Private pBroj As Integer

#Region " Properties "

    ''' <summary>
    ''' Assigning a different non-zero number reloads the whole record at once; the same number does
    ''' nothing.
    ''' </summary>
    Public Property BrojQualerexLista() As Integer
        Get
            Return bBroj
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBroj Then
                bBroj = Value
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property


    Public Property Sifra_Kup() As String
        Get
            Return bSifKup
        End Get
        Set(ByVal Value As String)
            If bSifKup <> Value Then
                bSifKup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_KLi() As Date
        Get
            Return bDatumKli
        End Get
        Set(ByVal Value As Date)
            If bDatumKli <> Value Then
                bDatumKli = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If bOpis <> Value Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the stored array itself, not a copy.
    ''' </summary>
    Public Property StavkiKLista() As KLista()
        Get
            Return bStavkiKLista
        End Get
        Set(ByVal Value As KLista())
            ' Clearing flags a change only when items were present.
            If Value Is Nothing Then
                If Not bStavkiKLista Is Nothing AndAlso bStavkiKLista.Length > 0 Then ObrabCepnat(True)
                bStavkiKLista = Nothing
                Exit Property
            End If

            Dim lokStavkiDzv As Integer
            Dim lokVrednDzv() As KLista
            Dim i As Integer

            ' The incoming elements are copied into a fresh array, so the object never keeps the
            ' caller's array instance.
            lokStavkiDzv = UBound(Value)
            ReDim lokVrednDzv(lokStavkiDzv)
            Array.Copy(Value, lokVrednDzv, lokStavkiDzv + 1)

            ' On a length change the array is recreated without Preserve, so every slot is blank
            ' for the loop below. Shrinking is flagged here because the loop alone would not
            ' notice dropped items.
            If bStavkiKLista Is Nothing OrElse lokVrednDzv.Length <> bStavkiKLista.Length Then
                If Not bStavkiKLista Is Nothing AndAlso lokVrednDzv.Length < bStavkiKLista.Length Then ObrabCepnat(True)
                ReDim bStavkiKLista(lokStavkiDzv)
            End If

            For i = 0 To lokStavkiDzv
                ' Each differing element is copied in and flags the change; going from 3 to 5
                ' items, all 5 are compared with blank slots.
                If Not lokVrednDzv(i).Equals(bStavkiKLista(i)) Then
                    bStavkiKLista(i) = lokVrednDzv(i)
                    ObrabCepnat(True)
                End If
            Next

        End Set
    End Property

#End Region
End Class
