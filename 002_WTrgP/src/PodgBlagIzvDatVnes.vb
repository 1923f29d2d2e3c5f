''' <summary>
''' Collects report parameters (organisational unit, a date range, an override checkbox and a
''' document type) and hands them to IzvFin.BlagIzvDatVnes. NacrtajEkran lays out the fields, and
''' DrugoLoad then fills in the defaults. IzvrsiPrikaz reads the checkbox state to decide whether
''' the dates are sent. Editing either date clears the checkbox, so a date the user has just chosen
''' is not silently ignored.
''' </summary>
Public Class PodgBlagIzvDatVnes
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Dim cPrivFilt As PrivFilt
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Attaches the error provider to this form so it can flag errors on the controls created
        ' below.
        GreskaProv.ContainerControl = Me
        'Opsti Podatoci
        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Puts txtDo to the right of txtOd under the same label, forming one from–to row.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)


        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Initial defaults, which the user can overwrite before the report runs.
        txtTipDok.Text = "813"
        txtOrgEd.Text = "1"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim dOd, dDo As String
        ' When the checkbox is checked, both dates go out as empty strings instead of the picker
        ' values.
        If chSite.CheckState = CheckState.Unchecked Then
            dOd = Convert.ToString(txtOd.Value)
            dDo = Convert.ToString(txtDo.Value)
        Else
            dOd = ""
            dDo = ""
        End If
        IzvFin.BlagIzvDatVnes(KadeIzv, txtOrgEd.Text.Trim, dOd, dDo, txtTipDok.Text.Trim)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Either date handler clearing the checkbox makes the range count on the next
        ' IzvrsiPrikaz.
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"",
            "a-ispfakt",
            "a-kalk",
            "a-analmatdok",
            "a-napl",
            "h-F8p",
            "h-F11",
            "h-F12"}

    End Function


End Class
