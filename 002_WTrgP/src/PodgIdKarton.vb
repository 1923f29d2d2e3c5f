''' <summary>
''' Collects an org unit, document code and number, an article range and a quantity check box, then
''' passes them to a new PecEtik when a report is requested. After loading, a label above the
''' display button shows the configured "Stampac" value.
''' </summary>
Public Class PodgIdKarton
    Inherits PodgOpst

    Private ProcitajKonfig As New Zemi

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl() = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        ' lblStampac sits directly on the form, outside the panels, so DrugoLoad can place it
        ' relative to cmdPrikazi.
        Me.Controls.AddRange(New Control() {lblStampac})

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
        NadoluTekMe(1)
        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 15)
        NadoluTekMe(1)
        DodPoleMe("prazen", 18, lblKolicPoDok, chKolicPoDok)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chKolicPoDok.Text = resTek.GetStrRob("p-kol_po_dok")

        grpKadePrikazi.Visible = False
        With lblStampac
            .Text = Zemi.ZemiKonfig("Stampac")
            ' The label is left-aligned with cmdPrikazi and 20 pixels high, placed 20 pixels above
            ' it, so its bottom edge meets the button's top.
            .Left = cmdPrikazi.Left
            .Top = cmdPrikazi.Top - 20
            .BackColor = Color.FromArgb(204, 232, 214)
            .Font = New Font("Tahoma", 10, FontStyle.Bold)
            .Width = 200
            .Height = 20
        End With

    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub


    Protected Overrides Sub IzvrsiPrikaz()
        ' The check box is mapped to DaNe: checked gives Da, otherwise Ne.
        Dim KolicPoDok As DaNe = DaNe.Ne
        If chKolicPoDok.Checked = True Then KolicPoDok = DaNe.Da
        ' After KolicPoDok come fixed flags Da, Ne, an empty string and Da, then the article range
        ' from and to.
        Dim NovIzvestaj As New PecEtik(Me, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, KolicPoDok, DaNe.Da, DaNe.Ne, "", DaNe.Da, txtSifArtOd.Text, txtSifArtDo.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim LevMeni As String()
        ' The first entry is an empty string, followed by ten menu keys.
        LevMeni = New String() {"", "a-magstavr", "a-magzapprerab", "a-pec_klist", "a-kartart_kontrbr", "a-kart_nalot", "a-zalart_kontrbr", "a-mag_sporedba", "a-spor_zal_lot_mat", "a-pecetik_kontrlist", "a-popis-whm"}
        Return LevMeni
    End Function


End Class
