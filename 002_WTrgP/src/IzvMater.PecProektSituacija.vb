' Prints two kinds of project documents from SQL Server data through the IzvPreglMater report
' viewer. PecProekt prints one order as an offer, contract, annex, construction book or situation,
' chosen by the order's subtype. PecSituacija prints an interim situation for a project, in a mode
' the user picks. Both follow the same order of steps: gather header data, look up layout settings
' with NajdiPodZaDok, build the report and post its main command, and stop if that yields an empty
' table. Only then do they attach the Logo subreport, pass header values, fonts and coordinates,
' and call Startuvaj. All commands run on the shared connection cn.
Imports System.Data.SqlClient

Partial Public Class IzvMater

#Region "IzvPechProekt"
    ''' <summary>
    ''' Reads the order header, then hands the item command and layout settings to a new report. The
    ''' three key strings are trimmed and then converted with Convert.ToInt16/ToInt32, so they must
    ''' be numeric: an empty string throws FormatException and a type such as "40000" overflows
    ''' Int16. When PoOpseg is True, a missing order exits without showing the "NemaDok" message.
    ''' </summary>
    Public Shared Sub PecProekt(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal TipNaracka As String, ByVal BrNaracka As String, ByVal PoOpseg As Boolean)
        Dim StomTermin As Boolean = True
        Dim CrNabNar, CrNabKup, TS, BrVrPlan, Dost, PPrOpis, MernaEd, DodNazNar, DatumIsp As String
        Dim Poc1, Poc2, BrPost, BrOsiguruvanje, BrParcela As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim LogoID As Integer
        Dim NazivOper, MestoTroskovi, SmetkaFra, KontakOsoba, Telefon1, MestoParice As String
        Dim DecKolic, DecCena As Integer
        Dim NazivPat, BrPass, Finansiranje, ElPosta As String
        Dim RedLeft, RedTop As Integer
        Dim FraPodrDok As String
        Dim BrKontrVaucher As String
        Dim SmetkaOE As String
        Dim Greska As Greski
        Dim Moment, VaziDo As Date
        Dim BrProekt As Integer
        Dim SifKupuvac, NazivTekRep, Spremil, SifNivo, TekString As String
        Dim DataRdr As SqlDataReader

        Dim Trs As SqlCommand = New SqlCommand
        Dim TrsStavki As SqlCommand = New SqlCommand
        Dim SqlKomBaz As SqlCommand = New SqlCommand
        Dim CrepStavki As String = "sp_StavkiPoStaPozic"
        Dim OznStavki As String = "P"
        Dim LogoKup As String = ""
        Dim ProektVaziDo As String = ""
        Dim NazivOrgEd As New BazaOrgEd
        Dim NazivTipNar As New BazaTipNar
        ' The CijProekt parameter supplies a suffix for the template name, so a setting of "X"
        ' selects "crProektPonudaX".
        Dim LogoCustom As String = TekParam.ZemiStr("CijProekt").Trim
        Dim CrepNar As String = "crProektPonuda" & LogoCustom
        Dim RabSoPar As String = " "
        Dim SifKup As String = ""
        Dim NazivKup As String = ""
        Dim Adresa1 As String = " "
        Dim PTTmest As String = " "
        Dim NazivObjekt As String = " "
        Dim ProektBr As String = " "
        Dim AdresaObjekt As String = " "
        Dim ToceniIznosMat As Decimal = 0
        Dim SemaSite As String = ""
        Dim FraPodr As String = "S"
        Dim Kasa As Decimal = 0
        Dim SifPat As String = ""
        Dim SifOper As String = ""
        Dim SifOpis As String = ""
        Dim AltNazivPos1 As String = ""
        Dim Smena As String = ""
        Dim DatumVnes As String = ""
        Dim LTel As String = ""
        Dim DaliProekt As String = "N"
        Dim Zemi As Zemi = New Zemi
        Dim TekstPosle As String = ""
        Dim TekstPred As String = ""
        Dim KojaSmetkaFra As String = ""
        Dim Usluzna As String = ""
        Dim VlIzl As String = "V"
        Dim SifObjekt As Integer = 0
        Dim OznakaObrazec As String = ""
        Dim VlIzlV As String = ""
        Dim VredPreneta As String = ""
        Dim TipDokumentPon As TipObrazec = TipObrazec.Ponuda
        Dim TipNarKup As String = ""
        Dim IznSoBukvi As String = ""
        Dim ZabelSOE As String = ""
        Dim ZabelNar As String = ""
        Dim DaliKolic As String = ""
        Dim DaliVredn As String = ""
        Dim ProektIme As String = ""
        Dim NazZabelBrProekt As String = ""
        Dim NazivKup2 As String = ""
        Dim SifKup2 As String = ""
        Dim Adresa2 As String = ""
        Dim PTTKup As String = ""
        ' ProcDDV receives 18 and 5 unless VazeckiStapkiZaDatum changes them for today's date.
        Dim StapkaDDV As Decimal = 18
        Dim StapkaDDVPov As Decimal = 5

        BazaDDVStapki.VazeckiStapkiZaDatum(Date.Today, StapkaDDV, StapkaDDVPov)

        SifOrgEd = SifOrgEd.Trim
        TipNaracka = TipNaracka.Trim
        BrNaracka = BrNaracka.Trim

        ' SmetkaOE stays unset when the unit lookup fails; it later stands in as the customer
        ' name. For example, unit "5" named "Centar" gives "5 Centar" followed by CRLF.
        If SifOrgEd <> "" Then
            If NazivOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                SmetkaOE = SifOrgEd & " " & NazivOrgEd.ImeOE.Trim & vbCrLf
            End If
        End If
        If TipNaracka <> "" Then
            If NazivTipNar.Podigni(TipNaracka, PodigniOpcii.Postoecki, Greska) Then
                DaliKolic = NazivTipNar.DaliKolic
                DaliVredn = NazivTipNar.DaliVredn
                TipNarKup = NazivTipNar.PodTipNar
            End If
        End If
        ' Q and E map to AneksDogovor, D to Dogovor and S to Situacija. G maps to GradeznaKniga
        ' and also swaps the template to crProektGradKniga. Any other subtype, including an empty
        ' one from a failed lookup, keeps Ponuda.
        If TipNarKup = "Q" Then
            TipDokumentPon = TipObrazec.AneksDogovor
        ElseIf TipNarKup = "D" Then
            TipDokumentPon = TipObrazec.Dogovor
        ElseIf TipNarKup = "E" Then
            TipDokumentPon = TipObrazec.AneksDogovor
        ElseIf TipNarKup = "G" Then
            TipDokumentPon = TipObrazec.GradeznaKniga
            CrepNar = "crProektGradKniga" & LogoCustom
        ElseIf TipNarKup = "S" Then
            TipDokumentPon = TipObrazec.Situacija
        End If

        ' The global value is only a default; a non-empty FraPodrDok from NajdiPodZaDok replaces
        ' it later.
        FraPodr = Konv.ObjVoStr(TekParam.FraPodr)

        TekString = "PP"

        With Trs
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniNaracSite"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
            ' The @Usluzna output is declared as Char(1) and seeded with "" so that the procedure
            ' can write a single character back.
            .Parameters.Add(New SqlParameter("@Usluzna", SqlDbType.Char, 1))
            .Parameters.Item("@Usluzna").Direction = ParameterDirection.Output
            .Parameters.Item("@Usluzna").Value = ""
            DataRdr = .ExecuteReader
            ' Only the first row is used; any further rows from sp_PodigniNaracSite are ignored.
            If DataRdr.Read Then
                SifKupuvac = Konv.ObjVoStr(DataRdr.Item("Sifra_Kup"))

                NazivTekRep = UCase(Convert.ToString(DataRdr.Item("Naslov")))

                If Convert.ToString(DataRdr.Item("Sifra_Kup")).Trim <> "" Then
                    SifKup = Convert.ToString(DataRdr.Item("Sifra_Kup")).Trim
                End If

                'Ako sifrata na kupuvac e prazna SOE e Kupuvac
                If SifKup.Trim <> "" Then
                    If Convert.ToString(DataRdr.Item("ImeKup")).Trim <> "" Then NazivKup = Convert.ToString(DataRdr.Item("ImeKup")).Trim
                Else : NazivKup = SmetkaOE
                End If

                If Convert.ToString(DataRdr.Item("Adresa")).Trim <> "" Then Adresa1 = Convert.ToString(DataRdr.Item("Adresa"))
                ' The postal code and place are joined with two spaces if either is non-empty;
                ' otherwise the single-space placeholder stays.
                If Convert.ToString(DataRdr.Item("Posta")).Trim <> "" Or Convert.ToString(DataRdr.Item("SMesto")).Trim <> "" Then
                    PTTmest = Convert.ToString(DataRdr.Item("Posta")) & "  " & Convert.ToString(DataRdr.Item("SMesto"))
                End If
                ' Without a delivery object, the phone number comes from the customer. With one,
                ' NazivObjekt becomes a three-line block (label plus name, address, place) and the
                ' object's phone is used instead.
                If DataRdr.Item("Sifra_Obj") Is DBNull.Value Then
                    LTel = Konv.ObjVoStr(DataRdr.Item("Telefon")).Trim
                Else
                    SifObjekt = Konv.ObjVoInt(DataRdr.Item("Sifra_Obj"))
                    NazivObjekt = modPrv.resOpisi.GetStrRob("fa-ispor_na") & Convert.ToString(DataRdr.Item("ImeObj")).Trim & vbCrLf
                    NazivObjekt = NazivObjekt & Convert.ToString(DataRdr.Item("OAdresa")).Trim & vbCrLf
                    NazivObjekt += Convert.ToString(DataRdr.Item("OSMesto")).Trim
                    LTel = Konv.ObjVoStr(DataRdr.Item("OTelefon")).Trim
                End If
                Moment = Convert.ToDateTime(DataRdr.Item("Datum_Nar"))
                ' The validity date is the order date plus Rok days, so day 10 with Rok 15 gives
                ' day 25.
                VaziDo = DateAdd(DateInterval.Day, Convert.ToInt16(DataRdr.Item("Rok")), Moment)
                ToceniIznosMat = Konv.ObjVoDec(DataRdr.Item("Toc200"))

                ' Amounts are spelled out in words by the Croatian routine when the report
                ' language is "HR", and by the default routine otherwise.
                If Zemi.JazikIzv = "HR" Then
                    IznSoBukvi = UnvFunkcii.IznosSoBukviHR(Konv.ObjVoDec(DataRdr.Item("Toc200")))
                Else
                    IznSoBukvi = UnvFunkcii.IznosSoBukvi(Konv.ObjVoDec(DataRdr.Item("Toc200")))
                End If

                Kasa = Konv.ObjVoDec(DataRdr.Item("Kasa"))
                Spremil = Konv.ObjVoStr(DataRdr.Item("Spremil"))
                SifOper = Konv.ObjVoStr(DataRdr.Item("Sifra_Oper"))
                SifPat = Konv.ObjVoStr(DataRdr.Item("Sifra_Pat"))
                SifNivo = Konv.ObjVoStr(DataRdr.Item("Sifra_Nivo"))

                SifOper = Konv.ObjVoStr(DataRdr.Item("Sifra_Oper"))
                SifPat = Konv.ObjVoStr(DataRdr.Item("Sifra_Pat"))
                SifOpis = Konv.ObjVoStr(DataRdr.Item("Sifra_Opiz"))
                If Spremil.Trim <> "" Then ZabelSOE = "Spremil: " & Spremil & vbCrLf
                Smena = Konv.ObjVoStr(DataRdr.Item("Smena")).Trim
                TekstPosle = Konv.ObjVoStr(DataRdr.Item("TekstPosle")).Trim
                TekstPred = Konv.ObjVoStr(DataRdr.Item("TekstPred")).Trim

                DatumVnes = Format(DataRdr.Item("Datum_Vnes"), "dd.MM.yyyy HH:mm")

                KojaSmetkaFra = Konv.ObjVoStr(DataRdr.Item("KojaSmetka"))
                VlIzl = Konv.ObjVoStr(DataRdr.Item("VlIzl"))
                OznakaObrazec = Konv.ObjVoStr(DataRdr.Item("Oznaka_Obrazec")).Trim

                BrProekt = Konv.ObjVoInt(DataRdr.Item("Broj_Proekt"))
                ProektIme = Konv.ObjVoStr(DataRdr.Item("Predmet")).Trim
                ProektBr = Konv.ObjVoStr(DataRdr.Item("Identif_Br")).Trim

                ' The second customer line becomes "code  name" (two spaces) when both are
                ' present. Its address and postal lines follow the same rules as the first
                ' customer's.
                If Convert.ToString(DataRdr.Item("Sifra_Kup2")).Trim <> "" Then
                    SifKup2 = Convert.ToString(DataRdr.Item("Sifra_Kup2")).Trim
                End If

                'Ako sifrata na kupuvac e prazna SOE e Kupuvac
                If SifKup2.Trim <> "" Then
                    If Convert.ToString(DataRdr.Item("ImeKup2")).Trim <> "" Then SifKup2 = SifKup2 & "  " & Convert.ToString(DataRdr.Item("ImeKup2")).Trim
                    If Convert.ToString(DataRdr.Item("AdresaKup2")).Trim <> "" Then Adresa2 = Convert.ToString(DataRdr.Item("AdresaKup2"))
                    If Convert.ToString(DataRdr.Item("PostaKup2")).Trim <> "" Or Convert.ToString(DataRdr.Item("SMestoKup2")).Trim <> "" Then
                        PTTKup = Convert.ToString(DataRdr.Item("PostaKup2")) & "  " & Convert.ToString(DataRdr.Item("SMestoKup2"))
                    End If
                End If

                ' For the order type configured as TipdBezImeKup, both customer blocks are
                ' blanked, so the printout carries no customer name or address.
                If TipNaracka.Trim <> TekParam.TipdBezImeKup Then
                    LogoKup = NazivKup & vbCrLf & Adresa1 & vbCrLf & PTTmest
                    NazivKup2 = SifKup2 & vbCrLf & Adresa2 & vbCrLf & PTTKup
                Else
                    LogoKup = ""
                    NazivKup2 = ""
                End If

                If AltNazivPos1.Trim <> "" Then
                    ZabelSOE = modPrv.resOpisi.GetStrRob("p-opis") & AltNazivPos1
                End If

                ' The validity line is added only when VlIzl is "I". The date line is appended
                ' afterwards regardless, so ProektVaziDo holds one or two lines.
                If Convert.ToString(DataRdr.Item("VlIzl")).Trim = "I" Then ProektVaziDo = ProektVaziDo & modPrv.resOpisi.GetStrRob("p-vazn_do") & Convert.ToString(Format(VaziDo, "dd/MM/yyyy")).Trim & vbCrLf

                ' The reader must be closed before reading @Usluzna, because ADO.NET fills output
                ' parameters only once the reader is closed. Closing it also frees the connection
                ' for the commands that follow.
                DataRdr.Close()
                Usluzna = Konv.ObjVoStr(Trs.Parameters.Item("@Usluzna").Value)
                ProektVaziDo = ProektVaziDo & modPrv.resOpisi.GetStrRob("fa-dat") & Format(Moment, "dd/MM/yyyy").Trim
                If SifNivo.Trim <> "" Then
                    ZabelNar = ZabelNar & SifNivo & vbCrLf
                End If
            Else
                ' When no header row exists, no report is built at all.
                If PoOpseg = False Then Msg.Por("NemaDok")
                DataRdr.Close()
                Exit Sub
            End If

            ' Trs is reused for the items. It keeps StoredProcedure mode and gets the same three
            ' keys, but it is not executed here: PostTekRep receives it below.
            .CommandText = CrepStavki
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
        End With

        ' Looks up document settings for kind TekString and the given unit and order type. The
        ' fonts, coordinates, LogoID, decimal places and FraPodrDok it passes back feed the report
        ' calls further down.
        NajdiPodZaDok(TekString, Convert.ToInt32(SifOrgEd), Convert.ToInt32(TipNaracka), CrNabNar, CrNabKup,
                      TS, BrVrPlan, Dost, PPrOpis, MernaEd, DodNazNar,
                      DatumIsp, Poc1, Poc2, BrPost, BrOsiguruvanje, BrParcela,
                      Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8,
                      Koord1, Koord2, Koord3, LogoID, NazivOper, MestoTroskovi, SmetkaFra, KontakOsoba, Telefon1, MestoParice,
                      DecKolic, DecCena, NazivPat, Koord4, Koord5, Koord6, Koord7, BrPass, Finansiranje,
                      RedLeft, RedTop, ElPosta, Koord8, "", FraPodrDok, "", "", "", "")

        If FraPodrDok <> "" Then
            FraPodr = FraPodrDok
        End If

        ' A project number of 0 means the order has no project, so NazZabelBrProekt stays empty
        ' for Prikazi.
        If BrProekt <> 0 Then
            NazZabelBrProekt = BazaProekt.ImeDaj(BrProekt.ToString)
        End If

        Dim EGlavenRepLogo As New IzvPreglMater(CrepNar, CrepStavki, NazivTekRep, LogoKup.Trim, ProektVaziDo.Trim)
        EGlavenRepLogo.Text = NazivTekRep
        EGlavenRepLogo.OutPutNa = EkranPrinter
        EGlavenRepLogo.Orientacija = OznStavki
        ' StomTermin is always True, so the check below exits whenever PostTekRep left the main
        ' table empty. In that case the logo, header and formatting steps are all skipped.
        EGlavenRepLogo.IzlezPriPrazen = True
        EGlavenRepLogo.PostTekRep(Trs)
        If EGlavenRepLogo.PraznaTabela = StomTermin Then
            Exit Sub
        End If

        With SqlKomBaz
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            ' LogoID is concatenated into the query text. It is an Integer, so if NajdiPodZaDok
            ' never set it, the query asks for LogoID=0.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi," _
                & " MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst, PrikTezina" _
                & " from Logo where LogoID=" & LogoID
        End With
        EGlavenRepLogo.PostSubReport(SqlKomBaz, "Logo")

        ' Kasa, the spelled-out total, the second customer block and the texts before and after
        ' the items all come from the header row read above.
        EGlavenRepLogo.Proekt(ProektBr, ProektIme, ToceniIznosMat, NazivObjekt, FraPodr, Kasa, OznakaObrazec, CrNabNar,
              CrNabKup, TS, BrVrPlan, Dost, PPrOpis, MernaEd, DodNazNar, TekstPosle,
              Poc1, Poc2, BrPost, BrOsiguruvanje, BrParcela,
              0, IznSoBukvi, NazivKup2, NazivPat, ZabelSOE, ZabelNar, BrKontrVaucher, TekstPred, DaliProekt, Finansiranje)
        EGlavenRepLogo.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3,
              NazivOper, Koord4, Koord5, Koord6, Koord7, "", RedLeft, RedTop, Koord8)
        EGlavenRepLogo.Prikazi(NazZabelBrProekt)

        ' The price and quantity flags come from the order type's DaliVredn and DaliKolic; both
        ' stay empty if the type lookup failed.
        EGlavenRepLogo.PrikCena(DaliVredn)
        EGlavenRepLogo.PrikKolic(DaliKolic)
        EGlavenRepLogo.PrikVredn("")
        EGlavenRepLogo.ProcDDV(StapkaDDV, StapkaDDVPov)
        EGlavenRepLogo.Startuvaj()
        ' The form is shown only for outputs "E" and "G"; for any other EkranPrinter value, output
        ' is left to Startuvaj and OutPutNa.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then EGlavenRepLogo.Show()
    End Sub
#End Region


#Region "IzvestajSituacija2vidovi"
    ''' <summary>
    ''' Prints a situation for a project in one of three modes, chosen in a dialog before any data
    ''' is read. BrProekt is converted with Konv.ObjVoInt, while BrSituacija is sent as text. A
    ''' separate summary procedure supplies the VAT-inclusive total and the situation date.
    ''' </summary>
    Public Shared Sub PecSituacija(ByVal EkranPrinter As String, ByVal BrProekt As String, ByVal BrSituacija As String)
        Dim StomTermin As Boolean = True
        Dim CrNabNar, CrNabKup, TS, BrVrPlan, Dost, PPrOpis, MernaEd, DodNazNar, DatumIsp As String
        Dim Poc1, Poc2, BrPost, BrOsiguruvanje, BrParcela As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim LogoID As Integer
        Dim NazivOper, MestoTroskovi, SmetkaFra, KontakOsoba, Telefon1, MestoParice As String
        Dim DecKolic, DecCena As Integer
        Dim NazivPat, BrPass, Finansiranje, ElPosta As String
        Dim RedLeft, RedTop As Integer
        Dim FraPodrDok As String
        Dim BrKontrVaucher As String
        Dim BrIzbor As Integer

        Dim Trs As SqlCommand = New SqlCommand
        Dim TrsPodatoci As SqlCommand = New SqlCommand
        Dim SqlKomBaz As SqlCommand = New SqlCommand
        Dim CrepStavki As String = "sp_Situacija_Pecatenje"
        Dim NaslovRep As String = "VREMENA SITUACIJA broj: "
        Dim Orient As String = "P"
        Dim LogoKup As String = ""
        Dim ProektVaziDo As String = ""
        Dim LogoCustom As String = TekParam.ZemiStr("CijProekt").Trim
        Dim CrepNar As String = "crProektSituacija" & LogoCustom
        Dim RabSoPar As String = " "
        Dim Adresa1 As String = " "
        Dim PTTmest As String = " "
        Dim NazivObjekt As String = " "
        Dim ProektBr As String = " "
        Dim AdresaObjekt As String = " "
        Dim ToceniIznosMat As Decimal = 0
        Dim SemaSite As String = ""
        Dim FraPodr As String = "S"
        Dim AltNazivPos1 As String = ""
        Dim Zemi As Zemi = New Zemi
        Dim TekstPosle As String = ""
        Dim TekstPred As String = ""
        Dim OznakaObrazec As String = ""
        Dim TipDokumentPon As TipObrazec = TipObrazec.Ponuda
        Dim IznSoBukvi As String = ""
        Dim ZabelSOE As String = ""
        Dim ZabelNar As String = ""
        Dim Iznos_So_DDV As Decimal = 0
        Dim Datum_Situacija As String = ""
        ' "D" is the mode used when the dialog is cancelled or option 0 is chosen.
        Dim Kumulativen As String = "D"

        FraPodr = Konv.ObjVoStr(TekParam.FraPodr)

        Dim TekString As String = "PP"

        ' Izbor1 starts as {0}, so the cumulative mode is preselected.
        Dim Izbor1() As Integer = {0}
        Dim Naslovi() As String = {modPrv.resTek.GetStrRob("kumul"), modPrv.resTek.GetStrRob("m-poedinecno"), modPrv.resTek.GetStrRob("poedi-i-kumul")}
        If Izbor.OpciiOpt("prazen", Naslovi, Izbor1) Then
            If Not Izbor1 Is Nothing Then
                BrIzbor = Izbor1.Length
                ' Each selected index is applied in order: 1 sets "N", and 2 sets "C" and switches
                ' to the crProektSituacija2 template. The last index decides the mode, but the
                ' template switch is never undone. For example, {2,1} ends with mode "N" on the
                ' Situacija2 template.
                For I As Integer = 0 To BrIzbor - 1
                    Select Case Izbor1(I)
                        Case 0

                        Case 1
                            Kumulativen = "N"
                        Case 2
                            Kumulativen = "C"
                            CrepNar = "crProektSituacija2" & LogoCustom
                    End Select
                Next
            End If
        End If

        With Trs
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = CrepStavki
            .Parameters.Clear()

            ' BrSituacija is passed as a String value, so SqlParameter infers NVarChar for it
            ' rather than a numeric type.
            .Parameters.Add(New SqlParameter("@Broj_Proekt", Konv.ObjVoInt(BrProekt)))
            .Parameters.Add(New SqlParameter("@Broj_Situacija", BrSituacija))

            .Parameters.Add(New SqlParameter("@Kumul", Kumulativen))
        End With

        ' Unit and order type are passed as 0 because a situation is not tied to a single order;
        ' only the "PP" document kind drives the lookup.
        NajdiPodZaDok(TekString, 0, 0, CrNabNar, CrNabKup,
                      TS, BrVrPlan, Dost, PPrOpis, MernaEd, DodNazNar,
                      DatumIsp, Poc1, Poc2, BrPost, BrOsiguruvanje, BrParcela,
                      Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8,
                      Koord1, Koord2, Koord3, LogoID, NazivOper, MestoTroskovi, SmetkaFra, KontakOsoba, Telefon1, MestoParice,
                      DecKolic, DecCena, NazivPat, Koord4, Koord5, Koord6, Koord7, BrPass, Finansiranje,
                      RedLeft, RedTop, ElPosta, Koord8, "", FraPodrDok, "", "", "", "")

        If FraPodrDok <> "" Then
            FraPodr = FraPodrDok
        End If

        ' LogoKup and ProektVaziDo are never filled in this method, so the report gets empty
        ' customer and validity text.
        Dim EGlavenRep As New IzvPreglMater(CrepNar, CrepStavki, NaslovRep, LogoKup.Trim, ProektVaziDo.Trim)
        EGlavenRep.Text = NaslovRep

        EGlavenRep.OutPutNa = EkranPrinter
        EGlavenRep.Orientacija = Orient
        EGlavenRep.IzlezPriPrazen = True

        EGlavenRep.PostTekRep(Trs)
        If EGlavenRep.PraznaTabela = StomTermin Then
            Exit Sub
        End If

        With SqlKomBaz
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi," _
                & " MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst, PrikTezina" _
                & " from Logo where LogoID=" & LogoID
        End With

        EGlavenRep.PostSubReport(SqlKomBaz, "Logo")

        ' The summary procedure is executed here to read its output values, and the same command
        ' object is then posted as a subreport.
        Dim SqlPodl As New SqlCommand

        With SqlPodl
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_Situacija_Pecatenje_Sum"

            .Parameters.Add(New SqlParameter("@Broj_Proekt", Konv.ObjVoInt(BrProekt)))
            .Parameters.Add(New SqlParameter("@Broj_Situacija", BrSituacija))

            ' The total comes back through a Decimal output parameter with scale 4, seeded with
            ' DBNull. The date output is seeded with today.
            .Parameters.Add(New SqlParameter("@Iznos_So_DDV", SqlDbType.Decimal))
            .Parameters.Item("@Iznos_So_DDV").Value = DBNull.Value
            .Parameters.Item("@Iznos_So_DDV").Scale = 4
            .Parameters.Item("@Iznos_So_DDV").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Datum_Situacija", SqlDbType.DateTime))
            .Parameters.Item("@Datum_Situacija").Value = Date.Today
            .Parameters.Item("@Datum_Situacija").Direction = ParameterDirection.Output

            .ExecuteNonQuery()
            Iznos_So_DDV = Konv.ObjVoDec(.Parameters.Item("@Iznos_So_DDV").Value)
            ' The situation date is reformatted to a dd.MM.yyyy string before being passed to
            ' Prikazi.
            Datum_Situacija = Format(Konv.ObjVoDate(.Parameters.Item("@Datum_Situacija").Value), "dd.MM.yyyy")
        End With

        EGlavenRep.PostSubReport(SqlPodl, "sp_Situacija_Pecatenje_Sum")

        ' The total is rounded to whole units before being spelled out. Math.Round defaults to
        ' rounding halves to even, so 1234.5 gives 1234 and 1235.5 gives 1236.
        IznSoBukvi = UnvFunkcii.IznosSoBukvi(Math.Round(Iznos_So_DDV, 0))

        ' The project name, Kasa, the second customer block and DaliProekt are passed empty or 0
        ' here, unlike in PecProekt.
        EGlavenRep.Proekt(ProektBr, "", ToceniIznosMat, NazivObjekt, FraPodr, 0, OznakaObrazec, CrNabNar,
              CrNabKup, TS, BrVrPlan, Dost, PPrOpis, MernaEd, DodNazNar, TekstPosle,
              Poc1, Poc2, BrPost, BrOsiguruvanje, BrParcela,
              0, IznSoBukvi, "", NazivPat, ZabelSOE, ZabelNar, BrKontrVaucher, TekstPred, "", Finansiranje)

        EGlavenRep.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3,
              NazivOper, Koord4, Koord5, Koord6, Koord7, "", RedLeft, RedTop, Koord8)

        ' Prikazi receives the situation date here, where PecProekt passes the project's name.
        EGlavenRep.Prikazi(Datum_Situacija)
        ' The chosen mode ("D", "N" or "C") goes to the report, which matches the @Kumul value
        ' already sent to the main procedure.
        EGlavenRep.Kumul(Kumulativen)
        EGlavenRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then EGlavenRep.Show()

    End Sub
#End Region

End Class
