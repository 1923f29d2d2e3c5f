' Builds and starts the article analysis report over material documents. The filter arguments pick
' a report template and title, become stored-procedure parameters, and are handed to an
' IzvPreglMater object. Control runs in four stages. First, flags and enum choices become short
' code strings. Next, lookup objects add readable names of the chosen filters to several title
' strings. Then the main sp_Anal_MatDok_Art command is filled, and the report object is configured
' with it. Outside rabat-list mode, one or two sub-report commands follow, built from a
' hand-repeated subset of the same filters; Startuvaj is called only after every command has been
' posted.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Partial Public Class IzvMater

    ''' <summary>
    ''' Most String filters follow one rule: an empty string means no filter and is sent as DBNull,
    ''' and any other text is sent as is, with numeric codes and dates converted first. DaNe flags
    ''' become "D"/"N" strings, and the enum arguments choose templates, titles and code letters.
    ''' EkranPrinter is stored as OutPutNa and decides whether the form is shown. IsporakaBr and
    ''' DivOdDok are optional; like several other arguments, they add a parameter only when set.
    ''' </summary>
    Public Shared Sub AAnalMatDok(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal PrOrgEd As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komint As String, ByVal VI As VlezIzlez, ByVal Stavki As DaNe, ByVal Danok As DaNe, ByVal Za As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dobav As String, ByVal Grupa As String, ByVal Podg As String, ByVal Lokacija As String, ByVal MU As MaterUsl, ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal SamoFisc As DaNe, ByVal Nivo As String, ByVal KFNivo As DaNe, ByVal Pat As String, ByVal PrikPoPodg As DaNe, ByVal KojRep As KakovReport, ByVal SifMest As String, ByVal ListaRabat As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal NemaKomint As DaNe, ByVal NemaPatnik As DaNe, ByVal [Operator] As String, ByVal wKomerc As String, ByVal PoKojDatum As String, ByVal KoiGradovi As String, ByVal PrikVredn As DaNe, ByVal Spremil As String, ByVal Prevoznik As String, ByVal LR_GrpBy As GrupirajPo, ByVal RabPlak As DaNe, ByVal RabKol As DaNe, ByVal RabAkc As DaNe, ByVal VkRab As Decimal, ByVal PlakRab As Decimal, ByVal KolRab As Decimal, ByVal AkcRab As Decimal, ByVal PlakRabDo As Decimal, ByVal KolRabDo As Decimal, ByVal AkcRabDo As Decimal, ByVal SamoIzleziZaUtovar As DaNe, ByVal KtoAnal As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String, ByVal Brend As String, ByVal AmbPoDok As DaNe, ByVal DogBr As String, ByVal SifReg As String, ByVal IspBr As String, ByVal TipDoks As String, ByVal NemaDiv As DaNe, ByVal Div As String, ByVal wSostIspor As Sostojba, ByVal Razbij As DaNe, ByVal PrikTezVol As DaNe, ByVal DatIsporOd As String, ByVal DatIsporDo As String, ByVal Masina As String, Optional ByVal IsporakaBr As String = "", Optional ByVal DivOdDok As DaNe = DaNe.Ne)

        Dim Sql As String
        ' The main command is filled completely before the report object exists and is then handed
        ' over through PostTekRep.
        Dim Cmd As New SqlCommand
        Dim IzvRep As IzvPreglMater
        Dim IRO As IzvPreglOpisi
        Dim KupDobav As KupuvacDobavuvac
        Dim wListaRabat As IzvIfcKom
        Dim MatUsl, Titl, TitlPod As String
        Dim wFlaOpisi() As String
        ' Gres is shared by every Podigni lookup below; this method reads only the Boolean results
        ' of those calls.
        Dim Gres As Greski
        Dim PecFisk, wSoVredn, SoDanok, vlez, Detal, wDetal, wTip2, Prevz, DopOpis, StavdaMB, wPrikCena As String
        Dim P1, P3, DopTit, DopTit2, wValue As String
        Dim wPNOsn, wPKol, wPAkc, wNemaKom, wNemaPat, wNemaDiv, wTezVol As String

        ' Default template name. The rabat-list branch, the loading-only flag and the KojRep
        ' choice can each replace it, and the KojRep block runs last, so its choice wins. Example:
        ' ListaRabat = Da, grouping PoArtkl and Kolic_Rabati = "D" first give crListaRabatGrp3Rab,
        ' but KojRep = PoKomintent then changes it to crAAMDKup.
        Dim SPRepNaz As String = "crPrAAnalMatDok"

        ' The procedure name is used both as CommandText of the main command and as the second
        ' argument of the report constructor.
        Sql = "sp_Anal_MatDok_Art"

        ' Base title from the resource text, upper-cased. Rabat-list mode and the PoNalog report
        ' overwrite it, and the final value goes both to the constructor and to the report's Text.
        Titl = resOpisi.GetStrRob("rt-analmatdokart").ToUpper

        ' These are the defaults for the code strings sent to the procedures and the report. The
        ' blocks below overwrite only those whose argument asks for it, so each default is what
        ' gets sent when the matching argument keeps its neutral value.
        wDetal = "P"
        TitlPod = ""
        DopTit2 = ""
        DopOpis = ""
        Prevz = ""
        SoDanok = "D"
        StavdaMB = "D"
        vlez = "V"
        MatUsl = "M"
        PecFisk = "N"
        KupDobav = KupuvacDobavuvac.Kupuvac
        P1 = "N"
        Detal = "N"
        wNemaKom = "N"
        wNemaPat = "N"
        wSoVredn = "N"
        P3 = "D"
        wPNOsn = "N"
        wPKol = "N"
        wPAkc = "N"
        ' A Kolic_Rabati value of "D" selects the three-rabat variants of the rabat-list
        ' templates; any other value keeps the plain variants.
        wValue = TekParam.ZemiStr("Kolic_Rabati")
        ' Read once here and passed unchanged to Prikazi, which is called only outside rabat-list
        ' mode and not for the PoKomintent report.
        wPrikCena = TekParam.ZemiStr("AMD_PrikPCenaX")
        DopTit = ""
        wNemaDiv = "N"
        wTezVol = "N"
        wListaRabat = New IzvIfcKom
        ' "S" is the neutral state of wTip2. While it stays "S", @Ispor is left out of the main
        ' command entirely instead of being sent as DBNull.
        wTip2 = "S"

        ' Each DaNe flag becomes a "D"/"N" string that later goes straight into a parameter. A
        ' flag that is not Da keeps "N".
        If RabPlak = DaNe.Da Then wPNOsn = "D"
        If RabKol = DaNe.Da Then wPKol = "D"
        If RabAkc = DaNe.Da Then wPAkc = "D"
        If NemaKomint = DaNe.Da Then wNemaKom = "D"
        If NemaPatnik = DaNe.Da Then wNemaPat = "D"
        If NemaDiv = DaNe.Da Then wNemaDiv = "D"
        If PrikTezVol = DaNe.Da Then wTezVol = "D"

        ' P3 is the grouping code for GrpBy and is used only in rabat-list mode. PoArtkl gives
        ' "A", PoKomint "K" and PoKasa "R"; PoDokument or any other value keeps "D".
        If LR_GrpBy = GrupirajPo.PoArtkl Then
            P3 = "A"
        ElseIf LR_GrpBy = GrupirajPo.PoKomint Then
            P3 = "K"
        ElseIf LR_GrpBy = GrupirajPo.PoKasa Then
            P3 = "R"
        End If

        ' Any grouping other than PoDokument uses the Grp templates, and Kolic_Rabati = "D" adds
        ' the 3Rab suffix, with PoKasa getting its own 3RabAA template. Example: LR_GrpBy = PoKasa
        ' with wValue = "N" gives crListaRabatGrp, because PoKasa is only told apart in the 3Rab
        ' branch.
        If ListaRabat = DaNe.Da Then
            If LR_GrpBy <> GrupirajPo.PoDokument Then
                If wValue = "D" Then
                    If LR_GrpBy = GrupirajPo.PoKasa Then
                        SPRepNaz = "crListaRabatGrp3RabAA"
                    Else
                        SPRepNaz = "crListaRabatGrp3Rab"
                    End If
                Else
                    SPRepNaz = "crListaRabatGrp"
                End If
            Else
                ' With PoDokument grouping, "D" gives crListaRabat3Rab and anything else gives
                ' crListaRabat, while P3 stays "D".
                If wValue = "D" Then
                    SPRepNaz = "crListaRabat3Rab"
                Else
                    SPRepNaz = "crListaRabat"
                End If
            End If
            ' The rabat list replaces the title and sets wDetal to "L", which later becomes the
            ' report's Orientacija.
            Titl = resOpisi.GetStrRob("rt-listarabatart").ToUpper
            wDetal = "L"
        Else
            ' The loading-only template is considered only outside rabat-list mode. The same flag
            ' later also suppresses PrikTezina.
            If SamoIzleziZaUtovar = DaNe.Da Then
                SPRepNaz = "crPrAAnalMatDokUtov"
            End If
        End If

        ' wSoVredn is used only as the last argument of the report's AAnalMatDok.
        If PrikVredn = DaNe.Da Then wSoVredn = "D"

        If PrikPoPodg = DaNe.Da Then P1 = "D"


        ' P1 starts as "N" or "D" from PrikPoPodg and gets "A" appended when AmbPoDok is set, so
        ' it is one of "N", "D", "NA" or "DA". The same AmbPoDok flag later decides whether the
        ' ambalaza sub-report is posted, which keeps the two in step.
        If AmbPoDok = DaNe.Da Then P1 = P1 + "A"

        If VI = VlezIzlez.Izlez Then
            KupDobav = KupuvacDobavuvac.Kupuvac
        ElseIf VI = VlezIzlez.Vlez Then
            KupDobav = KupuvacDobavuvac.Dobavuvac
        Else
            KupDobav = KupuvacDobavuvac.IKupIDob
        End If

        ' "X" means neither Materijali nor Uslugi was chosen. It is sent as DBNull for @MatUsl in
        ' both the main and the subgroup command.
        If MU = MaterUsl.Materijali Then
            MatUsl = "M"
        ElseIf MU = MaterUsl.Uslugi Then
            MatUsl = "U"
        Else
            MatUsl = "X"
        End If

        ' SoDanok defaults to "D", so a Danok value other than Da or Ne leaves it at "D". It
        ' reaches the report through AAnalMatDok, the description array through PopolniOpisi, and
        ' the subgroup procedure as @VratiCenaSoDanok.
        If Danok = DaNe.Da Then
            SoDanok = "D"
        ElseIf Danok = DaNe.Ne Then
            SoDanok = "N"
        End If

        ' StavdaMB follows the same pattern with default "D" and is passed only to the report's
        ' AAnalMatDok.
        If Stavki = DaNe.Da Then
            StavdaMB = "D"
        ElseIf Stavki = DaNe.Ne Then
            StavdaMB = "N"
        End If

        ' vlez carries VI into @VlIzl. Vlez gives "V", Izlez gives "I", and Site gives the empty
        ' string, which is sent as DBNull; any other VI value keeps the default "V".
        If VI = VlezIzlez.Vlez Then
            vlez = "V"
        ElseIf VI = VlezIzlez.Izlez Then
            vlez = "I"
        ElseIf VI = VlezIzlez.Site Then
            vlez = ""
        End If

        ' With SamoFisc, PecFisk becomes "D" and is sent to all three procedures as @PecFisc. The
        ' same flag also adds the first subtitle line just below.
        If SamoFisc = DaNe.Da Then PecFisk = "D"

        ' KojRep sets the Detal code passed to AAnalMatDok and the DopTit passed to Startuvaj. The
        ' PoKomintent and PoNalog cases also replace the template. A KojRep matching none of the
        ' four keeps Detal = "N" and an empty DopTit.
        If KojRep = KakovReport.PoArtikl Then
            Detal = "D"
            DopTit = "rekap"
        ElseIf KojRep = KakovReport.Detalen Then
            Detal = "2"
            DopTit = "det"
        ElseIf KojRep = KakovReport.PoKomintent Then
            SPRepNaz = "crAAMDKup"
            DopTit = "kom"
        ElseIf KojRep = KakovReport.PoNalog Then
            SPRepNaz = "crAAMDRNal"
            DopTit = "rabnal"
            ' Trim strips only the ends, so the embedded vbCrLf stays. With an empty IspBr the
            ' title ends in "BROJ" and the trailing space is removed. This title also overrides a
            ' rabat-list title set earlier.
            Titl = ("PRIEM" & vbCrLf & "CARINSKA DEKLARACIJA BROJ " & IspBr).Trim
        End If

        ' TitlPod, DopTit2, Prevz and DopOpis are built by appending pieces that mostly start with
        ' vbCrLf. The line breaks this leaves at either end are removed by the Trim calls when the
        ' strings are handed to the report.
        If SamoFisc = DaNe.Da Then TitlPod = TitlPod & resOpisi.GetStrRob("rt-samo_pec_fisk")

        ' Each lookup calls Podigni with PodigniOpcii.Postoecki and adds the code and its name
        ' only on a True result. An unknown code is still sent as a parameter but adds nothing to
        ' the heading.
        If PrOrgEd <> "" Then

            Dim OE As New BazaOrgEd
            If OE.Podigni(PrOrgEd, PodigniOpcii.Postoecki, Gres) Then
                TitlPod = TitlPod & vbCrLf & resOpisi.GetStrRob("orged-pren") & PrOrgEd & " " & OE.ImeOE
            End If

        End If

        ' KtoAnal is shown without a resource label, only as code and name. It is sent as
        ' @Kto_Anal to all three procedures.
        If KtoAnal <> "" Then

            Dim An As New BazaAnal
            If An.Podigni(KtoAnal, PodigniOpcii.Postoecki, Gres) Then
                TitlPod = TitlPod & vbCrLf & KtoAnal & " " & An.ImeAnal
            End If

        End If

        ' Only ArtOd decides whether the range line is added. ArtDo is appended as given, so with
        ' ArtDo empty the line ends right after the "p-do" text, and with only ArtDo set no line
        ' appears.
        If ArtOd <> "" Then
            TitlPod = TitlPod & vbCrLf & resOpisi.GetStrRob("p-art_od") & ArtOd & resOpisi.GetStrRob("p-do") & ArtDo
        End If

        ' Dobav feeds the DopTit2 heading here and is also sent as @Kto to the main and subgroup
        ' procedures.
        If Dobav <> "" Then
            Dim KDOb As New BazaKomint
            If KDOb.Podigni(Dobav, PodigniOpcii.Postoecki, Gres) Then
                DopTit2 = DopTit2 & resOpisi.GetStrRob("fa-dob") & Dobav & " " & KDOb.ImeKup
            End If
        End If

        ' The group piece is preceded and followed by vbCrLf. When Podg is also set, the subgroup
        ' line therefore follows an empty line; when Podg is empty, the trailing break is trimmed
        ' away.
        If Grupa <> "" Then
            Dim GRB As New BazaGrupi
            If GRB.Podigni(Grupa, PodigniOpcii.Postoecki, Gres) Then
                DopTit2 = DopTit2 & vbCrLf & Grupa & " " & GRB.ImeGrupa & vbCrLf
            End If
        End If

        If Podg <> "" Then
            Dim PG As New BazaPodgrupi
            If PG.Podigni(Podg, PodigniOpcii.Postoecki, Gres) Then
                DopTit2 = DopTit2 & vbCrLf & Podg & " " & PG.ImePodGr
            End If
        End If

        ' Prevz collects the carrier and Spremil text. It is passed, trimmed, to AAnalMatDok
        ' rather than to the constructor.
        If Prevoznik <> "" Then
            Dim Prev As New BazaPrevoznik
            If Prev.Podigni(Prevoznik, PodigniOpcii.Postoecki, Gres) Then
                Prevz = Prevz & vbCrLf & Prevoznik & " " & Prev.ImePrev
            End If
        End If

        ' Spremil is trimmed both for this check and for the @Spremil value, so a value made only
        ' of blanks neither shows here nor filters.
        If Spremil.Trim <> "" Then Prevz = Prevz & vbCrLf & resOpisi.GetStrRob("fa-spremil") & Spremil

        ' DopOpis is assigned here rather than appended. It is still empty at this point, so the
        ' effect is the same, but any piece placed above this block would be overwritten.
        If KDrugo6 <> "" Then
            Dim KD6 As New BazaKDrugo6
            If KD6.Podigni(KDrugo6, PodigniOpcii.Postoecki, Gres) Then
                DopOpis = KDrugo6 & "  " & KD6.Ime
            End If
        End If

        If KDrugo7 <> "" Then
            Dim KD7 As New BazaKDrugo7
            If KD7.Podigni(KDrugo7, PodigniOpcii.Postoecki, Gres) Then
                DopOpis = DopOpis & vbCrLf & KDrugo7 & "  " & KD7.Ime
            End If
        End If

        ' The title takes the trimmed operator code. @Sifra_Oper, however, receives [Operator] as
        ' given and is tested against the empty string untrimmed, so blanks alone are sent but add
        ' no line here.
        If [Operator].Trim <> "" Then DopOpis = DopOpis & vbCrLf & [Operator].Trim

        ' DogBr adds a description line and is also sent as @DogBr to all three procedures.
        If DogBr <> "" Then DopOpis = DopOpis & vbCrLf & resOpisi.GetStrRob("fa-dogbr") & " " & DogBr

        ' Div adds a description line and is sent as @Sifra_Div to the main and subgroup commands,
        ' next to the separate @NemaDivizija flag.
        If Div <> "" Then
            Dim Div2 As New BazaDivizii
            If Div2.Podigni(Div, PodigniOpcii.Postoecki, Gres) Then
                DopOpis = DopOpis & vbCrLf & Div & " " & Div2.Ime
            End If
        End If

        ' Only the two explicit states change wTip2 and add a subtitle line. Any other Sostojba
        ' value keeps "S", which leaves @Ispor out of the main command.
        If wSostIspor = Sostojba.Isporacani Then
            wTip2 = "D"
            TitlPod = TitlPod & vbCrLf & resOpisi.GetStrRob("ispor_nar")
        ElseIf wSostIspor = Sostojba.NeIsporacani Then
            wTip2 = "N"
            TitlPod = TitlPod & vbCrLf & resOpisi.GetStrRob("neispor_nar")
        End If

        ' Masina adds a description line here and, further down, the @Sifra_Mas parameter, which
        ' only the main command receives.
        If Masina <> "" Then
            Dim Masin As New BazaMasini
            If Masin.Podigni(Masina, PodigniOpcii.Postoecki, Gres) Then
                DopOpis = DopOpis & vbCrLf & Masina & "  " & Masin.ImeMas
            End If
        End If

        ' The command is a stored-procedure call, so CommandText holds the procedure name and
        ' SqlClient binds parameters by name. The order of the Add calls does not matter, but
        ' every added name must exist on the procedure or SQL Server rejects the call.
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Sql
            ' Numeric codes go through Convert.ToInt32. It accepts "007" as 7 but throws
            ' FormatException for text such as "12a" and OverflowException beyond the Int32 range;
            ' the empty-string test keeps the no-filter case away from it.
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If PrOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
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
            ' Dates are parsed by Convert.ToDateTime under the current culture, so the text must
            ' match the thread's date format. An unparsable string throws FormatException and ends
            ' the method before the report is created.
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
            If Dobav = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Dobav))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If
            ' The test is written the other way round from its neighbours, but the rule is the
            ' same: empty sends DBNull. Here the code goes through Konv.ObjVoInt instead of
            ' Convert.ToInt32.
            If wKomerc <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
            ' @PoKojDatum is the one filter sent without the empty-to-DBNull rule, so an empty
            ' PoKojDatum reaches the procedure as an empty string.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If Za = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
            End If
            ' Site leaves vlez empty, so this is where the choice of both directions becomes
            ' DBNull.
            If vlez = "" Then
                .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@VlIzl", vlez))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            If MatUsl = "X" Then
                .Parameters.Add(New SqlParameter("@MatUsl", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@MatUsl", MatUsl))
            End If
            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If
            ' @KFSifra_Nivo does not copy a string argument: DaNe.Ne sends DBNull and any other
            ' KFNivo value sends "D".
            If KFNivo = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
            End If
            ' @PecFisc is always sent as "D" or "N", never as DBNull. The same holds for
            ' @NemaKomint and @NemaPatnik below.
            .Parameters.Add(New SqlParameter("@PecFisc", PecFisk))
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            If SifMest = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Mest", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
            End If
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If
            If [Operator] = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            End If
            .Parameters.Add(New SqlParameter("@NemaKomint", wNemaKom))
            .Parameters.Add(New SqlParameter("@NemaPatnik", wNemaPat))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Prevoznik = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prev", Prevoznik))
            End If
            If Spremil.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Spremil", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Spremil", Spremil.Trim))
            End If
            ' The ten rabat range parameters are added only in rabat-list mode. The Decimal bounds
            ' are sent as given even when their matching So flag is "N".
            If ListaRabat = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@SoUcesOsn", wPNOsn))
                .Parameters.Add(New SqlParameter("@UcesOsnNad", PlakRab))
                .Parameters.Add(New SqlParameter("@UcesOsnDo", PlakRabDo))
                .Parameters.Add(New SqlParameter("@SoUcesKol", wPKol))
                .Parameters.Add(New SqlParameter("@UcesKolNad", KolRab))
                .Parameters.Add(New SqlParameter("@UcesKolDo", KolRabDo))
                .Parameters.Add(New SqlParameter("@SoUcesDod", wPAkc))
                .Parameters.Add(New SqlParameter("@UcesDodNad", AkcRab))
                .Parameters.Add(New SqlParameter("@UcesDodDo", AkcRabDo))
                .Parameters.Add(New SqlParameter("@VkUcesNad", VkRab))
            End If
            If KtoAnal = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto_Anal", KtoAnal))
            End If
            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If
            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If
            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If
            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If
            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If
            If KDrugo6 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            End If
            If KDrugo7 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
            End If
            If Brend = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_drg", Brend))
            End If
            .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
            ' IIf evaluates both branches before choosing, so Konv.ObjVoInt runs on SifReg, and
            ' below on Div, even when they are empty; its result is then discarded in favour of
            ' DBNull. The Object that IIf returns is accepted by the SqlParameter constructor.
            .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", DBNull.Value, Konv.ObjVoInt(SifReg))))
            .Parameters.Add(New SqlParameter("@ispratnica", IIf(IspBr = "", DBNull.Value, IspBr)))
            .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDoks = "", DBNull.Value, TipDoks)))
            .Parameters.Add(New SqlParameter("@NemaDivizija", wNemaDiv))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            ' These parameters are added only when their argument is set; otherwise they are
            ' absent from the command rather than sent as DBNull. For Razbij the value is always
            ' the fixed "D".
            If wTip2 <> "S" Then .Parameters.Add(New SqlParameter("@Ispor", wTip2))
            If Razbij = DaNe.Da Then .Parameters.Add(New SqlParameter("@RazbijSostav", "D"))
            If DatIsporOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Ispor_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Ispor_Od", Convert.ToDateTime(DatIsporOd)))
            End If
            If DatIsporDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Ispor_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Ispor_Do", Convert.ToDateTime(DatIsporDo)))
            End If
            ' IsporakaBr is sent as @Smena only when it is non-empty, and DivOdDok is sent as a
            ' fixed "D" only when it is Da.
            If IsporakaBr <> "" Then .Parameters.Add(New SqlParameter("@Smena", IsporakaBr))
            If DivOdDok = DaNe.Da Then .Parameters.Add(New SqlParameter("@DivOdDok", "D"))
            If Masina <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Mas", Masina))
        End With

        ' The report object is created only after the command is complete. The subtitle and
        ' DopTit2 are trimmed here, which removes the line breaks left at their ends.
        IzvRep = New IzvPreglMater(SPRepNaz, Sql, Titl, TitlPod.Trim, DopTit2.Trim)
        ' ImaFlaOpisi is switched on before the description array is filled and attached.
        IzvRep.ImaFlaOpisi = True
        IRO = New IzvPreglOpisi
        ' PopolniOpisi receives the filters again in its own long positional order, with empty
        ' strings and DaNe.Ne in the slots this report leaves unused, plus wFlaOpisi, which is
        ' then attached as FlaOpisi. Because the arguments are positional, a new filter must go
        ' into its matching slot rather than being appended.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDo, BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, "", "", "", DaNe.Ne, Komint, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipDok, TipDoks, "", "", TipNal, "", "", DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, KFNivo, "", DaNe.Ne, KoiGradovi, SifReg, DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", wKomerc, SoDanok, "", DaNe.Ne, "", wFlaOpisi, DatIsporOd, DatIsporDo)
        IzvRep.FlaOpisi = wFlaOpisi
        ' The unit code and unit group are kept on the report object as well as being sent as
        ' parameters.
        IzvRep.gSifraOe = OrgEd
        IzvRep.gGrupaOe = KoiOE
        ' Text receives the same final Titl that went to the constructor, including any rabat-list
        ' or PoNalog replacement.
        IzvRep.Text = Titl
        ' OutPutNa keeps EkranPrinter, the same value that decides the call to Show at the end.
        IzvRep.OutPutNa = EkranPrinter
        ' wDetal is "P" unless rabat-list mode set it to "L".
        IzvRep.Orientacija = wDetal
        ' The main command is posted before the formatting calls and before any sub-report.
        ' Startuvaj comes only after all of them.
        IzvRep.PostTekRep(Cmd)
        ' This passes the converted codes. For example, Danok = Ne, Stavki = Da, PrikPoPodg = Da
        ' with AmbPoDok = Da, KojRep = Detalen and PrikVredn = Ne give "N", "D", "DA", "2" and
        ' "N", after the two description strings.
        IzvRep.AAnalMatDok(SoDanok, StavdaMB, DopOpis.Trim, Prevz.Trim, P1, Detal, wSoVredn)
        ' Rabat-list mode only applies the grouping code. Otherwise the report gets the price
        ' setting and, outside the loading-only template, the weight setting; the PoKomintent
        ' report gets neither.
        If ListaRabat = DaNe.Da Then
            IzvRep.GrpBy(P3)
        Else
            If KojRep <> KakovReport.PoKomintent Then IzvRep.Prikazi(wPrikCena)
            ' Because of the nested single-line If, PrikTezina needs both a KojRep other than
            ' PoKomintent and SamoIzleziZaUtovar = Ne.
            If KojRep <> KakovReport.PoKomintent Then If SamoIzleziZaUtovar = DaNe.Ne Then IzvRep.PrikTezina(wTezVol)
        End If

        ' Sub-report commands are built and posted only outside rabat-list mode.
        If ListaRabat = DaNe.Ne Then
            ' The subgroup command repeats the main filters by hand, so a filter added to the main
            ' command reaches this sub-report only if it is added here too. It sends no rabat,
            ' @Ispor, @Smena, @Sifra_drg, @Sifra_Mas or Drugo6/Drugo7 parameters. It adds
            ' @VratiCenaSoDanok and @SoTezini.
            Dim CmdSub As New SqlCommand
            With CmdSub
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                ' Clear removes nothing from this fresh command; only the later reuse of CmdSub
                ' depends on clearing.
                .Parameters.Clear()
                .CommandText = "sp_Anal_MatDok_Art_Podgrupi"
                If TipNal = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
                End If
                If TipDok = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
                End If
                If OrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
                End If
                If KoiOE = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
                End If
                If PrOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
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
                If Dobav = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Dobav))
                End If
                If Komint = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
                End If
                If wKomerc <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                End If
                .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
                If Za = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
                End If
                If vlez = "" Then
                    .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@VlIzl", vlez))
                End If
                If ArtOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
                End If
                If ArtDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
                End If
                If Grupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podg = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
                End If
                If Lokacija = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
                End If
                If MatUsl = "X" Then
                    .Parameters.Add(New SqlParameter("@MatUsl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@MatUsl", MatUsl))
                End If
                If Nivo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
                End If
                If KFNivo = DaNe.Ne Then
                    .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
                End If
                .Parameters.Add(New SqlParameter("@PecFisc", PecFisk))
                If Pat = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
                End If
                If SifMest = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Mest", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
                End If
                ' Only the subgroup procedure receives @VratiCenaSoDanok. It carries SoDanok,
                ' which is "D" unless Danok = Ne.
                .Parameters.Add(New SqlParameter("@VratiCenaSoDanok", SoDanok))
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                End If
                If [Operator] = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
                End If
                .Parameters.Add(New SqlParameter("@NemaKomint", wNemaKom))
                .Parameters.Add(New SqlParameter("@NemaPatnik", wNemaPat))
                If KoiGradovi = "" Then
                    .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
                End If
                If Prevoznik = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Prev", Prevoznik))
                End If
                If Spremil.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Spremil", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Spremil", Spremil.Trim))
                End If
                If KtoAnal = "" Then
                    .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto_Anal", KtoAnal))
                End If
                If KDrugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
                End If
                If KDrugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
                End If
                If KDrugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
                End If
                If KDrugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
                End If
                If KDrugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
                End If
                If KDrugo6 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
                End If
                If KDrugo7 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
                End If
                .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
                .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", DBNull.Value, Konv.ObjVoInt(SifReg))))
                .Parameters.Add(New SqlParameter("@ispratnica", IIf(IspBr = "", DBNull.Value, IspBr)))
                .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDoks = "", DBNull.Value, TipDoks)))
                .Parameters.Add(New SqlParameter("@NemaDivizija", wNemaDiv))
                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
                If DatIsporOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Ispor_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Ispor_Od", Convert.ToDateTime(DatIsporOd)))
                End If
                If DatIsporDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Ispor_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Ispor_Do", Convert.ToDateTime(DatIsporDo)))
                End If
                ' @SoTezini carries the PrikTezVol flag as "D"/"N". The main report gets the same
                ' value through PrikTezina.
                .Parameters.Add(New SqlParameter("@SoTezini", wTezVol))
            End With
            ' PostSubReport receives the command together with the procedure name it runs.
            IzvRep.PostSubReport(CmdSub, "sp_Anal_MatDok_Art_Podgrupi")
            ' The ambalaza sub-report is added only with AmbPoDok = Da, the same flag that
            ' appended "A" to P1.
            If AmbPoDok = DaNe.Da Then
                With CmdSub
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem
                    .CommandType = CommandType.StoredProcedure
                    ' The same CmdSub object is reused, so Clear removes the subgroup parameters
                    ' before the ambalaza set is built. Without it, the ambalaza call on this
                    ' object would also carry every subgroup parameter.
                    .Parameters.Clear()
                    ' The ambalaza procedure gets a narrower set of filters. It has no @Kto,
                    ' article range, group, subgroup, location, MatUsl or Drugo filters, and no
                    ' delivery dates, so a filter added elsewhere needs its own decision here.
                    .CommandText = "sp_Anal_MatDok_Ambalaza"
                    If TipNal = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
                    End If
                    If TipDok = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
                    End If
                    If OrgEd = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
                    End If
                    If KoiOE = "" Then
                        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
                    End If
                    If PrOrgEd = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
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
                    If Komint = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
                    End If
                    If wKomerc <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                    End If
                    .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
                    If Za = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
                    End If
                    If vlez = "" Then
                        .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@VlIzl", vlez))
                    End If
                    If Nivo = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
                    End If
                    If KFNivo = DaNe.Ne Then
                        .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
                    End If
                    .Parameters.Add(New SqlParameter("@PecFisc", PecFisk))
                    If Pat = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
                    End If
                    If SifMest = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Mest", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
                    End If
                    .Parameters.Add(New SqlParameter("@NemaKomint", wNemaKom))
                    .Parameters.Add(New SqlParameter("@NemaPatnik", wNemaPat))
                    If KoiGradovi = "" Then
                        .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
                    End If
                    If Prevoznik = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Prev", Prevoznik))
                    End If
                    If Spremil.Trim = "" Then
                        .Parameters.Add(New SqlParameter("@Spremil", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Spremil", Spremil.Trim))
                    End If
                    If KtoAnal = "" Then
                        .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Kto_Anal", KtoAnal))
                    End If
                    If KDrugo1 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
                    End If
                    If KDrugo2 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
                    End If
                    If KDrugo3 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
                    End If
                    If KDrugo4 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
                    End If
                    If KDrugo5 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
                    End If
                    If KDrugo6 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
                    End If
                    If KDrugo7 = "" Then
                        .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
                    End If
                    If [Operator] = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
                    End If
                    ' @DogBr, @Sifra_Reg and @TipDok follow the same IIf rule as in the other two
                    ' commands. @ispratnica and the division parameters are not sent here.
                    .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
                    .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", DBNull.Value, Konv.ObjVoInt(SifReg))))
                    .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDoks = "", DBNull.Value, TipDoks)))
                End With
                ' Posted after the subgroup sub-report, so the report receives its sub-report
                ' commands in that order.
                IzvRep.PostSubReport(CmdSub, "sp_Anal_MatDok_Ambalaza")
            End If
        End If

        ' Startuvaj runs after every command has been posted. It receives DopTit, which is empty
        ' unless KojRep matched one of the four report kinds.
        IzvRep.Startuvaj(DopTit)

        ' Only "E" and "G" show the form here. Any other EkranPrinter value leaves it unshown by
        ' this method, with OutPutNa already holding that value.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvRep.Show()

    End Sub

End Class
