' Builds and opens a set of report screens, each by the same sequence of steps. First the caller's
' filter arguments are turned into two header texts, wCrtPar for the criteria and Vrski for the
' extra filters. Then a stored procedure name is chosen and a SqlCommand is filled with its
' parameters. The procedure name, the upper-cased resource title and both trimmed headers go into
' a new IzvPreglDM5, which receives the command through PostTekRep before Startuvaj is called.
' Optional filters are either sent as DBNull or left off the command, depending on the parameter.
Imports System.Data.SqlClient

Partial Public Class IzvDM5
#Region "Pregled Org Dm5"

    ''' <summary>
    ''' Every date arrives here as text and goes through Konv.ObjVoDate, both for the header and for
    ''' the parameters; an empty string means that bound is not set.
    ''' </summary>
    Public Shared Sub MaticOrgDM5(ByVal EkranPrinter As String, ByVal DatPocOd As String, ByVal DatPocDo As String, ByVal DatKrOd As String, ByVal DatKrDo As String, ByVal OrgEd As String, ByVal KoiOE As String)
        Dim prm As New SqlCommand
        Dim IzvestajSpravka As IzvPreglDM5
        Dim wCrtPar, wCrtNem, Naslov, Vrski As String
        Dim Rez As Greski
        Const NazivSP As String = "sp_PreglOrg_DM5", NazivDataSet As String = "crNemaTakov"
        Naslov = resOpisi.GetStrRob("rt-pregl-org-dm5").ToUpper
        Vrski = ""
        wCrtPar = ""
        ' The opening-date line is built only when DatPocOd is filled, but it also prints
        ' DatPocDo, so the two are expected together.
        If DatPocOd <> "" Then wCrtPar = resOpisi.GetStrRob("dat-otv") & CType(Konv.ObjVoDate(DatPocOd), String) & _
        resOpisi.GetStrRob("p-do") & CType(Konv.ObjVoDate(DatPocDo), String)
        ' The closing-date line starts with a newline, so with only closing dates wCrtPar begins
        ' with a newline; the Trim at construction removes it.
        If DatKrOd <> "" Then wCrtPar = wCrtPar & _
            ControlChars.NewLine & _
        resOpisi.GetStrRob("dat-zatv") & CType(Konv.ObjVoDate(DatKrOd), String) & _
        resOpisi.GetStrRob("p-do") & CType(Konv.ObjVoDate(DatKrDo), String)
        If OrgEd <> "" Then
            Dim bOrgEd As New BazaOrgEd
            ' If Podigni cannot load the org unit, the header gets no org line, but the code is
            ' still sent as @Sifra_Oe below.
            If bOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Rez) Then
                Vrski = Vrski & ControlChars.NewLine & OrgEd & " " & bOrgEd.ImeOE
            End If
        End If
        If KoiOE <> "" Then Vrski = Vrski & ControlChars.NewLine & resOpisi.GetStrRob("p-orgedi") & KoiOE
        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSP
            ' All six parameters are always added to the command; an empty input becomes
            ' DBNull.Value instead of being left off.
            .Parameters.Add(New SqlParameter("@Datum_Otv_Od", IIf(DatPocOd = "", DBNull.Value, Konv.ObjVoDate(DatPocOd))))
            .Parameters.Add(New SqlParameter("@Datum_Otv_Do", IIf(DatPocDo = "", DBNull.Value, Konv.ObjVoDate(DatPocDo))))
            .Parameters.Add(New SqlParameter("@Datum_Zatv_Od", IIf(DatKrOd = "", DBNull.Value, Konv.ObjVoDate(DatKrOd))))
            .Parameters.Add(New SqlParameter("@Datum_Zatv_Do", IIf(DatKrDo = "", DBNull.Value, Konv.ObjVoDate(DatKrDo))))
            ' This report sends the org unit as an integer from Konv.ObjVoInt, while the other
            ' reports in this class send the raw string.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' KoiOE goes to the procedure unchanged, as the same text shown after the "p-orgedi"
            ' label in Vrski.
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
        End With
        ' Worked example: with only OrgEd "12" found, Vrski is a newline followed by "12 " and the
        ' unit name; Trim leaves just "12 " and the name, and wCrtPar stays empty.
        IzvestajSpravka = New IzvPreglDM5(NazivDataSet, NazivSP, Naslov, wCrtPar.Trim, Vrski.Trim)
        IzvestajSpravka.Text = Naslov
        IzvestajSpravka.OutPutNa = EkranPrinter
        ' PostTekRep receives the finished command before Startuvaj is called; every report in
        ' this class keeps that order.
        IzvestajSpravka.PostTekRep(prm)
        IzvestajSpravka.Startuvaj()
        ' Only output modes "E" and "G" open the form here; for any other mode only Startuvaj
        ' runs.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvestajSpravka.Show()
    End Sub

#End Region
#Region "NabPoDob"
    'NabavkiPoDob
    Public Shared Sub NabPoDob(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                       ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, _
                       ByVal TipdokNab As String, ByVal KojRep As KakovReport, ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, _
                            ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByVal OrgKoloniDali As Boolean, ByVal wDaliEK5 As Boolean)
        Dim prm As New SqlCommand
        Dim IzvestajSpravka As IzvPreglDM5
        Dim wCrtPar, wCrtNem, Naslov, Vrski As String
        ' SP starts as the default procedure and may be replaced below, while the data set name
        ' stays fixed.
        Dim SP As String = "SP_SMD_Nabavki_Dob"
        Naslov = resOpisi.GetStrRob("rt-nab-podob-dm5").ToUpper
        Const NazivDataSet As String = "crNemaTakov"
        Vrski = ""
        wCrtPar = ""
        ' wDaliEK5 is checked first, so with EK5 and KakovReport.PoArtikl both set the EK5
        ' procedure runs under the default title; only the PoArtikl branch changes the title.
        If wDaliEK5 Then
            SP = "SP_SMD_Nabavki_Dob_EK5"
        ElseIf KojRep = KakovReport.PoArtikl Then
            SP = "SP_SMD_Nabavki_Dob_Art"
            Naslov = resOpisi.GetStrRob("rt-nab-poart-podob-dm5").ToUpper
        End If
        ' When SiteDat is set, no date line is written and the two date parameters are not added,
        ' so the header and the call agree. Dates are printed with ToShortDateString in the
        ' current culture.
        If Not SiteDat Then wCrtPar = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & _
        resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        ' Org-unit and org-group names are fetched by code through ImeDaj and go into the criteria
        ' header; document types and supplier go into Vrski instead.
        If OrgEd <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        If TipdokNab <> "" Then Vrski = Vrski & ControlChars.NewLine & resOpisi.GetStrRob("p-tipdoki") & TipdokNab
        If Dob <> "" Then Vrski = Vrski & ControlChars.NewLine & "Dob " & BazaKomint.ImeDaj(Dob)

        ' aFLT_Opisi gets both header strings after the local lines are in place and before they
        ' are trimmed and passed to the report.
        aFLT_Opisi(aFLT, Vrski, wCrtPar)

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            ' Only @ListaTipDok is always present, as DBNull when empty; the date, supplier,
            ' org-unit and group parameters are left off the call when not chosen.
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipdokNab = "", DBNull.Value, TipdokNab)))
            ' The supplier code Dob is sent under the name @Sifra_Kup.
            If Dob <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", Dob))
            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))
            ' @Zbirno with value "D" is added only when PrikPoObj is False; otherwise the
            ' parameter is absent.
            If Not PrikPoObj Then .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            ' aFLT_Param works on the same command after the fixed parameters have been added.
            aFLT_Param(aFLT, prm)
        End With
        IzvestajSpravka = New IzvPreglDM5(NazivDataSet, SP, Naslov, wCrtPar.Trim, Vrski.Trim)
        IzvestajSpravka.Text = Naslov
        IzvestajSpravka.OutPutNa = EkranPrinter
        IzvestajSpravka.PostTekRep(prm)
        Dim wDodDeskVid As String = ""
        ' OrgKoloniDali turns on the "ctab" descriptor for Startuvaj; otherwise an empty string is
        ' passed.
        If OrgKoloniDali Then wDodDeskVid = "ctab"
        IzvestajSpravka.Startuvaj(wDodDeskVid)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvestajSpravka.Show()

    End Sub
#End Region
#Region "ProdazbaPoDob"
    'ProdazbaPoDob
    Public Shared Sub ProdazbaPoDob(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                        ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, _
                        ByVal TipDokProd As String, ByVal KojRep As KakovReport, ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, _
                            ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByVal OrgKoloniDali As Boolean)
        Dim prm As New SqlCommand
        Dim IzvestajSpravka As IzvPreglDM5
        Dim wCrtPar, wCrtNem, Naslov, Vrski As String
        ' This follows the same flow as NabPoDob without the EK5 choice: KakovReport.PoArtikl
        ' switches both the procedure and the title to the per-article variant.
        Dim SP As String = "SP_SMD_Prodazba_Dob"
        Naslov = resOpisi.GetStrRob("rt-prod-podob-dm5").ToUpper
        Const NazivDataSet As String = "crNemaTakov"
        Vrski = ""
        wCrtPar = ""
        If KojRep = KakovReport.PoArtikl Then
            SP = "SP_SMD_Prodazba_Dob_Art"
            Naslov = resOpisi.GetStrRob("rt-prod-poart-podob-dm5").ToUpper
        End If
        If Not SiteDat Then wCrtPar = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & _
                resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        If OrgEd <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        If TipDokProd <> "" Then Vrski = Vrski & ControlChars.NewLine & resOpisi.GetStrRob("p-tipdoki") & TipDokProd

        aFLT_Opisi(aFLT, Vrski, wCrtPar)

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            ' As in NabPoDob, the document-type list is always sent and becomes DBNull when empty,
            ' while the other filters are added only when filled.
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))
            If Not PrikPoObj Then .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            aFLT_Param(aFLT, prm)
        End With
        IzvestajSpravka = New IzvPreglDM5(NazivDataSet, SP, Naslov, wCrtPar.Trim, Vrski.Trim)
        IzvestajSpravka.Text = Naslov
        IzvestajSpravka.OutPutNa = EkranPrinter
        IzvestajSpravka.PostTekRep(prm)
        Dim wDodDeskVid As String = ""
        ' The descriptor is "ctab" with OrgKoloniDali and empty otherwise.
        If OrgKoloniDali Then wDodDeskVid = "ctab"
        IzvestajSpravka.Startuvaj(wDodDeskVid)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvestajSpravka.Show()

    End Sub
#End Region
#Region "ProdazbaPoArt"
    'ProdazbaPoARTIKLGRUPI
    Public Shared Sub ProdazbaPoArt(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                     ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, _
                     ByVal TipDokProd As String, ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, _
                     ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByVal OrgKoloniDali As Boolean, _
                     ByVal PoBrend As Boolean, ByVal PoDob As Boolean, ByVal PoLayOut As Boolean)
        Dim prm As New SqlCommand
        Dim IzvestajSpravka As IzvPreglDM5
        Dim wCrtPar, wCrtNem, Naslov, Vrski As String
        Dim SP As String = "SP_SMD_Prodazba_Art_FLAT"
        ' Setting any of PoBrend, PoDob or PoLayOut selects the grouped procedure; with none of
        ' them set the flat procedure runs and no @Grp is sent.
        If PoBrend OrElse PoDob OrElse PoLayOut Then SP = "SP_SMD_Prodazba_Art_Grp"
        Naslov = resOpisi.GetStrRob("rt-prod-poart-dm5").ToUpper
        Const NazivDataSet As String = "crNemaTakov"
        Vrski = ""
        wCrtPar = ""
        If Not SiteDat Then wCrtPar = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & _
                resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        If OrgEd <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        If TipDokProd <> "" Then Vrski = Vrski & ControlChars.NewLine & resOpisi.GetStrRob("p-tipdoki") & TipDokProd

        aFLT_Opisi(aFLT, Vrski, wCrtPar)

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))
            If Not PrikPoObj Then .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            aFLT_Param(aFLT, prm)
            ' Only one @Grp value is sent, in priority order "B" for PoBrend, then "L" for
            ' PoLayOut, then "D" for PoDob; with PoBrend and PoDob both set, "B" wins.
            If PoBrend Then
                .Parameters.Add(New SqlParameter("@Grp", "B"))
            ElseIf PoLayOut Then
                .Parameters.Add(New SqlParameter("@Grp", "L"))
            ElseIf PoDob Then
                .Parameters.Add(New SqlParameter("@Grp", "D"))
            End If
        End With
        IzvestajSpravka = New IzvPreglDM5(NazivDataSet, SP, Naslov, wCrtPar.Trim, Vrski.Trim)
        IzvestajSpravka.Text = Naslov
        IzvestajSpravka.OutPutNa = EkranPrinter
        IzvestajSpravka.PostTekRep(prm)

        Dim wExtXlsTabOpis As String = ""

        ' The descriptor word follows the same priority as @Grp, so it always names the grouping
        ' actually sent.
        If PoBrend Then
            wExtXlsTabOpis = "brend"
        ElseIf PoLayOut Then
            wExtXlsTabOpis = "layout"
        ElseIf PoDob Then
            wExtXlsTabOpis = "dob"
        End If
        ' The underscore is added only after a grouping word: PoLayOut with OrgKoloniDali gives
        ' "layout_ctab", and OrgKoloniDali alone gives "ctab".
        If OrgKoloniDali Then
            If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
            wExtXlsTabOpis = wExtXlsTabOpis & "ctab"
        End If
        IzvestajSpravka.Startuvaj(wExtXlsTabOpis)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvestajSpravka.Show()

    End Sub
#End Region
#Region "UcesDobLayout"
    'UcesDobLayout
    Public Shared Sub UcesDobLayout(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                   ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, _
                   ByVal TipDokProd As String, ByVal Layout As String, ByVal LayoutE As String, ByVal TipArtZal As String, _
                   ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, _
                   ByVal OrgKoloniDali As Boolean, ByVal PoArtikli As Boolean, ByVal PoDob As Boolean, ByVal wFlat As Boolean)
        Dim prm As New SqlCommand
        Dim IzvestajSpravka As IzvPreglDM5
        Dim wCrtPar, wCrtNem, Naslov, Vrski As String
        Dim Rez As Greski
        Dim SP As String = "SP_SMD_Prod_Dob_Art_LayOut"
        ' When PoArtikli is False the grouped layout procedure is used; the title is the same in
        ' both cases.
        If Not PoArtikli Then SP = "SP_SMD_Prod_Dob_Art_LayOut_Grp"
        Naslov = resOpisi.GetStrRob("rt-ucdob-lay").ToUpper
        Const NazivDataSet As String = "crNemaTakov"
        Vrski = ""
        wCrtPar = ""
        If Not SiteDat Then wCrtPar = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & _
                resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        If OrgEd <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then wCrtPar = wCrtPar & ControlChars.NewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        If TipDokProd <> "" Then Vrski = Vrski & ControlChars.NewLine & resOpisi.GetStrRob("p-tipdoki") & TipDokProd
        ' Article-type and layout codes are loaded with Podigni only for the header text. A failed
        ' lookup drops the header line, but the code is still sent as a parameter below.
        If TipArtZal <> "" Then
            Dim BazaTipAZ As New BazaTipArtZal
            If BazaTipAZ.Podigni(TipArtZal, PodigniOpcii.Postoecki, Rez) Then
                Vrski = Vrski & ControlChars.NewLine & TipArtZal & " " & BazaTipAZ.Ime_TipArtZal
            End If
        End If
        If Layout <> "" Then
            Dim BazaLay As New BazaLayOut
            If BazaLay.Podigni(Layout, PodigniOpcii.Postoecki, Rez) Then
                Vrski = Vrski & ControlChars.NewLine & Layout & " " & BazaLay.Ime_Layout
            End If
        End If

        ' aFLT_Opisi runs after the type and layout lines, so anything it works with follows them
        ' in the header strings.
        aFLT_Opisi(aFLT, Vrski, wCrtPar)

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))
            If Not PrikPoObj Then .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            aFLT_Param(aFLT, prm)
            ' Layout and TipArtZal are always sent, as integers from Konv.ObjVoInt or as DBNull
            ' when empty, and they are added after aFLT_Param.
            .Parameters.Add(New SqlParameter("@Sifra_LayOut", IIf(Layout = "", DBNull.Value, Konv.ObjVoInt(Layout))))
            .Parameters.Add(New SqlParameter("@Sifra_TipArtZal", IIf(TipArtZal = "", DBNull.Value, Konv.ObjVoInt(TipArtZal))))
        End With
        IzvestajSpravka = New IzvPreglDM5(NazivDataSet, SP, Naslov, wCrtPar.Trim, Vrski.Trim)
        IzvestajSpravka.Text = Naslov
        IzvestajSpravka.OutPutNa = EkranPrinter
        IzvestajSpravka.PostTekRep(prm)
        Dim wExtXlsTabOpis As String = ""

        ' With wFlat the descriptor holds at most one word and OrgKoloniDali is not used:
        ' "flatdob" whenever PoDob is set, "flatlay" when PoArtikli and PoDob are both off, and
        ' empty when only PoArtikli is set.
        If wFlat Then
            If PoArtikli AndAlso PoDob Then
                If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
                wExtXlsTabOpis = wExtXlsTabOpis & "flatdob"
            ElseIf Not PoArtikli AndAlso PoDob Then
                If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
                wExtXlsTabOpis = wExtXlsTabOpis & "flatdob"
            ElseIf Not PoArtikli Then
                If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
                wExtXlsTabOpis = wExtXlsTabOpis & "flatlay"
            End If
        Else
            ' Without wFlat the words are joined in the fixed order dob, art, ctab; PoDob,
            ' PoArtikli and OrgKoloniDali together give "dob_art_ctab", and PoArtikli alone gives
            ' "art".
            If PoDob Then
                If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
                wExtXlsTabOpis = wExtXlsTabOpis & "dob"
            End If
            If PoArtikli Then
                If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
                wExtXlsTabOpis = wExtXlsTabOpis & "art"
            End If
            If OrgKoloniDali Then
                If wExtXlsTabOpis <> "" Then wExtXlsTabOpis = wExtXlsTabOpis & "_"
                wExtXlsTabOpis = wExtXlsTabOpis & "ctab"
            End If
        End If
        ' The descriptor goes to Startuvaj after PostTekRep, as in the other reports, and the form
        ' is shown only for modes "E" and "G".
        IzvestajSpravka.Startuvaj(wExtXlsTabOpis)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvestajSpravka.Show()
    End Sub
#End Region
End Class
