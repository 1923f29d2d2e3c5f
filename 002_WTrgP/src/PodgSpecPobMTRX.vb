''' <summary>
''' Shows a small form with a day count and a date, then calls IzvFin.SpecNenplPobMtrx for
''' KupuvacDobavuvac.Kupuvac with mostly fixed arguments. NacrtajEkran lays out the two fields.
''' DrugoLoad sets their defaults, widens the form and fixes output to the screen option.
''' IzvrsiPrikaz derives a cutoff date from the day count and passes it along with the chosen date.
''' </summary>
Public Class PodgSpecPobMTRX

    Private bGridAktiven As Boolean = False

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)

        Dim PomNum As Integer
        ' Each label is widened by 65, and its input is shifted right by the same 65, so the
        ' longer captions do not overlap the inputs.
        PomNum = 65
        NovBezGroup()
        DodPoleMe("fakturi-zakl-so-denovi", 5, lblFakturiDenovi, txtFakturiDenovi)
        lblFakturiDenovi.Width += PomNum
        txtFakturiDenovi.Left += PomNum
        DodPoleMe("uplati-zakl-so", 8, lblDatPresm, txtDatPresm)
        lblDatPresm.Width += PomNum
        txtDatPresm.Left += PomNum
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtFakturiDenovi
        txtDatPresm.Value = Date.Today
        txtFakturiDenovi.Text = "45"
        ' The form and pnlLev both grow by 225. grpKadePrikazi is hidden after btnEkran is
        ' checked, so the screen choice cannot be changed.
        Me.Width = Me.Width + 225
        btnEkran.Checked = True
        grpKadePrikazi.Visible = False
        pnlLev.Width = pnlLev.Width + 225
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtFakturiDenovi
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 425
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim PreseciVal As Date = txtDatPresm.Value
        Dim DoDatum As Date
        Dim DenoviFaktNazad As Integer
        Dim lPom As String
        Dim ps As String
        ' The cutoff date is today minus the entered days. With the default 45, DoDatum is 45 days
        ' before today.
        DenoviFaktNazad = Konv.ObjVoInt(txtFakturiDenovi.Text)
        DoDatum = Date.Today.AddDays(-DenoviFaktNazad)

        ' A comma is appended and then every comma removed. "45" becomes "45," and then "45",
        ' while "4,5" becomes "45".
        lPom = txtFakturiDenovi.Text.Trim + ","
        ps = lPom.Replace(",", "")
        IzvFin.SpecNenplPobMtrx(KadeIzv, KupuvacDobavuvac.Kupuvac, "", "", DoDatum, PreseciVal, _
                                txtFakturiDenovi.Text.Trim + ",", DaNe.Ne, DaNe.Da, ps, _
                                "", "", "", "", DaNe.Ne, "", "", _
                                DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, _
                                "", "", "", "", DaNe.Ne, DaNe.Ne, Podreduvanje.Nema, DaNe.Ne, _
                                "", "", "", "", "", "", "", "", DaNe.Ne, DaNe.Ne, _
                                "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, _
                                "", "", "", DaNe.Ne, DaNe.Ne, "", "", "", "", KojaCena.Kataloska, DaNe.Ne)


    End Sub
End Class
