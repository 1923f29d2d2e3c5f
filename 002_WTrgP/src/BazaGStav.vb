''' <summary>
''' Represents one GStav row, keyed by bGStID, together with its AvtVrski link rows in bStVrski and
''' one BazaFinDok per link in MoiFinDok, which is kept at the same index. A load runs
''' sp_PodigniGStav and copies the row into the b* fields through Smesti. PodigniDodatno then
''' refreshes the account flags, reads the link rows and loads a document for each of them. A save
''' sends the fields through ParamNov or ParamIzm. DodatnoNov, DodatnoIzm and DodatnoBrisi then
''' write or remove the links and their documents on the same command and transaction. The Shared
''' functions write rows straight from a GStavUI or from plain values over the shared connection cn,
''' without using any instance state.
''' </summary>
Public Class BazaGStav
    Inherits BazaOpstObj

    ''' <summary>
    ''' DodeliOdObj is raised by DrugoReset and by DodatnoRaise, so a listener can re-read the
    ''' fields after a reset.
    ''' </summary>
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    ''' <summary>
    ''' With the default "N", PodigniDodatno keeps only link rows whose DaliKupuv is "D" or "K". Any
    ''' other value keeps every row that sp_PodigniAvtVrski returns.
    ''' </summary>
    Dim bDaliPodigniSiteVrski As String = "N"
    Dim bGStID As Integer
    Dim bSifra_Nal As String
    Dim bBroj_Nal As String
    Dim bDatum_Nal As Date
    Dim bDatum_Dok As Date
    Dim bSifra_OE As String
    Dim bFDrugo1 As String
    Dim bFDrugo2 As String
    Dim bFDrugo3 As String
    Dim bKto_Anal As String
    Dim bDolzi As Decimal
    Dim bPobaruva As Decimal
    Dim bDev_Dolzi As Decimal
    Dim bDev_Pobaruva As Decimal
    Dim bKurs As Decimal
    Dim bKojaVal As String
    Dim bStr_Kto As String
    Dim bBazna_Dolzi As Decimal
    Dim bBazna_Pobaruva As Decimal
    Dim bOdKade As String
    Dim bSts_Kniz As String
    Dim bKolkuVrski As Integer
    Dim bRbrNalog As String
    Dim bOpis As String
    Dim bOpis2 As String
    Dim bDatum_Vnes As Date
    Dim bDatum_Izm As Date
    Dim bSifra_Oper As String
    Dim bSifra_OpIz As String
    Dim bSifra_Div As String
    Dim bFDrugo4 As String
    Dim bFDrugo5 As String
    Dim bFGrOrg As String
    Dim bFDr1Kluc As String
    Dim bFDr2Kluc As String
    Dim bFDr3Kluc As String
    Dim bFDr4Kluc As String
    Dim bFDr5Kluc As String
    Dim bFGrKluc As String

    ''' <summary>
    ''' When False, VidiParamKonto returns at once, and DaliDev, DaliKup and DaliOrg keep whatever
    ''' values they had.
    ''' </summary>
    Dim bGledajParamKto As Boolean = True
    ''' <summary>
    ''' These three flags are copied from the BazaAnal loaded for bKto_Anal, and only when that load
    ''' succeeds.
    ''' </summary>
    Dim bDaliOrg As String
    Dim bDaliKup As String
    Dim bDaliDev As String

    ''' <summary>
    ''' Link rows. After PodigniDodatno this is Nothing when no row was kept. DrugoReset leaves an
    ''' empty array instead, and the UBound loops run zero times over it.
    ''' </summary>
    Dim bStVrski() As GStavVrski

    Dim MoiFinDok() As BazaFinDok

    Public Overrides Function InternoIme() As String
        Return "GStav"
    End Function

    Protected Overrides Sub KlucReset()
        bGStID = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key arrives as text and is converted with Konv.TxtVoInt before it is stored.
        bGStID = Konv.TxtVoInt(Sifra)
    End Sub

    ''' <summary>
    ''' Clears every data field but leaves the key alone. Both dates are set to today rather than to
    ''' an empty value. The links and documents are dropped, and the account lookup is switched back
    ''' on. DodeliOdObj is raised last, so listeners see the fields already cleared.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifra_Nal = ""
        bBroj_Nal = ""
        bDatum_Nal = Date.Today.Date
        bDatum_Dok = Date.Today.Date
        bSifra_OE = ""
        bFDrugo1 = ""
        bFDrugo2 = ""
        bFDrugo3 = ""
        bKto_Anal = ""
        bDolzi = 0
        bPobaruva = 0
        bDev_Dolzi = 0
        bDev_Pobaruva = 0
        bKurs = 0
        bKojaVal = ""
        bStr_Kto = ""
        bBazna_Dolzi = 0
        bBazna_Pobaruva = 0
        bOdKade = ""
        bSts_Kniz = ""
        bKolkuVrski = 0
        bRbrNalog = ""
        bOpis = ""
        bOpis2 = ""
        bDatum_Vnes = Date.Today
        bDatum_Izm = Date.Today
        bSifra_Oper = ""
        bSifra_OpIz = ""
        bSifra_Div = ""
        bFDrugo4 = ""
        bFDrugo5 = ""
        bFGrOrg = ""
        bFDr1Kluc = ""
        bFDr2Kluc = ""
        bFDr3Kluc = ""
        bFDr4Kluc = ""
        bFDr5Kluc = ""
        bFGrKluc = ""

        ' ReDim to -1 gives a zero-length array, not Nothing. DodatnoNov's Is Nothing check
        ' therefore passes, and its loop from 0 to -1 does nothing.
        ReDim bStVrski(-1)
        MoiFinDok = Nothing
        bGledajParamKto = True
        bDaliOrg = ""
        bDaliKup = ""
        bDaliDev = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGStav"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    ''' <summary>
    ''' An update becomes a delete of the row when nothing is left on it.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' All four parts must hold, and And evaluates every one of them. For example, Dolzi 0,
            ' Pobaruva 0, bStVrski Nothing and KolkuVrski 0 give sp_BrisiGStav. The same values
            ' with KolkuVrski 1 give SP_IzmeniGStav. An empty array left by DrugoReset is not
            ' Nothing, so it leads to the update.
            If bDolzi = 0 And bPobaruva = 0 And bStVrski Is Nothing And bKolkuVrski < 1 Then
                .CommandText = "sp_BrisiGStav"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
            Else
                .CommandText = "SP_IzmeniGStav"
                ParamOpst(MojCmd, False)
            End If
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal GStId As Boolean)

        With MojCmd
            .Parameters.Clear()
            ' Convert.ToInt32 throws FormatException on an empty or non-numeric string. Sifra_Nal
            ' and Broj_Nal must therefore hold digits before a save. RbrNalog goes through
            ' Konv.TxtVoInt instead.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", Convert.ToInt32(bSifra_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", Convert.ToInt32(bBroj_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", bDatum_Nal))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", bDatum_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(bSifra_OE = "", DBNull.Value, bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@FDrugo1", IIf(bFDrugo1 = "", DBNull.Value, bFDrugo1)))
            .Parameters.Add(New SqlClient.SqlParameter("@FDrugo2", IIf(bFDrugo2 = "", DBNull.Value, bFDrugo2)))
            .Parameters.Add(New SqlClient.SqlParameter("@FDrugo3", IIf(bFDrugo3 = "", DBNull.Value, bFDrugo3)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", bKto_Anal))
            .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", bDolzi))
            .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", bPobaruva))
            .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", bDev_Dolzi))
            .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", bDev_Pobaruva))
            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", IIf(bKojaVal = "", DBNull.Value, bKojaVal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(bStr_Kto = "", DBNull.Value, bStr_Kto)))
            .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Dolzi", bBazna_Dolzi))
            .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Pobaruva", bBazna_Pobaruva))
            .Parameters.Add(New SqlClient.SqlParameter("@OdKade", bOdKade))
            .Parameters.Add(New SqlClient.SqlParameter("@Sts_Kniz", bSts_Kniz))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuVrski", bKolkuVrski))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrNalog", Konv.TxtVoInt(bRbrNalog)))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis2", bOpis2))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(bSifra_Div = "", DBNull.Value, bSifra_Div)))
            If GStId Then
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", SqlDbType.Int))
                .Parameters("@GStID").Direction = ParameterDirection.Output
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
            End If
            ' FDrugo4, FDrugo5, FGrOrg and the *Kluc keys are added only when they are non-empty.
            ' When empty, the procedure receives no parameter at all, unlike FDrugo1 to FDrugo3,
            ' which always send DBNull.
            If Konv.ObjVoStr(bFDrugo4) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDrugo4", IIf(bFDrugo4 = "", DBNull.Value, bFDrugo4)))
            End If
            If Konv.ObjVoStr(bFDrugo5) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDrugo5", IIf(bFDrugo5 = "", DBNull.Value, bFDrugo5)))
            End If
            If Konv.ObjVoStr(bFGrOrg) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FGrOrg", IIf(bFGrOrg = "", DBNull.Value, bFGrOrg)))
            End If
            If Konv.ObjVoStr(bFDr1Kluc) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDr1_Kluc", bFDr1Kluc))
            End If
            If Konv.ObjVoStr(bFDr2Kluc) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDr2_Kluc", bFDr2Kluc))
            End If
            If Konv.ObjVoStr(bFDr3Kluc) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDr3_Kluc", bFDr3Kluc))
            End If
            If Konv.ObjVoStr(bFDr4Kluc) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDr4_Kluc", bFDr4Kluc))
            End If
            If Konv.ObjVoStr(bFDr5Kluc) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FDr5_Kluc", bFDr5Kluc))
            End If
            If Konv.ObjVoStr(bFGrKluc) <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@FGr_Kluc", bFGrKluc))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Saves or matches a row through SP_ZacuvajProveriGStav, using the order header arguments and
    ''' the values in TekGStavUI. It returns True only when the procedure's return code is 0, and it
    ''' passes the resulting id back through GStID. Any exception is caught, its message goes to
    ''' GreskaTekst, and the function returns False. VoTrans may be Nothing, in which case the
    ''' command runs outside any transaction.
    ''' </summary>
    Public Shared Function ZacuvajProveriGstav(ByVal TekGStavUI As GStavUI, ByVal SifNal As String,
                                               ByVal BrNal As String, ByVal DatNal As Date, ByRef GStID As Integer,
                                               ByVal VoTrans As SqlClient.SqlTransaction, ByRef GreskaTekst As String,
                                               ByVal MoraNovaGStav As String, ByVal OpcZaDivizii As String,
                                               ByVal wZaGstAnDiv() As obrKniz.ZaGstAnDiv) As Boolean

        Dim TmpDok As Boolean = False
        Dim NovCmd As New SqlClient.SqlCommand
        Dim I As Integer
        Try
            With NovCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajProveriGStav"
                .Connection = cn
                If Not VoTrans Is Nothing Then
                    .Transaction = VoTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", Convert.ToInt32(SifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", Convert.ToInt32(BrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", DatNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", TekGStavUI.sDatum_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@RbrNalog", TekGStavUI.sRbrNalog))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(TekGStavUI.sSifra_OE = "", DBNull.Value, TekGStavUI.sSifra_OE)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", TekGStavUI.sKto_Anal))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", IIf(TekGStavUI.sKojaVal = "", DBNull.Value, TekGStavUI.sKojaVal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", TekGStavUI.sDolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", TekGStavUI.sPobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", TekGStavUI.sDev_Dolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", TekGStavUI.sDev_Pobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(TekGStavUI.sStr_Kto = "", DBNull.Value, TekGStavUI.sStr_Kto)))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", TekGStavUI.sOpis))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis2", TekGStavUI.sOpis2))
                .Parameters.Add(New SqlClient.SqlParameter("@MoraGStav", MoraNovaGStav))
                ' Sifra_Div is sent on the row only for options "G", "N" and "O". For "D" and "T"
                ' the division goes into separate sp_ZacuvajGstAnDiv rows after the main call.
                If OpcZaDivizii = "G" OrElse OpcZaDivizii = "N" OrElse OpcZaDivizii = "O" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(TekGStavUI.sSifra_Div = "", DBNull.Value, TekGStavUI.sSifra_Div)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", SqlDbType.Int))
                .Parameters("@GStID").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)) 'se kreira parametar
                ' A ReturnValue parameter receives the procedure's RETURN code. Here 0 means
                ' success, and any other value makes the function return False.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    TmpDok = True
                End If
                ' GStID is read from the output whatever the return code was, so callers should
                ' check the Boolean result before using the id.
                GStID = Convert.ToInt32(.Parameters("@GStID").Value)
                If OpcZaDivizii = "D" OrElse OpcZaDivizii = "T" Then
                    ' With no split array, or an empty one, one division row carries the whole
                    ' amounts. For example, sSifra_Div "07" with Dolzi 100 writes one row for "07"
                    ' with 100. A blank or all-space sSifra_Div writes nothing.
                    If wZaGstAnDiv Is Nothing OrElse UBound(wZaGstAnDiv) < 0 Then
                        If TekGStavUI.sSifra_Div.Trim <> "" Then
                            .CommandText = "sp_ZacuvajGstAnDiv"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@GstID", GStID))
                            ' An AnID of 0 is sent as DBNull. Any other value, including a
                            ' negative one, is sent as it is.
                            .Parameters.Add(New SqlClient.SqlParameter("@AnID", IIf(TekGStavUI.sAnID = 0, DBNull.Value, TekGStavUI.sAnID)))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", TekGStavUI.sSifra_Div))
                            .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", TekGStavUI.sDolzi))
                            .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", TekGStavUI.sPobaruva))
                            .Parameters.Add(New SqlClient.SqlParameter("@DokrID", TekGStavUI.sDokrID))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(TekGStavUI.sSifra_TrosM = "", DBNull.Value, TekGStavUI.sSifra_TrosM)))
                            .ExecuteNonQuery()
                        End If
                    Else
                        ' Each array element writes one row with its own division and amounts.
                        ' AnID, DokrID and Sifra_TrosM come from TekGStavUI and are the same on
                        ' every row. The same command and transaction are reused, with the
                        ' parameters cleared each time.
                        For I = 0 To UBound(wZaGstAnDiv)
                            .CommandText = "sp_ZacuvajGstAnDiv"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@GstID", GStID))
                            .Parameters.Add(New SqlClient.SqlParameter("@AnID", IIf(TekGStavUI.sAnID = 0, DBNull.Value, TekGStavUI.sAnID)))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", wZaGstAnDiv(I).Sifra_Div))
                            .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", wZaGstAnDiv(I).Dolzi))
                            .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", wZaGstAnDiv(I).Pobaruva))
                            .Parameters.Add(New SqlClient.SqlParameter("@DokrID", TekGStavUI.sDokrID))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(TekGStavUI.sSifra_TrosM = "", DBNull.Value, TekGStavUI.sSifra_TrosM)))
                            .ExecuteNonQuery()
                        Next I
                    End If
                End If
            End With
        Catch ex As Exception
            GreskaTekst = ex.Message
            TmpDok = False
        End Try
        Return TmpDok
    End Function

    ''' <summary>
    ''' Same flow as ZacuvajProveriGstav, but it takes plain values instead of a GStavUI and calls
    ''' SP_ZacuvajProveriGStavSloboden. It writes no division rows. The id comes back through GStID,
    ''' and an exception's message goes to GreskaTekst.
    ''' </summary>
    Public Shared Function ZacuvajProveriGstavSlobodni(ByVal wSifNal As String, ByVal wBrNal As String, ByVal wDatNal As Date,
                                                       ByVal wRbrNal As Integer, ByVal wKto As String, ByVal wDatDok As Date,
                                                       ByVal wBrDok As String, ByVal wSifOe As String, ByVal wDolzi As Decimal,
                                                       ByVal wPobar As Decimal, ByVal wKojaVal As String, ByVal wDolziDev As Decimal,
                                                       ByVal wPobarDev As Decimal, ByVal wOpis As String, ByVal wOpis2 As String,
                                                       ByVal wStrKto As String, ByRef GStID As Integer,
                                                       ByVal VoTrans As SqlClient.SqlTransaction, ByRef GreskaTekst As String,
                                                       ByVal Zbirno As String) As Boolean

        Dim TmpDok As Boolean = False
        Dim NovCmd As New SqlClient.SqlCommand
        Try
            With NovCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajProveriGStavSloboden"
                .Connection = cn
                If Not VoTrans Is Nothing Then
                    .Transaction = VoTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", Convert.ToInt32(wSifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", Convert.ToInt32(wBrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", wDatNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", wDatDok))
                .Parameters.Add(New SqlClient.SqlParameter("@RbrNalog", wRbrNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(wSifOe = "", DBNull.Value, wSifOe)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", wKto))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", IIf(wKojaVal = "", DBNull.Value, wKojaVal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", wDolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", wPobar))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", wDolziDev))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", wPobarDev))
                .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(wStrKto = "", DBNull.Value, wStrKto)))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", wOpis))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis2", wOpis2))
                ' @Zbirno is sent only when the argument is "N". Any other value leaves the
                ' parameter out of the call.
                If Zbirno = "N" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Zbirno", Zbirno))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", SqlDbType.Int))
                .Parameters("@GStID").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)) 'se kreira parametar
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    TmpDok = True
                End If
                GStID = Convert.ToInt32(.Parameters("@GStID").Value)
            End With
        Catch ex As Exception
            GreskaTekst = ex.Message
        End Try
        Return TmpDok
    End Function

    ''' <summary>
    ''' Inserts a row directly through SP_ZacuvajGStav, the same procedure ParamNov uses, without
    ''' loading or changing any instance. OdKade is fixed to "S", Sts_Kniz to "N" and KolkuVrski to
    ''' 0. No *Kluc keys and no link rows are written.
    ''' </summary>
    Public Shared Function ZacuvajSamoGstav(ByVal TekGStavUI As GStavUI, ByVal SifNal As String,
                                            ByVal BrNal As String, ByVal DatNal As Date, ByRef GStID As Integer,
                                            ByVal VoTrans As SqlClient.SqlTransaction, ByRef GreskaTekst As String) As Boolean

        Dim TmpAvtVrski As Integer = 0
        Dim TmpDok As Boolean = False
        Dim NovCmd As New SqlClient.SqlCommand
        Try
            With NovCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajGStav"
                .Connection = cn
                If Not VoTrans Is Nothing Then
                    .Transaction = VoTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", Convert.ToInt32(SifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", Convert.ToInt32(BrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", DatNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", TekGStavUI.sDatum_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@RbrNalog", TekGStavUI.sRbrNalog))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(TekGStavUI.sSifra_OE = "", DBNull.Value, TekGStavUI.sSifra_OE)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", TekGStavUI.sKto_Anal))
                .Parameters.Add(New SqlClient.SqlParameter("@FDrugo1", IIf(TekGStavUI.sFDrugo1 = "", DBNull.Value, TekGStavUI.sFDrugo1)))
                .Parameters.Add(New SqlClient.SqlParameter("@FDrugo2", IIf(TekGStavUI.sFDrugo2 = "", DBNull.Value, TekGStavUI.sFDrugo2)))
                .Parameters.Add(New SqlClient.SqlParameter("@FDrugo3", IIf(TekGStavUI.sFDrugo3 = "", DBNull.Value, TekGStavUI.sFDrugo3)))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", IIf(TekGStavUI.sKojaVal = "", DBNull.Value, TekGStavUI.sKojaVal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kurs", TekGStavUI.sKurs))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", TekGStavUI.sDolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", TekGStavUI.sPobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", TekGStavUI.sDev_Dolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", TekGStavUI.sDev_Pobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Dolzi", TekGStavUI.sBazna_Dolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Pobaruva", TekGStavUI.sBazna_Pobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(TekGStavUI.sStr_Kto = "", DBNull.Value, TekGStavUI.sStr_Kto)))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", TekGStavUI.sOpis))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis2", TekGStavUI.sOpis2))
                .Parameters.Add(New SqlClient.SqlParameter("@OdKade", "S"))
                .Parameters.Add(New SqlClient.SqlParameter("@Sts_Kniz", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuVrski", TmpAvtVrski))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(TekGStavUI.sSifra_Div = "", DBNull.Value, TekGStavUI.sSifra_Div)))
                ' As in ParamOpst, these three fields are sent only when non-empty.
                If Konv.ObjVoStr(TekGStavUI.sFDrugo4) <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@FDrugo4", IIf(TekGStavUI.sFDrugo4 = "", DBNull.Value, TekGStavUI.sFDrugo4)))
                End If
                If Konv.ObjVoStr(TekGStavUI.sFDrugo5) <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@FDrugo5", IIf(TekGStavUI.sFDrugo5 = "", DBNull.Value, TekGStavUI.sFDrugo5)))
                End If
                If Konv.ObjVoStr(TekGStavUI.sFGrOrg) <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@FGrOrg", IIf(TekGStavUI.sFGrOrg = "", DBNull.Value, TekGStavUI.sFGrOrg)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", SqlDbType.Int))
                .Parameters("@GStID").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)) 'se kreira parametar
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    TmpDok = True
                End If
                GStID = Convert.ToInt32(.Parameters("@GStID").Value)
            End With
        Catch ex As Exception
            GreskaTekst = ex.Message
        End Try
        Return TmpDok
    End Function

    Protected Overrides Sub SmestiID(ByVal NovCmd As System.Data.SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        bGStID = Convert.ToInt32(NovCmd.Parameters("@GStID").Value)
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiGStav"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
        End With
    End Sub

    ''' <summary>
    ''' The only check made is that the object state is not Nedefiniran. In that case Poraka is set
    ''' and False is returned, and otherwise the result is True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Str As String
        Dim PorOd2 As String = resTek.GetStrRob("nevneseno")
        Dim PorPole As String = resTek.GetStrRob("pole")

        '1) Proverka na osnovno
        Str = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Str <> "" Then
            NasaGreska.Poraka = PorOd2 & PorPole & Str
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' DaliSifra False keeps the current key and copies only the data fields. A read error is shown
    ''' in a message box and then rethrown to the caller.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim TmpAnID As Integer = -1
        Try
            ' With DaliSifra False the current key is kept, so a row can be copied onto this
            ' object without changing its identity.
            If DaliSifra Then
                bGStID = Convert.ToInt32(sqlRead("GStID"))
            End If
            ' Sifra_Nal, Broj_Nal, Kto_Anal and both dates are read with Convert. A NULL date
            ' column throws InvalidCastException, which the catch shows and then rethrows. The
            ' other columns go through the Konv helpers.
            bSifra_Nal = Convert.ToString(sqlRead("Sifra_Nal")).Trim
            bBroj_Nal = Convert.ToString(sqlRead("Broj_Nal")).Trim
            ' Only the date part is kept, so any time of day stored in the column is dropped here.
            bDatum_Nal = Convert.ToDateTime(sqlRead("Datum_Nal")).Date
            bDatum_Dok = Convert.ToDateTime(sqlRead("Datum_Dok")).Date
            bSifra_OE = Konv.ObjVoStr(sqlRead("Sifra_OE")).Trim
            bFDrugo1 = Konv.ObjVoStr(sqlRead("FDrugo1")).Trim
            bFDrugo2 = Konv.ObjVoStr(sqlRead("FDrugo2")).Trim
            bFDrugo3 = Konv.ObjVoStr(sqlRead("FDrugo3")).Trim
            bKto_Anal = Convert.ToString(sqlRead("Kto_Anal")).Trim
            bDolzi = Konv.ObjVoDec(sqlRead("Dolzi"))
            bPobaruva = Konv.ObjVoDec(sqlRead("PObaruva"))
            bDev_Dolzi = Konv.ObjVoDec(sqlRead("Dev_Dolzi"))
            bDev_Pobaruva = Konv.ObjVoDec(sqlRead("Dev_Pobaruva"))
            bKurs = Konv.ObjVoDec(sqlRead("Kurs"))
            bKojaVal = Konv.ObjVoStr(sqlRead("KojaVal")).Trim
            bStr_Kto = Konv.ObjVoStr(sqlRead("Str_Kto")).Trim
            bBazna_Dolzi = Konv.ObjVoDec(sqlRead("Bazna_Dolzi"))
            bBazna_Pobaruva = Konv.ObjVoDec(sqlRead("Bazna_Pobaruva"))
            bOdKade = Konv.ObjVoStr(sqlRead("OdKade")).Trim
            bSts_Kniz = Konv.ObjVoStr(sqlRead("Sts_Kniz")).Trim
            bKolkuVrski = Konv.ObjVoInt(sqlRead("KolkuVrski"))
            bRbrNalog = Konv.ObjVoStr(sqlRead("RbrNalog")).Trim
            bOpis = Konv.ObjVoStr(sqlRead("Opis")).Trim
            bOpis2 = Konv.ObjVoStr(sqlRead("Opis2")).Trim
            bDatum_Vnes = Konv.ObjVoDate(sqlRead("Datum_Vnes"))
            bDatum_Izm = Konv.ObjVoDate(sqlRead("Datum_IZm"))
            bSifra_Oper = Konv.ObjVoStr(sqlRead("Sifra_Oper")).Trim
            bSifra_OpIz = Konv.ObjVoStr(sqlRead("Sifra_OpIz")).Trim
            bSifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div")).Trim
            bFDrugo4 = Konv.ObjVoStr(sqlRead("FDrugo4")).Trim
            bFDrugo5 = Konv.ObjVoStr(sqlRead("FDrugo5")).Trim
            bFGrOrg = Konv.ObjVoStr(sqlRead("FGrOrg")).Trim
            bFDr1Kluc = Konv.ObjVoStr(sqlRead("FDr1_Kluc")).Trim
            bFDr2Kluc = Konv.ObjVoStr(sqlRead("FDr2_Kluc")).Trim
            bFDr3Kluc = Konv.ObjVoStr(sqlRead("FDr3_Kluc")).Trim
            bFDr4Kluc = Konv.ObjVoStr(sqlRead("FDr4_Kluc")).Trim
            bFDr5Kluc = Konv.ObjVoStr(sqlRead("FDr5_Kluc")).Trim
            bFGrKluc = Konv.ObjVoStr(sqlRead("FGr_Kluc")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the account flags, then reads the link rows for bGStID into bStVrski. Rows are
    ''' filtered by DaliPodigniSiteVrski. One BazaFinDok is then added and loaded per kept row,
    ''' which keeps the two arrays index-aligned. DodajNovFinDok appends, so the alignment depends
    ''' on MoiFinDok starting out Nothing, as DrugoReset leaves it.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim NovCmd As New SqlClient.SqlCommand
        Dim I As Integer
        Dim TmpDolz As Integer = -1
        Dim TmpVel As Integer = 5
        ' The array starts with room for six rows, at indices 0 to 5. It grows by ten slots
        ' whenever a kept row would go past the end.
        ReDim bStVrski(TmpVel)

        VidiParamKonto()
        With NovCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniAvtVrski"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))

            Dim Sostoja As SqlClient.SqlDataReader = .ExecuteReader
            Dim TmpDoadiDodr As Integer
            Dim SoAnID As Integer
            Dim DokrID As Integer
            Dim TmpKup As String
            While Sostoja.Read
                TmpKup = Sostoja("DaliKupuv").ToString
                If (TmpKup = "D" OrElse TmpKup = "K" _
                 OrElse DaliPodigniSiteVrski <> "N") Then
                    TmpDolz += 1
                    ' Example with eight kept rows. The seventh makes TmpDolz 6, which is greater
                    ' than 5, so TmpVel becomes 15 and the array grows to 0..15. After the loop,
                    ' TmpDolz is 7 and the array is cut back to 0..7.
                    If TmpDolz > TmpVel Then
                        TmpVel += 10
                        ReDim Preserve bStVrski(TmpVel)
                    End If
                    TmpDoadiDodr = TmpDolz

                    SoAnID = Konv.ObjVoInt(Sostoja("AnID"))
                    DokrID = Konv.ObjVoInt(Sostoja("DokrID"))

                    bStVrski(TmpDoadiDodr).sGStID = Convert.ToInt32(Sostoja("GStID"))
                    bStVrski(TmpDoadiDodr).sAnID = SoAnID
                    bStVrski(TmpDoadiDodr).sDokrId = DokrID
                    bStVrski(TmpDoadiDodr).sRbrNalog = Konv.ObjVoStr(Sostoja("RbrNalog")).Trim
                    bStVrski(TmpDoadiDodr).sDolzi = Konv.ObjVoDec(Sostoja("Dolzi"))
                    bStVrski(TmpDoadiDodr).sPobaruva = Konv.ObjVoDec(Sostoja("Pobaruva"))
                    bStVrski(TmpDoadiDodr).sDev_Dolzi = Konv.ObjVoDec(Sostoja("Dev_Dolzi"))
                    bStVrski(TmpDoadiDodr).sDev_Pobaruva = Konv.ObjVoDec(Sostoja("Dev_Pobaruva"))
                    bStVrski(TmpDoadiDodr).sBazna_Dolzi = Konv.ObjVoDec(Sostoja("Bazna_Dolzi"))
                    bStVrski(TmpDoadiDodr).sBazna_Pobaruva = Konv.ObjVoDec(Sostoja("Bazna_Pobaruva"))
                    bStVrski(TmpDoadiDodr).sSifra_Kup = Konv.ObjVoStr(Sostoja("Sifra_Kup")).Trim
                    bStVrski(TmpDoadiDodr).sImeKup = Konv.ObjVoStr(Sostoja("ImeKup")).Trim
                    bStVrski(TmpDoadiDodr).sBrojDok = Konv.ObjVoStr(Sostoja("BrojDok")).Trim
                    bStVrski(TmpDoadiDodr).sRok = Konv.ObjVoInt(Sostoja("Rok"))
                    ' The document date column depends on the ids. With no positive AnID and a
                    ' positive DokrID, DDatum_dok is used. For example, AnID 0 with DokrID 12
                    ' reads DDatum_dok, while AnID 5 reads Datum_dok.
                    If SoAnID < 1 And DokrID > 0 Then
                        bStVrski(TmpDoadiDodr).sDatumDok = Konv.ObjVoDate(Sostoja("DDatum_dok"))
                    Else
                        bStVrski(TmpDoadiDodr).sDatumDok = Konv.ObjVoDate(Sostoja("Datum_dok"))
                    End If
                    bStVrski(TmpDoadiDodr).sDanok1 = Konv.ObjVoDec(Sostoja("Danok1"))
                    bStVrski(TmpDoadiDodr).sDanok2 = Konv.ObjVoDec(Sostoja("Danok2"))
                    bStVrski(TmpDoadiDodr).sOpis = Konv.ObjVoStr(Sostoja("Opis")).Trim
                    bStVrski(TmpDoadiDodr).sKurs = Konv.ObjVoDec(Sostoja("Kurs"))
                    bStVrski(TmpDoadiDodr).sKojaVal = Konv.ObjVoStr(Sostoja("KojaVal")).Trim
                    bStVrski(TmpDoadiDodr).sSifra_Div = Konv.ObjVoStr(Sostoja("Sifra_Div"))
                    bStVrski(TmpDoadiDodr).sSifra_Pat = Konv.ObjVoStr(Sostoja("Sifra_Pat"))

                    ' The sSt* fields keep copies of the amounts as they were loaded, taken before
                    ' any later edit of the link.
                    bStVrski(TmpDoadiDodr).sStDolzi = bStVrski(TmpDoadiDodr).sDolzi
                    bStVrski(TmpDoadiDodr).sStPobaruva = bStVrski(TmpDoadiDodr).sPobaruva
                    bStVrski(TmpDoadiDodr).sStDev_Dolzi = bStVrski(TmpDoadiDodr).sDev_Dolzi
                    bStVrski(TmpDoadiDodr).sStDev_Pobaruva = bStVrski(TmpDoadiDodr).sDev_Pobaruva
                    bStVrski(TmpDoadiDodr).sStBazna_Dolzi = bStVrski(TmpDoadiDodr).sBazna_Dolzi
                    bStVrski(TmpDoadiDodr).sStBazna_Pobaruva = bStVrski(TmpDoadiDodr).sBazna_Pobaruva

                    ' Loaded rows are marked Postoecki. DodatnoNov writes a row only when its
                    ' state is Nov or PostoeckiPromenet, so unchanged rows are not resaved.
                    bStVrski(TmpDoadiDodr).sSostojba = SostStavka.Postoecki
                    bStVrski(TmpDoadiDodr).sDanokNeOdb = Konv.ObjVoDec(Sostoja("DanokNeOdb"))

                End If
            End While
            ' The reader is closed only after every row has been read, before the documents are
            ' loaded below.
            Sostoja.Close()
        End With


        'isteriraj go ulaziot niz do dolzinata so korisni podatoci
        TmpVel = TmpDolz
        ' TmpDolz is -1 when no row was kept. bStVrski then becomes Nothing, and the document loop
        ' below does not run.
        If TmpVel < 0 Then
            bStVrski = Nothing
        Else
            ReDim Preserve bStVrski(TmpVel)
        End If

        Dim DodavFinDok As BazaFinDok
        For I = 0 To TmpVel
            DodavFinDok = DodajNovFinDok()
            With DodavFinDok
                ' Each document is loaded by its link's AnID, which can be 0 for links that carry
                ' only a DokrID.
                .PodigniSoID(bStVrski(I).sAnID)
            End With
        Next I
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniGStav"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
        End With
    End Sub

    ''' <summary>
    ''' Writes every new or changed link on the caller's command and transaction, saving its
    ''' document first. It returns True when there is nothing to write. It returns False, without
    ''' writing the remaining links, when a document save fails.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If bStVrski Is Nothing Then Return True

        'tekovnata stavka
        Dim I As Integer
        Dim NasaGreska As Greski
        Dim TmpOK As Boolean

        With MojCmd

            For I = 0 To UBound(bStVrski)

                ' Rows in any other state, Postoecki or Brisi, are skipped here. DodatnoBrisiUsl
                ' handles deletions.
                If bStVrski(I).sSostojba = SostStavka.Nov OrElse bStVrski(I).sSostojba = SostStavka.PostoeckiPromenet Then

                    TmpOK = True
                    ' The document is saved first so its AnID exists before the link row that
                    ' refers to it. If that save fails, the method returns False and no further
                    ' links are written.
                    If MoiFinDok(I).SostObj <> SostDataObj.Nedefiniran Then
                        TmpOK = MoiFinDok(I).Zacuvaj(NasaGreska, MojCmd.Transaction)
                        If TmpOK Then
                            bStVrski(I).sAnID = MoiFinDok(I).AnID
                        Else
                            Return False
                        End If
                    End If

                    If TmpOK Then
                        ' A Nov row is inserted. A PostoeckiPromenet row goes to the update
                        ' procedure under the same key columns.
                        If bStVrski(I).sSostojba = SostStavka.Nov Then
                            .CommandText = "SP_ZacuvajAvtVrski"
                        Else
                            .CommandText = "SP_IzmeniAvtVrski"
                        End If
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
                        ' Ids of 0 or less are sent as DBNull, so a link can refer to a document,
                        ' to a DokrID, or to both.
                        .Parameters.Add(New SqlClient.SqlParameter("@AnID", IIf(bStVrski(I).sAnID > 0, bStVrski(I).sAnID, DBNull.Value)))
                        .Parameters.Add(New SqlClient.SqlParameter("@DokrID", IIf(bStVrski(I).sDokrId > 0, bStVrski(I).sDokrId, DBNull.Value)))
                        .Parameters.Add(New SqlClient.SqlParameter("@RbrNalog", Konv.TxtVoInt(bStVrski(I).sRbrNalog)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", bStVrski(I).sDolzi))
                        .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", bStVrski(I).sPobaruva))
                        .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", bStVrski(I).sDev_Dolzi))
                        .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", bStVrski(I).sDev_Pobaruva))
                        .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Dolzi", bStVrski(I).sBazna_Dolzi))
                        .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Pobaruva", bStVrski(I).sBazna_Pobaruva))
                        .ExecuteNonQuery()
                    End If
                End If
            Next I
        End With
        Return True

    End Function

    Public Shared Function ZacuvajAvtVrski(ByVal TekGStavUI As GStavUI, ByVal VoTrans As SqlClient.SqlTransaction, ByRef GreskaTekst As String) As Boolean

        Dim TmpDok As Boolean = False
        Dim NovCmd As New SqlClient.SqlCommand
        Try
            With NovCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajAvtVrski"
                .Connection = cn
                If Not VoTrans Is Nothing Then
                    .Transaction = VoTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", TekGStavUI.sGStID))
                .Parameters.Add(If(TekGStavUI.sAnID > 0, New SqlClient.SqlParameter("@AnID", TekGStavUI.sAnID), New SqlClient.SqlParameter("@AnID", DBNull.Value)))
                .Parameters.Add(If(TekGStavUI.sDokrID > 0, New SqlClient.SqlParameter("@DokrID", TekGStavUI.sDokrID), New SqlClient.SqlParameter("@DokrID", DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@RbrNalog", Konv.TxtVoInt(TekGStavUI.sRbrNalog)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", TekGStavUI.sDolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", TekGStavUI.sPobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", TekGStavUI.sDev_Dolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", TekGStavUI.sDev_Pobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Dolzi", TekGStavUI.sBazna_Dolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Bazna_Pobaruva", TekGStavUI.sBazna_Pobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@DokrZbID", IIf(TekGStavUI.sDokrZbID > 0, TekGStavUI.sDokrZbID, DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)) 'se kreira parametar
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    TmpDok = True
                End If
            End With
        Catch ex As Exception
            GreskaTekst = ex.Message
        End Try
        Return TmpDok

    End Function

    ''' <summary>
    ''' Deletes the link identified by the GStav id together with the AnID and DokrID. Either id
    ''' that is 0 or less is sent as DBNull. It returns True only when the procedure's return code
    ''' is 0.
    ''' </summary>
    Public Shared Function BrisiAvtVrski(ByVal wGstId As Integer, ByVal wAnId As Integer, ByVal wDokrId As Integer, ByVal VoTrans As SqlClient.SqlTransaction, ByRef GreskaTekst As String) As Boolean

        Dim TmpDok As Boolean = False
        Dim NovCmd As New SqlClient.SqlCommand
        Try
            With NovCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_BrisiAvtVrski"
                .Connection = cn
                If Not VoTrans Is Nothing Then
                    .Transaction = VoTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", wGstId))
                .Parameters.Add(If(wAnId > 0, New SqlClient.SqlParameter("@AnID", wAnId), New SqlClient.SqlParameter("@AnID", DBNull.Value)))
                .Parameters.Add(If(wDokrId > 0, New SqlClient.SqlParameter("@DokrID", wDokrId), New SqlClient.SqlParameter("@DokrID", DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)) 'se kreira parametar
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    TmpDok = True
                End If
            End With
        Catch ex As Exception
            GreskaTekst = ex.Message
        End Try
        Return TmpDok

    End Function

    ''' <summary>
    ''' Runs two passes on the same command. DodatnoBrisiUsl with SamoOznaceni True removes the
    ''' marked rows and the zero-amount rows. DodatnoNov then writes the Nov and PostoeckiPromenet
    ''' rows. The second pass is skipped when the first fails.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        'prvo briši gi site vrski od avtomatizmi.
        If Not DodatnoBrisiOdIzm(MojCmd) Then Return False

        'potoa dodadi gi ponovo site vrski na avtomatizmi.
        Return DodatnoNov(MojCmd)
    End Function

    Private Function DodatnoBrisiOdIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'prvo briši gi site vrski od avtomatizmi.
        Return DodatnoBrisiUsl(True, MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        'brisi gi od avtomatizmi.
        Return DodatnoBrisiUsl(False, MojCmd)
    End Function

    ''' <summary>
    ''' Deletes link rows and their documents on the caller's command. With SamoOznaceni False,
    ''' every link is deleted. With True, only the links marked Brisi or whose Dolzi and Pobaruva
    ''' are both 0 are deleted. When a document delete fails, the method returns False and leaves
    ''' the remaining rows untouched.
    ''' </summary>
    Private Function DodatnoBrisiUsl(ByVal SamoOznaceni As Boolean, ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bStVrski Is Nothing Then Return True
        Dim I, UB As Integer
        Dim NasaGreska As Greski

        UB = UBound(bStVrski)
        With MojCmd
            .CommandText = "sp_BrisiAvtVrski"
            For I = 0 To UB
                ' Example with SamoOznaceni True. A Nov row with Dolzi 100 and Pobaruva 0 is kept.
                ' The same row with both amounts at 0 is deleted, as is any row marked Brisi. With
                ' SamoOznaceni False the first part is always true, so every row qualifies.
                If (bStVrski(I).sSostojba = SostStavka.Brisi OrElse SamoOznaceni = False) Or
                    (bStVrski(I).sDolzi = 0 And bStVrski(I).sPobaruva = 0) Then
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
                    ' Only an id of exactly 0 becomes DBNull here. The insert path in DodatnoNov
                    ' also sends negative ids as DBNull.
                    .Parameters.Add(New SqlClient.SqlParameter("@AnID", IIf(bStVrski(I).sAnID = 0, DBNull.Value, bStVrski(I).sAnID)))
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrID", IIf(bStVrski(I).sDokrId = 0, DBNull.Value, bStVrski(I).sDokrId)))
                    .ExecuteNonQuery()

                    'DOVEDI GO DOKUMENTOT KORISTEN VO NADVOR. (NEMA DA HE BIDE SPOJUVAN PREKU AVTOMATIZAM)
                    If MoiFinDok(I).SostObj <> SostDataObj.Nedefiniran Then
                        If Not MoiFinDok(I).Brisi(NasaGreska, .Transaction) Then
                            Return False
                        End If
                    End If

                End If
            Next I
        End With
        Return True

    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@GStID", bGStID))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@GStID", pGStID))
        End With
    End Sub

    ''' <summary>
    ''' A key of 0 is the only case treated as incomplete. GledajBroj does not change the result.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bGStID = 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' The id passed most recently to Podigni(ID, ...). ParamKluc_OdParam reads it.
    ''' </summary>
    Private pGStID As Integer
    ''' <summary>
    ''' The id is stored in pGStID, which ParamKluc_OdParam uses, and in bGStID, which the load
    ''' uses. The load is started with its first argument False. SebePodigni passes True for the
    ''' same load.
    ''' </summary>
    Public Overloads Function Podigni(ByRef ID As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pGStID = Konv.TxtVoInt(ID)
        bGStID = pGStID
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function
    ''' <summary>
    ''' Reloads this object from its current key with PostoiNepostoi. The error details are
    ''' discarded, and only the Boolean result is returned. The GStID setter calls it.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

#Region "Metodi za moen finansiski dokument"
    ''' <summary>
    ''' Appends a new document to MoiFinDok and returns the same instance. Changes the caller makes
    ''' to it are therefore seen through MoiFinDok. ProveriGLK is switched off on every document
    ''' created here.
    ''' </summary>
    Public Function DodajNovFinDok() As BazaFinDok
        Dim NovFinDok As New BazaFinDok
        Dim NovNum As Integer

        'Povekjeto od metodite sto vo site slucai nema 0 go prave toa i tuka
        'Vo niza sto ja prima ovaa funkcija, ovoj na dozvolena stavka od niza
        'i se prosleduva
        If MoiFinDok Is Nothing Then
            NovNum = 0
            ReDim MoiFinDok(NovNum)
        Else
            NovNum = UBound(MoiFinDok) + 1
            ReDim Preserve MoiFinDok(NovNum)
        End If

        MoiFinDok(NovNum) = NovFinDok
        MoiFinDok(NovNum).ProveriGLK = False

        Return NovFinDok
    End Function

#End Region

#Region "metodi za moja vrska"
    ''' <summary>
    ''' Appends a new link at index UBound + 1, or creates the array with one slot when it is
    ''' Nothing.
    ''' </summary>
    Public Function DodajNovaVrska() As GStavVrski
        Dim NovaVrska As New GStavVrski
        Dim NovNum As Integer

        'Povekjeto od metodite sto vo site slucai nema 0 go prave toa i tuka
        'Vo niza sto ja prima ovaa funkcija, ovoj na dozvolena stavka od niza
        'i se prosleduva
        If bStVrski Is Nothing Then
            NovNum = 0
            ReDim bStVrski(NovNum)
        Else
            NovNum = UBound(bStVrski) + 1
            ReDim Preserve bStVrski(NovNum)
        End If
        bStVrski(NovNum) = NovaVrska
        Return NovaVrska

    End Function


#End Region

#Region "Metodi za parametrizacija"

    ''' <summary>
    ''' Loads the account named by bKto_Anal as BazaAnal and, when the load succeeds, copies its
    ''' DaliDev, DaliKupuv and DaliOrg flags. When the account is not found, the previous flags
    ''' stay. It is called from PodigniDodatno and from the Kto_Anal setter.
    ''' </summary>
    Private Sub VidiParamKonto()
        If bGledajParamKto = False Then Exit Sub
        Dim Gs As New BazaAnal
        Dim Greska As Greski
        Dim ProverkaZatvori As Boolean

        With Gs
            ProverkaZatvori = .Podigni(bKto_Anal, PodigniOpcii.Postoecki, Greska)
            If ProverkaZatvori = True Then
                bDaliDev = .DaliDev
                bDaliKup = .DaliKupuv
                bDaliOrg = .DaliOrg
            End If
        End With
    End Sub

#End Region

#Region "Propertys"
    ''' <summary>
    ''' Sets the object state directly, without touching any field or raising any event.
    ''' </summary>
    Public WriteOnly Property PostSostNovAkoMoras() As SostDataObj
        Set(ByVal Value As SostDataObj)
            eSostojba = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores a key without reloading, whereas the GStID setter reloads.
    ''' </summary>
    Public WriteOnly Property PostGstIDAkoMoras() As Integer
        Set(ByVal Value As Integer)
            bGStID = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting a nonzero id immediately reloads the object from the database through SebePodigni,
    ''' which replaces every field. Setting 0 only stores the value.
    ''' </summary>
    Public Property GStID() As Integer
        Get
            Return bGStID
        End Get
        Set(ByVal Value As Integer)
            bGStID = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Every data setter follows this pattern. An equal value does nothing, while a different one
    ''' is stored and then reported through ObrabCepnat(True).
    ''' </summary>
    Public Property Sifra_Nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Nal Then
                bSifra_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_Nal() As String
        Get
            Return bBroj_Nal
        End Get
        Set(ByVal Value As String)
            If Value <> bBroj_Nal Then
                bBroj_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Nal() As Date
        Get
            Return bDatum_Nal
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Nal Then
                bDatum_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_OE Then
                bSifra_OE = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDrugo1() As String
        Get
            Return bFDrugo1
        End Get
        Set(ByVal Value As String)
            If Value <> bFDrugo1 Then
                bFDrugo1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDrugo2() As String
        Get
            Return bFDrugo2
        End Get
        Set(ByVal Value As String)
            If Value <> bFDrugo2 Then
                bFDrugo2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDrugo3() As String
        Get
            Return bFDrugo3
        End Get
        Set(ByVal Value As String)
            If Value <> bFDrugo3 Then
                bFDrugo3 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kto_Anal() As String
        Get
            Return bKto_Anal
        End Get
        Set(ByVal Value As String)
            ' Changing the account also reloads the account flags, unless GledajParamKto has been
            ' set to False.
            If Value <> bKto_Anal Then
                bKto_Anal = Value
                ObrabCepnat(True)
                VidiParamKonto()
            End If
        End Set
    End Property

    Public Property Dolzi() As Decimal
        Get
            Return bDolzi
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDolzi Then
                bDolzi = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Pobaruva() As Decimal
        Get
            Return bPobaruva
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPobaruva Then
                bPobaruva = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Dev_Dolzi() As Decimal
        Get
            Return bDev_Dolzi
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDev_Dolzi Then
                bDev_Dolzi = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Dev_Pobaruva() As Decimal
        Get
            Return bDev_Pobaruva
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDev_Pobaruva Then
                bDev_Pobaruva = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kurs() As Decimal
        Get
            Return bKurs
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKurs Then
                bKurs = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaVal() As String
        Get
            Return bKojaVal
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaVal Then
                bKojaVal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Str_Kto() As String
        Get
            Return bStr_Kto
        End Get
        Set(ByVal Value As String)
            If Value <> bStr_Kto Then
                bStr_Kto = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Bazna_Dolzi() As Decimal
        Get
            Return bBazna_Dolzi
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBazna_Dolzi Then
                bBazna_Dolzi = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Bazna_Pobaruva() As Decimal
        Get
            Return bBazna_Pobaruva
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBazna_Pobaruva Then
                bBazna_Pobaruva = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OdKade() As String
        Get
            Return bOdKade
        End Get
        Set(ByVal Value As String)
            If Value <> bOdKade Then
                bOdKade = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sts_Kniz() As String
        Get
            Return bSts_Kniz
        End Get
        Set(ByVal Value As String)
            If Value <> bSts_Kniz Then
                bSts_Kniz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KolkuVrski() As Integer
        Get
            Return bKolkuVrski
        End Get
        Set(ByVal Value As Integer)
            If Value <> bKolkuVrski Then
                bKolkuVrski = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property RbrNalog() As String
        Get
            Return bRbrNalog
        End Get
        Set(ByVal Value As String)
            If Value <> bRbrNalog Then
                bRbrNalog = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis2() As String
        Get
            Return bOpis2
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis2 Then
                bOpis2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Div() As String
        Get
            Return bSifra_Div
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before it is compared and stored. For example, setting " 01 "
            ' while "01" is stored changes nothing. The value must not be Nothing, because Trim is
            ' called on it.
            If Value.Trim <> bSifra_Div Then
                bSifra_Div = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDrugo4() As String
        Get
            Return bFDrugo4
        End Get
        Set(ByVal Value As String)
            If Value <> bFDrugo4 Then
                bFDrugo4 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDrugo5() As String
        Get
            Return bFDrugo5
        End Get
        Set(ByVal Value As String)
            If Value <> bFDrugo5 Then
                bFDrugo5 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FGrOrg() As String
        Get
            Return bFGrOrg
        End Get
        Set(ByVal Value As String)
            If Value <> bFGrOrg Then
                bFGrOrg = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDr1Kluc() As String
        Get
            Return bFDr1Kluc
        End Get
        Set(ByVal Value As String)
            If Value <> bFDr1Kluc Then
                bFDr1Kluc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDr2Kluc() As String
        Get
            Return bFDr2Kluc
        End Get
        Set(ByVal Value As String)
            If Value <> bFDr2Kluc Then
                bFDr2Kluc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDr3Kluc() As String
        Get
            Return bFDr3Kluc
        End Get
        Set(ByVal Value As String)
            If Value <> bFDr3Kluc Then
                bFDr3Kluc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDr4Kluc() As String
        Get
            Return bFDr4Kluc
        End Get
        Set(ByVal Value As String)
            If Value <> bFDr4Kluc Then
                bFDr4Kluc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FDr5Kluc() As String
        Get
            Return bFDr5Kluc
        End Get
        Set(ByVal Value As String)
            If Value <> bFDr5Kluc Then
                bFDr5Kluc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FGrKluc() As String
        Get
            Return bFGrKluc
        End Get
        Set(ByVal Value As String)
            If Value <> bFGrKluc Then
                bFGrKluc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Smesti is the only code in this class that fills these read-only fields, and DrugoReset
    ''' resets them.
    ''' </summary>
    Public ReadOnly Property Datum_Vnes() As Date
        Get
            Return bDatum_Vnes
        End Get
    End Property

    Public ReadOnly Property Datum_Izm() As Date
        Get
            Return bDatum_Izm
        End Get
    End Property

    Public ReadOnly Property Sifra_Oper() As String
        Get
            Return bSifra_Oper
        End Get
    End Property
    Public ReadOnly Property Sifra_OpIz() As String
        Get
            Return bSifra_OpIz
        End Get
    End Property

    ''' <summary>
    ''' These flags are read-only copies of the BazaAnal values fetched by VidiParamKonto.
    ''' </summary>
    Public ReadOnly Property DaliDev() As String
        Get
            Return bDaliDev
        End Get
    End Property

    Public ReadOnly Property DaliOrg() As String
        Get
            Return bDaliOrg
        End Get
    End Property
    Public ReadOnly Property DaliKup() As String
        Get
            Return bDaliKup
        End Get
    End Property
    Public WriteOnly Property GledajParamKto() As Boolean
        Set(ByVal Value As Boolean)
            bGledajParamKto = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the internal array itself, not a copy. The setter reallocates only when
    ''' the length differs, and then copies the elements in one by one. Passing Nothing clears the
    ''' links.
    ''' </summary>
    Public Property StavkiAvt() As GStavVrski()
        Get
            Return bStVrski
        End Get
        Set(ByVal Value As GStavVrski())
            Dim GorPostaveno As Integer
            Dim I As Integer

            If Value Is Nothing Then
                bStVrski = Nothing
            Else
                GorPostaveno = UBound(Value)
                ' With equal lengths, the existing array is reused, and its elements are
                ' overwritten in place.
                If bStVrski Is Nothing OrElse Value.Length <> bStVrski.Length Then
                    ReDim bStVrski(GorPostaveno)
                End If
                For I = 0 To GorPostaveno
                    bStVrski(I) = Value(I)
                Next I
            End If
        End Set

    End Property

    ''' <summary>
    ''' Same copy rules as StavkiAvt. Callers must keep this array the same length as StavkiAvt,
    ''' because both are read with the same index.
    ''' </summary>
    Public Property BaziFinDok() As BazaFinDok()
        Get
            Return MoiFinDok
        End Get
        Set(ByVal Value As BazaFinDok())
            Dim GorPostaveno As Integer
            Dim I As Integer

            If Value Is Nothing Then
                MoiFinDok = Nothing
            Else
                GorPostaveno = UBound(Value)
                If MoiFinDok Is Nothing OrElse Value.Length <> MoiFinDok.Length Then
                    ReDim MoiFinDok(GorPostaveno)
                End If
                For I = 0 To GorPostaveno
                    MoiFinDok(I) = Value(I)
                Next I
            End If
        End Set
    End Property


    ''' <summary>
    ''' Read by PodigniDodatno while it loads the links, so it has to be set before the object is
    ''' loaded.
    ''' </summary>
    Public Property DaliPodigniSiteVrski() As String
        Get
            Return bDaliPodigniSiteVrski
        End Get
        Set(ByVal Value As String)
            bDaliPodigniSiteVrski = Value
        End Set
    End Property

#End Region

End Class
