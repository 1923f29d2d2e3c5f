' Lays out a filter form on PodgOpst whose fields are passed on to IzvCD.ND_Mark. The filters are
' an org unit, an org unit group, a document date range, a document type and a partner code.
' DrugoLoad forces screen output and puts focus on the org unit. IzvrsiPrikaz refuses to run while
' txtKom is blank.
#Region "Imports"
Imports WTrgP.PodgOpst, WTrgP.TekProm

#End Region

Public Class PodgNDMark
#Region "Dek"

    Inherits WTrgP.PodgOpst

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite appears on a row of its own, and its state travels to ND_Mark separately from the
        ' two date values.
        DodPoleMe("prazen", 10, lblCh, chSite)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        btnEkran.Checked = True
        grpKadePrikazi.Visible = False
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Only the txtKom field is required; the org unit, group and document type may all be left
        ' empty and are passed on as empty strings.
        If txtKom.Text.Trim = "" Then
            Msg.Por("VnDobav")
            Exit Sub
        End If
        ' Both dates are passed as values whether or not chSite is checked, so ND_Mark receives
        ' the flag and the range together.
        WTrgP.IzvCD.ND_Mark(KadeIzv, txtOrgEd.Text.Trim, txtOd.Value, txtDo.Value,
        chSite.Checked, txtTipDok.Text.Trim, txtGOrgEd.Text.Trim, txtKom.Text.Trim)
    End Sub
End Class
