' Turns a menu code into the screen it launches and hands back the window that was opened. MeniAkt
' drops codes that carry no action, handles closing, checks entry permission and clears the shared
' PoslForm field. It then picks one of three dispatchers: MeniAktDir for a single record named in
' NekojParam, MeniAktNarac for an order marked with "NADV", or MeniAktIzbor for plain menu use.
' MeniAktDir and MeniAktNarac pass any code they do not know to MeniAktIzbor, so that large table
' is the common fallback. Whatever a launcher leaves in PoslForm during the call becomes MeniAkt's
' return value.
Partial Public Class MeniAktSite

    ''' <summary>
    ''' Runs the action of a menu code and returns the window it opened, or Nothing when the action
    ''' opens no window, opens a modal one, or is refused. Entry permission is checked before
    ''' anything opens.
    ''' NekojParam starting with "DirArt", "DirKom" or "DirNal" opens one record: the rest of it is
    ''' the article, client or unit code, NekojParam2 and NekojParam3 the further keys. NekojParam3
    ''' "NADV" opens an order from "unit,type,number" in NekojParam, with the order ID in
    ''' NekojParam2.
    ''' </summary>
    Public Shared Function MeniAkt(ByVal AktMoznost As String, ByVal NekojParam As String, ByVal NekojParam2 As String, ByVal NekojParam3 As String, ByVal NekojForm As Form, ByVal NekojObj As Object) As Form
        ' Only "a-" codes carry an action; "-" separators, "x+" submenu headers and the labels of
        ' the left menu do not.
        If AktMoznost Is Nothing OrElse Not AktMoznost.StartsWith("a-") OrElse AktMoznost.EndsWith("+") Then Return Nothing
        ' Closing the program is not subject to a permission.
        If AktMoznost = "a-kraj" Then
            ' Kraj is raised before ProveriDozvVlez runs, so "a-kraj" takes effect for a user with
            ' no permissions at all. What closing actually does is left to the handlers of the
            ' event. PoslForm is not cleared on this path, and none of the dispatchers below has a
            ' case for "a-kraj".
            RaiseEvent Kraj()
            Return Nothing
        End If
        ' A refused code returns before PoslForm is cleared, so the shared field still holds
        ' whatever an earlier call left in it. Only the return value, which is Nothing here, shows
        ' the outcome of this call. The check runs once, on the code as given, and none of the
        ' dispatchers below calls it again. A code that falls through from MeniAktDir or
        ' MeniAktNarac to MeniAktIzbor is therefore covered by this same check.
        If Not ProveriDozvVlez(AktMoznost) Then Return Nothing

        ' The launchers set PoslForm only when they open a window in the main window.
        PoslForm = Nothing
        ' Clearing PoslForm just above matters: without it, a code that opens nothing would return
        ' the window left by an earlier call. The Dir prefix test comes first, so "DirArt100" wins
        ' even when NekojParam3 is "NADV". The prefix only picks this route, because MeniAktDir
        ' chooses its launcher by AktMoznost alone. The IsNot Nothing guard is needed because
        ' StartsWith on Nothing throws. The "NADV" comparison below needs no guard, since the
        ' Visual Basic = operator treats a Nothing string as empty.
        If NekojParam IsNot Nothing AndAlso (NekojParam.StartsWith("DirArt") OrElse NekojParam.StartsWith("DirKom") OrElse NekojParam.StartsWith("DirNal")) Then
            ' NekojForm and NekojObj both go along on this route, but inside MeniAktDir only
            ' DirKredit receives NekojObj.
            MeniAktDir(AktMoznost, NekojParam, NekojParam2, NekojParam3, NekojForm, NekojObj)
        ElseIf NekojParam3 = "NADV" Then
            ' Neither NekojObj nor NekojParam3 is passed on; NekojParam3 has served only to choose
            ' this branch.
            MeniAktNarac(AktMoznost, NekojParam, NekojParam2, NekojForm)
        Else
            ' The plain menu route: MeniAktIzbor receives neither NekojForm, NekojObj nor
            ' NekojParam3, so a launcher reached this way gets no caller form from this call.
            MeniAktIzbor(AktMoznost, NekojParam, NekojParam2)
        End If
        ' PoslForm is a shared field, so this reads whatever the last launcher stored during this
        ' call. If a launcher calls MeniAkt again, the inner call clears and overwrites PoslForm
        ' before this outer return reads it. A code that matched no case in MeniAktIzbor leaves
        ' the Nothing set above.
        Return PoslForm
    End Function

    ''' <summary>
    ''' One record opened from a report or another screen. The caller's form goes along so the
    ''' record can return to it. A code without a direct form opens as from the menu.
    ''' </summary>
    Private Shared Sub MeniAktDir(ByVal AktMoznost As String, ByVal NekojParam As String, ByVal NekojParam2 As String, ByVal NekojParam3 As String, ByVal NekojForm As Form, ByVal NekojObj As Object)
        ' "DirArt", "DirKom" and "DirNal" all have six letters.
        Dim Sifra As String = NekojParam.Substring(6)
        ' Sifra has lost its six-letter prefix, but the Case Else branch passes the untrimmed
        ' NekojParam, so a launcher reached by that fallback still sees the "Dir..." prefix. For
        ' "DirArt" alone, Substring(6) yields an empty Sifra rather than throwing, because a start
        ' index equal to the length is allowed. The table knows twelve codes over ten launchers.
        Select Case AktMoznost
            Case "a-katart"
                ' The prefix has no say here. "DirKom55" sent with "a-katart" still reaches
                ' DirArtikl with the code "55". Articles, clients and vehicles get only the code
                ' and the caller's form; NekojParam2 and NekojParam3 are dropped.
                DirArtikl(AktMoznost, Sifra, NekojForm)
            Case "a-komint"
                DirKomint(AktMoznost, Sifra, NekojForm)
            Case "a-vozila"
                DirVozila(AktMoznost, Sifra, NekojForm)
            Case "a-gknal"
                ' Journal records take one further key, NekojParam2, placed between the code and
                ' the form.
                DirGknal(AktMoznost, Sifra, NekojParam2, NekojForm)
            Case "a-matdok"
                ' Document-style records take both further keys after the code, NekojParam2 first
                ' and then NekojParam3. DirOtkup and DirProfak below use the same argument order.
                DirMatDok(AktMoznost, Sifra, NekojParam2, NekojParam3, NekojForm)
            Case "a-otkup"
                DirOtkup(AktMoznost, Sifra, NekojParam2, NekojParam3, NekojForm)
            ' The three codes share DirProfak here, while in MeniAktIzbor "a-nar_prod" has its own
            ' case leading to NarProd. A menu click on "a-nar_prod" and a direct open of one of
            ' its records therefore reach different launchers.
            Case "a-profak", "a-profak_vit", "a-nar_prod"
                DirProfak(AktMoznost, Sifra, NekojParam2, NekojParam3, NekojForm)
            ' Like journal records, work orders take only NekojParam2 beyond the code, and
            ' NekojParam3 is dropped.
            Case "a-otv-rabnal"
                DirRabNal(AktMoznost, Sifra, NekojParam2, NekojForm)
            ' Unlike every other call in this table, the kind comes before Sifra in the argument
            ' list. DirKredit is the only launcher here that receives NekojObj.
            Case "a-kredit"
                ' NekojParam2 is the kind ("I", "N", or "X" for a modal window), NekojParam3 the
                ' loan number.
                DirKredit(AktMoznost, NekojParam2, Sifra, NekojParam3, NekojForm, NekojObj)
            ' The argument order differs from DirMatDok: the phase from NekojParam3 comes first,
            ' then Sifra, then NekojParam2.
            Case "a-servis_rn_priem"
                ' NekojParam3 is the work-order phase, which MaskRabNServis takes as its system.
                DirRabNalServis(AktMoznost, NekojParam3, Sifra, NekojParam2, NekojForm)
            ' A Dir-prefixed call for a code with no direct launcher, for example "a-tekzal" with
            ' "DirArt7", opens as from the menu. Sifra and NekojForm are discarded, and permission
            ' was already checked in MeniAkt for this same code.
            Case Else
                MeniAktIzbor(AktMoznost, NekojParam, NekojParam2)
        End Select
    End Sub

    ''' <summary>
    ''' An order opened from the order marking screens: NekojParam is "unit,type,number" and
    ''' NekojParam2 the ID of the order it came from.
    ''' </summary>
    Private Shared Sub MeniAktNarac(ByVal AktMoznost As String, ByVal NekojParam As String, ByVal NekojParam2 As String, ByVal NekojForm As Form)
        ' Appending two commas guarantees at least three elements, so Delovi(0) to Delovi(2) never
        ' go out of range. For example, "5,F,120" becomes "5,F,120,," and splits into "5", "F",
        ' "120", "", "". "5,F" gives "5", "F", "", "". Nothing gives three empty strings, because
        ' & treats Nothing as empty. Parts beyond the third are ignored and none is trimmed, so
        ' "5, F" passes " F" with its space.
        Dim Delovi() As String = (NekojParam & ",,").Split(","c)
        ' The ID is converted once, before the Select, so both order launchers receive it as an
        ' Integer rather than as text.
        Dim NarID As Integer = Konv.ObjVoInt(NekojParam2)
        ' This route knows four codes: "a-devnar" and the three that share DirNarac. Any other
        ' code sent with "NADV" opens as from the menu.
        Select Case AktMoznost
            Case "a-devnar"
                ' Both branches pass the parts in the same order, unit, type and number, followed
                ' by the caller's form and then the ID.
                DirDevNarac(AktMoznost, Delovi(0), Delovi(1), Delovi(2), NekojForm, NarID)
            Case "a-profak", "a-profak_vit", "a-nar_prod"
                ' The grouping matches MeniAktDir, where the same three codes share DirProfak.
                DirNarac(AktMoznost, Delovi(0), Delovi(1), Delovi(2), NekojForm, NarID)
            Case Else
                ' The fallback receives the original comma string, not Delovi, and NarID and
                ' NekojForm are discarded. A launcher here that reads NekojParam, such as PlanPer
                ' or PotvNarac, would get "unit,type,number" as it stands.
                MeniAktIzbor(AktMoznost, NekojParam, NekojParam2)
        End Select
    End Sub

    ''' <summary>
    ''' The menu codes in the order of MeniDef, then the codes that come only from the left menus
    ''' of the screens and from other callers. NekojParam and NekojParam2 reach only the launchers
    ''' whose callers pass them.
    ''' </summary>
    Private Shared Sub MeniAktIzbor(ByVal AktMoznost As String, ByVal NekojParam As String, ByVal NekojParam2 As String)
        ' A Select Case on strings takes the first Case whose value equals AktMoznost and never
        ' falls through, so the grouping below changes nothing unless a code were listed twice.
        ' Some codes contain capitals, such as "a-AMD-brz" and "a-CenGrOrg". Callers must send
        ' them with the casing shown here unless the project compares text without regard to case.
        Select Case AktMoznost
            ' ToolMeni
            Case "a-matdok"
                ' From the menu, "a-matdok" opens MatDok with just the code. When NekojParam
                ' starts with a Dir prefix, MeniAktDir sends the same code to DirMatDok, and this
                ' case is not reached for it.
                MatDok(AktMoznost)
            Case "a-findok"
                FinDok(AktMoznost)
            Case "a-kalk"
                Kalk(AktMoznost)
            Case "a-ispfakt"
                IspFakt(AktMoznost)
            Case "a-katart"
                ' This case serves the menu and the MeniAktDir fallback only. A Dir-prefixed call
                ' for "a-katart" goes to DirArtikl instead.
                Artikl(AktMoznost, False) ' True only when a screen opens the catalog from outside (MaskArtOdnadvor)
            Case "a-kartart"
                KarticaArtikl(AktMoznost)
            Case "a-tekzal"
                TekZal(AktMoznost)
            Case "a-analmatdok"
                AnalMatDok(AktMoznost)
            Case "a-AMD-brz"
                AMDBrz(AktMoznost)
            Case "a-komint"
                ' Komint gets False here, as Artikl does. A client record opened with a Dir prefix
                ' goes to DirKomint instead.
                Komint(AktMoznost, False)
            Case "a-kartkup"
                KartKup(AktMoznost)
            Case "a-kartdob"
                KartDob(AktMoznost)
            Case "a-analfindok"
                AnalFinDok(AktMoznost)
            Case "a-specifkup"
                SpecifKup(AktMoznost)
            Case "a-specifdob"
                SpecifDob(AktMoznost)
            Case "a-pregl_nalozi"
                PreglNalozi(AktMoznost)
            Case "a-kasa"
                ' Kasa is shared with "a-devkasa" further down, which passes "D"; this entry
                ' passes "N".
                Kasa(AktMoznost, "N")
            Case "a-otv-rabnal"
                ' Reached only when NekojParam lacks a Dir prefix; a direct open of one work order
                ' goes to DirRabNal.
                OtvRabNal(AktMoznost)
            Case "a-pregl_narac"
                PreglSledNarac(AktMoznost)
            Case "a-lpopis"
                LPopis(AktMoznost)
            Case "a-devfri"
                DevFri(AktMoznost)
            ' ToolMeniAuto
            Case "a-autoauto"
                ' Four menu codes reach the one launcher AutoInter and differ only in the phase
                ' string.
                AutoInter(AktMoznost, "1") ' work-order phase: 1 intake, 2 parts, 3 invoice, 4 closing
            Case "a-servis_auto-delovi"
                AutoInter(AktMoznost, "2")
            Case "a-servis_auto-fakt"
                AutoInter(AktMoznost, "3")
            Case "a-servis_auto-zatv"
                AutoInter(AktMoznost, "4")
            ' MeniMdi1 (a-meni1)
            Case "a-edit_xml"
                EditXML(AktMoznost)
            Case "a-password"
                ' SmeniPwd, and TekOpc below, are the only launchers in this table called without
                ' arguments, so the menu code does not reach them.
                SmeniPwd()
            Case "a-privil"
                PostaviPrivilegii(AktMoznost)
            Case "a-privorgtip"
                PostaviPrivOrgTip(AktMoznost)
            Case "a-priv-koncept"
                PrivKoncept(AktMoznost)
            Case "a-privfilt_oper"
                PrivFiltOper(AktMoznost)
            Case "a-kor_po_grupi"
                PregGrKor(AktMoznost)
            Case "a-dozvorgart"
                DozvOrgArt(AktMoznost)
            Case "a-konfceni"
                KonfCeni(AktMoznost)
            Case "a-prom_logo"
                PromLogo(AktMoznost)
            Case "a-konfdat"
                KonfDat(AktMoznost)
            Case "a-log"
                PreglLog(AktMoznost)
            Case "a-postav-brnal"
                PostaviBrNal(AktMoznost)
            Case "a-sledenbrdok"
                SledenBrDok(AktMoznost)
            Case "a-konfigizm"
                ObrKonfigIzm(AktMoznost)
            Case "a-site1sif"
                PolniSite1Sif(AktMoznost)
            Case "a-truncatelog"
                TruncateLog(AktMoznost)
            Case "a-backupbaza"
                BackupBaza(AktMoznost)
            Case "a-tekopc"
                TekOpc()
            Case "a-akt-levo"
                AktLevo(AktMoznost)
            Case "a-logoff-on"
                LogOffOn(AktMoznost)
            ' MeniMdiPocetnoPrivKor (a-meni1)
            Case "a-about"
                ZaNas(AktMoznost)
            ' MeniMdi2 (a-meni2)
            Case "a-kobjekt"
                KObjekt(AktMoznost)
            Case "a-patnik"
                Patnik(AktMoznost)
            Case "a-tarifi"
                Tarifi(AktMoznost)
            Case "a-grupi"
                Grupi(AktMoznost)
            Case "a-podgr"
                Podgrupi(AktMoznost)
            Case "a-kathier"
                KatHier(AktMoznost)
            Case "a-orged"
                Orged(AktMoznost)
            Case "a-tipdok"
                TipDok(AktMoznost)
            Case "a-tipnal"
                TipNal(AktMoznost)
            Case "a-ktoan"
                KtoAnal(AktMoznost)
            ' MeniMdi3 (a-meni3)
            Case "a-pregart"
                PregArt(AktMoznost)
            Case "a-pregkomint"
                PregKomint(AktMoznost)
            Case "a-pregobj"
                PKObjekt(AktMoznost)
            Case "a-pregpatnik"
                PregPatnik(AktMoznost)
            Case "a-pregtar"
                PregTar(AktMoznost)
            Case "a-preggr"
                PregGr(AktMoznost)
            Case "a-pregpgr"
                PregPodgr(AktMoznost)
            Case "a-pregkathier"
                PreglKatHier(AktMoznost)
            Case "a-pregorg", "a-pregorged"
                ' Two codes share PregOE, and AktMoznost is the only argument that tells them
                ' apart inside it. ProveriDozvVlez saw each code as given, so the two are checked
                ' separately even though they open the same launcher.
                PregOE(AktMoznost)
            Case "a-pregtipdok"
                PregTipDok(AktMoznost)
            Case "a-pregtipnal"
                PregTipNal(AktMoznost)
            Case "a-pregkto"
                PregKtoAnal(AktMoznost)
            ' MeniMdi4 (a-meni4)
            Case "a-profak", "a-profak_vit"
                Profak(AktMoznost)
            Case "a-devkalk"
                DevKalk(AktMoznost)
            Case "a-devnar"
                ' On the menu route, "a-devnar" opens DevNar. When NekojParam3 is "NADV", MeniAkt
                ' sends the same code through MeniAktNarac to DirDevNarac with the parsed unit,
                ' type, number and ID.
                DevNar(AktMoznost)
            Case "a-zprerab"
                ZapisPrerab(AktMoznost, "N") ' not the auxiliary transfer
            Case "a-storno"
                StornoDok(AktMoznost)
            Case "a-nalogotv"
                NalogOtv(AktMoznost)
            Case "a-knigatrg"
                TrgKnigaVn(AktMoznost)
            ' MeniMdi5 (a-meni5)
            Case "a-zal_ponar"
                ZalPoNar(AktMoznost)
            Case "a-promart"
                PromArt(AktMoznost)
            Case "a-listarabat"
                LstRabatPoArt(AktMoznost)
            Case "a-anal_naracki"
                AnalNaracki(AktMoznost)
            Case "a-anal_rabnal"
                AnalRabNal(AktMoznost)
            Case "a-anal_devkalk"
                AnalDevKalk(AktMoznost)
            Case "a-anal_devfakt"
                AnalDevFakt(AktMoznost)
            Case "a-sostart"
                SostArt(AktMoznost)
            Case "a-izv_prom_ceni"
                IzvPromCeni(AktMoznost)
            Case "a-promtar"
                PromTar(AktMoznost)
            Case "a-odjava"
                Odjava(AktMoznost)
            Case "a-cenovnik"
                Cenovnik(AktMoznost)
            Case "a-det_preg_matdok"
                DetMatDok(AktMoznost)
            Case "a-aktivnosti"
                IzvAktivnosti(AktMoznost)
            Case "a-ORC_podok"
                ORCpoDok(AktMoznost)
            Case "a-prom_fix_ceni"
                PromenaFixCeni(AktMoznost)
            Case "a-sumpregl_podok"
                SumPreglPoTipDok(AktMoznost)
            Case "a-AMD_vreme"
                AMDVreme(AktMoznost)
            ' MeniMdi6 (a-meni6)
            Case "a-kart_orged"
                KartOrgEd(AktMoznost)
            Case "a-speckom_zanaplata"
                SpecKomZaNaplata(AktMoznost)
            Case "a-napl"
                PregNaplata(AktMoznost)
            Case "a-speckta"
                SpecKta(AktMoznost)
            Case "a-nepl_fakt"
                NeplFakt(AktMoznost)
            Case "a-knfakt"
                KnFakt(AktMoznost)
            Case "a-dfi"
                DnFinIzv(AktMoznost)
            Case "a-ocek_realiz"
                OcekRealiz(AktMoznost)
            Case "a-komp_anfin_gk"
                KompAnFinGK(AktMoznost)
            Case "a-spor_matfin"
                SporMatFin(AktMoznost)
            Case "a-krsvaznost"
                KrsVaznost(AktMoznost)
            Case "a-anal_komp"
                AnalKomp(AktMoznost)
            ' MeniMdi7 (a-meni7)
            Case "a-pregmatnal"
                PregMatNal(AktMoznost)
            Case "a-nalog"
                Nalog(AktMoznost)
            Case "a-specmatnal"
                SpecMatNal(AktMoznost)
            Case "a-specnal"
                SpecNal(AktMoznost)
            Case "a-neazur_dok"
                NeazurDok(AktMoznost)
            Case "a-prombrnal"
                ObrPromBrNal(AktMoznost)
            Case "a-smenibrnal"
                SmeniBrNal(AktMoznost)
            ' MeniMdi8 (a-meni8)
            Case "a-azurdok"
                Azuriranje(AktMoznost)
            Case "a-promcen"
                PromCen(AktMoznost)
            Case "a-promcenaproc"
                PromCenProc(AktMoznost)
            Case "a-promcenagrid"
                PromCenaGrid(AktMoznost)
            Case "a-otvkniz"
                OtvAzurirani(AktMoznost)
            Case "a-promkniz"
                PromenaAzurirani(AktMoznost)
            Case "a-raskn"
                Raskniz(AktMoznost)
            Case "a-export"
                Export(AktMoznost)
            Case "a-finzatv"
                OFinZatv(AktMoznost)
            Case "a-finotv"
                OFinOtv(AktMoznost)
            Case "a-zatvnal"
                ZatvOtvNalog(AktMoznost)
            Case "a-kursnirazl"
                KursniRazliki(AktMoznost)
            ' MeniMdi9 (a-meni9)
            Case "a-virman"
                PecVirman(AktMoznost)
            Case "a-konscanpal"
                KonScanpal(AktMoznost)
            Case "a-nar-odscanpal"
                PrevzDokOdScanpal(AktMoznost)
            Case "a-matkonobj"
                PratiMatKonObj(AktMoznost)
            Case "a-barajdok"
                BarajDok(AktMoznost)
            Case "a-art_promlok"
                ArtPromLok(AktMoznost)
            ' MeniMdi11 (a-meni11)
            Case "a-toplistavred"
                TopListaVrednost(AktMoznost)
            Case "a-toplistakup"
                TopListaKup(AktMoznost)
            Case "a-toprealiz"
                TopRealiz(AktMoznost)
            Case "a-vkrs_pokom"
                TopVkrsPoKom(AktMoznost)
            Case "a-prodart_komint"
                ProdArtOpcKom(AktMoznost)
            Case "a-vkrs_poart"
                TopVkrsPoArt(AktMoznost)
            Case "a-toplistaopt"
                TopListaOpt(AktMoznost)
            Case "a-toplistaorg"
                TopListaOrg(AktMoznost)
            Case "a-prod_pokup_pomes"
                ProdPoKupPoMes(AktMoznost)
            Case "a-prodsovrat"
                ProdSoVrat(AktMoznost)
            Case "a-razlceni"
                RazlCeni(AktMoznost)
            Case "a-nulaprod"
                NulaProd(AktMoznost)
            Case "a-prod_po_dob"
                prodPoDob(AktMoznost)
            Case "a-brand_pomes"
                BrandPoMes(AktMoznost)
            Case "a-top_pod2"
                TopPodelba2(AktMoznost)
            Case "a-prod_obj_pomes"
                ProdObjPoMes(AktMoznost)
            Case "a-prodnapl_komint"
                ProdNaplKomint(AktMoznost)
            Case "a-prod_ponabC"
                PregProdPoNabC(AktMoznost)
            Case "a-analfindok_naplata"
                AnalFinDokNaplata(AktMoznost)
            Case "a-kumul_prod"
                KumulProd(AktMoznost)
            Case "a-marza_devkalk"
                MarzaDevKalk(AktMoznost)
            ' MeniMdiX (a-menix)
            Case "a-nar_pat"
                NarPat(AktMoznost)
            Case "a-naracka_scan"
                NarackaScanPal(AktMoznost)
            Case "a-prevz-od-baza"
                PrevzOdDbf(AktMoznost)
            Case "a-pregl_napl"
                PreglNapl(AktMoznost)
            ' MeniDod2 (a-pdrugimat)
            Case "a-pregregion"
                PRegion(AktMoznost)
            Case "a-pr_gr_orged"
                PrGrOrgEd(AktMoznost)
            Case "a-pregmark", "a-pregmarket"
                ' Two codes reach PMarket, with only the code passed to tell them apart.
                PMarket(AktMoznost)
            Case "a-pr_sostav"
                PrSostav(AktMoznost)
            Case "a-matpreg_trg_kniga"
                MaticTrgKniga(AktMoznost)
            Case "a-preg_krslista"
                PKrsLista(AktMoznost)
            Case "a-preg_cbroevi"
                PCBroevi(AktMoznost)
            Case "a-preg_grad"
                PregGradovi(AktMoznost)
            Case "a-preg_klas"
                PreglKtoKlas(AktMoznost)
            Case "a-preg_granal"
                PreglGrAnal(AktMoznost)
            Case "a-preg_sint"
                PreglSint(AktMoznost)
            Case "a-pr_nivo"
                Pregnivo(AktMoznost)
            Case "a-preg_grnar"
                PregGrNar(AktMoznost)
            Case "a-preg_tipnar"
                PregTipNar(AktMoznost)
            Case "a-pregl_tippercen"
                PreglTipPerCen(AktMoznost)
            Case "a-pr_ambal"
                PrKatAmbal(AktMoznost)
            Case "a-preg_komart"
                PregKomArtSifArt(AktMoznost)
            Case "a-pregcrrkodovi"
                PCrrKodovi(AktMoznost)
            Case "a-pr_gr_kup"
                PrGrKup(AktMoznost)
            ' MeniDod3 (a-drugimat)
            Case "a-gregion"
                GRegion(AktMoznost)
            Case "a-divizii"
                Divizii(AktMoznost)
            Case "a-grorg"
                GrOrg(AktMoznost)
            Case "a-mark"
                AMarketi(AktMoznost)
            Case "a-sostav"
                Sostav(AktMoznost)
            Case "a-kurs_lista"
                KursLista(AktMoznost)
            Case "a-cbroevi"
                CarBroj(AktMoznost)
            Case "a-grad"
                Gradovi(AktMoznost)
            Case "a-tip_narac"
                TipoviNaracki(AktMoznost)
            Case "a-nivo"
                Nivo(AktMoznost)
            Case "a-klas"
                Klas(AktMoznost)
            Case "a-granal"
                GrAnal(AktMoznost)
            Case "a-sint"
                Sint(AktMoznost)
            Case "a-grnar"
                GrNar(AktMoznost)
            Case "a-banki"
                Banki(AktMoznost)
            Case "a-kbanki"
                KBanki(AktMoznost)
            ' Both fixed-text codes go to FixTekst and differ only in the letter passed.
            Case "a-fixtekst-n"
                FixTekst(AktMoznost, "G") ' G = FixTekstN, codes from 100
            Case "a-fixtekst"
                FixTekst(AktMoznost, "D") ' D = FixTekst, codes below 100
            Case "a-ambal"
                Ambal(AktMoznost)
            Case "a-komart_altsif"
                KomArtSifArt(AktMoznost)
            Case "a-prevoznik"
                VnesPrevoznik(AktMoznost)
            Case "a-katlisti", "a-katasortlista"
                ' Two codes share KatAsortListi and pass nothing else that differs.
                KatAsortListi(AktMoznost)
            Case "a-grupaweb"
                GrupiWeb(AktMoznost)
            Case "a-podgrweb"
                PodgrupiWeb(AktMoznost)
            Case "a-crrkodovi"
                CRRKodovi(AktMoznost)
            Case "a-spremac"
                Spremac(AktMoznost)
            ' MeniDod4 (a-obrpopisi)
            Case "a-blan_pop_lista"
                BlanPopLista(AktMoznost)
            Case "a-popis"
                Popis(AktMoznost)
            Case "a-rpopis"
                RPopis(AktMoznost)
            Case "a-zpopis"
                ZPopis(AktMoznost)
            Case "a-opopis"
                OPopis(AktMoznost)
            Case "a-genpop"
                GenLPopis(AktMoznost)
            Case "a-od-scanpal"
                PrevzOdScanpal(AktMoznost)
            Case "a-preg_popisi"
                PregPopisi(AktMoznost)
            Case "a-lista_popis"
                ListaPopis(AktMoznost)
            Case "a-art_popis"
                ArtPopis(AktMoznost)
            Case "a-kusok_visok_popis"
                KusokVisokPopis(AktMoznost)
            Case "a-zaliha_popis"
                ZalihaPopis(AktMoznost)
            Case "a-manjak_poceni"
                ManjakPoCeni(AktMoznost)
            Case "a-art_vo_popis"
                ArtVoPopis(AktMoznost)
            Case "a-spor_popisi"
                SporPopisi(AktMoznost)
            ' MeniDod6 (a-sp_otvstav)
            Case "a-kup"
                SpecOtvStaK(AktMoznost)
            Case "a-dob"
                SpecOtvStaD(AktMoznost)
            ' MeniDod7 (a-kompenzacii)
            Case "a-komp_sost"
                SostavuvKomp(AktMoznost)
            Case "a-komp_pec"
                PecKomp(AktMoznost)
            Case "a-komp_anal"
                AnalKompenz(AktMoznost)
            ' MeniDod8 (a-pecdok)
            Case "a-pr_dev_kalk"
                PrDevKalk(AktMoznost)
            Case "a-pec_dev_fra"
                PecDevFra(AktMoznost)
            Case "a-pec_devprofakt"
                PecDevProFakt(AktMoznost)
            Case "a-podg_narac"
                PodgNarac(AktMoznost)
            Case "a-pec_rabnal", "a-servis_rn_pecat"
                ' Two codes with different prefixes share Pecrabnal. Each is checked under its own
                ' code in MeniAkt, so permission for one is looked up separately from the other.
                Pecrabnal(AktMoznost)
            Case "a-odob_zadol"
                OdobrZadol(AktMoznost)
            Case "a-pec_odobzadol_poart"
                PecOdobZadolPoArt(AktMoznost)
            Case "a-pec_konsdok"
                PecKonsDok(AktMoznost)
            Case "a-pec_klist"
                PecKontrList(AktMoznost)
            ' MeniDod9 (a-fin_razl)
            Case "a-vnes_finrazl"
                DokFinRazl(AktMoznost)
            ' UprosKart serves two codes, and the second argument is the only difference between
            ' the calls.
            Case "a-upr_kart"
                UprosKart(AktMoznost, "") ' standard mode, hands its rows to a-vnes_finrazl
            Case "a-upr-grupa"
                UprosKart(AktMoznost, "G") ' G = by group of units
            Case "a-pregl_finrazl"
                PreglFinRazl(AktMoznost)
            Case "a-anal_finrazl"
                AnalFinRazl(AktMoznost)
            Case "a-pocnabceni"
                PocNabCeni(AktMoznost)
            Case "a-pregpoc_nabC"
                PregPocNabC(AktMoznost)
            Case "a-obr-kniz-razl-fin"
                ObrabKnizRazlFin(AktMoznost)
            ' MeniDod10 (a-blagajna)
            Case "a-blag_izv"
                BlagIzv(AktMoznost)
            Case "a-anal_kasovi"
                AnalKasovi(AktMoznost)
            Case "a-zb_kaspregl"
                ZbKasPregl(AktMoznost)
            Case "a-kasa_primi"
                KasaPrimi(AktMoznost)
            Case "a-rabfisc"
                RabFiscPrn(AktMoznost)
            Case "a-devkasa"
                ' The same Kasa launcher as "a-kasa" near the top of the table, with the other
                ' mode letter.
                Kasa(AktMoznost, "D") ' D = foreign-currency till
            Case "a-knzblag"
                KnizBlagGLK(AktMoznost)
            Case "a-prov_knz_nal_blag"
                ProvKnizNaloziVoBlag(AktMoznost)
            ' MeniDod11 (a-plan)
            Case "a-plan-az"
                PlanAz(AktMoznost)
            Case "a-plan-az-god"
                PlanAzGod(AktMoznost)
            Case "a-plan_real_period"
                PlanRealPeriod(AktMoznost)
            Case "a-plan_pomes"
                PreglPlanPoMes(AktMoznost)
            Case "a-pr_planovi"
                PrPlanovi(AktMoznost)
            Case "a-planrabat"
                PreglPlanRabat(AktMoznost)
            ' MeniDod12 (a-proiz)
            Case "a-treb-proiz"
                TrebProiz(AktMoznost, "T") ' T = requisition
            Case "a-priem-proiz"
                TrebProiz(AktMoznost, "P") ' P = receipt of production
            Case "a-semi_fix"
                SemiFix(AktMoznost)
            Case "a-smeni"
                SmeniProizv(AktMoznost)
            Case "a-pvopo_rabnal"
                PregPvoPoRabNal(AktMoznost)
            Case "a-pregl_fixtros"
                PreglFixTrosPer(AktMoznost)
            Case "a-potr_norm"
                PotrPoNorm(AktMoznost)
            Case "a-potr_sur"
                PotrosSur(AktMoznost)
            Case "a-proizv_votek"
                PvoVoTek(AktMoznost)
            Case "a-pregl_sema_fixtros"
                PregSemaFixTros(AktMoznost)
            Case "a-kalo_razl"
                KaloRazl(AktMoznost)
            Case "a-ceni_otst"
                OtstCeni(AktMoznost)
            ' MeniDod13 (a-prodmestgrp)
            Case "a-tipprodmesto"
                TipProdMesto(AktMoznost)
            Case "a-golprodmesto"
                FrizGolProdM(AktMoznost)
            Case "a-prodmest"
                ProdMest(AktMoznost)
            Case "a-vnes_prodmest"
                StaProdMest(AktMoznost)
            Case "a-kart_prodmest"
                KartProdMest(AktMoznost)
            Case "a-pecdok_prodmest"
                PecDokProdMest(AktMoznost)
            Case "a-preg_prodmest"
                PregProdMest(AktMoznost)
            ' MeniDod14 (a-podel_art)
            Case "a-podel_art1"
                PodelArt1(AktMoznost)
            Case "a-podel_art2"
                PodelArt2(AktMoznost)
            Case "a-podel_art3"
                PodelArt3(AktMoznost)
            Case "a-podel_art4"
                PodelArt4(AktMoznost)
            Case "a-podel_art5"
                PodelArt5(AktMoznost)
            Case "a-podel_art6"
                PodelArt6(AktMoznost)
            Case "a-podel_art7"
                PodelArt7(AktMoznost)
            Case "a-drgpodel"
                Brand(AktMoznost)
            Case "a-drgpodel1"
                DrgPodel1(AktMoznost)
            Case "a-karakt"
                Karakt(AktMoznost)
            Case "a-formuladef"
                FormulaDef(AktMoznost)
            ' MeniDod15 (a-cenpokomint)
            Case "a-vnes_cenpokomint"
                VnesCenPoKomint(AktMoznost)
            Case "a-preg_cenpokomint"
                PregCenPoKomint(AktMoznost)
            Case "a-spec_cenpokomint"
                SpecCenPoKomint(AktMoznost)
            ' MeniDod16 (a-ambalaza)
            Case "a-sost_ambalaza"
                SostojbaAmbalaza(AktMoznost)
            Case "a-kart_ambalaza"
                KarticaAmbalaza(AktMoznost)
            Case "a-spec_sostamb"
                SpecSostAmb(AktMoznost)
            ' MeniDod17 (a-korisnici)
            Case "a-vnes_kor"
                VnesKor(AktMoznost)
            Case "a-tipkartkor"
                TipKartKor(AktMoznost)
            Case "a-nivocenikartkor"
                NivoCeniKartKor(AktMoznost)
            Case "a-cenkartkor"
                CenKartKor(AktMoznost)
            Case "a-pregl_kor"
                PreglKor(AktMoznost)
            Case "a-dnizv_kor"
                DnPromKor(AktMoznost)
            Case "a-spec_kor"
                SpecKor(AktMoznost)
            Case "a-kart_kor"
                KartKor(AktMoznost)
            Case "a-speckomint_kor"
                SpecKomKor(AktMoznost)
            ' KartProm and KartPromPromKom both take a mode letter. "F" is passed to both
            ' launchers, "U" only to KartProm.
            Case "a-kartprom"
                KartProm(AktMoznost, "F") ' F = account
            Case "a-kartupl"
                KartProm(AktMoznost, "U") ' U = payment
            Case "a-kartupl_kom"
                KartPromPromKom(AktMoznost, "F") ' account, only the client may change
            Case "a-promkomintska_grupno"
                KartPromKorGrupno(AktMoznost)
            Case "a-grpuplkor"
                GrpUplKor(AktMoznost)
            Case "a-prom_kartkor"
                ObrPromKartKor(AktMoznost)
            Case "a-vnes_fakt_za_kom"
                VnesFaktZaKom(AktMoznost)
            Case "a-kart_preglfakt"
                PregFaktKor(AktMoznost)
            Case "a-kart_preglkomint"
                PregKomintKor(AktMoznost)
            Case "a-top_poart_kartkor"
                TopPoArtKartKor(AktMoznost)
            ' MeniDod18 (a-fittab)
            Case "a-fitab"
                FiTabela(AktMoznost)
            Case "a-pregl_fitab"
                PreglFiTab(AktMoznost)
            Case "a-pregl_per_fitab"
                PreglPerFiTab(AktMoznost)
            Case "a-pregl_def_fitab"
                PreglDefFiTab(AktMoznost)
            ' MeniDod19 (a-nar_pvoisp)
            Case "a-nar-skr"
                NarSkr(AktMoznost)
            ' PlanPer is one of three launchers in this table that receive NekojParam. Whatever
            ' the caller passed arrives unchanged, including Nothing, or the "Dir..." or
            ' "unit,type,number" string when the call fell through from MeniAktDir or
            ' MeniAktNarac.
            Case "a-planper"
                PlanPer(AktMoznost, NekojParam)
            Case "a-narac_komerc"
                NaracOdKomerc(AktMoznost)
            Case "a-plan_pvo"
                PlanPvo(AktMoznost)
            Case "a-plan_isp"
                PlanIsp(AktMoznost)
            Case "a-pec_nednarac"
                PecNedNarac(AktMoznost)
            Case "a-pregl_nednar"
                PreglNedNar(AktMoznost)
            Case "a-spor_pvo_narac"
                SporPvoNarac(AktMoznost)
            ' MeniDod20 (a-mcengrorg)
            Case "a-CenGrOrg"
                CeniGrOrg(AktMoznost, True) ' selling-price screen
            Case "a-ceni_po_grorged"
                PrCeniPoGorgEd(AktMoznost)
            Case "a-sporedba"
                SporedbaFixCeni(AktMoznost)
            Case "a-tippercen"
                TipPerCenovnik(AktMoznost)
            Case "a-percenceni"
                PerCenCeni(AktMoznost)
            Case "a-percenceniredov"
                PerCenCeniRedov(AktMoznost)
            Case "a-percen-grorg"
                ObrPerCenGrOrg(AktMoznost)
            Case "a-pregl_percen"
                PreglPerCen(AktMoznost)
            Case "a-spec_percen"
                SpecPerCen(AktMoznost)
            Case "a-zal-po-percen"
                ZalPoPerCen(AktMoznost)
            Case "a-grpmarza"
                GrpMarzi(AktMoznost)
            Case "a-grppromcenasemamarza"
                GrpPromCenaSemaMarza(AktMoznost)
            Case "a-pregl_nesprovpromC"
                PreglNesprovC(AktMoznost)
            ' MeniDod21 (a-prodceni)
            Case "a-promfixcart"
                ObrPromFixCArt(AktMoznost)
            Case "a-prommagcena"
                ObrSmeniMagCena(AktMoznost)
            ' MeniDod22 (a-kamati)
            Case "a-kstapki"
                VnKStapki(AktMoznost)
            Case "a-klistad"
                VnesQualerexListi(AktMoznost)
            Case "a-klpokart"
                PresmQualerexPoKart(AktMoznost)
            Case "a-pecklisti"
                PecKListi(AktMoznost)
            Case "a-anal_kamlisti"
                AnalQualerexListi(AktMoznost)
            Case "a-kstapki1"
                VnesDrQualerexStapki(AktMoznost)
            ' MeniDod23 (a-razlprod)
            Case "a-vnes_razlprod"
                ' RazlProdVnes takes "N" here; the financial variant on the next case passes "D".
                RazlProdVnes(AktMoznost, "N")
            Case "a-vnes_razlprod_fin"
                RazlProdVnes(AktMoznost, "D") ' D = financial difference only
            Case "a-pregl_razlprod"
                PreglRazlProd(AktMoznost)
            Case "a-anal_razlprod"
                AnalRazlProd(AktMoznost)
            ' MeniDod24 (a-pec_etik)
            Case "a-pec_labeli"
                ' These four launchers take their mode from PecEtikPoNovo, a value read from
                ' outside this method at the time of the call. The matching codes in MeniDod73
                ' further down always pass "D". For example, "a-pec_labeli" and "a-pec_lab_razl2"
                ' reach PecLabeli with the same mode only when PecEtikPoNovo holds "D".
                PecLabeli(AktMoznost, PecEtikPoNovo)
            Case "a-pec_lab_prdok"
                PecLabPoDok(AktMoznost, PecEtikPoNovo)
            Case "a-pec_lab_tekzal"
                PecLabTekZal(AktMoznost, PecEtikPoNovo)
            Case "a-pec_lab_ponar"
                PecLabPoNar(AktMoznost, PecEtikPoNovo)
            Case "a-etik_komint"
                ' PecEtikKomint is the one launcher in this group that gets no mode argument.
                PecEtikKomint(AktMoznost)
            ' MeniDod25 (a-dnevnik)
            Case "a-vnes_dnev"
                VnesDnAkt(AktMoznost)
            Case "a-preg_dnev"
                PregDnAkt(AktMoznost)
            ' MeniDod26 (a-tros_naplata)
            Case "a-trospatn"
                TrosPatn(AktMoznost)
            Case "a-izv_zanaplata"
                IzvZaNaplata(AktMoznost)
            Case "a-preg_doktros"
                PregDokTros(AktMoznost)
            ' MeniDod27 (a-podel_komint)
            Case "a-gtipkup"
                GTipkup(AktMoznost)
            Case "a-kdr1"
                KDrugo1(AktMoznost)
            Case "a-kdr2"
                KDrugo2(AktMoznost)
            Case "a-kdr3"
                KDrugo3(AktMoznost)
            Case "a-podel4"
                Podelba4(AktMoznost)
            Case "a-podel5"
                Podelba5(AktMoznost)
            Case "a-podel6"
                Podelba6(AktMoznost)
            Case "a-podel7"
                Podelba7(AktMoznost)
            Case "a-vidprodobj"
                VidProdObj(AktMoznost)
            Case "a-kanalprod"
                TipKomint(AktMoznost)
            ' MeniDod28 (a-pregl_podart)
            Case "a-pod_art1"
                PodArt1(AktMoznost)
            Case "a-pod_art2"
                PodArt2(AktMoznost)
            Case "a-pod_art3"
                PodArt3(AktMoznost)
            Case "a-pod_art4"
                PodArt4(AktMoznost)
            Case "a-pod_art5"
                PodArt5(AktMoznost)
            Case "a-pod_art6"
                PodArt6(AktMoznost)
            Case "a-pod_art7"
                PodArt7(AktMoznost)
            Case "a-pdrgpodel"
                PregBrand(AktMoznost)
            Case "a-drg_podel1"
                DrgPodel10(AktMoznost)
            ' MeniDod29 (a-pregl_podkom)
            Case "a-pregtipkup"
                PTipKup(AktMoznost)
            Case "a-pod_kom1"
                PodKom1(AktMoznost)
            Case "a-pod_kom2"
                PodKom2(AktMoznost)
            Case "a-pod_kom3"
                PodKom3(AktMoznost)
            Case "a-pod_kom4"
                PodKom4(AktMoznost)
            Case "a-pod_kom5"
                PodKom5(AktMoznost)
            Case "a-pod_kom6"
                PodKom6(AktMoznost)
            Case "a-pod_kom7"
                PodKom7(AktMoznost)
            Case "a-pregvidprod"
                PregVidProd(AktMoznost)
            Case "a-pregkanalprod"
                PregKanProd(AktMoznost)
            ' MeniDod30 (a-pregledi_amb)
            Case "a-ambalkartkom_PP"
                AmbalKartPP(AktMoznost)
            Case "a-zbpr_ambkup"
                ZbPrAmbKup(AktMoznost)
            Case "a-sost_ambkup"
                SostAmbKup(AktMoznost)
            Case "a-kart_ambkup"
                KartAmbKup(AktMoznost)
            Case "a-zbpr_amboe"
                ZbPrAmbOE(AktMoznost)
            Case "a-sost_amboe"
                SostAmbOE(AktMoznost)
            Case "a-kart_amboe"
                KartAmbOE(AktMoznost)
            Case "a-anal_amb"
                AnalAmbDok(AktMoznost)
            Case "a-popis_amb"
                PopisAmb(AktMoznost)
            ' MeniDod31 (a-sled_narac)
            Case "a-anal_narac"
                AnalSledNarac(AktMoznost)
            Case "a-sost_narac"
                SostNarac(AktMoznost)
            ' PotvNarac also receives NekojParam exactly as MeniAkt got it.
            Case "a-potv_narac"
                PotvNarac(AktMoznost, NekojParam)
            ' MeniDod32 (a-cekovi)
            Case "a-vnes_cekovi"
                VnesCekovi(AktMoznost)
            Case "a-spec_cekovi"
                SpecCekovi(AktMoznost)
            ' MeniDod33 (a-izvestai_pp)
            Case "a-dnizvdistr_PP"
                DnIzvDistrPP(AktMoznost)
            Case "a-izvprom_PP"
                IzvPromPP(AktMoznost)
            Case "a-prod_per_art"
                ProdArtPP(AktMoznost)
            Case "a-prod_sofmag"
                ProdSofMagPP(AktMoznost)
            Case "a-prod_period"
                ProdVoPeriodPP(AktMoznost)
            Case "a-spis_fakt"
                SpisokFakt(AktMoznost)
            Case "a-stasani_fakt"
                StasaniFakt(AktMoznost)
            ' MeniDod34 (a-kafana)
            Case "a-cengrorg1"
                CeniGrOrg1(AktMoznost)
            Case "a-gotovsurovorg"
                GotSurOrg(AktMoznost)
            Case "a-gsostav"
                GSostav(AktMoznost)
            Case "a-raskn-norm"
                RasknNorm(AktMoznost)
            Case "a-raskn-norm-prom"
                RasknNormProm(AktMoznost, "P") ' P = by turnover document types
            Case "a-raskn-promet"
                ObrKonsolProm(AktMoznost)
            Case "a-art_beznorm"
                PreglArtBezNorm(AktMoznost)
            Case "a-pregl_norm_gorged"
                PreglNormGOrgEd(AktMoznost)
            Case "a-nerask_stavki"
                NeraskStavki(AktMoznost)
            Case "a-kontr_art_kaf"
                KontrIzvArtKafana(AktMoznost)
            ' MeniDod35 (a-ZalMMO_Treb)
            Case "a-optzal_oe"
                OptimZalOE(AktMoznost)
            Case "a-optzal_oe_oe"
                ObrOptZalPoOe(AktMoznost)
            ' ZalMMO serves two codes and gets "N" for this one.
            Case "a-zal_mmo"
                ZalMMO(AktMoznost, "N")
            Case "a-mmo-1"
                ZalMMO(AktMoznost, "D") ' D = reduced layout
            Case "a-pregoptzal_oe"
                PregOptZalOE(AktMoznost)
            ' MeniDod36 (a-nalozi_stranstvo)
            Case "a-1450"
                VnesDoznaki(AktMoznost)
            Case "a-anal_1450"
                Anal1450(AktMoznost)
            ' MeniDod37 (a-uprav-ispor)
            Case "a-obrspremnar"
                ObrSpremNar(AktMoznost, "Z") ' Z = order for preparation, P = review, O = recall
            Case "a-preglnar"
                ObrSpremNar(AktMoznost, "P")
            Case "a-obrotspremnar"
                ObrSpremNar(AktMoznost, "O")
            Case "a-obrzatvfri"
                ObrOtvZatvFri(AktMoznost, "Z") ' Z = confirm, P = review, O = reopen
            Case "a-preglfri"
                ObrOtvZatvFri(AktMoznost, "P")
            Case "a-obrotvfri"
                ObrOtvZatvFri(AktMoznost, "O")
            Case "a-blok-komint"
                Blok_1_Komint(AktMoznost)
            Case "a-blok-kom-avt"
                BlokKomintAvt(AktMoznost)
            Case "a-anal_blokkom"
                AnalBlokKom(AktMoznost)
            Case "a-transnal"
                TransportenNalog(AktMoznost)
            Case "a-pregl_transpnal"
                PreglTranspNal(AktMoznost)
            ' MeniDod38 (a-vidvozila)
            Case "a-vnes_vidvozila"
                VnVidVozila(AktMoznost)
            Case "a-cen_vidvozila"
                CenPoVidVozila(AktMoznost)
            Case "a-preg_vidvozila"
                PregVidVozila(AktMoznost)
            Case "a-pregC_vidvozila"
                PregCVidVozila(AktMoznost)
            ' MeniDod39 (a-cen_artper)
            Case "a-uslkomper2cart", "a-uslkomperkupkomb", "a-uslkomperkupdob", "a-uslkomper2kdr1", _
                "a-uslkompergrkupkomb", "a-uslkomperkupa3"
                ' Six codes, spread over two source lines by the line continuation, all reach
                ' UslKomercPer. The call passes nothing but the code, so AktMoznost is the only
                ' argument that tells them apart.
                UslKomercPer(AktMoznost)
            Case "a-pregl_cenartper"
                PreglCenovnikArtPer(AktMoznost)
            Case "a-cenartper_ist"
                PreglCenovniciIst(AktMoznost)
            Case "a-cen_so_zal"
                CenovnikZaliha(AktMoznost)
            ' MeniDod41 (a-izv_kons)
            Case "a-sost_kons"
                SostKons(AktMoznost)
            Case "a-kart_kons"
                KartKons(AktMoznost)
            ' MeniDod42 (a-fin_odb)
            Case "a-vnes_finodb"
                ObrabOdob(AktMoznost)
            Case "a-poed-vnes_finodb"
                PoedVnesFinOdobr(AktMoznost)
            Case "a-pec_finodb"
                PecOdob(AktMoznost)
            Case "a-anal_finodb"
                AnalFinOdob(AktMoznost)
            ' MeniDod44 (a-manag_rep)
            Case "a-man_SalesToTrade"
                SalesToTrade(AktMoznost)
            Case "a-man_TopCustRep"
                TopCustRep(AktMoznost)
            Case "a-man_CallSheet"
                CallSheet(AktMoznost)
            Case "a-prod_obj_brojn"
                ProdPoObjBrojnost(AktMoznost)
            ' MeniDod45 (a-ev_kontrbr)
            Case "a-magstavr"
                MagStavrVnes(AktMoznost)
            Case "a-kartart_kontrbr"
                KartArtKontrBr(AktMoznost)
            Case "a-kart_nalot"
                KarticaNaLot(AktMoznost)
            Case "a-zalart_kontrbr"
                ZalArtKontrBr(AktMoznost)
            Case "a-mag_sporedba"
                MagSporedba(AktMoznost)
            Case "a-spor_zal_lot_mat"
                SporZalMatLot(AktMoznost)
            Case "a-pecetik_kontrlist"
                PecEtikPoKontrList(AktMoznost)
            Case "a-popis-whm"
                PopisWHM(AktMoznost)
            ' MeniDod46 (a-trg_kniga_gl)
            Case "a-trg_kniga"
                TrgKniga(AktMoznost)
            Case "a-trg_kniga_disk"
                TrgKnigaDisk(AktMoznost)
            Case "a-anal_knigatrg"
                AnalKnigaTrg(AktMoznost)
            ' MeniDod47 (a-rabceniplan)
            Case "a-ceniplanski"
                CeniPlanski(AktMoznost)
            Case "a-pregceniplan"
                PregCeniPlan(AktMoznost)
            Case "a-anal_plancen"
                AnalPlanCen(AktMoznost)
            Case "a-sporplanceni"
                SporedbaPlanskiCeni(AktMoznost)
            ' MeniDod48 (a-zb-fakt)
            Case "a-zb-mark-prev"
                ZbMarkPrev(AktMoznost)
            Case "a-zb-prev-form"
                ZbPrevForm(AktMoznost)
            Case "a-pregl-zbdok"
                PreglZbDokr(AktMoznost)
            Case "a-pregl-obicdokr"
                PreglObicDokr(AktMoznost)
            Case "a-KontrZbDok"
                KontrZbDokr(AktMoznost)
            Case "a-zatv-den-isp"
                ZatvDenIsp(AktMoznost)
            Case "a-otvzbfra"
                OtvZbFra(AktMoznost)
            ' MeniDod49 (a-uprav-komerc-usl)
            Case "a-komercusltip"
                KomercUslTipKom(AktMoznost)
            Case "a-komercuslkup"
                KomercUslKup(AktMoznost)
            Case "a-opst_usl_kom"
                OpstiUslPoKomint(AktMoznost)
            Case "a-preg_kol_rab"
                PreglKolRab(AktMoznost)
            Case "a-vnes_akciipromo"
                VnAkciiPromo(AktMoznost)
            Case "a-pregl_akcii"
                PreglAkcii(AktMoznost)
            Case "a-zbpoart_akcii"
                ZbPoArtAkcii(AktMoznost)
            Case "a-preglprod_akcii"
                PreglProdAkcii(AktMoznost)
            Case "a-detpregl_akcii"
                DetPreglAkcii(AktMoznost)
            Case "a-kontr_akcii"
                KontrPregAkcii(AktMoznost)
            Case "a-presmakcrabat"
                OdobrPresmAkcPaket(AktMoznost)
            ' MeniDod50 (a-izv-Nestle)
            Case "a-SalesToTrade"
                SalesTrade(AktMoznost)
            Case "a-sttc"
                SalesTradeChannel(AktMoznost)
            Case "a-mes_kanali"
                MesPoKanali(AktMoznost)
            Case "a-mes_trade"
                MesPoTipKup(AktMoznost)
            Case "a-mes_area"
                MesPoReg(AktMoznost)
            Case "a-mes_izv_nes"
                MesIzvNes(AktMoznost)
            Case "a-sol"
                SoldDistr(AktMoznost)
            Case "a-outof"
                IzvOutOf(AktMoznost)
            Case "a-CRR_KPI"
                CRRKPI(AktMoznost)
            Case "a-sttkupbrend"
                STTKupBrend(AktMoznost)
            Case "a-stt_pokomerc"
                STTPoKomerc(AktMoznost)
            Case "a-ekvivart"
                EkvivArt(AktMoznost)
            Case "a-crr-rpt", "a-cfr-rpt"
                ' As with PregOE, two codes share one launcher and only AktMoznost separates them.
                CRR_Report(AktMoznost)
            ' MeniDod52 (a-fabr-gradsko)
            Case "a-recepturi"
                SostavKontr(AktMoznost)
            Case "a-plan-pro-tre"
                PlanProTre(AktMoznost)
            Case "a-rand_GR"
                RandemanGR(AktMoznost)
            Case "a-pec_treb_GR"
                PecTrebGR(AktMoznost)
            Case "a-preg_sost_GR"
                PregSostavKontr(AktMoznost)
            ' MeniDod53 (a-mesobr)
            Case "a-vlezporand"
                VlezPoRandeman(AktMoznost)
            Case "a-rand-meso"
                RandMeso(AktMoznost)
            Case "a-kontr-meso"
                KontrMeso(AktMoznost)
            Case "a-kartart_altkol"
                KartArtMeso(AktMoznost)
            Case "a-nar-skrM"
                NarSkrM(AktMoznost)
            ' MeniDod54 (a-evid_poboigol)
            Case "a-prod_poboigol"
                ProdPoboiGol(AktMoznost)
            Case "a-kontr_pregl_prom"
                KontrPoboiGol(AktMoznost)
            Case "a-podg_narac_prodzal"
                NaracPoboiGol(AktMoznost)
            ' MeniDod55 (a-servis)
            Case "a-servis_rn_priem"
                ' From the menu, the service intake gets "N", as does the closing code below. A
                ' Dir-prefixed call for "a-servis_rn_priem" goes to DirRabNalServis, which takes
                ' its system from NekojParam3 instead. The ZIK intake in MeniDod95 is a separate
                ' launcher given "D".
                PriemServisRabNal(AktMoznost, "N") ' N = standard service system
            Case "a-servis_rn_zatv"
                ZatvServisRabNal(AktMoznost, "N")
            Case "a-servis_rn_pregl"
                ServisPreglRN(AktMoznost)
            Case "a-servis_rn_kartica"
                ServisKartRN(AktMoznost)
            Case "a-potr-servis", "a-servis_rn_tros"
                ' Two codes share ServisPreglTros, with only the code passed to tell them apart.
                ServisPreglTros(AktMoznost)
            ' MeniDod56 (a-uprav-narac)
            Case "a-obr-narac-kup"
                ObrNaracKup(AktMoznost)
            Case "a-pnar_odloz_ispor"
                PreglNarOdlIspor(AktMoznost)
            ' MeniDod57 (a-malopr)
            Case "a-prod"
                Malopr(AktMoznost)
            Case "a-nacplak"
                NacPlak(AktMoznost)
            Case "a-dnizv_maloprod"
                DnIzvMaloprod(AktMoznost)
            ' MeniDod58 (a-evserbr)
            Case "a-pecetik_serbr"
                PecEtikDokSerbr(AktMoznost)
            Case "a-pec_paklista"
                PecPakLista(AktMoznost)
            Case "a-spor_magmat_zal"
                SporZalMagMatRabotenje(AktMoznost)
            Case "a-mag_kartart"
                MagKartArt(AktMoznost)
            ' MeniDod59 (a-whm)
            Case "a-magpromstatus"
                MagPromStatus(AktMoznost, "S")
            Case "a-magpromlokac"
                MagPromStatus(AktMoznost, "L") ' L = location, S = status
            Case "a-brisenje-dok"
                BrisiDok(AktMoznost)
            Case "a-mag_priemizlez"
                PreglMatDok(AktMoznost)
            Case "a-mag_promlokstatus"
                PreglPromLokStatus(AktMoznost)
            Case "a-mag_sost"
                PreglMagSost(AktMoznost)
            Case "a-wms-kritzal"
                WMSKritZal(AktMoznost)
            Case "a-spec_WMSdok"
                SpecWSMDok(AktMoznost)
            Case "a-anal_WMSdok"
                AnalWSMDok(AktMoznost)
            Case "a-anal_scan_lista"
                AnalSkanLista(AktMoznost)
            Case "a-pecetik_slob"
                PecSlobBarKod(AktMoznost)
            Case "a-etik-rok-lot"
                EtikWHMRokLot(AktMoznost)
            ' MeniDod60 (a-mlek)
            Case "a-otkupmleko"
                OtkupMleko(AktMoznost)
            Case "a-merenjazaart"
                MerenjaZaArt(AktMoznost)
            Case "a-pregl-merenja_za_art"
                PreglOtkup(AktMoznost, False) ' False = milk-fat measurements
            Case "a-obrzbpri"
                PresmZaZbDok(AktMoznost)
            Case "a-pregmlek"
                PreglOtkup(AktMoznost, True) ' True = purchase review
            Case "a-pec_presm_otkup"
                PecPresmOtkup(AktMoznost)
            Case "a-isplatni_listi"
                IsplatniListi(AktMoznost)
            Case "a-cenovnikotkup"
                CenovnikOtkup(AktMoznost)
            Case "a-preglcenovnikotkup"
                PreglCenovnikOtkup(AktMoznost)
            Case "a-otkbeleska"
                PreglOtkBeleska(AktMoznost)
            ' MeniDod61 (a-zv_izvrealiz)
            Case "a-prodZV_ekst_int"
                ProdZV_EkstInt(AktMoznost)
            Case "a-intreal_mes"
                IntRealZV_Mes(AktMoznost)
            Case "a-zv_perfinizv"
                ZV_PerFinIzv(AktMoznost)
            Case "a-zv_zalpomes"
                ZV_ZalPoMes(AktMoznost)
            Case "a-zv_proizpomes"
                ZV_ProizPoMes(AktMoznost)
            Case "a-zv_opstitros"
                ZV_OpstiTros(AktMoznost)
            Case "a-zv_realizacija"
                ZV_Realizacija(AktMoznost)
            ' MeniDod62 (a-whmmagdef)
            Case "a-sekkonf"
                WhmMagSekKonf(AktMoznost)
            Case "a-lokkonf"
                WhmMagLokKonf(AktMoznost)
            Case "a-gener_lokacii"
                GenerWMSLokac(AktMoznost)
            Case "a-prsekmag"
                PreglSolsalixMag(AktMoznost)
            Case "a-prlokacmag"
                PreglLokacMag(AktMoznost)
            Case "a-pec_lok_whm"
                PecEtikLokWHM(AktMoznost)
            Case "a-whmlokacgrupi"
                WhmLOkacGrupi(AktMoznost)
            Case "a-katstatus"
                KatStatus(AktMoznost)
            Case "a-tippakuv"
                TipPakuv(AktMoznost)
            Case "a-barpak"
                AbarPak(AktMoznost)
            Case "a-pregl-abarpak"
                PreglABarPak(AktMoznost)
            Case "a-operatori"
                Operatori(AktMoznost)
            Case "a-whm_priv_oper"
                PrivilOperWHM(AktMoznost)
            ' MeniDod64 (a-kreditiev)
            Case "a-kredit"
                ' Menu use of "a-kredit" opens Kredit with the code alone. With a Dir prefix,
                ' MeniAktDir passes the kind, the loan number and NekojObj to DirKredit instead.
                Kredit(AktMoznost)
            Case "a-upl_pokredit"
                UplPoKredit(AktMoznost)
            Case "a-pecdok_kredit"
                PecDokKredit(AktMoznost)
            Case "a-pregledkredit"
                PregledKredit(AktMoznost)
            Case "a-kartkredit"
                KartKredit(AktMoznost)
            Case "a-specifkredit"
                SpecifKrediti(AktMoznost)
            Case "a-kreditskaladatum"
                KreditSkala(AktMoznost)
            Case "a-zatv-kredit"
                ZatvKredit(AktMoznost)
            Case "a-opomenakredit"
                OpomenaKredit(AktMoznost)
            Case "a-kreditstatus"
                KreditStatus(AktMoznost)
            Case "a-kredittipopomena"
                KreditTipOpomena(AktMoznost)
            ' MeniDod65 (a-uslpokomint)
            Case "a-cenpodgr_inv"
                CeniPodgrInv(AktMoznost)
            Case "a-cenpodgr"
                CeniPodgr(AktMoznost)
            Case "a-cen_popodg"
                CenPoPodg(AktMoznost)
            ' PregCenKomIzveden is reached from three codes in two groups: "I" here, and "C" and
            ' "K" in MeniDod71.
            Case "a-cen-izveden"
                PregCenKomIzveden(AktMoznost, "I") ' I = derived prices
            ' MeniDod66 (a-kartkor_jalvarex)
            Case "a-vnes_kor_jalvarex"
                VnesKorJalvarex(AktMoznost)
            Case "a-preglkor_jalvarex"
                PreglJalvarexKor(AktMoznost)
            Case "a-spec_prod_po_kor_jalvarex"
                ' ProdPoKorKlub serves two menu groups and is told apart by a fixed string:
                ' "JALVAREX" here and "SOS" in MeniDod69.
                ProdPoKorKlub(AktMoznost, "JALVAREX")
            Case "a-prom_kartkor_jalvarex"
                ObrPromKartKorJalvarex(AktMoznost)
            Case "a-mail_jalvarex"
                EMailJalvarex(AktMoznost)
            ' MeniDod67 (a-cenpokomintdog)
            Case "a-vnes_cenpokomint_dog"
                VnesCenPoKomintDog(AktMoznost)
            Case "a-preg_cenpokomint_dog"
                AnalCenDog(AktMoznost)
            Case "a-spec_cenpokomint_dog"
                SpecCenDog(AktMoznost)
            Case "a-pec_cenpokomint_dog"
                PecCenDog(AktMoznost)
            ' MeniDod68 (a-trosok)
            Case "a-trosokmesto"
                TrosokMesto(AktMoznost)
            Case "a-trosokvid"
                TrosokVid(AktMoznost)
            Case "a-trosok4tip"
                Trosok4Tip(AktMoznost)
            Case "a-konfazurtros"
                KonfAzurTros(AktMoznost)
            ' MeniDod69 (a-kartkor_sos)
            Case "a-spec_prod_po_kor_sos"
                ProdPoKorKlub(AktMoznost, "SOS")
            Case "a-excel-kartkor"
                ExcelKartKor(AktMoznost)
            ' MeniDod70 (a-ruti)
            Case "a-rutiplan"
                RutiPlan(AktMoznost)
            Case "a-rutizadatum"
                RutiZaDatum(AktMoznost)
            Case "a-rabkalendar"
                RabKalendar(AktMoznost)
            ' Four codes reach PreglRuti, and the calls differ only in the second argument: empty,
            ' "PLAN", "DET" or "PER".
            Case "a-preglruti"
                PreglRuti(AktMoznost, "") ' "" = master routes
            Case "a-preglrutiplan"
                PreglRuti(AktMoznost, "PLAN")
            Case "a-detalruti"
                PreglRuti(AktMoznost, "DET")
            Case "a-periodruti"
                PreglRuti(AktMoznost, "PER")
            ' MeniDod71 (a-uslkom_grp_art)
            Case "a-cenkompodgr"
                CenKomPodgr(AktMoznost)
            Case "a-cenkompodgr-site"
                PregCenKomIzveden(AktMoznost, "C") ' C = combined, client range
            Case "a-cen-komint-pregled"
                PregCenKomIzveden(AktMoznost, "K") ' K = combined, one client
            ' MeniDod72 (a-evvoz)
            Case "a-analvoz"
                AnalVozila(AktMoznost, "")
            Case "a-kart-voz"
                AnalVozila(AktMoznost, "KART") ' KART = vehicle card
            Case "a-prod-vozila"
                ProdVozila(AktMoznost)
            Case "a-vozila"
                ' The menu passes False, as for Artikl and Komint. A Dir-prefixed call for
                ' "a-vozila" goes to DirVozila in MeniAktDir instead.
                Vozila(AktMoznost, False)
            Case "a-preglvozila"
                PreglVozila(AktMoznost)
            Case "a-preg-po-brpotv"
                PreglPoBrPotv(AktMoznost)
            ' MeniDod73 (a-pec_labeli2)
            Case "a-pec_lab_razl2"
                PecLabeli(AktMoznost, "D") ' D = the newer label screen PodgPecEtik2
            Case "a-pec_lab_prdok2"
                PecLabPoDok(AktMoznost, "D")
            Case "a-pec_lab_tekzal2"
                PecLabTekZal(AktMoznost, "D")
            ' MeniDod74 (a-komlimit)
            Case "a-komlimitdiv"
                KomLimitDiv(AktMoznost)
            Case "a-preglkomlimitdiv"
                PreglKomLimitDiv(AktMoznost)
            Case "a-preglkomlimitdivarh"
                PreglKomLimitDivArh(AktMoznost)
            ' MeniDod75 (a-sledproekti)
            Case "a-preglproekti"
                PreglProekti(AktMoznost)
            Case "a-proekt"
                Proekt(AktMoznost)
            Case "a-real-proekt"
                RealProekt(AktMoznost)
            Case "a-pec-situacija"
                PecSituacija(AktMoznost)
            Case "a-pregl-dog-realiz"
                PreglDogovReal(AktMoznost)
            Case "a-spec-dog-realiz"
                SpecDogovReal(AktMoznost)
            ' MeniDod76 (a-spec-mat-amb)
            Case "a-vid-mat-pak"
                VidMatPak(AktMoznost)
            Case "a-def-mat-pak"
                DefMatPak(AktMoznost)
            Case "a-proizv_spec_pak"
                ProizSpecMatPak(AktMoznost)
            Case "a-mes_evid_pak"
                MesEvidMatPak(AktMoznost)
            Case "a-god_evid_pak"
                GodEvidMatPak(AktMoznost)
            ' MeniDod77 (a-raspr-komintpat)
            Case "a-komintpat"
                KomintPat(AktMoznost)
            Case "a-pregl-komintpat"
                PreglKomintPat(AktMoznost)
            Case "a-komint-bez-komintpat"
                KomintBezKomintPat(AktMoznost)
            ' MeniDod78 (a-merchandise)
            Case "a-mcpozicii"
                MCKatPozicii(AktMoznost)
            Case "a-mclisti"
                MCListi(AktMoznost)
            Case "a-mcpregtrans"
                PreglTransMC(AktMoznost)
            Case "a-mcsostdat"
                PreglMCSostDat(AktMoznost)
            ' MeniDod80 (a-sm-artpom)
            Case "a-asortiman"
                Asortiman(AktMoznost)
            Case "a-oblast"
                Oblast(AktMoznost)
            Case "a-podoblast"
                PodOblast(AktMoznost)
            Case "a-tipartzal"
                TipArtZal(AktMoznost)
            Case "a-layoutunit"
                LayOutUnit(AktMoznost)
            Case "a-layout"
                LayOut(AktMoznost)
            Case "a-layoutelem"
                LayOutElem(AktMoznost)
            Case "a-edmeri"
                Edmeri(AktMoznost)
            ' MeniDod81 (a-sm-kompom)
            Case "a-presm_grupi"
                PresmGrupi(AktMoznost)
            ' MeniDod82 (a-sm-orgpom)
            Case "a-lokorg"
                LokOrg(AktMoznost)
            ' MeniDod84 (a-gr_anal_konta)
            Case "a-grupikonta"
                GrupiKonta(AktMoznost)
            Case "a-plan-budzet_granal"
                VnPlanBudzetPoGrKonta(AktMoznost)
            Case "a-pregl_budzet_granal"
                ' PreglBudzet is called only from this code in the table, always with "GRANAL".
                PreglBudzet(AktMoznost, "GRANAL")
            ' MeniDod85 (a-nabcena_plan)
            Case "a-nabcena_gotproiz"
                NabCeniPoArt(AktMoznost)
            Case "a-plan_grupa_proiz"
                PlanPatGrProiz(AktMoznost)
            Case "a-pregl_nab_ceni"
                PreglCenNabPoArt(AktMoznost)
            Case "a-mes_izv_real"
                MesecIzvReal(AktMoznost)
            Case "a-spor_plan_ost"
                SporednaPlanOstv(AktMoznost)
            ' MeniDod86 (a-sm-upmal)
            Case "a-sm-cenartprod"
                SMCenArtProd(AktMoznost)
            Case "a-sm-cenartnab"
                SMCenArtNab(AktMoznost)
            Case "a-sm-cendob"
                SMCenDob(AktMoznost)
            Case "a-obrnabdog"
                ObrabSMNabDog(AktMoznost)
            Case "a-pregl_presm_grupi"
                PreglPresmGrupi(AktMoznost)
            ' MeniDod87 (a-evid-proiz)
            Case "a-sifr-linii"
                SifrLinii(AktMoznost)
            Case "a-sifr-mas"
                SifrMasini(AktMoznost)
            Case "a-opermas"
                OperMas(AktMoznost)
            Case "a-pricini-zastoj"
                PriciniZaZastoj(AktMoznost)
            Case "a-vnes-def-normi"
                VnesDefNormi(AktMoznost)
            Case "a-zastoi"
                Zastoi(AktMoznost)
            Case "a-izvzastoi"
                PregIzvZastoi(AktMoznost)
            Case "a-analiza-zastoi"
                PregAnalizaZastoi(AktMoznost)
            ' MeniDod88 (a-odob_zadol)
            Case "a-stadokrodobr"
                StaDokrOdobr(AktMoznost)
            Case "a-anal-odobr-art"
                AnalOdobrArt(AktMoznost)
            ' MeniDod89 (a-proizf)
            Case "a-proizfazi"
                MaskProizFazi(AktMoznost)
            Case "a-proizproces"
                MaskProizProces(AktMoznost)
            Case "a-proizprocesfazi"
                MaskProizProcesFazi(AktMoznost)
            Case "a-rabnal-pp-fazi"
                RabNalProizFazi(AktMoznost)
            ' MeniDod90 (a-plan-gener)
            Case "a-planprodproiz"
                PlanProdProiz(AktMoznost)
            Case "a-pregl-plan-real"
                PodgPreglPlanGener(AktMoznost)
            Case "a-izv-plan-real"
                PodgIzvPlanRealiz(AktMoznost)
            ' MeniDod91 (a-pog-knig)
            Case "a-normpresmtros"
                MaskNormPresmTros(AktMoznost)
            Case "a-pog-plan-tros"
                MaskPlanTrosM(AktMoznost)
            Case "a-plan_tros_mest"
                MaskPlanTrosMTabela(AktMoznost)
            Case "a-pergled_plan_tros_mest"
                PreglPlanTrosMesto(AktMoznost)
            Case "a-plan-rab-po-oper"
                VnesPlanRabPoOper(AktMoznost)
            Case "a-preg-plan-realplan"
                PodgPlanRabPoOper(AktMoznost)
            Case "a-obr-prenplanvoreal"
                ObrPlanRabPoOperVoReal(AktMoznost)
            ' MaskRabPoOperReal is the only launcher here that receives NekojParam2, and it also
            ' gets the enum value AktMaskRabPoOperReal.Real. After a fallback from MeniAktDir or
            ' MeniAktNarac, the two parameters arrive as those routes received them: a "Dir..."
            ' string, or "unit,type,number" with the order ID text.
            Case "a-rab-oper-real2"
                MaskRabPoOperReal(AktMoznost, AktMaskRabPoOperReal.Real, NekojParam, NekojParam2) ' the caller passes the unit and the document number
            Case "a-preg-realplan"
                PodgRabPoOper(AktMoznost)
            Case "a-sintet-vrst-tros"
                PodgIzvPoVrstiNaTrosok(AktMoznost)
            Case "a-planostv-zik"
                PreglPlanOstvZIK(AktMoznost)
            Case "a-izv-parc-srab"
                PreglParcSrab(AktMoznost)
            Case "a-izv-rab-srab"
                PreglRabSrab(AktMoznost)
            ' MeniDod92 (a-elek-labeli)
            Case "a-vnes-labeli"
                VnesElekLabeli(AktMoznost)
            Case "a-zal-elek-labeli"
                ElekLabeliZal(AktMoznost)
            Case "a-razl-elek-labeli"
                ElekLabeliRazl(AktMoznost)
            ' MeniDod93 (a-pog-knig-mat)
            Case "a-vid-mas"
                MaskMasinaVid(AktMoznost)
            Case "a-rabotnik"
                VnesRabotnik(AktMoznost)
            Case "a-maskgrdiviz"
                MaskGrDiviz(AktMoznost)
            Case "a-operac-gr"
                VnesOperacGr(AktMoznost)
            Case "a-operac"
                VnesOperac(AktMoznost)
            Case "a-podoperac"
                PodOperac(AktMoznost)
            ' MeniDod94 (a-mpresm-nabcen)
            Case "a-vnes-cen-tros-mest"
                MaskTrosVCeni(AktMoznost)
            Case "a-def-tros-vid"
                MaskArtTrosVid(AktMoznost)
            Case "a-presm-nabcen-gp"
                ObrPresmNabCenGotProiz(AktMoznost)
            Case "a-pregnabcen-gp"
                PodgPreglNabCenaGotProiz(AktMoznost)
            Case "a-pregplancena-gp"
                PodgNabCenaGotProizTrosok(AktMoznost)
            ' MeniDod95 (a-servis-zemjod)
            Case "a-servis_rn_priem_zik"
                PriemServisRabNal_ZIK(AktMoznost, "D") ' D = alternative (ZIK) system
            Case "a-pregl-rabn-serv-zik"
                PreglRabNalServZIK(AktMoznost)
            ' MeniDod96 (a-stocarstvo)
            Case "a-rasa"
                SifrarnikRasa(AktMoznost)
            Case "a-diviziiopcija"
                DiviziiSoOpcija(AktMoznost, "S") ' S = livestock fields: article, next division, gender
            Case "a-vnes-dokr-stocar"
                VnesDokrStocar(AktMoznost)
            Case "a-anal-dok-stocar"
                PreglAnalDokStocar(AktMoznost)
            Case "a-prevz-neprevz-dok"
                PreglPrevzNeprevzDok(AktMoznost)
            ' Codes that reach MeniAkt from the left menus of the screens and from other callers.
            Case "a-avtkont"
                ' Codes from here down are matched the same way as those above, and each has
                ' already passed ProveriDozvVlez in MeniAkt under its own code.
                AvtKont(AktMoznost)
            Case "a-boi-t"
                Boja(AktMoznost)
            Case "a-brutobilans"
                BrutoBilans(AktMoznost)
            Case "a-def-serii-t"
                SeriiGolemini(AktMoznost)
            Case "a-gambal"
                GAmbal(AktMoznost)
            Case "a-gknal"
                ' Gknal serves the menu and the fallback routes; the journal record path in
                ' MeniAktDir sends the same code to DirGknal with NekojParam2.
                Gknal(AktMoznost)
            Case "a-izvdepoz"
                IzvDepoz(AktMoznost)
            Case "a-izvplakkons"
                IzvPlakKons(AktMoznost)
            Case "a-kart_kontr_pregl"
                KontrPreglKor(AktMoznost)
            Case "a-kartanal"
                KartAnal(AktMoznost)
            Case "a-kartart-pelvelin"
                KartArtPelveLin(AktMoznost)
            Case "a-kartdepoz"
                KartDepoz(AktMoznost)
            Case "a-kartsint"
                KartSint(AktMoznost)
            Case "a-katpakuv"
                KatPakuv(AktMoznost)
            Case "a-konsdok"
                KonsDok(AktMoznost)
            Case "a-mag_etiketi"
                PecEtikMag(AktMoznost)
            Case "a-magstatus"
                MagStatus(AktMoznost)
            Case "a-magzapprerab"
                MagZapPrerab(AktMoznost)
            Case "a-mes_sold"
                ProdImpZalNedMes(AktMoznost)
            Case "a-nar_prod"
                ' "a-nar_prod" reaches NarProd only from here. The Dir and "NADV" routes send it
                ' to DirProfak or DirNarac along with the profak codes.
                NarProd(AktMoznost)
            Case "a-otkup"
                ' Menu use of "a-otkup" opens Otkup with the code alone; a Dir-prefixed call goes
                ' to DirOtkup with both further keys.
                Otkup(AktMoznost)
            Case "a-pec_rnal_per"
                PecRNalPeriod(AktMoznost)
            Case "a-plan_pvosur"
                PlanPotrSur(AktMoznost)
            Case "a-planproizdn"
                PlanProizDn(AktMoznost)
            Case "a-podelnar"
                PodelNar(AktMoznost)
            Case "a-popA_inventar"
                PopAInventar(AktMoznost)
            Case "a-popL_inventar"
                PopLInventar(AktMoznost)
            Case "a-potr_repro"
                PotrRepro(AktMoznost)
            Case "a-pr_gambal"
                PrKatGAmbal(AktMoznost)
            Case "a-preg_konsig"
                PregKonsig(AktMoznost)
            Case "a-pregl-cenpopodgr"
                PregCenKomPodgr(AktMoznost)
            Case "a-preglnalog"
                PreglNalog(AktMoznost)
            Case "a-pregvlzil"
                PreglEvDekl(AktMoznost)
            Case "a-prod_akcii_promo"
                ProdPoAkciiPromo(AktMoznost)
            Case "a-prod_povreme"
                ProdPoVremeAPT5(AktMoznost)
            Case "a-prom-artsif"
                PromSifArt(AktMoznost)
            Case "a-prom_gotpr"
                PromGotPr(AktMoznost)
            Case "a-prom_sur"
                PromSur(AktMoznost)
            Case "a-rand"
                Randeman(AktMoznost)
            Case "a-skr-findok"
                SkrFinDok(AktMoznost)
            Case "a-sostav-t"
                SostavBoi(AktMoznost)
            Case "a-stilovi"
                SifrStilovi(AktMoznost)
            Case "a-tarmodel"
                TarModel(AktMoznost)
            Case "a-velicini-t"
                Golemina(AktMoznost)
            Case "a-verntraenje"
                VernTraenje(AktMoznost)
            Case "a-viddog"
                VidDog(AktMoznost)
            Case "a-vlizl"
                EvDekl(AktMoznost)
            Case "a-zal-pelvelin"
                ZalPelveLin(AktMoznost)
            ' Any code that matched no case ends here after it has already passed ProveriDozvVlez.
            ' Without the "a-dd-" prefix nothing runs, PoslForm stays Nothing, and MeniAkt returns
            ' Nothing. A new menu code therefore needs its own case above, or it does nothing.
            ' With the prefix, DokGeneralen receives the whole code, such as "a-dd-abc", not only
            ' the part after the prefix.
            Case Else
                ' Short documents come from the SkrDok table (MeniParam.ResiSpecMag); MaskDGen reads
                ' its layout there by the code.
                If AktMoznost.StartsWith("a-dd-") Then DokGeneralen(AktMoznost)
        End Select
    End Sub

End Class
