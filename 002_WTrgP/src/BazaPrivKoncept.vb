' Saves and loads one privilege record per group code through stored procedures, and builds a
' per-user privilege array from a separate procedure. The base class runs the lifecycle. It calls
' the Param overrides to fill a SqlCommand for insert, update, delete or load, calls Smesti to
' copy a result row into the b-prefixed fields, and calls the reset overrides to clear the key and
' the data. A load either uses the object's own key, which the Sifra_GrKor setter starts, or a key
' passed to the public Podigni overload and held in pSifra_GrKor, which avoids the setter. The
' shared PrivKonceptZaKor needs no instance: it writes flags and raw codes into a caller's array
' indexed by Korisnik.PrivKoncept.
Option Strict Off
Option Explicit On
Public Class BazaPrivKoncept
    Inherits BazaOpstObj

#Region "Eksterni nastani (i delegati)"

    'Nastan koj go javuva fakt deka podatocite vo ovoj objekt ili primerok se dodeleni 
    'za nekoja nova sifra.
    Public Event DodeliOdObj()

#End Region

#Region "Članovi-privatni"

    Private bSifra_GrKor As String
    Private bNabavniCeni As String
    Private bKatCeniZal As String
    Private bFiltPatnik As String
    Private bIzborKonto As String
    Private bGrOrgIzv As String
    Private bGrOrgF12Art As String
    Private bDozvoliDokCenaIzlez As String
    Private bDozvoliOtvZatvRabN As String
    Private bZabraniPreglTekZal As String

    'Na sekoj primerok mu treba na objektot lokalna kopija za da nema nesakani promeni pri podignuvanje
    Private pSifra_GrKor As String

#End Region

#Region "Prebrojuvanje"

    Public Overrides Function InternoIme() As String
        Return "PrivKoncept"
    End Function
#End Region

#Region "Reset"
    ''' <summary>
    ''' Clears only the key; DrugoReset clears the data fields separately, so the base class can
    ''' reset the two apart.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_GrKor = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_GrKor = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bNabavniCeni = ""
        bKatCeniZal = ""
        bFiltPatnik = ""
        bIzborKonto = ""
        bGrOrgIzv = ""
        bGrOrgF12Art = ""
        bDozvoliDokCenaIzlez = ""
        bDozvoliOtvZatvRabN = ""
        bZabraniPreglTekZal = ""
    End Sub

    ''' <summary>
    ''' Lets the base class raise this class's own event, since a derived class's event can only be
    ''' raised from inside it.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region "Parametri"
    ''' <summary>
    ''' Insert and update share one parameter list and differ only in the procedure name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPrivKoncept"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPrivKoncept"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first keeps the command reusable, because parameters from an earlier call
            ' would otherwise pile up.
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@NabavniCeni", bNabavniCeni))
            .Parameters.Add(New SqlClient.SqlParameter("@KatCeniZal", bKatCeniZal))
            .Parameters.Add(New SqlClient.SqlParameter("@FiltPatnik", bFiltPatnik))
            .Parameters.Add(New SqlClient.SqlParameter("@IzborKonto", bIzborKonto))
            .Parameters.Add(New SqlClient.SqlParameter("@GrOrgIzv", bGrOrgIzv))
            ' GrOrgF12Art is the only field sent as NULL when empty; every other field goes as an
            ' empty string, so "" and "X" reach the procedure but "" for this field becomes NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@GrOrgF12Art", IIf(bGrOrgF12Art = "", DBNull.Value, bGrOrgF12Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvoliDokCenaIzlez", bDozvoliDokCenaIzlez))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvoliOtvZatvRabN", bDozvoliOtvZatvRabN))
            .Parameters.Add(New SqlClient.SqlParameter("@ZabraniPreglTekZal", bZabraniPreglTekZal))
        End With
    End Sub
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", bSifra_GrKor))
        End With
    End Sub
    ''' <summary>
    ''' Used for loads by a passed key, so the command is built from pSifra_GrKor and not from the
    ''' object's current key.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", pSifra_GrKor))
        End With
    End Sub
    ''' <summary>
    ''' Delete sends only the key and none of the data fields.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPrivKoncept"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub
#End Region

    ''' <summary>
    ''' DaliSifra chooses whether the row's key overwrites bSifra_GrKor; when it is False, the key
    ''' already held is kept.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSifra_GrKor = Konv.ObjVoStr(sqlRead.Item("Sifra_GrKor"))
            bNabavniCeni = Konv.ObjVoStr(sqlRead.Item("NabavniCeni"))
            bKatCeniZal = Konv.ObjVoStr(sqlRead.Item("KatCeniZal"))
            bFiltPatnik = Konv.ObjVoStr(sqlRead.Item("FiltPatnik"))
            bIzborKonto = Konv.ObjVoStr(sqlRead.Item("IzborKonto")).Trim 'dotrerani na 50 karakteri, se koristi Trim
            bGrOrgIzv = Konv.ObjVoStr(sqlRead.Item("GrOrgIzv")).Trim
            bGrOrgF12Art = Konv.ObjVoStr(sqlRead.Item("GrOrgF12Art")).Trim
            bDozvoliDokCenaIzlez = Konv.ObjVoStr(sqlRead.Item("DozvoliDokCenaIzlez")).Trim
            bDozvoliOtvZatvRabN = Konv.ObjVoStr(sqlRead.Item("DozvoliOtvZatvRabN")).Trim
            bZabraniPreglTekZal = Konv.ObjVoStr(sqlRead.Item("ZabraniPreglTekZal")).Trim
        Catch ex As Exception
            ' Any failure, such as a missing column, is shown and swallowed, so fields read before
            ' the failure hold new values and the rest keep old ones.
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' SebePodigni picks the key source: True uses bSifra_GrKor from the setter path, False uses
    ''' pSifra_GrKor from the Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPrivKoncept"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj does not affect the result; the key counts as complete exactly when the group
    ''' code is non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_GrKor = "" Then KompletenKluc = False : Exit Function
        KompletenKluc = True ' Samo primariot kluc 
    End Function

    Public Overloads Function Podigni(ByVal Sifra_GrKor As String, ByVal KolkuDaFatiMesto As String, _
        ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The key is stored here before the base load runs, because ParamPodigni reads it back
        ' through ParamKluc_OdParam.
        pSifra_GrKor = Sifra_GrKor
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        ' Raised after the load whatever its result, so listeners are told even when no record was
        ' found.
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Runs only from the Sifra_GrKor setter, with the PostoiNepostoi option and no error object.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
        RaiseEvent DodeliOdObj()
    End Function

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        'Mora ima reset poraka pred zapisuvanje
        Dim NevnDur As String = resTek.GetStrRob("nevneseno")
        Dim NeIspol As String = resTek.GetStrRob("pole")
        Dim ZaDa As String = ""

        ' An object in the Nedefiniran state is refused with that message; any other state passes.
        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
        If ZaDa <> "" Then NasaGreska.Poraka = NevnDur + NeIspol + ZaDa : Return False
        VoRed = True
    End Function

    'Svojstva 
    Public Property Sifra_GrKor() As String
        Get
            Return bSifra_GrKor
        End Get
        Set(ByVal Value As String)
            ' Trim is called on Value, so Value must not be Nothing; unlike the other setters,
            ' this one loads and does not call ObrabCepnat.
            bSifra_GrKor = Value.Trim
            ' Setting a non-empty code reloads every field from the database at once, so values
            ' set earlier on the object are replaced; an empty or blank code only clears the key.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property NabavniCeni() As String
        Get
            Return bNabavniCeni
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            ' ObrabCepnat(True) runs only on a real change after trimming: with "D" stored,
            ' assigning " D " changes nothing and makes no call.
            If Temp <> bNabavniCeni Then bNabavniCeni = Temp : ObrabCepnat(True)
        End Set
    End Property

    Public Property DozvoliDokCenaIzlez() As String
        Get
            Return bDozvoliDokCenaIzlez
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bDozvoliDokCenaIzlez Then bDozvoliDokCenaIzlez = Temp : ObrabCepnat(True)
        End Set
    End Property

    Public Property DozvoliOtvZatvRabN() As String
        Get
            Return bDozvoliOtvZatvRabN
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bDozvoliOtvZatvRabN Then bDozvoliOtvZatvRabN = Temp : ObrabCepnat(True)
        End Set
    End Property

    Public Property KatCeniZal() As String
        Get
            Return bKatCeniZal
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bKatCeniZal Then bKatCeniZal = Temp : ObrabCepnat(True)
        End Set
    End Property

    Public Property FiltPatnik() As String
        Get
            Return bFiltPatnik
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bFiltPatnik Then bFiltPatnik = Temp : ObrabCepnat(True)
        End Set
    End Property
    Public Property IzborKonto() As String
        Get
            Return bIzborKonto
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bIzborKonto Then bIzborKonto = Temp : ObrabCepnat(True)
        End Set
    End Property

    Public Property GrOrgIzv() As String
        Get
            Return bGrOrgIzv
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bGrOrgIzv Then bGrOrgIzv = Temp : ObrabCepnat(True)
        End Set
    End Property
    Public Property GrOrgF12Art() As String
        Get
            Return bGrOrgF12Art
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bGrOrgF12Art Then bGrOrgF12Art = Temp : ObrabCepnat(True)
        End Set
    End Property
    Public Property ZabraniPreglTekZal() As String
        Get
            Return bZabraniPreglTekZal
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Value.Trim
            If Temp <> bZabraniPreglTekZal Then bZabraniPreglTekZal = Temp : ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' The array must reach every Korisnik.PrivKoncept index used below, since each is written by
    ''' index; it is filled in place and nothing is returned.
    ''' </summary>
    Public Shared Sub PrivKonceptZaKor(ByVal wSifraKor As Integer, ByVal acPrivKoncept() As String)
        'Entity-and-controll
        'Napolni ja privilegiskata koncepcija za korisnikot so wSifraKor kako niza od String
        'Pr. acPrivKoncept("Promet") = D (Defaultno)
        'Pr. acPrivKoncept("Zaliha") = N (Ne)
        'Pr. acPrivKoncept("GrOrgIzv") = 0 (Komercijalno)
        Dim wCmd As New SqlClient.SqlCommand
        ' Also used as the array index, so the loop walks enum positions 0 through the array's
        ' upper bound.
        Dim wCnt As Integer

        ' Defaults come first. Every entry gets "D" except IzborKonto, GrOrgIzv and GrOrgF12Art,
        ' which get "", and DozvoliDokCenaIzlez and DozvoliOtvZatvRabN, which get "N". If the
        ' procedure returns no row, these defaults are the result.
        For wCnt = 0 To UBound(acPrivKoncept)
            'Prvo procitaj i stavi gi vrednostite na Defaultno ili Ne
            If wCnt <> Korisnik.PrivKoncept.IzborKonto AndAlso _
                wCnt <> Korisnik.PrivKoncept.GrOrgIzv AndAlso wCnt <> Korisnik.PrivKoncept.GrOrgF12Art Then
                acPrivKoncept(wCnt) = "D"
            Else
                acPrivKoncept(wCnt) = ""
            End If
        Next
        ' These two start at "N" and are read with SrediKonceptDefNe, so they stay denied unless
        ' the row holds exactly "D".
        acPrivKoncept(CInt(Korisnik.PrivKoncept.DozvoliDokCenaIzlez)) = "N"
        acPrivKoncept(CInt(Korisnik.PrivKoncept.DozvoliOtvZatvRabN)) = "N"

        With wCmd
            ' Uses the shared connection cn, which must already be open for ExecuteReader to
            ' succeed.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_KorPrivKoncept"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", wSifraKor))
        End With
        Dim Vr As SqlClient.SqlDataReader = wCmd.ExecuteReader
        With Vr
            ' Only the first row is read; with no row every default stays in place.
            If .Read Then
                SrediKoncept(Konv.ObjVoStr(.Item("NabavniCeni")), Korisnik.PrivKoncept.NabavniCeni, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("PromCena")), Korisnik.PrivKoncept.PromCena, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("Promet")), Korisnik.PrivKoncept.Promet, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("Maticni")), Korisnik.PrivKoncept.Maticni, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("GlkVnes")), Korisnik.PrivKoncept.GlkVnes, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("GlkPrg")), Korisnik.PrivKoncept.GlkPrg, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("KupDobVnes")), Korisnik.PrivKoncept.KupDobVnes, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("KupDobPrg")), Korisnik.PrivKoncept.KupDobPrg, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("Zaliha")), Korisnik.PrivKoncept.Zaliha, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("Komerc")), Korisnik.PrivKoncept.Komerc, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("FiltPatnik")), Korisnik.PrivKoncept.FiltPatnik, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("IzborKonto")), Korisnik.PrivKoncept.IzborKonto, acPrivKoncept)
                SrediKoncept(Konv.ObjVoStr(.Item("KatCeniZal")), Korisnik.PrivKoncept.KatCeniZal, acPrivKoncept)
                ' GrOrgIzv is copied unchanged, not reduced to D/N, so it can carry a code such as
                ' "0"; GrOrgF12Art is never read here and keeps its "" default.
                SrediKonceptTuga(Konv.ObjVoStr(.Item("GrOrgIzv")), Korisnik.PrivKoncept.GrOrgIzv, acPrivKoncept)
                SrediKonceptDefNe(Konv.ObjVoStr(.Item("DozvoliDokCenaIzlez")), Korisnik.PrivKoncept.DozvoliDokCenaIzlez, acPrivKoncept)
                SrediKonceptDefNe(Konv.ObjVoStr(.Item("DozvoliOtvZatvRabN")), Korisnik.PrivKoncept.DozvoliOtvZatvRabN, acPrivKoncept)
                ' ZabraniPreglTekZal starts at "D" from the loop, but once a row exists anything
                ' other than "D", including "", turns it into "N".
                SrediKonceptDefNe(Konv.ObjVoStr(.Item("ZabraniPreglTekZal")), Korisnik.PrivKoncept.ZabraniPreglTekZal, acPrivKoncept)
            End If
            ' Closing the reader frees the shared connection for its next command.
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Defaults to allow: only an exact "N" denies, so "", "n" or "X" all become "D".
    ''' </summary>
    Private Shared Sub SrediKoncept(ByVal wPriv As String, ByVal wPrivKoncept As Korisnik.PrivKoncept, ByVal acPrivKoncept() As String)
        acPrivKoncept(CInt(wPrivKoncept)) = Convert.ToString(IIf(wPriv = "N", "N", "D"))
    End Sub
    ''' <summary>
    ''' Defaults to deny: only an exact "D" allows, so "", "d" or "X" all become "N".
    ''' </summary>
    Private Shared Sub SrediKonceptDefNe(ByVal wPriv As String, ByVal wPrivKoncept As Korisnik.PrivKoncept, ByVal acPrivKoncept() As String)
        acPrivKoncept(CInt(wPrivKoncept)) = Convert.ToString(IIf(wPriv = "D", "D", "N"))
    End Sub
    ''' <summary>
    ''' Copies the column text as is, for entries that hold a code and not a flag.
    ''' </summary>
    Private Shared Sub SrediKonceptTuga(ByVal wPriv As String, ByVal wPrivKoncept As Korisnik.PrivKoncept, ByVal acPrivKoncept() As String)
        acPrivKoncept(CInt(wPrivKoncept)) = Convert.ToString(wPriv)
    End Sub

End Class
