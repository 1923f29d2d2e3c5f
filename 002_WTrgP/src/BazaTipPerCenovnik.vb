' Maps a price-list type record and the list of organizational units it applies to onto stored
' procedures, by overriding the hooks of BazaOpstObj. The main fields go through ParamZaednicki
' into the save and update procedures. The unit list lives in bStavki: DodatnoNov writes it one
' row at a time, DodatnoIzm replaces it, and PodigniDodatno reloads it. Property setters call
' ObrabCepnat(True) only when a value actually changes, and DodeliOdObj is raised after a reset or
' through DodatnoRaise.
Option Strict On

Imports System.Data.SqlClient

Public Class BazaTipPerCenovnik
    Inherits BazaOpstObj

    Public Event DodeliOdObj()


    ''' <summary>
    ''' One row of the applies-to list; only Sifra_OE is sent when saving, while ImeOrgEd is filled
    ''' only by PodigniDodatno.
    ''' </summary>
    Public Structure StOrgEd
        Public Sifra_OE As String
        Public ImeOrgEd As String
    End Structure

    Public Overrides Function InternoIme() As String
        Return "TipPerCenovnik"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_TipC = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_TipC = Sifra.Trim
    End Sub

    Public Overrides Sub DrugoReset()
        bImeTipC = ""

        bPrioritet = ""
        bTipCen = ""
        bDanCeni = ""
        bZaokr_ZC = ""

        bSif1GrOrg = ""
        ' One empty element rather than no array, so UBound in DajNizaGrOrg and Length in the
        ' Sifri_GrOrg setter have an array to work on.
        bSif_GrOrg = New String(0) {""}

        ' An upper bound of -1 gives a zero-length array, so UBound returns -1 and the DodatnoNov
        ' loop runs no times.
        bStavki = New StOrgEd(-1) {}

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Runs the save procedure once per unit, reusing the same command, so parameters are cleared
    ''' on each pass. Rows with an empty Sifra_OE are skipped, and every row gets the same
    ''' bSif1GrOrg, sent as DBNull when empty. For example, units "A", "", "B" give two calls. A
    ''' failing call throws out of the loop, so rows saved before it stay written.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajTipPerCenVaziZa"
            Dim i As Integer

            For i = 0 To UBound(bStavki)
                If bStavki(i).Sifra_OE = "" Then Continue For
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_TipC", bSifra_TipC))
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(bSif1GrOrg = "", DBNull.Value, bSif1GrOrg)))
                .Parameters.Add(New SqlParameter("@Sifra_OE", bStavki(i).Sifra_OE))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' The delete must come first: inserting before it would duplicate the rows, and units dropped
    ''' from bStavki would otherwise stay in the database. The results of both calls are not
    ''' checked.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes every applies-to row for the current key in one call, without looking at bStavki.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiTipPerCenVaziZa"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_TipC", bSifra_TipC))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Loads the applies-to rows into an array that grows in steps of 100 and is trimmed at the
    ''' end. For example, 150 rows start with upper bound 100, grow to 200 at the 102nd row and end
    ''' trimmed to 149. With no rows, i stays -1, giving an empty array, and bSif1GrOrg keeps its
    ''' previous value.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSifra_TipC As String, ByVal cnTek As SqlConnection)
        Dim MojaKom As New SqlCommand
        Dim i As Integer = -1, Max As Integer = 100

        bStavki = New StOrgEd(Max) {}

        With MojaKom
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniTipPerCenVaziZa"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_tipC", pSifra_TipC))
        End With
        Dim Siton As SqlDataReader = MojaKom.ExecuteReader
        Dim j As Integer

        While Siton.Read
            i += 1
            ' i is the row's index, so growth happens only once the index passes the current upper
            ' bound.
            If i > Max Then
                Max += 100
                ReDim Preserve bStavki(Max)
            End If
            j = i
            bStavki(j).Sifra_OE = Konv.ObjVoStr(Siton("Sifra_OE"))
            bStavki(j).ImeOrgEd = Konv.ObjVoStr(Siton("ImeOrg"))

            If i = 0 Then
                ' The group code is taken from the first row only; DodatnoNov later writes that
                ' single value back on every row.
                bSif1GrOrg = Konv.ObjVoStr(Siton("Sif_GrOrg"))
            End If

        End While
        Siton.Close()
        ReDim Preserve bStavki(i)
    End Sub

    ''' <summary>
    ''' Loading the main record uses the generic procedure, keyed by the code and the table name,
    ''' rather than a table-specific one.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_TipC As String)
        With MojCmd
            pSifra_TipC = pSifra_TipC
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_TipC))
            .Parameters.Add(New SqlParameter("@Tabela", "TIPPERCENOVNIK"))
        End With
    End Sub

    ''' <summary>
    ''' Shared by ParamNov and ParamIzm so both procedures get the same parameter set. Prioritet is
    ''' kept as text and converted with Konv.TxtVoInt only here.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_TipC", bSifra_TipC))
            .Parameters.Add(New SqlParameter("@ImeTipC", bImeTipC))
            .Parameters.Add(New SqlParameter("@Prioritet", Konv.TxtVoInt(bPrioritet)))
            .Parameters.Add(New SqlParameter("@TipCen", bTipCen))
            .Parameters.Add(New SqlParameter("@DanCeni", bDanCeni))
            .Parameters.Add(New SqlParameter("@Zaokr_ZC", bZaokr_ZC))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTipPerCenovnik"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTipPerCenovnik"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_TipC))
            .Parameters.Add(New SqlParameter("@Tabela", "TIPPERCENOVNIK"))
        End With
    End Sub

    ''' <summary>
    ''' Checks in a fixed order and stops at the first failure: undefined state, then empty key,
    ''' then empty name. Messages come from resource strings. For example, a filled key with an
    ''' empty name gives "nevneseno" + "pole" + "Ime". Returns True only when all checks pass.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim MoeNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim MojePole As String = resTek.GetStrRob("pole")
        Dim NedNep As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifra_TipC = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-sifra")
            Return False
        End If

        If bImeTipC = "" Then NedNep = resTek.GetStrRob("Ime")

        If NedNep <> "" Then
            NasaGreska.Poraka = MoeNevneseno & MojePole & NedNep
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key is overwritten from the reader. A read error is shown in a
    ''' message box and not rethrown, so fields assigned before the failing column keep their new
    ''' values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then bSifra_TipC = Convert.ToString(sqlRead("Sifra_TipC")).Trim
            bImeTipC = Convert.ToString(sqlRead("imetipc")).Trim
            bPrioritet = Konv.ObjVoStr(sqlRead("Prioritet"))
            bTipCen = Konv.ObjVoStr(sqlRead("TipCen"))
            bDanCeni = Konv.ObjVoStr(sqlRead("DanCeni"))
            bZaokr_ZC = Konv.ObjVoStr(sqlRead("Zaokr_ZC"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a fixed array of 51 slots, then trims it to the rows read. With no rows, it leaves the
    ''' same single empty element that DrugoReset sets.
    ''' </summary>
    Private Sub SmestiSifGrOrg(ByVal sqlReadbark As SqlDataReader)
        Dim i As Integer = -1
        ReDim bSif_GrOrg(50)

        While sqlReadbark.Read
            i = CType(i + 1, Integer)
            bSif_GrOrg(i) = Convert.ToString(sqlReadbark("Sif_GrOrg"))
        End While

        If i < 0 Then
            ReDim bSif_GrOrg(0)
            bSif_GrOrg(0) = ""
        Else
            ReDim Preserve bSif_GrOrg(i)
        End If
    End Sub

    Private bSifra_TipC As String

    ''' <summary>
    ''' Read-only, so the key changes only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Public ReadOnly Property Sifra_TipC() As String
        Get
            Sifra_TipC = bSifra_TipC
        End Get
    End Property

    Private bImeTipC As String
    Public Property ImeTipC() As String
        Get
            ImeTipC = bImeTipC
        End Get
        Set(ByVal Value As String)
            Dim PomInput As String

            PomInput = Trim(Value)

            ' The trimmed input is compared, so adding or removing only surrounding spaces does
            ' not count as a change.
            If PomInput <> bImeTipC Then
                bImeTipC = PomInput
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Private bPrioritet As String
    Public Property Prioritet() As String
        Get
            Prioritet = bPrioritet
        End Get
        Set(ByVal Value As String)
            ' The raw value is compared with the stored uppercase one. For example, with "A"
            ' stored, setting "a" calls ObrabCepnat even though the stored value stays "A".
            If Value <> bPrioritet Then
                bPrioritet = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Private bTipCen As String
    Public Property TipCen() As String
        Get
            TipCen = bTipCen
        End Get
        Set(ByVal Value As String)
            If Value <> bTipCen Then
                bTipCen = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Private bSif_GrOrg() As String
    Public Property Sifri_GrOrg() As String()
        Get
            Sifri_GrOrg = bSif_GrOrg
        End Get
        Set(ByVal Value As String())
            ' Works on a copy of the input. The array is resized when the length differs, and then
            ' each slot that differs from the input is stored trimmed and counted as a change.
            Dim Max As Integer = UBound(Value)
            Dim Zabarsano(Max) As String
            Array.Copy(Value, Zabarsano, Max + 1)
            If Zabarsano.Length <> bSif_GrOrg.Length Then
                ' ReDim without Preserve empties every element, so a size change is marked as a
                ' change here and the non-empty entries are copied in below.
                ReDim bSif_GrOrg(Max)
                ObrabCepnat(True)
            End If
            Dim i As Integer

            For i = 0 To Max
                If Zabarsano(i) <> bSif_GrOrg(i) Then
                    bSif_GrOrg(i) = Zabarsano(i).Trim
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Joins the non-empty codes with ", ", so {"01", "", "03"} gives "01, 03".
    ''' </summary>
    Public ReadOnly Property DajNizaGrOrg() As String
        Get
            Dim PomNiza As String = ""
            Dim i As Integer


            For i = 0 To UBound(bSif_GrOrg)
                If bSif_GrOrg(i) <> "" Then
                    If PomNiza <> "" Then PomNiza = PomNiza & ", "
                    PomNiza = PomNiza & bSif_GrOrg(i)
                End If
            Next
            DajNizaGrOrg = PomNiza
        End Get
    End Property

    Private bStavki() As StOrgEd
    Public Property StavkiOrEd() As StOrgEd()
        Get
            StavkiOrEd = bStavki
        End Get
        Set(ByVal Value As StOrgEd())
            ' Nothing clears the list outright. The setter never calls ObrabCepnat, so changing
            ' the units does not mark the object as changed.
            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If
            Dim Max As Integer = UBound(Value)
            Dim i As Integer

            ' The existing array is reused when the length matches. Because StOrgEd is a
            ' structure, each element is copied, and later edits to the caller's array do not
            ' reach bStavki.
            If (bStavki Is Nothing) OrElse Value.Length <> bStavki.Length Then
                ReDim bStavki(Max)
            End If
            For i = 0 To Max
                bStavki(i) = Value(i)
            Next
        End Set
    End Property

    Private pSifra_TipC As String

    Private bSif1GrOrg As String
    Public Property Sif_GrOrg() As String
        Get
            Sif_GrOrg = bSif1GrOrg
        End Get
        Set(ByVal Value As String)
            ' Stored without trimming or change tracking; DodatnoNov sends it as DBNull when it is
            ' empty.
            bSif1GrOrg = Value
        End Set
    End Property

    Private bDanCeni As String
    Public Property DanCeni() As String
        Get
            DanCeni = bDanCeni
        End Get
        Set(ByVal Value As String)
            If Value <> bDanCeni Then
                bDanCeni = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Private bZaokr_ZC As String
    Public Property Zaokr_ZC() As String
        Get
            Zaokr_ZC = bZaokr_ZC
        End Get
        Set(ByVal Value As String)
            ' As with the other uppercase setters, an input that differs only in case from the
            ' stored value still counts as a change.
            If Value <> bZaokr_ZC Then
                bZaokr_ZC = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
