' Builds two material reports and hands each to an IzvPreglMater window, using the shared
' connection cn for every query. DokPelveLin reads one document's header through
' sp_PodigniDokrSite and turns its fields into a title, a subtitle and a second header block. It
' then prepares, but does not run, a command for sp_StavkiPoDok_Mag that carries the document's
' line items. PreglIzmCenovnici turns its optional filters into a text description and into
' parameters for sp_PreglCenovnikH, sending DBNull for each empty filter. Both methods follow the
' same order: build the command, construct the report, set OutPutNa, call PostTekRep(cmd), apply
' method-specific setup, call Startuvaj, and call Show only for targets "E" and "G".
Partial Public Class IzvMater

    ''' <summary>
    ''' Reports one document identified by org unit, document type and number. When PoOpseg is True,
    ''' missing keys or a missing document end the call silently instead of showing a message, so a
    ''' caller can loop over a range without prompts.
    ''' </summary>
    Public Shared Sub DokPelveLin(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal PoOpseg As Boolean)
        Dim Adresa As String
        Dim Naslov2 As String
        Dim BrDokum As String
        Dim cmd As New SqlClient.SqlCommand
        Dim cmdDokStav As New SqlClient.SqlCommand
        Dim cmdAtributi As New SqlClient.SqlCommand
        Dim datum_dok As Date
        Dim Datum_do_dos As Date
        Dim Toc_200 As Decimal
        Dim repMPr As IzvPreglMater
        Dim IKupProd As String
        Dim Predmet As String
        Dim IAOrganiz As String
        Dim Kasa As Decimal
        Dim KasaPoDDV As Decimal
        Dim Podnaslov As String
        Dim Mesto As String
        Dim SSS As BazaOrgEd
        Dim Prim As BazaTipDok
        Dim Naslov As String
        Dim Greska As Greski
        Dim Labela As String
        Dim Sifra3Kolona As String
        Dim SifraZa As String
        Dim SamoBrDok As String
        Dim imadodatna As String
        Dim Sifra_prim As String
        Dim PravLic As String
        Dim Popdec As Boolean
        Dim SifraZaDok As String
        Dim NazivScript As String
        ' Report layout name passed to the IzvPreglMater constructor.
        Dim drsc As String = "crDokPelveLinKolic"
        Dim Marza As String
        Dim Pova9Kolona As String
        Dim dr As SqlClient.SqlDataReader
        Dim TekstPosle As String
        Dim TekstPred As String
        ' Defaults to "I" and is replaced by the header's VlIzl; the value "V" switches the header
        ' to the internal layout below.
        Dim VlIzl As String = "I"

        NazivScript = "sp_StavkiPoDok_Mag"
        ' Fallback title from resources, used only until the header row supplies NaslovDok.
        Naslov = UCase(resOpisi.GetStrRob("rt-ispnabc"))
        Podnaslov = ""
        Naslov2 = ""
        SSS = New BazaOrgEd
        Prim = New BazaTipDok
        ' True selects the customer-address layout; it is cleared only when VlIzl is "V".
        Popdec = True

        ' These single-space defaults stay in place whenever the matching header field is blank,
        ' so the subtitle still gets its three lines.
        IKupProd = " "
        Adresa = " "
        Mesto = " "
        Predmet = " "
        BrDokum = " "
        IAOrganiz = " "
        Marza = ""
        Toc_200 = 0
        SifraZa = ""
        Labela = "S"
        ' Sifra3Kolona and Pova9Kolona stay empty in this method, so for SifOrgEd "12", SifTipDok
        ' "5" and BrDok "340" the number reads as the fa-br text followed by "12-5/340".
        Sifra3Kolona = ""
        Pova9Kolona = ""
        Kasa = 0
        KasaPoDDV = 0
        TekstPosle = ""
        TekstPred = ""
        ' When this parameter is "D", only BrDok is printed as the document number.
        SamoBrDok = TekParam.ZemiStr("Samo_BrDok")
        imadodatna = ""
        Sifra_prim = ""

        ' Trimming before the emptiness check means a key made only of spaces counts as missing.
        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim

        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' If the document type cannot be loaded, the method returns without reporting Greska
            ' itself.
            If Prim.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) = False Then
                Exit Sub
            End If

            PravLic = Prim.Sifra_Za

            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokrSite"
                .Parameters.Clear()
                ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric or out-of-range keys,
                ' so a bad key fails here before any data is read.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                ' The reader holds the shared connection until it is closed, which is why it is
                ' closed explicitly and again in Finally before the report runs cmd.
                dr = .ExecuteReader
                Try
                With dr
                    If .Read = True Then
                        ' A null Sifra_prim clears both values, which later sends DBNull for
                        ' @Sifra_Prim and @Imadodatna.
                        If IsDBNull(!Sifra_prim) Then
                            Sifra_prim = ""
                            imadodatna = ""
                        Else
                            Sifra_prim = Convert.ToString(!Sifra_prim)
                            imadodatna = Convert.ToString(!Imadodatna)
                        End If
                        VlIzl = Konv.ObjVoStr(!VlIzl)
                        ' With VlIzl "V", the header shows buyer, receiving unit and
                        ' identification number instead of the buyer's address and due date.
                        If VlIzl = "V" Then
                            Popdec = False
                        End If
                        Naslov = UCase(Convert.ToString(!NaslovDok))
                        Kasa = Konv.ObjVoDec(!Kasa)
                        KasaPoDDV = Konv.ObjVoDec(!KasaPoDDV)
                        TekstPosle = Konv.ObjVoStr(!TekstPosle)
                        TekstPred = Konv.ObjVoStr(!TekstPred)

                        If Popdec = True Then
                            ' Each field replaces its placeholder only when it is non-blank after
                            ' trimming.
                            If Convert.ToString(!ImeKup).Trim <> "" Then
                                IKupProd = Convert.ToString(!ImeKup).Trim
                            End If
                            If Convert.ToString(!Adresa).Trim <> "" Then
                                Adresa = Convert.ToString(!Adresa)
                            End If
                            If Convert.ToString(!Posta).Trim <> "" Or Convert.ToString(!SMesto).Trim <> "" Then
                                Mesto = Convert.ToString(!Posta) & "  " & Convert.ToString(!SMesto)
                            End If
                            ' The delivery object block has three lines (label with name, address,
                            ' place) and is built only when Sifra_Obj is present.
                            If IsDBNull(!Sifra_Obj) = False Then
                                Predmet = resOpisi.GetStrRob("fa-ispor_na") & Convert.ToString(!ImeObj).Trim() & vbCrLf
                                Predmet = Predmet & Convert.ToString(!OAdresa).Trim() & vbCrLf
                                Predmet = Predmet & Convert.ToString(!OSMesto).Trim()
                            End If
                        Else
                            SifraZa = Convert.ToString(!Sifra_Za)
                            ' Sifra_Za "3" names the issuing unit (Sifra_Prim) instead of the
                            ' buyer in the first line.
                            If SifraZa <> "3" Then
                                IKupProd = resOpisi.GetStrRob("kupuvac") & Convert.ToString(!Sifra_Kup) & " " & Convert.ToString(!ImeKup).Trim()
                                Adresa = resOpisi.GetStrRob("fa-priem_vo") & Convert.ToString(!Sifra_OE).Trim() & "  " & Convert.ToString(!ImeOrg).Trim()
                                Mesto = resOpisi.GetStrRob("fa-brfakt") & Convert.ToString(!Identif_Br).Trim()
                            Else
                                IKupProd = resOpisi.GetStrRob("fa-izl_od") & Convert.ToString(!Sifra_Prim).Trim() & "  " & Convert.ToString(!ImePrim).Trim()
                                Adresa = resOpisi.GetStrRob("fa-priem_vo") & Convert.ToString(!Sifra_OE).Trim() & "  " & Convert.ToString(!ImeOrg).Trim()
                                Mesto = resOpisi.GetStrRob("fa-brfakt") & Convert.ToString(!Identif_Br).Trim()
                            End If
                        End If
                        ' Convert.ToString turns DBNull into an empty string, so a null Ispratnica
                        ' leaves IAOrganiz as its single space.
                        If Convert.ToString(!Ispratnica) <> "" Then
                            IAOrganiz = resOpisi.GetStrRob("fa-ispr") & Convert.ToString(!Ispratnica).Trim()
                        End If
                        ''BRDOKUMENT DATUM DO
                        datum_dok = Convert.ToDateTime(!Datum_Dok)
                        ' The due date is the document date moved forward by Rok days, so a Rok of
                        ' 30 gives a date 30 days after Datum_Dok.
                        Datum_do_dos = DateAdd(DateInterval.Day, Convert.ToInt16(!Rok), datum_dok)
                        ''BRDOKUMENT
                        If SamoBrDok <> "D" Then
                            BrDokum = resOpisi.GetStrRob("fa-br") & Sifra3Kolona & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & Pova9Kolona
                        Else
                            BrDokum = resOpisi.GetStrRob("fa-br") & BrDok
                        End If
                        ' Marza, Toc200 and Sifra_za must be read before the reader is closed on
                        ' the next lines.
                        Marza = Convert.ToString(!Marza)
                        Toc_200 = Konv.ObjVoDec(!Toc200)
                        SifraZaDok = Convert.ToString(!Sifra_za)
                        If Popdec = True Then
                            Naslov2 = resOpisi.GetStrRob("fa-povik_nabr") & Convert.ToString(!Sifra_Kup) & vbCrLf
                        End If
                        ' Closing here, and not only in Finally, frees the connection for the SSS
                        ' and Prim lookups that follow.
                        .Close()

                        ' For Sifra_za "3", the subtitle is replaced by the source unit loaded
                        ' from Sifra_prim, and the title comes from the document type: NaslovPrIme
                        ' for "V", otherwise NaslovDok. If the unit lookup fails, the header-built
                        ' lines remain.
                        If SifraZaDok = "3" Then
                            With SSS
                                If .Podigni(Sifra_prim, PodigniOpcii.Postoecki, Greska) Then
                                    IKupProd = "             " & CStr(.Sifra_OE) & " " & .ImeOE
                                    Adresa = " "
                                    Mesto = " "
                                End If
                            End With
                            With Prim
                                If VlIzl = "V" Then
                                    Naslov = UCase(Convert.ToString(.NaslovPrIme))
                                Else
                                    Naslov = UCase(Convert.ToString(.NaslovDok))
                                End If
                            End With
                        End If

                        ' The document type set in TipdBezImeKup suppresses the buyer block
                        ' entirely.
                        If SifTipDok.Trim <> TekParam.TipdBezImeKup Then
                            Podnaslov = IKupProd & vbCrLf & Adresa & vbCrLf & Mesto
                        Else
                            Podnaslov = " "
                        End If

                        If IAOrganiz.Trim <> "" Then
                            Naslov2 = Naslov2 & IAOrganiz & vbCrLf
                        End If
                        ' Dates print as dd/MM/yyyy, and the due-date line appears only in the
                        ' customer-address layout.
                        Naslov2 = Naslov2 & resOpisi.GetStrRob("fa-dat") & Format(datum_dok, "dd/MM/yyyy").Trim & vbCrLf
                        If Popdec = True Then
                            Naslov2 = Naslov2 & "      " & resOpisi.GetStrRob("fa-dat_dosp") & Format(Datum_do_dos, "dd/MM/yyyy").Trim & vbCrLf
                        End If
                    Else
                        ' When there is no header row, nothing is prepared and no report is
                        ' opened.
                        If PoOpseg = False Then
                            Msg.Por("NemaDok")
                        End If
                        .Close()
                        Exit Sub
                    End If
                End With
                Finally
                    ' Calling Close on a reader that is already closed has no effect, so the
                    ' double close on the found path is harmless.
                    dr.Close()
                End Try

                ' The same command object is reused with fresh parameters; it is not executed here
                ' but passed to the report, which runs it.
                .CommandText = NazivScript
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                If Sifra_prim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(Sifra_prim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", imadodatna))
                End If
            End With

            ' Trimming Podnaslov and Naslov2 drops the placeholder spaces at the ends and the
            ' final line break.
            repMPr = New IzvPreglMater(drsc, NazivScript, Naslov, Podnaslov.Trim, Naslov2.Trim)
            repMPr.Text = Naslov

            repMPr.OutPutNa = EkranPrinter
            ' OutPutNa is set before PostTekRep hands over the command.
            repMPr.PostTekRep(cmd)

            ' Kalk receives the header values and totals gathered above; its remaining literal
            ' arguments are fixed for this document layout.
            repMPr.Kalk(BrDokum, Marza, Toc_200, Predmet, Labela, Kasa, "", TipObrazec.IspratnicaBezVrednost, TekstPosle, KasaPoDDV, "", "", "", "", "N", "", "N", "X", "", "")
            repMPr.Startuvaj()

            ' For other target values no window is opened here.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                repMPr.Show()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lists price-list changes filtered by optional criteria; an empty string means "no filter"
    ''' and becomes DBNull in the command.
    ''' </summary>
    Public Shared Sub PreglIzmCenovnici(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Tarifa As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal KakovRep As KakovReport, ByVal KomintentDo As String, ByVal KojCen As String, ByVal Kurs As Decimal, ByVal Dob As String, ByVal PrikBarKod As DaNe)

        Dim Podnaslov2 As String
        Dim cmd As New SqlClient.SqlCommand

        Dim repMPr As IzvPreglMater
        Dim OrderPo As String
        Dim Podnaslov As String
        Dim Naslov As String
        Dim txt1 As String = Nothing
        Dim txt2 As String = Nothing
        Dim Greska As Greski
        Dim PoKoment As String
        Dim NazivScript As String
        Dim drsc As String = "crPrCenHPoKomint"

        NazivScript = "sp_PreglCenovnikH"
        Naslov = "LISTA NA IZMENETI ARTIKLI VO CENOVNIK"
        Podnaslov = ""
        Podnaslov2 = ""
        ' Fixed ordering and grouping codes passed to PrCenpoKom; PoKoment changes to "D" only
        ' when a Komintent is given.
        OrderPo = "R"
        PoKoment = "N"
        Dim Orientacija As String
        Dim GrupiranjePo As String = "S"
        Dim PrikazKod As String = "N"
        Orientacija = "L"

        ' PrikazKod becomes "B" when bar codes are requested and otherwise stays "N"; it is passed
        ' to Prikazi.
        If PrikBarKod = DaNe.Da Then
            PrikazKod = "B"
        End If

        Dim kom As BazaKomint
        Dim Kom1 As BazaKomint
        Dim Gr As BazaGrupi
        Dim Podgr As BazaPodgrupi
        Dim Brnd As BazaBrand
        Dim Brnd1 As BazaBrand

        ''Prikazi pregled na promeni vo cenovnichka cena
        If DatOd <> "" Then
            ' The subtitle is split into two parts: Podnaslov holds dates, partners, articles and
            ' group, and Podnaslov2 holds subgroup, location and brands.
            Podnaslov = Podnaslov + "datum od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo) + vbCrLf
        Else
            Podnaslov = Podnaslov + "za site datumi" + vbCrLf
        End If

        If Komintent <> "" Then
            kom = New BazaKomint
            ' The descriptive line is added only if the lookup succeeds, but the filter parameter
            ' and PoKoment "D" are set either way.
            If kom.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) = True Then
                Podnaslov = Podnaslov + "Komintent: " + Komintent + " " + (kom.ImeKup).Trim + vbCrLf
            End If
            PoKoment = "D"
        End If
        If Dob <> "" Then
            Kom1 = New BazaKomint
            If Kom1.Podigni(Dob, PodigniOpcii.Postoecki, Greska) = True Then
                Podnaslov = Podnaslov + "Dobavuva~: " + Dob + " " + (Kom1.ImeKup).Trim + vbCrLf
            End If
        End If

        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            Podnaslov = Podnaslov + "Artikli od " + ArtikalOd + " do " + ArtikalDo + vbCrLf
        End If

        If Grupa <> "" Then
            Gr = New BazaGrupi
            If Gr.Podigni(Grupa, PodigniOpcii.Postoecki, Greska) = True Then
                ' This line has no trailing line break because it is the last possible part of
                ' Podnaslov.
                Podnaslov = Podnaslov + "Grupa: " + Grupa + " " + Gr.ImeGrupa
            End If
        End If

        If Podgrupa <> "" Then
            Podgr = New BazaPodgrupi
            If Podgr.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greska) = True Then
                ' Assignment rather than append is correct here because subgroup is the first part
                ' of Podnaslov2.
                Podnaslov2 = "Podgrupa: " + Podgrupa + " " + Podgr.ImePodGr + vbCrLf
            End If
        End If

        If Lokacija <> "" Then
            Podnaslov2 = Podnaslov2 + "Lokacija: " + Lokacija + vbCrLf
        End If

        If Brand <> "" Then
            Brnd = New BazaBrand
            If Brnd.Podigni(Brand, PodigniOpcii.Postoecki, Greska) = True Then
                Podnaslov2 = Podnaslov2 + "Brand: " + Brand + " " + Brnd.ImeBrend + vbCrLf
            End If
        End If
        If ZbBrand <> "" Then
            Brnd1 = New BazaBrand
            If Brnd1.Podigni(ZbBrand, PodigniOpcii.Postoecki, Greska) = True Then
                ' The ZbBrand line uses the same "Brand:" label as the Brand line.
                Podnaslov2 = Podnaslov2 + "Brand: " + ZbBrand + " " + Brnd1.ImeBrend
            End If
        End If

        If KojCen <> "" Then
            ' txt1 reaches the report only through Opis23, which is skipped for target "G".
            txt1 = "Cenovnik: " & KojCen
        End If

        With cmd
            .Connection = cn
            ' This report uses the standard timeout, while DokPelveLin uses TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivScript
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture, so DatOd must be in a format
                ' that culture accepts.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If KojCen = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KojCenovnik", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KojCenovnik", KojCen))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komintent))
            End If
            If Dob = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Dob))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            If Tarifa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and ZbBrand are sent as Int32 and throw on non-numeric input, while the
                ' other codes are passed as strings.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
        End With

        repMPr = New IzvPreglMater(drsc, NazivScript, Naslov, Podnaslov, Podnaslov2)
        repMPr.Text = Naslov
        repMPr.OutPutNa = EkranPrinter
        repMPr.Orientacija = Orientacija
        ' Orientation and output target are set before PostTekRep; the setup calls follow and
        ' Startuvaj comes last.
        repMPr.PostTekRep(cmd)

        If EkranPrinter <> "G" Then
            repMPr.Opis23(txt1, txt2)
        End If
        repMPr.PrCenpoKom(OrderPo, PoKoment, Kurs, GrupiranjePo)
        repMPr.Prikazi(PrikazKod)

        repMPr.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            repMPr.Show()
        End If
    End Sub
End Class
