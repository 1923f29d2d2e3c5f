''' <summary>
''' A report-parameter form that collects an organizational unit or unit group, a date range and
''' option checkboxes, then calls one IzvMater report routine from IzvrsiPrikaz. The mode held in
''' sKojIzv (set through KojIzvDistr) decides both the layout built in NacrtajEkran and which
''' routine runs. Mode "O" gives the distributor layout: the group field, F4/F5 menu labels and
''' optional checkboxes. Any other mode gives the periodic warehouse layout, with a single
''' starting-state checkbox. KojaFirma and IzvDistrUNI are read once when the form is created and
''' further decide which checkboxes appear and which distributor routine is called.
''' </summary>
Public Class PodgIzvDistr

    ''' <summary>
    ''' Compared against "ZLEB": that value adds the summary checkbox and sends the report to
    ''' IzvDistr instead of IzvDistrZV.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' Any value other than "D" makes the GotPoPresm checkbox visible and pre-checked.
    ''' </summary>
    Private IzvDistrUNI As String = TekParam.ZemiStr("IzvDistr_UNI")

    ''' <summary>
    ''' Only "O" selects the distributor mode; any other value, including Nothing, selects the
    ''' warehouse mode.
    ''' </summary>
    Private sKojIzv As String

    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "O" Then
            Return "IZVE[TAJ ZA DISTRIBUTER"
        Else
            Return "PERIODI^EN IZVE[TAJ ZA MAGACIN"
        End If
    End Function

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1F)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        If sKojIzv = "O" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date goes to the right of the start date and shares the lblOd label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        If sKojIzv = "O" Then
            If IzvDistrUNI <> "D" Then DodPoleMe("prazen", 15, lblGotPoPresm, chGotPoPresm)
            If KojaFirma = "ZLEB" Then DodPoleMe("prazen", 10, lblZbiren, chZbiren)

            Dim S As String = MeniAktSite.MeniMapIme("a-dd-fispr-dis")
            DodLabelaMe(PrefixNeKod & S, lblVnesIspr)

            S = MeniAktSite.MeniMapIme("a-findok")
            DodLabelaMe(PrefixNeKod & S, lblVnesUplata)
            ' The prefixes advertise the F4 and F5 keys handled in Jas_KeyDown.
            lblVnesIspr.Text = "F4: " & lblVnesIspr.Text
            lblVnesUplata.Text = "F5: " & lblVnesUplata.Text
        Else
            DodPoleMe("prazen", 18, lblPrikPrSost, chPrikPrSost)
        End If
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Both dates default to today, so an untouched form covers a single day.
        txtOd.Value = Date.Today
        txtDo.Value = Date.Today
        chZbiren.Text = resTek.GetStrRob("p-zbirno")
        chPrikPrSost.Text = resTek.GetStrRob("p-poc_sost")
        chGotPoPresm.Text = resTek.GetStrRob("got-po-presm")
        If IzvDistrUNI <> "D" Then chGotPoPresm.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1.0F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const Da = True
        Dim D1 As String
        Dim D2 As String
        Dim Zbiren As DaNe = DaNe.Ne
        Dim PrikPrSost As DaNe = DaNe.Ne
        Dim GranaDeloven As String = ""
        Dim GotPoPresm As DaNe = DaNe.Da

        ' Dates are filled in only while chSite is unchecked; otherwise D1 and D2 stay Nothing
        ' when passed on.
        If Me.chSite.CheckState = CheckState.Unchecked Then
            D1 = Convert.ToString(txtOd.Value)
            D2 = Convert.ToString(txtDo.Value)
        End If
        If Me.chZbiren.Checked = Da Then
            Zbiren = DaNe.Da
        End If
        If Me.chPrikPrSost.Checked = Da Then
            PrikPrSost = DaNe.Da
        End If
        If chGotPoPresm.Checked = False Then
            GotPoPresm = DaNe.Ne
        End If
        ' A single unit takes precedence over a group. A group is expanded with DajNizaOrgEd only
        ' when Podigni succeeds; a failed lookup leaves GranaDeloven empty.
        If Me.txtOrgEd.Text <> "" Then
            GranaDeloven = Me.txtOrgEd.Text
        Else
            If Me.txtGOrgEd.Text <> "" Then
                Dim GrOrg As BazaGrOrg
                Dim G As Greski
                GrOrg = New BazaGrOrg
                If GrOrg.Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, G) = Da Then
                    GranaDeloven = GrOrg.DajNizaOrgEd
                End If
            End If
        End If
        If sKojIzv = "O" Then
            If KojaFirma <> "ZLEB" Then
                IzvMater.IzvDistrZV(Me.KadeIzv, GranaDeloven, D1, D2, Me.txtGOrgEd.Text)
            Else
                ' The GotPoPresm choice reaches IzvDistr through a shared IzvMater field as "D" or
                ' "N", so it is set before the call.
                IzvMater.sGotPoPresm = Konv.ObjVoStr(IIf(chGotPoPresm.Checked = Da, "D", "N"))
                IzvMater.IzvDistr(Me.KadeIzv, GranaDeloven, D1, D2, Zbiren, Me.txtGOrgEd.Text, IzvDistrUNI)
            End If
        Else
            ' The warehouse report receives the raw unit text, never the group expansion.
            IzvMater.PerIzvMag(Me.KadeIzv, txtOrgEd.Text, D1, D2, PrikPrSost)
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Together with the handler below, this keeps the unit and group filters mutually
        ' exclusive. Whitespace-only input leaves the other field untouched.
        If Me.txtOrgEd.Text.Trim <> "" Then Me.txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Me.txtGOrgEd.Text.Trim <> "" Then Me.txtOrgEd.Text = ""
    End Sub

    Private Sub Jas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only unmodified or Ctrl/Shift presses count; Alt combinations fall through. Handled
        ' stops any further key processing.
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            e.Handled = True
            MeniAktSite.MeniAkt("a-dd-fispr-dis")
        ElseIf e.KeyCode = Keys.F5 AndAlso Not e.Alt Then
            e.Handled = True
            MeniAktSite.MeniAkt("a-skr-findok")
        End If
    End Sub

    Private Sub chZbiren_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chZbiren.CheckedChanged
        Const Da = True
        ' Summary mode hides the group field. Unchecking restores it and also re-shows GotPoPresm
        ' when the setting is not "D".
        If chZbiren.Checked = Da Then
            Me.txtGOrgEd.Visible = False
            Me.lblGOrgEd.Visible = False
            Me.lblGImeOrgEd.Visible = False
        Else
            Me.txtGOrgEd.Visible = True
            Me.lblGOrgEd.Visible = True
            Me.lblGImeOrgEd.Visible = True
            If IzvDistrUNI <> "D" Then chGotPoPresm.Visible = True
        End If
    End Sub


    Public Property KojIzvDistr() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal value As String)
            sKojIzv = value
        End Set
    End Property

    ''' <summary>
    ''' These menu keys match the labels built in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim s(1) As String
        s(0) = "a-dd-fispr-dis"
        s(1) = "a-findok"
        Return s
    End Function
End Class
