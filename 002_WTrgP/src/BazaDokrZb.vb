' Loads, saves and deletes a summary document and its item list through SQL Server stored
' procedures, keyed by organisational unit, document type and number. Helper methods fill one
' SqlCommand with parameters for each operation, and the insert reads the generated ID back
' through an output parameter. Items are held as a DokrZbStav array. PodigniDodatno loads them
' after the header, ZacuvajStavki writes one row per item, and BrisiStavki removes them all at
' once. Setting Broj_Dok when the key is complete reloads the object from the database, so
' Sifra_oe and Sifra_dok must be set before the number. SledenBroj asks the server for the highest
' existing number and proposes the next one.
Imports System.Data.SqlClient
''' <summary>
''' Zbiren dokument (zbirna faktura za tip na dokument so Dali_Accru "D"): glava so kupuvac, rok,
''' iznosi i danoci, i stavki sto se DokrID na dokumentite sto gi sobira. Klucot e organizaciona
''' edinica, tip na dokument i broj; sleden broj se zema od serverot.
''' </summary>
Public Class BazaDokrZb
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised only from DodatnoRaise and carries no arguments, so handlers must read the new state
    ''' from the properties.
    ''' </summary>
    Public Event DodeliOdObj()

    Public Structure DokrZbStav
        Dim StRbr As Integer
        Dim StDokrId As Integer
    End Structure

    ''' <summary>
    ''' Filled only from the server, either by SmestiID after an insert or by Smesti on load. The
    ''' public property is read-only.
    ''' </summary>
    Private bDokrZbID As Integer
    Private bSifra_oe As String
    Private bSifra_dok As String
    Private bBroj_Dok As String
    ''' <summary>
    ''' Key for loading a different document. The public Podigni overload fills it, and ParamPodigni
    ''' uses it when SebePodigni is False, so the b-key fields change only when Smesti copies the
    ''' loaded row.
    ''' </summary>
    Private pSifra_oe As String
    Private pSifra_dok As String
    Private pBroj_Dok As String

    Private bDatum_dok As Date
    Private bRok_Dosp As Integer
    Private bSifra_Kup As String
    Private bSifra_Obj As String
    Private bSifra_Pat As String
    Private bKasa As Decimal
    Private bKto As String
    Private bToc200 As Decimal
    Private bDanok1 As Decimal
    Private bDanok2 As Decimal
    Private bIdentif_Br As String
    Private bOpis As String
    Private bKojaSmetka As String
    Private bSpecFormaPec As String
    Private bSifra_Prev As String
    Private bDatum_Ispor As Date
    Private bSifra_nal As String
    Private bBroj_nal As Integer
    ''' <summary>
    ''' Nothing after DrugoReset, which ZacuvajStavki treats as no items. PodigniDodatno replaces it
    ''' with an empty array instead.
    ''' </summary>
    Private bDokrZbStavki() As DokrZbStav

    ''' <summary>
    ''' Upper limit for SledenBroj, where 0 means no limit. Neither reset touches it, so it survives
    ''' loads and resets.
    ''' </summary>
    Private bDoBrojSleden As Integer = 0

    Public Overrides Function InternoIme() As String
        Return "DokrZb"
    End Function

    ''' <summary>
    ''' Clears only the three key fields. Everything else is cleared in DrugoReset, and the p-key
    ''' and bDoBrojSleden are not reset here.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bSifra_dok = ""
        bBroj_Dok = ""
    End Sub

    Public Overrides Sub DrugoReset()
        bDokrZbID = 0
        ' Both dates default to today, not to an empty date.
        bDatum_dok = Today
        bRok_Dosp = 0
        bSifra_Kup = ""
        bSifra_Obj = ""
        bSifra_Pat = ""
        bKasa = 0
        bKto = ""
        bToc200 = 0
        bDanok1 = 0
        bDanok2 = 0
        bIdentif_Br = ""
        bOpis = ""
        bKojaSmetka = ""
        bSpecFormaPec = ""
        bSifra_Prev = ""
        bDatum_Ispor = Today
        bSifra_nal = ""
        bBroj_nal = 0
        bDokrZbStavki = Nothing
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Every command for this document, including the item procedures, gets the same three key
    ''' parameters, which ties all item rows to the key. For example, "15" is sent as the integer
    ''' 15.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_OE", bSifra_oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(bBroj_Dok)))
        End With
    End Sub

    ''' <summary>
    ''' SebePodigni True loads by the object's own key, while False loads by the p-key set in the
    ''' Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniDokrZb"
            ' The command object is reused, so old parameters are cleared first.
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", pSifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", pSifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(pBroj_Dok)))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clears the command and sends the key plus every header field except the ID, which is used by
    ''' both insert and update.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_dok))
            .Parameters.Add(New SqlParameter("@Rok_Dosp", bRok_Dosp))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' IIf returns Object, so an empty code goes out as DBNull and any other code as its
            ' string. Sifra_Obj, Sifra_Pat, Sifra_Prev and Sifra_Nal are handled this way, while
            ' the other text fields are sent even when empty.
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(bSifra_Obj = "", DBNull.Value, bSifra_Obj)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(bSifra_Pat = "", DBNull.Value, bSifra_Pat)))
            .Parameters.Add(New SqlParameter("@Kasa", bKasa))
            .Parameters.Add(New SqlParameter("@Kto", bKto))
            .Parameters.Add(New SqlParameter("@Toc200", bToc200))
            .Parameters.Add(New SqlParameter("@Danok1", bDanok1))
            .Parameters.Add(New SqlParameter("@Danok2", bDanok2))
            .Parameters.Add(New SqlParameter("@Identif_Br", bIdentif_Br))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@KojaSmetka", bKojaSmetka))
            .Parameters.Add(New SqlParameter("@SpecFormaPec", bSpecFormaPec))
            .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(bSifra_Prev = "", DBNull.Value, bSifra_Prev)))
            .Parameters.Add(New SqlParameter("@Datum_Ispor", bDatum_Ispor))
            .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(bSifra_nal = "", DBNull.Value, bSifra_nal)))
        End With
    End Sub

    ''' <summary>
    ''' The output parameter is added after the common ones. SmestiID reads its value once the
    ''' insert procedure has run.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "sp_ZacuvajDokrZb"
        ParamOpst(MojCmd)
        Dim IdPar As New SqlParameter("@DokrZbID", SqlDbType.Int)
        IdPar.Direction = ParameterDirection.Output
        MojCmd.Parameters.Add(IdPar)
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
        ' ParalDok is ignored. The ID always comes from the @DokrZbID output of sp_ZacuvajDokrZb.
        bDokrZbID = Konv.ObjVoInt(NovCmd.Parameters("@DokrZbID").Value)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "sp_IzmeniDokrZb"
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiDokrZb"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Runs on the caller's command and connection, with one ExecuteNonQuery per item. If the array
    ''' is Nothing it writes nothing and returns True. An empty array gives UBound -1, so the loop
    ''' is skipped. It never returns False, and a database error propagates as an exception.
    ''' </summary>
    Private Function ZacuvajStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bDokrZbStavki Is Nothing Then Return True
        With MojCmd
            For i As Integer = 0 To UBound(bDokrZbStavki)
                ' CommandText and parameters are set again on every pass because the same command
                ' carries each item.
                .CommandText = "sp_ZacuvajDokrZbSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Rbr", bDokrZbStavki(i).StRbr))
                .Parameters.Add(New SqlParameter("@DokrID", bDokrZbStavki(i).StDokrId))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' One call to sp_BrisiDokrZbSta with only the key removes the items for that document. There
    ''' is no per-item delete.
    ''' </summary>
    Private Function BrisiStavki(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiDokrZbSta"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Items of a new document are written after the header through the same command.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    ''' <summary>
    ''' Both delete hooks clear items by key only. The update hook below writes every item again and
    ''' does not delete anything itself.
    ''' </summary>
    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    ''' <summary>
    ''' On update every item is inserted again through sp_ZacuvajDokrZbSta.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    ''' <summary>
    ''' Checks only that the state is defined and that a customer code is set. The cnTek argument is
    ''' not used. The error message is built from three resource strings joined together.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSifra_Kup = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("nevneseno") & resTek.GetStrRob("pole") & resTek.GetStrRob("komint")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' DaliSifra is ignored, and every column is always read. Code fields are trimmed, but
    ''' Identif_Br, Opis, KojaSmetka and SpecFormaPec keep their stored spacing. If a column fails,
    ''' a message box is shown and the fields assigned before it keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            bSifra_oe = Konv.ObjVoStr(sqlRead("Sifra_OE")).Trim
            bSifra_dok = Konv.ObjVoStr(sqlRead("Sifra_Dok")).Trim
            bBroj_Dok = Konv.ObjVoStr(sqlRead("Broj_Dok")).Trim
            bDokrZbID = Konv.ObjVoInt(sqlRead("DokrZbID"))
            bDatum_dok = Konv.ObjVoDate(sqlRead("Datum_Dok"))
            bRok_Dosp = Konv.ObjVoInt(sqlRead("Rok_Dosp"))
            bSifra_Kup = Konv.ObjVoStr(sqlRead("Sifra_Kup")).Trim
            bSifra_Obj = Konv.ObjVoStr(sqlRead("Sifra_Obj")).Trim
            bSifra_Pat = Konv.ObjVoStr(sqlRead("Sifra_Pat")).Trim
            bKasa = Konv.ObjVoDec(sqlRead("Kasa"))
            bKto = Konv.ObjVoStr(sqlRead("Kto")).Trim
            bToc200 = Konv.ObjVoDec(sqlRead("Toc200"))
            bDanok1 = Konv.ObjVoDec(sqlRead("Danok1"))
            bDanok2 = Konv.ObjVoDec(sqlRead("Danok2"))
            bIdentif_Br = Konv.ObjVoStr(sqlRead("Identif_Br"))
            bOpis = Konv.ObjVoStr(sqlRead("Opis"))
            bKojaSmetka = Konv.ObjVoStr(sqlRead("KojaSmetka"))
            bSpecFormaPec = Konv.ObjVoStr(sqlRead("SpecFormaPec"))
            bSifra_Prev = Konv.ObjVoStr(sqlRead("Sifra_Prev")).Trim
            bDatum_Ispor = Konv.ObjVoDate(sqlRead("Datum_Ispor"))
            bSifra_nal = Konv.ObjVoStr(sqlRead("Sifra_Nal")).Trim
            bBroj_nal = Konv.ObjVoInt(sqlRead("Broj_Nal"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses its own command on the given connection. The array starts empty and grows by one per
    ''' row, so three rows give indices 0, 1 and 2. The reader is closed on both the normal and the
    ''' error path. After an error the array holds the rows read so far.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader = Nothing
        Dim Ind As Integer = -1
        ReDim bDokrZbStavki(-1)
        Try
            With pCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokrZbSta"
                ParamKluc(pCmd)
            End With
            sqlRead = pCmd.ExecuteReader
            Do While sqlRead.Read
                Ind += 1
                ReDim Preserve bDokrZbStavki(Ind)
                bDokrZbStavki(Ind).StRbr = Konv.ObjVoInt(sqlRead("Rbr"))
                bDokrZbStavki(Ind).StDokrId = Konv.ObjVoInt(sqlRead("DokrID"))
            Loop
            sqlRead.Close()
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' With GledajBroj False only unit and type are required, which is what SledenBroj checks. With
    ''' True the number is required as well, which is what the Broj_Dok setter checks before
    ''' reloading.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_oe = "" OrElse bSifra_dok = "" Then Return False
        If GledajBroj AndAlso bBroj_Dok = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Stores the trimmed key in the p-fields and asks the base load to use them, so this object's
    ''' current key is not overwritten before the row is found.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_Dok As String, _
                                      ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = Trim(Sifra_oe)
        pSifra_dok = Trim(Sifra_dok)
        pBroj_Dok = Trim(Broj_Dok)
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Posledniot broj za organizacionata edinica i tipot (do DoBrojSleden ako e postaven) plus
    ''' eden; "" dodeka edinicata ili tipot ne se vneseni.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As SqlConnection) As String
        ' Returns "" without querying when unit or type is empty.
        If Not KompletenKluc(False) Then Return ""
        Dim SledCmd As New SqlCommand
        With SledCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajMaxBrDokrZb"
            .Parameters.Add(New SqlParameter("@Sifra_OE", bSifra_oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_dok))
            ' A limit of 0 or below is sent as DBNull, which leaves the search unbounded.
            .Parameters.Add(New SqlParameter("@DoBroj", IIf(bDoBrojSleden > 0, bDoBrojSleden, DBNull.Value)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
            .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
            ' The output parameter starts at 0 before the call.
            .Parameters("@Broj_Dok").Value = 0
            .ExecuteNonQuery()
            ' The server maximum plus one is returned as text. For example, an output of 41 gives
            ' "42".
            Return (Konv.ObjVoInt(.Parameters("@Broj_Dok").Value) + 1).ToString
        End With
    End Function

    ''' <summary>
    ''' Vrstata na nalogot za knizenje se zema od tipot na dokumentot.
    ''' </summary>
    Public Sub OdrediParamSporedTipdok()
        ' Uses the current bSifra_dok, so Sifra_dok must be set first. If the document type cannot
        ' be loaded, bSifra_nal keeps its old value and the error is not inspected.
        Dim NasaGreska As Greski
        Dim ObjTipDok As New BazaTipDok
        If ObjTipDok.Podigni(bSifra_dok, PodigniOpcii.Postoecki, NasaGreska) Then
            bSifra_nal = Convert.ToString(ObjTipDok.Sifra_Nal)
        End If
    End Sub

    ''' <summary>
    ''' Stavkite (Stavr) na site dokumenti sobrani vo zbirniot dokument, po redosled.
    ''' </summary>
    Public Shared Sub PodigniStavkiStavr(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_Dok As String, ByRef Stavki() As Stavr)
        ' Shared, so it needs no instance. It uses the connection in cn rather than a parameter.
        ' Stavki always starts empty and holds one element per returned row.
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader = Nothing
        Dim Ind As Integer = -1
        ReDim Stavki(-1)
        Try
            With pCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokrZbStavr"
                .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(Broj_Dok)))
            End With
            sqlRead = pCmd.ExecuteReader
            Do While sqlRead.Read
                Ind += 1
                ReDim Preserve Stavki(Ind)
                With Stavki(Ind)
                    ' Line numbers are assigned 1..n in the order the rows arrive, not read from
                    ' the database.
                    .STRBr = Ind + 1
                    .STSifra_Art = Konv.ObjVoStr(sqlRead("Sifra_Art")).Trim
                    ' Quantities are stored as absolute values, so -5 becomes 5. Alt_Kolic is
                    ' handled the same way below.
                    .STKolic = Math.Abs(Konv.ObjVoDec(sqlRead("Kolic")))
                    .STDokCena = Konv.ObjVoDec(sqlRead("DokCena"))
                    .STMagCena = Konv.ObjVoDec(sqlRead("MagCena"))
                    .STNabCena = Konv.ObjVoDec(sqlRead("NabCena"))
                    .STPOsn = Konv.ObjVoDec(sqlRead("POsn"))
                    .STPOsnPren = Konv.ObjVoDec(sqlRead("POsnPren"))
                    .STPTar = Konv.ObjVoStr(sqlRead("PTar"))
                    .STUces = Konv.ObjVoDec(sqlRead("Uces"))
                    .STDanDokCena = Konv.ObjVoStr(sqlRead("DanDokCena"))
                    .STDanMagCena = Konv.ObjVoStr(sqlRead("DanMagCena"))
                    .STCenaIznos = Konv.ObjVoStr(sqlRead("CenaIznos"))
                    .STKod_Danok = Konv.ObjVoStr(sqlRead("Kod_Danok"))
                    .STTros = Konv.ObjVoStr(sqlRead("Tros"))
                    .STKontrSer = Konv.ObjVoStr(sqlRead("KontrSer"))
                    .STDobav = Konv.ObjVoStr(sqlRead("Dobav"))
                    .STAlt_Kolic = Math.Abs(Konv.ObjVoDec(sqlRead("Alt_Kolic")))
                    .STImeArt = Konv.ObjVoStr(sqlRead("ImeArt"))
                    .STImeMat = Konv.ObjVoStr(sqlRead("ImeMat"))
                    .STEdMera = Konv.ObjVoStr(sqlRead("EdMera"))
                    .STSEdmera = Konv.ObjVoStr(sqlRead("SEdMera"))
                    .STSMatUsl = Konv.ObjVoStr(sqlRead("SMatUsl"))
                    ' Colour and size fields are not returned by this procedure and are always
                    ' blank.
                    .STSifBoja = "" : .STimeBoja = "" : .STSifVelic = "" : .StImeVelic = ""
                End With
            Loop
            sqlRead.Close()
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads by the object's own key with PostoiNepostoi. The error result is discarded.
    ''' </summary>
    Private Sub SebePodigni()
        Dim NasaGreska As Greski
        Me.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Sub

#Region "Properties"
    Public ReadOnly Property DokrZbID() As Integer
        Get
            Return bDokrZbID
        End Get
    End Property

    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            ' Key and code setters trim their input. The free-text setters further down store the
            ' value as given.
            bSifra_oe = Trim(Value)
        End Set
    End Property

    Public Property Sifra_dok() As String
        Get
            Return bSifra_dok
        End Get
        Set(ByVal Value As String)
            bSifra_dok = Trim(Value)
        End Set
    End Property

    ''' <summary>
    ''' Koga klucot e kompleten, broj sto go nema vo bazata go pravi objektot nov (DefiniranNov).
    ''' </summary>
    Public Property Broj_Dok() As String
        Get
            Return bBroj_Dok
        End Get
        Set(ByVal Value As String)
            bBroj_Dok = Trim(Value)
            ' Every assignment of a complete key makes a database round trip and replaces all
            ' loaded fields, including the items. Assigning the number before unit and type loads
            ' nothing.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Affects only SledenBroj. It is kept across resets and loads.
    ''' </summary>
    Public Property DoBrojSleden() As Integer
        Get
            Return bDoBrojSleden
        End Get
        Set(ByVal Value As Integer)
            bDoBrojSleden = Value
        End Set
    End Property

    Public Property Datum_dok() As Date
        Get
            Return bDatum_dok
        End Get
        Set(ByVal Value As Date)
            bDatum_dok = Value
        End Set
    End Property

    Public Property Rok_Dosp() As Integer
        Get
            Return bRok_Dosp
        End Get
        Set(ByVal Value As Integer)
            bRok_Dosp = Value
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            bSifra_Kup = Trim(Value)
        End Set
    End Property

    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal Value As String)
            bSifra_Obj = Trim(Value)
        End Set
    End Property

    Public Property Sifra_Pat() As String
        Get
            Return bSifra_Pat
        End Get
        Set(ByVal Value As String)
            bSifra_Pat = Trim(Value)
        End Set
    End Property

    Public Property Kasa() As Decimal
        Get
            Return bKasa
        End Get
        Set(ByVal Value As Decimal)
            bKasa = Value
        End Set
    End Property

    Public Property Kto() As String
        Get
            Return bKto
        End Get
        Set(ByVal Value As String)
            bKto = Trim(Value)
        End Set
    End Property

    Public Property Toc200() As Decimal
        Get
            Return bToc200
        End Get
        Set(ByVal Value As Decimal)
            bToc200 = Value
        End Set
    End Property

    Public Property Danok1() As Decimal
        Get
            Return bDanok1
        End Get
        Set(ByVal Value As Decimal)
            bDanok1 = Value
        End Set
    End Property

    Public Property Danok2() As Decimal
        Get
            Return bDanok2
        End Get
        Set(ByVal Value As Decimal)
            bDanok2 = Value
        End Set
    End Property

    Public Property Identif_Br() As String
        Get
            Return bIdentif_Br
        End Get
        Set(ByVal Value As String)
            bIdentif_Br = Value
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            bOpis = Value
        End Set
    End Property

    Public Property KojaSmetka() As String
        Get
            Return bKojaSmetka
        End Get
        Set(ByVal Value As String)
            bKojaSmetka = Value
        End Set
    End Property

    Public Property SpecFormaPec() As String
        Get
            Return bSpecFormaPec
        End Get
        Set(ByVal Value As String)
            bSpecFormaPec = Value
        End Set
    End Property

    Public Property Sifra_Prev() As String
        Get
            Return bSifra_Prev
        End Get
        Set(ByVal Value As String)
            bSifra_Prev = Trim(Value)
        End Set
    End Property

    Public Property Datum_Ispor() As Date
        Get
            Return bDatum_Ispor
        End Get
        Set(ByVal Value As Date)
            bDatum_Ispor = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside. It is set by OdrediParamSporedTipdok or by loading a row.
    ''' </summary>
    Public ReadOnly Property Sifra_nal() As String
        Get
            Return bSifra_nal
        End Get
    End Property

    ''' <summary>
    ''' Filled only by Smesti from the Broj_Nal column, and never sent when saving.
    ''' </summary>
    Public ReadOnly Property Broj_nal() As Integer
        Get
            Return bBroj_nal
        End Get
    End Property

    ''' <summary>
    ''' Arrays are reference types, so the setter keeps the caller's array. Later changes the caller
    ''' makes to it are what ZacuvajStavki writes.
    ''' </summary>
    Public Property DokrZbStavki() As DokrZbStav()
        Get
            Return bDokrZbStavki
        End Get
        Set(ByVal Value As DokrZbStav())
            bDokrZbStavki = Value
        End Set
    End Property
#End Region

End Class
