' Builds and runs a parameter screen for a buyer specification report: buyer code range, document
' and posting date ranges, organisational and classification codes, checked lists and five
' division codes. NacrtajEkran lays out a left panel and a two-tab right panel, and DrugoLoad
' fills defaults and lists. IzvrsiPrikaz gathers every value and hands it, with KadeIzv, to
' IzvFin.SpecKomintRok. Validated and ValueChanged handlers keep related controls consistent
' between these steps: optional checkboxes appear only when their field has a value, and
' organisational unit and group exclude each other.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Public Class PodgSpecKomRok
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name is modPrv.ImeNaUserot with "SpecKomRok" appended, so it differs for
        ' each value of that prefix.
        Return modPrv.ImeNaUserot + "SpecKomRok"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPECIFIKACIJA NA KUPUVA^I SO ROK"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.NovContainer(pnlLev)

        ' Buyer code range; each code box gets a description label beside it.
        Me.NovGroup(grboxKomint, pnlLev, "m-kupuvac")
        Me.DodPoleOpis("od", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
        Me.DodPoleOpis("do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)
        Me.ZavrsiGroup(390)


        ' Controls from here to ZavrsiNovBezGroup sit in the left panel without a group box.
        Me.NovBezGroup()

      
        ' Document date range: txtDo is placed to the right on the same row as txtOd, and chSite
        ' below them is the "all dates" switch that IzvrsiPrikaz reads.
        Me.DodPoleMe("m-datdok", 8, Me.lblOd, Me.txtOd)
        Me.DodPoleMeDesnoTxt(1, 8, Me.lblOd, Me.txtDo)
        Me.DodPoleMe("prazen", 10, Me.lblch, Me.chSite)

        ' Posting date range, built the same way with its own switch chSite1.
        Me.DodPoleMe("m-datnal", 8, Me.lblDatNalOd, Me.txtDatNalOd)
        Me.DodPoleMeDesnoTxt(1, 8, Me.lblDatNalOd, Me.txtDatNalDo)
        Me.DodPoleMe("prazen", 10, Me.lblch1, Me.chSite1)

        Me.DodPoleOpisMe("m-nivo", 3, Me.lblNivo, Me.txtNivo, Me.lblImeNivo, 10)
        Me.DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        Me.DodPoleOpisMe("p-gr_orged", 6, Me.lblGOrgEd, Me.txtGOrgEd, Me.lblGImeOrgEd, 10)
        ' This caption and the other NajdiOpcImeMaska captions are resolved through AltIm instead
        ' of being used as fixed keys.
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, Me.lblPatnik, Me.txtPat, Me.lblImePat, 10)
        Me.DodPoleOpisMe("prazen", 2, Me.lblIstTek, Me.txtIstTek, Me.lblOpisIstTek, 10)
        Me.DodPoleOpisMe("prazen", 4, Me.lblSifraTip, Me.txtSifraTip, Me.lblImeSifraTip, 10)


        Me.ZavrsiNovBezGroup()


        ' The right panel holds a tab control with two tabs: lists on the first and division codes
        ' on the second.
        Me.NovContainer(pnlDesen)

        Me.NovTabCelAnchorGore(MojTabCel, 570)
        Me.NovTabEden("prazen", MojTabVtor, MojTabCel)

        Me.NovContainer(MojTabVtor)
        Me.NovBezGroup()
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, Me.lblDivizija, Me.txtDivizija, Me.lblImeDivizija, 20)
        Me.DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, Me.lblGradovi, Me.lstGradovi)
        ' These extra vertical offsets leave room below the list controls, whose heights are set
        ' later in DrugoLoad.
        Me.NadoluTekMe(2.5)
        Me.DodPoleMe("m-region", 12, Me.lblReg, Me.lstReg)
        Me.NadoluTekMe(2.5)

        Me.DodPoleMe("m-kto_anal", 18, Me.lblKonta, Me.lstKonta)
        Me.NadoluTekMe(2.1)

        Me.DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, Me.lblTipKup, Me.lstTipKup)
        Me.NadoluTekMe(2)
        Me.DodPoleMe("prazen", 15, Me.lblChTipKup, Me.chTipKup)

        Me.ZavrsiNovBezGroup()

        Me.NovTabEden("podelba", MojTabPodelba, MojTabCel)

        Me.NovContainer(MojTabPodelba)
        Me.NovBezGroup()


        ' Each of the five division code rows is followed by a checkbox that stays hidden until
        ' Proveri finds a code in its text box.
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, Me.lblPod1, Me.txtPod1, Me.lblImePod1, 10)
        Me.DodPoleMe("prazen", 15, Me.lblChPod1, Me.chPod1)
        Me.NadoluTekMe(0.5)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, Me.lblPod2, Me.txtPod2, Me.lblImePod2, 10)
        Me.DodPoleMe("prazen", 15, Me.lblChPod2, Me.chPod2)
        Me.NadoluTekMe(0.5)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, Me.lblPod3, Me.txtPod3, Me.lblImePod3, 10)
        Me.DodPoleMe("prazen", 15, Me.lblChPod3, Me.chPod3)
        Me.NadoluTekMe(0.5)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, Me.lblPod4, Me.txtPod4, Me.lblImePod4, 10)
        Me.DodPoleMe("prazen", 15, Me.lblChPod4, Me.chPod4)
        Me.NadoluTekMe(0.5)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, Me.lblPod5, Me.txtPod5, Me.lblImePod5, 10)
        Me.DodPoleMe("prazen", 15, Me.lblChPod5, Me.chPod5)

        Me.ZavrsiNovBezGroup()

        Me.DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = Me.txtOd

        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        ' Aligns each checkbox caption label with its checkbox after the text is set.
        Me.lblch.Top = Me.chSite.Top

        chSite1.Text = modPrv.resTek.GetStrRob("p-check")
        Me.lblch1.Top = Me.chSite1.Top

        ' Sets the date defaults before checking the "all" boxes. If these assignments raise
        ' ValueChanged, the handlers clear chSite and chSite1, so checking them afterwards keeps
        ' both boxes checked on open.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)

        txtOd.Value = DatVre.PrvDatumGod(Now)
        Me.chSite.CheckState = CheckState.Checked
        Me.chSite1.CheckState = CheckState.Checked

        Me.chPod1.Text = modPrv.resTek.GetStrRob("p-kontra")
        Me.chPod2.Text = modPrv.resTek.GetStrRob("p-kontra")
        Me.chPod3.Text = modPrv.resTek.GetStrRob("p-kontra")
        Me.chPod4.Text = modPrv.resTek.GetStrRob("p-kontra")
        Me.chPod5.Text = modPrv.resTek.GetStrRob("p-kontra")
        Me.chTipKup.Text = modPrv.resTek.GetStrRob("p-kontra")
        ' All the "kontra" checkboxes start hidden. They only become visible once a code is
        ' entered or a buyer type is checked.
        Me.chPod1.Visible = False
        Me.chPod2.Visible = False
        Me.chPod3.Visible = False
        Me.chPod4.Visible = False
        Me.chPod5.Visible = False
        Me.chTipKup.Visible = False
        ' The two-character field defaults to "I", with its description label filled from
        ' resources.
        Me.txtIstTek.Text = "I"
        Me.lblOpisIstTek.Text = modPrv.resTek.GetStrRob("p-ist_tek")

        Me.lstGradovi.Height = 100
        Me.lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        Me.lstReg.Height = 100
        Me.lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' The accounts list is filled by the stored procedure sp_ListBoxKta. Its height is then
        ' increased relative to the size it had after filling.
        Me.lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        Me.lstKonta.Height += 50

        Me.lstTipKup.Height = 70
        Me.lstTipKup.Width = 200
        Me.lstTipKup.PopolniLista("Gtipkup")

        Me.IminjataPostavi()

        ' When the user's IzborKonto privilege returns "N" after trimming, the account list is
        ' unchecked and hidden. The user then cannot select accounts, and IzvrsiPrikaz reads the
        ' list as it was left after Decekiraj.
        If modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            Me.lstKonta.Decekiraj()
            Me.lblKonta.Visible = False
            Me.lstKonta.Visible = False
        End If

    End Sub

    Private Sub IminjataPostavi()

        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtGOrgEd.Name = "tGOrgEd"
        Me.txtSifraOd.Name = "tSifraOd"
        Me.txtSifraDo.Name = "tSifraDo"
        Me.txtPat.Name = "tPat"
        Me.txtIstTek.Name = "tIstTek"
        Me.txtPod1.Name = "tPod1"
        Me.txtPod2.Name = "tPod2"
        Me.txtPod3.Name = "tPod3"
        Me.txtPod4.Name = "tPod4"
        Me.txtPod5.Name = "tPod5"
        Me.txtSifraTip.Name = "tSifraTip"
        Me.txtNivo.Name = "tNivo"
        Me.txtDivizija.Name = "tDivizija"

    End Sub


    Protected Overrides Sub NaknPoPotv()

        ' After confirmation, focus returns to the first document date, as on load.
        Me.ActiveControl = Me.txtOd


    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return Me.ZgolemenaVisina(2.9)

    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        Dim ok As Boolean = True

        Dim mDatDo As String
        Dim mDatOd As String
        Dim mDatNalDo As String
        Dim mDatNalOd As String
        Dim GradoviCek As String
        Dim RegCek As String
        Dim kontaCek As String
        Dim TipKCek As String

        ' Each flag stays Ne unless its checkbox is checked. Hidden checkboxes are always
        ' unchecked by their Validated handlers, so they yield Ne.
        Dim ChekPo1 As DaNe = DaNe.Ne
        Dim ChekPo2 As DaNe = DaNe.Ne
        Dim ChekPo3 As DaNe = DaNe.Ne
        Dim ChekPo4 As DaNe = DaNe.Ne
        Dim ChekPo5 As DaNe = DaNe.Ne
        Dim ChekTipKup As DaNe = DaNe.Ne

        ' Cities and regions use DajCekiraniPoNovo, while accounts and buyer types use
        ' DajCekiraniSoNavodnici, so the two pairs reach SpecKomintRok in different string
        ' formats.
        GradoviCek = Me.lstGradovi.DajCekiraniPoNovo()
        RegCek = Me.lstReg.DajCekiraniPoNovo()
        kontaCek = Me.lstKonta.DajCekiraniSoNavodnici()
        TipKCek = Me.lstTipKup.DajCekiraniSoNavodnici()


        If Me.chTipKup.Checked = ok Then
            ChekTipKup = DaNe.Da
        End If

        If Me.chPod1.Checked = ok Then
            ChekPo1 = DaNe.Da
        End If

        If Me.chPod2.Checked = ok Then
            ChekPo2 = DaNe.Da
        End If

        If Me.chPod3.Checked = ok Then
            ChekPo3 = DaNe.Da
        End If

        If Me.chPod4.Checked = ok Then
            ChekPo4 = DaNe.Da
        End If

        If Me.chPod5.Checked = ok Then
            ChekPo5 = DaNe.Da
        End If

        ' The date strings are assigned only when the "all" box is unchecked. Otherwise they stay
        ' Nothing, and SpecKomintRok receives Nothing for that range.
        If Me.chSite.Checked <> True Then
            mDatDo = Convert.ToString(txtOd.Value)
            mDatOd = Convert.ToString(txtDo.Value)

        End If
        If Me.chSite1.Checked <> True Then
            mDatNalDo = Convert.ToString(txtDatNalOd.Value)
            mDatNalOd = Convert.ToString(txtDatNalDo.Value)

        End If

        ' With both "all" boxes unchecked, a message is shown, but execution still continues to
        ' the report call below.
        If Me.chSite.Checked = False AndAlso Me.chSite1.Checked = False Then
            Msg.Por("NeDatNalDatDok")
        End If

        ' Arguments are positional, so their order must match SpecKomintRok exactly. For example,
        ' the division code goes last, after ChekPo5.
        IzvFin.SpecKomintRok(KadeIzv, txtSifraOd.Text, txtSifraDo.Text, txtOrgEd.Text, _
               kontaCek, mDatDo, mDatOd, mDatNalDo, mDatNalOd, TipKCek, ChekTipKup, txtPod1.Text, _
               ChekPo1, txtPod2.Text, ChekPo2, txtNivo.Text, txtGOrgEd.Text, txtPat.Text, _
               txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtIstTek.Text, GradoviCek, _
               RegCek, ChekPo3, ChekPo4, ChekPo5, txtDivizija.Text)

    End Sub

    ''' <summary>
    ''' Changing either end of a date range unchecks its "all" box, so an edited range is always
    ''' sent to the report.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        Me.chSite.Checked = False
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged, txtDatNalOd.ValueChanged
        Me.chSite1.Checked = False
    End Sub

    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(Me.txtPod1, Me.chPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(Me.txtPod2, Me.chPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(Me.txtPod3, Me.chPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(Me.txtPod4, Me.chPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(Me.txtPod5, Me.chPod5)
    End Sub

    ''' <summary>
    ''' The buyer-type "kontra" box is shown only while at least one type is checked. Otherwise it
    ''' is also unchecked, so ChekTipKup cannot stay Da with no types selected.
    ''' </summary>
    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        Dim ok As Boolean = True
        If Me.lstTipKup.DaliECekirano() = ok Then
            Me.chTipKup.Visible = True
        Else
            Me.chTipKup.Checked = False
            Me.chTipKup.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A field containing only spaces counts as empty because of Trim. Hiding the checkbox also
    ''' unchecks it, so its flag becomes Ne. Callers ignore the returned value.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String

        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else

            ch.CheckState = CheckState.Unchecked
            ch.Visible = False

        End If

    End Function

    ''' <summary>
    ''' Organisational unit and its group exclude each other: a non-empty unit clears the group, and
    ''' the handler below does the reverse. This test has no Trim, so a lone space also clears the
    ''' other field.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            Me.txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            Me.txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The left menu starts with an empty entry, followed by four menu keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"",
                            "a-kartdob",
                            "a-kartkup",
                            "a-pregkomint",
                            "a-analfindok"}

    End Function


End Class
