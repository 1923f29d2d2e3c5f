' Maps one card-customer record and its list of detail rows between SQL Server stored procedures
' and an in-memory object built on BazaOpstObj. The class fills the base type's hooks: key
' handling, reset, parameter building for insert, update, delete and load, row copying in Smesti,
' and validation in VoRed. Detail rows live in acKorDetaliStr. They are read with a separate
' reader after the main record, and saved by deleting every stored detail for the customer and
' then inserting each array entry again. Property setters trim input, store only real changes and
' call ObrabCepnat(True); setting Sifra_OE reloads the record once both key parts are present.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient

Public Class BazaKartKor : Inherits BazaOpstObj
    'This one is called when you change properties of the current object
    Public Event DodeliOdObj()

    '*******BIZNIS SLOJ************
    Private bSifra_OE As String
    ''' <summary>
    ''' Customer code, the second key part. The public Sifra_Kor property is read-only, so this
    ''' changes only through SmestiKluc, KlucReset and Smesti when DaliSifra is True.
    ''' </summary>
    Private bSifra_Kor As String
    Private bImeKor As String
    Private bImeKor2 As String
    Private bImeKor3 As String
    Private bSifra_Kup As String
    Private bAdresa As String
    Private bPosta As String
    Private bSMesto As String
    Private bTelefon As String
    Private bLK As String
    Private bMatBr2 As String
    Private bMatBr3 As String
    Private bAktiven As String
    ''' <summary>
    ''' Decimal fields start at 0 after DrugoReset and are filled from the Novi_Limi and Poc_Popust
    ''' columns on load.
    ''' </summary>
    Private bNovLimit As Decimal
    Private bSifra_TipKartKor As String
    Private bPoc_Popust As Decimal
    Private bRegBrLK As String
    Private bRegBrKor2 As String
    Private bRegBrKor3 As String
    Private bTel2 As String
    Private bTelMobil As String
    Private bSifra_oe_Podigni As String
    ''' <summary>
    ''' bImeKup and bImeKartKor come only from the load result and are exposed read-only. ParamOpst
    ''' never sends them, so saving cannot change them.
    ''' </summary>
    Private bImeKup As String
    Private bImeKartKor As String

    ''' <summary>
    ''' Key requested through the public Podigni overload. It is kept apart from bSifra_OE and
    ''' bSifra_Kor so ParamKluc_OdParam can send it while the current key stays in place.
    ''' </summary>
    Private pSifra_OE As String
    Private pSifra_Kor As String

    '*******DETAL SLOJ************
    Private bIme As String
    Private bSredno_Ime As String
    Private bPrezime As String
    Private bDatum_Rag As Date
    Private bEmail As String
    Private bPol As String
    Private bProfesija As String
    Private bBracenStatus As String
    Private bZabelKart As String
    Private bTuzen As String
    Private bPodTipKart As String
    ''' <summary>
    ''' One detail row as sent to sp_ZacuvajKartKorDetali. A row is written only when Sifra_Kor is
    ''' non-blank, Rbr_Detal is non-zero and Tip_Detal is non-empty.
    ''' </summary>
    Structure KorDetaliStr
        Dim Sifra_Kor As String
        Dim Tip_Detal As String
        Dim Rbr_Detal As Integer
        Dim ImeDetal As String
        Dim ImeDetal2 As String
        Dim Pol As String 'diskriminator
        Dim Datum_Rag As Date 'diskriminator
        Dim TelMobil As String
        Dim Tel2 As String
        Dim BaranjeOd As String
    End Structure
    ''' <summary>
    ''' Nothing means no details are held, and saving then writes none. A zero-length array, as left
    ''' by a load that found no rows, also saves none because UBound is -1.
    ''' </summary>
    Private acKorDetaliStr() As KorDetaliStr

    '**********IMPLEMENTACIJA NA BAZNI FUNKCII***************
    '*******************************************************
    Overrides Function InternoIme() As String
        Return "KartKor"
    End Function
    ''' <summary>
    ''' Clears only the customer code and keeps bSifra_OE, so KompletenKluc(False) can still pass
    ''' after a key reset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Kor = ""
    End Sub
    ''' <summary>
    ''' Stores the given code directly as the key, without trimming and without the reload that the
    ''' Sifra_OE setter triggers.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Kor = Sifra  'smesti_kor(sifra) na select maksimum(kor)
    End Sub
    ''' <summary>
    ''' Puts every non-key field back to its blank default. Aktiven starts as "D", Tuzen as "N" and
    ''' Datum_Rag as today's date, so a record saved without edits sends those values. Setting
    ''' acKorDetaliStr to Nothing means the next insert writes no detail rows.
    ''' </summary>
    Overrides Sub DrugoReset()
        bImeKor = ""
        bImeKor2 = ""
        bImeKor3 = ""
        bSifra_Kup = ""
        bAdresa = ""
        bPosta = ""
        bSMesto = ""
        bTelefon = ""
        bLK = ""
        bMatBr2 = ""
        bMatBr3 = ""
        bAktiven = "D"
        bNovLimit = 0
        bSifra_TipKartKor = ""
        bPoc_Popust = 0
        bRegBrLK = ""
        bRegBrKor2 = ""
        bRegBrKor3 = ""
        bSifra_oe_Podigni = ""
        bImeKup = ""
        bImeKartKor = ""
        bIme = ""
        bSredno_Ime = ""
        bPrezime = ""
        bDatum_Rag = Today
        bEmail = ""
        bPol = ""
        bProfesija = ""
        bBracenStatus = ""
        bZabelKart = ""
        bTel2 = ""
        bTelMobil = ""
        bTuzen = "N"
        bPodTipKart = ""
        acKorDetaliStr = Nothing
        ' Raised last so listeners read the already-cleared fields.
        RaiseEvent DodeliOdObj()

    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Reuses the passed command for the detail procedure, which overwrites its CommandType,
    ''' CommandText and parameters. It returns True whatever the detail save did.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        ZacuvajKartKorDetali(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Calls sp_ZacuvajKartKorDetali once per qualifying array entry. Example: with three entries
    ''' where the second has Rbr_Detal 0, the procedure runs twice, for indexes 0 and 2.
    ''' </summary>
    Private Function ZacuvajKartKorDetali(ByVal MojCmd As SqlCommand) As Boolean
        Dim I As Integer
        ' Returning True here lets the save go on without detail rows.
        If acKorDetaliStr Is Nothing Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKartKorDetali"

            For I = 0 To UBound(acKorDetaliStr)
                ' Rows with a blank customer code, a zero sequence number or an empty type are
                ' skipped silently rather than rejected. Trim applies only to Sifra_Kor, so a
                ' Tip_Detal made of spaces still passes.
                If Trim(acKorDetaliStr(I).Sifra_Kor) <> "" AndAlso acKorDetaliStr(I).Rbr_Detal <> 0 AndAlso acKorDetaliStr(I).Tip_Detal <> "" Then
                    ' The same command carries every call, so without clearing, each call would
                    ' also carry parameters from the earlier rows.
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kor", acKorDetaliStr(I).Sifra_Kor))
                    .Parameters.Add(New SqlParameter("@Tip_Detal", acKorDetaliStr(I).Tip_Detal))
                    .Parameters.Add(New SqlParameter("@Rbr_Detal", acKorDetaliStr(I).Rbr_Detal))
                    .Parameters.Add(New SqlParameter("@ImeDetal", acKorDetaliStr(I).ImeDetal))
                    .Parameters.Add(New SqlParameter("@ImeDetal2", acKorDetaliStr(I).ImeDetal2))
                    .Parameters.Add(New SqlParameter("@Pol", acKorDetaliStr(I).Pol))
                    .Parameters.Add(New SqlParameter("@Datum_Rag", acKorDetaliStr(I).Datum_Rag))
                    .Parameters.Add(New SqlParameter("@TelMobil", acKorDetaliStr(I).TelMobil))
                    .Parameters.Add(New SqlParameter("@Tel2", acKorDetaliStr(I).Tel2))
                    .Parameters.Add(New SqlParameter("@BaranjeOd", acKorDetaliStr(I).BaranjeOd))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True

    End Function
    ''' <summary>
    ''' Updates details by replacing them: all stored rows for bSifra_Kor are deleted, then the
    ''' array is inserted again. Reversing the order would delete the rows just inserted. When
    ''' acKorDetaliStr is Nothing the delete still runs and nothing is inserted, so that update
    ''' leaves no stored details.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        'Keep in mind: first delete then add
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    ''' <summary>
    ''' Deletes by bSifra_Kor only, whereas inserts use each row's own Sifra_Kor, so stored rows
    ''' under a different code are not removed here.
    ''' </summary>
    Private Function BrisiSiteKartKorDetali(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKartKorDetali"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kor", bSifra_Kor))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        BrisiSiteKartKorDetali(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Takes the key from its argument rather than bSifra_Kor, so the details match the code that
    ''' was asked for.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSifra_Kor As String, ByVal cnTek As SqlConnection)
        'Detail reading is done in this sub
        PodigniSiteKartKorDetali(pSifra_Kor, cnTek)
    End Sub

    ''' <summary>
    ''' Builds its own command on the given connection, which ExecuteReader needs already open, and
    ''' rebuilds acKorDetaliStr from scratch. Example: three returned rows take C from -1 to 2 and
    ''' leave an array of length 3. No rows leave a zero-length array, not Nothing.
    ''' </summary>
    Private Function PodigniSiteKartKorDetali(ByVal pSifra_Kor As String, ByVal cntek As SqlConnection) As Boolean
        Dim cmd As SqlCommand = New SqlCommand
        Dim reader As SqlDataReader
        Dim C As Integer

        With cmd
            .Connection = cntek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKartKorDetali"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kor", pSifra_Kor))
        End With

        reader = cmd.ExecuteReader
        C = -1
        ' ReDim to -1 creates an empty array, so the Preserve below always has an array to extend.
        ReDim acKorDetaliStr(-1)
        While reader.Read()
            C += 1
            ' Grows the array by one element per row, copying the earlier rows each time.
            ReDim Preserve acKorDetaliStr(C)
            With acKorDetaliStr(C)
                .Sifra_Kor = Konv.ObjVoStr(reader("Sifra_Kor"))
                .Tip_Detal = Konv.ObjVoStr(reader("Tip_Detal"))
                .Rbr_Detal = Konv.ObjVoInt(reader("Rbr_Detal"))
                .ImeDetal = Konv.ObjVoStr(reader("ImeDetal"))
                .ImeDetal2 = Konv.ObjVoStr(reader("ImeDetal2"))
                .Pol = Konv.ObjVoStr(reader("Pol"))
                .TelMobil = Konv.ObjVoStr(reader("TelMobil"))
                .Tel2 = Konv.ObjVoStr(reader("Tel2"))
                .Datum_Rag = Konv.ObjVoDate(reader("Datum_Rag"))
                .BaranjeOd = Konv.ObjVoStr(reader("BaranjeOd"))
            End With

        End While
        ' Closing the reader frees the connection for commands that follow on it.
        reader.Close()
        Return True
    End Function

    ''' <summary>
    ''' Insert and update send the same parameter list through ParamOpst and differ only in the
    ''' procedure name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKartKor"
            ParamOpst(MojCmd, True)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKartKor"
            ParamOpst(MojCmd, False)
        End With
    End Sub
    ''' <summary>
    ''' Builds the full parameter list from the current fields: the key first through ParamKluc,
    ''' then every stored column. An empty type code, pickup unit or Tuzen is sent as DBNull, so the
    ''' database gets NULL rather than an empty string.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@ImeKor", bImeKor))
            .Parameters.Add(New SqlParameter("@ImeKor2", bImeKor2))
            .Parameters.Add(New SqlParameter("@ImeKor3", bImeKor3))
            .Parameters.Add(New SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New SqlParameter("@Posta", bPosta))
            .Parameters.Add(New SqlParameter("@SMesto", bSMesto))
            .Parameters.Add(New SqlParameter("@LK", bLK))
            .Parameters.Add(New SqlParameter("@MaticenBr2", bMatBr2))
            .Parameters.Add(New SqlParameter("@MaticenBr3", bMatBr3))
            .Parameters.Add(New SqlParameter("@Aktiven", bAktiven))
            .Parameters.Add(New SqlParameter("@Telefon", bTelefon))
            .Parameters.Add(New SqlParameter("@Nov_Limit", bNovLimit))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' IIf returns Object, which the SqlParameter constructor accepts, so the DBNull and
            ' string arms compile under Option Strict.
            .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", IIf(bSifra_TipKartKor = "", DBNull.Value, bSifra_TipKartKor)))
            .Parameters.Add(New SqlParameter("@Poc_Popust", bPoc_Popust))
            .Parameters.Add(New SqlParameter("@RegBrLK", bRegBrLK))
            .Parameters.Add(New SqlParameter("@RegBrKor2", bRegBrKor2))
            .Parameters.Add(New SqlParameter("@RegBrKor3", bRegBrKor3))
            .Parameters.Add(New SqlParameter("@Ime", bIme))
            .Parameters.Add(New SqlParameter("@Sredno_Ime", bSredno_Ime))
            .Parameters.Add(New SqlParameter("@Prezime", bPrezime))
            .Parameters.Add(New SqlParameter("@datum_Rag", bDatum_Rag))
            .Parameters.Add(New SqlParameter("@EMail", bEmail))
            .Parameters.Add(New SqlParameter("@Pol", bPol))
            .Parameters.Add(New SqlParameter("@Profesija", bProfesija))
            .Parameters.Add(New SqlParameter("@BracenStatus", bBracenStatus))
            .Parameters.Add(New SqlParameter("@Tel2", bTel2))
            .Parameters.Add(New SqlParameter("@TelMobil", bTelMobil))
            .Parameters.Add(New SqlParameter("@ZabelKart", bZabelKart))
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Podigni", IIf(bSifra_oe_Podigni = "", DBNull.Value, Konv.ObjVoInt(bSifra_oe_Podigni))))
            .Parameters.Add(New SqlParameter("@Tuzen", IIf(bTuzen = "", DBNull.Value, bTuzen)))
            ' When blank, @PodTipKart is left out entirely, so the procedure gets no argument for
            ' it rather than an empty string or NULL.
            If bPodTipKart <> "" Then
                .Parameters.Add(New SqlParameter("@PodTipKart", bPodTipKart))
            End If

        End With
    End Sub
    ''' <summary>
    ''' Convert.ToInt16 needs bSifra_OE to hold a whole number from -32768 to 32767. An empty or
    ''' non-numeric code throws FormatException, and a larger number throws OverflowException.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_OE)))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", bSifra_Kor))
        End With
    End Sub
    ''' <summary>
    ''' Same as ParamKluc but uses the key stored by the public Podigni overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_OE)))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", pSifra_Kor))
        End With
    End Sub
    ''' <summary>
    ''' Deleting needs only the two key parts. Detail rows are removed separately through
    ''' DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKartKor"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(bSifra_OE)))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", bSifra_Kor))
        End With
    End Sub
    ''' <summary>
    ''' Checks the customer name, then the buyer code, then the card type when
    ''' TekParam.DozvTipKupKart is "N"; only the first missing one is reported. The message joins
    ''' the resource strings for "nevneseno", "pole" and the field key. Example: an empty ImeKor
    ''' gives the first two texts followed by the text for "Ime".
    ''' </summary>
    Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Const Nevnes As String = "nevneseno"
        Const Pole As String = "pole"
        Dim Poraka As String, Poraka1 As String, Poraka2 As String
        Dim bNesoodvetna As Boolean

        bNesoodvetna = False
        Poraka1 = resTek.GetStrRob(Nevnes)
        Poraka2 = resTek.GetStrRob(Pole)
        Poraka = ""
        ' An undefined object fails with the fixed text "Nedefiniran" before any field is checked.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeKor = "" Then
            Poraka = resTek.GetStrRob("Ime")
            bNesoodvetna = True
        ElseIf bSifra_Kup = "" Then
            Poraka = resTek.GetStrRob("m-kupuvac")
            bNesoodvetna = True
        ElseIf bSifra_TipKartKor = "" AndAlso TekParam.DozvTipKupKart = "N" Then
            Poraka = resTek.GetStrRob("m-tipkor")
            bNesoodvetna = True
        End If
        If bNesoodvetna Or Poraka <> "" Then
            NasaGreska.Poraka = Poraka1 + Poraka2 + Poraka
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies one result row into the fields. The key columns are copied only when DaliSifra is
    ''' True, so the data can be refreshed without touching the key. A missing column or bad value
    ''' shows a message box; fields read before the failure keep their new values and the rest stay
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' Convert.ToString turns DBNull into an empty string, so these key and name
                ' columns can be trimmed even when NULL.
                bSifra_OE = Convert.ToString(sqlRead("sifra_oe")).Trim
                bSifra_Kor = Convert.ToString(sqlRead("sifra_kor")).Trim
            End If
            bImeKor = Convert.ToString(sqlRead("ImeKor")).Trim
            bImeKor2 = Convert.ToString(sqlRead("ImeKor2")).Trim
            bImeKor3 = Convert.ToString(sqlRead("ImeKor3")).Trim
            bSifra_Kup = Convert.ToString(sqlRead("Sifra_Kup")).Trim
            bAdresa = Konv.ObjVoStr(sqlRead("adresa")).Trim
            bPosta = Konv.ObjVoStr(sqlRead("posta")).Trim
            bSMesto = Konv.ObjVoStr(sqlRead("smesto")).Trim
            bTelefon = Konv.ObjVoStr(sqlRead("telefon")).Trim
            bLK = Konv.ObjVoStr(sqlRead("lk")).Trim
            bMatBr2 = Konv.ObjVoStr(sqlRead("MaticenBr2")).Trim
            bMatBr3 = Konv.ObjVoStr(sqlRead("MaticenBr3")).Trim
            bAktiven = Konv.ObjVoStr(sqlRead("aktiven")).Trim
            bNovLimit = Konv.ObjVoDec(sqlRead("Novi_Limi"))
            ' The type code and pickup unit are stored without trimming, unlike the other text
            ' columns. Padded values from the database therefore stay padded and compare unequal
            ' to trimmed input in the setters.
            bSifra_TipKartKor = Konv.ObjVoStr(sqlRead("Sifra_TipKartKor"))
            bPoc_Popust = Konv.ObjVoDec(sqlRead("Poc_Popust"))
            bRegBrLK = Konv.ObjVoStr(sqlRead("RegBrLK")).Trim()
            bRegBrKor2 = Konv.ObjVoStr(sqlRead("RegBrKor2")).Trim()
            bRegBrKor3 = Konv.ObjVoStr(sqlRead("RegBrKor3")).Trim()
            bSifra_oe_Podigni = Konv.ObjVoStr(sqlRead("Sifra_Oe_Podigni"))
            bImeKup = Konv.ObjVoStr(sqlRead("ImeKup")).Trim()
            bImeKartKor = Konv.ObjVoStr(sqlRead("ImeKartKor")).Trim()
            'detail
            bIme = Konv.ObjVoStr(sqlRead("Ime")).Trim
            bSredno_Ime = Konv.ObjVoStr(sqlRead("Sredno_Ime")).Trim()
            bPrezime = Konv.ObjVoStr(sqlRead("Prezime")).Trim()
            bDatum_Rag = Konv.ObjVoDate(sqlRead("Datum_Rag"))
            bEmail = Konv.ObjVoStr(sqlRead("Email")).Trim()
            bPol = Konv.ObjVoStr(sqlRead("Pol")).Trim()
            bProfesija = Konv.ObjVoStr(sqlRead("Profesija")).Trim()
            bBracenStatus = Konv.ObjVoStr(sqlRead("BracenStatus")).Trim()
            bTel2 = Konv.ObjVoStr(sqlRead("tel2")).Trim()
            bTelMobil = Konv.ObjVoStr(sqlRead("TelMobil")).Trim()
            bZabelKart = Konv.ObjVoStr(sqlRead("ZabelKart")).Trim()
            bTuzen = Konv.ObjVoStr(sqlRead("Tuzen")).Trim()
            bPodTipKart = Konv.ObjVoStr(sqlRead("PodTipKart")).Trim()

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Kor As String)
        pSifra_Kor = TekProm.SrediSifra(pSifra_Kor, TekParam.KartKor_Dolz_Sifra)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_Kor))
            .Parameters.Add(New SqlParameter("@Tabela", "KartKor"))
        End With
    End Sub
    ''' <summary>
    ''' With SebePodigni True, the object's own key in bSifra_OE and bSifra_Kor is sent. With False,
    ''' pSifra_OE and pSifra_Kor, set by the public Podigni overload, are sent instead.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKartKor"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With

    End Sub
    ''' <summary>
    ''' GledajBroj False checks only bSifra_OE; True needs both key parts. Example: bSifra_OE "3"
    ''' with an empty bSifra_Kor gives True for False and False for True.
    ''' </summary>
    Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = "" Then Return False
        If GledajBroj AndAlso bSifra_Kor = "" Then Return False
        Return True
    End Function


    ''' <summary>
    ''' The requested key is held in the p fields rather than written to bSifra_OE, whose setter
    ''' would start a reload of its own. DodeliOdObj is raised whether or not the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_Kor As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_OE = Sifra_oe
        pSifra_Kor = Sifra_Kor
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reloads the record for the key already held, using the PostoiNepostoi option. The error
    ''' details are discarded, so callers see only the Boolean.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Setting a different code reloads the customer at once when bSifra_Kor is also set; with an
    ''' empty customer code, only the field changes. Unlike the other setters, this one does not
    ''' call ObrabCepnat.
    ''' </summary>
    Public Property Sifra_OE() As String
        Get
            Sifra_OE = bSifra_OE
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bSifra_OE Then
                bSifra_OE = Temp
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read-only. The customer code changes only by loading, SmestiKluc or KlucReset.
    ''' </summary>
    Public ReadOnly Property Sifra_Kor() As String
        Get
            Sifra_Kor = bSifra_Kor
        End Get
    End Property
    ''' <summary>
    ''' Each setter like this trims the input and does nothing when the trimmed value equals the
    ''' stored one; only a real change calls ObrabCepnat(True). The Trim function turns Nothing into
    ''' an empty string.
    ''' </summary>
    Public Property ImeKor() As String
        Get
            ImeKor = bImeKor
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bImeKor Then
                bImeKor = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImeKor2() As String
        Get
            ImeKor2 = bImeKor2
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bImeKor2 Then
                bImeKor2 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImeKor3() As String
        Get
            ImeKor3 = bImeKor3
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bImeKor3 Then
                bImeKor3 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Adresa() As String
        Get
            Adresa = bAdresa
        End Get
        Set(ByVal Value As String)
            ' The address is stored untrimmed, so " a" and "a" count as different. Smesti trims it
            ' on load.
            Dim Temp As String = Value
            If Temp <> bAdresa Then
                bAdresa = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Posta() As String
        Get
            Posta = bPosta
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bPosta Then
                bPosta = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SMesto() As String
        Get
            SMesto = bSMesto
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bSMesto Then
                bSMesto = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Telefon() As String
        Get
            Telefon = bTelefon
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bTelefon Then
                bTelefon = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Tel2() As String
        Get
            Tel2 = bTel2
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bTel2 Then
                bTel2 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property TelMobil() As String
        Get
            TelMobil = bTelMobil
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bTelMobil Then
                bTelMobil = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property LK() As String
        Get
            LK = bLK
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bLK Then
                bLK = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property MaticenBr2() As String
        Get
            MaticenBr2 = bMatBr2
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bMatBr2 Then
                bMatBr2 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property MaticenBr3() As String
        Get
            MaticenBr3 = bMatBr3
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bMatBr3 Then
                bMatBr3 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Aktiven() As String
        Get
            Aktiven = bAktiven
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bAktiven Then
                bAktiven = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Oe_POdigni() As String
        Get
            Sifra_Oe_POdigni = bSifra_oe_Podigni
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bSifra_oe_Podigni Then
                bSifra_oe_Podigni = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Numeric setters compare Decimal values, and 5 equals 5.00, so replacing one with the other
    ''' does not call ObrabCepnat.
    ''' </summary>
    Public Property Nov_limit() As Decimal
        Get
            Nov_limit = bNovLimit
        End Get
        Set(ByVal Value As Decimal)
            If bNovLimit <> Value Then
                bNovLimit = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bSifra_Kup Then
                bSifra_Kup = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_TipKartKor() As String
        Get
            Sifra_TipKartKor = bSifra_TipKartKor
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bSifra_TipKartKor Then
                bSifra_TipKartKor = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Poc_Popust() As Decimal
        Get
            Poc_Popust = bPoc_Popust
        End Get
        Set(ByVal Value As Decimal)
            If bPoc_Popust <> Value Then
                bPoc_Popust = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property RegBrLK() As String
        Get
            RegBrLK = bRegBrLK
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bRegBrLK Then
                bRegBrLK = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled only by Smesti. Changing Sifra_Kup does not update this until the record is reloaded.
    ''' </summary>
    Public ReadOnly Property ImeKup() As String
        Get
            Return bImeKup
        End Get
    End Property

    Public ReadOnly Property ImeKartKor() As String
        Get
            Return bImeKartKor
        End Get
    End Property

    Public Property RegBrKor2() As String
        Get
            RegBrKor2 = bRegBrKor2
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bRegBrKor2 Then
                bRegBrKor2 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property RegBrKor3() As String
        Get
            RegBrKor3 = bRegBrKor3
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bRegBrKor3 Then
                bRegBrKor3 = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    'detali
    Public Property Ime() As String
        Get
            Ime = bIme
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bIme Then
                bIme = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SrednoIme() As String
        Get
            SrednoIme = bSredno_Ime
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bSredno_Ime Then
                bSredno_Ime = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Prezime() As String
        Get
            Prezime = bPrezime
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bPrezime Then
                bPrezime = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Compares full Date values including the time, so the same day with a different time counts
    ''' as a change.
    ''' </summary>
    Public Property Datum_Rag() As Date
        Get
            Datum_Rag = bDatum_Rag
        End Get
        Set(ByVal Value As Date)
            If bDatum_Rag <> Value Then
                bDatum_Rag = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Email() As String
        Get
            Email = bEmail
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bEmail Then
                bEmail = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Pol() As String
        Get
            Pol = bPol
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bPol Then
                bPol = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Profesija() As String
        Get
            Profesija = bProfesija
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bProfesija Then
                bProfesija = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ZabelKart() As String
        Get
            ZabelKart = bZabelKart
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bZabelKart Then
                bZabelKart = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property BracenStatus() As String
        Get
            BracenStatus = bBracenStatus
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bBracenStatus Then
                bBracenStatus = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Tuzen() As String
        Get
            Tuzen = bTuzen
        End Get
        Set(ByVal Value As String)
            Dim Temp As String = Trim(Value)
            If Temp <> bTuzen Then
                bTuzen = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property PodTipKart() As String
        Get
            PodTipKart = bPodTipKart
        End Get
        Set(ByVal Value As String)
            ' Uses the String.Trim method, so assigning Nothing throws NullReferenceException,
            ' unlike the setters that use the Trim function.
            Dim Temp As String = Value.Trim
            If Temp <> bPodTipKart Then
                bPodTipKart = Temp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so edits through it change what the next save
    ''' writes without calling ObrabCepnat. The setter copies each element into a new array;
    ''' KorDetaliStr is a structure, so later changes to the caller's array do not reach this
    ''' object.
    ''' </summary>
    Public Property KartKorDetaliSite() As KorDetaliStr()
        Get
            Return acKorDetaliStr
        End Get
        Set(ByVal Value As KorDetaliStr())
            If Value Is Nothing Then
                acKorDetaliStr = Nothing
            Else
                ' An empty array gives N = -1. ReDim to -1 then yields a zero-length array, and
                ' the loop runs zero times.
                Dim N As Integer = UBound(Value)
                Dim J As Integer
                ReDim acKorDetaliStr(N)
                For J = 0 To N
                    acKorDetaliStr(J) = Value(J)
                Next
            End If
        End Set
    End Property



    ''' <summary>
    ''' Loads a separate object by customer code with the Postoecki option and returns its trimmed
    ''' name. It returns an empty string when the load fails. No existing object is touched.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifKor As String) As String
        Dim objKartKor As BazaKartKor
        objKartKor = New BazaKartKor
        Dim N As Greski
        If objKartKor.Podigni(wSifKor, PodigniOpcii.Postoecki, N) Then
            Return objKartKor.ImeKor.Trim
        Else
            Return ""
        End If
    End Function

End Class
