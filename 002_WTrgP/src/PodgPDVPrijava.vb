' Collects an organisational unit code and two from/to date pairs, then passes them to
' IzvMater.PDVPrijava together with the output target KadeIzv. NacrtajEkran builds the single left
' panel. DrugoLoad gives the first date a start value. NaknPoPotv puts focus back on the unit
' field after each confirmation. The unit field is created without an error provider, even though
' GreskaProv is bound to the form.
Partial Public Class PodgPDVPrijava
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New BridanoSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatNalOd As New Label, lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        '
        'Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        'neophodno za margini da ne
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        '****** LEVO
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The "to" box reuses lblOd instead of a label of its own, so each from/to pair shares one
        ' caption; the same holds for the second pair.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Only the start date is filled, from DatVre.PrvDatumMesec applied to today; the other
        ' three dates stay empty until the user enters them.
        txtOd.Value = DatVre.PrvDatumMesec(Date.Today)
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' The dates go by Value, not Text, in the order document-date from, document-date to, then
        ' the second pair from and to.
        IzvMater.PDVPrijava(KadeIzv, txtOrgEd.Text, _
            txtOd.Value, txtDo.Value, txtDatNalOd.Value, txtDatNalDo.Value)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim meni() As String
        meni = New String() {"a-sifr-mas", "a-opermas", _
            "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
        DefMeniLevo = meni
    End Function
End Class
