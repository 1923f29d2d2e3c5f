' Collects an org unit, cost centre, division, operation and date range and passes them to
' IzvMater.IzvPlanOstvZIK. NacrtajEkran places the fields in one panel, DrugoLoad puts focus on
' the org unit and presets the start date, and IzvrsiPrikaz reads the values back when the report
' runs.
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class PodgPlanOstvZIK

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblTrosM As New Label
    Private lblImeTrosM As New Label
    Private txtTrosM As New TugaSifra("TrosokMesto", 6, lblImeTrosM, GreskaProv)
    Private lblDiv As New Label
    Private lblImeDiv As New Label
    Private txtDiv As New TugaSifra("Divizii", 6, lblImeDiv, GreskaProv, False)
    Private lblOperac As New Label
    Private lblImeOperac As New Label
    Private txtOperac As New TugaSifra("Operac", 6, lblImeOperac, GreskaProv, False)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(1 / 100)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-imetrosm", 6, lblTrosM, txtTrosM, lblImeTrosM, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, lblDiv, txtDiv, lblImeDiv, 10)
        DodPoleOpisMe("operacija", 6, lblOperac, txtOperac, lblImeOperac, 10)
        DodPoleMe("p-DatumOd", 8, lblOd, txtOd)
        DodPoleMe("p-DatumDo", 8, lblDo, txtDo)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        ' Only the start date gets a default, computed by DatVre.PrvDatumMesec from today; txtDo
        ' keeps whatever value DatumTextBox starts with.
        txtOd.Value = DatVre.PrvDatumMesec(Date.Today)
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' 29 / 10 is floating division, so 2.9 is passed rather than 2.
        Return MyBase.ZgolemenaVisina(29 / 10)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Codes are trimmed, while the name labels go through as displayed, so each name is
        ' whatever its TugaSifra label shows at that moment; the dates are passed as Value rather
        ' than as text.
        IzvMater.IzvPlanOstvZIK(KadeIzv, txtOrgEd.Text.Trim, lblImeOrgEd.Text, _
                txtDiv.Text.Trim, lblImeDiv.Text, txtTrosM.Text.Trim, lblImeTrosM.Text, _
                   txtOperac.Text.Trim, lblImeOperac.Text, txtOd.Value, txtDo.Value)
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function

End Class
