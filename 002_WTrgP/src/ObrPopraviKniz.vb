' A form that recalculates ledger amounts for stock documents picked by unit or unit group,
' document type, number range, date range and order number. The amounts are those that
' auto-posting rules take from each document's Mag_Nab figures, and linked ledger lines whose
' stored amount differs are rewritten. IzvrsiObrabotka calls AzurDokumenti once per unit of a
' group, or once for a single unit. OdrSifNal first gathers the eligible document types and
' expands their auto-posting rules into one AvtKontOE row per sending unit, receiving unit and
' rule. AzurDok then lists the documents, groups them by ledger order, locks each open order
' through SrvGlk and asks SpremiIzmGStav, per document, which lines to change, writing each
' document's changes in its own transaction. All steps share the connection cn and the TekParam
' settings, and report into the message box passed in.
Imports System.Data.SqlClient
Public Class ObrPopraviKniz
    Inherits ObrOpst

    ''' <summary>
    ''' One document row read from sp_DajAzurDok in AzurDok. It carries the units, the account and
    ''' the ledger order (Sifra_Nal as the text of an integer, plus Broj_nal) that the grouping by
    ''' order and SpremiIzmGStav rely on.
    ''' </summary>
    Private Structure MatDokumenti
        Dim DokrID As Integer
        Dim sOEDok As String
        Dim sBrDok As String
        Dim sImaDodatna As String
        Dim sOEPrim As String
        Dim sVlIZl As String
        Dim sSifZa As String
        Dim sKonto As String
        Dim KojaVal As String
        Dim DevIznos As Decimal
        Dim Sif_GrDok As String
        Dim Sifra_Nal As String
        Dim Broj_nal As Integer
    End Structure
    ''' <summary>
    ''' One pending change to an existing ledger line: the line GStID, its document, the side DP it
    ''' sits on and the amount it should now hold. SpremiIzmGStav fills these and AzurDok writes
    ''' them with sp_IzmeniGstavSoVrska.
    ''' </summary>
    Public Structure GStavki
        Dim GStID As Integer
        Dim DokrID As Integer
        Dim DP As String
        Dim Iznos As Decimal
    End Structure

    ''' <summary>
    ''' One auto-posting rule expanded by OdrSifNal to a single sending unit (Sifra_OE) and
    ''' receiving unit (Sifra_Prim, empty when the rule has no receiving group). The Dali* flags are
    ''' copied from the analytic account Kto_Anal at the end of OdrSifNal.
    ''' </summary>
    Public Structure AvtKontOE
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Sifra_Prim As String
        Dim Sifra_Nal As String
        Dim Broj_Nal As String
        Dim Datum_Nal As Date
        Dim Kto_Anal As String
        Dim DP As String
        Dim Kumul As String
        Dim FillRazl As String
        Dim OrgEd_OdPrima As String
        Dim Kto_OdDok As String
        Dim POsn As Decimal
        Dim KojIznos As String
        Dim PlusMinus As String
        Dim DaliOrg As String
        Dim DaliKupuv As String
        Dim DaliDev As String
    End Structure

    ''' <summary>
    ''' One document type to process, with its ledger order code, first account token and settings.
    ''' OrgEdinici collects the unit codes of every sending group that has auto-posting rules,
    ''' separated by spaces, and ImaAvtKont searches it.
    ''' </summary>
    Private Structure Knizi
        Dim iTipDok As Integer
        Dim iSifNal As String
        Dim iBrNal As Integer
        Dim VoAnalKupDob As String
        Dim Konto As String
        Dim DatNal As Date
        Dim BrojRek As Integer
        Dim SifGrDok As String
        Dim AvtKont As String
        Dim OrgEdinici As String
        Dim TekRbr As Integer
        Dim Dev As String
        Dim VlIzl As String
    End Structure

    ''' <summary>
    ''' One ledger order met among the listed documents, with counters used for the summary line.
    ''' ImaKlkDok counts documents found, IzmKlkDok documents committed and NemaIzm documents
    ''' needing no change. OpisGr lists documents left unchanged because their ledger line could not
    ''' be matched uniquely.
    ''' </summary>
    Private Structure NajdeniNalozi
        Dim Sifra_Nal As String
        Dim Broj_Nal As Integer
        Dim ImaKlkDok As Integer
        Dim IzmKlkDok As Integer
        Dim NemaIzm As Integer
        Dim OpisGr As String
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "PROMENA NA KNI@EWE NA NAB.CENI VO GLAVNA KNIGA"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' The fixed height from TocnaVisina (460) is handed to the base layout here.
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        lblBrDokOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        With TekstPoraki
            .Top += 50
            .Height -= 20
        End With
        ' The order number stays read-only until a document type is entered; txtSifDok_Validated
        ' toggles it.
        txtBrNal.ReadOnly = True

        lblDatOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        ' Both dates default to yesterday, so a run without edits covers a single day.
        txtDatOd.Value = Date.Today.AddDays(-1)
        txtDatDo.Value = Date.Today.AddDays(-1)

        Me.ActiveControl = txtOrgEd
        Me.Width = Me.Width + 80
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 460
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' A lone starting number becomes a one-number range: with 'from' 15 and 'to' reading as 0,
        ' 'to' is set to 15 before the run.
        If (TxtVoInt(txtBrDokOd.Text) > 0 And TxtVoInt(txtBrDokDo.Text) = 0) Then
            txtBrDokDo.Text = txtBrDokOd.Text
        End If
        If txtGrOrgEd.Text <> "" Then
            Dim tmp As New BazaGrOrg
            Dim SO() As String
            Dim brso As Integer = -1
            Dim Greska As Greski
            ' If the group cannot be loaded, brso stays -1 and the loop below runs zero times, so
            ' nothing is processed and no message is added.
            If tmp.Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
                brso = UBound(tmp.OrgEdinici)
                ReDim SO(brso)
                SO = tmp.OrgEdinici
            End If
            ' Each call clears the message box first, so the reports gathered so far are kept
            ' aside and shown again after each unit.
            Dim SitePoraki As String = ""
            For i As Integer = 0 To brso
                TekstPoraki.Text = ""
                AzurDokumenti(SO(i), txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text, _
                    txtDatOd.Value, txtDatDo.Value, txtBrNal.Text, TekstPoraki)
                SitePoraki &= TekstPoraki.Text & vbCrLf
                TekstPoraki.Text = SitePoraki
            Next
        Else
            ' Without a group a single call is made; an empty unit box reaches the stored
            ' procedure as NULL.
            AzurDokumenti(txtOrgEd.Text, txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text, _
                txtDatOd.Value, txtDatDo.Value, txtBrNal.Text, TekstPoraki)
        End If
    End Sub

    ''' <summary>
    ''' Runs the whole update for one unit: OdrSifNal builds the document types and expanded rules,
    ''' then AzurDok does the work. It returns False only when OdrSifNal stops, and True even when
    ''' nothing was changed.
    ''' </summary>
    Public Shared Function AzurDokumenti(ByVal SifOrgEd As String, ByVal SifDok As String, _
        ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
        ByVal BrNalog As String, ByVal txtZaPoraki As OpstTextBox) As Boolean

        Dim MDok() As MatDokumenti
        Dim Kniz() As Knizi
        Dim SAvtKont() As AvtKontOE

        ' Proverki always returns True, so this line never stops the run.
        If Not Proverki() Then Return False
        ' Kniz and SAvtKont are filled ByRef here; any stop inside OdrSifNal means False and
        ' AzurDok is not reached.
        If Not OdrSifNal(Kniz, SifDok, BrNalog, txtZaPoraki, SAvtKont) Then Return False

        ' A number below 1 becomes an empty string so AzurDok sends NULL for @Broj_nal; OdrSifNal
        ' has already used the raw text above.
        If TxtVoInt(BrNalog) < 1 Then BrNalog = ""
        AzurDok(Kniz, MDok, txtZaPoraki, SifOrgEd, _
               BrDokOd, BrDokDo, DatumOd, DatumDo, SAvtKont, BrNalog)

        Return True
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Lists the documents per type and groups them by ledger order. For each open, lockable order
    ''' it rewrites each document's linked ledger lines in that document's own transaction, then
    ''' writes one summary line per order into txtZaPor. It depends on Nalozi and SAvtKont exactly
    ''' as OdrSifNal left them.
    ''' </summary>
    Private Shared Sub AzurDok(ByRef Nalozi() As Knizi, ByRef MatDok() As MatDokumenti, ByRef txtZaPor As OpstTextBox, _
                ByRef SifOrgEd As String, ByRef BrDokOd As String, ByRef BrDokDo As String, _
                ByRef DatOd As Date, ByRef DatDo As Date, ByRef SAvtKont() As AvtKontOE, _
                ByVal BrNalog As String)

        Dim cmdGlavna As New SqlClient.SqlCommand
        Dim cmdAvtKont As New SqlClient.SqlCommand
        Dim DaliAvtKont As String
        Dim ima As Boolean
        Dim AzurGotovePodatoci As Boolean
        Dim i, j, k, w, w1 As Integer
        Dim ZapocnataTransakcija As Boolean = False

        DaliAvtKont = TekParam.ZemiStr("daliavtkont")
        ' When this parameter is "N", documents whose ImaDodatna is "P" are left out of
        ' recalculation (see the check inside the document loop).
        Dim PocetenPrimer As String = TekParam.ZemiStr("avtkontoeprim")

        Dim maks_nasao_nalozi As Integer
        Dim MaxNajdeniNalozi As Integer
        Dim vk_nalozi, br As Integer

        Dim NajdNalozi() As NajdeniNalozi

        Dim Greska As Greski

        Dim GStavkiZaDok() As GStavki
        Dim Trans As SqlTransaction
        Dim pomStr As String

        Dim StavDogMagPresm As String = TekParam.ZemiStr("stavi_dog_magc")
        Dim cena1soDanok As String = TekParam.Cena1SoDanok
        Dim StaviOpisDK As String = TekParam.ZemiStr("stavi_opis_dk")

        Dim IDBRGSt As Integer
        Dim BrpFlag As Integer
        Dim dr As SqlDataReader

        ' The message box is cleared here, so IzvrsiObrabotka has to keep earlier units' text
        ' itself.
        txtZaPor.Text = ""
        cmdGlavna.Connection = cn

        ' VB evaluates a For bound once, so reusing maks_nasao_nalozi for the found-orders array
        ' further down does not change how many types this loop visits.
        maks_nasao_nalozi = UBound(Nalozi)
        For i = 0 To maks_nasao_nalozi
            ' Types with no rule whose KojIznos ends in mag-nab are skipped without a message.
            ' When the daliavtkont parameter is not D, SAvtKont is empty and every type is
            ' skipped.
            If Not ImaAvtKontDok(Nalozi(i).iTipDok.ToString, SAvtKont) Then
                Continue For
            End If

            ' Per-type reset: MatDok starts at 101 slots and grows by 100, and NajdNalozi starts
            ' at 31 and grows by 20. w1 and BrpFlag hold the previous row's order code and number.
            k = 100
            ReDim MatDok(k)
            br = 0
            BrpFlag = 0
            vk_nalozi = 0
            w1 = 0
            MaxNajdeniNalozi = -1
            maks_nasao_nalozi = 30
            ReDim NajdNalozi(maks_nasao_nalozi)

            With cmdGlavna
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajAzurDok"
                .Parameters.Clear()
                ' Empty or non-positive filters are sent as NULL; the date range is always sent.
                .Parameters.Add(New SqlParameter("@Sifra_oe", IIf(SifOrgEd = "", DBNull.Value, SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Nalozi(i).iTipDok))
                .Parameters.Add(New SqlParameter("@BrDokOd", IIf(TxtVoInt(BrDokOd) < 1, DBNull.Value, BrDokOd)))
                .Parameters.Add(New SqlParameter("@BrDokDo", IIf(TxtVoInt(BrDokDo) < 1, DBNull.Value, BrDokDo)))
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
                .Parameters.Add(New SqlParameter("@Broj_nal", IIf(BrNalog = "", DBNull.Value, BrNalog)))
                dr = .ExecuteReader
            End With

            w = -1
            While dr.Read
                w = w + 1
                If w > k Then
                    k = k + 100
                    ReDim Preserve MatDok(k)
                End If
                ' A new NajdNalozi entry starts only when the order code or number differs from
                ' the previous row, so grouping relies on rows of one order arriving together. For
                ' example, orders 10/5, 10/5, 10/6, 12/6 give three entries counting 2, 1 and 1
                ' documents.
                br = Convert.ToInt32(dr("Broj_Nal"))
                vk_nalozi = Convert.ToInt32(dr("Sifra_Nal"))
                If vk_nalozi <> w1 OrElse br <> BrpFlag Then
                    MaxNajdeniNalozi = MaxNajdeniNalozi + 1
                    If MaxNajdeniNalozi > maks_nasao_nalozi Then
                        maks_nasao_nalozi = maks_nasao_nalozi + 20
                        ReDim Preserve NajdNalozi(maks_nasao_nalozi)
                    End If

                    NajdNalozi(MaxNajdeniNalozi).Sifra_Nal = vk_nalozi.ToString
                    NajdNalozi(MaxNajdeniNalozi).Broj_Nal = br
                    NajdNalozi(MaxNajdeniNalozi).ImaKlkDok = 0
                    NajdNalozi(MaxNajdeniNalozi).IzmKlkDok = 0
                    NajdNalozi(MaxNajdeniNalozi).NemaIzm = 0
                    NajdNalozi(MaxNajdeniNalozi).OpisGr = ""
                    BrpFlag = br
                    w1 = vk_nalozi
                End If

                MatDok(w).DokrID = Convert.ToInt32(dr("DokrID"))
                MatDok(w).sOEDok = Convert.ToString(dr("Sifra_OE"))
                MatDok(w).sBrDok = Convert.ToString(dr("Broj_Dok"))
                MatDok(w).sImaDodatna = ObjVoStr(dr("ImaDodatna"))
                MatDok(w).sOEPrim = ObjVoStr(dr("Sifra_Prim"))
                MatDok(w).sVlIZl = ObjVoStr(dr("VlIzl"))
                MatDok(w).sSifZa = ObjVoStr(dr("Sifra_Za"))
                MatDok(w).sKonto = ObjVoStr(dr("Kto")).Trim
                MatDok(w).KojaVal = ""
                MatDok(w).Sif_GrDok = ObjVoStr(dr("Sif_GrDok"))
                MatDok(w).Sifra_Nal = vk_nalozi.ToString
                MatDok(w).Broj_nal = br
                NajdNalozi(MaxNajdeniNalozi).ImaKlkDok += 1
            End While
            dr.Close()
            ' After trimming, k is the last document index (-1 when none), which bounds the
            ' per-order scans below.
            k = w
            ReDim Preserve MatDok(k)

            maks_nasao_nalozi = MaxNajdeniNalozi
            ReDim Preserve NajdNalozi(maks_nasao_nalozi)

            ' ima is only ever set to True, so the closing "no document" message appears only when
            ' no type produced any rows.
            If w > -1 Then
                ima = True
            End If


            ' Each found order is checked before it is touched: it must load, and an order whose
            ' Sts_kniz is D is reported as closed and skipped.
            For br = 0 To maks_nasao_nalozi
                Dim POpraviKniz As Boolean = True

                Dim objBN As BazaNalozi
                objBN = New BazaNalozi
                With objBN
                    .Sifra_Nal = NajdNalozi(br).Sifra_Nal
                    .Broj_Nal = NajdNalozi(br).Broj_Nal
                    If Not .Podigni(True, PodigniOpcii.Postoecki, Greska) Then

                        txtZaPor.Text += "NE MO@E DA SE PODIGNE NALOGOT " & _
                         NajdNalozi(br).Sifra_Nal & "/" & NajdNalozi(br).Broj_Nal & vbCrLf
                        POpraviKniz = False
                    ElseIf .Sts_kniz = "D" Then
                        txtZaPor.Text += "NALOGOT " & NajdNalozi(br).Sifra_Nal & _
                        "/" & NajdNalozi(br).Broj_Nal & _
                        " E ZATVOREN I NE MOZE DA SE IZMENI" & vbCrLf
                        POpraviKniz = False
                    End If
                End With

                If POpraviKniz Then
                    ' The order is locked through SrvGlk. If it is held elsewhere or the check
                    ' fails, ZafatiNalog adds a message and all its documents are skipped.
                    If ZafatiNalog(txtZaPor, NajdNalozi(br).Sifra_Nal, _
                            NajdNalozi(br).Broj_Nal.ToString) Then

                        IDBRGSt = 0
                        ' Every document is scanned for every order, and only those matching this
                        ' order's code and number are handled.
                        For j = 0 To k
                            ' Resetting per document keeps one document's pending list or failure
                            ' flag from carrying into the next.
                            GStavkiZaDok = Nothing
                            AzurGotovePodatoci = True
                            If MatDok(j).Broj_nal = NajdNalozi(br).Broj_Nal AndAlso _
                                MatDok(j).Sifra_Nal = NajdNalozi(br).Sifra_Nal Then

                                If Not (MatDok(j).sImaDodatna = "P" And PocetenPrimer = "N") Then
                                    ' Only documents whose unit is among the type's rule units are
                                    ' recalculated; the others fall through to the NemaIzm count.
                                    If ImaAvtKont(Nalozi(i).OrgEdinici, MatDok(j).sOEDok) Then
                                        SpremiIzmGStav(GStavkiZaDok, SAvtKont, MatDok(j), Nalozi(i), AzurGotovePodatoci)
                                    End If
                                End If

                                ' Changes are written only when SpremiIzmGStav did not mark the
                                ' document as ambiguous and produced at least one line.
                                If AzurGotovePodatoci AndAlso Not GStavkiZaDok Is Nothing Then

                                    Try
                                        ' One transaction per document: a failure rolls back only
                                        ' this document's lines, while earlier documents of the
                                        ' same order stay committed.
                                        Trans = cn.BeginTransaction
                                        ZapocnataTransakcija = True
                                        For w = 0 To UBound(GStavkiZaDok)
                                            With cmdAvtKont
                                                .Connection = cn
                                                .CommandType = CommandType.StoredProcedure
                                                .CommandText = "sp_IzmeniGstavSoVrska"
                                                .Transaction = Trans
                                                .Parameters.Clear()
                                                .Parameters.Add(New SqlParameter("@GStID", GStavkiZaDok(w).GStID))
                                                .Parameters.Add(New SqlParameter("@DokrID", GStavkiZaDok(w).DokrID))
                                                .Parameters.Add(New SqlParameter("@DP", GStavkiZaDok(w).DP))
                                                .Parameters.Add(New SqlParameter("@Iznos", GStavkiZaDok(w).Iznos))
                                                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                                                ' The procedure's return code comes back through the
                                                ' ReturnValue parameter; any non-zero value rolls
                                                ' back and abandons the rest of this document's
                                                ' lines.
                                                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                                                .ExecuteNonQuery()
                                                w1 = Convert.ToInt32(.Parameters("@Greska").Value)
                                            End With
                                            If w1 <> 0 Then
                                                Try
                                                    Trans.Rollback()
                                                Catch
                                                End Try
                                                ZapocnataTransakcija = False
                                                AzurGotovePodatoci = False

                                                Exit For
                                            End If
                                        Next
                                        ' Only a fully written document is committed and counted
                                        ' in IzmKlkDok.
                                        If AzurGotovePodatoci Then
                                            Trans.Commit()

                                            ZapocnataTransakcija = False
                                            NajdNalozi(br).IzmKlkDok += 1

                                            IDBRGSt += 1

                                        End If
                                    Catch e As Exception
                                        ' Any exception rolls back the open transaction, adds the
                                        ' message and turns the box red, which txtOrgEd_Validated
                                        ' later restores. The loop then goes on with the next
                                        ' document.
                                        If ZapocnataTransakcija Then
                                            Try
                                                Trans.Rollback()
                                            Catch
                                            End Try
                                            ZapocnataTransakcija = False
                                        End If
                                        txtZaPor.Text = txtZaPor.Text & e.Message & vbCrLf
                                        txtZaPor.BackColor = Color.Red
                                    End Try

                                ElseIf Not AzurGotovePodatoci Then
                                    ' A document with several candidate ledger lines is listed as
                                    ' not changed, each entry followed by a comma.
                                    NajdNalozi(br).OpisGr = _
                                    NajdNalozi(br).OpisGr & _
                                    UnvFormat.OeDokBroj(MatDok(j).sOEDok, _
                                    NajdNalozi(br).Sifra_Nal, MatDok(j).sBrDok) & ","
                                Else
                                    ' Counts documents that needed no change, including those
                                    ' filtered out by the P check, by the unit check or for having
                                    ' no amounts. A document whose write failed lands in none of
                                    ' the counters.
                                    NajdNalozi(br).NemaIzm += 1
                                End If
                            End If
                        Next

                        ' The lock is released once every document of the order has been handled,
                        ' and only when ZafatiNalog took it.
                        OslobTekNalog(NajdNalozi(br).Sifra_Nal, _
                            NajdNalozi(br).Broj_Nal.ToString)

                        pomStr = ""
                        If NajdNalozi(br).NemaIzm > 0 Then
                            pomStr = ", nema promeni kaj " & NajdNalozi(br).NemaIzm.ToString & " dok."
                        End If
                        Dim tmpopisgr As String = ""
                        If NajdNalozi(br).OpisGr <> "" Then
                            tmpopisgr = ",ne e promeneto za " & NajdNalozi(br).OpisGr
                        End If

                        ' The summary gives the found and changed counts, then the no-change count
                        ' and the list of unchanged documents, each only when non-empty.
                        txtZaPor.Text += "Za nalog " & _
                        UnvFormat.TipnalBrojnal(NajdNalozi(br).Sifra_Nal, NajdNalozi(br).Broj_Nal) & _
                        "od vk. " & NajdNalozi(br).ImaKlkDok.ToString & _
                            " dok., izm.za " & NajdNalozi(br).IzmKlkDok.ToString & pomStr & tmpopisgr & vbCrLf

                    End If
                End If
            Next

        Next
        If Not ima Then
            txtZaPor.Text += vbCrLf & "NEMA NI EDEN DOKUMENT ZA A@URIRAWE"
        End If
    End Sub

    ''' <summary>
    ''' Fills Nalozi with either the one requested type, or every type that is financial, not
    ''' Anal_Prof D and has a document group. It then expands each type's auto-posting rules into
    ''' SAvtKont and adds account flags to them. It returns False, after a message box or a message
    ''' in txtZaPor, when a type or order is missing or an order is already posted.
    ''' </summary>
    Private Shared Function OdrSifNal(ByRef Nalozi() As Knizi, _
                            ByRef SifDok As String, ByRef BrNal As String, _
                            ByRef txtZaPor As OpstTextBox, ByRef SAvtKont() As AvtKontOE) As Boolean

        Dim i, j, k, jj1 As Integer
        Dim BazAnal As BazaAnal
        Dim BazaPod As BazaNalozi
        Dim BazTipDok As New BazaTipDok
        BazaPod = New BazaNalozi
        Dim DaliAvtKont As String
        Dim cmdGlavna As New SqlClient.SqlCommand
        Dim BrPoOrg2 As Integer

        DaliAvtKont = TekParam.ZemiStr("daliavtkont")
        Dim greska As Greski
        Dim greskaGr As Greski
        If SifDok <> "" Then
            ReDim Nalozi(0)
            ' SifDok must be an integer string; Convert.ToInt32 throws on anything else.
            Nalozi(0).iTipDok = Convert.ToInt32(SifDok)
            With BazTipDok
                If Not .Podigni(SifDok, PodigniOpcii.Postoecki, greska) Then
                    MessageBox.Show("Ne postoi sifrata na dokument " & SifDok)
                    Return False
                End If

                ' These are the same conditions as the SQL in the other branch, so a single type
                ' and all types pass the same filter.
                If .DaliFin <> "D" OrElse .Anal_Prof = "D" OrElse .Sif_GrDok = "" Then
                    MessageBox.Show("ZA DOKUMENTOT " & SifDok & " NE E PREDVIDENO DA SE PRAVI AZURIRANJE")
                    Return False
                End If

                Nalozi(0).iSifNal = Convert.ToString(.Sifra_Nal).Trim
                ' Split with no separators breaks on whitespace and the first token becomes the
                ' account, e.g. "1234 5678" gives "1234"; an empty KoeKto gives an empty account.
                Dim sKonto() As String = .KoeKto.Trim.Split()
                Nalozi(0).Konto = sKonto(0).Trim
                Nalozi(0).VoAnalKupDob = .AnalKupDob
                Nalozi(0).SifGrDok = .Sif_GrDok
                Nalozi(0).Dev = .Dev
                Nalozi(0).VlIzl = .Vl_Izl

            End With

            Nalozi(0).iBrNal = TxtVoInt(BrNal)
            ' The order is checked only when a number was given; otherwise DatNal and BrojRek stay
            ' unset.
            If Nalozi(0).iBrNal > 0 Then
                With BazaPod
                    .Sifra_Nal = Nalozi(0).iSifNal
                    .Broj_Nal = Nalozi(0).iBrNal
                    If Not .Podigni(True, PodigniOpcii.Postoecki, greska) Then
                        MessageBox.Show("NE POSTOI NALOG " & Nalozi(0).iSifNal & _
                               "/" & Convert.ToString(Nalozi(0).iBrNal) & vbCr & _
                               "PRVO OTVORI GO NALOGOT")
                        Return False
                    End If
                    If .Sts_kniz = "D" Then
                        txtZaPor.Text = "NALOGOT E VEKE PROKNIZAN"
                        Return False
                    End If
                    Nalozi(0).DatNal = .Datum_Nal
                    Nalozi(0).BrojRek = .Broj_rek
                End With
            End If
        Else
            j = 0
            i = 50
            ReDim Nalozi(i)
            With cmdGlavna
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT Sifra_Dok, Sifra_Nal, KoeKto, AnalKupDob, Sif_GrDok, Dev, Vl_Izl FROM TIPDOK WHERE DaliFin='D' AND Anal_Prof<>'D' AND RTrim(Sif_GrDok)<>''"
                Dim dr As SqlDataReader = .ExecuteReader
                While dr.Read
                    If j > i Then
                        i = i + 50
                        ReDim Preserve Nalozi(i)
                    End If
                    Nalozi(j).iTipDok = Convert.ToInt32(dr("Sifra_dok"))
                    Nalozi(j).iSifNal = Convert.ToString(dr("Sifra_Nal")).Trim
                    Dim sKonto() As String = Convert.ToString(dr("KoeKto")).Split()
                    Nalozi(j).Konto = sKonto(0).Trim
                    Nalozi(j).VoAnalKupDob = ObjVoStr(dr("AnalKupDob"))
                    Nalozi(j).SifGrDok = ObjVoStr(dr("Sif_GrDok"))
                    Nalozi(j).Dev = ObjVoStr(dr("Dev"))
                    Nalozi(j).VlIzl = ObjVoStr(dr("Vl_Izl"))
                    j += 1
                End While
                ' With no matching types j is 0, so Nalozi becomes empty and both the rule loop
                ' below and AzurDok's type loop run zero times.
                ReDim Preserve Nalozi(j - 1)
                dr.Close()

            End With
        End If

        ' k indexes the last filled SAvtKont row across all types; the array starts at 201 slots
        ' and grows by 100.
        k = -1
        jj1 = 200
        ReDim SAvtKont(jj1)

        For j = 0 To UBound(Nalozi)
            ' Rules are expanded only when the type has a document group and daliavtkont is D.
            If Not Nalozi(j).SifGrDok.Trim = "" AndAlso DaliAvtKont = "D" Then

                Dim cmd As New SqlClient.SqlCommand
                Dim PrOE, maks_prOE, VkAP, MaksVkAP As Integer
                Dim GrOrgPrima, SifOrgPrima, SifOrgEdPoAP As String
                Dim DNetoVoGrOrg(), SifOrgEdPrima() As String
                Dim dr As SqlDataReader
                VkAP = -1
                MaksVkAP = 30
                PrOE = -1 : maks_prOE = -1
                BrPoOrg2 = 0 : GrOrgPrima = ""
                SifOrgPrima = ""
                SifOrgEdPoAP = ""
                ReDim DNetoVoGrOrg(MaksVkAP) : ReDim SifOrgEdPrima(MaksVkAP)
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_AvtKontZaGrDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrDok", Nalozi(j).SifGrDok))
                    dr = .ExecuteReader
                End With
                ' Each row names a sending unit group; AvtKont is set to D as soon as one exists.
                While dr.Read
                    Nalozi(j).AvtKont = "D"
                    VkAP = VkAP + 1
                    If VkAP > MaksVkAP Then
                        MaksVkAP = MaksVkAP + 10
                        ReDim Preserve DNetoVoGrOrg(MaksVkAP)
                    End If
                    DNetoVoGrOrg(VkAP) = ObjVoStr(dr("Sif_GrOrg"))
                End While
                dr.Close()
                ReDim Preserve DNetoVoGrOrg(VkAP)

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_AvtKontPrimZaGrDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrDok", Nalozi(j).SifGrDok))
                    dr = .ExecuteReader()
                End With
                ' Reset to the receiving array's starting size of 31 slots before it is filled.
                MaksVkAP = 30
                While dr.Read
                    PrOE = PrOE + 1
                    If PrOE > MaksVkAP Then
                        MaksVkAP = MaksVkAP + 10
                        ReDim Preserve SifOrgEdPrima(MaksVkAP)
                    End If
                    SifOrgEdPrima(PrOE) = ObjVoStr(dr("Sif_GrOrg_Prima"))
                End While
                dr.Close()
                ' A single empty receiving-group row counts as no receiving group, the same as no
                ' rows: both leave maks_prOE at -1. With no rows PrOE is -1 and the array still
                ' has its 31 slots, so the And, which evaluates both sides, can still read index
                ' 0.
                If PrOE = 0 And SifOrgEdPrima(0) = "" Then
                    ReDim SifOrgEdPrima(-1)
                    PrOE = -1
                Else
                    ReDim Preserve SifOrgEdPrima(PrOE)
                End If
                maks_prOE = PrOE
                If PrOE > 0 Then
                    BrPoOrg2 = PrOE
                End If

                If VkAP > -1 Then


                    For jj As Integer = 0 To UBound(DNetoVoGrOrg)
                        Dim GO As BazaGrOrg
                        GO = New BazaGrOrg
                        If Not GO.Podigni(DNetoVoGrOrg(jj), PodigniOpcii.Postoecki, greskaGr) Then
                            Continue For
                        End If

                        Nalozi(j).OrgEdinici = _
                        Nalozi(j).OrgEdinici & GO.DajNizaOrgEd & " "

                        ' BrPoOrg2 stays 0 for none or one receiving group, so this loop runs
                        ' once; with three groups (PrOE 2) it runs for indices 0, 1 and 2.
                        For PrOE = 0 To BrPoOrg2
                            If maks_prOE = -1 Then
                                SifOrgEdPoAP = ""
                            Else
                                SifOrgEdPoAP = SifOrgEdPrima(PrOE)
                            End If

                            Dim OrgEdnici() As String
                            Dim BazAvtKont As BazaAvtKont
                            BazAvtKont = New BazaAvtKont
                            With BazAvtKont
                                .Sif_GrDok = Nalozi(j).SifGrDok
                                .Sif_GrOrg = DNetoVoGrOrg(jj)
                                .Sif_GrOrg_Prima = SifOrgEdPoAP
                            End With

                            ' These are the rules BazaAvtKont returns for this document group,
                            ' sending group and receiving group (empty when there is none).
                            Dim Stavki() As AvtKont = BazAvtKont.Stavki
                            Dim kk, maxkk1, maxkk, k3, k4 As Integer
                            maxkk1 = -1
                            maxkk = 0


                            OrgEdnici = GO.OrgEdinici
                            Dim KojOrg1() As String
                            KojOrg1 = New String() {}
                            ' With a receiving group its units are loaded; if loading fails,
                            ' KojOrg1 stays empty, maxkk becomes -1 and that group yields no rows.
                            ' Without a receiving group, maxkk stays 0 and maxkk1 -1, giving one
                            ' pass with an empty Sifra_Prim.
                            If SifOrgEdPoAP <> "" Then
                                Dim g1 As New BazaGrOrg
                                With g1
                                    If .Podigni(SifOrgEdPoAP, PodigniOpcii.Postoecki, greskaGr) Then
                                        KojOrg1 = .OrgEdinici
                                    End If
                                End With
                                maxkk = UBound(KojOrg1)
                                maxkk1 = maxkk
                            End If

                            ' One SAvtKont row is made per receiving unit, sending unit and rule:
                            ' 2 receiving units, 3 sending units and 4 rules give 24 rows.
                            For k4 = 0 To maxkk
                                For k3 = 0 To UBound(OrgEdnici)
                                    For kk = 0 To UBound(Stavki)
                                        k = k + 1
                                        If k > jj1 Then
                                            jj1 = jj1 + 100
                                            ReDim Preserve SAvtKont(jj1)
                                        End If
                                        SAvtKont(k).Sifra_OE = OrgEdnici(k3)
                                        SAvtKont(k).Sifra_Dok = Nalozi(j).iTipDok.ToString
                                        If maxkk1 = -1 Then
                                            SAvtKont(k).Sifra_Prim = ""
                                        Else
                                            SAvtKont(k).Sifra_Prim = KojOrg1(k4)
                                        End If
                                        SAvtKont(k).Sifra_Nal = Stavki(kk).SifNal.Trim
                                        SAvtKont(k).Kto_Anal = Stavki(kk).Kto
                                        SAvtKont(k).DP = Stavki(kk).DP
                                        SAvtKont(k).Kumul = Stavki(kk).Kumul
                                        SAvtKont(k).FillRazl = Stavki(kk).FillRazl
                                        SAvtKont(k).POsn = Stavki(kk).POsn
                                        SAvtKont(k).KojIznos = Stavki(kk).KojIznos.Trim
                                        SAvtKont(k).PlusMinus = Stavki(kk).PlusMinus
                                        SAvtKont(k).OrgEd_OdPrima = Stavki(kk).OrgEd_OdPrima
                                        SAvtKont(k).Kto_OdDok = Stavki(kk).Kto_OdDok
                                        ' A rule posting into another order type needs its own
                                        ' order: the entered number if positive, otherwise that
                                        ' type's current number from BazaBrNal. That order must
                                        ' then exist and not be posted, or the whole expansion
                                        ' stops.
                                        If SAvtKont(k).Sifra_Nal <> Nalozi(j).iSifNal And SAvtKont(k).Sifra_Nal <> "" Then
                                            If TxtVoInt(BrNal) > 0 Then
                                                SAvtKont(k).Broj_Nal = BrNal
                                            Else
                                                Dim BN As BazaBrNal
                                                BN = New BazaBrNal
                                                BN.Sifra_Nal = SAvtKont(k).Sifra_Nal
                                                If Not BN.Podigni(True, PodigniOpcii.Postoecki, greska) Then
                                                    MessageBox.Show("NEMA TEKOVEN NALOG ZA TIP NALOG " & SAvtKont(k).Sifra_Nal)
                                                    Return False
                                                End If
                                                SAvtKont(k).Broj_Nal = BN.Broj_nal
                                            End If
                                            Dim Nal As BazaNalozi
                                            Nal = New BazaNalozi
                                            With Nal
                                                .Sifra_Nal = SAvtKont(k).Sifra_Nal
                                                .Broj_Nal = TxtVoInt(SAvtKont(k).Broj_Nal)
                                                If Not .Podigni(True, PodigniOpcii.Postoecki, greska) Then
                                                    MessageBox.Show("NE POSTOI NALOG " & SAvtKont(k).Sifra_Nal & _
                                                            "/" & SAvtKont(k).Broj_Nal & vbCr & _
                                                            "PRVO OTVORI GO NALOGOT")
                                                    Return False
                                                ElseIf .Sts_kniz = "D" Then 'E prokniizan nalogot vo koj se naoga dokumentot nema da go vkniizam.
                                                    txtZaPor.Text = "NALOGOT E VEKE PROKNIZAN"
                                                    Return False
                                                End If
                                                SAvtKont(k).Datum_Nal = .Datum_Nal
                                            End With
                                        End If
                                    Next kk
                                Next k3
                            Next k4

                        Next PrOE
                    Next jj
                End If
            End If
            ' Commas are stripped from the collected unit list so that only whitespace separates
            ' codes for ImaAvtKont.
            Nalozi(j).OrgEdinici = Replace(Nalozi(j).OrgEdinici, ",", "")
        Next j
        ' With no rules at all k is -1 and SAvtKont becomes empty.
        ReDim Preserve SAvtKont(k)

        BazAnal = New BazaAnal
        ' Each row takes the DaliDev, DaliKupuv and DaliOrg flags of its analytic account, with
        ' Odnovo called on the shared BazaAnal before each lookup. When the account is not found
        ' the flags stay unset, so SpremiIzmGStav sends no unit for that row.
        If k > -1 Then
            jj1 = k
            For k = 0 To UBound(SAvtKont)
                With BazAnal
                    .Odnovo()
                    If .Podigni(SAvtKont(k).Kto_Anal, PodigniOpcii.Postoecki, greska) Then
                        SAvtKont(k).DaliDev = .DaliDev
                        SAvtKont(k).DaliKupuv = .DaliKupuv
                        SAvtKont(k).DaliOrg = .DaliOrg
                    End If


                End With
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Recomputes, for one document, the amount each matching mag-nab rule should post and finds
    ''' the single existing ledger line for that account, side and unit via sp_PodigniGStavSoVrska.
    ''' A GStavki change is queued when the stored amount differs. DobroE becomes False when a rule
    ''' matches more than one line, and the list is Nothing when there is nothing to change.
    ''' </summary>
    Private Shared Sub SpremiIzmGStav(ByRef PriprGstavkiZaDok() As GStavki, ByRef MAvtKont() As AvtKontOE, _
                        ByVal TekMatDok As MatDokumenti, ByRef TekNalog As Knizi, ByRef DobroE As Boolean)

        Dim cmdPU As New SqlCommand

        Dim kk As Integer
        Dim BrStGst As Integer
        Dim iznGSt As Decimal
        Dim drPU1 As SqlDataReader


        ' maxstgst counts rows from sp_IznPoTarPoDok into arrays of 4 slots growing by 10; uleg
        ' counts queued changes into 5 slots growing by 5.
        Dim maxstgst As Integer = -1
        Dim maksG As Integer = 3
        Dim uleg As Integer = -1
        Dim maksul As Integer = 4

        Dim iznStav(), NetoBezDDV(), DDV(), MagNab(), MagDDV(), _
            vozd(), NetoVozd(), DDVBezVr(), ResMagNabS() As Decimal
        Dim ZbirPOsnovica, ZbirNeto, ZbirDDV, ZbirMagDDV, ZbirVozdAvtKont, _
            ZbirDolziAvtKont, ZbirPobaruvaAvtKont, ZbirMagNABAvtKont, ZbirMagNab As Decimal

        ReDim PriprGstavkiZaDok(maksul)
        ReDim iznStav(maksG)
        ReDim NetoBezDDV(maksG) : ReDim DDV(maksG)
        ReDim MagDDV(maksG) : ReDim vozd(maksG)
        ReDim NetoVozd(maksG) : ReDim ResMagNabS(maksG)
        ReDim MagNab(maksG) : ReDim DDVBezVr(maksG)


        With cmdPU
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IznPoTarPoDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@DokrID", TekMatDok.DokrID))
            drPU1 = .ExecuteReader()
        End With

        ' Each row gives one POsn value with its amounts, and running totals are kept for every
        ' column.
        While drPU1.Read
            maxstgst = maxstgst + 1
            If maxstgst > maksG Then
                maksG = maksG + 10
                ReDim Preserve iznStav(maksG)
                ReDim Preserve NetoBezDDV(maksG)
                ReDim Preserve DDV(maksG)
                ReDim Preserve MagDDV(maksG)
                ReDim Preserve vozd(maksG)
                ReDim Preserve NetoVozd(maksG)
                ReDim Preserve ResMagNabS(maksG)
                ReDim Preserve MagNab(maksG)
                ReDim Preserve DDVBezVr(maksG)
            End If

            iznStav(maxstgst) = ObjVoDec(drPU1("POsn"))
            NetoBezDDV(maxstgst) = ObjVoDec(drPU1("Dok_NEtoBezDDV"))
            DDV(maxstgst) = ObjVoDec(drPU1("Dok_DDV"))
            MagNab(maxstgst) = ObjVoDec(drPU1("Mag_Nab"))

            ' For a V document, Mag_Neto 120, Dok_NEtoBezDDV 100 and Mag_Nab 90 give NetoVozd 20
            ' and DDVBezVr 30. Otherwise both are Dok_NEtoBezDDV minus Mag_Nab (100 - 90 = 10),
            ' and Mag_Neto is not read.
            If TekMatDok.sVlIZl = "V" Then
                'Stavka e od povratnica
                MagDDV(maxstgst) = ObjVoDec(drPU1("Mag_DDV"))
                vozd(maxstgst) = ObjVoDec(drPU1("Mag_Neto"))
                ResMagNabS(maxstgst) = ObjVoDec(drPU1("Mag_SoDDV"))

                NetoVozd(maxstgst) = vozd(maxstgst) - NetoBezDDV(maxstgst)
                DDVBezVr(maxstgst) = vozd(maxstgst) - MagNab(maxstgst)

            Else
                'Stavka e od fakture
                NetoVozd(maxstgst) = NetoBezDDV(maxstgst) - MagNab(maxstgst)
                DDVBezVr(maxstgst) = NetoBezDDV(maxstgst) - MagNab(maxstgst)
            End If

            ZbirPOsnovica = ZbirPOsnovica + iznStav(maxstgst)
            ZbirNeto = ZbirNeto + NetoBezDDV(maxstgst)
            ZbirDDV = ZbirDDV + DDV(maxstgst)
            ZbirMagDDV = ZbirMagDDV + MagDDV(maxstgst)
            ZbirVozdAvtKont = ZbirVozdAvtKont + vozd(maxstgst)
            ZbirDolziAvtKont = ZbirDolziAvtKont + NetoVozd(maxstgst)
            ZbirPobaruvaAvtKont = ZbirPobaruvaAvtKont + DDVBezVr(maxstgst)
            ZbirMagNABAvtKont = ZbirMagNABAvtKont + ResMagNabS(maxstgst)
            ZbirMagNab = ZbirMagNab + MagNab(maxstgst)
        End While
        drPU1.Close() : drPU1 = Nothing

        ' With no rows there are no amounts to compare, and DobroE stays as it came in, so AzurDok
        ' counts the document under NemaIzm.
        If maxstgst < 0 Then
            PriprGstavkiZaDok = Nothing
            Exit Sub
        End If

        ReDim Preserve iznStav(maxstgst)
        ReDim Preserve NetoBezDDV(maxstgst)
        ReDim Preserve DDV(maxstgst)
        ReDim Preserve MagDDV(maxstgst)
        ReDim Preserve vozd(maxstgst)
        ReDim Preserve NetoVozd(maxstgst)
        ReDim Preserve ResMagNabS(maxstgst)
        ReDim Preserve MagNab(maxstgst)
        ReDim Preserve DDVBezVr(maxstgst)

        maksG = maxstgst

        ' Only rules for this document's type and unit whose KojIznos ends in mag-nab are used.
        For kk = 0 To UBound(MAvtKont)
            If MAvtKont(kk).Sifra_Dok = TekNalog.iTipDok.ToString AndAlso _
                MAvtKont(kk).Sifra_OE = TekMatDok.sOEDok _
                AndAlso MAvtKont(kk).KojIznos.EndsWith("mag-nab") Then

                ' When Sifra_Za is 3, the rule must also match the document's receiving unit;
                ' other documents take every matching rule whatever its Sifra_Prim.
                If TekMatDok.sSifZa <> "3" OrElse TekMatDok.sOEPrim = MAvtKont(kk).Sifra_Prim Then
                    Dim Iznos, kurs As Decimal
                    Dim KojaVal As String
                    Iznos = 0
                    kurs = 0
                    KojaVal = ""

                    Dim MH As Integer = 0
                    ' POsn 0 means the total ZbirMagNab; otherwise the row with that POsn is
                    ' looked up, and POsn 99 also matches a row whose POsn is 0. If none matches,
                    ' MH ends one past the last index, Iznos stays 0 and the rule is skipped.
                    ' Example: rows POsn 18 and 5 with Mag_Nab 200 and 50 give 50 for POsn 5, 250
                    ' for POsn 0, and -250 for POsn 0 with PlusMinus "-".
                    If MAvtKont(kk).POsn <> 0 Then
                        For MH = 0 To UBound(iznStav)
                            If MAvtKont(kk).POsn = iznStav(MH) OrElse (iznStav(MH) = 0 AndAlso MAvtKont(kk).POsn = 99) Then
                                Exit For
                            End If
                        Next MH
                    End If
                    If MH <= UBound(iznStav) Then
                        If MAvtKont(kk).KojIznos.EndsWith("mag-nab") Then
                            If MAvtKont(kk).POsn = 0 Then
                                Iznos = ZbirMagNab
                            Else
                                Iznos = MagNab(MH)
                            End If
                        End If
                        If MAvtKont(kk).PlusMinus = "-" Then
                            Iznos = Iznos * -1
                        End If
                    End If

                    Dim StrOpis As String = ""

                    ' kurs is never changed from 0 here, so only a non-zero Iznos leads to a
                    ' lookup.
                    If Iznos <> 0 OrElse kurs <> 0 Then
                        Dim AnDok, StrOrgPrima As String
                        Dim BrS As Integer
                        Dim StrDP As String
                        Dim ProdobK As Decimal

                        AnDok = ""
                        ' Kto_OdDok D takes the account from the document instead of the rule.
                        If MAvtKont(kk).Kto_OdDok = "D" Then
                            AnDok = TekMatDok.sKonto
                        Else
                            AnDok = MAvtKont(kk).Kto_Anal
                        End If

                        StrOrgPrima = ""
                        ' A unit is passed only for accounts flagged by unit or buyer. For
                        ' Sifra_Za 3 with OrgEd_OdPrima D it is the receiving unit, otherwise the
                        ' document's own unit.
                        If MAvtKont(kk).DaliOrg = "D" OrElse MAvtKont(kk).DaliKupuv = "D" _
                             OrElse MAvtKont(kk).DaliKupuv = "K" Then


                            If TekMatDok.sSifZa = "3" AndAlso MAvtKont(kk).OrgEd_OdPrima = "D" Then
                                StrOrgPrima = TekMatDok.sOEPrim
                            Else
                                StrOrgPrima = TekMatDok.sOEDok
                            End If
                        End If

                        StrDP = MAvtKont(kk).DP
                        StrOpis = ""

                        BrS = 0
                        BrStGst = 0

                        Dim CmdP As New System.Data.SqlClient.SqlCommand
                        With CmdP
                            .Connection = cn
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniGStavSoVrska"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_Nal", TekMatDok.Sifra_Nal))
                            .Parameters.Add(New SqlParameter("@Broj_Nal", TekMatDok.Broj_nal))
                            .Parameters.Add(New SqlParameter("@Kto_anal", AnDok))
                            ' StrOpis is always empty at this point, so @KojaVal always goes as
                            ' NULL.
                            .Parameters.Add(New SqlParameter("@KojaVal", IIf(StrOpis = "", DBNull.Value, StrOpis)))
                            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(StrOrgPrima = "", DBNull.Value, StrOrgPrima)))
                            .Parameters.Add(New SqlParameter("@OdKade", "A"))
                            .Parameters.Add(New SqlParameter("@DP", StrDP))
                            .Parameters.Add(New SqlParameter("@DokrID", TekMatDok.DokrID))
                            ' There are four outputs: how many lines match, the matched line's ID,
                            ' and its debit and credit amounts at scale 4.
                            .Parameters.Add(New SqlParameter("@BrStavki", SqlDbType.SmallInt))
                            .Parameters("@BrStavki").Direction = ParameterDirection.Output

                            .Parameters.Add(New SqlParameter("@GStID", SqlDbType.Int))
                            .Parameters("@GStID").Direction = ParameterDirection.Output

                            .Parameters.Add(New SqlParameter("@Dolzi", SqlDbType.Decimal))
                            .Parameters("@Dolzi").Direction = ParameterDirection.Output
                            .Parameters("@Dolzi").Scale = 4

                            .Parameters.Add(New SqlParameter("@Pobaruva", SqlDbType.Decimal))
                            .Parameters("@Pobaruva").Direction = ParameterDirection.Output
                            .Parameters("@Pobaruva").Scale = 4
                            .ExecuteNonQuery()

                            BrS = ObjVoInt(.Parameters("@BrStavki").Value)
                            BrStGst = ObjVoInt(.Parameters("@GStID").Value)
                            iznGSt = ObjVoDec(.Parameters("@Dolzi").Value)
                            ProdobK = ObjVoDec(.Parameters("@Pobaruva").Value)

                        End With

                        ' More than one candidate line makes the document ambiguous: the flag is
                        ' dropped and the method leaves at once. AzurDok then lists the document
                        ' as not changed instead of writing anything.
                        If BrS > 1 Then
                            DobroE = False
                            Exit Sub

                        ElseIf BrS = 1 Then

                            Dim iznAC As Decimal
                            ' The stored amount on the rule's side is compared: Dolzi when DP is
                            ' D, Pobaruva otherwise. A stored 240 against a recomputed 250 queues
                            ' a change to 250; when no line matches (BrS 0), nothing is queued.
                            If StrDP = "D" Then
                                iznAC = iznGSt
                            Else
                                iznAC = ProdobK
                            End If

                            If iznAC <> Iznos Then
                                uleg = uleg + 1
                                If uleg > maksul Then
                                    maksul = maksul + 5
                                    ReDim Preserve PriprGstavkiZaDok(maksul)
                                End If
                                PriprGstavkiZaDok(uleg).GStID = BrStGst
                                PriprGstavkiZaDok(uleg).DokrID = TekMatDok.DokrID
                                PriprGstavkiZaDok(uleg).DP = StrDP
                                PriprGstavkiZaDok(uleg).Iznos = Iznos
                            End If
                        End If
                    End If
                End If
            End If
            If Not DobroE Then Exit Sub
        Next kk
        ' The list is trimmed to the queued count, or set to Nothing so AzurDok's Is Nothing test
        ' skips the write.
        If uleg > -1 Then
            ReDim Preserve PriprGstavkiZaDok(uleg)
        Else
            PriprGstavkiZaDok = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns True when OE, trimmed, equals one of the whitespace-separated codes in OrgEdinici; a
    ''' Nothing or blank list gives False. Consecutive spaces produce empty entries, which a
    ''' non-empty code never equals.
    ''' </summary>
    Private Shared Function ImaAvtKont(ByVal OrgEdinici As String, ByVal OE As String) As Boolean
        If OrgEdinici Is Nothing Then
            Return False
        End If
        Dim iii As Integer
        Dim O() As String
        O = New String(20) {}
        If OrgEdinici.Trim <> "" Then
            O = OrgEdinici.Trim.Split()
            For iii = 0 To UBound(O)
                If OE.Trim = O(iii).Trim Then
                    Return True
                End If
            Next iii
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True when any expanded rule for this type has a KojIznos ending in mag-nab; an empty
    ''' SAvtKont gives False because UBound is -1.
    ''' </summary>
    Private Shared Function ImaAvtKontDok(ByVal Sifra_Dok As String, ByVal SAvtKont() As AvtKontOE) As Boolean
        Dim i As Integer
        For i = 0 To UBound(SAvtKont)
            If SAvtKont(i).Sifra_Dok = Sifra_Dok _
                AndAlso SAvtKont(i).KojIznos.EndsWith("mag-nab") Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function Proverki() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Unit and unit group are mutually exclusive: entering a unit clears the group, and
    ''' txtGrOrgEd_Validated does the reverse. Leaving the field also resets the message box colour
    ''' that a failed write turns red.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGrOrgEd.Text = ""
        End If
        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' The order number can be edited only while a document type is filled in.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        If txtSifDok.Text.Trim = "" Then
            txtBrNal.ReadOnly = True
        Else
            txtBrNal.ReadOnly = False
        End If
    End Sub

    Private Sub txtBrDokOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokOd.Validated
        Dim tmps As String = txtBrDokOd.Text.Trim
    End Sub

    Private Sub txtBrDokDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokDo.Validated
        Dim tmps As String = txtBrDokDo.Text.Trim
    End Sub

    ''' <summary>
    ''' Asks SrvGlk to check and lock the order: Greska or Zafaten reports why and returns False,
    ''' and any other status counts as locked. DoEvents first lets the form process pending
    ''' messages, so text added so far can be shown before the call.
    ''' </summary>
    Private Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean
        Application.DoEvents()
        Dim WSS As SrvGlk.ZafatenNalog = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        If WSS = SrvGlk.ZafatenNalog.Greska OrElse WSS = SrvGlk.ZafatenNalog.Zafaten Then
            JaviNemozeNalog(txtZaPor, WSS, Sifra_Nal, Broj_Nal)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Appends one line for Zafaten or Greska; other statuses add nothing.
    ''' </summary>
    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            With txtZaPor
                .Text += "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica" & vbCrLf
            End With
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            With txtZaPor
                .Text += "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal & vbCrLf
            End With
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of ZafatiNalog; AzurDok calls it once per order, only after the lock succeeded.
    ''' </summary>
    Private Shared Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)
    End Sub

    ''' <summary>
    ''' A group clears the single unit, so IzvrsiObrabotka takes the group path.
    ''' </summary>
    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        If txtGrOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
End Class
