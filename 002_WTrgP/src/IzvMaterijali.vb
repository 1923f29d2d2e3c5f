' Builds two report previews on the shared connection cn, each handed to a report form that runs
' it and shows or outputs it. The waybill routine first checks the order type, then reads the
' order header with one stored procedure. It reuses the same command object for the line-item
' procedure and reads the carrier from a second one. It also pulls layout settings for the
' document kind and queries the logo row those settings point to. The form gets the item command,
' the logo subreport, then the header values, and only after that is Startuvaj called. The price
' review routine just parameterises one procedure and passes it to its own form.
#Region "Imports"

Imports System
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports OO = Microsoft.Office.Core

#End Region

Partial Public Class IzvMater

    ''' <summary>
    ''' Prepares the waybill for one order identified by organisational unit, order type and number.
    ''' PoOpseg suppresses user messages so that missing or unknown orders are skipped quietly when
    ''' the routine runs over a range. Lokacija is forwarded as a filter for the item procedure.
    ''' </summary>
    Public Shared Sub TovarenListPoNarac(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal TipNaracka As String, ByVal BrNaracka As String, ByVal Lokacija As String, ByVal PoOpseg As Boolean)

        Dim CmdMatPodatoci As New SqlCommand
        Dim CmdPrevozPodat As New SqlCommand
        Dim CmdMS As New SqlCommand
        Dim datRed As Date
        Dim Sl As String = "crTovarenListNar", SlS As String = "sp_StavkiPoNarac"
        Dim CapRep As String = "TOVAREN LIST ZA VNATRE[EN PREVOZ NA STOKA BR."
        Dim PrezimeImeNar As String = ""
        Dim ImePrev As String = ""
        Dim OES As New BazaOrgEd, BTN As New BazaTipNar
        Dim ImeKup As String = "", AdresaNar As String = "", PostaNar As String = ""
        Dim ImeObj As String = "", BrojNaracka As String = "", Idno As String = ""
        Dim SpisokSmetki As String = ""
        Dim CenaNab As Decimal = 0
        Dim DatumNar As String = ""
        Dim Mesto As String = ""
        Dim SqlOrgEd As String = "S"
        Dim Obvrska As String = "N", PrikIdentif_Br As String = "N"
        Dim SmetNarac As String = ""
        Dim rdr As SqlDataReader
        Dim TekstPosleDefaultIsp As String = "", TekstPred As String = ""
        Dim Z As New Zemi
        Dim VlIzlIsp As String = ""
        Dim PrikPak_Tara As String = "N"
        Dim Prevoznik As String = "", Danocen As String = "", Punitel As String = ""
        Dim PrikDatVaziOd As String = "N"
        ' Only Prevoznik is given as a variable here; every other argument is an empty string.
        InicParamFaktOdKonfig("", "", "", "", "", "", "", "", "", "", Prevoznik, "", "", "", "")

        Dim Podsmetka As String, Vozilo As String, VlIzlSoOESnem As String
        Dim DatNar As String, DogBr As String, RokNarac As String, Telefon As String
        Dim SifKup As String, SifPrev As String, ImeDRNar As String, TekstPoslePred As String
        Dim SifOb As Integer
        Dim MatBr As String, MestoOpseg As String, MestoIsporaka As String
        Dim PodSMesto As String, SemestoNar As String, BrojPatn As String
        Dim VkKasaSkidka As Decimal, CenaVaRac As Decimal
        Dim SpecificDoc As String, BarKodirajNar As String, KupProdKont As String
        Dim AdrPrev1fir As String, Spremil As String
        Dim BrojNar As String, BrojNarBezZnaci As String
        Dim DatIsp As String, VlIzlNar As String
        Dim Rok As Integer, SCKoefNar As Integer
        Dim Greska As Greski
        Dim VlezIzlez As String
        Dim NarTxtPrva As String, MestoIsp As String, BrLNar As String
        Dim BrTel As String, VidSmetka As String, Smetka As String, RokPlat As String, PDV As String
        Dim VlIzlPrv As String, ImeOrgEdNar As String, TipNarNazN As String, VlIzl As String
        Dim IpsPoDEvna As String, ValutaTekst As String
        Dim Font1 As System.Drawing.Font, Font2 As System.Drawing.Font, Font3 As System.Drawing.Font, Font4 As System.Drawing.Font
        Dim Font5 As System.Drawing.Font, Font6 As System.Drawing.Font, Font7 As System.Drawing.Font, Font8 As System.Drawing.Font
        Dim Koord1 As Koordinati, Koord2 As Koordinati, Koord3 As Koordinati, Koord4 As Koordinati
        Dim Koord5 As Koordinati, Koord6 As Koordinati, Koord7 As Koordinati, Koord8 As Koordinati
        Dim KontrolID As Integer
        Dim KupNar As String, PrevozSif As String, PrevozNaz As String, PrevObjSif As String, PrevozObjNaz As String, PrevOtpVoz As String
        Dim NBroj As Integer, IstaNar As Integer
        Dim DodatenOpis As String, KnizenjeSifra As String, Vrski As String
        Dim RedBrND As Integer, DogovorId As Integer
        Dim TipNar As String, PDD As String

        Podsmetka = ""
        Vozilo = ""
        VlIzlSoOESnem = "N"
        DatNar = ""
        DogBr = ""
        RokNarac = ""
        Telefon = ""
        SifKup = ""
        SifPrev = ""
        ImeDRNar = ""
        TekstPoslePred = ""
        SifOb = 0
        MatBr = ""
        MestoOpseg = ""
        MestoIsporaka = ""
        PodSMesto = ""
        SemestoNar = ""
        BrojPatn = ""
        VkKasaSkidka = 0
        CenaVaRac = 0

        SpecificDoc = TekParam.ZemiStr("CijaNarac").Trim
        BarKodirajNar = TekParam.ZemiStr("Narac_SiteBarKod")
        KupProdKont = ""
        AdrPrev1fir = ""
        Spremil = ""
        BrojNar = ""
        BrojNarBezZnaci = ""
        DatIsp = ""
        VlIzlNar = ""

        ' If any of the three keys is empty, nothing is produced. The message appears only when
        ' PoOpseg is False.
        If SifOrgEd = "" Or TipNaracka = "" Or BrNaracka = "" Then
            If Not PoOpseg Then Msg.Por("MoraOrgSifBrNar")
        Else
            SifOrgEd = SifOrgEd.Trim : TipNaracka = TipNaracka.Trim : BrNaracka = BrNaracka.Trim
            If SifOrgEd <> "" Then
                If OES.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                End If
            End If
            ' The order type's VlIzl flag decides whether a waybill applies. Type "V" leaves the
            ' routine silently, with no message even for a single order.
            If BTN.Podigni(TipNaracka, PodigniOpcii.Postoecki, Greska) Then
                VlIzlNar = BTN.VlIzl
            End If
            If VlIzlNar = "V" Then Exit Sub


            ' Default value for SqlOrgEd; the PDD value from NajdiPodZaDok replaces it when
            ' non-empty.
            SqlOrgEd = Konv.ObjVoStr(TekParam.FraPodr)
            With CmdMatPodatoci
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniNaracSite"
                .Parameters.Clear()
                ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric text or on values
                ' outside their range, such as a type above 32767, so the keys must be numeric.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
                .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
                .Parameters.Add(New SqlParameter("@Usluzna", SqlDbType.Char, 1))
                .Parameters("@Usluzna").Direction = ParameterDirection.Output : .Parameters("@Usluzna").Value = ""
                rdr = .ExecuteReader
                If rdr.Read Then
                    SifKup = Konv.ObjVoStr(rdr("Sifra_Kup"))
                    SifPrev = Konv.ObjVoStr(rdr("Sifra_Prev"))
                    VlIzlIsp = Konv.ObjVoStr(rdr("VlIzl"))
                    MestoOpseg = Konv.ObjVoStr(rdr("MestoIsporaka"))
                    MestoIsporaka = MestoOpseg
                    SmetNarac = Konv.ObjVoStr(rdr("KojaSmetka"))
                    TekstPred = Konv.ObjVoStr(rdr("TekstPred"))
                    TekstPosleDefaultIsp = Konv.ObjVoStr(rdr("TekstPosle"))
                    Spremil = Konv.ObjVoStr(rdr("Spremil"))
                    If Spremil.Trim <> "" Then Podsmetka = resOpisi.GetStrRob("fa-spremil") & Spremil

                    ' For example, OE 12, type 3 and number 456 give "12-3/456" in BrojNar and
                    ' "123456" in BrojNarBezZnaci.
                    BrojNar = Konv.ObjVoStr(rdr("Sifra_Oe")) & "-" & Konv.ObjVoStr(rdr("Sifra_Nar")) & "/" & Konv.ObjVoStr(rdr("Broj_Nar"))
                    BrojNarBezZnaci = Replace(BrojNar, "-", "") : BrojNarBezZnaci = Replace(BrojNarBezZnaci, "/", "")
                    DogBr = Konv.ObjVoStr(rdr("Identif_Br")).Trim
                    SCKoefNar = Konv.ObjVoInt(rdr("NarId"))

                    Danocen = Konv.ObjVoStr(rdr("Danocen")).Trim
                    MatBr = Konv.ObjVoStr(rdr("MatBr")).Trim
                    If MatBr <> "" Then MatBr = " " & resOpisi.GetStrRob("fa-matbr") & MatBr
                    Punitel = Konv.ObjVoStr(rdr("Kontakt")).Trim
                    ' Convert.ToString turns DBNull into an empty string, so null name, address
                    ' and place columns just fail the non-empty tests.
                    If Convert.ToString(rdr("ImeKup")).Trim <> "" Then ImeKup = Convert.ToString(rdr("ImeKup")).Trim

                    ' A second customer name line is added under the first with a line break, so
                    ' the customer block can span several lines.
                    If Konv.ObjVoStr(rdr("ImeKup2")).Trim <> "" Then ImeKup = ImeKup & vbCrLf & Konv.ObjVoStr(rdr("ImeKup2")).Trim

                    If Convert.ToString(rdr("Adresa")).Trim <> "" Then AdresaNar = Convert.ToString(rdr("Adresa"))

                    If Convert.ToString(rdr("SMesto")).Trim <> "" Then SemestoNar = Convert.ToString(rdr("SMesto")).Trim

                    ' The postal code and place are joined with two spaces and trimmed. Posta
                    ' "1000" with an empty place gives just "1000".
                    If Convert.ToString(rdr("Posta")).Trim <> "" Or Convert.ToString(rdr("SMesto")).Trim <> "" Then PostaNar = (Convert.ToString(rdr("Posta")).Trim & "  " & Convert.ToString(rdr("SMesto")).Trim).Trim

                    ' Object (delivery site) details are read only when the order has a Sifra_Obj.
                    ' Its name, address and place are stacked on separate lines in ImeObj, and the
                    ' place is kept in PodSMesto.
                    If rdr("Sifra_Obj") IsNot DBNull.Value Then
                        SifOb = Konv.ObjVoInt(rdr("Sifra_Obj"))
                        ImeObj = Convert.ToString(rdr("ImeObj")).Trim
                        If Convert.ToString(rdr("OAdresa")).Trim <> "" Then ImeObj = ImeObj & vbCrLf & Convert.ToString(rdr("OAdresa")).Trim
                        If Convert.ToString(rdr("OSMesto")).Trim <> "" Then ImeObj = ImeObj & vbCrLf & Convert.ToString(rdr("OSMesto")).Trim : PodSMesto = Convert.ToString(rdr("OSMesto")).Trim
                    End If

                    Telefon = Konv.ObjVoStr(rdr("Telefon"))

                    ' Convert.ToDateTime and Convert.ToInt16 throw on DBNull, so the header must
                    ' carry Datum_Nar and Rok. Order date 10/03 with Rok 15 gives 25/03 in
                    ' DatumNar.
                    datRed = Convert.ToDateTime(rdr("Datum_Nar"))
                    DatumNar = Format(DateAdd(DateInterval.Day, Convert.ToInt16(rdr("Rok")), datRed), "dd/MM/yyyy")
                    Rok = Konv.ObjVoInt(rdr("Rok"))
                    BrojPatn = Konv.ObjVoStr(rdr("Sifra_Pat")).Trim

                    BrojNaracka = SifOrgEd.Trim & "-" & TipNaracka.Trim & "/" & BrNaracka
                    RokNarac = Konv.ObjVoStr(rdr("Rok"))

                    ' The "%r" placeholder in the default closing text is replaced with the
                    ' order's Rok, and "%i" with CenaNab.
                    If TekstPosleDefaultIsp <> "" Then
                        TekstPosleDefaultIsp = Replace(TekstPosleDefaultIsp, "%r", RokNarac)
                        TekstPosleDefaultIsp = Replace(TekstPosleDefaultIsp, "%i", Konv.ObjVoStr(CenaNab))
                    End If
                    VkKasaSkidka = Konv.ObjVoDec(rdr("Kasa"))
                    ' The delivery date uses dots (dd.MM.yyyy), unlike the slash format of the
                    ' order date.
                    If Konv.ObjVoStr(rdr("Dat_Isporaka")) <> "" Then DatIsp = Format(rdr("Dat_Isporaka"), "dd.MM.yyyy")
                    ' The reader must be closed here, before the later commands run on the same
                    ' connection. An open reader on cn would make them fail.
                    rdr.Close()
                    ' Address and postal lines get a leading line break only when present. The
                    ' result is name, address and postal line stacked, with no blank lines for
                    ' missing parts.
                    If AdresaNar.Trim <> "" Then
                        AdresaNar = vbCrLf & AdresaNar.Trim
                    End If
                    If PostaNar.Trim > "" Then PostaNar = vbCrLf & PostaNar.Trim
                    PrezimeImeNar = ImeKup & AdresaNar & PostaNar

                    ' The place printed on the waybill prefers the delivery object's place over
                    ' the customer's place. MestoIsporaka keeps the header's own delivery place
                    ' unchanged for the form.
                    If PodSMesto <> "" Then
                        MestoOpseg = PodSMesto
                    Else
                        MestoOpseg = SemestoNar
                    End If

                    DatNar = Convert.ToString(Format(datRed, "dd/MM/yyyy")).Trim
                Else
                    ' No header row means no document. The reader is still closed before leaving.
                    If Not PoOpseg Then Msg.Por("NemaDok")
                    rdr.Close() : Exit Sub
                End If
            End With
            ' The same command object is now turned into the line-item procedure call, with the
            ' same three keys. It is not executed here; the form runs it after PostTekRep.
            With CmdMatPodatoci
                .CommandText = SlS
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
                .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
                ' An empty location is sent as SQL NULL rather than an empty string.
                If Lokacija = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
                End If
                ' The customer code is added only when the header supplied one, so the procedure
                ' falls back to its own default otherwise.
                If SifKup <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                End If
                '1.0.4219.11490 - Site bar kodovi
                .Parameters.Add(New SqlParameter("@SiteBarKodovi", BarKodirajNar))
                ' This parameter is sent only when the setting is "D". Any other value leaves it
                ' to the procedure's default.
                If TekParam.TrebaZaKolicVoAbarKod = "D" Then .Parameters.Add(New SqlParameter("@TrebaZaKolicVoAbarKod", TekParam.TrebaZaKolicVoAbarKod))
                '/1.0.4219.11490 - Site bar kodovi
            End With
            ' Carrier data is read only when the order names a carrier. Its name, address and
            ' postal/place lines are stacked into ImePrev, and the vehicle is kept separately.
            If SifPrev.Trim <> "" Then
                With CmdPrevozPodat
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SifPrev))
                    .Parameters.Add(New SqlParameter("@Tabela", "Prevoznik"))
                    rdr = .ExecuteReader
                    If rdr.Read Then
                        ImePrev = Convert.ToString(rdr("ImePrev")).Trim
                        AdrPrev1fir = Convert.ToString(rdr("Adresa")).Trim : If AdrPrev1fir <> "" Then ImePrev = ImePrev & vbCrLf & AdrPrev1fir
                        AdrPrev1fir = Convert.ToString(rdr("Posta")).Trim & "  " & Convert.ToString(rdr("Smesto")).Trim : If AdrPrev1fir <> "" Then ImePrev = ImePrev & vbCrLf & AdrPrev1fir
                        Vozilo = Convert.ToString(rdr("Vozilo")).Trim
                    End If
                End With
                rdr.Close()
            End If

            VlezIzlez = "NA"
            ' The code after this call reads NarTxtPrva, MestoIsp, BrLNar, PDD and KontrolID, so
            ' the heading texts, the logo row id and the PDD override all come back from it for
            ' this unit and order type.
            NajdiPodZaDok(VlezIzlez, Convert.ToInt32(SifOrgEd), Convert.ToInt32(TipNaracka), NarTxtPrva, MestoIsp, BrLNar, BrTel, VidSmetka, Smetka, RokPlat, PDV, VlIzlPrv, ImeOrgEdNar, TipNarNazN, VlIzl, IpsPoDEvna, ValutaTekst, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, KontrolID, KupNar, PrevozSif, PrevozNaz, PrevObjSif, PrevozObjNaz, PrevOtpVoz, NBroj, IstaNar, DodatenOpis, Koord4, Koord5, Koord6, Koord7, KnizenjeSifra, Vrski, RedBrND, DogovorId, TipNar, Koord8, "", PDD, "", "", "", "")

            If PDD <> "" Then SqlOrgEd = PDD

            ' Empty heading lines fall back to the company name, address and place taken from
            ' Zemi.
            If NarTxtPrva.Trim = "" Then NarTxtPrva = Zemi.ImePret.Trim
            If MestoIsp.Trim = "" Then MestoIsp = Zemi.AdresaPret.Trim
            If BrLNar.Trim = "" Then BrLNar = Zemi.MestoPret.Trim
            ' Sl names the report layout and SlS the item procedure. The customer and carrier
            ' blocks become the form's two address texts.
            Dim frmP As New IzvPreglMater(Sl, SlS, CapRep, PrezimeImeNar.Trim, ImePrev.Trim)
            frmP.Text = CapRep
            frmP.OutPutNa = EkranPrinter

            ' The item command is handed over before the subreport and header values, and
            ' Startuvaj is called last.
            frmP.PostTekRep(CmdMatPodatoci)
            With CmdMS
                .Connection = cn
                .CommandTimeout = 50
                ' KontrolID selects which Logo row supplies the picture and the display switches
                ' for the subreport. The command keeps the default text type, and this query has
                ' its own 50-second timeout.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & KontrolID
            End With
            frmP.PostSubReport(CmdMS, "Logo")

            frmP.Naracka(BrojNaracka.Trim, MestoOpseg, CenaNab, ImeObj.Trim, SqlOrgEd, VkKasaSkidka, PrikIdentif_Br, TipObrazec.Faktura, NarTxtPrva, MestoIsp, BrLNar, BrTel, VidSmetka, Smetka, RokPlat, PDV, TekstPosleDefaultIsp, ImeOrgEdNar, TipNarNazN, VlIzl, IpsPoDEvna, ValutaTekst, CenaVaRac, DatIsp, ImeKup, DodatenOpis, MestoIsporaka.Trim, Vozilo.Trim, "", TekstPred, PrikPak_Tara, Vrski)

            frmP.Startuvaj()
            ' Only the "E" and "G" outputs open the form window. For other values the form is not
            ' shown, and output is left to Startuvaj according to OutPutNa.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then frmP.Show()
        End If
    End Sub
    ''' <summary>
    ''' Opens the purchase price review by article, optionally narrowed by year, month, group and
    ''' subgroup.
    ''' </summary>
    Public Shared Sub PreglCenNabPoArt(ByVal EkranPrinter As String, ByVal Godina As String, ByVal Mesec As String, _
                                       ByVal Grupa As String, ByVal Podg As String)

        Dim SqlKomanda As New SqlCommand
        Dim frmP As IzvPreglMatic
        Dim CapRep As String, NazivSP As String
        Dim sl As String = "crPrCenNabPoArt"

        NazivSP = "sp_PreglCenNabPoArt" : CapRep = "PREGLED NA NABAVNI CENI"
        With SqlKomanda
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutStd : .CommandType = CommandType.StoredProcedure
            .CommandText = NazivSP
            .Parameters.Clear()
            ' Each empty filter is sent as SQL NULL so the procedure ignores it. IIf evaluates
            ' both branches, so Konv.ObjVoInt also runs on the empty text. The subgroup is passed
            ' as text, not converted.
            .Parameters.Add(New SqlParameter("@Godina", IIf(Godina = "", DBNull.Value, Konv.ObjVoInt(Godina))))
            .Parameters.Add(New SqlParameter("@Mesec", IIf(Mesec = "", DBNull.Value, Konv.ObjVoInt(Mesec))))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Konv.ObjVoInt(Grupa))))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
        End With

        ' No address blocks are needed for this report, so both texts are empty.
        frmP = New IzvPreglMatic(sl, NazivSP, CapRep, "", "")
        frmP.Text = CapRep
        frmP.OutPutNa = EkranPrinter
        frmP.PostTekRep(SqlKomanda)
        frmP.Startuvaj()
        ' As with the waybill, only "E" and "G" show the window. Other values rely on Startuvaj
        ' and OutPutNa.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmP.Show()

    End Sub


End Class
