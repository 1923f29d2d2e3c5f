' Gathers filters for NeazurDok and converts them into the string, DaNe and Podreduvanje arguments
' it expects. The filters are an org unit or an org unit group, two document codes, a partner
' code, an optional date range and three option checkboxes. DrugoLoad sets defaults and fills the
' ordering list. Event handlers keep the controls consistent while the user edits: changing a date
' clears the "all dates" checkbox, and filling one org field empties the other.
#Region "Imports"
Imports WTrgP.PodgOpst, WTrgP.IzvMater, WTrgP.TekProm, WTrgP.BazaKomint, WTrgP.Msg, WTrgP.modPrv

#End Region

Public Class PodgNeazDok
#Region "Dek"

    Inherits WTrgP.PodgOpst
    Private WithEvents MojKomintent As New WTrgP.BazaKomint

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-kalk", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrg, txtGrOrg, lblImeGrOrg, 10)
        DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        DodPoleOpisMe("m-SifNal", 6, lblSifraNal, txtSifraNal, lblImeNal, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("prazen", 18, lblToc200Nula, chToc200Nula)
        DodPoleMe("prazen", 10, lblStavki, chStavki)
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        ' When the setting neaz_samo_od_1 is "D", the org unit is prefilled with "1".
        If TekParam.ZemiStr("neaz_samo_od_1") = "D" Then
            txtOrgEd.Text = "1"
        End If
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' This must follow the assignment to txtOd: changing the date raises txtOd_ValueChanged,
        ' which unchecks chSite. Setting chSite earlier would leave it cleared.
        chSite.CheckState = CheckState.Checked
        chSite.Text = resTek.GetStrRob("p-check")
        chStavki.Text = resTek.GetStrRob("p-zbirno")
        chStavki.Checked = True
        chToc200Nula.Text = resTek.GetStrRob("izn-razl-nula")
        chToc200Nula.Checked = True
        PopolniListi()
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub
#Region "Komponenti"

    ''' <summary>
    ''' Binds two ArrListBox entries to lstPodr, each showing a localized name through getIme and
    ''' carrying its key through getKod.
    ''' </summary>
    Private Sub PopolniListi()
        Dim alLista As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With alLista
            .Add(New WTrgP.ArrListBox(resTek.GetStrRob("dat-dok"), "dat-dok"))
            .Add(New WTrgP.ArrListBox(resTek.GetStrRob("m-brdok"), "m-brdok"))
        End With
        With lstPodr
            .DataSource = alLista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

#End Region

    Protected Overrides Sub IzvrsiPrikaz()
        ' These stay empty when chSite is checked, so NeazurDok then receives no date bounds at
        ' all.
        Dim OdDatStr As String = ""
        Dim DoDatStr As String = ""
        Dim Zbirno As DaNe = DaNe.Da
        Dim Podredi As WTrgP.Podreduvanje = WTrgP.Podreduvanje.PoDatDok
        Dim SoNulaTocno As WTrgP.DaNe = WTrgP.DaNe.Da
        If Not chSite.Checked Then
            ' Convert.ToString formats the dates in the current culture, so the strings follow the
            ' machine's regional settings.
            OdDatStr = Convert.ToString(txtOd.Value)
            DoDatStr = Convert.ToString(txtDo.Value)
        End If
        If Not chStavki.Checked Then
            Zbirno = WTrgP.DaNe.Ne
        End If
        ' Ordering stays PoDatDok unless the list's TopIndex equals 1, in which case Nema is sent.
        If lstPodr.TopIndex = 1 Then
            Podredi = WTrgP.Podreduvanje.Nema
        End If
        If Not chToc200Nula.Checked Then
            SoNulaTocno = WTrgP.DaNe.Ne
        End If

        NeazurDok(KadeIzv, txtOrgEd.Text.Trim, txtGrOrg.Text, txtSifraDok.Text.Trim,
        txtSifraNal.Text.Trim, OdDatStr, DoDatStr, Zbirno, txtKom.Text, Podredi, SoNulaTocno)
    End Sub

    ''' <summary>
    ''' Touching either date means a range is wanted, so the "all dates" checkbox is cleared
    ''' automatically.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Together with txtGrOrg_Validated, this keeps at most one of the org unit and group filled
    ''' after validation. Entering "3" here empties the group field, and a group entered afterwards
    ''' empties this one.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGrOrg.Text = ""
        End If
    End Sub

    Private Sub txtGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrg.Validated
        If txtGrOrg.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return {"", "a-pregart", "a-pregkomint", "a-kartart", "a-kartkup", "a-analmatdok"}
    End Function
End Class
