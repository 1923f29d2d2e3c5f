' Collects the options for reports on planned price lists and passes them to IzvMater. The string
' in sKojIzv, set through KojIzv, picks one of two reports. When it is "ANAL", the tax, items and
' sort fields are left off the screen and IzvrsiPrikaz calls AnalPlanC; any other value shows
' every field and calls PregPlanC. NacrtajEkran places the controls declared as fields, DrugoLoad
' sets their captions, defaults and the sort list, and IzvrsiPrikaz turns them back into DaNe and
' Podreduvanje arguments. The org unit box and the org unit group box clear each other when one of
' them is filled.
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class PodgPlanC

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Private KojaFirma As String = TekParam.KojaFirma
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Org unit code; when it is left with text in it, its Validated handler empties txtGOrgEd.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblIzmNaDat As New Label
    Private chIzmNaDat As New OpstCheckBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    ''' <summary>
    ''' Read by ImeIzvestaj, NacrtajEkran and IzvrsiPrikaz, so the value has to be set through
    ''' KojIzv before the screen is drawn, or the fields shown will not match the report that gets
    ''' called.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Protected Overrides Function ImeIzvestaj() As String
        ' Only the ANAL report gets a title here.
        If sKojIzv = "ANAL" Then
            Return "ANALITIKA NA PLANSKI CENOVNICI"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        ' In VB, / is floating division, so 1 / 100 passes 0.01 and the 5 / 10 below passes 0.5,
        ' not 0.
        NadoluTekMe(1 / 100)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        DodPoleMe("prazen", 20, lblIzmNaDat, chIzmNaDat)
        NadoluTekMe(5 / 10)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        ' The ANAL report takes no tax, items or sort arguments, so these three controls are added
        ' only for the other report.
        If sKojIzv <> "ANAL" Then
            DodPoleMe("prazen", 10, lblDanok, chDanok)
            DodPoleMe("prazen", 15, lblStavki, chStavki)
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chDanok.Checked = False
        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        chIzmNaDat.Text = resTek.GetStrRob("p-ceni_prom_nadat")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' Items start checked, so detal stays Da unless the user clears the box.
        chStavki.Checked = True
        With lstPodr
            .Height += 5
        End With

        PopolniListi()

    End Sub

    ''' <summary>
    ''' Fills the sort list with two entries whose values are empty strings; IzvrsiPrikaz reads the
    ''' choice by position, so the Sifra entry must stay first and the Ime entry second.
    ''' </summary>
    Private Sub PopolniListi()
        Dim listaIzb As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With listaIzb
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), ""))
        End With
        With lstPodr
            .DataSource = listaIzb
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return MyBase.ZgolemenaVisina(29 / 10)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim datum As String = txtDatum.Value.ToString
        ' Each flag starts as Da and becomes Ne only when its box is cleared; dan follows chDanok
        ' while danok follows chIzmNaDat, and the ANAL call gets only danok.
        Dim dan As DaNe = DaNe.Da
        Dim podredi As Podreduvanje = Podreduvanje.PoSifra
        Dim danok As DaNe = DaNe.Da
        Dim detal As DaNe = DaNe.Da
        If Not chDanok.Checked Then dan = DaNe.Ne
        ' Index 1 is the Ime entry; index 0, or no selection at all (-1), keeps sorting by code.
        If lstPodr.SelectedIndex = 1 Then podredi = Podreduvanje.PoIme
        If Not chIzmNaDat.Checked Then danok = DaNe.Ne
        If Not chStavki.Checked Then detal = DaNe.Ne

        If sKojIzv = "ANAL" Then
            IzvMater.AnalPlanC(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, _
                datum, txtArtOd.Text, txtArtDo.Text, danok)
        Else
            IzvMater.PregPlanC(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, _
                datum, txtArtOd.Text, txtArtDo.Text, dan, podredi, danok, detal)
        End If

    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Text made only of spaces trims to empty and clears nothing.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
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
        Return New String() {"", "a-ceniplanski", "a-pregceniplan", "a-anal_plancen", _
                              "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
