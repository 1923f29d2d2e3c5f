' Builds a filter form for an objects report and passes every filter to IzvMatic.PregObjekti.
' NacrtajEkran places the partner range, location and classification fields on the left and five
' subdivision fields in a group on the right. DrugoLoad then sets defaults, the checkbox caption
' and fixed control names before the user edits anything. IzvrsiPrikaz reads the fields at run
' time and converts the checkbox into a DaNe value.
Option Strict Off
Option Explicit On 

Imports WTrgP.modPrv

Public Class PodgPrObjekti

    Dim GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Puts the current user name in front of a fixed suffix, so each user gets a separate internal
    ''' name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "PregObjekti"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("meni-komint", 6, lblKomint, txtKomintOd)
        ' txtKomintDo sits to the right of txtKomintOd and shares lblKomint, giving a from/to
        ' partner range.
        DodPoleMeDesnoTxt(1, 6, lblKomint, txtKomintDo)
        ' lblImeKomintOd is passed as both label and field, and DrugoLoad later aligns it under
        ' txtKomintOd.
        DodPoleMe("prazen", 30, lblImeKomintOd, lblImeKomintOd)
        DodPoleOpisMe(NajdiOpcImeMaska("p-grad"), 4, lblGrad, txtGrad, lblImeGrad, 10)
        DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

        DodPoleOpisMe(NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("m-nivo", 4, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("m-aktiven", 2, lblAktKom, txtAktKom, lblDodAktKom, "m-dod-dane")
        DodPoleMe("prazen", 16, lblBezPatn, chBezPatn)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovGroup(grboxPodKom, pnlDesen, "p-pod_kom")
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtKomintOd
        ' Output goes to the screen by default under the OTKUP special masks, or when parameter
        ' maska_grid_pregl is "G".
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP OrElse TekParam.ZemiStr("maska_grid_pregl") = "G" Then
            btnEkran.Checked = True
        End If

        lblImeKomintOd.Left = txtKomintOd.Left
        ' The active-partner filter starts as "D" on each load.
        txtAktKom.Text = "D"
        chBezPatn.Text = resTek.GetStrRob("obj-bez-patn")
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Replaces the designer names of the filter controls with short fixed names. From load on, any
    ''' lookup by Name sees these values.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtTipKup.Name = "tTipKup"
        txtKomintOd.Name = "tKomintOd"
        txtKomintDo.Name = "tKomintDo"

        txtGrad.Name = "tGrad"
        txtRegion.Name = "tRegion"
        txtNivo.Name = "tNivo"
        txtAktKom.Name = "tAktKom"
        txtPat.Name = "tPat"
        chBezPatn.Name = "cBezPatn"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKomintOd

    End Sub

    ''' <summary>
    ''' The checkbox becomes DaNe.Da only when checked. Only the first two subdivision codes are
    ''' trimmed, and the other fields are passed exactly as typed.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim DaliBezPatn As DaNe
        DaliBezPatn = DaNe.Ne
        If chBezPatn.Checked Then DaliBezPatn = DaNe.Da
        IzvMatic.PregObjekti(KadeIzv, txtKomintOd.Text, txtKomintDo.Text, txtGrad.Text, txtPat.Text, txtTipKup.Text,
                             txtPod1.Text.Trim, txtPod2.Text.Trim, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtRegion.Text,
                             txtNivo.Text, txtAktKom.Text, DaliBezPatn)

    End Sub
End Class
