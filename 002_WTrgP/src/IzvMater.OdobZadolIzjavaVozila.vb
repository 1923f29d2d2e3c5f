' Builds and shows or prints four reports, each by preparing a SqlCommand for a stored procedure
' and handing it to a new IzvPreglMater form. Every method uses the same call order on the form:
' construct it, set its title and output target, pass the command to PostTekRep, add any extra
' content, call Startuvaj, and call Show only when the target is "E" or "G". The approval/debit
' note and the conformity statement also load layout, font and coordinate settings through
' NajdiPodZaDok. They then attach a Logo subreport chosen by the returned LogoID, pass header
' values through Fakt and apply the layout with FormatFaktLogo. The stock-by-price and vehicle
' overviews only map empty filter strings to DBNull and pass titles to the form constructor.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Prints the approval or debit document named by org unit, type and number. Its stored
    ''' procedure returns header data through output parameters, and the same command then serves as
    ''' the report's data source.
    ''' </summary>
    Public Shared Sub OdobZadolPoArt(ByVal EkranPrinter As String, _
                                ByVal OrgEd As String, ByVal TipDok As String, ByVal BrDok As String, ByVal PrikDDV As DaNe)
        ' Document mark passed to Fakt as its first argument; OrgEd "1", TipDok "20" and BrDok
        ' "345" give "1-20/345".
        Dim Mt As String = OrgEd & "-" & TipDok & "/" & BrDok
        Dim CmdMem As New SqlCommand, CmdLog As New SqlCommand

        Dim Datum, Nastan, MestoNastan, Datum_Dok, wBrSer, SifKnj, PodBrKnj, Org As String
        Dim Opis1, Opis2, Opis3, Opis4, Opis5, Opis6 As String
        Dim FontNaslov, FontPodNaslov, FontZaglavie, FontStavki, FontVkupno, FontTekst, FontPotpis, FontFuter As Font
        Dim KoordLogo, KoordNaslov, KoordPodNaslov, KoordKomint, KoordDatum, KoordBroj, KoordStavki, KoordPotpis As Koordinati
        Dim LogoID As Integer
        Dim PrikLogo, GrupaPart, SifPart, ImePart, MestoPart, TekstPredBroj1, SlovoZaIznos, Valuta, Sifra_Val, Prik_Pak As String
        Dim DecKolic, DecCena, BrojRedovi, BrojKoloni As Integer

        Dim Frm As IzvPreglMater

        Dim wOdobraenNeto As Decimal, wOdobraenBruto As Decimal, wKup As String
        Dim wOdobrenieBroj As String

        Dim PosleTekst As String = "", ObrazlozenieOdb As String = "", wPotskomerc As String = ""

        Dim OdobrenieDanok As String
        ' Base report name; the @NacinPresm value returned by the procedure is appended to it
        ' later to choose the report variant.
        Dim CRO As String = "crOdbrZadolzPoArt"
        Dim CRU As String = "sp_PodigniStaDokrOdobr_Zadolz"
        Dim ImeFirmaNasl As String = ""
        Dim wKomerc As String = ""
        Dim PodNaslov As String = ""
        Dim wPrikDDV As String = "D"

        Dim rez As Greski
        Dim rezKom As Greski
        Dim Kom As BazaKomint
        Dim SifPat As String
        Dim Pat As BazaPatnici
        '----------------------------------------------------------------------

        '----------------------------------------------------------------------
        If OrgEd = "" OrElse TipDok = "" OrElse BrDok = "" Then
            ' All three keys are required; otherwise a message is shown and nothing is printed.
            Msg.Por("MoraOrgSifBrDok")
            Return
        End If
        '----------------------------------------------------------------------

        '----------------------------------------------------------------------
        Dim DefTD As New BazaTipDok
        ' The document type must exist, otherwise the method returns without a message of its own;
        ' its NaslovDok becomes the form caption and report title.
        If Not DefTD.Podigni(TipDok, PodigniOpcii.Postoecki, rez) Then Return
        ImeFirmaNasl = DefTD.NaslovDok.Trim
        '----------------------------------------------------------------------

        If PrikDDV <> DaNe.Da Then wPrikDDV = "N"

        '-----Prethodno i Izvestaj ------------------------------------------
        With CmdMem
            ' The same CmdMem is executed once here to read the output values and is then handed
            ' unchanged to PostTekRep, so the parameter set must suit both uses.
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = CRU

            ' Keys are converted with Convert.ToInt16/ToInt32, so non-numeric text or values
            ' outside those ranges raise an exception before the procedure runs.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(TipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

            ' Variable-length output parameters need an explicit Size so the returned value is not
            ' cut off: 3 characters for the variant code and 1500 for each text.
            .Parameters.Add(New SqlParameter("@NacinPresm", SqlDbType.VarChar))
            .Parameters("@NacinPresm").Size = 3
            .Parameters("@NacinPresm").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@TekstPosle", SqlDbType.VarChar))
            .Parameters("@TekstPosle").Size = 1500
            .Parameters("@TekstPosle").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@ImaDanok", SqlDbType.Char))
            .Parameters("@ImaDanok").Size = 1
            .Parameters("@ImaDanok").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@OdobrNeto", SqlDbType.Decimal))
            .Parameters("@OdobrNeto").Value = DBNull.Value
            ' Scale 4 keeps up to four decimal places of the returned net and gross amounts.
            .Parameters("@OdobrNeto").Scale = 4
            .Parameters("@OdobrNeto").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@OdobrBruto", SqlDbType.Decimal))
            .Parameters("@OdobrBruto").Value = DBNull.Value
            .Parameters("@OdobrBruto").Scale = 4
            .Parameters("@OdobrBruto").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Sifra_Kup", SqlDbType.Char, 6))
            .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@TekstPred", SqlDbType.VarChar))
            .Parameters("@TekstPred").Size = 1500
            .Parameters("@TekstPred").Direction = ParameterDirection.Output

            .ExecuteNonQuery()
            ' The names cross over: @NacinPresm goes to PosleTekst, the report-name suffix, and
            ' @TekstPosle goes to ObrazlozenieOdb, which Fakt receives in the slot where the other
            ' call passes Opis1.
            PosleTekst = Konv.ObjVoStr(.Parameters("@NacinPresm").Value).Trim()
            ObrazlozenieOdb = Konv.ObjVoStr(.Parameters("@TekstPosle").Value).Trim

            OdobrenieDanok = Konv.ObjVoStr(.Parameters("@ImaDanok").Value).Trim

            wOdobraenNeto = Konv.ObjVoDec(.Parameters("@OdobrNeto").Value)
            wOdobraenBruto = Konv.ObjVoDec(.Parameters("@OdobrBruto").Value)
            ' The customer code is not trimmed; it is checked against "" and passed to Kom.Podigni
            ' as returned.
            wKup = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value)
            wPotskomerc = Konv.ObjVoStr(.Parameters("@TekstPred").Value).Trim

        End With

        ' Only for FirmaRPT "LJM" with a returned customer, this looks up the customer and then
        ' its sales person. If both are found, wKomerc becomes "<label>: <code> <name>" and is
        ' shown as the form's third heading line. Any failed lookup leaves it empty.
        If TekParam.FirmaRPT = "LJM" AndAlso wKup <> "" Then
            Kom = New BazaKomint
            If Kom.Podigni(wKup, PodigniOpcii.Postoecki, rezKom) Then
                SifPat = Kom.Sifra_pat
                If SifPat <> "" Then
                    Pat = New BazaPatnici
                    If Pat.Podigni(SifPat, PodigniOpcii.Postoecki, rezKom) Then
                        wKomerc = modPrv.resTek.GetStrRob("p-komerc") & ": " & SifPat & " " & Pat.Ime
                    End If
                End If
            End If
        End If

        ' The amount in words uses gross when the procedure reports tax ("D") and net otherwise.
        ' It is rounded to whole units first; Decimal rounding goes to even on a midpoint, so
        ' 1234.5 gives 1234 and 1235.5 gives 1236.
        If OdobrenieDanok = "D" Then
            wOdobrenieBroj = UnvFunkcii.IznosSoBukvi(System.Math.Round(wOdobraenBruto, 0))
        Else
            wOdobrenieBroj = UnvFunkcii.IznosSoBukvi(System.Math.Round(wOdobraenNeto, 0))
        End If
        '----------------------------------------------------------------------------

        CRO += PosleTekst

        ' Every layout, font, coordinate and header variable used below, including LogoID, is left
        ' unassigned until this call. Kind "OA" is used with the org unit and document type as
        ' integers.
        NajdiPodZaDok("OA", Konv.TxtVoInt(OrgEd), Konv.TxtVoInt(TipDok), Datum, Nastan, MestoNastan, Datum_Dok, wBrSer, SifKnj, PodBrKnj, Org, _
                        Opis1, Opis2, Opis3, Opis4, Opis5, Opis6, _
                        FontNaslov, FontPodNaslov, FontZaglavie, FontStavki, FontVkupno, FontTekst, FontPotpis, FontFuter, _
                        KoordLogo, KoordNaslov, KoordPodNaslov, LogoID, PrikLogo, _
                        GrupaPart, SifPart, ImePart, MestoPart, TekstPredBroj1, DecKolic, DecCena, SlovoZaIznos, _
                        KoordKomint, KoordDatum, KoordBroj, KoordStavki, Valuta, Sifra_Val, BrojRedovi, BrojKoloni, Prik_Pak, KoordPotpis, _
                        "", "", "", "", "", "")

        ' The form receives the suffixed report name, the procedure name, the document-type title,
        ' an empty subtitle and the sales-person line.
        Frm = New IzvPreglMater(CRO, CRU, ImeFirmaNasl, PodNaslov, wKomerc)

        Frm.Text = ImeFirmaNasl

        Frm.OutPutNa = EkranPrinter
        ' PostTekRep must come before the subreport, Fakt and formatting calls, all of which work
        ' on the report this call sets up.
        Frm.PostTekRep(CmdMem)


        With CmdLog
            .Connection = modPrv.cn
            .CommandTimeout = 50
            ' LogoID selects the logo row; this column list is longer than the one used in
            ' PecatiIzjava.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogoID
        End With

        Frm.PostSubReport(CmdLog, "Logo")
        ' Fakt takes its values by position. The document mark, the explanation text (in place of
        ' Opis1), the amount in words and the text above are the values this method supplies; the
        ' rest stay as defaults or come from NajdiPodZaDok.
        Frm.Fakt(Mt, "", 0, "", "", 0, "", _
                             TipObrazec.Faktura, Datum, Nastan, MestoNastan, Datum_Dok, wBrSer, SifKnj, PodBrKnj, Org, _
                             ObrazlozenieOdb, Opis2, Opis3, Opis4, Opis5, Opis6, _
                             0, wOdobrenieBroj, "", SlovoZaIznos, _
                             "", "", "", wPotskomerc, "", "", "")

        ' wPrikDDV is "D" unless PrikDDV was not DaNe.Da, in which case it is "N".
        Frm.FormatFaktLogo(FontNaslov, FontPodNaslov, FontZaglavie, FontStavki, FontVkupno, FontTekst, FontPotpis, FontFuter, _
            KoordLogo, KoordNaslov, KoordPodNaslov, PrikLogo, KoordKomint, KoordDatum, KoordBroj, KoordStavki, _
            wPrikDDV, BrojRedovi, BrojKoloni, KoordPotpis)

        Frm.Startuvaj()

        ' For any other output target the form stays hidden after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Frm.Show()

    End Sub
    ''' <summary>
    ''' Stock-by-price-and-packaging overview for a period, with optional org unit, document,
    ''' customer and article-range filters.
    ''' </summary>
    Public Shared Sub PreglZalPoCenaAmb(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal Sifra_Dok As String, ByVal sifra_kup As String, ByVal zbirno As Boolean, ByVal pokom As Boolean, ByVal Art_Od As String, ByVal Art_Do As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim Frm As IzvPreglMater
        Dim CRI As String = "crZalpoCenaAmb"
        Dim CRU As String = "sp_ZalihaPoCenaIAmb"
        Dim ImeIzv As String = "ZALIHA PO CENA I AMBALA@A"
        Dim Pom As String
        Dim Ime_Pod As String
        Dim pod As String
        Dim reg As Greski
        Dim pobk As BazaOrgEd


        '-----Iminja na organizacioni edinici ------------------------------------------

        pod = ""
        Pom = ""

        pobk = New BazaOrgEd
        ' The org unit name becomes the report subtitle; when OrgEd is empty or not found, pod
        ' stays "".
        If pobk.Podigni(OrgEd, PodigniOpcii.Postoecki, reg) Then
            Ime_Pod = pobk.ImeOE.Trim
            pod = Ime_Pod
        End If

        '-----Iminja na dokument ------------------------------------------
        Pom = "Period:" & DatumOd & "-" & DatumDo


        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = CRU
            ' Empty filters are sent as DBNull. IIf evaluates both arguments, so the conversion
            ' inside it runs even when the DBNull branch is chosen.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, OrgEd)))
            ' The start date is always converted and sent; it has no empty-string check.
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(DatumOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatumDo = "", DBNull.Value, Konv.ObjVoDate(DatumDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(sifra_kup = "", DBNull.Value, sifra_kup)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(Art_Od = "", DBNull.Value, Art_Od)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(Art_Do = "", DBNull.Value, Art_Do)))

            ' When pokom is False the @PoKom parameter is left out entirely, not sent as "N".
            If pokom Then
                .Parameters.Add(New SqlParameter("@PoKom", "D"))
            End If

        End With

        ' The subtitle is the org unit name and the third line is the period text, e.g.
        ' "Period:01.01-31.01".
        Frm = New IzvPreglMater(CRI, CRU, ImeIzv, pod.Trim, Pom.Trim)

        Frm.Text = ImeIzv
        Frm.OutPutNa = EkranPrinter

        Frm.PostTekRep(cmd)
        Frm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Frm.Show()

    End Sub

    ''' <summary>
    ''' Prints a conformity certificate for one article, optionally for a single serial number, in
    ''' the requested number of copies. A copy count below 1 prints nothing.
    ''' </summary>
    Public Shared Sub PecatiIzjava(ByVal EkranPrinter As String, ByVal Art As String, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer, ByVal wSerBr As String)
        If BrojNaKopii < 1 Then Return

        Dim cmd As New SqlClient.SqlCommand
        Dim CmdL As New SqlCommand
        Dim Frm As IzvPreglMater

        Dim Datum, Nastan, MestoNastan, Datum_Dok, wBrSer, SifKnj, PodBrKnj, Org As String
        Dim Opis1, Opis2, Opis3, Opis4, Opis5, Opis6 As String
        Dim FontNaslov, FontPodNaslov, FontZaglavie, FontStavki, FontVkupno, FontTekst, FontPotpis, FontFuter As Font
        Dim KoordLogo, KoordNaslov, KoordPodNaslov, KoordKomint, KoordDatum, KoordBroj, KoordStavki, KoordPotpis As Koordinati
        Dim LogoID As Integer
        Dim PrikLogo, GrupaPart, SifPart, ImePart, MestoPart, TekstPredBroj1, SlovoZaIznos, Valuta, Sifra_Val, Prik_Pak As String
        Dim DecKolic, DecCena, BrojRedovi, BrojKoloni As Integer

        Dim CRI As String = "crIzjavaSoo"
        Dim CRU As String = "sp_PecatiIzjava"
        Dim ImeIzv As String = "sp_PecatiIzjava"
        Dim NaslovIzv As String = "POTVRDA ZA SOOBRAZNOST"
        Dim Nivo As String = "P"
        Dim Naslov0 As String = ""
        Dim Ima_Ima As String = ""
        Dim Strana As String = ""
        Dim NaovDo As String = ""
        Dim ObrazlozenieOdb As String = ""
        Dim dojni_prin_paret As Decimal = 0
        Dim ImaAvans As String = "S"
        Dim IznosAvans As Decimal = 0
        Dim CiflaValuta As Decimal = 0
        Dim ImaProekt As String = "N"

        Dim PosNasl As String = ""
        Dim PosPredm As String = ""
        Dim NazivProekt As String = ""
        Dim wSamoVte As String = TekParam.ZemiStr("Samo_BrDok")
        Dim wSemaFaktur As String = TekParam.ZemiStr("CijaFakt").Trim
        Dim wEmbaTov As String = ""
        Dim SkratenObrazec As String = "N"
        Dim TipObr As TipObrazec = TipObrazec.Odobrenie
        Dim Naslov As String = ""

        Dim SemaSoobr As String = TekParam.ZemiStr("CijaSoobr").Trim
        Dim wFirma As String = TekParam.KojaFirma.Trim
        Dim SerBrStr As String = ""
        Dim VidDok As String
        Dim Potvrda As String, GarancBr As String, BrojSoob As String
        Dim DatumSoob As String

        ' The CijaSoobr setting suffixes the report name to choose the certificate layout.
        CRI += SemaSoobr

        ' Finds the certificate kind for the article and serial. SerBrStr is passed with it to the
        ' heading dialog.
        Dim TipPot As String = UnvForsSer.NajdiPotvrdaZaArtSer(Art, wSerBr, SerBrStr)


        Dim fmNaslovIzv As New NorrelorNaslovIzv("", "", TipPot, SerBrStr)

        With fmNaslovIzv
            ' The dialog is modal, and its fields are read after it closes whatever way it was
            ' closed. A non-empty certificate number is written back for the article and serial
            ' before printing.
            .ShowDialog()
            Naslov = .txtNaslov.Text
            Potvrda = .txtPotvrda.Text
            GarancBr = .txtGarancBr.Text
            BrojSoob = .txtBroj.Text
            ' DatumSoob is only set for firm "CD"; otherwise it reaches SooBrDat unassigned.
            If wFirma = "CD" Then DatumSoob = Konv.ObjVoStr(.txtDatum.Value.ToString("dd.MM.yyyy"))
            If Potvrda <> "" Then
                UnvForsSer.SetPotvrdaZaArtSer(Art, wSerBr, Potvrda, GarancBr)
            End If
        End With

        ' With a serial number the serial-specific procedure is used and @KontrSer is added. The
        ' form still receives ImeIzv "sp_PecatiIzjava" as its second argument.
        If wSerBr <> "" Then
            CRU = "sp_PecatiIzjava_Ser"
        End If
        '
        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = CRU

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", Art))
            If wSerBr <> "" Then
                .Parameters.Add(New SqlParameter("@KontrSer", wSerBr))
            End If

        End With

        VidDok = "SO"
        ' Layout settings for kind "SO" are looked up with org unit and document type 0, since the
        ' certificate is not tied to a document.
        NajdiPodZaDok(VidDok, 0, 0, Datum, Nastan, MestoNastan, Datum_Dok, wBrSer, SifKnj, PodBrKnj, Org, _
                        Opis1, Opis2, Opis3, Opis4, Opis5, Opis6, _
                        FontNaslov, FontPodNaslov, FontZaglavie, FontStavki, FontVkupno, FontTekst, FontPotpis, FontFuter, _
                        KoordLogo, KoordNaslov, KoordPodNaslov, LogoID, PrikLogo, _
                        GrupaPart, SifPart, ImePart, MestoPart, TekstPredBroj1, DecKolic, DecCena, SlovoZaIznos, _
                        KoordKomint, KoordDatum, KoordBroj, KoordStavki, Valuta, Sifra_Val, BrojRedovi, BrojKoloni, Prik_Pak, KoordPotpis, _
                        "", "", "", "", "", "")

        Frm = New IzvPreglMater(CRI, ImeIzv, NaslovIzv, Ima_Ima, Strana)
        Frm.KolkuKopii = BrojNaKopii
        Frm.Text = NaslovIzv
        Frm.OutPutNa = EkranPrinter
        Frm.Orientacija = Nivo
        ' With IzlezPriPrazen set, an empty result is flagged by PraznaTabela after PostTekRep,
        ' and the method then ends without a subreport or output.
        Frm.IzlezPriPrazen = True

        Frm.PostTekRep(cmd)

        If Frm.PraznaTabela Then Return

        With CmdL
            .Connection = modPrv.cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikVremePec, MemoGore, MemoDolu from Logo where LogoID=" & LogoID
        End With

        Frm.PostSubReport(CmdL, "Logo")

        ' The heading from the dialog goes in as Naslov with TipObrazec.Odobrenie. Opis1 and Opis2
        ' are replaced by empty strings here, because Opis2 is passed separately through DopOdob.
        Frm.Fakt(ObrazlozenieOdb.Trim, Naslov, dojni_prin_paret, NaovDo.Trim, ImaAvans, IznosAvans, ImaProekt, TipObr, _
                 Datum, Nastan, MestoNastan, Datum_Dok, wBrSer, SifKnj, PodBrKnj, Org, _
                 "", "", Opis3, Opis4, Opis5, Opis6, _
                 CiflaValuta, wEmbaTov, NazivProekt, SlovoZaIznos, _
                 "", "", "", "", SkratenObrazec, Sifra_Val, "")

        Frm.DopOdob(Opis2)
        ' Puts the certificate number and date entered in the dialog on the report.
        Frm.SooBrDat(BrojSoob, DatumSoob)

        ' No tax-display flag and zero rows and columns are passed, unlike the approval note.
        Frm.FormatFaktLogo(FontNaslov, FontPodNaslov, FontZaglavie, FontStavki, FontVkupno, FontTekst, FontPotpis, FontFuter, _
                            KoordLogo, KoordNaslov, KoordPodNaslov, PrikLogo, KoordKomint, KoordDatum, KoordBroj, KoordStavki, _
                            "", 0, 0, KoordPotpis)

        Frm.Startuvaj()

        ' For any other output target the form stays hidden after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Frm.Show()

    End Sub

    ''' <summary>
    ''' Vehicle overview for a date range, filtered by article range, four free fields, groups,
    ''' customer, production and model year, chassis and engine number, and a prefix.
    ''' </summary>
    Public Shared Sub PreglVozila(ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal Art_Od As String, _
                                    ByVal Art_Do As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                                    ByVal Drugo4 As String, ByVal Sifra_Drg As String, ByVal Sifra_Drg1 As String, ByVal sifra_kup As String, _
                                    ByVal Sifra_Podg As String, ByVal Sifra_Gr As String, ByVal ZapSo As String, ByVal GodProiz As String, _
                                    ByVal ModGod As String, ByVal BrSasija As String, ByVal BrMotor As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim Frm As IzvPreglMater
        Dim CRI As String = "crPregledVozila"
        Dim CRU As String = "sp_PregledNaVozila"
        Dim ImeIzv As String = "PREGLED NA VOZILA"

        Dim Naov As String = ""
        Dim Pod As String = ""


        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = CRU

            ' Both dates are always converted and sent; only the other filters map "" to DBNull.
            .Parameters.Add(New SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
            .Parameters.Add(New SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(Art_Od = "", DBNull.Value, Art_Od)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(Art_Do = "", DBNull.Value, Art_Do)))
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, Drugo1)))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Drugo2)))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, Drugo3)))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, Drugo4)))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Sifra_Drg = "", DBNull.Value, Sifra_Drg)))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(Sifra_Drg1 = "", DBNull.Value, Sifra_Drg1)))
            ' The customer code is sent under the procedure parameter name @Kto.
            .Parameters.Add(New SqlParameter("@Kto", IIf(sifra_kup = "", DBNull.Value, sifra_kup)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Sifra_Podg = "", DBNull.Value, Sifra_Podg)))
            .Parameters.Add(New SqlParameter("@Sifra_gr", IIf(Sifra_Gr = "", DBNull.Value, Sifra_Gr)))
            .Parameters.Add(New SqlParameter("@GodProiz", IIf(GodProiz = "", DBNull.Value, GodProiz)))
            .Parameters.Add(New SqlParameter("@ModGod", IIf(ModGod = "", DBNull.Value, ModGod)))
            .Parameters.Add(New SqlParameter("@BrSasija", IIf(BrSasija = "", DBNull.Value, BrSasija)))
            .Parameters.Add(New SqlParameter("@BrMotor", IIf(BrMotor = "", DBNull.Value, BrMotor)))
            .Parameters.Add(New SqlParameter("@ZapocnuvaSo", IIf(ZapSo = "", DBNull.Value, ZapSo)))

        End With


        ' Naov and Pod stay empty, so the report shows only the title line.
        Frm = New IzvPreglMater(CRI, CRU, ImeIzv, Naov.Trim, Pod.Trim)
        Frm.Text = ImeIzv
        Frm.OutPutNa = EkranPrinter
        Frm.PostTekRep(cmd)
        Frm.Startuvaj()

        ' For any other output target the form stays hidden after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Frm.Show()

    End Sub

End Class
