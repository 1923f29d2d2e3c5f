' Two parameter forms built on the same base pattern: the constructor creates every control before
' InitializeComponent, NacrtajEkran places those existing instances on the left panel, DrugoLoad
' sets starting values and focus, and IzvrsiPrikaz reads the entered values and passes them to a
' report routine. The first form chooses between two pricing options and sends a one-letter code
' with a matching description. The second takes an organisational unit, an article range and a
' date range, and refuses to run without the unit.
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class PodgNabCenaGotProizTrosok

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblImeOrgEd = New System.Windows.Forms.Label
        lblOrgEd = New System.Windows.Forms.Label
        ' One ErrorProvider instance is shared by every TugaSifra field, so all of their
        ' validation marks appear on this form.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, False)
        grpBox = New System.Windows.Forms.GroupBox
        lblArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        txtArt = New TugaSifra("KatArt", 6, lblImeArt, GreskaProv, False)
        lblNabC = New System.Windows.Forms.Label
        chNabCeni = New OpstRadioButton
        lblNNabC = New System.Windows.Forms.Label
        chNNabCeni = New OpstRadioButton
        lblSifra_Linija = New System.Windows.Forms.Label
        lblImeLinija = New System.Windows.Forms.Label
        txtSifra_Linija = New TugaSifra("Linii", 3, lblImeLinija, True, GreskaProv, False)
        Me.InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' The provider is attached to the form before any field is laid out.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma(      "meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovGroup(grpBox)

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("m-skrart", 6, lblArt, txtArt, lblImeArt, 10)

        DodPoleOpis("p-linija", 3, lblSifra_Linija, txtSifra_Linija, lblImeLinija, 15)
        NadoluTek(0.3!)
        DodPole("prazen", 15, lblNabC, chNabCeni)
        DodPole("prazen", 15, lblNNabC, chNNabCeni)
        ZavrsiNovBezGroup()
        NadoluTekMe(0.1!)
        ZavrsiGroup(400)


        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd

        chNabCeni.Text = resTek.GetStrRob("tekcena")
        ' The current-price option starts selected, so an untouched form sends "D".
        chNabCeni.Checked = True
        chNNabCeni.Text = resTek.GetStrRob("p-pros_nab")

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sNabC As String
        Dim sKojaNab As String

        ' Defaults cover the unchecked case; only a checked chNNabCeni switches the code to "P"
        ' and swaps the description text.
        sNabC = "D"
        sKojaNab = "Tek. cena"
        If chNNabCeni.Checked Then
            sNabC = "P"
            sKojaNab = "Prose~na nabavna cena"
        End If

        ' Codes are trimmed before the call, but the article name comes straight from its label
        ' text.
        IzvMater.PreglNabCenaGotProizTrosok(KadeIzv, txtOrgEd.Text.Trim, txtArt.Text.Trim, sNabC,  _
           txtSifra_Linija.Text.Trim, lblImeArt.Text, sKojaNab)
    End Sub

    ''' <summary>
    ''' Plain backing store for KojIzv, empty until assigned.
    ''' </summary>
    Private sKojIzv As String = ""
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class

Partial Public Class PodgMinusKart

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        ' This unit field is three characters wide, unlike the six in the other form, and the
        ' article fields below get Nothing instead of the shared provider.
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)

        lblSifArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        txtSifArt = New TugaSifra("KatArt", 6, lblImeArt, Nothing)

        lblSifArtDo = New System.Windows.Forms.Label
        lblImeArtDo = New System.Windows.Forms.Label
        txtSifArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-art_od", 6, lblSifArt, txtSifArt, lblImeArt, 20)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 20)
        ' Both date boxes share lblOd, and txtDo is placed beside txtOd on the same row.
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The start date defaults to what DatVre.PrvDatumGod returns for the current moment; txtDo
        ' keeps its own default.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        btnEkran.Checked = True
        DefKontrola()
    End Sub

    ''' <summary>
    ''' After confirmation, focus goes back to the unit field, just as it does on load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Private Sub DefKontrola()

        ActiveControl = txtOrgEd

    End Sub

    ''' <summary>
    ''' Fixed form height, and ImaCrystal reports that no Crystal report is involved.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 350
    End Function

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' A blank or whitespace-only unit shows a message, refocuses the field and stops before
        ' the report call. The value sent afterwards is untrimmed.
        If txtOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            DefKontrola()
            Exit Sub
        End If
        IzvWHM.MinusKartLista(KadeIzv, txtOrgEd.Text, txtOd.Value, txtDo.Value, txtSifArt.Text, txtSifArtDo.Text)
    End Sub

End Class
