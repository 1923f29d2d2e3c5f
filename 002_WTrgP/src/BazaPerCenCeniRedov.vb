' Holds one periodic price record, keyed by a price type code and a start date, with its list of
' article price rows, and maps it to SQL Server stored procedures through the override hooks of
' BazaOpstObj. Loading fills the header fields in Smesti and then the rows in PodigniDodatno.
' Saving a new record inserts the rows; saving a changed record first deletes every row for the
' key and then inserts them again. Setting either key property reloads the record whenever the
' type code is non-empty. The other setters call ObrabCepnat(True) when data is assigned.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class BazaPerCenCeniRedov

    Inherits BazaOpstObj

    ''' <summary>
    ''' One article row. Loading fills every field except Sifra_Oe and Rabat, and saving sends only
    ''' Sifra_Art, Cena and NabCena.
    ''' </summary>
    Public Structure PromCeniOdDat
        Dim Sifra_Oe As String
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim Cena As Decimal
        Dim StCena As Decimal
        Dim NabCena As Decimal
        Dim StNabCena As Decimal
        Dim Rabat As Decimal
        Dim POsn As Decimal
    End Structure

    Public Event DodeliOdObj()
    Public Shadows Event SmenetBroj()

    'Podatoci za Zaglavje
    Dim bSifra_TipC As String
    Dim bDatum_Od As Date
    Dim bResen As String
    Dim bZaokr_ZC As String
    Dim bDanCeni As String
    'Podatoci za Stavki
    Dim bStavkiArt() As PromCeniOdDat

    'Promenlivi za parametarski podigni
    Dim pSifra_TipC As String
    ''' <summary>
    ''' Together with pSifra_TipC, holds the key given to the public Podigni overload; only
    ''' ParamKluc_OdParam reads these two fields.
    ''' </summary>
    Dim pDatum_Od As Date


    Public Overrides Function InternoIme() As String
        Return ("PerCenCeniRedov")
    End Function

    ''' <summary>
    ''' Only the type code decides whether the key is complete, so after a reset the key stays
    ''' incomplete until a type code is set, even though the date is today.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_TipC = ""
        bDatum_Od = Date.Today
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As String)
        bSifra_TipC = ID
    End Sub

    Public Overrides Sub DrugoReset()
        bResen = ""
        bZaokr_ZC = ""
        bDanCeni = ""
        ' Leaves an empty array with upper bound -1 rather than Nothing, so the UBound loop in
        ' DodatnoNov runs zero times.
        ReDim bStavkiArt(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' The header save clears all parameters and calls a procedure with none, so Resen, Zaokr_ZC
    ''' and DanCeni are never written by this class; only the row procedures carry data.
    ''' </summary>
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

    ''' <summary>
    ''' Uses the same procedure as DodatnoBrisi, keyed by both the type code and the date.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPerCenCeniRedov"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Fails for an undefined object, and otherwise checks only the type code. The message joins
    ''' the three resource strings in order, with no separators.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim ggPraznoSt, ggPoleSt As String
        ggPraznoSt = resTek.GetStrRob("nevneseno")
        ggPoleSt = resTek.GetStrRob("pole")
        Dim sPoraka As String = ""

        If (Me.eSostojba = SostDataObj.Nedefiniran) Then
            NasaGreska.Poraka = ("Nedefiniran")
            Return false
        End If
        If (bSifra_TipC = "") Then
            sPoraka = resTek.GetStrRob("m-tippercen")
        End If
        If (sPoraka <> "") Then
            NasaGreska.Poraka = ggPraznoSt & ggPoleSt & sPoraka
            Return false
        End If
        Return true
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key columns are read as well. Any exception is shown in a
    ''' message box and swallowed, so the fields after the failing column keep their earlier values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Dim PomVal As Integer = -1
        Dim PomExcep As Exception
        Try
            If (DaliSifra) Then
                bSifra_TipC = Convert.ToString(sqlRead("Sifra_TipC"))
                bDatum_Od = Konv.ObjVoDate(sqlRead("Datum_Od"))
            End If
            bResen = Konv.ObjVoStr(sqlRead("Resen"))
            bZaokr_ZC = Konv.ObjVoStr(sqlRead("Zaokr_ZC"))
            bDanCeni = Konv.ObjVoStr(sqlRead("DanCeni"))
        Catch PomExcep
            MsgBox(PomExcep.Message & PomExcep.Source & PomExcep.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim cmdPom As New SqlCommand
        Dim sqlRead As SqlDataReader
        Dim PomInt As Integer
        Dim Maks As Integer
        Const MaksDef As Integer = 100
        PomInt = -1
        Maks = MaksDef
        ' Starts with 101 slots (0 to 100) and grows in steps of 100, so most loads never resize.
        ReDim bStavkiArt(Maks) 'Specificno za sebe

        With cmdPom
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPerCenCeniRedov"
            .Parameters.Clear()
            ParamKluc(cmdPom)
        End With
        sqlRead = cmdPom.ExecuteReader
        While sqlRead.Read
            PomInt += 1
            ' With 150 rows, the 102nd row (PomInt 101) raises Maks to 200. After the loop, PomInt
            ' is 149 and the array is trimmed to 150 elements.
            If PomInt > Maks Then
                Maks += MaksDef
                ReDim Preserve bStavkiArt(Maks)
            End If
            With bStavkiArt(PomInt) 'Specificno za sebe
                .Sifra_Art = Convert.ToString(sqlRead("Sifra_art"))
                .ImeArt = Convert.ToString(sqlRead("Imeart"))
                .Cena = Konv.ObjVoDec(sqlRead("Cena"))
                .StCena = Konv.ObjVoDec(sqlRead("StCena"))
                .NabCena = Konv.ObjVoDec(sqlRead("NabCena"))
                ' StNabCena is read from the Nabavna column, while NabCena comes from NabCena.
                .StNabCena = Konv.ObjVoDec(sqlRead("Nabavna"))
                .POsn = Konv.ObjVoDec(sqlRead("POsn"))
            End With 'Specificni za sebe
        End While
        ' With no rows PomInt stays -1, so this leaves an empty array rather than the 101 default
        ' slots.
        ReDim Preserve bStavkiArt(PomInt) 'Specificno za sebe
        sqlRead.Close()
    End Sub

    ''' <summary>
    ''' The flag chooses the key source: the current key fields, or the p fields that the public
    ''' Podigni overload stores.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPerCenCeni1Redov"
            .Parameters.Clear()
            If (SebePodigni) Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            For I As Integer = 0 To UBound(bStavkiArt)
                ' Rows with an empty article code are skipped, so blank rows from the grid are
                ' never inserted.
                If bStavkiArt(I).Sifra_Art <> "" Then
                    .CommandText = "SP_ZacuvajPerCenCeniRedov"
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bStavkiArt(I).Sifra_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", bStavkiArt(I).Cena))
                    .Parameters.Add(New SqlClient.SqlParameter("@NabCena", bStavkiArt(I).NabCena))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return true
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Changes are saved by replacing all rows: every row for the key is deleted, then the
        ' current rows are inserted. Both calls use the same command and connection, and their
        ' return values are ignored.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return true
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPerCenCeniRedov"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return true
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", bSifra_TipC))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", pSifra_TipC))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", pDatum_Od))
        End With
    End Sub


    ''' <summary>
    ''' GledajBroj is ignored; the date can never be empty, so only the type code is checked.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If (bSifra_TipC = "") Then
            Return false
        End If
        Return true
    End Function

    Public Overloads Function Podigni(ByVal Sifra_TipC As String, ByVal Datum_Od As Date, _
    ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_TipC = Sifra_TipC
        pDatum_Od = Datum_Od
        Return (Podigni(False, OpcPostoi, NasaGreska))
    End Function

    Private Function SebePodigni() As Boolean
        ' Reloads by the current key fields with PostoiNepostoi and no error object, so any
        ' failure is not reported to the caller of the setter.
        Return (Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing))
    End Function

    Public Property Sifra_TipC() As String
        Get
            Return bSifra_TipC
        End Get
        Set(ByVal value As String)
            bSifra_TipC = value
            ' Setting the type code and then the date reloads twice. The first reload uses the old
            ' date and the second uses the new one.
            If (KompletenKluc(True)) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Datum_Od() As Date
        Get
            Return bDatum_Od
        End Get
        Set(ByVal value As Date)
            bDatum_Od = value
            If (KompletenKluc(True)) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public ReadOnly Property Resen() As String
        Get
            Return (bResen)
        End Get
    End Property

    Public Property StavkiPerCenCeniRedov() As PromCeniOdDat()
        Get
            ' Returns the internal array itself, so a caller that edits an element in place
            ' changes the data without going through ObrabCepnat.
            Return (bStavkiArt)
        End Get
        Set(ByVal Value As PromCeniOdDat())
            If (Value Is Nothing) Then
                ReDim bStavkiArt(-1)
            Else
                Dim MaxNov As Integer
                Dim TempArr As PromCeniOdDat()
                Dim I As Integer
                MaxNov = UBound(Value)
                ReDim TempArr(MaxNov)
                ' The copy means later edits to the caller's array do not reach this object.
                System.Array.Copy(Value, TempArr, MaxNov + 1)
                ' The array is rebuilt only when the length changes, and a change of length marks
                ' the object as changed. A fresh array starts with default elements, so elements
                ' that differ from the default also mark the object as changed.
                If bStavkiArt Is Nothing OrElse TempArr.Length <> bStavkiArt.Length Then
                    ReDim bStavkiArt(MaxNov)
                    ObrabCepnat(True)
                End If
                For I = 0 To MaxNov
                    ' Structures are compared field by field. For example, replacing three rows
                    ' with three rows where only one Cena differs changes and flags only that
                    ' element.
                    If Not TempArr(I).Equals(bStavkiArt(I)) Then
                        bStavkiArt(I) = TempArr(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    Public Property Zaokr_ZC() As String
        Get
            Return bZaokr_ZC
        End Get
        Set(ByVal value As String)
            ' Flags a change only when the value really differs, while the DanCeni setter flags on
            ' every assignment.
            If value <> bZaokr_ZC Then
                bZaokr_ZC = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DanCeni() As String
        Get
            Return bDanCeni
        End Get
        Set(ByVal value As String)
            bDanCeni = value
            ObrabCepnat(True)
        End Set
    End Property

End Class
