' Keeps prices consistent across the item rows of a foreign-currency calculation grid (lstStavki),
' imports orders into the current document, applies fixed catalogue prices, and runs a margin
' analysis. Grid rows are 1-based (loops run from 1 to BrojNaRedici), while DataTable rows are
' 0-based. The analysis copies MojDevKalk.MatDevStavki into a table shaped by a stored procedure
' and reports minimum, maximum and average margin. It then hands the table to
' IzvAuto.AnalizaProdCeni, recomputes the margins from the "Podredena" table it yields, and can
' push new selling prices through SmeniProdazniCeni and SmeniProdCena_1 into the grid and the
' database.
Imports System.Data.SqlClient

Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab

#Region " Windows Form Designer generated code "


#End Region

    ''' <summary>
    ''' Takes the current row's four price fields from the edit textboxes and copies them onto every
    ''' later row (after OdRed) with the same article code where any of the four values differs, so
    ''' that rows of one article share prices. It always returns True, including when the article
    ''' code is empty and nothing is checked.
    ''' </summary>
    Private Function PostaviNaredniIdenticni(ByVal OdRed As Integer) As Boolean
        Dim i As Integer
        Dim vNewDevCena As Decimal
        Dim vNewProdCena As Decimal
        Dim vNewCarProc As Decimal
        Dim vNewUces As Decimal

        Dim wSifArt As String

        Dim vPrasano As Boolean

        wSifArt = txtSifArt.Text.Trim()
        If wSifArt = "" Then
            Return True
        End If
        vNewDevCena = Konv.TxtVoDec(txtDevCena.Text)
        vNewProdCena = Konv.TxtVoDec(txtProdCena.Text)
        vNewCarProc = Konv.TxtVoDec(txtCarProc.Text)
        vNewUces = Konv.TxtVoDec(txtUces.Text)
        ' Ensures the warning is shown at most once per call, however many later rows are
        ' overwritten.
        vPrasano = False

        ' Only rows after OdRed are touched, so earlier duplicates keep their own values.
        For i = OdRed + 1 To lstStavki.BrojNaRedici
            If (lstStavki.Pole("sifart", i).Trim() = wSifArt) Then
                ' Values are compared as decimals, but the textbox text is copied as it stands.
                If Konv.TxtVoDec(lstStavki.Pole("devcena", i)) <> vNewDevCena _
                   OrElse Konv.TxtVoDec(lstStavki.Pole("prodcena", i)) <> vNewProdCena _
                   OrElse Konv.TxtVoDec(lstStavki.Pole("carproc", i)) <> vNewCarProc _
                   OrElse Konv.TxtVoDec(lstStavki.Pole("uces", i)) <> vNewUces Then

                    If Not vPrasano Then
                        MsgBox("Ima NAREDNI stavki vo kalkulacijata so ist artikl a razlicni ceni/uslovi -- istite ke bidat prevzemeni OD TEKOVNATA STAVKA")
                    End If
                    vPrasano = True
                    lstStavki.Stavi("devcena", i, txtDevCena.Text)
                    lstStavki.Stavi("prodcena", i, txtProdCena.Text)
                    lstStavki.Stavi("carproc", i, txtCarProc.Text)
                    lstStavki.Stavi("uces", i, txtUces.Text)
                End If

            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Does the same as PostaviNaredniIdenticni, but the source values come from grid row OdRed
    ''' itself rather than from the textboxes, and no message is shown.
    ''' </summary>
    Private Function PostaviNaredniIdenticniOdGrid(ByVal OdRed As Integer) As Boolean
        Dim i As Integer

        Dim vNewDevCena As Decimal
        Dim vNewProdCena As Decimal
        Dim vNewCarProc As Decimal
        Dim vNewUces As Decimal
        Dim wSifArt As String

        wSifArt = lstStavki.Pole("sifart", OdRed).Trim()
        If wSifArt = "" Then
            Return True
        End If
        vNewDevCena = Konv.TxtVoDec(lstStavki.Pole("devcena", OdRed))
        vNewProdCena = Konv.TxtVoDec(lstStavki.Pole("prodcena", OdRed))
        vNewCarProc = Konv.TxtVoDec(lstStavki.Pole("carproc", OdRed))
        vNewUces = Konv.TxtVoDec(lstStavki.Pole("uces", OdRed))

        For i = OdRed + 1 To lstStavki.BrojNaRedici
            If (lstStavki.Pole("sifart", i).Trim() = wSifArt) Then
                If Konv.TxtVoDec(lstStavki.Pole("devcena", i)) <> vNewDevCena _
                   OrElse Konv.TxtVoDec(lstStavki.Pole("prodcena", i)) <> vNewProdCena _
                   OrElse Konv.TxtVoDec(lstStavki.Pole("carproc", i)) <> vNewCarProc _
                   OrElse Konv.TxtVoDec(lstStavki.Pole("uces", i)) <> vNewUces Then

                    lstStavki.Stavi("devcena", i, lstStavki.Pole("devcena", OdRed))
                    lstStavki.Stavi("prodcena", i, lstStavki.Pole("prodcena", OdRed))
                    lstStavki.Stavi("carproc", i, lstStavki.Pole("carproc", OdRed))
                    lstStavki.Stavi("uces", i, lstStavki.Pole("uces", OdRed))
                End If

            End If
        Next i
        Return True
    End Function


    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        CistoImport()
    End Sub

    ''' <summary>
    ''' Imports order items into the current document. Nothing happens unless a document has been
    ''' started and both the import and the item-selection dialogs succeed.
    ''' </summary>
    Private Sub CistoImport()
        If MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        Dim Naracki() As StaNaracki
        Dim ds As DataSet
        Dim NovBazaNar As BazaNaracki
        Dim vVodiNov As Boolean
        If Not ObrImportGen.ImpNar("nargen", ds) Then Exit Sub
        If Not UnvNarForm.FormNarStavki(MojDevKalk.Sifra_oe, ds.Tables(0), _
                "N", "N", False, Naracki, Nothing) Then
            Exit Sub
        End If

        ' ***********   2003.04.23
        vVodiNov = True
        If lstStavki.Pole("sifart", 1).Trim() <> "" Then
            If Msg.Norrelor("da-se-dodade-dok", DaNe.Da, False) Then
                vVodiNov = False
                ' ProveriStavki(False) runs only on the adding path, before the imported items are
                ' merged with the existing ones.
                ProveriStavki(False)
            End If
        End If

        NovBazaNar = New BazaNaracki
        NovBazaNar.Stavki = Naracki
        If vVodiNov Then
            MojDevKalk.KopirajOdDrugaNar(NovBazaNar, True, chkMagSoDanok.Checked, DevKalkPoslNab)
        Else
            MojDevKalk.DodajOdDrugaNar(NovBazaNar, True, chkMagSoDanok.Checked, DevKalkPoslNab)
        End If
        ' After the merge, the price adjustments run in a fixed order: SkalDevCeni first, then the
        ' optional DM5 and selling-price settings. MojDevKalk_DodeliOdObj then copies the object
        ' back onto the form.
        SkalDevCeni()
        If TekParam.DM5 = "D" Then
            PostaviDogCeniDM5()
        End If
        If NapolniDogVoDevProd = "D" Then
            PostaviDogCeniVoProdCena()
        End If
        MojDevKalk_DodeliOdObj()
        Me.ActiveControl = txtDatDok
    End Sub

    ''' <summary>
    ''' Lets the user pick one price kind and, after confirmation, writes that price into every row.
    ''' It only runs when fixed prices are configured (CeniFixKolku &gt; 0) or FixniCeniVlez is "D".
    ''' </summary>
    Private Sub FiksniCeniResi()
        If TekParam.CeniFixKolku > 0 OrElse FixniCeniVlez = "D" Then
            Dim wNaslov() As String
            Dim DefNabCena As String
            Dim KoiCeni As String
            Dim i As Integer
            Dim vTekCena As Integer
            Dim vPorakaA As Boolean
            i = 0
            vTekCena = 0

            DefNabCena = TekParam.ZemiStr("nab_cena_sifrovnik").Trim()
            KoiCeni = TekParam.ZemiStr("cena_naslov_fakt").Trim()

            ' The list order must match the numbering in PostaviFixCeni: positions 1..CeniFixKolku
            ' are the numbered prices, CeniFixKolku+1 is the special price, and CeniFixKolku+2 is
            ' the invoice price. For example, with CeniFixKolku = 2 the list has four entries, so
            ' index 3 means special and 4 means invoice.
            If TekParam.CeniFixKolku = 3 Then
                wNaslov = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2, TekParam.CenaNaslov3}
            ElseIf TekParam.CeniFixKolku = 2 Then
                wNaslov = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2}
            ElseIf TekParam.CeniFixKolku = 1 Then
                wNaslov = New String() {TekParam.CenaNaslov1}
            Else
                ' A count outside 1..3 leaves the list with only the special and invoice entries.
                ' This matches PostaviFixCeni, which treats such a count as 0.
                wNaslov = New String() {}
            End If
            ' On an empty array UBound is -1, so this ReDim creates exactly one slot.
            ReDim Preserve wNaslov(UBound(wNaslov) + 1)
            If TekParam.CenaNaslovSpe.Trim() = "" Then
                wNaslov(UBound(wNaslov)) = "Spec."
            Else
                wNaslov(UBound(wNaslov)) = TekParam.CenaNaslovSpe
            End If
            'potoa mora posledna da e Domasna faktura
            ReDim Preserve wNaslov(UBound(wNaslov) + 1)
            wNaslov(UBound(wNaslov)) = TekParam.ZemiStr("cena_naslov_fakt").Trim()
            'zavrsi ja ponudata ************************************

            vPorakaA = True
            While vPorakaA
                vPorakaA = False
                If Izbor.OpciiGrp("koi-fix-ceni", wNaslov, i) Then
                    ' Prices are applied only if at least one article exists and the user answers
                    ' the confirmation.
                    If ImaBaremEdenArtikl() AndAlso Msg.Norrelor("cena-na-site", DaNe.Ne) Then
                        PostaviFixCeni(i)
                    End If
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Reloads each row's article with BazaArtikl.Podigni and writes the selected catalogue price
    ''' into the devcena column. Rows with an empty code, or whose article cannot be loaded, are
    ''' left unchanged.
    ''' </summary>
    Private Sub PostaviFixCeni(ByVal wTekCena As Integer)
        Dim kkk As Integer
        Dim xDevCena As Decimal
        Dim xSoDanok As String
        Dim vPodatokValiden As Boolean
        Dim sSifArt As String
        Dim bArt As BazaArtikl
        Dim vGreska As Greski
        Dim vFixKolku As Integer

        vFixKolku = TekParam.CeniFixKolku
        ' Counts outside 1..3 are normalised to 0, so wTekCena 1 then means special and 2 means
        ' invoice.
        If vFixKolku < 1 OrElse vFixKolku > 3 Then vFixKolku = 0

        With lstStavki
            For kkk = 1 To .BrojNaRedici
                bArt = New BazaArtikl
                sSifArt = .Pole("sifart", kkk).Trim()
                If sSifArt <> "" AndAlso bArt.Podigni(sSifArt, PodigniOpcii.Postoecki, vGreska) Then
                    vPodatokValiden = True
                    ' The special and invoice tests come before the numbered prices on purpose.
                    ' With vFixKolku = 1, wTekCena 2 must mean special, not Malcena, and the
                    ' earlier test guarantees that.
                    If wTekCena = vFixKolku + 1 Then
                        xDevCena = bArt.Specena
                        xSoDanok = TekParam.CenaSpeSoDanok
                    ElseIf wTekCena = vFixKolku + 2 Then
                        xDevCena = bArt.Fakturna
                        xSoDanok = "N"
                    ElseIf wTekCena = 1 Then
                        xDevCena = bArt.Dogcena
                        xSoDanok = TekParam.Cena1SoDanok
                    ElseIf wTekCena = 2 Then
                        xDevCena = bArt.Malcena
                        xSoDanok = TekParam.Cena2SoDanok
                    ElseIf wTekCena = 3 Then
                        xDevCena = bArt.Gotcena
                        xSoDanok = TekParam.Cena3SoDanok
                    End If
                    If vPodatokValiden Then
                        ' Written with up to four decimals and no trailing zeros, for example 12.5
                        ' becomes "12.5".
                        .Stavi("devcena", kkk, xDevCena.ToString("0.####"))
                    End If
                End If
            Next
            ' The list is refreshed once after all rows are written, rather than once per row.
            .OsveziOdLista()
        End With
    End Sub

    Private Sub cmdAnaliza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnaliza.Click
        CistaAnalizaCeni()
    End Sub

    'Analiza na ceni
    Private Sub CistaAnalizaCeni()
        If MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Nema tekoven dokument vo maskata")
            Exit Sub
        End If
        Dim vDevStavki() As DevStavki
        Dim ds As DataSet
        Dim dt As DataTable
        Dim vMarza As Decimal
        ProveriStavki(True)

        ' A rate of 1 or less is treated as not entered.
        If MojDevKalk.Kurs <= 1 Then
            MsgBox("Ne e vnesen KURS")
            Exit Sub
        End If


        vDevStavki = MojDevKalk.MatDevStavki
        If vDevStavki Is Nothing OrElse vDevStavki.Length < 1 Then
            MsgBox("Nema nieden artikl vo maskata")
            Exit Sub
        End If
        Dim vVistDevStavki As Integer
        Dim rrr As Integer


        vVistDevStavki = vDevStavki.Length

        dt = New DataTable
        ' The procedure takes no parameters. Its result supplies the columns (Sifra_Art, DevCena,
        ' OdnadvorMarza, and so on) that the rows added below must match.
        Dim cmdA As New SqlCommand
        Dim mDaA As New SqlDataAdapter
        Try
            With cmdA
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_devkalk_analiza"
                'vo paramtrite momentalno ne se nosi nisto.
            End With
            mDaA.SelectCommand = cmdA
            mDaA.Fill(dt)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try


        Dim vNemaNabavna As Integer
        Dim vNemaProdazna As Integer
        Dim vTekProcRazl As Decimal
        Dim vMaxProcRazl As Decimal
        Dim vMinProcRazl As Decimal
        Dim vSumNab As Decimal
        Dim vSumProd As Decimal
        Dim vMarzaProsecna As Decimal

        Dim r1 As DataRow
        vNemaNabavna = 0
        vNemaProdazna = 0
        vMaxProcRazl = 0
        vMinProcRazl = 0
        vSumNab = 0
        vSumProd = 0

        For rrr = 0 To vVistDevStavki - 1
            r1 = dt.NewRow()
            With vDevStavki(rrr)
                r1("Sifra_Art") = .StSifra_Art
                r1("ImeArt") = .StImeArt
                r1("EdMera") = .StEdMera
                r1("RabatProc") = .StUces
                ' Rbr is 1-based: the first item gets 1.
                r1("Rbr") = rrr + 1
                r1("Kolic") = .StKolic
                r1("CarProc") = .StCarProc
                r1("ProcOsn") = .StPOsn
                r1("DevCena") = .StDevCena
                r1("ProdCena") = .StProdCena
                r1("NabCena") = .StNabCena
                r1("OdnadvorMarza") = 0

                ' An item lacking a purchase price counts only as "no purchase price", even when
                ' its selling price is also 0. Neither kind of item enters the margin figures.
                If .StNabCena = 0 Then
                    vNemaNabavna += 1
                ElseIf .StProdCena = 0 Then
                    vNemaProdazna += 1
                Else
                    ' The tax is removed from the selling price before comparing it with the
                    ' purchase price. Example: ProdCena 118, POsn 18, NabCena 80 gives 118/1.18 =
                    ' 100, so (100/80 - 1)*100 = 25%.
                    vTekProcRazl = ((.StProdCena / (1 + .StPOsn / 100)) / .StNabCena - 1) * 100
                    ' The names are reversed: vMinProcRazl keeps the largest margin and
                    ' vMaxProcRazl the smallest. The call below passes them so that the reported
                    ' minimum is the smallest. A value of 0 counts as not yet set, so the next row
                    ' replaces it.
                    If vTekProcRazl > vMinProcRazl OrElse vMinProcRazl = 0 Then
                        vMinProcRazl = vTekProcRazl
                    End If
                    If vTekProcRazl < vMaxProcRazl OrElse vMaxProcRazl = 0 Then
                        vMaxProcRazl = vTekProcRazl
                    End If
                    vSumNab += .StNabCena * .StKolic
                    vSumProd += (.StProdCena / (1 + .StPOsn / 100)) * .StKolic
                End If
            End With
            dt.Rows.Add(r1)
        Next rrr

        If vSumNab = 0 Then
            vMarzaProsecna = 0
        Else
            ' This is a quantity-weighted average, not a mean of the per-item margins. Example:
            ' net sales 300 against purchases 250 give (300/250 - 1)*100 = 20%.
            vMarzaProsecna = (vSumProd / vSumNab - 1) * 100
        End If
        IzvestiMinMax(vNemaNabavna, vNemaProdazna, vMaxProcRazl, vMinProcRazl, vMarzaProsecna, 0)
        ' The default margin offered comes from def_proc_marza. If the dialog is cancelled or the
        ' value is 0, OdnadvorMarza stays 0 on every row.
        If vNemaProdazna > 0 Then
            vMarza = TekParam.ZemiDec("def_proc_marza")
            If Not Izbor.Opcii("prazno", "proc_marza_form", vMarza) Then vMarza = 0
            If vMarza <> 0 Then
                For rrr = 0 To vVistDevStavki - 1
                    r1 = dt.Rows(rrr)
                    If Konv.ObjVoDec(r1("ProdCena")) <= 0 Then
                        r1("OdnadvorMarza") = vMarza
                    End If
                Next rrr
            End If
        End If


        ds = New DataSet
        ds.Tables.Add(dt)

        IzvAuto.AnalizaProdCeni(ds)

        Dim dtPod As DataTable
        Dim vBrStavki As Integer
        Dim vZadProdCena As Decimal
        Dim vNabCena As Decimal
        Dim vTekProcOsn As Decimal
        Dim vZaKalkul As Decimal
        Dim vTekSifra As String
        Dim vKolic As Decimal
        Dim vVistNovi As Decimal

        ' The analysis must return a table named "Podredena". Its rows, not the grid, drive the
        ' second pass and the saving.
        dtPod = ds.Tables("Podredena")
        vBrStavki = dtPod.Rows.Count
        vNemaNabavna = 0
        vNemaProdazna = 0
        vMaxProcRazl = 0
        vMinProcRazl = 0
        vSumNab = 0
        vSumProd = 0
        vVistNovi = 0

        Dim rr As DataRow

        For rrr = 0 To vBrStavki - 1
            rr = dtPod.Rows(rrr)
            vTekSifra = Konv.ObjVoStr(rr("Sifra_Art")).Trim()
            If vTekSifra <> "" Then
                ' Price used per row: cZadadProdCena if positive, otherwise cNovaProdCena if
                ' positive (counted as new), otherwise the current ProdCena.
                vZadProdCena = Konv.ObjVoDec(rr("cZadadProdCena"))
                If vZadProdCena <= 0 Then
                    vZadProdCena = Konv.ObjVoDec(rr("cNovaProdCena"))
                End If
                If vZadProdCena > 0 Then
                    vZaKalkul = vZadProdCena
                    vVistNovi += 1
                Else
                    vZaKalkul = Konv.ObjVoDec(rr("ProdCena"))
                End If

                vNabCena = Konv.ObjVoDec(rr("NabCena"))
                vTekProcOsn = Konv.ObjVoDec(rr("ProcOsn"))

                'momentalno ne gi zema predvid carinata i troskovite
                vKolic = Konv.ObjVoDec(rr("Kolic"))

                If vNabCena = 0 Then
                    vNemaNabavna += 1
                ElseIf vZaKalkul = 0 Then
                    vNemaProdazna += 1
                Else
                    vTekProcRazl = ((vZaKalkul / (1 + vTekProcOsn / 100)) / vNabCena - 1) * 100
                    If vTekProcRazl > vMinProcRazl OrElse vMinProcRazl = 0 Then
                        vMinProcRazl = vTekProcRazl
                    End If
                    If vTekProcRazl < vMaxProcRazl OrElse vMaxProcRazl = 0 Then
                        vMaxProcRazl = vTekProcRazl
                    End If
                    vSumNab += vNabCena * vKolic
                    vSumProd += (vZaKalkul / (1 + vTekProcOsn / 100)) * vKolic
                End If
            End If
            rr = Nothing
        Next rrr

        If vSumNab = 0 Then
            vMarzaProsecna = 0
        Else
            vMarzaProsecna = (vSumProd / vSumNab - 1) * 100
        End If
        IzvestiMinMax(vNemaNabavna, vNemaProdazna, vMaxProcRazl, vMinProcRazl, vMarzaProsecna, vVistNovi)

        ' Saving is offered only when at least one row got a new price. Declining leaves the grid
        ' untouched.
        If vVistNovi > 0 AndAlso Msg.Norrelor("zapisi-gi-cenite", DaNe.Ne, True) Then
            SmeniProdazniCeni(dtPod, True)
        End If


    End Sub

    'Priracunuvanje na novite prodazni ceni vo lstStavki i po potreba i vo baza
    Private Sub SmeniProdazniCeni(ByVal wTabela As DataTable, ByVal DaliVoBaza As Boolean)
        If DaliVoBaza AndAlso Not Msg.Norrelor("cenite-ke-se-vednas-prodazni", DaNe.Ne, True) Then
            DaliVoBaza = False
        End If

        Dim iii As Integer
        Dim vVistDevStav As Integer
        Dim vZadProdCena As Decimal
        Dim vTekSifra As String
        Dim rrr As DataRow
        vVistDevStav = wTabela.Rows.Count
        For iii = 0 To vVistDevStav - 1
            rrr = wTabela.Rows(iii)
            vTekSifra = Konv.ObjVoStr(rrr("Sifra_Art")).Trim()
            If vTekSifra <> "" Then
                vZadProdCena = Konv.ObjVoDec(rrr("cZadadProdCena"))
                If vZadProdCena <= 0 Then
                    vZadProdCena = Konv.ObjVoDec(rrr("cNovaProdCena"))
                End If
                ' Rows with no positive requested or new price keep their current selling price.
                If vZadProdCena > 0 Then
                    ' Math.Round with no mode uses banker's rounding to whole units: 12.5 becomes
                    ' 12 and 13.5 becomes 14.
                    vZadProdCena = Math.Round(vZadProdCena, 0)
                    ' The return value is ignored, so a failed database update does not stop the
                    ' remaining rows.
                    SmeniProdCena_1(vTekSifra, vZadProdCena, True, DaliVoBaza)
                End If
            End If


            rrr = Nothing
        Next iii

    End Sub

    ''' <summary>
    ''' Sets the selling price on every grid row with the given article code, not just the first
    ''' one, and then optionally saves it. It returns False for a non-positive price, or when
    ''' Azur1Cena fails.
    ''' </summary>
    Private Function SmeniProdCena_1(ByVal wSifArt As String, ByVal wNovaProdCena As Decimal, ByVal VoGridDali As Boolean, ByVal VoBazaDali As Boolean) As Boolean
        If wNovaProdCena <= 0 Then Return False
        If VoGridDali Then
            Dim jjj, vbrstavki As Integer
            With lstStavki
                vbrstavki = .BrojNaRedici
                For jjj = 1 To vbrstavki
                    If .Pole("sifart", jjj).Trim() = wSifArt Then
                        .Stavi("prodcena", jjj, wNovaProdCena.ToString("0.####"))
                    End If
                Next jjj
                .OsveziOdLista()
            End With
        End If
        ' The grid is changed before the database write, so the grid keeps the new price even when
        ' this returns False.
        If VoBazaDali Then
            If Not Azur1Cena(wSifArt, wNovaProdCena) Then
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' The callers pass integer counts, which widen to Decimal. Each count message appears only
    ''' when its count is positive, while the margin summary is always shown with two decimals.
    ''' </summary>
    Private Sub IzvestiMinMax(ByVal wNemaNabavna As Decimal, ByVal wNemaProdazna As Decimal, ByVal wMinMarza As Decimal, ByVal wMaxMarza As Decimal, ByVal wProsMarza As Decimal, ByVal wNoviCeni As Decimal)
        If wNemaNabavna > 0 Then
            MsgBox("Artikli bez nabavna cena: " + wNemaNabavna.ToString())
        End If
        If wNemaProdazna > 0 Then
            MsgBox("Artikli bez prodazna cena: " + wNemaProdazna.ToString())
        End If
        If wNoviCeni > 0 Then
            MsgBox("Artikli so nova prodazna cena: " + wNoviCeni.ToString())
        End If
        MessageBox.Show("Minimalna marza:  " + wMinMarza.ToString("0.00") + "%" + vbCrLf _
            + "Maksimalna marza:  " + wMaxMarza.ToString("0.00") + "%" + vbCrLf _
            + "Prosecna marza:  " + wProsMarza.ToString("0.00") + "%")
    End Sub


End Class
