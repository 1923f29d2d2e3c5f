' A Windows form for a sales report, built on the PodgOpst base. The form lays out its controls in
' NacrtajEkran and sets their sizes, list contents and defaults in DrugoLoad. IzvrsiPrikaz reads
' the controls, checks the fields that the chosen mode requires and passes everything to
' IzvKomerc.PodgAnPr. The organizational unit comes from one of three mutually exclusive sources:
' a single unit, a group of units, or checked list items, and the Validated handlers keep them
' exclusive. The mode field accepts only "P" or "R", and changing it switches which planning
' fields are shown and starred as required.
Partial Public Class PodgAnPr
    Inherits PodgOpst

#Region "Contr Const"

    ''' <summary>
    ''' The base receives an empty first argument and the option string before the designer controls
    ''' are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

#End Region

    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return "ANALIZA NA PRODA@BA"
    End Function

    Protected Overloads Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot + "IsporSoPren"
    End Function

    ''' <summary>
    ''' Each container opened by NovContainer, NovBezGroup or NovGroup is closed by
    ''' ZavrsiNovBezGroup, ZavrsiGroup or DefContainer before the next one begins.
    ''' </summary>
    Protected Overloads Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        'Kontroli na form

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01F)

        'Org. Ed.

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        'Ili Glavna Org.Ed

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        'Ili Kontroli od List

        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)

        ZavrsiNovBezGroup()

        'Podatoci

        NovGroup(grbox1)

        DodPole("m-datdok", 8, lblDatumOd, txtDatumOd)

        ' lblDatumOd is passed again, so the to-date shares the from-date's label.
        DodPoleDesnoTxt(1, 8, lblDatumOd, txtDatumDo)

        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)

        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        DodPole("p-podr", 11, lblPodr, lstPodr)

        'Zapocetak na isporaka

        DodPole("p-datispor", 8, lblDatumIsporaka, txtDatumIsporaka)

        'Nov

        DodPoleOpis("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)

        DodPoleOpis("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)

        DodPoleOpis("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 19)

        'Koi izvestai

        DodPoleOpis("p-kojizv", 2, lblKojIzv, txtKojIzv, lblImeKojIzv, 15)

        'Denovi na planiranje

        DodPoleOpis("p-interval", 5, lblDenovi, txtDenovi, lblOpisDenovi, 10)

        'Planirana kolicina

        DodPoleOpis("p-plan", 5, lblPlan, txtPlan, lblOpisPlan, 10)

        'Broj na denovi pri izvestaj rata vo planiranje

        DodPole("p-brojdenovi", 5, lblBrojNaDenovi, txtBrojNaDenovi)

        DodLabela("p-zadolz", lblZadolz)

        ZavrsiGroup(410)

        'Desen pannel

        NovContainer(pnlDesen)

        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

        DefContainer()

    End Sub

    ''' <summary>
    ''' Sizes are set before the lists are filled and before grbox1 is positioned, because the
    ''' group's placement depends on the list's final height.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        ' This places grbox1 directly under the 100-pixel unit list, so it must run after the
        ' height is set above.
        grbox1.Top = lstOrgEd.Bottom()
        grbox1.Left -= 10

        With lstTipDokProd
            .Height = 150
            .Width = 200

            .PopolniLista("TipDok")
        End With

        'Deklaracija na kontroli

        lblImeKojIzv.Font = New Font(fontTekNum, 10)
        lblImeKojIzv.Text = "P / R"

        txtKojIzv.Font = New Font(fontTekNum, 10)
        txtKojIzv.TextAlign = HorizontalAlignment.Center
        ' Assigning "P" raises txtKojIzv_TextChanged, which stars the days and plan labels and
        ' hides the number-of-days field.
        txtKojIzv.Text = "P"

        'namesti list za podreduvanje

        PopolniListiPodr()

        Me.grpKadePrikazi.Visible = False
    End Sub

    Protected Overloads Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd

    End Sub

    ''' <summary>
    ''' The order of the two entries matters: IzvrsiPrikaz maps index 0 to PoSifra and index 1 to
    ''' PoIme.
    ''' </summary>
    Private Sub PopolniListiPodr()

        Dim Podreduvanje As New ArrayList

        With Podreduvanje
            .Add(New ArrListBox("[ifra", ""))
            .Add(New ArrListBox("Ime", ""))
        End With

        With lstPodr
            .DataSource = Podreduvanje
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(3)
    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()

        Dim DatumOd, DatumDo, DatumIsp, KoiIzv As String
        Dim Podr As Podreduvanje
        Dim StrOrgEd As String = ""
        Dim TipDokProd As String = ""
        Dim GreskaPod As Greski

        KoiIzv = txtKojIzv.Text
        DatumOd = CStr(txtDatumOd.Value)
        DatumDo = CStr(txtDatumDo.Value)
        ' Only the first ten characters of the delivery date text are kept, while the from and to
        ' dates are passed whole.
        DatumIsp = CStr(txtDatumIsporaka.Value).Substring(0, 10)

        ' The sources are checked in priority order: single unit, then group, then checked list.
        ' If BazaGrOrg.Podigni returns False, StrOrgEd stays "".
        If txtOrgEd.Text <> "" Then
            StrOrgEd = txtOrgEd.Text
        ElseIf txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then

            Dim OrgOd As New BazaGrOrg

            If OrgOd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskaPod) Then StrOrgEd = OrgOd.DajNizaOrgEd

        Else

            StrOrgEd = lstOrgEd.DajCekiraniPoNovo

        End If

        TipDokProd = lstTipDokProd.DajCekiraniPoNovo()

        If lstPodr.SelectedIndex = 0 Then
            Podr = Podreduvanje.PoSifra
        ElseIf lstPodr.SelectedIndex = 1 Then
            Podr = Podreduvanje.PoIme
        End If

        If KoiIzv = "P" Then

            ' In P mode, both the days and plan fields must be non-empty and not "0". For example,
            ' with days "0" and plan "5", only the p-interval label text is listed in the message,
            ' and focus moves to txtDenovi.
            If txtDenovi.Text <> "" And txtDenovi.Text <> "0" And txtPlan.Text <> "" And txtPlan.Text <> "0" Then
                IzvKomerc.PodgAnPr("G", KoiIzv, StrOrgEd, DatumOd, DatumDo, txtArtOd.Text, txtArtDo.Text, Podr, txtKto.Text, txtSifGr.Text, txtSifPodgr.Text, TipDokProd, txtDenovi.Text, txtPlan.Text, txtBrojNaDenovi.Text, DatumIsp)
            Else

                Dim Por As String = ""
                ' Each missing field appends its own line, so a message can name both fields.
                If txtDenovi.Text = "0" Or txtDenovi.Text = "" Then Por = Por & vbNewLine & resTek.GetStrRob("p-interval")
                If txtPlan.Text = "0" Or txtPlan.Text = "" Then Por = Por & vbNewLine & resTek.GetStrRob("p-plan")
                Msg.Por("ZadolzPol", Por)

                Me.ActiveControl = txtDenovi

            End If

        ElseIf KoiIzv = "R" Then

            ' R mode checks only the number-of-days field. The call arguments are the same as in P
            ' mode; only the required-field check differs.
            If txtBrojNaDenovi.Text <> "" And txtBrojNaDenovi.Text <> "0" Then
                IzvKomerc.PodgAnPr("G", KoiIzv, StrOrgEd, DatumOd, DatumDo, txtArtOd.Text, txtArtDo.Text, Podr, txtKto.Text, txtSifGr.Text, txtSifPodgr.Text, TipDokProd, txtDenovi.Text, txtPlan.Text, txtBrojNaDenovi.Text, DatumIsp)
            Else
                Msg.Por("ZadolzPol", vbNewLine & resTek.GetStrRob("p-brojdenovi"))
                Me.ActiveControl = txtBrojNaDenovi
            End If

        End If

    End Sub

    ''' <summary>
    ''' Entering a unit clears the group and unchecks the list. Blanking the field clears only its
    ''' own name label.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        Else
            lblImeOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        Else
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Checking any list item clears both text sources and their name labels.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        If txtKto.Text = "" Then lblImeKto.Text = ""
    End Sub

    ''' <summary>
    ''' Input is upper-cased, so typing "r" becomes "R". Writing the Text back raises this handler
    ''' once more, which runs ObeleziZadolzitelni again with the same letter. Any other input is
    ''' replaced by "P" the same way.
    ''' </summary>
    Private Sub txtKojIzv_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojIzv.TextChanged

        Dim KoiIzv As String

        KoiIzv = txtKojIzv.Text.ToUpper()

        If KoiIzv <> "P" And KoiIzv <> "R" Then
            txtKojIzv.Text = "P"
            txtKojIzv.SelectAll()
            Me.ActiveControl = txtKojIzv
        Else

            If KoiIzv = "P" Then
                ObeleziZadolzitelni("P")
            End If
            If KoiIzv = "R" Then
                ObeleziZadolzitelni("R")
            End If

            txtKojIzv.Text = KoiIzv
            txtKojIzv.SelectAll()

        End If
    End Sub

    ''' <summary>
    ''' ResetLabeli runs first so the label text is restored from resources and the "*" prefix never
    ''' accumulates across mode changes.
    ''' </summary>
    Private Sub ObeleziZadolzitelni(ByVal Koi As String)
        Dim TStr As String
        Dim TJav As String = "*"

        If Koi = "P" Then
            ResetLabeli()
            TStr = lblDenovi.Text
            lblDenovi.Text = TJav & TStr
            TStr = lblPlan.Text
            lblPlan.Text = TJav & TStr
            lblBrojNaDenovi.Visible = False
            txtBrojNaDenovi.Visible = False
        ElseIf Koi = "R" Then
            ResetLabeli()
            TStr = lblBrojNaDenovi.Text
            lblBrojNaDenovi.Text = TJav & TStr
            lblDenovi.Visible = False
            lblPlan.Visible = False
            txtDenovi.Visible = False
            txtPlan.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' This also empties all three planning fields, so switching between P and R discards any
    ''' values already entered.
    ''' </summary>
    Private Sub ResetLabeli()

        lblDenovi.Text = resTek.GetStrRob("p-interval")
        lblPlan.Text = resTek.GetStrRob("p-plan")
        lblBrojNaDenovi.Visible = True
        txtBrojNaDenovi.Visible = True

        lblDenovi.Visible = True
        lblPlan.Visible = True
        txtDenovi.Visible = True
        txtPlan.Visible = True

        txtBrojNaDenovi.Text = ""
        txtDenovi.Text = ""
        txtPlan.Text = ""

        lblBrojNaDenovi.Text = resTek.GetStrRob("p-brojdenovi")

    End Sub

End Class
