''' <summary>
''' Holds the current user's identity and answers permission questions for that user. The Windows
''' account name is read through the Win32 API, and NajdiUID turns that name into the numeric code
''' bKorSifra with a stored procedure; the database lookups below pass that code. Three kinds of
''' permission are cached lazily per instance. Per-operation flags are added to acDozvoli one
''' operation at a time. Lists per organizational unit, document type and order are filled in one
''' reader pass. An 18-slot concept array is filled once. NajdiUID should run first, because until
''' then bKorSifra is 0 and that zero is what the lookups send.
''' </summary>
Public Class Korisnik

    ''' <summary>
    ''' ANSI variant of the Win32 call: nSize goes in as the buffer capacity and comes back as the
    ''' count of characters written, including the terminating null.
    ''' </summary>
    Private Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

    Public Shared Sub SetirajImeIntegriranKorisnik()
        Dim MachineName, UsrName, Passwd As String
        Dim UsrNameLeng, Rezultat As Integer

        ' The buffer is pre-filled to 25 characters so the API has room to write into it, and the
        ' size passed matches that length.
        MachineName = Space(25)
        UsrNameLeng = 25
        Rezultat = GetUserName(MachineName, UsrNameLeng)
        ' The API writes the name plus a null and leaves the rest of the padding in place. A name
        ' of "abc" yields "abc", then Chr(0), then 21 spaces, and ClipNull keeps only "abc".
        UsrName = ClipNull(MachineName)
        ' ImeNaUserot is the shared name that NajdiUID and SpecGlavenUser read later.
        ImeNaUserot = UsrName

        Passwd = ""
        ' Integrated login carries no password of its own, so Passwordot is reset here.
        Passwordot = Passwd

    End Sub

    ''' <summary>
    ''' InStr is 1-based, so a null found at position p keeps the p-1 characters before it. For "ab"
    ''' &amp; Chr(0) &amp; "  ", InStr gives 3 and Left keeps "ab". Without a null the input is
    ''' returned unchanged. For a zero-length input no branch assigns the result, so the function
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function ClipNull(ByVal InString As String) As String
        If InString.Length > 0 Then
            Dim tempStr As Integer = InStr(InString, Chr(0))  '-- if byte 0 exists
            If tempStr > 0 Then
                ClipNull = Left(InString, tempStr - 1)   '-- chop it off
            Else
                ClipNull = InString
            End If
        End If
    End Function

    '----------------------------------------------------------------------------------------
    '-------------------------- Metodi za privilegii od korisnici ---------------------------
    '----------------------------------------------------------------------------------------
#Region "Privilegii"
    ''' <summary>
    ''' Shows the login form modally. The external-connection flag is copied out before Using
    ''' disposes the form, and the form's validation result becomes the return value.
    ''' </summary>
    Public Function PrijaviSe() As Boolean
        Using Naj As KorNajavi = New KorNajavi
            Naj.ShowDialog()
            bImaEksternaKonekcija = Naj.EksternaKonekcija
            Return Naj.KorValidiran
        End Using
    End Function

    Public Sub NajdiUID()
        '*****ovoj del go dodadov 26/8/2010
        Call ZemiPrivKorSql()
        ' In mode "A" the user must pass the group lookup and Moze_Najava must be True. Because of
        ' OrElse, Moze_Najava is not consulted once the name check fails, and the exception stops
        ' the method before bKorSifra is set.
        If Fors_Meni = "A" Then
            If Not NajdiGrupaKorOdNasiTabeli(ImeNaUserot) OrElse Moze_Najava = False Then
                MsgBox("Uknown user")
                Throw New System.Exception("Unknown user")
            End If
        End If
        '*****

        Dim sp As New SqlClient.SqlCommand
        ' The user name goes in and @IDKorisnik comes back as an output parameter, which holds its
        ' value only after ExecuteNonQuery has returned.
        With sp
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NajdiKorisnikID"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@ImeNaKorisnik", ImeNaUserot))
            .Parameters.Add(New SqlClient.SqlParameter("@IDKorisnik", SqlDbType.Int))
            .Parameters("@IDKorisnik").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            bKorSifra = ObjVoInt(.Parameters("@IDKorisnik").Value)
        End With

    End Sub

    ''' <summary>
    ''' Overall verdict for one operation: Dozvoleno grants every sub-operation, Nedozvoleno denies
    ''' every one, and PoDetali defers to the individual flags in Operacija.
    ''' </summary>
    Private Enum GeneralnoDozvoli
        Dozvoleno
        Nedozvoleno
        PoDetali
    End Enum

    ''' <summary>
    ''' Under a PoDetali verdict, Vleguvanje is granted without checking any flag, while each other
    ''' member maps to one Boolean in Operacija.
    ''' </summary>
    Public Enum TipOperacija
        Vleguvanje
        Vnes
        Izmena
        Brisenje
        Pregled
    End Enum

    ''' <summary>
    ''' One cached row per operation code, built from the stored procedure's single-character
    ''' outputs.
    ''' </summary>
    Private Structure Operacija
        Public KodOper As String
        Public GenerDozv As GeneralnoDozvoli
        Public Vnes As Boolean
        Public Izmena As Boolean
        Public Brisenje As Boolean
        Public Pregled As Boolean
    End Structure

    ''' <summary>
    ''' Permission flags for one code (Sifra) in the organizational-unit, document-type or order
    ''' lists.
    ''' </summary>
    Private Structure DozvOrgTip
        Public Sifra As Integer
        Public Vnes As Boolean
        Public Izmena As Boolean
        Public Brisenje As Boolean
        Public Pregled As Boolean
    End Structure

    ''' <summary>
    ''' Starts with zero elements (UBound -1), so the first ImaDozvola search runs no iterations.
    ''' VidiDozvOdBaza grows it by one per new operation code.
    ''' </summary>
    Private acDozvoli() As Operacija = New Operacija() {}
    ''' <summary>
    ''' Stays 0 until NajdiUID stores the code returned by the database.
    ''' </summary>
    Private bKorSifra As Int32 = 0
    Private bImaEksternaKonekcija As Boolean = False

    ReadOnly Property SifraKorisnik() As Integer
        Get
            Return bKorSifra
        End Get
    End Property

    ReadOnly Property ImaEksternaKonekcija() As Boolean
        Get
            Return bImaEksternaKonekcija
        End Get
    End Property

    ''' <summary>
    ''' Searches the cache linearly and decides with the first matching entry. On a miss,
    ''' VidiDozvOdBaza queries the database and also appends the result, so each operation code
    ''' reaches the database once per instance.
    ''' </summary>
    Public Function ImaDozvola(ByVal KodOperacija As [String], ByVal PodOperacija As TipOperacija) As Boolean
        Dim i As Int32, DozvZaOvaaOperacija As Operacija

        For i = 0 To UBound(acDozvoli, 1)
            If acDozvoli(i).KodOper = KodOperacija Then
                DozvZaOvaaOperacija = acDozvoli(i)
                Return OdluciDozvola(DozvZaOvaaOperacija, PodOperacija)
            End If
        Next

        DozvZaOvaaOperacija = VidiDozvOdBaza(KodOperacija)

        Return OdluciDozvola(DozvZaOvaaOperacija, PodOperacija)
    End Function

    ''' <summary>
    ''' Beeps and shows the message stored under the key "nedov-ovlast"; the body is identical to
    ''' NemaPriv.
    ''' </summary>
    Public Shared Sub JaviNeMoze()
        Beep()
        Msg.Kazi("nedov-ovlast")
    End Sub

    ''' <summary>
    ''' Registers an operation with its description and default permission. The method returns True
    ''' whenever ExecuteNonQuery does not throw, and any exception propagates to the caller.
    ''' </summary>
    Public Function ZacuvajOperacija(ByVal KodOperacija As String, ByVal OpisOperacija As String, ByVal DozvDefault As String) As Boolean
        Dim SpKom As New SqlClient.SqlCommand, StrSpName As String
        StrSpName = "SP_KOR_NAJAVA"
        With SpKom
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@operacija", KodOperacija))
            .Parameters.Add(New SqlClient.SqlParameter("@opis", OpisOperacija))
            .Parameters.Add(New SqlClient.SqlParameter("@dozv_def", DozvDefault))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' The order of checks matters: the general verdict is tested first, so sub-flags count only
    ''' under PoDetali. Example: with PoDetali, Vnes True and Izmena False, an Izmena request
    ''' matches no branch and ends at False.
    ''' </summary>
    Private Function OdluciDozvola(ByVal DozvZaOvaaOperacija As Operacija, ByVal PodOperacija As TipOperacija) As Boolean
        If DozvZaOvaaOperacija.GenerDozv = GeneralnoDozvoli.Dozvoleno Then
            Return True
        End If

        If DozvZaOvaaOperacija.GenerDozv = GeneralnoDozvoli.Nedozvoleno Then
            Return False
        End If

        If PodOperacija = TipOperacija.Vleguvanje Then
            Return True
        End If

        If PodOperacija = TipOperacija.Vnes Then
            If DozvZaOvaaOperacija.Vnes = True Then
                Return True
            End If
        End If
        If PodOperacija = TipOperacija.Izmena Then
            If DozvZaOvaaOperacija.Izmena = True Then
                Return True
            End If
        End If
        If PodOperacija = TipOperacija.Brisenje Then
            If DozvZaOvaaOperacija.Brisenje = True Then
                Return True
            End If
        End If
        If PodOperacija = TipOperacija.Pregled Then
            If DozvZaOvaaOperacija.Pregled = True Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fetches the five single-character verdicts for this user and operation, converts them into
    ''' an Operacija, and appends it to the acDozvoli cache before returning it.
    ''' </summary>
    Private Function VidiDozvOdBaza(ByVal KodOperacija As String) As Operacija

        Dim Ova_Operacija As Operacija
        Dim wBrisenje, wGenerDozv As [String], wIzmena As [String], wVnes As [String], wPregled As [String]

        Dim sp As New SqlClient.SqlCommand, StrSpName As String
        StrSpName = "SP_KOR_OPERACIJA"
        With sp
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_kor", bKorSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@operacija", KodOperacija))

            .Parameters.Add(New SqlClient.SqlParameter("@gener_moze", SqlDbType.Char, 1))
            .Parameters("@gener_moze").Direction = ParameterDirection.Output
            .Parameters("@gener_moze").Value = ""

            .Parameters.Add(New SqlClient.SqlParameter("@vnes", SqlDbType.Char, 1))
            .Parameters("@vnes").Direction = ParameterDirection.Output
            .Parameters("@vnes").Value = ""

            .Parameters.Add(New SqlClient.SqlParameter("@izmena", SqlDbType.Char, 1))
            .Parameters("@izmena").Direction = ParameterDirection.Output
            .Parameters("@izmena").Value = ""

            .Parameters.Add(New SqlClient.SqlParameter("@brisenje", SqlDbType.Char, 1))
            .Parameters("@brisenje").Direction = ParameterDirection.Output
            .Parameters("@brisenje").Value = ""

            .Parameters.Add(New SqlClient.SqlParameter("@pregled", SqlDbType.Char, 1))
            .Parameters("@pregled").Direction = ParameterDirection.Output
            .Parameters("@pregled").Value = ""

            .ExecuteNonQuery()

            Ova_Operacija.KodOper = KodOperacija
            Ova_Operacija.GenerDozv = GeneralnoDozvoli.Nedozvoleno
            ' A DBNull output is treated as "N", so a missing row denies rather than falling into
            ' PoDetali.
            If .Parameters("@gener_moze").Value Is DBNull.Value Then
                wGenerDozv = "N"
            Else
                wGenerDozv = Convert.ToString(sp.Parameters("@gener_moze").Value)
            End If
            If .Parameters("@vnes").Value Is DBNull.Value Then
                wVnes = "N"
            Else
                wVnes = Convert.ToString(sp.Parameters("@vnes").Value)
            End If

            If .Parameters("@izmena").Value Is DBNull.Value Then
                wIzmena = "N"
            Else
                wIzmena = Convert.ToString(sp.Parameters("@izmena").Value)
            End If

            If .Parameters("@brisenje").Value Is DBNull.Value Then
                wBrisenje = "N"
            Else
                wBrisenje = Convert.ToString(sp.Parameters("@brisenje").Value)
            End If

            If .Parameters("@pregled").Value Is DBNull.Value Then
                wPregled = "N"
            Else
                wPregled = Convert.ToString(sp.Parameters("@pregled").Value)
            End If

            ' Only "D" and "N" are fixed verdicts, and any other character selects PoDetali.
            ' Example: "X" gives PoDetali, while DBNull gives "N" and therefore Nedozvoleno.
            If wGenerDozv = "D" Then
                Ova_Operacija.GenerDozv = GeneralnoDozvoli.Dozvoleno
            ElseIf wGenerDozv = "N" Then
                Ova_Operacija.GenerDozv = GeneralnoDozvoli.Nedozvoleno
            Else
                Ova_Operacija.GenerDozv = GeneralnoDozvoli.PoDetali
            End If

            ' For the sub-flags only "D" counts as true, and every other value, including DBNull
            ' converted to "N", is false.
            If wVnes = "D" Then
                Ova_Operacija.Vnes = True
            Else
                Ova_Operacija.Vnes = False
            End If

            If wIzmena = "D" Then
                Ova_Operacija.Izmena = True
            Else
                Ova_Operacija.Izmena = False
            End If

            If wBrisenje = "D" Then
                Ova_Operacija.Brisenje = True
            Else
                Ova_Operacija.Brisenje = False
            End If

            If wPregled = "D" Then
                Ova_Operacija.Pregled = True
            Else
                Ova_Operacija.Pregled = False
            End If

        End With

        ' ReDim Preserve copies the array to add one slot at the end, where the new entry is
        ' stored.
        ReDim Preserve acDozvoli(UBound(acDozvoli, 1) + 1)
        acDozvoli(UBound(acDozvoli, 1)) = Ova_Operacija

        Return Ova_Operacija
    End Function

    Public Shared Sub NemaPriv()
        Beep()
        Msg.Kazi("nedov-ovlast")
    End Sub

#End Region
    '----------------------------------------------------------------------------------------
    '-------------------------- Metodi za privilegii Orgi, tipovi, nalozi -------------------
    '----------------------------------------------------------------------------------------
#Region "Privilegii od Org, tip, nalog"

    ''' <summary>
    ''' These stay Nothing until loaded. Prov_1_PrivOrgTip treats Nothing or an empty list as "no
    ''' restriction" for that dimension.
    ''' </summary>
    Private acDozvOrg(), acDozvTip(), acDozvNal() As DozvOrgTip
    Private acDozvOrgPregl() As DozvOrgTip
    Private bProvereniDozvOrgTip As Boolean = False
    ''' <summary>
    ''' Set to True when any loaded row denies viewing for an organizational unit.
    ''' </summary>
    Private bImaOgrZaPregled As Boolean = False

    ''' <summary>
    ''' Checks each supplied code against its list and returns False at the first list that refuses.
    ''' Codes that TxtVoInt does not turn into a value above zero are skipped. wPrima is checked
    ''' against the same organizational-unit list as wSifoe. Example: wSifoe "12" with wSifDok "0"
    ''' checks only the org list.
    ''' </summary>
    Public Function ProvDozvOrgTip(ByVal wSifoe As String, ByVal wSifDok As String, ByVal wPrima As String, ByVal wSostObj As SostDataObj, ByVal wDaliBrisi As Boolean, ByVal wSifNal As String) As Boolean

        ' Loads the four lists on demand; the shared loader writes into these fields through its
        ' ByRef parameters.
        If bProvereniDozvOrgTip = False Then ZemiDozvOrgTipOdBaza(acDozvOrg, acDozvTip, bKorSifra, acDozvNal, bImaOgrZaPregled, acDozvOrgPregl)

        Dim wIntSifOe As Integer = TxtVoInt(wSifoe)
        Dim wIntSifDok As Integer = TxtVoInt(wSifDok)
        Dim wIntSifPrim As Integer = TxtVoInt(wPrima)
        Dim wIntSifNal As Integer = TxtVoInt(wSifNal)

        If wIntSifOe > 0 Then
            If Not Prov_1_PrivOrgTip(acDozvOrg, wIntSifOe, wSostObj, wDaliBrisi) Then Return False
        End If

        If wIntSifDok > 0 Then
            If Not Prov_1_PrivOrgTip(acDozvTip, wIntSifDok, wSostObj, wDaliBrisi) Then Return False
        End If

        If wIntSifPrim > 0 Then
            If Not Prov_1_PrivOrgTip(acDozvOrg, wIntSifPrim, wSostObj, wDaliBrisi) Then Return False
        End If

        If wIntSifNal > 0 Then
            If Not Prov_1_PrivOrgTip(acDozvNal, wIntSifNal, wSostObj, wDaliBrisi) Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' A non-empty list whose codes do not include wSifra refuses outright. When the code is found,
    ''' a new object needs Vnes, a delete needs Brisenje, and an object loaded from the database
    ''' needs Izmena. Example: Sifra 5 with Vnes True and Izmena False, checked as DefiniranOdBaza
    ''' without deletion, returns False.
    ''' </summary>
    Private Function Prov_1_PrivOrgTip(ByVal acDozv() As DozvOrgTip, ByVal wSifra As Integer, ByVal wSostObj As SostDataObj, ByVal wDaliBrisi As Boolean) As Boolean
        If acDozv Is Nothing Then Return True
        Dim iKoe As Integer = -1
        Dim i, iMaxDozv As Integer

        iMaxDozv = UBound(acDozv)
        If iMaxDozv < 0 Then Return True

        For i = 0 To iMaxDozv
            If acDozv(i).Sifra = wSifra Then
                iKoe = i
                Exit For
            End If
        Next

        If iKoe < 0 Then Return False

        i = iKoe

        If wSostObj = SostDataObj.DefiniranNov AndAlso acDozv(i).Vnes = True AndAlso wDaliBrisi = False Then
            Return True
        End If
        If wDaliBrisi = True AndAlso acDozv(i).Brisenje = True Then
            Return True
        End If
        If wSostObj = SostDataObj.DefiniranOdBaza AndAlso acDozv(i).Izmena = True AndAlso wDaliBrisi = False Then
            Return True
        End If
        ' Nedefiniran is allowed even when wDaliBrisi is True and Brisenje is False, because this
        ' test comes after the delete check.
        If wSostObj = SostDataObj.Nedefiniran Then
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Shared, so it reads no instance state; all results go back through the ByRef arrays and
    ''' flag.
    ''' </summary>
    Private Shared Sub ZemiDozvOrgTipOdBaza(ByRef acOrg() As DozvOrgTip, ByRef acTip() As DozvOrgTip, ByVal wSifraKor As Integer, ByRef acNal() As DozvOrgTip, ByRef bImaOgrZaPregled As Boolean, ByRef acOrgPregl() As DozvOrgTip)

        Dim sp As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim wGenerMoze, wVnes, wIzmena, wBrisenje, wPregled As String
        Dim wSifNal, wSifDok, wSifPrim, wSifOE As Integer

        ' ReDim to -1 leaves empty arrays with UBound -1, which the append helpers rely on and
        ' which makes a reload replace the earlier data.
        ReDim acOrg(-1) : ReDim acTip(-1) : ReDim acNal(-1) : ReDim acOrgPregl(-1)

        With sp
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_KorOrgTip"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", wSifraKor))
        End With
        dr = sp.ExecuteReader

        While dr.Read
            wSifOE = ObjVoInt(dr("Sifra_Oe"))
            wSifDok = ObjVoInt(dr("Sifra_Dok"))
            wSifPrim = ObjVoInt(dr("Sifra_prim"))
            wSifNal = ObjVoInt(dr("Sifra_Nal"))
            wGenerMoze = ObjVoStr(dr("Gener_Moze"))
            wVnes = ObjVoStr(dr("vnes"))
            wIzmena = ObjVoStr(dr("izmena"))
            wBrisenje = ObjVoStr(dr("brisenje"))
            wPregled = ObjVoStr(dr("pregled"))
            ' A general "D" overrides the row's individual flags and grants all four.
            If wGenerMoze = "D" Then
                wVnes = "D" : wIzmena = "D" : wBrisenje = "D" : wPregled = "D"
            End If
            ' A row enters a list only when exactly one of the OE, document or order codes is
            ' positive and Sifra_prim is 0. Example: OE 3 together with document 7 fills no list.
            If wSifOE > 0 AndAlso wSifDok = 0 AndAlso wSifPrim = 0 AndAlso wSifNal = 0 Then
                'zemi OE
                Call DodajPrivOrgTip(acOrg, wSifOE, wVnes, wIzmena, wBrisenje, wPregled)
            ElseIf wSifOE = 0 AndAlso wSifDok > 0 AndAlso wSifPrim = 0 AndAlso wSifNal = 0 Then
                'zemi DOK 
                Call DodajPrivOrgTip(acTip, wSifDok, wVnes, wIzmena, wBrisenje, wPregled)
            ElseIf wSifOE = 0 AndAlso wSifDok = 0 AndAlso wSifPrim = 0 AndAlso wSifNal > 0 Then
                'zemi NAL
                Call DodajPrivOrgTip(acNal, wSifNal, wVnes, wIzmena, wBrisenje, wPregled)
            End If

            ' This test is independent of the classification above: any row with viewing set to
            ' "N" and a positive OE code restricts viewing for that unit. A general "D" has
            ' already turned viewing into "D", so such rows never restrict.
            If wPregled = "N" AndAlso wSifOE > 0 Then
                'zemi ograni~uvanje za pregled po OE
                bImaOgrZaPregled = True
                DodajPrivOrgTipPregl(acOrgPregl, wSifOE)
            End If
        End While

        ' Closing the reader is needed before the connection can run another command.
        dr.Close() : dr = Nothing

    End Sub

    ''' <summary>
    ''' Appends one entry. Vnes, Izmena and Brisenje are true only for "D", but Pregled is true
    ''' unless the value is exactly "N", so a blank value still allows viewing.
    ''' </summary>
    Private Shared Sub DodajPrivOrgTip(ByRef acPole() As DozvOrgTip, ByVal Sifra As Integer, ByVal wVnes As String, ByVal wIzmena As String, ByVal wBrisenje As String, ByVal wPregled As String)
        Dim i As Integer = UBound(acPole) + 1
        ReDim Preserve acPole(i)
        With acPole(i)
            .Sifra = Sifra
            .Vnes = IIf(wVnes = "D", True, False)
            .Izmena = IIf(wIzmena = "D", True, False)
            .Brisenje = IIf(wBrisenje = "D", True, False)
            .Pregled = IIf(wPregled = "N", False, True)
        End With
    End Sub

    ''' <summary>
    ''' Sets only Sifra and Pregled; Vnes, Izmena and Brisenje keep their default False.
    ''' </summary>
    Private Shared Sub DodajPrivOrgTipPregl(ByRef acPole() As DozvOrgTip, ByVal Sifra As Integer)
        Dim i As Integer = UBound(acPole) + 1
        ReDim Preserve acPole(i)
        With acPole(i)
            .Sifra = Sifra
            .Pregled = False
        End With
    End Sub

#End Region
    '----------------------------------------------------------------------------------------
    '-------------------------- Metodi za privilegii od prv. koncept ------------------------
    '----------------------------------------------------------------------------------------

#Region "Privilegii od prv. koncept"

    ''' <summary>
    ''' Upper bound 17 gives 18 slots, one for each PrivKoncept value from 0 to 17, filled in place
    ''' by BazaPrivKoncept.PrivKonceptZaKor.
    ''' </summary>
    Private acPrivKoncept(17) As String
    Private bProvereniPrivKoncept As Boolean = False

    Public Enum PrivKoncept

        NabavniCeni = 0
        PromCena = 1
        Promet = 2
        Maticni = 3
        GlkVnes = 4
        GlkPrg = 5
        KupDobVnes = 6
        KupDobPrg = 7
        Zaliha = 8
        Komerc = 9
        FiltPatnik = 10
        IzborKonto = 11
        KatCeniZal = 12
        GrOrgIzv = 13
        DozvoliDokCenaIzlez = 14
        DozvoliOtvZatvRabN = 15
        ZabraniPreglTekZal = 16
        GrOrgF12Art = 17

    End Enum

    ''' <summary>
    ''' Loads the concept array once per instance and returns the slot for the requested concept. If
    ''' reading the slot throws, "D" is returned. A slot that was never filled comes back as
    ''' Nothing, not as the fallback.
    ''' </summary>
    Public Function ProvPrivKoncept(ByVal KojKoncept As PrivKoncept) As String

        If bProvereniPrivKoncept = False Then
            Call BazaPrivKoncept.PrivKonceptZaKor(bKorSifra, acPrivKoncept)
            bProvereniPrivKoncept = True
        End If
        Try
            Return acPrivKoncept(KojKoncept)
        Catch
        End Try
        Return "D"
    End Function
    ''' <summary>
    ''' Same lookup as ProvPrivKoncept, but the fallback after a failed read is "N".
    ''' </summary>
    Public Function ProvPrivKonceptDefNe(ByVal KojKoncept As PrivKoncept) As String

        If bProvereniPrivKoncept = False Then
            Call BazaPrivKoncept.PrivKonceptZaKor(bKorSifra, acPrivKoncept)
            bProvereniPrivKoncept = True
        End If
        Try
            Return acPrivKoncept(KojKoncept)
        Catch
        End Try
        Return "N"
    End Function
    ''' <summary>
    ''' Same lookup again, with a zero-length string as the fallback.
    ''' </summary>
    Public Function ProvPrivKonceptTuga(ByVal KojKoncept As PrivKoncept) As String

        If bProvereniPrivKoncept = False Then
            Call BazaPrivKoncept.PrivKonceptZaKor(bKorSifra, acPrivKoncept)
            bProvereniPrivKoncept = True
        End If
        Try
            Return acPrivKoncept(KojKoncept)
        Catch
        End Try
        Return ""
    End Function

#End Region
    '----------------------------------------------------------------------------------------
    '-------------------------- Ovde zemame grupa ot koja user-ot e clen --------------------
    '----------------------------------------------------------------------------------------
    Public Shared Function OdrGrupaKorisnici() As String
        ' Reads the current user's groups through the code held by modPrv.TekKorisnik and keeps
        ' the first name that is neither db_owner nor public. If every row is one of those two,
        ' the last one read remains. Any exception is shown in a message box, and the value
        ' reached so far is returned.
        Dim sp As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader

        OdrGrupaKorisnici = ""

        Try
            With sp
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Kor_Grupa"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", modPrv.TekKorisnik.SifraKorisnik))
                dr = .ExecuteReader
            End With

            With dr
                While .Read
                    OdrGrupaKorisnici = .Item("Name").ToString.Trim
                    If OdrGrupaKorisnici <> "db_owner" AndAlso OdrGrupaKorisnici <> "public" Then
                        Exit While
                    End If
                End While
                .Close()
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------
    '-------------------------- Metodi za privilegii od org, tip tabeli  --------------------
    '----------------------------------------------------------------------------------------
#Region "Privilegii od org, tip tabeli"

    ''' <summary>
    ''' Returns False only when wSifOE names a unit on the viewing-restriction list, and unlike
    ''' ProvDozvOrgTip it marks the lists as loaded. The match is textual after trimming, so " 7 "
    ''' matches code 7 but "07" does not.
    ''' </summary>
    Public Function ProvDozvOrgTipPregl(ByVal wSifOE As String) As Boolean

        If bProvereniDozvOrgTip = False Then
            Call ZemiDozvOrgTipOdBaza(acDozvOrg, acDozvTip, bKorSifra, acDozvNal, bImaOgrZaPregled, acDozvOrgPregl)
            bProvereniDozvOrgTip = True
        End If

        If acDozvOrgPregl Is Nothing Then Return True
        Dim iKoe As Integer = -1
        Dim i, iMaxDozv As Integer

        iMaxDozv = UBound(acDozvOrgPregl)
        If iMaxDozv < 0 Then Return True

        For i = 0 To iMaxDozv
            If acDozvOrgPregl(i).Sifra.ToString = wSifOE.Trim Then Return False
        Next

        Return True

    End Function
    Public ReadOnly Property ProvereniDozvOrgTip() As Boolean
        Get
            Return bProvereniDozvOrgTip
        End Get
    End Property
    Public ReadOnly Property ImaOgrZaPregled() As Boolean
        Get
            Return bImaOgrZaPregled
        End Get
    End Property

    ''' <summary>
    ''' Forces a reread; since the loader resets the arrays first, the new data replaces the old.
    ''' </summary>
    Public Sub ProcitajDozvoli()
        ZemiDozvOrgTipOdBaza(acDozvOrg, acDozvTip, bKorSifra, acDozvNal, bImaOgrZaPregled, acDozvOrgPregl)
        bProvereniDozvOrgTip = True
    End Sub

    Public Shared Function MozeNajavaMetodIntegriran() As Boolean
        ' Reads the parameter value, trims it, and compares it with "D".
        If TekParam.ZemiStr("NajavaMetodIntegriran").Trim = "D" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Only forwards the call to a shared routine of another class and has no logic of its own.
    ''' </summary>
    Private Sub ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran_Kor()
        Galsavia.ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran_Galsavia()
    End Sub

    ''' <summary>
    ''' Returns True only when TekParam.ItiDali is "D" and the stored user name, lowercased and
    ''' trimmed, equals the fixed name below. Because of ToLower, "  SPECADMIN " also matches.
    ''' </summary>
    Public Shared Function SpecGlavenUser() As Boolean
        Dim wIme As String = ImeNaUserot.ToLower.Trim

        If TekParam.ItiDali = "D" Then
            If wIme = "specadmin" Then Return True
        End If

        Return False
    End Function


#End Region

End Class
