' Builds and runs the partner listing reports. PregKomint turns its many filter arguments into a
' parameter set for one of three stored procedures and picks a layout and page orientation. It
' composes the title and subtitle text from the filters and from names looked up for the chosen
' codes. It then hands the command to an IzvPreglMatic report, fills the report's filter
' descriptions and starts it. PregKomintXLS runs the standard procedure with every filter null for
' a fixed-column spreadsheet export. Both use the shared connection modPrv.cn and call PostTekRep
' with the prepared command before Startuvaj, then Show only for output "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvMatic

#Region "Pregled na Partner(Komitent)"

    ''' <summary>
    ''' Sets defaults first and then overrides them in order, so later checks win. For example,
    ''' DaliStandarden = Detalen with KlMesec = Da ends with crPrKomintPostojani and
    ''' sp_PostojaniKomintenti, and DaliStandarden is reset to PoMesec. Because of that reset,
    ''' neither Pregled nor PrKomintStrana is called. Empty string arguments mean "no filter" and
    ''' become DBNull parameters.
    ''' </summary>
    Public Shared Sub PregKomint(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KomintDo As String, _
                                ByVal Pod1 As String, ByVal Pod2 As String, ByVal Grad As String, ByVal Podr As Podreduvanje, ByVal CelString As String, ByVal DaliStandarden As KakovReport, _
                                ByVal BrTxt As Integer, ByVal BrDB As Integer, ByVal sGroupBy As String, _
                                ByVal SamoAkt As String, ByVal DatumAkt As String, ByVal KlMesec As DaNe, _
                                ByVal MesecOd As String, ByVal MesecDo As String, ByVal Patnik As String, ByVal TipKup As String, _
                                ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                ByVal SifTip As String, ByVal KojaCena As String, ByVal SifReg As String, ByVal SifNivo As String, _
                                ByVal AktKom As String, ByVal MozeIspor As String, ByVal PoObjekti As DaNe, ByVal VidProdObj As String, ByVal KojXML As String, _
                                ByVal Pod6 As String, ByVal Pod7 As String, ByVal KontraPod1 As DaNe, ByVal KontraPod2 As DaNe, _
                                ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal KontraPod6 As DaNe, ByVal KontraPod7 As DaNe, _
                                ByVal DatIzmOd As String, ByVal DatIzmDo As String, ByVal PatOdKomintPat As String)
        ' Extra parameters that DajUDFParam may provide for the chosen KojXML; they are appended
        ' to the command only when the array is not Nothing.
        Dim DodParam() As DodParamIzv
        Dim cmd As New SqlClient.SqlCommand

        'definicija na varijabli 
        Dim Rpt As IzvPreglMatic
        Dim OpisiRpt As IzvPreglOpisi

        'definicija na ostali lokalni varijabli 
        Dim NazivStrana As String
        Dim Podred, ImePod, OrderPoePod As String
        Dim FlaAdd, ImePregled, sFilter, sKlu4 As String
        Dim FlagBarKod As String
        Dim KontraPodelba1 As String, KontraPodelba2 As String, KontraPodelba3 As String, KontraPodelba4 As String, KontraPodelba5 As String, KontraPodelba6 As String
        Dim KontraPodelba7 As String
        Dim PovekeBanki As String
        Dim Opisi() As String
        ' Passed to each Podigni lookup; a lookup that fails only leaves that name out of the
        ' subtitle, and the report still runs.
        Dim Greska As Greski


        ' Defaults describe the standard report: procedure sp_PregledKomint, landscape orientation
        ' and ordering by code ("S").
        NazivStrana = "crPrKomintStand"

        ImePregled = "sp_PregledKomint"
        sKlu4 = "PREGLED NA KOMINTENTI"
        Podred = "S" ' po Sifra
        Dim Orientacija As String = "L"
        OrderPoePod = ""
        ImePod = ""
        ' Used only in the detailed layout, where it is passed to PrKomintStrana.
        FlagBarKod = TekParam.ZemiStr("Komint_NePrik").Trim
        ' Used only to choose the ALEKS-specific detailed layout.
        sFilter = TekParam.ZemiStr("KojaFirma").Trim
        FlaAdd = "N"
        ' Sent only to sp_PregledKomint; an empty value is turned into "N" below.
        PovekeBanki = Konv.ObjVoStr(TekParam.PovekeSmetki)
        KontraPodelba1 = ""
        KontraPodelba2 = ""
        KontraPodelba3 = ""
        KontraPodelba4 = ""
        KontraPodelba5 = ""
        KontraPodelba6 = ""
        KontraPodelba7 = ""
        Dim MatBanki As String
        ' Normalised below so that anything other than exactly "D" becomes "N". It is sent only to
        ' sp_Pregl_Komintenti and PrKomintStrana.
        MatBanki = TekParam.ZemiStr("kom_banki_sifr")





        If PovekeBanki = "" Then
            PovekeBanki = "N"
        End If

        ' Each exclusion flag becomes "D" or stays "". Later every "" is sent as DBNull, so the
        ' procedure receives either "D" or null, never "N".
        If KontraPod1 = DaNe.Da Then
            KontraPodelba1 = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            KontraPodelba2 = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            KontraPodelba3 = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            KontraPodelba4 = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            KontraPodelba5 = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            KontraPodelba6 = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            KontraPodelba7 = "D"
        End If

        If MatBanki <> "D" Then
            MatBanki = "N"
        End If

        ' ImePod becomes the report subtitle. The date part is appended only when DatumAkt parses
        ' as a date, so a marker value such as "N" adds no date text.
        If SamoAkt.Trim() = "D" Then
            ImePod = "SAMO AKTIVNI KLIENTI" & vbCrLf
            If IsDate(DatumAkt) Then
                ImePod = ImePod & "za period od " & Konv.TxtVoDate(DatumAkt)
            End If
        End If

        If KlMesec = DaNe.Da Then
            ImePod = ImePod & vbCrLf & "KLIENTI SO PROMET SEKOJ MESEC" & vbCrLf & " od " & MesecOd & " do " & MesecDo & " mesec"
        End If

        If DatIzmOd <> "" Then
            ImePod = ImePod & vbCrLf & "artikli izmeneti od " & Konv.DateTimeVoDat(DatIzmOd) & " do " & Konv.DateTimeVoDat(DatIzmDo)
        End If


        ' OrderPoePod is the second header text. Lines after the first are prefixed with vbCrLf;
        ' when VidProdObj is empty, the leading line break is removed by the Trim when the report
        ' is created.
        If VidProdObj <> "" Then
            Dim VPJ As New BazaVidProdObj
            If VPJ.Podigni(VidProdObj, PodigniOpcii.Postoecki, Greska) Then
                OrderPoePod = OrderPoePod & VidProdObj & " " & VPJ.Ime_VPJ
            End If
        End If

        If SifTip <> "" Then
            Dim Tip As New BazaTipKomint
            If Tip.Podigni(SifTip, PodigniOpcii.Postoecki, Greska) Then
                OrderPoePod = OrderPoePod & vbCrLf & SifTip & " " & Tip.Ime_Tip
            End If
        End If


        ' With the exclusion flag set, the name is prefixed with "bez" so the header shows that
        ' these partners are left out. Divisions 1 to 5 are not written here; they reach the
        ' report through PopolniOpisi.
        If Pod6 <> "" Then
            Dim Podelba6 As New BazaKDrugo6
            If Podelba6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                If KontraPod6 = DaNe.Da Then
                    OrderPoePod = OrderPoePod & vbCrLf & "bez " & Pod6 & "  " & Podelba6.Ime
                Else
                    OrderPoePod = OrderPoePod & vbCrLf & Pod6 & "  " & Podelba6.Ime
                End If
            End If
        End If
        If Pod7 <> "" Then
            Dim Podelba7 As New BazaKDrugo7
            If Podelba7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                If KontraPod7 = DaNe.Da Then
                    OrderPoePod = OrderPoePod & vbCrLf & "bez " & Pod7 & "  " & Podelba7.Ime
                Else
                    OrderPoePod = OrderPoePod & vbCrLf & Pod7 & "  " & Podelba7.Ime
                End If
            End If
        End If


        ' FlaAdd is only sent for non-detailed, non-monthly reports, as @PoObjekti.
        If PoObjekti = DaNe.Da Then
            FlaAdd = "D"
        End If

        ' The Nestle mask forces "D", but the detailed layout later resets it to "N". In any case,
        ' sp_Pregl_Komintenti never receives this parameter.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Nestle Then
            PatOdKomintPat = "D"
        End If

        ' Ordering codes: "S" by code (the default), "I" by name, "G" by city.
        If Podr = Podreduvanje.PoIme Then
            Podred = "I"
        ElseIf Podr = Podreduvanje.PoGrad Then
            Podred = "G"
        End If

        ' Dynamic and grouped dynamic reports only change the layout. The detailed report also
        ' switches to sp_Pregl_Komintenti in portrait orientation.
        If DaliStandarden = KakovReport.Dinamicki Then
            NazivStrana = "crPrKomintDinam"
        ElseIf DaliStandarden = KakovReport.DinamickiGrupiran Then
            NazivStrana = "crPrKomintDinamGroup"
        ElseIf DaliStandarden = KakovReport.Detalen Then
            If sFilter = "ALEKS" Then
                NazivStrana = "crPrKomintStranaALEKS"
            Else
                NazivStrana = "crPrKomintStrana"
            End If
            ImePregled = "sp_Pregl_Komintenti"
            Orientacija = "P"
            PatOdKomintPat = "N"
        End If

        ' The monthly-turnover mode overrides every earlier layout choice. Its month range is
        ' checked here, before any command is built, so a missing month shows a message and
        ' produces no report.
        If KlMesec = DaNe.Da Then
            NazivStrana = "crPrKomintPostojani"
            ImePregled = "sp_PostojaniKomintenti"
            Orientacija = "P"
            DaliStandarden = KakovReport.PoMesec
            If MesecOd = "" Or MesecDo = "" Then
                MessageBox.Show("Vnesete vremenski period vo meseci")
                Exit Sub
            End If
        End If


        ' Must run before the command is built, because the parameters it returns are appended
        ' last.
        UnvUDFFunk.DajUDFParam(KojXML, DodParam, sKlu4)


        '''Dodavanje parametri'''
        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImePregled

            ' The three procedures take different parameter sets. sp_Pregl_Komintenti gets no
            ' @Patnik_OdKomintPat and gets the bank flag as @BanOdKBanki. sp_PostojaniKomintenti
            ' gets no bank flag at all.
            If ImePregled <> "sp_Pregl_Komintenti" Then
                .Parameters.Add(New SqlParameter("@Patnik_OdKomintPat", PatOdKomintPat))
            End If

            If ImePregled = "sp_PregledKomint" Then
                .Parameters.Add(New SqlParameter("@PovekeBanki", PovekeBanki))
            ElseIf ImePregled = "sp_Pregl_Komintenti" Then
                .Parameters.Add(New SqlParameter("@BanOdKBanki", MatBanki))
            End If

            ' Pattern used for all filters: an empty string is sent as DBNull, and anything else
            ' is sent as given or converted with Konv.
            If KomintOd <> "" Then
                .Parameters.Add(New SqlParameter("@Komint_Od", KomintOd))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Od", DBNull.Value))
            End If

            If KomintDo <> "" Then
                .Parameters.Add(New SqlParameter("@Komint_Do", KomintDo))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Do", DBNull.Value))
            End If

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba1", Konv.ObjVoInt(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba2", Konv.ObjVoInt(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba3", DBNull.Value))
            Else
                ' SqlParameter infers the SQL type from the value. Pod3 to Pod5 and SifTip go as
                ' Int16 (smallint), while Pod1, Pod2, Grad and Patnik go as Int32 (int).
                .Parameters.Add(New SqlParameter("@Podelba3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba5", Konv.TxtVoInt16(Pod5)))
            End If

            If Grad = "" Then
                .Parameters.Add(New SqlParameter("@Grad", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Grad", Konv.ObjVoInt(Grad)))
            End If

            If Patnik = "" Then
                .Parameters.Add(New SqlParameter("@Patnik", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Patnik", Konv.ObjVoInt(Patnik)))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If KojaCena = "" Then
                .Parameters.Add(New SqlParameter("@KojaCena", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojaCena", KojaCena))
            End If

            ' Ordering, activity and object parameters are sent only outside monthly mode.
            ' Activity and object parameters are also skipped for the detailed procedure.
            If KlMesec = DaNe.Ne Then
                If Podred = "" Then
                    .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Podred", Podred))
                End If

                If DaliStandarden <> KakovReport.Detalen Then
                    If SamoAkt = "" Then
                        .Parameters.Add(New SqlParameter("@SoPromet", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@SoPromet", SamoAkt))
                    End If


                    ' "N" means no turnover start date; any other DatumAkt goes through TxtVoDate.
                    If DatumAkt = "N" Then
                        .Parameters.Add(New SqlParameter("@Promet_Datum_Od", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Promet_Datum_Od", Konv.TxtVoDate(DatumAkt)))
                    End If

                    .Parameters.Add(New SqlParameter("@PoObjekti", FlaAdd))
                End If
            Else  'kogas KlMesec = DaNe.Da
                ' The earlier check exits when either month is empty, so in practice both months
                ' arrive here non-empty and are sent as integers.
                If MesecOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Mesec_Od", Konv.ObjVoInt(MesecOd)))
                Else
                    .Parameters.Add(New SqlParameter("@Mesec_Od", DBNull.Value))
                End If

                If MesecDo <> "" Then
                    .Parameters.Add(New SqlParameter("@Mesec_Do", Konv.ObjVoInt(MesecDo)))
                Else
                    .Parameters.Add(New SqlParameter("@Mesec_Do", DBNull.Value))
                End If
            End If

            If SifReg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_reg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Reg", Konv.ObjVoInt(SifReg)))
            End If

            If SifNivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", SifNivo))
            End If

            If AktKom = "" Then
                .Parameters.Add(New SqlParameter("@Aktiven", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Aktiven", AktKom))
            End If

            If MozeIspor = "" Then
                .Parameters.Add(New SqlParameter("@MozeIsporaka", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@MozeIsporaka", MozeIspor))
            End If

            If VidProdObj = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", Konv.ObjVoInt(VidProdObj)))
            End If

            ' IIf evaluates both branches, so Konv.ObjVoInt is called even when Pod6 or Pod7 is
            ' empty; only the chosen result, DBNull or the integer, is sent.
            .Parameters.Add(New SqlParameter("@Podelba6", IIf(Pod6 = "", DBNull.Value, Konv.ObjVoInt(Pod6))))
            .Parameters.Add(New SqlParameter("@Podelba7", IIf(Pod7 = "", DBNull.Value, Konv.ObjVoInt(Pod7))))

            ' Each exclusion parameter is "D" or null, matching the flags prepared at the start.
            .Parameters.Add(New SqlParameter("@KFPod1", IIf(KontraPodelba1 = "", DBNull.Value, KontraPodelba1)))
            .Parameters.Add(New SqlParameter("@KFPod2", IIf(KontraPodelba2 = "", DBNull.Value, KontraPodelba2)))
            .Parameters.Add(New SqlParameter("@KFPod3", IIf(KontraPodelba3 = "", DBNull.Value, KontraPodelba3)))
            .Parameters.Add(New SqlParameter("@KFPod4", IIf(KontraPodelba4 = "", DBNull.Value, KontraPodelba4)))
            .Parameters.Add(New SqlParameter("@KFPod5", IIf(KontraPodelba5 = "", DBNull.Value, KontraPodelba5)))
            .Parameters.Add(New SqlParameter("@KFPod6", IIf(KontraPodelba6 = "", DBNull.Value, KontraPodelba6)))
            .Parameters.Add(New SqlParameter("@KFPod7", IIf(KontraPodelba7 = "", DBNull.Value, KontraPodelba7)))

            If DatIzmOd = "" Then
                .Parameters.Add(New SqlParameter("@DatumIzm_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@DatumIzm_Od", Konv.TxtVoDate(DatIzmOd)))
            End If

            If DatIzmDo = "" Then
                .Parameters.Add(New SqlParameter("@DatumIzm_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@DatumIzm_Do", Konv.TxtVoDate(DatIzmDo)))
            End If

            ' UDF parameters are appended after all the fixed ones.
            If Not DodParam Is Nothing Then
                UnvUDFFunk.DodParamUDF(cmd, DodParam)
            End If
        End With
        '''Krajno dodavanje'''

        Rpt = New IzvPreglMatic(NazivStrana, ImePregled, sKlu4, OrderPoePod.Trim, ImePod.Trim)
        ' Marks that the report carries filter description lines. These come from the Opisi array
        ' filled below.
        Rpt.ImaFlaOpisi = True
        OpisiRpt = New IzvPreglOpisi
        ' Arguments are positional. Only the partner range, TipKup, divisions 1 to 5 with their
        ' exclusion flags, Patnik, SifNivo, Grad and SifReg carry values; the rest are blank or
        ' DaNe.Ne. Opisi is passed in uninitialised and then assigned to the report as it stands
        ' afterward.
        OpisiRpt.PopolniOpisi("", "", "", "", "", "", "", "", "", "", "", _
                              "", "", "", _
                              DaNe.Ne, KomintOd, DaNe.Ne, KomintDo, DaNe.Ne, "", DaNe.Ne, "", _
                              "", DaNe.Ne, "", "", DaNe.Ne, "", _
                              TipKup, DaNe.Ne, "", "", "", "", _
                              "", "", "", "", DaNe.Ne, "", _
                              Pod1, KontraPod1, "", Pod2, KontraPod2, _
                              "", Pod3, KontraPod3, "", Pod4, KontraPod4, "", Pod5, KontraPod5, "", "", DaNe.Ne, "", _
                              Patnik, DaNe.Ne, "", "", DaNe.Ne, SifNivo, DaNe.Ne, Grad, DaNe.Ne, "", SifReg, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                              "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", Opisi, "", "")
        Rpt.FlaOpisi = Opisi
        Rpt.Text = sKlu4
        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = Orientacija
        ' Hands over the prepared command; this comes before the layout-specific calls and
        ' Startuvaj below.
        Rpt.PostTekRep(cmd)

        ' Both dynamic kinds build their columns from CelString, BrTxt, BrDB and sGroupBy. The
        ' detailed kind uses PrKomintStrana. Standard and monthly reports need neither call.
        If DaliStandarden = KakovReport.Dinamicki OrElse DaliStandarden = KakovReport.DinamickiGrupiran Then
            Rpt.Pregled(CelString, ImePregled, BrTxt, BrDB, sGroupBy, "", "")
        ElseIf DaliStandarden = KakovReport.Detalen Then
            Rpt.PrKomintStrana(FlagBarKod, Podred, MatBanki)
        End If


        ' The OTKUP mask always uses "otkup". Otherwise an explicit KojXML wins, then the
        ' sufix_sifr_kom setting. For example, KojXML = "" with a setting of "ABC" starts with
        ' "ABC"; if both are empty, "" is passed.
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
            Rpt.Startuvaj("otkup")
        Else
            Dim sXML As String
            sXML = TekParam.ZemiStr("sufix_sifr_kom").Trim()
            If KojXML <> "" OrElse sXML = "" Then
                Rpt.Startuvaj(KojXML)
            Else
                Rpt.Startuvaj(sXML)
            End If
        End If
        ' The window is shown only for outputs "E" and "G"; any other output value only goes
        ' through Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()


    End Sub

    ''' <summary>
    ''' Fixed-column spreadsheet export of all partners. It sends nineteen parameters, all null.
    ''' PregKomint also sends bank, object, sixth and seventh division, exclusion and change-date
    ''' parameters, which are not set here.
    ''' </summary>
    Public Shared Sub PregKomintXLS(ByVal EkranPrinter As String)
        Dim Rpt As IzvPreglMatic
        Dim cmd As New SqlClient.SqlCommand
        Dim NazivStrana As String
        Dim ImePregled, sKlu4, OrderPoePod, ImePod As String

        NazivStrana = "crPrKomintXLS"

        ImePregled = "sp_PregledKomint"
        sKlu4 = "PREGLED NA KOMINTENTI"
        OrderPoePod = ""
        ImePod = ""

        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImePregled

            ' Every filter is null, so the procedure is asked for the whole list with no ordering
            ' code.
            .Parameters.Add(New SqlParameter("@Komint_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Komint_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podelba1", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podelba2", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podelba3", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podelba4", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podelba5", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Grad", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Patnik", DBNull.Value))
            .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            .Parameters.Add(New SqlParameter("@KojaCena", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            .Parameters.Add(New SqlParameter("@SoPromet", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Promet_Datum_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sifra_reg", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Aktiven", DBNull.Value))
            .Parameters.Add(New SqlParameter("@MozeIsporaka", DBNull.Value))

        End With
        Rpt = New IzvPreglMatic(NazivStrana, ImePregled, sKlu4, OrderPoePod, ImePod)

        Rpt.Text = sKlu4
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        ' Set after PostTekRep and before Startuvaj. Startuvaj is called without a layout name
        ' here.
        Rpt.FixniColVoExcel = True
        Rpt.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()
    End Sub

#End Region 'Pregled na Partner(Komitent)
End Class
