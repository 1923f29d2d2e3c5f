' Collects the parameters for a report and hands them to IzvFin.PrFiTabelaKalk. NacrtajEkran
' builds the layout: a single tab inside the left panel holds code lookups for the table, the cost
' and receiving org units, their groups and a division, plus a from/to date pair on one row.
' DrugoLoad then focuses the table field, sets the start date from datVre.PrvDatumMesec applied to
' today, and assigns the control names. IzvrsiPrikaz passes KadeIzv and the controls' Text or date
' Value in a fixed order.
Partial Public Class PodgFiTabelaKalk

    Dim GreskaProv As New ErrorProvider
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    Dim DaliDivizii As String = TekParam.ZemiStr("DaliDivizii")

    Dim lblSifra_OE_Tros As New Label
    Dim lblImeSifra_OE_Tros As New Label
    ''' <summary>
    ''' Field initializers run in declaration order, so each name label must be declared above the
    ''' TugaSifra that receives it. Otherwise the lookup would be handed Nothing instead of the
    ''' label.
    ''' </summary>
    Dim WithEvents txtSifra_OE_Tros As New TugaSifra("OrgEd", 6, lblImeSifra_OE_Tros, False, Nothing)
    Dim lblSifra_OE_Priem As New Label
    Dim lblImeSifra_OE_Priem As New Label
    Dim WithEvents txtSifra_OE_Priem As New TugaSifra("OrgEd", 6, lblImeSifra_OE_Priem, False, Nothing)
    Dim lblSif_GrOrg_Pogon As New Label
    Dim lblImeSif_GrOrg_Pogon As New Label
    Dim WithEvents txtSif_GrOrg_Pogon As New TugaSifra("GrOrg", 6, lblImeSif_GrOrg_Pogon, True, Nothing)
    Dim lblSif_GrOrg_Priem As New Label
    Dim lblImeSif_GrOrg_Priem As New Label
    Dim WithEvents txtSif_GrOrg_Priem As New TugaSifra("GrOrg", 6, lblImeSif_GrOrg_Priem, True, Nothing)
    Dim lblZa_Sifra_Art As New Label
    Dim lblImeZa_Sifra_Art As New Label
    Dim WithEvents txtZa_Sifra_Art As New TugaSifra("KatArt", 10, lblImeZa_Sifra_Art, True, Nothing)
    Dim lblFiTabela As New Label
    Dim lblImeFiTabela As New Label
    Dim WithEvents txtFiTabela As New TugaSifra("FiTabela", 6, lblImeFiTabela, False, Nothing)
    Dim lblOd As New Label
    Dim lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDivizija As New Label
    Dim lblImeodDivizija As New Label
    ''' <summary>
    ''' The division lookups take GreskaProv in place of the two trailing arguments. It is declared
    ''' first, so it already exists when these boxes are built.
    ''' </summary>
    Dim WithEvents txtodDivizija As New TugaSifra("Divizii", 4, lblImeodDivizija, GreskaProv)
    Dim lblImezaDivizija As New Label
    Dim WithEvents txtzaDivizija As New TugaSifra("Divizii", 4, lblImezaDivizija, GreskaProv)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()

        ' Hosts the error provider on this form, so the division lookups that share it can show
        ' their marks here.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 380)

        NovTabEden("prazen", MojTabPrv, MojTabCel)

        NovContainer(MojTabPrv)

        NovBezGroup()

        NadoluTekMe(0.01F)

        DodPoleOpisMe("p-koj_izv", 6, lblFiTabela, txtFiTabela, lblImeFiTabela, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)

        ' Reuses lblOd as the row reference, so txtDo sits beside the from-date on the same line
        ' rather than getting a label of its own.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleOpisMe("p-orged_tros", 6, lblSifra_OE_Tros, txtSifra_OE_Tros, lblImeSifra_OE_Tros, 10)

        DodPoleOpisMe("p-pogon", 6, lblSif_GrOrg_Pogon, txtSif_GrOrg_Pogon, lblImeSif_GrOrg_Pogon, 10)

        DodPoleOpisMe("p-orged_priem", 6, lblSifra_OE_Priem, txtSifra_OE_Priem, lblImeSifra_OE_Priem, 10)

        DodPoleOpisMe("p-grorged_priem", 6, lblSif_GrOrg_Priem, txtSif_GrOrg_Priem, lblImeSif_GrOrg_Priem, 10)

        DodPoleOpisMe("p-zadivizija", 5, lblDivizija, txtzaDivizija, lblImezaDivizija, 20)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtFiTabela

        txtOd.Value = datVre.PrvDatumMesec(Date.Today)


        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Called as the last step of DrugoLoad, so the names are set only after NacrtajEkran has
    ''' created and placed the controls.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtFiTabela.Name = "tFiTabela"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtSifra_OE_Tros.Name = "tSifOeT"
        txtSif_GrOrg_Pogon.Name = "tSifGOePo"
        txtSifra_OE_Priem.Name = "tSifOeP"
        txtSif_GrOrg_Priem.Name = "tSifGOePr"
        txtodDivizija.Name = "tOdDiv"
        txtZa_Sifra_Art.Name = "tZaArt"
        txtzaDivizija.Name = "tDoDiv"


    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        ' The form height comes from ZgolemenaVisina with a 2.9 factor, not from a fixed pixel
        ' value.
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub NaknPoPotv()

        ' After a confirmation the focus goes back to the table field, the same field DrugoLoad
        ' starts on.
        Me.ActiveControl = txtFiTabela

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Prefixes the current user's name, so each user gets a separate internal name for this
        ' form.
        Return modPrv.ImeNaUserot & "OdFiTabela"
    End Function


    Protected Overrides Sub IzvrsiPrikaz()

        ' The argument order must match PrFiTabelaKalk's parameters. Dates are passed as Value and
        ' codes as Text. The from-division comes before the article code, and the to-division is
        ' last.
        IzvFin.PrFiTabelaKalk(KadeIzv, txtFiTabela.Text, txtOd.Value, txtDo.Value, _
            txtSifra_OE_Tros.Text, txtSif_GrOrg_Pogon.Text, txtSifra_OE_Priem.Text, txtSif_GrOrg_Priem.Text, txtodDivizija.Text, txtZa_Sifra_Art.Text,
            txtzaDivizija.Text)

    End Sub


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

    End Sub
End Class
