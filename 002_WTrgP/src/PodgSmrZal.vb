' Collects either an OrgEd code or a GrOrg group code, a date, a sort choice and optional grouping
' columns, then passes them to IzvSMR.ZalDatum. NacrtajEkran lays out the controls, DrugoLoad
' fills in defaults and the two lists, and IzvrsiPrikaz turns the selections into Param and Vkluci
' before the call. The two code fields exclude each other: when one is validated with a value, the
' other field and its name label are cleared.
Partial Public Class PodgSmrZal

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label()
    Private lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblDatum As New Label()
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblStavki As New Label
    Private chStavki As New OpstCheckBox
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPodr As New Label()
    Private WithEvents lstPodr As New OpstListBox
    Private grboxPodr As New GroupBox
    Private grboxOrg As New GroupBox
    Private lblGrupiraj As New Label()
    Private lstGrupiraj As New OpstChkListBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Layout calls come in open/close pairs (NovContainer/NovGroup … ZavrsiGroup), with fields
    ''' added in between; DefContainer follows the last pair.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
            NovGroup(grboxOrg, pnlLev, "prazen")
                DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
                DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
                NadoluTekMe(1.6)
            ZavrsiGroup(400)

            NovBezGroup()
                DodPoleMe("zalnadat", 8, lblDatum, txtDatum)
            ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
            NovGroup(grboxPodr, "prazen")
                DodPole("p-podr", 10, lblPodr, lstPodr)
                NadoluTek(2)
                DodPole("p-group_by", 12, lblGrupiraj, lstGrupiraj)
                ' The group-by list is resized only after DodPole has added it.
                lstGrupiraj.Height = 100
                lstGrupiraj.Width = 200
                NadoluTek(3)
                DodPole("prazen", 15, lblStavki, chStavki)
            ZavrsiGroup(400)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        SamoEkran_i_Def()
        Me.ActiveControl = txtOrgEd
        ' The date defaults to today on every load.
        txtDatum.Value = Date.Today

        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")

        ' The code field falls back to "1" when TekParam.DefOrg is empty.
        If TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        Else
            txtOrgEd.Text = "1"
        End If
        ' A non-empty restriction overrides the default above and locks both fields, so the group
        ' field cannot be used to switch away from the fixed code.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then  'ako da zatorci prvata org.ed.
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        End If

        lstPodr.Height = 50
        PopolniPodr()
        PopolniGrupiraj()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim aniz() As String
        Dim anros() As String
        Dim tmpOrgEd As String
        Dim tmpGrOrgEd As String
        Dim tmpGrupiraj As String

        tmpOrgEd = txtOrgEd.Text.Trim
        tmpGrOrgEd = txtGOrgEd.Text.Trim

        ' At least one of the two codes is required; otherwise a message is shown and no output is
        ' produced.
        If tmpOrgEd = "" AndAlso tmpGrOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' Both arrays are passed empty to ZalDatum.
        ReDim anros(-1)
        ReDim aniz(-1)

        Dim Vkluci As VkluciIzvOpc.VkluciIzvStru
        Dim Param As FormatIzv.XMLParamStru
        ' The sort is chosen by list position, not by the item values from PopolniPodr, so
        ' reordering that list changes the mapping; any other index (for example -1) means no
        ' sort.
        If lstPodr.SelectedIndex = 0 Then
            Param.Podreduvanje.PodrediPo = "Sifra_Art"
        ElseIf lstPodr.SelectedIndex = 1 Then
            Param.Podreduvanje.PodrediPo = "ImeArt"
        Else
            Param.Podreduvanje.PodrediPo = ""
        End If
        Vkluci.SifraGrupa = True
        Vkluci.ImeGrupa = True
        Vkluci.ImePodgrupa = True


        ' If the checked values come back as "sifra_gr, kto" with sort Sifra_Art, PodrediPo
        ' becomes "sifra_gr,kto,Sifra_Art" and SubGrPo becomes "sifra_gr kto".
        tmpGrupiraj = lstGrupiraj.DajCekirani().Trim.Replace(" ", "")
        If tmpGrupiraj <> "" Then
            Dim Temp As String = Param.Podreduvanje.PodrediPo
            Param.Podreduvanje.PodrediPo = tmpGrupiraj
            If Temp <> "" Then
                Param.Podreduvanje.PodrediPo = Param.Podreduvanje.PodrediPo + "," + Temp
            End If
            Param.Grupiranje.SubGrPo = tmpGrupiraj.Replace(","c, " "c)
            ' chStavki, checked by default in DrugoLoad, switches detail rows and the forced empty
            ' row per subgroup on or off together.
            If chStavki.Checked Then
                Param.Grupiranje.DetalniRediciGrupa = "D"
                Param.Grupiranje.ForsPrazenRedPoSubGr = "D"
            Else
                Param.Grupiranje.DetalniRediciGrupa = "N"
                Param.Grupiranje.ForsPrazenRedPoSubGr = "N"
            End If
            Param.Grupiranje.Skrati1Grp = "D"
        End If
        IzvSMR.ZalDatum(KadeIzv, Param, Vkluci, aniz, anros, tmpOrgEd, _
            tmpGrOrgEd, txtDatum.Value)
    End Sub

    ''' <summary>
    ''' If the field is empty, it is cleared together with its label; otherwise the group field is
    ''' cleared.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            Call BlanGrOrg()
        ElseIf txtOrgEd.Text.Trim = "" Then
            Call BlanOrg()
        End If
    End Sub

    Private Sub BlanGrOrg()
        txtGOrgEd.Text = ""
        lblGImeOrgEd.Text = ""
    End Sub

    Private Sub BlanOrg()
        txtOrgEd.Text = ""
        lblImeOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' This mirrors txtOrgEd_Validated, so the last field validated with a value wins.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            Call BlanOrg()
        ElseIf txtGOrgEd.Text.Trim = "" Then
            Call BlanGrOrg()
        End If
    End Sub

    ''' <summary>
    ''' Items show getIme and carry getKod, but IzvrsiPrikaz reads only SelectedIndex.
    ''' </summary>
    Private Sub PopolniPodr()
        Dim arl As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With arl
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With
        With lstPodr
            .DataSource = arl
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' The values added here are column names that IzvrsiPrikaz puts directly into the sort and
    ''' subgroup strings.
    ''' </summary>
    Private Sub PopolniGrupiraj()
        With lstGrupiraj
            .PopolniListaPocni()
            .DodajElementBezID(resTek.GetStrRob("Grupa"), "sifra_gr")
            .DodajElementBezID(resTek.GetStrRob("Podgrupa"), "sifra_podg")
            .DodajElementBezID(resTek.GetStrRob("p-kom_kto"), "kto")
            .PopolniListaZavrsi()
        End With
    End Sub
End Class
