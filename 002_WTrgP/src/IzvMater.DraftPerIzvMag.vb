' Prints material-movement and cash-receipt reports on a draft printer, and runs the distributor
' report through a stored procedure. Both print routines follow the same order: pick the printer
' and page size, print the company name and address, print the title, comment and author, print
' the column headings, print the body, then call ZavrsiPrinter. DraftPerIzvMag reads the first
' table of the dataset and prints one line per article, then a totals line. IzvDistrZV builds the
' unit and period captions and executes sp_IzvZaDistrZV once to get its output amount. It then
' gives that same command and the amount to a new IzvPreglMater.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports WTrgP.modPrv
Imports WTrgP.Konv
Imports WTrgP.Zemi
Imports PrnDraft
Partial Public Class IzvMater

    ''' <summary>
    ''' Prints one line per row of dsTek.Tables(0), then a totals line. KojIzv must really be an
    ''' IzvPreglMater, because the CType below throws InvalidCastException for any other
    ''' IzvPreglOpst.
    ''' </summary>
    Private Shared Sub DraftPerIzvMag(ByVal KojIzv As IzvPreglOpst, ByVal dsTek As DataSet)
        Dim sSmetka As String = Zemi.SmetkaPrn
        Dim nRedSlog As Integer
        Dim nSlogovi As Integer
        ' Page height and width come from text settings converted to Int16, and PostaviPrinter
        ' takes them together with the printer account.
        Dim KolonaVid As Short = TxtVoInt16(Zemi.DraftFaktVis)
        Dim KolonaSir As Short = TxtVoInt16(Zemi.DraftFaktSir)
        Dim RedHead1 As String, RedHead2 As String
        Dim RedPodatoci As String
        Dim dtPrn As DraftPrn = New DraftPrn
        Dim sTmpImePret As String = TekParam.ImePret
        Dim sTmpAdresaPret As String = TekParam.AdresaPret
        Dim IzvMag As IzvPreglMater
        Dim dtTabela As DataTable
        Dim drSlog As DataRow
        Dim sNazAr As String, sSifAr As String
        Dim nPocSost As Decimal
        Dim nVlez As Decimal
        Dim nIzlDistr As Decimal, nVratDistr As Decimal, nIzlFaktRep As Decimal
        Dim nVratFakt As Decimal, nIzlZap As Decimal, nKalo As Decimal
        Dim nSaldo As Decimal
        ' Decimal locals start at zero, so each total is a plain running sum over the rows, and a
        ' table with no rows prints all-zero totals.
        Dim nVkPocSost As Decimal
        Dim nVkVlez As Decimal, nVkIzlDistr As Decimal, nVkVratDistr As Decimal, nVkIzlFaktRep As Decimal
        Dim nVkVratFakt As Decimal, nVkIzlZap As Decimal, nVkKalo As Decimal
        Dim nVkSaldo As Decimal
        IzvMag = CType(KojIzv, IzvPreglMater)
        dtPrn.PostaviPrinter(sSmetka, KolonaVid, KolonaSir)
        dtPrn.PostaviFont("Elt")
        ' The name line is skipped when it is blank, but the SkokniRed after it always runs, so
        ' the header keeps the same height.
        If sTmpImePret.Trim <> "" Then
            dtPrn.PecatiRed(4, sTmpImePret)
        End If
        dtPrn.SkokniRed()
        If sTmpAdresaPret.Trim <> "" Then
            dtPrn.PecatiRed(4, sTmpAdresaPret)
        End If

        ' PadLeft(79, "-"c) on a one-character string gives a rule of exactly 79 dashes.
        dtPrn.PecatiRed(0, "-".PadLeft(79, "-"c))
        dtPrn.SkokniRed()
        dtPrn.SkokniRed()

        ' The title is printed at size 12 with a 30-column indent, then the size goes back to 8
        ' before switching to the normal draft font.
        dtPrn.PostaviNeDraftFont(fontTek, 12)
        dtPrn.PecatiRed(30, KojIzv.sNslRep)
        dtPrn.PostaviNeDraftFont(fontTek, 8)
        dtPrn.PostaviFont("Normal")
        dtPrn.SkokniRed()
        dtPrn.SkokniRed()
        dtPrn.PecatiRed(0, KojIzv.sKomentar)
        dtPrn.PecatiRed(0, KojIzv.sAvtor)
        dtPrn.SkokniRed()
        dtPrn.PostaviFont("Condensed")

        '                 1234567890123456789012345678901234567890123456789012345678901234567890123456789012345678  
        '                                 1         2         3         4         5         6         7         8
        If IzvMag.sPrikSost = "D" Then
            'so prethodna sostojba
            RedHead1 = "Artikl".PadRight(30) + "Prethodna".PadLeft(12) + "Vlez".PadLeft(12) + "Izlez po".PadLeft(12) + _
                      "Vrateno od".PadLeft(11) + "Izl.po fakt.".PadLeft(12) + "Vrateno po".PadLeft(11) + _
                      "Zap. izlez".PadLeft(11) + "Kalo".PadLeft(11) + "Saldo".PadLeft(12)
            ' With the previous balance shown, the column widths are
            ' 30+12+12+12+11+12+11+11+11+12, which is 134 characters. The second heading row stops
            ' after the "vo ladno" column because Kalo and Saldo need only one line.
            RedHead2 = " ".PadRight(30) + "sostojba".PadLeft(12) + " ".PadLeft(12) + "distrib.".PadLeft(12) + _
                       "distrib.".PadLeft(11) + "i repr.".PadLeft(12) + "fakturi".PadLeft(11) + "vo ladno".PadLeft(11)
        Else
            'bez prethodna sostojba
            RedHead1 = "Artikl".PadRight(30) + "Vlez".PadLeft(12) + "Izlez po".PadLeft(12) + _
                      "Vrateno od".PadLeft(11) + "Izl.po fakt.".PadLeft(12) + "Vrateno po".PadLeft(11) + _
                      "Zap. izlez".PadLeft(11) + "Kalo".PadLeft(11) + "Saldo".PadLeft(12)
            ' Without the previous balance, the row is 122 characters wide, and the blank
            ' 12-character slot sits under "Vlez".
            RedHead2 = " ".PadRight(30) + " ".PadLeft(12) + "distrib.".PadLeft(12) + _
                       "distrib.".PadLeft(11) + "i repr.".PadLeft(12) + "fakturi".PadLeft(11) + "vo ladno".PadLeft(11)
        End If
        ' The 136-dash rule is wider than either layout, so it covers the 134-character row too.
        dtPrn.PecatiRed(0, "-".PadLeft(136, "-"c))
        dtPrn.PecatiRed(0, RedHead1)
        dtPrn.PecatiRed(0, RedHead2)
        dtPrn.PecatiRed(0, "-".PadLeft(136, "-"c))

        dtTabela = dsTek.Tables(0)
        nSlogovi = dtTabela.Rows.Count()
        ' The loop runs over row indexes 0 to Count-1, so an empty table prints no article lines.
        For nRedSlog = 0 To nSlogovi - 1
            drSlog = dtTabela.Rows(nRedSlog)
            With drSlog
                nVlez = ObjVoDec(.Item("Vlez"))
                nIzlDistr = ObjVoDec(.Item("Izl_Distr"))
                nVratDistr = ObjVoDec(.Item("Vrat_Distr"))
                nIzlFaktRep = ObjVoDec(.Item("Izl_FaktRep"))
                nVratFakt = ObjVoDec(.Item("Vrat_Fakt"))
                nIzlZap = ObjVoDec(.Item("Izl_Zap"))
                nKalo = ObjVoDec(.Item("Kalo"))
                ' PocSost is read and later added to nVkPocSost even when sPrikSost is not "D". It
                ' is only left out of the saldo and the printed line.
                nPocSost = ObjVoDec(.Item("PocSost"))
                ' Example: PocSost 10, Vlez 5, Izl_Distr 3, Vrat_Distr 1, Izl_FaktRep 2, Vrat_Fakt
                ' 0, Izl_Zap 1, Kalo 0.5 gives 10+5-3+1-2+0-1-0.5 = 9.5. The same row without the
                ' previous balance gives -0.5.
                If IzvMag.sPrikSost = "D" Then
                    'so prethodna sostojba
                    nSaldo = nPocSost + nVlez - nIzlDistr + nVratDistr - nIzlFaktRep + nVratFakt - nIzlZap - nKalo
                Else
                    'bez prethodna sostojba
                    nSaldo = nVlez - nIzlDistr + nVratDistr - nIzlFaktRep + nVratFakt - nIzlZap - nKalo
                End If

                sSifAr = .Item("sifra_art").ToString
                sNazAr = .Item("imeart").ToString
                nVkVlez += nVlez
                nVkIzlDistr += nIzlDistr
                nVkVratDistr += nVratDistr
                nVkIzlFaktRep += nIzlFaktRep
                nVkVratFakt += nVratFakt
                nVkIzlZap += nIzlZap
                nVkKalo += nKalo
                ' The total saldo is the sum of the row saldos, so it uses whichever formula the
                ' "D" flag chose.
                nVkSaldo += nSaldo
                nVkPocSost += nPocSost

                ' PadRight(30) makes the code-and-name text at least 30 characters long, so
                ' Substring(0, 30) cannot fail and cuts longer names. For the numbers, PadLeft
                ' only pads and never cuts, so a number wider than its column pushes every later
                ' column right.
                If IzvMag.sPrikSost = "D" Then
                    'so prethodna sostojba
                    RedPodatoci = (sSifAr + " " + sNazAr).PadRight(30).Substring(0, 30) + _
                                  Format(nPocSost, "##,###0.00").PadLeft(12) + _
                                  Format(nVlez, "##,###0.00").PadLeft(12) + _
                                  Format(nIzlDistr, "#,###,###0.00").PadLeft(12) + _
                                  Format(nVratDistr, "#,###,###0.00").PadLeft(11) + _
                                  Format(nIzlFaktRep, "#,###,###0.00").PadLeft(12) + _
                                  Format(nVratFakt, "#,###,###0.00").PadLeft(11) + _
                                  Format(nIzlZap, "#,###,###0.00").PadLeft(11) + _
                                  Format(nKalo, "#,###,###0.00").PadLeft(11) + _
                                  Format(nSaldo, "#,###,###0.00").PadLeft(12)
                Else
                    'bez prethodna sostojba
                    RedPodatoci = (sSifAr + " " + sNazAr).PadRight(30).Substring(0, 30) + _
                                  Format(nVlez, "##,###0.00").PadLeft(12) + _
                                  Format(nIzlDistr, "#,###,###0.00").PadLeft(12) + _
                                  Format(nVratDistr, "#,###,###0.00").PadLeft(11) + _
                                  Format(nIzlFaktRep, "#,###,###0.00").PadLeft(12) + _
                                  Format(nVratFakt, "#,###,###0.00").PadLeft(11) + _
                                  Format(nIzlZap, "#,###,###0.00").PadLeft(11) + _
                                  Format(nKalo, "#,###,###0.00").PadLeft(11) + _
                                  Format(nSaldo, "#,###,###0.00").PadLeft(12)
                End If
                dtPrn.PecatiRed(0, RedPodatoci)
            End With
        Next

        ' The totals line keeps the same column widths as the data lines so the figures line up
        ' under them.
        dtPrn.PecatiRed(0, "-".PadLeft(136, "-"c))
        If IzvMag.sPrikSost = "D" Then
            RedPodatoci = "Vkupno (vrednosno)".PadRight(30) + _
                          Format(nVkPocSost, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkVlez, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkIzlDistr, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkVratDistr, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkIzlFaktRep, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkVratFakt, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkIzlZap, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkKalo, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkSaldo, "#,###,###0.00").PadLeft(12)
        Else
            RedPodatoci = "Vkupno (vrednosno)".PadRight(30) + _
                          Format(nVkVlez, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkIzlDistr, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkVratDistr, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkIzlFaktRep, "#,###,###0.00").PadLeft(12) + _
                          Format(nVkVratFakt, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkIzlZap, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkKalo, "#,###,###0.00").PadLeft(11) + _
                          Format(nVkSaldo, "#,###,###0.00").PadLeft(12)
        End If
        dtPrn.PecatiRed(0, RedPodatoci)

        dtPrn.PecatiRed(0, "-".PadLeft(136, "-"c))
        ' ZavrsiPrinter ends the print job, and DoEvents then lets the form process any pending
        ' window messages.
        dtPrn.ZavrsiPrinter(0, "")
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' SifOrgEd is either a single unit code or a comma-separated list. In the list case the
    ''' caption comes from the group code GOrgEd instead.
    ''' </summary>
    Public Shared Sub IzvDistrZV(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, _
                                 ByVal DatDokDo As String, ByVal GOrgEd As String)
        Dim IzvOp As IzvPreglMater
        Dim cmdSQL As SqlCommand = New SqlCommand
        Dim cmdLista As SqlCommand = New SqlCommand
        Dim sbFil As String = "crIzvDistrZV"
        Dim sbRepSQL As String = "sp_IzvZaDistrZV"
        Dim sbRepName As String = "IZVE[TAJ ZA DISTRIBUTER"
        Dim sbRepOE As String = ""
        Dim sbRepPer As String = ""
        Dim nDadenPromet As Decimal = 0
        Dim oBazaGrOrg As BazaGrOrg
        Dim oBazaOrgEd As BazaOrgEd
        Dim greska As Greski
        ' When Podigni returns False, sbRepOE stays empty and the report is built without a unit
        ' caption.
        If InStr(SifOrgEd, ",") > 0 Then
            oBazaGrOrg = New BazaGrOrg
            If oBazaGrOrg.Podigni(GOrgEd, PodigniOpcii.Postoecki, greska) Then
                sbRepOE = GOrgEd & " " & oBazaGrOrg.ImeGrOrg & ControlChars.NewLine
            End If
        Else
            oBazaOrgEd = New BazaOrgEd
            If oBazaOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, greska) Then
                sbRepOE = SifOrgEd & " " & oBazaOrgEd.ImeOE & ControlChars.NewLine
            End If
        End If
        ' The period caption is built when either date is given. " do ..." and the line break are
        ' added only when the two dates differ, so a one-day period reads "dok. od X".
        If DatDokOd <> "" Or DatDokDo <> "" Then
            sbRepPer = "dok. od " + DateTimeVoDat(DatDokOd)
            If DatDokOd <> DatDokDo Then
                sbRepPer = sbRepPer + " do " + DateTimeVoDat(DatDokDo) + ControlChars.NewLine
            End If
        End If

        With cmdSQL
            ' The command uses the shared connection cn, and ExecuteNonQuery needs that connection
            ' open. The timeout comes from the current options.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sbRepSQL
            .Parameters.Clear()
            ' An empty unit code is sent as NULL rather than as an empty string.
            If SifOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", SifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If

            ' An empty date is sent as NULL, the same way as the unit code, matching the period
            ' text above, which tolerates one empty date.
            .Parameters.Add(New SqlParameter("@Datum_Od", If(DatDokOd <> "", CObj(Convert.ToDateTime(DatDokOd)), DBNull.Value)))
            ' Convert.ToDateTime parses the text with the current culture and throws
            ' FormatException on text it cannot read.
            .Parameters.Add(New SqlParameter("@Datum_Do", If(DatDokDo <> "", CObj(Convert.ToDateTime(DatDokDo)), DBNull.Value)))
            ' The amount is declared as an output Decimal with scale 4. Its value can only be read
            ' after ExecuteNonQuery because its direction is Output.
            .Parameters.Add(New SqlParameter("@Daden_Promet", SqlDbType.Decimal))
            .Parameters("@Daden_Promet").Value = DBNull.Value
            .Parameters("@Daden_Promet").Scale = 4
            .Parameters("@Daden_Promet").Direction = ParameterDirection.Output
            ' The procedure is executed here only to fill @Daden_Promet. The command, with its
            ' parameters still attached, is passed on to PostTekRep below.
            .ExecuteNonQuery()
            ' A NULL output amount becomes 0, so IzvDistr always gets a Decimal.
            If .Parameters("@Daden_Promet").Value Is DBNull.Value Then
                nDadenPromet = 0
            Else
                nDadenPromet = Convert.ToDecimal(.Parameters("@Daden_Promet").Value)
            End If
        End With
        ' The constructor takes the report file name, the procedure name, the title, and the unit
        ' and period captions built above.
        IzvOp = New IzvPreglMater(sbFil, sbRepSQL, sbRepName, sbRepOE, sbRepPer)
        IzvOp.Text = sbRepName
        IzvOp.OutPutNa = EkranPrinter
        IzvOp.PostTekRep(cmdSQL)
        ' IzvDistr gets the output amount from the procedure, and Startuvaj runs after both setup
        ' calls.
        IzvOp.IzvDistr(nDadenPromet, "")
        IzvOp.Startuvaj()
        ' The form is shown only for output "E" or "G". For any other value the report goes only
        ' through Startuvaj.
        If (EkranPrinter = "E" Or EkranPrinter = "G") Then
            IzvOp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Prints the same header block as DraftPerIzvMag, then distributor column headings, today's
    ''' date and two signature lines.
    ''' </summary>
    Private Shared Sub DraftKasaPrimi(ByVal KojIzv As IzvPreglOpst, ByVal dsTek As DataSet)

        Dim sSmetka As String = Zemi.SmetkaPrn
        Dim KolonaVid As Short = TxtVoInt16(Zemi.DraftFaktVis)
        Dim KolonaSir As Short = TxtVoInt16(Zemi.DraftFaktSir)

        Dim RedHead1 As String, RedHead2 As String
        Dim dtPrn As DraftPrn = New DraftPrn
        Dim sTmpImePret As String = TekParam.ImePret
        Dim sTmpAdresaPret As String = TekParam.AdresaPret
        Dim IzvMag As IzvPreglMater

        IzvMag = CType(KojIzv, IzvPreglMater)
        dtPrn.PostaviPrinter(sSmetka, KolonaVid, KolonaSir)
        dtPrn.PostaviFont("Elt")
        If sTmpImePret.Trim <> "" Then
            dtPrn.PecatiRed(4, sTmpImePret)
        End If
        dtPrn.SkokniRed()
        If sTmpAdresaPret.Trim <> "" Then
            dtPrn.PecatiRed(4, sTmpAdresaPret)
        End If

        dtPrn.PecatiRed(0, "-".PadLeft(79, "-"c))
        dtPrn.SkokniRed()
        dtPrn.SkokniRed()

        dtPrn.PostaviNeDraftFont(fontTek, 12)
        dtPrn.PecatiRed(30, KojIzv.sNslRep)
        dtPrn.PostaviFont("Normal")
        dtPrn.SkokniRed()
        dtPrn.SkokniRed()
        dtPrn.PecatiRed(0, KojIzv.sKomentar)
        dtPrn.PecatiRed(0, KojIzv.sAvtor)
        dtPrn.SkokniRed()
        dtPrn.PostaviFont("Condensed")

        '                 1234567890123456789012345678901234567890123456789012345678901234567890123456789012345678  
        '                                 1         2         3         4         5         6         7         8
        RedHead1 = "Distributer".PadRight(35) + "Datum".PadLeft(10) + "Got.promet".PadLeft(13) + _
                  "Uplaten".PadLeft(13) + "Dol`i".PadLeft(13) + "Promet po".PadLeft(13) + _
                  "Vkupen".PadLeft(13)
        ' These headings are 35+10+13*5 = 110 characters wide, under a 136-dash rule.
        RedHead2 = "{ifra  ime".PadRight(35) + " ".PadLeft(10) + "po presmetki".PadLeft(13) + _
                   "promet".PadLeft(13) + " ".PadLeft(13) + "fakturi".PadLeft(13) + _
                   "promet".PadLeft(13)

        dtPrn.PecatiRed(0, "-".PadLeft(136, "-"c))
        dtPrn.PecatiRed(0, RedHead1)
        dtPrn.PecatiRed(0, RedHead2)
        dtPrn.PecatiRed(0, "-".PadLeft(136, "-"c))

        ' Today's date is converted to text by ObjVoStr and printed with a 10-column indent.
        dtPrn.PecatiRed(10, "Datum: " + ObjVoStr(DateTime.Today))
        dtPrn.SkokniRed()
        dtPrn.SkokniRed()
        ' The two underscore runs are spaced so that the "UPLATIL" and "KASIER" captions on the
        ' next line sit under them.
        dtPrn.PecatiRed(10, "___________________                                                       ___________________")
        dtPrn.PecatiRed(10, "      UPLATIL                                                                    KASIER")
        dtPrn.SkokniRed()
        dtPrn.SkokniRed()

        ' The same end sequence as DraftPerIzvMag closes the print job and then yields to the
        ' message loop.
        dtPrn.ZavrsiPrinter(0, "")
        Application.DoEvents()
    End Sub

End Class
