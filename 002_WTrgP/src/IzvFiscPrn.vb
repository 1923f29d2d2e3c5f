''' <summary>
''' Drives a fiscal printer through a FiscProj.Fisc device object. It prints sales documents,
''' cash-register entries and ledger entries as fiscal receipts, runs date-range and block-range
''' reports, sets and reads the printer clock, and recovers a receipt left open. Device entry points
''' create a FiscClass, open its COM port through OtvoriPort, send their commands, and close the
''' port only when it was opened. A receipt always goes start (normal or storno), item lines,
''' payment, close, and a failed step skips the later ones. Most commands are repeated while the
''' user agrees through NorrelorPovtObid, and stored procedures on the shared connection cn read and
''' raise each document's print count.
''' </summary>
Public Class IzvFiscPrn

    ''' <summary>
    ''' Payment line of a receipt. Fisc_Kod is the device payment code, limited to P, N, D or C once
    ''' FiscSmetka has read it. FiscIznos is the signed amount. An array of these drives
    ''' PecatiPlakSmetkaSoNacin.
    ''' </summary>
    Public Structure PlkStavkiStru
        Dim Fisc_Kod As String
        Dim FiscIznos As Decimal
    End Structure

    ''' <summary>
    ''' Shared flag read by PecatiEdenRedFiscSmetka. "D" forces the MK item commands on, "N" forces
    ''' them off, and any other value defers to TekParam.Fisc_MKProiz. It starts as "N" and is
    ''' reloaded from configuration by every call of the five-argument FiscSmetka.
    ''' </summary>
    Private Shared XML_MKProiz As String = "N"

    ''' <summary>
    ''' Makes one attempt to open the device port. On success both ByRef flags become True; on
    ''' failure both stay False and a message names the port. Because the two flags always agree,
    ''' callers get the same behaviour whichever order they pass them in.
    ''' </summary>
    Private Shared Sub OtvoriPort(ByVal FiscPrn As FiscProj.Fisc, ByRef wOtvorivPort As Boolean, ByRef wUspeh As Boolean)
        wUspeh = False
        wOtvorivPort = False

        ' Byte limits the configured port number to 0..255.
        Dim wPort As Byte = TekParam.FiscComPort

        ' A non-empty Zemi.FiscPortAcc overrides the setting; non-numeric text or a value above
        ' 255 makes Convert.ToByte throw before any attempt is made.
        If Zemi.FiscPortAcc <> "" Then
            wPort = Convert.ToByte(Zemi.FiscPortAcc)
        End If

        ' The body runs once. Success sets wUspeh and ends the loop, and failure leaves through
        ' Exit While, so nothing here retries automatically.
        While wUspeh = False
            ' InicirajPort results of zero or below count as failure.
            If FiscPrn.InicirajPort(wPort) <= 0 Then
                MsgBox("Ne uspeav da otvoram PORTA COM" & wPort.ToString, MsgBoxStyle.OkOnly)
                Exit While
            Else
                wUspeh = True
                wOtvorivPort = True
            End If
        End While
    End Sub

    ''' <summary>
    ''' Asks whether to repeat a failed printer command (key "fiscpovtobid", default DaNe.Da). Every
    ''' retry loop in the class treats True as repeat and False as give up.
    ''' </summary>
    Private Shared Function NorrelorPovtObid() As Boolean
        Return Msg.Norrelor("fiscpovtobid", DaNe.Da)
    End Function

    ''' <summary>
    ''' Sends PecatiSoNuliranje after opening the port and repeats it while it fails and the user
    ''' asks to retry. The port is closed whether or not the command succeeded.
    ''' </summary>
    Public Shared Sub Nuliranje()
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)
        If wUspeh Then
            ' The empty loop relies on AndAlso short-circuiting. The retry prompt appears only
            ' after a failed command, and a successful one ends the loop without asking.
            While Not FiscPrn.PecatiSoNuliranje(Rezultat, PovratenStatus) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Sets the printer clock and returns True only when the port opened and Namesti_DatumCas
    ''' eventually succeeded. It returns False if the port failed or the user declined a retry.
    ''' </summary>
    Public Shared Function SetirajDatumVreme(ByVal wDatum As Date, ByVal wVreme As Date) As Boolean
        Dim FiscPrn As FiscProj.Fisc
        Dim Dat As String
        Dim Vre As String
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass

        ' The date goes out with dashes and a two-digit year, and the time as 24-hour hours and
        ' minutes, so seconds are not sent.
        Dat = wDatum.ToString("dd-MM-yy")
        Vre = wVreme.ToString("HH:mm") 'Civarski format od 0 do 23 casot

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            ' Reset because wUspeh is True after OtvoriPort; from here on it tracks the clock
            ' command itself.
            wUspeh = False
            While wUspeh = False
                wUspeh = FiscPrn.Namesti_DatumCas(Dat, Vre, PovratenStatus, Rezultat)
                If (wUspeh = False) AndAlso (NorrelorPovtObid() = False) Then
                    Exit While
                End If
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If

        Return wUspeh
    End Function

    ''' <summary>
    ''' Reads the printer clock into wDatumVreme. Only a reply starting with "GRESKA" returns False,
    ''' leaving the argument untouched. Any exception while opening, reading or parsing is shown in
    ''' a message box, sets wDatumVreme to the PC's current time, and still returns True.
    ''' </summary>
    Public Shared Function ZemiDatumVreme(ByRef wDatumVreme As Date) As Boolean
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        Dim wDat As String
        Dim wVre As String
        Dim PovratenStatus As String
        Dim PovrDatVre As String

        Try
            FiscPrn = New FiscProj.FiscClass

            OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

            If wUspeh Then
                PovrDatVre = FiscPrn.Procitaj_DatumCas(PovratenStatus, Rezultat)
            End If
            ' The port is closed before parsing, so the string handling below runs without the
            ' device.
            If wOtvorivPort Then
                FiscPrn.ZatvoriPort()
            End If

            If PovrDatVre.StartsWith("GRESKA") Then
                Return False
            End If

            ' The reply is handled as "dd-MM-yy HH:mm:ss". Dashes become slashes, and the first
            ' six characters "dd/MM/" get "20" plus the two-digit year. Characters 9 to 16 are the
            ' time. A reply of that shape gives wDat "dd/MM/20yy" and wVre "HH:mm:ss". A shorter
            ' reply throws in Substring and ends in the Catch.
            Dim PrevedenoBezCrti As String = PovrDatVre.Replace("-", "/")
            wDat = PrevedenoBezCrti.Substring(0, 6) & "20" & PrevedenoBezCrti.Substring(6, 2)
            wVre = PrevedenoBezCrti.Substring(9, 8)

            ' DatVre.NapraviDatumVreme combines the rebuilt four-digit-year date text and the time
            ' text into one Date.
            wDatumVreme = DatVre.NapraviDatumVreme(wDat, wVre)
        Catch ex As Exception
            MsgBox(ex.Message)
            wDatumVreme = DateTime.Now
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Date-range report sent with FinIzvPrnSkraten, with the usual retry prompt. Nothing here
    ''' checks that PocDat comes before KrDat.
    ''' </summary>
    Public Shared Sub Skraten(ByVal PocDat As Date, ByVal KrDat As Date)
        Dim PocDat_s, KrDat_s As String

        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        ' Report dates go out as six digits without separators, unlike the dashed form used to set
        ' the clock.
        PocDat_s = PocDat.ToString("ddMMyy")
        KrDat_s = KrDat.ToString("ddMMyy")

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.FinIzvPrnSkraten(PocDat_s, KrDat_s, PovratenStatus, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Report over a range of block numbers. SrediBlok normalises the range first, then
    ''' FinIzvPrnSkrSm is repeated while it fails and the user agrees.
    ''' </summary>
    Public Shared Sub SkratenBlok(ByVal PocBlok As Integer, ByVal KrBlok As Integer)
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim Ugaseni As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        ' Must run before the device call, because the ByRef arguments are clamped in place.
        SrediBlok(PocBlok, KrBlok)

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.FinIzvPrnSkrSm(PocBlok, KrBlok, Ugaseni, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as Skraten, but sends FinIzvPrnDetalen for the date range.
    ''' </summary>
    Public Shared Sub Detalen(ByVal PocDat As Date, ByVal KrDat As Date)
        Dim PocDat_s, KrDat_s As String
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        PocDat_s = PocDat.ToString("ddMMyy")
        KrDat_s = KrDat.ToString("ddMMyy")

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.FinIzvPrnDetalen(PocDat_s, KrDat_s, PovratenStatus, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as SkratenBlok, but sends FinIzvPrnDetSm for the normalised block range.
    ''' </summary>
    Public Shared Sub DetalenBlok(ByVal PocBlok As Integer, ByVal KrBlok As Integer)
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim Ugaseni As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        SrediBlok(PocBlok, KrBlok)

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.FinIzvPrnDetSm(PocBlok, KrBlok, Ugaseni, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Screen report for a date range. The five ByRef totals are filled by FinIzvEkran rather than
    ''' printed. If the port fails, they keep whatever values the caller passed in.
    ''' </summary>
    Public Shared Sub Ekranski(ByVal PocDat As Date, ByVal KrDat As Date, ByRef VkProdA As Single, ByRef VkProdB As Single, ByRef VkStornoA As Single, ByRef VkStornoB As Single, ByRef VkSmetki As Single)
        Dim PocDat_s, KrDat_s As String
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        PocDat_s = PocDat.ToString("ddMMyy")
        KrDat_s = KrDat.ToString("ddMMyy")

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            ' No retry is offered for this command.
            FiscPrn.FinIzvEkran(PocDat_s, KrDat_s, VkProdA, VkProdB, VkStornoA, VkStornoB, VkSmetki, Rezultat, PovratenStatus)
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Fills SiteStatusi with the device's DijagnostikaEkran text. The argument is left unchanged
    ''' when the port cannot be opened, and no retry is offered.
    ''' </summary>
    Public Shared Sub DijagnostikaEkran(ByRef SiteStatusi As String)
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            SiteStatusi = FiscPrn.DijagnostikaEkran(Rezultat, PovratenStatus)
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Sends PecatiBezNuliranje with the retry prompt and then closes the port. The status and
    ''' result arguments are passed in the opposite order to Nuliranje's call.
    ''' </summary>
    Public Shared Sub KontrolenIzvestaj()
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.PecatiBezNuliranje(PovratenStatus, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Clamps both block numbers into 1..9999, then raises KrBlok to PocBlok so the device never
    ''' receives a reversed range. (0, -5) becomes (1, 1) and (500, 20) becomes (500, 500). (12000,
    ''' 3) becomes (9999, 9999), because PocBlok is capped first and KrBlok is then lifted to it.
    ''' </summary>
    Private Shared Sub SrediBlok(ByRef PocBlok As Integer, ByRef KrBlok As Integer)
        If PocBlok <= 0 Then
            PocBlok = 1
        End If
        If KrBlok <= 0 Then
            KrBlok = 1
        End If
        If PocBlok > 9999 Then
            PocBlok = 9999
        End If
        If KrBlok > 9999 Then
            KrBlok = 9999
        End If
        If KrBlok < PocBlok Then
            KrBlok = PocBlok
        End If
    End Sub

    '-----------FISKALEN PRINT ZA ODREDENA SMETKA
    Public Shared Sub FiscSmetka(ByRef ZaFiskalenE As Boolean, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String)
        ' Entry point for printing a sales document with its recorded payment methods. ZaFiskalenE
        ' goes back to the caller and stays True unless the first payment row has code X or H; in
        ' that case the document is not sent to the printer. The collected payment lines go to the
        ' five-argument overload with PoOpseg True, which suppresses its missing-key message.
        ZaFiskalenE = True
        Dim MatCmd As New SqlClient.SqlCommand
        ' Upper bound of the payment array. The array is declared with bound -1, which means zero
        ' elements, so a document with no payment rows passes an empty array on and the
        ' single-payment path is used.
        Dim wIndeksFiscNac As Integer = -1

        Dim MatRdr As SqlClient.SqlDataReader
        Dim acStavkiNacPlak(wIndeksFiscNac) As PlkStavkiStru
        Dim Nacin As String
        Dim Iznos As Decimal

        Try
            With MatCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKPlkPromPoDokr"
                .Parameters.Clear()
                ' Keys are converted with Konv.ObjVoInt here; the printing overload later converts
                ' the same keys with Convert.ToInt16 and ToInt32.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDok)))

                MatRdr = .ExecuteReader()

                With MatRdr
                    While .Read()
                        Iznos = Konv.ObjVoDec(MatRdr("Iznos"))
                        Nacin = Konv.ObjVoStr(MatRdr("Fisc_Nacin"))
                        ' The X/H test applies only while nothing has been stored yet, that is, to
                        ' the first row. Rows (X, 100) stop printing entirely. Rows (P, 50), (X,
                        ' 20) still print, and the X row is remapped to P below.
                        If wIndeksFiscNac < 0 Then
                            If (Nacin = "X") OrElse (Nacin = "H") Then
                                ZaFiskalenE = False
                                Exit While
                            End If
                        End If
                        ' Any code other than P, N, D and C is sent as P, so the printer only ever
                        ' sees these four codes.
                        If (Nacin <> "P") AndAlso (Nacin <> "N") AndAlso (Nacin <> "D") AndAlso (Nacin <> "C") Then
                            Nacin = "P"
                        End If

                        wIndeksFiscNac += 1
                        ' Grows the array by one element per row; Preserve keeps the entries
                        ' already stored.
                        ReDim Preserve acStavkiNacPlak(wIndeksFiscNac)
                        With acStavkiNacPlak(wIndeksFiscNac)
                            .Fisc_Kod = Nacin
                            .FiscIznos = Iznos
                        End With
                    End While

                    ' The reader is closed on the normal path too, including after Exit While,
                    ' before cn is used by the printing overload's queries.
                    .Close()

                End With

            End With

        Catch ex As Exception
            ' On any error the reader is closed if it exists, and the inner Try absorbs a reader
            ' that was never created. ZaFiskalenE keeps its value, so printing still goes ahead
            ' with the payment rows stored before the error.
            Try
                MatRdr.Close()
            Catch
            End Try
        End Try
        ' A document whose first payment row was X or H stops here, and the caller sees
        ' ZaFiskalenE False.
        If ZaFiskalenE Then
            FiscSmetka(SifOrgEd, SifTipDok, BrDok, True, acStavkiNacPlak)
        End If
    End Sub

    ''' <summary>
    ''' Prints one document as a fiscal receipt. In order, it: reloads the MK flag; validates the
    ''' keys; asks before reprinting when a count is stored; optionally sets one retail price for
    ''' types 6 and 96; optionally marks the bill paid; opens the printer; reads the item rows
    ''' through sp_StavkiPoDok; prints them with PecEdenDok; and on success stores the count plus
    ''' one. For one configured firm value, the rows are exported to XML instead of printed.
    ''' </summary>
    Public Shared Sub FiscSmetka(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, _
                              ByVal PoOpseg As Boolean, ByVal wacStavkiNacPlak() As PlkStavkiStru)
        Dim MatCmd As SqlClient.SqlCommand
        Dim MatDS As DataSet
        Dim FiscPrn As FiscProj.Fisc
        Dim MatDA As SqlClient.SqlDataAdapter
        Dim TempZem As Zemi
        ' With "D", the formatted document number is printed as text in the payment step (see
        ' PecEdenDok).
        Dim DaliPecBrojFakt As String = TekParam.ZemiStr("fisc_pec_br_fakt")
        Dim LokalenFiskalen As Boolean = True

        Dim MatRdr As SqlClient.SqlDataReader
        Dim wCijaFakt As String

        ' For this firm value no local printer is used; the branch below fills a DataSet and
        ' writes it as XML.
        If TekParam.KojaFirma = "SELSATRO" Then
            LokalenFiskalen = False
        End If

        ' "TAC" in CijaFakt turns on currency conversion of prices in PecEdenDok.
        wCijaFakt = TekParam.ZemiStr("CijaFakt").Trim()

        TempZem = New Zemi()
        ' Refreshes the shared flag before any line is printed, so each document uses the current
        ' configuration.
        XML_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("fisc_mkproiz"))
        SifOrgEd = SifOrgEd.Trim()
        SifTipDok = SifTipDok.Trim()
        BrDok = BrDok.Trim()

        ' Or evaluates all three comparisons, and any empty key skips the whole method. The
        ' message appears only on a direct call (PoOpseg False).
        If (SifOrgEd = "") Or (SifTipDok = "") Or (BrDok = "") Then
            If PoOpseg = False Then
                MessageBox.Show("MORA DA SE VNESE ORGANIZACIONA EDINICA" & ", " & _
                    "SIFRA I BROJ NA DOKUMENT")
            End If
        Else
            ' A positive count means the document was printed before. The user must confirm
            ' (default DaNe.Ne), or the method returns without touching the printer.
            Dim wKolkuPati As Integer = KolkuPatiIspecaten(SifOrgEd, SifTipDok, BrDok)
            If wKolkuPati > 0 Then
                If Msg.Norrelor("veke-ispecaten", UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok), DaNe.Ne) = False Then
                    Return
                End If
            End If
            ' With FiscTrs "D" or "M" and document type 6 or 96, the user may enter one price for
            ' the whole document. A price of zero or below aborts. The price is stored with wNDDV
            ' "N" under "D" and "D" under "M", and a failed store also aborts. PecEdenDok later
            ' uses each row's positive TrsCena under the same conditions.
            If (TekParam.FiscTrs = "D") OrElse (TekParam.FiscTrs = "M") Then
                If (SifTipDok = "6") OrElse (SifTipDok = "96") Then

                    Dim wCijaFirm As Decimal = UnvMater.DajEdnaCenaDok_CUDNA(SifOrgEd, SifTipDok, BrDok)
                    If Izbor.Opcii("malopr-cena", "malopr-cena", wCijaFirm) Then
                        If wCijaFirm <= 0 Then
                            Msg.Por("nemoze-cena0")
                            Return
                        End If
                        Dim wNDDV As String = "N"
                        If TekParam.FiscTrs = "M" Then
                            wNDDV = "D"
                        End If
                        If Not UnvMater.StaviEdnaCenaDok_CUDNA(SifOrgEd, SifTipDok, BrDok, wNDDV, wCijaFirm) Then
                            Return
                        End If
                    End If
                End If

            End If

            ' With FiscPecPlakVnesi "D", the bill is marked paid before the printer is opened, so
            ' the mark does not depend on the printing outcome.
            If TekParam.FiscPecPlakVnesi = "D" Then
                SrvFin.MarkPlatenaSmetka(SifOrgEd, SifTipDok, BrDok)
            End If

            MatCmd = New SqlClient.SqlCommand()
            MatDS = New DataSet()

            Dim wOtvorivPort As Boolean
            Dim wUspeh As Boolean

            ' OtvoriPort leaves both flags equal, so passing wUspeh first does not change which
            ' flag reports the open port. In the export branch, wOtvorivPort is forced True only
            ' so that the query runs.
            If LokalenFiskalen Then
                FiscPrn = New FiscProj.FiscClass
                OtvoriPort(FiscPrn, wUspeh, wOtvorivPort)
            Else
                'exceloven izvoz
                wOtvorivPort = True
                MatDA = New SqlClient.SqlDataAdapter()
            End If

            Dim UspesnoPecatena As Boolean
            ' True after a successful open or in export mode. When the port failed, no query runs
            ' and no count is stored.
            If wOtvorivPort Then
                Try
                    With MatCmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_StavkiPoDok"
                        .Parameters.Clear()
                        ' Non-numeric keys make Convert throw here. The Catch below shows the error,
                        ' and nothing is printed or marked.
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                        ' Convert.ToInt16 limits the org-unit and document-type keys to
                        ' -32768..32767. A larger value throws OverflowException into the same
                        ' Catch.
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@ImaDodatna", DBNull.Value))

                        ' Local printing streams rows straight into PecEdenDok. The reader is
                        ' closed before OznaciIspecaten runs its command on the same cn, because
                        ' an open reader blocks further commands on a connection without multiple
                        ' active result sets.
                        If LokalenFiskalen Then
                            MatRdr = .ExecuteReader()
                            UspesnoPecatena = PecEdenDok(MatRdr, FiscPrn, DaliPecBrojFakt, SifOrgEd, SifTipDok, BrDok, wCijaFakt, wacStavkiNacPlak)
                            MatRdr.Close()
                        Else
                            MatDA.SelectCommand = MatCmd
                            MatDA.Fill(MatDS, .CommandText)
                        End If

                        ' UspesnoPecatena is set only in the local branch, so export never changes
                        ' the print count. The stored count becomes the earlier one plus one: 0
                        ' becomes 1 on the first print, and 2 becomes 3 on the third.
                        If UspesnoPecatena Then
                            OznaciIspecaten(SifOrgEd, SifTipDok, BrDok, wKolkuPati + 1)
                        End If

                    End With

                Catch ex As Exception
                    ' Any error in the query, printing or marking is shown. The reader is then
                    ' closed in local mode, and a second failure is ignored.
                    MsgBox(ex.Message)
                    Try
                        If LokalenFiskalen Then
                            MatRdr.Close()
                        End If
                    Catch
                    End Try
                End Try
            End If

            ' In local mode the port is closed only when it was opened. In export mode the DataSet
            ' is written to a fixed XML path, whether or not it was filled.
            If LokalenFiskalen Then
                If wUspeh Then
                    FiscPrn.ZatvoriPort()
                End If
            Else
                MatDS.WriteXml("c:\q\proba.xml")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user choose where to save a DataSet as XML. The dialog starts in SrvTxt.DefFolder
    ''' with NslRep as the suggested name, and nothing is written if the user cancels.
    ''' </summary>
    Private Shared Sub ZacuvajVoXmlSoSaveDialog(ByVal NslRep As String, ByVal dsNekoj As Data.DataSet)
        Dim SDial As New SaveFileDialog
        Dim pth As String

        pth = ""

        With SDial
            .InitialDirectory = SrvTxt.DefFolder
            .DefaultExt = "xml"
            .FileName = NslRep
            .Filter = "XML Dokumenti|*.xml"
            .FilterIndex = 1
        End With

        If SDial.ShowDialog() = DialogResult.OK Then
            pth = SDial.FileName
            dsNekoj.WriteXml(pth)
        End If
    End Sub

    ''' <summary>
    ''' Prints a document's item rows as one receipt. It returns True only when at least one line
    ''' printed and the payment and close steps both succeeded. Rows with zero quantity or a
    ''' non-positive price are skipped. The first printable row's quantity sign chooses between a
    ''' normal and a storno receipt. A failed step exits the row loop, and the payment and close
    ''' commands are then not sent.
    ''' </summary>
    Private Shared Function PecEdenDok(ByVal TekReader As SqlClient.SqlDataReader, ByVal FiscPrn As FiscProj.Fisc, ByVal DaliPecBrojFakt As String, _
                                       ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, _
                                       ByVal wCijaFakt As String, ByVal wacStavkiNacPlak() As PlkStavkiStru) As Boolean
        Dim PecatiVoSmetka As Boolean = False
        Dim imeart As String

        Dim kasa, dokcena, kolic As Single
        Dim Kurs As Decimal = 1
        Dim mkproiz As String
        Dim uces As Single
        Dim posn As Single
        Dim dandokcena As String
        Dim DaliPozitivna As Boolean
        Dim ImaKurs As Boolean = False
        Dim KursTemp As Decimal
        Dim NasokaPopust As Single
        Dim SifraArt As String
        Dim wPocetokSmetkaUspehen As Boolean = True

        ' The rate starts neutral. Once a row brings a rate other than 0 or 1 and CijaFakt is
        ' "TAC", that rate applies to that row and to every later row, even rows whose own Kurs is
        ' 1.
        Kurs = 1
        ImaKurs = False

        While TekReader.Read()
            KursTemp = Konv.ObjVoDec(TekReader("Kurs"))
            If (KursTemp <> 1) AndAlso (KursTemp <> 0) AndAlso (wCijaFakt.Trim() = "TAC") Then
                Kurs = KursTemp
                ImaKurs = True
            End If

            ' NULL columns fall back to 0 for numbers, empty text for code and name, and "N" for
            ' the two flags.
            If TekReader("kolic") Is DBNull.Value Then
                kolic = 0
            Else
                kolic = Convert.ToSingle(TekReader("kolic"))
            End If

            If TekReader("dokcena") Is DBNull.Value Then
                dokcena = 0
            Else
                dokcena = Convert.ToSingle(TekReader("dokcena"))
                If ImaKurs Then
                    ' Converted prices are rounded to two decimals; a price of 10 at Kurs 61.53
                    ' becomes 615.3.
                    dokcena = Convert.ToSingle(Math.Round(dokcena * Kurs, 2))
                End If
            End If

            If TekReader("uces") Is DBNull.Value Then
                uces = 0
            Else
                uces = Convert.ToSingle(TekReader("uces"))
            End If

            If TekReader("kasa") Is DBNull.Value Then
                kasa = 0
            Else
                kasa = Convert.ToSingle(TekReader("kasa"))
            End If


            If TekReader("posn") Is DBNull.Value Then
                posn = 0
            Else
                posn = Convert.ToSingle(TekReader("posn"))
            End If

            If TekReader("sifra_art") Is DBNull.Value Then
                SifraArt = ""
            Else
                SifraArt = Convert.ToString(TekReader("sifra_art"))
            End If

            If TekReader("imeart") Is DBNull.Value Then
                imeart = ""
            Else
                imeart = Convert.ToString(TekReader("imeart"))
            End If

            If TekReader("mkproiz") Is DBNull.Value Then
                mkproiz = "N"
            Else
                mkproiz = Convert.ToString(TekReader("mkproiz"))
            End If

            If TekReader("dandokcena") Is DBNull.Value Then
                dandokcena = "N"
            Else
                dandokcena = Convert.ToString(TekReader("dandokcena"))
            End If

            ' "N" means the stored price excludes tax, so posn percent is added: 100 at 18 becomes
            ' 118.
            If dandokcena = "N" Then
                dokcena = dokcena * (1 + posn / 100)
            End If

            ' With FiscPecPopust "D" and uces up to 99.99, only the kasa discount goes into the
            ' price, and uces is sent to the printer as a line discount. Otherwise both are
            ' multiplied in and no printer discount is sent. For price 118, uces 10 and kasa 5,
            ' the first case gives 112.1 with discount 10, and the second gives 118 × 0.9 × 0.95 =
            ' 100.89.
            If (TekParam.FiscPecPopust = "D") AndAlso (uces <= 99.99) Then
                dokcena = dokcena * (1 - kasa / 100)
                NasokaPopust = uces
            Else
                dokcena = dokcena * (1 - uces / 100) * (1 - kasa / 100)
                NasokaPopust = 0
            End If

            ' For types 6 and 96 under FiscTrs "D" or "M", a positive TrsCena replaces the
            ' computed price outright, including the tax markup and any folded-in discount. A zero
            ' or missing TrsCena keeps the computed price.
            If (TekParam.FiscTrs = "D") OrElse (TekParam.FiscTrs = "M") Then
                If (SifTipDok = "6") OrElse (SifTipDok = "96") Then

                    Dim wCena As Decimal = Konv.ObjVoDec(TekReader("TrsCena"))
                    If wCena > 0 Then
                        dokcena = Convert.ToSingle(wCena)
                    End If
                End If

            End If


            ' Rows with zero quantity or a non-positive price never reach the printer.
            If (kolic <> 0) AndAlso (dokcena > 0) Then

                ' The receipt is opened on the first printable row. A document with no printable
                ' rows never opens one, and the function returns False.
                If PecatiVoSmetka = False Then
                    If kolic < 0 Then
                        DaliPozitivna = False
                    Else
                        DaliPozitivna = True
                    End If

                    wPocetokSmetkaUspehen = PocetokFiscSmetka(FiscPrn, DaliPozitivna)
                    If wPocetokSmetkaUspehen Then
                        PecatiVoSmetka = True
                    Else
                        Exit While
                    End If
                End If

                ' With FiscSifArt "D", the article code is prefixed, so code A1 and name X print
                ' as "A1: X".
                If TekParam.FiscSifArt = "D" Then
                    imeart = SifraArt & ": " & imeart
                End If

                ' posn is passed as the tax rate. The line command receives the absolute quantity,
                ' so a later row whose sign differs from the first is still printed into the same
                ' receipt.
                wPocetokSmetkaUspehen = PecatiEdenRedFiscSmetka(FiscPrn, imeart, kolic, dokcena, posn, mkproiz, NasokaPopust)

                If Not wPocetokSmetkaUspehen Then
                    Exit While
                End If
            End If

        End While

        ' Payment is sent only when a receipt is open and every line so far succeeded.
        If PecatiVoSmetka Then
            If wPocetokSmetkaUspehen Then
                Dim BrojPlakanje As String = ""

                ' With "D", the formatted document number becomes the first payment text.
                If DaliPecBrojFakt = "D" Then
                    BrojPlakanje = UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok)
                End If
                ' A missing or empty payment array falls back to one payment with no method.
                ' Otherwise each payment line is sent with its code, and wZnak (-1 for a storno
                ' receipt) selects which signed amounts belong to this receipt.
                If (wacStavkiNacPlak Is Nothing) OrElse (UBound(wacStavkiNacPlak) < 0) Then
                    'Stara postoeca verizija koja vo cuvanje sostojba ima samo D ili N na iznos cel
                    wPocetokSmetkaUspehen = PecatiPlakSmetka(FiscPrn, BrojPlakanje, "")
                Else
                    Dim wZnak As Integer = 1
                    If DaliPozitivna = False Then
                        wZnak = -1
                    End If
                    wPocetokSmetkaUspehen = PecatiPlakSmetkaSoNacin(wZnak, FiscPrn, BrojPlakanje, "", wacStavkiNacPlak)
                End If
            End If
        End If

        ' The close command follows only a successful payment, and the result requires both an
        ' open receipt and every step successful.
        If PecatiVoSmetka AndAlso wPocetokSmetkaUspehen = True Then
            wPocetokSmetkaUspehen = ZatvaranjeFiscSmetka(FiscPrn, DaliPozitivna)
        End If

        Return PecatiVoSmetka AndAlso wPocetokSmetkaUspehen
    End Function

    ''' <summary>
    ''' Sends one payment per line whose amount has the receipt's sign, with zero matching either
    ''' sign, as an absolute value with its method code. With wZnak -1 and lines (-50, N) and (20,
    ''' P), only 50 with N is sent. After all sends succeed, a final PlakanjeNaSmetka with empty
    ''' texts follows. The result is False when a send is abandoned or when no line matches the
    ''' sign.
    ''' </summary>
    Private Shared Function PecatiPlakSmetkaSoNacin(ByVal wZnak As Integer, ByVal FiscPrn As FiscProj.Fisc, ByVal Por1 As String, ByVal Por2 As String, ByVal PlkStavki() As PlkStavkiStru) As Boolean

        Dim wIndeks As Integer
        Dim Iznos As Decimal
        Dim DaliUspese As Boolean = False
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim Nacin As String
        Dim PorakaId As Boolean
        Dim wKajNemaHartija As String
        Dim wZavrsenoPlakanje As Boolean

        PorakaId = False
        ' The incoming Por2 is discarded, so only Por1 can reach the printer, and only with the
        ' first payment sent.
        Por2 = ""
        ' Lines are sent in array order, which is the order sp_PodigniKPlkPromPoDokr returned them
        ' in.
        For wIndeks = 0 To UBound(PlkStavki)
            With PlkStavki(wIndeks)
                Nacin = .Fisc_Kod
                Iznos = .FiscIznos
            End With
            If (Iznos * wZnak) >= 0 Then
                Iznos = Math.Abs(Iznos)
                DaliUspese = False
                Do While DaliUspese = False
                    DaliUspese = FiscPrn.PlakanjeNaSmetkaSoNacin(Por1, Por2, Nacin, Convert.ToSingle(Iznos), Rezultat, PovratenStatus)
                    ' With Zemi.FiscPrn "V", every send counts as successful whatever the device
                    ' returned, and no paper check is made.
                    If Zemi.FiscPrn = "V" Then
                        DaliUspese = True
                    Else
                        If DaliUspese = False Then
                            If NorrelorPovtObid() = True Then
                                Continue Do
                            End If
                            Exit Do
                        Else
                            ' The paper state is checked only after a successful send, because the
                            ' status comes back with that command.
                            If ProveriHartija(PovratenStatus, wKajNemaHartija) = False Then
                                ' The command went through, so retry goes on to the next one and stop ends here.
                                KaziNemaHartija(wKajNemaHartija)
                                DaliUspese = NorrelorPovtObid()
                                Exit Do
                            End If
                        End If
                    End If
                Loop
                ' An abandoned payment stops the loop; later lines and the final payment call are
                ' skipped.
                If DaliUspese = False Then
                    Exit For
                Else
                    Por1 = ""
                    Por2 = ""
                End If
            End If
        Next

        If (DaliUspese) Then
            ' The function's result depends only on the per-method sends, not on this final call.
            wZavrsenoPlakanje = FiscPrn.PlakanjeNaSmetka("", "", Rezultat, PovratenStatus)
        End If

        Return DaliUspese

    End Function

    ''' <summary>
    ''' Single payment without a method code, used when there are no payment lines and for
    ''' cash-register and ledger receipts. The rules match PecatiPlakSmetkaSoNacin: "V" printers
    ''' always succeed, a failed send asks to retry, and a paper warning after success asks once and
    ''' returns the answer.
    ''' </summary>
    Private Shared Function PecatiPlakSmetka(ByVal FiscPrn As FiscProj.Fisc, ByVal Por1 As String, ByVal Por2 As String) As Boolean
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim DaliUspese As Boolean = False
        Dim wKajNemaHartija As String
        Dim wiznosman0 As Boolean

        wiznosman0 = False
        Do While DaliUspese = False
            DaliUspese = FiscPrn.PlakanjeNaSmetka(Por1, Por2, Rezultat, PovratenStatus)
            If Zemi.FiscPrn = "V" Then
                DaliUspese = True
            Else
                If DaliUspese = False Then
                    If NorrelorPovtObid() = True Then
                        Continue Do
                    Else
                        Exit Do
                    End If
                Else
                    If ProveriHartija(PovratenStatus, wKajNemaHartija) = False Then
                        ' The command went through, so retry goes on to the next one and stop ends here.
                        KaziNemaHartija(wKajNemaHartija)
                        DaliUspese = NorrelorPovtObid()
                        Exit Do
                    End If
                End If
            End If
        Loop
        Return DaliUspese
    End Function

    ''' <summary>
    ''' Closes a normal or storno receipt as the flag says, repeating while the command fails and
    ''' the user agrees. No paper check is made at this step.
    ''' </summary>
    Private Shared Function ZatvaranjeFiscSmetka(ByVal FiscPrn As FiscProj.Fisc, ByVal wDaliPozitivna As Boolean) As Boolean
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim DaliUspese As Boolean = False

        Do While DaliUspese = False
            If wDaliPozitivna Then
                DaliUspese = FiscPrn.ZatvaranjeNaSmetka(Rezultat, PovratenStatus)
            Else
                DaliUspese = FiscPrn.ZatvaranjeNaStornoSmetka(Rezultat, PovratenStatus)
            End If
            If (DaliUspese = False) AndAlso (NorrelorPovtObid() = False) Then
                Exit Do
            End If
        Loop
        Return DaliUspese
    End Function

    ''' <summary>
    ''' Prints one item line with one of four device commands: MK or plain, each with or without a
    ''' percentage discount. The MK variants are used only when both the row's flag and the
    ''' effective XML_MKProiz setting are "D". A failed send prompts to retry, and a paper warning
    ''' after success asks once and returns the answer.
    ''' </summary>
    Private Shared Function PecatiEdenRedFiscSmetka(ByVal FiscPrn As FiscProj.Fisc, ByVal wImeArt As String, ByVal wKolic As Single, ByVal wCena As Single, _
                                                    ByVal wProcDDV As Single, ByVal wMKProiz As String, ByVal wOpcProcPopust As Single) As Boolean
        Dim Uspeh As Boolean = False
        Dim PovratenStatus As String
        Dim wKajNemaHartija As String
        Dim Rezultat As String
        Dim wLokMKProiz As String

        Do While Uspeh = False
            'MKProiz
            wLokMKProiz = "N"
            If XML_MKProiz = "D" Then
                wLokMKProiz = "D"
            ElseIf XML_MKProiz = "N" Then
                wLokMKProiz = "N"
            Else
                If TekParam.Fisc_MKProiz = "D" Then
                    wLokMKProiz = "D"
                End If
            End If

            If (wMKProiz = "D") AndAlso (wLokMKProiz = "D") Then
                ' A non-zero discount comes only from PecEdenDok under the FiscPecPopust option.
                ' Cash-register and ledger receipts pass "N" and 0, so they always use plain
                ' PecatiRed.
                If wOpcProcPopust <> 0 Then
                    Uspeh = PecatiEdenRedFiscSmetka_MK_Popust(FiscPrn, wImeArt, wKolic, wCena, wProcDDV, wOpcProcPopust, Rezultat, PovratenStatus)
                Else
                    Uspeh = FiscPrn.PecatiRedMK(wImeArt, Math.Abs(wKolic), wCena, wProcDDV, Rezultat, PovratenStatus)
                End If
            Else
                If wOpcProcPopust <> 0 Then
                    Uspeh = PecatiEdenRedFiscSmetka_Popust(FiscPrn, wImeArt, wKolic, wCena, wProcDDV, wOpcProcPopust, Rezultat, PovratenStatus)
                Else
                    Uspeh = FiscPrn.PecatiRed(wImeArt, Math.Abs(wKolic), wCena, wProcDDV, Rezultat, PovratenStatus)
                End If
            End If

            If Uspeh = False Then
                If NorrelorPovtObid() Then
                    Continue Do
                Else
                    Exit Do
                End If
            Else
                If ProveriHartija(PovratenStatus, wKajNemaHartija) = False Then
                    ' The command went through, so retry goes on to the next one and stop ends here.
                    KaziNemaHartija(wKajNemaHartija)
                    Uspeh = NorrelorPovtObid()
                    Exit Do
                End If
            End If
        Loop
        Return Uspeh
    End Function
    '------------------------
    Private Shared Function PecatiEdenRedFiscSmetka_Popust(ByVal FiscPrn As FiscProj.Fisc, ByVal wImeArt As String, ByVal wKolic As Single, ByVal wCena As Single, _
                                                    ByVal wProcDDV As Single, ByVal wOpcProcPopust As Single, _
                                                      ByRef wRezultat As String, ByRef wPovratenStatus As String) As Boolean
        ' Builds the discount argument as a comma, a minus sign, then the percentage with two
        ' decimals and a dot separator in any culture. 12.5 becomes ",-12.50", and a culture that
        ' formats "12,50" is turned into "12.50" by the Replace.
        Dim Procent As String = ",-" + wOpcProcPopust.ToString("0.00").Trim().Replace(",", ".")
        Return FiscPrn.PecatiRedPopust(wImeArt, Math.Abs(wKolic), wCena, wProcDDV, wRezultat, wPovratenStatus, Procent)
    End Function
    Private Shared Function PecatiEdenRedFiscSmetka_MK_Popust(ByVal FiscPrn As FiscProj.Fisc, ByVal wImeArt As String, ByVal wKolic As Single, ByVal wCena As Single, _
                                                    ByVal wProcDDV As Single, ByVal wOpcProcPopust As Single, _
                                                      ByRef wRezultat As String, ByRef wPovratenStatus As String) As Boolean
        ' Same discount text as the plain variant, sent with the MK line command.
        Dim Procent As String = ",-" + wOpcProcPopust.ToString("0.00").Trim().Replace(",", ".")
        Return FiscPrn.PecatiRedPopustMK(wImeArt, Math.Abs(wKolic), wCena, wProcDDV, wRezultat, wPovratenStatus, Procent)
    End Function

    ''' <summary>
    ''' Opens a normal or storno receipt. A failed open shows the translated device status before
    ''' the retry prompt. Unlike the line and payment steps, a paper warning here counts as failure,
    ''' and a retry sends the open command again.
    ''' </summary>
    Private Shared Function PocetokFiscSmetka(ByVal FiscPrn As FiscProj.Fisc, ByVal wDaliPozitivna As Boolean) As Boolean
        Dim DaliUspese As Boolean = False
        Dim PovratenStatus As String
        Dim wKajNemaHartija As String
        Dim Rezultat As String

        Do While DaliUspese = False
            If wDaliPozitivna Then
                DaliUspese = FiscPrn.PocniSmetka(Rezultat, PovratenStatus)
            Else
                DaliUspese = FiscPrn.PocniStornoSmetka(Rezultat, PovratenStatus)
            End If
            If DaliUspese = False Then
                PrikaziPovratenStatus(FiscPrn, PovratenStatus)
                If NorrelorPovtObid() Then
                    Continue Do
                Else
                    Exit Do
                End If
            Else
                ' A missing-paper status forces failure even though the printer accepted the
                ' command.
                If ProveriHartija(PovratenStatus, wKajNemaHartija) = False Then
                    DaliUspese = False
                    KaziNemaHartija(wKajNemaHartija)
                    If NorrelorPovtObid() = True Then
                        Continue Do
                    Else
                        Exit Do
                    End If
                End If
            End If
        Loop
        Return DaliUspese
    End Function

    ''' <summary>
    ''' Status text starting with "GRES" is shown unchanged; anything else goes through
    ''' DijagnostikaPrevedi first.
    ''' </summary>
    Private Shared Sub PrikaziPovratenStatus(ByVal FiscPrn As FiscProj.Fisc, ByVal wPovratenStatus As String)
        Dim wPrevedenStatus As String

        If wPovratenStatus.StartsWith("GRES") Then
            wPrevedenStatus = wPovratenStatus
        Else
            wPrevedenStatus = FiscPrn.DijagnostikaPrevedi(wPovratenStatus)
        End If

        MessageBox.Show(wPrevedenStatus)

    End Sub

    ''' <summary>
    ''' Reads the third status character as a bit field. Bit 0 set means paper is out and returns
    ''' False, and bit 2 chooses which tape is named. Code 5 (bits 0 and 2) names "kontrolna lenta",
    ''' code 1 names "lenta za smetki", and code 4 returns True. wKajNemaHartija is set only on
    ''' False. A status shorter than three characters makes Substring throw.
    ''' </summary>
    Private Shared Function ProveriHartija(ByVal wPovratenStatus As String, ByRef wKajNemaHartija As String) As Boolean
        Dim wBrojka As Integer = Asc(Convert.ToChar(wPovratenStatus.Substring(2, 1)))
        Dim wStatus As Boolean = True

        If IsBit(wBrojka, 0) Then
            wStatus = False
            If IsBit(wBrojka, 2) Then
                wKajNemaHartija = "kontrolna lenta"
            Else
                wKajNemaHartija = "lenta za smetki"
            End If
        End If

        Return wStatus
    End Function

    Private Shared Sub KaziNemaHartija(ByVal wKajNemaHartija As String)
        MessageBox.Show("Nema hartija" & " (" & wKajNemaHartija & ")")
    End Sub

    ''' <summary>
    ''' Tests one bit by masking with 2 to the power KojBit. For 13 (binary 1101), KojBit 2 uses
    ''' mask 4 and 13 And 4 is 4, so True; KojBit 1 uses mask 2 and 13 And 2 is 0, so False.
    ''' </summary>
    Private Shared Function IsBit(ByVal Ispitaj As Integer, ByVal KojBit As Integer) As Boolean
        'Najdesen bit 0, naizleven 7
        Dim WBrojkaUste As Integer = Convert.ToInt32(Math.Pow(2, KojBit))

        If (Ispitaj And WBrojkaUste) > 0 Then
            IsBit = True
        Else
            IsBit = False
        End If

    End Function
    '----------------------------
    Private Shared Sub OznaciIspecaten(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal KolkuPec As Integer)
        ' Stores KolkuPec as the document's print count through SP_DokrPecFiscNV. The keys go as
        ' strings, and errors reach the caller's Catch.
        Dim MatCmd As New SqlClient.SqlCommand
        Dim SpName As String = "SP_DokrPecFiscNV"

        With MatCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", SifOrgEd))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_dok", SifTipDok))
            .Parameters.Add(New SqlClient.SqlParameter("@broj_dok", BrDok))
            .Parameters.Add(New SqlClient.SqlParameter("@pec_fisc", KolkuPec))
            .ExecuteNonQuery()
        End With
    End Sub

    Private Shared Sub OznaciIspecatenNaKasa(ByVal SifNal As String, ByVal BrojDok As String, ByVal P_I As String, _
                                             ByVal KolkuPec As Integer, ByVal TipBlag As String)
        Dim MatCmd As New SqlClient.SqlCommand
        Dim SpName As String = "SP_KasStavPecFiscNV"

        With MatCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt16(SifNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrojDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@P_I", P_I))
            If TipBlag <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipBlag", TipBlag))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@pec_fisc", KolkuPec))
            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' Reads the stored print count from an output parameter of SP_DokrPecFisc, with NULL meaning
    ''' never printed (0). FiscSmetka asks for confirmation when the count is positive and later
    ''' writes the count plus one.
    ''' </summary>
    Private Shared Function KolkuPatiIspecaten(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String) As Integer
        Dim MatCmd As New SqlClient.SqlCommand
        Dim SpName As String = "SP_DokrPecFisc"

        With MatCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", SifOrgEd))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_dok", SifTipDok))
            .Parameters.Add(New SqlClient.SqlParameter("@broj_dok", BrDok))
            .Parameters.Add(New SqlClient.SqlParameter("@pec_fisc", SqlDbType.SmallInt))
            .Parameters("@pec_fisc").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            If MatCmd.Parameters("@pec_fisc").Value Is DBNull.Value Then
                Return 0
            Else
                Return Convert.ToInt32(MatCmd.Parameters("@pec_fisc").Value)
            End If
        End With
    End Function

    Private Shared Function KolkuPatiIspecatenNaKasa(ByVal SifNal As String, ByVal BrojDok As String, ByVal P_I As String, ByVal TipBlag As String) As Integer
        Dim MatCmd As New SqlClient.SqlCommand
        Dim SpName As String = "SP_KasStavPecFisc"

        With MatCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt16(SifNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrojDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@P_I", P_I))
            If TipBlag <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipBlag", TipBlag))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@pec_fisc", SqlDbType.SmallInt))
            .Parameters("@pec_fisc").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            If MatCmd.Parameters("@pec_fisc").Value Is DBNull.Value Then
                Return 0
            Else
                Return Convert.ToInt32(MatCmd.Parameters("@pec_fisc").Value)
            End If
        End With
    End Function

    '------------------------------IZVESTAI
    '------------------------------FINANSISKI IZVESTAJ
    Public Shared Sub FinIzvSmSkr(ByVal PocSm As Integer, ByVal KrSm As Integer)
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim Ugaseni As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        ' Unlike SkratenBlok, the numbers are not clamped. A reversed range returns before the
        ' port is opened, and values outside 1..9999 go to the device unchanged.
        If PocSm > KrSm Then
            Exit Sub
        End If

        FiscPrn = New FiscProj.FiscClass

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.FinIzvPrnSkrSm(PocSm, KrSm, Ugaseni, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    Public Shared Sub FinIzvSmDet(ByVal PocSm As Integer, ByVal KrSm As Integer)
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim Ugaseni As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        ' Same early exit for a reversed range; equal numbers still produce a report for that one
        ' block.
        If PocSm > KrSm Then
            Exit Sub
        End If

        FiscPrn = New FiscProj.FiscClass

        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)

        If wUspeh Then
            While Not FiscPrn.FinIzvPrnDetSm(PocSm, KrSm, Ugaseni, Rezultat) AndAlso NorrelorPovtObid()
            End While
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Prints one cash-register entry as a receipt, keyed by SifNal, BrojDok, P_I and optionally
    ''' TipBlag. It asks before reprinting when a count is stored, prints through PecEdenDokOdKasa,
    ''' and stores the count plus one on success. Errors in printing or marking are shown, and the
    ''' port is still closed.
    ''' </summary>
    Public Shared Sub FiscSmetkaOdKasa(ByVal SifNal As String, ByVal BrojDok As String, ByVal P_I As String, ByVal TipBlag As String)
        Dim DaliPecBrojFakt As String = TekParam.ZemiStr("fisc_pec_br_fakt")

        ' Keys are not trimmed before this check.
        If (SifNal = "") Or (BrojDok = "") Then
            MessageBox.Show("MORA DA SE VNESE TIP NA NALOG I BROJ NA DOKUMENT")
        Else
            Dim Kolku As Integer = KolkuPatiIspecatenNaKasa(SifNal, BrojDok, P_I, TipBlag)
            If Kolku > 0 Then
                If Msg.Norrelor("veke-ispecaten", UnvFormat.TipnalBrojDok_PI(SifNal, BrojDok, P_I), DaNe.Ne) = False Then
                    Return
                End If
            End If

            Dim FiscPrn As FiscProj.Fisc
            Dim UspesnoPecatena As Boolean

            FiscPrn = New FiscProj.FiscClass

            Dim wOtvorivPort As Boolean
            Dim wUspeh As Boolean

            OtvoriPort(FiscPrn, wUspeh, wOtvorivPort)

            ' OtvoriPort leaves both flags equal, so this test and the later close test on wUspeh
            ' agree.
            If wOtvorivPort Then
                Try
                    UspesnoPecatena = PecEdenDokOdKasa(FiscPrn, DaliPecBrojFakt, SifNal, BrojDok, P_I, TipBlag)
                    If UspesnoPecatena Then
                        OznaciIspecatenNaKasa(SifNal, BrojDok, P_I, Kolku + 1, TipBlag)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If

            If wUspeh Then
                FiscPrn.ZatvoriPort()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds a one-line receipt from a cash entry. The fiscal amount is the price with quantity 1,
    ''' and a negative amount flips to quantity -1 and a storno receipt. The line text is Opis2, or
    ''' Opis when Opis2 is blank, and the tax rate is POsn. Payment without a method and the close
    ''' follow, each only after the previous step succeeded.
    ''' </summary>
    Private Shared Function PecEdenDokOdKasa(ByVal FiscPrn As FiscProj.Fisc, ByVal DaliPecBrojFakt As String, _
                                             ByVal SifNal As String, ByVal BrojDok As String, ByVal P_I As String, ByVal TipBlag As String) As Boolean
        Dim PecatiVoSmetka As Boolean = False
        Dim imeart, WPrv4Kluc As String

        Dim dokcena, kolic As Single
        Dim posn As Single
        Dim DaliPozitivna As Boolean
        Dim wPocetokSmetkaUspehen As Boolean = True

        Dim UcesVoDDV As Single
        Dim Popust As Single
        Dim wBazaAktivKasStav As BazaKasStav
        Dim wGreski As Greski

        wBazaAktivKasStav = New BazaKasStav

        ' A non-blank TipBlag switches the record to its four-key form before loading.
        If TipBlag.Trim() <> "" Then
            wBazaAktivKasStav.KasStavSo4Kluca = "D"
        End If

        ' If the entry cannot be loaded, nothing is printed and False is returned, so the caller
        ' stores no new count.
        If wBazaAktivKasStav.Podigni(SifNal, P_I, BrojDok, TipBlag, PodigniOpcii.Postoecki, wGreski) = False Then
            Return False
        End If

        kolic = 1
        dokcena = Convert.ToSingle(wBazaAktivKasStav.IznFisc)

        ' IznFisc -250 gives kolic -1 and dokcena 250, which is a storno receipt with one line of
        ' 250.
        If dokcena < 0 Then
            kolic = -1
            dokcena = -dokcena
        End If

        Popust = 0
        UcesVoDDV = 0
        posn = Convert.ToSingle(wBazaAktivKasStav.POsn)

        imeart = ""

        WPrv4Kluc = ""

        ' Opis2 takes precedence; when both are blank, the line is printed with empty text.
        If wBazaAktivKasStav.Opis2.Trim() <> "" Then
            WPrv4Kluc = wBazaAktivKasStav.Opis2.Trim()
        ElseIf wBazaAktivKasStav.Opis.Trim() <> "" Then
            WPrv4Kluc = wBazaAktivKasStav.Opis.Trim()
        End If

        Dim parImeArtDal As String = "D"

        If (kolic <> 0) AndAlso (dokcena > 0) Then

            If PecatiVoSmetka = False Then
                If kolic < 0 Then
                    DaliPozitivna = False
                Else
                    DaliPozitivna = True
                End If
                wPocetokSmetkaUspehen = PocetokFiscSmetka(FiscPrn, DaliPozitivna)
                If wPocetokSmetkaUspehen Then

                    PecatiVoSmetka = True
                End If
            End If

            If PecatiVoSmetka Then
                ' Cash lines always use the plain command: row flag "N" and no discount.
                wPocetokSmetkaUspehen = PecatiEdenRedFiscSmetka(FiscPrn, WPrv4Kluc, kolic, dokcena, posn, "N", 0)
            End If
        End If

        If PecatiVoSmetka Then
            If wPocetokSmetkaUspehen Then
                Dim BrojPlakanje As String = ""

                If DaliPecBrojFakt = "D" Then
                    BrojPlakanje = UnvFormat.TipnalBrojDok_PI(SifNal, BrojDok, P_I)
                End If

                wPocetokSmetkaUspehen = PecatiPlakSmetka(FiscPrn, BrojPlakanje, "")
            End If
        End If

        If PecatiVoSmetka Then
            If wPocetokSmetkaUspehen Then
                wPocetokSmetkaUspehen = ZatvaranjeFiscSmetka(FiscPrn, DaliPozitivna)
            End If
        End If

        Return wPocetokSmetkaUspehen
    End Function

    ''' <summary>
    ''' Recovers a receipt left open on the printer. It sends "LT" to read the item count, total and
    ''' amount paid, and shows what it finds. It then pays the unpaid remainder with a method the
    ''' user chooses and closes a normal or storno receipt as DaliPozitivno says. Each failed
    ''' command is reported and the method carries on, so the result is True whenever the port
    ''' opened.
    ''' </summary>
    Public Shared Function ZatvoriSmetka(ByVal DaliPozitivno As Boolean) As Boolean
        Dim FiscPrn As FiscProj.Fisc
        Dim wNacin As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wImaSmetkaOtvorena As Boolean
        Dim wImaSmetkaOtvorenaStorna As Boolean
        Dim wPrvZnak As String

        Dim WBrojStavki As Integer
        Dim WVkupno As Decimal
        Dim WPlateno As Decimal
        Dim wResidual As Decimal

        Dim Dopolnitelen As String
        Dim RezultatPlak As String
        Dim RezultatZatv As String
        Dim DopolnitelenZatv As String
        Dim wCekoriSme As Boolean

        FiscPrn = New FiscProj.FiscClass
        OtvoriPort(FiscPrn, wUspeh, wOtvorivPort)

        wResidual = 0
        wNacin = "D"

        If wOtvorivPort Then
            wOtvorivPort = False
            While wOtvorivPort = False
                ' A failed read is reported and skipped, and wResidual stays 0.
                wOtvorivPort = FiscPrn.PratiKomandaSoRezultatFlex("LT", Rezultat, PovratenStatus)
                If wOtvorivPort = False Then
                    wOtvorivPort = True
                    MessageBox.Show("Ne uspea komanda 76, sepak prodolzuvam ponatamu")
                    Exit While
                Else
                    'Izvadok Total
                    wPrvZnak = Rezultat.Substring(0, 1)
                    ' Reply layout: character 0 goes to wPrvZnak, characters 2-5 are the item
                    ' count, 7-16 the total and 18-27 the amount paid, both in hundredths. A total
                    ' field 0000012550 becomes 125.50. A reply shorter than 28 characters throws,
                    ' and nothing in this method catches it.
                    WBrojStavki = Konv.TxtVoInt(Rezultat.Substring(2, 4))
                    WVkupno = Konv.ObjVoDec(Rezultat.Substring(7, 10)) / 100
                    WPlateno = Konv.ObjVoDec(Rezultat.Substring(18, 10)) / 100

                    ProveriOtvorenaSmetka(PovratenStatus, wImaSmetkaOtvorena, wImaSmetkaOtvorenaStorna)
                    wCekoriSme = True
                    ' When both flags are set, the message reports an open storno receipt, and
                    ' when only the first is set, a normal one. With neither set, wCekoriSme is
                    ' False and the residual stays 0.
                    If wImaSmetkaOtvorenaStorna AndAlso wImaSmetkaOtvorena Then
                        'Greska, ima otvorena storno smetka
                        MessageBox.Show("Printerot javuva: Ima otvorena storno smetka")
                    ElseIf wImaSmetkaOtvorena Then
                        'Ima otvorena smetka
                        MessageBox.Show("Printerot javuva: Ima otvorena pozitivna smetka")
                    Else
                        MessageBox.Show("Printerot javuva: Nema otvorena smetka")
                        wCekoriSme = False
                    End If
                    If wCekoriSme Then
                        MessageBox.Show("Pinterot javuva: " & " Stavki " & WBrojStavki.ToString() & " So iznos " & WVkupno.ToString() & " Plateno " & WPlateno.ToString())
                        ' Residual is total minus paid, floored at 0. A total of 125.50 with 100
                        ' paid leaves 25.50, and an overpaid receipt leaves 0.
                        wResidual = WVkupno - WPlateno
                        If wResidual < 0 Then
                            wResidual = 0
                        End If
                    End If
                End If
            End While
        End If

        If wOtvorivPort Then
            wOtvorivPort = False
            While wOtvorivPort = False
                ' A zero residual, including when no open receipt was found or the read failed, is
                ' replaced by 100000 before paying.
                If wResidual = 0 Then
                    wResidual = 100000
                End If

                ' The body runs once: success ends the loop, and failure is forced to True after
                ' its message.
                wNacin = NorrelorNacin()

                MessageBox.Show("Ke pratam zatvaranje " & wNacin & " so iznos " & wResidual.ToString())

                wOtvorivPort = FiscPrn.PlakanjeNaSmetkaSoNacin("", "", wNacin, Convert.ToSingle(wResidual), Dopolnitelen, RezultatPlak)

                If wOtvorivPort = False Then
                    wOtvorivPort = True
                    MessageBox.Show("Ne uspea komanda 53, sepak prodolzuvam ponatamu")
                End If
            End While
        End If

        If wOtvorivPort Then
            wOtvorivPort = False
            While wOtvorivPort = False
                ' DaliPozitivno alone decides the close command, whatever receipt type the status
                ' reported earlier.
                If DaliPozitivno = False Then
                    wOtvorivPort = FiscPrn.ZatvaranjeNaStornoSmetka(RezultatZatv, DopolnitelenZatv)
                Else
                    wOtvorivPort = FiscPrn.ZatvaranjeNaSmetka(RezultatZatv, DopolnitelenZatv)
                End If

                If wOtvorivPort = False Then
                    wOtvorivPort = True
                    MessageBox.Show("Ne uspea komanda za zatvaranje na smetka, sepak prodolzuvam ponatamu")
                    Exit While
                End If
            End While
        End If

        ' wUspeh still holds the open result from OtvoriPort, so the port is closed exactly when
        ' it was opened, even though wOtvorivPort was reused for command results.
        If wUspeh Then
            FiscPrn.ZatvoriPort()
        End If

        Return wOtvorivPort
    End Function

    ''' <summary>
    ''' Bit 3 of the third status character marks an open receipt, and only then is bit 3 of the
    ''' second character read to mark it as storno. Codes 8 and 8 give both True; a third character
    ''' of code 0 gives both False without reading the second.
    ''' </summary>
    Private Shared Sub ProveriOtvorenaSmetka(ByVal wPovratenStatus As String, ByRef wImaOtvorenaNekakva As Boolean, ByRef wImaStornoOtvorena As Boolean)
        Dim wBrojOdBajtStavka As Integer
        Dim wBrojovcile As Integer

        wBrojOdBajtStavka = Asc(Convert.ToChar(wPovratenStatus.Substring(2, 1)))
        wImaOtvorenaNekakva = False
        wImaStornoOtvorena = False

        If IsBit(wBrojOdBajtStavka, 3) Then
            wImaOtvorenaNekakva = True
            wBrojovcile = Asc(Convert.ToChar(wPovratenStatus.Substring(1, 1)))
            If IsBit(wBrojovcile, 3) Then
                wImaStornoOtvorena = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offers four payment methods by resource label and preselects choice 2. Choice 1 maps to P, 2
    ''' to C, 3 to N, and any other number to D. Cancelling the choice returns C.
    ''' </summary>
    Private Shared Function NorrelorNacin() As String
        Dim vNacini() As String

        ReDim vNacini(3)

        vNacini(0) = resTek.GetString("m-gotovina")
        vNacini(1) = resTek.GetString("m-cek")
        vNacini(2) = resTek.GetString("m-kredit")
        vNacini(3) = resTek.GetString("m-debit")

        Dim Izbran As Integer = 2
        If Izbor.OpciiGrp("zatvori-so-nacin", vNacini, Izbran) Then
            If Izbran = 1 Then
                Return "P"
            ElseIf Izbran = 2 Then
                Return "C"
            ElseIf Izbran = 3 Then
                Return "N"
            Else
                Return "D"
            End If
        Else
            Return "C"
        End If
    End Function

    ''' <summary>
    ''' Sends a cash amount to the printer with VnesPari, without a retry. Pari is converted with
    ''' Convert.ToSingle under the current culture before the port is opened, so bad text throws to
    ''' the caller without leaving a port open.
    ''' </summary>
    Public Shared Sub VnesiPari(ByVal Pari As String)
        Dim FiscPrn As FiscProj.Fisc
        Dim PomPari As Single
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        PomPari = Convert.ToSingle(Pari)
        OtvoriPort(FiscPrn, wUspeh, wOtvorivPort)
        If wOtvorivPort Then
            FiscPrn.VnesPari(PomPari, PovratenStatus, Rezultat)
        End If
        If wUspeh Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub

    ''' <summary>
    ''' Prints one ledger entry, identified by wAnId, as a receipt. Non-positive ids return at once,
    ''' a stored count above zero needs confirmation, and successful printing stores the count plus
    ''' one. Inside this method, the local KolkuPatiIspecaten hides the function of the same name.
    ''' </summary>
    Public Shared Sub FiscSmetkaOdAnFin(ByVal wAnId As Integer)
        If wAnId <= 0 Then
            Return
        End If

        Dim KolkuPatiIspecaten As Integer = KolkuPatiIspecatenAnFin(wAnId)
        If KolkuPatiIspecaten > 0 Then
            If Not Msg.Norrelor("veke-ispecaten", DaNe.Ne) Then
                Return
            End If
        End If

        Dim FiscPrn As FiscProj.Fisc
        Dim UspesnoPecatena As Boolean

        FiscPrn = New FiscProj.FiscClass

        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        OtvoriPort(FiscPrn, wUspeh, wOtvorivPort)

        If wOtvorivPort Then
            Try
                UspesnoPecatena = PecEdenDokAnFin(FiscPrn, wAnId)
                If UspesnoPecatena Then
                    OznaciIspecatenAnFin(wAnId, KolkuPatiIspecaten + 1)
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

        If wUspeh Then
            FiscPrn.ZatvoriPort()
        End If

    End Sub

    ''' <summary>
    ''' Returns the ledger entry's print count from the output parameter. The value goes through
    ''' Konv.ObjVoInt rather than an explicit DBNull test.
    ''' </summary>
    Private Shared Function KolkuPatiIspecatenAnFin(ByVal wAnId As Integer) As Integer
        Dim MatCmd As New SqlClient.SqlCommand
        Dim SpName As String = "SP_AnFinPecFiscProveri"

        With MatCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@AnId", wAnId))
            .Parameters.Add(New SqlClient.SqlParameter("@pec_fisc", SqlDbType.SmallInt))
            .Parameters("@pec_fisc").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            Return Konv.ObjVoInt(MatCmd.Parameters("@pec_fisc").Value)
        End With
    End Function

    ''' <summary>
    ''' Stores the new print count for a ledger entry through SP_AnFinPecFisc_Mark.
    ''' </summary>
    Private Shared Sub OznaciIspecatenAnFin(ByVal wAnId As Integer, ByVal KolkuPec As Integer)
        Dim MatCmd As New SqlClient.SqlCommand
        Dim SpName As String = "SP_AnFinPecFisc_Mark"

        With MatCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@AnId", wAnId))
            .Parameters.Add(New SqlClient.SqlParameter("@pec_fisc", KolkuPec))
            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' Builds a one-line receipt from a ledger entry. The line text is Opis, or the configured
    ''' "tekst_kasa_anfin" text when Opis is blank. The payment step carries no document text.
    ''' </summary>
    Private Shared Function PecEdenDokAnFin(ByVal FiscPrn As FiscProj.Fisc, ByVal wAnId As Integer) As Boolean
        Dim PecatiVoSmetka As Boolean = False
        Dim imeart As String

        Dim dokcena, kolic As Single
        Dim posn As Single
        Dim DaliPozitivna As Boolean
        Dim wPocetokSmetkaUspehen As Boolean = True

        Dim UcesVoDDV As Single
        Dim Popust As Single
        Dim WPrv4Kluc As String
        Dim parImeArtDal As String

        Dim WbazaAnFin As BazaFinDok

        WbazaAnFin = New BazaFinDok
        If WbazaAnFin.PodigniSoID(wAnId) = False Then
            Return False
        End If

        With WbazaAnFin
            kolic = 1
            ' The amount is Pobaruva plus Dolzi: 0 and 300 print 300, and a negative sum becomes a
            ' storno receipt with its absolute value.
            dokcena = Convert.ToSingle(.Pobaruva + .Dolzi)
            If dokcena < 0 Then
                kolic = -1
                dokcena = -dokcena
            End If
            Popust = 0
            UcesVoDDV = 0
            ' The tax rate is fixed at 18 for every ledger line, whatever the entry holds.
            posn = 18

            imeart = ""

            WPrv4Kluc = ""
            If .Opis.Trim() <> "" Then
                WPrv4Kluc = .Opis.Trim()
            Else
                WPrv4Kluc = TekParam.ZemiStr("tekst_kasa_anfin")
            End If

            parImeArtDal = "D"

        End With

        If (kolic <> 0) AndAlso (dokcena > 0) Then

            If PecatiVoSmetka = False Then
                If kolic < 0 Then
                    DaliPozitivna = False
                Else
                    DaliPozitivna = True
                End If
                wPocetokSmetkaUspehen = PocetokFiscSmetka(FiscPrn, DaliPozitivna)
                If wPocetokSmetkaUspehen Then
                    PecatiVoSmetka = True
                End If
            End If

            If PecatiVoSmetka Then
                wPocetokSmetkaUspehen = PecatiEdenRedFiscSmetka(FiscPrn, WPrv4Kluc, kolic, dokcena, posn, "N", 0)
            End If
        End If

        If PecatiVoSmetka Then
            If wPocetokSmetkaUspehen Then
                Dim BrojPlakanje As String = ""
                wPocetokSmetkaUspehen = PecatiPlakSmetka(FiscPrn, BrojPlakanje, "")
            End If
        End If

        If PecatiVoSmetka Then
            If wPocetokSmetkaUspehen Then
                wPocetokSmetkaUspehen = ZatvaranjeFiscSmetka(FiscPrn, DaliPozitivna)
            End If
        End If

        Return wPocetokSmetkaUspehen
    End Function

    ''' <summary>
    ''' Writes one receipt header line: SodrzinaVoLinijata goes to the line numbered
    ''' RedenBrojNaLinijataVoNaslovot through PostNaslovSka. Convert.ToInt16 throws for numbers
    ''' outside -32768..32767. No retry is offered.
    ''' </summary>
    Public Shared Sub PostaviNaslovSmetka(ByVal RedenBrojNaLinijataVoNaslovot As Integer, ByVal SodrzinaVoLinijata As String)
        Dim FiscPrn As FiscProj.Fisc
        Dim Rezultat As String
        Dim PovratenStatus As String
        Dim wOtvorivPort As Boolean
        Dim wUspeh As Boolean

        FiscPrn = New FiscProj.FiscClass
        OtvoriPort(FiscPrn, wOtvorivPort, wUspeh)
        If wUspeh Then
            wUspeh = FiscPrn.PostNaslovSka(SodrzinaVoLinijata, _
                                Convert.ToInt16(RedenBrojNaLinijataVoNaslovot), PovratenStatus, Rezultat)
        End If
        If wOtvorivPort Then
            FiscPrn.ZatvoriPort()
        End If
    End Sub
End Class
