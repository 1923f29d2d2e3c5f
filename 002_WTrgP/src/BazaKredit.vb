' Maps one Kredit row, keyed by Sifra_oe plus Broj_kredit, to and from stored procedures, together
' with its two child lists: article lines (KreditSta) and transaction lines (KreditTra).
' BazaKredit fits into BazaOpstObj by overriding its hooks. ParamNov, ParamIzm, ParamBrisi and
' ParamPodigni set the command text and parameters for the header. Smesti copies a reader row into
' the fields, and the Dodatno and PodigniDodatno overrides handle the child rows on the same
' command or connection. Most property setters call ObrabCepnat(True) when the value changes,
' while setting a key part so that the key is complete reloads the object through SebePodigni.
' SledenBroj and StaviStatusKredit are shared helpers that work without an instance.
Imports System.Data.SqlClient
Public Class BazaKredit
    Inherits BazaOpstObj

#Region " Strukturi "

    ''' <summary>
    ''' One article line. Loading fills every field, but ZacuvajKreditStavki sends only Rbr,
    ''' Sifra_Art, Kolicina, DokCena and PosnPren, so ImeArt and the three Dokr fields are only ever
    ''' read from the database.
    ''' </summary>
    Public Structure KreditSta
        Dim Rbr As Integer
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim Kolicina As Decimal
        Dim DokCena As Decimal
        Dim PosnPren As Decimal
        Dim Sifra_Oe_Dokr As Integer
        Dim Sifra_Dok_Dokr As Integer
        Dim Broj_Dok_Dokr As Integer

    End Structure

    ''' <summary>
    ''' One transaction line. ZacuvajKreditTransakc writes Rbr_KreditTrans, Dolzi, Pobaruva, Kurs
    ''' and Datum_Dosp; Datum_Kontra and the two Plateno fields are filled only when loading.
    ''' </summary>
    Public Structure KreditTra
        Dim Rbr_KreditTrans As Integer
        Dim Dolzi As Decimal
        Dim Pobaruva As Decimal
        Dim Kurs As Decimal
        Dim Datum_Dosp As Date
        Dim Datum_Kontra As Date
        Dim Plateno_Dolzi As Decimal
        Dim Plateno_Pobar As Decimal
    End Structure

#End Region

#Region " Atributi "

    Private bSifOE As String
    Private bBroj_kredit As Integer
    Private bSifra_Kor As String
    Private bDatum_Kredit As Date
    Private bDatumPoc_Kredit As Date
    Private bBroj_Rati As Integer
    Private bVkupenProcQualerex As Decimal
    Private bNacin_presm As Integer
    Private bVkupnaGlavnica As Decimal
    Private bVkupnaKamata As Decimal
    Private bPlatenoVednas As Decimal
    ''' <summary>
    ''' bPlatenoRati, like bDatum_posl_opomena and bDatum_Status, is read by Smesti but is not among
    ''' the parameters ParamOpst builds, so a header save does not write it from here.
    ''' </summary>
    Private bPlatenoRati As Decimal
    Private bKurs As Decimal
    Private bOpisKredit As String
    Private bStatus_kredit As String
    Private bDatum_Sud As Date
    Private bDatum_posl_opomena As Date
    Private bDatum_Status As Date
    Private bTip_Posl_Opomena As String
    Private bDatum_odzemeno As Date

    ''' <summary>
    ''' After DrugoReset this is a zero-length array, after a load it is sized exactly to the rows
    ''' read, and it becomes Nothing only if StavkiKredit is set to Nothing; both save helpers treat
    ''' Nothing as nothing to write.
    ''' </summary>
    Private bStavkiKredit() As KreditSta

    Private bKreditTrans() As KreditTra

    Private bProcQualerex As Decimal

    ''' <summary>
    ''' Display names filled only by Smesti and exposed through read-only properties; none of them
    ''' is sent to the database.
    ''' </summary>
    Private tImeKor As String

    Private tImeKreditStatus As String
    Private tImeKreditTipOpomena As String

    ''' <summary>
    ''' Key passed to the public Podigni overload; ParamKluc_OdParam reads these, so another record
    ''' can be loaded without assigning bSifOE or bBroj_kredit through their setters, which would
    ''' trigger a reload.
    ''' </summary>
    Private pSifOe As String
    Private pBroj_Kredit As Integer

#End Region

#Region " Konstruktori "
    Public Sub New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "Kredit"
    End Function

    ''' <summary>
    ''' Clears only the two key fields; DrugoReset clears the rest, so a full reset needs both.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bBroj_kredit = 0
        bSifOE = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        bBroj_kredit = ID
    End Sub

    ''' <summary>
    ''' Datum_Kredit and DatumPoc_Kredit start at today, the other dates at Konv.DefDatum. ReDim
    ''' with upper bound -1 leaves both child arrays zero-length rather than Nothing, so UBound
    ''' returns -1 and the save loops run zero times.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifra_Kor = ""
        bDatum_Kredit = Date.Today
        bDatumPoc_Kredit = Date.Today
        bBroj_Rati = 0
        bVkupenProcQualerex = 0
        bProcQualerex = 0
        bNacin_presm = 0
        bVkupnaGlavnica = 0
        bVkupnaKamata = 0
        bPlatenoVednas = 0
        bPlatenoRati = 0
        bKurs = 0
        bOpisKredit = ""
        bStatus_kredit = ""
        bDatum_Sud = Konv.DefDatum
        bDatum_posl_opomena = Konv.DefDatum
        bDatum_Status = Konv.DefDatum
        bTip_Posl_Opomena = ""
        bDatum_odzemeno = Konv.DefDatum
        tImeKor = ""

        PrazniTugiSifri()

        ReDim bStavkiKredit(-1)
        ReDim bKreditTrans(-1)

        ' Raised last, after every field and both arrays have been cleared.
        RaiseEvent DodeliOdObj()
    End Sub

    Event DodeliOdObj()

    Event SmenetBroj()

    ''' <summary>
    ''' Clears the display names that Smesti reads only when ImeTugaSifra is set.
    ''' </summary>
    Private Sub PrazniTugiSifri()
        tImeKreditStatus = ""
        tImeKreditTipOpomena = ""
    End Sub

#End Region

#Region " Javni Procedurki "


    ''' <summary>
    ''' Raises DodeliOdObj; this override, DrugoReset and SebePodigni are the three places in the
    ''' class that raise it.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Makes the same ObrabCepnat(True) call the setters make, without changing any field; edits
    ''' made directly to elements of the arrays returned by StavkiKredit or StavkiTrans never make
    ''' that call themselves.
    ''' </summary>
    Public Sub ForsCepnat()
        Me.ObrabCepnat(True)
    End Sub

#End Region

#Region " Privatni Procedurki "

    ''' <summary>
    ''' ParamNov and ParamIzm differ only in the procedure name; both use the parameter list built
    ''' by ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajKredit"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniKredit"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first keeps parameters from an earlier use of the same command from
            ' carrying over; ParamKluc then adds the two key parameters ahead of the rest.
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Sifra_kor", Konv.ObjVoStr(bSifra_Kor)))
            .Parameters.Add(New SqlParameter("@Datum_Kredit", bDatum_Kredit))
            .Parameters.Add(New SqlParameter("@DatumPoc_kredit", bDatumPoc_Kredit))
            .Parameters.Add(New SqlParameter("@Broj_rati", bBroj_Rati))
            .Parameters.Add(New SqlParameter("@VkupenProcQualerex", bVkupenProcQualerex))
            .Parameters.Add(New SqlParameter("@Nacin_Presm", bNacin_presm))
            .Parameters.Add(New SqlParameter("@VkupnaGlavnica", bVkupnaGlavnica))
            .Parameters.Add(New SqlParameter("@VkupnaKamata", bVkupnaKamata))
            .Parameters.Add(New SqlParameter("@PlatenoVednas", bPlatenoVednas))
            .Parameters.Add(New SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlParameter("@OpisKredit", bOpisKredit))

            ' An empty status is sent as DBNull rather than an empty string, and Tip_Posl_Opomena
            ' below follows the same rule. Dates are sent as they are, so a Konv.DefDatum value
            ' reaches the procedure unchanged.
            If bStatus_kredit <> "" Then
                .Parameters.Add(New SqlParameter("@Status_Kredit", bStatus_kredit))
            Else
                .Parameters.Add(New SqlParameter("@Status_Kredit", DBNull.Value))
            End If

            .Parameters.Add(New SqlParameter("@datum_sud", bDatum_Sud))

            If bTip_Posl_Opomena <> "" Then
                .Parameters.Add(New SqlParameter("@Tip_Posl_Opomena", bTip_Posl_Opomena))
            Else
                .Parameters.Add(New SqlParameter("@Tip_Posl_Opomena", DBNull.Value))
            End If

            .Parameters.Add(New SqlParameter("@Datum_Odzemeno", bDatum_odzemeno))

            .Parameters.Add(New SqlParameter("@ProcQualerex", bProcQualerex))

        End With
    End Sub

    ''' <summary>
    ''' The delete needs only the key; DodatnoBrisi removes the child rows with separate procedures.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKredit"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Returns False with NasaGreska.Poraka set when the object is Nedefiniran, when Broj_Rati is
    ''' 0, or when Sifra_Kor is empty. The field checks are exclusive: with Broj_Rati 0 and an empty
    ''' Sifra_Kor, only the rati message is built. The message joins the "nevneseno", "pole" and
    ''' field-specific resource strings. Only zero is rejected, so any other count, including a
    ''' negative one, passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim porakaRob As String
        Dim Poraka1, Poraka2 As String
        porakaRob = resTek.GetStrRob("nevneseno")
        Poraka1 = resTek.GetStrRob("pole")
        Poraka2 = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bBroj_Rati = 0 Then
            Poraka2 = resTek.GetStrRob("m-brrati")
        ElseIf bSifra_Kor = "" Then
            Poraka2 = resTek.GetStrRob("m-sifkor")
        End If
        If Poraka2 <> "" Then
            NasaGreska.Poraka = porakaRob & Poraka1 & Poraka2
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key columns come from the row; when it is False, bSifOE and
    ''' bBroj_kredit keep their current values. Any exception, such as a column name missing from
    ''' the reader, is shown in a message box and not rethrown, leaving the fields assigned so far
    ''' set and the rest unchanged.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Dim pos As Integer = -1
        Try
            If DaliSifra Then
                bSifOE = Convert.ToString(sqlRead("Sifra_oe"))
                bBroj_kredit = Convert.ToInt32(sqlRead("Broj_kredit"))
            End If
            bSifra_Kor = Konv.ObjVoStr(sqlRead("Sifra_Kor")).Trim()
            bDatum_Kredit = Konv.ObjVoDate(sqlRead("Datum_Kredit"))
            bDatumPoc_Kredit = Konv.ObjVoDate(sqlRead("DatumPoc_Kredit"))
            bBroj_Rati = Konv.ObjVoInt(sqlRead("Broj_rati"))
            bVkupenProcQualerex = Konv.ObjVoDec(sqlRead("VkupenProcQualerex"))
            bNacin_presm = Konv.ObjVoInt(sqlRead("Nacin_presm"))
            bVkupnaGlavnica = Konv.ObjVoDec(sqlRead("VkupnaGlavnica"))
            bVkupnaKamata = Konv.ObjVoDec(sqlRead("VkupnaKamata"))
            bPlatenoVednas = Konv.ObjVoDec(sqlRead("PlatenoVednas"))
            bPlatenoRati = Konv.ObjVoDec(sqlRead("PlatenoRati"))
            bKurs = Konv.ObjVoDec(sqlRead("Kurs"))
            bOpisKredit = Konv.ObjVoStr(sqlRead("OpisKredit")).Trim()
            bStatus_kredit = Konv.ObjVoStr(sqlRead("Status_kredit")).Trim()
            bDatum_Sud = Konv.ObjVoDate(sqlRead("Datum_Sud"))
            bDatum_posl_opomena = Konv.ObjVoDate(sqlRead("Datum_posl_opomena"))
            bDatum_Status = Konv.ObjVoDate(sqlRead("Datum_Status"))
            bTip_Posl_Opomena = Konv.ObjVoStr(sqlRead("Tip_posl_Opomena")).Trim()
            bDatum_odzemeno = Konv.ObjVoDate(sqlRead("Datum_odzemeno"))
            bProcQualerex = Konv.ObjVoDec(sqlRead("ProcQualerex"))

            tImeKor = Konv.ObjVoStr(sqlRead("ImeKor")).Trim()

            ' When ImeTugaSifra is False the two name columns are not read at all and earlier
            ' names are cleared, so the reader need not contain ImeStatusKredit or ImeTipOpomena.
            If ImeTugaSifra Then
                tImeKreditStatus = Konv.ObjVoStr(sqlRead("ImeStatusKredit"))
                tImeKreditTipOpomena = Konv.ObjVoStr(sqlRead("ImeTipOpomena"))
            Else
                PrazniTugiSifri()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the child rows after the header, article lines first and then transactions, each with
    ''' its own command on cnTek; each method closes its reader before the next one executes on the
    ''' same connection.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)

        PodigniKreditStavki(cnTek)

        PodigniKreditTransakc(cnTek)

    End Sub

    ''' <summary>
    ''' Reads all article lines for the current key into bStavkiKredit, using a buffer that grows in
    ''' steps of 100 and is trimmed to the exact row count at the end.
    ''' </summary>
    Private Sub PodigniKreditStavki(ByVal cnTek As SqlConnection)

        Dim pos As Integer
        Dim poscap As Integer
        Dim cmdTrgKred As New SqlCommand
        Dim sqlVr As SqlDataReader

        pos = -1
        poscap = 100
        ' Starts with indices 0 to 100 (101 slots); pos is the last filled index, and -1 means
        ' none.
        ReDim bStavkiKredit(poscap)

        With cmdTrgKred
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKreditStavki"
            .Parameters.Clear()
            ParamKluc(cmdTrgKred)

        End With

        sqlVr = cmdTrgKred.ExecuteReader
        Try
        With sqlVr
            Do While .Read
                pos = pos + 1

                ' Grows once pos passes the capacity. Example: with 150 rows, the 102nd row sets
                ' pos to 101, poscap becomes 200, and the final ReDim trims the array to indices 0
                ' to 149.
                If pos > poscap Then
                    poscap = poscap + 100
                    ReDim Preserve bStavkiKredit(poscap)
                End If

                With bStavkiKredit(pos)

                    ' Rbr_KredArt goes through Convert.ToInt16, so a value outside -32768 to 32767
                    ' throws OverflowException. Convert.ToDecimal on a DBNull Kolic throws, while
                    ' Convert.ToString returns an empty string for DBNull. Such exceptions leave
                    ' the method after Finally has closed the reader.
                    .Rbr = Convert.ToInt16(sqlVr("Rbr_KredArt"))
                    .Sifra_Art = Convert.ToString(sqlVr("Sifra_art"))
                    .ImeArt = Convert.ToString(sqlVr("Imeart"))
                    .Kolicina = Convert.ToDecimal(sqlVr("Kolic"))
                    .DokCena = Konv.ObjVoDec(sqlVr("DokCena"))
                    .PosnPren = Konv.ObjVoDec(sqlVr("POsnPren"))
                    .Sifra_Oe_Dokr = Konv.ObjVoInt((sqlVr("Sifra_Oe_Dokr")))
                    .Sifra_Dok_Dokr = Konv.ObjVoInt((sqlVr("Sifra_Dok_Dokr")))
                    .Broj_Dok_Dokr = Konv.ObjVoInt((sqlVr("Broj_Dok_Dokr")))
                End With

            Loop

            ' Trims to the rows actually read; with no rows pos is still -1 and the array becomes
            ' zero-length.
            ReDim Preserve bStavkiKredit(pos)

        End With

        Finally
            ' Closes the reader even when a conversion throws, which frees the connection for the
            ' next command.
            sqlVr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Same growth-and-trim scheme as PodigniKreditStavki, filling bKreditTrans from
    ''' sp_PodigniKreditTransakc with every column converted through Konv.
    ''' </summary>
    Private Sub PodigniKreditTransakc(ByVal cnTek As SqlConnection)

        Dim pos As Integer
        Dim poscap As Integer
        Dim cmdTrgKreTr As New SqlCommand
        Dim sqlVr As SqlDataReader

        pos = -1
        poscap = 100
        ReDim bKreditTrans(poscap)

        With cmdTrgKreTr
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKreditTransakc"
            .Parameters.Clear()
            ParamKluc(cmdTrgKreTr)

        End With

        sqlVr = cmdTrgKreTr.ExecuteReader
        With sqlVr
            Do While .Read
                pos = pos + 1

                If pos > poscap Then
                    poscap = poscap + 100
                    ReDim Preserve bKreditTrans(poscap)
                End If

                With bKreditTrans(pos)
                    .Rbr_KreditTrans = Konv.ObjVoInt(sqlVr("Rbr_KreditTrans"))
                    .Dolzi = Konv.ObjVoDec(sqlVr("Dolzi"))
                    .Pobaruva = Konv.ObjVoDec(sqlVr("Pobaruva"))
                    .Kurs = Konv.ObjVoDec(sqlVr("Kurs"))
                    .Datum_Dosp = Konv.ObjVoDate(sqlVr("Datum_Dosp"))
                    .Datum_Kontra = Konv.ObjVoDate(sqlVr("Datum_Kontra"))
                    .Plateno_Dolzi = Konv.ObjVoDec(sqlVr("Plateno_Dolzi"))
                    ' The reader column is Plateno_Pobaruva while the structure field is
                    ' Plateno_Pobar.
                    .Plateno_Pobar = Konv.ObjVoDec(sqlVr("Plateno_Pobaruva"))
                End With

            Loop

            ReDim Preserve bKreditTrans(pos)

        End With

        sqlVr.Close()

    End Sub

    ''' <summary>
    ''' With SebePodigni True the load uses the object's own key, as the private SebePodigni does
    ''' after a key setter; with False it uses pSifOe and pBroj_Kredit stored by the public Podigni
    ''' overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKredit"
            .Parameters.Clear()

            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Writes the child rows after a new header on the same command: article lines first, then
    ''' transactions only if the first step reported success. Both helpers return True or throw, so
    ''' a failure shows up as an exception rather than as False.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim uspeh As Boolean

        uspeh = ZacuvajKreditStavki(MojCmd)

        If uspeh Then
            uspeh = ZacuvajKreditTransakc(MojCmd)
        End If

        Return uspeh
    End Function

    ''' <summary>
    ''' Runs SP_ZacuvajKreditStavki once per element and rebuilds CommandText and the parameters
    ''' each time, because MojCmd is shared. Elements with an empty Sifra_Art are skipped; Nothing
    ''' also compares equal to "" in Visual Basic. Example: three elements with codes "A", "" and
    ''' "B" make two calls. Returns True, or lets the exception from ExecuteNonQuery propagate.
    ''' </summary>
    Private Function ZacuvajKreditStavki(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer

        If bStavkiKredit Is Nothing Then
            Return True
        End If

        With MojCmd
            For i = 0 To UBound(bStavkiKredit)
                If bStavkiKredit(i).Sifra_Art <> "" Then
                    .CommandText = "SP_ZacuvajKreditStavki"
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Rbr_KredArt", bStavkiKredit(i).Rbr))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", bStavkiKredit(i).Sifra_Art))
                    .Parameters.Add(New SqlParameter("@Kolic", bStavkiKredit(i).Kolicina))
                    .Parameters.Add(New SqlParameter("@DokCena", bStavkiKredit(i).DokCena))
                    .Parameters.Add(New SqlParameter("@POsnPren", bStavkiKredit(i).PosnPren))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' Unlike the article loop, every element is written with no filter on blank rows; a
    ''' zero-length array writes nothing.
    ''' </summary>
    Private Function ZacuvajKreditTransakc(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer

        If bKreditTrans Is Nothing Then
            Return True
        End If

        With MojCmd
            For i = 0 To UBound(bKreditTrans)

                .CommandText = "SP_ZacuvajKreditTransakc"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Rbr_KreditTrans", bKreditTrans(i).Rbr_KreditTrans))
                .Parameters.Add(New SqlParameter("@Dolzi", bKreditTrans(i).Dolzi))
                .Parameters.Add(New SqlParameter("@Pobaruva", bKreditTrans(i).Pobaruva))
                .Parameters.Add(New SqlParameter("@Kurs", bKreditTrans(i).Kurs))
                .Parameters.Add(New SqlParameter("@Datum_Dosp", bKreditTrans(i).Datum_Dosp))
                .ExecuteNonQuery()

            Next
        End With

        Return True

    End Function

    ''' <summary>
    ''' An update replaces the article lines by deleting all of them for the key and inserting the
    ''' current array again, so the array must hold the full list, not just the changes. Transaction
    ''' rows are neither deleted nor written on this path.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Dim uspeh As Boolean

        uspeh = BrisiKreditStavki(MojCmd)

        If uspeh = True Then
            uspeh = ZacuvajKreditStavki(MojCmd)
        End If

        DodatnoIzm = uspeh

    End Function

    ''' <summary>
    ''' Removes the article lines and then the transactions for the current key; the second call
    ''' runs only if the first reported success.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim uspeh As Boolean

        uspeh = BrisiKreditStavki(MojCmd)

        If uspeh Then
            uspeh = BrisiKreditTransakc(MojCmd)
        End If

        DodatnoBrisi = uspeh

    End Function

    ''' <summary>
    ''' Deletes every article line for the current key in one call; returns True or throws.
    ''' </summary>
    Private Function BrisiKreditStavki(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiKreditStavki"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    Private Function BrisiKreditTransakc(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiKreditTransakc"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Only appends the key from the current fields, so every caller clears the parameters first.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", bSifOE))
            .Parameters.Add(New SqlParameter("@Broj_kredit", bBroj_kredit))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", pSifOe))
            .Parameters.Add(New SqlParameter("@Broj_kredit", pBroj_Kredit))
        End With
    End Sub

    ''' <summary>
    ''' With GledajBroj False, only a non-empty bSifOE is required; with True, bBroj_kredit must
    ''' also be nonzero. Example: bSifOE "01" and bBroj_kredit 0 give True for False and False for
    ''' True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" Then Return False
        If GledajBroj AndAlso bBroj_kredit = 0 Then Return False
        Return True
    End Function

#End Region

#Region " Javni Metodi "

    ''' <summary>
    ''' Stores the arguments in pSifOe and pBroj_Kredit, then calls the three-argument Podigni with
    ''' False so ParamPodigni uses ParamKluc_OdParam. Because the key setters are bypassed, no
    ''' SebePodigni reload happens in between.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wBroj_kredit As Integer, ByVal wSifOe As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim uspeh As Boolean
        pBroj_Kredit = wBroj_kredit
        pSifOe = wSifOe
        uspeh = Podigni(False, OpcPostoi, NasaGreska)
        Return uspeh
    End Function

    ''' <summary>
    ''' Reloads by the object's own key with PodigniOpcii.PostoiNepostoi, ignores the error
    ''' information, and raises DodeliOdObj whether or not the load succeeded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim porakata As Greski
        Dim uspeh As Boolean

        uspeh = Podigni(True, PodigniOpcii.PostoiNepostoi, porakata)
        RaiseEvent DodeliOdObj()
        Return uspeh
    End Function

    ''' <summary>
    ''' Returns the next free Broj_kredit for wSifOe as the current maximum plus one. Example: a
    ''' maximum of 41 gives 42, and no rows give 1. An empty wSifOe returns 0 without touching the
    ''' database.
    ''' </summary>
    Public Shared Function SledenBroj(ByVal wSifOe As String, ByVal wcnTek As SqlConnection) As Integer
        If wSifOe = "" Then
            Return 0
        End If

        Dim cmdBroj As New SqlCommand
        Dim MaxBroj As Integer
        Dim sqlVr As SqlDataReader

        MaxBroj = 0
        With cmdBroj
            .Connection = wcnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(BROJ_Kredit) FROM Kredit WHERE Sifra_oe = @Sifra_oe"
            .Parameters.Add(New SqlParameter("@Sifra_oe", wSifOe))
            sqlVr = .ExecuteReader
        End With

        ' MAX over no matching rows still returns one row holding NULL, hence the DBNull check on
        ' the only column.
        If sqlVr.Read AndAlso sqlVr.Item(0) IsNot DBNull.Value Then
            MaxBroj = Convert.ToInt32(sqlVr.Item(0)) + 1
        End If
        sqlVr.Close()

        ' MaxBroj is still 0 when wSifOe has no credits yet, or when the maximum is -1; in both
        ' cases numbering starts at 1.
        If MaxBroj = 0 Then MaxBroj = 1

        Return MaxBroj

    End Function



    ''' <summary>
    ''' The setter assigns without comparing to the old value, then reloads the whole object
    ''' whenever the key is complete. Assigning the same number again reloads again, and assigning 0
    ''' changes only the field. Changing both key parts one after the other causes two loads, the
    ''' first under a mix of new and old parts.
    ''' </summary>
    Public Property Broj_kredit() As Integer
        Get
            Return bBroj_kredit
        End Get
        Set(ByVal Value As Integer)

            bBroj_kredit = Value

            If KompletenKluc(True) Then SebePodigni()

        End Set
    End Property

    ''' <summary>
    ''' The value is trimmed before it is stored, so it must not be Nothing. The reload rule matches
    ''' Broj_kredit: with bBroj_kredit already 5, setting " 01 " stores "01" and loads record 01/5.
    ''' </summary>
    Public Property Sifra_OE() As String
        Get
            Sifra_OE = bSifOE
        End Get
        Set(ByVal Value As String)

            bSifOE = Value.Trim

            If KompletenKluc(True) Then SebePodigni()

        End Set
    End Property

    ''' <summary>
    ''' The comparison uses the trimmed value, so assigning "A " over "A" counts as unchanged and
    ''' ObrabCepnat is not called.
    ''' </summary>
    Public Property Sifra_kor() As String
        Get
            Sifra_kor = bSifra_Kor
        End Get
        Set(ByVal Value As String)

            If Value.Trim <> bSifra_Kor Then
                bSifra_Kor = Value.Trim
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Datum_Kredit() As Date
        Get
            Datum_Kredit = bDatum_Kredit
        End Get
        Set(ByVal Value As Date)

            If Value <> bDatum_Kredit Then
                bDatum_Kredit = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property DatumPoc_Kredit() As Date
        Get
            DatumPoc_Kredit = bDatumPoc_Kredit
        End Get
        Set(ByVal Value As Date)

            If Value <> bDatumPoc_Kredit Then
                bDatumPoc_Kredit = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Broj_rati() As Integer
        Get
            Broj_rati = bBroj_Rati
        End Get
        Set(ByVal Value As Integer)

            If Value <> bBroj_Rati Then
                bBroj_Rati = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property VkupenProcQualerex() As Decimal
        Get
            VkupenProcQualerex = bVkupenProcQualerex
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bVkupenProcQualerex Then
                bVkupenProcQualerex = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Unlike most setters, ProcQualerex, Nacin_presm and Kurs do not call ObrabCepnat, so changing only
    ''' these does not mark the object as changed.
    ''' </summary>
    Public Property ProcQualerex() As Decimal
        Get
            ProcQualerex = bProcQualerex
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bProcQualerex Then
                bProcQualerex = Value
            End If

        End Set
    End Property

    Public Property Nacin_presm() As Integer
        Get
            Nacin_presm = bNacin_presm
        End Get
        Set(ByVal Value As Integer)

            If Value <> bNacin_presm Then
                bNacin_presm = Value
            End If

        End Set
    End Property

    Public Property VkupnaGlavnica() As Decimal
        Get
            VkupnaGlavnica = bVkupnaGlavnica
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bVkupnaGlavnica Then
                bVkupnaGlavnica = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property VkupnaKamata() As Decimal
        Get
            VkupnaKamata = bVkupnaKamata
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bVkupnaKamata Then
                bVkupnaKamata = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property PlatenoVednas() As Decimal
        Get
            PlatenoVednas = bPlatenoVednas
        End Get
        Set(ByVal Value As Decimal)

            If Value <> bPlatenoVednas Then
                bPlatenoVednas = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Calls ObrabCepnat(True) on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Property PlatenoRati() As Decimal
        Get
            PlatenoRati = bPlatenoRati
        End Get
        Set(ByVal Value As Decimal)
            bPlatenoRati = Value
            Me.ObrabCepnat(True)
        End Set
    End Property

    Public Property Kurs() As Decimal
        Get
            Kurs = bKurs
        End Get
        Set(ByVal Value As Decimal)
            bKurs = Value
        End Set
    End Property

    Public Property OpisKredit() As String
        Get
            OpisKredit = bOpisKredit
        End Get
        Set(ByVal Value As String)

            If Value <> bOpisKredit Then
                bOpisKredit = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Status_kredit() As String
        Get
            Status_kredit = bStatus_kredit
        End Get
        Set(ByVal Value As String)

            If Value.Trim <> bStatus_kredit Then
                bStatus_kredit = Value.Trim
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Datum_posl_Opomena() As Date
        Get
            Datum_posl_Opomena = bDatum_posl_opomena
        End Get
        Set(ByVal Value As Date)

            If Value <> bDatum_posl_opomena Then
                bDatum_posl_opomena = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Datum_Status() As Date
        Get
            Datum_Status = bDatum_Status
        End Get
        Set(ByVal Value As Date)

            If Value <> bDatum_Status Then
                bDatum_Status = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Datum_Sud() As Date
        Get
            Datum_Sud = bDatum_Sud
        End Get
        Set(ByVal Value As Date)

            If Value <> bDatum_Sud Then
                bDatum_Sud = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Tip_posl_Opomena() As String
        Get
            Tip_posl_Opomena = bTip_Posl_Opomena
        End Get
        Set(ByVal Value As String)

            If Value.Trim <> bTip_Posl_Opomena Then
                bTip_Posl_Opomena = Value.Trim
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Datum_Odzemeno() As Date
        Get
            Datum_Odzemeno = bDatum_odzemeno
        End Get
        Set(ByVal Value As Date)

            If Value <> bDatum_odzemeno Then
                bDatum_odzemeno = Value
                Me.ObrabCepnat(True)
            End If

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the field's own array, so edits to its elements change this object
    ''' directly without calling ObrabCepnat; the setter does not call it either.
    ''' </summary>
    Public Property StavkiKredit() As KreditSta()
        Get
            Return bStavkiKredit
        End Get
        Set(ByVal Value As KreditSta())
            Dim i, ub As Integer
            If Value Is Nothing Then
                bStavkiKredit = Nothing
                Exit Property
            End If
            ub = UBound(Value)
            ' Reallocates only when the length differs; otherwise the elements are copied into the
            ' existing array. KreditSta is a structure, so each assignment copies its values, and
            ' later edits to the caller's array do not reach bStavkiKredit.
            If bStavkiKredit Is Nothing OrElse Value.Length <> bStavkiKredit.Length Then
                ReDim bStavkiKredit(ub)
            End If

            For i = 0 To ub
                bStavkiKredit(i) = Value(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Same rules as StavkiKredit: Nothing clears the field, a different length reallocates, and
    ''' KreditTra elements are copied by value.
    ''' </summary>
    Public Property StavkiTrans() As KreditTra()
        Get
            Return bKreditTrans
        End Get
        Set(ByVal Value As KreditTra())
            Dim i, ub As Integer
            If Value Is Nothing Then
                bKreditTrans = Nothing
                Exit Property
            End If
            ub = UBound(Value)
            If bKreditTrans Is Nothing OrElse Value.Length <> bKreditTrans.Length Then
                ReDim bKreditTrans(ub)
            End If

            For i = 0 To ub
                bKreditTrans(i) = Value(i)
            Next
        End Set
    End Property

    Public ReadOnly Property ImeKor() As String
        Get
            Return tImeKor
        End Get
    End Property

    Public ReadOnly Property ImeKreditStatus() As String
        Get
            Return tImeKreditStatus
        End Get
    End Property

    Public ReadOnly Property ImeKreditTipOpomena() As String
        Get
            Return tImeKreditTipOpomena
        End Get
    End Property

#End Region

#Region "Drugi Publicni Metodi"

    ''' <summary>
    ''' After the first save of a new object, when the first transaction exists and has
    ''' Rbr_KreditTrans 0, its Dolzi, Datum_Dosp and Rbr are passed with today's date to
    ''' BazaKreditTrans.CistaUplataZaStavka. In any other state, or with no transactions, nothing
    ''' happens.
    ''' </summary>
    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)

        If BeseSostojba = SostDataObj.DefiniranNov Then
            If bKreditTrans Is Nothing OrElse bKreditTrans.Length <= 0 _
            OrElse bKreditTrans(0).Rbr_KreditTrans <> 0 Then
                Exit Sub
            End If
            Dim wIndex As Integer = 0
            BazaKreditTrans.CistaUplataZaStavka(Me, bKreditTrans(wIndex).Dolzi, bKreditTrans(wIndex).Datum_Dosp, bKreditTrans(wIndex).Rbr_KreditTrans, Date.Today)
        End If

    End Sub

    ''' <summary>
    ''' Updates Status_Kredit through SP_Stavi_Status_Kredit on cn without loading a BazaKredit, so
    ''' an already loaded instance keeps its old bStatus_kredit. Errors are shown in a message box
    ''' and reported as False.
    ''' </summary>
    Public Shared Function StaviStatusKredit(ByVal SifOrgEd As String, ByVal BrKredit As String, ByVal wStatusKredit As String) As Boolean
        Dim cmdKred As New System.Data.SqlClient.SqlCommand

        Try
            With cmdKred
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Stavi_Status_Kredit"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SifOrgEd))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kredit", BrKredit))
                .Parameters.Add(New SqlClient.SqlParameter("@Status_Kredit", wStatusKredit))
                .ExecuteNonQuery()
                StaviStatusKredit = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            StaviStatusKredit = False
        End Try
    End Function

#End Region


End Class
