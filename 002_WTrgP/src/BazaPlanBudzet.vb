' Loads, saves and deletes a yearly budget through stored procedures. The budget is one head row
' keyed by KojSifr and Godina, plus a flat list of item rows under the same key. The overrides are
' hooks for BazaOpstObj: the Param* methods point the shared command at the head procedure, the
' Dodatno* methods write or delete the items, and Smesti and PodigniDodatno fill the fields after
' a load. Every procedure receives its key through ParamKluc, so both key fields must hold values
' before any call.
Imports System.Data.SqlClient
''' <summary>
''' Godisen budzet po meseci (MaskPlanBudzet). KojSifr kazuva po koj sifrovnik se redovite:
''' "DIV" divizii, "ANAL" konta, "GRANAL" grupi na konta; go postavuva maskata i ne se brise so
''' Odnovo. Klucot e KojSifr i godinata; stavkite se po edna za sifra i mesec.
''' </summary>
Public Class BazaPlanBudzet
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' One item row. StSifra is a code from the register chosen by KojSifr, StMesec the month and
    ''' StIznos the amount. StIme is filled only by a load and is never sent when saving.
    ''' </summary>
    Public Structure PlanStavkBudg
        Dim StRbr As Integer
        Dim StSifra As String
        Dim StIme As String
        Dim StMesec As Integer
        Dim StIznos As Decimal
    End Structure

    ''' <summary>
    ''' Starts as "" so KompletenKluc stays False until the mask sets a register.
    ''' </summary>
    Private bKojSifr As String = ""
    Private bGodina As Integer
    Private bPlanStav() As PlanStavkBudg

    Public Overrides Function InternoIme() As String
        Return "PlanBudzet"
    End Function

    ''' <summary>
    ''' Only the year is cleared, so the register chosen by the mask carries over to the next year
    ''' entered.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bGodina = 0
    End Sub

    Public Overrides Sub DrugoReset()
        bPlanStav = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Adds the two key parameters without clearing the collection, so each caller clears it first.
    ''' The items get the same key as their head.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@KojSifr", bKojSifr))
            .Parameters.Add(New SqlParameter("@Godina", bGodina))
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPlanBudzet"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajPlanBudzet"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ' Glavata ima samo kluc, pa pri izmena se menuvaat samo stavkite.
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPlanBudzet"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Writes each item with its own call, resetting CommandText and the parameters every time
    ''' because the command is shared. Nothing means no items were set and nothing is written. An
    ''' empty array from a load of zero rows runs the loop zero times. Exceptions from
    ''' ExecuteNonQuery are not caught here, so they reach the caller; otherwise the result is True.
    ''' </summary>
    Private Function ZacuvajStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bPlanStav Is Nothing Then Return True
        With MojCmd
            For i As Integer = 0 To UBound(bPlanStav)
                .CommandText = "sp_ZacuvajPlanBudzetSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Rbr", bPlanStav(i).StRbr))
                .Parameters.Add(New SqlParameter("@Sifra", bPlanStav(i).StSifra))
                .Parameters.Add(New SqlParameter("@Mesec", bPlanStav(i).StMesec))
                .Parameters.Add(New SqlParameter("@Iznos", bPlanStav(i).StIznos))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' A single call removes every item under the current key, whatever their count. Both delete
    ''' hooks below use it.
    ''' </summary>
    Private Function BrisiStavki(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPlanBudzetSta"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    ''' <summary>
    ''' Fails on an undefined object or a zero year. A missing KojSifr is not checked here, only in
    ''' KompletenKluc.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bGodina = 0 Then
            NasaGreska.Poraka = resTek.GetStrRob("nevneseno") & resTek.GetStrRob("pole") & resTek.GetStrRob("m-godina")
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' Only the year is taken from the head row; KojSifr stays as the mask set it.
                bGodina = Konv.ObjVoInt(sqlRead("Godina"))
            End If
        Catch ex As Exception
            ' A failed read is shown and swallowed, and Godina keeps its previous value.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ' Stavkite doagaat podredeni po Rbr i mesec, za maskata da gi sobere vo eden red po sifra.
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader = Nothing
        Dim Ind As Integer = -1
        ' Starts from an empty array rather than Nothing, so a budget with no items reads as an
        ' empty list.
        ReDim bPlanStav(-1)
        Try
            With pCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniPlanBudzetSta"
                ParamKluc(pCmd)
            End With
            sqlRead = pCmd.ExecuteReader
            Do While sqlRead.Read
                Ind += 1
                ' The array grows by one slot per row, so n rows fill indices 0 to n-1.
                ReDim Preserve bPlanStav(Ind)
                With bPlanStav(Ind)
                    .StRbr = Konv.ObjVoInt(sqlRead("Rbr"))
                    .StSifra = Konv.ObjVoStr(sqlRead("Sifra")).Trim
                    .StIme = Konv.ObjVoStr(sqlRead("Ime"))
                    .StMesec = Konv.ObjVoInt(sqlRead("Mesec"))
                    .StIznos = Konv.ObjVoDec(sqlRead("Iznos"))
                End With
            Loop
            sqlRead.Close()
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            ' On error the rows read so far stay in bPlanStav.
            If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' GledajBroj is not used. Any non-zero year counts, negative ones too.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return bKojSifr <> "" AndAlso bGodina <> 0
    End Function

    Public Property KojSifr() As String
        Get
            Return bKojSifr
        End Get
        Set(ByVal Value As String)
            bKojSifr = Value
        End Set
    End Property

    Public Property Godina() As Integer
        Get
            Return bGodina
        End Get
        Set(ByVal Value As Integer)
            bGodina = Value
            ' The year setter loads as soon as KojSifr is set, so the mask must set KojSifr first;
            ' setting KojSifr alone never loads. The result of Podigni and NasaGreska are not
            ' examined.
            If KompletenKluc(True) Then
                Dim NasaGreska As Greski
                Me.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hands out and takes the array itself, not a copy, so edits to its elements go straight into
    ''' what ZacuvajStavki writes.
    ''' </summary>
    Public Property PlanStav() As PlanStavkBudg()
        Get
            Return bPlanStav
        End Get
        Set(ByVal Value As PlanStavkBudg())
            bPlanStav = Value
        End Set
    End Property

End Class
