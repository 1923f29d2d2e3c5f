' Collects the filter parameters for a report over business partners and passes them all to
' SpecKomint2Dat. NacrtajEkran lays out the controls: a date range, account, organisational unit,
' partner range and balance range on the left, and two tabs on the right (selection lists and
' seven division codes). DrugoLoad then fills the lists, sets defaults and applies the current
' user's privilege limits. The Validated handlers keep paired fields mutually exclusive and show
' or hide the option checkboxes while the user edits. IzvrsiPrikaz reads every control, turns the
' checkbox states into DaNe values, builds the quoted account list and makes one positional call.
Imports System.ComponentModel
Imports WTrgP.TekProm.TipoviMaski
Imports WTrgP.OpstiPodatoci
Imports WTrgP.KomSqlStr
Imports WTrgP.KonstDataObj
Imports WTrgP.DatVre
Imports WTrgP.TekParam
Imports WTrgP.IzvFin

Public Class PodgSpecKom2Dat

    Private sKupDob As String
    ''' <summary>
    ''' These are read through TekParam.ZemiStr when the instance is created. Of the four, only
    ''' DefKonto is used in the shown code, as the default account in DrugoLoad.
    ''' </summary>
    Private DefKonto As String = TekParam.ZemiStr("DefKonto")
    Private DefKontoDob As String = TekParam.ZemiStr("DefKontoDob")
    Private DevDefKonto As String = TekParam.ZemiStr("DevDefKonto")
    Private DevDefKontoDob As String = TekParam.ZemiStr("DevDefKontoDob")
    Private KoiPrik As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The name is ImeNaUserot followed by a fixed suffix, so each value of ImeNaUserot gets
        ' its own internal name for this form.
        Return ImeNaUserot & "SpecKom2Dat"
    End Function

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me

#Region "Osnoven panel/kontrola"
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()


        NadoluTekMe(0.1)
        ' The two date fields become strKPN and strKPNDob in IzvrsiPrikaz, in this order.
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMe("m-datdok", 8, lblOd2, txtOd2)
        NadoluTekMe(1.0)

        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        NadoluTekMe(1.0)
        DodPoleOpisMe("komint", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
        DodPoleOpisMe("p-do_komint", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)

        ' The lower and upper balance bounds share the lblSaldo label and sit on one row. Both are
        ' sent trimmed but are otherwise unchecked text.
        DodPoleMe("p-saldo", 8, lblSaldo, txtSaldoOd)
        DodPoleMeDesnoTxt(1, 8, lblSaldo, txtSaldoDo)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)

#End Region

#Region "DESEN"
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("g-patnici"), 6, lblGPat, txtGPat, lblImeGPat, 10)

        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)


        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        NadoluTekMe(2.5)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(2.5)
        DodPoleMe("m-kto_anal", 18, lblKonta, lstKonta)
        NadoluTekMe(2.1)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        NadoluTekMe(2)
        ' chTipKup starts hidden and is shown only while lstTipKup has a checked item (see
        ' lstTipKup_Validated).
        DodPoleMe("prazen", 15, lblChTipKup, chTipKup)
        ZavrsiNovBezGroup()

        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovBezGroup()
        ' Each of the seven division rows pairs a code field with a checkbox. Proveri ties the
        ' checkbox's visibility to whether the code field is filled.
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
#End Region

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOd
        ' The default range comes from DatVre helpers applied to today's date. The upper bound is
        ' PosledenDatVoMesec(Date.Today).
        txtOd.Value = DatVre.NekojDatVoMesec("15", Date.Today)
        txtOd2.Value = DatVre.PosledenDatVoMesec(Date.Today)

        chPod1.Text = resTek.GetStrRob("p-kontra")

        chPod2.Text = resTek.GetStrRob("p-kontra")
        chPod3.Text = resTek.GetStrRob("p-kontra")
        chPod4.Text = resTek.GetStrRob("p-kontra")
        chPod5.Text = resTek.GetStrRob("p-kontra")
        chPod6.Text = resTek.GetStrRob("p-kontra")
        chPod7.Text = resTek.GetStrRob("p-kontra")
        chTipKup.Text = resTek.GetStrRob("p-kontra")

        ' Every option checkbox starts hidden and unchecked in effect. The Validated handlers
        ' reveal one only after its related field or list gets a value.
        chPod1.Visible = False
        chPod2.Visible = False
        chPod3.Visible = False
        chPod4.Visible = False
        chPod5.Visible = False
        chPod6.Visible = False
        chPod7.Visible = False
        chTipKup.Visible = False

        ' txtIstTek defaults to "T" and is passed unchanged as an argument of SpecKomint2Dat.
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        lstGradovi.Height = 100
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' The account list is filled by the stored procedure sp_ListBoxKta, unlike the other
        ' lists, which use PopolniLista with a table key. Its height is then increased by 50 on
        ' top of whatever the fill leaves.
        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        lstKonta.Height += 50

        lstTipKup.Height = 70
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        IminjataPostavi()
        txtKto.Text = DefKonto

        ' When this privilege is "N", the list is unchecked and hidden and the account field is
        ' locked. strKonta in IzvrsiPrikaz is then built only from txtKto, which holds the
        ' DefKonto default, e.g. "'1200'".
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            txtKto.ReadOnly = True
            lstKonta.Decekiraj()
            lblKonta.Visible = False
            lstKonta.Visible = False
        End If


        Dim strGrOrg As String

        ' A non-blank group restriction forces that group and clears and locks the single-unit
        ' field. IzvrsiPrikaz therefore takes its Else branch and sends the group.
        strGrOrg = TekKorisnik.ProvPrivKonceptTuga(Korisnik.PrivKoncept.GrOrgIzv).Trim
        If strGrOrg <> "" Then
            txtOrgEd.Text = ""
            txtOrgEd.ReadOnly = True
            txtGOrgEd.Text = strGrOrg
            txtGOrgEd.ReadOnly = True

        End If

    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKto.Name = "tKto"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtGPat.Name = "tGPat"
        txtSaldoOd.Name = "tSaldoOd"
        txtSaldoDo.Name = "tSaldoDo"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the first date field, the same field DrugoLoad
        ' focuses.
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' strKPN and strKPNDob hold the two dates as text, not partner codes.
        Dim strOE, strGrOE, strKonta, strKPN, strKPNDob As String
        Dim cGrad As String
        Dim chTK, dPod1, dPod2, dPod3, dPod4, dPod5, dPod6, dPod7 As DaNe
        Dim cReg, cTipKup As String
        chTK = DaNe.Ne
        dPod1 = DaNe.Ne
        dPod2 = DaNe.Ne
        dPod3 = DaNe.Ne
        dPod4 = DaNe.Ne
        dPod5 = DaNe.Ne
        dPod6 = DaNe.Ne
        dPod7 = DaNe.Ne

        strOE = ""
        strGrOE = ""

        cGrad = lstGradovi.DajCekirani
        cReg = lstReg.DajCekirani
        strKonta = lstKonta.DajCekiraniSoNavodnici
        cTipKup = lstTipKup.DajCekiraniSoNavodnici

        ' The unit and the group are never sent together. A non-blank unit wins, and strGrOE is
        ' sent empty even if the group field still has text.
        If txtOrgEd.Text.Trim <> "" Then
            strOE = txtOrgEd.Text.Trim
            strGrOE = ""
        Else
            strOE = ""
            strGrOE = txtGOrgEd.Text.Trim
        End If

        ' Only CheckState.Checked maps to DaNe.Da. Unchecked and Indeterminate both stay DaNe.Ne.
        If chTipKup.CheckState = CheckState.Checked Then chTK = DaNe.Da

        If chPod1.CheckState = CheckState.Checked Then dPod1 = DaNe.Da
        If chPod2.CheckState = CheckState.Checked Then dPod2 = DaNe.Da
        If chPod3.CheckState = CheckState.Checked Then dPod3 = DaNe.Da
        If chPod4.CheckState = CheckState.Checked Then dPod4 = DaNe.Da
        If chPod5.CheckState = CheckState.Checked Then dPod5 = DaNe.Da
        If chPod6.CheckState = CheckState.Checked Then dPod6 = DaNe.Da
        If chPod7.CheckState = CheckState.Checked Then dPod7 = DaNe.Da

        strKPN = Convert.ToString(txtOd.Value)
        strKPNDob = Convert.ToString(txtOd2.Value)

        ' The typed account is appended to the checked list items. Example: the list gives
        ' "'100','200'" and txtKto is "300", so the result is "'100','200','300'". With no checked
        ' items the result is "'300'". Quotes are doubled, so O'K becomes 'O''K'. The test is
        ' untrimmed, so a blank-only entry is appended as well.
        If txtKto.Text <> "" Then
            If strKonta.Trim <> "" Then
                strKonta = strKonta & ",'" & txtKto.Text.Replace("'", "''") & "'"
            Else
                strKonta = strKonta & "'" & txtKto.Text.Replace("'", "''") & "'"
            End If

        End If

        ' Every argument is positional and the division codes and flags are interleaved. Any
        ' change must keep this order in step with the SpecKomint2Dat parameter list.
        SpecKomint2Dat(KadeIzv, txtSifraOd.Text, txtSifraDo.Text, strOE, strKonta, strKPN, strKPNDob, txtSaldoOd.Text.Trim, _
            txtSaldoDo.Text.Trim, cTipKup, chTK, txtPod1.Text, dPod1, txtPod2.Text, dPod2, strGrOE, _
            txtPat.Text, txtGPat.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtIstTek.Text, cGrad, cReg, _
            dPod3, dPod4, dPod5, txtPod6.Text, dPod6, txtPod7.Text, dPod7)

    End Sub

    ''' <summary>
    ''' Each division code field uses Proveri to refresh its own checkbox after validation.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chPod5)
    End Sub

    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chPod6)
    End Sub

    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chPod7)
    End Sub

    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        Dim daliE As Boolean = True
        Dim daliE1 As Boolean
        daliE1 = lstTipKup.DaliECekirano
        ' When any type is checked, chTipKup is shown. Otherwise it is unchecked before hiding, so
        ' IzvrsiPrikaz cannot send DaNe.Da for an empty type selection.
        If daliE1 = daliE Then
            chTipKup.Visible = True
        Else
            chTipKup.Checked = False
            chTipKup.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' The checkbox appears when the code field holds non-blank text. Clearing the field also
    ''' forces the checkbox to Unchecked, so a hidden checkbox always yields DaNe.Ne.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Filling the unit clears the group, matching the precedence IzvrsiPrikaz applies. A
        ' blank-only entry changes nothing because of the Trim.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        ' The traveller and traveller-group fields clear each other. The test is untrimmed, so a
        ' blank-only entry still clears the partner field.
        If txtPat.Text <> "" Then txtGPat.Text = ""
    End Sub

    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        If txtGPat.Text <> "" Then txtPat.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The left menu entries are these keys, the first one empty.
        Return New String() {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok"}
    End Function

End Class
