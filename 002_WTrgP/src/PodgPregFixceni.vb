''' <summary>
''' Builds a parameter form for PromFixCeni with these inputs: a date range with a chSite override,
''' article, org-group, subgroup, supplier and location filters, a three-entry ordering list, a
''' price-type radio group and increase/decrease checkboxes. On load the form sets its defaults,
''' fills the ordering list and hides the purchase-price option from users without that privilege.
''' IzvrsiPrikaz turns the control states into codes and enum values and hands them to
''' IzvMater.PromFixCeni. Changing either date unchecks chSite, so the chosen range is actually
''' sent.
''' </summary>
Public Class PodgPregFixceni

    Private Koment() As String
    Private sKade As String
    Private sKoment As String
    Private sImeRep As String
    Private sNsl As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        Call SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        Call DodPoleMe("datum", 8, lblOd, txtOd)
        Call DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        Call DodPoleMe("prazen", 10, lblch, chSite)
        Call DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        Call DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        Call DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        Call DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        Call DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        Call DodPoleMe("Lokacija", 10, lblLok, txtLok)
        Call DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        Call ZavrsiNovBezGroup()
        Call NovGroupCheckBox(grboxKojaCena, pnlLev, "meni-cena")
        DodPoleRadio("site", optSite)
        DodPoleRadio("m-nabcena", optNab)
        DodPoleRadio("p-prod_cena", optProd)
        ' Each optional price radio is added only when its TekParam caption is non-blank after
        ' trimming, so zero to three of them appear.
        If TekParam.CenaNaslov1.ToString.Trim <> "" Then Call DodPoleRadio("prazen", optCenaNsl1)
        If TekParam.CenaNaslov2.ToString.Trim <> "" Then Call DodPoleRadio("prazen", optCenaNsl2)
        If TekParam.CenaNaslov3.ToString.Trim <> "" Then Call DodPoleRadio("prazen", optCenaNsl3)
        Call DodPoleCheckBox("p-zgol", chZgol)
        Call DodPoleCheckBox("p-namal", chNamal)
        Call ZavrsiGroupCheckBox(190)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        chSite.Text = resTek.GetStrRob("p-check")

        ' The start date defaults to the first day of the current year. Pre-checking optSite
        ' leaves sCena empty unless the user picks another price.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        optSite.Checked = True

        ' Text and font are set on all three optional radios here, even those NacrtajEkran did not
        ' add.
        optCenaNsl1.Font = New Drawing.Font(fontTek, 10)
        optCenaNsl1.Text = TekParam.CenaNaslov1

        optCenaNsl2.Font = New Drawing.Font(fontTek, 10)
        optCenaNsl2.Text = TekParam.CenaNaslov2

        optCenaNsl3.Font = New Drawing.Font(fontTek, 10)
        optCenaNsl3.Text = TekParam.CenaNaslov3

        ' If the NabavniCeni privilege check returns "N", the purchase-price radio is unchecked
        ' and hidden, so sCena cannot become "N" through it.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            optNab.Checked = False
            optNab.Visible = False
        End If

        ' With both boxes checked, IzvrsiPrikaz keeps ZgolemNam at its default, ZgolNamal.
        chNamal.Checked = True
        chZgol.Checked = True
        ' Places the price group 5 pixels to the right of grpKadePrikazi.
        grboxKojaCena.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 5
        Call PopolniListi()
    End Sub

    ''' <summary>
    ''' Binds lstPodr to three ArrListBox entries, showing getIme and using getKod as the value.
    ''' Their order (0 Sifra, 1 supplier, 2 subgroup) must match the SelectedIndex checks in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub PopolniListi()
        Dim alp As New ArrayList

        lstPodr.Font = New Drawing.Font(fontTekNum, 9)
        With alp
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "dobav"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "podgr"))
        End With

        With lstPodr
            .DataSource = alp
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim txtPopustOd, txtPopustDo As String
        Dim ZgolemNam As ZgolemNamal = ZgolemNamal.ZgolNamal
        Dim sCena As String = ""
        Dim PoStrana As Podreduvanje = Podreduvanje.PoSifra

        ' The checked radio maps to a price code: N, P, 1, 2 or 3. When optSite is checked, sCena
        ' stays empty.
        If optNab.Checked = True Then
            sCena = "N"
        ElseIf optProd.Checked = True Then
            sCena = "P"
        ElseIf optCenaNsl1.Checked = True Then
            sCena = "1"
        ElseIf optCenaNsl2.Checked = True Then
            sCena = "2"
        ElseIf optCenaNsl3.Checked = True Then
            sCena = "3"
        End If

        ' Dates are sent only when chSite is unchecked; otherwise both strings stay Nothing. The
        ' end date is moved one day forward, so day D is sent as day D+1.
        If chSite.CheckState = CheckState.Unchecked Then
            txtPopustOd = Convert.ToString(txtOd.Value)
            txtPopustDo = Convert.ToString(DateAdd(DateInterval.Day, 1, txtDo.Value))
        End If

        ' Exactly one checked box narrows ZgolemNam to Zgolemuvanje or Namaluvanje. Both checked
        ' or both unchecked keep ZgolNamal.
        If chZgol.Checked = True And chNamal.Checked = False Then
            ZgolemNam = ZgolemNamal.Zgolemuvanje
        ElseIf chZgol.Checked = False And chNamal.Checked = True Then
            ZgolemNam = ZgolemNamal.Namaluvanje
        End If
        ' Index 0, or no selection (-1), keeps the default PoSifra.
        If lstPodr.SelectedIndex = 1 Then
            PoStrana = Podreduvanje.PoKomintent
        ElseIf lstPodr.SelectedIndex = 2 Then
            PoStrana = Podreduvanje.PoPodgr
        End If
        Call IzvMater.PromFixCeni(KadeIzv, txtPopustOd, txtPopustDo, txtArtOd.Text, txtArtDo.Text, txtGOrgEd.Text, txtPodg.Text, sCena, txtLok.Text.Trim, txtDob.Text, ZgolemNam, PoStrana)
    End Sub
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either date clears chSite, so the picked range is passed to PromFixCeni instead
        ' of being dropped.
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' Eight menu keys, indices 0 to 7, with the first one empty.
        Dim IzEncr(7) As String
        IzEncr(0) = ""
        IzEncr(1) = "a-pregorg"
        IzEncr(2) = "a-pregart"
        IzEncr(3) = "a-kartart"
        IzEncr(4) = "a-pregtipdok"
        IzEncr(5) = "a-analmatdok"
        IzEncr(6) = "a-ispfakt"
        IzEncr(7) = "a-kalk"
        DefMeniLevo = IzEncr
    End Function
End Class
