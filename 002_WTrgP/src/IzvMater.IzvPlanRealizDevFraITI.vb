' Builds and opens reports. Each shared Sub turns its filter arguments into a stored-procedure
' SqlCommand on the shared connection cn and passes it to a report form, either IzvPreglMater or
' IzvPreglOpst, through PostTekRep. It then calls Startuvaj, and calls Show only when the output
' code is "E" or "G". Empty filter strings are usually sent as DBNull so the procedure gets SQL
' NULL. Timeouts come from TekOpc and settings from TekParam. DevFraITI also checks the document,
' posts a logo subreport and passes header data and formatting before starting the form.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine

Imports WTrgP.ModPrv

Partial Public Class IzvMater


    ''' <summary>
    ''' One stored procedure, sp_RealizacijaNaPlanCursor, serves two layouts. KojIzv = "P" selects
    ''' crPreglPlanGener in portrait. Any other value, including an empty string, keeps
    ''' crRealPlanGener in landscape "L". Only the layout name, title and orientation differ.
    ''' </summary>
    Public Shared Sub IzvPlanRealiz(ByVal EkranPrinter As String, _
                                   ByVal Sifra_Plan_Od As String, _
                                   ByVal Sifra_Plan_Do As String, _
                                   ByVal Datum_Od As DateTime, _
                                   ByVal Datum_Do As DateTime, _
                                   ByVal SiteDat As Boolean, _
                                   ByVal Sifra_Art_Od As String, _
                                   ByVal Sifra_Art_Do As String, _
                                   ByVal KojIzv As String)

        ' SoParametri is fixed at TRUE and is only compared with SiteDat. The date test for the
        ' parameters therefore gives the same result as the subtitle test on SiteDat = FALSE.
        Dim SoParametri As Boolean = TRUE, TekstZaFormula As String, SqlTekst As String
        Dim SqlKomanda As New SqlCommand
        Dim IzvFrm As IzvPreglMater
        Dim potpis As String
        Dim TekstRegularPrint As String
        Dim NazivSP As String, DodTitlNaKol1 As String, Naslov As String, DodatokNaslov As String
        Dim DodatokNaslov2 As String
        Dim TabelaRep As String, sOrientacija As String

        ' These are the defaults for the realization layout. The KojIzv = "P" branch below
        ' overrides the layout, title and orientation.
        NazivSP = "crRealPlanGener"
        SqlTekst = "sp_RealizacijaNaPlanCursor"
        Naslov = "IZVE[TAJ ZA REALIZACIJA NA GENERALEN PLAN"

        DodatokNaslov = ""
        TekstRegularPrint = ""
        sOrientacija = "L"

        If KojIzv = "P" Then 'Pregled na generalno planiranje
            sOrientacija = "P"
            NazivSP = "crPreglPlanGener"
            Naslov = "PREGLED NA GENERALNO PLANIRAWE"

        End If

        ' The subtitle and the date parameters both follow SiteDat. When dates apply, both are
        ' formatted as dd.MM.yyyy, with two-digit day and month separated by dots.
        If SiteDat = FALSE Then
            DodatokNaslov = "Datum od " & Datum_Od.ToString("dd.MM.yyyy") & " do " & _
                                            Datum_Do.ToString("dd.MM.yyyy")
        Else
            DodatokNaslov = "Za neograni~en period"
        End If

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = Data.CommandType.StoredProcedure
            .CommandText = SqlTekst
            ' Parameters are added by name, so their order here does not bind them to the
            ' procedure. Clearing first keeps a reused command from carrying stale values.
            .Parameters.Clear()

            ' An empty plan code is sent as DBNull rather than as an empty string. The procedure
            ' therefore receives NULL for that bound. The same rule applies to each code range
            ' below.
            If Sifra_Plan_Od = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Plan_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Plan_Od", Sifra_Plan_Od))
            End If

            If Sifra_Plan_Do = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Plan_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Plan_Do", Sifra_Plan_Do))
            End If

            ' When SiteDat is True, both dates go as NULL whatever Datum_Od and Datum_Do hold.
            ' This matches the unlimited-period subtitle set earlier.
            If SiteDat = SoParametri Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
                .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            End If
            If Sifra_Art_Od = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", Sifra_Art_Od))
            End If
            If Sifra_Art_Do = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Sifra_Art_Do))
            End If
        End With        'so SqlKomanda do

        ' The form gets the layout name, procedure name, title and subtitle. TekstRegularPrint is
        ' always empty here.
        IzvFrm = New IzvPreglMater(NazivSP, SqlTekst, Naslov, DodatokNaslov, TekstRegularPrint)
        IzvFrm.Text = Naslov
        IzvFrm.Orientacija = sOrientacija
        IzvFrm.OutPutNa = EkranPrinter

        ' The command and the form properties are all set before Startuvaj. Any other output code
        ' starts the form without calling Show.
        IzvFrm.PostTekRep(SqlKomanda)
        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If

    End Sub


    ''' <summary>
    ''' Validates the org unit, document number and document type, and refuses types whose Sifra_Za
    ''' is not "1". It then picks the spec procedure by Varijanta and gathers header data through
    ''' NajdiPodZaDok. Finally it configures one form with the main data command, a Logo subreport,
    ''' the header texts from DevFakt and the fonts and coordinates from FormatFaktLogo.
    ''' </summary>
    Public Shared Sub DevFraITI(ByVal EkranPrinter As String, _
                                    ByVal SifOrgEd As String, _
                                    ByVal SifraDok As String, _
                                    ByVal BrDok As String, _
                                    ByVal Varijanta As String)

        ' SqlKomanda carries the spec-document procedure. SqlKomanda2 reads one row from Logo for
        ' the subreport.
        Dim SqlKomanda As New SqlCommand, _
               SqlKomanda1 As New SqlCommand, _
               SqlKomanda2 As New SqlCommand

        Dim TekstOdDoPravno, Tekst1, OpisDB2, adresa, JazBlok, ObjDobiv, DatDocSt, BrZadolz, KodValuta, MestoDatum As String
        Dim CenaVoDev, DevizVidiDodVedraZagl, DevizVidiDodVedraVoSpecDok, IznosZaPlakjanje, TekstBroj, FormNab, TekstPredmetZad As String
        Dim ISOdobrenie, ISCisFaza, TekstSpecProizv, VIdIzv, DaliVoIzjava, DodDokum, OpisDB As String
        Dim Samo_BrDok, KojaFirma, CijaDevFakt, DevIzjava, DevIzjava2, DevCertif, DevDeklaracija, DevIzjavaGrpBy As String
        Dim NazivSp, SpecDok, sOrientacija, TekstPredmet, TekstPostLin, NazivRab, NazivDok, Sifra_Za, TipDok, Platil As String
        Dim TekstDogovor, DodadniTekstovi, DogCena, Valuta, SifraDenar, OznValuta, KontText, KolLin As String
        Dim PonudbaBroj, Komintent, TekstSpecDok, NazivPartner, adresaPartner, mestoPartner, DatDok, DatDospecDoc, TehPrijem As String
        Dim Pakuv, ModelColor, RepGrupa, KrajTekstPredmet, BrPartija, AltSifArt, Kontakt, Brojki, IznosSoBukvi, IznosSoDDV, OpisOdstap As String
        Dim TekstSubGore, TekstSubDolu, OpisPorac, AdresaObj, TekstNaVrska, ZacKr, TrosTekst As String
        Dim VidiKont, VidiDatRok, KontrBr, SerBr, Grupa, TekstSub, TekstSub1, TekstSub2 As String
        Dim TipLogo, DecKolic, DecCena, VisMemoGore, VisMemoDolu As Integer
        Dim KurX As Decimal
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim bzKomint As BazaKomint
        Dim bzOE As BazaOrgEd
        Dim bzTipDok As BazaTipDok
        Dim Greska As Greski

        Dim IzvFrm As IzvPreglMater

        NazivSp = "crDevFakturaITI"
        SpecDok = "sp_PecSpecDok_IC1"
        sOrientacija = "P"
        TekstPredmet = ""
        TekstPostLin = ""
        bzOE = New BazaOrgEd
        bzTipDok = New BazaTipDok
        Tekst1 = ""
        OpisDB2 = ""
        TekstOdDoPravno = ""
        adresa = ""
        JazBlok = ""
        ' TekstDogovor and DodadniTekstovi start as a single space rather than empty. Valuta is
        ' fixed at "EUR". These initial values are what DevFakt later receives unless something
        ' changes them.
        DodadniTekstovi = " "
        TekstDogovor = " "
        ObjDobiv = ""
        DogCena = ""
        DatDocSt = ""
        BrZadolz = ""
        OznValuta = ""
        KontText = ""
        Valuta = "EUR"
        KodValuta = ""
        ' Settings are read from TekParam by key and trimmed. Samo_BrDok is the one setting read
        ' without trimming.
        SifraDenar = TekParam.ZemiStr("SifraDenar").Trim()
        MestoDatum = ""
        NazivDok = ""
        CenaVoDev = ""
        DevizVidiDodVedraZagl = ""
        DevizVidiDodVedraVoSpecDok = ""
        IznosZaPlakjanje = ""
        TekstBroj = "No "

        Samo_BrDok = TekParam.ZemiStr("Samo_BrDok")
        KojaFirma = TekParam.KojaFirma.Trim()
        CijaDevFakt = TekParam.ZemiStr("CijaDevFakt").Trim()
        DevIzjava = TekParam.ZemiStr("DevIzjavaTekst").Trim()
        DevIzjava2 = TekParam.ZemiStr("DevIzjavaTekst2").Trim()
        DevCertif = TekParam.ZemiStr("DevQualCert").Trim()
        DevDeklaracija = TekParam.ZemiStr("DevDeklTekst").Trim()
        DevIzjavaGrpBy = TekParam.ZemiStr("DevIzjGrpBy").Trim()

        KurX = 0

        Platil = "D"
        FormNab = ""
        TekstPredmetZad = ""
        ISOdobrenie = ""
        ISCisFaza = ""
        TekstSpecProizv = ""
        VIdIzv = "K"
        TipDok = "FA"
        TekstSub = ""
        KolLin = ""
        TekstNaVrska = ""
        TrosTekst = ""
        DaliVoIzjava = TekParam.ZemiStr("dalivoizjava").Trim()
        DodDokum = TekParam.ZemiStr("dopdok_devfakt").Trim()
        OpisDB = ""
        bzKomint = New BazaKomint

        ' Trimming before the check means an org unit or number made only of spaces counts as
        ' missing. SifraDok is checked as given, without trimming.
        SifOrgEd = SifOrgEd.Trim()
        BrDok = BrDok.Trim()


        ' If any of the three keys is missing, a message is shown by key and no command or form is
        ' built.
        If SifOrgEd = "" Or BrDok = "" Or SifraDok = "" Then
            Msg.Por("MoraOrgSifBrDok")
            Exit Sub
        End If

        ' KolLin takes AltKolicDali only if the org unit loads. Otherwise it stays an empty
        ' string.
        With bzOE
            If .Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                KolLin = .AltKolicDali
            End If
        End With

        ' If the document type fails to load, Sifra_Za stays Nothing. VB compares Nothing as an
        ' empty string, so the test below is True and the Sub exits with NePriemnKalk.
        If bzTipDok.Podigni(SifraDok, PodigniOpcii.Postoecki, Greska) Then
            NazivDok = bzTipDok.ImeDok
            Sifra_Za = bzTipDok.Sifra_Za
        End If

        If Sifra_Za <> "1" Then
            Msg.Por("NePriemnKalk")
            Exit Sub
        End If

        ' Only Varijanta = "2" switches to sp_PecSpecDok_IC2. Every other value keeps
        ' sp_PecSpecDok_IC1.
        If Varijanta = "2" Then
            SpecDok = "sp_PecSpecDok_IC2"
        End If

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = Data.CommandType.StoredProcedure
            .CommandText = SpecDok

            .Parameters.Clear()
            ' These conversions throw on non-numeric text. The org unit must also fit Int16, so a
            ' value above 32767 fails here even though NajdiPodZaDok below converts the same text
            ' to Int32.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))

            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))

        End With

        ' TipDok is "FA" for this call. The variables passed here are the ones later handed to
        ' DevFakt and FormatFaktLogo, and TipLogo selects the Logo row at 261.
        NajdiPodZaDok(TipDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifraDok), PonudbaBroj, Komintent, TekstSpecDok, NazivPartner, _
                      adresaPartner, mestoPartner, DatDok, DatDospecDoc, TehPrijem, Pakuv, ModelColor, RepGrupa, KrajTekstPredmet, BrPartija, _
                      Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, _
                      TipLogo, AltSifArt, Kontakt, Brojki, IznosSoBukvi, IznosSoDDV, OpisOdstap, DecKolic, DecCena, TekstSubGore, _
                      Koord4, Koord5, Koord6, Koord7, TekstSubDolu, OpisPorac, VisMemoGore, VisMemoDolu, AdresaObj, Koord8, _
                      "", TekstNaVrska, ZacKr, "", TrosTekst, "")

        NazivRab = "DEVIZNA FAKTURA"

        ' The title is fixed as "DEVIZNA FAKTURA". TekstPredmet and TekstPostLin are still empty,
        ' so trimming them yields empty strings. Only one copy is requested through KolkuKopii.
        IzvFrm = New IzvPreglMater(NazivSp, "sp_DevFaktITI", NazivRab, TekstPredmet.Trim(), TekstPostLin.Trim())

        IzvFrm.KolkuKopii = 1

        IzvFrm.Text = NazivRab
        IzvFrm.OutPutNa = EkranPrinter
        IzvFrm.Orientacija = sOrientacija

        ' The main command is posted first, then the Logo subreport, header data and formatting,
        ' and Startuvaj comes last.
        IzvFrm.PostTekRep(SqlKomanda)

        With SqlKomanda2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            ' No CommandType is set, so this runs as plain text. The integer TipLogo is
            ' concatenated into the query, so a value of 3 gives "where LogoID=3". The result is
            ' posted under the subreport name "Logo".
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst from Logo where LogoID=" & TipLogo
        End With        'so SqlKomanda2 do

        IzvFrm.PostSubReport(SqlKomanda2, "Logo")

        ' KurX is always 0 here. OznValuta and KontText go as the empty strings set at the start.
        IzvFrm.DevFakt(TekstDogovor, DodadniTekstovi, DogCena, Valuta, PonudbaBroj, Komintent, TekstSpecDok, NazivPartner, adresaPartner, _
                       mestoPartner, DatDok, DatDospecDoc, OznValuta, Pakuv, ModelColor, RepGrupa, KrajTekstPredmet, BrPartija, _
                       VidiKont, VidiDatRok, KontrBr, SerBr, Grupa, TekstSub, TekstSub1, TekstSubGore, KontText, KurX, OpisPorac, TekstSub2, KolLin)

        ' The fonts and coordinates from NajdiPodZaDok go here together with the memo heights. An
        ' empty string fills one argument position.
        IzvFrm.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                            Koord1, Koord2, Koord3, AltSifArt, Koord4, Koord5, Koord6, Koord7, _
                            "", VisMemoGore, VisMemoDolu, Koord8)

        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Sends both dates on every call. Sifra_Pat is handled differently from the other reports:
    ''' when it is empty the parameter is not added at all, so the procedure's own default applies
    ''' instead of an explicit NULL.
    ''' </summary>
    Public Shared Sub PreglNeskeniraniFriz(ByVal EkranPrinter As String, ByVal Datum_Od As DateTime, _
                                     ByVal Datum_Do As DateTime, ByVal Sifra_Pat As String)

        Dim SqlTekst As String
        Dim SqlKomanda As New SqlCommand
        Dim IzvFrm As IzvPreglOpst
        Dim TekstRegularPrint As String
        Dim NazivSP As String, DodTitlNaKol1 As String, Naslov As String, DodatokNaslov As String
        Dim DodatokNaslov2 As String

        NazivSP = "crNemaTakov"
        SqlTekst = "sp_NeskeniraniProdMest"
        Naslov = "PREGLED NA NESKENIRANI FRI@IDERI"

        DodatokNaslov = ""
        TekstRegularPrint = ""

        ' The date subtitle is always built, because the date range has no unlimited option here.
        DodatokNaslov = "Datum od " & Datum_Od.ToString("dd.MM.yyyy") & " do " & _
                                        Datum_Do.ToString("dd.MM.yyyy")

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = Data.CommandType.StoredProcedure
            .CommandText = SqlTekst
            .Parameters.Clear()
            ' Parameters.Add(name, value) infers the SQL type from the DateTime value.
            .Parameters.Add("@Datum_Od", Datum_Od)
            .Parameters.Add("@Datum_Do", Datum_Do)
            If Sifra_Pat <> "" Then
                ' Only a non-empty Sifra_Pat is converted through Konv.ObjVoInt and sent.
                .Parameters.Add("@Sifra_Pat", Konv.ObjVoInt(Sifra_Pat))
            End If
        End With        'so SqlKomanda do

        IzvFrm = New IzvPreglOpst(NazivSP, SqlTekst, Naslov, DodatokNaslov, TekstRegularPrint)
        IzvFrm.Text = Naslov
        IzvFrm.OutPutNa = EkranPrinter

        IzvFrm.PostTekRep(SqlKomanda)
        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs a two-parameter date-range procedure with the shared crNemaTakov layout name. The
    ''' subtitle uses the form "Period: dd.MM.yyyy - dd.MM.yyyy" instead of the "Datum od ... do
    ''' ..." wording.
    ''' </summary>
    Public Shared Sub PreglProdazbaLorreto(ByVal EkranPrinter As String, ByVal Datum_Od As DateTime, _
                                     ByVal Datum_Do As DateTime)

        Dim SqlTekst As String
        Dim SqlKomanda As New SqlCommand
        Dim IzvFrm As IzvPreglOpst
        Dim TekstRegularPrint As String
        Dim NazivSP As String, DodTitlNaKol1 As String, Naslov As String, DodatokNaslov As String
        Dim DodatokNaslov2 As String

        NazivSP = "crNemaTakov"
        SqlTekst = "sp_PodigniFakturi_LorreRen_Excel"
        Naslov = "PREGLED NA PODATOCI ZA PRODA@BA"

        DodatokNaslov = ""
        TekstRegularPrint = ""

        DodatokNaslov = "Period: " & Datum_Od.ToString("dd.MM.yyyy") & " - " & _
                                        Datum_Do.ToString("dd.MM.yyyy")

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = Data.CommandType.StoredProcedure
            .CommandText = SqlTekst
            .Parameters.Clear()
            .Parameters.Add("@Datum_Od", Datum_Od)
            .Parameters.Add("@Datum_Do", Datum_Do)
        End With        'so SqlKomanda do

        IzvFrm = New IzvPreglOpst(NazivSP, SqlTekst, Naslov, DodatokNaslov, TekstRegularPrint)
        IzvFrm.Text = Naslov
        IzvFrm.OutPutNa = EkranPrinter

        IzvFrm.PostTekRep(SqlKomanda)
        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Any filter may be left open: an empty Sifra_Oe, an empty Godina or Mesec = 0 becomes NULL.
    ''' For example, Godina "" with Mesec 0 sends NULL for both. The subtitle stays empty, and this
    ''' report uses TimeOutGolem rather than TimeOutStd.
    ''' </summary>
    Public Shared Sub PreglProdKomFond(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, _
                                   ByVal Godina As String, ByVal Mesec As Integer)

        Dim SqlTekst As String
        Dim SqlKomanda As New SqlCommand
        Dim IzvFrm As IzvPreglOpst
        Dim TekstRegularPrint As String
        Dim NazivSP As String, DodTitlNaKol1 As String, Naslov As String, DodatokNaslov As String
        Dim DodatokNaslov2 As String

        NazivSP = "spnajama"
        SqlTekst = "sp_Apteki_Prodazba_Fond_Komerc"
        Naslov = "PREGLED NA POTRO[UVA`KA NA LEKOVI"

        DodatokNaslov = ""
        TekstRegularPrint = ""

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlTekst
            ' IIf is a function, so both branches are evaluated. Konv.ObjVoInt(Sifra_Oe) runs even
            ' when Sifra_Oe is empty, and its result is then discarded. IIf returns Object, so the
            ' parameter type comes from the chosen value, either DBNull or the converted number.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlParameter("@Godina", IIf(Godina = "", DBNull.Value, Konv.ObjVoInt(Godina))))
            ' Month 0 stands for no month filter. Any other integer is sent unchanged, without a
            ' range check.
            .Parameters.Add(New SqlParameter("@Mesec", IIf(Mesec = 0, DBNull.Value, Mesec)))
        End With        'so SqlKomanda do


        IzvFrm = New IzvPreglOpst(NazivSP, SqlTekst, Naslov, DodatokNaslov, TekstRegularPrint)
        IzvFrm.Text = Naslov
        IzvFrm.OutPutNa = EkranPrinter

        IzvFrm.PostTekRep(SqlKomanda)
        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If

    End Sub

    ''' <summary>
    ''' The date is required. It always goes through Konv.ObjVoDate with no NULL mapping. Every
    ''' other filter becomes NULL when empty.
    ''' </summary>
    Public Shared Sub PreglZalAltKol(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, _
                                     ByVal Datum As String, ByVal Komint As String, _
                                     ByVal Grupa As String, ByVal Podgrupa As String, _
                                     ByVal ArtOd As String, ByVal ArtDo As String, _
                                     ByVal Podr As String, ByVal KSer As String)

        Dim SqlTekst As String
        Dim SqlKomanda As New SqlCommand
        Dim IzvFrm As IzvPreglOpst
        Dim TekstRegularPrint As String
        Dim NazivSP As String, DodTitlNaKol1 As String, Naslov As String, DodatokNaslov As String
        Dim DodatokNaslov2 As String

        NazivSP = "crZalihaAltKolic"
        SqlTekst = "sp_zalihaAltKolic"
        Naslov = "ZALIHA PO ALTERNATIVNA KOLI~INA"

        DodatokNaslov = ""
        TekstRegularPrint = ""

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlTekst
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            ' The string Datum is converted by Konv.ObjVoDate, so what an empty or malformed date
            ' becomes depends on that helper.
            .Parameters.Add(New SqlParameter("@Datum_Dok", Konv.ObjVoDate(Datum)))
            ' Article, partner, group, subgroup, Podr and KSer codes are sent as strings. Only
            ' Sifra_Oe is converted to an integer.
            .Parameters.Add(New SqlParameter("@Sifra_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Komint = "", DBNull.Value, Komint)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgrupa = "", DBNull.Value, Podgrupa)))
            .Parameters.Add(New SqlParameter("@Tip_Podr", IIf(Podr = "", DBNull.Value, Podr)))
            .Parameters.Add(New SqlParameter("@KontrSer", IIf(KSer = "", DBNull.Value, KSer)))

        End With        'so SqlKomanda do


        IzvFrm = New IzvPreglOpst(NazivSP, SqlTekst, Naslov, DodatokNaslov, TekstRegularPrint)
        IzvFrm.Text = Naslov
        IzvFrm.OutPutNa = EkranPrinter

        IzvFrm.PostTekRep(SqlKomanda)
        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Sifra_Oe, Sifra_Div and Sifra_TrosM are converted to integers when given, while GrOrg stays
    ''' a string. Each one becomes NULL when empty. Both dates are always sent.
    ''' </summary>
    Public Shared Sub IzvVrstiTros(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, _
                                    ByVal GrOrg As String, ByVal Sifra_Div As String, ByVal Sifra_TrosM As String, _
                                     ByVal Datum_Od As DateTime, ByVal Datum_Do As DateTime)

        Dim SqlTekst As String
        Dim SqlKomanda As New SqlCommand
        Dim IzvFrm As IzvPreglOpst
        Dim TekstRegularPrint As String
        Dim NazivSP As String, DodTitlNaKol1 As String, Naslov As String, DodatokNaslov As String
        Dim DodatokNaslov2 As String

        NazivSP = "crVrstiNaTrosok"
        SqlTekst = "sp_Zemj_IzvPoVrstiNaTrosok"
        Naslov = "SINTET PO VRSTI NA TRO[OK"
        DodatokNaslov = ""
        ' The period text is built from the resource strings "od" and "do" instead of fixed words.
        ' It goes into DodatokNaslov2, while DodatokNaslov stays empty.
        DodatokNaslov2 = resTek.GetStrRob("od") & " " & _
                            Datum_Od.ToString("dd.MM.yyyy") & " " & _
                            resTek.GetStrRob("do") & " " & _
                            Datum_Do.ToString("dd.MM.yyyy")

        With SqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlTekst
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlParameter("@GrOrg", IIf(GrOrg = "", DBNull.Value, GrOrg)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Sifra_Div = "", DBNull.Value, Konv.ObjVoInt(Sifra_Div))))
            .Parameters.Add(New SqlParameter("@Sifra_TrosM", IIf(Sifra_TrosM = "", DBNull.Value, Konv.ObjVoInt(Sifra_TrosM))))
            .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
        End With

        ' Here the fifth constructor argument carries the period text, where the other reports
        ' pass an empty TekstRegularPrint. The fourth argument, DodatokNaslov, is empty.
        IzvFrm = New IzvPreglOpst(NazivSP, SqlTekst, Naslov, DodatokNaslov, DodatokNaslov2)
        IzvFrm.Text = Naslov
        IzvFrm.OutPutNa = EkranPrinter

        IzvFrm.PostTekRep(SqlKomanda)
        IzvFrm.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvFrm.Show()
        End If


    End Sub

End Class
