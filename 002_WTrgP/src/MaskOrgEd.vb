' A form that edits one BazaOrgEd record, built on MaskOpst. NacrtajEkran lays out tabs and
' fields, and the DM5, gledaj_dandokmaska, proizvopcorg, kom_vo_org and grad_vo_org parameters
' decide which of them appear. The record object is the shared state. When it raises DodeliOdObj,
' MoiOE_DodeliOdObj copies every value into the controls, and each control's Validated handler
' writes its own value back to the same object. OdPocetok resets the object and reloads the
' controls. Opening hours are stored as hhmm integers, and SrediVreme and PostaviVreme convert
' between those integers and the time pickers.
Imports WTrgP.Konv
Imports WTrgP.modPrv
Imports WTrgP.BazaLayOut

Public Class MaskOrgEd
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents so the record's DodeliOdObj event reaches MoiOE_DodeliOdObj. It holds
    ''' the same instance that the constructor passes to the base form.
    ''' </summary>
    Private WithEvents MoiOE As BazaOrgEd
    ''' <summary>
    ''' These four flags are read once, when each form instance is created, and every test below
    ''' compares them to "D". A changed parameter therefore only takes effect on a newly opened
    ''' form.
    ''' </summary>
    Private bGledajDanDokMaska As String = TekParam.ZemiStr("gledaj_dandokmaska")
    Private bProizvOpcOrg As String = TekParam.ZemiStr("proizvopcorg")
    Private bKomVoOrg As String = TekParam.ZemiStr("kom_vo_org")
    Private bGradVoOrg As String = TekParam.ZemiStr("grad_vo_org")

    Public Sub New(ByVal LokObj As BazaOrgEd, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Assigned after InitializeComponent and before the key control is built, because the Kluc
        ' below is given this object.
        MoiOE = LokObj
        MoiOE.OstaviVrednosti = True

        ' Replaces the key box with a Kluc tied to the record and to the four navigation buttons,
        ' with the key length taken from TekParam.DolzOrg.
        txtSifra = New Kluc("OrgEd", TekParam.DolzOrg, MoiOE, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'tab1, Osnovni Podatoci
        KonfPrvGoreY = 2
        ' The tab container that every later NovTabEden call attaches its tab to.
        NovTabCelAnchorGore(MojTabCel, 510)
        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)
        NovGroup(grboxOsn)
        DodPole("m-SifOE", 5, lblSifra, txtSifra)
        DodPole("m-ImeOE", 30, lblIme, txtIme)
        ' With DM5 the first tab shows address, contact and site data. Otherwise it shows the D/N
        ' and M-style flag fields that the DM5 path leaves out.
        If TekParam.DM5 = "D" Then
            DodPole("m-adresa", 30, lblAdresa, txtAdresa)
            DodPole("m-mesto", 15, lblOrgGrad, txtOrgGrad)
            DodPole("m-posta", 6, lblPosta, txtPosta)
            DodPole("m-tel", 14, lblTelefon, txtTelefon)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("m-region"), 4, lblRegion, txtRegion, lblImeRegion, 10)
            ZavrsiGroup(624)
            NovBezGroup()

            DodPoleMe(AltIm.NajdiOpcImeMaska("m2-prodazen"), 4, lblM2Prodazen, txtM2Prodazen)
            DodPoleMe(AltIm.NajdiOpcImeMaska("m2-magacin"), 4, lblM2Magacin, txtM2Magacin)

            DodPoleMe(AltIm.NajdiOpcImeMaska("datum-rabota"), 10, lblDatOrgPoc, txtDatOrgPoc)
            DodPoleMeDesnoTxt(1, 10, lblDatOrgPoc, txtDatOrgKr)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("status"), 2, lblStatusOrg, txtStatusOrg, lblOpisStatusOrg, 10)
            ' Set after DodPoleOpisMe so that the fixed "O/Z" text replaces whatever that call put
            ' in the description label.
            lblOpisStatusOrg.Text = "O/Z"

            NadoluTekMe(0.5)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("man-org"), 3, lblPatMan, txtPatMan, lblImePatMan, 9)
            txtPatMan.SifKupKartFilt = "M3"
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("ref-org"), 3, lblPatRef, txtPatRef, lblImePatRef, 9)
            txtPatRef.SifKupKartFilt = "R3"

            NadoluTekMe(0.5)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("layout"), 4, lblLayOut, txtLayOut, lblImeLayOut, 20)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("lok-org"), 4, lblLokOrg, txtLokOrg, lblImeLokOrg, 20)
            ZavrsiNovBezGroup()
        Else
            ' In this layout the city field appears on the first tab only when grad_vo_org is "D".
            If bGradVoOrg = "D" Then
                DodPole("m-mesto", 20, lblOrgGrad, txtOrgGrad)
            End If
            DodPole("m-GM", 2, lblGM, txtGM, lblDod_GM, "m-dod-GM")
            DodPole("m-MF", 2, lblMF, txtMF, lblDod_MF, "m-dod-MF")
            DodPole("m-sodanok", 2, lblSoDanok, txtSoDanok, lblDod_SoDanok, "m-dod-neda")
            If bGledajDanDokMaska = "D" Then
                ' The field bound to DanDokMaska is shown only when gledaj_dandokmaska is "D".
                ' When it is shown, its Enter handler can prefill it from the SoDanok field.
                DodPole("cen-dan-maska", 2, lblDanDokMaska, txtDanDokMaska, lblDod_DanDokMaska, "m-dod-neda")
            End If
            DodPoleOpis("m-sif_mark", 3, lblSifMark, txtSifMark, lblImeMark, 10)
            DodPole("m-DFin", 2, lblDaliFin, txtDaliFin, lblDodDaNe, "m-dod-neda")

            DodPole("m-proc-spec-popust", 5, lblProcSpecPopust, txtProcSpecPopust)
            DodPole("m-NabFifo", 2, lblNabFifo, txtNabFifo, lblDodDaNeFifo, "m-dod-dane")
            DodPoleDesno("m-planskac", 2, lblPlanskaC, txtPlanskaC, lblDaNePlanskaC, "m-planskac-dn")
            DodPole("m-Nabavni", 2, lblNabavni, txtNabavni, lblDodDaNeNabavni, "m-dod-danepe")
            DodPole("m-PosCenaPren", 2, lblPosCenaPren, txtPosCenaPren, lblDaNePosCenaPren, "m-dod-dane")

            DodPole("m-PreduprNeg", 2, lblPreduprNeg, txtPreduprNeg, lblDaNePreduprNeg, "m-dod-danezabr")
            ' The control-number field is added only for RokKontr values "2", "R" or "K". Any
            ' other value hides it.
            If (TekParam.RokKontr = "2") OrElse (TekParam.RokKontr = "R") OrElse (TekParam.RokKontr = "K") Then
                DodPole("evid-kontr-br", 2, lblDaliRokKontr, txtDaliRokKontr, lblDaNeRokKontr, "m-dod-dane")
            End If
            DodPole("mestoisporaka", 20, lblMestoIsporaka, txtMestoIsporaka)
            DodPole("m-adresa", 30, lblAdresa, txtAdresa)
            ' The customer field is shown for the Welrefen screen set or when kom_vo_org is D.
            If TekParam.PosebniMaski = PosebniMaskiMozni.Welrefen OrElse (bKomVoOrg = "D") Then
                DodPoleOpis("firma", 6, lblSifraKup, txtSifraKup, lblImeKup, 30)
            End If
            DodPole("m-gln", 20, lblGLN, txtGLN)

            ZavrsiGroup(624)
        End If

        ' The extra tab holding the TipMag, Tip_Randeman and in/out document-type fields is built
        ' only when proizvopcorg is "D".
        If bProizvOpcOrg = "D" Then
            ' "Randman" tab
            NovTabEden("rand-skr", MojTabRand, MojTabCel)
            NovContainer(MojTabRand)
            NovBezGroup()

            DodPoleOpisMe("m-tipmag", 2, lblTipMag, txtTipMag, lblOTip_Mag, 20)
            DodPoleOpisMe("m-tiprand", 2, lblTip_Randeman, txtTip_Randeman, lblOTip_Randeman, 20)

            DodPoleMe("m-tipdvlred", 12, lblTipD_Vlez_Redoven, txtTipD_Vlez_Redoven)

            DodPoleMeDesno("m-tipdizlred", 12, lblTipD_Izlez_Redoven, txtTipD_Izlez_Redoven)
            ' Applied after DodPoleMeDesno has placed the label: it is widened by 10 and moved
            ' left by 6, so these two lines must stay after that call.
            lblTipD_Izlez_Redoven.Width += 10
            lblTipD_Izlez_Redoven.Left -= 6

            ' Both description labels get fixed resource texts instead of names looked up from the
            ' codes.
            lblOTip_Mag.Text = resTek.GetStrRob("m-opistipmag")
            lblOTip_Randeman.Text = resTek.GetStrRob("m-opistiprand")
            ZavrsiNovBezGroup()
        End If

        ' With DM5 a further tab repeats the site fields and adds the weekday opening hours.
        If TekParam.DM5 = "D" Then
            NovTabEden("dop-podat", MojTabDM5, MojTabCel)
            NovContainer(MojTabDM5)
            NovBezGroup()
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-region"), 4, lblRegion, txtRegion, lblImeRegion, 10)

            DodPoleMe(AltIm.NajdiOpcImeMaska("m2-magacin"), 4, lblM2Magacin, txtM2Magacin)
            DodPoleMeDesno(AltIm.NajdiOpcImeMaska("m2-prodazen"), 4, lblM2Prodazen, txtM2Prodazen)

            DodPoleMe(AltIm.NajdiOpcImeMaska("datum-rabota"), 10, lblDatOrgPoc, txtDatOrgPoc)
            DodPoleMeDesnoTxt(1, 10, lblDatOrgPoc, txtDatOrgKr)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("status"), 2, lblStatusOrg, txtStatusOrg, lblOpisStatusOrg, 10)
            lblOpisStatusOrg.Text = "O/Z"

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("man-org"), 3, lblPatMan, txtPatMan, lblImePatMan, 9)
            DodPoleDesnoOpisMe(AltIm.NajdiOpcImeMaska("ref-org"), 3, lblPatRef, txtPatRef, lblImePatRef, 9)

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("layout"), 4, lblLayOut, txtLayOut, lblImeLayOut, 20)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("lok-org"), 4, lblLokOrg, txtLokOrg, lblImeLokOrg, 20)

            DodPoleMe("m-adresa", 30, lblAdresa, txtAdresa)
            DodPoleMe("m-tel", 14, lblTelefon, txtTelefon)
            DodPoleMe("m-posta", 6, lblPosta, txtPosta)
            ' On this tab the city field is placed to the right only when grad_vo_org is not "D".
            If bGradVoOrg <> "D" Then
                DodPoleMeDesno("m-mesto", 15, lblOrgGrad, txtOrgGrad)
            End If

            ' One row per weekday: the first picker is the opening time and the DodPoleMeDesnoTxt
            ' one beside it is the closing time. DrugoLoad switches every one of them to time
            ' format.
            NadoluTekMe(1)
            DodPoleMe("m-ponedelnik", 10, lblPon, txtPon)
            DodPoleMeDesnoTxt(1, 10, lblPon, txtPonDo)
            DodPoleMe("m-vtornik", 10, lblVto, txtVto)
            DodPoleMeDesnoTxt(1, 10, lblVto, txtVtoDo)
            DodPoleMe("m-sreda", 10, lblSre, txtSre)
            DodPoleMeDesnoTxt(1, 10, lblSre, txtSreDo)
            DodPoleMe("m-cetvrtok", 10, lblCet, txtCet)
            DodPoleMeDesnoTxt(1, 10, lblCet, txtCetDo)
            DodPoleMe("m-petok", 10, lblPet, txtPet)
            DodPoleMeDesnoTxt(1, 10, lblPet, txtPetDo)
            DodPoleMe("m-sabota", 10, lblSab, txtSab)
            DodPoleMeDesnoTxt(1, 10, lblSab, txtSabDo)
            DodPoleMe("m-nedela", 10, lblNed, txtNed)
            DodPoleMeDesnoTxt(1, 10, lblNed, txtNedDo)

            ZavrsiNovBezGroup()
        End If
    End Sub

    ''' <summary>
    ''' Runs on load. It puts focus on the key field and sets all fourteen weekday pickers to show
    ''' time only. This runs whether or not the DM5 tab that holds them was built.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        txtPon.Format = DateTimePickerFormat.Time
        txtPonDo.Format = DateTimePickerFormat.Time
        txtVto.Format = DateTimePickerFormat.Time
        txtVtoDo.Format = DateTimePickerFormat.Time
        txtSre.Format = DateTimePickerFormat.Time
        txtSreDo.Format = DateTimePickerFormat.Time
        txtCet.Format = DateTimePickerFormat.Time
        txtCetDo.Format = DateTimePickerFormat.Time
        txtPet.Format = DateTimePickerFormat.Time
        txtPetDo.Format = DateTimePickerFormat.Time
        txtSab.Format = DateTimePickerFormat.Time
        txtSabDo.Format = DateTimePickerFormat.Time
        txtNed.Format = DateTimePickerFormat.Time
        txtNedDo.Format = DateTimePickerFormat.Time
    End Sub

    ''' <summary>
    ''' The form uses a fixed height of 620 in every layout.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Starts the form over: the record is reset with Odnovo, then its values are pushed into the
    ''' controls. The first tab and the key field are selected only when the key field is enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MoiOE.Odnovo()

        ' Called directly rather than left to the event, so that the controls show the reset
        ' record as soon as Odnovo returns.
        MoiOE_DodeliOdObj()
        If txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
            MojTabCel.SelectedTab = MojTabOsnPod
        End If
    End Sub

    ''' <summary>
    ''' Copies the whole record into the controls, including controls that the current layout may
    ''' not have placed. The Validated handlers perform the reverse copy.
    ''' </summary>
    Private Sub MoiOE_DodeliOdObj() Handles MoiOE.DodeliOdObj
        Dim MoiObj As BazaOrgEd

        MoiObj = MoiOE
        ' The key is formatted to width 3 by TekProm.SrediSifra. The later ProvImaDokum check
        ' reads this formatted text.
        txtSifra.Text = TekProm.SrediSifra(MoiObj.Sifra_OE.ToString, 3)
        txtIme.Text = MoiOE.ImeOE

        ' A new record under DM5 first gets default flag values, such as GM and MF "M",
        ' CeniSoDanok and OrgDaliFin "D", and the other switches "N" or empty. These are written
        ' into the object before the copy below, so the controls show the defaults.
        If MoiObj.SostObj = SostDataObj.DefiniranNov AndAlso TekParam.DM5 = "D" Then
            MoiObj.GM = "M"
            MoiObj.MF = "M"
            MoiObj.CeniSoDanok = "D"
            MoiObj.DanDokMaska = ""
            MoiObj.SifMark = ""
            MoiObj.OrgDaliFin = "D"
            MoiObj.NabFifo = "N"
            MoiObj.Nabavni = "N"
            MoiObj.PosCenaPriPren = "N"
            MoiObj.PreduprNeg = "N"
            MoiObj.DaliRokKontr = ""
            MoiObj.TipMag = ""
            MoiObj.TipD_Izlez_Redoven = ""
            MoiObj.TipD_Vlez_Redoven = ""
            MoiObj.Tip_Randeman = ""
            MoiObj.Sifra_Kup = ""
            MoiObj.VleciPlanskaC = "N"
            MoiOE.PostaviCepnatKogaVekeMoras(False)
        End If

        txtGM.Text = MoiObj.GM
        txtMF.Text = MoiObj.MF
        txtSoDanok.Text = MoiObj.CeniSoDanok
        txtDanDokMaska.Text = MoiObj.DanDokMaska

        txtSifMark.Text = CStr(MoiObj.SifMark)
        txtDaliFin.Text = CStr(MoiObj.OrgDaliFin)
        txtProcSpecPopust.Text = CStr(MoiObj.ProcSpecPopust)
        txtNabFifo.Text = MoiObj.NabFifo
        txtNabavni.Text = MoiObj.Nabavni
        txtPosCenaPren.Text = MoiObj.PosCenaPriPren
        txtPreduprNeg.Text = MoiObj.PreduprNeg
        txtDaliRokKontr.Text = MoiObj.DaliRokKontr
        txtTipMag.Text = MoiObj.TipMag
        txtTipD_Izlez_Redoven.Text = MoiObj.TipD_Izlez_Redoven
        txtTipD_Vlez_Redoven.Text = MoiObj.TipD_Vlez_Redoven
        txtTip_Randeman.Text = MoiObj.Tip_Randeman
        txtSifraKup.Text = MoiObj.Sifra_Kup
        txtPlanskaC.Text = MoiObj.VleciPlanskaC

        ' The market and customer name labels are refreshed from the codes each time a record is
        ' loaded.
        lblImeMark.Text = BazaMarketi.DajIme(MoiObj.SifMark)
        lblImeKup.Text = UnvKomObj.KomDajIme(MoiObj.Sifra_Kup)

        ' For a record read from the database whose key ProvImaDokum reports as having documents,
        ' the MF, GM and SoDanok fields are locked. The Else branch re-enables them because the
        ' same form moves between records.
        If MoiOE.SostObj = SostDataObj.DefiniranOdBaza AndAlso BazaOrgEd.ProvImaDokum(txtSifra.Text) Then
            txtMF.Enabled = False
            txtGM.Enabled = False
            txtSoDanok.Enabled = False
        Else
            txtMF.Enabled = True
            txtGM.Enabled = True
            txtSoDanok.Enabled = True
        End If
        txtMestoIsporaka.Text = MoiObj.MestoIsporaka
        txtOrgGrad.Text = MoiObj.OrgGrad
        txtRegion.Text = MoiObj.Sifra_Reg
        ' Each code field is followed by a lookup that refreshes its name label from the code just
        ' loaded.
        lblImeRegion.Text = BazaGRegion.ImeDaj(txtRegion.Text)
        txtM2Magacin.Text = MoiObj.m2_magacin
        txtM2Prodazen.Text = MoiObj.m2_prodazen
        ' The stored dates go through ObjVoDate before being assigned to the date pickers.
        txtDatOrgKr.Value = ObjVoDate(MoiObj.Datum_Org_Kr)
        txtDatOrgPoc.Value = ObjVoDate(MoiObj.Datum_Org_Poc)
        txtStatusOrg.Text = MoiObj.Status_org

        txtPatMan.Text = MoiObj.Sifra_Org_Man
        lblImePatMan.Text = BazaPatnici.ImeDaj(txtPatMan.Text)
        txtPatRef.Text = MoiObj.Sifra_Org_Ref
        lblImePatRef.Text = BazaPatnici.ImeDaj(txtPatRef.Text)

        txtLayOut.Text = MoiObj.Sifra_Layout
        lblImeLayOut.Text = BazaLayOut.ImeDaj(txtLayOut.Text)

        txtLokOrg.Text = MoiObj.Sifra_LokOrg
        lblImeLokOrg.Text = BazaLokOrg.ImeDaj(txtLokOrg.Text)

        txtAdresa.Text = MoiObj.Adresa
        txtTelefon.Text = MoiObj.Telefon
        txtPosta.Text = MoiObj.Posta

        ' Each stored hhmm integer is turned back into a picker time by PostaviVreme.
        PostaviVreme(txtPon, MoiObj.Pon_Od)
        PostaviVreme(txtPonDo, MoiObj.Pon_Do)
        PostaviVreme(txtVto, MoiObj.Vto_Od)
        PostaviVreme(txtVtoDo, MoiObj.Vto_Do)
        PostaviVreme(txtSre, MoiObj.Sre_Od)
        PostaviVreme(txtSreDo, MoiObj.Sre_Do)
        PostaviVreme(txtCet, MoiObj.Cet_Od)
        PostaviVreme(txtCetDo, MoiObj.Cet_Do)
        PostaviVreme(txtPet, MoiObj.Pet_Od)
        PostaviVreme(txtPetDo, MoiObj.Pet_Do)
        PostaviVreme(txtSab, MoiObj.Sab_Od)
        PostaviVreme(txtSabDo, MoiObj.Sab_Do)
        PostaviVreme(txtNed, MoiObj.Ned_Od)
        PostaviVreme(txtNedDo, MoiObj.Ned_Do)


        txtGLN.Text = MoiObj.GLN

        ' Clears only the local alias. MoiOE still holds the record.
        MoiObj = Nothing
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control into the matching record property once focus
    ''' leaves the control. Only some handlers trim the text first, such as those for customer code,
    ''' planned price, postal code, address, GLN and phone.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiOE.ImeOE = txtIme.Text
    End Sub

    Private Sub txtGM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGM.Validated
        MoiOE.GM = txtGM.Text
    End Sub

    Private Sub txtMF_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMF.Validated
        MoiOE.MF = txtMF.Text
    End Sub

    Private Sub txtSoDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSoDanok.Validated
        MoiOE.CeniSoDanok = txtSoDanok.Text
    End Sub

    Private Sub txtDanDokMaska_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanDokMaska.Validated
        MoiOE.DanDokMaska = txtDanDokMaska.Text
    End Sub

    ''' <summary>
    ''' Entering the field when the record's DanDokMaska is empty copies the SoDanok field into it
    ''' and stores the value right away through the Validated handler. That handler ignores its
    ''' arguments, so Nothing is passed. For example, if SoDanok shows "D", both the field and the
    ''' record become "D".
    ''' </summary>
    Private Sub txtDanDokMaska_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanDokMaska.Enter
        If MoiOE.DanDokMaska = "" Then
            txtDanDokMaska.Text = txtSoDanok.Text
            txtDanDokMaska_Validated(Nothing, Nothing)
        End If
    End Sub

    Private Sub txtSifMark_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifMark.Validated
        MoiOE.SifMark = txtSifMark.Text
    End Sub

    ''' <summary>
    ''' Five entries make up the left menu. The third entry is "-" rather than a key like the
    ''' others.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Param(4) As String

        Param(0) = "a-orged"
        Param(1) = "a-pregorg"
        Param(2) = "-"
        Param(3) = "a-grorg"
        Param(4) = "a-pr_gr_orged"

        Return Param
    End Function

    Private Sub txtDaliFin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliFin.Validated
        MoiOE.OrgDaliFin = txtDaliFin.Text
    End Sub

    Private Sub txtNabFifo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabFifo.Validated
        MoiOE.NabFifo = txtNabFifo.Text
    End Sub

    Private Sub txtNabavni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabavni.Validated
        MoiOE.Nabavni = txtNabavni.Text
    End Sub

    Private Sub txtProcSpecPopust_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcSpecPopust.Validated
        ' The discount text is converted with TxtVoDec before being stored, unlike the plain text
        ' fields.
        MoiOE.ProcSpecPopust = TxtVoDec(txtProcSpecPopust.Text)
    End Sub

    Private Sub txtPosCenaPren_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosCenaPren.Validated
        MoiOE.PosCenaPriPren = txtPosCenaPren.Text
    End Sub

    Private Sub txtPreduprNeg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPreduprNeg.Validated
        MoiOE.PreduprNeg = txtPreduprNeg.Text
    End Sub

    Private Sub txtDaliRokKontr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliRokKontr.Validated
        MoiOE.DaliRokKontr = txtDaliRokKontr.Text
    End Sub

    Private Sub txtTipMag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipMag.Validated
        MoiOE.TipMag = txtTipMag.Text
    End Sub

    Private Sub txtTipD_Izlez_Redoven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipD_Izlez_Redoven.Validated
        MoiOE.TipD_Izlez_Redoven = txtTipD_Izlez_Redoven.Text
    End Sub

    Private Sub txtTipD_Vlez_Redoven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipD_Vlez_Redoven.Validated
        MoiOE.TipD_Vlez_Redoven = txtTipD_Vlez_Redoven.Text
    End Sub

    Private Sub txtTip_Randeman_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip_Randeman.Validated
        MoiOE.Tip_Randeman = txtTip_Randeman.Text
    End Sub

    Private Sub txtSifraKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKup.Validated
        MoiOE.Sifra_Kup = txtSifraKup.Text.Trim()
    End Sub

    Private Sub txtPlanskaC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlanskaC.Validated
        MoiOE.VleciPlanskaC = txtPlanskaC.Text.Trim()
    End Sub

    Private Sub txtMestoIsporaka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMestoIsporaka.Validated
        MoiOE.MestoIsporaka = txtMestoIsporaka.Text
    End Sub

    Private Sub txtOrgGrad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgGrad.Validated
        MoiOE.OrgGrad = txtOrgGrad.Text
    End Sub

    Private Sub txtLayOut_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLayOut.Validated
        MoiOE.Sifra_Layout = txtLayOut.Text
    End Sub

    Private Sub txtRegion_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegion.Validated
        MoiOE.Sifra_Reg = txtRegion.Text
    End Sub

    Private Sub txtm2magacin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtM2Magacin.Validated
        MoiOE.m2_magacin = txtM2Magacin.Text
    End Sub

    Private Sub txtm2prodazen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtM2Prodazen.Validated
        MoiOE.m2_prodazen = txtM2Prodazen.Text
    End Sub

    Private Sub txtDatOrgPoc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOrgPoc.Validated

        ' The picker's Value is stored directly as the date.
        MoiOE.Datum_Org_Poc = txtDatOrgPoc.Value

    End Sub

    Private Sub txtDatOrgKr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOrgKr.Validated

        MoiOE.Datum_Org_Kr = txtDatOrgKr.Value

    End Sub

    Private Sub txtStatusOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatusOrg.Validated
        MoiOE.Status_org = txtStatusOrg.Text
    End Sub

    Private Sub txtPatMan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatMan.Validated
        MoiOE.Sifra_Org_Man = txtPatMan.Text
    End Sub

    Private Sub txtPatRef_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatRef.Validated
        MoiOE.Sifra_Org_Ref = txtPatRef.Text
    End Sub

    Private Sub txtLokOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokOrg.Validated
        MoiOE.Sifra_LokOrg = txtLokOrg.Text
    End Sub

    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        MoiOE.Posta = txtPosta.Text.Trim()
    End Sub

    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MoiOE.Adresa = txtAdresa.Text.Trim()
    End Sub

    Private Sub txtGLN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGLN.Validated
        MoiOE.GLN = txtGLN.Text.Trim()
    End Sub

    Private Sub txtTelefon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon.Validated
        MoiOE.Telefon = txtTelefon.Text.Trim()
    End Sub

    ''' <summary>
    ''' Each weekday picker stores its time as an hhmm integer through SrediVreme.
    ''' </summary>
    Private Sub txtPon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPon.Validated
        MoiOE.Pon_Od = SrediVreme(txtPon)
    End Sub

    Private Sub txtPonDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPonDo.Validated
        MoiOE.Pon_Do = SrediVreme(txtPonDo)
    End Sub

    Private Sub txtVto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVto.Validated
        MoiOE.Vto_Od = SrediVreme(txtVto)
    End Sub

    Private Sub txtVtoDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVtoDo.Validated
        MoiOE.Vto_Do = SrediVreme(txtVtoDo)
    End Sub

    Private Sub txtSre_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSre.Validated
        MoiOE.Sre_Od = SrediVreme(txtSre)
    End Sub

    Private Sub txtsreDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSreDo.Validated
        MoiOE.Sre_Do = SrediVreme(txtSreDo)
    End Sub

    Private Sub txtCet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCet.Validated
        MoiOE.Cet_Od = SrediVreme(txtCet)
    End Sub

    Private Sub txtcetDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCetDo.Validated
        MoiOE.Cet_Do = SrediVreme(txtCetDo)
    End Sub

    Private Sub txtPet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPet.Validated
        MoiOE.Pet_Od = SrediVreme(txtPet)

    End Sub

    Private Sub txtPetDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPetDo.Validated
        MoiOE.Pet_Do = SrediVreme(txtPetDo)

    End Sub

    Private Sub txtSab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSab.Validated
        MoiOE.Sab_Od = SrediVreme(txtSab)
    End Sub

    Private Sub txtSabDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSabDo.Validated
        MoiOE.Sab_Do = SrediVreme(txtSabDo)
    End Sub

    Private Sub txtNed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNed.Validated
        MoiOE.Ned_Od = SrediVreme(txtNed)
    End Sub

    Private Sub txtNedDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNedDo.Validated
        MoiOE.Ned_Do = SrediVreme(txtNedDo)
    End Sub

    ''' <summary>
    ''' Builds the hhmm integer by joining the hour without padding and the minute padded to 2
    ''' digits, then parsing the result. For example, 8:05 gives "8" and "05", so "805" becomes 805.
    ''' 14:30 becomes 1430, and 0:15 gives "015", which becomes 15. Midnight exactly is stored as
    ''' 2400 instead of 0.
    ''' </summary>
    Private Function SrediVreme(ByVal DatumVreme As DatumTextBox) As Integer
        Dim Cas As String
        Dim Minuti As String

        Cas = ""
        Minuti = ""

        Cas = ObjVoStr(DatumVreme.Value.Hour)
        Minuti = TekProm.SrediSifra(ObjVoStr(DatumVreme.Value.Minute), 2)
        ' Only 0:00 is turned into 2400. This check relies on SrediSifra giving "00" for zero
        ' minutes.
        If (Cas = "0") AndAlso (Minuti = "00") Then
            Cas = "24"
        End If
        Return ObjVoInt(Cas + Minuti)

    End Function


    ''' <summary>
    ''' Does the reverse of SrediVreme. It splits the integer into hours and minutes, then sets the
    ''' picker to that many minutes after the start of today.
    ''' </summary>
    Private Function PostaviVreme(ByVal DatumVreme As DatumTextBox, ByVal VremeINT As Integer) As Boolean
        Dim Sat As Integer
        Dim Minuti As Integer

        ' VB's / is floating-point division, so Floor is what drops the minutes. For example, 1430
        ' / 100 = 14.3, which floors to 14.
        Sat = ObjVoInt(Math.Floor(VremeINT / 100))
        ' Converts to minutes since midnight. For example, 1430 - 1400 + 60 * 14 = 870, which is
        ' 14:30.
        Minuti = VremeINT - Sat * 100 + 60 * Sat

        With DatumVreme
            ' The 2400 written by SrediVreme for midnight becomes 0:00 again here. A stored 0 also
            ' lands on 0:00 through the first branch, and SrediVreme would then save it as 2400.
            If Sat <> 24 Then
                .Value = DateAdd(DateInterval.Minute, CDbl(Minuti), Date.Today)
            Else
                .Value = DateAdd(DateInterval.Minute, CDbl(0), Date.Today)
            End If

        End With

    End Function

    ''' <summary>
    ''' The review call to IzvMater.PregledMatic runs only under DM5. In other layouts this override
    ''' does nothing.
    ''' </summary>
    Protected Overrides Sub CistPregled()
        If TekParam.DM5 = "D" Then
            IzvMater.PregledMatic("G", "OrgEd")
        End If
    End Sub
End Class
