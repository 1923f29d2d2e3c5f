' Parameter screen for two reports, CRR and CFR, chosen by the option string given to the
' constructor. The screen collects an organizational unit, a date range, a checkbox and a p-komerc
' code. IzvrsiPrikaz passes these values to CFR_Report or CRR_Report, together with
' comma-separated code lists. Each list has a built-in default that AdjDefParam replaces with a
' stored parameter when that parameter is non-blank.
Imports System.Data.SqlClient

Public Class Podg_CRR_CFR

    Private Enum CrrCfrIzv
        CRR = 0
        CFR = 1
    End Enum
    Private TekIzvest As CrrCfrIzv = CrrCfrIzv.CRR

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        ' Only the exact string "a-cfr-rpt" selects CFR; any other option keeps the CRR default.
        If AktMoznost = "a-cfr-rpt" Then TekIzvest = CrrCfrIzv.CFR

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 250, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)     ' Se Setiraat site vrednosti vo ramki se so ista pozadinska boja za site labeli.
        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 12, lblch, chSite)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()

        DodPoleOpisMe("p-komerc", 6, lblPatnik, txtPatnik, lblImePatnik, 10)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        SamoEkran_i_Def()

        ' Setting the from date raises txtOd_ValueChanged when the value actually changes, and
        ' that handler leaves chSite unchecked.
        txtOd.Value = PrvDatumGod(Today)

        chSite.Text = resTek.GetStrRob("p-check")

        txtOrgEd.Text = "5"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, _
        txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 350
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        If TekIzvest = CrrCfrIzv.CFR Then

            Dim TNList As String
            TNList = "81,82,83"
            AdjDefParam(TNList, "CrrCfr_TipNarList")

            Dim TDList As String
            TDList = "1,6,24"
            AdjDefParam(TDList, "CrrCfr_TipDokList")

            CFR_Report(KadeIzv, txtOrgEd.Text, chSite.Checked, txtOd.Value, txtDo.Value, TNList, txtPatnik.Text, TDList)
        Else
            Dim TPList As String
            TPList = "13,33,106,25"
            AdjDefParam(TPList, "CrrCfr_TipPovrList")

            CRR_Report(KadeIzv, txtOrgEd.Text, chSite.Checked, txtOd.Value, txtDo.Value, TPList, txtPatnik.Text)
        End If
    End Sub

    ''' <summary>
    ''' Example: if the stored "CrrCfr_TipNarList" value is " 81,84 ", it is trimmed to "81,84" and
    ''' replaces "81,82,83". A blank or whitespace-only value keeps the default passed in through
    ''' ByRef.
    ''' </summary>
    Private Sub AdjDefParam(ByRef FlexPole As String, ByVal ImePole As String)
        Dim Vred As String = TekParam.ZemiStr(ImePole).Trim
        If Vred <> "" Then FlexPole = Vred
    End Sub
End Class
