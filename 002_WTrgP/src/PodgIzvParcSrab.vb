''' <summary>
''' Builds a parameter form for a report and runs it. NacrtajEkran lays out lookup fields for
''' organisational unit, division, cost place, machine and operation, a date range, a checkbox and a
''' group of three report variants. DrugoLoad then sets captions and the default start date, and
''' moves the variant group under the checkbox. IzvrsiPrikaz turns the chosen variant into two codes
''' and hands them, with every field value, to IzvPlan.PreglIzvParcSrab. The radio handlers switch
''' the output between preview and screen to match the variant.
''' </summary>
Public Class PodgIzvParcSrab
    Inherits PodgOpst

    ' Izgradba.
    Sub New(ByVal AktMoznost As String)

        ' This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost, False)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ' Za imeto na reportot
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ' Nacrtuvanje na ekranot.
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        'Definiranje na levata i na desnata strana.
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("m-oe", 3, lblSifra_Oe, txtOrged, lblImeOe, 20)


        ' DODAVANJE NA SITE ONIE VO DELE PO DIVIZII KOI MU PRIPADAAT NA OVA LICE

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, lblSifra_Div, txtSifraDiv, lblImeDiv, 10)
        DodPoleOpisMe("m-imetrosm", 6, lblSifra_TrosM, txtSifraTrosM, lblImeTrosM, 10)
        DodPoleOpisMe("l-sifr-mas", 6, lblSifra_Mas, txtSifraMas, lblImeMas, 15)
        DodPoleOpisMe("operacija", 6, lblSif_Oper, txtSifraOper, lblImeOper, 15)

        DodPoleMe("m-datod", 10, lblDatum_Od, txtDatumOd)
        DodPoleMe("p-DatumDo", 10, lblDatum_Do, txtDatumDo)

        DodPoleMe("prazen", 9, lblch, chSite)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxSrab, pnlLev, "srab-po")

        DodPoleRadio("prazen", optParcOper)
        DodPoleRadio("prazen", optOperKult)
        DodPoleRadio("prazen", optOperParc)

        ' Set during layout, so its CheckedChanged handler already selects preview output before
        ' the form loads.
        optParcOper.Checked = True

        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        DefContainer()


    End Sub

    ' Ke se naknadno pred ponovna aktivacija - posle vnes.
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrged
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' These defaults stand for optParcOper; the other variants replace both, e.g. optOperParc
        ' gives cf "G" and cDllF "OP".
        Dim cf As String = "E"
        Dim cDllF As String = "PO"

        If optOperKult.Checked = True Then
            cDllF = "OK"
            cf = "G"
        ElseIf optOperParc.Checked = True Then
            cDllF = "OP"
            cf = "G"
        End If

        ' Each code field goes together with its name label, and the dates go as their Value
        ' rather than as text.
        IzvPlan.PreglIzvParcSrab(cf, txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text, lblImeOe.Text, txtSifraDiv.Text, lblImeDiv.Text, txtSifraOper.Text, lblImeOper.Text, txtSifraMas.Text, lblImeMas.Text, txtSifraTrosM.Text, lblImeTrosM.Text, chSite.Checked, cDllF)

    End Sub

    ' Sekoja maska pooedinecno si go preoptovaruva ovoj metod.
    Protected Overrides Sub DrugoLoad()
        ' Postavuvanje na fokusot.
        Me.ActiveControl = txtOrged

        ' prevod
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        ' This overwrites the caption set on the line above, so the text from "site" is what
        ' shows.
        chSite.Text = modPrv.resTek.GetStrRob("site")
        optParcOper.Text = modPrv.resTek.GetStrRob("parc-oper")
        optOperKult.Text = modPrv.resTek.GetStrRob("oper-kult")
        optOperParc.Text = modPrv.resTek.GetStrRob("oper-neobr-parc")

        ' Done after layout so the group sits 30 pixels below the checkbox's final position.
        grboxSrab.Top = chSite.Top + 30
        txtDatumOd.Value = DatVre.PrvDatumGod(Now)
    End Sub

    Private SKojIzv As String
    Public Property KojIzv() As String
        Get
            Return SKojIzv
        End Get
        Set(ByVal Value As String)
            SKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' CheckedChanged fires both on check and on uncheck, so each handler acts only when its option
    ''' becomes checked.
    ''' </summary>
    Private Sub optParcOper_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optParcOper.CheckedChanged
        If optParcOper.Checked = True Then btnPreview.Checked = True
    End Sub

    Private Sub optOperKult_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOperKult.CheckedChanged
        ' Both operation variants switch to screen output; only the first variant uses preview.
        If optOperKult.Checked = True Then btnEkran.Checked = True
    End Sub

    Private Sub optOperParc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOperParc.CheckedChanged
        If optOperParc.Checked = True Then btnEkran.Checked = True
    End Sub

End Class
