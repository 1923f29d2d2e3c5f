' Builds and shows or prints an invoice or offer report for one document, identified by org unit,
' document type and number, with the requested number of copies. The header row comes from
' sp_PodigniDokrSite and is turned into text blocks: customer heading, document data, order data,
' delivery object, due date and amount in words. The firm header, fonts, coordinates and logo come
' from NajdiPodZaDok. The same SqlCommand is then pointed at the line-item procedure and passed,
' with a Logo query and every prepared value, to an IzvPreglMater form. Calls run in a fixed
' order: header reader, line-item command setup, firm data, bank account, then report form setup
' and start.
Imports System.Data.SqlClient
Imports WTrgP.Konv

Partial Public Class IzvMater

#Region "Fakturi i ponudi"
    Public Shared Sub FakturaPonuda(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, _
    ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer, ByVal DaliRazdrobi As DaNe, ByVal DaliPecKomint As DaNe)

        ' Zero or negative copy counts return before any object is created or any database call is
        ' made.
        If BrojNaKopii < 1 Then Exit Sub

        Dim cmdLogo As SqlCommand
        Dim cmdNar As New SqlCommand
        Dim cmdSmetka As New SqlCommand
        cmdLogo = New SqlCommand

        Dim Adresa As String
        Dim FirmaAdresa As String
        Dim TipFont As String
        Dim DodPodat4 As String
        Dim AltKolic As String
        Dim DodPodat3 As String
        Dim PodatDok As String
        Dim Banka As String
        Dim DaliSodrziEd As String
        Dim Nar As String
        Dim VR As String
        Dim BrNar As String
        Dim CijaFPonuda As String
        Dim CustomPrn As String
        Dim ImeSoblek As String
        Dim PrikRamka As String
        Dim PrenDanok As String
        Dim Danocen As String
        Dim DatumDok As DateTime
        Dim DatumVal As String
        Dim Datum As String
        Dim DodTekst As String
        Dim FirmaTel As String
        Dim BrojPar1, BrojPar2 As Integer
        Dim DogovorBroj As String
        Dim FaktId As Integer
        Dim Toc200 As Decimal
        Dim FirmaDanBr As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim frmIzv As IzvPreglMater
        Dim IdentifBr As String
        Dim LogoID As Integer
        Dim NaslovPrIme As String
        Dim ImeOE As String
        Dim FirmaNaziv As String
        Dim Rok As Integer
        Dim ObjekNaNarac As String
        Dim IspratBroevi As String
        Dim IzrabNar As String
        Dim SifOper As String
        Dim PoslOrientacija As String
        Dim Kasa As Decimal
        Dim DodPodat5 As String
        Dim KasaPoDdv As Decimal
        Dim KojaSmetka As String
        Dim NaslovPrIme2 As String
        Dim Kontakt As String
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim LogoSpecForma As String
        Dim MatBr As String
        Dim PostaMesto As String
        Dim MestoIspor As String
        Dim Mesto As String
        Dim OSMesto As String
        Dim FirmaMesto As String
        Dim _BazaOrgEd As BazaOrgEd
        Dim _BazaTipDok As BazaTipDok
        Dim PrikFrakcii As String
        Dim NazivDok As String
        Dim SifNivo As String
        Dim PodatRab As String
        Dim PodatNar As String
        Dim OpisIspratnici As String
        Dim Opis As String
        Dim Nabavni As String
        Dim CustGreska As Greski
        Dim PrikPatnik As String
        Dim PlatPerDan As String
        Dim FraPodr As String
        Dim PrefixFri As String
        Dim SifraZaPren As String
        Dim DaPrikaz As String
        Dim PrikDanocenFakt As String
        Dim DaliObdavena As String
        Dim DodPodat2 As String
        Dim PrikKPod1Fakt As String
        Dim DodPodat1 As String
        Dim SoflPod As String
        Dim DodPodat6 As String
        Dim _Zemi As Zemi
        Dim Provizija As String
        Dim DaNarBrKomp As String
        Dim RokStr As String
        Dim PrikPecat As String
        Dim IdNivo As String
        Dim SifPrim As String
        Dim tCust As String
        Dim Uvoz As String
        Dim SifMest As String
        Dim SifObjekNarac As Integer
        Dim SifPatnik As String
        Dim ImePrevoz As String
        Dim SubjektPar As String
        Dim KojeSPNar As String
        Dim KojeSP As String
        ' Default report name; offer types below replace it with a name suffixed by CijaFPonuda.
        ' KojeSPNar and KojeSP hold the same line-item procedure: the first is set on the command,
        ' the second is given to the report form.
        Dim strCRForma As String = "crFaktPonuda"
        KojeSPNar = "sp_StavkiPoDok"
        KojeSP = "sp_StavkiPoDok"
        Dim NapisIznos As String
        Dim LogoPoz As String
        Dim ProcMarza As String
        Dim Smetka As String
        Dim Orientacija As String = "P"
        Dim PodatPromet As String
        Dim SpecFormaFakt As String
        Dim DodPodat7 As String
        Dim Spremil As String
        Dim ImeArtSt As String
        Dim SufixFri As String
        Dim FraPodrDok As String
        Dim DataRdrNar As SqlDataReader
        Dim FirmaMatBr, FirmaRed1, FirmaRed2, FirmaRed3, FirmaRed4, FirmaRed5, PodatFakt As String
        Dim TekstPosle As String = ""
        Dim TekstPred As String = ""
        Dim TelBroj As String
        Dim FirmaFax As String
        Dim SifraDok As String
        Dim Usluzna As String
        Dim BrojPar3, BrojPar4 As Integer
        Dim Danocen2 As String
        Dim _BazaPatnici As BazaPatnici

        NaslovPrIme2 = ""
        PodatDok = ""
        _BazaOrgEd = New BazaOrgEd()
        _BazaTipDok = New BazaTipDok()
        NaslovPrIme = ""
        Adresa = ""
        PostaMesto = ""
        ObjekNaNarac = ""
        BrNar = ""
        IspratBroevi = ""
        ProcMarza = ""
        Toc200 = 0
        DatumVal = ""
        SifraZaPren = ""
        FraPodr = "S"
        PrefixFri = ""
        Kasa = 0
        KasaPoDdv = 0
        PrikFrakcii = "N"
        ImeSoblek = "N"
        KojaSmetka = ""
        SifPatnik = ""
        PodatPromet = ""
        PoslOrientacija = "L"
        SoflPod = "N"
        PrikPecat = "N"
        TipFont = ""
        _Zemi = New Zemi()
        ' CustomPrn is read from configuration but not used again in this method.
        CustomPrn = ObjVoStr(Zemi.ZemiKonfig("CustomPrn"))
        PrenDanok = "N"
        SifMest = ""
        PrikRamka = "N"
        DaNarBrKomp = "N"
        IdNivo = ""
        SifPrim = ""
        DodTekst = ""
        ImeOE = ""
        SifOper = ""
        Danocen = ""
        Kontakt = ""
        Provizija = ""
        DaliObdavena = ""

        ' Several defaults set just above are passed here right after being set. DaliObdavena,
        ' left empty or set here, later decides whether @DajDobav is DBNull or a value.
        InicParamFaktOdKonfig(PoslOrientacija, SoflPod, "", PrikPecat, "", "", "", TipFont, "", PrikRamka, DodTekst, "", "", "", DaliObdavena)

        NapisIznos = ""
        Spremil = ""
        Nar = ""
        VR = ""
        PodatRab = ""
        PodatNar = ""
        Nabavni = "N"
        IzrabNar = ""
        Datum = ""
        IdentifBr = ""
        DogovorBroj = ""
        RokStr = ""
        TelBroj = ""
        Uvoz = ""
        SpecFormaFakt = ""
        DodPodat7 = ""
        Usluzna = "N"
        ImePrevoz = ""
        PlatPerDan = ""
        SifObjekNarac = 0
        SifNivo = ""
        LogoSpecForma = TekParam.ZemiStr("LogoSpecForma")
        PrikDanocenFakt = TekParam.ZemiStr("PrikDanocenFakt")
        PrikKPod1Fakt = TekParam.ZemiStr("PrikKPod1Fakt")
        MatBr = ""
        MestoIspor = ""
        OSMesto = ""
        Mesto = ""
        ImeArtSt = ""
        AltKolic = ""

        ' CijaFPonuda is the suffix appended to offer report names. If it is "A", Ponuda gives
        ' crFaktPonudaA and PonudaCena gives crFaktPonudaK_A.
        CijaFPonuda = TekParam.ZemiStr("CijaFPonuda").Trim

        ' Keys are trimmed so the empty checks and the numeric conversions below do not trip over
        ' padding spaces.
        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim

        DaliSodrziEd = TekParam.ZemiStr("Dali_SodrziEd")

        ' Splitting turns DaNarBrKomp to "D". A non-empty Dali_SodrziEd other than "D" then
        ' replaces that value, so a setting of "E" yields "E". Without splitting it stays "N".
        If DaliRazdrobi = DaNe.Da Then DaNarBrKomp = "D"

        If DaliRazdrobi = DaNe.Da AndAlso DaliSodrziEd <> "" AndAlso DaliSodrziEd <> "D" Then DaNarBrKomp = DaliSodrziEd

        ' Any missing key stops further work. Only a single-document call (PoOpseg False) shows a
        ' message; a range call ends silently, because the Else branch is skipped.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then

            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else

            ' Org-unit data is optional: if the lookup fails, Nabavni, ImeOE, Provizija and
            ' AltKolic keep their defaults and printing continues.
            If _BazaOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, CustGreska) Then
                Nabavni = _BazaOrgEd.Nabavni
                ImeOE = _BazaOrgEd.ImeOE
                Provizija = ObjVoStr(_BazaOrgEd.Rabati3)
                AltKolic = _BazaOrgEd.AltKolicDali
            End If
            ' An unknown document type ends the method without output, unlike the org unit.
            If Not _BazaTipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, CustGreska) Then Exit Sub
            tCust = _BazaTipDok.Sifra_Za
            ' Types whose Sifra_Za is "1" can only be printed with one of the three offer forms;
            ' any other form is refused with a message.
            If tCust = "1" Then
                If KojObrazec <> TipObrazec.Ponuda AndAlso KojObrazec <> TipObrazec.PonudaCena AndAlso KojObrazec <> TipObrazec.PonudaKolic Then
                    Msg.Por("NePriemnKalk")
                    Exit Sub
                End If
            End If

            ' Only offer forms change the report name here; other forms keep crFaktPonuda unless
            ' the header row turns it into crFakturBezKolic.
            If KojObrazec = TipObrazec.Ponuda Then
                strCRForma = "crFaktPonuda" & CijaFPonuda.Trim
            ElseIf KojObrazec = TipObrazec.PonudaCena Then
                strCRForma = "crFaktPonudaK_" & CijaFPonuda.Trim
                ImeArtSt = "C"
            ElseIf KojObrazec = TipObrazec.PonudaKolic Then
                strCRForma = "crFaktPonudaK_" & CijaFPonuda.Trim
                ImeArtSt = "K"
            End If

            FraPodr = ObjVoStr(TekParam.FraPodr)
            PrefixFri = TekParam.PrefixFri
            SufixFri = TekParam.SufixFri
            ' PrikFrakcii is set to "D" here, before the header is read, so the title taken
            ' further down comes from NaslovIspr.
            PrikFrakcii = "D"
            ImeSoblek = "D"

            With cmdNar
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokrSite"

                .Parameters.Clear()
                ' Convert.ToInt16 and ToInt32 throw on non-numeric text or values beyond the type
                ' range, so keys must be numeric strings within range.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            End With

            ' The reader is opened before the Try; the Finally closes it on every path through the
            ' header processing, including the early Return.
            DataRdrNar = cmdNar.ExecuteReader

            Try
            If DataRdrNar.Read Then

                Uvoz = ObjVoStr(DataRdrNar("Sifra_Kup"))
                Usluzna = ObjVoStr(DataRdrNar("Usluzna"))
                ' The DaliAvic parameter, when "D", forces Usluzna to "N", so the report without
                ' quantities is never chosen then.
                If TekParam.DaliAvic = "D" Then Usluzna = "N"
                If KojObrazec = TipObrazec.Faktura AndAlso Usluzna = "D" Then
                    strCRForma = "crFakturBezKolic"
                End If

                ' Carrier code and name are joined by two spaces. The result is never empty, so
                ' the carrier line added later depends on the trimmed value.
                ImePrevoz = ObjVoStr(DataRdrNar("Sifra_Prev"))
                ImePrevoz = ImePrevoz & "  " & ObjVoStr(DataRdrNar("ImePrev"))

                MestoIspor = ObjVoStr(DataRdrNar("MestoIsporaka"))

                ' A null Sifra_prim clears both SifPrim and IdNivo; both stored-procedure
                ' parameters later become DBNull together.
                If DataRdrNar("Sifra_prim") Is DBNull.Value Then
                    SifPrim = ""
                    IdNivo = ""
                Else
                    SifPrim = Convert.ToString(DataRdrNar("Sifra_prim"))
                    IdNivo = Convert.ToString(DataRdrNar("Imadodatna"))
                End If

                If PrikFrakcii = "N" Then
                    NazivDok = UCase(Convert.ToString(DataRdrNar("NaslovDok")))
                Else
                    NazivDok = UCase(Convert.ToString(DataRdrNar("NaslovIspr")))
                End If

                ' For these two report names the title is taken from the document type's
                ' NaslovPrIme instead of the header row.
                If strCRForma = "crFakturaJKOS_SR" OrElse strCRForma = "crFakturBezVredJKOS_SR" Then
                    NazivDok = UCase(_BazaTipDok.NaslovPrIme)
                End If

                Kasa = ObjVoDec(DataRdrNar("Kasa"))
                KasaPoDdv = ObjVoDec(DataRdrNar("KasaPoDDV"))
                KojaSmetka = ObjVoStr(DataRdrNar("KojaSmetka"))
                TekstPred = ObjVoStr(DataRdrNar("TekstPred"))
                TekstPosle = ObjVoStr(DataRdrNar("TekstPosle"))
                Spremil = ObjVoStr(DataRdrNar("Spremil"))
                ' Preparer, order number, made-by, payment level and carrier are collected into
                ' PodatRab and PodatNar as label-plus-value lines, each added only when its value
                ' is present.
                If Spremil.Trim <> "" Then PodatRab = resOpisi.GetStrRob("fa-spremil") & Spremil

                ' Order reference is built as OeNar-Nar/Broj, for example 2, 5 and 17 give
                ' "2-5/17". With all three empty it is "-/", which strips to "" in VR, so no order
                ' line is added.
                Nar = ObjVoStr(DataRdrNar("Sifra_OeNar")) & "-" & ObjVoStr(DataRdrNar("Sifra_Nar")) & "/" & ObjVoStr(DataRdrNar("Broj_Nar"))
                VR = Replace(Nar, "-", "")
                VR = Replace(VR, "/", "")
                If VR.Trim <> "" Then PodatNar = resOpisi.GetStrRob("fa-brnar") & Nar

                IzrabNar = ObjVoStr(DataRdrNar("Izrab_Nar"))

                If IzrabNar.Trim <> "" Then PodatNar = PodatNar & vbNewLine & resOpisi.GetStrRob("fa-izrab") & IzrabNar

                IdentifBr = ObjVoStr(DataRdrNar("Identif_Br")).Trim
                FaktId = ObjVoInt(DataRdrNar("DokrId"))

                SpecFormaFakt = ObjVoStr(DataRdrNar("Spec_Forma_Pec"))

                Opis = ObjVoStr(DataRdrNar("Opis"))
                OpisIspratnici = ObjVoStr(DataRdrNar("Opis_Ispratnici"))

                ' Tax number and registration number are prefixed with their labels only when
                ' present. MatBr also gets a leading space, which the "2" layout later trims away.
                Danocen = ObjVoStr(DataRdrNar("Danocen")).Trim

                If Danocen <> "" Then Danocen = resOpisi.GetStrRob("fa-danbr") & Danocen

                MatBr = ObjVoStr(DataRdrNar("MatBr")).Trim

                If MatBr <> "" Then MatBr = " " & resOpisi.GetStrRob("fa-matbr") & MatBr

                Kontakt = ObjVoStr(DataRdrNar("Kontakt")).Trim

                PlatPerDan = ObjVoStr(DataRdrNar("Plat_PerDan"))

                SifNivo = ObjVoStr(DataRdrNar("Sifra_Nivo")).Trim
                If SifNivo <> "" Then PodatNar = PodatNar & vbNewLine & resOpisi.GetStrRob("p-nacplak") & ":" & SifNivo & " " & ObjVoStr(DataRdrNar("ImeNivo")).Trim
                DogovorBroj = ObjVoStr(DataRdrNar("DogovorBroj"))

                ' Customer name lines: ImeKup first, with ImeKup2 on a new line when present. A
                ' blank ImeKup leaves NaslovPrIme empty, so a lone ImeKup2 starts with a line
                ' break that the final Trim removes.
                If Convert.ToString(DataRdrNar("ImeKup")).Trim <> "" Then NaslovPrIme = Convert.ToString(DataRdrNar("ImeKup")).Trim

                If ObjVoStr(DataRdrNar("ImeKup2")).Trim <> "" Then NaslovPrIme = NaslovPrIme & vbNewLine & ObjVoStr(DataRdrNar("ImeKup2")).Trim

                If Convert.ToString(DataRdrNar("Adresa")).Trim() <> "" Then
                    Adresa = Convert.ToString(DataRdrNar("Adresa"))
                End If

                If Convert.ToString(DataRdrNar("SMesto")).Trim() <> "" Then
                    Mesto = Convert.ToString(DataRdrNar("SMesto")).Trim
                End If

                ' Postal code and place are joined by two spaces and trimmed. "1000" and "Town"
                ' give "1000  Town"; an empty code gives just "Town".
                If Convert.ToString(DataRdrNar("Posta")).Trim <> "" Or Convert.ToString(DataRdrNar("SMesto")).Trim <> "" Then
                    PostaMesto = (Convert.ToString(DataRdrNar("Posta")).Trim & "  " & Convert.ToString(DataRdrNar("SMesto")).Trim).Trim()
                End If

                ' Delivery-object block: label, then "(code) name", then address and place, each
                ' on its own line when non-empty. Its place is also kept in OSMesto for the
                ' delivery-place fallback.
                If Not DataRdrNar("Sifra_Obj") Is DBNull.Value Then

                    SifObjekNarac = ObjVoInt(DataRdrNar("Sifra_Obj"))

                    ObjekNaNarac = resOpisi.GetStrRob("fa-ispor_na") & vbNewLine & "(" & Convert.ToString(DataRdrNar("Sifra_Obj")).Trim & ") " & Convert.ToString(DataRdrNar("ImeObj")).Trim
                    If Convert.ToString(DataRdrNar("OAdresa")).Trim <> "" Then ObjekNaNarac = ObjekNaNarac & vbNewLine & Convert.ToString(DataRdrNar("OAdresa")).Trim

                    If Convert.ToString(DataRdrNar("OSMesto")).Trim <> "" Then
                        ObjekNaNarac = ObjekNaNarac & vbNewLine & Convert.ToString(DataRdrNar("OSMesto")).Trim
                        OSMesto = Convert.ToString(DataRdrNar("OSMesto")).Trim
                    End If

                End If

                TelBroj = ObjVoStr(DataRdrNar("Telefon"))

                If Convert.ToString(DataRdrNar("Ispratnica")) <> "" Then
                    IspratBroevi = resOpisi.GetStrRob("fa-po") & Convert.ToString(DataRdrNar("Ispratnica")).Trim
                End If

                ' Due date is the document date plus Rok days, so Rok 15 prints the date fifteen
                ' days later. A null or non-numeric Rok makes Convert.ToInt16 throw.
                DatumDok = Convert.ToDateTime(DataRdrNar("Datum_Dok"))
                DatumVal = Format(DateAdd(DateInterval.Day, Convert.ToInt16(DataRdrNar("Rok")), DatumDok), "dd/MM/yyyy")
                Rok = ObjVoInt(DataRdrNar("Rok"))

                SifPatnik = ObjVoStr(DataRdrNar("Sifra_Pat")).Trim

                BrNar = resOpisi.GetStrRob("fa-br") & BrDok

                ProcMarza = Convert.ToString(DataRdrNar("Marza"))
                Toc200 = ObjVoDec(DataRdrNar("Toc200"))

                ' The amount in words uses the HR variant only when the report language is "HR";
                ' every other language uses the default one.
                If Zemi.JazikIzv = "HR" Then
                    NapisIznos = UnvFunkcii.IznosSoBukviHR(ObjVoDec(DataRdrNar("Toc200")))
                Else
                    NapisIznos = UnvFunkcii.IznosSoBukvi(ObjVoDec(DataRdrNar("Toc200")))
                End If

                RokStr = ObjVoStr(DataRdrNar("Rok"))

                ' Closing text supports two placeholders: %r becomes the payment term in days and
                ' %i the total amount.
                If TekstPosle <> "" Then
                    TekstPosle = Replace(TekstPosle, "%r", RokStr)
                    TekstPosle = Replace(TekstPosle, "%i", ObjVoStr(Toc200))
                End If

                SubjektPar = Convert.ToString(DataRdrNar("Sifra_za"))
                SifMest = Convert.ToString(DataRdrNar("Sifra_Mest"))
                SifOper = ObjVoStr(DataRdrNar("Sifra_Oper"))

                ' A non-empty location code is appended to the customer code as " #code", for
                ' example "4" gives " #4".
                If SifMest.Trim <> "" Then SifMest = " #" & SifMest
                PodatDok = resOpisi.GetStrRob("fa-povik_nabr") & Convert.ToString(DataRdrNar("Sifra_Kup")) & SifMest
                ' The header reader is closed here, inside the branch, before any other lookup on
                ' the same connection.
                DataRdrNar.Close()

                If SifraZaPren = "3" Then
                    If TekParam.ZemiStr("Prenosnica_PrenDanok") = "D" Then PrenDanok = "D" Else PrenDanok = "N"
                End If

                ' An offer without a Sifra_Kup, for a subject of type "3", swaps the customer
                ' heading for the org unit named by SifPrim, indented by spaces, and drops address
                ' and place. This reuses _BazaOrgEd; the values needed from the first lookup were
                ' already copied into locals.
                If Uvoz = "" AndAlso SubjektPar = "3" Then
                    If (KojObrazec = TipObrazec.Ponuda) Or (KojObrazec = TipObrazec.PonudaCena) Or (KojObrazec = TipObrazec.PonudaKolic) Then
                        With _BazaOrgEd
                            If .Podigni(SifPrim, PodigniOpcii.Postoecki, CustGreska) Then
                                NaslovPrIme = "             " & .Sifra_OE & " " & .ImeOE
                                Adresa = ""
                                PostaMesto = ""
                            End If
                        End With
                    End If
                End If

                ' The document type named by TipdBezImeKup prints no customer block at all.
                If SifTipDok.Trim() <> TekParam.TipdBezImeKup Then

                    ' Address and place get a leading line break only when present, so the joined
                    ' heading never has empty lines.
                    If Adresa.Trim() <> "" Then Adresa = vbNewLine & Adresa.Trim

                    If PostaMesto.Trim > "" Then PostaMesto = vbNewLine & PostaMesto.Trim

                    ' PrikDanocenFakt picks the extra line under the customer: "D" adds the tax
                    ' number and "M" adds the registration number. "2" puts both on one line, two
                    ' spaces apart, or whichever one exists. Any other value adds nothing.
                    If PrikDanocenFakt = "D" Then
                        NaslovPrIme2 = NaslovPrIme & Adresa & PostaMesto

                        If Danocen.Trim() <> "" Then
                            NaslovPrIme2 = NaslovPrIme2 & vbNewLine & Danocen
                        End If

                    ElseIf PrikDanocenFakt = "M" Then

                        NaslovPrIme2 = NaslovPrIme & Adresa & PostaMesto

                        If MatBr.Trim <> "" Then
                            NaslovPrIme2 = NaslovPrIme2 & vbNewLine & MatBr
                        End If

                    ElseIf PrikDanocenFakt = "2" Then
                        NaslovPrIme2 = NaslovPrIme & Adresa & PostaMesto
                        Danocen2 = ""
                        If Danocen.Trim() <> "" Then
                            Danocen2 = vbNewLine & Danocen.Trim
                        End If
                        If Danocen2 = "" Then
                            If MatBr.Trim <> "" Then
                                Danocen2 = vbNewLine & MatBr.Trim
                            End If
                        Else
                            If MatBr.Trim <> "" Then
                                Danocen2 = Danocen2 & "  " & MatBr.Trim
                            End If
                        End If
                        NaslovPrIme2 = NaslovPrIme2 & Danocen2
                    Else
                        NaslovPrIme2 = NaslovPrIme & Adresa & PostaMesto
                    End If
                Else
                    NaslovPrIme2 = ""
                End If

                ' Delivery place fallback: the row's MestoIsporaka, else the delivery object's
                ' place, else the customer's place. The result always gets a leading space to
                ' follow its label.
                If MestoIspor = "" AndAlso OSMesto <> "" Then
                    MestoIspor = " " & OSMesto
                ElseIf MestoIspor = "" AndAlso OSMesto = "" Then
                    MestoIspor = " " & Mesto
                Else
                    MestoIspor = " " & MestoIspor
                End If

                Datum = Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim

                If Datum.Trim <> "" Then PodatDok = PodatDok & vbNewLine & resOpisi.GetStrRob("fa-dat") & Datum

                ' The due date line is left out for both dispatch-note forms.
                If KojObrazec <> TipObrazec.IspratnicaBezVrednost And KojObrazec <> TipObrazec.IspratnicaSoVrednost AndAlso DatumVal.Trim <> "" Then
                    PodatDok = PodatDok & vbNewLine & resOpisi.GetStrRob("fa-dat_dosp") & DatumVal
                End If

                If IspratBroevi.Trim <> "" Then PodatDok = PodatDok & vbNewLine & IspratBroevi

            Else
                ' A document that is not found gives a message only for single-document calls; the
                ' method then returns without building a report.
                If PoOpseg = False Then Msg.Por("NemaDok")
                DataRdrNar.Close()
                Return
            End If
            Finally
                DataRdrNar.Close()
            End Try

            ' The same command object now targets the line-item procedure with the document keys
            ' plus filters; it is not executed here but handed to the report form.
            With cmdNar
                .CommandText = KojeSPNar

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                If SifPrim = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt16(SifPrim)))
                    .Parameters.Add(New SqlParameter("@Imadodatna", IdNivo))
                End If
                ' IIf evaluates both branches and returns Object, so empty strings become DBNull
                ' and the procedure receives null instead of "".
                .Parameters.Add(New SqlParameter("@DajDobav", IIf(DaliObdavena = "", DBNull.Value, DaliObdavena)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Uvoz = "", DBNull.Value, Uvoz)))
            End With

            ' "FA" selects which document's print settings NajdiPodZaDok looks up, together with
            ' the org unit and type.
            SifraDok = "FA"

            ' The firm header, font, coordinate, logo and extra-data variables passed here are not
            ' assigned anywhere else in this method before use, so the report's layout depends
            ' entirely on this call.
            NajdiPodZaDok(SifraDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), FirmaNaziv, FirmaAdresa, FirmaMesto, Smetka, Banka, FirmaTel, FirmaFax, _
                   FirmaDanBr, FirmaMatBr, FirmaRed1, FirmaRed2, FirmaRed3, FirmaRed4, FirmaRed5, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                   Koord1, Koord2, Koord3, LogoID, LogoPoz, DodPodat1, DodPodat2, DodPodat3, DodPodat4, DodPodat5, BrojPar1, BrojPar2, PodatFakt, _
                   Koord4, Koord5, Koord6, Koord7, PrikPatnik, DaPrikaz, BrojPar3, BrojPar4, DodPodat6, Koord8, DodPodat7, FraPodrDok, "", "", "", "")

            ' A document-level fraction setting, when present, overrides the global FraPodr from
            ' TekParam.
            If FraPodrDok <> "" Then FraPodr = FraPodrDok

            ' Salesperson line: PrikPatnik "D" shows code and name, "S" shows the code only. Other
            ' values, or an unknown salesperson, add nothing.
            If SifPatnik.Trim <> "" Then
                _BazaPatnici = New BazaPatnici()
                If _BazaPatnici.Podigni(SifPatnik, PodigniOpcii.Postoecki, CustGreska) Then
                    If PrikPatnik = "D" Then
                        PodatNar = PodatNar & vbNewLine & resOpisi.GetStrRob("fa-patnik") & SifPatnik & " " & _BazaPatnici.Ime
                    ElseIf PrikPatnik = "S" Then
                        PodatNar = PodatNar & vbNewLine & resOpisi.GetStrRob("fa-patnik") & SifPatnik
                    End If
                End If
            End If

            ' Turnover block: document date on the first line, delivery place on the second.
            PodatPromet = PodatPromet & resOpisi.GetStrRob("fa-dat_prom") & Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim
            PodatPromet = PodatPromet & vbNewLine & resOpisi.GetStrRob("mesto-ispor") & MestoIspor

            If ImePrevoz.Trim <> "" Then PodatRab = PodatRab & vbNewLine & resOpisi.GetStrRob("fa-prevoz") & ImePrevoz

            ' Without a KojaSmetka value, Smetka and Banka stay as they were after NajdiPodZaDok;
            ' with one, the account row from BankSmetki replaces both when found.
            If KojaSmetka.Trim <> "" Then
                With cmdSmetka
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", KojaSmetka))
                    .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))
                    DataRdrNar = .ExecuteReader
                    If DataRdrNar.Read Then
                        Smetka = resOpisi.GetStrRob("fa-ska_br") & Convert.ToString(DataRdrNar("Smetka")).Trim
                        Banka = Convert.ToString(DataRdrNar("Banka")).Trim
                    End If
                End With
                DataRdrNar.Close()
            End If

            ' The report form is created with the report name, line-item procedure name, title,
            ' customer heading and document block; the copy count and output target come from the
            ' parameters.
            frmIzv = New IzvPreglMater(strCRForma, KojeSP, NazivDok, NaslovPrIme2.Trim, PodatDok.Trim)
            frmIzv.KolkuKopii = BrojNaKopii
            frmIzv.Text = NazivDok
            frmIzv.OutPutNa = EkranPrinter
            frmIzv.Orientacija = Orientacija
            ' Line-item data source first, then the Logo subreport, then field values, display
            ' mode, fonts and coordinates, and finally Startuvaj.
            frmIzv.PostTekRep(cmdNar)

            ' LogoID is an Integer, so the concatenated WHERE clause holds only digits. The
            ' selected columns carry the logo picture and the per-logo display switches.
            With cmdLogo
                .Connection = cn
                .CommandTimeout = 50
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogoID
            End With
            frmIzv.PostSubReport(cmdLogo, "Logo")

            ' The field values handed over here are the text blocks assembled above, with trims
            ' applied to the order, margin, delivery-object and data blocks.
            frmIzv.Fakt(BrNar.Trim, ProcMarza.Trim, Toc200, ObjekNaNarac.Trim, FraPodr, Kasa, ImeSoblek, KojObrazec, FirmaNaziv, FirmaAdresa, FirmaMesto, _
                Smetka, Banka, FirmaTel, FirmaFax, FirmaDanBr, TekstPosle, FirmaRed1, FirmaRed2, FirmaRed3, FirmaRed4, FirmaRed5, KasaPoDdv, NapisIznos, _
                PodatPromet, PodatFakt, PodatRab.Trim, PodatNar.Trim, SoflPod, TekstPred, DaNarBrKomp, DaPrikaz, OpisIspratnici)
            ' ImeArtSt is "C" for the price offer, "K" for the quantity offer and empty for every
            ' other form.
            frmIzv.Prikazi(ImeArtSt)
            frmIzv.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, LogoPoz, _
                Koord4, Koord5, Koord6, Koord7, SoflPod, BrojPar3, BrojPar4, Koord8)
            frmIzv.Startuvaj()

            ' Only "E" and "G" show the form; for any other EkranPrinter value nothing more
            ' happens here after Startuvaj.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                frmIzv.Show()
            End If
        End If

    End Sub
#End Region

End Class
