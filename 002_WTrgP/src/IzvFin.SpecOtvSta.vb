' Builds and runs the open-items specification report. Filter arguments become one-letter "D"/"N"
' flags or DBNull, and code lookups become two description texts, Tekst and DFO. A
' stored-procedure SqlCommand on the shared connection cn is filled with these parameters and
' handed to an IzvPreglFin report with its layout, title and descriptions. The order matters:
' every parameter is added before PostTekRep receives cmd, and PopolniOpisi runs before its array
' is assigned to FlaOpisi. Startuvaj comes only after SpecOtvSta and SpecOtvSta2 have configured
' the report.
Imports System.Data
Imports System.Data.SqlClient
Imports WTrg.Mk
Imports WTrg.Br

Partial Public Class IzvFin

    ''' <summary>
    ''' An empty string means "no filter" for nearly every text argument and is sent as DBNull. DaNe
    ''' arguments become "D"/"N" letters. SifOrged, Pod1, Pod2 and Komerc go through
    ''' Convert.ToInt32, and the date arguments go through Convert.ToDateTime, so non-numeric or
    ''' unparsable text throws before the report object is created.
    ''' </summary>
    Public Shared Sub SpecOtvSta(ByVal EkranPrinter As String, _
        ByVal Podred As PodreduvanjeArtikli, _
        ByVal Konta As String, _
        ByVal KomintOd As String, _
        ByVal KontraKomint As DaNe, _
        ByVal KomintDo As String, _
        ByVal SifOrged As String, _
        ByVal KoiOE As String, _
        ByVal DatFraOd As String, _
        ByVal DatFraDo As String, _
        ByVal DatUplOd As String, _
        ByVal DatUplDo As String, _
        ByVal KupDob As KupuvacDobavuvac, _
        ByVal DatFaktOd As String, _
        ByVal DatFaktDo As String, _
        ByVal Pod1 As String, _
        ByVal KontraPod1 As DaNe, _
        ByVal Pod2 As String, _
        ByVal KontraPod2 As DaNe, _
        ByVal TipKup As String, _
        ByVal KontraTipKup As DaNe, _
        ByVal ImeOd As String, _
        ByVal ImeDo As String, _
        ByVal KojIzv As String, _
        ByVal SifraZaZa As String, _
        ByVal PrikNegSaldo As DaNe, _
        ByVal Nivo As String, _
        ByVal Komerc As String, _
        ByVal ZbPoKomint As DaNe, _
        ByVal PoDatDok As DaNe, _
        ByVal TipDok As String, _
        ByVal ImeParBaza As String, _
        ByVal Grupiran As DaNe, _
        ByVal Pod3 As String, _
        ByVal Pod4 As String, _
        ByVal Pod5 As String, _
        ByVal SifTip As String, _
        ByVal PrikStavki As DaNe, _
        ByVal KomercKako As String, _
        ByVal dSiteOdobr As DaNe, _
        ByVal KoiGradovi As String, _
        ByVal KoiRegioni As String, _
        ByVal PrvGrpBy As String, _
        ByVal IKupIDob As DaNe, _
        ByVal ISiteKupDob As DaNe, _
        ByVal sKupDob As String, _
        ByVal Div As String, _
        ByVal CelaKart As DaNe, _
        ByVal PrikSamoGrupi As DaNe, _
        ByVal TopN As Integer, _
        ByVal GrupaTopN As Integer, _
        ByVal Pod6 As String, _
        ByVal Pod7 As String, _
        ByVal KontraPod3 As DaNe, _
        ByVal KontraPod4 As DaNe, _
        ByVal KontraPod5 As DaNe, _
        ByVal KontraPod6 As DaNe, _
        ByVal KontraPod7 As DaNe, _
        ByVal KojaVal As String, _
        ByVal PrikNezatvUpl As DaNe, _
        ByVal KoiPat As String, _
        ByVal BrDokPocSo As String, _
        ByVal SaldoOd As Decimal, _
        ByVal SaldoDo As Decimal, _
        ByVal SaldoFaktOd As String, _
        ByVal SaldoFaktDo As String, _
        ByVal EOS As DaNe, _
        ByVal ZaZatv As DaNe, _
        ByVal KF_Nivo As DaNe, _
        ByVal NivoIstTek As String, _
        ByVal DatNalOd As String, _
        ByVal DatNalDo As String)

        ' DFO collects the second description block (due-date range, division, Pod7, currency and
        ' KoiPat names) and becomes the last text argument of the IzvPreglFin constructor.
        Dim DFO As String
        Dim cmd As New SqlClient.SqlCommand
        Dim strDaliVirman As String
        Dim DaliDev As String
        Dim rpot As IzvPreglFin
        Dim IP As IzvPreglOpisi
        Dim KF_Kup As String
        Dim KF_Kup2 As String
        Dim KF_Pod2 As String
        Dim KF_Pod3 As String
        Dim KF_Pod4 As String
        Dim KF_Pod5 As String
        Dim KF_Pod6 As String
        Dim KF_Pod7 As String
        Dim KF_TipKup As String
        ' Tekst collects the first description block (negative-balance note, document and payment
        ' date ranges, Pod6 name).
        Dim Tekst As String
        Dim IR As IzvIfcKom
        Dim Naslov As String
        Dim PrikNeg As String
        Dim OpisFlagoviParametri() As String
        Dim Greska As Br.Greski
        Dim sNizaVoRep As String
        ' Podred2 becomes the second letter of the sort code sent as @Podred, and Ped3 is passed
        ' separately to rpot.SpecOtvSta.
        Dim Podred2, Ped3 As String
        Dim PrikDev As String
        Dim PoEOS As String
        Dim GrBaz As String
        Dim sKupDob2 As String
        Dim sIKupIDob As String
        Dim ProcName As String
        ' KreirajDefCmd is only a name handed to the report and may switch to a virman variant
        ' below. The procedure actually executed is ProcName, set as cmd.CommandText.
        Dim KreirajDefCmd As String
        ' KojIzv2 is the layout given to the report. It differs from KojIzv only when TopN is
        ' nonzero, and all later layout comparisons still test the original KojIzv.
        Dim KojIzv2 As String = KojIzv

        ' Default single-database procedure, replaced by the two-database one when ImeParBaza is
        ' not blank.
        ProcName = "sp_SpecIOS"
        KreirajDefCmd = "sp_SpecIOS"

        DFO = ""
        Tekst = ""
        sKupDob2 = "1"
        sNizaVoRep = "S"
        Podred2 = "V"
        KF_Kup = ""
        KF_TipKup = ""
        KF_Kup2 = ""
        KF_Pod2 = ""
        KF_Pod3 = ""
        KF_Pod4 = ""
        KF_Pod5 = ""
        KF_Pod6 = ""
        KF_Pod7 = ""
        PrikNeg = "N"
        ' Letter flags start at their defaults here and are overridden from the DaNe arguments
        ' below; the procedure receives them as "D"/"N" strings.
        Dim PoTipKup, Orient, NezatvUpl, CmdSort, SiteOdobr, PrikSt, sZaZatv As String
        Dim ZbKomint As String = "N"
        GrBaz = "X"
        Ped3 = "S"
        PrikSt = "D"
        SiteOdobr = "D"
        sIKupIDob = "N"
        PoTipKup = "N"
        PrikDev = "N"
        CmdSort = "N"
        Orient = "P"
        NezatvUpl = "N"
        DaliDev = "N"
        PoEOS = "N"
        sZaZatv = "N"
        ' An empty parameter value is later sent to the procedure as "N".
        Dim ZabelRabRokPatn As String = TekParam.ZemiStr("ZabelRabRokPatn")
        IR = New IzvIfcKom

        ' Exclusion flags become "D" when set and otherwise stay empty, so they reach the
        ' procedure as DBNull rather than "N".
        If KontraKomint = DaNe.Da Then KF_Kup = "D"
        If KontraPod1 = DaNe.Da Then KF_Kup2 = "D"
        If KontraPod2 = DaNe.Da Then KF_Pod2 = "D"
        If KontraPod3 = DaNe.Da Then KF_Pod3 = "D"
        If KontraPod4 = DaNe.Da Then KF_Pod4 = "D"
        If KontraPod5 = DaNe.Da Then KF_Pod5 = "D"
        If KontraPod6 = DaNe.Da Then KF_Pod6 = "D"
        If KontraPod7 = DaNe.Da Then KF_Pod7 = "D"
        If KontraTipKup = DaNe.Da Then KF_TipKup = "D"

        If PrikNegSaldo = DaNe.Da Then
            PrikNeg = "D"
        End If

        If ZbPoKomint = DaNe.Da Then
            ZbKomint = "D"
        End If

        ' PrikSt and SiteOdobr default to "D", so only an explicit Ne turns them off.
        If PrikStavki = DaNe.Ne Then PrikSt = "N"
        If dSiteOdobr = DaNe.Ne Then SiteOdobr = "N"

        If IKupIDob = DaNe.Da Then
            sIKupIDob = "D"
        End If

        ' PoTipKup does not go to a fixed parameter; the sKupDob test below decides whether it
        ' fills @ISiteDob or @ISiteKup.
        If ISiteKupDob = DaNe.Da Then
            PoTipKup = "D"
        End If


        If CelaKart = DaNe.Da Then
            PrikDev = "D"
        End If

        If PrikSamoGrupi = DaNe.Da Then
            CmdSort = "D"
        End If

        If PrikNezatvUpl = DaNe.Da Then
            NezatvUpl = "D"
        End If

        ' Any nonzero TopN, negative included, selects the top-N layout, but the TopN values
        ' themselves reach the report only through SpecOtvSta2.
        If TopN <> 0 Then
            KojIzv2 = "crSpecOtvStaTop"
        End If

        If EOS = DaNe.Da Then
            PoEOS = "D"
        End If

        If ZaZatv = DaNe.Da Then
            sZaZatv = "D"
        End If

        ' A non-blank partner database switches the procedure and its parameter list. GrBaz stays
        ' "X" when no partner database is given.
        If ImeParBaza.Trim <> "" Then
            ProcName = "sp_SpecIOS_DveBazi"

            If Grupiran = DaNe.Da Then
                GrBaz = "D"
            Else
                GrBaz = "N"
            End If
        End If

        ' The sort code is two letters: "S" or "A" (by name), then "V" or "D". For example, PoIme
        ' with PoDatDok = Ne gives "AD", and the defaults give "SV".
        If Podred = PodreduvanjeArtikli.PoIme Then
            sNizaVoRep = "A"
            Ped3 = "A"
        End If

        If PoDatDok = DaNe.Ne Then 'Datum posle ime, a pred orgedinica
            Podred2 = "D"
        End If
        sNizaVoRep &= Podred2

        ' The "without negative balances" line is added unless the layout is the org-unit one or
        ' negatives are shown. Its trailing CRLF is removed by Tekst.Trim when nothing follows it.
        If KojIzv <> "crSpecOtvStaOrgEd" And PrikNegSaldo = DaNe.Ne Then
            Tekst = Br.resOpisi.GetStrRob("p-bez_negsalda") & Chr(13) & Chr(10)
        End If

        ' The foreign-currency layout prints landscape and sets DaliDev, which is sent only to the
        ' single-database procedure.
        If KojIzv = "crSpecOtvStaDev" Then

            Orient = "L"
            DaliDev = "D"

        End If

        ' The line is added when either bound is present, and both bounds are formatted through
        ' Konv.DateTimeVoDat.
        If DatFraOd <> "" Or DatFraDo <> "" Then
            Tekst &= Br.resOpisi.GetStrRob("p-datfakt") & Konv.DateTimeVoDat(DatFraOd) & Br.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatFraDo) & Chr(13) & Chr(10)
        End If

        If DatUplOd <> "" Or DatUplDo <> "" Then
            ' No CRLF is appended here, so the following Pod6 text supplies its own leading CRLF.
            Tekst &= Br.resOpisi.GetStrRob("p-datupl") & Konv.DateTimeVoDat(DatUplOd) & Br.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatUplDo)
        End If

        If DatFaktOd <> "" Or DatFaktDo <> "" Then
            DFO = Br.resOpisi.GetStrRob("p-faktdosp_od") & Konv.DateTimeVoDat(DatFaktOd) & Br.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatFaktDo)
        End If

        ' Each name lookup uses Podigni with Postoecki. If it returns False the line is simply
        ' omitted, and the shared Greska is never inspected.
        If Div <> "" Then
            Dim Actv As New BazaDivizii
            If Actv.Podigni(Div, PodigniOpcii.Postoecki, Greska) Then
                DFO &= Chr(13) & Chr(10) & Div & " " & Actv.Ime
            End If
        End If

        ' The Pod6 name goes into Tekst and the Pod7 name into DFO. The "p-bez" prefix marks an
        ' excluded value.
        If Pod6 <> "" Then
            Dim Actv As New BazaKDrugo6
            If Actv.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                If KontraPod6 = DaNe.Da Then
                    Tekst &= Chr(13) & Chr(10) & Br.resOpisi.GetStrRob("p-bez") & Pod6 & "  " & Actv.Ime
                Else
                    Tekst &= Chr(13) & Chr(10) & Pod6 & "  " & Actv.Ime
                End If
            End If
        End If

        If Pod7 <> "" Then
            Dim Actv As New BazaKDrugo7
            If Actv.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                If KontraPod7 = DaNe.Da Then
                    DFO &= Chr(13) & Chr(10) & Br.resOpisi.GetStrRob("p-bez") & Pod7 & "  " & Actv.Ime
                Else
                    DFO &= Chr(13) & Chr(10) & Pod7 & "  " & Actv.Ime
                End If
            End If
        End If

        If KojaVal <> "" Then
            Dim Actv As New BazaValuti
            If Actv.Podigni(KojaVal, PodigniOpcii.Postoecki, Greska) Then
                DFO &= Chr(13) & Chr(10) & KojaVal & "  " & Actv.ImeVal
            End If
        End If

        If KoiPat <> "" Then
            Dim Actv As New BazaGrPat
            If Actv.Podigni(KoiPat, PodigniOpcii.Postoecki, Greska) Then
                DFO &= Chr(13) & Chr(10) & KoiPat & " " & Actv.ImeGrPat
            End If
        End If



        '///////////////// Zemanje Informacija

        If KupDob = KupuvacDobavuvac.Kupuvac Then
            ' KupDob chooses the title and the @Sifra_Za code: "1" for buyers, "2" for suppliers,
            ' "0" otherwise.
            Naslov = UCase(resOpisi.GetStrRob("rt-spec_otvsta_kup"))
            sKupDob2 = "1"
        ElseIf KupDob = KupuvacDobavuvac.Dobavuvac Then
            Naslov = UCase(resOpisi.GetStrRob("rt-spec_otvsta_dob"))
            sKupDob2 = "2"
        Else
            Naslov = UCase(resOpisi.GetStrRob("rt-spec_otvsta"))
            sKupDob2 = "0"

        End If

        ' Parameters are added by name onto a cleared collection, with the large timeout from
        ' TekOpc, on the shared connection cn.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            If sKupDob2 = "" Then
                .Parameters.Add(New sqlparameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New sqlparameter("@Sifra_Za", sKupDob2))
            End If
            If TipDok = "" Then .Parameters.Add(New sqlparameter("@Sifra_Dok", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Sifra_Dok", TipDok))
            ' Dates are parsed with Convert.ToDateTime under the current culture, so text in
            ' another format throws a FormatException here.
            If DatFraOd = "" Then .Parameters.Add(New sqlparameter("@Datum_Dok_Od", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Dok_Od", Convert.ToDateTime(DatFraOd)))
            If DatFraDo = "" Then .Parameters.Add(New sqlparameter("@Datum_Dok_Do", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Dok_Do", Convert.ToDateTime(DatFraDo)))
            If DatUplOd = "" Then .Parameters.Add(New sqlparameter("@Datum_Upl_Od", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Upl_Od", Convert.ToDateTime(DatUplOd)))
            If DatUplDo = "" Then .Parameters.Add(New sqlparameter("@Datum_Upl_Do", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Upl_Do", Convert.ToDateTime(DatUplDo)))
            If Konta = "" Then .Parameters.Add(New sqlparameter("@KoiKta", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KoiKta", Konta))
            If KomintOd = "" Then .Parameters.Add(New sqlparameter("@Sifra_Kup_Od", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Sifra_Kup_Od", KomintOd))
            If KomintDo = "" Then .Parameters.Add(New sqlparameter("@Sifra_Kup_Do", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Sifra_Kup_Do", KomintDo))
            If SifOrged = "" Then
                .Parameters.Add(New sqlparameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New sqlparameter("@Sifra_OE", Convert.ToInt32(SifOrged)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New sqlparameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New sqlparameter("@Koi_OE", KoiOE))
            End If
            ' @Podred is always sent: the two-letter sort code built above.
            .Parameters.Add(New sqlparameter("@Podred", sNizaVoRep))
            If DatFaktOd = "" Then .Parameters.Add(New sqlparameter("@Datum_Dosp_Od", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Dosp_Od", Convert.ToDateTime(DatFaktOd)))
            If DatFaktDo = "" Then .Parameters.Add(New sqlparameter("@Datum_Dosp_Do", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Dosp_Do", Convert.ToDateTime(DatFaktDo)))
            If Pod1 = "" Then .Parameters.Add(New sqlparameter("@Pod1", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod1", Convert.ToInt32(Pod1)))
            If Pod2 = "" Then .Parameters.Add(New sqlparameter("@Pod2", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod2", Convert.ToInt32(Pod2)))
            ' Pod3 to Pod7 and SifTip go through Konv.TxtVoInt16, while Pod1 and Pod2 use
            ' Convert.ToInt32.
            If Pod3 = "" Then .Parameters.Add(New sqlparameter("@Pod3", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            If Pod4 = "" Then .Parameters.Add(New sqlparameter("@Pod4", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            If Pod5 = "" Then .Parameters.Add(New sqlparameter("@Pod5", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            If Pod6 = "" Then .Parameters.Add(New sqlparameter("@Pod6", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            If Pod7 = "" Then .Parameters.Add(New sqlparameter("@Pod7", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            If SifTip = "" Then .Parameters.Add(New sqlparameter("@Sifra_Tip", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            If TipKup = "" Then .Parameters.Add(New sqlparameter("@TipKup", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@TipKup", TipKup))
            If ImeOd = "" Then .Parameters.Add(New sqlparameter("@Ime_Kup_Od", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Ime_Kup_Od", ImeOd))
            If ImeDo = "" Then .Parameters.Add(New sqlparameter("@Ime_Kup_Do", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Ime_Kup_Do", ImeDo))
            ' Each exclusion parameter is either "D" or DBNull, never "N".
            If KF_Kup2 = "" Then .Parameters.Add(New sqlparameter("@KFPod1", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod1", KF_Kup2))
            If KF_Pod2 = "" Then .Parameters.Add(New sqlparameter("@KFPod2", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod2", KF_Pod2))
            If KF_Pod3 = "" Then .Parameters.Add(New sqlparameter("@KFPod3", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod3", KF_Pod3))
            If KF_Pod4 = "" Then .Parameters.Add(New sqlparameter("@KFPod4", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod4", KF_Pod4))
            If KF_Pod5 = "" Then .Parameters.Add(New sqlparameter("@KFPod5", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod5", KF_Pod5))
            If KF_Pod6 = "" Then .Parameters.Add(New sqlparameter("@KFPod6", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod6", KF_Pod6))
            If KF_Pod7 = "" Then .Parameters.Add(New sqlparameter("@KFPod7", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFPod7", KF_Pod7))
            If KF_TipKup = "" Then .Parameters.Add(New sqlparameter("@KFTipkup", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFTipkup", KF_TipKup))
            If KF_Kup = "" Then .Parameters.Add(New sqlparameter("@KFSifra_Kup", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KFSifra_Kup", KF_Kup))
            If Nivo = "" Then .Parameters.Add(New sqlparameter("@Sifra_Nivo", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Sifra_Nivo", Nivo))
            If Komerc = "" Then .Parameters.Add(New sqlparameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Sifra_Pat", Convert.ToInt32(Komerc)))
            ' Exactly one of @Baza2 and @SiteOdobrenija is added, because the two procedures take
            ' different parameter lists.
            If ImeParBaza.Trim <> "" Then .Parameters.Add(New sqlparameter("@Baza2", ImeParBaza)) Else .Parameters.Add(New sqlparameter("@SiteOdobrenija", SiteOdobr))
            If KoiGradovi = "" Then .Parameters.Add(New sqlparameter("@Koi_Gradovi", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Koi_Gradovi", KoiGradovi))
            If KoiRegioni = "" Then .Parameters.Add(New sqlparameter("@Koi_Regioni", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Koi_Regioni", KoiRegioni))
            .Parameters.Add(New sqlparameter("@KomercKako", KomercKako))
            .Parameters.Add(New sqlparameter("@IKupIDob", sIKupIDob))
            ' The raw sKupDob argument, not sKupDob2, decides which side is fully included. With
            ' sKupDob "1" and ISiteKupDob = Ne, @ISiteDob gets "N" and @ISiteKup gets "D"; any
            ' other sKupDob swaps the two roles.
            If sKupDob = "1" Then
                .Parameters.Add(New sqlparameter("@ISiteDob", PoTipKup))
                .Parameters.Add(New sqlparameter("@ISiteKup", "D"))
            Else
                .Parameters.Add(New sqlparameter("@ISiteDob", "D"))
                .Parameters.Add(New sqlparameter("@ISiteKup", PoTipKup))
            End If
            ' IIf evaluates both branches, so Konv.ObjVoInt(Div) is called even when Div is empty;
            ' only the chosen value is used.
            .Parameters.Add(New sqlparameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            ' These parameters exist only in the single-database procedure and are left out when a
            ' partner database is used.
            If ImeParBaza.Trim = "" Then
                .Parameters.Add(New sqlparameter("@DobCelaKart", PrikDev))
                .Parameters.Add(New sqlparameter("@PrikNezatvUpl", NezatvUpl))
                If KojaVal = "" Then .Parameters.Add(New sqlparameter("@KojaVal", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@KojaVal", KojaVal))
                .Parameters.Add(New sqlparameter("@DaliDev", DaliDev))

                .Parameters.Add(New SqlParameter("@ZabelRabRokPatnik", IIf(ZabelRabRokPatn = "", "N", ZabelRabRokPatn)))

                .Parameters.Add(New sqlparameter("@ZaZatvaranje", sZaZatv))

            End If

            If KoiPat <> "" Then
                .Parameters.Add(New sqlparameter("@KoiPat", KoiPat))
            Else
                .Parameters.Add(New sqlparameter("@KoiPat", DBNull.Value))
            End If
            ' BrDokPocSo is sent as given, even when empty, rather than as DBNull.
            .Parameters.Add(New sqlparameter("@BrojDok", BrDokPocSo))
            ' Document balance bounds are converted with Konv.ObjVoDec. The SaldoOd/SaldoDo range
            ' is not sent to the procedure but passed to rpot.SpecOtvSta.
            If SaldoFaktOd = "" Then .Parameters.Add(New sqlparameter("@SaldoDokOd", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@SaldoDokOd", Konv.ObjVoDec(SaldoFaktOd)))
            If SaldoFaktDo = "" Then .Parameters.Add(New sqlparameter("@SaldoDokDo", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@SaldoDokDo", Konv.ObjVoDec(SaldoFaktDo)))
            .Parameters.Add(New sqlparameter("@IzvEOS", PoEOS))

            ' KF_Nivo becomes "D" or "N", while NivoIstTek is passed unchanged.
            Dim NivoOstor As String = "N"
            If KF_Nivo = DaNe.Da Then
                NivoOstor = "D"
            End If
            .Parameters.Add(New sqlparameter("@KF_Nivo", NivoOstor))
            .Parameters.Add(New sqlparameter("@NivoIstorTek", NivoIstTek))

            If DatNalOd = "" Then .Parameters.Add(New sqlparameter("@Datum_Nal_Od", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            If DatNalDo = "" Then .Parameters.Add(New sqlparameter("@Datum_Nal_Do", DBNull.Value)) Else .Parameters.Add(New sqlparameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))


        End With

        ' Virman variants apply only to output "G". The second check runs afterwards, so with
        ' PrikStavki = Ne the VK name wins whatever DaliVirman holds.
        strDaliVirman = TekParam.ZemiStr("DaliVirman")
        If strDaliVirman = "D" And EkranPrinter = "G" Then
            KreirajDefCmd = "sp_SpecIOSVirman"
        End If

        If EkranPrinter = "G" And PrikStavki = DaNe.Ne Then
            KreirajDefCmd = "sp_SpecIosVirmanVK"
        End If

        ' Trimming removes the leading CRLF that DFO gets when, for example, only a division is
        ' set and no due-date range precedes it.
        rpot = New IzvPreglFin(KojIzv2, KreirajDefCmd, Naslov, Tekst.Trim, DFO.Trim)

        rpot.ImaFlaOpisi = True
        IP = New IzvPreglOpisi
        ' Most slots receive empty strings or DaNe.Ne. Only org unit, partner range, accounts,
        ' partner type, document type, Pod1 to Pod5, commercialist, level, cities, regions and
        ' KomercKako carry real values, and OpisFlagoviParametri is then handed to FlaOpisi.
        IzvPreglOpisi.PopolniOpisi(SifOrged, KoiOE, "", "", "", "", "", "", "", "", "", "", "", "", _
      DaNe.Ne, KomintOd, KontraKomint, KomintDo, DaNe.Ne, "", DaNe.Ne, Konta, _
      "", DaNe.Ne, "", "", DaNe.Ne, _
      "", "", KontraTipKup, TipKup, "", TipDok, "", "", "", "", "", DaNe.Ne, "", Pod1, KontraPod1, "", Pod2, _
      KontraPod2, "", Pod3, KontraPod3, "", Pod4, KontraPod4, "", Pod5, KontraPod5, "", "", DaNe.Ne, "", Komerc, _
      DaNe.Ne, "", "", DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, "", _
      DaNe.Ne, "", "", DaNe.Ne, "", "", _
      DaNe.Ne, "", "", _
      DaNe.Ne, "", "", DaNe.Ne, "", "", _
      DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", OpisFlagoviParametri, "", "")

        rpot.FlaOpisi = OpisFlagoviParametri
        rpot.Text = Naslov
        rpot.OutPutNa = EkranPrinter
        rpot.Orientacija = Orient
        ' PostTekRep receives the fully built command, so every parameter has to be added before
        ' this call.
        rpot.PostTekRep(cmd)

        ' The balance range, sort and grouping flags and KreirajDefCmd reach the report here
        ' rather than through the procedure.
        rpot.SpecOtvSta(sKupDob2, SifraZaZa, PrikNeg, ZbKomint, GrBaz, KreirajDefCmd, Ped3, PrikSt, PrvGrpBy, CmdSort, SaldoOd, SaldoDo)

        ' The top-N settings are skipped for the org-unit and currency-items layouts, even when
        ' TopN has already switched KojIzv2.
        If KojIzv <> "crSpecOtvStaOrgEd" AndAlso KojIzv <> "crDevSpecOtvStavki" Then
            rpot.SpecOtvSta2(TopN, GrupaTopN)
        End If

        rpot.Startuvaj()

        ' Only outputs "E" and "G" show a window; for any other value the report is started but
        ' not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpot.Show()
        End If

    End Sub

End Class
