''' <summary>
''' Builds a filter screen, reads the user's choices from its controls and passes them to
''' IzvFin.OtvoreniDelumnoZatv. NacrtajEkran lays out a left panel of fields and a right panel with
''' three tabs. DrugoLoad then sets captions, fills the list boxes and hides the seven checkboxes
''' that sit beside the Pod text boxes. The Validated handlers show each checkbox only while its
''' text box has content, and clear one of the two organizational-unit fields when the other is
''' filled. IzvrsiPrikaz turns the checkboxes into DaNe flags and makes the single call.
''' </summary>
Public Class PodgOtvDelZatv
	Inherits WTrgP.PodgOpst

	Public Sub New(ByVal AktMoznost As String)
		' The base constructor gets an empty string as its first argument, and AktMoznost is
		' passed through unchanged.
		MyBase.New("", AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name is ImeNaUserot with a fixed suffix appended.
        Return ImeNaUserot & "OtvDelZatv"
    End Function

	Protected Overrides Sub NacrtajEkran()
		' The error provider is bound to this form, so validation messages appear on its controls.
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-ios", 550, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		' The left panel holds one ungrouped block of fields, added in the order of these calls.
		NovContainer(pnlLev)
		NovBezGroup()
	DodPoleMe("m-datum_dok_do", 8, lblDatum_Do, txtDatum_Do)
	DodPoleMe("m-datum_nalog_do", 8, lblDatum_Nal_Do, txtDatum_Nal_Do)
	DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
	DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
	DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
	DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
	DodPoleOpisMe("m-patnik", 6, lblPatnik, txtPat, lblImePat, 10)
	DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
	DodPoleOpisMe("p-kom_od", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
	DodPoleOpisMe("p-kom_do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)
	DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
	ZavrsiNovBezGroup()
	NovContainer(pnlDesen)
	' The right panel holds a single tab control, and the three NovTabEden calls below each add
	' one page to it.
	NovTabCelAnchorGore(MojTabCel, 590)
	NovTabEden("prazen", MojTabOsnoven, MojTabCel)
	NovContainer(MojTabOsnoven)
	NovBezGroup()
	    DodPoleMe("p-TD", 16, lblTipDokLst, lstTipDok)
		NadoluTekMe(6.0!)
	    DodPoleMe("m-kto_anal", 18, lblKonta, lstKonta)
        NadoluTekMe(6.0!)
	ZavrsiNovBezGroup()
	NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
	NovContainer(MojTabPrv)
	NovBezGroup()
	' Each of the seven Pod description fields is followed by its own checkbox, which starts
	' hidden.
	DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
	DodPoleMe("prazen", 15, lblChPod1, chPod1)
	NadoluTekMe(0.5)
	DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
	DodPoleMe("prazen", 15, lblChPod2, chPod2)
	NadoluTekMe(0.5)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
	DodPoleMe("prazen", 15, lblChPod3, chPod3)
	NadoluTekMe(0.5)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
	DodPoleMe("prazen", 15, lblChPod4, chPod4)
	NadoluTekMe(0.5)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
	DodPoleMe("prazen", 15, lblChPod5, chPod5)
	NadoluTekMe(0.5)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
	DodPoleMe("prazen", 15, lblChPod6, chPod6)
	NadoluTekMe(0.5)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
	DodPoleMe("prazen", 15, lblChPod7, chPod7)
	ZavrsiNovBezGroup()
	' The third tab gets an empty caption key, unlike the other two.
	NovTabEden("", MojTabVtor, MojTabCel)
	NovContainer(MojTabVtor)
	NovBezGroup()
	DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
	NadoluTekMe(5.0!)
	DodPoleMe("m-region", 12, lblReg, lstReg)
	NadoluTekMe(5.0!)
	ZavrsiNovBezGroup()

	' This runs once, after every container and field has been added.
	DefContainer()

	End Sub


    Protected Overrides Sub DrugoLoad()
	chKupDob.Text = resTek.GetStrRob("p-i_kako_dob")
	chPod1.Text = resTek.GetStrRob("p-kontra")
	chPod2.Text = resTek.GetStrRob("p-kontra")
	chPod3.Text = resTek.GetStrRob("p-kontra")
	chPod4.Text = resTek.GetStrRob("p-kontra")
	chPod5.Text = resTek.GetStrRob("p-kontra")
	chPod6.Text = resTek.GetStrRob("p-kontra")
	chPod7.Text = resTek.GetStrRob("p-kontra")
	' These checkboxes become visible only through Proveri, once the matching text box holds
	' non-blank text.
	chPod1.Visible = False
	chPod2.Visible = False
	chPod3.Visible = False
	chPod4.Visible = False
	chPod5.Visible = False
	chPod6.Visible = False
        chPod7.Visible = False
	lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
	' The tip list is filled from a stored procedure, with the extra values passed as its
	' parameters.
	lstTipDok.PopolLstOdProcedura("sp_Matic_Pregled", "AnalKupDob", "D")
	lstTipDok.Height = 150
	lstTipDok.Width = 200
	lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
	lstKonta.Height = 150
	lstKonta.Width = 200
	lstGradovi.Height = 150
	lstGradovi.Width = 200
	lstGradovi.PopolniLista("Grad")
	lstReg.Height = 150
	lstReg.Width = 200
	lstReg.PopolniLista("Gregion")

	IminjataPostavi()

    End Sub
    Private Sub IminjataPostavi()
        txtTipKup.Name = "tTipKup"
        lstTipDok.Name = "lcTipDok"
    End Sub

    Protected Overrides Sub NaknPoPotv()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height comes from ZgolemenaVisina with a factor of 2.9.
        Return ZgolemenaVisina(2.9)
    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        Dim UslovPodTrue As Boolean = True
        Dim DD, DN As String
        ' The account selection is read with DajCekiraniSoNavodnici, while the tip, city and
        ' region lists use DajCekirani.
        Dim KK As String = lstKonta.DajCekiraniSoNavodnici

        Dim P1, P2, P3, P4, P5, P6, P7 As DaNe
        Dim TD As String = lstTipDok.DajCekirani
        Dim grad, reg As String


        grad = lstGradovi.DajCekirani
        reg = lstReg.DajCekirani

        'Do dat. na dok.
        DD = Convert.ToString(txtDatum_Do.Value)

        'Do dat. na nal.
        DN = Convert.ToString(txtDatum_Nal_Do.Value)

        ' Every flag starts as Ne and becomes Da only when its checkbox is checked. Proveri
        ' unchecks the box whenever its text box is blank, so a blank Pod field always yields Ne.
        ' For example, txtPod2 = "5" with chPod2 checked gives P2 = Da, and the other flags stay
        ' Ne.
        P1 = DaNe.Ne
        P2 = DaNe.Ne
        P3 = DaNe.Ne
        P4 = DaNe.Ne
        P5 = DaNe.Ne
        P6 = DaNe.Ne
        P7 = DaNe.Ne


        If chPod1.Checked = UslovPodTrue Then
            P1 = DaNe.Da
        End If

        If chPod2.Checked = UslovPodTrue Then
            P2 = DaNe.Da
        End If

        If chPod3.Checked = UslovPodTrue Then
            P3 = DaNe.Da
        End If

        If chPod4.Checked = UslovPodTrue Then
            P4 = DaNe.Da
        End If

        If chPod5.Checked = UslovPodTrue Then
            P5 = DaNe.Da
        End If

        If chPod6.Checked = UslovPodTrue Then
            P6 = DaNe.Da
        End If

        If chPod7.Checked = UslovPodTrue Then
            P7 = DaNe.Da
        End If


        ' The arguments are positional. P3 to P5 come after grad and reg rather than beside their
        ' text values, and "G" and "1" are fixed literals. Any change to the callee's parameter
        ' list must keep this order.
        IzvFin.OtvoreniDelumnoZatv("G", txtSifraOd.Text, txtSifraDo.Text, txtOrgEd.Text, _
        KK, KupuvacDobavuvac.Kupuvac, TD, DD, DN, txtTipKup.Text, txtPod1.Text, P1, txtPod2.Text, P2, "1", txtNivo.Text, _
        txtGOrgEd.Text, txtPat.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtIstTek.Text, _
        grad, reg, P3, P4, P5, txtDivizija.Text, txtPod6.Text, P6, txtPod7.Text, P7)

    End Sub
    Private Sub txtPod1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chPod1)
    End Sub
    Private Sub txtPod2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chPod2)
    End Sub
    Private Sub txtPod3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chPod3)
    End Sub
    Private Sub txtPod4_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chPod4)
    End Sub
    Private Sub txtPod5_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chPod5)
    End Sub
    Private Sub txtPod6_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chPod6)
    End Sub
    Private Sub txtPod7_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chPod7)
    End Sub
    ''' <summary>
    ''' For non-blank text the checkbox is shown. For blank or whitespace-only text it is cleared
    ''' first and then hidden, so a stale check cannot reach IzvrsiPrikaz while the box is
    ''' invisible.
    ''' </summary>
    Private Function Proveri(ByVal txt As Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String

        If txt.Text.Trim() <> "" Then
            ch.Visible = True

        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If

    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Filling the unit field empties the group field, and the handler below does the reverse,
        ' so after validation at most one of the two holds a value.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

End Class
