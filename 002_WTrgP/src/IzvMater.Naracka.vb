' Prints or shows an order document for one org unit, order type and order number. The steps run
' in order. First the key is checked and the org unit and order type are loaded. Next a report
' layout name is chosen from the company codes in TekParam. The header is read through
' sp_PodigniNaracSite and turned into the customer, date and memo texts. The same command is then
' reset to sp_StavkiPoNarac and handed to IzvPreglMater, which runs it for the items before the
' header, logo and format data are passed in. When the order type's form marker contains *AN*,
' modPrv.resOpisi is switched to the AN text set, and each later exit puts back the set for
' Zemi.JazikIzv.
Partial Public Class IzvMater

    ''' <summary>
    ''' EkranPrinter goes to OutPutNa, and "E" or "G" also shows the form at the end. PoOpseg set to
    ''' True silences the missing-key and missing-order messages. Lokacija is passed to the item
    ''' procedure. SoVrednosti picks a layout with or without values. PrikDeklArt becomes the
    ''' "D"/"N" flag used only by P forms. PovikTipObrazec can pick the WMS, DMc or DDc layout only
    ''' when the order type is not in Narac_VlKakoIzl.
    ''' </summary>
    Public Shared Sub Naracka(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal TipNaracka As String, ByVal BrNaracka As String, ByVal PoOpseg As Boolean, ByVal Lokacija As String, ByVal SoVrednosti As DaNe, ByVal PrikSlika As DaNe, ByVal PrikDeklArt As DaNe, ByVal PovikTipObrazec As TipObrazec)
        ' Compared with PraznaTabela after the items run, so a report with no items returns
        ' without printing.
        Dim ff As Boolean = True
        Dim NaslovKupuv, FirmaAdresa, Podat9, Podat8, ImeOper, ImeBanka, DatNarDatIspor, NazivNaracka, CijaDokum, CijaNarac, CijaNaracBezVredn, CijaNaracK, CijaNaracWMS As String
        Dim LogoKom As SqlClient.SqlCommand
        Dim Oper As New SqlClient.SqlCommand
        Dim BankaKom As New SqlClient.SqlCommand
        LogoKom = New SqlClient.SqlCommand
        Dim CustomPrn, MoznoKolicini As String
        Dim DatNarUpat, PlanIspor1 As Date
        Dim DatVnes, FirmaTel As String
        Dim Broj2, Broj1 As Integer
        Dim VkIznos As Decimal
        Dim FirmaEdb As String
        Dim FontTekst, FontPotpis, FontMemo, FontKupuv, FontNaslov, FontVkupno, FontFirma, FontStavki As Font
        Dim TekstIzvest As IzvPreglMater
        Dim IdentifBr As String
        Dim LogoID As Integer
        Dim ImeKupuv, FirmaIme, NazivMestoKup, Smena, DopAdresa, Izmenil, Izrabotil, OznaciObrazec As String
        Dim KasaIznos As Decimal
        Dim Podat10, KojaFirma, KojaSmetka As String
        Dim VidObrazec As TipObrazec
        Dim NovaNar As String
        Dim KoordNaslov, KoordDatum, KoordMemo, KoordPotpis, KoordDolu, KoordFirma, KoordLogo, KoordKupuv As Koordinati
        Dim KojObrazec, ISMesto, FirmaMesto As String
        Dim OrganizacionaEd As BazaOrgEd
        Dim TipNar As BazaTipNar
        Dim SiteBarKodovi, VlKakoIzl, PrikNasiPodat, NazivKupuv, SifNivo, DopKupuv, PostpisMemo, DopolnInfo As String
        Dim Gr As Greski
        Dim OznakaObrazecNar, PaperDok, PodatNaPat, PecPriemVo As String
        Dim KakoIzlez As DaNe
        Dim RNar_Ang, FraPodr, Potpisnik, DopTekst, PrikDokSlika, Podat7, SamoVoPrimaryLista, Podat6, Podat11 As String
        Dim ZemiObj As Zemi
        Dim VelDoc, PrikSlikaP, SamoBrDok, Zabeleska1, Zabeleska2, SifMestoKup As String
        Dim SifObj As Integer
        Dim SifPat, RNar_Dok, DokMaxStr As String
        ' Default layout name; the branches below usually replace it, and a form-marker suffix may
        ' be added near the end.
        Dim NazivRO As String = "crNaracka"
        ' Name of the item procedure; it is also passed to the IzvPreglMater constructor.
        DokMaxStr = "sp_StavkiPoNarac"
        Dim NovaValBuk, PatLogo, VrstaPas, ZiroSmetka As String
        ' Portrait by default; some branches switch it to "L".
        Dim Orientacija As String = "P"
        NovaNar = ""
        ImeOper = ""
        OrganizacionaEd = New BazaOrgEd
        TipNar = New BazaTipNar

        ' Company codes are read once and trimmed, because they are joined straight into layout
        ' names such as "crNaracka" + CijaNarac + VelDoc.
        CijaDokum = TekParam.ZemiStr("CijaFakt").Trim
        CijaNarac = TekParam.ZemiStr("CijaNarac").Trim
        CijaNaracK = TekParam.ZemiStr("CijaNaracK").Trim
        CijaNaracBezVredn = TekParam.ZemiStr("CijaNaracBezVredn").Trim
        KojaFirma = TekParam.ZemiStr("KojaFirma").Trim
        CijaNaracWMS = TekParam.ZemiStr("CijaNaracWMS").Trim

        ' Single-space placeholders stand for "no value". For example, ImeKupuv trims to "" and so
        ' falls back to the org unit line when the header has no customer code.
        DopKupuv = " "
        ImeKupuv = " "
        NaslovKupuv = " "
        ISMesto = " "
        NazivMestoKup = " "
        NazivNaracka = " "
        DopAdresa = " "
        VrstaPas = " "
        VkIznos = 0
        DopTekst = ""
        FraPodr = "S"
        KasaIznos = 0
        SifPat = ""
        Dim PaperFormat As String
        Dim Memo1 As String = ""
        KojObrazec = ""
        Izrabotil = ""
        Izmenil = ""
        IdentifBr = ""
        Smena = ""
        DatVnes = ""
        Dim Spremil, CustPrik, StatusDokumNar, FraPodrDok As String
        Dim Stanje As SqlClient.SqlDataReader
        Dim FirmaDanBr, Podat1, Podat2, Podat3, Podat4, Podat5, Dodatno, TekstPosleNar As String
        Dim TelefonKup As String = ""
        PrikSlikaP = "N"
        ZemiObj = New Zemi
        CustomPrn = Konv.ObjVoStr(Zemi.ZemiKonfig("CustomPrn"))
        PaperFormat = Konv.ObjVoStr(Zemi.ZemiKonfig("Naracka_PaperSize"))
        SamoBrDok = TekParam.ZemiStr("Samo_BrDok")
        RNar_Dok = TekParam.ZemiStr("RNar_Dok")
        RNar_Ang = TekParam.ZemiStr("RNar_Ang")
        DatNarDatIspor = TekParam.ZemiStr("DatNarDatIspor")
        TekstPosleNar = ""
        KojaSmetka = ""
        Dim FirmaFaks, TipNarBO, KodDok As String
        Dim Usluzna As String = ""
        Dim Margina2, Margina1 As Integer
        Dim VlIzl As String = "V"
        ' "X" is neither "N" nor empty, so the status text near the end shows the second wording
        ' unless the header supplies "N".
        StatusDokumNar = "X"
        SifObj = 0
        OznakaObrazecNar = ""
        OznaciObrazec = ""
        Zabeleska1 = ""
        Zabeleska2 = ""
        NovaValBuk = ""
        PaperDok = ""
        PostpisMemo = ""
        DopolnInfo = ""
        VelDoc = ""

        SiteBarKodovi = TekParam.ZemiStr("Narac_SiteBarKod")
        PrikNasiPodat = TekParam.ZemiStr("Narac_PrikNasiPodat")

        ' Turns the enum into the "D"/"N" flag that Prikazi expects.
        CustPrik = Konv.ObjVoStr(IIf(PrikDeklArt = DaNe.Da, "D", "N"))
        MoznoKolicini = ""
        PecPriemVo = TekParam.ZemiStr("Narac_PecpriemVo")
        VlKakoIzl = TekParam.ZemiStr("Narac_VlKakoIzl").Trim
        KakoIzlez = DaNe.Ne

        Dim TNKlasI, TNKlasS, DatOcek As String
        Dim Patnik As BazaPatnici
        Dim SifPrevoz As String
        Dim KupObj As BazaKObj
        Dim Kupuvac As BazaKomint
        Dim Prevoz As BazaKDrugo1

        ' Narac_VlKakoIzl is a comma list of order types whose layout is always rebuilt from the
        ' company codes after the header is read. For example, "12,15" with TipNaracka "15" gives
        ' Da, while "12, 15" would hold " 15" and not match.
        If Array.IndexOf(VlKakoIzl.Split(","c), TipNaracka) >= 0 Then
            KakoIzlez = DaNe.Da
        End If

        ' The check runs before trimming. A missing key ends the call before any database work or
        ' resource switch, so there is nothing to restore.
        If SifOrgEd = "" Or TipNaracka = "" Or BrNaracka = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrNar")
            End If

            Return
        End If

        SifOrgEd = SifOrgEd.Trim
        TipNaracka = TipNaracka.Trim
        BrNaracka = BrNaracka.Trim

        ' Rabati3 of the org unit becomes VelDoc, the layout-size suffix. Potpisnik ("code name"
        ' plus a line break) is the fallback customer line when the order has no customer code.
        If SifOrgEd <> "" Then
            If OrganizacionaEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Gr) Then

                VelDoc = OrganizacionaEd.Rabati3
                Potpisnik = SifOrgEd + " " + OrganizacionaEd.ImeOE.Trim + ChrW(13) & ChrW(10)
                If CijaNarac = "QUALEREX" Then
                    ImeOper = SifOrgEd + " " + OrganizacionaEd.ImeOE.Trim + ChrW(13) & ChrW(10)
                End If
            End If
        End If

        ' The order type supplies the BO flag that chooses the "BezVredn2" layouts and the form
        ' marker checked below.
        If TipNar.Podigni(TipNaracka, PodigniOpcii.Postoecki, Gr) Then
            TipNarBO = TipNar.DaliBO
            MoznoKolicini = TipNar.DaliKolic
            OznaciObrazec = TipNar.Oznaka_Obrazec

        End If

        ' For this company code, order types not in KlasicniTipNar get "BO" added to CijaNarac,
        ' which changes every layout name built from it. Classic types instead may show pictures.
        If CijaNarac = "Deco" Then
            TNKlasI = TekParam.ZemiStr("KlasicniTipNar")
            If Array.IndexOf(TNKlasI.Split(","c), TipNaracka) < 0 Then
                CijaNarac = CijaNarac & "BO"
            Else
                If PrikSlika = DaNe.Da Then
                    PrikSlikaP = "D"
                End If
            End If
        End If

        ' For this company code, classic order types get "SL" added, and pictures may be shown.
        If CijaNarac = "WELD" Then

            TNKlasS = TekParam.ZemiStr("KlasicniTipNar")
            If Array.IndexOf(TNKlasS.Split(","c), TipNaracka) >= 0 Then

                CijaNarac = CijaNarac & "SL"
                If PrikSlika = DaNe.Da Then
                    PrikSlikaP = "D"
                End If

            End If


        End If

        ' Only a marker containing *AN* is kept. It switches the shared resource set, and its text
        ' without asterisks becomes a layout suffix. Any other marker is cleared, so no suffix is
        ' added and no restore happens.
        If OznaciObrazec.IndexOf("*AN*") >= 0 Then
            modPrv.resOpisi = ResNasi.ResOpisiDaj("AN")
            OznaciObrazec = OznaciObrazec
        Else
            OznaciObrazec = ""
        End If

        ' Can later be replaced by the document setting FraPodrDok, or cleared for one FirmaRPT
        ' value.
        FraPodr = Konv.ObjVoStr(TekParam.FraPodr)


        ' This one command is used twice: first for the header reader, then reset for the items
        ' that PostTekRep runs. The header reader must be closed before the reset.
        With Oper
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniNaracSite"

            .Parameters.Clear()
            ' Org unit and type are sent as Int16 and the number as Int32, matching the item call
            ' below.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
            ' The service flag comes back as an output parameter. SqlClient fills it only after
            ' the reader is closed, so it is read after Stanje.Close.
            .Parameters.Add(New SqlClient.SqlParameter("@Usluzna", SqlDbType.Char, 1))
            .Parameters("@Usluzna").Direction = ParameterDirection.Output
            .Parameters("@Usluzna").Value = ""


            Stanje = .ExecuteReader

            If Stanje.Read Then
                ' Customer code used later as the item filter and for the transport lookup.
                SifMestoKup = Konv.ObjVoStr(Stanje.Item("Sifra_Kup"))
                NazivKupuv = UCase(Convert.ToString(Stanje.Item("Naslov")))


                ' The customer line is built as code, two spaces, then name. For example, code
                ' "1001" and name "A" give "1001  A". A blank code uses Potpisnik and ignores
                ' ImeKup.
                If Convert.ToString(Stanje.Item("Sifra_Kup")).Trim() = "" Then
                Else
                    ImeKupuv = (Convert.ToString(Stanje.Item("Sifra_Kup"))).Trim
                End If

                If ImeKupuv.Trim() = "" Then
                    ImeKupuv = Potpisnik
                Else
                    If Convert.ToString(Stanje.Item("ImeKup")).Trim = "" Then
                    Else
                        ImeKupuv = ImeKupuv & "  " & Convert.ToString(Stanje.Item("ImeKup")).Trim
                    End If
                End If

                If Convert.ToString(Stanje.Item("Adresa")).Trim() = "" Then
                Else
                    NaslovKupuv = Convert.ToString(Stanje.Item("Adresa"))
                End If

                ' Postcode and place are joined with two spaces; they are skipped only when both
                ' are blank.
                If Convert.ToString(Stanje.Item("Posta")).Trim() = "" And Convert.ToString(Stanje.Item("SMesto")).Trim() = "" Then
                Else
                    ISMesto = Convert.ToString(Stanje.Item("Posta")) & "  " & Convert.ToString(Stanje.Item("SMesto"))
                End If

                ' With no delivery object, the customer's phone is used. Otherwise a three-line
                ' "deliver to" block and the object phone are used, and SifObj drives the
                ' transport lookup below.
                If Stanje.Item("Sifra_Obj") Is System.DBNull.Value Then
                    TelefonKup = (Konv.ObjVoStr(Stanje.Item("Telefon"))).Trim


                Else
                    SifObj = Konv.ObjVoInt(Stanje.Item("Sifra_Obj"))

                    NazivMestoKup = modPrv.resOpisi.GetStrRob("fa-ispor_na") & Convert.ToString(Stanje.Item("ImeObj")).Trim & ChrW(13) & ChrW(10)
                    NazivMestoKup = NazivMestoKup & Convert.ToString(Stanje.Item("OAdresa")).Trim & ChrW(13) & ChrW(10)
                    NazivMestoKup = NazivMestoKup & Convert.ToString(Stanje.Item("OSMesto")).Trim
                    TelefonKup = (Konv.ObjVoStr(Stanje.Item("OTelefon"))).Trim

                End If

                DatNarUpat = Convert.ToDateTime(Stanje.Item("Datum_Nar"))
                ' The planned delivery date is the order date plus Rok days, so Rok 10 moves it
                ' ten days later; it feeds the "valid until" line.
                PlanIspor1 = DateAdd(DateInterval.Day, Convert.ToInt16(Stanje.Item("Rok")), DatNarUpat)

                ' The title is built as localized prefix + OE-type/number. For example, "1", "20",
                ' "345" give the prefix followed by "1-20/345".
                NazivNaracka = modPrv.resOpisi.GetStrRob("fa-br").ToUpper + SifOrgEd.Trim + "-" + TipNaracka.Trim + "/" + BrNaracka
                VrstaPas = "0"

                VkIznos = Konv.ObjVoDec(Stanje.Item("Toc200"))

                ' The amount in words uses the HR routine only when the report language is HR.
                If Zemi.JazikIzv = "HR" Then
                    NovaValBuk = UnvFunkcii.IznosSoBukviHR(Konv.ObjVoDec(Stanje.Item("Toc200")))
                Else
                    NovaValBuk = UnvFunkcii.IznosSoBukvi(Konv.ObjVoDec(Stanje.Item("Toc200")))
                End If

                KasaIznos = Konv.ObjVoDec(Stanje.Item("Kasa"))
                Spremil = Konv.ObjVoStr(Stanje.Item("Spremil"))
                Izrabotil = Konv.ObjVoStr(Stanje.Item("Sifra_Oper"))
                SifPat = Konv.ObjVoStr(Stanje.Item("Sifra_Pat"))
                SifNivo = Konv.ObjVoStr(Stanje.Item("Sifra_Nivo"))

                ' For CALNOREL types 86 and 88, the creator shows the courier code and name instead of
                ' the operator.
                If KojaFirma = "CALNOREL" Then
                    If TipNaracka <> "88" AndAlso TipNaracka <> "86" Then
                        Izrabotil = Konv.ObjVoStr(Stanje.Item("Sifra_Oper"))
                        SifPat = Konv.ObjVoStr(Stanje.Item("Sifra_Pat"))

                    Else
                        Izrabotil = Konv.ObjVoStr(Stanje.Item("Sifra_Pat")) & "  " & Konv.ObjVoStr(Stanje.Item("ImePat"))

                    End If
                Else
                    ' Other companies always show the operator and keep the courier code for the
                    ' memo lookup.
                    Izrabotil = Konv.ObjVoStr(Stanje.Item("Sifra_Oper"))
                    SifPat = Konv.ObjVoStr(Stanje.Item("Sifra_Pat"))
                End If
                StatusDokumNar = Konv.ObjVoStr(Stanje.Item("Stat_Dok_Nar"))
                Izmenil = Konv.ObjVoStr(Stanje.Item("Sifra_Opiz"))


                IdentifBr = Konv.ObjVoStr(Stanje.Item("Identif_Br")).Trim

                ' This memo line can be replaced below by the identification number or the order
                ' number text.
                If Spremil.Trim() <> "" Then
                    PostpisMemo = "Spremil: " & Spremil & ChrW(13) & ChrW(10)
                End If


                KojObrazec = Konv.ObjVoStr(Stanje.Item("Obrazec")).Trim
                Smena = Konv.ObjVoStr(Stanje.Item("Smena")).Trim
                TekstPosleNar = Konv.ObjVoStr(Stanje.Item("TekstPosle")).Trim

                DatVnes = Format(Stanje.Item("Datum_Vnes"), "dd.MM.yyyy HH:mm")
                KojaSmetka = Konv.ObjVoStr(Stanje.Item("KojaSmetka"))

                VlIzl = Konv.ObjVoStr(Stanje.Item("VlIzl")).Trim
                ' The type's marker is removed from the header's form marker with a case-sensitive
                ' match. For example, "X*AN*" minus "*AN*" leaves "X". An empty marker leaves the
                ' text unchanged.
                OznakaObrazecNar = Replace(Konv.ObjVoStr(Stanje.Item("Oznaka_Obrazec")).Trim(), OznaciObrazec, "", 1, , CompareMethod.Binary)
                ' Document code passed to NajdiPodZaDok to find the company print settings.
                KodDok = "NA"
                ' VlIzl "I" (from the header) takes this layout tree, and any other value takes
                ' the next one. Within each tree, SoVrednosti and form "K" decide between the
                ' valued, K and no-value layouts.
                If VlIzl = "I" Then
                    If SoVrednosti = DaNe.Da Then
                        If KojObrazec <> "K" Then
                            ' For the listed CijaDokum codes the layout name has no company part.
                            ' With VelDoc "2" it becomes "crNaracka2".
                            If CijaDokum <> "ALMA" AndAlso CijaDokum <> "TAC" AndAlso CijaDokum <> "PP" AndAlso CijaDokum <> "EST" AndAlso CijaDokum <> "MIA" AndAlso CijaDokum <> "PODR" AndAlso CijaDokum <> "MZT" Then
                                NazivRO = "crNaracka" + CijaDokum.Trim + VelDoc
                            Else
                                NazivRO = "crNaracka" & VelDoc
                            End If

                            ' DaliPelveLin "D" takes priority over every company rule and adds
                            ' "_BV".
                            If TekParam.DaliPelveLin = "D" Then
                                NazivRO = "crNaracka" + CijaNarac.Trim + VelDoc + "_BV"
                            Else
                                If CijaNarac <> "" Then
                                    If CijaNarac = "QUALEREX" Then
                                        ' For QUALEREX only types 94–97 get the company layout. Other
                                        ' types keep the name set above.
                                        If TipNaracka = "94" OrElse TipNaracka = "95" OrElse TipNaracka = "96" OrElse TipNaracka = "97" Then
                                            NazivRO = "crNaracka" & CijaNarac.Trim + VelDoc
                                        End If

                                    Else
                                        NazivRO = "crNaracka" + CijaNarac.Trim + VelDoc
                                    End If
                                End If
                            End If
                        Else
                            If TekParam.DaliPelveLin = "D" Then
                                NazivRO = "crNarackaK" & CijaNaracK & "_BV"
                            Else
                                NazivRO = "crNarackaK" & CijaNaracK
                            End If
                            ' For this company code, K forms print landscape on A5.
                            If CijaDokum.Trim = "CALNOREL" Then
                                Orientacija = "L"
                                PaperFormat = "A5"
                            End If

                        End If
                    Else
                        ' Layouts without values: "_BV" first, then the type's BO flag, then a
                        ' fixed layout for one company code with type 90, then the generic company
                        ' layout.
                        If TekParam.DaliPelveLin = "D" Then
                            NazivRO = "crNarackaBezVredn" & CijaNaracBezVredn.Trim & "_BV"
                        ElseIf TipNarBO = "D" Then
                            NazivRO = "crNarackaBezVredn2" + CijaNarac.Trim
                        ElseIf CijaDokum = "ALMA" AndAlso TipNaracka = "90" Then
                            NazivRO = "crNarackaBezVredn90"
                        Else
                            NazivRO = "crNarackaBezVredn" & CijaNaracBezVredn.Trim
                        End If
                        VidObrazec = TipObrazec.IspratnicaSoVrednost

                    End If
                    ' In this branch the form kind is always "with value", whatever layout was
                    ' picked, so the header path with logo, company data and totals is used.
                    VidObrazec = TipObrazec.IspratnicaSoVrednost
                    ' The order type set in TipdBezImeKup prints no customer block.
                    If TipNaracka.Trim <> TekParam.TipdBezImeKup Then
                        NovaNar = ImeKupuv & ChrW(13) & ChrW(10) & NaslovKupuv & ChrW(13) & ChrW(10) & ISMesto
                    Else

                        NovaNar = ""
                    End If


                    ' A non-empty identification number replaces the memo with a labelled line,
                    ' except for one CijaDokum code.
                    If IdentifBr.Trim <> "" Then
                        If CijaDokum <> "EVS" Then
                            PostpisMemo = modPrv.resOpisi.GetStrRob("p-opis") & IdentifBr

                        End If
                    End If

                Else
                    ' For other VlIzl values, valued non-K forms use packing-list layouts marked
                    ' "without value", so they print through NarPList. When RNar_Dok equals this
                    ' type and RNar_Ang is set, the English layout is used instead, with the
                    ' header path and an English title.
                    If SoVrednosti = DaNe.Da Then
                        If KojObrazec <> "K" Then
                            If RNar_Dok <> "" Then
                                If RNar_Dok = TipNaracka AndAlso RNar_Ang <> "" Then
                                    NazivRO = "crNarPListAng"
                                    VidObrazec = TipObrazec.IspratnicaSoVrednost
                                    NazivKupuv = "ORDER FORM No. "
                                Else
                                    NazivRO = "crNarackaPListK"
                                    VidObrazec = TipObrazec.IspratnicaBezVrednost
                                End If

                            Else
                                NazivRO = "crNarackaPList"
                                VidObrazec = TipObrazec.IspratnicaBezVrednost
                            End If

                        Else
                            VidObrazec = TipObrazec.IspratnicaSoVrednost
                            NazivRO = "crNarackaK" & CijaNaracK

                            If CijaDokum.Trim = "CALNOREL" Then
                                Orientacija = "L"
                                PaperFormat = "A5"
                            End If
                        End If

                    Else
                        If TipNarBO = "D" Then
                            NazivRO = "crNarackaBezVredn2" + CijaNarac.Trim
                        Else
                            NazivRO = "crNarackaBezVredn"
                        End If
                        VidObrazec = TipObrazec.IspratnicaSoVrednost

                    End If

                    ' Outside the English case, the block starts with the supplier label and adds
                    ' address and place lines only when they are non-blank.
                    If TipNaracka.Trim <> TekParam.TipdBezImeKup Then

                        If RNar_Dok = TipNaracka AndAlso RNar_Ang <> "" Then
                            NovaNar = ImeKupuv & ChrW(13) & ChrW(10) & NaslovKupuv & ChrW(13) & ChrW(10) & ISMesto
                        Else
                            NovaNar = modPrv.resOpisi.GetStrRob("fa-dob") & ImeKupuv

                            If NaslovKupuv.Trim <> "" Then
                                NovaNar = NovaNar & ChrW(13) & ChrW(10) & NaslovKupuv

                            End If
                            If ISMesto.Trim <> "" Then
                                NovaNar = NovaNar & ChrW(13) & ChrW(10) & ISMesto
                            End If
                            ' Unless PecPriemVo is "N", the receiving org unit is added. It goes
                            ' to the customer block, or to the extra info when DM5 is "D".
                            If PecPriemVo <> "N" Then
                                If TekParam.DM5 <> "D" Then
                                    NovaNar = NovaNar & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("fa-priem_vo") & Convert.ToString(Stanje.Item("Sifra_OE")).Trim & "  " & Convert.ToString(Stanje.Item("ImeOrg")).Trim & ChrW(13) & ChrW(10)
                                Else
                                    DopolnInfo = DopolnInfo & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("nar-za") & Convert.ToString(Stanje.Item("Sifra_OE")).Trim & "  " & Convert.ToString(Stanje.Item("ImeOrg")).Trim & ChrW(13) & ChrW(10)
                                End If

                            End If
                            PostpisMemo = modPrv.resOpisi.GetStrRob("fa-brnar") + IdentifBr


                            ' For this FirmaRPT value a delivery-date line is always added, left
                            ' empty when Dat_Ocek is blank.
                            If TekParam.FirmaRPT = "SWL" Then
                                DatOcek = Konv.ObjVoStr(Stanje.Item("Dat_Ocek"))

                                If (DatOcek <> String.Empty) Then
                                    PostpisMemo = PostpisMemo & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("rok-na-dostava") & ": " & Convert.ToString(Format(DatOcek, "dd/MM/yyyy"))
                                Else
                                    PostpisMemo = PostpisMemo & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("rok-na-dostava") & ": " & String.Empty
                                End If


                            End If

                        End If

                    Else
                        NovaNar = ""

                    End If

                End If

                ' DatNarDatIspor "D" always adds the "valid until" line. Otherwise it is added
                ' only for VlIzl "I" and a layout name other than exactly "crNarackaK".
                If DatNarDatIspor = "D" Then
                    ImeOper = ImeOper & modPrv.resOpisi.GetStrRob("p-vazn_do") & (Convert.ToString(Format(PlanIspor1, "dd/MM/yyyy"))).Trim & ChrW(13) & ChrW(10)
                Else
                    If NazivRO <> "crNarackaK" Then
                        If VlIzl = "I" Then
                            ImeOper = ImeOper & modPrv.resOpisi.GetStrRob("p-vazn_do") & (Convert.ToString(Format(PlanIspor1, "dd/MM/yyyy"))).Trim & ChrW(13) & ChrW(10)
                        End If

                    End If
                End If
                ' Closing here releases the connection for the item command and makes the @Usluzna
                ' output value readable.
                Stanje.Close()

                Usluzna = Konv.ObjVoStr(Oper.Parameters("@Usluzna").Value)
                ' Service orders with VlIzl "I" use the service layout. One company uses the bare
                ' number as title; the others set VrstaPas "A".
                If Usluzna = "D" AndAlso VlIzl = "I" Then
                    NazivRO = "crNarackaU"
                    If KojaFirma = "JPAU" Then
                        NazivNaracka = BrNaracka
                    Else
                        VrstaPas = "A"
                    End If
                End If

                ' The English case drops any "valid until" text and uses an English date line. It
                ' also removes "BR." from the title.
                If VlIzl = "V" AndAlso KojObrazec <> "K" AndAlso SoVrednosti = DaNe.Da AndAlso RNar_Dok = TipNaracka AndAlso RNar_Ang <> "" Then
                    ImeOper = "Date of order: " & Format(DatNarUpat, "dd/MM/yyyy").Trim
                    NazivNaracka = Replace(NazivNaracka, "BR.", "")
                Else
                    ImeOper = ImeOper & modPrv.resOpisi.GetStrRob("fa-dat") & Format(DatNarUpat, "dd/MM/yyyy").Trim
                    ' Narac_PrikNasiPodat "N" hides the creator and modifier lines; service orders
                    ' never show them.
                    If PrikNasiPodat <> "N" Then
                        If Izrabotil.Trim <> "" AndAlso Usluzna <> "D" Then
                            ImeOper = ImeOper & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("fa-izrab") & Izrabotil
                        End If
                        If Izmenil.Trim <> "" AndAlso Usluzna <> "D" Then
                            ImeOper = ImeOper & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("p-izmenil") & Izmenil
                        End If
                    End If
                End If

                ' For the plain K layout, or for this K company code, the memo becomes only the
                ' identification number.
                If NazivRO = "crNarackaK" OrElse CijaNaracK = "MZT" Then
                    If IdentifBr.Trim <> "" Then
                        PostpisMemo = IdentifBr
                    End If
                End If

                If SifNivo.Trim <> "" Then
                    DopolnInfo = DopolnInfo + SifNivo + ChrW(13) & ChrW(10)
                End If

                ' "X" or a blank location prints the full list ("N"); any other location sets "D".
                If Lokacija = "X" OrElse Lokacija.Trim = "" Then
                    SamoVoPrimaryLista = "N"
                Else
                    SamoVoPrimaryLista = "D"
                End If
                ' For this company, the memo gets shift, entry time and phone lines, each only
                ' when non-empty.
                If KojaFirma = "ZLEB" Then
                    If Smena <> "" Then Memo1 = modPrv.resOpisi.GetStrRob("p-ispor") & Smena & ChrW(13) & ChrW(10)
                    If DatVnes <> "" Then Memo1 = Memo1 & modPrv.resOpisi.GetStrRob("p-izrab_na") & DatVnes & ChrW(13) & ChrW(10)
                    If TelefonKup <> "" Then Memo1 = Memo1 & modPrv.resOpisi.GetStrRob("fa-tel") & TelefonKup & ChrW(13) & ChrW(10)
                End If

            Else
                ' No header row: report it unless batch, close the reader, restore the resource
                ' set, and stop.
                If PoOpseg = False Then
                    Msg.Por("NemaDok")
                End If

                Stanje.Close()
                If OznaciObrazec <> "" Then
                    modPrv.resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
                End If
                Return
            End If


            ' The command is only prepared here; PostTekRep runs it. A blank location is sent as
            ' NULL, and the customer filter is added only when the header had a customer code.
            .CommandText = DokMaxStr
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            If SifMestoKup <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifMestoKup))
            .Parameters.Add(New SqlClient.SqlParameter("@SiteBarKodovi", SiteBarKodovi))
            If TekParam.TrebaZaKolicVoAbarKod = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaZaKolicVoAbarKod", TekParam.TrebaZaKolicVoAbarKod))
            End If
        End With

        ' Order types in Narac_VlKakoIzl replace any layout chosen above, including the service
        ' and English ones, and always use the header path. Otherwise only the three named caller
        ' types change the layout.
        If KakoIzlez = DaNe.Da Then
            If SoVrednosti = DaNe.Da Then
                If KojObrazec <> "K" Then
                    If TekParam.DaliPelveLin = "D" Then
                        NazivRO = "crNaracka" + CijaNarac.Trim + VelDoc + "_BV"
                    Else
                        NazivRO = "crNaracka" + CijaNarac.Trim + VelDoc
                    End If
                Else
                    If TekParam.DaliPelveLin = "D" Then
                        NazivRO = "crNarackaK" & CijaNaracK & "_BV"
                    Else
                        NazivRO = "crNarackaK" & CijaNaracK
                    End If
                End If
            Else
                If TekParam.DaliPelveLin = "D" Then
                    NazivRO = "crNarackaBezVredn" & CijaNaracBezVredn.Trim & "_BV"
                Else
                    If TipNarBO = "D" Then
                        NazivRO = "crNarackaBezVredn2" + CijaNarac.Trim
                    Else
                        NazivRO = "crNarackaBezVredn" & CijaNaracBezVredn.Trim
                    End If

                End If
            End If
            VidObrazec = TipObrazec.IspratnicaSoVrednost
        Else
            If PovikTipObrazec = TipObrazec.NarackaWMS Then
                NazivRO = "crNarackaWMS" & CijaNaracWMS.Trim
                VidObrazec = TipObrazec.IspratnicaSoVrednost
            ElseIf PovikTipObrazec = TipObrazec.NarackaDokMagC Then
                NazivRO = "crNarackaDMc"
                VidObrazec = TipObrazec.IspratnicaSoVrednost
            ElseIf PovikTipObrazec = TipObrazec.NarackaDokDokC Then
                NazivRO = "crNarackaDDc"
                VidObrazec = TipObrazec.IspratnicaSoVrednost
            End If
        End If

        ' NajdiPodZaDok gets the document code, org unit and type together with the company, font,
        ' coordinate, logo and margin variables later passed to Naracka and FormatFaktLogo.
        ' Non-empty FraPodrDok and PaperDok afterwards replace the defaults.
        If VidObrazec = TipObrazec.IspratnicaSoVrednost Then
            NajdiPodZaDok(KodDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(TipNaracka), FirmaIme, FirmaAdresa, FirmaMesto, ZiroSmetka, ImeBanka, FirmaTel, FirmaFaks, FirmaEdb, FirmaDanBr, Podat1, Podat2, Podat3, Podat4, Podat5, FontNaslov, FontFirma, FontKupuv, FontStavki, FontVkupno, FontMemo, FontTekst, FontPotpis, KoordLogo, KoordFirma, KoordKupuv, LogoID, PatLogo, Podat6, Podat7, Podat8, Podat9, Podat10, Broj1, Broj2, Dodatno, KoordNaslov, KoordDatum, KoordMemo, KoordPotpis, PodatNaPat, PrikDokSlika, Margina1, Margina2, Podat11, KoordDolu, "", FraPodrDok, "", "", PaperDok, "")
            If FraPodrDok <> "" Then
                FraPodr = FraPodrDok
            End If
            If PaperDok <> "" Then
                PaperFormat = PaperDok
            End If
            ' The courier memo depends on PodatNaPat: "D" adds code and name, "S" adds the code
            ' only. For one CijaNarac the memo is replaced by the courier's place.
            If SifPat.Trim <> "" Then
                Patnik = New BazaPatnici
                If Patnik.Podigni(SifPat, PodigniOpcii.Postoecki, Gr) Then
                    If PodatNaPat = "D" Then
                        Memo1 = Memo1 & SifPat & " " & Patnik.Ime
                    ElseIf PodatNaPat = "S" Then
                        Memo1 = Memo1 & SifPat
                    End If
                    If CijaNarac = "OLI" Then
                        Memo1 = Patnik.SMesto
                    End If
                End If

            End If
        End If

        ' For this company the carrier comes first from the delivery object's Sifra_KD1, otherwise
        ' from the customer's KDrugo1. It is added to the extra info only when the carrier record
        ' loads.
        If KojaFirma = "VIND" Then

            If SifMestoKup <> "" Then
                SifPrevoz = ""


                If SifObj > 0 Then
                    KupObj = New BazaKObj

                    If KupObj.Podigni(SifMestoKup, SifObj.ToString, PodigniOpcii.Postoecki, Gr) Then

                        SifPrevoz = Konv.ObjVoStr(KupObj.Sifra_KD1).Trim

                    End If
                End If

                If SifPrevoz = "" Then
                    Kupuvac = New BazaKomint

                    If Kupuvac.Podigni(SifMestoKup, PodigniOpcii.Postoecki, Gr) Then
                        SifPrevoz = Konv.ObjVoStr(Kupuvac.KDrugo1)

                    End If

                End If

                If SifPrevoz <> "" Then
                    Prevoz = New BazaKDrugo1

                    If Prevoz.Podigni(SifPrevoz, PodigniOpcii.Postoecki, Gr) Then
                        DopolnInfo = DopolnInfo & ChrW(13) & ChrW(10) & modPrv.resOpisi.GetStrRob("fa-prevoz") & SifPrevoz & "  " & Prevoz.Ime.Trim

                    End If

                End If
            End If


        End If

        ' An account code on the order replaces the account and bank for the footer. A comma and
        ' space are added after the account.
        If KojaSmetka.Trim <> "" Then
            With BankaKom
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", KojaSmetka))
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "BankSmetki"))

                Stanje = .ExecuteReader

                If Stanje.Read Then
                    ZiroSmetka = Convert.ToString(Stanje.Item("Smetka")).Trim & ", "
                    ImeBanka = Convert.ToString(Stanje.Item("Banka")).Trim
                End If
            End With

            Stanje.Close()
        End If

        ' With order loading enabled, status "N" picks the first of the two texts and any other
        ' status picks the second.
        If TekParam.SistemNarNalozuv = "D" Then
            If StatusDokumNar = "N" Then
                DopolnInfo = DopolnInfo & "nalo`ena"
            Else
                DopolnInfo = DopolnInfo & "nenalo`ena"
            End If

        End If


        ' The asterisks are removed from the marker and it is added as a suffix. For example,
        ' "crNaracka" with "*AN*" becomes "crNaracka_AN".
        If OznaciObrazec <> "" Then
            NazivRO = NazivRO & "_" & Replace(OznaciObrazec, "*", "", 1, , CompareMethod.Binary)
        End If

        If CijaNarac = "LIO" Then
            Orientacija = "L"
        End If

        If KojaFirma = "TEHNK" Then
            If NazivRO = "crNarackaPList" Then
                Orientacija = "L"

            End If

        End If

        ' The layout name, item procedure name, title, customer block and operator lines go into
        ' the constructor. Trimming removes the single-space placeholders.
        TekstIzvest = New IzvPreglMater(NazivRO, DokMaxStr, NazivKupuv, NovaNar.Trim, ImeOper.Trim)
        TekstIzvest.Text = NazivKupuv
        TekstIzvest.OutPutNa = EkranPrinter
        TekstIzvest.Orientacija = Orientacija
        TekstIzvest.PaperFormat = PaperFormat
        ' The custom printer setting is used only when the document settings gave a paper format,
        ' or for one company.
        If PaperDok <> "" Then
            TekstIzvest.CustomPrn = CustomPrn
        End If
        If KojaFirma = "ZLEB" Then
            TekstIzvest.CustomPrn = CustomPrn
        End If
        ' Executes the prepared item command. With IzlezPriPrazen on, an empty result sets
        ' PraznaTabela, and the method returns after restoring the resource set.
        TekstIzvest.IzlezPriPrazen = True
        TekstIzvest.PostTekRep(Oper)

        If TekstIzvest.PraznaTabela = ff Then
            If OznaciObrazec <> "" Then
                modPrv.resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
            End If
            Return
        End If
        If VidObrazec = TipObrazec.IspratnicaSoVrednost Then


            ' The logo row is chosen by the LogoID that the document settings returned, and it
            ' feeds the "Logo" subreport.
            With LogoKom
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst, PrikTezina from Logo where LogoID=" & LogoID
            End With

            ' For this FirmaRPT value the FraPodr text is cleared just before the header data is
            ' passed.
            If TekParam.FirmaRPT = "YIMOR" Then
                FraPodr = ""
            End If

            TekstIzvest.PostSubReport(LogoKom, "Logo")
            TekstIzvest.Naracka(NazivNaracka, VrstaPas, VkIznos, NazivMestoKup, FraPodr, KasaIznos, OznakaObrazecNar, VidObrazec, FirmaIme, FirmaAdresa, FirmaMesto, ZiroSmetka, ImeBanka, FirmaTel, FirmaFaks, FirmaEdb, TekstPosleNar, Podat1, Podat2, Podat3, Podat4, Podat5, 0, NovaValBuk, Memo1, Dodatno, PostpisMemo.Trim, DopolnInfo.Trim, SamoVoPrimaryLista, "", PrikSlikaP, PrikDokSlika)
            TekstIzvest.FormatFaktLogo(FontNaslov, FontFirma, FontKupuv, FontStavki, FontVkupno, FontMemo, FontTekst, FontPotpis, KoordLogo, KoordFirma, KoordKupuv, PatLogo, KoordNaslov, KoordDatum, KoordMemo, KoordPotpis, "", Margina1, Margina2, KoordDolu)
        Else
            ' Packing-list layouts get only the title, the company day number and the cash amount.
            TekstIzvest.NarPList(NazivNaracka, FirmaDanBr, KasaIznos, 0)
        End If

        ' Only P forms get the article-declaration flag.
        If KojObrazec = "P" Then
            TekstIzvest.Prikazi(CustPrik)
        End If

        TekstIzvest.Startuvaj()

        ' Restored after Startuvaj so the report was built with the AN texts while other code sees
        ' the normal set.
        If OznaciObrazec <> "" Then
            modPrv.resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
        End If

        ' "E" and "G" show the form; other outputs rely on Startuvaj alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            TekstIzvest.Show()
        End If

    End Sub

End Class
