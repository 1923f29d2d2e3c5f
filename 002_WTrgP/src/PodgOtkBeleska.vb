' Collects filters for an IzvOtkup.OtkBeleska call: an OrgEd code, a TipDok code, a from/to range
' of Komint codes, a document date range and a KatArt article code. NacrtajEkran lays out these
' fields in pnlLev. DrugoLoad fills in default OrgEd and TipDok values, and IzvrsiPrikaz passes
' the text of each field to the report. KojIzv is set from outside the form and decides whether
' DefMeniLevo supplies a list of left-menu keys.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Math
Imports WTrgP.ModMaster
Imports WTrgP.ModPrint
Imports WTrgP.Izvestai
Imports WTrgP.ModSdoKompl
Imports WTrgP.ExtenderFirm

Public Class PodgOtkBeleska

    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' This is the backing field for KojIzv, and DefMeniLevo reads it to choose the menu list.
    ''' </summary>
    Dim sKojIzv As String
    Dim lblSifra_Art As New Label
    Dim lblImeArt As New Label
    WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, True, Nothing, False)
    Dim lblVazi_Od As New Label
    WithEvents txtVazi_Od As New DatumTextBox
    WithEvents optNaslov As New OpstRadioButton
    WithEvents optKomint As New OpstRadioButton
    WithEvents grboxOpt As New System.Windows.Forms.GroupBox
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblKooperantDo As New Label, lblImeKooperantDo As New Label
    Dim lblKooperant As New Label, lblImeKooperant As New Label
    ''' <summary>
    ''' Both ends of the Komint range are given GreskaProv, while the OrgEd and TipDok boxes are
    ''' given Nothing.
    ''' </summary>
    WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKooperant, GreskaProv, True)
    WithEvents txtSifra_KupDo As New TugaSifra("Komint", 6, lblImeKooperantDo, GreskaProv, True)
    Dim lblTipDok As New Label, lblImeTipDok As New Label
    WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Dim lblDatDok As New Label
    WithEvents txtDatDokOd As New DatumTextBox
    WithEvents txtDatDokDo As New DatumTextBox
    Dim lblSifKup As New Label, lblImeKup As New Label
    WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Binding GreskaProv to this form comes first, before the fields that use it are laid out.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)

        DodPoleOpisMe("kooperant", 6, lblKooperant, txtSifra_Kup, lblImeKooperant, 30)

        DodPoleOpisMe("kooperant-do", 6, lblKooperantDo, txtSifra_KupDo, lblImeKooperantDo, 30)
        ' The date range shares one label, lblDatDok: DodPoleMe places it with txtDatDokOd, and
        ' DodPoleMeDesnoTxt then places txtDatDokDo with the same label.
        DodPoleMe("datum", 8, lblDatDok, txtDatDokOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDok, txtDatDokDo)

        DodPoleOpisMe("p-art", 6, lblSifra_Art, txtSifra_Art, lblImeArt, 30)

        ZavrsiNovBezGroup()
        ' A second container is opened on pnlDesen, and DefContainer follows it with no fields
        ' added in between.
        NovContainer(pnlDesen)

        DefContainer()


    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The default filters are OrgEd "301" and TipDok "2", filled in after focus is put on the
        ' OrgEd box.
        txtOrgEd.Text = "301"
        txtTipDok.Text = "2"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1.5)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim KojaOpc As String, bFil As Boolean = True, bInv As Boolean = True
        ' bFil is True, so each comparison reduces to a plain Checked test. KojaOpc becomes "N"
        ' for optNaslov and "V" for optKomint.
        If optNaslov.Checked = bFil Then
            KojaOpc = "N"
        ElseIf optKomint.Checked = bFil Then
            KojaOpc = "V"
        End If
        ' Each filter is passed as the Text of its box, dates included, in this order: OrgEd,
        ' TipDok, Komint from and to, date from and to, then the article code. KojaOpc is not part
        ' of the call.
        IzvOtkup.OtkBeleska(KadeIzv, txtOrgEd.Text, txtTipDok.Text, txtSifra_Kup.Text, txtSifra_KupDo.Text, txtDatDokOd.Text, txtDatDokDo.Text, _
                            txtSifra_Art.Text)

    End Sub
    ''' <summary>
    ''' The caller sets this before the menu is built. Only the value "PresmOtkup" changes what
    ''' DefMeniLevo returns.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Protected Overrides Function DefMeniLevo() As String()
        ' Only the "PresmOtkup" report gets this list, which mixes "a-" menu keys with "h-"
        ' entries.
        If sKojIzv = "PresmOtkup" Then
            Return New String() {"", "a-merenjazaart", "a-obrzbpri", "a-pregmlek", _
                            "a-pec_presm_otkup", "h-F8p", "h-F11", "h-F12"}
        End If

    End Function

End Class
