' Keeps a list of items for one Sifra_GrKor key, each with a code, a name and a Promena value, and
' stores the list row by row instead of as one record. The main insert, update and delete commands
' carry no data. The Dodatno overrides do the real writes: one sp_ZacuvajOgrArt call per item, and
' removal of all rows for the key through sp_BrisiOgrArt. An update deletes first and then inserts
' again. PodigniDodatno reads the items back through SmestiStavki. Changing the key or TipPodelba
' reloads the object once KompletenKluc accepts it.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient


Public Class BazaOgrArt
    Inherits WTrgP.BazaOpstObj

    Public Structure StavkiOgrArt
        Dim Sifra As String
        Dim Ime As String
        Dim Promena As String
    End Structure

    Private bSifra_GrKor As String
    ''' <summary>
    ''' Holds Nothing rather than an empty array when there are no items; DodatnoNov and the Stavki
    ''' setter both test for this.
    ''' </summary>
    Private bStavki() As StavkiOgrArt 'Ist tip kako bPoleSostavi() vo BazaArtikli
    Private bTipPodelba As String
    Private bInvertiran_TipKup As String = ""
    Private bTipTipKup As String = "T"
    Public Event DodeliOdObj()  'za context meni

    Public Overrides Function InternoIme() As String
        Return "OgrArt"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_GrKor = ""
        bTipPodelba = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_GrKor = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bStavki = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        If Not bStavki Is Nothing Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                For i As Integer = 0 To UBound(bStavki)
                    ' Only items with both a code and a Promena value are written, and each row
                    ' uses Tip_Podelba "P", the same value the delete and load commands use.
                    If bStavki(i).Sifra <> "" And bStavki(i).Promena <> "" Then

                        'Razlika zosto vo ovaa tabela se zapametuvaat Stavki a ne posebno red
                        .CommandText = "sp_ZacuvajOgrArt"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_GrKor", bSifra_GrKor))
                        .Parameters.Add(New SqlParameter("@Tip_Podelba", "P"))
                        .Parameters.Add(New SqlParameter("@Sifra_Podelba", bStavki(i).Sifra))
                        .Parameters.Add(New SqlParameter("@MozePromCena", bStavki(i).Promena))

                        .ExecuteNonQuery()
                    End If
                Next
            End With
        End If

        Return True
    End Function


    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        ' An update replaces the whole list. All "P" rows for the key are deleted and then the
        ' current items are inserted, so an item dropped from Stavki also leaves the table.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes every "P" row for the key, whatever items are currently held.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiOgrArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_GrKor", bSifra_GrKor))
            .Parameters.Add(New SqlParameter("@Tip_Podelba", "P"))
            .ExecuteNonQuery()
        End With

        Return True


    End Function

    ''' <summary>
    ''' Uses its own command on cnTek and closes the reader afterwards, so the connection can take
    ''' the next command.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim tmpCmd As New SqlCommand
        Dim sqlRead As SqlDataReader
        With tmpCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniOgrArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_GrKor", bSifra_GrKor))
            .Parameters.Add(New SqlParameter("@Tip_Podelba", "P"))
        End With
        sqlRead = tmpCmd.ExecuteReader()
        SmestiStavki(sqlRead)
        sqlRead.Close()
    End Sub

    'OVAA ODMA TREBA DA GO IMA, DOKOLKU NE SAKAME STANDARDEN KOD
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniOperacija"

            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        ParamOpst(MojCmd)
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)

        ParamOpst(MojCmd)
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Insert and update both point at SP_ZacuvajNisto with no parameters, which leaves all
            ' stored data to the Dodatno overrides.
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()


        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()

        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim imeProb As String
        Dim temaPor As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim temaPole As String = modPrv.resTek.GetStrRob("pole")

        imeProb = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        'ako ima .length>0, pole nema ime, ispagja toj tekst vo ekran  - za sekoj slucaj
        If imeProb <> "" Then
            NasaGreska.Poraka = temaPor & temaPole & imeProb
            Return False
        End If

        Return True 'vo redi e
    End Function

    ''' <summary>
    ''' GledajBroj is not consulted. A non-empty Sifra_GrKor alone makes the key complete, so
    ''' TipPodelba has no effect on this check.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_GrKor = "" Then 'Mora da ima privremeno pole 
            Return False
        End If
        Return True
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' Reloads with the PostoiNepostoi option and returns only the success flag.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    '''* DUPLIKAT VO SMISLA NA OPŠTO SMESTI  * -------------------------------------
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                bSifra_GrKor = Convert.ToString(sqlRead("Sifra_GrKor")).Trim
 
            End If

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString) : Exit Sub
        End Try
    End Sub

    Private Sub SmestiStavki(ByVal sqlReadbark As SqlDataReader)
        Dim red As Integer = -1

        ' Starts from an empty array and grows it by one element per row, so three rows give
        ' indices 0 to 2. With no rows, red stays at -1 and the array goes back to Nothing.
        ReDim bStavki(-1)
        While sqlReadbark.Read()
            red = red + 1
            ReDim Preserve bStavki(red)
            'KOLONA==KOLONA
            bStavki(red).Sifra = Convert.ToString(sqlReadbark("Sifra_Podelba"))
            bStavki(red).Ime = Konv.ObjVoStr(sqlReadbark("Ime_Podg"))
            bStavki(red).Promena = Konv.ObjVoStr(sqlReadbark("MozePromCena"))
        End While

        'tova vo slucaj dokolku nema nieden
        If red < 0 Then bStavki = Nothing

    End Sub
    ''' ACCESSORI -------------------------------------------------------------

    'G L A V E N (k l u c en) a t r i b u t 
    Public Property Sifra_GrKor() As String
        Get
            Return bSifra_GrKor
        End Get
        Set(ByVal value As String)
            ' Setting a different key reloads the object at once when the key is complete; setting
            ' it to empty skips the reload.
            If value <> bSifra_GrKor Then
                bSifra_GrKor = value

                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set

    End Property

    Public Property TipPodelba() As String
        Get
            Return bTipPodelba
        End Get
        Set(ByVal value As String)
            If value <> bTipPodelba Then
                bTipPodelba = value
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Stavki() As StavkiOgrArt()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StavkiOgrArt())
            ' Assigning Nothing flags a change only if items were held before.
            If Value Is Nothing Then
                If Not bStavki Is Nothing AndAlso bStavki.Length > 0 Then ObrabCepnat(True)
                bStavki = Nothing
            Else
                Dim pomstavkiogr() As StavkiOgrArt
                Dim g As Integer = UBound(Value)
                ReDim pomstavkiogr(g)
                ' The incoming array is copied first, so later edits to the caller's array do not
                ' reach bStavki. An empty array gives g = -1 and an empty copy.
                Array.Copy(Value, pomstavkiogr, g + 1)

                ' A different length discards the old items, because ReDim runs without Preserve.
                ' For example, when two stored items are replaced by three, ObrabCepnat fires and
                ' the loop then copies every new item that differs from an empty one.
                If bStavki Is Nothing OrElse pomstavkiogr.GetLength(0) <> bStavki.GetLength(0) Then
                    If Not bStavki Is Nothing Then ObrabCepnat(True)
                    ReDim bStavki(g)
                End If

                For i As Integer = 0 To g
                    ' Structure Equals compares field values, so only items whose code, name or
                    ' Promena changed are replaced and flag a change.
                    If Not pomstavkiogr(i).Equals(bStavki(i)) Then
                        bStavki(i) = pomstavkiogr(i)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

End Class
