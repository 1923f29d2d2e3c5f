' Collects the settings for a stock movement report and passes them to IzvSMR.VlezIzlezSostojba.
' The settings are an organisational unit or a group of units, a date range or all dates, sort
' order, grouping, and filters on item group, subgroup and partner. NacrtajEkran lays out the
' fields, DrugoLoad fills in defaults and lists, and IzvrsiPrikaz turns the choices into an
' XMLParamStru plus column lists. The Validated handlers keep the unit code, the unit group and
' the unit checklist mutually exclusive. The AltSMRPromet parameter, when "D", adds the group
' field, leaves the unit blank by default and makes it optional.
Option Strict On
Option Explicit On 

Imports System.Windows
Imports WTrgP.FormatIzv


Partial Public Class PodgSmrPromet
    Inherits PodgOpst

#Region " Deklaracii "

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblChSiteDatumi As New Label
    Private WithEvents chSiteDatumi As New OpstCheckBox
    Private lblStavki As New Label
    Private chStavki As New OpstCheckBox
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private grboxPodr As New GroupBox
    Private grboxOrg As New GroupBox
    Private lblGrupiraj As New Label
    Private lstGrupiraj As New OpstChkListBox
    ''' <summary>
    ''' Read once per form instance; only the exact value "D" (after trimming) switches the
    ''' alternative behaviour in NacrtajEkran, DrugoLoad and IzvrsiPrikaz.
    ''' </summary>
    Private AltSMRPromet As String = TekParam.ZemiStr("AltSmrPromet").Trim


#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()

    End Sub

#Region " Nacrtaj Ekran "

    Protected Overrides Sub NacrtajEkran()

        ' Ties the shared error provider to this form, since txtOrgEd was given it at
        ' construction.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("qwe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroup(grboxOrg, pnlLev, "prazen") 
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' Without "D" the group field is never placed on the form, although txtGOrgEd still exists
        ' and its text is still read in IzvrsiPrikaz.
        If AltSMRPromet = "D" Then
            DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        NadoluTekMe(1.6F)
        ZavrsiGroup(400)
        NovBezGroup()
        DodPoleMe("m-datdok", 8, lblDatumOd, txtDatumOd)
        DodPoleMeDesnoTxt(1, 8, lblDatumOd, txtDatumDo)
        DodPoleMe("prazen", 10, lblChSiteDatumi, chSiteDatumi)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        NovGroup(grboxPodr, "prazen")

        DodPole("p-podr", 10, lblPodr, lstPodr)
        NadoluTek(2)
        DodPole("p-group_by", 12, lblGrupiraj, lstGrupiraj)
        ' Set after DodPole, so this size replaces whatever size DodPole gave the checklist.
        lstGrupiraj.Height = 100
        lstGrupiraj.Width = 200

        NadoluTek(3)
        DodPole("prazen", 15, lblStavki, chStavki)
        ZavrsiGroup(400)
        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ZavrsiNovBezGroup()
        DefContainer()
 
    End Sub

#End Region

    Protected Overrides Sub DrugoLoad()
        SamoEkran_i_Def()
        Me.ActiveControl = Me.txtOrgEd
        ' The start date defaults to the first date of the current year; the end date keeps the
        ' control's own default.
        txtDatumOd.Value = DatVre.PrvDatumGod(Date.Today)
        chSiteDatumi.Text = resTek.GetStrRob("p-check")
        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' The default unit is blank under "D", otherwise TekParam.DefOrg, or "1" when that is
        ' empty.
        If AltSMRPromet = "D" Then
            txtOrgEd.Text = ""
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        Else
            txtOrgEd.Text = "1"
        End If

        ' A report restriction overrides the default above and locks both unit fields, so the user
        ' cannot switch to another unit or group.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        End If

        lstOrgEd.PopolniLista("OrgEd")

        lstOrgEd.Height = 60
        lstPodr.Height = 50

        PopolniPodr()
        PopolniGrupiraj()

    End Sub

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = Me.txtOrgEd

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim OrgEd As String = txtOrgEd.Text.Trim
        Dim GOrgEd As String
        ' A unit code is required only outside the "D" mode; in "D" mode an empty code is passed
        ' through.
        If AltSMRPromet <> "D" Then
            If OrgEd = "" Then
                Msg.Por("VnOrgEd") : Exit Sub
            End If
        End If
        GOrgEd = txtGOrgEd.Text.Trim


        Dim VkluciIzvOpc As New VkluciIzvOpc.VkluciIzvStru
        Dim XMLpar As New FormatIzv.XMLParamStru

        Dim StrKoloni As String() = {"Kto", "Kolic_Poc", "Kolic_Vlez", "Kolic_Izlez", _
                "cKolic_Sost", "cVr_RazlCeni", "cProd_RazlCeni_Markup", "cProd_RazlCeni_Gross"}
        Dim StrVrednosti As String() = {"Vr_Izlez", "Vr_Izlez_Prod_Bruto"}

        ' Positions follow the two entries added in PopolniPodr: 0 sorts by code, 1 by name, and
        ' anything else, including no selection (-1), leaves sorting empty.
        If lstPodr.SelectedIndex = 0 Then
            XMLpar.Podreduvanje.PodrediPo = "Sifra_Art"
        ElseIf lstPodr.SelectedIndex = 1 Then
            XMLpar.Podreduvanje.PodrediPo = "ImeArt"
        Else
            XMLpar.Podreduvanje.PodrediPo = ""
        End If
        VkluciIzvOpc.SifraGrupa = False
        VkluciIzvOpc.ImeGrupa = False

        VkluciIzvOpc.ImePodgrupa = False
        Dim SubGrPo As String

        ' The checked grouping values, with all spaces removed. For example, "sifra_gr, kto"
        ' becomes "sifra_gr,kto", and with index 0 chosen PodrediPo becomes
        ' "sifra_gr,kto,Sifra_Art". SubGrPo is then "sifra_gr kto", because commas are turned into
        ' spaces.
        SubGrPo = lstGrupiraj.DajCekirani.Trim.Replace(" ", "")
        If SubGrPo <> "" Then
            Dim Podreduvanje As String = XMLpar.Podreduvanje.PodrediPo
            XMLpar.Podreduvanje.PodrediPo = SubGrPo
            If Podreduvanje <> "" Then
                XMLpar.Podreduvanje.PodrediPo &= "," & Podreduvanje
            End If

            XMLpar.Grupiranje.SubGrPo = SubGrPo.Replace(Chr(44), Chr(32))
            ' The detail check box matters only when grouping is chosen; it sets both detail rows
            ' and the forced blank row per subgroup together.
            If chStavki.Checked Then
                XMLpar.Grupiranje.DetalniRediciGrupa = "D"
                XMLpar.Grupiranje.ForsPrazenRedPoSubGr = "D"
            Else
                XMLpar.Grupiranje.DetalniRediciGrupa = "N"
                XMLpar.Grupiranje.ForsPrazenRedPoSubGr = "N"
            End If
            XMLpar.Grupiranje.Skrati1Grp = "D"
        End If


        ' Group and subgroup codes are trimmed here, while the partner code is passed as typed.
        IzvSMR.VlezIzlezSostojba(KadeIzv, XMLpar, VkluciIzvOpc, StrKoloni, StrVrednosti, OrgEd, GOrgEd, _
         chSiteDatumi.Checked, txtDatumOd.Value, txtDatumDo.Value, _
         txtGr.Text.Trim, txtPodg.Text.Trim, txtKom.Text, AltSMRPromet)

    End Sub

    ''' <summary>
    ''' Editing either date unchecks "all dates", so that a changed range is not silently ignored.
    ''' </summary>
    Private Sub txtDatumOdDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDo.ValueChanged, txtDatumOd.ValueChanged
        chSiteDatumi.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' A non-blank unit code wins over the group and the checklist, which are cleared.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' A group code clears the single unit and the checklist in the same way.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' Checking any unit in the list clears both code fields, except under a report restriction,
    ''' where the locked unit must stay.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim daLi As Boolean = True
        If lstOrgEd.DaliECekirano = daLi AndAlso Zemi.OgraniciSamoNaOrgedIzv = "" Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' The order of these two entries sets the indices that IzvrsiPrikaz tests; reordering them
    ''' would swap the sort keys.
    ''' </summary>
    Private Sub PopolniPodr()
        Dim lista As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With lista
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With

        With lstPodr
            .DataSource = lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' The values added here are what DajCekirani returns in IzvrsiPrikaz, so they become sort and
    ''' subgroup field names directly.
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
