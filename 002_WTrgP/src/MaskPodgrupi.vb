' Edit form for one BazaPodgrupi record, built on MaskOpst. The constructor reads two parameters,
' creates the controls, binds the record object and then creates the key control that moves
' between records. NacrtajEkran lays out fields according to parameter flags. Data flows in two
' directions: the object's DodeliOdObj event fills every control, and each control's Validated
' handler writes its value back to the object. When TekGrSys is "D", the group is taken from the
' first three characters of the subgroup code and the group combo stays locked.
#Region " Option & Importi "

Option Strict On
Option Explicit On 

#End Region

#Region " MaskPodgrupi "

Partial Public Class MaskPodgrupi : Inherits MaskOpst

#Region " Deklaracija "

    ''' <summary>
    ''' Holds the "sifavtodel" parameter. When it is "D", the order period, safety period and margin
    ''' fields are added, and TocnaVisina returns 550 instead of 420. Any other value, including
    ''' empty, counts as off.
    ''' </summary>
    Private bAvtoDel As String
    ''' <summary>
    ''' Holds the "elim_dod_pole_pgr" parameter. When DM5 is not "D", any value other than "D" adds
    ''' the web subgroup, margin scheme and min/max stock percent fields.
    ''' </summary>
    Private bElimDodPolePgr As String
    ''' <summary>
    ''' One provider is shared by the name boxes and the margin scheme lookup. NacrtajEkran attaches
    ''' it to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event reaches MojaPodgrupa_DodeliOdObj.
    ''' </summary>
    Private WithEvents MojaPodgrupa As BazaPodgrupi

#End Region

#Region " Funkcii pri Novo, Snimi ... "


    ''' <summary>
    ''' All controls except txtSifra are created before InitializeComponent. txtSifra comes last
    ''' because Kluc needs the bound object and the navigation buttons.
    ''' </summary>
    Sub New(ByVal LokObj As BazaPodgrupi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        bAvtoDel = TekParam.ZemiStr("sifavtodel")
        bElimDodPolePgr = TekParam.ZemiStr("elim_dod_pole_pgr")

        txtIme = New StrTextBox(30, "", False, GreskaProv)
        txtIme2 = New StrTextBox(50, "", True, GreskaProv)

        lblSifra = New Label
        lblIme = New Label
        lblIme2 = New Label
        lblPeriodNar = New Label
        lblPeriodSigurn = New Label
        txtPeriodNar = New NumTextBox(True)
        txtPeriodSigurn = New NumTextBox(True)


        lblMarzaMal = New Label
        lblMarzaGol = New Label
        txtMarzaMal = New NumTextBox
        txtMarzaGol = New NumTextBox

        lblPlanskaC = New Label
        txtPlanskaC = New NumTextBox

        lblSifGru = New Label
        lstSifGru = New OpstTugaComboBox("Grupi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        lblSifPodgrWeb = New Label
        lstSifPodgrWeb = New OpstTugaComboBox("PodgrWeb", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        lblGrpMarza = New Label
        lblImeGrpMarza = New Label
        ' The margin scheme code is at most 4 characters and shows its name in lblImeGrpMarza.
        txtGrpMarza = New TugaSifra("GrpMarza", 4, lblImeGrpMarza, GreskaProv, True)

        lblProcMinZal = New Label
        txtProcMinZal = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        lblProcMaxZal = New Label
        txtProcMaxZal = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        lblTekGr = New Label
        lblImeTekGr = New Label
        ' The group code is 3 characters long, matching the prefix cut from the subgroup code in
        ' MojaPodgrupa_DodeliOdObj. No error provider is attached to it.
        txtTekGr = New TugaSifra("Grupi", 3, lblImeTekGr, Nothing)


        grboxOsn = New GroupBox

        InitializeComponent()

        MojaPodgrupa = LokObj
        MojaPodgrupa.ImeTugaSifra = True
        ' This must follow the assignment of MojaPodgrupa, because Kluc is given the object itself
        ' along with the four navigation buttons.
        txtSifra = New Kluc("Podgrupi", 6, MojaPodgrupa, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        ' In group-code mode the group field is added first, so it sits above the subgroup code.
        If TekParam.TekGrSys = "D" Then
            DodPoleOpis("Grupa", 6, lblTekGr, txtTekGr, lblImeTekGr, 20)
            txtTekGr.TekSys = True
        End If

        DodPole(AltIm.NajdiOpcImeMaska("m-SifPodGr"), 6, lblSifra, txtSifra)

        DodPole("Ime", 30, lblIme, txtIme)

        ' With DM5 set to "D", the second name field is left out and the name uses the Unicode
        ' font instead.
        If TekParam.DM5 = "D" Then
            txtIme.Font = TekProm.FontMaskiUnicode
        Else
            DodPole("m-ImePodGr2", 30, lblIme2, txtIme2)
        End If

        DodPole(AltIm.NajdiOpcImeMaska("m-SifGr"), 30, lblSifGru, lstSifGru)


        ' Only one branch runs. The planned price field appears only when bAvtoDel is off and the
        ' form type is MZT. The group combo is hidden only when neither of those conditions holds
        ' and group-code mode is on.
        If bAvtoDel = "D" Then
            DodPole("m-period_nar", 3, lblPeriodNar, txtPeriodNar)
            DodPole("m-period_sigurn", 3, lblPeriodSigurn, txtPeriodSigurn)

            DodPole("m-gol-marza", 3, lblMarzaGol, txtMarzaGol)
            DodPole("m-mal-marza", 3, lblMarzaMal, txtMarzaMal)
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.MZT Then
            DodPole("plan-c-kgr", 8, lblPlanskaC, txtPlanskaC)
        ElseIf TekParam.TekGrSys = "D" Then
            lblSifGru.Visible = False
            lstSifGru.Visible = False
        End If

        If TekParam.DM5 = "D" Then
            lstSifGru.Font = TekProm.FontMaskiUnicode
        ElseIf bElimDodPolePgr <> "D" Then
            DodPole("m-podgrweb", 30, lblSifPodgrWeb, lstSifPodgrWeb)
            DodPoleOpis("m-semamarza", 3, lblGrpMarza, txtGrpMarza, lblImeGrpMarza, 10)
            DodPole("proc-minmax-zal", 4, lblProcMinZal, txtProcMinZal)
            ' The max percent box goes on the same row, to the right of the min percent box, and
            ' shares lblProcMinZal as its label.
            DodPoleDesnoTxt(1, 4, lblProcMinZal, txtProcMaxZal)
        End If


        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' With "L", the three text fonts switch to fontTekNum, and each control keeps its current
        ' size.
        If TekParam.P_KirLatGrupi = "L" Then
            txtIme.Font = New Font(TekProm.fontTekNum, txtIme.Font.Size)
            txtIme2.Font = New Font(TekProm.fontTekNum, txtIme2.Font.Size)
            lstSifGru.Font = New Font(TekProm.fontTekNum, lstSifGru.Font.Size)
        End If
        DefKontrola()
    End Sub

    ''' <summary>
    ''' In group-code mode focus starts on the group field. Otherwise it starts on the code field
    ''' only when that field is visible and enabled; if neither holds, focus is left as it is.
    ''' </summary>
    Private Sub DefKontrola()

        If TekParam.TekGrSys = "D" Then
            Me.ActiveControl = txtTekGr
        ElseIf txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub

    ''' <summary>
    ''' The extra rows added when bAvtoDel is "D" need the taller form.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        If bAvtoDel = "D" Then
            Return 550
        Else
            Return 420
        End If

    End Function

    ''' <summary>
    ''' The object is reset first, and then the controls are refilled from it by calling the handler
    ''' directly, so the screen matches the cleared record.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojaPodgrupa.Odnovo()
        MojaPodgrupa_DodeliOdObj()
        DefKontrola()
    End Sub

#End Region

#Region " Funkcii za Eventovite od formata "

    ''' <summary>
    ''' Example for a new record in group-code mode: code "012345" sets Sifra_Gru to "012" and looks
    ''' up that group's name. Codes shorter than 3 characters leave the group unchanged. When
    ''' editing with group "015" and code "012345", the group field is reset to "012".
    ''' </summary>
    Private Sub MojaPodgrupa_DodeliOdObj() Handles MojaPodgrupa.DodeliOdObj
        With MojaPodgrupa

            txtSifra.Text = .Sifra_Podg
            txtIme.Text = .ImePodGr
            txtIme2.Text = .ImePodGr2
            If TekParam.TekGrSys = "D" Then
                If .SostObj = SostDataObj.DefiniranNov Then
                    If txtSifra.Text.Trim.Length >= 3 Then
                        .Sifra_Gru = txtSifra.Text.Trim.Substring(0, 3)
                        .ImeGrupa = BazaGrupi.ImeDaj(.Sifra_Gru)
                    End If
                ElseIf .SostObj = SostDataObj.DefiniranOdBaza Then ' kaj edit
                    If txtTekGr.Text.Trim <> "" Then
                        If Not txtSifra.Text.StartsWith(txtTekGr.Text.Trim) Then
                            txtTekGr.Text = txtSifra.Text.Substring(0, 3).Trim()
                            lblImeTekGr.Text = BazaGrupi.ImeDaj(txtTekGr.Text)

                        End If
                    End If
                End If
                ' The combo is locked in group-code mode because the group comes from the code.
                ' The Enter and Click handlers lock it again.
                lstSifGru.Enabled = False
            End If

            lstSifGru.NajdiPrikazi(.Sifra_Gru, .ImeGrupa)

            lstSifPodgrWeb.NajdiPrikazi(.Sifra_PodgrWeb, .ImePodgrWeb)

            txtPeriodNar.Text = .PeriodNar.ToString
            txtPeriodSigurn.Text = .PeriodSigurn.ToString
            txtMarzaGol.Text = .MarzaGol.ToString
            txtMarzaMal.Text = .MarzaMal.ToString
            txtPlanskaC.Text = .Planska_Cena.ToString
            txtProcMinZal.Text = .ProcMinZal.ToString
            txtProcMaxZal.Text = .ProcMaxZal.ToString
            ' A scheme code of zero is shown as an empty box rather than "0".
            If .GrpMarza <> 0 Then
                txtGrpMarza.Text = .GrpMarza.ToString
            Else
                txtGrpMarza.Text = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each Validated handler copies its control's text back into the object when focus leaves, so
    ''' the object holds only values that have been committed.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtIme.Validated
        MojaPodgrupa.ImePodGr = txtIme.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtIme2.Validated

        MojaPodgrupa.ImePodGr2 = txtIme2.Text
    End Sub

    Private Sub txtPeriodNar_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtPeriodNar.Validated

        ' Periods are converted to integers, while prices, margins and percents are converted to
        ' decimals.
        MojaPodgrupa.PeriodNar = Konv.TxtVoInt(txtPeriodNar.Text)
    End Sub

    Private Sub txtPlanskaC_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtPlanskaC.Validated


        MojaPodgrupa.Planska_Cena = Konv.TxtVoDec(txtPlanskaC.Text)
    End Sub

    Private Sub txtPeriodSigurn_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtPeriodSigurn.Validated

        MojaPodgrupa.PeriodSigurn = Konv.TxtVoInt(txtPeriodSigurn.Text)
    End Sub

    Private Sub txtMarzaMal_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtMarzaMal.Validated

        MojaPodgrupa.MarzaMal = Konv.ObjVoDec(txtMarzaMal.Text)
    End Sub

    Private Sub txtMarzaGol_Validated(ByVal sender As Object, ByVal e As _
            System.EventArgs) Handles txtMarzaGol.Validated

        MojaPodgrupa.MarzaGol = Konv.ObjVoDec(txtMarzaGol.Text)
    End Sub

    Private Sub txtProcMinZal_Validated(ByVal sender As Object, ByVal e As _
    System.EventArgs) Handles txtProcMinZal.Validated

        MojaPodgrupa.ProcMinZal = Konv.ObjVoDec(txtProcMinZal.Text)
    End Sub

    Private Sub txtProcMaxZal_Validated(ByVal sender As Object, ByVal e As _
    System.EventArgs) Handles txtProcMaxZal.Validated

        MojaPodgrupa.ProcMaxZal = Konv.ObjVoDec(txtProcMaxZal.Text)
    End Sub


#End Region

#Region " Ostanato "

    Protected Overrides Function DefMeniLevo() As String()

        ' This is the default side menu. DM5 "D" replaces the whole list rather than adding to it.
        DefMeniLevo = New String() {"a-pregpgr", "a-grupi", "a-pregpgr"}

        If TekParam.DM5 = "D" Then
            DefMeniLevo = New String() {"a-podgr", "a-grupi", "a-podoblast", "a-oblast", "a-asortiman", "-", "a-drgpodel", "a-drgpodel1", "-", "a-layoutunit"}
        End If
    End Function


    Private Sub lstSifGru_Validated(ByVal sender As Object, ByVal e As _
    System.EventArgs) Handles lstSifGru.Validated

        ' The object stores the code of the selected item; the name is not stored here.
        MojaPodgrupa.Sifra_Gru = lstSifGru.SelektiranaSifra()
    End Sub

    Private Sub lstSifGru_Enter(ByVal sender As Object, ByVal e As _
    System.EventArgs) Handles lstSifGru.Enter
        ' Entering the combo in group-code mode disables it, so its value cannot be changed there.
        If TekParam.TekGrSys = "D" Then lstSifGru.Enabled = False
    End Sub

    Private Sub lstSifPodgrWeb_Validated(ByVal sender As Object, ByVal e As _
        System.EventArgs) Handles lstSifPodgrWeb.Validated

        MojaPodgrupa.Sifra_PodgrWeb = lstSifPodgrWeb.SelektiranaSifra()
    End Sub

    Private Sub txtGrpMarza_Validated(ByVal sender As Object, ByVal e As _
    System.EventArgs) Handles txtGrpMarza.Validated

        MojaPodgrupa.GrpMarza = Konv.TxtVoInt(txtGrpMarza.Text)
    End Sub

    Private Sub txtTekGr_Validated(ByVal sender As Object, ByVal e As _
    System.EventArgs) Handles txtTekGr.Validated

        ' The typed group is passed to the key control. Any exception raised while setting it is
        ' ignored, and the group field keeps its text.
        Try
            txtSifra.TekSysParam = txtTekGr.Text
        Catch ex As Exception

        End Try


    End Sub

    Private Sub lstSifGru_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifGru.Click
        ' A click is handled the same way as Enter, so a mouse selection cannot change the group
        ' in group-code mode.
        If TekParam.TekGrSys = "D" Then lstSifGru.Enabled = False
    End Sub
#End Region


End Class

#End Region
