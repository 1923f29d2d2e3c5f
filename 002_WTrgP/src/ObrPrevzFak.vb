Imports System.Data.SqlClient
Imports WTrgP.UnvFormat
Imports WTrgP.PodigniOpcii
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports WTrgP.DaNe
Imports WTrgP.KojaCena
Imports ADODB

''' <summary>
''' This form imports one day's invoices from the dBASE tables into documents of type "012" and can
''' then print them.
''' </summary>
Public Class ObrPrevzFak
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' This holds the business unit and number of each saved document, for printing and for the
    ''' final message.
    ''' </summary>
    Private Structure Dokumenti
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Broj_Dok As String
    End Structure
    Private Structure Ceni
        Dim DokCena As Decimal
        Dim MagCena As Decimal
        Dim NabCena As Decimal
    End Structure
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("cmd-podat", TocnaVisina, TekProm.fontTekNum, 9, 680)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroup(grboxOsn)

        DodPole("datum", 8, lblDatum, txtDatum)
        DodPole("meni-OE", 5, lblOrgEd, txtOrgOd)
        DodPoleDesnoBezLbl(5, txtOrgDo, lblOrgEd, 22)
        DodPole("prazen", 10, lblPateka, txtPatekaDBF)
        DodPole("prazen", 8, lblTabeli, txtFakt)
        DodPoleDesnoBezLbl(10, txtStav, lblTabeli, 30)
        ZavrsiGroup(624)

        NovContainer(pnlDesen)

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 50
        txtOrgOd.Text = "00"
        txtOrgDo.Text = "31"
        lblPateka.Text = "Folder:"
        txtPatekaDBF.Font = New Font(TekProm.fontTekNum, 9)
        txtPatekaDBF.Text = "C:\fk\"
        lblTabeli.Text = "Tabeli:"
        txtFakt.Text = "fakdb"
        txtStav.Text = "stavdb"
        txtFakt.Font = New Font(TekProm.fontTekNum, 9)
        txtStav.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtDatum
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub
    Protected Overloads Overrides Sub IzvrsiObrabotka()

        ' The import loop calls DoEvents, so the button is disabled to stop a second run from
        ' starting while one is in progress.
        cmdObrabotka.Enabled = False
        TekstPoraki.Text = ""
        Prevzemi()
        cmdObrabotka.Enabled = True
        Me.ActiveControl = cmdKraj
    End Sub
    Private Function Prevzemi() As Boolean
        Dim DobraCeli As Boolean = True
        Dim NovTbl() As Dokumenti
        Dim IzvTbl As String = _
    "Provider=MSDASQL.1;Persist Security Info=False;Extended Properties=""DSN=dBASE Files;DBQ=#####;DefaultDir=?????;DriverId=533;MaxBufferSize=2048;PageTimeout=5;"""
        Dim myConn As ADODB.Connection
        myConn = New ADODB.Connection
        ' The dBASE driver gets the chosen folder both as DBQ and as DefaultDir.
        IzvTbl = Replace(IzvTbl, "#####", txtPatekaDBF.Text)
        IzvTbl = Replace(IzvTbl, "?????", txtPatekaDBF.Text)
        myConn.ConnectionString = IzvTbl
        Dim OtvoreniFajli As Boolean = False
        Try
            myConn.Open()
            TekstPoraki.Text = "Se povrzav so (Dbf) podatocite"
            TekstPoraki.ResetBackColor()
            OtvoreniFajli = True
            Application.DoEvents()
        Catch er As Exception
            TekstPoraki.Text = "Izvornata (Dbf) Baza e nedostapna"
            TekstPoraki.BackColor = Color.Red
            Return False
        End Try
        Dim BrFak, BrPrevFak As Integer
        BrFak = 0
        BrPrevFak = 0
        Dim rs As Recordset = New Recordset
        Dim cmd As Command = New Command
        Dim rs1 As Recordset = New Recordset
        Dim cmd1 As Command = New Command
        Dim MojDok As BazaDokr = New BazaDokr
        Dim MojTipD As BazaTipDok = New BazaTipDok
        Dim TipDok, SifKupFak, SifObj, PrvoKonto, SifraKup As String
        Dim ZString As String
        Dim Zgr As Greski
        ' Every imported invoice becomes a document of type "012". If that type is missing, the
        ' run is marked as failed.
        TipDok = "012"
        If Not MojTipD.Podigni(TipDok, PodigniOpcii.Postoecki, Zgr) Then
            MsgBox(resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-TipDok") + " " + TipDok)
            OtvoreniFajli = False
        Else
            PrvoKonto = BazaTipDok.PrvoKonto(TipDok)
        End If

        If OtvoreniFajli AndAlso PostaviParametri(txtFakt.Text, cmd, rs, myConn, BrFak) Then
            ' With empty filter values OtvoriSta opens the whole line-item table only to check
            ' that it can be opened. It overwrites OtvoreniFajli with the result, and the
            ' recordset is then dropped.
            OtvoriSta(txtStav.Text, OtvoreniFajli, cmd1, rs1, myConn, "", "", "")
            cmd1 = Nothing : rs1 = Nothing
        Else
            OtvoreniFajli = False
        End If
        Try
            If OtvoreniFajli Then
                ' PostaviParametri's Finally always sets its count back to 0, so the invoice count
                ' is read from the open recordset here.
                BrFak = rs.RecordCount
                Dim BrojNovi As Integer = BrFak
                Dim BrNovDok As Integer = -1
                ' This makes one slot per invoice plus one spare. At most one document is added
                ' per record, and BrNovDok starts at -1, so it always points at the last saved
                ' entry.
                ReDim NovTbl(BrojNovi)
                Dim KlucBrojNov, SifDok, BrojFak As String
                Dim DatFak, DatDos As Date
                Dim Iznos As Decimal
                Dim br_denovi As Integer
                Dim ForsKontiranje As Boolean
                Dim wDanDokCena, wDanMagCena As String
                Dim ZGreska As Greski

                TekstPoraki.Text = "Prevzemam " + BrFak.ToString + " fakturi."

                ' MoveFirst on an empty recordset raises an error, hence the check.
                If rs.RecordCount > 0 Then rs.MoveFirst()
                While Not rs.EOF
                    ForsKontiranje = True
                    'Ja zema samo RP fakturite
                    If rs.Fields("BrFak").Value Is DBNull.Value Then
                        ForsKontiranje = False
                    Else
                        ' Only customer codes starting with "005" are imported. "00500" and
                        ' "00526" are skipped, "00524" becomes the business unit "524", and any
                        ' other code keeps its two digits after "005" (for example "00517" becomes
                        ' "17").
                        SifraKup = Convert.ToString(rs.Fields("sifra").Value)
                        SifObj = SifraKup
                        If SifraKup.StartsWith("005") Then
                            If SifraKup = "00500" OrElse SifraKup = "00526" Then
                                ForsKontiranje = False
                            ElseIf SifraKup = "00524" Then
                                SifraKup = SifraKup.Substring(2, 3)
                            Else : SifraKup = SifraKup.Substring(3, 2)
                            End If
                        Else : ForsKontiranje = False
                        End If
                    End If
                    ' All imported documents get the same customer code, "001000".
                    If ForsKontiranje Then SifKupFak = "001000"
                    If ForsKontiranje Then
                        SifDok = TipDok
                        KlucBrojNov = MojDok.SledenBroj
                        BrojFak = Convert.ToString(rs.Fields("BrFak").Value).Trim
                        ZString = Konv.ObjVoStr(rs.Fields("IzvFin").Value).Trim
                        DatFak = Convert.ToDateTime(rs.Fields("DatFak").Value)
                        DatDos = Convert.ToDateTime(rs.Fields("DatDDo").Value)
                        ' Rok is the number of days from invoice date to due date, so the 1st to
                        ' the 31st gives 30. It is negative if the due date is earlier.
                        br_denovi = Convert.ToInt32(DateDiff(DateInterval.Day, DatFak, DatDos))
                        Iznos = Convert.ToDecimal(rs.Fields("Iznos").Value)
                        ' NovDok finds an existing document by this same "BrFak IzvFin" text and
                        ' date. Identif_Br below must be built identically, or already imported
                        ' invoices would be imported again.
                        ForsKontiranje = NovDok(BrojFak + " " + ZString, DatFak)
                        wDanDokCena = "N"
                        wDanMagCena = "D"
                    End If

                    If ForsKontiranje Then
                        With MojDok
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_oe = SifraKup
                            .Sifra_dok = SifDok
                            .Broj_dok = .SledenBroj
                            .Sifra_prim = ""
                            .Imadodatna = " "
                            .Sifra_Kup = SifKupFak
                            .Broj_nal = 0
                            .Identif_Br = BrojFak + " " + ZString
                            .Ispratnica = ""
                            .Opis = ""
                            .Sifra_Obj = ""
                            .Datum_dok = DatFak
                            .Uces = 0
                            .Kasa = 0
                            .KasaPoDDV = 0
                            .Rok = br_denovi
                            .Sifra_Pat = ""
                            .SerBr = ""
                            .Kto = PrvoKonto
                            .Kurs = 1
                            .KojaVal = ""
                            .Toc200 = 0
                            .Marza = 0
                            .Magvr = 0
                            .MagVrDan = 0
                            .Danok1 = 0
                            .Danok2 = 0
                            .Pdanok1 = 0
                            .Pdanok2 = 0
                            .PTrosok = 0
                            .DanDokCena = wDanDokCena
                            .DanMagCena = wDanMagCena
                            .CenaIznos = ""
                            .ProcMarza = 0
                            .TekstPosle = ""
                            .TekstPred = ""
                            .Kod_Danok = ""
                        End With
                        Dim Stavkite() As Stavr
                        If ForsKontiranje Then
                            ForsKontiranje = NajdiStavr(SifraKup, SifDok, KlucBrojNov, _
                            " ", wDanDokCena, wDanMagCena, MojDok, _
                            Stavkite, BrojFak, myConn, SifObj, ZString)
                        End If
                        ' This is set on every document, and it matches the "C" passed to
                        ' NajdiSmestiZbirovi.
                        MojDok.Kod_Danok = "C"

                        If ForsKontiranje Then
                            MojDok.Stavki = Stavkite
                            MojDok.NajdiSmestiZbirovi(wDanDokCena, wDanMagCena, "C")
                        End If
                        ' This is set after the totals are computed, so for invoices other than
                        ' "/M" the saved value is always the DBF Iznos, whatever the totals step
                        ' left in it.
                        If ZString <> "/M" Then
                            MojDok.Toc200 = Convert.ToDecimal(rs.Fields("Iznos").Value)
                        End If

                        ' Only documents that were saved are listed for printing and reporting.
                        If ForsKontiranje Then
                            If MojDok.Zacuvaj(ZGreska) Then
                                BrPrevFak += 1
                                BrNovDok += 1
                                NovTbl(BrNovDok).Sifra_OE = MojDok.Sifra_oe
                                NovTbl(BrNovDok).Broj_Dok = MojDok.Broj_dok
                            End If
                        End If
                    End If

                    rs.MoveNext()
                    Application.DoEvents()
                End While

                BrojNovi = BrNovDok
                ' When nothing was saved this resizes to an empty array, and the print loop from 0
                ' to -1 does not run.
                ReDim Preserve NovTbl(BrojNovi)
                TekstPoraki.Text = "Postapkata zavrsi" + vbCrLf + _
                    "Prevzemeni " + BrPrevFak.ToString + " od " + BrFak.ToString
                Application.DoEvents()
                ' The documents are printed only when Norrelor returns True.
                If Msg.Norrelor("pec-dokumenti", DaNe.Da) = DobraCeli Then
                    Dim di As Integer
                    For di = 0 To BrojNovi Step 1
                        IzvMater.FakturaKalkulacija("P", _
                                                              NovTbl(di).Sifra_OE, TipDok, _
                                                              NovTbl(di).Broj_Dok, "", _
                                                              TipObrazec.PLT, False, _
                                                              DaNe.Ne, 1, KojaCena.Osnovna, _
                                                              KojaCena.Osnovna, "X", _
                                                              DaNe.Ne, DaNe.Da, DaNe.Ne)
                    Next
                Else
                    ' The guard is needed because NovTbl(0) does not exist when no document was
                    ' saved.
                    If BrojNovi > -1 Then
                        TekstPoraki.Text = TekstPoraki.Text + vbCrLf + " Broj na kalkulacii od " + NovTbl(0).Broj_Dok + _
                                            " do " + NovTbl(BrojNovi).Broj_Dok
                    End If
                End If
            Else
                TekstPoraki.Text = "Ne uspeav da ja otvoram tabelata za fakturi"
            End If

        Catch er As Exception
            MessageBox.Show(er.Message + ":" + BrPrevFak.ToString() + ":" + CStr(rs.AbsolutePosition) + ":" + If(rs.EOF OrElse rs.BOF, "", Convert.ToString(rs.Fields("BrFak").Value)))
            OtvoreniFajli = False
        Finally
            If rs.State <> CInt(ObjectStateEnum.adStateClosed) Then rs.Close()
            rs = Nothing : cmd = Nothing
            rs1 = Nothing : cmd1 = Nothing
            If myConn.State <> CInt(ObjectStateEnum.adStateClosed) Then myConn.Close()
        End Try


        Return OtvoreniFajli
    End Function
    Private Function NajdiStavr(ByVal Sifra_oe As String, ByVal Sifra_dok As String, _
    ByVal Broj_dok As String, _
    ByVal Imadodatna As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, _
    ByVal MojDokr As WTrgP.BazaDokr, ByRef Stavkite() As WTrgP.Stavr, _
    ByVal wOrigBroj As String, ByVal DbfCn As ADODB.Connection, _
    ByVal wZSifra As String, ByVal wIzvFin As String) As Boolean

        Dim cmd As Command = New Command
        Dim DobroE As Boolean = True
        Dim rs As Recordset = New Recordset
        Dim ElCena, Cena As Decimal
        Dim rabbroj As Integer = -1
        Dim GSS As Greski
        Dim ST As String
        Dim ProcOsn As Decimal
        Dim ZCena As Decimal
        Dim Pnab, Cena3 As Decimal
        Dim MasivSt As BazaArtikl = New BazaArtikl
        Dim MasivTS As BazaTarifi = New BazaTarifi
        ' The filter uses the full "005xx" code and IzvFin of the invoice, not the shortened
        ' business unit code.
        OtvoriSta(txtStav.Text, DobroE, cmd, rs, DbfCn, wOrigBroj, wZSifra, wIzvFin)
        ' This starts from an empty array, so an invoice with no line rows still returns True with
        ' no items.
        ReDim Stavkite(-1)
        If DobroE Then
            If rs.RecordCount > 0 Then rs.MoveFirst()
            While Not rs.EOF
                ST = rs.Fields("SMat1").Value.ToString
                ST = TekProm.SrediSifra(ST, 6)
                ' The first unknown article or tariff stops the whole invoice, and the caller then
                ' skips saving it.
                If Not MasivSt.Podigni(ST, PodigniOpcii.Postoecki, GSS) Then
                    MsgBox(UnvFormat.OeDokBroj(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-sifart") + _
                            " " + ST)
                    DobroE = False
                    Exit While
                End If
                Dim WTar As String = MasivSt.Sifra_Tar
                If Not MasivTS.Podigni(WTar, PodigniOpcii.Postoecki, GSS) Then
                    MsgBox(UnvFormat.OeDokBroj(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-SifTar") + _
                            " " + WTar + " za artikl " + ST)
                    DobroE = False
                    Exit While
                End If

                ProcOsn = MasivTS.ProcOsn

                If Not rs.Fields("EdCena").Value Is DBNull.Value Then
                    Cena = Convert.ToDecimal(rs.Fields("EdCena").Value)
                Else : Cena = 0
                End If
                ZCena = Cena
                ElCena = 0
                ' With "/M" the DBF price includes tax: 118 at 18% gives a document price of
                ' 100.0000 and a stock price of 118. Otherwise the DBF price is net: 100 at 18%
                ' gives a stock price of 118.
                If wIzvFin = "/M" Then
                    Cena = System.Math.Round(Cena / (1 + (ProcOsn / 100)), 4)
                Else
                    ' Math.Round with 0 decimals uses banker's rounding, so 2.5 becomes 2 and 3.5
                    ' becomes 4.
                    ZCena = System.Math.Round(Cena * (1 + (ProcOsn / 100)), 0)
                End If
                If Not rs.Fields("Marza").Value Is DBNull.Value Then
                    ' The sign of Marza is dropped and the value is used as a discount percentage.
                    ' With Marza -15 and price 100, the purchase price is 85.
                    Pnab = System.Math.Abs(Convert.ToDecimal(rs.Fields("Marza").Value))
                Else : Pnab = 0
                End If
                Cena3 = 0
                rabbroj += 1
                ReDim Preserve Stavkite(rabbroj)
                With Stavkite(rabbroj)
                    ' Line numbers start at 1.
                    .STRBr = rabbroj + 1
                    .STVlIzl = MojDokr.VlIzl
                    .STSifra_Art = ST
                    .STPTar = WTar
                    .STPOsn = ProcOsn
                    .STPOsnPren = 0
                    .STDobav = ""
                    ' The absolute value is taken, so negative quantities in the DBF come in as
                    ' positive.
                    .STKolic = System.Math.Abs(Convert.ToDecimal(rs.Fields("kolicina").Value))
                    .STDokCena = Cena
                    .STMagCena = ZCena
                    .STNabCena = System.Math.Round(Cena * (1 - (Pnab / 100)), 6)
                    .STUces = Pnab
                    .STDanDokCena = wDanDokCena
                    .STDanMagCena = wDanMagCena
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STKontrSer = ""
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                End With
                rs.MoveNext()

            End While
        End If
        If rs.State <> CInt(ObjectStateEnum.adStateClosed) Then rs.Close()
        cmd = Nothing
        rs = Nothing
        Return DobroE
    End Function
    Private Function DajCeni(ByVal VlIzl As String, ByVal ImaDod As String, _
    ByVal wDanDokCena As String, ByVal wDanMagCena As String, _
    ByVal Cena As Decimal, _
    ByVal PCena As Decimal, ByVal Uces As Decimal, ByVal POsn As Decimal, _
    ByVal IDanok As Decimal) As Ceni
        Dim myCeni As New Ceni
        If ImaDod = " " Then
            If VlIzl = "V" Then
                myCeni.DokCena = Cena
                myCeni.MagCena = PCena
                If wDanDokCena = "D" Then
                    myCeni.NabCena = Cena * (1 - (Uces / 100)) / (1 + (POsn / 100))
                Else
                    myCeni.NabCena = Cena * (1 - (Uces / 100))
                End If
            Else
                myCeni.DokCena = Cena
                myCeni.MagCena = IDanok
                myCeni.NabCena = IDanok / (1 + (POsn / 100))
            End If
        ElseIf ImaDod = "D" Then
            myCeni.DokCena = Cena
            myCeni.MagCena = Cena
            myCeni.NabCena = IDanok / (1 + (POsn / 100))
        End If
        Return myCeni
    End Function
    Private Function PostaviParametri(ByVal ImeIzvTbl As String, ByRef cmd As Command, _
    ByRef rs As Recordset, _
            ByVal DbfCn As Connection, ByRef BrZapisi As Integer) As Boolean
        Dim PostoiDT As Boolean = False

        Dim SqlCmd As String
        Dim SqlRs As Recordset
        ' The table name and the date are concatenated into the SQL, while the two Sifra bounds
        ' are positional "?" parameters, so the Append order must follow them. Day, Month and Year
        ' are matched separately, so the time of day is ignored.
        SqlCmd = "SELECT * FROM " + ImeIzvTbl + " WHERE Sifra >=?" + _
        " AND Sifra <=? AND Sifra<>'00513' AND Day(DatFak)=" + _
                    txtDatum.Value.Day.ToString + " AND Month(DatFak)=" + _
                    txtDatum.Value.Month.ToString + " AND Year(DatFak)=" + txtDatum.Value.Year.ToString

        With cmd
            .ActiveConnection = DbfCn
            .CommandType = CommandTypeEnum.adCmdText
            .CommandText = SqlCmd
            .CommandTimeout = 60
            ' The bounds are compared as text. The defaults give "00500" to "00531", and "00513"
            ' is always excluded.
            .Parameters.Append(.CreateParameter("SifraOd", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, "005" + txtOrgOd.Text))
            .Parameters.Append(.CreateParameter("SifraDo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, "005" + txtOrgDo.Text))
        End With
        ' SqlRs refers to the same object as the ByRef rs, so opening it gives the caller the open
        ' recordset.
        SqlRs = rs
        With SqlRs
            .Source = cmd
            ' A client-side static cursor is what makes RecordCount return the real row count;
            ' with a server-side forward-only cursor it would be -1 and the count and MoveFirst
            ' checks would fail.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open()
                PostoiDT = True
                BrZapisi = .RecordCount
            Catch er As Exception
                MsgBox("Ja nema datotekata " + ImeIzvTbl)
                BrZapisi = 0
                PostoiDT = False
            Finally
                BrZapisi = 0
            End Try
        End With
        SqlRs = Nothing

        Return PostoiDT

    End Function
    Private Sub OtvoriSta(ByVal ImeIzvTbl As String, ByRef DobroE As Boolean, ByRef cmd As Command, _
                    ByRef rs As Recordset, ByVal DbfCn As Connection, _
            ByVal OrigBroj As String, ByVal Sifra_Kup As String, ByVal IzvFin As String)
        With cmd

            ' An empty OrigBroj opens the whole table. Any other value opens only that invoice's
            ' lines for the chosen date, and the parameters must be appended in the order of the
            ' "?" marks.
            If Not OrigBroj = "" Then
                .ActiveConnection = DbfCn
                .CommandType = CommandTypeEnum.adCmdText
                .CommandText = "SELECT * FROM " + ImeIzvTbl + " WHERE BrFak=? AND Sifra =? AND IzvFin=? AND Day(DatFak)=" + _
                    txtDatum.Value.Day.ToString + " AND Month(DatFak)=" + _
                    txtDatum.Value.Month.ToString + " AND Year(DatFak)=" + txtDatum.Value.Year.ToString
                .Parameters.Append(.CreateParameter("BrFak", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, OrigBroj))
                .Parameters.Append(.CreateParameter("Sifra", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Sifra_Kup))
                .Parameters.Append(.CreateParameter("IzvFin", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, IzvFin))
            Else
                .ActiveConnection = DbfCn
                .CommandType = CommandTypeEnum.adCmdTable
                .CommandText = ImeIzvTbl
            End If
            .CommandTimeout = 60
        End With
        With rs
            .Source = cmd
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open()
                ' DobroE is overwritten on both outcomes, so the caller's earlier value does not
                ' survive.
                DobroE = True
            Catch er As Exception
                MsgBox("Ja nema datotekata " + ImeIzvTbl)
                DobroE = False
            End Try

        End With

    End Sub

    ''' <summary>
    ''' This returns True only when no Dokr row has the same Identif_br and date, that is, when the
    ''' invoice has not yet been imported.
    ''' </summary>
    Private Function NovDok(ByVal BrojFak As String, ByVal Datum As Date) As Boolean

        Dim cmd As New SqlCommand

        Dim rs As SqlDataReader
        Dim DobroE As Boolean = True

        With cmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT * FROM Dokr WHERE Identif_br=@Identif_br AND Datum_Dok=@Datum_Dok"
            .Parameters.AddWithValue("@Identif_br", BrojFak)
            .Parameters.AddWithValue("@Datum_Dok", VoSqlDat(Datum))

            rs = .ExecuteReader
        End With
        With rs
            If .Read Then DobroE = False

            ' Closing the reader frees the connection for the next command on it.
            .Close()
        End With
        Return DobroE
    End Function

End Class
