' Builds the parameter screen for the service and production reports and runs the chosen report
' when the user asks for the display. The value held in sKojIzv selects among three kinds:
' "PREGL", "KART" and "TROS". NacrtajEkran uses it to decide which fields appear and where, and
' IzvrsiPrikaz uses it to pick the report call. KojIzv therefore has to hold the wanted kind
' before the screen is drawn. DrugoLoad sets the default values, and IzvrsiPrikaz turns the
' checkboxes, dates and radio buttons into the arguments for IzvProizvodstvo.
Imports System.Windows.Forms
Imports System.Windows.Forms.TabControl
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Windows.Forms.Form
Imports System.Text.RegularExpressions

Public Class PodgPreglServis
    Inherits PodgOpst
    '****************************************
    ' Subclass:            PodgPreglServis
    ' Namena:              Podgotvuvanje na izvestai od Proizvodstvo/Servis
    '****************************************

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' When this setting is "D", the screen adds the finished-but-not-closed checkbox for PREGL and
    ''' a second worker field for every kind.
    ''' </summary>
    Private RabN_Vreminja As String = TekParam.ZemiStr("rabn_vreminja").Trim
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Private DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Private DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Private DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")
    Private DefProizTipdProizv2 As Integer = TekParam.ZemiInt("proiz_tipd_proizv2")
    Private bServisKlima As String = TekParam.ZemiStr("Servis_Klima")

    ''' <summary>
    ''' Report kind, set through KojIzv; any value other than the three kinds draws the common
    ''' fields only, and IzvrsiPrikaz then calls nothing.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String, ByVal wRasireno As Boolean)
        MyBase.New("", AktMoznost, True)
        '
        'Required by the Windows Form Designer
        '
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The name differs for each user and report kind, so a user named U1 viewing "KART" gets
        ' "U1KARTPreglServis".
        ImeInterno = ImeNaUserot & sKojIzv & "PreglServis"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        'Kreiranje na delovite od stranicata
        OpstiPodatociForma("meni-art", 550, _
                           TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '************lev del od stranicata***********
        NovContainer(pnlLev)
        'Pocetok na metod so delovi vo group
        NovBezGroup()
        NadoluTekMe(1 / 100)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' TROS places the article field on the right panel instead, so here it is skipped for TROS
        ' only.
        If sKojIzv <> "TROS" Then
            DodPoleOpisMe("p-art", 7, lblArt, txtArt, lblImeArt, 15)
        End If
        If sKojIzv = "KART" Then
            DodPoleMe("p-serbr", 15, lblSerBr, txtSerBr)
            txtSerBr.Font = New System.Drawing.Font(TekProm.fontTekLat, 10, System.Drawing.FontStyle.Regular)
        End If
        DodPoleMe("m-dat-otv", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ' The open, closed and finished-not-closed status filters exist on screen only for PREGL,
        ' the only kind whose report call receives them.
        If sKojIzv = "PREGL" Then
            DodPoleMe("prazen", 15, lblOtvoreni, chOtvoreni)
            If RabN_Vreminja = "D" Then
                DodPoleMe("prazen", 15, lblZavrseniNezatv, chZavrseniNezatv)
            End If
            DodPoleMe("prazen", 15, lblZatvoreni, chZatvoreni)
        End If
        DodPoleMe("prazen", 15, lblPodGarancija, chPodGarancija)
        DodPoleMe("prazen", 15, lblDrugi, chDrugi)

        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 15)
        NadoluTekMe(1)
        DodPoleOpisMe("rabotnik", 6, lblRabotnik, txtRabotnik, lblImeRabotnik, 15)
        If RabN_Vreminja = "D" Then
            DodPoleOpisMe("servisiral", 4, lblRabotnik2, txtRabotnik2, lblImeRabotnik2, 15)
        End If

        ' The specification checkbox is shown for TROS and KART, and TROS gets an extra step down
        ' first to space it from the worker fields.
        If sKojIzv = "TROS" Or sKojIzv = "KART" Then
            If sKojIzv = "TROS" Then
                NadoluTekMe(1)
            End If
            DodPoleMe("prazen", 15, lblSpecif, chSpecif)
            chSpecif.Text = resTek.GetStrRob("p-zb_poart")
        End If

        ZavrsiNovBezGroup()
        '************desen del od stranicata***********
        NovContainer(pnlDesen)
        'Pocetok na metod so delovi vo group
        NovBezGroup()

        If sKojIzv = "TROS" Then
            DodPoleOpisMe("p-art", 7, lblArt, txtArt, lblImeArt, 15)
        End If
        If sKojIzv = "TROS" Or sKojIzv = "KART" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Grupa"), 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        End If


        ZavrsiNovBezGroup()
        ' The radio choice maps to the service type code in IzvrsiPrikaz, and "site" is
        ' preselected so no type filter applies by default.
        NovGroupRadio(grboxAltOpt, pnlDesen, "prazen")
        DodPoleRadio("site", optAltSite)
        DodPoleRadio("montaza", optAltMont)
        DodPoleRadio("demontaza", optAltDeMont)
        DodPoleRadio("p-servis", optAltServis)
        optAltSite.Checked = True
        ZavrsiGroupRadio(200)

        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        ' By default, open, under-guarantee and other orders are included and closed ones are not,
        ' because chZatvoreni is never checked here.
        Me.ActiveControl = txtOrgEd
        btnEkran.Checked = True
        chOtvoreni.Checked = True
        chPodGarancija.Checked = True
        chDrugi.Checked = True
        chDrugi.Text = resTek.GetStrRob("p-drugi")
        chPodGarancija.Text = resTek.GetStrRob("p-pod_garanc")
        chZatvoreni.Text = resTek.GetStrRob("p-zatv")
        chOtvoreni.Text = resTek.GetStrRob("p-otvoreni")
        chZavrseniNezatv.Text = resTek.GetStrRob("zavrseni-nezatv")
        ' Widened by 40 so its longer label text fits.
        chZavrseniNezatv.Width += 40
        txtOd.Value = PrvDatumGod(Now)
        ' This must come after txtOd.Value is set, because changing txtOd fires
        ' txtOd_ValueChanged, which clears chSite; in the reverse order the screen would open with
        ' the date range active.
        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")

        IminjataPostavi()
        txtArt.VoForma = Me
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtKomint.Name = "tKomint"
        txtArt.Name = "tArt"
        txtSerBr.Name = "tSerBr"
        chOtvoreni.Name = "cOtvoreni"
        chZatvoreni.Name = "cZatvoreni"
        chPodGarancija.Name = "cPodGarancija"
        chDrugi.Name = "cDrugi"
        chZavrseniNezatv.Name = "cZavrseniNezatv"
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 580
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd As String = ""
        Dim sDo As String = ""
        Dim iOtvoren As DaNe
        Dim iGarancija As DaNe
        Dim iRekl As DaNe
        Dim iZatvoren As DaNe
        Dim bZavNezat As Boolean

        Dim sServis As String
        iOtvoren = DaNe.Da
        iGarancija = DaNe.Da
        iRekl = DaNe.Da
        iZatvoren = DaNe.Da
        ' When chSite is checked, sOd and sDo stay empty strings and no date range is passed.
        If chSite.Checked = False Then
            sOd = Konv.ObjVoStr(txtOd.Value)
            sDo = Konv.ObjVoStr(txtDo.Value)
        End If
        ' Each status flag starts as Da and becomes Ne only when its checkbox is cleared, so a
        ' checkbox that was never drawn keeps the state DrugoLoad gave it.
        If chOtvoreni.Checked = False Then
            iOtvoren = DaNe.Ne
        End If
        If chZatvoreni.Checked = False Then
            iZatvoren = DaNe.Ne
        End If
        If chPodGarancija.Checked = False Then
            iGarancija = DaNe.Ne
        End If
        If chDrugi.Checked = False Then
            iRekl = DaNe.Ne
        End If
        bZavNezat = chZavrseniNezatv.Checked
        sServis = ""
        ' The radio buttons map to "M", "D" and "S", and "site" leaves sServis empty so every type
        ' is included.
        If optAltMont.Checked Then
            sServis = "M"
        ElseIf optAltDeMont.Checked Then
            sServis = "D"
        ElseIf optAltServis.Checked Then
            sServis = "S"
        End If


        ' Only the PREGL call receives the status flags and bZavNezat; the KART and TROS calls
        ' ignore those flags.
        If sKojIzv = "PREGL" Then
            IzvProizvodstvo.ServisPreglRN(KadeIzv, txtOrgEd.Text, sOd, sDo, _
                txtKomint.Text, iGarancija, iRekl, iOtvoren, iZatvoren, _
               txtRabotnik.Text, txtArt.Text, txtRabotnik2.Text, bZavNezat, sServis, "")

        ElseIf sKojIzv = "KART" Then


            ' KART and TROS use the same call and differ only in the boolean after txtRabotnik2,
            ' which is False for KART and True for TROS. TROS also passes txtSerBr.Text even
            ' though that field is not drawn for it.
            IzvProizvodstvo.ServisKartArt(KadeIzv, txtOrgEd.Text, sOd, sDo, txtArt.Text, _
                txtKomint.Text, iGarancija, iRekl, txtSerBr.Text, txtRabotnik.Text, txtRabotnik2.Text, False, chSpecif.Checked, txtGr.Text.Trim, txtPodg.Text.Trim, sServis)
        ElseIf sKojIzv = "TROS" Then
            IzvProizvodstvo.ServisKartArt(KadeIzv, txtOrgEd.Text, sOd, sDo, txtArt.Text, _
                txtKomint.Text, iGarancija, iRekl, txtSerBr.Text, txtRabotnik.Text, txtRabotnik2.Text, True, chSpecif.Checked, txtGr.Text.Trim, txtPodg.Text.Trim, sServis)
        End If

    End Sub

    ''' <summary>
    ''' Editing either date clears the "all dates" checkbox, so the range the user entered is the
    ''' one applied.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", _
            "a-servis_rn_priem", _
            "a-servis_rn_zatv", _
            "a-servis_rn_pecat", _
            "a-servis_rn_pregl", _
            "a-servis_rn_kartica", _
            "a-potr-servis"}
    End Function
    Private Sub chZavrseniNezatv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chZavrseniNezatv.CheckedChanged
        ' Hiding the open and closed checkboxes leaves their Checked values unchanged, and
        ' IzvrsiPrikaz still reads those values while finished-not-closed is selected.
        chZatvoreni.Visible = Not chZavrseniNezatv.Checked()
        chOtvoreni.Visible = Not chZavrseniNezatv.Checked()
    End Sub
End Class
