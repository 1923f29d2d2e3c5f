''' <summary>
''' Shared entry points for a family of production and work-order reports. Each method turns screen
''' filter strings into two caption blocks, looking up the names of organisational units, articles,
''' groups, partners and document types through Podigni. It then fills a stored-procedure command on
''' the shared connection cn, sending each empty filter as DBNull. Next it builds an
''' IzvPreglProizvodstvo viewer, sets its title and output target, hands over the command with
''' PostTekRep, passes report-specific switches and calls Startuvaj; the window is shown only for
''' the E and G targets. Several methods first execute the command themselves to read output
''' parameters that the viewer needs as totals.
''' </summary>
Public Class IzvProizvodstvo

    ''' <summary>
    ''' Compares required against used quantities by norm. VrSpor chooses between two families. With
    ''' Da it uses the work-order procedure sp_PreglRabNalozi and one of four layouts chosen by
    ''' SemaFix and GrpBy. With Ne it uses the norm procedure, which is replaced by a finished-goods
    ''' variant when the RabNSamo1Art setting is D, or by the recipe variant when KontrSer_PotrSur
    ''' is D. Example: VrSpor Da, SemaFix Da and GrpBy PoArtkl give crPotrNormPoRabNalFixGrp; VrSpor
    ''' Ne with RabNSamo1Art D gives crPotrosokPoNormativGotovProiz as file, sub-report and
    ''' procedure alike.
    ''' </summary>
    Public Shared Sub PotrosPoNorm(ByVal EkranPrinter As String, ByVal TOrgEd As String, ByVal POrgEd As String, ByVal DatOd As String, _
                                    ByVal DatDo As String, ByVal BrNalOd As String, ByVal BrNalDo As String, _
                                    ByVal VrSpor As DaNe, ByVal Podr As Podreduvanje, ByVal TTipDok As String, ByVal PTipDok As String, _
                                    ByVal GrpBy As GrupirajPo, ByVal CenaOdSur As DaNe, ByVal PoPodg As DaNe, _
                                    ByVal SemaFix As DaNe, ByVal sSemaFix As String, ByVal PoDatumNalog As DaNe, ByVal SifArt As String, ByVal Podg As String, ByVal Gr As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        ' Error collector handed to every Podigni lookup. Its contents are never read in this
        ' method, so a failed lookup simply leaves that caption line out.
        Dim W As New Greski

        ' These defaults serve the plain norm comparison, and the branches below overwrite them.
        ' rptSubFileName ends up equal to the procedure name in every branch except the recipe
        ' variant, where only StorProcName changes.
        Dim rptFileName As String = "crPotrosokPoNormativ"
        Dim rptSubFileName As String
        Dim StorProcName As String
        Dim sCenaOdSur As String
        Dim sGrupirajPoRN As String

        StorProcName = "sp_PotrosokPoNormativ"
        rptSubFileName = "sp_PotrosokPoNormativ"
        Natpis = "SPOREDBA POTREBNO/POTRO[ENO PO NORMATIV"
        ParSub = ""
        SubKrit = ""
        ' sCenaOdSur reaches the command only in the VrSpor Da branch, as @NabCenaOdSur, and stays
        ' N there unless CenaOdSur is Da.
        sCenaOdSur = "N"
        ' sGrupirajPoRN feeds Repo.GrpBy, which is called only when VrSpor is Ne. It is P when
        ' PoPodg is Da and empty otherwise.
        sGrupirajPoRN = ""
        If PoPodg = DaNe.Da Then
            sGrupirajPoRN = "P"
        End If

        If VrSpor = DaNe.Da Then

            If SemaFix = DaNe.Da Then
                If GrpBy = GrupirajPo.PoArtkl Then rptFileName = "crPotrNormPoRabNalFixGrp" Else rptFileName = "crPotrNormPoRabNalFix"
            Else
                If GrpBy = GrupirajPo.PoArtkl Then rptFileName = "crPotrNormPoRabNalGrp" Else rptFileName = "crPotrNormPoRabNal"
            End If

            rptSubFileName = "sp_PreglRabNalozi"
            StorProcName = "sp_PreglRabNalozi"
            Natpis = "SPECIFIKACIJA NA RABOTNI NALOZI"
            If CenaOdSur = DaNe.Da Then sCenaOdSur = "D"
        Else
            ' The setting is read again while the parameters are built, where the same D value
            ' drops the article, group and subgroup filters from the call.
            If TekParam.ZemiStr("RabNSamo1Art") = "D" Then
                rptFileName = "crPotrosokPoNormativGotovProiz"
                rptSubFileName = "sp_PotrosokPoNormativGotovProiz"
                StorProcName = "sp_PotrosokPoNormativGotovProiz"
            Else
                ' The Trim lets a setting value padded with spaces still match D.
                If VrSpor = DaNe.Ne And TekParam.ZemiStr("KontrSer_PotrSur").Trim = "D" Then
                    StorProcName = "sp_PotrosokPoNormativReceptura"
                End If
            End If
        End If

        ' Each organisational unit that is found adds one ParSub line holding its code and name,
        ' ending in vbCrLf. ParSub.Trim at construction removes the break after the last line.
        If TOrgEd <> "" Then
            Dim ImeTros As New BazaOrgEd
            If ImeTros.Podigni(TOrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = "OE-tro{ok: " + TOrgEd + " " + ImeTros.ImeOE + vbCrLf
            End If

        End If

        If POrgEd <> "" Then
            Dim ImePred As New BazaOrgEd
            If ImePred.Podigni(POrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "OE-proizvodstvo: " + POrgEd + " " + ImePred.ImeOE + vbCrLf
            End If
        End If

        ' One date line is written when either bound is given. Left keeps the first ten characters
        ' of each string, and an empty bound prints as nothing between the words od and do.
        If DatOd <> "" Or DatDo <> "" Then
            Dim PoNalog As String = ""
            ' The note saying which date is filtered appears only for the work-order family. This
            ' matches the @DatumKade parameter, which is sent only there.
            If VrSpor = DaNe.Da Then
                If PoDatumNalog = DaNe.Da Then PoNalog = "(po datum na nalog)" Else PoNalog = "(po datum na dokument)"
            End If
            ParSub = ParSub + "od " + Left(DatOd, 10) + " do " + Left(DatDo, 10) + PoNalog + vbCrLf
        End If

        ' SubKrit collects the document-type and order-number lines. Unlike ParSub, these show
        ' only the codes, without a name lookup.
        If TTipDok <> "" Then
            SubKrit = "Tip.dok. tro{ok: " + TTipDok + vbCrLf
        End If
        If PTipDok <> "" Then

            SubKrit = SubKrit + "Tip.dok. proizv.: " + PTipDok + vbCrLf
        End If

        If BrNalOd <> "" Or BrNalDo <> "" Then SubKrit = SubKrit + "broj na nalog od " + BrNalOd + " do " + BrNalDo + vbCrLf

        ' This cost-source line is the last SubKrit line and gets no trailing break.
        If VrSpor = DaNe.Da Then
            If CenaOdSur = DaNe.Da Then
                SubKrit = SubKrit + "Cena od surovina"
            End If
         End If

        ' The article, subgroup and group captions are shown whenever the lookup succeeds, even
        ' when RabNSamo1Art is D and the matching parameters are left out of the call.
        If SifArt <> "" Then
            Dim ImeArt As New BazaArtikl
            If ImeArt.Podigni(SifArt, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "Artikl: " + SifArt + " " + ImeArt.ImeArt + vbCrLf
            End If


        End If


        If Podg <> "" Then
            Dim Podgru As New BazaPodgrupi
            If Podgru.Podigni(Podg, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "Podgrupa: " + Podg + " " + Podgru.ImePodGr + vbCrLf
            End If
        End If

        If Gr <> "" Then
            Dim Gru As New BazaGrupi
            If Gru.Podigni(Gr, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "Grupa: " + Gr + " " + Gru.ImeGrupa + vbCrLf
            End If
        End If

        With cmdIzv
            .Connection = cn
            ' PotrosPoNorm, PvoVoTek, KaloRazloz, SporProizvPotros and both print methods use
            ' TimeOutStd. The other reports use TimeOutOgromen, and the meat sub-report uses
            ' TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            ' Each filter goes out as DBNull or as a typed value. Unit codes and order numbers
            ' pass through Konv.ObjVoInt, dates through Convert.ToDateTime (which throws
            ' FormatException on text it cannot parse), and document types as the raw string.
            If TOrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Tros", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Tros", Konv.ObjVoInt(TOrgEd)))
            If POrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Pvo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Pvo", Konv.ObjVoInt(POrgEd)))
            If TTipDok = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Tros", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Tros", TTipDok))
            If PTipDok = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Pvo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Pvo", PTipDok))

            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            If BrNalOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Od", Konv.ObjVoInt(BrNalOd)))
            If BrNalDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Do", Konv.ObjVoInt(BrNalDo)))
            ' These parameters exist only for the work-order family. @NabCenaOdSur carries D or N,
            ' and @DatumKade is R to filter by order date or D to filter by document date.
            If VrSpor = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@NabCenaOdSur", sCenaOdSur))
                If PoDatumNalog = DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DatumKade", "R"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@DatumKade", "D"))
                End If
            End If
            ' With SemaFix Da, @CenaPoPresmPoArt is forced to D and the scheme code goes out as an
            ' integer or DBNull. IIf evaluates both branches, so Konv.ObjVoInt(sSemaFix) runs even
            ' for an empty sSemaFix and its result is then discarded.
            If VrSpor = DaNe.Da Then
                If SemaFix = DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@CenaPoPresmPoArt", "D"))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sema_Fix_Tros", IIf(sSemaFix = "", DBNull.Value, Konv.ObjVoInt(sSemaFix))))
                End If
            End If

            ' For the finished-goods procedure chosen when RabNSamo1Art is D, the article, group
            ' and subgroup parameters are not added at all.
            If TekParam.ZemiStr("RabNSamo1Art") <> "D" Then
                If SifArt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifArt))
                If Gr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
                If Podg = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If
           
        End With
        ' Both caption blocks are trimmed, so a trailing vbCrLf does not print as a blank line.
        ' The second argument is the rptSubFileName chosen above.
        Repo = New IzvPreglProizvodstvo(rptFileName, rptSubFileName, Natpis, ParSub.Trim, SubKrit.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        ' PostTekRep receives the filled command before the report switches are set, and Startuvaj
        ' follows them. Every method in this class calls PostTekRep before Startuvaj.
        Repo.PostTekRep(cmdIzv)
        ' SpecRabNal receives the Podr ordering only for the ungrouped layout. GrpBy receives the
        ' grouping letter only in the norm family (VrSpor Ne).
        If GrpBy = GrupirajPo.PoNisto Then Repo.SpecRabNal(Podr)
        If VrSpor = DaNe.Ne Then Repo.GrpBy(sGrupirajPoRN)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub

    Public Shared Sub PvoVoTek(ByVal EkranPrinter As String, ByVal TOrgEd As String, ByVal OrgEd As String, _
                                 ByVal DatOd As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal NedProd As DaNe, ByVal DnPlan As DaNe, ByVal KolkuMesta As String, _
                                 ByVal POrgEd As String, ByVal ProizvDo As Decimal)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim sOrient As String
        Dim sNedProd As String
        Dim W As New Greski

        Dim rptFileName = "crPvoVoTek"
        Dim StorProcName As String

        StorProcName = "sp_ProizvodstvoVoTek"
        Natpis = "PROIZVODSTVO VO TEK"
        ParSub = ""
        SubKrit = ""
        sOrient = "L"
        sNedProd = "N"
        Dim sPVT As String
        sPVT = "PVT"

        ' Without OrgEd the method shows the VnOrgEd message and returns before any lookup or
        ' database call.
        If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub

        If NedProd = DaNe.Da Then
            sNedProd = "D"
            sOrient = "L"
            sPVT = "NPR"
            Natpis = "NEDELEN PLAN ZA RABOTA SO PRODA@BA I ZALIHA"
        End If
        If DnPlan = DaNe.Da Then
            sNedProd = "N"
            sOrient = "P"
            sPVT = "DPR"
            Natpis = "DNEVEN PLAN ZA RABOTA"
        End If

        ' After the check above OrgEd is non-empty here, so the Org.ed. line is always attempted
        ' and, if found, becomes the first ParSub line.
        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = "Org.ed.: " + OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If

        End If

        If TOrgEd <> "" Then
            Dim ImeTros As New BazaOrgEd
            If ImeTros.Podigni(TOrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "OE-tro{ok: " + TOrgEd + " " + ImeTros.ImeOE + vbCrLf
            End If

        End If

        If POrgEd <> "" Then
            Dim ImePred As New BazaOrgEd
            If ImePred.Podigni(POrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "OE-proizvodstvo: " + POrgEd + " " + ImePred.ImeOE + vbCrLf
            End If
        End If

        ' SubKrit holds only the order-number range, with no trailing break.
        If BrNalOd <> "" Or BrNalDo <> "" Then SubKrit = SubKrit + "broj na nalog od " + BrNalOd + " do " + BrNalDo

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            ' @NedProd, @ProcZaPrik and @KolkuMesta are sent in every mode. ProizvDo goes
            ' unchanged, and KolkuMesta is converted with Konv.ObjVoInt.
            .Parameters.Add(New SqlClient.SqlParameter("@NedProd", sNedProd))
            .Parameters.Add(New SqlClient.SqlParameter("@ProcZaPrik", ProizvDo))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", Konv.ObjVoInt(KolkuMesta)))
            If TOrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Tros", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Tros", Konv.ObjVoInt(TOrgEd)))
            If POrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Pvo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Pvo", Konv.ObjVoInt(POrgEd)))
            ' OrgEd goes out as @Sifra_OE_Zal. Because of the earlier check it always carries the
            ' integer code here.
            If OrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Zal", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Zal", Konv.ObjVoInt(OrgEd)))

            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum", Convert.ToDateTime(DatOd)))
            If BrNalOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN_Od", Konv.ObjVoInt(BrNalOd)))
            If BrNalDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN_Do", Konv.ObjVoInt(BrNalDo)))


        End With
        ' ParSub and SubKrit are passed untrimmed, so the vbCrLf after the last ParSub line
        ' reaches the report.
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        ' Orientation is L for the default and NedProd modes and P for the DnPlan mode.
        Repo.Orientacija = sOrient
        Repo.PostTekRep(cmdIzv)
        ' PvoTek receives the raw DatOd string and the mode code PVT, NPR or DPR.
        Repo.PvoTek(DatOd, sPVT)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub

    ''' <summary>
    ''' Report over sp_RabNalozi_Kalo, filtered by unit, date range and article. GrpBy is reduced to
    ''' a letter: PoDatum gives D, PoDokument gives N, and any other value keeps A. Stavki Ne turns
    ''' the items flag from D to N. Both letters go only to the report through KaloRaz and are never
    ''' sent to the procedure.
    ''' </summary>
    Public Shared Sub KaloRazloz(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Art As String, ByVal GrpBy As GrupirajPo, ByVal Stavki As DaNe)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crKaloRazloz"
        Dim StorProcName As String

        StorProcName = "sp_RabNalozi_Kalo"
        Natpis = "IZVE[TAJ ZA KALO ZA RAZLO@UVAWE"
        ParSub = ""
        SubKrit = ""
        Dim sGrupirajPoRN As String
        sGrupirajPoRN = "A"
        Dim sPrikStav As String
        sPrikStav = "D"
        If GrpBy = GrupirajPo.PoDatum Then
            sGrupirajPoRN = "D"
        ElseIf GrpBy = GrupirajPo.PoDokument Then
            sGrupirajPoRN = "N"
        End If
        If Stavki = DaNe.Ne Then sPrikStav = "N"

        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = "Org.ed.: " + OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If

        End If

        ' The article line is appended without a label or a trailing break, directly after the
        ' unit line.
        If Art <> "" Then
            Dim NazivArt As New BazaArtikl
            If NazivArt.Podigni(Art, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + Art + " " + NazivArt.ImeArt
            End If
        End If

        ' The date line is always built, even when both dates are empty, using Konv.DateTimeVoDat
        ' for display.
        SubKrit = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            ' IIf evaluates both of its branches. Konv.ObjVoInt and Konv.ObjVoDate therefore run
            ' on an empty string as well, and their results are discarded when DBNull is chosen.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.KaloRaz(sGrupirajPoRN, sPrikStav)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()
    End Sub

    Public Shared Sub OtstCeni(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrNalOd As String, ByVal BrNalDo As String, _
                                 ByVal Art As String, ByVal GrpBy As GrupirajPo, ByVal Stavki As DaNe, ByVal DaliTezina As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String _
                                 , ByVal Drugo6 As String, ByVal Drugo7 As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crOtstCeni"
        Dim StorProcName As String

        StorProcName = "sp_RabNal_Ceni"
        Natpis = "IZVE[TAJ ZA OTSTAPUVAWE NA PLANSKITE OD PROIZVODNITE CENI"
        ParSub = ""
        SubKrit = ""
        Dim sPrikStav As String
        sPrikStav = "D"
        Dim sGrupirajPoRN As String
        sGrupirajPoRN = "A"
        If Stavki = DaNe.Ne Then sPrikStav = "N"
        If GrpBy = GrupirajPo.PoDatum Then
            sGrupirajPoRN = "D"
        ElseIf GrpBy = GrupirajPo.PoDokument Then
            sGrupirajPoRN = "N"
        End If

        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = "Org.ed.: " + OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If

        End If

        If Art <> "" Then
            Dim NazivArt As New BazaArtikl
            If NazivArt.Podigni(Art, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + Art + " " + NazivArt.ImeArt
            End If
        End If

        ' The date line is written only when DatOd is given. The order range is always prefixed
        ' with vbCrLf, so without dates SubKrit starts with a line break, and it is passed
        ' untrimmed.
        If DatOd <> "" Then
            SubKrit = "datum na zatvorawe od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If
        If BrNalOd <> "" OrElse BrNalDo <> "" Then SubKrit = SubKrit + vbCrLf + "broj na nalog od " + BrNalOd + " do " + BrNalDo
        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Zatv_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Zatv_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN_Od", IIf(BrNalOd = "", DBNull.Value, Konv.ObjVoInt(BrNalOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN_Do", IIf(BrNalDo = "", DBNull.Value, Konv.ObjVoInt(BrNalDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            ' With DaliTezina Ne, @DaliTezina is left out of the call instead of being sent as N.
            If DaliTezina = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@DaliTezina", "D"))

            ' A Drugo value made only of spaces counts as empty and becomes DBNull. Any other
            ' value is sent untrimmed.
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(Drugo1.Trim = "", DBNull.Value, Drugo1)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Drugo2.Trim = "", DBNull.Value, Drugo2)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(Drugo3.Trim = "", DBNull.Value, Drugo3)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(Drugo4.Trim = "", DBNull.Value, Drugo4)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(Drugo5.Trim = "", DBNull.Value, Drugo5)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(Drugo6.Trim = "", DBNull.Value, Drugo6)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(Drugo7.Trim = "", DBNull.Value, Drugo7)))

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.KaloRaz(sGrupirajPoRN, sPrikStav)
        If DaliTezina = DaNe.Da Then Repo.DaliTezina("D") Else Repo.DaliTezina("N")

        Repo.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()

    End Sub

    ''' <summary>
    ''' Movement report over sp_Promet_Surovini_GotovProiz for one mandatory unit, whose TipMag must
    ''' match the chosen side. PromPoSur Da needs S; otherwise the unit must be G, and the title and
    ''' the sKojIzv letter given to KojIzv change. Example: PromPoSur Ne on a unit of type S shows
    ''' VnOrgEdGotPr and returns without calling the procedure.
    ''' </summary>
    Public Shared Sub PromSurGotPr(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, _
                                    ByVal ArtOd As String, ByVal ArtDo As String, ByVal PromPoSur As DaNe)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crPromSurGotPr"
        Dim StorProcName As String


        StorProcName = "sp_Promet_Surovini_GotovProiz"
        Natpis = "PROMET NA SUROVINI"
        ParSub = ""
        SubKrit = ""
        Dim sKojIzv As String
        sKojIzv = "S"
        If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        Dim ImeOrgEd As New BazaOrgEd
        Dim TipOE As String

        ' TipOE is set only when the unit is found. Otherwise it stays Nothing, which Visual Basic
        ' compares equal to an empty string, so neither S nor G matches and the method stops with
        ' a message.
        If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
            ParSub = "Org.ed.: " + OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            TipOE = Konv.ObjVoStr(ImeOrgEd.TipMag)
        End If

        If PromPoSur = DaNe.Da Then
            If TipOE <> "S" Then Msg.Por("VnOrgEdSur") : Exit Sub
        Else
            If TipOE <> "G" Then Msg.Por("VnOrgEdGotPr") : Exit Sub
            Natpis = "PROMET NA GOTOV PROIZVOD"
            sKojIzv = "G"
        End If

        ' Article range caption: the From article follows the unit line directly, and the To
        ' article follows after the word do.
        If ArtOd <> "" Then
            Dim ImeArt As New BazaArtikl
            If ImeArt.Podigni(ArtOd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + ArtOd + " " + ImeArt.ImeArt
            End If

        End If
        If ArtDo <> "" Then
            Dim ImeArt As New BazaArtikl
            If ImeArt.Podigni(ArtDo, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + " do " + ArtDo + " " + ImeArt.ImeArt
            End If

        End If
       
        If DatOd <> "" Then
            SubKrit = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            ' After the OrgEd check, @Sifra_OE always carries the integer code here. The article
            ' bounds are sent as strings.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.KojIzv(sKojIzv)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub

    Public Shared Sub Randeman(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal VlIzl As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Dali As String
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crRandeman"
        Dim StorProcName As String
        Dim vPotrosSur As Decimal

        StorProcName = "sp_Randeman"
        Natpis = "RANDEMAN"
        ParSub = ""
        SubKrit = ""
        ' KoiOE is a unit-group code sent as a string, not converted to an integer like the
        ' single-unit codes.
        If KoiOE = "" Then Msg.Por("VnOrgEd") : Exit Sub
        Dim ImeGrOrg As New BazaGrOrg
        If ImeGrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, W) Then
            ParSub = "Org.ed.: " + KoiOE + " " + ImeGrOrg.ImeGrOrg + vbCrLf
            Dali = Konv.ObjVoStr(ImeGrOrg.DaliPogon)
        End If
        ' Dali is set only by a successful lookup. An unknown code leaves it Nothing, which fails
        ' the D test, so an unknown group and a group whose DaliPogon is not D both end with
        ' VnPogon.
        If Dali <> "D" Then Msg.Por("VnPogon") : Exit Sub

        If ArtOd <> "" Then
            Dim ImeArt As New BazaArtikl
            If ImeArt.Podigni(ArtOd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + ArtOd + " " + ImeArt.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim ImeArt As New BazaArtikl
            If ImeArt.Podigni(ArtDo, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + " do " + ArtDo + " " + ImeArt.ImeArt
            End If
        End If


        If DatOd <> "" Then
            SubKrit = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If
     
        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOEPogon", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            ' VlIzl is the only filter here without the DBNull mapping, so an empty VlIzl is sent
            ' as an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzl))
            ' The output parameter is declared as Decimal with Scale 4 and an initial DBNull
            ' value. It is read back after ExecuteNonQuery and converted with Konv.ObjVoDec.
            .Parameters.Add("@PotrosSur", SqlDbType.Decimal)
            .Parameters("@PotrosSur").Value = DBNull.Value
            .Parameters("@PotrosSur").Scale = 4
            .Parameters("@PotrosSur").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            vPotrosSur = Konv.ObjVoDec(.Parameters("@PotrosSur").Value)
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.Rand(vPotrosSur)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub

    ''' <summary>
    ''' Report over sp_RandemanPoSostavKontr for a unit group whose DaliPogon must be D. Optional
    ''' filters cover articles, control serial, partner and object, document unit, document type and
    ''' document-number range. Koef is written to the caption only when it is non-zero, but it is
    ''' always passed to the report through Koef.
    ''' </summary>
    Public Shared Sub RandemanGR(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
                          ByVal Art As String, ByVal KontrSer As String, ByVal Kom As String, ByVal OrgEdDok As String, _
                          ByVal SifDok As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal Koef As Decimal, _
                          ByVal wKomerc As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Dali As String
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crRandemanGR"
        Dim StorProcName As String
        StorProcName = "sp_RandemanPoSostavKontr"
        Natpis = "RANDEMAN"
        ParSub = ""
        SubKrit = ""
        If KoiOE = "" Then Msg.Por("VnPogon") : Exit Sub
        Dim ImeGrOrg As New BazaGrOrg
        If ImeGrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, W) Then
            ParSub = "Org.ed.: " + KoiOE + " " + ImeGrOrg.ImeGrOrg + vbCrLf
            Dali = Konv.ObjVoStr(ImeGrOrg.DaliPogon)
        End If
        If Dali <> "D" Then Msg.Por("VnPogon") : Exit Sub

        ' Art is printed exactly as given, without a name lookup.
        If Art <> "" Then
            ParSub = ParSub + "Artikli: " + Art
        End If
      
        If OrgEdDok <> "" Then
            Dim ImeDok As New BazaOrgEd
            If ImeDok.Podigni(OrgEdDok, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + vbCrLf + "Org.ed. dok.: " + OrgEdDok + " " + ImeDok.ImeOE
            End If
        End If
        ' The object lookup uses both the partner and object codes, so wKomerc appears in the
        ' caption only when Kom is given too. @Sifra_Obj below is still sent from wKomerc alone.
        If Kom <> "" Then
            Dim Komer As New BazaKomint
            If Komer.Podigni(Kom, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + vbCrLf + Kom + " " + Komer.ImeKup
            End If
            If wKomerc <> "" Then
                Dim Objekat As New BazaKObj
                If Objekat.Podigni(Kom, wKomerc, PodigniOpcii.Postoecki, W) Then
                    ParSub = ParSub + vbCrLf + wKomerc + " " + Objekat.ImeObj
                End If
            End If
        End If
        'trgovija , faktor na delewe na vhodna cena so ddv
        If Koef <> 0 Then ParSub = ParSub + vbCrLf + "Faktor na delewe: " + Konv.ObjVoStr(Koef)

        If DatOd <> "" Then
            SubKrit = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
            
        End If

        If KontrSer <> "" Then SubKrit = SubKrit + vbCrLf + "Kontrolen broj: " + KontrSer

        ' Every SubKrit line from here on is prefixed with vbCrLf, so when no date was given the
        ' text begins with a line break.
        If BrDokOd <> "" OrElse BrDokDo <> "" Then SubKrit = SubKrit + vbCrLf + "broj na dokumenti od " + BrDokOd + " do " + BrDokDo


        If SifDok <> "" Then
            Dim ImeTipDok As New BazaTipDok
            If ImeTipDok.Podigni(SifDok, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + vbCrLf + SifDok + " " + ImeTipDok.ImeDok
            End If
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            ' CommandText repeats the literal held in StorProcName, which is also passed to the
            ' report constructor; renaming the procedure means changing both.
            .CommandText = "sp_RandemanPoSostavKontr"
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOEPogon", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiArt", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", IIf(KontrSer = "", DBNull.Value, KontrSer)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kom = "", DBNull.Value, Kom)))
            ' wKomerc and the document codes go through Konv.ObjVoInt, while Kom, KontrSer and Art
            ' are sent as strings.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(wKomerc = "", DBNull.Value, Konv.ObjVoInt(wKomerc))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEdDok = "", DBNull.Value, Konv.ObjVoInt(OrgEdDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(SifDok = "", DBNull.Value, Konv.ObjVoInt(SifDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", IIf(BrDokOd = "", DBNull.Value, Konv.ObjVoInt(BrDokOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", IIf(BrDokDo = "", DBNull.Value, Konv.ObjVoInt(BrDokDo))))
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.Koef(Koef)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()

    End Sub

    ''' <summary>
    ''' Report over sp_TrebuvPoPlanPro for a unit group, an order type and a plan number, all three
    ''' mandatory. Any KojaCena other than Krajna adds a valuation: the price-kind letter, the tax
    ''' flag, the price date and the price unit are shown in ParSub and sent as parameters. Koef is
    ''' captioned when non-zero and always passed to the report.
    ''' </summary>
    Public Shared Sub PecTrebGR(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
                                   ByVal TipNar As String, ByVal PlanBr As String, ByVal Koef As Decimal, ByVal KojaCena As KojaCena, ByVal SoDanok As DaNe, _
                                   ByVal DatCena As String, ByVal OrgEd As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Dali As String
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crTrebGR"
        Dim StorProcName As String
        Dim sDaliTezina As String
        Dim sKojaCena As String
        Dim sSoDDV As String

        StorProcName = "sp_TrebuvPoPlanPro"
        Natpis = "TREBUVAWE PO PLAN NA PROIZVODSTVO"
        ParSub = ""
        SubKrit = ""
        sDaliTezina = "N"

        ' The checks run in the order KoiOE, TipNar, PlanBr, so only the first missing value is
        ' reported.
        If KoiOE = "" Then Msg.Por("VnPogon") : Exit Sub
        If TipNar = "" Then Msg.Por("VnTipNar") : Exit Sub
        If PlanBr = "" Then Msg.Por("VnBrPlan") : Exit Sub

        Dim ImeGrOrg As New BazaGrOrg
        If ImeGrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, W) Then
            ParSub = "Org.ed.: " + KoiOE + " " + ImeGrOrg.ImeGrOrg
            Dali = Konv.ObjVoStr(ImeGrOrg.DaliPogon)
        End If
        If Dali <> "D" Then Msg.Por("VnPogon") : Exit Sub

        If TipNar <> "" Then
            Dim ImeTipNar As New BazaTipNar
            If ImeTipNar.Podigni(TipNar, PodigniOpcii.Postoecki, W) Then
                SubKrit = "Tip nar.: " + TipNar + " " + ImeTipNar.ImeNar
            End If
        End If

        If DatOd <> "" Then
            SubKrit = SubKrit + vbCrLf + "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        If PlanBr <> "" Then
            SubKrit = SubKrit + vbCrLf + "Plan broj: " + PlanBr
        End If
        If Koef <> 0 Then SubKrit = SubKrit + vbCrLf + "Faktor na delewe: " + Konv.ObjVoStr(Koef)

        ' Price mapping: NabCena gives N, NNabCena gives S and SpeCena gives P. With Krajna,
        ' sKojaCena and sSoDDV stay Nothing, which Visual Basic treats as equal to an empty
        ' string, so the IIf calls below send DBNull for both.
        If KojaCena <> WTrgP.KojaCena.Krajna Then
            sDaliTezina = "D"
            If KojaCena = WTrgP.KojaCena.NabCena Then
                ParSub = ParSub + vbCrLf + "Posledna nabavna cena"
                sKojaCena = "N"
            ElseIf KojaCena = WTrgP.KojaCena.NNabCena Then
                ParSub = ParSub + vbCrLf + "Prose~na nabavna cena"
                sKojaCena = "S"
            ElseIf KojaCena = WTrgP.KojaCena.SpeCena Then
                ParSub = ParSub + vbCrLf + "Planska cena"
                sKojaCena = "P"
            End If

            If SoDanok = DaNe.Da Then
                ParSub = ParSub + " so danok"
                sSoDDV = "D"
            Else
                sSoDDV = "N"
                ParSub = ParSub + " bez danok"

            End If

            ' The price-date line is added for every valued run. The price-unit line is added only
            ' when the lookup of OrgEd succeeds.
            ParSub = ParSub + vbCrLf + "Datum na cena: " + Konv.ObjVoDate(DatCena)

            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + vbCrLf + "Org.ed. cena: " + OrgEd + " " + ImeOrgEd.ImeOE
            End If
        End If


        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            ' PlanBr is sent as the raw string, while TipNar is converted to an integer.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Plan", IIf(PlanBr = "", DBNull.Value, PlanBr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", IIf(TipNar = "", DBNull.Value, Konv.ObjVoInt(TipNar))))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", IIf(sKojaCena = "", DBNull.Value, sKojaCena)))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", IIf(sSoDDV = "", DBNull.Value, sSoDDV)))
            ' DatCena and OrgEd are sent whenever they are non-empty, even with Krajna, although
            ' their caption lines appear only for a valued run.
            .Parameters.Add(New SqlClient.SqlParameter("@DatumCena", IIf(DatCena = "", DBNull.Value, Konv.ObjVoDate(DatCena))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeCena", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, SubKrit.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.Koef(Koef)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()
    End Sub


    ''' <summary>
    ''' Report over sp_PreglSostavGR by article, date range and control serial. It offers the same
    ''' optional valuation as PecTrebGR, but here the dates and serial go to ParSub and the price
    ''' lines to SubKrit. PrikVredn receives D for a valued run and N for Krajna.
    ''' </summary>
    Public Shared Sub PreglSostavGR(ByVal EkranPrinter As String, ByVal Art As String, ByVal DatOd As String, ByVal DatDo As String, _
                                       ByVal KontrSer As String, ByVal KojaCena As KojaCena, ByVal SoDanok As DaNe, ByVal DatCena As String, ByVal OrgEd As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski


        Dim rptFileName = "crSostavGR"
        Dim StorProcName As String
        Dim sVredn As String
        Dim SKojaCena As String
        Dim sSoDanok As String

        StorProcName = "sp_PreglSostavGR"
        Natpis = "PREGLED NA RECEPTURI"
        ParSub = ""
        SubKrit = ""
        sVredn = "N"

        If DatOd <> "" Then
            ParSub = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)

        End If

        If KontrSer <> "" Then ParSub = ParSub + vbCrLf + "Kontrolen broj: " + KontrSer

        If KojaCena <> WTrgP.KojaCena.Krajna Then
            sVredn = "D"
            If KojaCena = WTrgP.KojaCena.NabCena Then
                ' This branch assigns instead of appending. SubKrit is still empty at this point,
                ' and SubKrit.Trim at construction removes the leading vbCrLf.
                SubKrit = vbCrLf + "Posledna nabavna cena"
                SKojaCena = "N"
            ElseIf KojaCena = WTrgP.KojaCena.NNabCena Then
                SubKrit = SubKrit + vbCrLf + "Prose~na nabavna cena"
                SKojaCena = "S"
            ElseIf KojaCena = WTrgP.KojaCena.SpeCena Then
                SubKrit = SubKrit + vbCrLf + "Planska cena"
                SKojaCena = "P"
            End If

            If SoDanok = DaNe.Da Then
                SubKrit = SubKrit + " so danok"
                sSoDanok = "D"

            Else
                sSoDanok = "N"
                SubKrit = SubKrit + " bez danok"
            End If

            SubKrit = SubKrit + vbCrLf + "Datum na cena: " + Konv.ObjVoDate(DatCena)
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + vbCrLf + "Org.ed.: " + OrgEd + " " + ImeOrgEd.ImeOE

            End If
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", IIf(KontrSer = "", DBNull.Value, KontrSer)))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", IIf(SKojaCena = "", DBNull.Value, SKojaCena)))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", IIf(sSoDanok = "", DBNull.Value, sSoDanok)))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumCena", IIf(DatCena = "", DBNull.Value, Konv.ObjVoDate(DatCena))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeCena", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, SubKrit.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.PrikVredn(sVredn)

        
        Repo.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()
    End Sub


    Public Shared Sub RandemanMeso(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
                              ByVal Dobav As String, ByVal PrikProd As DaNe, ByVal Kup As String, ByVal Podelba As String, ByVal Podgrupa As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Dali As String
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crRandemanMeso"
        Dim StorProcName As String
        Dim sPrikProd As String


        StorProcName = "sp_Randeman_Meso"
        Natpis = "RANDEMAN"
        ParSub = ""
        SubKrit = ""
        sPrikProd = "D"
        Dim vKolicVlez As Decimal, vAlt_KolicVlez As Decimal

        If KoiOE = "" Then Msg.Por("VnPogon") : Exit Sub

        If PrikProd = DaNe.Ne Then sPrikProd = "N"
        Dim ImeGrOrg As New BazaGrOrg
        If ImeGrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, W) Then
            ParSub = "Org.ed.: " + KoiOE + " " + ImeGrOrg.ImeGrOrg + vbCrLf
            Dali = Konv.ObjVoStr(ImeGrOrg.DaliPogon)
        End If
        If Dali <> "D" Then Msg.Por("VnPogon") : Exit Sub

        ' The supplier line starts with vbCrLf after a unit line that already ends in one, so an
        ' empty line separates them.
        If Dobav <> "" Then
            Dim IzvBroj As New BazaKomint
            If IzvBroj.Podigni(Dobav, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + vbCrLf + "Dobavuva~: " + Dobav + " " + IzvBroj.ImeKup

            End If


        End If
        If DatOd <> "" Then
            SubKrit = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            ' Podgrupa goes only to the main procedure. Kup and Podelba filter only the sub-report
            ' command.
            .Parameters.Add(New SqlClient.SqlParameter("@Dobavuvac", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlClient.SqlParameter("@Podgrupa", IIf(Podgrupa = "", DBNull.Value, Podgrupa)))
            .Parameters.Add("@KolicVlez", SqlDbType.Decimal)
            .Parameters("@KolicVlez").Value = DBNull.Value
            .Parameters("@KolicVlez").Scale = 4
            .Parameters("@KolicVlez").Direction = ParameterDirection.Output
            .Parameters.Add("@Alt_KolicVlez", SqlDbType.Decimal)
            .Parameters("@Alt_KolicVlez").Value = DBNull.Value
            .Parameters("@Alt_KolicVlez").Scale = 4
            .Parameters("@Alt_KolicVlez").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            vKolicVlez = Konv.ObjVoDec(.Parameters("@KolicVlez").Value)
            vAlt_KolicVlez = Konv.ObjVoDec(.Parameters("@Alt_KolicVlez").Value)


        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        ' The sub-report has its own SqlCommand on the same connection with TimeOutGolem.
        ' PostSubReport receives the procedure name as the sub-report name, and this happens
        ' before RandMeso and Startuvaj.
        If sPrikProd = "D" Then
            Dim cmdIzv1 As New SqlClient.SqlCommand
            With cmdIzv1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_Randeman_Meso_So_KupDob"
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
                .Parameters.Add(New SqlClient.SqlParameter("@Dobavuvac", IIf(Dobav = "", DBNull.Value, Dobav)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
                .Parameters.Add(New SqlClient.SqlParameter("@Podelba", IIf(Podelba = "", DBNull.Value, Konv.ObjVoInt(Podelba))))
            End With
            Repo.PostSubReport(cmdIzv1, "sp_Randeman_Meso_So_KupDob")
        End If
        Repo.RandMeso(sPrikProd, vKolicVlez, vAlt_KolicVlez)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub


    Public Shared Sub KontrMeso(ByVal EkranPrinter As String, ByVal Dist As String, ByVal DatOd As String, ByVal DatDo As String, ByVal OrgEd As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crKontrMeso"
        Dim StorProcName As String

        Dim vPrimSurVoPogon As Decimal

        StorProcName = "sp_Randeman_Meso_KontrIzv"
        Natpis = "KONTROLEN IZVE[TAJ"
        ParSub = ""
        SubKrit = ""

        ' With AndAlso, the VnPogon message appears only when both codes are empty.
        If Dist = "" AndAlso OrgEd = "" Then Msg.Por("VnPogon") : Exit Sub


        If Dist <> "" Then
            Dim ImeOrgEd As New BazaGrOrg
            If ImeOrgEd.Podigni(Dist, PodigniOpcii.Postoecki, W) Then
                ParSub = "Org.ed.dist.: " + Dist + " " + ImeOrgEd.ImeGrOrg

            End If

        ElseIf OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = "Org.ed.dist.: " + OrgEd + " " + ImeOrgEd.ImeOE

            End If
        End If
        If DatOd <> "" Then
            SubKrit = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE_Distrib", IIf(Dist = "", DBNull.Value, Dist)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add("@PrimSurVoPogon", SqlDbType.Decimal)
            .Parameters("@PrimSurVoPogon").Value = DBNull.Value
            .Parameters("@PrimSurVoPogon").Scale = 4
            .Parameters("@PrimSurVoPogon").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            vPrimSurVoPogon = Konv.ObjVoDec(.Parameters("@PrimSurVoPogon").Value)

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.KonMeso(vPrimSurVoPogon)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()

    End Sub


    Public Shared Sub KartArtMeso(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Art As String, ByVal TipDok As String, ByVal Dobav As String, ByVal PrikCena As DaNe, ByVal SoDanok As DaNe)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crKartArtMeso"
        Dim StorProcName As String

        Dim vPrethVlBr As Decimal, vPrethVlKgr As Decimal, vPrethIzlBr As Decimal, vPrethIzlKgr As Decimal
        Dim sSoDDV As String

        StorProcName = "sp_KartArt_Meso"
        Natpis = "KOLI^INSKA KARTICA NA ARTIKAL"
        ParSub = ""
        SubKrit = ""

        sSoDDV = "D"

        If Art = "" Then Msg.Por("VnArt") : Exit Sub

        If PrikCena = DaNe.Da Then rptFileName = "crKartArtMesoCena"
        If SoDanok = DaNe.Ne Then sSoDDV = "N"

        Dim ImeArt As New BazaArtikl
        If ImeArt.Podigni(Art, PodigniOpcii.Postoecki, W) Then
            ParSub = Art + " " + ImeArt.ImeArt
        End If

        ' The caption prefers the single unit OrgEd over the group KoiOE, while the command below
        ' receives both codes.
        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                SubKrit = OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            Dim ImeGrorg As New BazaGrOrg
            If ImeGrorg.Podigni(KoiOE, PodigniOpcii.Postoecki, W) Then
                SubKrit = KoiOE + " " + ImeGrorg.ImeGrOrg + vbCrLf
            End If
        End If

        If DatOd <> "" Then
            SubKrit = SubKrit + "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo) + vbCrLf
        End If

        If TipDok <> "" Then
            Dim ImeTipDok As New BazaTipDok
            If ImeTipDok.Podigni(TipDok, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + TipDok + " " + ImeTipDok.ImeDok
            End If
        End If

        ' Trim removes the trailing vbCrLf of the last line before the tax line is appended, so no
        ' empty line comes between them.
        If PrikCena = DaNe.Da Then
            If SoDanok = DaNe.Da Then
                SubKrit = SubKrit.Trim + vbCrLf + "CENA SO DANOK"
            Else
                SubKrit = SubKrit.Trim + vbCrLf + "CENA BEZ DANOK"
            End If
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(TipDok = "", DBNull.Value, Konv.ObjVoInt(TipDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@Dobavuvac", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", sSoDDV))

            .Parameters.Add("@PrethVlBr", SqlDbType.Decimal)
            .Parameters("@PrethVlBr").Value = DBNull.Value
            .Parameters("@PrethVlBr").Scale = 4
            .Parameters("@PrethVlBr").Direction = ParameterDirection.Output

            .Parameters.Add("@PrethVlKgr", SqlDbType.Decimal)
            .Parameters("@PrethVlKgr").Value = DBNull.Value
            .Parameters("@PrethVlKgr").Scale = 4
            .Parameters("@PrethVlKgr").Direction = ParameterDirection.Output

            .Parameters.Add("@PrethIzlBr", SqlDbType.Decimal)
            .Parameters("@PrethIzlBr").Value = DBNull.Value
            .Parameters("@PrethIzlBr").Scale = 4
            .Parameters("@PrethIzlBr").Direction = ParameterDirection.Output
            .Parameters.Add("@PrethIzlKgr", SqlDbType.Decimal)
            .Parameters("@PrethIzlKgr").Value = DBNull.Value
            .Parameters("@PrethIzlKgr").Scale = 4
            .Parameters("@PrethIzlKgr").Direction = ParameterDirection.Output

            .ExecuteNonQuery()

            vPrethVlBr = Konv.ObjVoDec(.Parameters("@PrethVlBr").Value)
            vPrethIzlBr = Konv.ObjVoDec(.Parameters("@PrethIzlBr").Value)
            vPrethVlKgr = Konv.ObjVoDec(.Parameters("@PrethVlKgr").Value)
            vPrethIzlKgr = Konv.ObjVoDec(.Parameters("@PrethIzlKgr").Value)

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        ' Arguments follow the order VlBr, IzlBr, VlKgr, IzlKgr, which differs from the order in
        ' which the outputs were declared.
        Repo.KartartMeso(vPrethVlBr, vPrethIzlBr, vPrethVlKgr, vPrethIzlKgr)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub


    ''' <summary>
    ''' Article card for service work orders. wDaliPotrosok and wDaliSpecif pick the procedure: both
    ''' True give sp_Specif_RabNal_Servis_Tros, only wDaliPotrosok gives
    ''' sp_Kartica_Art_RabNal_Servis_Tros, only wDaliSpecif gives sp_Specif_RabNal_Servis, and
    ''' neither keeps sp_Kartica_Art_RabNal_Servis. The layout stays crServisKartArt in all four
    ''' cases. Three output values are read and passed to KartartServis.
    ''' </summary>
    Public Shared Sub ServisKartArt(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Art As String, ByVal Komint As String, _
                                        ByVal PodGaranc As DaNe, ByVal Drugi As DaNe, ByVal KontrSer As String, ByVal Rab As String, ByVal Rab2 As String, ByVal wDaliPotrosok As Boolean, ByVal wDaliSpecif As Boolean, ByVal wSifGr As String, ByVal wSifPodgr As String, ByVal wKoiAlt As String)


        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski
        Dim vPrethIzlez As Decimal, vPrethIzleznos As Decimal, vPrethVlez As Decimal
        Dim sPodGaranc As String

        Dim rptFileName = "crServisKartArt"
        Dim StorProcName As String

        StorProcName = "sp_Kartica_Art_RabNal_Servis"
        Natpis = "KARTICA NA ARTIKAL"

        If wDaliPotrosok = True Then
            If wDaliSpecif = True Then
                StorProcName = "sp_Specif_RabNal_Servis_Tros"
            Else
                StorProcName = "sp_Kartica_Art_RabNal_Servis_Tros"
            End If
            Natpis = "POTRO[OK PO RABOTNI NALOZI"
        Else
            If wDaliSpecif = True Then
                StorProcName = "sp_Specif_RabNal_Servis"
                Natpis = "SPECIFIKACIJA NA ARTIKLI PO RABOTNI NALOZI"
            End If
        End If


        ParSub = ""
        SubKrit = ""
        sPodGaranc = "S"

        If KontrSer <> "" Then
            ParSub = ParSub + KontrSer + vbCrLf
        End If

        ' BazaArtikl.ImeDaj and BazaOrgEd.ImeDaj are shared lookups used instead of Podigni, so
        ' the lines are added without checking a lookup result.
        If Art <> "" Then
            ParSub = ParSub + Art + " " + BazaArtikl.ImeDaj(Art)
        End If

        ' The two flags reduce to one letter. Both Da or both Ne keep S and add no caption line;
        ' Da with Ne gives D, and Ne with Da gives N, each with its own first SubKrit line.
        If Not PodGaranc = DaNe.Da OrElse Not Drugi = DaNe.Da Then
            If Not PodGaranc = DaNe.Ne OrElse Not Drugi = DaNe.Ne Then
                If PodGaranc = DaNe.Da AndAlso Drugi = DaNe.Ne Then
                    sPodGaranc = "D"
                    SubKrit = "POD GARANCIJA" + vbCrLf
                ElseIf PodGaranc = DaNe.Ne AndAlso Drugi = DaNe.Da Then
                    sPodGaranc = "N"
                    SubKrit = "DRUGI" + vbCrLf

                End If
            End If
        End If

       
        If OrgEd <> "" Then
            SubKrit = SubKrit + OrgEd + " " + BazaOrgEd.ImeDaj(OrgEd) + vbCrLf
        End If

        If DatOd <> "" Then
            SubKrit = SubKrit + "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo) + vbCrLf
        End If
        If Komint <> "" Then
            Dim Komi As New BazaKomint
            If Komi.Podigni(Komint, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + Komint + " " + Komi.ImeKup
            End If
        End If


        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", IIf(KontrSer = "", DBNull.Value, KontrSer)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOtv_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOtv_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Komint = "", DBNull.Value, Komint)))
            .Parameters.Add(New SqlClient.SqlParameter("@PodGarancija", sPodGaranc))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_rab", IIf(Rab = "", DBNull.Value, Konv.ObjVoInt(Rab))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_rab_2", IIf(Rab2 = "", DBNull.Value, Konv.ObjVoInt(Rab2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(wSifGr = "", DBNull.Value, wSifGr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(wSifPodgr = "", DBNull.Value, wSifPodgr)))
            ' @Tip_Operacija is added only when wKoiAlt is non-empty; otherwise the call has no
            ' such parameter.
            If Not wKoiAlt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Tip_Operacija", wKoiAlt))
            .Parameters.Add("@PrethVlez", SqlDbType.Decimal)
            .Parameters("@PrethVlez").Value = DBNull.Value
            .Parameters("@PrethVlez").Scale = 4
            .Parameters("@PrethVlez").Direction = ParameterDirection.Output
            .Parameters.Add("@PrethIzlez", SqlDbType.Decimal)
            .Parameters("@PrethIzlez").Value = DBNull.Value
            .Parameters("@PrethIzlez").Scale = 4
            .Parameters("@PrethIzlez").Direction = ParameterDirection.Output
            .Parameters.Add("@PrethIznos", SqlDbType.Decimal)
            .Parameters("@PrethIznos").Value = DBNull.Value
            .Parameters("@PrethIznos").Scale = 4
            .Parameters("@PrethIznos").Direction = ParameterDirection.Output
            ' The chosen procedure runs once here to fill the three outputs. The command, still
            ' holding them, then goes to PostTekRep.
            .ExecuteNonQuery()
            vPrethVlez = Konv.ObjVoDec(.Parameters("@PrethVlez").Value)
            vPrethIzlez = Konv.ObjVoDec(.Parameters("@PrethIzlez").Value)
            vPrethIzleznos = Konv.ObjVoDec(.Parameters("@PrethIznos").Value)
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        ' sDatDokOd and sDatDokDo receive the raw date strings before PostTekRep.
        Repo.sDatDokOd = DatOd
        Repo.sDatDokDo = DatDo
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.KartartServis(vPrethVlez, vPrethIzlez, vPrethIzleznos)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()

    End Sub


    Public Shared Sub ServisPreglRN(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal Datdo As String, ByVal Komint As String, _
                                            ByVal PodGaranc As DaNe, ByVal Drugi As DaNe, ByVal Otvoreni As DaNe, ByVal Zatvoreni As DaNe, ByVal Rab As String, _
                                            ByVal Art As String, ByVal Rab2 As String, ByVal SamoZavrseniNezatv As Boolean, ByVal wKoiAlt As String, _
                                            ByVal wFazaRabNal As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski
        Dim sPodGaranc As String
        Dim sOtvZatv As String

        Dim rptFileName = "crServisPreglRN"
        Dim StorProcName As String

        StorProcName = "sp_Pregl_RabNal_Servis"
        If TekParam.AutoAuto = True Then StorProcName = "sp_Pregl_RabNal_AutoAuto"
        Natpis = "PREGLED NA RABOTNI NALOZI"
        If Zemi.JazikEkr = "AL" Then
            Natpis = "LISTA E URDHERESAVE TE PUNES"
        End If
        ParSub = ""
        SubKrit = ""
        sPodGaranc = "S"
        sOtvZatv = "S"


        If Not PodGaranc = DaNe.Da OrElse Not Drugi = DaNe.Da Then
            If Not PodGaranc = DaNe.Ne OrElse Not Drugi = DaNe.Ne Then
                If PodGaranc = DaNe.Da AndAlso Drugi = DaNe.Ne Then
                    sPodGaranc = "D"
                    If Zemi.JazikEkr = "AL" Then
                        ParSub = "NEN GARANCI" + vbCrLf
                    Else
                        ParSub = "POD GARANCIJA" + vbCrLf
                    End If
                   
                ElseIf PodGaranc = DaNe.Ne AndAlso Drugi = DaNe.Da Then
                    sPodGaranc = "N"
                    If Zemi.JazikEkr = "AL" Then
                        ParSub = "TE TJERA" + vbCrLf
                    Else
                        ParSub = "DRUGI" + vbCrLf
                    End If
                   
                End If
            End If
        End If

        ' Example: Otvoreni Da with Zatvoreni Ne gives O and adds a ParSub line, while both Da
        ' gives S with no line. This caption's language follows Zemi.JazikIzv, while the title and
        ' the first caption follow Zemi.JazikEkr.
        If Not Otvoreni = DaNe.Da OrElse Not Zatvoreni = DaNe.Da Then
            If Not Otvoreni = DaNe.Ne OrElse Not Zatvoreni = DaNe.Ne Then
                If Otvoreni = DaNe.Da AndAlso Zatvoreni = DaNe.Ne Then
                    sOtvZatv = "O"
                    If Zemi.JazikIzv = "AL" Then
                        ParSub = ParSub + "DOKUMENTEVE TE HAPUR"
                    Else
                        ParSub = ParSub + "OTVORENI RABOTNI NALOZI"
                    End If
                    
                ElseIf Otvoreni = DaNe.Ne AndAlso Zatvoreni = DaNe.Da Then
                    sOtvZatv = "Z"
                    If Zemi.JazikIzv = "AL" Then
                        ParSub = ParSub + "DOKUMENTEVE TE MBYLLURA"
                    Else
                        ParSub = ParSub + "ZATVORENI RABOTNI NALOZI"
                    End If


                End If
            End If
        End If

        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                SubKrit = OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If
        End If

        ' Here the date range is joined by a dash and begins with a space.
        If DatOd <> "" Then
            SubKrit = SubKrit + " " + Konv.DateTimeVoDat(DatOd) + " - " + Konv.DateTimeVoDat(Datdo) + vbCrLf
        End If

        If Komint <> "" Then
            Dim Komi As New BazaKomint
            If Komi.Podigni(Komint, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + Komint + " " + Komi.ImeKup
            End If
        End If

        If Art <> "" Then
            Dim Artikl As New BazaArtikl
            If Artikl.Podigni(Art, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + Art + " " + Artikl.ImeArt
            End If
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOtv_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOtv_Do", IIf(Datdo = "", DBNull.Value, Konv.ObjVoDate(Datdo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Komint = "", DBNull.Value, Komint)))
            .Parameters.Add(New SqlClient.SqlParameter("@PodGarancija", sPodGaranc))
            .Parameters.Add(New SqlClient.SqlParameter("@Otv_Zatv", sOtvZatv))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_rab", IIf(Rab = "", DBNull.Value, Konv.ObjVoInt(Rab))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_rab_2", IIf(Rab2 = "", DBNull.Value, Konv.ObjVoInt(Rab2))))
            ' @SamoZavrseniNezatv and @Tip_Operacija are sent only when set, and are absent from
            ' the call otherwise.
            If SamoZavrseniNezatv Then .Parameters.Add(New SqlClient.SqlParameter("@SamoZavrseniNezatv", "D"))
            If Not wKoiAlt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Tip_Operacija", wKoiAlt))

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)

        ' sFazaRabNal is assigned after PostTekRep and before Startuvaj.
        Repo.sFazaRabNal = wFazaRabNal

        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub


    Public Shared Sub ServisPreglRN_ZIK(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal Datdo As String, _
                                                    ByVal Komint As String, ByVal Masina As String, ByVal Rab As String, ByVal OtvZatv As String, ByVal PrikStavki As String)
        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski
        Dim sPodGaranc As String

        Dim rptFileName = "crServisPreglRN_ZIK"
        Dim StorProcName As String

        StorProcName = "sp_Pregl_RabNal_Servis_ZIK"
        Natpis = "PREGLED NA RABOTNI NALOZI"
        If Zemi.JazikEkr = "AL" Then
            Natpis = "LISTA E URDHERESAVE TE PUNES"
        End If
        ParSub = ""
        SubKrit = ""
        sPodGaranc = "S"

        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                SubKrit = OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If
        End If

        If DatOd <> "" Then
            SubKrit = SubKrit + " " + Konv.DateTimeVoDat(DatOd) + " - " + Konv.DateTimeVoDat(Datdo) + vbCrLf
        End If

        If Komint <> "" Then
            Dim Komi As New BazaKomint
            If Komi.Podigni(Komint, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + Komint + " " + Komi.ImeKup
            End If
        End If


        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOtv_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOtv_Do", IIf(Datdo = "", DBNull.Value, Konv.ObjVoDate(Datdo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", IIf(Masina = "", DBNull.Value, Masina)))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", IIf(Rab = "", DBNull.Value, Konv.ObjVoInt(Rab))))

            .Parameters.Add(New SqlClient.SqlParameter("@Otv_Zatv", OtvZatv))

        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub, SubKrit)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.PrikStavkiServZIK(PrikStavki)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub


    ''' <summary>
    ''' Report over sp_Kartica_LotBroevi for one lot number, which is mandatory and also appears in
    ''' the title. The article caption goes into Kriter, and the unit and dates go into ParSub; both
    ''' are trimmed at construction.
    ''' </summary>
    Public Shared Sub KarticaNaLot(ByVal EkranPrinter As String, ByVal LotBr As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Art As String, ByVal OrgEd As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim Kriter As String
        Dim W As New Greski

        Dim rptFileName = "crKartNaLot"
        Dim StorProcName As String


        StorProcName = "sp_Kartica_LotBroevi"
        Natpis = "KARTICA NA LOT  " + LotBr
        ParSub = ""
        Kriter = ""

        If LotBr = "" Then Msg.Por("VnLotBr") : Exit Sub

        ' The article lookup runs even when Art is empty, and its caption line is added only if
        ' Podigni reports success.
        Dim ImeArt As New BazaArtikl
        If ImeArt.Podigni(Art, PodigniOpcii.Postoecki, W) Then
            Kriter = Art + " " + ImeArt.ImeArt
        End If

        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If
        End If
        If DatOd <> "" Then
            ParSub = ParSub + "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            ' @LotBroj is sent without DBNull mapping, and the check above guarantees it is
            ' non-empty.
            .Parameters.Add(New SqlClient.SqlParameter("@LotBroj", LotBr))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, Kriter.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)

        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()

    End Sub
    ''' <summary>
    ''' Lot card over sp_KarticaNaKontrBroj_Dalnolin. OrgEd wins over GOrgEd in the caption, but
    ''' both are sent.
    ''' </summary>
    Public Shared Sub KartNaLot2Tab(ByVal EkranPrinter As String, ByVal LotBr As String, ByVal DatOd As String, ByVal DatDo As String, ByVal GOrgEd As String, ByVal OrgEd As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim Kriter As String
        Dim W As New Greski

        Dim rptFileName = "crKartNaLot2Tab"
        Dim StorProcName As String

        StorProcName = "sp_KarticaNaKontrBroj_Dalnolin"
        Natpis = "KARTICA NA LOT  " + LotBr
        ParSub = ""
        Kriter = ""

        ' The lot check runs before any lookup or database call. The title already contains LotBr
        ' either way.
        If LotBr = "" Then Msg.Por("VnLotBr") : Exit Sub

        ' The caption shows the single unit when given and falls back to the unit group only when
        ' OrgEd is empty.
        If OrgEd <> "" Then
            Dim ImeOrgEd As New BazaOrgEd
            If ImeOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = OrgEd + " " + ImeOrgEd.ImeOE + vbCrLf
            End If
        ElseIf GOrgEd <> "" Then
            Dim ImeOrgEd As New BazaGrOrg
            If ImeOrgEd.Podigni(GOrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = GOrgEd + " " + ImeOrgEd.ImeGrOrg + vbCrLf
            End If
        End If
        If DatOd <> "" Then
            ParSub = ParSub + "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@LotBroj", LotBr))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' @KoiOe carries the group code as a string, while @Sifra_Oe carries the single unit
            ' as an integer.
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, Kriter.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()
    End Sub


    Public Shared Sub SporProizvPotros(ByVal EkranPrinter As String, ByVal TOrgEd As String, ByVal POrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrNalOd As String, ByVal BrNalDo As String, _
                                         ByVal TTipDok As String, ByVal PTipDok As String, ByVal TrosOdVodArt As DaNe)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim SubKrit As String
        Dim W As New Greski

        Dim rptFileName = "crSporProizvPotros"
        Dim StorProcName As String

        StorProcName = "sp_Proizv_Potros_Po_Art"
        Natpis = "SPOREDBA POTRO[ENO / PROIZVEDENO"
        ParSub = ""
        SubKrit = ""
        Dim PrikVodeciArt As String = "N"
        If TrosOdVodArt = DaNe.Da Then
            PrikVodeciArt = "D"
            SubKrit = "Tro{oci samo od vode~ki artikli"
        End If

        If TOrgEd <> "" Then
            Dim ImeTros As New BazaOrgEd
            If ImeTros.Podigni(TOrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = "OE-tro{ok: " + TOrgEd + " " + ImeTros.ImeOE + vbCrLf
            End If
        End If

        If POrgEd <> "" Then
            Dim ImePred As New BazaOrgEd
            If ImePred.Podigni(POrgEd, PodigniOpcii.Postoecki, W) Then
                ParSub = ParSub + "OE-proizvodstvo: " + POrgEd + " " + ImePred.ImeOE + vbCrLf
            End If
        End If

        If DatOd <> "" Or DatDo <> "" Then
            ParSub = ParSub + "od " + Left(DatOd, 10) + " do " + Left(DatDo, 10) + vbCrLf
        End If


        ' Here the document types are looked up by name for the caption and converted to integers
        ' for the command.
        If TTipDok <> "" Then
            Dim ImeTDok As New BazaTipDok
            If ImeTDok.Podigni(TTipDok, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + vbCrLf + "Tip.dok. tro{ok: " + TTipDok + " " + ImeTDok.ImeDok
            End If
        End If
        If PTipDok <> "" Then
            Dim ImePDok As New BazaTipDok
            If ImePDok.Podigni(PTipDok, PodigniOpcii.Postoecki, W) Then
                SubKrit = SubKrit + vbCrLf + "Tip.dok. proizv.: " + PTipDok + " " + ImePDok.ImeDok

            End If
        End If

        ' Every SubKrit line after the first is prefixed with vbCrLf. SubKrit.Trim at construction
        ' removes the leading break when TrosOdVodArt is Ne.
        If BrNalOd <> "" Or BrNalDo <> "" Then SubKrit = SubKrit + vbCrLf + "broj na nalog od " + BrNalOd + " do " + BrNalDo

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            If TOrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Tros", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Tros", Konv.ObjVoInt(TOrgEd)))
            If POrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Pvo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Pvo", Konv.ObjVoInt(POrgEd)))
            If TTipDok = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Tros", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Tros", Konv.ObjVoInt(TTipDok)))
            If PTipDok = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Pvo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Pvo", Konv.ObjVoInt(PTipDok)))

            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            ' The order-number parameters here are named @Broj_RabNOd and @Broj_RabNDo, and these
            ' names must match this procedure.
            If BrNalOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabNOd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabNOd", Konv.ObjVoInt(BrNalOd)))
            If BrNalDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabNDo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabNDo", Konv.ObjVoInt(BrNalDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@TrosSamoOdVodeckiArt", PrikVodeciArt))
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, SubKrit.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter
        Repo.PostTekRep(cmdIzv)
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()
    End Sub

    ''' <summary>
    ''' Prints one document identified by unit, type and number, all three mandatory. The procedure
    ''' is executed here once and returns eight output values, which fill the two caption blocks.
    ''' The same command then goes to PostTekRep, and ListOtkup receives the edb setting and the
    ''' date output as text.
    ''' </summary>
    Public Shared Sub PecPresmOtkupSR(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal TipDok As String, ByVal BrDok As String)

        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim Kriter As String
        Dim DefPecName As String
        Dim DefPapSizeName As String
        Dim Zem As Zemi

        Dim rptFileName = "crIsplListOtkupSR"
        Dim StorProcName As String
        Dim vSifra_Kup As String
        Dim vImeKup As String
        Dim vAdresa As String
        Dim vSmesto As String
        Dim vDanocen As String
        Dim vSertif As String
        Dim vZiro As String
        Dim vDatum As String

        StorProcName = "sp_IsplListOtkupSR"
        ' The title joins the three keys as unit-type/number and is built before they are checked.
        Natpis = "PRIZNANICA- OTKUPNI LIST br:" & OrgEd.ToString & "-" & TipDok.ToString & "/" & BrDok.ToString
        ParSub = ""
        Kriter = ""
        Zem = New Zemi

        DefPecName = Konv.ObjVoStr(Zemi.ZemiKonfig("PresmOtkup_Printer"))
        DefPapSizeName = Konv.ObjVoStr(Zemi.ZemiKonfig("PresmOtkup_PaperSize"))
        ' Any missing key shows MoraOrgSifBrDok and returns before the command is built.
        If OrgEd = "" OrElse TipDok = "" OrElse BrDok = "" Then

            Msg.Por("MoraOrgSifBrDok")
            Exit Sub
        End If
        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IsplListOtkupSR"
            .Parameters.Clear()
            ' Convert.ToInt16 and Convert.ToInt32 throw FormatException on non-numeric text and
            ' OverflowException outside their ranges, for example a unit or type code above 32767.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(TipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            ' The Char outputs are fixed-length, so returned text comes back padded with spaces,
            ' and each value is trimmed when the captions are built. Each Add sets that output's
            ' length: 6, 40, 40, 20, 15, 30 and 15.
            .Parameters.Add("@Sifra_Kup", SqlDbType.Char, 6)
            .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output
            .Parameters("@Sifra_Kup").Value = ""
            .Parameters.Add("@ImeKup", SqlDbType.Char, 40)
            .Parameters("@ImeKup").Direction = ParameterDirection.Output
            .Parameters("@ImeKup").Value = ""
            .Parameters.Add("@Adresa", SqlDbType.Char, 40)
            .Parameters("@Adresa").Direction = ParameterDirection.Output
            .Parameters("@Adresa").Value = ""
            .Parameters.Add("@Smesto", SqlDbType.Char, 20)
            .Parameters("@Smesto").Direction = ParameterDirection.Output
            .Parameters("@Smesto").Value = ""
            .Parameters.Add("@Danocen", SqlDbType.Char, 15)
            .Parameters("@Danocen").Direction = ParameterDirection.Output
            .Parameters("@Danocen").Value = ""
            .Parameters.Add("@BrojResenie", SqlDbType.Char, 30)
            .Parameters("@BrojResenie").Direction = ParameterDirection.Output
            .Parameters("@BrojResenie").Value = ""
            .Parameters.Add("@ZiroSka", SqlDbType.Char, 15)
            .Parameters("@ZiroSka").Direction = ParameterDirection.Output
            .Parameters("@ZiroSka").Value = ""
            .Parameters.Add("@Datum_Dok", SqlDbType.DateTime)
            .Parameters("@Datum_dok").Direction = ParameterDirection.Output
            .ExecuteNonQuery()

            vSifra_Kup = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value)
            vImeKup = Konv.ObjVoStr(.Parameters("@ImeKup").Value)
            vAdresa = Konv.ObjVoStr(.Parameters("@Adresa").Value)
            vSmesto = Konv.ObjVoStr(.Parameters("@Smesto").Value)
            vDanocen = Konv.ObjVoStr(.Parameters("@Danocen").Value)
            vSertif = Konv.ObjVoStr(.Parameters("@BrojResenie").Value)
            vZiro = Konv.ObjVoStr(.Parameters("@ZiroSka").Value)
            ' The DateTime output is read through Konv.ObjVoStr, so vDatum and ListOtkup receive
            ' it as a string.
            vDatum = Konv.ObjVoStr(.Parameters("@Datum_Dok").Value)


            ' ParSub holds code and name on one line, then address with place, then the value from
            ' @BrojResenie. Kriter holds the tax number, the value from @ZiroSka and a final line
            ' with a single space, which Kriter.Trim removes.
            ParSub = "[ifra: " + vSifra_Kup.Trim + _
                     "          Naziv: " + vImeKup.Trim + _
                     vbCrLf + "Adresa: " + vAdresa.Trim + ", " + vSmesto.Trim + _
                     vbCrLf + "Broj por. re{: " + vSertif.Trim

            Kriter = "PIB/JMBG: " + vDanocen.Trim + _
                     vbCrLf + "Tek. ra~: " + vZiro.Trim + _
                     vbCrLf + " "

        End With

        Dim BrDecIzn As String
        ' The edb setting is read as a string and passed unchanged to ListOtkup.
        BrDecIzn = TekParam.ZemiStr("edb")

        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, Kriter.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter

        Repo.PostTekRep(cmdIzv)
        Repo.ListOtkup(BrDecIzn, vDatum)
        Repo.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()


    End Sub

    ''' <summary>
    ''' Prints the document over sp_PresmOtkup for one unit, type and number, all mandatory,
    ''' optionally excluding the document type KTipDok. The printer name and paper size come from
    ''' the PresmOtkup_Printer and PresmOtkup_PaperSize configuration keys. With IzlezPriPrazen set,
    ''' PraznaTabela is checked after PostTekRep, and when it is True the method returns without
    ''' Startuvaj or Show.
    ''' </summary>
    Public Shared Sub PecPresmOtkup(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal TipDok As String, ByVal BrDok As String, ByVal KTipDok As String)
        Dim cmdIzv As New SqlClient.SqlCommand
        Dim Repo As IzvPreglProizvodstvo
        Dim ParSub As String
        Dim Natpis As String
        Dim Kriter As String
        Dim W As New Greski
        Dim DefPecName As String
        Dim DefPapSizeName As String
        Dim Zem As Zemi

        Dim rptFileName As String = "crPresmOtkup"
        Dim StorProcName As String

        StorProcName = "sp_PresmOtkup"
        Natpis = "PRESMETKA NA OTKUP"
        ParSub = ""
        Kriter = ""
        Zem = New Zemi
        DefPecName = Konv.ObjVoStr(Zemi.ZemiKonfig("PresmOtkup_Printer"))
        DefPapSizeName = Konv.ObjVoStr(Zemi.ZemiKonfig("PresmOtkup_PaperSize"))
        If OrgEd = "" OrElse TipDok = "" OrElse BrDok = "" Then
            Msg.Por("MoraOrgSifBrDok")
            Exit Sub
        End If

        If KTipDok <> "" Then
            Dim ImeTDokIskl As New BazaTipDok
            If ImeTDokIskl.Podigni(KTipDok, PodigniOpcii.Postoecki, W) Then

                ' The exclusion caption appears only when the type lookup succeeds. The parameter
                ' below is sent whenever KTipDok is non-empty.
                Kriter = "isklu~en: " + KTipDok + "  " + ImeTDokIskl.ImeDok

            End If

        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(TipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            ' KTipDok goes out as an integer or DBNull; the three keys use the same Int16/Int32
            ' conversions as PecPresmOtkupSR.
            .Parameters.Add(New SqlClient.SqlParameter("@KSifra_Dok", IIf(KTipDok = "", DBNull.Value, Konv.ObjVoInt(KTipDok))))
        End With
        Repo = New IzvPreglProizvodstvo(rptFileName, StorProcName, Natpis, ParSub.Trim, Kriter.Trim)
        Repo.Text = Natpis
        Repo.OutPutNa = EkranPrinter

        ' The printer, paper size and empty-result switch are all assigned before PostTekRep.
        Repo.CustomPrn = DefPecName
        Repo.PaperFormat = DefPapSizeName
        Repo.IzlezPriPrazen = True
        Repo.PostTekRep(cmdIzv)
        ' An empty result ends the method here, skipping both Startuvaj and Show.
        If Repo.PraznaTabela = True Then
            Exit Sub
        End If
        Repo.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Repo.Show()
    End Sub
End Class
