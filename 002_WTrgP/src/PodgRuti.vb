''' <summary>
''' Builds and runs one of four report variants, chosen by the text code passed to the constructor
''' and held in bTipIzvest. NacrtajEkran reads that variant to decide which input fields it lays
''' out, DrugoLoad sets their captions and defaults, and IzvrsiPrikaz passes the entered values to
''' the matching IzvMatic routine. The traveler code and group code fields clear each other on
''' validation. A non-empty currency code fills the rate field with today's rate.
''' </summary>
Public Class PodgRuti

    Private Enum TipIzvest
        Maticen
        Detalen
        Periodicen
        Plan
    End Enum

    Private bTipIzvest As TipIzvest

    Public Sub New(ByVal AktMoznost As String, ByVal wTipIzv As String)

        MyBase.New("", AktMoznost)


        ' The variant is stored before InitializeComponent, so the later overrides and handlers
        ' that branch on bTipIzvest see the chosen value.
        OdrediTipIzvestaj(wTipIzv)

        'This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' Only the exact codes "PER", "DET" and "PLAN" select a specific variant. Any other value,
    ''' including an empty string, falls through to Maticen.
    ''' </summary>
    Private Sub OdrediTipIzvestaj(ByVal wTipIzvest As String)

        If wTipIzvest = "PER" Then
            bTipIzvest = TipIzvest.Periodicen
        ElseIf wTipIzvest = "DET" Then
            bTipIzvest = TipIzvest.Detalen
        ElseIf wTipIzvest = "PLAN" Then
            bTipIzvest = TipIzvest.Plan
        Else
            bTipIzvest = TipIzvest.Maticen
        End If


    End Sub


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("m-rutiplan", 600, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)


        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1F)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblSifra_Pat, txtSifra_Pat, lblImePat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("g-patnici"), 6, lblGPat, txtGrPat, lblImeGPat, 10)

        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        ' Plan asks for a single validity date, so it gets no to-date field, and IzvrsiPrikaz
        ' passes only txtDatOd.Value for it.
        If bTipIzvest <> TipIzvest.Plan Then
            DodPoleMeDesnoTxt(1, 8, lblDatDo, txtDatDo)
        End If

        ' Maticen starts two years before today and ticks chSiteDatumi by default. While that box
        ' stays ticked, IzvrsiPrikaz sends empty date strings instead of the chosen range.
        If bTipIzvest = TipIzvest.Maticen Then
            lblDatOd.Text = resTek.GetStrRob("poc-vaznost-od-do")
            lblDatOd.Height += 20
            txtDatOd.Value = Date.Today.AddYears(-2)
            DodPoleMe("prazen", 10, lblChSiteDatumi, chSiteDatumi)
            chSiteDatumi.Checked = True
            DodPoleMe("m-denodnedela", 3, lblDenOdNedela, txtDenOdNedela, lblDodDenOdNedela, "m-doddennedela")

        ElseIf bTipIzvest = TipIzvest.Plan Then
            lblDatOd.Text = resTek.GetStrRob("vaznost-na")
            txtDatOd.Value = Date.Today
            DodPoleMe("m-denodnedela", 3, lblDenOdNedela, txtDenOdNedela, lblDodDenOdNedela, "m-doddennedela")

        ElseIf bTipIzvest = TipIzvest.Detalen Then
            DodPoleMe("m-denodnedela", 3, lblDenOdNedela, txtDenOdNedela, lblDodDenOdNedela, "m-doddennedela")
        End If

        ' The Pod1 field and its checkbox appear only in Detalen and Periodicen. The checkbox
        ' becomes the wShowDetPoset flag in IzvrsiPrikaz.
        If bTipIzvest = TipIzvest.Detalen OrElse bTipIzvest = TipIzvest.Periodicen Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        End If

        ' Only Periodicen gets the values checkbox, currency and rate inputs. Its rate is the only
        ' one IzvrsiPrikaz passes on.
        If bTipIzvest = TipIzvest.Periodicen Then
            DodPoleMe("", 15, lblChSoVrednosti, ChSoVrednosti)
            DodPoleOpisMe("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 8)
            lblImeVal.AutoSize = False
            DodPoleMe("m-kurs", 6, lblKurs, txtKurs)
        End If

        If bTipIzvest = TipIzvest.Detalen Then
            DodPoleMe("", 15, lblChRazlProdMest, ChRazlProdMest)
            DodPoleMe("poseteni", 2, lblPoseteni, txtPoseteni, lblOpisPoseteni, "p-dane_site")
        ElseIf bTipIzvest = TipIzvest.Plan Then
            DodPoleMe("", 15, lblKompaktno, ChKompaktno)
            ChKompaktno.Text = resTek.GetStrRob("kompakten-pregled")
        End If


        ZavrsiNovBezGroup()


        ' The grouping choice applies only to Periodicen: optDatum sends "D", and any other choice
        ' sends "S".
        If bTipIzvest = TipIzvest.Periodicen Then
            NovGroupRadio(groupGrpBy, pnlLev, "p-grp_po")
            DodPoleRadio("datum", optDatum)
            DodPoleRadio("m-patnik", optPatnik)
            ZavrsiGroupRadio(190)
        End If


    End Sub

    ''' <summary>
    ''' Captions and defaults are set for every control, not only those laid out for the current
    ''' variant. The panel is widened by 90 first, because the form width is then taken from it plus
    ''' 15.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra_Pat
        optDatum.Checked = True
        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chSiteDatumi.Text = resTek.GetStrRob("p-check")
        ChRazlProdMest.Text = resTek.GetStrRob("p-razlprodmest")
        Me.txtPoseteni.Text = "S"
        ChSoVrednosti.Text = resTek.GetStrRob("p-vrednosti")

        ChKompaktno.Checked = True

        If bTipIzvest = TipIzvest.Plan Then
            btnEkran.Checked = True
        ElseIf bTipIzvest = TipIzvest.Periodicen Or bTipIzvest = TipIzvest.Detalen Then
            groupGrpBy.Left += 240
        End If

        pnlLev.Width += 90

        Me.Width = pnlLev.Width + 15


    End Sub

    ''' <summary>
    ''' Focus returns to the traveler code field after each confirmation.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtSifra_Pat
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    ''' <summary>
    ''' wSoTurist is always True, so each checkbox test below turns a ticked box into DaNe.Da and an
    ''' unticked one into DaNe.Ne.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim wSoTurist, wSoVrednosti As Boolean
        Dim wDatOd, wDatDo As String
        Dim wShowDetPoset As DaNe
        Dim wKurs As Decimal
        Dim wPrikaziRekap As DaNe = DaNe.Ne

        wSoTurist = True
        wShowDetPoset = DaNe.Ne
        wKurs = 0
        Dim wGrpPat As String = "S"
        If optDatum.Checked Then wGrpPat = "D"

        If chKPod1.Checked = wSoTurist Then wShowDetPoset = DaNe.Da
        If ChSoVrednosti.Checked = wSoTurist Then wPrikaziRekap = DaNe.Da

        ' wDatOd and wDatDo feed only the Maticen call. The other variants read txtDatOd and
        ' txtDatDo directly.
        If Me.chSiteDatumi.CheckState = CheckState.Unchecked Then
            wDatOd = txtDatOd.Value
            wDatDo = txtDatDo.Value
        Else
            wDatOd = ""
            wDatDo = ""
        End If

        ' The trimmed rate text is converted with Konv.ObjVoDec. Only the Periodicen call uses the
        ' result.
        wKurs = Konv.ObjVoDec(txtKurs.Text.Trim)

        If bTipIzvest = TipIzvest.Detalen Then
            IzvMatic.DetalPosetaPoRuti(KadeIzv,
                txtSifra_Pat.Text, txtGrPat.Text, txtDatOd.Text, txtDatDo.Text, txtPod1.Text.Trim, wShowDetPoset,
                ChRazlProdMest.Checked, txtDenOdNedela.Text.Trim, txtPoseteni.Text)
        ElseIf bTipIzvest = TipIzvest.Periodicen Then
            IzvMatic.PeriodPosetaPoRuti(KadeIzv, txtSifra_Pat.Text, txtGrPat.Text, txtDatOd.Text, txtDatDo.Text, wGrpPat, txtPod1.Text.Trim, wShowDetPoset, wPrikaziRekap, wKurs)
        ElseIf bTipIzvest = TipIzvest.Plan Then
            IzvMatic.PreglRutiPlanZaPatnik(KadeIzv, txtSifra_Pat.Text, txtGrPat.Text, txtDatOd.Value, txtDenOdNedela.Text.Trim, ChKompaktno.Checked)
        Else
            IzvMatic.PreglRutiZaPatnik(KadeIzv, txtSifra_Pat.Text, txtGrPat.Text, wDatOd, wDatDo, txtDenOdNedela.Text.Trim)
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim wSt() As String = {"a-rutiplan", "", "a-rutizadatum", "h-F8p", "h-F12"}
        Return wSt
    End Function

    ''' <summary>
    ''' The traveler code and group code are mutually exclusive. Whichever field is validated last
    ''' with non-empty text clears the other, and leaving a field empty clears nothing.
    ''' </summary>
    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        If txtSifra_Pat.Text <> "" Then txtGrPat.Text = ""
    End Sub

    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then txtSifra_Pat.Text = ""
    End Sub


    ''' <summary>
    ''' The rate is looked up for today's date. A zero result leaves txtKurs holding its previous
    ''' text, whether that was typed by hand or filled earlier.
    ''' </summary>
    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        If txtSifVal.Text.Trim <> "" Then
            Dim wVal As String = txtSifVal.Text
            Dim wDatum As Date = Date.Today
            Dim wKurs As Decimal
            Dim wDod1 As Decimal = 0
            Dim wDod2 As Decimal = 0
            Dim wDod3 As Decimal = 0

            wKurs = BazaKrsVaznost.DajKursZaDatum(wVal, wDatum, wDod1, wDod2, wDod3)
            If wKurs <> 0 Then
                txtKurs.Text = wKurs.ToString
            End If

        End If
    End Sub
End Class
