' Runs the financial-document analysis for one chosen report. It turns the filter arguments into
' three header texts and a stored-procedure parameter list, then executes the procedure on the
' shared connection and reads back a one-character output flag. That flag and the report kind
' choose the report layout and the page orientation. An IzvPreglFin window is built from the
' layout, procedure name, title and headers, handed the executed command, started, and shown only
' for the "E" and "G" outputs. Most filters follow one rule: an empty string means no filter and
' is sent to the database as NULL.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class IzvFin

    Public Shared Sub AnalFinDok(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal TipNal As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal Kto As String, ByVal Komint As String, ByVal KontraKomint As DaNe, ByVal TipKom As SpecTipKomint, ByVal KojReport As KakovReport, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal Kontrapod2 As DaNe, ByVal BezExt As DaNe, ByVal KomintDo As String, ByVal ImeOd As String, ByVal ImeDo As String, ByVal Nivo As String, ByVal KFNivo As DaNe, ByVal Pat As String, ByVal TipDok As String, ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal Pod3 As String, ByVal KontraPod3 As DaNe, ByVal Pod4 As String, ByVal KontraPod4 As DaNe, ByVal Pod5 As String, ByVal KontraPod5 As DaNe, ByVal SifTip As String, ByVal PrikDDV As DaNe, ByVal SifDiv As String, ByVal NemaDiv As DaNe, ByVal KomercKako As String, ByVal Stavki As DaNe)
        Dim Kriterium As String
        Dim KomCdM As New SqlCommand
        ' pStoredProc is the procedure actually executed, while pStored is the name given to the
        ' report object; for the PoKomintent report they can end up different.
        Dim pIzgledRep As String, pStoredProc As String, pOrientacija As String, pTitle As String, pStored As String
        Dim DaliDev As String
        Dim Slog As IzvPreglFin
        Dim TipNaKup As New KupuvacDobavuvac
        Dim pSelect2 As String
        Dim pSifTipNal As String
        Dim Greska As Greski
        ' Each pKontra value stays "" unless its matching Kontra flag is Da, in which case it
        ' becomes "D"; "" is later sent as NULL.
        Dim pKontra As String, pKontra1 As String, pKontra2 As String, pKontra3 As String, pKontra4 As String, pKontra5 As String, pKontraTip As String
        ' HemNemaOE collects the org-unit and date-range header lines. nBezExtBr starts at "N" and
        ' is only ever set to "D".
        Dim HemNemaOE As String, nBezExtBr As String
        Dim pOrgEd As BazaOrgEd
        Dim pSoStavki As String
        Dim pTip As BazaTipNal, pPat As BazaPatnici, pAnal As BazaAnal, pKup As BazaKomint, pDiv As BazaDivizii

        pIzgledRep = "crPrAnalFinDok"
        pStored = "sp_Anal_FinDok"

        pTitle = UCase(resOpisi.GetStrRob("rt-analfindok"))
        Kriterium = ""
        HemNemaOE = ""
        ' This default is always overwritten by the TipKom branch further down.
        pSifTipNal = "1"
        pSelect2 = ""
        pKontra = ""
        pKontraTip = ""
        pKontra1 = ""
        pKontra2 = ""
        pKontra3 = ""
        pKontra4 = ""
        pKontra5 = ""
        nBezExtBr = "N"
        TipNaKup = KupuvacDobavuvac.Kupuvac
        ' DaliDev stays "N" until the procedure's @DaliDev output replaces it.
        DaliDev = "N"
        pOrientacija = "P"
        pSoStavki = "N"
        Dim PokNemaDiv As String = "N"
        Dim PrikEDDV As String = "N"

        ' The enum flags are translated into the "D" strings that the procedure parameters and
        ' report calls expect.
        If KontraKomint = DaNe.Da Then pKontra = "D"
        If KontraPod1 = DaNe.Da Then pKontra1 = "D"
        If Kontrapod2 = DaNe.Da Then pKontra2 = "D"
        If KontraPod3 = DaNe.Da Then pKontra3 = "D"
        If KontraPod4 = DaNe.Da Then pKontra4 = "D"
        If KontraPod5 = DaNe.Da Then pKontra5 = "D"
        If KontraTipKup = DaNe.Da Then pKontraTip = "D"
        If BezExt = DaNe.Da Then nBezExtBr = "D"
        ' TipNaKup keeps its Kupuvac default for every TipKom except Dobavuvac.
        If TipKom = SpecTipKomint.Dobavuvac Then TipNaKup = KupuvacDobavuvac.Dobavuvac
        If PrikDDV = DaNe.Da Then PrikEDDV = "D"
        If NemaDiv = DaNe.Da Then PokNemaDiv = "D"
        If Stavki = DaNe.Da Then pSoStavki = "D"

        ' An explicit SifOrgEd wins over KoiOE. Its header line is added only when Podigni finds
        ' the unit. Without SifOrgEd, KojaGOrgEd is shown in preference to the raw KoiOE value,
        ' unless KojaGOrgEd is blank.
        If SifOrgEd <> "" Then
            pOrgEd = New BazaOrgEd
            If pOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                HemNemaOE = SifOrgEd & " " & pOrgEd.ImeOE & vbNewLine
            End If
        ElseIf KoiOE <> "" Then
            If KojaGOrgEd.Trim <> "" Then
                HemNemaOE = KojaGOrgEd & vbNewLine
            Else
                HemNemaOE = KoiOE & vbNewLine
            End If
        End If
        ' A date range is printed if either bound is given, so a one-sided range shows an empty
        ' bound.
        If DatDokOd <> "" Or DatDokDo <> "" Then HemNemaOE = HemNemaOE & resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbNewLine

        ' This line gets no trailing newline, and nothing is appended to HemNemaOE after it.
        If DatNalOd <> "" Or DatNalDo <> "" Then HemNemaOE = HemNemaOE & resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)


        ' Kriterium is assigned here rather than appended to, which is valid because it is still
        ' "" at this point.
        If TipDok <> "" Then
            Kriterium = resOpisi.GetStrRob("p-tipdok") & TipDok & vbNewLine
        End If

        ' The order-type name appears in the header only when the lookup succeeds. The numeric
        ' code is sent to the database either way.
        If TipNal <> "" Then
            pTip = New BazaTipNal
            If pTip.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                Kriterium = Kriterium & resOpisi.GetStrRob("p-tipnal") & TipNal & " " & pTip.ImeNal & vbNewLine
            End If
        End If

        ' Example: BrNalOd "5" and BrNalDo "" give a header with an empty upper bound. Below, they
        ' become @Broj_Nal_Od = 5 and @Broj_Nal_Do = NULL.
        If BrNalOd <> "" Or BrNalDo <> "" Then Kriterium = Kriterium & resOpisi.GetStrRob("p-nal_od") & BrNalOd & resOpisi.GetStrRob("p-do") & BrNalDo & vbNewLine


        ' Pat.Trim requires Pat to be non-Nothing, because calling Trim on Nothing throws.
        ' KomercKako is shown in parentheses beside the name.
        If Pat.Trim <> "" Then
            pPat = New BazaPatnici
            If pPat.Podigni(Pat, PodigniOpcii.Postoecki, Greska) Then
                Kriterium = Kriterium & Pat & " " & pPat.Ime & "(" & KomercKako & ")"
            End If

        End If

        ' pSelect2 is the third header block. It is passed to Slog.AnalFinDok instead of the
        ' constructor.
        If BrDokOd <> "" Or BrDokDo <> "" Then pSelect2 = pSelect2 & resOpisi.GetStrRob("p-dok_od") & BrDokOd & resOpisi.GetStrRob("p-do") & BrDokDo & vbNewLine
        If Kto <> "" Then
            pAnal = New BazaAnal
            If pAnal.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then pSelect2 = pSelect2 & Kto & " " & pAnal.ImeAnal & vbNewLine
        End If

        ' Komint serves both as the header lookup and as the lower bound @Sifra_Kup_Od; KomintDo
        ' supplies the upper bound.
        If Komint <> "" Then
            pKup = New BazaKomint
            If pKup.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then pSelect2 = pSelect2 & Komint & " " & pKup.ImeKup & vbNewLine
        End If

        ' TipKom sets both a header label and the @Sifra_Za code. Kupuvac gives "1", Dobavuvac
        ' gives "2" and InterenDokument gives "9". Any other value gives "", which is sent as
        ' NULL.
        If TipKom = SpecTipKomint.Kupuvac Then
            pSelect2 = pSelect2 & resOpisi.GetStrRob("p-tipkup") & "KUPUVA^"
            pSifTipNal = "1"
        ElseIf TipKom = SpecTipKomint.Dobavuvac Then
            pSelect2 = pSelect2 & resOpisi.GetStrRob("p-tipkup") & "DOBAVUVA^"
            pSifTipNal = "2"
        ElseIf TipKom = SpecTipKomint.InterenDokument Then
            pSelect2 = pSelect2 & resOpisi.GetStrRob("p-tipkup") & "INTEREN DOKUMENT"
            pSifTipNal = "9"
        Else
            pSifTipNal = ""
        End If

        ' The division line starts with its own newline because the TipKom labels above end
        ' without one.
        If SifDiv <> "" Then
            pDiv = New BazaDivizii
            If pDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, Greska) Then pSelect2 = pSelect2 & vbNewLine & SifDiv & " " & pDiv.Ime
        End If
        pStoredProc = pStored

        ' The per-customer procedure is executed only for screen output "G" with the PoKomintent
        ' report. Every other combination executes sp_Anal_FinDok.
        If EkranPrinter = "G" Then
            If KojReport = KakovReport.PoKomintent Then
                pStoredProc = "sp_Anal_FinDok_Komint"
            End If
        End If

        With KomCdM
            ' The command runs on the shared connection cn with the long timeout from TekOpc.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = pStoredProc

            ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric or out-of-range text, so
            ' non-empty numeric filters must already hold valid digits.
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt16(TipNal)))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", TipDok))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If

            If BrNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If

            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If

            ' Convert.ToDateTime parses with the current culture, so date strings must match that
            ' culture's format.
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", Komint))
            End If

            If KomintDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If


            ' pSifTipNal comes from the TipKom branch, not from TipNal; TipNal feeds @Sifra_Nal.
            If pSifTipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", pSifTipNal))
            End If

            ' The Pod filters use the Konv helper for conversion, unlike the Convert calls used
            ' above.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If


            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            ' Each KF parameter is "D" when its Kontra flag was set and NULL otherwise.
            If pKontra1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", pKontra1))
            End If

            If pKontra2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", pKontra2))
            End If

            If pKontra3 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", pKontra3))
            End If

            If pKontra4 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", pKontra4))
            End If

            If pKontra5 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", pKontra5))
            End If

            If pKontraTip = "" Then
                .Parameters.Add(New SqlParameter("@KFTipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFTipkup", pKontraTip))
            End If

            If pKontra = "" Then
                .Parameters.Add(New SqlParameter("@KFSifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Kup", pKontra))
            End If

            ' nBezExtBr is never empty, so @SamoBezExtBr always receives "N" or "D".
            If nBezExtBr = "" Then
                .Parameters.Add(New SqlParameter("@SamoBezExtBr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SamoBezExtBr", nBezExtBr))
            End If

            If ImeOd = "" Then
                .Parameters.Add(New SqlParameter("@Ime_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Ime_Kup_Od", ImeOd))
            End If

            If ImeDo = "" Then
                .Parameters.Add(New SqlParameter("@Ime_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Ime_Kup_Do", ImeDo))
            End If

            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' KFNivo maps to "D" or NULL directly, without an intermediate string.
            If KFNivo = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If


            ' These two parameters are sent as given, without the NULL rule. PokNemaDiv is "N" or
            ' "D".
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlParameter("@NemaDivizija", PokNemaDiv))

            ' IIf evaluates both branches, so Konv.ObjVoInt(SifDiv) runs even when SifDiv is "".
            ' Only the selected value is sent, and with Option Strict Off the Object result is
            ' accepted.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))

            ' @DaliDev is a Char(1) output parameter that the procedure fills. Its value is read
            ' back after execution.
            .Parameters.Add(New SqlParameter("@DaliDev", SqlDbType.Char, 1))
            .Parameters("@DaliDev").Value = ""
            .Parameters("@DaliDev").Direction = ParameterDirection.Output

            ' @SoStavki exists only in the same G plus PoKomintent case that selected
            ' sp_Anal_FinDok_Komint, and only when Stavki is Da.
            If EkranPrinter = "G" Then
                If KojReport = KakovReport.PoKomintent Then
                    If Stavki = DaNe.Da Then
                        .Parameters.Add(New SqlParameter("@SoStavki", "D"))
                    End If
                End If
            End If

            ' There is no handler here, so a failure in the procedure propagates to the caller
            ' before any report window is built.
            .ExecuteNonQuery()
            ' If the procedure returns "D", the Detalen, PoPodelba1 and PoOrgEd layouts switch to
            ' landscape. The flag is also forwarded to Slog.AnalFinDok.
            DaliDev = Konv.ObjVoStr(.Parameters("@DaliDev").Value)

        End With

        ' Every report kind listed here sets its own layout. A kind not listed keeps the initial
        ' crPrAnalFinDok layout and portrait orientation.
        If KojReport = KakovReport.Detalen Then
            pIzgledRep = "crPrAnalFinDok"
            If DaliDev = "D" Then
                pOrientacija = "L"
            End If

        ElseIf KojReport = KakovReport.PoPodelba1 Then
            pIzgledRep = "crPrAnalFinDokKDrugo1"
            If DaliDev = "D" Then
                pOrientacija = "L"
            End If

        ElseIf KojReport = KakovReport.PoDen Then
            pIzgledRep = "crPrDenAnalFinDok"
        ElseIf KojReport = KakovReport.PoKomintent Then
            ' The procedure has already been executed, so changing pStored here only affects the
            ' name handed to IzvPreglFin. With Stavki set, that name is the _St variant.
            pIzgledRep = "crPrKomAnalFinDok"
            If EkranPrinter = "G" Then
                If Stavki = DaNe.Da Then
                    pStored = "sp_Anal_FinDok_Komint_St"
                Else
                    pStored = "sp_Anal_FinDok_Komint"
                End If
            End If

        ElseIf KojReport = KakovReport.PoDenIPoKomintent Then
            pIzgledRep = "crPrDenKomAnalFinDok"

        ElseIf KojReport = KakovReport.ZbirPoDatum Then
            pIzgledRep = "crAnFinDokPoDatum"

        ElseIf KojReport = KakovReport.ZbirPoNalozi Then
            pIzgledRep = "crAnFinDokPoNal"

        ElseIf KojReport = KakovReport.PoOrgEd Then
            pIzgledRep = "crPrAnalFinDokOE"
            If DaliDev = "D" Then
                pOrientacija = "L"
            End If

        End If

        ' Trim removes the trailing newline that most header lines leave, along with surrounding
        ' spaces.
        Slog = New IzvPreglFin(pIzgledRep, pStored, pTitle, HemNemaOE.Trim, Kriterium.Trim)
        With Slog
            .gSifraOe = SifOrgEd
            .gKupuvacDobavuvac = TipNaKup
            .Text = pTitle
            .OutPutNa = EkranPrinter
            .Orientacija = pOrientacija
            ' The report receives the command after execution, so its parameter values and the
            ' @DaliDev output are already set.
            .PostTekRep(KomCdM)
            .AnalFinDok(pSelect2, DaliDev, PrikEDDV)
            ' Gotovina is called only for the PoOrgEd, PoKomintent and PoDenIPoKomintent reports,
            ' with pSoStavki set to "D" or "N" from the Stavki flag.
            If KojReport = KakovReport.PoOrgEd Or KojReport = KakovReport.PoKomintent Or KojReport = KakovReport.PoDenIPoKomintent Then
                .Gotovina(pSoStavki)
            End If
            ' Startuvaj comes after all of the Slog setup calls above.
            .Startuvaj()
        End With

        ' Only the "E" and "G" outputs open the window. Any other EkranPrinter value stops after
        ' Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Slog.Show()

    End Sub

End Class
