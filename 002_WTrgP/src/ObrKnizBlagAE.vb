' Posts cash-register documents for one ledger order into general-ledger lines (GStav) and shows
' progress and errors in the message box. IzvrsiObrabotka passes the order type and number to
' AzurBlag. AzurBlag first calls Proverki, then locks the order through ZafatiNalog. It can delete
' earlier 'S' lines, then reads the cash documents from a stored procedure. SpremiZaKnizEdnaStavka
' and NapraviGStav turn each document into numbered GStavki lines, which AzurBlag saves one by one
' through SrvGlk.AzStavka. The order lock is released before the method returns, except when
' Proverki or the lock itself fails.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class ObrKnizBlagAE

    Dim Stavki() As KursnaLista
    Private bGridAktiven As Boolean
    Private iGreska As Integer

    ''' <summary>
    ''' One general-ledger line as built by NapraviGStav and handed field by field to
    ''' SrvGlk.AzStavka; RbrNalog is its running line number within the order.
    ''' </summary>
    Public Structure GStavki
        Public Sifra_Nal As String
        Public Broj_nal As String
        Public Datum_Nal As Date
        Public Kto As String
        Public Datum_dok As Date
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobaruva As Decimal
        Public KojaVal As String
        Public Kurs As Decimal
        Public Sifra_OE As String
        Public AnID As Integer
        Public Opis As String
        Public Opis2 As String
        Public RbrNalog As Integer
        Public DaliOrg As String
        Public DaliKup As String
        Public DaliDev As String
        Public MoraNova As String
        Public Sifra_Div As String
    End Structure

    ''' <summary>
    ''' One row from sp_DajKasoviZaKnizAE. KasaGrupa picks the accounts and description, P_I picks
    ''' the posting branch, and TipBlag picks the account in the non-"P" branch.
    ''' </summary>
    Private Structure KasDokumenti
        Public TipBlag As String
        Public Sifra_Nac As String
        Public ImeNac As String
        Public P_I As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobar As Decimal
        Public KojaVal As String
        Public POsn As Decimal
        Public KasaGrupa As String
    End Structure

    Private Structure RekapDen
        Public Sifra_OE As String
        Public Sifra_Div As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
    End Structure

    Private Structure RekapVal
        Public Sifra_OE As String
        Public KojaVal As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobar As Decimal
    End Structure


    ''' <summary>
    ''' Every field control is created before InitializeComponent. txtSifNal looks up order types
    ''' and writes the name into lblImeNal. txtKojaVal looks up the rate list and fills txtImeVal,
    ''' which is also a grid column editor.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblSifNal = New System.Windows.Forms.Label
        lblImeNal = New System.Windows.Forms.Label
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, True)
        lblBrDokOd = New System.Windows.Forms.Label
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)
        lblDatOd = New System.Windows.Forms.Label
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox
        lblPrazen = New System.Windows.Forms.Label
        lblBrNal = New System.Windows.Forms.Label
        txtBrNal = New NumTextBox(True)
        grboxOsn = New System.Windows.Forms.GroupBox
        lblDatum = New System.Windows.Forms.Label
        txtImeVal = New OpstTextBox
        txtKojaVal = New TugaSifra("KrsLista", 3, txtImeVal, GreskaProv)
        txtSreden = New NumTextBox("0+")
        bGridAktiven = False
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "KNI@EWE NA BLAGAJNA VO GLAVNA KNIGA"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        Dim fontTekN As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontTek As New System.Drawing.Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        ' The form height comes from TocnaVisina, so the two must be changed together.
        OpstiPodatociForma("meni-azurdok", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        DodLabelaMe("datum", lblDatum)

        ' Three-column grid whose cells are edited through txtKojaVal, txtImeVal and txtSreden.
        ' The name column is the only one passed True in the fifth argument.
        lstKrsVaznost = New WTrgP.NasLstEd("krsl", 8, 120, 500, 286, Nothing, True, fontTekN, FontTek)
        With lstKrsVaznost
            .PocniCrtanje()
            .DodajKolona("val", resTek.GetStrRob("m-val"), txtKojaVal, 60, False, Nothing)
            .DodajKolona("imeval", resTek.GetStrRob("Ime"), txtImeVal, 130, True, Nothing)
            .DodajKolona("sred", resTek.GetStrRob("m-sreden"), txtSreden, 100, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached after the editor controls are bound to the grid and before the
            ' grid is started.
            DodajHandleri()
            .Pocni()

        End With

        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    ''' <summary>
    ''' Tracks where the focus is. Entering the order number clears bGridAktiven, and entering a
    ''' grid editor sets it.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtKojaVal.Enter, AddressOf Pole_Enter1
        AddHandler txtSreden.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Row-change callback for the grid; returning True always lets the user move to a new row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifNal
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    ''' <summary>
    ''' After confirmation the focus goes to the order number, ready for the next run.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtBrNal
    End Sub
    Protected Overrides Sub IzvrsiObrabotka()
        ' The order number is passed as raw text. AzurBlag converts it to an integer only for
        ' Proverki and uses the text for every other query and call.
        AzurBlag(txtSifNal.Text, txtBrNal.Text, TekstPoraki)
    End Sub

    ''' <summary>
    ''' Runs the whole posting in order: checks, lock, optional delete, read, build, insert, unlock.
    ''' Lines already saved stay saved when a later one fails, because each line is stored by its
    ''' own AzStavka call with no surrounding transaction here.
    ''' </summary>
    Private Function AzurBlag(ByVal SifNal As String,
                              ByVal BrNalog As String,
                              ByRef txZaPoraki As OpstTextBox) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim cmd1 As New SqlClient.SqlCommand
        Dim DatNal As Date
        Dim Kto_PoOrgEd As String
        Dim MiTreba As Boolean
        Dim Kto_blag As String
        Dim Najlosa As Integer
        Dim RezKas As Boolean
        Dim BrojOpravDok As Integer
        ' Stays True unless the delete of earlier lines throws. In that case it becomes False, the
        ' lock is released and the method exits.
        Dim bGreskaVoKnizenje As Boolean = True

        cmd.Connection = cn
        cmd1.Connection = cn
        txZaPoraki.Text = ""

        ' When the order is missing or already posted, or the user declines to continue, the
        ' method exits before any lock is taken.
        If Not Proverki(SifNal, Konv.ObjVoInt(BrNalog), DatNal, Kto_blag, txZaPoraki, MiTreba, Kto_PoOrgEd) Then Exit Function

        Dim iNekontVal1 As Integer = -1
        Dim iNekontRedVal1 As Integer = -1
        Dim NekontVal1(iNekontRedVal1) As RekapVal

        Dim iNekont1 As Integer = -1
        Dim iNekontRed1 As Integer = -1
        Dim Nekont1(iNekontRed1) As RekapDen

        If Kto_PoOrgEd <> "D" Then
            iNekontRed1 = 0
            ReDim Nekont1(iNekontRed1)
            Nekont1(0).Sifra_OE = ""
            Nekont1(0).Sifra_Div = ""
            Nekont1(0).Dolzi = 0
            Nekont1(0).Pobaruva = 0

        End If

        ' Runs exactly once. Exit Function inside the loop leaves the whole method, not just the
        ' loop.
        For Najlosa = 0 To 0
            If ZafatiNalog(txZaPoraki, SifNal, BrNalog) Then
                ' MiTreba is the user's answer in Proverki to deleting the earlier posting. The
                ' delete removes only lines with OdKade='S', although Proverki counted every line
                ' of the order.
                If MiTreba Then
                    Try
                        With cmd1
                            .CommandType = CommandType.Text
                            .CommandText = "DELETE FROM GStav WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal" &
                            " AND OdKade='S'"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
                            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", BrNalog))
                            .ExecuteNonQuery()
                        End With
                    Catch ex As Exception
                        bGreskaVoKnizenje = False
                        txZaPoraki.Text &= "Gr.pri brisenje na stavki od nalogot " & ex.Message & vbNewLine
                        txZaPoraki.BackColor = System.Drawing.Color.Red
                    End Try
                End If
                If Not bGreskaVoKnizenje Then
                    OslobTekNalog(SifNal, BrNalog)
                    Exit Function
                End If

                ' Line numbers restart at 1 for each run. NapraviGStav increments this counter by
                ' reference across all documents.
                BrojOpravDok = 0
                Dim Max As Integer = 100
                ' Starts with 101 slots (0..100) and grows by 100 as rows arrive. With 150 rows,
                ' reaching index 101 raises Max to 200; after the read, Max becomes 149 and the
                ' array is trimmed to 150 entries.
                Dim KasDok(Max) As KasDokumenti
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajKasoviZaKnizAE"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", BrNalog))

                    Dim dr As SqlClient.SqlDataReader = .ExecuteReader
                    Dim TekRed As Integer = -1

                    Do While dr.Read
                        TekRed = TekRed + 1
                        If TekRed > Max Then
                            Max = Max + 100
                            ReDim Preserve KasDok(Max)
                        End If
                        KasDok(TekRed).TipBlag = Konv.ObjVoStr(dr.Item("TipBlag")).ToUpper.Trim
                        KasDok(TekRed).P_I = Konv.ObjVoStr(dr.Item("P_I"))
                        KasDok(TekRed).Sifra_Nac = Konv.ObjVoStr(dr.Item("Sifra_Nac"))
                        KasDok(TekRed).ImeNac = Konv.ObjVoStr(dr.Item("ImeNac"))
                        KasDok(TekRed).KasaGrupa = Konv.ObjVoStr(dr.Item("KasaGrupa")).Trim
                        KasDok(TekRed).KojaVal = Konv.ObjVoStr(dr.Item("KojaVal"))
                        KasDok(TekRed).Dolzi = Konv.ObjVoDec(dr.Item("Dolzi"))
                        KasDok(TekRed).Pobaruva = Konv.ObjVoDec(dr.Item("Pobaruva"))
                        KasDok(TekRed).Dev_Dolzi = Konv.ObjVoDec(dr.Item("Dev_Dolzi"))
                        KasDok(TekRed).Dev_Pobar = Konv.ObjVoDec(dr.Item("Dev_Pobar"))
                    Loop
                    dr.Close()
                    Max = TekRed
                    ' With no rows TekRed is -1, so the array becomes empty and RezKas stays
                    ' False, which skips the build and insert steps.
                    ReDim Preserve KasDok(Max)
                    If TekRed > -1 Then RezKas = True
                End With ' cmd

                If RezKas Then
                    Dim SumaDolzi As Decimal = 0
                    Dim SumaPobaruva As Decimal = 0
                    Dim KolStav As Integer = 0
                    Dim GstavkiOdDok() As GStavki = Nothing
                    ' Only documents with a non-blank KasaGrupa are posted. Rows whose group
                    ' trimmed to "" are passed over silently.
                    For K As Integer = 0 To Max
                        If KasDok(K).KasaGrupa <> "" Then
                            SpremiZaKnizEdnaStavka(KasDok(K), DatNal, BrojOpravDok, GstavkiOdDok)
                        End If
                    Next


                    'Insert od vo tabelata Gstav 
                    If Not GstavkiOdDok Is Nothing Then
                        Dim Gr1 As Integer
                        Try
                            For Gr1 = 0 To UBound(GstavkiOdDok)
                                Dim Sifra_Nal As String = GstavkiOdDok(Gr1).Sifra_Nal
                                Dim Broj_nal As String = GstavkiOdDok(Gr1).Broj_nal
                                Dim Datum_Nal As Date = GstavkiOdDok(Gr1).Datum_Nal
                                Dim RbrNalog As Integer = GstavkiOdDok(Gr1).RbrNalog
                                Dim Kto As String = GstavkiOdDok(Gr1).Kto
                                Dim Datum_dok As Date = GstavkiOdDok(Gr1).Datum_dok
                                ' This local is sent in the Sifra_Div position, and each line's
                                ' own Sifra_Div is sent again later in the argument list. Amounts
                                ' and rate go as text through ToString.
                                Dim Sifra_Div As String = "0"
                                Dim RefDok As String = ""
                                Dim Sifra_OE As String = GstavkiOdDok(Gr1).Sifra_OE
                                Dim Sifra_Rab As String = ""
                                Dim Dolzi As String = GstavkiOdDok(Gr1).Dolzi.ToString
                                Dim Pobaruva As String = GstavkiOdDok(Gr1).Pobaruva.ToString
                                Dim Opis As String = GstavkiOdDok(Gr1).Opis
                                ' Every line is saved as type "P", with empty reference, worker
                                ' code and posting date.
                                Dim VidNaSt As String = "P"  '//vid na stavka--"P" ili "N" ili ""
                                Dim DatKniz As String = ""
                                Dim Grska As Integer = 0
                                Dim BrZap As Integer = 0

                                Dim RezAz As SrvGlk.RezAzStavkaGlk
                                RezAz = SrvGlk.AzStavka(Sifra_Nal, Broj_nal, Datum_Nal, RbrNalog, Kto, Datum_dok, Sifra_Div, RefDok, Sifra_OE, Sifra_Rab, Dolzi,
                                       Pobaruva, Opis, VidNaSt, DatKniz, Grska, BrZap, "", "",
                                       GstavkiOdDok(Gr1).KojaVal, GstavkiOdDok(Gr1).Kurs.ToString, GstavkiOdDok(Gr1).Dev_Dolzi.ToString,
                                       GstavkiOdDok(Gr1).Dev_Pobaruva.ToString, Nothing, "", GstavkiOdDok(Gr1).Sifra_Div, "", "")

                                ' A line that is not saved is reported, and the loop moves on
                                ' to the next one.
                                If RezAz <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                                    txZaPoraki.Text &= "Stavkata " & RbrNalog.ToString & " ne e zacuvana" & vbCrLf
                                    txZaPoraki.BackColor = System.Drawing.Color.Red
                                    Continue For
                                End If
                                KolStav = KolStav + 1
                            Next
                            ' KolStav counts only the lines that AzStavka saved, including those
                            ' saved before an exception.
                        Catch ex As Exception
                            txZaPoraki.Text &= ex.Message & vbCrLf
                            txZaPoraki.BackColor = System.Drawing.Color.Red

                        End Try
                        ' Appended once after the loop, even when an exception stopped it partway;
                        ' the count then covers only the lines saved before the exception.
                        txZaPoraki.Text &= "Vneseni " & KolStav.ToString & " stavki vo nalog " & SifNal & "/" & BrNalog

                    End If

                End If '//RezKas
                ' Releases the lock taken by ZafatiNalog, whether or not any line was inserted.
                OslobTekNalog(SifNal, BrNalog)
            End If '//zafati nalog
        Next  '//povtorno zemanje nalog
        ' RezKas is also False when ZafatiNalog refused the lock, so this message follows the lock
        ' message in that case too.
        If Not RezKas Then txZaPoraki.Text &= vbCrLf & "NEMA NI EDEN DOKUMENT ZA A@URIRAWE"
    End Function


    ''' <summary>
    ''' Turns one cash document into one to three GStavki lines. RbrNal and the array are updated by
    ''' reference, so lines from successive documents accumulate in call order with increasing
    ''' numbers.
    ''' </summary>
    Private Sub SpremiZaKnizEdnaStavka(ByVal wKasDok As KasDokumenti, ByVal DatNal As Date, ByRef RbrNal As Integer, ByRef wGstavkiOdDok() As GStavki)
        Dim dDDV As Decimal = 0
        Dim wKasSmetka As String
        Dim WOSGrupa As String
        Dim Opis As String = ""
        ' Each group fixes a cash account, a second account (empty for PRO and AUS) and the
        ' description. A group not listed leaves both accounts as Nothing; VB treats Nothing as
        ' equal to "", so no second line is made for it.
        If wKasDok.KasaGrupa = "PAR" Then
            wKasSmetka = "10092" : WOSGrupa = "75190" : Opis = "parking " & wKasDok.ImeNac
        ElseIf wKasDok.KasaGrupa = "BIF" Then
            wKasSmetka = "10091" : WOSGrupa = "75190" : Opis = "bife vraboteni "
        ElseIf wKasDok.KasaGrupa = "UGO" Then
            wKasSmetka = "10091" : WOSGrupa = "75110" : Opis = "ugostit. " & wKasDok.ImeNac
        ElseIf wKasDok.KasaGrupa = "PRO" Then
            wKasSmetka = "10097" : WOSGrupa = "" : Opis = "prodavnica " & wKasDok.ImeNac
        ElseIf wKasDok.KasaGrupa = "MEN" Then
            wKasSmetka = "10095" : WOSGrupa = "75127" : Opis = "menuva~nica "
        ElseIf wKasDok.KasaGrupa = "KAR" Then
            wKasSmetka = "10093" : WOSGrupa = "75172" : Opis = "den.kasa"
        ElseIf wKasDok.KasaGrupa = "BEX" Then
            wKasSmetka = "10094" : WOSGrupa = "75900" : Opis = "den.kasa"
        ElseIf wKasDok.KasaGrupa = "VIP" Then
            wKasSmetka = "10091" : WOSGrupa = "75115" : Opis = "VIP " & wKasDok.ImeNac
        ElseIf wKasDok.KasaGrupa = "AUS" Then
            wKasSmetka = "10098" : WOSGrupa = "" : Opis = "aer.usl. " & wKasDok.ImeNac
        ElseIf wKasDok.KasaGrupa = "KET" Then
            wKasSmetka = "10091" : WOSGrupa = "75111" : Opis = "ketering " & wKasDok.ImeNac
        End If
        ' For "P" documents the cash line carries the document's own local and foreign amounts.
        ' The extra lines carry local amounts only, with no currency, so their rate is 0.
        If wKasDok.P_I = "P" Then
            NapraviGStav(wGstavkiOdDok, wKasSmetka, "600", wKasDok.Dolzi, wKasDok.Pobaruva, txtSifNal.Text, txtBrNal.Text, DatNal, RbrNal,
                wKasDok.KojaVal, wKasDok.Dev_Dolzi, wKasDok.Dev_Pobar, "", DatNal, Opis)

            ' Only these four groups get the split line. For the others dDDV stays 0, and the
            ' second-account line below gets the full Dolzi.
            If wKasDok.KasaGrupa = "PAR" Or wKasDok.KasaGrupa = "BIF" Or wKasDok.KasaGrupa = "UGO" Or wKasDok.KasaGrupa = "BEX" Then
                ' Takes Dolzi less Dolzi divided by 1.18 and rounded to 2 places; for example,
                ' Dolzi 100.00 gives 15.25 on account 26010. The revenue line below gets the
                ' remainder of 84.75, so the credits always add up to Dolzi.
                dDDV = wKasDok.Dolzi - CDec(System.Math.Round(wKasDok.Dolzi / 1.18, 2))
                NapraviGStav(wGstavkiOdDok, "26010", "600", 0, dDDV, txtSifNal.Text, txtBrNal.Text, DatNal, RbrNal,
                "", 0, 0, "", DatNal, Opis)
            End If

            ' Credits Dolzi less any split amount. PRO and AUS have an empty second account, so
            ' for them the cash line is the only one.
            If WOSGrupa <> "" Then
                NapraviGStav(wGstavkiOdDok, WOSGrupa, "600", 0, wKasDok.Dolzi - dDDV, txtSifNal.Text, txtBrNal.Text, DatNal, RbrNal,
                 "", 0, 0, "", DatNal, Opis)
            End If
        Else
            ' Other documents make a single line with the same amounts. The account depends on
            ' TipBlag, and the description still comes from KasaGrupa.
            If wKasDok.TipBlag = "KAR" Then wKasSmetka = "10210" Else wKasSmetka = "10201"
            'Pobaruvanje
            NapraviGStav(wGstavkiOdDok, wKasSmetka, "600", wKasDok.Dolzi, wKasDok.Pobaruva, txtSifNal.Text, txtBrNal.Text, DatNal, RbrNal,
                wKasDok.KojaVal, wKasDok.Dev_Dolzi, wKasDok.Dev_Pobar, "", DatNal, Opis)
        End If
    End Sub

    ''' <summary>
    ''' Appends one line to the array, which grows by one slot per call (Nothing becomes a
    ''' one-element array), and stamps it with the next value of RbrNal.
    ''' </summary>
    Private Sub NapraviGStav(ByRef GstavkiOdDok() As GStavki,
                            ByVal Konto As String,
                            ByVal Sifra_OE As String,
                            ByVal Dolzi As Decimal,
                            ByVal Pobaruva As Decimal,
                            ByVal Sifra_nal As String,
                            ByVal Broj_nal As String,
                            ByVal Datum_nal As Date,
                            ByRef RbrNal As Integer,
                            ByVal KojaVal As String,
                            ByVal Dev_Dolzi As Decimal,
                            ByVal Dev_Pobar As Decimal,
                            ByVal Sifra_Div As String,
                            ByVal Datum_Dok As Date,
                            ByVal Opis As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim AnalID As Integer = 0
        Dim iGStavki As Integer
        If GstavkiOdDok Is Nothing Then
            iGStavki = 0
            ReDim GstavkiOdDok(iGStavki)
        Else
            iGStavki = UBound(GstavkiOdDok) + 1
            ReDim Preserve GstavkiOdDok(iGStavki)
        End If
        '// stavki vo golemata tabela
        GstavkiOdDok(iGStavki).MoraNova = "D"
        GstavkiOdDok(iGStavki).DaliKup = "N"
        GstavkiOdDok(iGStavki).Sifra_OE = Sifra_OE
        GstavkiOdDok(iGStavki).Sifra_Div = Sifra_Div
        GstavkiOdDok(iGStavki).AnID = 0
        GstavkiOdDok(iGStavki).Opis = Opis
        GstavkiOdDok(iGStavki).Opis2 = ""
        GstavkiOdDok(iGStavki).KojaVal = KojaVal
        RbrNal = RbrNal + 1
        GstavkiOdDok(iGStavki).RbrNalog = RbrNal
        GstavkiOdDok(iGStavki).Sifra_Nal = Sifra_nal
        GstavkiOdDok(iGStavki).Broj_nal = Broj_nal
        GstavkiOdDok(iGStavki).Datum_Nal = Datum_nal
        GstavkiOdDok(iGStavki).Datum_dok = Datum_Dok
        GstavkiOdDok(iGStavki).Kto = Konto
        GstavkiOdDok(iGStavki).Dolzi = Dolzi
        GstavkiOdDok(iGStavki).Dev_Dolzi = Dev_Dolzi
        GstavkiOdDok(iGStavki).Pobaruva = Pobaruva
        GstavkiOdDok(iGStavki).Dev_Pobaruva = Dev_Pobar
        ' The rate is total local over total foreign, rounded to 6 places; for example, 615.00
        ' local against 10.00 foreign gives 61.5. Lines without foreign amounts get 0, which also
        ' avoids dividing by zero.
        If Dev_Dolzi + Dev_Pobar <> 0 Then
            GstavkiOdDok(iGStavki).Kurs = Math.Round((Dolzi + Pobaruva) / (Dev_Dolzi + Dev_Pobar), 6)
        Else
            GstavkiOdDok(iGStavki).Kurs = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the order cannot be loaded or is already posted (Sts_kniz "D"). It also
    ''' fills the order date, the cash account from the order type and the account's DaliOrg flag. A
    ''' failed lookup leaves those ByRef values as the caller had them.
    ''' </summary>
    Private Function Proverki(ByVal SifNal As String,
                              ByVal TekBrNal As Integer,
                              ByRef DatNal As Date,
                              ByRef Kto_Blag As String,
                              ByRef txZaPoraki As OpstTextBox,
                              ByRef BrisiStGStav As Boolean,
                               ByRef Kto_PoOrgEd As String) As Boolean
        Dim TekNal As New BazaNalozi
        Dim cmd As SqlClient.SqlCommand
        Dim BrStaroKnizenje As Integer
        Dim rGreski As Greski
        ' Starts as True, so an order with no earlier lines passes without any question to the
        ' user.
        Proverki = True
        BrisiStGStav = False
        With TekNal
            .Sifra_Nal = SifNal
            .Broj_Nal = TekBrNal
            If Not .Podigni(True, PodigniOpcii.Postoecki, rGreski) Then
                txZaPoraki.Text = resTek.GetStrRob("otvorinal")
                Return False
            End If
            If .Sts_kniz = "D" Then
                txZaPoraki.Text = resTek.GetStrRob("proknal")
                Return False
            End If
            DatNal = .Datum_Nal
            Dim TekTipNal As New BazaTipNal
            If TekTipNal.Podigni(SifNal, PodigniOpcii.Postoecki, rGreski) Then
                Kto_Blag = TekTipNal.Kto_Blag
            End If
            Dim TekAnal As New BazaAnal
            If TekAnal.Podigni(Kto_Blag, PodigniOpcii.Postoecki, rGreski) Then
                Kto_PoOrgEd = TekAnal.DaliOrg
            End If

        End With
        cmd = New SqlClient.SqlCommand("SELECT Count(*) FROM GStav Where Sifra_Nal=@Sifra_Nal" &
                " AND Broj_Nal=@Broj_Nal", cn)
        cmd.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifNal))
        cmd.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", CObj(TekBrNal)))
        BrStaroKnizenje = Konv.ObjVoInt(cmd.ExecuteScalar)
        ' When lines already exist, the user confirms continuing (default No). Only on Yes is a
        ' second question asked about deleting the old posting (default Yes), and that answer
        ' comes back as BrisiStGStav.
        If BrStaroKnizenje > 0 Then
            Dim ResNorrelor As ResN = ResNasi.ResNorrelorDaj
            Dim MsgKnizenje As String = ResNorrelor.GetStrRob("prodolzi")
            Proverki = Msg.Norrelor("knizvogstav", MsgKnizenje, DaNe.Ne)
            If Proverki Then
                '//Za knizenje vo GStav
                BrisiStGStav = Msg.Norrelor("BrisiStaroKniz", DaNe.Da)
            End If
        End If

    End Function
    Private Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean
        ' Lets the form handle pending messages, such as repainting the message box, before the
        ' server call.
        System.Windows.Forms.Application.DoEvents()
        Dim rez As SrvGlk.ZafatenNalog = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        ' Only Greska and Zafaten are refused; every other status counts as a lock taken, and the
        ' caller must then release it through OslobTekNalog.
        If rez = SrvGlk.ZafatenNalog.Greska OrElse rez = SrvGlk.ZafatenNalog.Zafaten Then
            JaviNemozeNalog(txtZaPor, rez, Sifra_Nal, Broj_Nal)

            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Appends to whatever text is already there, with no line break. Statuses other than these two
    ''' add nothing.
    ''' </summary>
    Private Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            With txtZaPor
                .Text = .Text & "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica"
            End With
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            With txtZaPor
                .Text = .Text & "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal
            End With
        End If

    End Sub

    Private Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)
    End Sub
End Class
