''' <summary>
''' A form with the same heading, project and org-unit layout as the project document chooser, but
''' with no document list. Instead it places one more field and a check box below those fields. The
''' constructor stores the project code, org-unit code and heading. NacrtajEkran uses the heading
''' while building the layout, and DrugoLoad fills the two code boxes and their name labels from the
''' stored values.
''' </summary>
Public Class NorrelorProektSituacija

    Public Sub New(ByVal AktMoznost As String, ByVal wBrProekt As String, ByVal wSifOe As String, ByVal wNaslovPoraka As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        bBrProekt = wBrProekt
        bSifOe = wSifOe
        bNaslovPoraka = wNaslovPoraka

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

#Region "Nacrtaj"
    Dim GreskaProv As New ErrorProvider
    Protected Overrides Sub NacrtajEkran()

        'Ova treba da ja namesti greskata
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        KonfSirinaLevPanel += 200

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodLabelaMe(PrefixNeKod & bNaslovPoraka, lblNaslovPoraka)
        With lblNaslovPoraka
            .Font = New Font(.Font.FontFamily.Name, 15)
            .BackColor = Color.LightPink
        End With

        NadoluTekMe(1)

        DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)
        DodPoleOpisMe("p-OE", 7, lblSifOe, txtSifOe, lblImeOe, 15)

        NadoluTekMe(1)
        DodPoleMe("p-zakl_so", 8, lblDo, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)
        ' The check box caption is read from resTek under "p-check" and assigned after DodPoleMe
        ' has placed the control.
        chSite.Text = resTek.GetStrRob("p-check")

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub 'NacrtajEkran

    Protected Overloads Overrides Sub DrugoLoad()

        txtProekt.Text = bBrProekt
        ' The names are looked up at load time, so the labels match the codes passed to the
        ' constructor even before any edit.
        lblImeBrProekt.Text = BazaProekt.ImeDaj(bBrProekt)

        txtSifOe.Text = bSifOe
        lblImeOe.Text = BazaOrgEd.ImeDaj(bSifOe)

        Me.ActiveControl = txtProekt

    End Sub 'DrugoLoad

#End Region

    Private bBrProekt As String = ""
    Private bNaslovPoraka As String
    Private bSifOe As String = ""

End Class 'NorrelorProektSituacija
