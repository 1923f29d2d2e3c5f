''' <summary>
''' Builds a parameter screen with one tab on the left panel that holds an organizational-unit code,
''' a date range and a passenger code, then hands these to IzvKomerc.IskorTranspVoz when the report
''' is shown. NacrtajEkran lays out the controls declared as fields, DrugoLoad sets focus, the start
''' date and the default output button, and IzvrsiPrikaz reads the controls back. The code fields,
''' the dates and GreskaProv are shared state between layout, loading and the report call.
''' </summary>
Public Class PodgIskorTransVoz

    Private GreskaProv As New ErrorProvider

    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabArt As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    ''' <summary>
    ''' Reports errors through GreskaProv, so NacrtajEkran sets GreskaProv.ContainerControl before
    ''' this field is placed on the form.
    ''' </summary>
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Dim lblOd As New Label
    Dim lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim lblPatnik As New Label
    Dim lblImePat As New Label
    ''' <summary>
    ''' Unlike txtOrgEd, it gets Nothing instead of GreskaProv, so its errors are not shown through
    ''' the form's ErrorProvider.
    ''' </summary>
    Dim WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)


        Me.InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ProdSporedba"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        ''mora da se inicijaliziraat promenliivite
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)


        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)

        NovTabCelAnchorGore(MojTabCel, 405)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, Me.lblOd, Me.txtOd)
        ' txtDo is added with lblOd, the label of the start date, so lblDo is not passed here.
        DodPoleMeDesnoTxt(1, 8, Me.lblOd, Me.txtDo)

        ' The caption comes from AltIm.NajdiOpcImeMaska rather than from a plain resource key like
        ' the other fields.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)


        ZavrsiNovBezGroup()


        NovContainer(Me.pnlDesen)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        ' Only the start date gets a default; txtDo stays as constructed until the user fills it.
        txtOd.Value = DatVre.PrvDatumGod(Today)

        IminjataPostavi()

        ' Makes the screen the default output, which reaches the report through KadeIzv.
        Me.btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtPat.Name = "tPat"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        ' The height is scaled by ZgolemenaVisina with 2.9 instead of using a fixed pixel count.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim od, do_koj As String
        Dim rep As KakovReport
        Dim redOdd, buxOdd As String
        Dim so_magac As String
        Dim so_sobirno As DaNe
        Dim ed_prikaz As String
        Dim nedef_cena As DaNe

        nedef_cena = DaNe.Da
        ed_prikaz = "S"
        so_sobirno = DaNe.Ne
        so_magac = ""

        ' Dates go on as strings from Value.ToString, while the two code fields are passed as
        ' their raw Text.
        od = txtOd.Value.ToString
        do_koj = txtDo.Value.ToString

        rep = KakovReport.PoArtikl
        redOdd = "K"
        buxOdd = "K"


        ' Only KadeIzv, the organizational unit, the two dates and the passenger reach the report.
        Call IzvKomerc.IskorTranspVoz(KadeIzv, txtOrgEd.Text, od, do_koj, txtPat.Text)

    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"", ""}

    End Function
End Class
