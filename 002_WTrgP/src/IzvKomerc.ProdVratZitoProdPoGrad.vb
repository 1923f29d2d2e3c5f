' Two shared report builders for sales and returns. Each turns string filter arguments into a
' stored-procedure SqlCommand on the shared connection cn, sending DBNull for every filter left
' empty. Each then fills header text by calling DajKoment, then PolniKoment(Koment), then reading
' sInfo(0) and sInfo(1), and hands the unexecuted command to a new IzvPreglKomerc viewer through
' PostTekRep before calling Startuvaj. ProdVratZito picks the report layout, the procedure and
' which parameters exist from the KojIzv code, while ProdPoGrad always sends one procedure with
' one fixed parameter list. Both read shared settings from TekParam and TekOpc.
Imports System.Data.SqlClient
Imports WTrgP.Dialogs
Imports PomFunkcii

Imports ADODB
Partial Public Class IzvKomerc

#Region " PO ARTIKLI ILI PO KUPUVACI "
    Public Shared Sub ProdVratZito(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, _
                               ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal Artdo As String, _
                               ByVal Brand As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Grupa As String, _
                               ByVal Podgr As String, ByVal Lokac As String, ByVal KoiGradovi As String, _
                               ByVal KoiRegioni As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, _
                               ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal TipKup As String, _
                               ByVal KojIzv As String, ByVal TipDokProd As String, ByVal Podred As PodreduvanjeKomerc, _
                               ByVal PoKomint As DaNe, ByVal KolicRazlOdNula As DaNe, ByVal Objekti As String)
        ' The command is only configured here. It is executed later by the viewer after PostTekRep
        ' receives it.
        Dim ComPr As New Data.SqlClient.SqlCommand
        Dim KomPrv As String, KomVtor As String
        Dim IzvPregKm As IzvPreglKomerc
        Dim CrRepName As String, SPProdName As String, SPVratName As String, SnimiVo As String, TextNaslov As String
        Dim TextKomint1 As String, TextKomint2 As String, TextInfo As String
        Dim OrientacijaIzv As String, SortirajPo As String, SortirajKomint As String

        ' These values stay in force when KojIzv matches none of the branches below, such as an
        ' "AK" code. In that case both the command and the viewer use sp_Prod_Vrat with the
        ' crProdPoArtPoKup layout.
        CrRepName = "crProdPoArtPoKup" : SPProdName = "sp_Prod_Vrat" : SPVratName = "sp_Prod_Vrat"
        SnimiVo = "PRODA@BA PO KUPUVA^I" : TextKomint1 = "" : TextKomint2 = "" : TextNaslov = "" : TextInfo = ""
        ' SortirajPo stays "S" unless Podred is PoIme or PoVrednost. SortirajKomint stays "D"
        ' unless PoKomint is Ne.
        OrientacijaIzv = "P" : SortirajPo = "S" : SortirajKomint = "D"

        ' An empty DatOd leaves KomPrv and KomVtor empty, and the parameter block sends it as
        ' NULL. KomVtor is DatOd itself and KomPrv is the following day, both as dd/MM/yyyy; a
        ' DatOd on the last day of a month gives a KomPrv on the 1st of the next month.
        If DatOd <> "" Then
            ' Convert.ToDateTime parses with the current culture, so a DatOd that is not a date
            ' throws here before any command is built. The "/" in the format pattern is replaced
            ' by the culture's date separator.
            KomPrv = Format(DateAdd(DateInterval.Day, 1, Convert.ToDateTime(DatOd)), "dd/MM/yyyy")
            KomVtor = Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")
        Else
            KomPrv = "" : KomVtor = ""
        End If
        Dim MojaFirma As String
        ' This trimmed copy of the firm code decides between the _ZV and plain procedure names for
        ' reports "A" and "DP".
        MojaFirma = TekParam.KojaFirma.Trim

        ' Only report "A" passes Objekti into the header text. This matches @Sifra_Obj, which is
        ' added to the command only for "A".
        If KojIzv = "A" Then
            DajKoment(SifOrgEd, KoiOE, "", DatOd, DatDo, ArtOd, Artdo, KupOd, KupDo, "", Grupa, Podgr, TipKup, Brand, _
                      Pod1, Pod2, "", "", "", "", "", "", Objekti, Lokac, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        Else
            DajKoment(SifOrgEd, KoiOE, "", DatOd, DatDo, ArtOd, Artdo, KupOd, KupDo, "", Grupa, Podgr, TipKup, Brand, _
                      Pod1, Pod2, "", "", "", "", "", "", "", Lokac, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        End If
        ' PolniKoment runs after DajKoment and before sInfo is read, so the four header strings
        ' come from what these two calls leave behind.
        PolniKoment(Koment)


        ' The first two header strings go into the IzvPreglKomerc constructor.
        TextKomint1 = sInfo(0)
        TextKomint2 = sInfo(1)
        TextNaslov = sInfo(2) & "Gradovi: " & KoiGradovi
        TextInfo = sInfo(3)

        ' Each branch sets the layout, the procedure the command runs (SPProdName), the procedure
        ' name handed to the viewer (SPVratName) and the title. For "A" with a firm code other
        ' than the one tested, the command runs sp_Prod_Vrat_PoArt_ZV while the viewer still
        ' receives sp_Prod_Vrat_PoArt.
        If KojIzv = "A" Then
            CrRepName = "crProdPoArt"
            If MojaFirma <> "ZLEB" Then
                SPProdName = "sp_Prod_Vrat_PoArt_ZV"
            Else
                SPProdName = "sp_Prod_Vrat_PoArt"
            End If
            SPVratName = "sp_Prod_Vrat_PoArt"
            SnimiVo = "PRODA@BA PO ARTIKLI"
        ElseIf KojIzv = "DP" Then
            ' For "DP", the parameter block later drops @Datum_Do and every customer filter. The
            ' dates go to DnProizv instead.
            CrRepName = "crDnProizv"
            If MojaFirma <> "ZLEB" Then
                SPProdName = "sp_Proizv_Kalo_PoArt_ZV"
            Else
                SPProdName = "sp_Proizv_Kalo_PoArt"
            End If
            SPVratName = "sp_Proizv_Kalo_PoArt"
            SnimiVo = "DNEVNO PROIZVODSTVO"
        ElseIf KojIzv = "KP" Then
            CrRepName = "crIspVratRelac"
            SPProdName = "sp_Prod_Vrat_PoRelacii"
            SPVratName = "sp_Prod_Vrat_PoRelacii"
            SnimiVo = "PREGLED NA ISPORA^ANA I VRATENA KOLI^INA"
            OrientacijaIzv = "L"
        ElseIf KojIzv = "KP" Then
            CrRepName = "crIspVratRelac"
            SPProdName = "sp_Prod_Vrat_PoRelacii"
            SPVratName = "sp_Prod_Vrat_PoRelacii"
            SnimiVo = "PREGLED NA ISPORA^ANA I VRATENA KOLI^INA"
            OrientacijaIzv = "L"
        ElseIf KojIzv = "PPV" Then
            CrRepName = "crPrPrVrat"
            SPProdName = "sp_Proizv_Prod_Vrat"
            SPVratName = "sp_Proizv_Prod_Vrat"
            SnimiVo = "PREGLED NA PROIZVEDENI I VRATENI ARTIKLI"
            OrientacijaIzv = "L"

        ElseIf KojIzv = "PRV" Then
            CrRepName = "crProizVrat"
            SPProdName = "sp_Proizv_Vrat"
            SPVratName = "sp_Proizv_Vrat"
            SnimiVo = "PROIZVEDENI I VRATENI ARTIKLI"
            OrientacijaIzv = "P"
        ElseIf KojIzv = "ORG" Then
            CrRepName = "crProdVatPoOrg"
            SPProdName = "sp_Prod_Vrat_PoOE"
            SPVratName = "sp_Prod_Vrat_PoOE"
            SnimiVo = "PRODA@BA PO ORG. EDINICI"
            OrientacijaIzv = "P"

        ElseIf KojIzv = "AOE" Then
            CrRepName = "crProdVatPoArtOrg"
            SPProdName = "sp_Prod_Vrat_PoArt_PoOe"
            SPVratName = "sp_Prod_Vrat_PoArt_PoOe"
            SnimiVo = "PRODA@BA PO ARTIKLI I ORG. EDINICI"
            OrientacijaIzv = "P"

        End If

        ' With any other Podred value, SortirajPo keeps its default "S". Whatever the value, it is
        ' always sent as @Podred.
        If Podred = PodreduvanjeKomerc.PoIme Then
            SortirajPo = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            SortirajPo = "V"
        End If
        ' Only DaNe.Ne switches this off. Every other value keeps "D", which also enables the
        ' alternate Startuvaj call below.
        If PoKomint = DaNe.Ne Then SortirajKomint = "N"

        ' Parameters are added by name, and SQL Server rejects a parameter the procedure does not
        ' declare. The KojIzv conditions below must therefore match each procedure's signature
        ' exactly.
        With ComPr
            .Connection = cn
            ' CommandTimeout is in seconds. The value comes from the shared options object rather
            ' than the ADO.NET default.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPProdName

            '@KoiOE,@Datum_Od, @Datum_Do,@TipDokProd , @Kto, @Sifra_Kup_Od , @Sifra_Kup_Do ,
            '@TipKup ,@Koi_Gradovi , @Sifra_Tip  , 
            '@Sifra_Art_Od ,@Sifra_Art_Do ,  @Sifra_Brand, 
            '@Sifra_Gr, @Sifra_Podg,@Lokacija

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' @Datum_Od is sent as a DateTime, while KomPrv and KomVtor above are formatted
                ' strings built from the same DatOd.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            ' For "DP" the command ends up with only @KoiOE, @Datum_Od, the article range, brand,
            ' group, subgroup, location and @Podred.
            If KojIzv <> "DP" Then
                If DatDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
                End If

                ' Only ORG and AOE take the @Kto branch, filled from KupOd. Every other non-DP
                ' code receives @TipDokProd.
                If KojIzv <> "ORG" AndAlso KojIzv <> "AOE" Then
                    If TipDokProd = "" Then
                        .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
                    End If
                Else
                    If KupOd = "" Then
                        .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Kto", KupOd))
                    End If
                End If
                ' Only codes outside PPV, PRV, ORG, AOE and DP reach this block. These are "A",
                ' "KP" and any unlisted code such as "AK".
                If KojIzv <> "PPV" AndAlso KojIzv <> "PRV" AndAlso KojIzv <> "ORG" AndAlso KojIzv <> "AOE" Then
                    If KupOd = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
                    End If
                    If KupDo = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
                    End If
                    If TipKup = "" Then
                        .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@TipKup", TipKup))
                    End If
                    If KoiGradovi = "" Then
                        .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
                    End If
                    If KoiRegioni = "" Then
                        .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))
                    End If
                    If Pod1 = "" Then
                        .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
                    Else
                        ' Pod1 to Pod5, SifTip and Brand pass through Konv.TxtVoInt16 before
                        ' sending. Customer, city, region and group codes go as raw strings.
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
                End If
            End If
            ' The article, brand, group, subgroup and location filters are added for every KojIzv,
            ' including "DP".
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If Artdo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artdo))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If
            .Parameters.Add(New SqlParameter("@Podred", SortirajPo))
            ' @DaliPoKomint exists only for "A" and "AK". An "AK" caller gets it together with the
            ' default procedure sp_Prod_Vrat.
            If KojIzv = "A" OrElse KojIzv = "AK" Then
                .Parameters.Add(New SqlParameter("@DaliPoKomint", SortirajKomint))
            End If

            ' @Sifra_Obj is added only for "A", so only the procedures chosen for "A" must declare
            ' it.
            If KojIzv = "A" Then
                If Objekti = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", Objekti))
                End If
            End If

        End With

        ' The viewer receives SPVratName, while the command carries SPProdName. These differ only
        ' for "A" and "DP" when the firm code is not the tested one.
        IzvPregKm = New IzvPreglKomerc(CrRepName, SPVratName, SnimiVo, TextKomint1, TextKomint2)
        IzvPregKm.Text = SnimiVo

        ' OutPutNa keeps the caller's output code. Only "E" and "G" cause the form to be shown at
        ' the end.
        IzvPregKm.OutPutNa = EkranPrinter
        IzvPregKm.Orientacija = OrientacijaIzv
        ' The command is handed over before the Excel settings and the report-specific calls below
        ' are applied.
        IzvPregKm.PostTekRep(ComPr)
        IzvPregKm.FixniColVoExcel = True : IzvPregKm.FixSirKolExcel = 1500
        If KojIzv = "DP" Then
            ' KomVtor is DatOd and KomPrv is the following day. Both are strings in dd/MM/yyyy
            ' form, or both are empty when DatOd is empty.
            IzvPregKm.DnProizv(KomVtor, KomPrv)
        ElseIf KojIzv = "A" Then
            ' Both the non-zero-quantity flag and the sort code reach the viewer separately from
            ' @Podred.
            IzvPregKm.KolRazlO(KolicRazlOdNula, SortirajPo)
        ElseIf KojIzv = "AOE" Then
            IzvPregKm.GrpBy(SortirajPo)
        End If

        ' This test reads TekParam.KojaFirma directly, not the trimmed MojaFirma used above.
        ' Startuvaj gets "AK" only for that firm with report "A" and per-customer ordering left
        ' on.
        If TekParam.KojaFirma = "ZLEB" AndAlso KojIzv = "A" AndAlso SortirajKomint = "D" Then
            IzvPregKm.Startuvaj("AK")
        Else
            IzvPregKm.Startuvaj()
        End If
        ' Or evaluates both comparisons. For any other output code the form is not shown here, and
        ' whatever Startuvaj did is the only output step.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPregKm.Show()

    End Sub
#End Region 

#Region " PREGLED PRODAZBI PO DATUM PO GRADOVI "
    Public Shared Sub ProdPoGrad(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, _
                                  ByVal DatDo As String, ByVal ArtOd As String, ByVal Artdo As String, ByVal Brand As String, _
                                  ByVal KupOd As String, ByVal KupDo As String, ByVal Grupa As String, ByVal Podgr As String, _
                                  ByVal Lokac As String, ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal Pod1 As String, _
                                  ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                  ByVal SifTip As String, ByVal TipKup As String, ByVal PoKojDatum As String, _
                                  ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
                                  ByVal Drugo5 As String)

        Dim ComPr As New Data.SqlClient.SqlCommand
        Dim IzvPregKm As IzvPreglKomerc
        Dim SPName As String, SnimiVo As String
        Dim CrRepName As String, OrientacijaIzv As String, RazbijSostav As String
        Dim TextKomint1 As String, TextKomint2 As String, TextNaslov As String, TextInfo As String
        CrRepName = "crProdPoGrad"
        SPName = "sp_ProdPoGradovi"
        SnimiVo = "PRODA@BA PO GRADOVI"
        OrientacijaIzv = "L"
        ' This initial "D" is always overwritten below. Only DaNe.Da gives "D", and every other
        ' value gives "N".
        RazbijSostav = "D"

        TextKomint1 = "" : TextKomint2 = "" : TextNaslov = "" : TextInfo = ""
        If Razbij = DaNe.Da Then
            RazbijSostav = "D"
        Else
            RazbijSostav = "N"
        End If
        ' The header text is built the same way as in ProdVratZito's non-"A" reports, with the
        ' Objekti slot left empty.
        DajKoment(SifOrgEd, KoiOE, "", DatOd, DatDo, ArtOd, Artdo, KupOd, KupDo, "", Grupa, Podgr, TipKup, Brand, _
                         Pod1, Pod2, "", "", "", "", "", "", "", Lokac, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)

        TextKomint1 = sInfo(0)
        TextKomint2 = sInfo(1)
        TextNaslov = sInfo(2) & "Gradovi: " & KoiGradovi
        TextInfo = sInfo(3)
        With ComPr
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPName

            '@Sifra_OE , @KoiOE , @Datum_Od , @Datum_Do, @PoKojDatum, @TipKup , @Sifra_Brand ,
            '@Sifra_Kup_Od ,@Sifra_Kup_Do ,
            '@Sifra_Art_Od ,@Sifra_Art_Do, @Sifra_Gr ,@Sifra_Podg ,@Lokacija, @Koi_Gradovi, @Pod1, @Pod2, @Pod3, @Pod4, @Pod5,
            '@Drugo1,@Drugo2,@Drugo3,@Drugo4,@Drugo5,
            '@Sifra_Tip, @RazbijSostav
            
            If SifOrgEd = "" Then
                ' An empty SifOrgEd becomes NULL. Otherwise it is converted with Konv.TxtVoInt16,
                ' like the Pod and type codes below.
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' PoKojDatum has no empty-to-DBNull check, so an empty string is sent as it is. A
            ' Nothing value leaves the ADO.NET parameter value null, which SQL Server treats as
            ' not supplied.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If Artdo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artdo))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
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
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else

                ' The Drugo filters are converted with Konv.ObjVoInt rather than Konv.TxtVoInt16
                ' like the Pod filters.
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
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            ' @RazbijSostav is always sent, as either "D" or "N", never NULL.
            .Parameters.Add(New SqlParameter("@RazbijSostav", RazbijSostav))

        End With

        ' The same procedure name goes to the viewer as to the command.
        IzvPregKm = New IzvPreglKomerc(CrRepName, SPName, SnimiVo, TextKomint1, TextKomint2)
        IzvPregKm.Text = SnimiVo

        IzvPregKm.OutPutNa = EkranPrinter
        IzvPregKm.Orientacija = OrientacijaIzv
        IzvPregKm.PostTekRep(ComPr)
        ' No Excel column settings and no report-specific viewer calls are made before starting,
        ' unlike ProdVratZito.
        IzvPregKm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPregKm.Show()
    End Sub

#End Region

End Class
