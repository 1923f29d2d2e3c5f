' Builds a filter form that collects account, date, code, division and customer-type criteria and
' passes them to SpecKomint_Syveto. The inherited form calls NacrtajEkran to lay out the controls
' and DrugoLoad to fill in defaults. IzvrsiPrikaz then turns the control values into arguments for
' the call. Event handlers keep the form consistent between these steps: editing a date clears its
' "all" checkbox, chKupDob swaps the default account, and txtIstTek decides whether chKomKajPat is
' shown. GrKupObj is the only value that comes from outside the controls; the wPopUpKomint popup
' supplies it.
Imports WTrgP.TekProm
Imports WTrgP.IzvFin
Imports WTrgP.TekPodg
Imports WTrgP.modPrv
Imports WTrgP.DatVre
Imports WTrgP.IspOpsti
Imports System.ComponentModel
Imports WTrgP.TekPrijava.Prijava

Public Class PodgSpecKom_SYVETO
    Inherits WTrgP.PodgOpst

#Region "  Constructor "
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
#End Region

#Region "Opsti"
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "SpecKom_SYVETO"
    End Function
#End Region

#Region "  Nacrtuvanje na Ekran "

    ''' <summary>
    ''' Read once from the parameters when the form is created, and trimmed. Only the exact value
    ''' "D" makes DodajPanelGrKupArt add the group panel.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim

    Protected Overrides Sub NacrtajEkran()

        'OVA TREBA DA BIDE NAJGORE, INAKU MI GO ISPISUVA CRVENO RAMCENCE OKOLU KONTROLITE!!!
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        'Posekogas se postavuva po OpstiPodatociForma !!!
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' The left panel holds the document-level filters. The right panel, started below, holds a
        ' tab control with the selection group and the seven division fields.
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("prazen", 13, lblKupDob, chKupDob)
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-zemja", 9, lblZemja, txtZemja)

        NadoluTekMe(1)
        DodPoleOpisMe("p-kup_dob", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
        DodPoleOpisMe("do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)

        ZavrsiNovBezGroup()
        ' Must run after txtSifraDo has been placed, because the panel takes its position from
        ' that field's Left and Top.
        DodajPanelGrKupArt()

        NovContainer(pnlDesen)

        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)


        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPole("prazen", 18, lblKomKajPat, chKomKajPat)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        DodPoleOpis("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        DodPoleOpis("m-val", 6, lblVal, txtVal, lblImeVal, 10)
        DodPole(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)

        NadoluTekMe(2)
        ZavrsiGroup(390)


        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)


        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Private Sub DodajPanelGrKupArt()
        ' If the parameter is anything other than "D", the button never reaches the form, so
        ' GrKupObj stays Nothing and IzvrsiPrikaz passes Nothing.
        If PrikGrKup = "D" Then
            With btnGrKup
                .Size = New System.Drawing.Size(35, 20)
                .Location = New System.Drawing.Point(4, 5)
            End With
            With pnlGrArtKup
                .Size = New System.Drawing.Size(130, 45)
                ' Lines the panel up with txtSifraDo and puts it 30 pixels below that field's top
                ' edge.
                .Location = New System.Drawing.Point(txtSifraDo.Left, txtSifraDo.Top + 30)
                .Controls.AddRange(New System.Windows.Forms.Control() {btnGrKup})
                .BackColor = Color.FromArgb(204, 232, 214)
            End With
            Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlGrArtKup})
        End If
    End Sub
#End Region '--------------------------------------------------------------------------

#Region "  Podgotovka DrugoLoad "
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKto
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top

        ' Setting the date values raises the ValueChanged handlers, which uncheck chSite and
        ' chSite1. The checkboxes are checked again further down, so the order of these lines
        ' decides the starting state: all dates selected.
        txtDatNalOd.Value = PrvDatumGod(Microsoft.VisualBasic.Now)
        txtOd.Value = PrvDatumGod(Now)
        chSite.CheckState = CheckState.Checked
        chSite1.CheckState = CheckState.Checked
        chKupDob.Text = resTek.GetStrRob("m-dobavuvac")
        chKupDob.Font = New Font(fontTekNum, 9, FontStyle.Bold)
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        lstTipKup.Height = 70
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")
        Call IminjataPostavi()
        ' chKupDob starts unchecked, so the matching default is DefKonto. Toggling chKupDob later
        ' replaces whatever is in txtKto.
        txtKto.Text = DefKonto
        ' If the privilege check returns "N", the user keeps the default account and cannot type
        ' another one.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            txtKto.ReadOnly = True
        End If

        chKomKajPat.Text = resTek.GetStrRob("komerc_od_raspr")
        ' The division fields get their privilege names first. RazresiPrivil then receives the
        ' whole form and the current option.
        PostaviPrivFilt()

        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110

        grpKadePrikazi.Visible = False
    End Sub

    Private Sub IminjataPostavi()
        ' Gives the inputs fixed short names. It runs before PostaviPrivFilt, so anything that
        ' reads control names after that point sees these values.
        txtOrgEd.Name = "tOrgEd"
        txtKto.Name = "tKto"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"
        txtDivizija.Name = "tDivizija"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtSifraTip.Name = "tSifraTip"
        txtVal.Name = "tVal"
        chKupDob.Name = "cKupDob"
        txtZemja.Name = "tZemja"
    End Sub
#End Region

#Region "  Naknadna Podgotovka "
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKto
    End Sub
#End Region

    Protected Overrides Function TocnaVisina() As Integer
        ' The height comes from the inherited ZgolemenaVisina with a factor of 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

#Region "  Prikazi"

    ''' <summary>
    ''' Set only by the wPopUpKomint callback and otherwise Nothing. It is passed unchanged as the
    ''' group argument of the call.
    ''' </summary>
    Private GrKupObj As String

    Protected Overrides Sub IzvrsiPrikaz()
        Dim bTocnoime As Boolean = True
        Dim sOdDatDok As String
        Dim sDoDatDok As String
        Dim sOdDatNal As String
        Dim sDoDatNal As String
        Dim eKupDob As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac

        Dim ChVal As String = lstTipKup.DajCekiraniSoNavodnici

        Dim ChVrski As DaNe = DaNe.Ne

        ' While an "all" checkbox is checked, its pair of date strings stays Nothing, so that date
        ' filter is sent without bounds.
        If chSite.Checked = False Then
            sOdDatDok = Convert.ToString(txtOd.Value)
            sDoDatDok = Convert.ToString(txtDo.Value)
        End If
        If chSite1.Checked = False Then
            sOdDatNal = Convert.ToString(txtDatNalOd.Value)
            sDoDatNal = Convert.ToString(txtDatNalDo.Value)
        End If
        ' The message appears only when both the document-date range and the order-date range are
        ' restricted.
        If chSite.Checked = False AndAlso chSite1.Checked = False Then
            Msg.Por("NeDatNalDatDok")
        End If

        ' Any state other than Unchecked selects Dobavuvac, including an indeterminate checkbox.
        If chKupDob.CheckState = CheckState.Unchecked Then
            eKupDob = KupuvacDobavuvac.Kupuvac
        Else
            eKupDob = KupuvacDobavuvac.Dobavuvac
        End If

        ' bTocnoime is always True, so ChVrski becomes Da exactly when chKomKajPat is ticked.
        ' Because a hidden chKomKajPat is also unchecked, this sends Ne whenever txtIstTek is not
        ' "T".
        If chKomKajPat.Checked = bTocnoime Then
            ChVrski = DaNe.Da
        End If
        ' The constant "G" is passed first. The country code is the only text value trimmed before
        ' it is passed. For example, with chKupDob unchecked, chSite checked, and dates 01.03 to
        ' 31.03 entered for the order dates, the call gets Kupuvac, Nothing for both document
        ' dates, and the two order dates as strings.
        SpecKomint_Syveto("G", txtSifraOd.Text, txtSifraDo.Text, txtOrgEd.Text, _
            txtKto.Text, _
            eKupDob, sOdDatDok, sDoDatDok, sOdDatNal, sDoDatNal, ChVal, _
            txtPod1.Text, txtPod2.Text, txtPat.Text, txtPod3.Text, txtPod4.Text, _
             txtPod5.Text, txtSifraTip.Text, txtIstTek.Text, txtVal.Text, _
               txtDivizija.Text, txtPod6.Text, txtPod7.Text, GrKupObj, ChVrski, txtZemja.Text.Trim)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
      Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Changing either end of the document-date range switches off "all dates", so the range
        ' that was entered is actually used.
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
      Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        ' Does the same for the order-date range and chSite1.
        chSite1.CheckState = CheckState.Unchecked
    End Sub

#End Region '--------------------------------------------------------------------------

#Region "  Privilegii "
    Private cPrivFilt As PrivFilt
    Private Sub PostaviPrivFilt()
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        cPrivFilt = New PrivFilt
        ' The PrivFilt instance is kept in a field instead of a local variable. RazresiPrivil
        ' receives the whole form, so it works on the controls already set up above.
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub
#End Region

    ''' <summary>
    ''' Both defaults are read when the form is created, before DrugoLoad and the chKupDob handler
    ''' use them.
    ''' </summary>
    Private DefKonto As String = TekParam.ZemiStr("DefKonto")
    Private DefKontoDob As String = TekParam.ZemiStr("DefKontoDob")

#Region "Centr.Komint"
    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub
    ''' <summary>
    ''' The handler ignores its Grkup argument and reads the popup's GrKup property instead.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub
#End Region

    Private Sub txtIstTek_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIstTek.Validated
        ' The test is exact and case-sensitive: "t" or " T" hides the checkbox.
        If txtIstTek.Text = "T" Then
            chKomKajPat.Visible = True
        Else
            ' The checkbox is cleared before it is hidden, so a hidden checkbox can never make
            ' IzvrsiPrikaz send Da.
            chKomKajPat.Checked = False
            chKomKajPat.Visible = False
        End If
    End Sub

    Private Sub chKupDob_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chKupDob.CheckedChanged
        If chKupDob.Checked = False Then
            ' Overwrites any account the user typed, even when txtKto is read-only because of the
            ' privilege check.
            txtKto.Text = DefKonto
        Else
            txtKto.Text = DefKontoDob
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Returns the entries of the left-hand menu in this order, starting with an empty entry.
        Dim As1() As String = New String() {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok"}
        Return as1
    End Function
End Class
