' Builds, filters and shows a detailed report of material documents, either incoming or outgoing
' as set by the VlezIzlez argument. The report name, its header labels and several D/N flag
' strings are derived in order. The sources are the direction, the global TekParam settings, and
' the org unit, group, receiving unit and division records loaded through their Baza classes.
' Three stored-procedure commands are built over one connection with the same filter set: the main
' query, a per-tariff sub-report, and a per-account sub-report when enabled. Everything is posted
' to one IzvPreglMater before Startuvaj runs it.
Imports System.Data.SqlClient

Partial Public Class IzvMater


    ''' <summary>
    ''' Each text filter follows one convention: an empty string means "no filter" and is sent as
    ''' DBNull. A non-empty value is converted to int or DateTime, so non-numeric or unparsable text
    ''' raises an exception from Convert.
    ''' </summary>
    Public Shared Sub DetalenMatDok(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, _
                                    ByVal OrgEd As String, ByVal PrOrgEd As String, _
                                    ByVal BrNalOd As String, ByVal BrNalDo As String, _
                                    ByVal BrDokOd As String, ByVal BrDokDo As String, _
                                    ByVal DatDokOd As String, ByVal DatDokDO As String, _
                                    ByVal DatNalOd As String, ByVal DatNalDo As String, _
                                    ByVal Komint As String, _
                                    ByVal VI As VlezIzlez, ByVal Za As String, _
                                    ByVal KoiOE As String, ByVal KojaGOrgEd As String, _
                                    ByVal Rabat As DaNe, ByVal Stavki As DaNe, ByVal wKomerc As String, _
                                    ByVal PoKojDatum As String, ByVal Podr As String, _
                                    ByVal KoiPrOrgEd As String, _
                                    ByVal Kto As String, ByVal SifDiv As String)


        ' Main command; its procedure and parameters depend on Stavki and are set in the With
        ' block further down.
        Dim MySqlComm As New SqlCommand
        Dim MySqlCommPoTarifi As SqlCommand

        Dim RepUsed As String
        Dim wSubhead As String
        Dim wSubhead2 As String

        Dim Izvestaj As IzvPreglMater
        Dim IzvOpisi As IzvPreglOpisi

        Dim strKontoVoKata, strKojaFirma As String
        Dim MoznostOpisi() As String
        Dim wGreska As Greski


        ' Defaults for an incoming report. The direction block below and the AnalMatStavki setting
        ' may replace the report name and the main procedure.
        Dim wRepName, wSPNorm, wSPPrazna As String

        wRepName = "crDetMatNalV"
        wSPNorm = "sp_Anal_MatDok"

        ' Parameterless procedure used instead of wSPNorm when Stavki is DaNe.Nisto.
        wSPPrazna = "sp_AMD_Prazna"

        wSubhead2 = resOpisi.GetStrRob("rt-detpreglmatdok")
        ' Orientation is fixed here and handed to the report unchanged.
        Dim wOrientacija As String = "P"
        Dim strOE, strOEPrim As String
        Dim wPoKNabCeni, wPrikNabC, wPLC, wPCSD, wDetAmdXml, wAnalMatStavki As String
        Dim wRabat, strStavki, wPllPodpodNorm, wPrimenetiIAmb As String

        strOE = ""
        strOEPrim = ""
        wSubhead = "V"
        wRabat = "N"
        strStavki = "N"
        wPllPodpodNorm = "D"
        wPrimenetiIAmb = "N"
        ' The global switch "D" selects the per-item report variants and the per-item procedure,
        ' both chosen further down.
        wAnalMatStavki = TekParam.ZemiStr("AnalMatStavki")
        wPoKNabCeni = ""
        wPCSD = ""
        wPrikNabC = ""
        ' Read once and used twice: to decide whether the per-account sub-report is built, and as
        ' the last argument to DetMatDok.
        strKontoVoKata = TekParam.KontoVoKata.Trim
        strKojaFirma = TekParam.KojaFirma.Trim
        wPLC = "N"
        ' When "D", RepUsed gets a name for Startuvaj; otherwise Startuvaj receives an empty
        ' string.
        wDetAmdXml = TekParam.ZemiStr("DetAMD_xml")
        RepUsed = ""


        ' At least one of a single org unit or an org unit list is required. Without either, a
        ' message is shown and nothing is queried or built.
        If OrgEd = "" And KoiOE = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If


        Dim SpecPregl As String = ""

        ' wSubhead becomes the V/I direction code sent as @VlIzl to all three procedures. For any
        ' other VlezIzlez value the defaults from the top stay: wSubhead "V", report crDetMatNalV
        ' and the generic subtitle.
        If VI = VlezIzlez.Vlez Then
            wSubhead = "V"
            If wAnalMatStavki = "D" Then
                wRepName = "crDetMatNalStavr"
            Else
                wRepName = "crDetMatNalV"
            End If
            wSubhead2 = resOpisi.GetStrRob("rt-detpreglmatdokv")
        ElseIf VI = VlezIzlez.Izlez Then
            wSubhead = "I"
            If wAnalMatStavki = "D" Then
                wRepName = "crDetMatNalIStavr"
            Else
                wRepName = "crDetMatNalI"
            End If
            wSubhead2 = resOpisi.GetStrRob("rt-detpreglmatdoki")
        End If

        ' A non-empty result from SpecDetPregl overrides whichever report name the direction block
        ' picked; an empty result keeps it.
        SpecPregl = CydeLorPTY.SpecDetPregl(OrgEd, TipDok, PrOrgEd, KojaGOrgEd, TipNal)

        If SpecPregl <> "" Then
            wRepName = SpecPregl
        End If

        ' The name is the direction letter plus a fixed suffix, e.g. an outgoing run gives
        ' "Idetamd".
        If wDetAmdXml = "D" Then
            RepUsed = wSubhead + "detamd"
        End If


        ' With a single org unit, its name goes into the header, and its pricing fields feed the
        ' flags below. If Podigni fails, strOE stays empty and those flags keep their defaults.
        ' With only a list, just the group's plan-price setting is read, and the header shows the
        ' raw list text.
        If OrgEd <> "" Then
            Dim OrgEdinica As New BazaOrgEd
            If OrgEdinica.Podigni(OrgEd, PodigniOpcii.Postoecki, wGreska) Then
                strOE = OrgEd & " " & OrgEdinica.ImeOE
                wPoKNabCeni = Konv.ObjVoStr(OrgEdinica.Nabavni).Trim
                wPCSD = Konv.ObjVoStr(OrgEdinica.CeniSoDanok)
                wPrikNabC = OrgEdinica.PrikNabcDet
                wPLC = Konv.ObjVoStr(OrgEdinica.VleciPlanskaC)
            End If
        Else
            Dim GrOrg As New BazaGrOrg
            If GrOrg.Podigni(KojaGOrgEd, PodigniOpcii.Postoecki, wGreska) Then
                wPLC = Konv.ObjVoStr(GrOrg.ZaedPlanCeni)
            End If
            strOE = "Org. edinici: " + KoiOE
        End If

        ' Starts from "D", and the checks below can turn it off.
        wPllPodpodNorm = "D"


        ' The flag stays "D" only if the unit uses or shows purchase prices and PrikNabCIzl is
        ' "D". E.g. Nabavni "D" with PrikNabCIzl "N" gives "N"; Nabavni and PrikNabcDet both not
        ' "D" gives "N" whatever PrikNabCIzl is.
        If wPoKNabCeni = "D" OrElse wPrikNabC = "D" Then
            If TekParam.PrikNabCIzl <> "D" Then
                wPllPodpodNorm = "N"
            End If
        Else
            wPllPodpodNorm = "N"
        End If

        ' Nabavni "P" on a single org unit in an outgoing report sets "D". The two checks after
        ' this one can still overwrite it.
        If wPoKNabCeni = "P" Then
            If Not OrgEd = "" Then
                If wSubhead = "I" Then
                    wPrimenetiIAmb = "D"
                End If
            End If
        End If

        ' Overrides the value from the Nabavni "P" rule above.
        If strKojaFirma = "PIVO" Then
            wPrimenetiIAmb = "Z"
        End If

        If OrgEd = "" Then
            If TekParam.PrikNabCIzl = "D" Then wPllPodpodNorm = "D"
        End If

        ' Checked last, so it wins over both earlier rules. E.g. KojaFirma "PIVO" with an outgoing
        ' report and plan prices "D" ends as "P", not "Z".
        If wSubhead = "I" AndAlso wPLC = "D" Then
            wPrimenetiIAmb = "P"
        End If

        ' Pairs with the per-item report names chosen in the direction block when the same setting
        ' is "D".
        If wAnalMatStavki = "D" Then
            wSPNorm = "sp_Anal_MatDok_PoStavki"
        End If

        If Rabat = DaNe.Da Then
            wRabat = "D"
        End If

        ' Only DaNe.Da gives "D"; Ne and Nisto both leave "N". Nisto also switches the main
        ' command to the parameterless procedure.
        If Stavki = DaNe.Da Then
            strStavki = "D"
        ElseIf Stavki = DaNe.Nisto Then
            strStavki = "N"
        End If

        ' Builds the receiving-side header line: the single unit's code and name if it loads,
        ' otherwise the list text. The line stays empty when neither is given or the lookup fails.
        If Not PrOrgEd = "" Then
            Dim OrgEd2 As New BazaOrgEd
            If OrgEd2.Podigni(PrOrgEd, PodigniOpcii.Postoecki, wGreska) Then
                strOEPrim = "Org. edinica (prima): " + PrOrgEd + " " + OrgEd2.ImeOE
            End If
        Else
            If Not KoiPrOrgEd = "" Then
                strOEPrim = "Org. edinici (prima): " + KoiPrOrgEd
            End If
        End If

        ' The division line is appended after a CRLF. If strOEPrim was empty, the leading line
        ' break is removed by the Trim at the report constructor.
        If Not SifDiv = "" Then
            Dim daDiv As New BazaDivizii
            If daDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, wGreska) Then
                strOEPrim = strOEPrim + vbCrLf + SifDiv + " " + daDiv.Ime
            End If
        End If

        ' All three commands use the shared connection cn and the long timeout from TekOpc.
        ' SqlClient binds stored-procedure parameters by name, so the Add order does not matter,
        ' but the names must match the procedure.
        With MySqlComm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' Main query with the full filter set. For DaNe.Nisto the command instead calls
            ' wSPPrazna with no parameters.
            If Not Stavki = DaNe.Nisto Then

                .CommandText = wSPNorm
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
                If KoiPrOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE_Prim", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE_Prim", KoiPrOrgEd))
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

                ' Konv.ObjVoInt is used here instead of Convert.ToInt32, so conversion of this
                ' code follows that helper's rules.
                If Not wKomerc = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                End If

                ' Sent as given, with no empty-to-DBNull mapping, unlike the other filters.
                .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
                If (Za = "") Then
                    .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
                End If


                If wSubhead = "" Then
                    .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@VlIzl", wSubhead))
                End If

                ' IIf evaluates both branches before choosing. Konv.ObjVoInt(SifDiv) on the next
                ' parameter therefore runs even when SifDiv is empty; only the chosen value is
                ' sent.
                .Parameters.Add(New SqlParameter("@Kto", Microsoft.VisualBasic.IIf(Kto = "", DBNull.Value, Kto)))

                .Parameters.Add(New SqlParameter("@Sifra_Div", Microsoft.VisualBasic.IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
            Else
                .CommandText = wSPPrazna
            End If
        End With

        ' The constructor always receives wSPNorm as the procedure name, even when the command was
        ' switched to wSPPrazna. Header texts are trimmed here.
        Izvestaj = New IzvPreglMater(wRepName, wSPNorm, wSubhead2, strOE.Trim, strOEPrim.Trim)

        Izvestaj.ImaFlaOpisi = True
        IzvOpisi = New IzvPreglOpisi
        ' Header descriptions are filled from the same filters that go to the procedures, so the
        ' printed criteria match the query. Slots this report does not filter on get empty strings
        ' or DaNe.Ne.
        IzvOpisi.PopolniOpisi("", "", "", DatDokOd, DatDokDO, BrDokOd, BrDokDo, DatNalOd, DatNalDo, _
                                BrNalOd, BrNalDo, "", "", Komint, DaNe.Ne, "", DaNe.Ne, "", _
                                DaNe.Ne, Kto, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                "", "", DaNe.Ne, "", TipDok, "", "", "", TipNal, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, _
                                "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                "", "", "", "", "", PoKojDatum, "", "", "", "", "", "", "", DaNe.Ne, "", MoznostOpisi, "", "")
        ' The descriptions array is attached only after PopolniOpisi has run.
        Izvestaj.FlaOpisi = MoznostOpisi

        Izvestaj.Text = wSubhead2
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = wOrientacija
        ' The main command is posted before the flag strings and sub-reports, and all of them are
        ' set before Startuvaj at the end.
        Izvestaj.PostTekRep(MySqlComm)
        Izvestaj.DetMatDok(wRabat, strStavki, wPllPodpodNorm, wPrimenetiIAmb, wPCSD, Podr, strKontoVoKata)


        ' Per-tariff sub-report, added on every run, including when the main query uses the
        ' parameterless procedure. It repeats every filter of the main query so both cover the
        ' same documents, and adds @PoTarifi "N".
        MySqlCommPoTarifi = New SqlCommand
        With MySqlCommPoTarifi
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_Anal_MatDok_PoTarifi"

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

            If KoiPrOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE_Prim", KoiPrOrgEd))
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
            If Not wKomerc = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If

            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If (Za = "") Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
            End If

            If wSubhead = "" Then
                .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@VlIzl", wSubhead))
            End If
            .Parameters.Add(New SqlParameter("@PoTarifi", "N"))

            .Parameters.Add(New SqlParameter("@Kto", Microsoft.VisualBasic.IIf(Kto = "", DBNull.Value, Kto)))

            .Parameters.Add(New SqlParameter("@Sifra_Div", Microsoft.VisualBasic.IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))

        End With
        ' The second argument is the procedure name, the same text as CommandText above.
        Izvestaj.PostSubReport(MySqlCommPoTarifi, "sp_Anal_MatDok_PoTarifi")

        Dim MySqlCommPoKonta As SqlCommand
        ' The per-account sub-report exists only when KontoVoKata is "D". It repeats the tariff
        ' command's parameters and adds @PoPOsn "D".
        If strKontoVoKata = "D" Then
            MySqlCommPoKonta = New SqlCommand
            With MySqlCommPoKonta
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Anal_MatDok_PoKonta"
                .Parameters.Clear()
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
                If KoiPrOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE_Prim", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE_Prim", KoiPrOrgEd))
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
                If Not wKomerc = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                End If
                .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
                If (Za = "") Then
                    .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
                End If

                If wSubhead = "" Then
                    .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@VlIzl", wSubhead))
                End If
                .Parameters.Add(New SqlParameter("@PoTarifi", "N"))

                .Parameters.Add(New SqlParameter("@Kto", Microsoft.VisualBasic.IIf(Kto = "", DBNull.Value, Kto)))

                .Parameters.Add(New SqlParameter("@PoPOsn", "D"))

                .Parameters.Add(New SqlParameter("@Sifra_Div", Microsoft.VisualBasic.IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))


            End With

            Izvestaj.PostSubReport(MySqlCommPoKonta, "sp_Anal_MatDok_PoKonta")


        End If

        ' RepUsed is empty unless DetAMD_xml was "D".
        Izvestaj.Startuvaj(RepUsed)

        ' Only the "E" and "G" outputs open the report window here; for any other EkranPrinter
        ' value nothing is shown by this method.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If
    End Sub

End Class
