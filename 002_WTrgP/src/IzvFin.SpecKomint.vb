' Collects a large set of filter arguments for a report of per-party balances, runs it through a
' stored procedure, and displays the result. Each nonempty filter does two things. It becomes a
' caption line, built by loading the referenced record for its name, and it becomes a named
' SqlCommand parameter; an empty string is sent as DBNull. The flag combination selects the
' procedure name, the report layout name, the title and the orientation, and later branches
' overwrite earlier ones. The finished command and captions are handed to an IzvPreglFin in a
' fixed order: constructor, PostTekRep, Opis3456, SpecifKomint, optional PrikStavki, Startuvaj,
' then Show.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Partial Public Class IzvFin

    ''' <summary>
    ''' Almost every string argument treats "" as "no filter", and the DaNe arguments are compared
    ''' against Da or Ne. An argument that is present but unparsable makes the Convert calls in the
    ''' parameter block throw. Nothing here catches that, so the exception reaches the caller before
    ''' any report object is created.
    ''' </summary>
    Public Shared Sub SpecKomint(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KontraKomint As DaNe, ByVal KomintDo As String, ByVal SifOrgEd As String, ByVal Kto_Anal As String, ByVal KtoKontra As String, ByVal Konta As String, ByVal PodredPoIme As DaNe, ByVal KupDob As KupuvacDobavuvac, ByVal SoTekPromet As DaNe, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal SaldoOd As String, ByVal SaldoDo As String, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal KontraPod2 As DaNe, ByVal ImeOd As String, ByVal ImeDo As String, ByVal ProvIOS As DaNe, ByVal DeviznaSpec As DaNe, ByVal SifraZaZa As String, ByVal Nivo As String, ByVal GSifOrgEd As String, ByVal sCelString As String, ByVal iBrTxt As Integer, ByVal iBrDB As Integer, ByVal dKakovReport As KakovReport, ByVal Pat As String, ByVal TDolziOd As String, ByVal TDolziDo As String, ByVal TPobarOd As String, ByVal TPobarDo As String, ByVal VDolziOd As String, ByVal VDolziDo As String, ByVal VPobarOd As String, ByVal VPobarDo As String, ByVal IKupIDob As DaNe, ByVal ImeParBaza As String, ByVal Zaedno2Bazi As DaNe, ByVal dPodred As Podreduvanje, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal PrikDodSaldo As DaNe, ByVal KomercKako As String, ByVal KojaVal As String, ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal PrvGrpBy As String, ByVal Konto As String, ByVal SamoDevizen As DaNe, ByVal PoOrgEd As String, ByVal KolGroupDinam As String, ByVal Skraten As DaNe, ByVal SaldoRazlO As DaNe, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal Div As String, ByVal SamoKdrugo4 As DaNe, ByVal KoiPat As String, ByVal Pod6 As String, ByVal KontraPod6 As DaNe, ByVal Pod7 As String, ByVal KontraPod7 As DaNe, ByVal PoDivizii As DaNe, ByVal Stavki As DaNe, ByVal GrKup As String, ByVal PatKomintPat As DaNe, ByVal NefaktIspr As DaNe)
        ' Configured in the With block below and passed to IzvPreglFin.PostTekRep. The method
        ' never executes it itself.
        Dim cmd As New SqlClient.SqlCommand

        Dim i As IzvPreglFin
        Dim Parametri As String, FPod1 As String, FTipkup As String, FValuta As String
        Dim Prefiks As String, DopolnitelniFiltri As String
        Dim Naslov As String, ID As IzvIfcKom, OtkupPat As String

        Dim Rez As Greski
        Dim NazivIzvestaj As String
        Dim NazivSP As String, KontraNaSifra As String, KontraNaPod1 As String, KontraNaPod2 As String
        Dim KontraNaPod3 As String, KontraNaPod4 As String, KontraNaPod5 As String
        Dim KontraNaPod6 As String, KontraNaPod7 As String
        Dim KontraNaTipKup As String

        Dim KupDobPar As String, PrikZapisi As String, Orientacija As String, PerIKupIDob As String, KomInt As String
        Dim KomentPod As String, PtPodred As String, IzbranoPoIme As String, KomInt26 As String
        Dim ParalenSP As String, PatStavki As String, Zaedno2BaziPar As String

        Dim SoSaldo As String, PoshtoSoPod1IliNe As String, DaliPatKomini As String, NefaktIsp As String

        ' These are defaults that later branches may replace. ParalenSP is the name given to the
        ' IzvPreglFin constructor. It changes only for the foreign-currency and NefaktIspr
        ' variants, so it can differ from NazivSP, the procedure the command actually calls.
        NazivIzvestaj = "crPrSpecKom"
        NazivSP = "sp_Specif_Komint"
        ParalenSP = "sp_Specif_Komint"

        Parametri = ""
        Prefiks = ""
        IzbranoPoIme = ""
        KontraNaSifra = ""
        KontraNaTipKup = ""
        KontraNaPod1 = ""
        KontraNaPod2 = ""
        KontraNaPod3 = ""
        KontraNaPod4 = ""
        KontraNaPod5 = ""
        KontraNaPod6 = ""
        KontraNaPod7 = ""
        ' Always replaced by the ProvIOS branch, which sets it to "D" or "".
        KomInt = "N"
        Orientacija = "P"
        KomentPod = ""
        PrikZapisi = ""
        FPod1 = ""
        FTipkup = ""
        FValuta = ""
        DopolnitelniFiltri = ""
        PerIKupIDob = "N"
        ' "X" reaches SpecifKomint unchanged whenever ImeParBaza is blank, because only the
        ' multi-database branch sets "D" or "N".
        Zaedno2BaziPar = "X"
        PtPodred = "S"
        ' The trimmed firm identifier. The Select Case in the non-dynamic layout branch compares
        ' against it.
        KomInt26 = TekParam.KojaFirma.Trim

        PoshtoSoPod1IliNe = "N"
        SoSaldo = "N"
        PatStavki = "D"
        DaliPatKomini = "N"
        NefaktIsp = "N"

        ' These lines translate DaNe flags into the one-letter codes sent to the procedure. The
        ' Kontra codes stay "" when off, so their parameters go out as DBNull rather than "N".
        If PodredPoIme = DaNe.Da Then IzbranoPoIme = "A"
        If KontraKomint = DaNe.Da Then KontraNaSifra = "D"
        If KontraPod1 = DaNe.Da Then KontraNaPod1 = "D"
        If KontraPod2 = DaNe.Da Then KontraNaPod2 = "D"
        If KontraPod3 = DaNe.Da Then KontraNaPod3 = "D"
        If KontraPod4 = DaNe.Da Then KontraNaPod4 = "D"
        If KontraPod5 = DaNe.Da Then KontraNaPod5 = "D"
        If KontraPod6 = DaNe.Da Then KontraNaPod6 = "D"
        If KontraPod7 = DaNe.Da Then KontraNaPod7 = "D"
        If KontraTipKup = DaNe.Da Then KontraNaTipKup = "D"
        If IKupIDob = DaNe.Da Then PerIKupIDob = "D"
        ' PtPodred is "A" for ordering by name and "S" for every other Podreduvanje value.
        If dPodred = Podreduvanje.PoIme Then PtPodred = "A"
        If SamoKdrugo4 = DaNe.Da Then PoshtoSoPod1IliNe = "D"
        If SaldoRazlO = DaNe.Da Then SoSaldo = "D"
        ' PatStavki is used only at the end, and only when PoOrgEd selects the per-unit layout.
        If Stavki = DaNe.Ne Then PatStavki = "N"
        If PatKomintPat = DaNe.Da Then DaliPatKomini = "D"
        If NefaktIspr = DaNe.Da Then NefaktIsp = "D"

        ID = New IzvIfcKom

        Dim Bb As New BazaAnal

        ' A nonempty parallel-database name picks the multi-database procedure. The PoDivizii and
        ' DeviznaSpec branches below reassign NazivSP, so this name survives only when both flags
        ' are off and NefaktIspr is off too.
        If ImeParBaza.Trim = "" Then

        Else
            NazivSP = "sp_Specif_Komint_PovekeBazi"

            If Zaedno2Bazi = DaNe.Da Then Zaedno2BaziPar = "D" Else Zaedno2BaziPar = "N"
        End If

        ' The document-date caption is built when at least one bound is given. A single missing
        ' bound still goes through Konv.DateTimeVoDat into the text.
        If DatDokOd = "" And DatDokDo = "" Then
        Else
            Parametri = modPrv.resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & modPrv.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo)
        End If

        If DatNalOd = "" And DatNalDo = "" Then
        Else
            ' Each later caption starts with vbCrLf even when Parametri is still empty. The
            ' leading break is removed by Parametri.Trim when the report object is constructed.
            Parametri = Parametri & vbCrLf & "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & modPrv.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)
        End If

        ' A single Pat code takes precedence in the caption over the KoiPat group code. Both are
        ' still sent to the procedure, as @Sifra_Pat and @KoiPat. When Podigni returns False, no
        ' text is added and Rez is not inspected.
        If Pat.Trim = "" Then

            If KoiPat = "" Then
            Else
                Dim Bgp As New BazaGrPat
                If Bgp.Podigni(KoiPat, PodigniOpcii.Postoecki, Rez) Then
                    Parametri = Parametri + modPrv.resOpisi.GetStrRob("p-pati") + KoiPat & " " & Bgp.ImeGrPat & vbCrLf
                Else

                End If
            End If

        Else
            Dim Bp As New BazaPatnici
            If Bp.Podigni(Pat, PodigniOpcii.Postoecki, Rez) Then
                Parametri = Parametri & Pat & " " & Bp.Ime & vbCrLf
            Else

            End If
        End If

        ' Bb is reused for the contra account below, so its ImeAnal is overwritten by the second
        ' Podigni. The first caption has to be built before that lookup.
        If Kto_Anal.Trim = "" Then
        Else

            If Bb.Podigni(Kto_Anal, PodigniOpcii.Postoecki, Rez) Then

                If Kto_Anal = "" Then
                Else
                    Parametri = Parametri + vbCrLf + modPrv.resOpisi.GetStrRob("p-konta") + Kto_Anal.Trim & " - " & Bb.ImeAnal

                End If
            End If
        End If

        If KtoKontra.Trim = "" Then
        Else

            If Bb.Podigni(KtoKontra, PodigniOpcii.Postoecki, Rez) Then

                If KtoKontra = "" Then
                Else
                    ' With no analytic account, the contra account opens its own labelled line.
                    ' Otherwise it continues the same line after a comma. For example, accounts
                    ' 120 and 220 give "<label>120 - name, 220 - name".
                    If Kto_Anal.Trim = "" Then
                        Parametri = Parametri + vbCrLf + modPrv.resOpisi.GetStrRob("p-konta") + KtoKontra.Trim & " - " & Bb.ImeAnal.Trim
                    Else
                        Parametri = Parametri + ", " + KtoKontra.Trim & " - " & Bb.ImeAnal.Trim
                    End If
                End If
            End If
        End If


        ' The caption shows the single unit SifOrgEd when given, and the group GSifOrgEd only
        ' otherwise. The parameters send them independently, as @Sifra_OE (Int32) and @Koi_OE
        ' (string).
        If SifOrgEd = "" Then

            If GSifOrgEd = "" Then
            Else
                Dim Bgr As New BazaGrOrg
                If Bgr.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Rez) Then
                    Prefiks = Prefiks + GSifOrgEd & " " & Bgr.ImeGrOrg & vbCrLf
                Else

                End If
            End If


        Else
            Dim Boe As New BazaOrgEd
            If Boe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Rez) Then
                Prefiks = Prefiks + SifOrgEd & " " & Boe.ImeOE & vbCrLf
            Else

            End If
        End If

        If Nivo = "" Then

        Else
            Dim BNiv As New BazaNivo
            If BNiv.Podigni(Nivo, PodigniOpcii.Postoecki, Rez) Then
                Prefiks = Prefiks + Nivo & " " & BNiv.ImeNivo & vbCrLf
            Else

            End If
        End If

        ' Prefiks gathers header lines: unit, level and party-code range. It is trimmed before
        ' use.
        If KomintOd = "" And KomintDo = "" Then
        Else
            Prefiks = Prefiks + modPrv.resOpisi.GetStrRob("sifraod") & KomintOd & modPrv.resOpisi.GetStrRob("p-do") & KomintDo & vbCrLf
        End If

        ' KomentPod is not used in the constructor captions. It is passed to SpecifKomint along
        ' with the raw name and balance bounds.
        If ImeOd = "" And ImeDo = "" Then
        Else
            KomentPod = modPrv.resOpisi.GetStrRob("imeod") & ImeOd & modPrv.resOpisi.GetStrRob("p-do") & ImeDo & vbCrLf
        End If

        If SaldoOd = "" And SaldoDo = "" Then
        Else
            KomentPod = KomentPod & modPrv.resOpisi.GetStrRob("saldood") & SaldoOd & modPrv.resOpisi.GetStrRob("p-do") & SaldoDo
        End If

        ' PrikZapisi collects up to four range captions. The last one has no trailing break, so a
        ' following caption would join its line.
        If TDolziOd = "" And TDolziDo = "" Then
        Else
            PrikZapisi = modPrv.resOpisi.GetStrRob("tek_dolziod") & TDolziOd & modPrv.resOpisi.GetStrRob("p-do") & TDolziDo & vbCrLf
        End If

        If TPobarOd = "" And TPobarDo = "" Then
        Else
            PrikZapisi = PrikZapisi + modPrv.resOpisi.GetStrRob("tek_podarod") & TPobarOd & modPrv.resOpisi.GetStrRob("p-do") & TPobarDo & vbCrLf
        End If

        If VDolziOd = "" And VDolziDo = "" Then
        Else
            PrikZapisi = PrikZapisi + modPrv.resOpisi.GetStrRob("vk_dolziod") & VDolziOd & modPrv.resOpisi.GetStrRob("p-do") & VDolziDo & vbCrLf
        End If

        If VPobarOd = "" And VPobarDo = "" Then
        Else
            PrikZapisi = PrikZapisi + modPrv.resOpisi.GetStrRob("vk_pobarod") & VPobarOd & modPrv.resOpisi.GetStrRob("p-do") & VPobarDo
        End If

        ' FPod1 lists the Pod1–Pod5 filters. A code whose Kontra flag is on gets the "p-bez"
        ' resource text in front of it. A failed lookup only omits the caption, and the code is
        ' still sent as @PodN.
        If Pod1 = "" Then
        Else
            Dim bk1 As New BazaKDrugo1
            If bk1.Podigni(Pod1, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod1 = DaNe.Ne Then
                    FPod1 = Pod1 + " " + bk1.Ime & vbCrLf
                Else
                    FPod1 = FPod1 + modPrv.resOpisi.GetStrRob("p-bez") & Pod1 & " " & bk1.Ime & vbCrLf
                End If
            Else

            End If
        End If
        If Pod2 = "" Then
        Else
            Dim bk2 As New BazaKDrugo2
            If bk2.Podigni(Pod2, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod2 = DaNe.Ne Then
                    FPod1 = FPod1 + Pod2 & " " & bk2.Ime & vbCrLf
                Else
                    FPod1 = FPod1 + modPrv.resOpisi.GetStrRob("p-bez") & Pod2 & " " & bk2.Ime & vbCrLf
                End If
            Else

            End If
        End If
        If Pod3 = "" Then
        Else
            Dim bk3 As New BazaKDrugo3
            If bk3.Podigni(Pod3, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod3 = DaNe.Ne Then
                    FPod1 = FPod1 + Pod3 & " " & bk3.Ime & vbCrLf
                Else
                    FPod1 = FPod1 + modPrv.resOpisi.GetStrRob("p-bez") & Pod3 & " " & bk3.Ime & vbCrLf
                End If
            Else

            End If
        End If
        If Pod4 = "" Then
        Else
            Dim bk4 As New BazaKDrugo4
            If bk4.Podigni(Pod4, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod4 = DaNe.Ne Then
                    FPod1 = FPod1 + Pod4 & " " & bk4.Ime & vbCrLf
                Else
                    FPod1 = FPod1 + modPrv.resOpisi.GetStrRob("p-bez") & Pod4 & " " & bk4.Ime & vbCrLf
                End If
            Else

            End If
        End If

        If Pod5 = "" Then
        Else
            Dim bk5 As New BazaKDrugo5
            If bk5.Podigni(Pod5, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod5 = DaNe.Ne Then
                    FPod1 = FPod1 + Pod5 & " " & bk5.Ime & vbCrLf
                Else
                    FPod1 = FPod1 + modPrv.resOpisi.GetStrRob("p-bez") & Pod5 & " " & bk5.Ime & vbCrLf
                End If
            Else

            End If
        End If

        ' TipKup is not looked up, so its caption shows the raw code.
        If TipKup = "" Then
        Else
            If KontraTipKup = DaNe.Ne Then
                FTipkup = FTipkup + modPrv.resOpisi.GetStrRob("tipkup") & TipKup
            Else
                FTipkup = FTipkup + modPrv.resOpisi.GetStrRob("p-bez") + TipKup
            End If
        End If

        ' FValuta holds the currency caption followed by the Pat caption. Pat therefore appears
        ' both here and in Parametri.
        If KojaVal = "" Then
        Else
            Dim VO As New BazaValuti
            If VO.Podigni(KojaVal, PodigniOpcii.Postoecki, Rez) Then
                FValuta = KojaVal & " " & VO.ImeVal & vbCrLf
            Else

            End If
        End If

        If Pat = "" Then
        Else
            Dim bpp As New BazaPatnici
            Dim KT As String
            If bpp.Podigni(Pat, PodigniOpcii.Postoecki, Rez) Then
                ' Only KomercKako "I" yields " (I)". Any other value, including "", is marked "
                ' (T)".
                If KomercKako = "I" Then KT = " (I)" Else KT = " (T)"
                FValuta = FValuta + Pat & " " & bpp.Ime & KT & vbCrLf
            Else

            End If
        End If

        ' DopolnitelniFiltri starts with the division caption, and the Pod6/Pod7 captions append
        ' to it.
        If Div = "" Then
        Else
            Dim BDi As New BazaDivizii
            If BDi.Podigni(Div, PodigniOpcii.Postoecki, Rez) Then
                DopolnitelniFiltri = Div & " " & BDi.Ime & vbCrLf
            Else

            End If
        End If

        If Pod6 = "" Then
        Else
            Dim bk6 As New BazaKDrugo6
            If bk6.Podigni(Pod6, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod6 = DaNe.Ne Then
                    DopolnitelniFiltri = DopolnitelniFiltri + Pod6 & " " & bk6.Ime & vbCrLf
                Else
                    DopolnitelniFiltri = DopolnitelniFiltri + modPrv.resOpisi.GetStrRob("p-bez") & Pod6 & " " & bk6.Ime & vbCrLf
                End If
            Else

            End If
        End If
        If Pod7 = "" Then
        Else
            Dim bk7 As New BazaKDrugo7
            If bk7.Podigni(Pod7, PodigniOpcii.Postoecki, Rez) Then
                If KontraPod7 = DaNe.Ne Then
                    DopolnitelniFiltri = DopolnitelniFiltri + Pod7 & " " & bk7.Ime & vbCrLf
                Else
                    DopolnitelniFiltri = DopolnitelniFiltri + modPrv.resOpisi.GetStrRob("p-bez") & Pod7 & " " & bk7.Ime & vbCrLf
                End If
            Else

            End If
        End If

        ' This default can be overridden by the ProvIOS, foreign-currency and per-unit branches.
        ' Each of those sets its own orientation later.
        If PrikDodSaldo = DaNe.Da Then
            Orientacija = "L"
        End If

        ' The dynamic layout keeps the incoming dKakovReport. Otherwise SoTekPromet with
        ' PrikDodSaldo off forces Skraten, which nulls the balance parameters, and with
        ' PrikDodSaldo on it forces Standarden. The firm-specific Select Case then replaces the
        ' layout regardless of those choices.
        If dKakovReport = KakovReport.Dinamicki Then
            NazivIzvestaj = "crSpecKomDinam"
            Orientacija = "L"

        Else

            If SoTekPromet = DaNe.Da Then
                If PrikDodSaldo = DaNe.Ne Then
                    If Skraten = DaNe.Ne Then
                        NazivIzvestaj = "crPrSpecKom"
                    Else
                        NazivIzvestaj = "crPrSpecKomK"
                    End If
                    dKakovReport = KakovReport.Skraten
                Else
                    dKakovReport = KakovReport.Standarden
                End If
            End If
            Select Case KomInt26
                Case "DORBEVEX" : NazivIzvestaj = "crPrSpecKomDORBEVEX"
            End Select
        End If

        ' KupDobPar is "1", "2" or "0" for both kinds. Every branch assigns it, so @Sifra_Za never
        ' falls to DBNull.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-speckup"))
            KupDobPar = "1"
        ElseIf KupDob = KupuvacDobavuvac.Dobavuvac Then
            Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-specdob"))
            KupDobPar = "2"
        Else : Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-specikupidob")) : KupDobPar = "0"
        End If

        ' ProvIOS sends "D" as @ProveriIOS, and "" otherwise, which goes out as DBNull. Its
        ' hard-coded title uses the second text for any KupDob other than Kupuvac, including both
        ' kinds.
        If ProvIOS = DaNe.Da Then
            NazivIzvestaj = "crSpecKomProvIOS"
            KomInt = "D"

            If KupDob = KupuvacDobavuvac.Kupuvac Then Naslov = "SPECIFIKACIJA NA KUPUVA^I - PROVERKA" Else Naslov = "SPECIFIKACIJA NA DOBAVUVA^I - PROVERKA"
            Orientacija = "P"
        Else : KomInt = ""
        End If

        ' Foreign-currency mode overrides the layout, procedure, ParalenSP and dKakovReport set
        ' earlier. With both kinds selected it still maps to "2". Combined with ProvIOS, it
        ' replaces that layout while @ProveriIOS stays "D".
        If DeviznaSpec = DaNe.Da Then
            If KupDob = KupuvacDobavuvac.Kupuvac Then Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-devspeckup")) : KupDobPar = "1" Else Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-devspecdob")) : KupDobPar = "2"
            If SamoDevizen = DaNe.Da Then
                NazivIzvestaj = "crDevSpecKomDev"
                Orientacija = "P"
            Else
                If SoTekPromet = DaNe.Da Then
                    NazivIzvestaj = "crDevSpecKomVK"
                    Orientacija = "P"
                Else
                    NazivIzvestaj = "crDevSpecKom"
                    Orientacija = "L"
                End If
            End If
            ' In either mode PoDivizii replaces NazivSP, including the multi-database name chosen
            ' above.
            If PoDivizii = DaNe.Da Then
                NazivSP = "sp_Specif_Komint_Dev_Divizii"
            Else
                NazivSP = "sp_Specif_Komint_Dev"
            End If

            ParalenSP = "sp_Specif_Komint_Dev"

            dKakovReport = KakovReport.Devizen
        Else
            If PoDivizii = DaNe.Da Then
                NazivSP = "sp_Specif_Komint_Divizii"
            End If
        End If
        ' The per-unit layout applies for PoOrgEd "D", "P" or "K". With both kinds selected, the
        ' title keeps its earlier value. The raw PoOrgEd is sent as @DaliPoOrgEd only in the
        ' non-currency branch.
        If PoOrgEd = "D" OrElse PoOrgEd = "P" OrElse PoOrgEd = "K" Then
            NazivIzvestaj = "crSpecKomPoOrgEd"
            If KupDob = KupuvacDobavuvac.Kupuvac Then
                Naslov = "SPECIFIKACIJA NA KUPUVA^I PO ORGANIZACIONI EDINICI"
                KupDobPar = "1"
            ElseIf KupDob = KupuvacDobavuvac.Dobavuvac Then
                Naslov = "SPECIFIKACIJA NA DOBAVUVA^I PO ORGANIZACIONI EDINICI"
                KupDobPar = "2"
            End If
            Orientacija = "P"
        End If

        ' This is the last override. It replaces title, both procedure names and layout, and
        ' forces EkranPrinter to "G" so Show runs at the end. The parameter list is still built by
        ' the DeviznaSpec branch.
        If NefaktIspr = DaNe.Da Then
            Naslov = "SPECIFIKACIJA NA KUPUVA^I"
            NazivSP = "sp_Specif_Komint_NefaktIspr"
            ParalenSP = "sp_Specif_Komint_NefaktIspr"
            EkranPrinter = "G"
            NazivIzvestaj = "crNemaTakov"
        End If

        If GrKup = "" Then
        Else
            Parametri = Parametri + vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        End If

        ' The command uses the shared connection modPrv.cn and the large configured timeout.
        ' Parameters are bound by name, and their SQL types are inferred from the .NET values
        ' added. The set sent must therefore match whichever procedure NazivSP names.
        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSP

            If KupDobPar = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Za", KupDobPar))
            End If

            ' Convert.ToDateTime parses with the current culture. Text it cannot parse throws a
            ' FormatException here.
            If DatNalOd = "" Then : .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then : .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If

            If DatDokOd = "" Then : .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then : .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If KomintOd = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomintOd))
            End If
            If KomintDo = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If

            ' The single unit is converted to Int32, while the unit group below stays a string.
            If SifOrgEd = "" Then : .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If Konta = "" Then : .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KoiKta", Konta.Trim))
            End If

            ' The two modes send different parameters. Non-currency sends @Koi_OE and @KoiPat;
            ' currency sends @Kto and @SaldoRazlNula instead.
            If DeviznaSpec = DaNe.Ne Then
                If GSifOrgEd = "" Then : .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
                End If

                If KoiPat = "" Then : .Parameters.Add(New SqlParameter("@KoiPat", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@KoiPat", KoiPat))
                End If

            Else
                If Konto = "" Then : .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@Kto", Konto))
                End If
                .Parameters.Add(New SqlParameter("@SaldoRazlNula", SoSaldo))
            End If


            If KoiGradovi = "" Then : .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If


            If KoiRegioni = "" Then : .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))
            End If


            ' In the shortened layout the balance bounds are sent as DBNull. SaldoOd and SaldoDo
            ' still reach the captions, the g-fields and SpecifKomint.
            If dKakovReport = KakovReport.Skraten Then
                .Parameters.Add(New SqlParameter("@Saldo_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Saldo_Do", DBNull.Value))

            Else

                If SaldoOd = "" Then : .Parameters.Add(New SqlParameter("@Saldo_Od", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@Saldo_Od", Convert.ToDecimal(SaldoOd)))
                End If

                If SaldoDo = "" Then : .Parameters.Add(New SqlParameter("@Saldo_Do", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@Saldo_Do", Convert.ToDecimal(SaldoDo)))
                End If

            End If

            ' Pod codes and SifTip go through Konv.TxtVoInt16. Pat and Div below use
            ' Konv.ObjVoInt.
            If Pod1 = "" Then : .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If


            If Pod2 = "" Then : .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If


            If Pod3 = "" Then : .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then : .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then : .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            If Pod6 = "" Then : .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If

            If Pod7 = "" Then : .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If


            If SifTip = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If


            If TipKup = "" Then : .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            ' Each Kontra flag is sent as "D" when on, or DBNull when off.
            If KontraNaPod1 = "" Then : .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod1", KontraNaPod1))
            End If


            If KontraNaPod2 = "" Then : .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod2", KontraNaPod2))
            End If

            If KontraNaPod3 = "" Then : .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod3", KontraNaPod3))
            End If

            If KontraNaPod4 = "" Then : .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod4", KontraNaPod4))
            End If

            If KontraNaPod5 = "" Then : .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod5", KontraNaPod5))
            End If

            If KontraNaPod6 = "" Then : .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod6", KontraNaPod6))
            End If

            If KontraNaPod7 = "" Then : .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFPod7", KontraNaPod7))
            End If


            If KontraNaTipKup = "" Then : .Parameters.Add(New SqlParameter("@KFTipkup", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFTipkup", KontraNaTipKup))
            End If


            ' The party-code Kontra flag is sent under the @KFSifra_Kup_Od name and covers the
            ' whole code range.
            If KontraNaSifra = "" Then : .Parameters.Add(New SqlParameter("@KFSifra_Kup_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KFSifra_Kup_Od", KontraNaSifra))
            End If

            If ImeOd = "" Then : .Parameters.Add(New SqlParameter("@Ime_Kup_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Ime_Kup_Od", ImeOd))
            End If


            If ImeDo = "" Then : .Parameters.Add(New SqlParameter("@Ime_Kup_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Ime_Kup_Do", ImeDo))
            End If

            If KomInt = "" Then : .Parameters.Add(New SqlParameter("@ProveriIOS", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@ProveriIOS", KomInt))
            End If

            If DeviznaSpec = DaNe.Ne Then

                If Nivo = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
                End If

                .Parameters.Add(New SqlParameter("@IKupIDob", PerIKupIDob))
                .Parameters.Add(New SqlParameter("@DaliPoOrgEd", PoOrgEd))

                ' In non-currency mode exactly one of these is sent, so SamoKdrugo4 has no effect
                ' once a parallel database is named. Currency mode sends @ParalenliBazi only when
                ' a name is given.
                If ImeParBaza.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@SamoSoKDrugo4", PoshtoSoPod1IliNe))
                Else
                    .Parameters.Add(New SqlParameter("@ParalenliBazi", ImeParBaza))
                End If

            Else
                If KojaVal = "" Then : .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
                Else : .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
                End If

                If ImeParBaza.Trim = "" Then

                Else
                    .Parameters.Add(New SqlParameter("@ParalenliBazi", ImeParBaza))
                End If

            End If

            If Pat = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            ' KomercKako is sent as received, even when empty.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))

            If Div = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            If GrKup = "" Then : .Parameters.Add(New SqlParameter("@GrKup", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            End If

            .Parameters.Add(New SqlParameter("@PatOdKomintPat", DaliPatKomini))
        End With

        ' The constructor gets ParalenSP, while NazivSP is passed separately to SpecifKomint. Trim
        ' strips the leading and trailing line breaks that the captions accumulated.
        i = New IzvPreglFin(NazivIzvestaj, ParalenSP, Naslov, Prefiks.Trim, Parametri.Trim)

        ' These g-fields copy raw arguments onto the report object. They are not filled from the
        ' converted parameter values.
        i.gKupuvacDobavuvac = KupDob
        i.gSifraOe = SifOrgEd
        i.gKto = Konto
        i.gSaldoOd = SaldoOd
        i.gSaldoDo = SaldoDo

        i.Text = Naslov
        i.OutPutNa = EkranPrinter
        i.Orientacija = Orientacija
        ' The filled command is handed over before the captions and the main SpecifKomint
        ' settings.
        i.PostTekRep(cmd)

        i.Opis3456(FPod1.Trim, FTipkup.Trim, FValuta.Trim, DopolnitelniFiltri.Trim)

        ' SpecifKomint receives both the raw range bounds and the prepared one-letter codes, plus
        ' the layout name and dKakovReport as adjusted by the branches above.
        i.SpecifKomint(IzbranoPoIme, OtkupPat, KupDobPar, SifraZaZa, sCelString, iBrTxt, iBrDB, DeviznaSpec, NazivSP, dKakovReport, TDolziOd, TDolziDo, TPobarOd, TPobarDo, VDolziOd, VDolziDo, VPobarOd, VPobarDo, SaldoOd, SaldoDo, KomentPod, PrikZapisi, NazivIzvestaj, Zaedno2BaziPar, ParalenSP, PtPodred, PrvGrpBy, PrikDodSaldo, SoTekPromet, KoiGradovi, KoiRegioni, SaldoRazlO)

        ' PrikStavki uses the same PoOrgEd test as the per-unit layout choice, so it is called
        ' exactly when that layout was chosen.
        If PoOrgEd = "D" OrElse PoOrgEd = "P" OrElse PoOrgEd = "K" Then i.PrikStavki(PatStavki)

        ' When TekParam.PosebniMaski is OTKUP, Startuvaj gets the extra "otkup" argument with
        ' gFiltTab; otherwise gFiltTab alone.
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
            i.Startuvaj(i.gFiltTab, "otkup")
        Else
            i.Startuvaj(i.gFiltTab)
        End If

        ' Show is called only for "E" or "G". Other output targets end after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then i.Show()

    End Sub
End Class
