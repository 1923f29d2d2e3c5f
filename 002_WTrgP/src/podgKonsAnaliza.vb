''' <summary>
''' Parameter form built on PodgOpst that collects a mode from four radio buttons, either a single
''' code in txtOrgEd or a group code in txtGOrgEd, a date range and chSite. It then calls
''' IzvCD.AnalizaKonsignacija with "G". The two code boxes clear each other when validated, and any
''' date change unticks chSite. IzvrsiPrikaz resolves the codes through VidiKoiOE and stops with a
''' message when neither one yields a value.
''' </summary>
Public Class PodgKonsAnaliza
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub


    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "KonsigIzvCD" ' - на корисникот

    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)

        NovGroupRadio(grboxIzv, pnlLev, "p-prik")
        DodPoleRadio("sumaren-pregled", optSumaren)
        ' Summary is the default option, which matches the "S" that IzvrsiPrikaz falls back to
        ' when no other option is checked.
        optSumaren.Checked = True
        DodPoleRadio("analitika", optAnalitika)
        DodPoleRadio("p-zaliha", optZaliha)
        DodPoleRadio("zal-art-bez-red-zal", optBezRedZal)
        optBezRedZal.Width = optBezRedZal.Width + 60
        ZavrsiGroupRadio(270)


        NovBezGroup()

        DodPoleOpisMe("konsignator", 6, lblOrgEd, txtOrgEd, lblImeOrgEd)
        DodPoleOpisMe("konsignatori-grp", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd)

        NadoluTekMe(0.5)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' Because the group box starts as KONS, the report runs for that group unless the user
        ' types a single code or clears the box.
        txtGOrgEd.Text = "KONS"

        grpKadePrikazi.Visible = False

        btnEkran.Checked = True

        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        txtOd.Value = DatVre.PrvDatumGod(Date.Today)

    End Sub

    Protected Overrides Sub NaknPoPotv()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function


    '******************************************************************************************************************************
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOrgEd As String
        Dim sKoiOe As String

        VidiKoiOE(sOrgEd, sKoiOe)
        ' Both values are empty when no single code was typed and the group box was blank, could
        ' not be loaded, or produced an empty list.
        If sOrgEd = "" And sKoiOe = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If

        ' Maps the options to letters: analitika gives A, p-zaliha gives Z, zal-art-bez-red-zal
        ' gives E, and summary keeps S.
        Dim sTipVoLog As String = "S"
        If optAnalitika.Checked Then
            sTipVoLog = "A"
        ElseIf optZaliha.Checked Then
            sTipVoLog = "Z"
        ElseIf optBezRedZal.Checked Then
            sTipVoLog = "E"
        End If

        IzvCD.AnalizaKonsignacija("G", sTipVoLog, sOrgEd, sKoiOe, chSite.Checked, txtOd.Value, txtDo.Value)
    End Sub


    ''' <summary>
    ''' At most one output is filled. A non-blank single code wins and is returned trimmed with
    ''' KoiOe left empty. Otherwise the group code, loaded as an existing record, supplies KoiOe
    ''' through DajNizaOrgEd and OrgEd stays empty.
    ''' </summary>
    Private Sub VidiKoiOE(ByRef OrgEd As String, ByRef KoiOe As String)
        OrgEd = ""
        KoiOe = ""

        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            KoiOe = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            Dim bgOrgEd As New BazaGrOrg
            With txtGOrgEd
                If bgOrgEd.Podigni(.Text, PodigniOpcii.Postoecki) Then
                    KoiOe = bgOrgEd.DajNizaOrgEd
                End If
            End With
            OrgEd = ""
        End If
    End Sub


    Private Sub txtDatOdDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Any edit to either date unticks chSite, so the box must be ticked again after the range
        ' changes.
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Keeps the two code inputs exclusive: a typed single code wipes the group code and its label,
    ''' and the next handler does the reverse.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        End If
    End Sub
End Class
