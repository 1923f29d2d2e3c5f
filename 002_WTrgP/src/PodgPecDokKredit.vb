' Prints credit documents for a unit code over a range of credit numbers, with a copy count and a
' radio group that picks the form. IzvrsiPrikaz checks the input, converts the range into a count
' and loops over the numbers. Each number goes to IzvMater.PecOpomenaKredit when optOpomena is
' selected, otherwise to IzvMater.PecDogKredit. The settlement date is hidden on load and is shown
' only while optOpomena is checked, and only the PecOpomenaKredit call receives it. DrugoLoad sets
' the defaults: the first option, one copy, and the date hidden.
Partial Public Class PodgPecDokKredit
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.BridanoSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblBrKredit As New Label
    Private WithEvents txtBrKredit As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtBrKreditDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("+")
    Private WithEvents optDogovor As New OpstRadioButton()
    Private WithEvents optIsprKom As New OpstRadioButton()
    Private WithEvents optIsprKnig As New OpstRadioButton()
    Private WithEvents optRati As New OpstRadioButton()
    Private WithEvents optOpomena As New OpstRadioButton()
    Private grboxOpt As New GroupBox()
    Private lblDatPresm As New Label
    Private WithEvents txtDatPresm As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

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

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgPecDokKredit"
    End Function

    Protected Overrides Sub NacrtajEkran()

        'neophodno za margini da ne
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)


        '****** LEVO
        NovContainer(pnlLev)

        NovGroupRadio(grboxOpt, pnlLev, "prazen")
        DodPoleRadio("dogovor", optDogovor)
        DodPoleRadio("ispr-komint", optIsprKom)
        DodPoleRadio("ispr-knig", optIsprKnig)
        DodPoleRadio("pregl-rati", optRati)
        DodPoleRadio("p-opomena", optOpomena)
        optDogovor.Width += 60
        optIsprKom.Width += 60
        optIsprKnig.Width += 60
        optRati.Width += 60
        optOpomena.Width += 60

        ZavrsiGroupRadio(280)

        NovBezGroup()
        DodPoleMe("p-dat_presm", 8, lblDatPresm, txtDatPresm)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-brkredit", 5, lblBrKredit, txtBrKredit)
        DodPoleMeDesnoTxt(1, 5, lblBrKredit, txtBrKreditDo)

        NadoluTekMe(0.5)
        DodPoleMe("p-br_kopii", 3, lblBrKopii, txtBrKopii)
        ZavrsiNovBezGroup()

        '***** Desno
        NovContainer(pnlDesen)


        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' With optDogovor checked, none of the three mapped options applies, so TipObr stays
        ' TipObrazec.Faktura.
        optDogovor.Checked = True

        txtBrKopii.Text = "1"
        ' These two start hidden; optOpomena_CheckedChanged later ties their visibility to
        ' optOpomena.
        lblDatPresm.Visible = False
        txtDatPresm.Visible = False
        IminjataPostavi()
    End Sub
    Private Sub IminjataPostavi()
        optDogovor.Name = "oDogovor"
        optIsprKom.Name = "oIsprKom"
        optIsprKnig.Name = "oIsprKnig"
        optRati.Name = "oRati"

        txtOrgEd.Name = "tOrgEd"
        txtBrKopii.Name = "tBrKopii"
        txtDatPresm.Name = "dPresm"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        Dim iBrKredit As Integer
        Dim BrKred As String
        Dim TipObr As TipObrazec
        Dim brKopii As Integer
        Dim BrKreditOd As Integer
        ' Zakruzi is never changed, so each "Checked = Zakruzi" test below just asks whether that
        ' option is selected.
        Dim Zakruzi As Boolean = True

        brKopii = Konv.ObjVoInt(txtBrKopii.Text.Trim)
        TipObr = TipObrazec.Faktura

        ' The unit code and at least one of the two credit numbers are required; otherwise Por
        ' shows "VnOrgEdBrDok" and nothing prints.
        If txtOrgEd.Text = "" OrElse (txtBrKredit.Text = "" AndAlso txtBrKreditDo.Text = "") Then
            Por("VnOrgEdBrDok")
            Exit Sub
        End If

        Dim BrKreditPrv As String = txtBrKredit.Text.Trim
        ' If only the "to" number is given, it also becomes the first number: from blank to 7
        ' gives 7 - 7 + 1 = 1, printing credit 7 once.
        If BrKreditPrv = "" Then BrKreditPrv = txtBrKreditDo.Text.Trim

        ' za da moze blanko
        If txtBrKreditDo.Text.Trim = "" Then
            BrKreditOd = 1
        Else
            BrKreditOd = Konv.TxtVoInt(txtBrKreditDo.Text.Trim) - _
                Konv.TxtVoInt(BrKreditPrv) + 1
        End If

        ' optIsprKom maps to IspratnicaSoVrednost, optIsprKnig to IspratnicaBezVrednost and
        ' optRati to Izjava; optDogovor and optOpomena both keep Faktura.
        If optIsprKom.Checked = Zakruzi Then
            TipObr = TipObrazec.IspratnicaSoVrednost
        ElseIf optIsprKnig.Checked = Zakruzi Then
            TipObr = TipObrazec.IspratnicaBezVrednost
        ElseIf optRati.Checked = Zakruzi Then
            TipObr = TipObrazec.Izjava
        End If

        For iBrKredit = 0 To BrKreditOd - 1
            BrKred = Convert.ToString(Konv.TxtVoInt(BrKreditPrv) + iBrKredit)

            ' The same option is checked again on each pass, so every number in one run goes to
            ' the same print routine.
            If optOpomena.Checked = Zakruzi Then
                IzvMater.PecOpomenaKredit(KadeIzv, _
                        txtOrgEd.Text, BrKred, TipObr, False, brKopii, txtDatPresm.Value)
            Else
                IzvMater.PecDogKredit(KadeIzv, _
                        txtOrgEd.Text, BrKred, TipObr, False, brKopii)
            End If
        Next

    End Sub
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Return True
    End Function
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo() As String = {"", _
        "a-kredit", "a-upl_pokredit", "a-pecdok_kredit", "a-pregledkredit", _
        "a-kreditstatus", "a-kredittipopomena"}
        DefMeniLevo = MeniLevo
    End Function
    Private Sub optOpomena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optOpomena.CheckedChanged
        ' Both controls follow Checked, so the date shows when optOpomena is selected and hides
        ' again when another option is chosen.
        lblDatPresm.Visible = optOpomena.Checked
        txtDatPresm.Visible = optOpomena.Checked
    End Sub
End Class
