' Builds and launches a customer or supplier specification report by turning SpecKomint2's many
' filter arguments into single-letter codes, readable header text and two stored-procedure
' commands, then handing them to an IzvPreglFin viewer. Header text comes from Podigni lookups on
' code tables and from captions found through IzvIfcKom.NajdiPoleReportIma, with literal text used
' when no caption is found. The main command (sp_Specif_Komint, or sp_Specif_Komint_PovekeBazi
' when a parallel database name is given) and the summary command sp_Specif_Komint_Sum get the
' same filter parameters on the shared connection cn. The viewer is then driven in a fixed order:
' PostTekRep, Opis3456, SpecifKomint, Prikazi, PostSubReport, Startuvaj, and Show for screen
' output.
Partial Public Class IzvFin

    ''' <summary>
    ''' String filter arguments use the empty string to mean "no filter", and each one becomes
    ''' DBNull in both commands. Non-empty dates, the org unit code and the balance bounds go
    ''' through Convert, so text that cannot be parsed throws before the report object exists. Many
    ''' arguments are not used here and are only passed on to IzvPregl.SpecifKomint.
    ''' </summary>
    Public Shared Sub SpecKomint2(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KontraKomint As DaNe, ByVal KomintDo As String, ByVal SifOrgEd As String, ByVal Konta As String, ByVal PodredPoIme As DaNe, ByVal KupDob As KupuvacDobavuvac, ByVal SoTekPromet As DaNe, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal SaldoOd As String, ByVal SaldoDo As String, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal KontraPod2 As DaNe, ByVal ImeOd As String, ByVal ImeDo As String, ByVal ProvIOS As DaNe, ByVal DeviznaSpec As DaNe, ByVal SifraZaZa As String, ByVal Nivo As String, ByVal GSifOrgEd As String, ByVal sCelString As String, ByVal iBrTxt As Integer, ByVal iBrDB As Integer, ByVal dKakovReport As KakovReport, ByVal Pat As String, ByVal TDolziOd As String, ByVal TDolziDo As String, ByVal TPobarOd As String, ByVal TPobarDo As String, ByVal VDolziOd As String, ByVal VDolziDo As String, ByVal VPobarOd As String, ByVal VPobarDo As String, ByVal IKupIDob As DaNe, ByVal ImeParBaza As String, ByVal Zaedno2Bazi As DaNe, ByVal dPodred As Podreduvanje, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal PrikDodSaldo As DaNe, ByVal KomercKako As String, ByVal KojaVal As String, ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal PrvGrpBy As String, ByVal Konto As String, ByVal SamoDevizen As DaNe, ByVal PoOrgEd As DaNe, ByVal KolGroupDinam As String, ByVal Skraten As DaNe, ByVal SaldoRazlO As DaNe, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal Div As String, ByVal SamoKdrugo4 As DaNe, ByVal Pod6 As String, ByVal KontraPod6 As DaNe, ByVal Pod7 As String, ByVal KontraPod7 As DaNe, ByVal PrikPrebPrethProm As DaNe, ByVal PatKomintPat As DaNe)
        ' Holds the detail query for the main report. Select_Command2 is created later for the
        ' summary subreport and is filled with the same parameters.
        Dim Select_Command1 As New SqlClient.SqlCommand
        Dim Select_Command2 As SqlClient.SqlCommand

        ' Report definition name, passed both to the IzvPreglFin constructor and to SpecifKomint.
        Const cSpecifNaziv As String = "crPrSpecKom2"
        ' Stays "sp_Specif_Komint" even when cProcName switches to the multi-database procedure,
        ' so SpecifKomint receives both the fixed name and the one actually run.
        Const cSeparatProc As String = "sp_Specif_Komint"
        ' This is a variable, not a constant, because a non-blank ImeParBaza replaces it with the
        ' multi-database procedure name.
        Dim cProcName As String = "sp_Specif_Komint"

        ' Collects the date-range, route and account lines that become the second header argument
        ' of IzvPreglFin.
        Dim DodPrebProm As String = ""
        ' Sort code passed to SpecifKomint: " " by default, "A" when PodredPoIme is Da.
        Dim Mesto As String = " "
        Dim ImeFirma As String
        ' Despite the name, this collects org unit, group, level and code-range header lines for
        ' the first header argument of IzvPreglFin.
        Dim OrgEdOd As String = ""
        ' Set to "D" from KontraTipKup and sent as @KFTipkup, not as an org-unit flag.
        Dim KontraOrgEdOd As String = ""
        Dim KontraKomintOd As String = ""
        Dim KontraPod1Od As String = ""
        Dim KontraPod2Od As String = ""
        Dim KontraPod3Od As String = ""
        Dim KontraPod4Od As String = ""
        Dim KontraPod5Od As String = ""
        Dim KontraPod6Od As String = ""
        Dim KontraPod7Od As String = ""
        ' Sent unchanged as @DaliPoOrgEd. Nothing in this method changes it from "N".
        Dim PodOd As String = "N"
        ' Applied to IzvPregl.Orientacija before the report is prepared.
        Dim OrientacijaPrint As String = "P"
        ' Collects classification lines Pod1 to Pod5 for the first Opis3456 argument.
        Dim SortString As String = ""
        ' Name and balance range text, passed to SpecifKomint rather than to the header.
        Dim SsKomintOd As String = ""
        ' Holds only the customer-type line; it becomes the second Opis3456 argument.
        Dim DeviznoDela As String = ""
        ' Current and total debit/credit range text, passed to SpecifKomint.
        Dim TekDolzi As String = ""
        Dim KojaValTekst As String = ""
        Dim DivTekst As String = ""
        ' Sent as @PatOdKomintPat: "D" when PatKomintPat is Da, otherwise "N".
        Dim OrientacijaReportPred As String = "N"
        ' Passed to SpecifKomint. It keeps "X" unless a parallel database is named; then it
        ' becomes "D" or "N" from Zaedno2Bazi.
        Dim SaldoIzmedu As String = "X"
        ' Sent as @SamoSoKDrugo4, but only when no parallel database is named, because that slot
        ' is then used by @ParalenliBazi.
        Dim SamoNeIzlezeni As String = "N"
        ' Sort code passed to SpecifKomint: "A" for Podreduvanje.PoIme, "S" for any other value.
        Dim Podred As String = "S"
        ' Always "D" or "N", never NULL, and sent as @IKupIDob in both commands.
        Dim KupDobSoTekPromet As String = "N"
        ' Passed to Prikazi: "P" when PrikPrebPrethProm is Da, otherwise "N".
        Dim PrebijGiDobrite As String = "N"
        ' Receives any error from the Podigni lookups below. It is not inspected, so a failed
        ' lookup just leaves that line out of the header.
        Dim Greska As Greski

        ImeFirma = TekParam.KojaFirma.Trim
        PodOd = "N" ' posebno po org ed da ne
        SamoNeIzlezeni = "N"
        OrientacijaReportPred = "N"

        If PodredPoIme = DaNe.Da Then
            Mesto = "A"
        End If
        ' Each Kontra flag becomes "D" only when Da. Otherwise it stays empty, and the matching
        ' @KF parameter is sent as NULL rather than "N".
        If KontraKomint = DaNe.Da Then
            KontraKomintOd = "D"
        End If
        If KontraPod1 = DaNe.Da Then
            KontraPod1Od = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            KontraPod2Od = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            KontraPod3Od = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            KontraPod4Od = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            KontraPod5Od = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            KontraPod6Od = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            KontraPod7Od = "D"
        End If
        ' KontraTipKup is stored in KontraOrgEdOd and ends up in @KFTipkup.
        If KontraTipKup = DaNe.Da Then
            KontraOrgEdOd = "D"
        End If
        If IKupIDob = DaNe.Da Then
            KupDobSoTekPromet = "D"
        End If
        If dPodred = Podreduvanje.PoIme Then
            Podred = "A"
        End If
        If SamoKdrugo4 = DaNe.Da Then
            SamoNeIzlezeni = "D"
        End If
        If PrikPrebPrethProm = DaNe.Da Then
            PrebijGiDobrite = "P"
        End If
        If PatKomintPat = DaNe.Da Then
            OrientacijaReportPred = "D"
        End If

        ' Used only for caption lookups by key. When a key is not found, each branch below falls
        ' back to a fixed text.
        Dim NovIfc As New IzvIfcKom

        ' Blank or whitespace-only ImeParBaza keeps the single-database procedure. Any other value
        ' switches the procedure, sets SaldoIzmedu, and later sends @ParalenliBazi in place of
        ' @SamoSoKDrugo4.
        If ImeParBaza.Trim <> "" Then
            cProcName = "sp_Specif_Komint_PovekeBazi"
            If Zaedno2Bazi = DaNe.Da Then
                SaldoIzmedu = "D"
            Else
                SaldoIzmedu = "N"
            End If
        End If

        ' Se ureduva dodPrebProm
        Dim NaslovReport As New IzvIfc.PolinjaReport
        ' Either date bound triggers the line, and both halves are always written, so a one-sided
        ' range still passes the empty bound to Konv.DateTimeVoDat. The "kkDo" caption is shared
        ' by the document and order-date ranges.
        If DatDokOd <> "" Or DatDokDo <> "" Then
            If NovIfc.NajdiPoleReportIma("kkDatDokOd", NaslovReport) = True Then
                DodPrebProm = NaslovReport.Tekst & Konv.DateTimeVoDat(DatDokOd)
            Else
                DodPrebProm = "dokumenti od " & Konv.DateTimeVoDat(DatDokOd)
            End If
            If NovIfc.NajdiPoleReportIma("kkDo", NaslovReport) = True Then
                DodPrebProm = DodPrebProm & NaslovReport.Tekst & Konv.DateTimeVoDat(DatDokDo)
            Else
                DodPrebProm = DodPrebProm & " do " & Konv.DateTimeVoDat(DatDokDo)
            End If
        End If
        If DatNalOd <> "" Or DatNalDo <> "" Then
            ' A line break is added only when a document-date line is already present, so order
            ' dates alone start on the first line.
            If DodPrebProm <> "" Then DodPrebProm = DodPrebProm & vbCrLf
            If NovIfc.NajdiPoleReportIma("kkDatNalOd", NaslovReport) = True Then
                DodPrebProm = DodPrebProm & NaslovReport.Tekst & Konv.DateTimeVoDat(DatNalOd)
            Else
                DodPrebProm = DodPrebProm & "nalozi od " & Konv.DateTimeVoDat(DatNalOd)
            End If
            If NovIfc.NajdiPoleReportIma("kkDo", NaslovReport) = True Then
                DodPrebProm = DodPrebProm & NaslovReport.Tekst & Konv.DateTimeVoDat(DatNalDo)
            Else
                DodPrebProm = DodPrebProm & " do " & Konv.DateTimeVoDat(DatNalDo)
            End If
        End If
        ' On a successful route lookup, the code and name are appended. The same route also
        ' appears later in KojaValTekst with its price-type marker, so it shows in two header
        ' blocks.
        If Pat.Trim <> "" Then
            Dim BazaPat As New BazaPatnici
            If BazaPat.Podigni(Pat, PodigniOpcii.Postoecki, Greska) = True Then
                DodPrebProm = DodPrebProm & Pat & " " & BazaPat.Ime & vbCrLf
            End If
        End If
        If Konta <> "" Then
            ' The line break comes before "Konta:". When nothing precedes it, the .Trim at the
            ' IzvPreglFin call removes the leading break.
            DodPrebProm = DodPrebProm & vbCrLf & "Konta: " & Konta
        End If
        ' For header text only, a specific org unit wins over an org unit group. Both values are
        ' still sent independently as @Sifra_OE and @Koi_OE.
        If SifOrgEd <> "" Then
            Dim BirOE As New BazaOrgEd
            If BirOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                OrgEdOd = OrgEdOd & SifOrgEd & " " & BirOE.ImeOE & vbCrLf
            End If
        Else
            If GSifOrgEd <> "" Then
                Dim GBirOE As New BazaGrOrg
                If GBirOE.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                    OrgEdOd = OrgEdOd & GSifOrgEd & " " & GBirOE.ImeGrOrg & vbCrLf
                End If
            End If
        End If
        ' The level line is appended after any org unit or group line, in the same block.
        If Nivo <> "" Then
            Dim BirNivo As New BazaNivo
            If BirNivo.Podigni(Nivo, PodigniOpcii.Postoecki, Greska) = True Then
                OrgEdOd = OrgEdOd & Nivo & " " & BirNivo.ImeNivo & vbCrLf
            End If
        End If

        ' Either bound triggers the code-range line. An empty bound is shown as blank text.
        If KomintOd <> "" Or KomintDo <> "" Then
            OrgEdOd = OrgEdOd & "[ifra od: " & KomintOd & " do " & KomintDo & vbCrLf
        End If
        If ImeOd <> "" Or ImeDo <> "" Then
            SsKomintOd = "Ime od: " & ImeOd & " do " & ImeDo & vbCrLf
        End If
        ' Appended without a line break after the name line. If no name range was given, this
        ' balance line stands alone.
        If SaldoOd <> "" Or SaldoDo <> "" Then
            SsKomintOd = SsKomintOd & "Saldo od: " & SaldoOd & " do " & SaldoDo
        End If
        ' Each range adds a line only when at least one of its bounds is set, in the fixed order
        ' current debit, current credit, total debit, total credit.
        If TDolziOd <> "" Or TDolziDo <> "" Then
            TekDolzi = "Tekovno dol`i od: " & TDolziOd & " do " & TDolziDo & vbCrLf
        End If
        If TPobarOd <> "" Or TPobarDo <> "" Then
            TekDolzi = TekDolzi & "Tekovno pobaruva od: " & TPobarOd & " do " & TPobarDo & vbCrLf
        End If
        If VDolziOd <> "" Or VDolziDo <> "" Then
            TekDolzi = TekDolzi & "Vkupno dol`i od: " & VDolziOd & " do " & VDolziDo & vbCrLf
        End If
        If VPobarOd <> "" Or VPobarDo <> "" Then
            TekDolzi = TekDolzi & "Vkupno pobaruva od: " & VPobarOd & " do " & VPobarDo
        End If

        ' Pod1 to Pod5 share one pattern: a normal filter shows code and name, and a Kontra filter
        ' adds the "kkBez" caption or "bez " in front. A code that Podigni cannot find adds
        ' nothing. Pod1 is the first writer, so both branches start from an empty SortString.
        If Pod1 <> "" Then
            Dim TipKlas As New BazaKDrugo1
            If TipKlas.Podigni(Pod1, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod1 = DaNe.Ne Then
                    SortString = Pod1 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        SortString = SortString & NaslovReport.Tekst & Pod1 & " " & TipKlas.Ime & vbCrLf
                    Else
                        SortString = SortString & "bez " & Pod1 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If
        ' Same pattern as Pod1, appending to SortString in order after it.
        If Pod2 <> "" Then
            Dim TipKlas As New BazaKDrugo2
            If TipKlas.Podigni(Pod2, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod2 = DaNe.Ne Then
                    SortString = SortString & Pod2 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        SortString = SortString & NaslovReport.Tekst & Pod2 & " " & TipKlas.Ime & vbCrLf
                    Else
                        SortString = SortString & "bez " & Pod2 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If
        If Pod3 <> "" Then
            Dim TipKlas As New BazaKDrugo3
            If TipKlas.Podigni(Pod3, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod3 = DaNe.Ne Then
                    SortString = SortString & Pod3 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        SortString = SortString & NaslovReport.Tekst & Pod3 & " " & TipKlas.Ime & vbCrLf
                    Else
                        SortString = SortString & "bez " & Pod3 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If
        ' Same pattern, using BazaKDrugo4.
        If Pod4 <> "" Then
            Dim TipKlas As New BazaKDrugo4
            If TipKlas.Podigni(Pod4, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod4 = DaNe.Ne Then
                    SortString = SortString & Pod4 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        SortString = SortString & NaslovReport.Tekst & Pod4 & " " & TipKlas.Ime & vbCrLf
                    Else
                        SortString = SortString & "bez " & Pod4 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If
        ' Last classification that goes into SortString. Pod6 and Pod7 go into DivTekst instead.
        If Pod5 <> "" Then
            Dim TipKlas As New BazaKDrugo5
            If TipKlas.Podigni(Pod5, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod5 = DaNe.Ne Then
                    SortString = SortString & Pod5 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        SortString = SortString & NaslovReport.Tekst & Pod5 & " " & TipKlas.Ime & vbCrLf
                    Else
                        SortString = SortString & "bez " & Pod5 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If

        ' The customer type is shown as the raw code, with no lookup and no trailing line break,
        ' because it is the only content of DeviznoDela.
        If TipKup <> "" Then
            If KontraTipKup = DaNe.Ne Then
                DeviznoDela = DeviznoDela & "Tip na kupuav~: " & TipKup
            Else
                If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                    DeviznoDela = DeviznoDela & NaslovReport.Tekst & TipKup
                Else
                    DeviznoDela = DeviznoDela & "bez " & TipKup
                End If
            End If
        End If
        ' In this method KojaVal only affects header text. It is not sent to either stored
        ' procedure.
        If KojaVal <> "" Then
            Dim BaziVaj As New BazaValuti
            If BaziVaj.Podigni(KojaVal, PodigniOpcii.Postoecki, Greska) = True Then
                KojaValTekst = KojaVal & " " & BaziVaj.ImeVal & vbCrLf
            End If
        End If
        ' The price-type marker is " (I)" only when KomercKako is exactly "I". Any other value,
        ' including empty, gives " (T)".
        If Pat <> "" Then
            Dim Pati As New BazaPatnici
            Dim tipcena As String
            If Pati.Podigni(Pat, PodigniOpcii.Postoecki, Greska) = True Then
                If KomercKako = "I" Then
                    tipcena = " (I)"
                Else
                    tipcena = " (T)"
                End If
                KojaValTekst = KojaValTekst & Pat & " " & Pati.Ime & tipcena & vbCrLf
            End If
        End If
        ' The division line starts DivTekst, so Pod6 and Pod7 lines follow it in the fourth
        ' Opis3456 block.
        If Div <> "" Then
            Dim Divizija As New BazaDivizii
            If Divizija.Podigni(Div, PodigniOpcii.Postoecki, Greska) = True Then
                DivTekst = Div & " " & Divizija.Ime & vbCrLf
            End If
        End If

        ' Same Kontra/"bez" pattern as Pod1, but appending to DivTekst.
        If Pod6 <> "" Then
            Dim TipKlas As New BazaKDrugo6
            If TipKlas.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod6 = DaNe.Ne Then
                    DivTekst = DivTekst & Pod6 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        DivTekst = DivTekst & NaslovReport.Tekst & Pod6 & " " & TipKlas.Ime & vbCrLf
                    Else
                        DivTekst = DivTekst & "bez " & Pod6 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If
        ' Same pattern as Pod6, appending after it.
        If Pod7 <> "" Then
            Dim TipKlas As New BazaKDrugo7
            If TipKlas.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod7 = DaNe.Ne Then
                    DivTekst = DivTekst & Pod7 & " " & TipKlas.Ime & vbCrLf
                Else
                    If NovIfc.NajdiPoleReportIma("kkBez", NaslovReport) = True Then
                        DivTekst = DivTekst & NaslovReport.Tekst & Pod7 & " " & TipKlas.Ime & vbCrLf
                    Else
                        DivTekst = DivTekst & "bez " & Pod7 & " " & TipKlas.Ime & vbCrLf
                    End If
                End If
            End If
        End If

        ' ------------------------------ PARAMETRI ------------------------------
        Dim ImeReport As String
        ' Sent as @Sifra_Za: Kupuvac gives "1", Dobavuvac gives "2", and any other
        ' KupuvacDobavuvac value gives "0" together with the combined title.
        Dim SifraZa As String

        If KupDob = KupuvacDobavuvac.Kupuvac Then
            ImeReport = "SPECIFIKACIJA NA KUPUVA^I"
            SifraZa = "1"
        ElseIf KupDob = KupuvacDobavuvac.Dobavuvac Then
            ImeReport = "SPECIFIKACIJA NA DOBAVUVA^I"
            SifraZa = "2"
        Else
            ImeReport = "SPECIFIKACIJA NA KOMINTENTI kako kupuva~ i kako dobavuva~ "
            SifraZa = "0"
        End If

        ' Both commands use the shared connection cn and the large timeout TekOpc.TimeOutGolem.
        ' With CommandType.StoredProcedure, SqlClient matches parameters by name, so each name
        ' must match a parameter of the procedure.
        With Select_Command1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem

            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = cProcName

            ' Parametri za WHERE mestoto
            If SifraZa = "" Then
                ' Throughout this block, an empty argument is sent as DBNull.Value and a filled
                ' one as a typed value.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifraZa))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture. Text in another date format
                ' throws FormatException here.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If KomintOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KomintOd))
            End If
            If KomintDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The org unit code must be numeric because of Convert.ToInt32, while the group
                ' code in @Koi_OE is sent as text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            End If
            If Konta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", Konta))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If KoiRegioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", KoiRegioni))
            End If
            If SaldoOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Od", DBNull.Value))
            Else
                ' Balance bounds are parsed with Convert.ToDecimal in the current culture, while
                ' the header shows the raw text typed by the user.
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Od", Convert.ToDecimal(SaldoOd)))
            End If
            If SaldoDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Do", Convert.ToDecimal(SaldoDo)))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                ' The classification codes are converted for the query through Konv.TxtVoInt16,
                ' but the header lines above use the original text.
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If

            ' Kontra parametri
            If KontraPod1Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", KontraPod1Od))
            End If
            If KontraPod2Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", KontraPod2Od))
            End If
            If KontraPod3Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", KontraPod3Od))
            End If
            If KontraPod4Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", KontraPod4Od))
            End If
            If KontraPod5Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", KontraPod5Od))
            End If
            If KontraPod6Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", KontraPod6Od))
            End If
            If KontraPod7Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", KontraPod7Od))
            End If
            If KontraOrgEdOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFTipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFTipkup", KontraOrgEdOd))
            End If
            If KontraKomintOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Kup_Od", KontraKomintOd))
            End If
            ' End of Kontra parametri

            If ImeOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Od", ImeOd))
            End If
            If ImeDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Do", ImeDo))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@ProveriIOS", DBNull.Value))

            If Nivo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' These two are always sent with a value, never NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@IKupIDob", KupDobSoTekPromet))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliPoOrgEd", PodOd))
            ' The procedure named in cProcName decides which of these two parameters is expected,
            ' so this branch must stay in step with the procedure switch above.
            If ImeParBaza.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ImeParBaza))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@SamoSoKDrugo4", SamoNeIzlezeni))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                ' Route and division codes use Konv.ObjVoInt rather than Convert, unlike the org
                ' unit code.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' Sent as-is, so an empty KomercKako goes as an empty string, not NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
            If Div = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@PatOdKomintPat", OrientacijaReportPred))
        End With

        ' make the report instance
        Dim IzvPregl As New IzvPreglFin(cSpecifNaziv, cSeparatProc, ImeReport, OrgEdOd.Trim, DodPrebProm.Trim)

        ' These viewer fields are set before PostTekRep and the later calls that run the report.
        IzvPregl.gKupuvacDobavuvac = KupDob
        IzvPregl.gSifraOe = SifOrgEd
        ' gKto takes the single Konto argument. The Konta list drives the @KoiKta filter instead.
        IzvPregl.gKto = Konto
        IzvPregl.gSaldoOd = SaldoOd
        IzvPregl.gSaldoDo = SaldoDo

        IzvPregl.Text = ImeReport
        ' EkranPrinter also decides at the end whether the form is shown.
        IzvPregl.OutPutNa = EkranPrinter

        Dim RedBroj As String

        ' Orientation must be set before PostTekRep and SpecifKomint prepare the report.
        IzvPregl.Orientacija = OrientacijaPrint
        ' The main command is handed over before SpecifKomint, which gets the procedure names and
        ' all display filters.
        IzvPregl.PostTekRep(Select_Command1)
        ' The four trimmed blocks are classifications, customer type, currency/route, and division
        ' with Pod6/Pod7.
        IzvPregl.Opis3456(SortString.Trim, DeviznoDela.Trim, KojaValTekst.Trim, DivTekst.Trim)
        IzvPregl.SpecifKomint(Mesto, RedBroj, SifraZa, SifraZaZa, sCelString, iBrTxt, iBrDB, DeviznaSpec, cProcName, dKakovReport, TDolziOd, TDolziDo, TPobarOd, TPobarDo, VDolziOd, VDolziDo, VPobarOd, VPobarDo, SaldoOd, SaldoDo, SsKomintOd, TekDolzi, cSpecifNaziv, SaldoIzmedu, cSeparatProc, Podred, PrvGrpBy, PrikDodSaldo, SoTekPromet, KoiGradovi, KoiRegioni, SaldoRazlO)
        ' Prikazi receives "P" when prior-period offsetting is requested, otherwise "N".
        IzvPregl.Prikazi(PrebijGiDobrite)

        ' The summary command repeats the main command's parameter list name for name, so any
        ' filter added to or changed in one command must be mirrored here.
        Select_Command2 = New SqlClient.SqlCommand
        With Select_Command2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem

            .CommandType = CommandType.StoredProcedure
            ' The summary procedure name is fixed. With a parallel database it still runs
            ' sp_Specif_Komint_Sum, which then receives @ParalenliBazi.
            .CommandText = "sp_Specif_Komint_Sum"
            .Parameters.Clear()
            ' Parametri za WHERE mestoto
            If SifraZa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifraZa))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If KomintOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KomintOd))
            End If
            If KomintDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            End If
            If Konta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", Konta))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If KoiRegioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", KoiRegioni))
            End If
            If SaldoOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Od", Convert.ToDecimal(SaldoOd)))
            End If
            If SaldoDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Saldo_Do", Convert.ToDecimal(SaldoDo)))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If

            ' Kontra parametri
            If KontraPod1Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", KontraPod1Od))
            End If
            If KontraPod2Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", KontraPod2Od))
            End If
            If KontraPod3Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", KontraPod3Od))
            End If
            If KontraPod4Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", KontraPod4Od))
            End If
            If KontraPod5Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", KontraPod5Od))
            End If
            If KontraPod6Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", KontraPod6Od))
            End If
            If KontraPod7Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", KontraPod7Od))
            End If
            If KontraOrgEdOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFTipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFTipkup", KontraOrgEdOd))
            End If
            If KontraKomintOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Kup_Od", KontraKomintOd))
            End If
            ' End of Kontra parametri

            If ImeOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Od", ImeOd))
            End If
            If ImeDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Do", ImeDo))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@ProveriIOS", DBNull.Value))

            If Nivo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@IKupIDob", KupDobSoTekPromet))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliPoOrgEd", PodOd))
            ' Same switch as the main command, so the summary procedure also receives one of
            ' @ParalenliBazi or @SamoSoKDrugo4, never both.
            If ImeParBaza.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ImeParBaza))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@SamoSoKDrugo4", SamoNeIzlezeni))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
            If Div = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@PatOdKomintPat", OrientacijaReportPred))
        End With
        ' The summary is attached after Prikazi and before Startuvaj, under the same name as its
        ' procedure.
        IzvPregl.PostSubReport(Select_Command2, "sp_Specif_Komint_Sum")

        ' Startuvaj is given the viewer's own gFiltTab.
        IzvPregl.Startuvaj(IzvPregl.gFiltTab)

        ' Only the "E" and "G" outputs show the viewer form here. Any other EkranPrinter value
        ' leaves it hidden.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPregl.Show()
        End If
    End Sub

End Class
