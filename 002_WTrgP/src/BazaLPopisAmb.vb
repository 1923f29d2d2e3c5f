' Holds one header keyed by Sifra_OE and Datum, plus an array of LPopis lines for that key. The
' inherited BazaOpstObj drives loading, saving and deleting through the overrides here. Every
' stored procedure call built here filters by unit and date only, so all lines for that pair are
' read or removed together. Setting Sifra_OE or Datum reloads the object once the key is complete.
' Saving a change deletes every line for the key, then inserts each line that has a Sifra_Amb.
Option Strict On
Imports System.Data.SqlClient

Public Class BazaLPopisAmb
    Inherits BazaOpstObj
    'u tabela LPopisMag

' za elementi na primarni kluc
    Dim bSifOE As String
    ''' <summary>
    ''' VoRed and KompletenKluc compare this with Nothing, which is the default Date. KlucReset sets
    ''' it to Today, so after a reset only an empty bSifOE makes the key incomplete.
    ''' </summary>
    Dim bDatum As Date
    ''' <summary>
    ''' Smesti fills this from the reader, but sp_PodigniLPopisAmb and sp_BrisiLPopisAmb are sent
    ''' only unit and date. Each line carries its own Sifra_Amb.
    ''' </summary>
    Dim bSifAmb As String
    Dim bKolPopis As Decimal
    ' za ostanati elementi
    Dim bStavkiLPopis() As LPopis

    Dim bSifGAmb As String
    ''' <summary>
    ''' DrugoReset sets this header value to "N". It is separate from each line's So_GAmb.
    ''' </summary>
    Dim bSoGAmb As String

    Public Overrides Function InternoIme() As String
        Return "LPopisAmb"
    End Function

    Protected Overrides Sub KlucReset()
        bSifOE = ""
        bDatum = Today
        bSifAmb = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        bKolPopis = 0
        bSifGAmb = ""
        bSoGAmb = "N"
        ' ReDim to -1 leaves an empty array that is not Nothing. UBound then returns -1 in
        ' DodatnoNov, so a save after a reset writes no lines.
        ReDim bStavkiLPopis(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' The header save sends no parameters. All stored data goes out per line in DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Deletion is by unit and date only, so every line of that unit on that date is removed
    ''' whatever its Sifra_Amb. Konv.ObjVoInt turns the unit code into an integer parameter.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiLPopisAmb"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
        End With
    End Sub

    ''' <summary>
    ''' The checks run in order and only the first missing field is reported. For example, an empty
    ''' bSifOE gives the "nevneseno", "pole" and "p-OE" resource strings joined into one message.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim stPrazno As String
        Dim stPole As String
        Dim stGreska As String
        stPrazno = resTek.GetStrRob("nevneseno")
        stPole = resTek.GetStrRob("pole")
        stGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifOE = "" Then
            stGreska = resTek.GetStrRob("p-OE")
        ElseIf bDatum = Nothing Then
            stGreska = resTek.GetStrRob("datum")
        End If

        If stGreska <> "" Then
            NasaGreska.Poraka = stPrazno & stPole & stGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only the key is taken from the reader, and only when DaliSifra is True. Any read or
    ''' conversion error is shown in a message box and swallowed, so the caller still proceeds.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Dim cKontrola As Integer = -1
        Try
            If DaliSifra Then
                bSifOE = Konv.ObjVoStr(sqlRead.Item("Sifra_Oe"))
                bSifAmb = Konv.ObjVoStr(sqlRead.Item("Sifra_Amb"))
                bDatum = Konv.ObjVoDate(sqlRead.Item("Datum"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)

        Dim cmPodigniStavki As New SqlCommand
        Dim sqlRead As SqlDataReader
        Dim Kontrola As Integer

        Dim MaxStavki As Integer

        Kontrola = -1
        ' ReDim(100) creates 101 slots, indexes 0 to 100.
        MaxStavki = 100

        ReDim bStavkiLPopis(MaxStavki)

        With cmPodigniStavki
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniLPopisAmb"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
        End With

        sqlRead = cmPodigniStavki.ExecuteReader
        While sqlRead.Read
            Kontrola += 1
            ' The 102nd row (index 101) exceeds the bound and grows the array to 0..200. Growth
            ' continues in steps of 100.
            If Kontrola > MaxStavki Then
                MaxStavki += 100
                ReDim Preserve bStavkiLPopis(MaxStavki)
            End If

            With bStavkiLPopis(Kontrola)
                .Sifra_Amb = Konv.ObjVoStr(sqlRead.Item("Sifra_Amb"))
                .Sifra_GAmb = Konv.ObjVoStr(sqlRead.Item("Sifra_GAmb"))
                .ImeAmb = Konv.ObjVoStr(sqlRead.Item("ImeAmb"))
                .Kolicina = Konv.ObjVoDec(sqlRead.Item("Kolic"))
                .So_GAmb = Konv.ObjVoStr(sqlRead.Item("So_GAmb"))

            End With
        End While
        ' This trims the array to the rows actually read. For example, 150 rows leave 0..149, and
        ' zero rows leave Kontrola at -1, giving an empty array.
        ReDim Preserve bStavkiLPopis(Kontrola)
        sqlRead.Close()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniLPopisAmb"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
        End With
    End Sub

    ''' <summary>
    ''' One insert runs per line, reusing MojCmd with its parameters cleared each time. Lines with
    ''' an empty Sifra_Amb are skipped rather than rejected.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim I As Integer
        With MojCmd
            For I = 0 To UBound(bStavkiLPopis, 1)
                If bStavkiLPopis(I).Sifra_Amb <> "" Then
                    .CommandText = "SP_ZacuvajLPopisAmb"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
                    .Parameters.Add(New SqlParameter("@Datum", bDatum))
                    .Parameters.Add(New SqlParameter("@Sifra_Amb", bStavkiLPopis(I).Sifra_Amb))
                    .Parameters.Add(New SqlParameter("@Kolic", bStavkiLPopis(I).Kolicina))

                    ' Empty strings become DBNull, so the column stores NULL instead of "".
                    .Parameters.Add(New SqlParameter("@Sifra_GAmb", IIf(bStavkiLPopis(I).Sifra_GAmb = "", DBNull.Value, bStavkiLPopis(I).Sifra_GAmb)))
                    .Parameters.Add(New SqlParameter("@So_GAmb", IIf(bStavkiLPopis(I).So_GAmb = "", DBNull.Value, bStavkiLPopis(I).So_GAmb)))

                    .ExecuteNonQuery()
                End If

            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' The order matters here. Deleting first removes lines that were dropped from the array, and
    ''' inserting after that avoids duplicate keys for lines that remain.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiLPopisAmb"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))

            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Amb", bSifAmb))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Amb", bSifAmb))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))

        End With
    End Sub

    ''' <summary>
    ''' GledajBroj and bSifAmb are ignored. The unit code and a non-default date are enough for a
    ''' load.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" OrElse bDatum = Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' This writes the fields directly, bypassing the property setters, so it triggers a single
    ''' load instead of the automatic reloads.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_amb As String, ByVal Datum As Date, _
                            ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bSifOE = Sifra_oe
        bDatum = Datum
        bSifAmb = Sifra_amb
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' The error from the inherited Podigni is discarded, so a failed automatic reload is reported
    ''' only through the return value, which callers here ignore.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreskaMol As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreskaMol)
    End Function
#Region "Properties"

    Public Event SmenetBroj()
    Public Event DodeliOdObj()
    Public Property Sifra_OE() As String
        Get
            Return bSifOE
        End Get
        Set(ByVal Value As String)
            ' Value must not be Nothing, because Trim is called on it.
            bSifOE = Value.Trim
            ' Bdatum defaults to Today, so setting Sifra_OE first loads today's data. A following
            ' Datum set then loads again for the new date.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Datum() As Date
        Get
            Return bDatum
        End Get
        Set(ByVal Value As Date)
            bDatum = Value
            If Me.KompletenKluc(True) Then Me.SebePodigni()
        End Set
    End Property
    Public Property Sifra_Amb() As String
        Get
            Return bSifAmb
        End Get
        Set(ByVal Value As String)
            bSifAmb = Value.Trim
        End Set
    End Property
    Public Property Sifra_GAmb() As String
        Get
            Return bSifGAmb
        End Get
        Set(ByVal Value As String)
            bSifGAmb = Value
        End Set
    End Property
    Public Property So_GAmb() As String
        Get
            Return bSoGAmb
        End Get
        Set(ByVal Value As String)
            bSoGAmb = Value
        End Set
    End Property

    Public Property Kolic() As Decimal
        Get
            Return bKolPopis
        End Get
        Set(ByVal Value As Decimal)
            bKolPopis = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array itself, so a caller can change lines in place without
    ''' passing through the setter.
    ''' </summary>
    Public Property StavkiLPopis() As LPopis()
        Get
            Return bStavkiLPopis
        End Get
        Set(ByVal Value() As LPopis)
            Dim I As Integer
            If Value Is Nothing Then
                bStavkiLPopis = Nothing
            Else
                Dim MaxStavki As Integer
                MaxStavki = UBound(Value)
                Dim PromStavki(MaxStavki) As LPopis
                System.Array.Copy(Value, PromStavki, MaxStavki + 1)
                ' ReDim without Preserve clears every slot when the length changes. Each differing
                ' incoming element then counts as changed.
                If bStavkiLPopis Is Nothing OrElse PromStavki.Length <> bStavkiLPopis.Length Then
                    ReDim bStavkiLPopis(MaxStavki)
                End If
                For I = 0 To MaxStavki
                    ' ObrabCepnat(True) is called once for each changed element, not once per
                    ' assignment. An empty Value runs no iterations.
                    If Not PromStavki(I).Equals(bStavkiLPopis(I)) Then
                        bStavkiLPopis(I) = PromStavki(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property
#End Region

End Class
