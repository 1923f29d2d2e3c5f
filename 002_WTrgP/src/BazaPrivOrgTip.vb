' Keeps one user group's privileges over three code lists (org units, document types and order
' types) and loads and saves them through stored procedures, by overriding the hooks of
' BazaOpstObj. PolniPrivilegii must run first. It fills the three arrays in bSitePrivil with codes
' and descriptions and puts every entry into the generic-deny default. Loading a group through
' Grupa or Podigni reads its stored rows, and PodigniDodatno lays them over the matching entries.
' On save, DodatnoNov normalises each entry and writes one row for each entry that grants
' anything. DodatnoIzm first deletes all of the group's rows and then rewrites them.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class BazaPrivOrgTip
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()
    ''' <summary>
    ''' One array of entries per category, indexed by PrivOrgTipTipovi (0 org units, 1 document
    ''' types, 2 order types). PolniPrivilegii re-dimensions it to three slots, and a slot stays
    ''' Nothing when its code list returned no rows.
    ''' </summary>
    Private bSitePrivil(3)() As PrivOrgTip
    Private bGrupa As String
    Private pGrupa As String


    Public Overrides Function InternoIme() As String
        InternoIme = "Privilegii po OrgEd/TipDok/TipNal"
    End Function


    ''' <summary>
    ''' One selectable code with its flags, each "D" or "N", or "" after a save. Gener_Moze "D"
    ''' grants everything generically and Gener_NeMoze "D" denies everything. When both are "N", the
    ''' four operation flags Vnes, Izmena, Brisenje and Pregled apply one by one.
    ''' </summary>
    Public Structure PrivOrgTip
        Dim Sifra As String
        Dim Opis As String
        Dim Gener_Moze As String
        Dim Gener_NeMoze As String
        Dim Vnes As String
        Dim Izmena As String
        Dim Brisenje As String
        Dim Pregled As String

        Dim NaEkranPrez As OpstCheckBox()
    End Structure

    ''' <summary>
    ''' The values double as the slot indexes in bSitePrivil and select which SQL code parameter
    ''' Dodatno_1_Nov fills.
    ''' </summary>
    Private Enum PrivOrgTipTipovi
        OrgEd
        TipDok
        TipNal
    End Enum

    Protected Overrides Sub KlucReset()
        bGrupa = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As String)
        bGrupa = ID
    End Sub

    ''' <summary>
    ''' Handlers of DodeliOdObj run before the defaults are restored, so they see the entries as
    ''' they were.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        RaiseEvent DodeliOdObj()
        DefaultPrivilegii()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The main insert and update both call the same fixed procedure with no parameters added here.
    ''' The privilege rows themselves are written by DodatnoNov and DodatnoIzm.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)

    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        VoRed = True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
    End Sub


    ''' <summary>
    ''' Reads every stored row of the current group and lays it over the entries. Entries without a
    ''' row keep whatever they held before, so the defaults must already be in place. The reader is
    ''' closed before DodeliOdObj is raised.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)

        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim sqlReader As SqlDataReader

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrOrgTip"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_GrKor", bGrupa))
        End With

        sqlReader = MojCmd.ExecuteReader
        With sqlReader
            Do While .Read
                AzurPrivOdBaza(sqlReader, False)
            Loop
            .Close()
        End With

        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' A row is routed by which code column is filled. Exactly one of Sifra_Oe, Sifra_Dok or
    ''' Sifra_Nal non-empty, with Sifra_Prim empty, picks slot 0, 1 or 2. Any other mix is ignored,
    ''' for example a row with both Sifra_Oe and Sifra_Dok set.
    ''' </summary>
    Private Sub AzurPrivOdBaza(ByVal sqlReader As System.Data.SqlClient.SqlDataReader, ByVal OdOper As Boolean)
        Dim rSifra_OrgEd As String
        Dim rSifra_TipDok As String
        Dim rSifra_TipNal As String
        Dim rSifra_TipPrim As String
        Dim rGenerMoze As String
        Dim rVnes As String
        Dim rIzmena As String
        Dim rBrisenje As String
        Dim rPregled As String

        rSifra_OrgEd = ObjVoStr(sqlReader.Item("Sifra_Oe"))
        rSifra_TipDok = ObjVoStr(sqlReader.Item("Sifra_Dok"))
        rSifra_TipNal = ObjVoStr(sqlReader.Item("Sifra_Nal"))
        rSifra_TipPrim = ObjVoStr(sqlReader.Item("Sifra_Prim"))
        rGenerMoze = ObjVoStr(sqlReader.Item("Gener_Moze"))
        rVnes = ObjVoStr(sqlReader.Item("vnes"))
        rIzmena = ObjVoStr(sqlReader.Item("izmena"))
        rBrisenje = ObjVoStr(sqlReader.Item("brisenje"))
        rPregled = ObjVoStr(sqlReader.Item("pregled"))

        If rSifra_OrgEd <> "" And rSifra_TipDok = "" And rSifra_TipPrim = "" And rSifra_TipNal = "" Then
            AzurPrivOdPrivilegii(bSitePrivil(0), rSifra_OrgEd, rGenerMoze, rVnes, rIzmena, rBrisenje, rPregled)
        ElseIf rSifra_OrgEd = "" And rSifra_TipDok <> "" And rSifra_TipPrim = "" And rSifra_TipNal = "" Then
            AzurPrivOdPrivilegii(bSitePrivil(1), rSifra_TipDok, rGenerMoze, rVnes, rIzmena, rBrisenje, rPregled)
        ElseIf rSifra_OrgEd = "" And rSifra_TipDok = "" And rSifra_TipPrim = "" And rSifra_TipNal <> "" Then
            AzurPrivOdPrivilegii(bSitePrivil(2), rSifra_TipNal, rGenerMoze, rVnes, rIzmena, rBrisenje, rPregled)
        End If
    End Sub

    ''' <summary>
    ''' Finds the first entry whose Sifra equals the code by linear search, and does nothing when
    ''' the slot is Nothing or no entry matches. Gener_Moze "D" or "N" sets the generic pair and
    ''' leaves the four operation flags untouched. Any other value, such as an empty string, clears
    ''' both generic flags and sets each operation flag to "D" only when it arrives as exactly "D".
    ''' </summary>
    Private Sub AzurPrivOdPrivilegii(ByRef acTekPole() As PrivOrgTip, ByVal rSifra As String, ByVal rGenerMoze As String, ByVal rVnes As String, ByVal rIzm As String, ByVal rBrs As String, ByVal rPre As String)

        If acTekPole Is Nothing Then Exit Sub

        Dim I As Integer


        Dim Pozicija As Integer = -1

        For I = 0 To UBound(acTekPole)
            If acTekPole(I).Sifra = rSifra Then Pozicija = I : Exit For
        Next
        If Pozicija < 0 Then Exit Sub

        ' With on an array element edits the stored structure in place, not a copy.
        With acTekPole(Pozicija)

            If rGenerMoze = "D" Then
                .Gener_Moze = "D"
                .Gener_NeMoze = "N"
            ElseIf rGenerMoze = "N" Then
                .Gener_Moze = "N"
                .Gener_NeMoze = "D"
            Else
                .Gener_Moze = "N"
                .Gener_NeMoze = "N"

                If rVnes = "D" Then .Vnes = "D" Else .Vnes = "N"
                If rIzm = "D" Then .Izmena = "D" Else .Izmena = "N"
                If rBrs = "D" Then .Brisenje = "D" Else .Brisenje = "N"
                If rPre = "D" Then .Pregled = "D" Else .Pregled = "N"
            End If

        End With

    End Sub

    ''' <summary>
    ''' The main load command is a fixed procedure with all parameters cleared. The group's
    ''' privilege rows are read separately in PodigniDodatno using bGrupa.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniOperacija"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Writes the three categories in enum order. The results of Dodatno_1_Nov are ignored and True
    ''' is always returned.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dodatno_1_Nov(MojCmd, bSitePrivil(PrivOrgTipTipovi.OrgEd), PrivOrgTipTipovi.OrgEd)
        Dodatno_1_Nov(MojCmd, bSitePrivil(PrivOrgTipTipovi.TipDok), PrivOrgTipTipovi.TipDok)
        Dodatno_1_Nov(MojCmd, bSitePrivil(PrivOrgTipTipovi.TipNal), PrivOrgTipTipovi.TipNal)
        Return True
    End Function


    ''' <summary>
    ''' Normalises each entry in place, which changes the arrays exposed by SitePrivil, then saves
    ''' only entries that grant something. Generic deny ends with Gener_Moze "N" and empty operation
    ''' flags, is not written, and reloads as the default. Generic allow is written with Gener_moze
    ''' "D" and empty flags. Explicit flags are written with Gener_moze "" and reload through the
    ''' explicit branch of AzurPrivOdPrivilegii. An explicit entry with all four flags "N" writes
    ''' nothing and comes back as generic deny.
    ''' </summary>
    Private Function Dodatno_1_Nov(ByVal MojCmd As SqlCommand, ByVal acPole() As PrivOrgTip, ByVal TipSifra As PrivOrgTipTipovi) As Boolean
        If acPole Is Nothing Then Return True

        Dim I As Integer

        For I = 0 To UBound(acPole)

            Dim II As Integer
            II = I

            ' When both generic flags are "D", deny wins.
            If acPole(II).Gener_NeMoze = "D" Or acPole(II).Gener_Moze = "D" Then
                acPole(II).Vnes = ""
                acPole(II).Izmena = ""
                acPole(II).Brisenje = ""
                acPole(II).Pregled = ""
                If acPole(II).Gener_NeMoze = "D" Then acPole(II).Gener_Moze = "N"
            Else
                acPole(II).Gener_Moze = ""
            End If

            If acPole(II).Gener_Moze = "D" Or acPole(II).Vnes = "D" Or _
                acPole(II).Izmena = "D" Or acPole(II).Brisenje = "D" Or _
                acPole(II).Pregled = "D" Then

                ' Only the code of the current category is set. The others stay 0 and become
                ' DBNull below, and Sifra_Prim is always sent as DBNull.
                Dim rSifra_OrgEd As Integer = 0
                Dim rSifra_TipDok As Integer = 0
                Dim rSifra_TipNal As Integer = 0
                Dim rSifra_TipPrim As Integer = 0

                If TipSifra = PrivOrgTipTipovi.OrgEd Then
                    ' Sifra must be numeric text, otherwise Convert.ToInt32 throws
                    ' FormatException.
                    rSifra_OrgEd = Convert.ToInt32(acPole(II).Sifra)
                ElseIf TipSifra = PrivOrgTipTipovi.TipDok Then
                    rSifra_TipDok = Convert.ToInt32(acPole(II).Sifra)
                ElseIf TipSifra = PrivOrgTipTipovi.TipNal Then
                    rSifra_TipNal = Convert.ToInt32(acPole(II).Sifra)
                End If

                With MojCmd
                    .CommandText = "sp_ZacuvajPrivOrgTip"
                    ' The same command is reused for every row, so its parameters are cleared each
                    ' time.
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_GrKor", bGrupa))

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", VB.IIf(rSifra_OrgEd = 0, DBNull.Value, rSifra_OrgEd)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", VB.IIf(rSifra_TipDok = 0, DBNull.Value, rSifra_TipDok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_prim", VB.IIf(rSifra_TipPrim = 0, DBNull.Value, rSifra_TipPrim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", VB.IIf(rSifra_TipNal = 0, DBNull.Value, rSifra_TipNal)))

                    .Parameters.Add(New SqlClient.SqlParameter("@Gener_moze", acPole(II).Gener_Moze))
                    .Parameters.Add(New SqlClient.SqlParameter("@Vnes", acPole(II).Vnes))
                    .Parameters.Add(New SqlClient.SqlParameter("@Izmena", acPole(II).Izmena))
                    .Parameters.Add(New SqlClient.SqlParameter("@Brisenje", acPole(II).Brisenje))
                    .Parameters.Add(New SqlClient.SqlParameter("@Pregled", acPole(II).Pregled))

                    .ExecuteNonQuery()
                End With
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' An update is delete-then-insert. All rows of the group are removed and the current entries
    ''' rewritten, so entries that no longer grant anything drop out of the table.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes every privilege row of bGrupa in one call.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiSitePrivOrgTip"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_GrKor", bGrupa))

            .ExecuteNonQuery()
        End With

        Return True

    End Function


    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bGrupa.Trim = "" Then Return False
        Return True
    End Function

    Public Property Grupa() As String
        Get
            Return bGrupa
        End Get

        Set(ByVal Value As String)
            ' The comparison uses the untrimmed value while the stored value is trimmed, so
            ' setting "  5" after "5" reloads. A blank group is stored but starts no load.
            If Value <> bGrupa Then
                bGrupa = Value.Trim
                If bGrupa <> "" Then
                    SebePodigni()
                End If
            End If

        End Set

    End Property

    ''' <summary>
    ''' Stores the group as given, without trimming, and runs the inherited load with False, where
    ''' SebePodigni passes True.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Grupa As String, ByVal StaviPrazniSamoZaMesto As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bGrupa = Grupa
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Puts every entry into generic deny: Gener_NeMoze "D" and every other flag "N".
    ''' </summary>
    Private Sub DefaultPrivilegii()
        If bSitePrivil Is Nothing Then Return
        Def_1_Privilegii(bSitePrivil(PrivOrgTipTipovi.OrgEd))
        Def_1_Privilegii(bSitePrivil(PrivOrgTipTipovi.TipDok))
        Def_1_Privilegii(bSitePrivil(PrivOrgTipTipovi.TipNal))
    End Sub

    Private Sub Def_1_Privilegii(ByVal acPriv() As PrivOrgTip)
        Dim I As Integer, II As Integer
        If acPriv Is Nothing Then Return
        For I = 0 To UBound(acPriv)
            II = I
            acPriv(II).Gener_Moze = "N"
            acPriv(II).Gener_NeMoze = "D"

            acPriv(II).Vnes = "N"
            acPriv(II).Izmena = "N"
            acPriv(II).Brisenje = "N"
            acPriv(II).Pregled = "N"
        Next

    End Sub


    Public Sub PolniPrivilegii()
        ' Discards any earlier arrays and leaves three empty slots for Iniciraj_Pole to fill. The
        ' order of the three calls matches the enum indexes.
        ReDim bSitePrivil(2)

        Iniciraj_Pole(bSitePrivil(0), "OrgEd", "Sifra_oe", "Imeorg")
        Iniciraj_Pole(bSitePrivil(1), "TipDok", "Sifra_dok", "Imedok")
        Iniciraj_Pole(bSitePrivil(2), "TipNal", "Sifra_nal", "Imenal")

        DefaultPrivilegii()

    End Sub

    ''' <summary>
    ''' ByRef is needed because ReDim Preserve replaces the array, and the new one must land back in
    ''' the bSitePrivil slot. Each row grows the array by one, so n rows give indexes 0 to n-1. With
    ''' no rows the slot stays Nothing and later loops skip it. Uses the inherited connection cn
    ''' rather than a passed one.
    ''' </summary>
    Private Sub Iniciraj_Pole(ByRef acPriv() As PrivOrgTip, _
                        ByVal wImeTabela As String, ByVal wPoleSifra As String, ByVal wPoleIme As String)

        Dim sqlRead As SqlDataReader
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim MojaSp As String

        MojaSp = "sp_Matic_Pregled"

        With MojCmd
            .Connection = cn
            .CommandTimeout = 60
            .CommandType = CommandType.StoredProcedure
            .CommandText = MojaSp

            ' The table name is sent as a fixed-length Char(10) parameter. The code and name
            ' columns read below differ per table.
            .Parameters.Add(New SqlParameter("@Tabela", SqlDbType.Char, 10)).Value = wImeTabela
            sqlRead = .ExecuteReader
        End With
        Dim Pozicija As Integer = -1
        Dim pIme As String
        Dim rSifra As String

        With sqlRead
            Do While .Read


                rSifra = ObjVoStr(sqlRead(wPoleSifra))
                pIme = ObjVoStr(sqlRead(wPoleIme))

                Pozicija = Pozicija + 1
                ReDim Preserve acPriv(Pozicija)
                acPriv(Pozicija).Sifra = rSifra
                acPriv(Pozicija).Opis = pIme

            Loop
            .Close()
        End With

    End Sub

    Private Sub Iniciraj_Dok(ByVal acPriv() As PrivOrgTip)

    End Sub

    ''' <summary>
    ''' Returns the live jagged array, not a copy, so edits made through it are what DodatnoNov
    ''' saves.
    ''' </summary>
    Public ReadOnly Property SitePrivil() As PrivOrgTip()()
        Get
            Return bSitePrivil
        End Get

    End Property

End Class
