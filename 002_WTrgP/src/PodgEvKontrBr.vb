' Builds a parameter screen for one of two lot-number reports, chosen by sKojIzv, which is set
' through KojIzv: an article card ("KartArt") or stock on a date. NacrtajEkran lays out different
' fields per mode, and DrugoLoad fills defaults, the sort list and control names. IzvrsiPrikaz
' validates the input and sends it to IzvMater.KartArtLot or IzvMater.ZalihaDatumLot. The title
' and layout test for "KartArt" while the radio group and report choice test for "TekZal", so any
' other value gets the stock layout with no radio group and the article-card report.
#Region " Option Options Imports "
Option Explicit On

Imports System.Drawing.Printing
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
#End Region

Partial Public Class PodgEvKontrBr
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Passes an empty string and the access option to the base form before the designer controls
    ''' are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd, lblImeOrgEd As New Label
    ''' <summary>
    ''' Only the org-unit field is tied to GreskaProv; the other code fields get Nothing or True and
    ''' Nothing in its place.
    ''' </summary>
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblGOrgEd, lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblOd, lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox, lblch As New Label
    Dim lblArt, lblImeArt As New Label
    Dim WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo, lblImeArtDo As New Label
    Dim WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblPodg, lblImePodg As New Label
    Dim WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblKontrSer As New Label, txtKontrSer As New OpstTextBox
    Dim lblDatKontr As New Label
    Dim WithEvents txtDatKontr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim KontrSer As String = ""
    Dim lblPodr As New Label
    Dim WithEvents lstPodr As New OpstListBox
    Dim lblKomint, lblImeKomint As New Label
    Dim WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Dim WithEvents optSite As New OpstRadioButton
    Dim WithEvents optNeNula As New OpstRadioButton
    Dim WithEvents optPoz As New OpstRadioButton
    Dim WithEvents optNeg As New OpstRadioButton
    Dim WithEvents optNula As New OpstRadioButton
    Dim grboxKoiArt As New GroupBox
    Dim lblTekZal As New Label
    Dim WithEvents chTekZal As New OpstCheckBox
    Dim lblStavki As New Label
    Dim WithEvents chStavki As New OpstCheckBox
    ''' <summary>
    ''' Mode selector read by nearly every override below; it stays Nothing until KojIzv is set.
    ''' </summary>
    Dim sKojIzv As String


    ''' <summary>
    ''' Example: if sKojIzv is "KartArt", the result is ImeNaUserot followed by "KartArtEvKontrBr".
    ''' </summary>
    Protected Overloads Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "EvKontrBr"
    End Function

    ''' <summary>
    ''' Any value other than "KartArt", including Nothing, gets the stock-on-date title.
    ''' </summary>
    Protected Overloads Overrides Function ImeIzvestaj() As String
        If sKojIzv = "KartArt" Then
            Return "KARTICA NA ARTIKAL SO LOT BROEVI"
        Else
            Return "ZALIHA NA DATUM NA ARTIKLI SO LOT BROEVI"
        End If
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '********************** LEVA STRANA **********************

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        ' The article-card layout has one article, a date range with an "all dates" checkbox, and
        ' partner and sort fields. The stock layout has a single date, a current-stock checkbox,
        ' an article range, a subgroup and an items checkbox.
        If sKojIzv = "KartArt" Then
            DodPoleOpisMe("p-art", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleMe("p-kontr_br", 18, lblKontrSer, txtKontrSer)

            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            ' Puts txtDo beside txtOd on the same row, sharing lblOd.
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblch, chSite)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        Else
            DodPoleMe("datum", 8, lblOd, txtOd)

            DodPoleMe("prazen", 18, lblTekZal, chTekZal)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleMe("p-kontr_br", 18, lblKontrSer, txtKontrSer)
            ' The subgroup caption comes from AltIm.NajdiOpcImeMaska rather than a fixed resource
            ' key.
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

            DodPoleMe("prazen", 15, lblStavki, chStavki)
        End If

        ZavrsiNovBezGroup()

        ' The stock-filter radio group is added only for exactly "TekZal", not for every
        ' non-KartArt mode.
        If sKojIzv = "TekZal" Then
            NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
            DodPoleRadio("m-za_site", optSite)
            DodPoleRadio("p-nenula", optNeNula)
            DodPoleRadio("p-basnula", optNula)
            DodPoleRadio("p-poz", optPoz)
            DodPoleRadio("p-neg", optNeg)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets focus to the first field of the current layout; only the article card gets a default
    ''' start date.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()
        If sKojIzv = "KartArt" Then
            ActiveControl = txtArtOd
            txtOd.Value = PrvDatumGod(Now)
        Else
            ActiveControl = txtOd
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        ' Makes "non-zero stock" the default filter, so IzvrsiPrikaz sends KojaZaliha.NeNula
        ' unless the user picks another option.
        optNeNula.Checked = True
        chTekZal.Text = resTek.GetStrRob("tekzal")

        PopolniListi()
        lstPodr.Height = lstPodr.Height + 5

        chStavki.Checked = True
        chStavki.Text = resTek.GetStrRob("p-stavki")

        ' Runs last, after all controls exist and are filled.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"

        lstPodr.Name = "olbPodr"

        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optNula.Name = "oNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"

        chTekZal.Name = "cTekZal"
        chStavki.Name = "cStavki"
    End Sub

    ''' <summary>
    ''' The three entries all carry an empty code, so only their position matters: IzvrsiPrikaz maps
    ''' index 0 to PoSifra, 1 to PoDatDok and 2 to PoLokacija. Reordering these lines changes the
    ''' report sort.
    ''' </summary>
    Private Sub PopolniListi()
        Dim alLstPodr As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)

        With alLstPodr
            .Add(New ArrListBox(resTek.GetStrRob("p-lot") & "/" & resTek.GetStrRob("datum"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("datum") & "/" & resTek.GetStrRob("p-lot"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("datum") & "/" & resTek.GetStrRob("m-oe"), ""))
        End With

        With lstPodr
            .DataSource = alLstPodr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the same first field that DrugoLoad chose.
    ''' </summary>
    Protected Overloads Overrides Sub NaknPoPotv()
        If sKojIzv = "KartArt" Then
            ActiveControl = txtArtOd
        Else
            ActiveControl = txtOd
        End If

    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim DalProdVleg As Boolean = True, sDo, sOd As String
        Dim PoredVoIzv As Podreduvanje = Podreduvanje.PoSifra
        Dim KojaZal As KojaZaliha = KojaZaliha.Site
        Dim DaNeStav As DaNe = DaNe.Da

        ' Stock mode needs an org unit or an org-unit group, and the article card needs an
        ' article. Msg.Por shows the keyed message and the report is not run.
        If sKojIzv = "TekZal" Then
            If txtOrgEd.Text = "" AndAlso txtGOrgEd.Text = "" Then
                Msg.Por("VnOrgEd")
                Exit Sub
            End If
        Else
            If txtArtOd.Text = "" Then
                Msg.Por("VnArtikl")
                Exit Sub
            End If
        End If

        ' While the "all" checkbox (or current-stock checkbox) is ticked, sOd and sDo stay Nothing
        ' and are passed that way. In stock mode txtDo is never read.
        If sKojIzv = "KartArt" Then
            If Not chSite.Checked Then
                sOd = Convert.ToString(txtOd.Value)
                sDo = Convert.ToString(txtDo.Value)
            End If
        Else
            If Not chTekZal.Checked Then
                sOd = Convert.ToString(txtOd.Value)
            End If
        End If

        ' A SelectedIndex of 0 (or -1) keeps the default PoSifra.
        If lstPodr.SelectedIndex = 1 Then
            PoredVoIzv = Podreduvanje.PoDatDok
        ElseIf lstPodr.SelectedIndex = 2 Then
            PoredVoIzv = Podreduvanje.PoLokacija
        End If

        ' DalProdVleg is always True, so each test just checks one radio button. The first checked
        ' one wins, and optSite leaves KojaZaliha.Site.
        If optNeNula.Checked = DalProdVleg Then
            KojaZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = DalProdVleg Then
            KojaZal = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = DalProdVleg Then
            KojaZal = KojaZaliha.Nula
        ElseIf optNeg.Checked = DalProdVleg Then
            KojaZal = KojaZaliha.Negativni
        End If

        If Not chStavki.Checked Then
            DaNeStav = DaNe.Ne
        End If

        ' The sort order and partner go only to KartArtLot, while the stock filter and items flag
        ' go only to ZalihaDatumLot. Only the subgroup text is trimmed.
        If sKojIzv = "TekZal" Then
            'Sub ZalihaDatumLot(SubJazik, Oe, GrOe, Datum, ArtOd, ArtDo, Podgrp, KontrSer, KojaZal, VoStav)
            IzvMater.ZalihaDatumLot(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, sOd, txtArtOd.Text, txtArtDo.Text, txtPodg.Text.Trim, txtKontrSer.Text, KojaZal, DaNeStav)
        Else
            IzvMater.KartArtLot(KadeIzv, txtArtOd.Text, txtOrgEd.Text, txtGOrgEd.Text, sOd, sDo, txtKontrSer.Text, PoredVoIzv, txtKomint.Text)
        End If
    End Sub

    ''' <summary>
    ''' In article-card mode, editing either date unticks "all" so the typed range is actually used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        If sKojIzv = "KartArt" Then
            chSite.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Together with the handler below, this keeps the org unit and the org-unit group mutually
    ''' exclusive: filling one clears the other. Whitespace-only text counts as empty.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' NacrtajEkran builds the layout from the value current when it runs, but IzvrsiPrikaz rereads
    ''' it, so changing it after drawing leaves the screen and the report call out of step.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns three menu keys, with an empty first entry followed by the article-card and stock
    ''' report keys.
    ''' </summary>
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Dim Pom As String() = New String(2) {}
        Pom(0) = ""
        Pom(1) = "a-kartart_kontrbr"
        Pom(2) = "a-zalart_kontrbr"

        Return Pom
    End Function

End Class
