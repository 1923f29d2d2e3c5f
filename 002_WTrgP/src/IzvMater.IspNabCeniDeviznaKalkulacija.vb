' Two shared routines of IzvMater that each build a Crystal Reports printout through an
' IzvPreglMater viewer. IspNabCeni reads a stock document's header with a stored procedure and
' turns it into buyer, address, number and date texts. It then points the same command at the item
' procedure and hands that command to the viewer as the main data. DeviznaKalkulacija reads a
' foreign-currency calculation header and loads the company print settings for the document. It
' then registers the main command and several sub-report commands on the viewer. In both routines
' every setting has to be passed to the viewer before Startuvaj, and Show comes last.
Imports System.Drawing.Drawing2D
Imports SOSRTypes.jtwinform
Imports System.Data.SqlClient
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvMater

#Region "Index kon IspNab Nabav"
    ''' <summary>
    ''' Runs in fixed steps: check the key, load the document type, match its Sifra_Za against the
    ''' requested form, read the header, build the texts, then swap the command to the item
    ''' procedure and start the report. Every step after the blank-key check sits inside the Else
    ''' branch, so a blank key never reaches the database. When PoOpseg is set, the routine runs
    ''' quietly: a missing key or a missing document returns with no message.
    ''' </summary>
    Public Shared Sub IspNabCeni(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, _
                    ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, _
                    ByVal Smetka As DaNe, Optional ByVal PoStilovi As DaNe = DaNe.Ne)

        Dim PodigniTipDok As Greski
        Dim VidObrazec As String
        Dim Adresa, TekstNar, BrojTekst As String
        Dim SegaIzberiEdOrg As New SqlClient.SqlCommand
        Dim JCmd0 As New SqlClient.SqlCommand
        Dim StoreInner As New SqlClient.SqlCommand
        Dim DatumDok, DatumDosp As Date
        Dim Toc200 As Decimal
        Dim Kalk As IzvPreglMater
        Dim ImeKup, IsporacNa, IspratnicaTekst As String
        Dim KasaBezDdv, KasaSoDDV As Decimal
        Dim TekstZaLogo, PostaMesto As String
        Dim OrgEd As BazaOrgEd
        Dim TipDok As BazaTipDok
        Dim NazivObrazec, Foto, Primac, PrefiksFA, SifraZaKup, SamoBrDok, ImeOEPrimacZaRead, SifraOEPrimac, SifraZaDok, SifraZaPrim, EmbedSP As String
        ' Default report. The style variant and the TRE/BH variant further down can replace it.
        Dim EmbedRep As String = "crIspNabCeni"
        EmbedSP = "sp_StavkiPoDok"
        NazivObrazec = UCase(resOpisi.GetStrRob("rt-ispnabc"))
        Dim Marza As String
        Dim R As String = "L"

        TekstZaLogo = ""
        TekstNar = ""
        OrgEd = New BazaOrgEd
        TipDok = New BazaTipDok
        Foto = " "
        ImeKup = " "
        Adresa = " "
        PostaMesto = " "
        IsporacNa = " "
        BrojTekst = " "
        IspratnicaTekst = " "
        Marza = ""
        Toc200 = 0D
        SifraZaKup = ""
        ' Passed to Kalk unchanged. Nothing in this routine sets it to any other value.
        Primac = "S"
        PrefiksFA = ""
        Dim SufiksFA As String = ""
        KasaBezDdv = 0D
        KasaSoDDV = 0D
        Dim SegaDr0 As SqlClient.SqlDataReader
        Dim TekstPosle100 As String = ""
        Dim TekstPred100 As String = ""
        ' A value of "D" makes the number text show the document number alone, with no
        ' organisation or type prefix.
        SamoBrDok = TekParam.ZemiStr("Samo_BrDok")
        ImeOEPrimacZaRead = ""
        SifraOEPrimac = ""

        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim

        ' A blank key shows a message only outside a range run. Either way, nothing else in the
        ' routine executes.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If Not PoOpseg Then Msg.Por("MoraOrgSifBrDok") : Exit Sub
        Else
            ' If the document type cannot be loaded, the routine exits without building a report.
            If Not TipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, PodigniTipDok) Then Exit Sub

            ' VidObrazec is set only for invoices. For every other form it stays Nothing, so each
            ' later test for "F" is false.
            If KojObrazec = TipObrazec.Faktura Then PrefiksFA = TekParam.PrefixFri : SufiksFA = TekParam.SufixFri : VidObrazec = "F"

            SifraZaDok = TipDok.Sifra_Za
            ' Type "1" documents print only as invoices. Type "2" documents print only as a
            ' calculation, PList or PLT. Type "3" is checked further down, once the receiving
            ' unit's flag is known.
            Select Case SifraZaDok
                Case "1"
                    If KojObrazec <> TipObrazec.Faktura Then Msg.Por("NePriemnKalk") : Exit Sub

                Case "2"
                    If KojObrazec <> TipObrazec.Kalkulacija AndAlso _
                    KojObrazec <> TipObrazec.PList AndAlso KojObrazec <> TipObrazec.PLT Then _
                    Msg.Por("NeIspFakt") : Exit Sub

            End Select

            ' This one command object runs the header procedure first and is then reused for the
            ' item procedure. Its final state is what the viewer receives in PostTekRep.
            With SegaIzberiEdOrg
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokrSite"
                .Parameters.Clear()
                ' Convert.ToInt16 throws on text that is not a number or is out of range. For
                ' example, "40000" overflows Int16.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                SegaDr0 = .ExecuteReader

                ' The Finally block closes the reader on every path, including exceptions. Calling
                ' Close again on a SqlDataReader that is already closed has no effect.
                Try
                If SegaDr0.Read Then

                    ' A null recipient leaves both strings empty. Empty strings later make the
                    ' @Sifra_Prim and @Imadodatna parameters DBNull.
                    If SegaDr0.Item("Sifra_prim") Is DBNull.Value Then
                        SifraOEPrimac = ""
                        ImeOEPrimacZaRead = ""
                    Else
                        SifraOEPrimac = Convert.ToString(SegaDr0.Item("Sifra_prim"))
                        ImeOEPrimacZaRead = Convert.ToString(SegaDr0.Item("Imadodatna"))
                    End If

                    KasaBezDdv = Konv.ObjVoDec(SegaDr0.Item("Kasa"))
                    KasaSoDDV = Konv.ObjVoDec(SegaDr0.Item("KasaPoDDV"))

                    TekstPosle100 = Konv.ObjVoStr(SegaDr0.Item("TekstPosle"))
                    TekstPred100 = Konv.ObjVoStr(SegaDr0.Item("TekstPred"))

                    ' The invoice layout prints the buyer's own name and address. The other
                    ' layouts build labelled lines for buyer, receiving unit and reference number
                    ' instead.
                    If VidObrazec = "F" Then
                        If Convert.ToString(SegaDr0.Item("ImeKup")).Trim <> "" Then ImeKup = Convert.ToString(SegaDr0.Item("ImeKup")).Trim
                        If Convert.ToString(SegaDr0.Item("Adresa")).Trim <> "" Then Adresa = Convert.ToString(SegaDr0.Item("Adresa"))
                        ' The post/place line is filled if either part is non-blank, joined with
                        ' two spaces. For example, "1000" and "Skopje" give "1000  Skopje".
                        If Not (Convert.ToString(SegaDr0.Item("Posta")).Trim = "") Or Not (Convert.ToString(SegaDr0.Item("SMesto")).Trim = "") Then
                            PostaMesto = Convert.ToString(SegaDr0.Item("Posta")) & "  " & Convert.ToString(SegaDr0.Item("SMesto"))
                        End If
                        ' When a delivery object is linked, a three-line block is built: a label
                        ' with the object name, then its address, then its place.
                        If SegaDr0.Item("Sifra_Obj") IsNot DBNull.Value Then
                            IsporacNa = resOpisi.GetStrRob("fa-ispor_na") & Convert.ToString(SegaDr0.Item("ImeObj")).Trim & vbNewLine
                            IsporacNa = IsporacNa & Convert.ToString(SegaDr0.Item("OAdresa")).Trim & vbNewLine
                            IsporacNa &= Convert.ToString(SegaDr0.Item("OSMesto")).Trim
                        End If
                    Else
                        SifraZaKup = Convert.ToString(SegaDr0.Item("Sifra_Za"))
                        ' Type "3" documents show the issuing unit (Sifra_Prim) in the buyer line.
                        ' Other types show the buyer code and name.
                        If SifraZaKup <> "3" Then
                            ImeKup = resOpisi.GetStrRob("kupuvac") & Convert.ToString(SegaDr0.Item("Sifra_Kup")) & " " & Convert.ToString(SegaDr0.Item("ImeKup")).Trim
                            Adresa = resOpisi.GetStrRob("fa-priem_vo") & Convert.ToString(SegaDr0.Item("Sifra_OE")).Trim & "  " & Convert.ToString(SegaDr0.Item("ImeOrg")).Trim
                            PostaMesto = resOpisi.GetStrRob("fa-brfakt") & Convert.ToString(SegaDr0.Item("Identif_Br")).Trim
                        Else
                            ImeKup = resOpisi.GetStrRob("fa-izl_od") & Convert.ToString(SegaDr0.Item("Sifra_Prim")).Trim & "  " & Convert.ToString(SegaDr0.Item("ImePrim")).Trim
                            Adresa = resOpisi.GetStrRob("fa-priem_vo") & Convert.ToString(SegaDr0.Item("Sifra_OE")).Trim & "  " & Convert.ToString(SegaDr0.Item("ImeOrg")).Trim
                            PostaMesto = resOpisi.GetStrRob("fa-brfakt") & Convert.ToString(SegaDr0.Item("Identif_Br")).Trim
                        End If
                    End If

                    If Convert.ToString(SegaDr0.Item("Ispratnica")) <> "" Then
                        IspratnicaTekst = resOpisi.GetStrRob("fa-ispr") & Convert.ToString(SegaDr0.Item("Ispratnica")).Trim
                    End If

                    DatumDok = Convert.ToDateTime(SegaDr0.Item("Datum_Dok"))
                    ' The due date is the document date plus Rok days. For example, 10/03 with Rok
                    ' 15 gives 25/03.
                    DatumDosp = DateAdd(DateInterval.Day, Convert.ToInt16(SegaDr0.Item("Rok")), DatumDok)

                    ' With prefix "FR", unit 5, type 20, number 123 and an empty suffix, the
                    ' number text is the label followed by "FR5-20/123". The prefix and suffix are
                    ' non-empty only for invoices.
                    If SamoBrDok <> "D" Then
                        BrojTekst = resOpisi.GetStrRob("fa-br") & PrefiksFA & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufiksFA
                    Else
                        BrojTekst = resOpisi.GetStrRob("fa-br") & BrDok
                    End If

                    Marza = Convert.ToString(SegaDr0.Item("Marza"))
                    Toc200 = Konv.ObjVoDec(SegaDr0.Item("Toc200"))
                    SifraZaPrim = Convert.ToString(SegaDr0.Item("Sifra_za"))

                    If VidObrazec = "F" Then
                        TekstNar = resOpisi.GetStrRob("fa-povik_nabr") & Convert.ToString(SegaDr0.Item("Sifra_Kup")) & vbNewLine
                    End If

                    ' The reader is closed before any further database work. This frees the shared
                    ' connection for OrgEd.Podigni and for the item query.
                    SegaDr0.Close()

                    ' A filter on the receiving unit skips type "3" documents whose recipient
                    ' differs. The exit is silent, so range runs can pass over such documents.
                    If SifraZaPrim = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso SifraOEPrimac <> SegaIgraOrgEdPrima Then Exit Sub

                    ' A type "3" invoice names the receiving unit in the buyer line and blanks
                    ' both address lines. This happens only when that unit loads successfully.
                    If SifraZaPrim = "3" AndAlso KojObrazec = TipObrazec.Faktura Then
                        With OrgEd
                            If .Podigni(SifraOEPrimac, PodigniOpcii.Postoecki, PodigniTipDok) Then
                                ImeKup = "             " & .Sifra_OE & " " & .ImeOE
                                Adresa = " "
                                PostaMesto = " "
                            End If
                        End With
                    End If

                    ' The document type set in TipdBezImeKup prints a blank logo text instead of
                    ' the buyer.
                    If SifTipDok.Trim <> TekParam.TipdBezImeKup Then
                        TekstZaLogo = ImeKup
                    Else
                        TekstZaLogo = " "
                    End If

                    If IspratnicaTekst.Trim <> "" Then TekstNar = TekstNar & IspratnicaTekst & vbNewLine

                    ' In the "dd/MM/yyyy" format, "/" is the culture's date separator, so the
                    ' printed separator can vary by locale.
                    TekstNar = TekstNar & resOpisi.GetStrRob("fa-dat") & Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim & vbNewLine

                    If VidObrazec = "F" Then
                        TekstNar = TekstNar & "      " & resOpisi.GetStrRob("fa-dat_dosp") & Convert.ToString(Format(DatumDosp, "dd/MM/yyyy")).Trim & vbNewLine
                    End If

                    TekstNar &= resOpisi.GetStrRob("po-nabc").ToUpper

                Else
                    ' No header row means no report. The "NemaDok" message is suppressed during
                    ' range runs.
                    If Not PoOpseg Then Msg.Por("NemaDok")
                    SegaDr0.Close()
                    Exit Sub
                End If
                Finally
                    SegaDr0.Close()
                End Try

                ' The same key, plus the recipient parameters, now drives the item procedure. This
                ' reconfigured command becomes the report's data source.
                .CommandText = EmbedSP
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                If SifraOEPrimac = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt16(SifraOEPrimac)))
                    .Parameters.Add(New SqlParameter("@Imadodatna", ImeOEPrimacZaRead))
                End If

                ' For type "3" documents, the recipient flag read from Imadodatna limits the form.
                ' "P" rejects invoices, and "D" rejects calculation and list forms.
                If SifraZaDok = "3" Then
                    If KojObrazec = TipObrazec.Faktura AndAlso ImeOEPrimacZaRead = "P" Then Msg.Por("SamoPriemKalk") : Exit Sub

                    Select Case KojObrazec
                        Case TipObrazec.Kalkulacija, TipObrazec.PList, TipObrazec.PLT
                            If ImeOEPrimacZaRead = "D" Then Msg.Por("SamoIspFakt") : Exit Sub
                    End Select

                End If

            End With

            If PoStilovi = DaNe.Da Then
                EmbedRep = "crIspNabCeniStil"
            End If

            ' This check runs after the style choice, so a TRE document in BH always gets the
            ' TRE/BH report, even when styles were requested.
            If TipDok.TipObr = "TRE" Then
                If TekParam.Drzava = "BH" Then EmbedRep = "crIspNabCeniTREBH"
            End If

            ' The arguments are the report name, the procedure name, the title, the logo text and
            ' the header text.
            Kalk = New IzvPreglMater(EmbedRep, EmbedSP, NazivObrazec, TekstZaLogo, TekstNar)

            Kalk.Text = NazivObrazec
            Kalk.OutPutNa = EkranPrinter
            Kalk.Orientacija = R

            Kalk.PostTekRep(SegaIzberiEdOrg)

            ' The form type is always passed as IspratnicaBezVrednost, whatever KojObrazec was,
            ' and the trailing literal arguments are fixed.
            Kalk.Kalk(BrojTekst, Marza, Toc200, IsporacNa, Primac, KasaBezDdv, "", TipObrazec.IspratnicaBezVrednost, TekstPosle100, KasaSoDDV, _
                       "", "", "", "", "N", "", "N", "X", "", "")

            ' Startuvaj runs after every setting is in place. Only "E" or "G" opens the viewer
            ' window here.
            Kalk.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then Kalk.Show()

        End If

    End Sub

#Region "DevKalk"
    '--------------------------------------------------------------------------
    Public Shared Sub DeviznaKalkulacija(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, _
                           ByVal BrDok As String, ByVal dKojaCena1 As KojaCena, ByVal dKojaCena2 As KojaCena, _
                           ByVal Detalno As DaNe, ByVal DaliPoStilovi As DaNe)
        ' Steps in order: read the calculation header, resolve the type title and print settings,
        ' configure the main command, then add item, payment, optional serial-number and logo
        ' sub-reports before starting. Column titles stay "N" unless the chosen prices or the
        ' detailed mode set them.
        Dim AdresaFirma, Direktor, Dejnost, VremeP, ZiroSmetka, OeNar As String
        Dim Br As SqlClient.SqlCommand
        Dim DevKalk As New SqlClient.SqlCommand
        Dim SoDanok1, SoDanok2, DanBroj As String
        Dim VisinaLogo, SirinaLogo As Integer
        Dim DevKalkMagCDDV, PrintDate, Banka As String
        Dim FontPotpis, FontDolu, FontVkupno, FontZaglavje, FontNaslov, FontStavki, FontPodnaslov, FontTekst As Font
        Dim Postar As IzvPreglMater
        Dim LogoID As Integer
        Dim ImeFirma, Slogan, TekstZaLogo As String
        Dim Opis1, Opis2, Opis3, Opis4, KoordPotpis, KoordPodnaslov, KoordNaslov, KoordTekst As Koordinati
        Dim MestoFirma As String
        Dim TipDok As BazaTipDok
        Dim NazivObrazec, ImeDokPodaci As String
        Dim OsnProc1, OsnProc2 As Double
        Dim PodigniTipDok As Greski
        Dim DopTekst1, PrikaziSerBr, DopTekst2, EMail, Faks, DevKalkPrikDDV, Potpis, Naslov1, Naslov2, EmbedSP As String
        Dim EmbedRep As String = "crDevKalk"
        EmbedSP = "sp_PodigniDevKalk"
        NazivObrazec = ""
        Dim Telefon, PostaFirma As String
        Dim R As String = "L"
        TekstZaLogo = ""
        VremeP = ""
        Naslov1 = "N"
        Naslov2 = "N"
        SoDanok1 = "N"
        SoDanok2 = "N"
        Dim MagDevKalk As SqlClient.SqlDataReader
        Dim TekstGore1, TekstGore2, TekstGore3, TekstPred1, TekstPosle1, TekstPred2, TekstPosle2, EdbBroj As String
        Dim VidDok As String = "DK"
        Dim VidNajden As String = ""
        ' Display flags and base percentages from TekParam are passed to the viewer's DevKalk
        ' call.
        DevKalkPrikDDV = TekParam.ZemiStr("DevKalkPrikDDV")
        DevKalkMagCDDV = TekParam.ZemiStr("DevKalkMagCDDV").Trim
        OsnProc1 = TekParam.ZemiDouble("OsnProc1")
        OsnProc2 = TekParam.ZemiDouble("OsnProc2")
        PrikaziSerBr = ""

        ' Report choice runs in this order: country variant, then the detailed report, then the
        ' style report. The last applicable choice wins, so styles override both earlier ones.
        If TekParam.Drzava = "CG" Then
            EmbedRep = "crDevKalk_CG"
        End If

        If TekParam.Drzava = "BH" Then
            EmbedRep = "crDevKalk_BH"
        End If

        ' A zero percentage falls back to 18 or 5 respectively.
        If OsnProc1 = 0 Then OsnProc1 = 18
        If OsnProc2 = 0 Then OsnProc2 = 5

        ' Price column 1 gets its title and tax flag only for the contract price, or in detailed
        ' mode. Otherwise both stay "N".
        If dKojaCena1 = KojaCena.DogCena OrElse Detalno = DaNe.Da Then
            Naslov1 = TekParam.CenaNaslov1.ToString().Trim
            SoDanok1 = TekParam.Cena1SoDanok.ToString().Trim
        End If

        ' The same rule applies to column 2, keyed on the retail price.
        If dKojaCena2 = KojaCena.MalCena OrElse Detalno = DaNe.Da Then
            Naslov2 = TekParam.CenaNaslov2.ToString().Trim
            SoDanok2 = TekParam.Cena2SoDanok.ToString().Trim
        End If

        If Detalno = DaNe.Da Then EmbedRep = "crDevKalkDet"

        Br = New System.Data.SqlClient.SqlCommand

        With Br
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDevKalk"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(BrDok)))
            ' An empty type code is sent as DBNull, so the header can be found by unit and number
            ' alone. The row's Sifra_Dok then fills SifTipDok, which the later Convert calls
            ' depend on.
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(SifTipDok = "", DBNull.Value, Konv.ObjVoInt(SifTipDok))))

            MagDevKalk = .ExecuteReader

            If MagDevKalk.Read Then
                SifTipDok = Konv.ObjVoStr(MagDevKalk.Item("Sifra_Dok"))
                ImeDokPodaci = Konv.ObjVoStr(MagDevKalk.Item("Opis")).Trim
                PrintDate = Konv.ObjVoStr(MagDevKalk.Item("ECD")).Trim

                ' A non-empty ordering unit becomes an extra line such as "3-40/17", made of unit,
                ' order type and order number.
                OeNar = Konv.ObjVoStr(MagDevKalk.Item("Sifra_OeNar"))
                If OeNar <> "" Then
                    OeNar = vbNewLine & OeNar & "-" & Konv.ObjVoStr(MagDevKalk.Item("Sifra_Nar")) & "/" _
                         & Konv.ObjVoStr(MagDevKalk.Item("Broj_Nar"))
                End If
            Else
                ' With no header row, the routine shows a message, closes the reader and stops
                ' before any report object exists.
                MessageBox.Show("NE POSTOI DEVIZNA KALKULACIJA ZA" & vbNewLine & _
                        "ORGANIZACIONA EDINICA " & SifOrgEd & vbNewLine & _
                        "I" & vbNewLine & "BROJ NA DOKUMENT " & BrDok)
                MagDevKalk.Close() : Exit Sub
            End If
        End With
        MagDevKalk.Close()

        TipDok = New BazaTipDok
        ' The title stays empty if the type cannot be loaded.
        If TipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, PodigniTipDok) Then NazivObrazec = UCase(TipDok.NaslovDok)

        If ImeDokPodaci <> "" Then TekstZaLogo = ImeDokPodaci

        ' The print-date text is labelled "MRN: " for HR and "ECD: " otherwise. The ordering-unit
        ' line is then appended to it.
        If TekParam.Drzava = "HR" Then
            If PrintDate <> "" Then VremeP = "MRN: " & PrintDate
        Else
            If PrintDate <> "" Then VremeP = "ECD: " & PrintDate
        End If

        VremeP = VremeP & OeNar

        ' Supplies firm data, fonts, coordinates, LogoID, descriptions and footer texts for
        ' document kind "DK". VidNajden is set to the kind the settings were actually found for.
        NajdiPodZaDok(VidDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), ImeFirma, AdresaFirma, MestoFirma, PostaFirma, _
            ZiroSmetka, DanBroj, EdbBroj, Banka, TekstGore1, TekstGore2, TekstGore3, TekstPred1, TekstPosle1, TekstPred2, _
            FontNaslov, FontPodnaslov, FontZaglavje, FontTekst, FontStavki, FontVkupno, FontPotpis, FontDolu, _
            KoordNaslov, KoordPodnaslov, KoordTekst, LogoID, Telefon, Faks, EMail, Dejnost, Direktor, Slogan, _
            SirinaLogo, VisinaLogo, TekstPosle2, Opis1, Opis2, Opis3, Opis4, DopTekst1, DopTekst2, 0, 0, _
            Potpis, KoordPotpis, "", "", "", VidNajden, "", "")

        ' Footer texts are kept only when the settings matched "DK". Otherwise the four texts are
        ' cleared so they do not print on this form.
        If VidNajden <> VidDok Then
            TekstPred1 = ""
            TekstPosle1 = ""
            TekstPred2 = ""
            TekstPosle2 = ""
        End If

        ' This command is not executed here. It carries the same key as the header query and
        ' becomes the report's main data in PostTekRep.
        With DevKalk
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = EmbedSP
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(SifTipDok = "", DBNull.Value, Konv.ObjVoInt(SifTipDok))))
        End With

        If DaliPoStilovi = DaNe.Da Then
            EmbedRep = "crDevKalkStil"
        End If

        Postar = New IzvPreglMater(EmbedRep, EmbedSP, NazivObrazec, TekstZaLogo.Trim, VremeP.Trim)

        Postar.Text = NazivObrazec
        Postar.OutPutNa = EkranPrinter
        Postar.Orientacija = R

        Postar.PostTekRep(DevKalk)

        Postar.DevKalk(Naslov1, SoDanok1, Naslov2, SoDanok2, DevKalkPrikDDV, DevKalkMagCDDV, OsnProc1, OsnProc2)

        ' Each sub-report command is registered under its procedure name. That name is what pairs
        ' it with a sub-report in PostSubReport and ProveriPraznaTabela.
        Dim PodMaterKalk As New System.Data.SqlClient.SqlCommand
        With PodMaterKalk
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_MatStavkiOdDevKalk"
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(SifTipDok = "", DBNull.Value, Konv.ObjVoInt(SifTipDok))))
        End With

        Postar.PostSubReport(PodMaterKalk, "sp_MatStavkiOdDevKalk")

        Dim VkupnoPateno As New SqlClient.SqlCommand
        With VkupnoPateno
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_PodigniAnFinDokDevKalk"
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(SifTipDok = "", DBNull.Value, Konv.ObjVoInt(SifTipDok))))
        End With

        Postar.PostSubReport(VkupnoPateno, "sp_PodigniAnFinDokDevKalk")

        ' Serial numbers are queried only when MatDokSoSerBr is "D". PrikaziSerBr becomes "M" only
        ' when that table has rows, and otherwise stays empty for Prikazi.
        If TekParam.MatDokSoSerBr = "D" Then
            Dim PodSerBr As New SqlClient.SqlCommand
            With PodSerBr
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMagStavrKatSerKlas"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            End With

            Postar.PostSubReport(PodSerBr, "sp_PodigniMagStavrKatSerKlas")

            If Postar.ProveriPraznaTabela("sp_PodigniMagStavrKatSerKlas") = False Then
                PrikaziSerBr = "M"
            End If
        End If

        ' Loads the logo picture and display flags for the LogoID returned by NajdiPodZaDok. This
        ' command uses a fixed 50-second timeout instead of TimeOutGolem.
        Dim PostarLogo As New SqlClient.SqlCommand
        With PostarLogo
            .Connection = cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikVremePec, PrikKontrBr from Logo where LogoID=" & LogoID
        End With

        Postar.PostSubReport(PostarLogo, "Logo")

        ' Footer texts, logo formatting and the serial-number switch are all applied after the
        ' sub-reports are registered and before Startuvaj.
        Postar.TekstoviDolu(TekstPred1, TekstPosle1, TekstPred2, TekstPosle2)

        Postar.FormatKalkLogo(Opis1, Opis2, Opis3, Opis4)

        Postar.Prikazi(PrikaziSerBr)

        Postar.Startuvaj()

        ' As in IspNabCeni, the window opens only for "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Postar.Show()
        End If
    End Sub
#End Region

#End Region

End Class
