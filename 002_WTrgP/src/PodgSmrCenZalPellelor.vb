' Builds a grouped request screen, checks its input and turns the ordering and grouping choices
' into the format and column structures passed to IzvSMR.CenZalPellelor. NacrtajEkran places the
' organisation group on the left and the ordering and grouping options on the right. DrugoLoad
' sets the defaults and fills both lists. IzvrsiPrikaz refuses to run when both organisational
' fields are empty. It maps the selected ordering by position and puts any checked grouping
' columns ahead of that ordering. The Validated handlers keep the organisation code and group code
' mutually exclusive.
Partial Public Class PodgSmrCenZalPellelor

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        '
        'This call is required by the Windows Form Designer.
        '
        InitializeComponent()
    End Sub

#Region " crtaj ekran: novContainer,novGroup,dodPole,... "

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me  'zosto ova ne go napravi forma
        OpstiPodatociForma("qwe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovGroup(grboxOrg, pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("podv-prosek", 8, lblPodvProsek, chkPodvProsek)
        NadoluTekMe(1.6)

        ZavrsiGroup(400)
        NovContainer(pnlDesen)
        NovGroup(grboxPodr, "prazen")

        DodPole("p-podr", 10, lblPodr, lstPodr)
        NadoluTek(2)
        DodPole("p-group_by", 12, lblGrupiraj, lstGrupiraj)
        lstGrupiraj.Height = 100 : lstGrupiraj.Width = 200
        NadoluTek(3)
        DodPole("prazen", 15, lblStavki, chStavki)
        NadoluTek(1)
        ' Captions for these two lists come from AltIm.NajdiOpcImeMaska rather than from resTek.
        DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 18, lblPodg, lstSifPodg)

        DodPole(AltIm.NajdiOpcImeMaska("p-pod_art1"), 18, lblDrugo1, lstDrugo1)

        ZavrsiGroup(400)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        SamoEkran_i_Def()
        Me.ActiveControl = txtOrgEd
        'A ako ima sekoja Forma nesto ponavuvacko to stavam ovde! 
        chStavki.CheckState = CheckState.Checked : chStavki.Text = resTek.GetStrRob("p-stavki")

        chkPodvProsek.Checked = True

        txtOrgEd.Text = ""
        ' The group field starts as "SITE", so the empty-input guard in IzvrsiPrikaz passes until
        ' the user clears it; validating a value in txtOrgEd blanks it.
        txtGOrgEd.Text = "SITE"

        lstPodr.Height = 50
        PopolniPodr()
        PopolniGrupiraj()


    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        'prvo gi zema vrednostite od komponentite i gi stava vo konkretni vr.var
        Dim Org As String = txtOrgEd.Text.Trim
        Dim GrOrg As String = txtGOrgEd.Text.Trim
        Dim PrethUseFilt As DaNe = DaNe.Ne
        If chkPodvProsek.Checked Then PrethUseFilt = DaNe.Da

        ' Msg.Por shows the message keyed "VnOrgEd", and the report is not run.
        If Org = "" AndAlso GrOrg = "" Then Msg.Por("VnOrgEd") : Exit Sub

        ' Both filter arrays are passed empty (zero elements).
        Dim RedFiltri(-1), RedReinicijaliziraj(-1) As String

        Dim VkluciIzv As New VkluciIzvOpc.VkluciIzvStru
        Dim FormatIzv As New FormatIzv.XMLParamStru
        Dim strPodr As String

        ' Ordering is chosen by list position, not by the item values set in PopolniPodr, so
        ' reordering those items changes the meaning: 0 gives "Sifra_Art", 1 gives "ImeArt", and
        ' anything else, including -1 when nothing is selected, gives no ordering.
        If lstPodr.SelectedIndex = 0 Then
            'artikli()
            FormatIzv.Podreduvanje.PodrediPo = "Sifra_Art"
        ElseIf lstPodr.SelectedIndex = 1 Then
            'ime_art()
            FormatIzv.Podreduvanje.PodrediPo = "ImeArt"
        Else
            'nema podreduvanje  (podreden po SifraTar.ime)
            FormatIzv.Podreduvanje.PodrediPo = ""
        End If

        'sifra_gr , podgr na (soodvetnata podgr)
        VkluciIzv.SifraGrupa = True : VkluciIzv.ImeGrupa = False : VkluciIzv.ImePodgrupa = True : VkluciIzv.ImePodel1 = True
        Dim strGr As String
        ' Blanks are removed from the checked grouping codes. For example, "sifra_gr, sifra_podg"
        ' with ordering index 0 yields PodrediPo "sifra_gr,sifra_podg,Sifra_Art" and SubGrPo
        ' "sifra_gr sifra_podg".
        strGr = lstGrupiraj.DajCekirani.Trim.Replace(" ", "")
        If strGr <> "" Then
            ' The plain ordering is kept and appended after the grouping columns, so rows sort by
            ' group first and by article within each group.
            Dim PodredNaWhere As String = FormatIzv.Podreduvanje.PodrediPo
            FormatIzv.Podreduvanje.PodrediPo = strGr

            If PodredNaWhere <> "" Then
                FormatIzv.Podreduvanje.PodrediPo = FormatIzv.Podreduvanje.PodrediPo & "," & PodredNaWhere
            End If

            FormatIzv.Grupiranje.SubGrPo = strGr.Replace(",", " ")
            ' chStavki switches detail rows and the forced empty row per subgroup together, as "D"
            ' or "N".
            If chStavki.Checked = True Then
                FormatIzv.Grupiranje.DetalniRediciGrupa = "D" : FormatIzv.Grupiranje.ForsPrazenRedPoSubGr = "D"
            Else
                FormatIzv.Grupiranje.DetalniRediciGrupa = "N" : FormatIzv.Grupiranje.ForsPrazenRedPoSubGr = "N"
            End If
            FormatIzv.Grupiranje.Skrati1Grp = "D"
        End If

        IzvSMR.CenZalPellelor(KadeIzv, FormatIzv, VkluciIzv, RedFiltri, RedReinicijaliziraj, Org, GrOrg, _
                                lstSifPodg.SelektiranaSifra.Trim, lstDrugo1.SelektiranaSifra.Trim, PrethUseFilt)
    End Sub

#End Region

#Region " validacii"
    ''' <summary>
    ''' Filling the organisation code clears the group code; leaving it empty just clears the
    ''' organisation name label.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            BlanGrOrg()
        ElseIf txtOrgEd.Text.Trim = "" Then
            BlanOrg()
        End If
    End Sub
    Private Sub BlanGrOrg()
        txtGOrgEd.Text = "" : lblGImeOrgEd.Text = ""
    End Sub
    Private Sub BlanOrg()
        txtOrgEd.Text = "" : lblImeOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            BlanOrg()
        ElseIf txtGOrgEd.Text.Trim = "" Then
            BlanGrOrg()
        End If
    End Sub

#End Region

#Region " inicijaliziraj Combo-a: " '' populate listboxes:

    ''' <summary>
    ''' Each ArrListBox item exposes getIme for display and getKod as value; IzvrsiPrikaz relies
    ''' only on the item order, Sifra first and Ime second.
    ''' </summary>
    Private Sub PopolniPodr()
        Dim AL As New ArrayList()

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With AL
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With

        With lstPodr
            .DataSource = AL : .DisplayMember = "getIme" : .ValueMember = "getKod"
        End With
    End Sub


    Private Sub PopolniGrupiraj()
        With lstGrupiraj
            .PopolniListaPocni()
            .DodajElementBezID(resTek.GetStrRob("Grupa"), "sifra_gr")
            .DodajElementBezID(resTek.GetStrRob("Podgrupa"), "sifra_podg")
            ' PrefixNeKod is stripped from the optional caption before it is used as the list
            ' entry text.
            .DodajElementBezID(AltIm.NajdiOpcImeMaska("p-pod_art1").Replace(PrefixNeKod, ""), "drugo1")

            .PopolniListaZavrsi()
        End With
    End Sub
#End Region '' populate listboxes

End Class
