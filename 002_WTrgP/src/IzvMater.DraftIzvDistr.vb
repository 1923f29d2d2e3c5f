' Prints two line-printer distribution reports and opens a combined view of one document together
' with its paired document. DraftIzvDistr prints a per-article settlement from the first table of
' the DataSet, with money totals and a debt summary. It then calls PecAmbDistr, which prints a
' packaging balance from a named table of the same DataSet, before the printer is closed.
' DraftIzvDistrZb prints a per-distributor summary of cash turnover, payments and debt.
' DvaDokZaedno either passes the printer case to the draft routine or runs a stored procedure,
' builds a subtitle from its output parameters and hands the command to an IzvPreglMater report,
' using ParNaDok to pick the paired document code.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Each draft report runs in a fixed order: PostaviPrinter first, then the header, the detail
    ''' rows and the totals, and ZavrsiPrinter last. KojIzv must really be an IzvPreglMater, or the
    ''' CType below throws; the cast is used only for UplatenPromet in the debt summary.
    ''' </summary>
    Private Shared Sub DraftIzvDistr(ByVal KojIzv As IzvPreglOpst, ByVal dsTek As DataSet)
        Dim wDPrn As PrnDraft.DraftPrn
        Dim mPreglIzv As IzvPreglMater
        Dim tbTabela As DataTable
        Dim wAdm As String, wSif As String
        Dim wIme11 As String
        Dim wSmetkaPrn As String = Zemi.SmetkaPrn
        Dim nRow As DataRow
        Dim i As Integer, wVrednost As Decimal, wIznos As Decimal, wKol As Decimal
        Dim wNas2 As Integer
        Dim wRedica As String, wRedica2 As String
        Dim wRednaCena As Decimal
        Dim iDlPrim As Decimal, iDlProd As Decimal, iZalProd As Decimal, iZalPrim As Decimal, iVkIzn As Decimal
        Dim wPrimenoOdMag As Decimal, wVratenoVoMag As Decimal, wProdadenoNaF As Decimal
        Dim wVratenoOdF As Decimal, wVratenoVoMagLadno As Decimal
        Dim wProdGot As Decimal, wVratGot As Decimal
        ' The page length and the number of copies come from settings as text and are narrowed to
        ' Short for PostaviPrinter.
        Dim wPocNaKolFakt As Short = CType(Konv.TxtVoInt16(Zemi.DraftFaktVis), Short)
        Dim wBrNaKopiiFakt As Short = CType(Konv.TxtVoInt16(Zemi.DraftFaktSir), Short)


        wDPrn = New PrnDraft.DraftPrnClass
        'postavi podatoci
        wIme11 = TekParam.ImePret : wAdm = TekParam.AdresaPret

        mPreglIzv = CType(KojIzv, IzvPreglMater)
        wDPrn.PostaviPrinter(wSmetkaPrn, wPocNaKolFakt, wBrNaKopiiFakt)

        wDPrn.PostaviFont("Elt")
        ' A blank company name or address skips only its own line, and the SkokniRed calls still
        ' run, so the header keeps the same vertical spacing.
        If wIme11.Trim <> "" Then
            wDPrn.PecatiRed(4, wIme11)
        End If
        wDPrn.SkokniRed()
        If wAdm.Trim <> "" Then
            wDPrn.PecatiRed(4, wAdm)
        End If
        wDPrn.PecatiRed(0, "-".PadLeft(79, "-"))
        wDPrn.SkokniRed() : wDPrn.SkokniRed()
        ' The title prints in a non-draft font at size 12 from column 30, and the font drops back
        ' to size 8 for the rest of the page.
        wDPrn.PostaviNeDraftFont(TekProm.fontTek, 12)
        wDPrn.PecatiRed(30, KojIzv.sNslRep)
        wDPrn.PostaviNeDraftFont(TekProm.fontTek, 8)
        wDPrn.PostaviFont("Normal") : wDPrn.SkokniRed() : wDPrn.SkokniRed()
        wDPrn.PecatiRed(0, KojIzv.sKomentar)
        wDPrn.PecatiRed(0, KojIzv.sAvtor)
        wDPrn.SkokniRed()
        wDPrn.PostaviFont("Condensed")

        ' The column widths are 35 + 9 + 7 × 13 = 135 characters, which fit inside the 136-dash
        ' rules. The detail and total lines use the same widths, so the figures stay under their
        ' headings.
        wRedica = " ".PadRight(35) & " ".PadLeft(9) & _
                   "Primeno".PadLeft(13) & _
                   "Vratno vo".PadLeft(13) & _
                   "Prodadeno".PadLeft(13) & _
                   "Vrateno po".PadLeft(13) & _
                   "Vrateno vo".PadLeft(13) & _
                   "Presmetana".PadLeft(13) & _
                   "Presmetana".PadLeft(13)
        wRedica2 = "[ifra  Artikl".PadRight(35) & _
                   "Cena".PadLeft(9) & _
                   "od magacin".PadLeft(13) & _
                   "mag.toplo".PadLeft(13) & _
                   "na f-ra".PadLeft(13) & _
                   "f-ra ladno".PadLeft(13) & _
                   "mag.ladno".PadLeft(13) & _
                   "koli~ina".PadLeft(13) & _
                   "vrednost".PadLeft(13)
        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))
        wDPrn.PecatiRed(0, wRedica)
        wDPrn.PecatiRed(0, wRedica2)
        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))

        ' Only the first table is read for the detail rows, and it must have every column named
        ' below. With zero rows the loop does not run, and all totals print as zero.
        tbTabela = dsTek.Tables(0)
        wNas2 = tbTabela.Rows.Count

        For i = 0 To wNas2 - 1
            nRow = tbTabela.Rows(i)
            With nRow
                wPrimenoOdMag = Konv.ObjVoDec(.Item("priem_odmag"))
                wVratenoVoMag = Konv.ObjVoDec(.Item("vrat_toplo"))
                wProdadenoNaF = Konv.ObjVoDec(.Item("prod_fakt"))
                wVratenoOdF = Konv.ObjVoDec(.Item("vrat_fakt"))
                wVratenoVoMagLadno = Konv.ObjVoDec(.Item("vrat_ladno"))

                wRednaCena = Konv.ObjVoDec(.Item("cena"))
                wSif = .Item("sifra_art").ToString
                wIme11 = .Item("imeart").ToString
                wProdGot = Konv.ObjVoDec(.Item("prod_got"))
                wVratGot = Konv.ObjVoDec(.Item("vrat_got"))
                ' When the shared setting is not "D", the quantity is cash sales minus cash
                ' returns. Otherwise it is derived from the movements: for example, received 100,
                ' warm return 10, invoiced 20, cold return 5 and returned from invoice 2 give 100
                ' − 10 − 20 − (5 − 2) = 67.
                If sGotPoPresm <> "D" Then
                    wKol = wProdGot - wVratGot
                Else
                    wKol = wPrimenoOdMag - wVratenoVoMag - wProdadenoNaF - (wVratenoVoMagLadno - wVratenoOdF)
                End If
                ' At a price of 50, a quantity of 67 gives 3,350, which is printed on the row and
                ' added to the grand value.
                wIznos = wKol * wRednaCena
                'merka na vrednost
                iDlPrim += (wPrimenoOdMag * wRednaCena)
                iVkIzn += (wVratenoVoMag * wRednaCena)
                iDlProd += (wProdadenoNaF * wRednaCena)
                iZalProd += (wVratenoOdF * wRednaCena)
                iZalPrim += (wVratenoVoMagLadno * wRednaCena)


                wVrednost += wIznos
            End With
            ' PadRight(35) followed by Substring(0, 35) always yields exactly 35 characters, so
            ' long names are cut and short ones are padded. PadLeft never truncates, so a number
            ' wider than its field pushes the later columns to the right.
            wRedica = (wSif & " " & wIme11). _
                PadRight(35).Substring(0, 35) & _
                Format(wRednaCena, "##,###0.00").PadLeft(9) & _
                Format(wPrimenoOdMag, "#,###,###0.00").PadLeft(13) & _
                Format(wVratenoVoMag, "#,###,###0.00").PadLeft(13) & _
                Format(wProdadenoNaF, "#,###,###0.00").PadLeft(13) & _
                Format(wVratenoOdF, "#,###,###0.00").PadLeft(13) & _
                Format(wVratenoVoMagLadno, "#,###,###0.00").PadLeft(13) & _
                Format(wKol, "#,###,###0.00").PadLeft(13) & _
                Format(wIznos, "#,###,###0.00").PadLeft(13)

            wDPrn.PecatiRed(0, wRedica)
        Next i


        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))
        ' The label is padded to 44 (35 + 9) so the five totals fall under the five movement
        ' columns. The 13 blank characters skip the quantity column, because quantities with
        ' different prices cannot be summed.
        wRedica = "Vkupno (vrednosno)".PadRight(44) & _
            Format(iDlPrim, "#,###,###0.00").PadLeft(13) & _
            Format(iVkIzn, "#,###,###0.00").PadLeft(13) & _
            Format(iDlProd, "#,###,###0.00").PadLeft(13) & _
            Format(iZalProd, "#,###,###0.00").PadLeft(13) & _
            Format(iZalPrim, "#,###,###0.00").PadLeft(13) & _
            " ".PadRight(13) & _
            Format(wVrednost, "#,###,###0.00").PadLeft(13)
        wDPrn.PecatiRed(0, wRedica)
        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))

        wDPrn.SkokniRed()
        ' The amount owed is the summed row value, the amount paid comes from the report object,
        ' and the remainder is their difference: for example, 3,350 − 3,000 = 350.
        wDPrn.PecatiRed(0, "Dol`i gotovina po presmetka".PadRight(40) & Format(wVrednost, "###,###,###0.00").PadLeft(17))
        wDPrn.PecatiRed(0, "Predaden promet".PadRight(40) & Format(mPreglIzv.UplatenPromet, "###,###,###0.00").PadLeft(17))
        wDPrn.PecatiRed(0, "-".PadLeft(60, "-"))
        wDPrn.PecatiRed(0, "Ostanuva dolg".PadRight(40) & Format(wVrednost - mPreglIzv.UplatenPromet, "###,###,###0.00").PadLeft(17))

        ' The packaging section is added to the same print job, so it must come before
        ' ZavrsiPrinter.
        PecAmbDistr(wDPrn, dsTek)

        wDPrn.ZavrsiPrinter(0, "")
        ' DoEvents lets the form handle pending window messages after the print job is finished.
        System.Windows.Forms.Application.DoEvents()
    End Sub


    ''' <summary>
    ''' The DataSet must contain a table with this exact name, because a missing table makes
    ''' Tables(name) return Nothing and the Rows access fail.
    ''' </summary>
    Private Shared Sub PecAmbDistr(ByVal DPrn As PrnDraft.DraftPrn, ByVal dsTek As DataSet)
        Dim tbAmb As DataTable = dsTek.Tables("sp_Ambalaza_PoOrged")
        Dim i As Integer
        Dim wIme As String
        Dim wNas2 As Integer = tbAmb.Rows.Count
        ' With no packaging rows the whole section is left out, including its leading blank lines.
        If wNas2 <= 0 Then
            Exit Sub
        End If
        DPrn.SkokniRed() : DPrn.SkokniRed()
        Dim wIzlez As Decimal
        Dim nRow As DataRow
        Dim wSif As String
        Dim wVlez As Decimal
        Dim wRedica As String

        ' The header is 8 + 20 + 3 × 12 = 64 characters wide, under a 67-dash rule. The rows use a
        ' 28-character name field plus three 12-character fields, which also makes 64.
        wRedica = "Ambala`a" & _
                  "".PadLeft(20) & _
                  "Zadol`eni".PadLeft(12) & _
                  "Razdo`eni".PadLeft(12) & _
                  "Saldo".PadLeft(12)
        DPrn.PecatiRed(0, wRedica)
        DPrn.PecatiRed(0, "-".PadLeft(67, "-"))

        For i = 0 To wNas2 - 1
            nRow = tbAmb.Rows(i)
            With nRow
                wSif = Konv.ObjVoStr(.Item("sifra_art"))
                wIme = Konv.ObjVoStr(.Item("ImeArt"))
                wVlez = Konv.ObjVoDec(.Item("TekVlez"))
                wIzlez = Konv.ObjVoDec(.Item("TekIzlez"))
            End With
            ' The balance is incoming minus outgoing, for example 40 − 35 = 5. The "###,###,###"
            ' format has no decimals and prints an empty field for a zero value.
            DPrn.PecatiRed(0, (wSif & " " & wIme).PadRight(28).Substring(0, 28) & _
                Format(wVlez, "###,###,###").PadLeft(12) & _
                Format(wIzlez, "###,###,###").PadLeft(12) & _
                Format(wVlez - wIzlez, "###,###,###").PadLeft(12))
        Next i
        DPrn.PecatiRed(0, "-".PadLeft(67, "-"))
    End Sub


    ''' <summary>
    ''' One row per distributor and date. For each row, the cash turnover not covered by invoiced
    ''' sales is compared with the payments to decide whether the distributor owes money or is owed
    ''' money.
    ''' </summary>
    Private Shared Sub DraftIzvDistrZb(ByVal KojIzv As IzvPreglOpst, ByVal dsTek As DataSet)
        'V lista zemame na razlika pomegu fakturi i uplati        
        Dim wDPrn As PrnDraft.DraftPrn
        Dim mPreglIzv As IzvPreglMater
        Dim tbTabela As DataTable
        Dim wAdm As String, wSif As String
        Dim wIme11 As String
        Dim wSmetkaPrn As String = Zemi.SmetkaPrn
        Dim wRazl As Decimal, wGotPromet As Decimal, wUplPromet As Decimal
        Dim wDolz As Decimal, wPobar As Decimal, wDolzi As Decimal, wProdKol As Decimal
        Dim nRow As DataRow, wDatum As String
        Dim wUplFakti As Decimal
        Dim wGotPrometPres As Decimal
        Dim wVkDolz As Decimal, wVkPobar As Decimal, wVkDolzi As Decimal
        Dim wVkProdKol As Decimal, wVkGotPrometPres As Decimal
        Dim i As Integer
        Dim wNas2 As Integer
        Dim wRedica As String, wRedica2 As String
        Dim wPocNaKolFakt As Short = CType(Konv.TxtVoInt16(Zemi.DraftFaktVis), Short)
        Dim wBrNaKopiiFakt As Short = CType(Konv.TxtVoInt16(Zemi.DraftFaktSir), Short)

        wDPrn = New PrnDraft.DraftPrnClass
        'postavi podatoci
        wIme11 = TekParam.ImePret : wAdm = TekParam.AdresaPret

        mPreglIzv = CType(KojIzv, IzvPreglMater)
        wDPrn.PostaviPrinter(wSmetkaPrn, wPocNaKolFakt, wBrNaKopiiFakt)

        wDPrn.PostaviFont("Elt")
        If wIme11.Trim <> "" Then
            wDPrn.PecatiRed(4, wIme11)
        End If
        wDPrn.SkokniRed()
        If wAdm.Trim <> "" Then
            wDPrn.PecatiRed(4, wAdm)
        End If
        wDPrn.PecatiRed(0, "-".PadLeft(79, "-"))
        wDPrn.SkokniRed() : wDPrn.SkokniRed()
        wDPrn.PostaviNeDraftFont(TekProm.fontTek, 12)
        wDPrn.PecatiRed(30, KojIzv.sNslRep)
        wDPrn.PostaviNeDraftFont(TekProm.fontTek, 8)
        wDPrn.PostaviFont("Normal") : wDPrn.SkokniRed() : wDPrn.SkokniRed()
        wDPrn.PecatiRed(0, KojIzv.sKomentar)
        wDPrn.PecatiRed(0, KojIzv.sAvtor)
        wDPrn.SkokniRed()
        wDPrn.PostaviFont("Condensed")

        ' The widths are 35 + 10 + 5 × 13 = 110 characters. The detail rows and the total line are
        ' laid out the same way.
        wRedica = "Distributer".PadRight(35) & _
                   "Datum".PadLeft(10) & _
                    "Got.promet".PadLeft(13) & _
                    "Uplaten".PadLeft(13) & _
                    "Dol`i".PadLeft(13) & _
                    "Promet po".PadLeft(13) & _
                    "Vkupen".PadLeft(13)
        wRedica2 = "{ifra  ime".PadRight(35) & _
                    " ".PadLeft(10) & _
                   "po presmetki".PadLeft(13) & _
                    "promet".PadLeft(13) & _
                    " ".PadLeft(13) & _
                    "fakturi".PadLeft(13) & _
                    "promet".PadLeft(13)
        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))
        wDPrn.PecatiRed(0, wRedica)
        wDPrn.PecatiRed(0, wRedica2)
        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))

        tbTabela = dsTek.Tables(0)
        wNas2 = tbTabela.Rows.Count

        For i = 0 To wNas2 - 1
            nRow = tbTabela.Rows(i)
            With nRow
                ' Cash turnover is reduced by invoiced sales, and payments are subtracted from
                ' that. For example, 1,000 − 300 = 700 and 700 − 600 = 100 owed, while a payment
                ' of 800 gives −100, which counts as owed to the distributor.
                wRazl = Konv.ObjVoDec(.Item("GotPromet")) - _
                    Konv.ObjVoDec(.Item("Prod_Fakt"))
                wUplFakti = Konv.ObjVoDec(.Item("UplatPromet"))
                wDolz = wRazl - wUplFakti
                ' A zero difference goes to the negative branch, where it adds nothing.
                If wDolz > 0 Then
                    wDolzi = wDolz
                Else
                    wPobar = wDolz
                End If
                wProdKol = Konv.ObjVoDec(.Item("Prod_Fakt"))
                wGotPrometPres = Konv.ObjVoDec(.Item("GotPromet"))
                wSif = .Item("Sifra_OE").ToString
                wIme11 = .Item("ImeOrg").ToString
                wDatum = Konv.DateTimeVoDat(Konv.ObjVoStr(.Item("Datum")))

                'vkupno
                wGotPromet += (wRazl)
                wUplPromet += (wUplFakti)
                wVkDolz += wDolz
                wVkProdKol += wProdKol
                wVkGotPrometPres += wGotPrometPres
                wVkDolzi += wDolzi
                wVkPobar += wPobar
                ' Only one of the two amounts is set on each row, so both are cleared here;
                ' otherwise the next row would add this row's value again.
                wDolzi = 0
                wPobar = 0

            End With
            ' The "po presmetki" column shows the difference computed above, while the last column
            ' shows the unreduced cash turnover.
            wRedica = (wSif & " " & wIme11). _
                PadRight(35).Substring(0, 35) & _
                wDatum.PadLeft(10) & _
                Format(wRazl, "##,###0.00").PadLeft(13) & _
                Format(wUplFakti, "#,###,###0.00").PadLeft(13) & _
                Format(wDolz, "#,###,###0.00").PadLeft(13) & _
                Format(wProdKol, "#,###,###0.00").PadLeft(13) & _
                Format(wGotPrometPres, "#,###,###0.00").PadLeft(13)

            wDPrn.PecatiRed(0, wRedica)
        Next i


        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))
        ' The label is padded to 45 (35 + 10) so the totals line up under the five amount columns.
        wRedica = "Vkupno".PadRight(45) & _
            Format(wGotPromet, "#,###,###0.00").PadLeft(13) & _
            Format(wUplPromet, "#,###,###0.00").PadLeft(13) & _
            Format(wVkDolz, "#,###,###0.00").PadLeft(13) & _
            Format(wVkProdKol, "#,###,###0.00").PadLeft(13) & _
            Format(wVkGotPrometPres, "#,###,###0.00").PadLeft(13)
        wDPrn.PecatiRed(0, wRedica)
        wDPrn.PecatiRed(0, "-".PadLeft(136, "-"))

        ' The amount owed to distributors is a sum of negative differences, so it prints as a
        ' negative figure.
        wDPrn.PecatiRed(0, "Vkupno pobaruva: ".PadRight(20) & Format(wVkPobar, "#,###,###0.00").PadLeft(13))
        wDPrn.PecatiRed(0, "Vkupno dol`i: ".PadRight(20) & Format(wVkDolzi, "#,###,###0.00").PadLeft(13))
        wDPrn.ZavrsiPrinter(0, "")
        System.Windows.Forms.Application.DoEvents()
    End Sub


    ''' <summary>
    ''' EkranPrinter selects the output: "P" goes to the printer, and "E" or "G" show the report
    ''' form. All three document keys must be non-empty, or the user gets a message and nothing
    ''' runs.
    ''' </summary>
    Public Shared Sub DvaDokZaedno(ByVal EkranPrinter As String, ByVal SifOrgEd As String,
                               ByVal SifDok As String, ByVal BrDok As String)
        Dim cmUp As New SqlClient.SqlCommand, cmPom1 As New SqlClient.SqlCommand
        Dim wImeRep As String = ""

        Dim wTekNazivReport As String = "crDvaDokZaedno"
        Dim wTekSpRepor As String = "sp_PrikDvaDokZaedno"
        Dim wSifOrgPrim As String = "", wSifZm2 As String = "", wDatDok As String = "", wOpisDok As String = ""
        Dim wDraftDvaDok As String

        wDraftDvaDok = TekParam.ZemiStr("Draft_DvaDokZaedno")

        If SifOrgEd = "" Or SifDok = "" Or BrDok = "" Then
            Msg.Por("MoraOrgSifBrDok") : Exit Sub
        End If
        ' Only an explicit "N" setting turns off the draft print path, so an empty or missing
        ' setting still sends printer output to DraftDvaDokZaedno.
        If EkranPrinter = "P" AndAlso wDraftDvaDok <> "N" Then
            DraftDvaDokZaedno(wTekSpRepor, SifOrgEd, SifDok, BrDok)
            Exit Sub
        End If

        If True Then
            Dim izvP As IzvPreglMater, tbDok As BazaTipDok, tbOrg As BazaOrgEd
            Dim sError As Greski

            Dim strOrgSpecOsnov As String, strOrgSifArt As String
            strOrgSifArt = "" : strOrgSpecOsnov = ""

            tbOrg = New BazaOrgEd
            ' The organisation line is a fallback subtitle, and a description returned by the
            ' procedure replaces it later.
            If tbOrg.Podigni(SifOrgEd, PodigniOpcii.Postoecki, sError) Then
                strOrgSpecOsnov = SifOrgEd + " " + tbOrg.ImeOE + Chr(13) + Chr(10)
            End If

            tbDok = New BazaTipDok
            If tbDok.Podigni(SifDok, PodigniOpcii.Postoecki, sError) Then
                wImeRep = tbDok.ImeDok
            End If

            With cmPom1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = wTekSpRepor

                .Parameters.Clear()

                ' The procedure gets the document twice: once with the given code, and once with
                ' the paired code from ParNaDok under the same organisation and number.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CType(Konv.ObjVoInt(SifOrgEd), Integer)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", CType(Konv.ObjVoInt(SifDok), Integer)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", CType(Konv.ObjVoInt(BrDok), Integer)))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE2", CType(Konv.ObjVoInt(SifOrgEd), Integer)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok2", CType(ParNaDok(SifDok), Integer)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok2", CType(Konv.ObjVoInt(BrDok), Integer)))

                .Parameters.Add(New SqlClient.SqlParameter("@DaliShift", "D"))

                ' Four output parameters return the related organisation, the customer, the
                ' document date and a description. The VarChar outputs need a Size, or SqlClient
                ' rejects the command when it runs.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PRIM", SqlDbType.Int))
                .Parameters("@Sifra_PRIM").Value = System.DBNull.Value
                .Parameters("@Sifra_PRIM").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SqlDbType.VarChar))
                .Parameters("@Sifra_Kup").Size = 15
                .Parameters("@Sifra_Kup").Value = ""
                .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", SqlDbType.DateTime))
                .Parameters("@Datum_Dok").Value = Date.Today
                .Parameters("@Datum_Dok").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Opis", SqlDbType.VarChar))
                .Parameters("@Opis").Size = 50
                .Parameters("@Opis").Value = ""
                .Parameters("@Opis").Direction = ParameterDirection.Output

                ' The command does not open cn itself, so the shared connection must already be
                ' open.
                .ExecuteNonQuery()


                ' Each DBNull output is turned into an empty string, so the Trim checks below
                ' treat a missing value as absent.
                If .Parameters("@Sifra_PRIM").Value Is System.DBNull.Value Then
                    wSifZm2 = ""
                Else
                    wSifZm2 = Konv.ObjVoStr(.Parameters("@Sifra_PRIM").Value)
                End If
                If .Parameters("@Sifra_Kup").Value Is System.DBNull.Value Then
                    wSifOrgPrim = ""
                Else
                    wSifOrgPrim = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value)
                End If
                If .Parameters("@Datum_Dok").Value Is System.DBNull.Value Then
                    wDatDok = ""
                Else
                    wDatDok = Konv.DateTimeVoDat(Konv.ObjVoStr(.Parameters("@Datum_Dok").Value))
                End If

                If .Parameters("@Opis").Value Is System.DBNull.Value Then
                    wOpisDok = ""
                Else
                    wOpisDok = Konv.ObjVoStr(.Parameters("@Opis").Value)
                End If

            End With

            ' The description is assigned rather than appended, so it replaces the organisation
            ' line built earlier. The later parts are appended in this order: related
            ' organisation, customer, then date.
            If wOpisDok.Trim <> "" Then
                strOrgSpecOsnov = wOpisDok + Chr(13) + Chr(10)
            End If

            If wSifZm2.Trim <> "" Then
                tbOrg = New BazaOrgEd
                If tbOrg.Podigni(wSifZm2, PodigniOpcii.Postoecki, sError) Then
                    strOrgSpecOsnov = strOrgSpecOsnov + wSifZm2 + " " + tbOrg.ImeOE + Chr(13) + Chr(10)
                End If
            End If
            If wSifOrgPrim.Trim <> "" Then
                Dim tbOrgPrimar As New BazaKomint
                If tbOrgPrimar.Podigni(wSifOrgPrim, PodigniOpcii.Postoecki, sError) Then
                    strOrgSpecOsnov = strOrgSpecOsnov + wSifOrgPrim + " " + tbOrgPrimar.ImeKup + Chr(13) + Chr(10)
                End If
            End If
            If wDatDok.Trim <> "" Then
                strOrgSpecOsnov = strOrgSpecOsnov + "Datum: " + wDatDok
            End If

            ' The already executed command, with its parameters, is handed to the report through
            ' PostTekRep before Startuvaj.
            izvP = New IzvPreglMater(wTekNazivReport, wTekSpRepor, wImeRep, strOrgSpecOsnov, strOrgSifArt)
            izvP.Text = wImeRep
            izvP.OutPutNa = EkranPrinter
            izvP.PostTekRep(cmPom1)
            izvP.Startuvaj()
            ' The form is shown only for "E" or "G". Any other output value runs the report
            ' without showing it.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then izvP.Show()

        End If
    End Sub

    ''' <summary>
    ''' Maps a document code to its paired code: 60 becomes 80, 61 becomes 81, and any other code is
    ''' increased by one, so "15" becomes 16.
    ''' </summary>
    Private Shared Function ParNaDok(ByVal wSifDok As String) As Integer
        Dim in1 As Integer = Konv.TxtVoInt(wSifDok)

        Select Case in1
            Case 60
                in1 = 80
            Case 61
                in1 = 81
            Case Else
                in1 += 1
        End Select

        Return in1
    End Function

End Class
