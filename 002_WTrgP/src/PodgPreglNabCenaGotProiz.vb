' A form for a report on finished products that collects an organisational unit, a date range, a
' document-number range and a price-or-value choice. IzvrsiPrikaz passes these to
' IzvMater.PreglNabCenaGotProiz. KojIzv stores a string that callers can set and read.
Imports WTrgP.modPrv

Public Class PodgPreglNabCenaGotProiz

    Private sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovGroup(grpBox)
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("m-datod", 8, lblDatumOD, txtDatumOd)
        DodPole("m-datumdo", 8, lblDatumDO, txtDatumDO)
        DodPole("p-br_rabnal", 5, lblBrDok, txtBrDok)
        DodPoleDesnoTxt(1, 5, lblBrDok, txtBrDokDo)
        NadoluTekMe(0.1)
        ZavrsiGroup(400)
        NovGroupRadio(grboxGot, pnlLev, "")
        DodPoleRadio("p-prik_cena", optCena)
        DodPoleRadio("p-prik_vredn", optVrednost)
        ZavrsiGroupRadio(190)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Only the start date gets a default here; txtDatumDO keeps whatever the control starts
        ' with.
        txtDatumOd.Value = DatVre.PrvDatumMesec(DateTime.Today)
        ' Makes price the default choice, which IzvrsiPrikaz turns into "N".
        optCena.Checked = True
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sVre As String = "N"
        ' The radio choice becomes a one-letter flag: "D" when optVrednost is checked and "N"
        ' otherwise, e.g. "N" with optCena selected.
        If optVrednost.Checked = True Then sVre = "D"
        ' Unlike the location form, dates go out as Date values, with no empty option.
        IzvMater.PreglNabCenaGotProiz(KadeIzv, txtOrgEd.Text.Trim, txtBrDok.Text.Trim, txtBrDokDo.Text.Trim, txtDatumOd.Value, txtDatumDO.Value, sVre)
    End Sub

    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class
