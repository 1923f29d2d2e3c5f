''' <summary>
''' Collects three OrgEd codes and passes them, with the document type TipDokPren, to
''' IzvMater.PreglPrenosnici. The two receiving fields are prefilled with MojaOrgEd on load, and
''' only the last one is required before the report runs.
''' </summary>
Public Class PodgPreglPren
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing) '^ Dazi
    Private lblOrgEdPrima As New Label, lblImeOrgEdPrima As New Label
    Private WithEvents txtOrgEdPrima As New TugaSifra("OrgEd", 6, lblImeOrgEdPrima, Nothing) ' prima
    Private lblOrgEdPriemVo As New Label, lblImeOrgEdPriemVo As New Label
    Private WithEvents txtOrgEdPriemVo As New TugaSifra("OrgEd", 6, lblImeOrgEdPriemVo, Nothing) '^ sakana - vo koja prviot go prima dok. koj se povikuva
    ''' <summary>
    ''' Read from configuration when the form is created; DrugoLoad falls back to "4" when the
    ''' setting is empty.
    ''' </summary>
    Private TipDokPren As String = Zemi.ZemiKonfig("TipDokPren")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Call OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Sredna)
        Call NovContainer(pnlLev)
        Call NovBezGroup()
        Call NadoluTekMe(0.1)

        Call DodPoleOpisMe("p-org_ed_dava", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        Call DodPoleOpisMe("m-SifPrim", 6, lblOrgEdPrima, txtOrgEdPrima, lblImeOrgEdPrima, 10)

        Call NadoluTekMe(1)
        Call DodPoleOpisMe("potv_priem_vo", 6, lblOrgEdPriemVo, txtOrgEdPriemVo, lblImeOrgEdPriemVo, 10)

        Call NovContainer(pnlDesen)
        Call DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        If TipDokPren = "" Then TipDokPren = "4"
        txtOrgEdPrima.Text = MojaOrgEd
        txtOrgEdPriemVo.Text = MojaOrgEd
        ' Output to the screen is preselected.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Fixed form height instead of one computed through ZgolemenaVisina.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim AktSifraPriemVo As String = txtOrgEdPriemVo.Text.Trim
        ' If the field is blank after trimming, a message naming the field from resources is shown
        ' and the report is not called.
        If AktSifraPriemVo = "" Then
            MsgBox("Ne e vneseno " & resTek.GetStrRob("potv_priem_vo"))
            Exit Sub
        End If
        ' The two empty strings sit between the giving unit and the document type in the call.
        IzvMater.PreglPrenosnici(KadeIzv, txtOrgEd.Text, "", "", TipDokPren, txtOrgEdPrima.Text, AktSifraPriemVo)
    End Sub

End Class
