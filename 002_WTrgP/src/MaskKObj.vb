' Implements an entry form for one object record identified by a customer code (txtSifKom) plus an
' object number (txtSifObj), all held in the BazaKObj instance MojKObj. NacrtajEkran lays the
' fields out on two tabs, and configuration values read when the form is created decide which
' fields appear and on which tab. When MojKObj raises DodeliOdObj, MoiKObj_DodeliOdObj copies the
' record into the controls. Each control's Validated handler copies its value back into the
' record. On confirmation, DrugoProveriAkc refuses the record if a permission check failed during
' loading; when two per-customer flags are both "D", it first sends the current field values to
' the wTrgSrv web service. A picture box on the second tab shows the record's image bytes, and a
' context menu lets the user replace, clear or resize it.
Option Strict Off
Option Explicit On
Imports System.IO
Imports WTrgP.SrvKonfObj
Public Class MaskKObj
    Inherits MaskOpst

    ''' <summary>
    ''' The record being edited. Its DodeliOdObj event drives every refresh of the controls, and
    ''' NacrtajEkran, DrugoLoad and all Validated handlers dereference it, so it must be set before
    ''' any of them run.
    ''' </summary>
    WithEvents MojKObj As BazaKObj

    ''' <summary>
    ''' These configuration values are read once, when the form instance is created. Changing a
    ''' parameter later has no effect until a new form is built. PrikGrKup = "D" adds cmdGrKup, and
    ''' NoviKomintPodel = "D" adds lstKDrugo11 and lstKDrugo12 to the classification tab.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    Dim PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    Dim NoviKomintPodel As String = TekParam.ZemiStr("NoviKomintPodel")

    Dim lblSifKom As New Label, lblKupCenov As New Label, lblImeKupCenov As New Label
    Dim lblImeKom As New Label, _
    lblSifKObj As New Label, _
    lblImeObj As New Label, lblImeObj2 As New Label, _
    lblAdresa As New Label, lblAdresa2 As New Label, _
    lblPosta As New Label, lblMesto As New Label, lblZemja As New Label, _
        lblTel As New Label, lblTelMob As New Label, lblFax As New Label, lblEMail As New Label, lblKontakt As New Label, _
    lblTipKup As New Label, lblRegion As New Label, _
    lblKD1 As New Label, lblKD2 As New Label, lblKD3 As New Label, lblKD4 As New Label, _
    lblKD5 As New Label, lblKD6 As New Label, lblKD7 As New Label, _
    lblKD11 As New Label, lblKD12 As New Label, _
    lblStarKup As New Label, lblPatnik As New Label, lblPatnik2 As New Label, _
    lblGrad As New Label, lblZabel As New Label, _
    lblAktiven As New Label, lblDodAktiven As New Label, _
        lblBrProdM As New Label, lblAktBrProdM As New Label, lblM2 As New Label, _
        lblGLN As New Label, _
        lblImeTipKup As New Label, lblImeReg As New Label, _
        lblImeKD1 As New Label, lblImeKD2 As New Label, lblImeKD3 As New Label, lblImeKD4 As New Label, _
        lblImeKD5 As New Label, lblImeKD6 As New Label, lblImeKD7 As New Label, _
        lblImeStarKup As New Label, lblImePatnik As New Label, lblImePatnik2 As New Label, _
        lblImeGrad As New Label, _
    lblBrPoseti As New Label
    ''' <summary>
    ''' One error provider is shared by every StrTextBox and TugaSifra below. NacrtajEkran attaches
    ''' it to this form through ContainerControl before any field is laid out.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' txtSifKom is paired with lblImeKom, and OdPocetok clears that label. txtSifKupCenov uses the
    ''' same "Komint" setup with its own label, lblImeKupCenov.
    ''' </summary>
    WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    WithEvents txtSifObj As New NumTextBox(True)
    WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    WithEvents txtIme2 As New StrTextBox(40, "", True, GreskaProv)
    WithEvents txtAdresa As New StrTextBox(40, "", True, GreskaProv)
    WithEvents txtAdresa2 As New StrTextBox(40, "", True, GreskaProv)
    WithEvents txtPosta As New StrTextBox(5, "", True, GreskaProv)
    WithEvents txtMesto As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtZemja As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtTel As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtTel1 As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtTel2 As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtTelMob As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtFax As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtEMail As New StrTextBox(40, "", True, GreskaProv)
    WithEvents txtKontakt As New StrTextBox(20, "", True, GreskaProv)
    WithEvents lstTipKup As New OpstTugaComboBox("Gtipkup", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    WithEvents lstRegion As New OpstTugaComboBox("GRegion", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    WithEvents lstKDrugo1 As New OpstTugaComboBox("KDrugo1", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo2 As New OpstTugaComboBox("KDrugo2", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo3 As New OpstTugaComboBox("KDrugo3", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo4 As New OpstTugaComboBox("KDrugo4", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo5 As New OpstTugaComboBox("KDrugo5", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo6 As New OpstTugaComboBox("KDrugo6", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo7 As New OpstTugaComboBox("KDrugo7", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo11 As New OpstTugaComboBox("KDrugo11", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents lstKDrugo12 As New OpstTugaComboBox("KDrugo12", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    ''' <summary>
    ''' Unlike txtSifKom and txtSifKupCenov, these three code fields pass an extra True argument.
    ''' They show their names in lblImeStarKup, lblImePatnik and lblImePatnik2.
    ''' </summary>
    WithEvents txtStarKup As New TugaSifra("Komint", 6, lblImeStarKup, GreskaProv, True)
    WithEvents txtPatnik As New TugaSifra("Patnici", 6, lblImePatnik, GreskaProv, True)
    WithEvents txtPatnik2 As New TugaSifra("Patnici", 6, lblImePatnik2, GreskaProv, True)
    WithEvents lstGrad As New OpstTugaComboBox("Grad", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents txtZabel As New StrTextBox(30, "", True, GreskaProv)
    WithEvents txtAktiven As New StrTextBox(1, "ND", False, GreskaProv)
    WithEvents txtBrProdM As New NumTextBox("+0")
    WithEvents txtAktBrProdM As New NumTextBox("+0")
    WithEvents txtBrPoseti As New NumTextBox("+0")
    WithEvents txtM2 As New NumTextBox("+0")
    WithEvents txtGLN As New StrTextBox(20, "", True, GreskaProv)
    WithEvents txtSifKupCenov As New TugaSifra("Komint", 6, lblImeKupCenov, GreskaProv)
    Dim lblSifVPJ As New Label
    WithEvents lstSifVPJ As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    WithEvents cmdObjStrana As New Button
    Dim lblKomintPat As New Label
    ''' <summary>
    ''' Checked list that feeds MojKObj.KomintPat. It is filled and placed on the form only in the
    ''' Telnevex layout, but it is still read and written for every record.
    ''' </summary>
    WithEvents lstKomintPat As New OpstChkListBox
    WithEvents txtEMail2 As New StrTextBox(40, "", True, GreskaProv)
    WithEvents txtEMail3 As New StrTextBox(40, "", True, GreskaProv)
    Dim grboxOsn As New GroupBox, grboxDrPod As New GroupBox, _
        grboxKraj As New GroupBox, grboxPodelba As New GroupBox
    ''' <summary>
    ''' MojTabOsnPod holds the basic data, and MojTabPodelba holds the classification lists, the
    ''' optional group button and the picture. The tab-change handler sets focus by comparing the
    ''' selected tab with these two pages.
    ''' </summary>
    WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    WithEvents MojTabPodelba As New OpstEdenTabPage("NC")
    ''' <summary>
    ''' Per-record state shared by MoiKObj_DodeliOdObj, which sets it, DrugoProveriAkc, which reads
    ''' it, and OdPocetok, which resets it. While the record state is Nedefiniran, DodeliOdObj
    ''' leaves it untouched, so the last values persist until OdPocetok runs.
    ''' </summary>
    Dim OdmaPrenos As String = ""
    Dim Turni As String = ""
    Dim PonistiPriPotvrda As Boolean = False

    ''' <summary>
    ''' This value is a String despite the b prefix. Only the exact value "D" turns on picture
    ''' loading in the constructor.
    ''' </summary>
    Dim bSlikaKObjPodigni As String = TekParam.ZemiStr("SlikaKomPodigni")
    ''' <summary>
    ''' Sets how many of the first three classification lists move to the first tab. NacrtajEkran
    ''' uses complementary tests on the two tabs. For example, with 2, lstKDrugo1 and lstKDrugo2 go
    ''' on the first tab, and the classification tab starts at lstKDrugo3. Only the value 0 also
    ''' shows txtStarKup.
    ''' </summary>
    Dim PodelbiPrvEkran As Integer = TekParam.ZemiInt("podelbi_prv_ekran_obj")
    WithEvents pboxSlika As New PictureBox
    WithEvents DesnoMeniSlika As New ContextMenu
    WithEvents cmdGrKup As New Button
    Dim lblLista As New Label
    ''' <summary>
    ''' When "D", the GLN field is shortened to 13 so that txtSifKupCenov and its name label fit on
    ''' the same row.
    ''' </summary>
    Public KObjZemiOdDrCen As String = TekParam.ZemiStr("KObjZemiOdDrCen")

    ''' <summary>
    ''' The base constructor runs first. MojKObj is assigned only afterwards, which is why the
    ''' layout routines that read MojKObj.DigniSlikaDali cannot run inside MyBase.New.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKObj, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

        MojKObj = LokObj
        ' This is set on every record this form edits, before any data is loaded.
        MojKObj.ImeTugaSifra = True
        ' The picture flag must be set here, before NacrtajEkran runs. It decides whether the
        ' picture box is created at all and whether PodigniSlika shows anything.
        If bSlikaKObjPodigni = "D" Then MojKObj.DigniSlikaDali = True
    End Sub

    ''' <summary>
    ''' Builds both tabs by adding fields in sequence, so the order of the DodPole calls is the
    ''' order in which fields are placed. Moving a call moves that field and everything after it.
    ''' Each NovGroup call must be closed by ZavrsiGroup, with width 824 on the first tab and 624 on
    ''' the second.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' The Telnevex layout uses a shorter tab area and shows only lstSifVPJ, region and city in
        ' this group. It skips the type, the first-tab classification lists, txtStarKup and both
        ' txtPatnik fields.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            NovTabCelAnchorGore(MojTabCel, 440)
        Else
            NovTabCelAnchorGore(MojTabCel, 535)
        End If

        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)
        KonfPrvGoreY = 5

        NovGroup(grboxOsn)
        ' The customer code and the object number form the record key. They are the only fields
        ' marked DelOdKluc at the end of this routine.
        DodPoleOpis("m-kupuvac", 6, lblSifKom, txtSifKom, lblImeKom, 30)
        DodPole("m-obj", 5, lblSifKObj, txtSifObj)
        ZavrsiGroup(824)

        NovGroup(grboxDrPod)
        DodPole("Ime", 27, lblImeObj, txtIme)
        DodPoleDesno("prazen", 27, lblImeObj2, txtIme2)
        DodPole("m-adresa", 27, lblAdresa, txtAdresa)
        DodPoleDesno("prazen", 27, lblAdresa2, txtAdresa2)
        DodPole("m-posta", 5, lblPosta, txtPosta)
        DodPoleDesno("m-mesto", 15, lblMesto, txtMesto)
        DodPole("m-zemja", 20, lblZemja, txtZemja)
        DodPole("m-tel", 11, lblTel, txtTel)
        ' txtTel1 and txtTel2 share lblTel with txtTel. The indexes 1 and 2 place them as the
        ' second and third box on that row. The three e-mail boxes below use the same pattern.
        DodPoleDesnoTxt(1, 11, lblTel, txtTel1)
        DodPoleDesnoTxt(2, 11, lblTel, txtTel2)
        DodPole("m-mobil", 11, lblTelMob, txtTelMob)
        DodPoleDesno("m-fax", 11, lblFax, txtFax)

        DodPole("m-kontakt", 11, lblKontakt, txtKontakt)
        DodPole("m-mail", 17, lblEMail, txtEMail)
        DodPoleDesnoTxt(1, 17, lblEMail, txtEMail2)
        DodPoleDesnoTxt(2, 17, lblEMail, txtEMail3)
        ZavrsiGroup(824)

        NovGroup(grboxKraj)
        ' The Telnevex branch ignores PodelbiPrvEkran for this tab. Only the classification-tab
        ' tests further down still use it.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            DodPole("m-vidprodobj", 35, lblSifVPJ, lstSifVPJ)
            DodPole("m-region", 10, lblRegion, lstRegion)
            DodPole(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGrad, lstGrad)
        Else
            DodPole(AltIm.NajdiOpcImeMaska("p-tip_kup"), 15, lblTipKup, lstTipKup)

            If PodelbiPrvEkran >= 1 Then DodPole(AltIm.NajdiOpcImeMaska("meni-kdr1"), 15, lblKD1, lstKDrugo1)
            If PodelbiPrvEkran >= 2 Then DodPole(AltIm.NajdiOpcImeMaska("meni-kdr2"), 15, lblKD2, lstKDrugo2)
            If PodelbiPrvEkran >= 3 Then DodPole(AltIm.NajdiOpcImeMaska("meni-kdr3"), 15, lblKD3, lstKDrugo3)
            ' For KojaFirma "ZLEB", lstRegion gets a different caption and lstKDrugo4 is placed
            ' beside it here. For that reason the classification tab skips lstKDrugo4 in this
            ' case, and the Validated handlers of these two lists keep them in step.
            If KojaFirma <> "ZLEB" Then
                DodPole("m-region", 10, lblRegion, lstRegion)
                DodPoleDesno(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGrad, lstGrad)
            Else
                DodPole("p-rel_pecivo", 5, lblRegion, lstRegion)
                DodPoleDesno("p-rel_leb", 4, lblKD4, lstKDrugo4)
                DodPole(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGrad, lstGrad)
            End If
            ' Negative values of PodelbiPrvEkran hide txtStarKup here, yet they still count as
            ' "none moved" on the classification tab, whose first test is <= 0.
            If PodelbiPrvEkran = 0 Then DodPoleOpis("m-starkup", 6, lblStarKup, txtStarKup, lblImeStarKup, 30)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblPatnik, txtPatnik, lblImePatnik, 9)
            DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblPatnik2, txtPatnik2, lblImePatnik2, 9)
        End If

        DodPole("p-zabel", 13, lblZabel, txtZabel)
        DodPoleDesno("m2", 5, lblM2, txtM2)
        DodPole("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")

        DodPoleDesno("m-br_poseti", 3, lblBrPoseti, txtBrPoseti)
        DodPole("p-br_prodM", 3, lblBrProdM, txtBrProdM)
        DodPoleDesno("p-akt_br_prodM", 3, lblAktBrProdM, txtAktBrProdM)
        ' Only the layout depends on this flag. The GLN and price-customer Validated handlers
        ' still write to the record whenever the controls receive focus.
        If KObjZemiOdDrCen = "D" Then
            DodPole("m-gln", 13, lblGLN, txtGLN)
            DodPoleDesnoOpis("m-kup-cen", 6, lblKupCenov, txtSifKupCenov, lblImeKupCenov, 30)
        Else
            DodPole("m-gln", 20, lblGLN, txtGLN)
        End If

        ZavrsiGroup(824)

        ' lstKomintPat is placed only for the Telnevex layout, at a fixed position outside the
        ' field layout.
        If TekParam.KomintPat = "D" Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                NovBezGroup()
                ' The fixed coordinates are relative to the form, not to a group, because
                ' NovBezGroup bypasses the group layout.
                lstKomintPat.Location = New Point(170, 467)
                lstKomintPat.Width = 190
                Me.Controls.Add(lstKomintPat)
                ZavrsiNovBezGroup()
            End If
        End If

        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodelba)
        ' These conditions mirror the first-tab tests. With PodelbiPrvEkran = 3, lists 1 to 3 stay
        ' on the first tab and this tab begins with lstKDrugo4. With 0, all lists from lstKDrugo1
        ' onwards appear here.
        If PodelbiPrvEkran <= 0 Then DodPole(AltIm.NajdiOpcImeMaska("meni-kdr1"), 15, lblKD1, lstKDrugo1)
        If PodelbiPrvEkran < 2 Then DodPole(AltIm.NajdiOpcImeMaska("meni-kdr2"), 15, lblKD2, lstKDrugo2)
        If PodelbiPrvEkran < 3 Then DodPole(AltIm.NajdiOpcImeMaska("meni-kdr3"), 15, lblKD3, lstKDrugo3)
        ' For "ZLEB", lstKDrugo4 is excluded here because the first tab already holds it next to
        ' lstRegion. One control cannot be placed twice.
        If PodelbiPrvEkran < 4 AndAlso KojaFirma <> "ZLEB" Then DodPole(AltIm.NajdiOpcImeMaska("podelba4"), 15, lblKD4, lstKDrugo4)
        If PodelbiPrvEkran < 5 Then DodPole(AltIm.NajdiOpcImeMaska("podelba5"), 15, lblKD5, lstKDrugo5)
        If PodelbiPrvEkran < 6 Then DodPole(AltIm.NajdiOpcImeMaska("podelba6"), 15, lblKD6, lstKDrugo6)
        If PodelbiPrvEkran < 7 Then DodPole(AltIm.NajdiOpcImeMaska("podelba7"), 15, lblKD7, lstKDrugo7)
        If NoviKomintPodel = "D" Then
            DodPole(AltIm.NajdiOpcImeMaska("podelba11"), 15, lblKD11, lstKDrugo11)
            DodPole(AltIm.NajdiOpcImeMaska("podelba12"), 15, lblKD12, lstKDrugo12)
        End If

        ' Outside Telnevex, lstSifVPJ goes on the classification tab instead of the first.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex Then
            ' lstSifVPJ is added here only outside the Telnevex layout, because the Telnevex
            ' branch already placed it in grboxKraj.
            DodPole("m-vidprodobj", 35, lblSifVPJ, lstSifVPJ)
        End If


        ' TabStop is turned off, so the button does not interrupt keyboard entry through the
        ' classification lists.
        If PrikGrKup = "D" Then
            DodPole("prazen", 15, lblLista, cmdGrKup)
            cmdGrKup.Text = resTek.GetStrRob("p-gr_obj")
            cmdGrKup.TabStop = False
        End If

        ' The picture box goes onto MojTabPodelba directly, outside grboxPodelba. Its coordinates
        ' in LokSlikaMala and LokSlikaGolema are therefore relative to the tab page.
        If MojKObj.DigniSlikaDali Then NacrtajSlika()

        ZavrsiGroup(624)

        ' Only these two controls get DelOdKluc. Every lookup that identifies the record (the F12
        ' picker, cmdObjStrana, cmdGrKup and the web check) passes exactly this pair.
        txtSifKom.DelOdKluc = True
        txtSifObj.DelOdKluc = True

    End Sub
    ''' <summary>
    ''' Adds cmdObjStrana as a separate button. Its caption is the "m-obj" caption set by
    ''' SledenButtonOdnadvor, extended with " / " and the "p-str" resource text.
    ''' </summary>
    Public Overrides Sub NacrtajDrugi()
        ' ***************************************************************
        '  Komanda za smena na obj/strana
        '
        Me.Controls.Add(cmdObjStrana)
        SledenButtonOdnadvor("m-obj", cmdObjStrana, PatekaExe + "89.ico")
        cmdObjStrana.Text += " / " + resTek.GetStrRob("p-str")
        cmdObjStrana.TextAlign = ContentAlignment.MiddleLeft

    End Sub

    ''' <summary>
    ''' Adjusts the layout after the fields exist. The offsets assume that NacrtajEkran has already
    ''' placed every control named here.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            ' These sizes are applied only in the Telnevex layout, because only there has
            ' NacrtajEkran placed the list on the form. The list is filled from "Patnici" each
            ' time the form loads.
            lstKomintPat.Height = 90
            lstKomintPat.Width += 100
            lstKomintPat.PopolniLista("Patnici", "5")
        End If
        Me.ActiveControl = txtSifKom
        Me.Width += 200
        ' The form is widened by 200, and the right-hand name and address boxes move 30 to the
        ' right to use the extra width.
        txtIme2.Left += 30 : txtAdresa2.Left += 30

        If KojaFirma = "ZLEB" Then
            lblImeReg.AutoSize = False
        End If
        lblImePatnik.AutoSize = False

        grboxDrPod.Top -= 10 : grboxKraj.Top -= 20

        ' This is only a starting value. Every run of MoiKObj_DodeliOdObj replaces it with the
        ' record's BrPoseti.
        txtBrPoseti.Text = "1"

        ' This must run exactly once per form, because each call appends another four items to
        ' DesnoMeniSlika.
        SrediDesnoMeniSlika()

        txtEMail.Font = New Font(TekProm.fontTekNum, 9)
        txtEMail2.Font = New Font(TekProm.fontTekNum, 9)
        txtEMail3.Font = New Font(TekProm.fontTekNum, 9)

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    ''' <summary>
    ''' Clears the record, the two name labels that DodeliOdObj never touches, and the permission
    ''' state. It then calls the DodeliOdObj handler directly, so that the controls show the reset
    ''' record.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojKObj.Odnovo()
        lblImeKupCenov.Text = ""
        lblImeKom.Text = ""

        OdmaPrenos = "" : Turni = ""
        PonistiPriPotvrda = False
        MoiKObj_DodeliOdObj()

        ' Focus is moved only when the key field can actually take it, for example when it is not
        ' hidden or disabled by the base form.
        If txtSifKom.Visible And txtSifKom.Enabled Then Me.ActiveControl = txtSifKom

    End Sub
    ''' <summary>
    ''' Pushes every record field into its control. The two key boxes are not written here, so the
    ''' permission check below reads the customer code the user typed. Combos are set through
    ''' NajdiPrikazi from both code and name. Three name labels are cleared instead of being filled.
    ''' </summary>
    Private Sub MoiKObj_DodeliOdObj() Handles MojKObj.DodeliOdObj
        With MojKObj
            txtIme.Text = .ImeObj : txtIme2.Text = .ImeObj2
            txtAdresa.Text = .Adresa : txtAdresa2.Text = .Adresa2
            txtPosta.Text = .Posta : txtMesto.Text = .SMesto
            txtZemja.Text = .Zemja
            txtTel.Text = .Telefon
            txtTel1.Text = .Telefon1
            txtTel2.Text = .Telefon2
            txtTelMob.Text = .TelMobil
            txtFax.Text = .Fax
            txtEMail.Text = .EMail
            txtKontakt.Text = .Kontakt
            lstTipKup.NajdiPrikazi(.TipKup, .Ime_GTipKup)
            lstRegion.NajdiPrikazi(.Sifra_Reg, .Ime_Region)

            lstKDrugo1.NajdiPrikazi(.Sifra_KD1, .Ime_KDrugo1)
            lstKDrugo2.NajdiPrikazi(.Sifra_KD2, .Ime_KDrugo2)
            lstKDrugo3.NajdiPrikazi(.Sifra_KD3, .Ime_KDrugo3)
            lstKDrugo4.NajdiPrikazi(.Sifra_KD4, .Ime_KDrugo4)
            lstKDrugo5.NajdiPrikazi(.Sifra_KD5, .Ime_KDrugo5)
            lstKDrugo6.NajdiPrikazi(.Sifra_KD6, .Ime_KDrugo6)
            lstKDrugo7.NajdiPrikazi(.Sifra_KD7, .Ime_KDrugo7)
            lstKDrugo11.NajdiPrikazi(.Sifra_KD11, .Ime_KDrugo11)
            lstKDrugo12.NajdiPrikazi(.Sifra_KD12, .Ime_KDrugo12)

            lstGrad.NajdiPrikazi(.Sifra_grad, .Ime_Grad)
            txtStarKup.Text = .Star_kup
            txtPatnik.Text = .Sifra_Pat
            txtPatnik2.Text = .Sifra_Pat2
            lblImeTipKup.Text = ""
            lblImeReg.Text = ""
            lblImeStarKup.Text = ""

            txtZabel.Text = .Zabeleska

            txtAktiven.Text = .Aktiven
            txtBrProdM.Text = Konv.ObjVoStr(.BrProdM)
            txtAktBrProdM.Text = Konv.ObjVoStr(.BrAktProdM)
            txtBrPoseti.Text = Konv.ObjVoStr(.BrPoseti)
            ' M2 is formatted with ToString, while the other numeric fields go through
            ' Konv.ObjVoStr.
            txtM2.Text = .M2.ToString
            txtGLN.Text = .GLN
            txtSifKupCenov.Text = .Sifra_Kup_Cenov

            lstKomintPat.CekirajOdLista(.KomintPat)
            txtEMail2.Text = .EMail2 : txtEMail3.Text = .EMail3
            lstSifVPJ.NajdiPrikazi(.Sifra_VPJ, .Ime_VPJ)
            ' The picture is refreshed last, from MojKObj.Slika, after all text fields.
            PodigniSlika()
            ' The check runs only for a defined record. If the "KOMINT" check with "S" fails,
            ' confirmation is blocked later through PonistiPriPotvrda. If it passes, the returned
            ' configuration supplies the two flags that decide whether the web check runs.
            If MojKObj.SostObj <> SostDataObj.Nedefiniran Then
                Dim KomOdmaPrenos As SrvKonfObj.NasKonfMaticObj
                If Not SrvKonfObj.MozeVoOvojObjVidiMatic("KOMINT", txtSifKom.Text.Trim, "S", KomOdmaPrenos) Then
                    Msg.Kazi("nedozv-ovoj-obj", PrefixDaKod & "ne-moze-vns-izm")
                    PonistiPriPotvrda = True
                Else
                    OdmaPrenos = KomOdmaPrenos.OdmaPrenos : Turni = KomOdmaPrenos.Turni
                    PonistiPriPotvrda = False
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Blocks confirmation only when the permission check failed. Otherwise the result comes from
    ''' the web step, which returns True on every path, so web errors are reported in a message box
    ''' but never stop the save.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If PonistiPriPotvrda Then
            Msg.Kazi("nedozv-ovoj-obj", PrefixDaKod & "otkazi-go-podatokot")
            Return False
        End If
        Dim vratiRez As Boolean = True

        ' Prenesen is cleared first, so a record confirmed without the web step carries an empty
        ' value. For example, OdmaPrenos "D" with Turni "" skips the call and returns True.
        MojKObj.Prenesen = ""
        ' AndAlso is used so that ProbajPratiWebKObj is called only when both flags are exactly
        ' "D".
        If OdmaPrenos = "D" AndAlso Turni = "D" Then vratiRez = ProbajPratiWebKObj()
        Return vratiRez

    End Function
    ''' <summary>
    ''' Sends the current control values, not MojKObj, to wTrgSrv.ProveriKObj. The record state is
    ''' sent as "NOV" for a new record, "POST" for one loaded from the database, and an empty string
    ''' for any other state.
    ''' </summary>
    Private Function ProbajPratiWebKObj() As Boolean
        Dim dsKObj As New DataSet

        Dim VidDatObj As String = ""
        If MojKObj.SostObj = SostDataObj.DefiniranNov Then
            VidDatObj = "NOV"
        ElseIf MojKObj.SostObj = SostDataObj.DefiniranOdBaza Then
            VidDatObj = "POST"
        End If

        FormirajDataSet(dsKObj)
        ' The object number is converted from the text box with Konv.TxtVoInt, which is the same
        ' conversion FormirajDataSet uses for the Sifra_Obj column.
        Dim SifKup As String = txtSifKom.Text, SifObj As Integer = Konv.TxtVoInt(txtSifObj.Text)
        Dim Prenesen As String = ""

        ' Prenesen is still empty at this point, so MojKObj.Prenesen stays empty unless the
        ' service call succeeds.
        MojKObj.Prenesen = Prenesen
        Dim GreskaWeb As String = ""

        Dim wTrg As WebRefSrv.wTrgSrv
        Try
            ' If the service proxy cannot be created, the error is shown and True is returned, so
            ' the save proceeds without the check.
            wTrg = New WebRefSrv.wTrgSrv
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message)
            Return True
        End Try
        Dim VraPrenos As Boolean = True
        Try
            ' When the call reports failure, the GreskaWeb text is shown in the message box. Only
            ' on success does MojKObj.Prenesen receive the local Prenesen variable that was passed
            ' to the call.
            If Not wTrg.ProveriKObj(SifKup, SifObj, dsKObj, VidDatObj, GreskaWeb, Prenesen) Then
                Windows.Forms.MessageBox.Show("NE MOZE DA SE VNESE OBJEKT VO DRUGIOT OBJ. " + ControlChars.CrLf + GreskaWeb)
                Return VraPrenos
            Else
                MojKObj.Prenesen = Prenesen

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message)
            Return True
        End Try

        Return VraPrenos
    End Function
    ''' <summary>
    ''' Builds a single-row table "kobj" from the current control values. Combo fields contribute
    ''' their trimmed selected code. Star_kup, KDrugo11/12, M2, BrPoseti, GLN, Sifra_Kup_Cenov,
    ''' Sifra_VPJ, KomintPat and the picture are not included.
    ''' </summary>
    Private Sub FormirajDataSet(ByRef dsKObj As DataSet)

        Dim ConstDatTab As String = "kobj"
        Dim kObjTable As New DataTable(ConstDatTab)
        ' Only the name of kObjTable is used. Tables.Add(name) creates a new table inside the set,
        ' which is why the columns and the row are reached through dsKObj.Tables by name. The
        ' DataSet passed in must not already contain a "kobj" table.
        dsKObj.Tables.Add(kObjTable.TableName)
        With dsKObj.Tables(kObjTable.TableName).Columns
            .Add("Sifra_Kup", GetType(String))
            .Add("Sifra_Obj", GetType(Integer))
            .Add("ImeObj", GetType(String))
            .Add("Adresa", GetType(String))
            .Add("SMesto", GetType(String))
            .Add("Posta", GetType(String))
            .Add("Telefon", GetType(String))
            .Add("ImeObj2", GetType(String))
            .Add("Adresa2", GetType(String))
            .Add("Zemja", GetType(String))
            .Add("Tel1", GetType(String))
            .Add("Tel2", GetType(String))
            .Add("TelMobil", GetType(String))
            .Add("Fax", GetType(String))
            .Add("EMail", GetType(String))
            .Add("Sifra_pat", GetType(String))
            .Add("Sifra_pat2", GetType(String))
            .Add("Sifra_Grad", GetType(String))
            .Add("Sifra_Reg", GetType(String))
            .Add("TipKup", GetType(String))
            .Add("KDrugo1", GetType(String))
            .Add("KDrugo2", GetType(String))
            .Add("KDrugo3", GetType(String))
            .Add("KDrugo4", GetType(String))
            .Add("KDrugo5", GetType(String))
            .Add("KDrugo6", GetType(String))
            .Add("KDrugo7", GetType(String))
            .Add("Kontakt", GetType(String))
            .Add("Zabeleska", GetType(String))
            .Add("Aktiven", GetType(String))
            .Add("BrProdMesta", GetType(Integer))
            .Add("BrAktProdMesta", GetType(Integer))
            .Add("Prenesen", GetType(String))
            .Add("EMail2", GetType(String))
            .Add("EMail3", GetType(String))
        End With

        Dim kObjRow As DataRow
        kObjRow = dsKObj.Tables(kObjTable.TableName).NewRow()

        kObjRow.Item("Sifra_Kup") = txtSifKom.Text
        ' Uses Konv.TxtVoInt rather than the raw text because this column is typed Integer. The
        ' two point-of-sale counts below follow the same pattern.
        kObjRow.Item("Sifra_Obj") = Konv.TxtVoInt(txtSifObj.Text)
        kObjRow.Item("ImeObj") = txtIme.Text
        kObjRow.Item("Adresa") = txtAdresa.Text
        kObjRow.Item("SMesto") = txtMesto.Text
        kObjRow.Item("Posta") = txtPosta.Text
        kObjRow.Item("Telefon") = txtTel.Text
        kObjRow.Item("ImeObj2") = txtIme2.Text
        kObjRow.Item("Adresa2") = txtAdresa2.Text
        kObjRow.Item("Zemja") = txtZemja.Text
        kObjRow.Item("Tel1") = txtTel1.Text
        kObjRow.Item("Tel2") = txtTel2.Text
        kObjRow.Item("TelMobil") = txtTelMob.Text
        kObjRow.Item("Fax") = txtFax.Text
        kObjRow.Item("EMail") = txtEMail.Text
        kObjRow.Item("Sifra_pat") = txtPatnik.Text
        kObjRow.Item("Sifra_pat2") = txtPatnik2.Text
        kObjRow.Item("Sifra_Grad") = lstGrad.SelektiranaSifra.Trim
        kObjRow.Item("Sifra_Reg") = lstRegion.SelektiranaSifra.Trim
        kObjRow.Item("TipKup") = lstTipKup.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo1") = lstKDrugo1.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo2") = lstKDrugo2.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo3") = lstKDrugo3.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo4") = lstKDrugo4.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo5") = lstKDrugo5.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo6") = lstKDrugo6.SelektiranaSifra.Trim
        kObjRow.Item("KDrugo7") = lstKDrugo7.SelektiranaSifra.Trim
        kObjRow.Item("Kontakt") = txtKontakt.Text
        kObjRow.Item("Zabeleska") = txtZabel.Text
        kObjRow.Item("Aktiven") = txtAktiven.Text
        kObjRow.Item("BrProdMesta") = Konv.TxtVoInt(txtBrProdM.Text)
        kObjRow.Item("BrAktProdMesta") = Konv.TxtVoInt(txtAktBrProdM.Text)
        ' Prenesen is filled from TekParam.ImeOvojObj, not from MojKObj.Prenesen, which
        ' ProbajPratiWebKObj has just cleared.
        kObjRow.Item("Prenesen") = TekParam.ImeOvojObj
        kObjRow.Item("EMail2") = txtEMail2.Text
        kObjRow.Item("EMail3") = txtEMail3.Text

        dsKObj.Tables(kObjTable.TableName).Rows.Add(kObjRow)

    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control into one record property when focus leaves that
    ''' control, so a field the user never enters or leaves is not copied. Text boxes copy raw Text,
    ''' while most combos copy their trimmed selected code.
    ''' </summary>
    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        MojKObj.Sifra_Kup = txtSifKom.Text
    End Sub
    Private Sub txtSifObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifObj.Validated
        MojKObj.Sifra_Obj = txtSifObj.Text
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojKObj.ImeObj = txtIme.Text
    End Sub
    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
        MojKObj.ImeObj2 = txtIme2.Text
    End Sub
    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MojKObj.Adresa = txtAdresa.Text
    End Sub
    Private Sub txtAdresa2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa2.Validated
        MojKObj.Adresa2 = txtAdresa2.Text
    End Sub
    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        MojKObj.Posta = txtPosta.Text
    End Sub
    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MojKObj.SMesto = txtMesto.Text
    End Sub
    Private Sub txtZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemja.Validated
        MojKObj.Zemja = txtZemja.Text
    End Sub
    Private Sub txtTel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel.Validated
        MojKObj.Telefon = txtTel.Text
    End Sub
    Private Sub txtTel1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel1.Validated
        MojKObj.Telefon1 = txtTel1.Text
    End Sub
    Private Sub txtTel2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel2.Validated
        MojKObj.Telefon2 = txtTel2.Text
    End Sub
    Private Sub txtTelMob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelMob.Validated
        MojKObj.TelMobil = txtTelMob.Text
    End Sub
    Private Sub txtFax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFax.Validated
        MojKObj.Fax = txtFax.Text
    End Sub
    Private Sub txtEMail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMail.Validated
        MojKObj.EMail = txtEMail.Text
    End Sub
    Private Sub txtKontakt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKontakt.Validated
        MojKObj.Kontakt = txtKontakt.Text
    End Sub
    ''' <summary>
    ''' Keeps lstRegion and lstKDrugo4 in step when exactly one of them has a code. For example, if
    ''' the region is empty and lstKDrugo4 shows "12", the region combo is asked to show "12", and
    ''' the record then gets whatever the combo actually selected. When both are set, neither is
    ''' changed.
    ''' </summary>
    Private Sub CistoVrziRegDr4()
        If lstRegion.SelektiranaSifra.Trim = "" AndAlso lstKDrugo4.SelektiranaSifra.Trim <> "" Then
            lstRegion.NajdiPrikazi(lstKDrugo4.SelektiranaSifra.Trim, "")
            MojKObj.Sifra_Reg = lstRegion.SelektiranaSifra.Trim
        ElseIf lstKDrugo4.SelektiranaSifra.Trim = "" AndAlso lstRegion.SelektiranaSifra.Trim <> "" Then
            lstKDrugo4.NajdiPrikazi(lstRegion.SelektiranaSifra.Trim, "")
            MojKObj.Sifra_KD4 = lstKDrugo4.SelektiranaSifra.Trim
        End If
    End Sub
    ''' <summary>
    ''' The record gets the new code first, so the mirroring in CistoVrziRegDr4 for "ZLEB" starts
    ''' from current values. lstRegion_Validated follows the same order.
    ''' </summary>
    Private Sub txtKDrugo4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo4.Validated
        MojKObj.Sifra_KD4 = lstKDrugo4.SelektiranaSifra.Trim
        If KojaFirma = "ZLEB" Then CistoVrziRegDr4()
    End Sub
    Private Sub lstRegion_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRegion.Validated
        MojKObj.Sifra_Reg = lstRegion.SelektiranaSifra.Trim
        If KojaFirma = "ZLEB" Then CistoVrziRegDr4()
    End Sub
    Private Sub lstKDrugo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo1.Validated
        MojKObj.Sifra_KD1 = lstKDrugo1.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo2.Validated
        MojKObj.Sifra_KD2 = lstKDrugo2.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo3.Validated
        MojKObj.Sifra_KD3 = lstKDrugo3.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo5.Validated
        MojKObj.Sifra_KD5 = lstKDrugo5.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo6.Validated
        MojKObj.Sifra_KD6 = lstKDrugo6.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo7.Validated
        MojKObj.Sifra_KD7 = lstKDrugo7.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo11_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo11.Validated
        MojKObj.Sifra_KD11 = lstKDrugo11.SelektiranaSifra.Trim
    End Sub
    Private Sub lstKDrugo12_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo12.Validated
        MojKObj.Sifra_KD12 = lstKDrugo12.SelektiranaSifra.Trim
    End Sub
    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        MojKObj.TipKup = lstTipKup.SelektiranaSifra.Trim
    End Sub
    Private Sub txtStarKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStarKup.Validated
        MojKObj.Star_kup = txtStarKup.Text
    End Sub
    Private Sub txtPatnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnik.Validated
        MojKObj.Sifra_Pat = txtPatnik.Text
    End Sub
    Private Sub txtPatnik2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnik2.Validated
        MojKObj.Sifra_Pat2 = txtPatnik2.Text
    End Sub
    Private Sub lstGrad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrad.Validated
        MojKObj.Sifra_grad = lstGrad.SelektiranaSifra.Trim
    End Sub
    Private Sub txtZabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabel.Validated
        MojKObj.Zabeleska = txtZabel.Text
    End Sub
    Private Sub txtM2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtM2.Validated
        ' M2 is converted with Konv.TxtVoInt, while the point-of-sale and visit counts below use
        ' Konv.ObjVoInt.
        MojKObj.M2 = Konv.TxtVoInt(txtM2.Text)
    End Sub
    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MojKObj.Aktiven = txtAktiven.Text
    End Sub

    Private Sub txtBrProdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrProdM.Validated
        MojKObj.BrProdM = Konv.ObjVoInt(txtBrProdM.Text)
    End Sub
    Private Sub txtAktBrProdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktBrProdM.Validated
        MojKObj.BrAktProdM = Konv.ObjVoInt(txtAktBrProdM.Text)
    End Sub
    ''' <summary>
    ''' Returns the fixed list of left-menu keys, with a "-" entry placed between the first three
    ''' keys and the last two.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Meni() As String = {"a-pregobj", "a-komint", "a-pregkomint", _
                                "-", "a-kartkup", "a-kartdob"}
        Return Meni
    End Function

    ''' <summary>
    ''' F12 opens the frmMatic picker for "KOBJEKTI", limited to the current customer code. The
    ''' dialog is disposed only after Odbrano has been read from it.
    ''' </summary>
    Private Sub TxtSifObj_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifObj.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim MatOdbMask As New frmMatic("KOBJEKTI", txtSifKom.Text, "S")
            MatOdbMask.ShowDialog()
            Dim Odbrano As String = MatOdbMask.Odbrano
            MatOdbMask.Dispose()
            If Odbrano <> "" Then
                ' If Odbrano contains a space after the first character, only the part after that
                ' first space is kept. For example, "000123 7" becomes "7". A string without a
                ' space, or one that starts with a space, is kept whole before trimming.
                Dim IntLokKup As Integer = Odbrano.IndexOf(" ")
                If IntLokKup > 0 Then Odbrano = Odbrano.Substring(IntLokKup + 1)
                txtSifObj.Text = Odbrano.Trim
                ' Sends Enter after filling the box, so that the selected number is handled the
                ' same way as if the user had typed it and pressed Enter.
                SendKeys.Send(vbCr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes "E" together with the current key pair as typed, whether or not the record has been
    ''' loaded.
    ''' </summary>
    Private Sub cmdObjStrana_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdObjStrana.Click
        IzvMatic.PregKObjStrana("E", txtSifKom.Text, txtSifObj.Text)
    End Sub
    Private Sub txtBrPoseti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrPoseti.Validated
        MojKObj.BrPoseti = Konv.ObjVoInt(txtBrPoseti.Text)
    End Sub
    Private Sub lstSifVPJ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifVPJ.Validated
        ' Unlike the other combo handlers, this one does not trim the selected code.
        MojKObj.Sifra_VPJ = lstSifVPJ.SelektiranaSifra
    End Sub
    ''' <summary>
    ''' Stores the checked items of lstKomintPat, which DodeliOdObj restores through CekirajOdLista.
    ''' </summary>
    Private Sub lstKomintPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKomintPat.Validated
        MojKObj.KomintPat = lstKomintPat.DajListaCekirani

    End Sub
    ''' <summary>
    ''' Moves focus to the first usable field of the newly selected tab. On the basic tab it prefers
    ''' txtIme when that field is editable, and otherwise falls back to txtSifKom.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        ' Mono raises SelectedIndexChanged already when the first page is added, before its fields are on the form.
        If Not Contains(txtIme) Then Exit Sub
        If (MojTabCel.SelectedTab Is MojTabOsnPod) Then
            If txtIme.Enabled AndAlso Not (txtIme.ReadOnly) Then Me.ActiveControl = txtIme _
            Else If txtSifKom.Enabled Then Me.ActiveControl = txtSifKom
        ElseIf (MojTabCel.SelectedTab Is MojTabPodelba) AndAlso lstKDrugo1.Enabled Then
            Me.ActiveControl = lstKDrugo1
        End If

    End Sub
    ''' <summary>
    ''' Clears both the displayed image and the stored bytes, so the record saves without a picture.
    ''' </summary>
    Private Sub CistoBrisiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        pboxSlika.Image = Nothing
        MojKObj.Slika = Nothing
    End Sub
    ''' <summary>
    ''' Lets the user choose an image file, reads it fully into a byte array, and shows it.
    ''' MojKObj.Slika is updated only after Image.FromStream has decoded the bytes, so an unreadable
    ''' file leaves the stored picture unchanged.
    ''' </summary>
    Private Sub CistoZemiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SelBit As New OpenFileDialog
        Try
            ' Setting Filter throws ArgumentException when the filter string is malformed. That
            ' exception is caught here, and the dialog still opens.
            SelBit.Filter = "Image Files(*.jpg, *.jpeg, *.bmp, *.gif, *.png, *.ico)|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico|All files (*.*)|*.*"
        Catch ex As ArgumentException
            MsgBox("Argument exception: " + vbCrLf + ex.Message, MsgBoxStyle.Critical)
        End Try

        If SelBit.ShowDialog = DialogResult.OK Then
            Dim FileNameDijalog As String = SelBit.FileName.Trim
            If Not File.Exists(FileNameDijalog) Then
                MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
                Exit Sub
            End If
            Try
                Dim Sl() As Byte
                Dim sr As System.IO.FileStream = Nothing
                sr = New System.IO.FileStream(FileNameDijalog, IO.FileMode.Open, IO.FileAccess.Read)
                Dim fi As New IO.FileInfo(FileNameDijalog)
                ' Files larger than Integer.MaxValue make Convert.ToInt32 throw, and the general
                ' catch below reports it. A zero-length file yields an empty array, which
                ' Image.FromStream rejects, so the message is shown and the record stays
                ' unchanged.
                Dim LenBr As Long = fi.Length, IntLen As Integer = Convert.ToInt32(LenBr)
                ReDim Sl(0 To IntLen - 1)
                sr.Read(Sl, 0, IntLen)
                sr.Close()
                pboxSlika.Image = Image.FromStream(New MemoryStream(Sl))
                MojKObj.Slika = Sl
            Catch IOex As IO.IOException
                MsgBox("IOException" + vbCrLf + IOex.Message, MsgBoxStyle.Exclamation)
            Catch Ex As Exception
                MsgBox(Ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shows MojKObj.Slika in the picture box. The box is emptied when pictures are switched off or
    ''' the record has no image, and decoding errors are shown as messages instead of being raised.
    ''' </summary>
    Private Sub PodigniSlika()
        If Not MojKObj.DigniSlikaDali Then
            pboxSlika.Image = Nothing
            Exit Sub
        End If
        Try
            If MojKObj.Slika Is Nothing Then
                pboxSlika.Image = Nothing
            Else
                Dim ms As New MemoryStream(MojKObj.Slika)
                pboxSlika.Image = Image.FromStream(ms)
            End If
        Catch IOex As IO.IOException
            MsgBox("IOException" + vbCrLf + IOex.Message, MsgBoxStyle.Critical)
        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the picture context menu with four entries: load, clear, enlarge and shrink. A left
    ''' click on the box also opens the load dialog directly.
    ''' </summary>
    Private Sub SrediDesnoMeniSlika()

        With DesnoMeniSlika.MenuItems
            .Add(New MenuItem("Stavi slika", AddressOf CistoZemiSlika))
            .Add(New MenuItem("Brisi slika", AddressOf CistoBrisiSlika))
            .Add(New MenuItem("Zgolemi", AddressOf ZgolemiSlika))
            .Add(New MenuItem("Namali", AddressOf NamaliSlika))
        End With
        pboxSlika.ContextMenu = DesnoMeniSlika

    End Sub
    Private Sub pboxSlika_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pboxSlika.MouseDown
        ' Only the left button loads a picture. The right button is left to the ContextMenu set in
        ' SrediDesnoMeniSlika.
        If e.Button = Windows.Forms.MouseButtons.Left Then CistoZemiSlika(Nothing, Nothing)
    End Sub

    Private Sub ZgolemiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        LokSlikaGolema()
    End Sub
    Private Sub NamaliSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        LokSlikaMala()
    End Sub

    ''' <summary>
    ''' Small size: 200 by 120 at (15, 300) on the classification tab. Both sizes call BringToFront
    ''' so that the picture stays above the classification fields it overlaps.
    ''' </summary>
    Private Sub LokSlikaMala()
        With pboxSlika
            .Location = New Point(15, 300)
            .Size = New Size(200, 120)
            .BringToFront()
        End With
    End Sub
    ''' <summary>
    ''' Large size: 340 by 200 at (15, 270). The box grows upwards and to the right from nearly the
    ''' same corner as the small size.
    ''' </summary>
    Private Sub LokSlikaGolema()
        With pboxSlika
            .Location = New Point(15, 270)
            .Size = New Size(340, 200)
            .BringToFront()
        End With
    End Sub
    ''' <summary>
    ''' Places the picture box on the classification tab at its small size. StretchImage fills the
    ''' box, so the image's aspect ratio is not kept.
    ''' </summary>
    Private Sub NacrtajSlika()
        MojTabPodelba.Controls.Add(pboxSlika)
        With pboxSlika
            LokSlikaMala()
            .BorderStyle = BorderStyle.FixedSingle
            .SizeMode = PictureBoxSizeMode.StretchImage
            .TabStop = False
            .BackColor = Color.Gray
        End With

    End Sub
    Private Sub cmdGrKup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrKup.Click
        ' Passes "G" together with the current key pair. The button exists only when PrikGrKup is
        ' "D".
        IzvMatic.PregGrKupOdObj("G", txtSifKom.Text, txtSifObj.Text)
    End Sub
    Private Sub txtEMail2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMail2.Validated
        ' The extra e-mail addresses and the GLN are stored trimmed, while the main txtEMail value
        ' is stored as typed.
        MojKObj.EMail2 = txtEMail2.Text.Trim
    End Sub
    Private Sub txtEMail3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMail3.Validated
        MojKObj.EMail3 = txtEMail3.Text.Trim
    End Sub
    Private Sub txtGLN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGLN.Validated
        MojKObj.GLN = txtGLN.Text.Trim
    End Sub
    Private Sub txtSifKupCenov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKupCenov.Validated
        ' The price-customer code is stored as typed, whether or not the field is shown, since
        ' that depends on KObjZemiOdDrCen.
        MojKObj.Sifra_Kup_Cenov = txtSifKupCenov.Text
    End Sub
End Class
