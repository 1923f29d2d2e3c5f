' A report parameter form with two layouts, chosen by whether sKojIzv equals "RAN", that hands the
' values it collects to one of two IzvProizvodstvo report calls. NacrtajEkran builds the left and
' right panels with the base class's field helpers. DrugoLoad then sets defaults and control
' names. IzvrsiPrikaz reads the controls, checks the price options and calls RandemanGR or
' PecTrebGR. Validation handlers reload the article and object lists when their codes change. The
' constructor never assigns sKojIzv, so KojIzv must be set before the layout is drawn.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class PodgRandGR

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Any value other than "RAN", including Nothing, gives the second title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "RAN" Then
            Return "RANDEMAN"
        Else
            Return "TREBUVAWE PO PLAN NA PROIZVODSTVO"
        End If
    End Function
    Protected Overrides Function ImeInterno() As String
        ' Joins the user name, the mode and a fixed suffix, so each user and each mode get a
        ' distinct name: user "U1" in mode "RAN" gives "U1RANRandGR".
        Return modPrv.ImeNaUserot + sKojIzv + "RandGR"
    End Function

    ''' <summary>
    ''' Holds the trimmed partner code for which lstObj was last filled, so txtKom_Validated can
    ''' skip an unchanged code.
    ''' </summary>
    Private bBeseKom As String

    Private sKojIzv As String

    ''' <summary>
    ''' Both branches close their groups before the next container starts, and the right panel's
    ''' document group exists only in "RAN" mode.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        ' levata strana
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-pogon", 6, lblOrgEd, txtGOrgEd, lblImeGOrgEd, 10)
        If sKojIzv = "RAN" Then
            DodPoleMe("datum", 8, lblOd, _
                        txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, _
                        txtDo)
            DodPoleMe("prazen", 10, lblch, _
                      chSite)
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleMe("meni-art", 28, lblArt, lstArt)
            ZavrsiNovBezGroup()
        Else
            DodPoleOpisMe("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
            DodPoleMe("p-br_plan", 8, lblBrPlan, txtBrPlan)
            ZavrsiNovBezGroup()
            NovGroupRadio(grboxOpt, pnlLev, "p-prik_cena")
            DodPoleRadio("p-ne", optNe)
            DodPoleRadio("p-posl_nab", optPoslNab)
            DodPoleRadio("p-pros_nab", optProsNab)
            DodPoleRadio("p-planska", optPlanska)
            DodPoleCheckBox("p-cena_so_danok", chSoDanok)
            DodPole("cenanadat", 8, lblDatCena, txtDatCena)
            ' The helper's default layout is adjusted afterwards: the label is narrowed by 65 and
            ' the box placed 5 pixels past its right edge.
            Me.lblDatCena.Width -= 65
            Me.txtDatCena.Left = lblDatCena.Left + lblDatCena.Width + 5
            DodPole("m-oe", 6, lblSifOE, txtSifOE)
            Me.lblSifOE.Width -= 85
            ' Lines the OE code box up under the price-date box so both inputs share one column.
            Me.txtSifOE.Left = Me.txtDatCena.Left
            ZavrsiGroupRadio(190)
        End If

        NovContainer(Me.pnlDesen)
        ' desnata strana
        NovBezGroup()
        NadoluTekMe(0.01F)
        If sKojIzv = "RAN" Then
            DodPoleMe("p-kontr_br", 18, lblKontrSer, txtKontrSer)
        End If
        DodPoleMe("p-fakt_del", 4, lblKoef, txtKoef)
        ZavrsiNovBezGroup()

        If sKojIzv = "RAN" Then
            NovGroup(grboxDok, pnlDesen, "m-dok")
            DodPoleOpis("p-OE", 6, lblOrgEd1, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpis("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)

            DodPole("m-brdok", 6, lblBrDok, txtBrDok)
            DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
            DodPole("m-obj", 18, lblSifra_Obj, lstObj)
            ZavrsiGroup(390)
        End If
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Setting txtOd here raises ValueChanged, which unchecks chSite, so the form starts with
        ' the date range in use.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        Me.lstArt.Height = 250
        Me.lblArt.AutoSize = True
        Me.lstArt.Left -= 100
        optNe.Checked = True
        Me.grboxOpt.Width += 30
        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Replaces the designer names of these controls with short fixed Name values, after layout and
    ''' defaults are done.
    ''' </summary>
    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtGOrgEd.Name = "tGOrgEd"
        Me.txtKom.Name = "tKom"
        Me.txtKontrSer.Name = "tKontrSer"
        Me.txtSifraDok.Name = "tSifraDok"
        Me.txtBrPlan.Name = "tBrPlan"
        Me.txtTipNar.Name = "tTipNar"
        Me.txtKoef.Name = "tKoef"
        Me.optPoslNab.Name = "oPoslNab"
        Me.optProsNab.Name = "oProsNab"
        Me.optPlanska.Name = "oPlanska"
        Me.chSoDanok.Name = "cSoDanok"
        Me.optNe.Name = "oNe"
        Me.txtSifOE.Name = "tSifOe"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Const Po As Boolean = True
        Dim sDatumod, sDatumdo, sKontrBr, sDatCena As String
        sDatumod = ""
        sDatumdo = ""
        ' sKontrBr receives the articles checked in lstArt, not the control series text, which is
        ' passed separately.
        sKontrBr = lstArt.DajCekiraniPoNovo()

        Dim Koef As Decimal = _
                Konv.ObjVoDec(Me.txtKoef.Text)
        Dim KCena As KojaCena = KojaCena.Krajna
        Dim KOf As String = Nothing
        Dim SoDanok As DaNe = DaNe.Da
        Dim SifObjekt As String
        SifObjekt = ""
        ' A blank or "0" selection means no object, so SifObjekt stays empty.
        If lstObj.SelektiranaSifra = "" OrElse lstObj.SelektiranaSifra = "0" Then
        Else
            SifObjekt = lstObj.SelektiranaSifra
        End If
        ' Dates are sent only when chSite is unchecked; otherwise both stay empty strings.
        If chSite.Checked = False Then
            sDatumod = Convert.ToString(txtOd.Value)
            sDatumdo = Convert.ToString(txtDo.Value)
        End If
        ' The price settings are read only when a price option other than optNe is chosen. A blank
        ' OE code shows a message and stops before any report runs. If optNe is checked, KOf stays
        ' Nothing, sDatCena is never assigned, and PecTrebGR receives them that way.
        If optNe.Checked = False Then
            sDatCena = txtDatCena.Value.ToString
            KOf = txtSifOE.Text
            If KOf = "" Then
                Msg.Por("VnOrgEd")
                Exit Sub
            End If
            ' KCena stays Krajna unless one of these three options is checked.
            If optProsNab.Checked = Po Then
                KCena = KojaCena.NNabCena
            ElseIf optPlanska.Checked = Po Then
                KCena = KojaCena.SpeCena
            ElseIf optPoslNab.Checked = Po Then
                KCena = KojaCena.NabCena
            End If
            If chSoDanok.Checked = False Then
                SoDanok = DaNe.Ne
            End If
        End If
        ' The "RAN" report gets the date, article and document fields. The other report passes
        ' empty strings where the dates go.
        If sKojIzv = "RAN" Then
            IzvProizvodstvo.RandemanGR(KadeIzv, txtGOrgEd.Text _
                  , sDatumod, sDatumdo, sKontrBr, txtKontrSer.Text.Trim _
                  , txtKom.Text, txtOrgEd.Text _
                  , txtSifraDok.Text, txtBrDok.Text, txtBrDokDo.Text, Koef, SifObjekt)
        Else
            IzvProizvodstvo.PecTrebGR(KadeIzv, txtGOrgEd.Text, "", "", txtTipNar.Text, txtBrPlan.Text, _
                                Koef, KCena, SoDanok, sDatCena, KOf)
        End If
    End Sub
    ''' <summary>
    ''' Editing either date unchecks chSite, so the chosen range is actually sent.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' In the other mode lstArt is not drawn, so nothing is loaded.
        If sKojIzv = "RAN" Then
            If txtGOrgEd.Text = "" Then
                Exit Sub
            End If
            ' The list is unbound and emptied before the stored procedure fills it for the new
            ' code.
            lstArt.DataSource = Nothing
            lstArt.Items.Clear()
            lstArt.PopOdProcedura("sp_DajArtOdProizv", "", txtGOrgEd.Text)
        End If
    End Sub
    Private Sub txtKom_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        ' A code of " 12 " after "12" trims to the same value and returns early without reloading
        ' lstObj.
        Dim sKomWoTxt As String = txtKom.Text.Trim
        If bBeseKom = sKomWoTxt Then
            Exit Sub
        End If
        lstObj.BrisiCelaLista()
        If sKomWoTxt = "" Then
            bBeseKom = ""
            Exit Sub
        End If
        UnvKomObj.KomObjZemi(sKomWoTxt, lstObj)
        bBeseKom = txtKom.Text.Trim
    End Sub
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Protected Overrides Function DefMeniLevo() As String()
        ' Ten entries, indexes 0 to 9, with the first left empty.
        Dim sNizaMo(9) As String
        sNizaMo(0) = ""
        sNizaMo(1) = "a-recepturi"
        sNizaMo(2) = "a-plan-pro-tre"
        sNizaMo(3) = "a-rand_GR"
        sNizaMo(4) = "a-rand_plan_GR"
        sNizaMo(5) = "a-pec_treb_GR"
        sNizaMo(6) = "a-preg_sost_GR"
        sNizaMo(7) = "h-F8p"
        sNizaMo(8) = "h-F11"
        sNizaMo(9) = "h-F12"
        Return sNizaMo

    End Function

End Class
