' Runs the top-sales ("TOP realizacija") report. It turns the caller's many filter and display
' options into single-letter flags, builds the filter description text, and loads a
' stored-procedure command with one parameter per filter. It then hands the command, the flags and
' the description lines to an IzvPreglKomerc report object and starts it. Empty filter strings are
' sent as DBNull. The report is shown on screen only for the "E" and "G" output modes.
Partial Public Class IzvKomerc

#Region " TOP Realizacija "

    ''' <summary>
    ''' Nothing is returned; the result is the started report. Most string arguments use "" to mean
    ''' no filter. DaNe arguments become "D"/"N" flags, and GroupBy picks at most one grouping flag.
    ''' </summary>
    Shared Sub TopRealiz(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, ByVal KolkuZapisi As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, ByVal Brand As String, ByVal KojaGOrgEd As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Razbij As DaNe, ByVal ZBrand As String, ByVal ZalOdOE As String, ByVal IznosOd As String, ByVal IznosDo As String, ByVal GridGrOrgEd As String, ByVal KoiGradovi As String, ByVal Pat As String, ByVal Objekti As String, ByVal TipDokProd As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal SifMst As String, ByVal PoProdMest As DaNe, ByVal Regioni As String, ByVal SoDanok As DaNe, ByVal GroupBy As String, ByVal Stavki As DaNe, ByVal PrikTekZal As DaNe, ByVal PoKojDatum As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal PrikTezina As DaNe, ByVal Posr As String, ByVal RekPoEdMera As DaNe, ByVal RazlCPoNabavna As DaNe, ByVal PrikNabavni As DaNe)

        Dim cmd As New SqlClient.SqlCommand, Rep As IzvPreglKomerc
        Dim sPod1, sPMF, sPod As String
        Dim sRBS As DaNe
        Dim sCK As String
        Dim sPM As String
        Dim sRazlC, sReport, sSP As String
        Dim sKoment1, sKoment2, sKoment3, sKoment4, sKoment5, sKoment6, sKoment7, sKoment8, sKoment9, sKoment10 As String
        Dim PrikazIsp, SoBrand, Pod1s, Pod2s, Pod3s, Pod4s, Pod5s, PCS, sSFale, pCene, sSRa, sRaZl, sGRNab As String
        ' sSP is used both as the command text and as an argument to TopRazlika, so the two always
        ' name the same procedure.
        sReport = "crTopRealiz"
        sSP = "sp_Art_TopLista"
        ' The same text is the report constructor's title argument and Rep.Text.
        sRazlC = UCase(resOpisi.GetStrRob("rt-realiz-razlC"))
        ' The sort flag stays "S" unless sorting is by name ("A"). It goes to @Podred and to
        ' TopRazlika, so @Podred is never DBNull.
        sPod1 = "S"
        sKoment1 = ""
        sKoment2 = ""
        sKoment3 = ""
        sKoment4 = ""
        sKoment5 = ""
        sKoment6 = ""
        sKoment7 = ""
        sKoment8 = ""
        sKoment9 = ""
        sKoment10 = ""
        ' Every flag starts at its default. Only pCene, sSRa and sRaZl start on ("D"), and
        ' PrikazIsp starts as "P" and later sets Rep.Orientacija.
        PrikazIsp = "P"
        sPod = "N"
        sPMF = "N"
        SoBrand = "N"
        Pod1s = "N"
        Pod2s = "N"
        Pod3s = "N"
        Pod4s = "N"
        Pod5s = "N"
        sSFale = "N"
        pCene = "D"
        sSRa = "D"
        sRaZl = "D"
        sRBS = DaNe.Ne
        PCS = "N"
        sGRNab = "N"
        ' Either current stock or weight display switches PrikazIsp to "L". For example,
        ' PrikTekZal = Da and PrikTezina = Ne gives sSRa = "D" and PrikazIsp = "L".
        If Stavki = DaNe.Ne Then pCene = "N"
        If PrikTekZal = DaNe.Ne Then sSRa = "N" Else PrikazIsp = "L"
        If PrikTezina = DaNe.Da Then PrikazIsp = "L"
        ' At most one grouping flag is set. "P" and "G" both set sPod, and "A" sets sRBS. Any
        ' other value, such as "X", leaves all grouping flags "N" and sRBS Ne.
        If GroupBy = "B" Then 'po oznaka grupa na brand
            SoBrand = "D"
        ElseIf GroupBy = "1" Then ' po prv podred
            Pod1s = "D"
        ElseIf GroupBy = "2" Then ' po vtor 
            Pod2s = "D"
        ElseIf GroupBy = "3" Then ' po treti
            Pod3s = "D"
        ElseIf GroupBy = "4" Then ' po cetvrti
            Pod4s = "D"
        ElseIf GroupBy = "5" Then ' po petti
            Pod5s = "D"
        ElseIf GroupBy = "A" Then 'bez
            sRBS = DaNe.Da
        ElseIf GroupBy = "P" Or GroupBy = "G" Then ' po podrgrupa
            sPod = "D"
        End If

        ' Only KomintObjekt.Objekt gives "O"; every other value gives "K". Because sCK is never
        ' empty, @Komint_Kobj is never sent as DBNull.
        If KomObj = KomintObjekt.Objekt Then
            sCK = "O"
        Else
            sCK = "K"
        End If
        If PoProdMest = DaNe.Da Then sPMF = "D"
        If Podred = PodreduvanjeKomerc.PoIme Then sPod1 = "A"
        ' sPM is "D" unless Razbij is Ne. The same value feeds both the description (DajKoment)
        ' and @RazbijSostav.
        sPM = "D"
        If Razbij = DaNe.Ne Then sPM = "N"
        If SoDanok = DaNe.Da Then sSFale = "D"
        If RekPoEdMera = DaNe.Da Then PCS = "D"
        ' The flag works in reverse: RazlCPoNabavna = Ne gives "P", while Da leaves the default
        ' "N".
        If RazlCPoNabavna = DaNe.Ne Then sGRNab = "P"
        If PrikNabavni = DaNe.Ne Then sRaZl = "N"

        ' Raw filter values go in together with the derived sCK and sPM. The "" arguments fill
        ' positions this report leaves empty.
        DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, Konto, _
        Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, "", ZBrand, Pat, Objekti, Lokac, KoiGradovi, Regioni, _
         Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, sCK, TipDokProd, "", sPM, PoKojDatum, "", "", Posr)

        Call PolniKoment(Koment)

        sKoment1 = sInfo(0)
        sKoment2 = sInfo(1)
        sKoment3 = sInfo(2)
        sKoment4 = sInfo(3)
        sKoment5 = sInfo(4)
        sKoment6 = sInfo(5)
        sKoment7 = sInfo(6)
        sKoment8 = sInfo(7)
        sKoment9 = sInfo(8)
        sKoment10 = sInfo(9)
        ' The tax-included or tax-excluded label is added to the tenth description line after a
        ' line break, so that line always ends with it.
        If SoDanok = DaNe.Da Then sKoment10 = sKoment10 + vbNewLine + UCase(resOpisi.GetStrRob("p-sodanok")) Else sKoment10 = sKoment10 + vbNewLine + UCase(resOpisi.GetStrRob("p-bezdanok"))

        ' The command uses the shared connection cn and the large timeout option, because this
        ' procedure can run for a long time.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sSP
            ' Besides "", any SifOrgEd that Konv.TxtVoInt turns into 0 also becomes DBNull. So "0"
            ' and "" both mean all organisational units.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            If KoiOrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            ' The Pod codes are converted to Int16 and the Drugo codes with ObjVoInt. Each empty
            ' string becomes DBNull.
            If Pod1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod1", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            If Pod2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod2", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            If Pod3 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod3", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            If Pod4 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod4", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            If Pod5 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod5", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            If Drugo1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            If Drugo2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            If Drugo3 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            If Drugo4 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            If Drugo5 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            If SifTip = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            ' Convert.ToDateTime parses using the current culture. Text that is not a valid date
            ' throws here, before any report object is created.
            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            ' @PoKojDatum is always sent as given, even when it is empty.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
            If ArtOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            If KupOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            If KupDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            If Posr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", Posr))
            If sPod1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podred", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Podred", sPod1))
            ' The row limit follows the same zero rule as SifOrgEd. "" or "0" becomes DBNull,
            ' while "25" sends the integer 25.
            If Konv.TxtVoInt(KolkuZapisi) = 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Kolku", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Kolku", Konv.TxtVoInt(KolkuZapisi)))
            If Konto = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            If Grupa = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            If Podgr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            If Lokac = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            If TipKup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            ' sCK is always "O" or "K", so only the value branch ever runs.
            If sCK = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", sCK))
            If Regioni = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))

            If Brand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            If ZBrand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(ZBrand)))
            If Pat = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            If SifMst = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", SifMst))
            ' The display and grouping flags are always sent as "D"/"N", never DBNull, so the
            ' procedure always gets an explicit choice.
            .Parameters.Add(New SqlClient.SqlParameter("@PoProdMesta", sPMF))
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", sPM))
            If ZalOdOE = "" Then .Parameters.Add(New SqlClient.SqlParameter("@ZalihaODOE", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOdOE", ZalOdOE))
            If KoiGradovi = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            If Objekti = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Objekti))
            If TipDokProd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", sPod))
            .Parameters.Add(New SqlClient.SqlParameter("@SoBrand", SoBrand))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPod1", Pod1s))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPod2", Pod2s))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPod3", Pod3s))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPod4", Pod4s))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPod5", Pod5s))
            ' @PocnuvaSo is added only when PocnuvaSo is Da. Otherwise the parameter is left out
            ' and the procedure's own default applies.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
            End If
            ' KolkuMesta is always sent through Konv.ObjVoInt, with no empty-string check like the
            ' other parameters have.
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", Konv.ObjVoInt(KolkuMesta)))
        End With

        ' The command is passed to the report with PostTekRep before TopRazlika and the Opis
        ' calls. Startuvaj comes last, after everything is set up.
        Rep = New IzvPreglKomerc(sReport, sSP, sRazlC, sKoment1, sKoment2)
        Rep.Text = sRazlC
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = PrikazIsp
        Rep.PostTekRep(cmd)
        ' The amount range, GroupBy and the derived flags go to the report here, not to the
        ' procedure. sSP is passed again alongside them.
        Rep.TopRazlika(IznosOd, IznosDo, GroupBy, sSP, sSFale, pCene, sPod1, sSRa, sRBS, PCS, sGRNab, sRaZl)
        Rep.Opis3456(sKoment3, sKoment4, sKoment5, sKoment6)
        Rep.Opis78910(sKoment7, sKoment8, sKoment9, sKoment10)
        Rep.Startuvaj()
        ' Only "E" and "G" open the report window. Any other EkranPrinter value relies on
        ' Startuvaj alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()


    End Sub
#End Region

End Class
