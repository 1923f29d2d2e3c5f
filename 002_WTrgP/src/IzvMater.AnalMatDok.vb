' Builds and launches the material-documents analysis report from a large set of filters given as
' text and DaNe flags. It first turns the options into the short text codes the stored procedures
' take, picks a report template and main procedure from the report kind and the "AnalMatStavki"
' setting, and assembles two header texts from lookups of the chosen codes. It then fills a
' stored-procedure command in which every empty filter becomes NULL, and hands it to an
' IzvPreglMater report object together with the header texts and flags. Non-summary reports get a
' second, subgroup command carrying nearly the same filters, and a requested differences view gets
' a third, smaller one. Only after all of these are posted is the report started and, for screen
' output codes, shown.
Imports System.Data.SqlClient
Imports WTrgP.Konstanti

Partial Public Class IzvMater

    ''' <summary>
    ''' Every filter arrives as text, and an empty string means the filter is not applied. Non-empty
    ''' numeric and date filters are converted with Convert.ToInt32 or Convert.ToDateTime while the
    ''' commands are built, so text that does not parse throws there; for the main command this
    ''' happens before the report object is created. EkranPrinter becomes the report's output target
    ''' and also decides at the end whether the window is shown.
    ''' </summary>
    Public Shared Sub AnalMatDok(ByVal EkranPrinter As String, _
        ByVal TipNal As String, ByVal TipDok As String, _
        ByVal OrgEd As String, ByVal PrOrgEd As String, _
        ByVal BrNalOd As String, ByVal BrNalDo As String, _
        ByVal BrDokOd As String, ByVal BrDokDo As String, _
        ByVal DatDokOd As String, ByVal DatDokDO As String, _
        ByVal DatNalOd As String, ByVal DatNalDo As String, _
        ByVal Komint As String, ByVal VI As VlezIzlez, _
        ByVal sKakovRep As KakovReport, ByVal Stavki As DaNe, _
        ByVal Danok As DaNe, ByVal Za As String, ByVal KoiOE As String, _
        ByVal KojaGOrgEd As String, ByVal SamoFisc As DaNe, _
        ByVal SamoNeFisc As DaNe, ByVal Nivo As String, _
        ByVal KFNivo As DaNe, ByVal KFPrima As DaNe, _
        ByVal Pat As String, ByVal PrikPoPodg As DaNe, ByVal SifMest As String, _
        ByVal IznosOd As String, ByVal IznosDo As String, _
        ByVal PoToc200 As DaNe, _
        ByVal Drugo1 As String, ByVal Drugo2 As String, _
        ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
        ByVal NemaKomint As DaNe, ByVal NemaPatnik As DaNe, ByVal [Operator] As String, _
        ByVal PoKojDatum As String, ByVal wKomerc As String, ByVal KoiGradovi As String, _
        ByVal Podr As String, ByVal FinRazl As DaNe, ByVal BezOdbRabat As DaNe, _
        ByVal SifDiv As String, ByVal NemaDiv As DaNe, ByVal Spremil As String, _
        ByVal Prevoznik As String, ByVal PrikTez As DaNe, ByVal PrikPersDan As DaNe, _
        ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, _
        ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal KDrugo6 As String, _
        ByVal KDrugo7 As String, ByVal DogBr As String, ByVal SifReg As String, ByVal TipDoks As String, _
        ByVal wSostIspor As Sostojba, ByVal Masina As String, _
        ByVal DatIsporOd As String, ByVal DatIsporDo As String)

        Dim KandPog, [Optional] As String
        Dim Cmd As New SqlClient.SqlCommand
        Dim rIzvPreglMater As IzvPreglMater
        Dim rIzvPreglOpisi As IzvPreglOpisi

        Dim wKupDob As KupuvacDobavuvac
        Dim PoPeriod, Delovi As String
        Dim IzvIfcKom1 As IzvIfcKom
        Dim Naslov As String
        Dim FlagOpisi() As String
        Dim Greska As Greski
        Dim PecFisc, PrikDatDosp, PoPodg, sBezOdbRabat, SoSopstvenPrevoz, sFinRazl, TipIzveSub, OrderKomint As String
        ' Default template is the document-level product report. The report-kind and KandPog
        ' branches below may replace it, and the final name also decides near the end whether
        ' AMDBezOdbRabat and Prikazi are called.
        Dim ImeRpt As String = "crPrAnalMatDokDokr"

        ' TipIzveSub is the procedure run for the main report, and OrderKomint is the name handed
        ' to the report object with it. They start equal but can differ: a summary report with
        ' KandPog "D" runs sp_Anal_MatDok_Sum_PoTipDok_PoStavki while OrderKomint stays
        ' sp_Anal_MatDok_Sum_PoTipDok.
        TipIzveSub = "sp_Anal_MatDok"
        OrderKomint = "sp_Anal_MatDok"
        ' The uppercased resource title is used twice: as the heading passed to the constructor
        ' and as the window Text set later.
        Naslov = modPrv.resOpisi.GetStrRob("rt-analmatdok").ToUpper

        ' wIspor starts at "S", the value that keeps @Ispor out of the main command unless a
        ' delivery state is chosen below.
        Dim wIspor, NemaDivizija, sNemaKomint, sNemaPatnik, StavkiDDV, SoStanje As String
        Dim Orientacija As String = "P"

        Delovi = ""
        [Optional] = ""
        ' These "D" defaults survive only when Danok or Stavki is neither Da nor Ne, because the
        ' branches below overwrite them in both of those cases.
        StavkiDDV = "D"
        Dim SoAmbalaza1 As String = "D"

        Dim PoGradovi, PoDebKred, SoTezini As String
        ' SoMagacini becomes @VlIzl in both procedure calls; the VI test below replaces this
        ' default.
        Dim SoMagacini As String = "V"
        PecFisc = ""
        wKupDob = KupuvacDobavuvac.Kupuvac
        PoPodg = "N"

        ' Read from the current parameter set as stored and only passed through to AnalMatDok.
        PrikDatDosp = TekParam.ZemiStr("AMD_PrikDatDosp")

        ' Trimmed so stray spaces do not matter. Only the exact value "D" switches the report to
        ' its item-level template and procedures; any other text keeps the document-level ones.
        KandPog = TekParam.ZemiStr("AnalMatStavki").Trim

        PoPeriod = ""
        sNemaKomint = "N"
        sNemaPatnik = "N"
        NemaDivizija = "N"
        sFinRazl = "N"
        ' A two-letter code in which the first letter follows BezOdbRabat and the second follows
        ' Danok. It stays "NN" whenever BezOdbRabat is not Da, whatever Danok is.
        sBezOdbRabat = "NN"
        PoGradovi = "N"
        SoTezini = "N"
        PoDebKred = "N"
        IzvIfcKom1 = New IzvIfcKom

        wIspor = "S"
        ' Each DaNe option becomes a text code, and anything other than Da keeps the "N" default.
        ' PrikPersDan is the exception: it maps to "PD" in PoDebKred, which is used only as the
        ' argument to Prikazi.
        If PrikPoPodg = DaNe.Da Then PoPodg = "D"
        If NemaKomint = DaNe.Da Then sNemaKomint = "D"
        If NemaPatnik = DaNe.Da Then sNemaPatnik = "D"
        If NemaDiv = DaNe.Da Then NemaDivizija = "D"
        If FinRazl = DaNe.Da Then sFinRazl = "D"
        If PrikTez = DaNe.Da Then SoTezini = "D"
        If PrikPersDan = DaNe.Da Then PoDebKred = "PD"

        ' Example: BezOdbRabat = Da with Danok = Ne gives "DN", and with Danok = Da it gives "DD".
        If BezOdbRabat = DaNe.Da Then
            If Danok = DaNe.Da Then
                sBezOdbRabat = "DD"
            Else
                sBezOdbRabat = "DN"
            End If
        End If

        ' The report kind picks the template. Zbiren also switches both procedure names to the
        ' per-document-type summary. PoDen and PoMesec keep the default template and only set
        ' PoPeriod to "D" or "M" for AnalMatDok. PoGrad also sets PoGradovi, which is later sent
        ' as @PoGradovi, and Detalen changes nothing.
        If sKakovRep = KakovReport.Zbiren Then
            ImeRpt = "crZbAnalMatDok"
            TipIzveSub = "sp_Anal_MatDok_Sum_PoTipDok"
            OrderKomint = "sp_Anal_MatDok_Sum_PoTipDok"
        Else
            If sKakovRep <> KakovReport.Detalen Then
                If sKakovRep = KakovReport.PoDen Then
                    PoPeriod = "D"
                ElseIf sKakovRep = KakovReport.PoMesec Then
                    PoPeriod = "M"
                ElseIf sKakovRep = KakovReport.PoKomintent Then
                    ImeRpt = "crAMDKupDokr"
                ElseIf sKakovRep = KakovReport.PoGrad Then
                    ImeRpt = "crAMDGradDokr"
                    PoGradovi = "D"
                End If
            End If
        End If

        ' Runs after the report-kind choice and overrides it. Trace: PoGrad with KandPog "D" ends
        ' with ImeRpt crAMDGradStavr, TipIzveSub and OrderKomint sp_Anal_MatDok_PoStavki, and
        ' PoGradovi "D". Detalen, PoDen and PoMesec all land on crPrAnalMatDokStavr. In the
        ' summary case only TipIzveSub changes, so the template stays crZbAnalMatDok.
        If KandPog = "D" Then
            If sKakovRep = KakovReport.Zbiren Then
                TipIzveSub = "sp_Anal_MatDok_Sum_PoTipDok_PoStavki"
            Else
                If sKakovRep = KakovReport.PoKomintent Then
                    ImeRpt = "crAMDKupStavr"
                ElseIf sKakovRep = KakovReport.PoGrad Then
                    ImeRpt = "crAMDGradStavr"
                    PoGradovi = "D"
                Else
                    ImeRpt = "crPrAnalMatDokStavr"
                End If
                TipIzveSub = "sp_Anal_MatDok_PoStavki"
                OrderKomint = "sp_Anal_MatDok_PoStavki"
            End If
        End If

        ' wKupDob is only handed to the report object as gKupuvacDobavuvac. Any VI other than
        ' Izlez or Vlez selects IKupIDob.
        If VI = VlezIzlez.Izlez Then
            wKupDob = KupuvacDobavuvac.Kupuvac
        ElseIf VI = VlezIzlez.Vlez Then
            wKupDob = KupuvacDobavuvac.Dobavuvac
        Else
            wKupDob = KupuvacDobavuvac.IKupIDob
        End If

        If Danok = DaNe.Da Then
            StavkiDDV = "D"
        ElseIf Danok = DaNe.Ne Then
            StavkiDDV = "N"
        End If

        If Stavki = DaNe.Da Then
            SoAmbalaza1 = "D"
        ElseIf Stavki = DaNe.Ne Then
            SoAmbalaza1 = "N"
        End If

        ' For Site the code is emptied, so @VlIzl is sent as NULL. A VI outside these three keeps
        ' the default "V".
        If VI = VlezIzlez.Vlez Then
            SoMagacini = "V"
        ElseIf VI = VlezIzlez.Izlez Then
            SoMagacini = "I"
        ElseIf VI = VlezIzlez.Site Then
            SoMagacini = ""
        End If

        ' PecFisc is set only when exactly one of the two options is Da. If both or neither are Da
        ' it stays empty, which sends @PecFisc as NULL and adds no header line.
        If SamoFisc = DaNe.Da AndAlso SamoNeFisc = DaNe.Ne Then
            PecFisc = "D"
        ElseIf SamoFisc = DaNe.Ne AndAlso SamoNeFisc = DaNe.Da Then
            PecFisc = "N"
        End If

        ' Delovi collects header lines. This line is added first and without a line break, and
        ' every later piece starts with vbNewLine. The Trim at the constructor call removes the
        ' leading break left when this line is absent.
        If PecFisc = "D" Then
            Delovi = Delovi & modPrv.resOpisi.GetStrRob("rt-samo_pec_fisk")
        ElseIf PecFisc = "N" Then
            Delovi = Delovi & modPrv.resOpisi.GetStrRob("rt-samo_pec_nefisk")
        End If

        '---------------


        If PrOrgEd <> "" Then
            ' Each lookup appends the code and name only when Podigni finds an existing record. If
            ' it does not, the header gets nothing, yet the same code is still sent as a filter to
            ' the procedures.
            Dim rOrgEd As New BazaOrgEd
            If rOrgEd.Podigni(PrOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                Delovi = Delovi & vbNewLine & modPrv.resOpisi.GetStrRob("orged-pren") & PrOrgEd & " " & rOrgEd.ImeOE
            End If
        End If

        If Prevoznik <> "" Then
            Dim rPrevoznik As New BazaPrevoznik
            If rPrevoznik.Podigni(Prevoznik, PodigniOpcii.Postoecki, Greska) = True Then
                Delovi = Delovi & vbNewLine & Prevoznik & " " & rPrevoznik.ImePrev
            End If
        End If

        If SifMest <> "" Then
            Dim rProdmest As New BazaProdMest
            If rProdmest.Podigni(SifMest, PodigniOpcii.Postoecki, Greska) = True Then
                ' Only the code is added here, not a name from the record that was read.
                Delovi = Delovi & vbNewLine & SifMest
            End If
        End If


        ' Added trimmed and without a lookup. The @Sifra_Oper parameter tests the untrimmed value,
        ' so text of only spaces adds no header line but is still sent as a non-NULL value.
        If [Operator].Trim <> "" Then
            Delovi = Delovi & vbNewLine & [Operator].Trim
        End If


        If BezOdbRabat = DaNe.Da Then
            Delovi = Delovi & vbNewLine & modPrv.resOpisi.GetStrRob("izn-pred-odbrabat")
        End If


        ' [Optional] always starts with exactly one of three texts. When PrikTez is Da, the
        ' rt-tezini text is used and takes priority. Otherwise StavkiDDV chooses the with-tax or
        ' without-tax text. Every later line is appended after a vbNewLine.
        If PrikTez = DaNe.Da Then
            [Optional] = modPrv.resOpisi.GetStrRob("rt-tezini")
        ElseIf StavkiDDV = "D" Then
            [Optional] = modPrv.resOpisi.GetStrRob("rt-so_danok").ToUpper
        Else
            [Optional] = modPrv.resOpisi.GetStrRob("rt-bez_danok").ToUpper
        End If

        If SifDiv <> "" Then
            Dim rDivizija As New BazaDivizii
            If rDivizija.Podigni(SifDiv, PodigniOpcii.Postoecki, Greska) = True Then
                [Optional] = [Optional] & vbNewLine & SifDiv & " " & rDivizija.Ime
            End If
        End If

        ' The header test and the parameter both use the trimmed Spremil, but the header line
        ' shows it untrimmed after the resource prefix.
        If Spremil.Trim <> "" Then
            [Optional] = [Optional] & vbNewLine & modPrv.resOpisi.GetStrRob("fa-spremil") & Spremil
        End If


        ' KDrugo6 and KDrugo7 are joined to their names with two spaces. As with the other
        ' lookups, a failed Podigni only skips the header line.
        If KDrugo6 <> "" Then
            Dim rKDrugo6 As New BazaKDrugo6
            If rKDrugo6.Podigni(KDrugo6, PodigniOpcii.Postoecki, Greska) Then
                [Optional] = [Optional] & vbNewLine & KDrugo6 & "  " & rKDrugo6.Ime
            End If
        End If

        If KDrugo7 <> "" Then
            Dim rKDrugo7 As New BazaKDrugo7
            If rKDrugo7.Podigni(KDrugo7, PodigniOpcii.Postoecki, Greska) Then
                [Optional] = [Optional] & vbNewLine & KDrugo7 & "  " & rKDrugo7.Ime
            End If
        End If

        If DogBr <> "" Then
            [Optional] = [Optional] & vbNewLine & modPrv.resOpisi.GetStrRob("fa-dogbr") & " " & DogBr
        End If

        ' The delivery state sets both the @Ispor code and a header line. Any other state leaves
        ' wIspor at "S", so no line is added and @Ispor is left out. The subgroup command never
        ' gets @Ispor in any case.
        If wSostIspor = Sostojba.Isporacani Then
            wIspor = "D"
            Delovi = Delovi & vbNewLine & modPrv.resOpisi.GetStrRob("ispor_nar")
        ElseIf wSostIspor = Sostojba.NeIsporacani Then
            wIspor = "N"
            Delovi = Delovi & vbNewLine & modPrv.resOpisi.GetStrRob("neispor_nar")
        End If

        ' Masina is the one filter that is omitted from the main command when empty, instead of
        ' being sent as NULL.
        If Masina <> "" Then
            Dim rMasina As New BazaMasini()
            If rMasina.Podigni(Masina, PodigniOpcii.Postoecki, Greska) Then
                [Optional] = [Optional] & vbNewLine & Masina & "  " & rMasina.ImeMas
            End If
        End If
        '-----------------
        With Cmd
            ' Uses the shared connection cn and the long timeout from TekOpc. The differences
            ' command further down takes the standard timeout instead.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = TipIzveSub
            ' These two parameters are added only for the two non-summary procedures; the summary
            ' procedures never receive them.
            If TipIzveSub = "sp_Anal_MatDok" OrElse TipIzveSub = "sp_Anal_MatDok_PoStavki" Then
                .Parameters.Add(New SqlParameter("@BezOdbRabat", sBezOdbRabat))
                .Parameters.Add(New SqlParameter("@PoGradovi", PoGradovi))
            End If


            ' From here an unset filter is still added, with DBNull.Value, rather than left out.
            ' Convert.ToInt32 throws on text that is not a whole number, which ends the method
            ' before the report is built.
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

            ' Convert.ToDateTime parses with the current culture, so the date text must follow
            ' that culture's format.
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDO = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDO)))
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

            ' Komint is sent as text, unlike the numeric codes above.
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If

            ' The test is written the other way round but follows the same rule: empty gives NULL,
            ' otherwise the value goes through Konv.ObjVoInt.
            If wKomerc <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If

            ' Always sent exactly as given; an empty PoKojDatum goes as an empty string, not NULL.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))


            If Za = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
            End If

            If SoMagacini = "" Then
                .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@VlIzl", SoMagacini))
            End If

            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' These flags are NULL only for Ne. Any other DaNe value sends "D".
            If KFNivo = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
            End If

            If KFPrima = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_prim", "D"))
            End If

            If PecFisc = "" Then
                .Parameters.Add(New SqlParameter("@PecFisc", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@PecFisc", PecFisc))
            End If

            ' @SoDDV goes only to the summary procedures. The detailed ones get the tax choice
            ' through the second letter of @BezOdbRabat instead.
            If sKakovRep = KakovReport.Zbiren Then
                .Parameters.Add(New SqlParameter("@SoDDV", StavkiDDV))
            End If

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

            If [Operator] = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            ' These are always sent, as "D" or "N", never NULL.
            .Parameters.Add(New SqlParameter("@NemaKomint", sNemaKomint))
            .Parameters.Add(New SqlParameter("@NemaPatnik", sNemaPatnik))

            .Parameters.Add(New SqlParameter("@SoTezini", SoTezini))

            ' This condition holds exactly when TipIzveSub was set to sp_Anal_MatDok_PoStavki, so
            ' @Drugo1 to @Drugo5 reach only that procedure.
            If KandPog = "D" AndAlso sKakovRep <> KakovReport.Zbiren Then

                If Drugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If

                If Drugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                End If

                If Drugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                End If

                If Drugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                End If

                If Drugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                End If


            End If


            .Parameters.Add(New SqlParameter("@NemaDivizija", NemaDivizija))

            ' IIf evaluates both arguments, so Konv.ObjVoInt runs on SifDiv even when it is empty.
            ' Only the selected value is sent.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", System.DBNull.Value, Konv.ObjVoInt(SifDiv))))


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

            ' The same IIf rule holds for SifReg. DogBr and TipDoks are sent as text.
            .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", System.DBNull.Value, DogBr)))
            .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", System.DBNull.Value, Konv.ObjVoInt(SifReg))))
            .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDoks = "", System.DBNull.Value, TipDoks)))


            ' Sent only when a delivery state was chosen, keeping the parameter absent for "S".
            If wIspor <> "S" Then .Parameters.Add(New SqlParameter("@Ispor", wIspor))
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

            If Masina <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Mas", Masina))
            End If
        End With

        ' Delovi and [Optional] are trimmed here, which drops the leading line break left when the
        ' first piece of Delovi was skipped.
        rIzvPreglMater = New IzvPreglMater(ImeRpt, OrderKomint, Naslov, Delovi.Trim, [Optional].Trim)
        rIzvPreglMater.ImaFlaOpisi = True
        rIzvPreglOpisi = New IzvPreglOpisi


        ' Arguments are positional, so each filter must stay in its slot; the slots this report
        ' has no value for get empty strings or DaNe.Ne. FlagOpisi is declared without a value
        ' above, so what the report receives on the next line is whatever it holds after this
        ' call.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDO, _
        BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, "", "", _
        "", DaNe.Ne, Komint, DaNe.Ne, "", DaNe.Ne, _
         "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", TipDok, TipDoks, _
        "", "", TipNal, "", "", _
        DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, _
        DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", _
        DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, KFNivo, _
        "", DaNe.Ne, KoiGradovi, SifReg, DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, _
        DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", _
         "", DaNe.Ne, "", "", "", _
        "", "", PoKojDatum, "", "", "", "", _
        wKomerc, StavkiDDV, "", DaNe.Ne, "", FlagOpisi, DatIsporOd, DatIsporDo)
        ' The report object is configured before any command is posted to it.
        rIzvPreglMater.FlaOpisi = FlagOpisi
        rIzvPreglMater.gSifraOe = OrgEd
        rIzvPreglMater.gGrupaOe = KoiOE
        rIzvPreglMater.gKupuvacDobavuvac = wKupDob
        rIzvPreglMater.Text = Naslov
        rIzvPreglMater.OutPutNa = EkranPrinter
        rIzvPreglMater.Orientacija = Orientacija
        ' The main command is handed over only once all its parameters are in place. The subreport
        ' commands are posted after it, and Startuvaj runs last.
        rIzvPreglMater.PostTekRep(Cmd)
        ' Passes the derived codes, among them PoPeriod, PecFisc and sFinRazl. IznosOd, IznosDo,
        ' Podr and PoToc200 are passed on unchanged and are not sent to any procedure here.
        rIzvPreglMater.AnalMatDok(StavkiDDV, SoAmbalaza1, SoStanje, SoSopstvenPrevoz, _
        PoPodg, PrikDatDosp, KandPog, PoPeriod, sKakovRep, _
        IznosOd, IznosDo, PoToc200, PecFisc, Podr, sFinRazl)

        ' Only the two product-level templates get these calls. The summary, per-partner and
        ' per-city templates never receive sBezOdbRabat or PoDebKred this way.
        If ImeRpt = "crPrAnalMatDokStavr" OrElse ImeRpt = "crPrAnalMatDokDokr" Then
            rIzvPreglMater.AMDBezOdbRabat(sBezOdbRabat)
            rIzvPreglMater.Prikazi(PoDebKred)
        End If


        ' Non-summary reports get the weights setting and a subgroup subreport; summary reports
        ' skip this whole block.
        If sKakovRep <> KakovReport.Zbiren Then
            rIzvPreglMater.PrikTezina(SoTezini)

            ' Cmd1 repeats most main filters with some differences. It has no @BezOdbRabat,
            ' @PoGradovi, @Ispor or @Sifra_Mas, and it adds @VratiCenaSoDanok. It also sends
            ' @Drugo1 to @Drugo5 whenever KandPog is "D", since this block is never reached for a
            ' summary.
            Dim Cmd1 As New SqlClient.SqlCommand
            With Cmd1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()

                ' The same KandPog test picks the name given to PostSubReport below, so the two
                ' tests must change together.
                If KandPog <> "D" Then
                    .CommandText = "sp_Anal_MatDok_Podgrupi"
                Else
                    .CommandText = "sp_Anal_MatDok_Art_Podgrupi"
                End If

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

                If DatDokDO = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDO)))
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

                If SoMagacini = "" Then
                    .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@VlIzl", SoMagacini))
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

                If KFPrima = DaNe.Ne Then
                    .Parameters.Add(New SqlParameter("@KFSifra_prim", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFSifra_prim", "D"))
                End If


                If PecFisc = "" Then
                    .Parameters.Add(New SqlParameter("@PecFisc", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@PecFisc", PecFisc))
                End If

                If sKakovRep = KakovReport.Zbiren Then
                    .Parameters.Add(New SqlParameter("@SoDDV", StavkiDDV))
                End If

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

                '@Sifra_Oper
                If [Operator] = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
                End If

                If KoiGradovi = "" Then
                    .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
                End If

                ' Receives the same "D"/"N" tax code as the main report, so the subgroup view
                ' follows the main report's tax choice.
                .Parameters.Add(New SqlParameter("@VratiCenaSoDanok", StavkiDDV))

                .Parameters.Add(New SqlParameter("@NemaKomint", sNemaKomint))
                .Parameters.Add(New SqlParameter("@NemaPatnik", sNemaPatnik))

                If KandPog = "D" Then

                    If Drugo1 = "" Then
                        .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                    End If
                    If Drugo2 = "" Then
                        .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                    End If

                    If Drugo3 = "" Then
                        .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                    End If

                    If Drugo4 = "" Then
                        .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                    End If

                    If Drugo5 = "" Then
                        .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                    End If

                End If

                ' The division filters come after the Drugo block here, but the parameters are
                ' named, so their position in the list does not matter.
                .Parameters.Add(New SqlParameter("@NemaDivizija", NemaDivizija))

                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", System.DBNull.Value, Konv.ObjVoInt(SifDiv))))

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


                .Parameters.Add(New SqlParameter("@SoTezini", SoTezini))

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

                .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", System.DBNull.Value, DogBr)))
                .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", System.DBNull.Value, Konv.ObjVoInt(SifReg))))
                .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDoks = "", System.DBNull.Value, TipDoks)))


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

            End With
            ' The name passed matches the CommandText set above.
            If KandPog <> "D" Then
                rIzvPreglMater.PostSubReport(Cmd1, "sp_Anal_MatDok_Podgrupi")
            Else
                rIzvPreglMater.PostSubReport(Cmd1, "sp_Anal_MatDok_Art_Podgrupi")
            End If
        End If

        ' The differences subreport is added only when FinRazl is Da. Its command carries only
        ' @Sifra_OE, @KoiOE, the document-date range, @PoKojDatum and the tax code, so the
        ' remaining filters do not narrow it.
        If FinRazl = DaNe.Da Then
            Dim Cmd5 As New SqlClient.SqlCommand
            With Cmd5
                .Connection = cn
                ' Standard timeout, unlike the long one used for the main and subgroup commands.
                .CommandTimeout = TekOpc.TimeOutStd()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Anal_MatDok_Razliki"
                .Parameters.Clear()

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

                If DatDokOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
                End If

                If DatDokDO = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDO)))
                End If

                .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
                .Parameters.Add(New SqlParameter("@SoDanok", StavkiDDV))

                ' Posted inside the With block, once all its parameters have been added.
                rIzvPreglMater.PostSubReport(Cmd5, "sp_Anal_MatDok_Razliki")
            End With
        End If

        ' Startuvaj is called only after every command has been posted. The window is shown only
        ' for output code "E" or "G"; any other code goes no further than Startuvaj.
        rIzvPreglMater.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rIzvPreglMater.Show()

    End Sub


End Class
