''' <summary>
''' Prepares a stock correction report for one organizational unit. Five option checkboxes
''' (negative, no-sales, zero, not-counted and new-article stock) are each followed by one or more
''' date fields. DrugoLoad checks every option and sets each date relative to today. IzvrsiPrikaz
''' turns each checkbox into a DaNe flag and each date into text, then passes everything in a single
''' call to IzvDM5.KorekcijaZal.
''' </summary>
Public Class PodgKorekcijaZal
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' The internal name includes ImeNaUserot ahead of the form name, so different ImeNaUserot
    ''' values give different internal names.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + "PodgKorekcijaZal"
    End Function


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        NadoluTekMe(0.5)

        DodPoleMe("prazen", 18, lblNegZal, chNegZal)

        NadoluTekMe(0.5)
        DodPoleMe("prazen", 20, lblNemaProd, chNemaProd)
        DodPoleMe("nema-prod-podatum", 8, lblDatNemaProd, txtDatNemaProd)

        DodPoleMe("bile-na-sost-na", 8, lblBileNaSost, txtDatBileNaSost)

        DodPoleMe("iskl-broeni-po", 8, lblIsklBroeniPo, txtDatIsklBroeniPo)

        NadoluTekMe(0.5)
        DodPoleMe("prazen", 18, lblNulaZal, chNulaZal)

        DodPoleMe("ima-prom-po", 8, lblDatImaPromPo, txtDatImaPromPo)

        NadoluTekMe(0.5)
        DodPoleMe("prazen", 18, lblNebroeni, chNebroeni)

        DodPoleMe("nebroeni-po", 8, lblDatNebroeniPo, txtDatNebroeniPo)

        NadoluTekMe(0.5)
        DodPoleMe("prazen", 18, lblNoviArt, chNoviart)

        DodPoleMe("vlez-po-datum", 8, lblDatVlezPo, txtDatVlezPo)


        ZavrsiNovBezGroup()

        ' The right panel is opened but gets no fields before the layout is closed.
        NovContainer(pnlDesen)

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        ' Every option starts checked, and its caption comes from the stock resource strings
        ' rather than the layout call, which used "prazen".
        chNegZal.Checked = True
        chNegZal.Text = resTek.GetStrRob("prik-neg-zal")
        chNemaProd.Checked = True
        chNemaProd.Text = resTek.GetStrRob("prik-nazal-bezprod")
        chNulaZal.Checked = True
        chNulaZal.Text = resTek.GetStrRob("prik-nula-zal")
        chNebroeni.Checked = True
        chNebroeni.Text = resTek.GetStrRob("prik-nebroeni-po")
        chNoviart.Checked = True
        chNoviart.Text = resTek.GetStrRob("prik-novi-art")

        ' Each default counts back from today: 6 months for no sales, 1 month for the state date,
        ' 3 months for the counted exclusion, 12 months for both movement and not-counted, and 14
        ' days for new arrivals. So a form opened today proposes a no-sales cutoff half a year
        ' earlier.
        txtDatNemaProd.Value = Date.Today.AddMonths(-6)
        txtDatBileNaSost.Value = Date.Today.AddMonths(-1)
        txtDatIsklBroeniPo.Value = Date.Today.AddMonths(-3)
        txtDatImaPromPo.Value = Date.Today.AddMonths(-12)
        txtDatNebroeniPo.Value = Date.Today.AddMonths(-12)
        txtDatVlezPo.Value = Date.Today.AddDays(-14)

        ' Runs after the defaults are set and gives six controls fixed short Name values.
        IminjataPostavi()
    End Sub


    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        chNegZal.Name = "cNegZal"
        chNemaProd.Name = "cNemaProd"
        chNulaZal.name = "cNulaZal"
        chNebroeni.Name = "cNebroeni"
        chNoviart.name = "cNoviArt"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        ' The height is a fixed pixel value instead of being derived from a base height.
        Return 610
    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        ' Each flag starts as Ne and changes to Da only when its checkbox is checked. An unchecked
        ' or hidden option therefore always sends Ne.
        Dim NegZal As DaNe = DaNe.Ne

        Dim NemaProd As DaNe = DaNe.Ne
        Dim NulaZal As DaNe = DaNe.Ne
        Dim Nebroeni As DaNe = DaNe.Ne
        Dim NoviArt As DaNe = DaNe.Ne
        Dim Da As Boolean = True

        If chNegZal.Checked = Da Then
            NegZal = DaNe.Da
        End If

        If chNemaProd.Checked = Da Then
            NemaProd = DaNe.Da
        End If

        If chNulaZal.Checked = Da Then
            NulaZal = DaNe.Da
        End If

        If chNebroeni.Checked = Da Then
            Nebroeni = DaNe.Da
        End If

        If chNoviart.Checked = Da Then
            NoviArt = DaNe.Da
        End If

        ' All six dates are sent as the ToString text of each control's Value, in the order the
        ' fields appear on screen. They are sent even when their option is off, which leaves it to
        ' KorekcijaZal to ignore them based on the flags.
        IzvDM5.KorekcijaZal(KadeIzv, txtOrgEd.Text, NegZal, NemaProd,
                            txtDatNemaProd.Value.ToString, txtDatBileNaSost.Value.ToString, txtDatIsklBroeniPo.Value.ToString,
                            NulaZal, txtDatImaPromPo.Value.ToString, Nebroeni,
                            txtDatNebroeniPo.Value.ToString, NoviArt, txtDatVlezPo.Value.ToString)
    End Sub

End Class
