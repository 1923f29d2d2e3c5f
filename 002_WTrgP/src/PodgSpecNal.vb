''' <summary>
''' A parameter form built on PodgOpst that gathers filters and hands them to IzvNal.SpecNal.
''' NacrtajEkran lays out the controls, DrugoLoad fills in captions and defaults, and IzvrsiPrikaz
''' turns the control values into SpecNal's arguments. The ValueChanged handlers of the two date
''' fields tie them to chSite, so editing either date switches the "all dates" option off.
''' </summary>
Public Class PodgSpecNal
    Inherits WTrgP.PodgOpst

#Region "Konstruktori i destruktori"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#End Region

#Region "Dinamicki kreirani kontroli"
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-spec_nal", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-TipKom", 2, lblTipKomint, txtTipKomint, lblOpisTipKomint, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' The upper date bound reuses lblDatNalOd instead of a label of its own; the
        ' document-number range below is built the same way.
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleMe("prazen", 20, lblch, chSite)
        DodPoleMe("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleMeDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        ZavrsiNovBezGroup()


        NovGroup(grboxPodr, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("prazen", 11, lblPrikStavki, chPrikStavki)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtTipKomint
        lblOpisTipKomint.Text = resTek.GetStrRob("p-tip_kom")

        chSite.Text = resTek.GetStrRob("p-check")

        ' If assigning this value changes the date, txtDatNalOd_ValueChanged fires and clears
        ' chSite, so the form opens with the date range in effect.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        chPrikStavki.Checked = True
        chPrikStavki.Text = resTek.GetStrRob("p-stavki")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtTipKomint
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatOd, DatDo As String
        Dim PokStavki As DaNe = DaNe.Da
        Dim TipKom As TipKomintent
        ' Only "0" and "1" are matched exactly; any other text, including an empty field or "2",
        ' falls through to Dobavuvac.
        If txtTipKomint.Text = "0" Then
            TipKom = TipKomintent.Site
        ElseIf txtTipKomint.Text = "1" Then
            TipKom = TipKomintent.Kupuvac
        Else
            TipKom = TipKomintent.Dobavuvac
        End If

        ' When chSite is checked, both bounds are passed as empty strings and the dates in the
        ' pickers are ignored.
        If chSite.Checked = False Then
            DatOd = txtDatNalOd.Value
            DatDo = txtDatNalDo.Value
        Else
            DatOd = ""
            DatDo = ""
        End If
        ' PokStavki starts as Da and becomes Ne only when chPrikStavki is unchecked.
        If chPrikStavki.Checked = False Then PokStavki = DaNe.Ne
        IzvNal.SpecNal(KadeIzv, TipKom, _
                                txtTipNal.Text.Trim, _
                                DatOd, DatDo, _
                                txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, _
                                txtOrgEd.Text.Trim, txtKto.Text.Trim, PokStavki)
    End Sub

#End Region

#Region "Validating-Koristena"
    ''' <summary>
    ''' These handlers only trim the text and never set e.Cancel, so they never keep focus in a
    ''' field.
    ''' </summary>
    Private Sub txtorged_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
        txtOrgEd.Text = Trim(txtOrgEd.Text)
    End Sub

    Private Sub txtTipNal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTipNal.Validating
        txtTipNal.Text = Trim(txtTipNal.Text)
    End Sub
    Private Sub txtBrNalOd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrNalOd.Validating
        txtBrNalOd.Text = Trim(txtBrNalOd.Text)
    End Sub
    Private Sub txtbrnaldo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrNalDo.Validating
        txtBrNalDo.Text = Trim(txtBrNalDo.Text)
    End Sub
    Private Sub txtkto_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtKto.Validating
        txtKto.Text = Trim(txtKto.Text)
    End Sub
#End Region

    ''' <summary>
    ''' Any change to either date clears chSite, so a range the user has just picked is not
    ''' overridden by the "all dates" option.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() { _
          "", "a-ispfakt", "a-kalk", "a-pregtipnal", "a-pregkomint", "a-pregart", "a-pregtipdok"}
    End Function

End Class
