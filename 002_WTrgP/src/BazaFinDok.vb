' Holds one record of the ANFINDOK stored procedures, keyed by bSifOE, bSifDok and bBrDok, and
' overrides the BazaOpstObj hooks that build its load, insert, update and delete commands. Setting
' Sifra_OE, Sifra_Dok or Broj_dok clears or reloads the record, and Sifra_Dok first runs
' ProveriTipDok and VidiNalog, which fill the bTD* settings and order data that the Iznos setters,
' VoRed and the matching code rely on. Open items for the same bSifKom and bKto are read into
' bStZatv by PodigniDodatno and SmestiStavki, edited through StavkiZatv, checked by VoRed and
' written after the header by DodatnoNov or DodatnoIzm. Most setters call ObrabCepnat(True) only
' when the stored value actually changes.
Option Explicit On 

Imports System.Data.SqlClient

Public Class BazaFinDok
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after a load so a form can show names. The Podigni overload and SebePodigni pass an
    ''' empty last argument, while PodigniOtvStavki passes sImePat.
    ''' </summary>
    Public Event DodeliOdObj(ByVal ImeOE As String, ByVal ImeDokument As String, ByVal ImeKomintent As String, ByVal ImeKto As String, ByVal ImeValuta As String, ByVal ImePatnik As String)

    ''' <summary>
    ''' Raised only by SrediBroj, and only when a non-empty document number is being cleared.
    ''' </summary>
    Public Event SmenetBroj()

    Private bANID As Integer
    Private bSifOE As String
    Private bSifDok As String
    Private bBrDok As String
    ''' <summary>
    ''' Stored in the brojdok column and exposed through Brojdok, separate from the key number
    ''' bBrDok.
    ''' </summary>
    Private bExtBrDok As String = ""
    Private bSifNal As String
    Private bBrNal As Integer = 0
    Private bDatNal As Date = Date.Today
    Private bKto As String = ""
    Private bKtoKontra As String = ""
    Private bSifZa As String = ""
    Private bSifZaProm As String = ""
    Private bSifKom As String = ""
    ''' <summary>
    ''' bDolzi and bPobar form a pair, and the Iznos setters keep at most one of them non-zero. For
    ''' types with bTDDev = "D" they are derived from bDevDolzi and bDevPobar through bKurs.
    ''' </summary>
    Private bDolzi As Decimal = 0
    Private bPobar As Decimal = 0
    Private bPlatDolzi As Decimal = 0
    Private bPlatPobar As Decimal = 0
    Private bDevDolzi As Decimal = 0
    Private bDevPobar As Decimal = 0
    Private bDevPlatDol As Decimal = 0
    Private bDevPlatPob As Decimal = 0
    ''' <summary>
    ''' Multiplier from the bDev* amounts to bDolzi and bPobar, used by Iznos, Kurs and DodatnoNov.
    ''' </summary>
    Private bKurs As Decimal = 0
    Private bKojaVal As String = ""
    Private bSifPat As String
    Private bDatDok As Date = Date.Today
    Private bDatVnes As Date = Date.Today
    Private bDatIzm As Date = Date.Today
    Private bRok As Integer = 0
    Private bSifOper As Integer = 0
    Private bSifOpiz As Integer = 0
    Private bDanok1 As Decimal = 0
    Private bDanok2 As Decimal = 0
    Private bOpis As String = ""
    Private bNivo As String
    ''' <summary>
    ''' When True, VoRed requires bKto to be in the bTDKoeKto list, and VidiNalog checks the order.
    ''' When False, ProveriTipDok also leaves bSifNal as it is. DrugoReset sets it back to True.
    ''' </summary>
    Private bProvFin As Boolean
    ''' <summary>
    ''' Turns on the matching and payment checks in VoRed. DrugoReset sets it back to True.
    ''' </summary>
    Private bProvZatv As Boolean
    Private bMaxObidi As Integer
    ''' <summary>
    ''' With "D", SmestiStavki drops rows of another sifra_oe whose amount for this document is
    ''' zero.
    ''' </summary>
    Private bZatvFinEdnaOE As String = "N"

    Private bSlobText As String = ""
    Private bFixTekstKoi As String
    Private bOdmaKP As Integer
    Private bSifra_Div As String

    ''' <summary>
    ''' "D" makes matching work on the plain amount columns even for currency types, with a per-item
    ''' Kurs. It is filled from the account in the Kto setter, or from the row in Smesti, only when
    ''' TekParam.ImaDenZatvNaDevKonta = "D".
    ''' </summary>
    Private bDevZatvDen As String

    ''' <summary>
    ''' MojTipDok is used by ProveriTipDok. MojBrNal and MojNalog are used by VidiNalog to pick and
    ''' check the order number.
    ''' </summary>
    Private WithEvents MojTipDok As New BazaTipDok
    Public WithEvents MojBrNal As New BazaBrNal
    Private WithEvents MojNalog As New BazaNalozi

    ''' <summary>
    ''' Saved, deleted and loaded only when bOdKojaMaska = "OD".
    ''' </summary>
    Dim bStaOdobr() As StaFinOdobr
    ''' <summary>
    ''' Saved and loaded only when bTipDevKalk = "C". VoRed then requires its sum plus bDanok1 and
    ''' bDanok2 to equal bDolzi + bPobar.
    ''' </summary>
    Dim bStavkiCar() As StavkiFakt
    Dim bBrojKalk As Integer
    Dim bSifDokDK As String
    Dim bOdnadvor As String
    Dim bTipDevKalk As String
    Dim bOdKojaMaska As String


    ''' <summary>
    ''' Key given to the public Podigni overload. ParamKluc_OdParam sends it, so a record can be
    ''' looked up without first changing bSifOE, bSifDok or bBrDok.
    ''' </summary>
    Dim pSifOE As String
    Dim pSifDok As String
    Dim pBrDok As String
    ''' <summary>
    ''' Snapshots taken in Smesti so VoRed can tell whether a stored record's partner, currency,
    ''' amount or rate was edited.
    ''' </summary>
    Dim bStarKomint As String
    Dim bStaraVal As String
    Dim bStarIznos As Decimal
    Dim bStarKurs As Decimal
    ''' <summary>
    ''' Matched total captured by SmestiStavki. VoRed compares it with the paid amounts when the
    ''' partner changes.
    ''' </summary>
    Dim bZatvOdStavki As Decimal

    Dim sImeOE As String
    Dim sImeDok As String
    Dim sImeKom As String
    Dim sImeVal As String
    Dim sImePat As String
    Dim sImeKto As String
    Dim MojBrDok As New BazaBrDok

    ''' <summary>
    ''' Set only by ProveriTipDok. VoRed refuses the record while it is False.
    ''' </summary>
    Public bOKTipDok As Boolean
    Private bOKTipNal As Boolean
    Private bOKIznos As Boolean
    Private bOKKonto As Boolean

    ''' <summary>
    ''' Document type settings copied from MojTipDok in ProveriTipDok. The Iznos setters compare
    ''' bTDTipDok and bTDSifZa to choose the side of the amount.
    ''' </summary>
    Public bTDTipDok As String
    Public bTDSifZa As String
    Public bTDDaliMater As String
    Private bTDAnalProf As String
    Public bTDPlusMinus As String
    Public bTDKoeKto As String
    Public bTDDev As String

    ''' <summary>
    ''' Taken from MojNalog by VidiNalog.
    ''' </summary>
    Private bPredlDatNaDok As String
    ''' <summary>
    ''' "D" makes ParamIzm call SP_IzmeniAnFinDokSKR and ParamOpst send only the key, the paid
    ''' amounts and the operator.
    ''' </summary>
    Private bIzmeniSkrateno As String = "N"
    Private bPodgniSamoZatvStav As String = "N"
    Dim bStZatv() As FinZatv
    ''' <summary>
    ''' Read once when the object is built. "N" makes ParamNov call the procedure variant that ends
    ''' in SoID.
    ''' </summary>
    Private bAnIDAutoInc As String = TekParam.AnIDAutoInc
    Private bTDPodr() As String
    Private bDanokNeOdb As Decimal = 0


    Public Overrides Function InternoIme() As String
        Return "Findok"
    End Function

    ''' <summary>
    ''' Clearing bANID together with the key marks the record as not yet stored, so later saves go
    ''' through the insert path that fills it again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifOE = ""
        bSifDok = ""
        bBrDok = ""
        bANID = 0
    End Sub

    ''' <summary>
    ''' Only the first key part is taken from a single code. The document code and number keep their
    ''' values.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifOE = Sifra
    End Sub

    ''' <summary>
    ''' Reads the output parameters that ParamOpst prepares when DaliDokrId is True. The number the
    ''' procedure returns replaces bBrDok, so the key matches what was stored.
    ''' </summary>
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
        bANID = CInt(NovCmd.Parameters("@NovAnid").Value)
        bBrDok = CStr(NovCmd.Parameters("@Broj_dok").Value)
    End Sub

    ''' <summary>
    ''' Restores the non-key fields to their defaults and sets bProvFin, bProvZatv and bMaxObidi
    ''' back to True, True and 20. Callers must therefore set ProveriGLK, ProveriZatv and MaxObidi
    ''' again after each reset. bSifNal, bDatNal and the bTD* settings are not touched, so a type
    ''' already checked through Sifra_Dok stays in force.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bExtBrDok = ""
        bBrNal = 0
        bKto = ""
        bKtoKontra = ""
        bSifKom = ""
        bSifZa = ""
        bDolzi = 0
        bPobar = 0
        bPlatDolzi = 0
        bPlatPobar = 0
        bDevDolzi = 0
        bDevPobar = 0
        bDevPlatDol = 0
        bDevPlatPob = 0
        bKurs = 0
        bKojaVal = ""
        bSifPat = ""
        bDatDok = Date.Today
        bRok = 0
        bDanok1 = 0
        bDanok2 = 0
        bOpis = ""
        bNivo = ""
        bProvFin = True
        bProvZatv = True
        bMaxObidi = 20
        bOdKojaMaska = ""
        bSlobText = ""
        bPredlDatNaDok = ""
        bSifra_Div = ""
        bDevZatvDen = "N"

        sImeOE = ""
        sImeDok = ""
        sImeKom = ""
        sImeKto = ""
        sImeVal = ""
        sImePat = ""
        ' An empty array rather than Nothing lets the UBound loops in DodatnoNov and VoRed run
        ' zero times. UBound of an empty array is -1.
        bStavkiCar = New StavkiFakt() {}
        bBrojKalk = 0
        bSifDokDK = ""
        bOdnadvor = ""
        bTipDevKalk = ""
        bStarKomint = ""
        bStaraVal = ""
        bZatvOdStavki = 0
        bStarIznos = 0
        bStarKurs = 0
        bIzmeniSkrateno = "N"
        bPodgniSamoZatvStav = "N"
        ' Left as Nothing, which DodatnoNov tests before writing approval rows.
        bStaOdobr = Nothing
        bDanokNeOdb = Decimal.Zero
        ResetStavki()
    End Sub

    ''' <summary>
    ''' Nothing stands for "no open items". DodatnoNov, VoRed and StavkiZatv all test for it.
    ''' </summary>
    Private Sub ResetStavki()
        bStZatv = Nothing
    End Sub

    Protected Overrides Sub DodatnoRaise()

    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim i As Integer
        Dim iTempIzminIzn As Decimal = 0

        With MojCmd
            If Not (bStZatv Is Nothing) Then
                For i = 0 To UBound(bStZatv)
                    If bStZatv(i).IznZaZatv <> 0 Then
                        .CommandText = "sp_ZacuvajZatv"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@AnId1", bANID))
                        .Parameters.Add(New SqlParameter("@AnId2", bStZatv(i).AnID))
                        ' Example with rate 61.5 and IznZaZatv 615 when bDevZatvDen = "D": @Iznos
                        ' is 615 and @Iznos_Dev is Round(615 / 61.5, 2) = 10. An item with Kurs 0
                        ' sends iTempIzminIzn, which stays 0. Without bDevZatvDen, IznZaZatv 10 is
                        ' taken in bKojaVal units, so @Iznos = 10 * bKurs = 615 and @Iznos_Dev =
                        ' 10. Types without bTDDev = "D" send the same figure twice.
                        If bTDDev = "D" Then
                            If bDevZatvDen = "D" Then
                                .Parameters.Add(New SqlParameter("@Iznos", bStZatv(i).IznZaZatv))
                                If bStZatv(i).Kurs = 0 Then
                                    .Parameters.Add(New SqlParameter("@Iznos_Dev", iTempIzminIzn))
                                Else
                                    .Parameters.Add(New SqlParameter("@Iznos_Dev", Math.Round(bStZatv(i).IznZaZatv / bStZatv(i).Kurs, 2)))
                                End If
                            Else
                                .Parameters.Add(New SqlParameter("@Iznos", bStZatv(i).IznZaZatv * bKurs))
                                .Parameters.Add(New SqlParameter("@Iznos_Dev", bStZatv(i).IznZaZatv))
                            End If
                        Else
                            .Parameters.Add(New SqlParameter("@Iznos", bStZatv(i).IznZaZatv))
                            .Parameters.Add(New SqlParameter("@Iznos_Dev", bStZatv(i).IznZaZatv))
                        End If
                        .ExecuteNonQuery()
                    End If
                Next
            End If
        End With

        ' Zero-amount rows are skipped, so VoRed's sum check and the stored rows agree only on the
        ' non-zero lines.
        If bTipDevKalk = "C" Then
            With MojCmd
                For i = 0 To UBound(bStavkiCar)
                    If bStavkiCar(i).Iznos <> 0 Then
                        .CommandText = "sp_ZacuvajDevCar"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@AnId", bANID))
                        .Parameters.Add(New SqlParameter("@opis", bStavkiCar(i).Opis))
                        .Parameters.Add(New SqlParameter("@Iznos", bStavkiCar(i).Iznos))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        End If
        If bOdKojaMaska = "OD" Then
            If Not (bStaOdobr Is Nothing) Then
                With MojCmd
                    ' Every approval row is written, whatever its amounts. An AnID_Upl of 0 is
                    ' sent as NULL.
                    For i = 0 To UBound(bStaOdobr)
                        .CommandText = "sp_ZacuvajStaOdobr"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@AnId_Odob", bANID))
                        .Parameters.Add(New SqlParameter("@AnID_Fak", bStaOdobr(i).AnID_Fak))
                        .Parameters.Add(New SqlParameter("@POsn", bStaOdobr(i).POsn))
                        .Parameters.Add(New SqlParameter("@Proc_Odobr", bStaOdobr(i).Proc_Odobr))
                        .Parameters.Add(New SqlParameter("@Iznos_Fra", bStaOdobr(i).Iznos_Fak))
                        .Parameters.Add(New SqlParameter("@AnID_Upl", IIf(bStaOdobr(i).AnID_Upl = 0, DBNull.Value, bStaOdobr(i).AnID_Upl)))
                        .ExecuteNonQuery()
                    Next
                End With

            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' An update is done as a delete followed by an insert of the dependent rows. Because
    ''' DodatnoNov only inserts, skipping DodatnoBrisi would add the new matches on top of the
    ''' stored ones.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Matches and bStavkiCar rows are removed whatever bTipDevKalk is. Approval rows are removed
    ''' only for mask "OD", which is the same condition DodatnoNov uses to write them.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiZatv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@AnId", bANID))
            .ExecuteNonQuery()
        End With

        With MojCmd
            .CommandText = "sp_BrisiDevCar"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@AnId", bANID))
            .ExecuteNonQuery()
        End With
        If bOdKojaMaska = "OD" Then
            With MojCmd
                .CommandText = "sp_BrisiStaOdobr"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@AnId_Odob", bANID))
                .ExecuteNonQuery()
            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes only this record's matches, on a new command of its own rather than on the command
    ''' the base class passes to the Dodatno hooks.
    ''' </summary>
    Public Sub BrisiSamoZatv()
        With New SqlCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiZatv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@AnId", bANID))
            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' CShort and CInt throw on empty or non-numeric key parts, so every command built through here
    ''' needs a full numeric key.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", CShort(bSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_dok", CShort(bSifDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", CInt(bBrDok)))
        End With
    End Sub

    ''' <summary>
    ''' Same conversions as ParamKluc, applied to the key stored by the public Podigni overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", CShort(pSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_dok", CShort(pSifDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", CInt(pBrDok)))
        End With
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)

        Dim iZnak As Integer
        Dim sFriStav As String = "D"

        ' Returns "V" instead of "D" when bSifDok appears among the codes given through
        ' TDPodrZatvPoDatDok.
        If bTDPodr Is Nothing = False Then
            Dim i As Integer
            For i = 0 To UBound(bTDPodr)
                If bTDPodr(i) = bSifDok Then
                    sFriStav = "V"
                    Exit For
                End If
            Next
        End If
        iZnak = 1
        If bDolzi + bPobar < 0 Or bTDPlusMinus = "-" Then
            iZnak = -1
        End If
        Dim NovCmd As New SqlCommand()
        With NovCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IOS_Zatv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_kup", bSifKom))
            .Parameters.Add(New SqlParameter("@Sifra_Za", bTDSifZa))
            .Parameters.Add(New SqlParameter("@TipDok", bTDTipDok))
            .Parameters.Add(New SqlParameter("@Kto", bKto))
            .Parameters.Add(New SqlParameter("@Znak", iZnak))
            .Parameters.Add(New SqlParameter("@Dev", bTDDev))
            If bANID = 0 Then
                .Parameters.Add(New SqlParameter("@KoiFri", "O"))
                .Parameters.Add(New SqlParameter("@KojAnid", DBNull.Value))
            Else
                If bPodgniSamoZatvStav = "D" Then
                    .Parameters.Add(New SqlParameter("@KoiFri", "Z"))
                Else
                    .Parameters.Add(New SqlParameter("@KoiFri", "S"))
                End If
                .Parameters.Add(New SqlParameter("@KojAnid", bANID))
            End If
            .Parameters.Add(New SqlParameter("@Podred", sFriStav))
        End With
        Dim ReadStavki As SqlDataReader = NovCmd.ExecuteReader

        ' Each reader is closed before NovCmd runs again, because a SqlConnection without MARS
        ' allows only one open reader.
        SmestiStavki(ReadStavki)
        ReadStavki.Close()

        ' bStavkiCar rows are reread only for a saved record. Approval rows are reread for mask
        ' "OD" even when bANID is 0.
        If bTipDevKalk = "C" And bANID > 0 Then
            With NovCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDevCar"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ANID", bANID))
            End With
            ReadStavki = NovCmd.ExecuteReader
            SmestiStavkiCar(ReadStavki)
            ReadStavki.Close()
        End If
        If bOdKojaMaska = "OD" Then
            With NovCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniStaOdobr"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@AnID_Odob", bANID))
            End With
            ReadStavki = NovCmd.ExecuteReader
            SmestiStavkiOdobr(ReadStavki)
            ReadStavki.Close()
        End If
    End Sub


    ''' <summary>
    ''' Starts with 31 slots and adds 10 whenever the count reaches the bound. For example, the 31st
    ''' row sets iBr to 30, and the bound grows to 40. The last ReDim trims the array to the rows
    ''' read. With no rows, the bound is -1, which leaves an empty array.
    ''' </summary>
    Private Sub SmestiStavkiCar(ByVal sqlReadStavki As SqlDataReader)
        Dim iBr As Integer = -1
        Dim iDimDo As Integer = 30
        ReDim bStavkiCar(iDimDo)
        Do While sqlReadStavki.Read
            iBr += 1
            If iBr = iDimDo Then
                iDimDo += 10
                ReDim Preserve bStavkiCar(iDimDo)
            End If
            With bStavkiCar(iBr)
                .Sifra = sqlReadStavki("anid")
                .Opis = sqlReadStavki("opis")
                .Iznos = sqlReadStavki("iznos")
            End With
        Loop
        ReDim Preserve bStavkiCar(iBr)
    End Sub

    ''' <summary>
    ''' Uses the same growth and trimming as SmestiStavkiCar. Fields of the matched invoice are
    ''' copied so a form can show them without another query.
    ''' </summary>
    Private Sub SmestiStavkiOdobr(ByVal sqlReadStavki As SqlDataReader)
        Dim iBr As Integer = -1
        Dim iDimDo As Integer = 30
        ReDim bStaOdobr(iDimDo)
        Do While sqlReadStavki.Read
            iBr += 1
            If iBr = iDimDo Then
                iDimDo += 10
                ReDim Preserve bStaOdobr(iDimDo)
            End If
            With bStaOdobr(iBr)
                .AnID_Fak = sqlReadStavki("AnID_Fak")
                .POsn = sqlReadStavki("POsn")
                .Proc_Odobr = sqlReadStavki("Proc_Odobr")
                .Iznos_Fak = sqlReadStavki("Iznos_Fra")
                .Sifra_OEF = sqlReadStavki("Sifra_OE")
                .Sifra_DokF = sqlReadStavki("Sifra_Dok")
                .Broj_DokF = sqlReadStavki("Broj_Dok")
                .Datum_DokF = sqlReadStavki("Datum_Dok")
                .RokF = sqlReadStavki("Rok")
                .Platen_IznF = sqlReadStavki("Plateno_Dolzi")
                .AnID_Upl = Konv.ObjVoInt(sqlReadStavki("AnID_Upl"))
            End With
        Loop
        ReDim Preserve bStaOdobr(iBr)
    End Sub

    ''' <summary>
    ''' Rebuilds bStZatv from the sp_IOS_Zatv reader and adds the amounts already matched to this
    ''' record into iZbirNaStavki. That variable starts at 0 as a Decimal.
    ''' </summary>
    Private Sub SmestiStavki(ByVal sqlReadStavki As SqlDataReader)
        Dim iBr As Integer
        Dim iDimDo As Integer

        Dim PlatenoDokKojDrzi As Decimal = bPlatDolzi + bPlatPobar
        Dim rDev_Dolzi, rDev_Plat_Dolzi, rDev_Pobaruva, rDev_Plat_Pobar As Decimal
        Dim rIznos As Decimal
        Dim sSifraOE As String

        iBr = -1
        iDimDo = 50
        Dim iZbirNaStavki As Decimal
        ' Starts with 51 slots and adds 50 whenever iBr reaches the bound.
        ReDim bStZatv(iDimDo)
        Do While sqlReadStavki.Read

            sSifraOE = sqlReadStavki("sifra_oe")
            Dim sOvaVal As String = Konv.ObjVoStr(sqlReadStavki("KojaVal"))

            ' rIznos is the amount this document already closes on the item. It comes from
            ' Iznos_Dev for currency types without bDevZatvDen, and from Iznos otherwise.
            If bTDDev = "D" AndAlso bDevZatvDen <> "D" Then
                rIznos = sqlReadStavki("Iznos_Dev")
            Else
                rIznos = sqlReadStavki("Iznos")
            End If

            '1.ZatvFinEdnaOE = D => zatvaj ako rIznos<>0, no pokrai vrakja dokument vo ramki na edna fin. org. enota
            '2.ZatvFinEdnaOE = N => zatvaj ako ima izvrsens zatvaranje - rIznos<>0,
            '                       no pokrai mora da vrati iznosi vo ramki na sifrata na FOE

            '1.Ako ima ista fin. org. enota - dodadi go
            '2.Ako ima razlicna fin.org.enota, no drus. org. enota=0 - dodadi go
            '3.Vo drugi slucai nema dodavanje

            If Not (bZatvFinEdnaOE = "D") Or Not (rIznos = 0) Or sSifraOE = bSifOE Then

                '//POPRAENO, DODADEN USLOV ZA DEVIZNI IZNOS ,ISTA VAL.,NEMA DODAVANJE AKO E RAZLICNA VAL
                If bTDDev <> "D" OrElse bKojaVal = sOvaVal OrElse bDevZatvDen = "D" Then

                    ' The row reaches this point only after the sifra_oe rule above and a currency
                    ' rule: currency types keep only items in bKojaVal, unless bDevZatvDen = "D".
                    iBr += 1
                    If iBr = iDimDo Then
                        iDimDo += 50
                        ReDim Preserve bStZatv(iDimDo)
                    End If

                    With bStZatv(iBr)
                        .AnID = CInt(sqlReadStavki("Anid"))
                        .Sifra_OE = sSifraOE
                        .Sifra_Dok = CStr(sqlReadStavki("sifra_dok"))
                        .Broj_Dok = CStr(sqlReadStavki("broj_dok"))
                        .Datum = CDate(sqlReadStavki("datum_dok"))
                        .EkstBrDok = CStr(sqlReadStavki("brojdok"))
                        .Rok = Konv.ObjVoInt(sqlReadStavki("rok"))
                        .Sifra_Nal = sqlReadStavki("Sifra_Nal")
                        .Broj_Nal = sqlReadStavki("Broj_Nal")
                        .Sifra_Div = Konv.ObjVoStr(sqlReadStavki("Sifra_Div"))

                        ' Items whose sign is opposite to the document total are subtracted, so
                        ' the sum takes the document's sign. With a total of -100 and rows of +30
                        ' and -20, iZbirNaStavki becomes -30 - 20 = -50.
                        If (rIznos > 0 And (bDolzi + bPobar + bDevDolzi + bDevPobar) < 0) Or (rIznos < 0 And (bDolzi + bPobar + bDevDolzi + bDevPobar) > 0) Then
                            iZbirNaStavki -= rIznos
                        Else
                            iZbirNaStavki += rIznos
                        End If
                        ' The item totals are read from the same column family as rIznos, so
                        ' IznDok and NezatvIzn use the units that IznZaZatv uses.
                        If bTDDev = "D" AndAlso bDevZatvDen <> "D" Then
                            rDev_Dolzi = sqlReadStavki("dev_dolzi")
                            rDev_Plat_Dolzi = sqlReadStavki("dev_plat_dolzi")
                            rDev_Pobaruva = sqlReadStavki("dev_pobaruva")
                            rDev_Plat_Pobar = sqlReadStavki("dev_plat_pobar")
                        Else
                            rDev_Dolzi = sqlReadStavki("dolzi")
                            rDev_Plat_Dolzi = sqlReadStavki("plateno_dolzi")
                            rDev_Pobaruva = sqlReadStavki("pobaruva")
                            rDev_Plat_Pobar = sqlReadStavki("plateno_pobar")
                        End If
                        ' The side that is non-zero decides the figures. With dolzi 1000,
                        ' plateno_dolzi 700 and rIznos 200, IznDok is 1000 and NezatvIzn is 1000 -
                        ' 700 + 200 = 500.
                        If rDev_Dolzi <> 0 Then
                            .IznDok = rDev_Dolzi
                            .NezatvIzn = rDev_Dolzi - rDev_Plat_Dolzi + rIznos
                            .IznZaZatv = rIznos
                        Else
                            .IznDok = rDev_Pobaruva
                            .NezatvIzn = rDev_Pobaruva - rDev_Plat_Pobar + rIznos
                            .IznZaZatv = rIznos
                        End If
                        ' The item rate is its plain total divided by its currency total, for
                        ' example 6150 / 100 = 61.5. An item without a currency amount gets 0, and
                        ' DodatnoNov turns that into @Iznos_Dev 0.
                        If bDevZatvDen = "D" Then
                            Dim iVkuInoDen As Decimal = CDec(sqlReadStavki("dev_dolzi")) + CDec(sqlReadStavki("dev_pobaruva"))
                            Dim iVkuDomDen As Decimal = CDec(sqlReadStavki("dolzi")) + CDec(sqlReadStavki("pobaruva"))
                            If iVkuInoDen <> 0 Then
                                .Kurs = iVkuDomDen / iVkuInoDen
                            Else
                                .Kurs = 0
                            End If
                        End If

                        .Sifra_Pat = Konv.ObjVoStr(sqlReadStavki("Sifra_Pat"))
                    End With
                End If
            End If
        Loop
        ' Captured only while 0, so later reloads keep the total from the first load after
        ' DrugoReset. A total that really is 0 is recaptured on every load.
        If bZatvOdStavki = 0 Then
            bZatvOdStavki = iZbirNaStavki
        End If
        ' No accepted rows leaves Nothing rather than an empty array, which matches ResetStavki.
        If iBr < 0 Then
            bStZatv = Nothing
        Else
            ReDim Preserve bStZatv(iBr)
        End If
    End Sub


    ''' <summary>
    ''' Open items can be read only once both the partner and the account are set. Otherwise the
    ''' list is cleared, and the event lets a form refresh its names.
    ''' </summary>
    Public Sub PodigniOtvStavki(ByVal cnTek As SqlConnection)
        If bSifKom <> "" And bKto <> "" Then
            PodigniDodatno(cnTek)
        Else
            ResetStavki()
            RaiseEvent DodeliOdObj(sImeOE, sImeDok, sImeKom, sImeKto, sImeVal, sImePat)
        End If
    End Sub


    ''' <summary>
    ''' SebePodigni True sends the current key. False sends the key stored by the public Podigni
    ''' overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniANFINDOK"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            If bAnIDAutoInc = "N" Then
                .CommandText = "SP_ZacuvajAnFinDokSoID"
            Else
                .CommandText = "SP_ZacuvajANFINDOK"
            End If
            ParamOpst(MojCmd, True)
            .Parameters.Add(New SqlParameter("@MaxObidi", bMaxObidi))
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)

            If bIzmeniSkrateno = "D" Then
                .Parameters.Add(New SqlParameter("@Plateno_Dolzi", bPlatDolzi))
                .Parameters.Add(New SqlParameter("@Plateno_Pobar", bPlatPobar))
                .Parameters.Add(New SqlParameter("@Dev_Plat_Dolzi", bDevPlatDol))
                .Parameters.Add(New SqlParameter("@Dev_Plat_Pobar", bDevPlatPob))
                .Parameters.Add(New SqlParameter("@Sifra_OpIz", bSifOpiz))
            Else
                .Parameters.Add(New SqlParameter("@BrojDok", bExtBrDok))
                ' CShort needs bSifNal to hold a number, normally the order code set by
                ' ProveriTipDok or the Sifra_Nal setter.
                .Parameters.Add(New SqlParameter("@Sifra_nal", CShort(bSifNal)))
                .Parameters.Add(New SqlParameter("@Broj_nal", bBrNal))
                .Parameters.Add(New SqlParameter("@Datum_Nal", bDatNal))
                .Parameters.Add(New SqlParameter("@Kto", bKto))
                .Parameters.Add(New SqlParameter("@Kto_Kontra", IIf(bKtoKontra = "", DBNull.Value, bKtoKontra)))
                .Parameters.Add(New SqlParameter("@Sifra_Za", bSifZa))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifKom))
                .Parameters.Add(New SqlParameter("@Dolzi", bDolzi))
                .Parameters.Add(New SqlParameter("@Pobaruva", bPobar))
                .Parameters.Add(New SqlParameter("@Plateno_Dolzi", bPlatDolzi))
                .Parameters.Add(New SqlParameter("@Plateno_Pobar", bPlatPobar))
                .Parameters.Add(New SqlParameter("@Dev_Dolzi", bDevDolzi))
                .Parameters.Add(New SqlParameter("@Dev_Pobaruva", bDevPobar))
                .Parameters.Add(New SqlParameter("@Dev_Plat_Dolzi", bDevPlatDol))
                .Parameters.Add(New SqlParameter("@Dev_Plat_Pobar", bDevPlatPob))
                .Parameters.Add(New SqlParameter("@Kurs", bKurs))
                .Parameters.Add(New SqlParameter("@KojaVal", IIf(bKojaVal = "", DBNull.Value, bKojaVal)))
                .Parameters.Add(New SqlParameter("@Sifra_pat", IIf(bSifPat = "", DBNull.Value, bSifPat)))
                .Parameters.Add(New SqlParameter("@Datum_Dok", bDatDok))
                .Parameters.Add(New SqlParameter("@Rok", bRok))
                .Parameters.Add(New SqlParameter("@Sifra_oper", bSifOper))
                .Parameters.Add(New SqlParameter("@Sifra_OpIz", bSifOpiz))
                .Parameters.Add(New SqlParameter("@Danok1", bDanok1))
                .Parameters.Add(New SqlParameter("@Danok2", bDanok2))
                .Parameters.Add(New SqlParameter("@Opis", bOpis))
                .Parameters.Add(New SqlParameter("@Broj_Kalk", IIf(bBrojKalk = 0, DBNull.Value, bBrojKalk)))
                .Parameters.Add(New SqlParameter("@Sifra_DokDK", IIf(bSifDokDK = "", DBNull.Value, bSifDokDK)))
                .Parameters.Add(New SqlParameter("@Odnadvor", bOdnadvor))
                .Parameters.Add(New SqlParameter("@TipDevKalk", bTipDevKalk))
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(bNivo = "", DBNull.Value, bNivo)))
                .Parameters.Add(New SqlParameter("@SlobText", bSlobText))
                .Parameters.Add(New SqlParameter("@Sifra_Div", CObj(IIf(bSifra_Div = "", DBNull.Value, bSifra_Div))))
                .Parameters.Add(New SqlParameter("@DanokNeOdb", bDanokNeOdb))
            End If
            If DaliDokrId Then
                .Parameters.Add(New SqlParameter("@NovAnid", SqlDbType.Int))
                .Parameters("@NovAnid").Direction = ParameterDirection.Output
                .Parameters("@NovAnid").Value = 0
                .Parameters("@Broj_Dok").Direction = ParameterDirection.InputOutput
            Else
                .Parameters.Add(New SqlParameter("@ANID", bANID))
            End If
        End With
    End Sub

    ''' <summary>
    ''' The SKR procedure matches the shorter parameter set that ParamOpst builds when
    ''' bIzmeniSkrateno = "D".
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            If bIzmeniSkrateno = "D" Then
                .CommandText = "SP_IzmeniAnFinDokSKR"
            Else
                .CommandText = "SP_IzmeniANFINDOK"
            End If

            ParamOpst(MojCmd, False)
        End With
    End Sub


    ''' <summary>
    ''' Only the key is sent. DodatnoBrisi clears the dependent rows by bANID.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiANFINDOK"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", CShort(bSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", CShort(bSifDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", bBrDok))
        End With
    End Sub


    ''' <summary>
    ''' Checks run in a fixed order, and the first failure puts a message prefixed with the key into
    ''' NasaGreska.Poraka and returns False. The order is: state, required fields, document type,
    ''' tax sign, account list, term, matching totals, partner change, amount of "Odnadvor" records,
    ''' currency change, and bStavkiCar sum. On the way, an empty bSifZa is filled from bTDSifZa.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        Dim ImaIzmena As Boolean = False
        Dim sPorNeEn As String
        Dim i As Integer
        Dim sArg3, sArg4 As String

        sPorNeEn = modPrv.resTek.GetStrRob("nevneseno")
        sArg3 = modPrv.resTek.GetStrRob("pole")
        sArg4 = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the first missing field in this order is named. Each branch sets both ImaIzmena and
        ' sArg4.
        If bSifOE = "" Then
            sArg4 = modPrv.resTek.GetStrRob("m-SifOE")
            ImaIzmena = True
        ElseIf bSifDok = "" Then
            sArg4 = modPrv.resTek.GetStrRob("m-SifDok")
            ImaIzmena = True
        ElseIf bBrDok = "" Then
            sArg4 = modPrv.resTek.GetStrRob("m-brdok")
            ImaIzmena = True
        ElseIf bBrNal = 0 Then
            sArg4 = modPrv.resTek.GetStrRob("m-brnal")
            ImaIzmena = True
        ElseIf bKto = "" Then
            sArg4 = modPrv.resTek.GetStrRob("m-kto")
            ImaIzmena = True
        ElseIf bSifKom = "" Then
            sArg4 = modPrv.resTek.GetStrRob("komint")
            ImaIzmena = True
        ElseIf bTDDev = "D" And bKojaVal = "" Then
            sArg4 = modPrv.resTek.GetStrRob("m-val")
            ImaIzmena = True
        End If
        If ImaIzmena OrElse Not sArg4 = "" Then
            NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & sPorNeEn & sArg3 & sArg4)
            Return False
        ElseIf Not bOKTipDok Then
            NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("neoktipdok"))
            Return False
        ElseIf ((bDolzi + bPobar) > 0 AndAlso (bDanok1 < 0 OrElse bDanok2 < 0)) OrElse ((bDolzi + bPobar) < 0 AndAlso (bDanok1 > 0 OrElse bDanok2 > 0)) Then
            NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("neokznak"))
            Return False
        ElseIf bSifZa = "" Then
            bSifZa = bTDSifZa
        End If

        If bProvFin = True Then
            Dim vAdrKoiKonta() As String
            ReDim vAdrKoiKonta(15)
            ' Split() with no arguments splits on whitespace, so "2200 2210" accepts a bKto of
            ' "2210". The ReDim is replaced by the array Split returns. An empty list yields one
            ' empty entry, which no non-empty bKto matches.
            vAdrKoiKonta = bTDKoeKto.Trim().Split()

            bOKKonto = False
            For i = 0 To UBound(vAdrKoiKonta)
                If bKto.Trim = vAdrKoiKonta(i).Trim Then
                    bOKKonto = True
                    Exit For
                End If
            Next
        Else
            bOKKonto = True
        End If

        If bOKKonto = False Then
            NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("neokkonto"))
            Return False
        ElseIf bRok < 0 Then
            NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("pole") & " " & modPrv.resTek.GetStrRob("m-rok") & " " & modPrv.resTek.GetStrRob("nenegat"))
            Return False
        ElseIf bProvZatv = True Then
            ' The base is the currency total when there is one, otherwise bDolzi + bPobar. Items
            ' whose IznDok sign is opposite to that base are counted negated. With base 100 and
            ' items IznDok -300 and IznDok -200 closing 60 and 50, the sum is -110. |-110| > 100,
            ' so the check fails.
            Dim dTempIzminIzn As Decimal
            If bDevDolzi <> 0 OrElse bDevPobar <> 0 Then
                dTempIzminIzn = bDevDolzi + bDevPobar 'bDevIznos
            Else
                dTempIzminIzn = bDolzi + bPobar 'bIznos
            End If
            If Not bStZatv Is Nothing Then
                Dim dTempIzmenenIzn As Decimal = 0
                For i = 0 To UBound(bStZatv)
                    If ((bStZatv(i).IznDok < 0 And dTempIzminIzn > 0) OrElse (bStZatv(i).IznDok > 0 And dTempIzminIzn < 0)) Then
                        dTempIzmenenIzn += (-1) * bStZatv(i).IznZaZatv
                    Else
                        dTempIzmenenIzn += bStZatv(i).IznZaZatv
                    End If
                Next
                If Math.Abs(dTempIzmenenIzn) > Math.Abs(dTempIzminIzn) Then
                    NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("neokiznzatv") & " z=" & dTempIzmenenIzn.ToString & ",i=" & dTempIzminIzn.ToString)
                    Return False
                End If
            End If
            ' A stored record may change its partner only if nothing is paid, or if the paid total
            ' bPlatDolzi + bPlatPobar equals bZatvOdStavki.
            If eSostojba = SostDataObj.DefiniranOdBaza AndAlso bSifKom <> bStarKomint Then
                Dim dPlatenoVoFinanci As Decimal = bPlatDolzi + bPlatPobar
                If dPlatenoVoFinanci <> 0 Then
                    If Not dPlatenoVoFinanci.Equals(bZatvOdStavki) Then
                        NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("nemozekom"))
                        Return False
                    End If
                End If
            End If
        End If
        ' For "Odnadvor" records loaded from the database and not opened from mask "DK", the rate
        ' and the amount must stay as Smesti stored them. The amount is chosen by the same rule
        ' Smesti used for bStarIznos.
        If bOdnadvor = "D" And bOdKojaMaska <> "DK" And eSostojba = SostDataObj.DefiniranOdBaza Then
            Dim rIznos As Decimal
            If bDevDolzi + bDevPobar <> 0 Then
                rIznos = bDevDolzi + bDevPobar ' bDevIznos
            Else
                rIznos = bDolzi + bPobar ' bIznos
            End If
            If Not bStarKurs = bKurs OrElse Not bStarIznos = rIznos Then
                NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("nemozeizn"))
                Return False
            End If
        End If

        If bTDDev = "D" Then
            ' A stored currency record cannot change currency once any currency payment is
            ' recorded on it.
            If (Not bKojaVal = bStaraVal) And eSostojba = SostDataObj.DefiniranOdBaza Then
                Dim dPlatenaData As Decimal
                dPlatenaData = bDevPlatDol + bDevPlatPob
                If dPlatenaData <> 0 Then
                    NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("nemozeval"))
                    Return False
                End If
            End If
        End If

        ' Sets the message without returning, so the final check returns False. With bDolzi 1180,
        ' bDanok1 180 and rows summing 950, the message reports 50 as the difference.
        If bTipDevKalk = "C" Then

            Dim dZbirStavki As Decimal = 0

            For i = 0 To UBound(bStavkiCar)
                dZbirStavki += bStavkiCar(i).Iznos
            Next

            If (bDolzi + bPobar) <> dZbirStavki + bDanok1 + bDanok2 Then
                NasaGreska.Poraka = CStr(UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & modPrv.resTek.GetStrRob("neokzbir") & " - " & CStr((bDolzi + bPobar) - (dZbirStavki + bDanok1 + bDanok2)) & " den")
            End If
        End If
        ' Any text already in NasaGreska.Poraka on entry also makes this return False, so callers
        ' must pass it empty.
        If NasaGreska.Poraka <> "" Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies one row into the fields. With DaliSifra False, the key fields are left alone.
    ''' Partner, rate, amount and currency are copied into the bStar* snapshots for VoRed. An
    ''' exception is shown in a message box and swallowed, leaving the fields filled only up to the
    ''' failing column.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifOE = sqlRead("sifra_oe")
                bSifDok = sqlRead("sifra_dok")
                bBrDok = sqlRead("broj_dok")
            End If
            bANID = sqlRead("anid")
            bExtBrDok = sqlRead("brojdok")
            bSifNal = sqlRead("sifra_nal")
            bBrNal = sqlRead("broj_nal")
            bDatNal = sqlRead("datum_nal")
            bKto = sqlRead("kto")
            bKtoKontra = Konv.ObjVoStr(sqlRead("kto_kontra"))
            bSifZa = sqlRead("Sifra_Za")
            bSifKom = sqlRead("sifra_kup")
            bStarKomint = bSifKom
            bDolzi = sqlRead("dolzi")
            bPobar = sqlRead("pobaruva")
            bPlatDolzi = sqlRead("plateno_dolzi")
            bPlatPobar = sqlRead("plateno_Pobar")
            bDevDolzi = sqlRead("dev_dolzi")
            bDevPobar = sqlRead("dev_pobaruva")
            bDevPlatDol = sqlRead("dev_plat_dolzi")
            bDevPlatPob = sqlRead("dev_plat_pobar")
            bKurs = sqlRead("kurs")
            bStarKurs = bKurs
            ' The same rule as in VoRed: the currency total if non-zero, else the plain total.
            If bDevDolzi + bDevPobar <> 0 Then
                bStarIznos = bDevDolzi + bDevPobar
            Else
                bStarIznos = bDolzi + bPobar
            End If
            bKojaVal = sqlRead("kojaval")
            bStaraVal = bKojaVal
            ' sImePat is read only when sifra_pat is present.
            If Not sqlRead("sifra_pat") Is DBNull.Value Then
                bSifPat = sqlRead("sifra_pat")
                sImePat = sqlRead("ImePat")
            Else
                bSifPat = ""
            End If
            bDatDok = sqlRead("datum_dok")
            bRok = sqlRead("rok")
            bDanok1 = sqlRead("danok1")
            bDanok2 = sqlRead("danok2")
            bOpis = sqlRead("opis")
            bNivo = Konv.ObjVoStr(sqlRead("Sifra_Nivo"))
            ' For NULL Broj_Kalk, Odnadvor, TipDevKalk, Sifra_oper and sifra_opiz, the current
            ' field value is kept rather than reset.
            If Not sqlRead("Broj_Kalk") Is DBNull.Value Then
                bBrojKalk = sqlRead("broj_kalk")
            End If
            bSifDokDK = Konv.ObjVoStr(sqlRead("Sifra_DokDK"))
            If Not sqlRead("Odnadvor") Is DBNull.Value Then
                bOdnadvor = sqlRead("odnadvor")
            End If
            If Not sqlRead("TipDevKalk") Is DBNull.Value Then
                bTipDevKalk = sqlRead("TipDevKalk")
            End If
            bSlobText = Konv.ObjVoStr(sqlRead("SlobText"))
            bSifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div"))
            bDatVnes = sqlRead("datum_nal")
            bDatIzm = sqlRead("datum_nal")

            If Not sqlRead("Sifra_oper") Is DBNull.Value Then
                bSifOper = sqlRead("sifra_oper")
            End If
            If Not sqlRead("sifra_opiz") Is DBNull.Value Then
                bSifOpiz = sqlRead("sifra_opiz")
            End If

            bDanokNeOdb = Konv.ObjVoDec(sqlRead("DanokNeOdb"))

            sImeOE = sqlRead("ImeOrg")
            sImeDok = sqlRead("ImeDok")
            sImeKom = sqlRead("ImeKup")

            ' Always left empty here, so DodeliOdObj sends no currency name after a load.
            sImeVal = ""

            sImeKto = sqlRead("ImeAnal")
            ' Without this parameter, bDevZatvDen keeps whatever the Kto setter or DrugoReset
            ' left.
            If TekParam.ImaDenZatvNaDevKonta = "D" Then
                bDevZatvDen = Konv.ObjVoStr(sqlRead("DevZatvDen"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException().ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the type flags and bTD* settings, then loads sTipDok through MojTipDok and copies its
    ''' settings. It rejects types whose TipDok or Sifra_Za is not "1" or "2", and types with
    ''' Anal_Prof "D". It then checks the order through VidiNalog with number 0. The result is "" on
    ''' success, or the message prefixed with the key.
    ''' </summary>
    Private Function ProveriTipDok(ByVal sTipDok As String) As String
        Dim NasaGreska As Greski
        Dim bVratiBezGreska As Boolean = True

        NasaGreska.Poraka = ""
        bOKTipNal = False
        bOKIznos = False
        bOKKonto = False
        bOKTipDok = False
        bTDTipDok = ""
        bTDSifZa = ""
        bTDDaliMater = ""
        bTDAnalProf = ""
        bTDPlusMinus = ""
        bTDKoeKto = ""
        bTDDev = ""
        bFixTekstKoi = ""
        ' bSifNal is cleared only under bProvFin, so that it is refilled from the type. Otherwise
        ' a code set by the caller survives. bDatNal falls back to today unless VidiNalog finds
        ' the order.
        If bProvFin = True Then
            bSifNal = ""
        End If
        bOdmaKP = 0
        bDatNal = Date.Today
        If sTipDok.Trim <> "" Then
            With MojTipDok
                ' bVratiBezGreska is True, so this branch runs when the type exists.
                If .Podigni(sTipDok, PodigniOpcii.Postoecki, NasaGreska) = bVratiBezGreska Then
                    bTDTipDok = .TipDok
                    bTDSifZa = .Sifra_Za
                    bTDDaliMater = .DaliMater
                    bTDAnalProf = .Anal_Prof
                    bTDPlusMinus = .Plus_Minus
                    bTDKoeKto = .KoeKto
                    bTDDev = .Dev
                    If bProvFin = True AndAlso bSifNal = "" Then
                        bSifNal = .Sifra_Nal
                    End If
                    bFixTekstKoi = .KoiFixText

                    bOdmaKP = .Odma_KP

                    If Not (bTDTipDok = "1" Or bTDTipDok = "2") Then
                        NasaGreska.Poraka = modPrv.resTek.GetStrRob("nedozvtipdok")
                    ElseIf Not (bTDSifZa = "1" Or bTDSifZa = "2") Then
                        NasaGreska.Poraka = modPrv.resTek.GetStrRob("nezakomint")
                    ElseIf bTDAnalProf = "D" Then
                        NasaGreska.Poraka = modPrv.resTek.GetStrRob("neprofak")
                    End If
                Else
                    NasaGreska.Poraka = modPrv.resTek.GetStrRob("nepostoi")
                End If
            End With
        Else
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("mora")
        End If
        ' The order check runs only when the type itself passed. Its message becomes the result,
        ' and only an empty message sets bOKTipDok.
        If NasaGreska.Poraka = "" Then
            NasaGreska.Poraka = VidiNalog(bSifNal, 0)
            If NasaGreska.Poraka = "" Then
                bOKTipDok = True
            Else
                bOKTipDok = False
            End If
        End If
        If NasaGreska.Poraka <> "" Then
            NasaGreska.Poraka = UnvFormat.OeDokBroj(bSifOE, bSifDok, bBrDok) & ": " & NasaGreska.Poraka
        End If

        ProveriTipDok = NasaGreska.Poraka
    End Function

    ''' <summary>
    ''' Does nothing and returns "" when bProvFin is False. With BrNalog 0, it takes the current
    ''' order number from MojBrNal, or 1 when none exists, and stores it in bBrNal. A missing order
    ''' sets bBrNal to 0. A booked order (Sts_kniz "D") returns a message but keeps bBrNal. An open
    ''' order supplies bDatNal and bPredlDatNaDok.
    ''' </summary>
    Public Function VidiNalog(ByVal SifNal As String, ByVal BrNalog As Integer) As String
        Dim NasaGreska As Greski
        Dim bVratiBezGreska As Boolean = True

        If bProvFin = True Then

            If BrNalog = 0 Then
                With MojBrNal
                    .Sifra_Nal = SifNal
                    If .Podigni(True, PodigniOpcii.Postoecki, NasaGreska) = False Then
                        bBrNal = 1
                    Else
                        bBrNal = .Broj_nal
                    End If
                    BrNalog = bBrNal
                End With
            End If

            NasaGreska.Poraka = ""
            With MojNalog
                .Sifra_Nal = SifNal
                .Broj_Nal = BrNalog
                If .Podigni(True, PodigniOpcii.Postoecki, NasaGreska) = False Then
                    bBrNal = 0
                    Return modPrv.resTek.GetStrRob("otvorinal")
                End If
                If .Sts_kniz = "D" Then
                    Return modPrv.resTek.GetStrRob("proknal")
                Else
                    bDatNal = .Datum_Nal
                    bPredlDatNaDok = .PredlDatNaDok
                End If
            End With
        End If '  If bProvFin = True Then
        Return ""
    End Function

    ''' <summary>
    ''' With GledajBroj False, the number is ignored. SledenBroj relies on this to work before a
    ''' number exists.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" OrElse bSifDok = "" Then
            Return False
        ElseIf (GledajBroj = True AndAlso bBrDok = "") Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Finds the key for an id, then assigns Sifra_OE, Sifra_Dok and Broj_dok in that order. The
    ''' first two clear the number through SrediBroj, and the third loads the record through
    ''' SebePodigni once the key is complete. The method returns True whenever no exception occurs,
    ''' even when no row matched.
    ''' </summary>
    Public Overloads Function PodigniSoID(ByVal ID As Integer) As Boolean
        Dim sBrDok As String
        Dim ReadStavki As SqlDataReader
        Dim sSifDok As String
        Dim sSifOE As String
        Dim NovCmd As New SqlCommand()

        Try
            With NovCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniAnFinDokSoID"
                .Parameters.Clear()
                .Parameters.Add( _
                   New SqlParameter("@AnID", ID))
                ReadStavki = .ExecuteReader
            End With
            If ReadStavki.Read Then
                sSifOE = Konv.ObjVoStr(ReadStavki("Sifra_Oe"))
                sSifDok = Konv.ObjVoStr(ReadStavki("Sifra_Dok"))
                sBrDok = Konv.ObjVoStr(ReadStavki("Broj_Dok"))
            End If
            ReadStavki.Close()
            Sifra_OE = sSifOE
            Sifra_Dok = sSifDok
            Broj_dok = sBrDok
        Catch ex As Exception
            ' The reader is closed again inside its own Try, because the exception may have come
            ' before ExecuteReader assigned it.
            MsgBox(ex.Message)
            Try
                ReadStavki.Close()
            Catch Exgl As Exception

            End Try
            Msg.Por("grpodigfindok")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Stores the key in pSifOE, pSifDok and pBrDok, so the base load sends it through
    ''' ParamKluc_OdParam without the property setters' reload logic.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifOE = Sifra_oe
        pSifDok = Sifra_dok
        pBrDok = Broj_dok
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj(sImeOE, sImeDok, sImeKom, sImeKto, sImeVal, "")
    End Function

    ''' <summary>
    ''' Loads by the current key, accepting both existing and new records. For a new record, the
    ''' type name comes from MojTipDok, because no row supplied one.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim bVratiSoGreska As Boolean

        bVratiSoGreska = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)

        If SostObj = SostDataObj.DefiniranNov Then
            sImeDok = MojTipDok.ImeDok
        End If

        RaiseEvent DodeliOdObj(sImeOE, sImeDok, sImeKom, sImeKto, sImeVal, "")

        Return bVratiSoGreska
    End Function

    ''' <summary>
    ''' Clears the number through the field, not the Broj_dok setter, so no reload is triggered. The
    ''' record is then marked Nedefiniran.
    ''' </summary>
    Private Sub SrediBroj()
        If Broj_dok <> "" Then
            bBrDok = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    ''' <summary>
    ''' Returns the last number from MojBrDok plus one, for example "41" gives "42". It returns "1"
    ''' when none is found, and "" while the unit or document code is missing.
    ''' </summary>
    Public Function SledenBroj() As String
        If Not KompletenKluc(False) Then
            Return ""
        End If

        With MojBrDok
            .Sifra_OE = bSifOE
            .Sifra_Dok = bSifDok
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing) Then
                SledenBroj = (Konv.TxtVoInt(.Broj_Dok) + 1)
            Else : SledenBroj = "1"
            End If
        End With

    End Function

    ''' <summary>
    ''' A changed unit clears the number through SrediBroj, so a number never carries over to
    ''' another unit.
    ''' </summary>
    Public Property Sifra_OE As String
        Get
            Return bSifOE
        End Get
        Set(ByVal Value As String)
            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bSifOE Then
                bSifOE = sNovaSif
                SrediBroj()
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The type is checked first. If it fails, the new code is kept, but the number and state are
    ''' left as they were. The message, or "" on success, is written to the status panel of
    ''' modPrv.oForm, which also clears an earlier message.
    ''' </summary>
    Public Property Sifra_Dok As String
        Get
            Return bSifDok
        End Get
        Set(ByVal Value As String)

            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bSifDok Then
                bSifDok = sNovaSif
                '//
                '//ova ti e soodvetnik na setup
                '//
                Dim tempPoraka As String = ProveriTipDok(bSifDok)
                If tempPoraka = "" Then
                    SrediBroj()
                    If KompletenKluc(True) Then
                        SebePodigni()
                    End If
                End If
                modPrv.oForm.staPrv.Panels(1).Text = tempPoraka
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning a number that completes the key loads that record through SebePodigni.
    ''' </summary>
    Public Property Broj_dok As String
        Get
            Return bBrDok
        End Get
        Set(ByVal Value As String)
            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bBrDok Then
                bBrDok = sNovaSif
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    Public Property Brojdok As String
        Get
            Return bExtBrDok
        End Get
        Set(ByVal Value As String)
            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bExtBrDok Then
                bExtBrDok = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Nal As String
        Get
            Return bSifNal
        End Get
        Set(ByVal Value As String)
            If Value <> bSifNal Then
                bSifNal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' VidiNalog validates the new number and, for a valid order, also updates bDatNal and
    ''' bPredlDatNaDok. When bProvFin is False, any value is accepted. On failure, bBrNal is already
    ''' 0, so the recursive assignment sees no change and returns at once.
    ''' </summary>
    Public Property Broj_Nal As Integer
        Get
            Return bBrNal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrNal Then
                If VidiNalog(bSifNal, Value) = "" Then
                    bBrNal = Value
                Else
                    bBrNal = 0
                    Broj_Nal = 0 '// ovaa 0 e zatoa sto pravime exit od nizata a
                    '//ne menuvame nesto
                End If
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the number without VidiNalog, so the order date and suggested date stay as they were.
    ''' </summary>
    Public Property Broj_Nal_BezProv() As Integer
        Get
            Return bBrNal
        End Get

        Set(ByVal Value As Integer)
            If Value <> bBrNal Then
                bBrNal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Nal As Date
        Get
            Return bDatNal
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatNal Then

                bDatNal = Value
                ObrabCepnat(True)

            End If
        End Set
    End Property

    ''' <summary>
    ''' The account's DevZatvDen is taken before the account is stored, and only when the parameter
    ''' is "D" and the account exists. Otherwise bDevZatvDen keeps its value.
    ''' </summary>
    Public Property Kto As String
        Get
            Return bKto
        End Get
        Set(ByVal Value As String)

            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bKto Then
                If TekParam.ImaDenZatvNaDevKonta = "D" AndAlso sNovaSif <> "" Then
                    Dim NovaAnal As New BazaAnal

                    Dim NasaGreska As New Greski
                    If (NovaAnal.Podigni(sNovaSif, PodigniOpcii.Postoecki, NasaGreska)) Then
                        bDevZatvDen = NovaAnal.DevZatvDen
                    End If
                End If
                bKto = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same as Kto but without the account lookup, so bDevZatvDen is not updated.
    ''' </summary>
    Public Property Kto_Anal() As String
        Get
            Return bKto
        End Get

        Set(ByVal Value As String)
            Dim sNovaSif As String = Trim(Value)

            If sNovaSif <> bKto Then
                bKto = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not call ObrabCepnat, although it alters how SmestiStavki and DodatnoNov
    ''' compute amounts.
    ''' </summary>
    Public Property DevZatvDen() As String
        Get
            Return bDevZatvDen
        End Get

        Set(ByVal Value As String)
            bDevZatvDen = Value

        End Set
    End Property

    Public Property Kto_Kontra As String
        Get
            Return bKtoKontra
        End Get
        Set(ByVal Value As String)
            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bKtoKontra Then
                bKtoKontra = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SifraZa As String
        Get
            Return bSifZa
        End Get
        Set(ByVal Value As String)

            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bSifZa Then
                bSifZa = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property TipDok As String
        Get
            Return bTDTipDok
        End Get
    End Property

    Public Property Sifra_Kup As String
        Get
            Return bSifKom
        End Get
        Set(ByVal Value As String)

            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bSifKom Then
                bSifKom = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dolzi and Pobaruva write the field directly, without ObrabCepnat and without clearing the
    ''' other side.
    ''' </summary>
    Public Property Dolzi As Decimal
        Get
            Return bDolzi
        End Get
        Set(ByVal Value As Decimal)
            bDolzi = Value
        End Set
    End Property

    Public Property Pobaruva As Decimal
        Get
            Return bPobar
        End Get
        Set(ByVal Value As Decimal)
            bPobar = Value
        End Set
    End Property

    ''' <summary>
    ''' Types (1,1) and (2,2) put the amount on the bDolzi side, and all others on the bPobar side.
    ''' The other side is zeroed. For currency types, the plain amount is derived and rounded, for
    ''' example 100 * 61.555 = 6155.50. ObrabCepnat is called before the assignment, and only if the
    ''' amount being set differs.
    ''' </summary>
    Public WriteOnly Property Iznos As Decimal
        Set(ByVal Value As Decimal)
            If ((bTDSifZa = "1" AndAlso bTDTipDok = "1") OrElse (bTDSifZa = "2" AndAlso bTDTipDok = "2")) Then
                If bTDDev = "D" Then
                    If Not (bDevDolzi = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDevDolzi = Value
                    bDevPobar = 0
                    bDolzi = Math.Round(bDevDolzi * bKurs, 2)
                    bPobar = 0
                Else
                    If Not (bDolzi = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDolzi = Value
                    bPobar = 0
                    bDevPobar = 0
                    bDevDolzi = 0
                End If
            Else
                If bTDDev = "D" Then
                    If Not (bDevPobar = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDevPobar = Value
                    bDevDolzi = 0
                    bDolzi = 0
                    bPobar = Math.Round(bDevPobar * bKurs, 2)
                Else
                    If Not (bPobar = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDolzi = 0
                    bPobar = Value
                    bDevPobar = 0
                    bDevDolzi = 0
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same side rule as Iznos, but for currency types bDolzi and bPobar are left as they were.
    ''' DenIznosOdDev can then set them directly.
    ''' </summary>
    Public WriteOnly Property IznosPoNovo As Decimal
        Set(ByVal Value As Decimal)
            If ((bTDSifZa = "1" AndAlso bTDTipDok = "1") OrElse (bTDSifZa = "2" AndAlso bTDTipDok = "2")) Then
                If bTDDev = "D" Then
                    If Not (bDevDolzi = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDevDolzi = Value
                    bDevPobar = 0
                Else
                    If Not (bDolzi = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDolzi = Value
                    bPobar = 0
                    bDevPobar = 0
                    bDevDolzi = 0
                End If
            Else
                If bTDDev = "D" Then
                    If Not (bDevPobar = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDevPobar = Value
                    bDevDolzi = 0
                Else
                    If Not (bPobar = Value) Then
                        ObrabCepnat(True)
                    End If
                    bDolzi = 0
                    bPobar = Value
                    bDevPobar = 0
                    bDevDolzi = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the plain amount on the side chosen by the same rule as Iznos, without ObrabCepnat.
    ''' </summary>
    Public WriteOnly Property DenIznosOdDev As Decimal
        Set(ByVal Value As Decimal)
            If ((bTDSifZa = "1" AndAlso bTDTipDok = "1") OrElse (bTDSifZa = "2" AndAlso bTDTipDok = "2")) Then
                bDolzi = Value
                bPobar = 0
            Else
                bDolzi = 0
                bPobar = Value
            End If
        End Set
    End Property

    Public Property PlatDolzi As Decimal
        Get
            Return bPlatDolzi
        End Get
        Set(ByVal Value As Decimal)
            Dim DVPD As Decimal = Value
            If DVPD <> bPlatDolzi Then
                bPlatDolzi = DVPD
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PlatPobar As Decimal
        Get
            Return bPlatPobar
        End Get
        Set(ByVal Value As Decimal)
            Dim DVPD As Decimal = Value
            If DVPD <> bPlatPobar Then
                bPlatPobar = DVPD
                ObrabCepnat(True)
            End If
        End Set
    End Property

    '///////////////////////////////////////////DEVIZNI IZNOSI

    Public ReadOnly Property Dev_Dolzi As Decimal
        Get
            Return bDevDolzi
        End Get
    End Property

    Public ReadOnly Property Dev_Pobaruva As Decimal
        Get
            Return bDevPobar
        End Get
    End Property

    Public Property DevIznos As Decimal
        Get
        End Get
        Set(ByVal Value As Decimal)

            ' Sets only the currency amounts, on the side chosen as in Iznos, and leaves bDolzi
            ' and bPobar unchanged.
            If ((bTDSifZa = "1" AndAlso bTDTipDok = "1") OrElse (bTDSifZa = "2" AndAlso bTDTipDok = "2")) Then
                If Not (bDevDolzi = Value) Then
                    ObrabCepnat(True)
                End If
                bDevDolzi = Value
                bDevPobar = 0
            Else
                If Not (bDevPobar = Value) Then
                    ObrabCepnat(True)
                End If
                bDevDolzi = 0
                bDevPobar = Value
            End If
        End Set
    End Property
    Public Property Dev_Plat_Dol As Decimal
        Get
            Return bDevPlatDol
        End Get
        Set(ByVal Value As Decimal)
            Dim DVPD As Decimal = Value
            If DVPD <> bDevPlatDol Then
                bDevPlatDol = DVPD
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Dev_Plat_Pob As Decimal
        Get
            Return bDevPlatPob
        End Get
        Set(ByVal Value As Decimal)
            Dim DVPD As Decimal = Value
            If DVPD <> bDevPlatPob Then
                bDevPlatPob = DVPD
                ObrabCepnat(True)
            End If
        End Set
    End Property

    '/////////////////////////////////////////

    Public Property Kurs As Decimal
        Get
            Return bKurs
        End Get
        Set(ByVal Value As Decimal)
            ' A new rate recomputes both plain amounts without rounding, unlike Iznos. For
            ' example, 100 at 61.555 gives 6155.5.
            If Value <> bKurs Then
                bKurs = Value
                bDolzi = bDevDolzi * bKurs
                bPobar = bDevPobar * bKurs
                ObrabCepnat(True)
            End If
        End Set
    End Property 'bKurs

    Public Property KursPoNovo As Decimal
        Get
            Return bKurs
        End Get
        Set(ByVal Value As Decimal)
            ' Changes only the rate. The plain amounts keep their values.
            If Value <> bKurs Then
                bKurs = Value
                ObrabCepnat(True)
            End If
        End Set

    End Property 'bKurs

    Public Property KojaVal As String
        Get
            Return bKojaVal
        End Get
        Set(ByVal Value As String)

            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bKojaVal Then
                bKojaVal = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_pat As String
        Get
            Return bSifPat
        End Get
        Set(ByVal Value As String)
            If Value <> bSifPat Then
                bSifPat = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Dok As Date
        Get
            Return bDatDok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatDok Then

                bDatDok = Value
                ObrabCepnat(True)

            End If
        End Set
    End Property

    Public Property Danok1 As Decimal
        Get
            Return bDanok1
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bDanok1 Then
                bDanok1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Danok2 As Decimal
        Get
            Return bDanok2
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bDanok2 Then
                bDanok2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Rok As Integer
        Get
            Return bRok
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRok Then
                bRok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)

            Dim sNovaSif As String = Trim(Value)
            If sNovaSif <> bOpis Then
                bOpis = sNovaSif
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Datum_Vnes As Date
        Get
            Return bDatVnes
        End Get

    End Property

    Public ReadOnly Property Datum_Izm() As Date
        Get
            Return bDatIzm
        End Get

    End Property

    Public ReadOnly Property Sifra_Oper() As Integer
        Get
            Return bSifOper
        End Get

    End Property

    Public ReadOnly Property Sifra_OpIz() As Integer
        Get
            Return bSifOpiz
        End Get
    End Property

    ''' <summary>
    ''' Nothing clears the list without calling ObrabCepnat. Otherwise the array is reallocated only
    ''' when the count differs, the elements are assigned one by one, and ObrabCepnat is called
    ''' every time.
    ''' </summary>
    Public Property StavkiZatv As FinZatv()
        Get
            Return bStZatv
        End Get
        Set(ByVal Stavki() As FinZatv)
            If Stavki Is Nothing Then
                bStZatv = Nothing
            Else
                Dim i As Integer, iDimDo As Integer
                iDimDo = UBound(Stavki)
                If bStZatv Is Nothing OrElse Stavki.Length <> bStZatv.Length Then
                    ReDim bStZatv(iDimDo)
                End If
                For i = 0 To iDimDo
                    bStZatv(i) = Stavki(i)
                Next
                ObrabCepnat(True)

            End If

        End Set
    End Property

    Public Property Odnadvor As String
        Get
            Return bOdnadvor
        End Get
        Set(ByVal Value As String)
            If Value <> bOdnadvor Then
                bOdnadvor = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_kalk As Integer
        Get
            Return bBrojKalk
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrojKalk Then
                bBrojKalk = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_DokDK As String
        Get
            Return bSifDokDK
        End Get
        Set(ByVal Value As String)
            If Value <> bSifDokDK Then
                bSifDokDK = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TipDevKalk As String
        Get
            Return bTipDevKalk
        End Get
        Set(ByVal Value As String)
            If Value <> bTipDevKalk Then
                bTipDevKalk = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the incoming array first, then assigns only the elements that differ by Equals.
    ''' ObrabCepnat is called once per changed element, and not at all when nothing differs.
    ''' </summary>
    Public Property DevCar As StavkiFakt()
        Get
            Return bStavkiCar
        End Get
        Set(ByVal sitefakt() As StavkiFakt)
            Dim i, iUB As Integer
            Dim OdKoj() As StavkiFakt
            iUB = UBound(sitefakt)
            ReDim OdKoj(iUB)
            Array.Copy(sitefakt, OdKoj, iUB + 1)
            If bStavkiCar Is Nothing OrElse OdKoj.Length <> bStavkiCar.Length Then
                ReDim bStavkiCar(iUB)
            End If
            For i = 0 To iUB
                If Not OdKoj(i).Equals(bStavkiCar(i)) Then
                    bStavkiCar(i) = OdKoj(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property


    ''' <summary>
    ''' Same element-wise update as DevCar. Nothing clears the list without calling ObrabCepnat.
    ''' </summary>
    Public Property StaOdobr As StaFinOdobr()
        Get
            Return bStaOdobr
        End Get
        Set(ByVal staodobri() As StaFinOdobr)
            If staodobri Is Nothing Then
                bStaOdobr = Nothing
            Else

                Dim i, iUB As Integer
                Dim OdKoj() As StaFinOdobr
                iUB = UBound(staodobri)
                ReDim OdKoj(iUB)
                Array.Copy(staodobri, OdKoj, iUB + 1)
                If bStaOdobr Is Nothing OrElse OdKoj.Length <> bStaOdobr.Length Then
                    ReDim bStaOdobr(iUB)
                End If
                For i = 0 To iUB
                    If Not OdKoj(i).Equals(bStaOdobr(i)) Then
                        bStaOdobr(i) = OdKoj(i)
                        ObrabCepnat(True)
                    End If
                Next


            End If

        End Set
    End Property


    Public ReadOnly Property AnID As Integer
        Get
            Return bANID
        End Get
    End Property


    Public Property Sifra_Nivo As String
        Get
            Return bNivo
        End Get
        Set(ByVal Value As String)
            If Value <> bNivo Then
                bNivo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' DrugoReset sets this back to True.
    ''' </summary>
    Public WriteOnly Property ProveriGLK As Boolean
        Set(ByVal Value As Boolean)

            bProvFin = Value

        End Set
    End Property

    Public WriteOnly Property ProveriZatv As Boolean
        Set(ByVal Value As Boolean)
            bProvZatv = Value
        End Set
    End Property


    Public Property MaxObidi As Integer
        Get
            Return bMaxObidi
        End Get
        Set(ByVal Value As Integer)
            bMaxObidi = Value
        End Set
    End Property


    ''' <summary>
    ''' "OD" turns on saving, deleting and loading approval rows. "DK" exempts "Odnadvor" records
    ''' from VoRed's amount and rate check.
    ''' </summary>
    Public Property OdKojaMaska As String
        Get
            Return bOdKojaMaska

        End Get
        Set(ByVal Value As String)
            bOdKojaMaska = Value

        End Set
    End Property

    ''' <summary>
    ''' Read by SmestiStavki, so it must be set before the open items are loaded.
    ''' </summary>
    Public Property ZatvFinEdnaOE As String
        Get
            Return bZatvFinEdnaOE

        End Get
        Set(ByVal Value As String)
            bZatvFinEdnaOE = Value

        End Set
    End Property

    Public Property SlobText As String

        Get
            Return bSlobText

        End Get
        Set(ByVal Value As String)
            If Value <> bSlobText Then
                bSlobText = Value.Trim
                ObrabCepnat(True)
            End If

        End Set
    End Property
    Public Property Sifra_Div As String

        Get
            Return bSifra_Div
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_Div Then
                bSifra_Div = Value.Trim()
                ObrabCepnat(True)
            End If

        End Set
    End Property


    Public ReadOnly Property FixTekstKoi As String
        Get


            Return bFixTekstKoi

        End Get

    End Property

    Public ReadOnly Property OdmaKP As Integer  'Odmaterias Kontra Konto
        Get


            Return bOdmaKP

        End Get

    End Property


    Public ReadOnly Property PredlDatNaDok As String
        Get

            Return bPredlDatNaDok

        End Get

    End Property


    Public Property IzmeniSkrateno As String
        Get
            Return bIzmeniSkrateno
        End Get
        Set(ByVal Value As String)
            bIzmeniSkrateno = Value
        End Set
    End Property


    Public WriteOnly Property TDPodrZatvPoDatDok As String()


        Set(ByVal Value As String())
            bTDPodr = Value
        End Set

    End Property

    Public Property PodgniSamoZatvStav As String
        Get
            Return bPodgniSamoZatvStav
        End Get
        Set(ByVal Value As String)

            bPodgniSamoZatvStav = Value
        End Set
    End Property

    Public Property DanokNeOdb() As Decimal

        Get
            Return bDanokNeOdb
        End Get

        Set(ByVal Value As Decimal)
            If Value <> bDanokNeOdb Then
                bDanokNeOdb = Value
                ObrabCepnat(True)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Writes only the non-zero matched amounts of acTekDenZatv against wAnId through
    ''' sp_ZacuvajZatDen. Nothing counts as nothing to write and returns True. The command has no
    ''' transaction, so rows written before a failure stay. The error is shown and the method
    ''' returns False.
    ''' </summary>
    Public Overloads Shared Function ZacuvajSamoAnZatvDenarski(ByVal wAnId As Integer, ByVal acTekDenZatv() As FinZatv) As Boolean

        If acTekDenZatv Is Nothing Then
            Return True
        End If

        Dim NovCmd As New SqlCommand()

        Try
            Dim i As Integer

            With NovCmd
                For i = 0 To UBound(acTekDenZatv)
                    If acTekDenZatv(i).IznZaZatv <> 0 Then
                        .CommandText = "sp_ZacuvajZatDen"
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@AnId1", wAnId))
                        .Parameters.Add(New SqlParameter("@AnId2", acTekDenZatv(i).AnID))
                        .Parameters.Add(New SqlParameter("@Iznos", acTekDenZatv(i).IznZaZatv))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
