' Collects parameters for one of four planning reports and starts it; the variant is picked by the
' code in sKojIzv, read through KojIzv. Every override branches on that code, so it decides which
' fields NacrtajEkran places, which defaults and focus DrugoLoad and NaknPoPotv set, and which
' IzvPlan method IzvrsiPrikaz calls. IzvrsiPrikaz checks the input, turns the list, check box,
' radio buttons and weekday into arguments, and then calls that method. The ValueChanged handlers
' keep the weekday labels next to the date pickers current. In mode P they also keep the two
' order-time pickers tied to the production date.
#Region " CLASS Podgotovi "
Public Class PodgPlanPvoIsporaka
    Inherits PodgOpst
    ''' <summary>
    ''' Mode code; the code tests "I", "P", "PNN" and "NK". Any other value gets the default title
    ''' and falls into the Else branches.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' "I" and any code not listed here share the default title.
    ''' </summary>
    Protected Overloads Overrides Function ImeIzvestaj() As String
        If sKojIzv = "P" Then Return "NALOG ZA PROIZVODSTVO"
        If sKojIzv = "PNN" Then Return "PE^ATEWE NA NEDELNI NARA^KI"
        If sKojIzv = "NK" Then Return "NARA^KA OD KOMERCIJA"
        Return "NALOG ZA ISPORAKA"
    End Function
    Protected Overloads Overrides Function ImeInterno() As String
        ' The mode code goes into the name, so each variant gets its own name for the same user.
        Return ImeNaUserot + sKojIzv + "PlanPvoIsporaka"
    End Function
    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        If sKojIzv = "NK" Then DodPoleOpisMe("p-art", 6, lblArt, txtArt, lblImeArt, 10)

        If sKojIzv = "I" OrElse sKojIzv = "PNN" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 15)
            DodPoleMe("p-dat_pvo", 8, lblOd, txtOd)
            DodPoleOpisMe("p-relac_br", 6, lblReg, txtReg, lblImeReg, 15)
            DodPoleOpisMe("do", 6, lblRegDo, txtRegDo, lblImeRegDo, 15)
            DodPoleMe("prazen", 10, lblBezRelac, chBezRelac)
            If sKojIzv <> "PNN" Then
                DodPoleOpisMe("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
                DodPoleMe("p-isp_br", 2, lblKojaIsp, txtKojaIsp)
            Else
                DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
                DodPoleOpisMe("do", 6, lblKomDo, txtKomDo, lblImeKomDo, 10)
            End If
        Else

            ' The remaining modes show the date with a weekday label. NK leaves out the two
            ' order-time pickers and the location.
            DodPoleOpisMe("p-dat_pvo", 8, lblOd, txtOd, lblOpisOd, 10)
            If sKojIzv <> "NK" Then
                DodPoleOpisMe("p-nar_do", 12, lblDate1, txtDate1, lblOpisDate1, 10)
                DodPoleOpisMe("p-nar_do", 12, lblDate2, txtDate2, lblOpisDate2, 10)
                DodPoleMe("Lokacija", 10, lblLok, txtLok)
            End If
            DodPoleMe("m-dir_distr", 2, lblDirDistr, txtDirDistr, lblDodDirDistr, "m-dod-dane")
        End If

        If sKojIzv = "P" Then DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        If sKojIzv <> "NK" Then DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        ZavrsiNovBezGroup()
        If sKojIzv = "I" Then
            NovGroupRadio(grboxOpt, pnlLev, "prazen")
            DodPoleRadio("m-celosen", optCelosen)
            DodPoleRadio("p-standard", optStandard)
            DodPoleRadio("p-zbirno", optKratok)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01F)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overloads Overrides Sub DrugoLoad()
        If sKojIzv = "I" OrElse sKojIzv = "PNN" Then
            Me.ActiveControl = txtOrgEd
            lblOd.Text = resTek.GetStrRob("datum")
        ElseIf sKojIzv = "NK" Then
            Me.ActiveControl = txtArt
            txtDirDistr.Text = "D"
            lblOpisOd.Text = DajImeDen(txtOd)
        Else
            ' Modes other than I, PNN and NK show the order-time pickers with hour and minute,
            ' because the order window runs across hours.
            Me.ActiveControl = txtOd
            txtDate1.Format = DateTimePickerFormat.Custom
            txtDate1.CustomFormat = "dd.MM.yyyy HH:mm"
            txtDate2.Format = DateTimePickerFormat.Custom
            txtDate2.CustomFormat = "dd.MM.yyyy HH:mm"
            Dim tSpan As TimeSpan = Date.Now.TimeOfDay
            ' After 14:00 the production date moves to tomorrow, and in mode P the txtOd handler
            ' then recomputes both pickers. Otherwise they are set here directly: one day before
            ' txtOd, plus 19 and 23 hours. If txtOd holds the 5th at 00:00, the pickers get the
            ' 4th at 19:00 and the 4th at 23:00.
            If tSpan.TotalHours > 14 Then
                txtOd.Value = DateAdd(DateInterval.Day, 1, Date.Today)
            Else
                txtDate1.Value = DateAdd(DateInterval.Day, -1, txtOd.Value)
                txtDate2.Value = DateAdd(DateInterval.Day, -1, txtOd.Value)
                txtDate1.Value = DateAdd(DateInterval.Hour, 19, txtDate1.Value)
                txtDate2.Value = DateAdd(DateInterval.Hour, 23, txtDate2.Value)
            End If
            lblOpisDate1.Text = DajImeDen(txtDate1)
            lblOpisDate2.Text = DajImeDen(txtDate2)
            lblOpisOd.Text = DajImeDen(txtOd)
        End If
        chBezRelac.Text = resTek.GetStrRob("p-bez_relac")
        ' Defaults are delivery number 1 and the standard report kind, even in modes where these
        ' controls are not placed.
        txtKojaIsp.Text = "1"
        optStandard.Checked = True
        lblRegDo.TextAlign = ContentAlignment.MiddleRight
        lblKomDo.TextAlign = ContentAlignment.MiddleRight
        ' The sort list must be filled before IzvrsiPrikaz reads lstPodr.
        PopolniListi()
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        ' Gives the input controls short fixed Name values, the same in every mode.
        txtOrgEd.Name = "tOrgEd"
        txtLok.Name = "tLok"
        txtKojaIsp.Name = "tKojaIsp"
        txtDirDistr.Name = "tDirDistr"
        txtKom.Name = "tKom"
        txtKomDo.Name = "tKomDo"
        txtArt.Name = "tArt"
        lstPodr.Name = "olbPodr"
        chBezRelac.Name = "cBezRelac"
        optCelosen.Name = "oCelosen"
        optStandard.Name = "oStandard"
        optKratok.Name = "oKratok"
        txtTipNar.Name = "tTipNar"
        txtGr.Name = "tGr"
        txtDob.Name = "tDob"
    End Sub

    'RABOTA SO SOODVETNA LISTA ZA PREBARUVANJE
    Private Sub PopolniListi()
        ' Two sort choices. Index 0 carries code "artikli" and index 1 carries "ime"; IzvrsiPrikaz
        ' treats index 1 as sort by name.
        Dim P As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)

        With P
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))

        End With
        With lstPodr
            .DataSource = P
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overloads Overrides Sub NaknPoPotv()
        ' Focus goes back to the first field of the mode. PNN falls to txtOd here, although
        ' DrugoLoad focuses txtOrgEd for PNN.
        If sKojIzv = "I" Then
            Me.ActiveControl = txtOrgEd
        ElseIf sKojIzv = "NK" Then
            Me.ActiveControl = txtArt
        Else
            Me.ActiveControl = txtOd
        End If
    End Sub
    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function
    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim TocnaDef As Boolean = True, bdoNar As String, intDen, intPodr As Integer
        Dim nedRaz As Podreduvanje = Podreduvanje.PoSifra, DatPvo1Str As String, TipIsp As DaNe, Kakov As KakovReport
        Dim dDo1Str As String, nWeek, nWeek2 As Long, DenIme As String
        bdoNar = Konv.ObjVoStr(txtOd.Value) : intDen = 7 : DatPvo1Str = Konv.ObjVoStr(txtDate1.Value)
        dDo1Str = Konv.ObjVoStr(txtDate2.Value)
        Dim PvoSt As String = Format(txtDate1.Value, "HH:mm"), KomDo As String = Format(txtDate2.Value, "HH:mm")
        ' Both values are hour differences between each order-time picker and the production date.
        ' With txtOd at the 5th 00:00 and txtDate1 at the 4th 19:00, nWeek is 5; with txtDate1 at
        ' the 3rd 19:00 it is 29.
        nWeek = DateDiff(DateInterval.Hour, txtDate1.Value, txtOd.Value, FirstDayOfWeek.Sunday, _
           FirstWeekOfYear.Jan1) : nWeek2 = DateDiff(DateInterval.Hour, txtDate2.Value, txtOd.Value, _
        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) : DenIme = DajImeDen(txtOd)
        TipIsp = DaNe.Ne : Kakov = KakovReport.Standarden

        'KONTROLI na vlezni podatoci
        If sKojIzv = "P" Then
            ' Mode P requires each order time within 24 hours of the production date, either way,
            ' and requires the second time not to be earlier than the first. The first failure
            ' shows its message and stops.
            If nWeek < -24 OrElse nWeek > 24 Then Msg.Por("DatPvoNar1") : Return
            If nWeek2 < -24 OrElse nWeek2 > 24 Then Msg.Por("DatPvoNar2") : Return
            If txtDate2.Value < txtDate1.Value Then Msg.Por("DatNar12") : Return
        ElseIf sKojIzv = "I" Then
            If txtOrgEd.Text = "" Then Msg.Por("VnOrgEd") : Return
        End If
        'PODREDUVANJE
        If sKojIzv <> "NK" Then
            ' The sort follows the item at the top of the visible list, which is also selected. A
            ' TopIndex of 1 gives PoIme; otherwise the PoSifra default stays.
            intPodr = lstPodr.TopIndex : lstPodr.SetSelected(intPodr, True)
            If lstPodr.TopIndex = 1 Then nedRaz = Podreduvanje.PoIme
        End If

        ' TocnaDef is always True, so each test just reads whether the control is checked. With
        ' neither option set, Kakov stays Standarden.
        If chBezRelac.Checked = TocnaDef Then TipIsp = DaNe.Da
        If optCelosen.Checked = TocnaDef Then
            Kakov = KakovReport.Detalen
        ElseIf optKratok.Checked = TocnaDef Then
            Kakov = KakovReport.Skraten
        End If

        ' Monday to Saturday map to 1 to 6; Sunday keeps the 7 set at the start.
        If txtOd.Value.DayOfWeek = DayOfWeek.Monday Then
            intDen = 1
        ElseIf txtOd.Value.DayOfWeek = DayOfWeek.Tuesday Then
            intDen = 2
        ElseIf txtOd.Value.DayOfWeek = DayOfWeek.Wednesday Then
            intDen = 3
        ElseIf txtOd.Value.DayOfWeek = DayOfWeek.Thursday Then
            intDen = 4
        ElseIf txtOd.Value.DayOfWeek = DayOfWeek.Friday Then
            intDen = 5
        ElseIf txtOd.Value.DayOfWeek = DayOfWeek.Saturday Then
            intDen = 6
        End If

        ' IZVRSUVANJE
        If sKojIzv = "I" Then
            IzvPlan.NalogIsporaka(KadeIzv, intDen, bdoNar, txtOrgEd.Text, txtReg.Text, txtRegDo.Text, _
            nedRaz, txtKojaIsp.Text, DenIme, TipIsp, Kakov, txtTipNar.Text, txtDob.Text.Trim)
        ElseIf sKojIzv = "P" Then
            IzvPlan.NalogPvo(KadeIzv, intDen, bdoNar, DatPvo1Str, txtLok.Text, nedRaz, _
            dDo1Str, PvoSt, KomDo, DenIme, txtDirDistr.Text, txtGr.Text)
        ElseIf sKojIzv = "NK" Then
            IzvPlan.NarOdKomerc(KadeIzv, intDen, DenIme, txtDirDistr.Text, txtArt.Text, bdoNar)
        Else
            IzvPlan.PecNedNarac(KadeIzv, intDen, txtOrgEd.Text, txtReg.Text, txtRegDo.Text, nedRaz, _
            DenIme, TipIsp, txtKom.Text, txtKomDo.Text)
        End If
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' In mode P, a new production date resets the order window to the day before at 19:00 and
        ' 23:00 and refreshes all three weekday labels. In NK only the date label is refreshed.
        If sKojIzv = "P" Then
            txtDate1.Value = DateAdd(DateInterval.Day, -1, txtOd.Value)
            txtDate2.Value = DateAdd(DateInterval.Day, -1, txtOd.Value)
            txtDate1.Value = DateAdd(DateInterval.Hour, 19, txtDate1.Value)
            txtDate2.Value = DateAdd(DateInterval.Hour, 23, txtDate2.Value)
            lblOpisOd.Text = DajImeDen(txtOd)
            lblOpisDate1.Text = DajImeDen(txtDate1)
            lblOpisDate2.Text = DajImeDen(txtDate2)
        ElseIf sKojIzv = "NK" Then
            lblOpisOd.Text = DajImeDen(txtOd)
        End If
    End Sub

    ''' <summary>
    ''' The mode code read by every override above.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Protected Overloads Overrides Function DefMeniLevo() As String()
        ' Returns twelve menu keys, P(0) to P(11).
        Dim P(11) As String
        P(0) = ""
        P(1) = "a-nar-skr"
        P(2) = "a-planper"
        P(3) = "a-narac_komerc"
        P(4) = "a-plan_pvo"
        P(5) = "a-plan_isp"
        P(6) = "a-pregl_nednar"
        P(7) = "a-spor_pvo_narac"
        P(8) = "a-naracka_scan"
        P(9) = "h-F8p"
        P(10) = "h-F11"
        P(11) = "h-F12"
        Return P
    End Function

    Private Sub txtDate1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate1.ValueChanged
        ' Keeps the weekday label in line with manual edits as well as the changes made by
        ' txtOd_ValueChanged.
        lblOpisDate1.Text = DajImeDen(txtDate1)
    End Sub

    Private Sub txtDate2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate2.ValueChanged
        ' Same as for txtDate1, for the end of the order window.
        lblOpisDate2.Text = DajImeDen(txtDate2)
    End Sub
End Class
#End Region
