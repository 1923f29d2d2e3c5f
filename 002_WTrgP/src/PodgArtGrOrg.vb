''' <summary>
''' Shows a parameter form with one "GrOrg" code field and prints a report from it. NacrtajEkran
''' builds the layout, placing that field in the left panel. Focus goes to the field on load and
''' again after each confirmation. IzvrsiPrikaz passes the field's text and the output target
''' KadeIzv to IzvMatic.PreglArtBezBrivalin.
''' </summary>
Public Class PodgArtGrOrg

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA ARTIKLI BEZ NORMATIV"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGOrgEd
    End Sub


    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8R)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' The field's raw text is passed without any check, so an empty entry still reaches the
        ' report call.
        IzvMatic.PreglArtBezBrivalin(KadeIzv, txtGOrgEd.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-cengrorg1", "a-gotovsurovorg", "a-sostav", "a-gsostav", "a-raskn-norm", _
        "a-raskn-norm-prom", "a-ceni_po_grorged", "a-pr_sostav", "a-pregl_norm_gorged", "a-nerask_stavki", _
        "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
