' Lets the user choose which kinds of data to export, an organisational unit or group, a date
' range and optional type filters, then runs one IzvDM5 export routine for each ticked checkbox.
' The TekParam settings are read once per instance, into fields. They decide whether the two
' optional checkboxes appear, which folder is offered by default and which hide flags silent
' export sets. IzvrsiObrabotka fills one ExcelParam and reuses it for every export. Before each
' call it changes only ImeSheet and, through OdrExpImeAkoTreba, the auto-save name. The Validated
' handlers keep txtOrgEd and txtGOrgEd exclusive, and do the same for txtTipDok and txtTipNal.
Partial Public Class ObrExpPodatociDM

    ''' <summary>
    ''' Only the exact value "D" (after Trim) shows the optional checkbox in NacrtajEkran; any other
    ''' value hides it.
    ''' </summary>
    Dim bDaliDevKalk As String = TekParam.ZemiStr("exp_devkalk").Trim
    Dim bDaliRazno As String = TekParam.ZemiStr("exp_razno").Trim
    Dim bExpPath As String = TekParam.ZemiStr("exp_path").Trim
    ''' <summary>
    ''' PadRight(5) gives IzvrsiObrabotka the five characters it reads with Substring, so a short
    ''' value cannot throw. For example, "ND" becomes "ND" plus three spaces. Positions 2 to 4 are
    ''' then spaces, which differ from "N", so their hide flags are switched on.
    ''' </summary>
    Dim bExpSkrijMod As String = TekParam.ZemiStr("exp_skrij_mod").Trim.PadRight(5)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()
    End Sub
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("prazen", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroupRadio(grboxIzv, Me, "export-za")
        DodPoleCheckBox("promet", chDnProm)
        DodPoleCheckBox("priem", chPriemi)
        DodPoleCheckBox("prod_i_izlezi", chProd)
        DodPoleCheckBox("nivel", chNivel)
        DodPoleCheckBox("prenosnici", chPrenosnici)
        ' A hidden optional checkbox is also skipped by CheckUsl, so the select-all button never
        ' ticks it.
        If bDaliDevKalk = "D" Then
            DodPoleCheckBox("devkalk-n", chDevKalk)
        Else
            chDevKalk.Visible = False
        End If
        If bDaliRazno = "D" Then
            DodPoleCheckBox("razno", chRazno)
        Else
            chRazno.Visible = False
        End If
        ZavrsiGroup(250)

        ' The button sits just right of the group box, 30 pixels below its top. It is added
        ' straight to the form's Controls rather than through the container helpers.
        With btnSiteChk
            .Location = New Point(grboxIzv.Left + grboxIzv.Width + 10, grboxIzv.Top + 30)
            .Size = New Size(100, 30)
            .Text = modPrv.resTek.GetStrRob("site")
            .TabStop = False
            .BackColor = Color.LightBlue
        End With
        Me.Controls.Add(btnSiteChk)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrg, 30)
        DodPoleMe("m-datumod", 8, lblDatum_Od, txtDatum_Od)
        DodPoleMe("m-datdo", 8, lblDatum_Do, txtDatum_Do)

        NadoluTekMe(1)
        DodPoleMe("eksport-vo-folder", 22, lblEksportVoFolder, txtEksportVoFolder)
        ' An empty exp_path setting falls back to a fixed folder. The field itself is overwritten,
        ' so this default holds for the rest of the instance.
        If bExpPath = "" Then
            bExpPath = "c:\IbExp\"
        End If
        txtEksportVoFolder.Text = bExpPath
        txtEksportVoFolder.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
        ' When ticked, exports are saved silently under the folder above instead of only being
        ' shown.
        DodPoleMe("eksportiraj", 3, lblMozeEksport, chkMozeEksport)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(2)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        NadoluTekMe(1)
        DodPoleOpisMe("p-org_ed_pren", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)

        NadoluTekMe(1)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        With TekstPoraki
            ' Shortens the message area by 75 pixels.
            .Height = .Height - 75
        End With

        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 515
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        TekstPoraki.Text = ""
        ' One variable serves all the exports below. Flags set before the first export apply to
        ' every sheet, while ImeSheet and AutoSaveAsFileName are set again for each one.
        Dim ExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru
        ' With nothing ticked, only a message appears and nothing is exported; focus still moves
        ' to cmdKraj.
        If chDnProm.Checked = False _
            AndAlso chPriemi.Checked = False _
            AndAlso chProd.Checked = False _
            AndAlso chNivel.Checked = False _
            AndAlso chPrenosnici.Checked = False _
            AndAlso chDevKalk.Checked = False _
            AndAlso chRazno.Checked = False _
            Then
            MsgBox("Izberite barem jednu vrstu podataka za export")
        Else

            ' Defaults for interactive mode. SkrijSumi, SkrijGrupi and SkrijPrazniLinii are only
            ' ever set to True below, never reset here.
            ExcelParam.SkrijNslKolDali = False
            ExcelParam.SkrijNslRepDali = False
            ExcelParam.SkrijRepDali = False
            ExcelParam.ZacuvajVoTisina = False
            ExcelParam.SamoVoExcel = ""

            If chkMozeEksport.Checked = True Then
                ' A missing folder stops the whole run before any export starts. Exit Sub also
                ' skips the focus change at the end.
                If PostoiPath(txtEksportVoFolder.Text.Trim) = False Then
                    MsgBox("Export Folder does not exist - export terminated")
                    Exit Sub
                End If
                ExcelParam.SamoVoExcel = "D"
                ExcelParam.ZacuvajVoTisina = True
                ExcelParam.SkrijRepDali = True

                ' Each character of bExpSkrijMod controls one hide flag. Positions 0, 2, 3 and 4
                ' are on unless they are "N", but position 1 is on only when it is "D".
                If bExpSkrijMod.Substring(0, 1) <> "N" Then
                    ExcelParam.SkrijNslRepDali = True
                End If
                If bExpSkrijMod.Substring(1, 1) = "D" Then
                    ExcelParam.SkrijNslKolDali = True
                End If
                If bExpSkrijMod.Substring(2, 1) <> "N" Then
                    ExcelParam.SkrijSumi = True
                End If
                If bExpSkrijMod.Substring(3, 1) <> "N" Then
                    ExcelParam.SkrijGrupi = True
                End If
                If bExpSkrijMod.Substring(4, 1) <> "N" Then
                    ExcelParam.SkrijPrazniLinii = True
                End If
            End If

            ' Exports run in this fixed order. Each one sets the sheet name first, because
            ' OdrExpImeAkoTreba builds the file name from it.
            If chDnProm.Checked = True Then
                ExcelParam.ImeSheet = "Promet_po_nacplak"
                OdrExpImeAkoTreba(ExcelParam)
                ' The daily-turnover and Nivel exports take no txtTipDok/txtTipNal filters. The
                ' Prenosnici and Razno exports additionally take txtPrOrgEd.
                IzvDM5.ExpPodatociDnNacPlak(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtGOrgEd.Text.Trim)
            End If
            If chPriemi.Checked = True Then
                ExcelParam.ImeSheet = "Prijem"
                OdrExpImeAkoTreba(ExcelParam)
                IzvDM5.ExpPodatociPriemi(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDok.Text.Trim, txtTipNal.Text.Trim, txtGOrgEd.Text.Trim)
            End If
            If chProd.Checked = True Then
                ExcelParam.ImeSheet = "Prodaja_i_Izlazi"
                OdrExpImeAkoTreba(ExcelParam)
                IzvDM5.ExpPodatociProd(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDok.Text.Trim, txtTipNal.Text.Trim, txtGOrgEd.Text.Trim)
            End If
            If chNivel.Checked = True Then
                ExcelParam.ImeSheet = "Nivelacije"
                OdrExpImeAkoTreba(ExcelParam)
                IzvDM5.ExpPodatociNivel(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtGOrgEd.Text.Trim)
            End If
            If chPrenosnici.Checked = True Then
                ExcelParam.ImeSheet = "Medjuskladisnice"
                OdrExpImeAkoTreba(ExcelParam)
                IzvDM5.ExpPrenosnici(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDok.Text.Trim, txtTipNal.Text.Trim, txtGOrgEd.Text.Trim, txtPrOrgEd.Text.Trim)
            End If

            If chDevKalk.Checked = True Then
                ExcelParam.ImeSheet = "Dev_Kalk"
                OdrExpImeAkoTreba(ExcelParam)
                IzvDM5.ExpDevKalk(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDok.Text.Trim, txtTipNal.Text.Trim, txtGOrgEd.Text.Trim)
            End If

            If chRazno.Checked = True Then
                ExcelParam.ImeSheet = "Razno"
                OdrExpImeAkoTreba(ExcelParam)
                IzvDM5.ExpRazno(ExcelParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDok.Text.Trim, txtTipNal.Text.Trim, txtGOrgEd.Text.Trim, txtPrOrgEd.Text.Trim)
            End If

            If chkMozeEksport.Checked = True Then
                ' Shown only after every selected export has been started in silent mode.
                TekstPoraki.Text = modPrv.resTek.GetStrRob("excel-ke-potrae")
            End If
        End If
        Me.ActiveControl = cmdKraj
    End Sub

    Private Function PostoiPath(ByVal wFolder As String) As Boolean
        ' Blank or whitespace-only input returns False. Otherwise a trailing backslash is added,
        ' so "c:\IbExp" is checked as "c:\IbExp\".
        wFolder = wFolder.Trim
        If wFolder = "" Then
            Return False
        End If
        If wFolder.EndsWith("\") = False Then
            wFolder += "\"
        End If
        Return System.IO.Directory.Exists(wFolder)
    End Function


    ''' <summary>
    ''' ByRef lets the file name reach the caller's parameters. The name is cleared first, so when
    ''' silent export is off no path is passed on. Example: folder "c:\IbExp" with sheet "Prijem"
    ''' gives "c:\IbExp\Prijem". The folder text is trimmed first.
    ''' </summary>
    Private Sub OdrExpImeAkoTreba(ByRef wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru)
        Dim wFolder As String = txtEksportVoFolder.Text.Trim
        wExcelParam.AutoSaveAsFileName = ""
        If chkMozeEksport.Checked = False Then
            Exit Sub
        End If
        If wFolder = "" Then
            Exit Sub
        End If
        If wFolder.EndsWith("\") = False Then
            wFolder += "\"
        End If
        wExcelParam.AutoSaveAsFileName = wFolder + wExcelParam.ImeSheet
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, _
               ByVal e As System.EventArgs) _
               Handles txtGOrgEd.Validated
        ' A non-blank group code clears the single unit and its name label. A blank one clears
        ' only the group's name label.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrg.Text = ""
        ElseIf txtGOrgEd.Text.Trim = "" Then
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, _
               ByVal e As System.EventArgs) _
               Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        ElseIf txtOrgEd.Text = "" Then
            lblImeOrg.Text = ""
        End If
    End Sub

    Private Sub txtTipDok_Validated(ByVal sender As Object, _
               ByVal e As System.EventArgs) _
               Handles txtTipDok.Validated
        ' txtTipDok and txtTipNal work as alternatives: filling one clears the other and its name
        ' label.
        If txtTipDok.Text.Trim <> "" Then
            txtTipNal.Text = ""
            lblImeTipNal.Text = ""
        ElseIf txtTipDok.Text = "" Then
            lblImeTipDok.Text = ""
        End If
    End Sub

    Private Sub txtTipNal_Validated(ByVal sender As Object, _
               ByVal e As System.EventArgs) _
               Handles txtTipNal.Validated
        ' Mirrors txtTipDok_Validated with the two fields swapped.
        If txtTipNal.Text.Trim <> "" Then
            txtTipDok.Text = ""
            lblImeTipDok.Text = ""
        ElseIf txtTipNal.Text = "" Then
            lblImeTipNal.Text = ""
        End If
    End Sub

    Private Sub btnSiteChk_Click(ByVal sender As Object, _
               ByVal e As System.EventArgs) _
               Handles btnSiteChk.Click
        ' The state of chDnProm decides the direction of the toggle. If it is ticked, every
        ' visible box is unticked; otherwise every visible box is ticked.
        Dim wNegacija As Boolean = Not (chDnProm.Checked)

        CheckUsl(wNegacija, chDnProm)
        CheckUsl(wNegacija, chPriemi)
        CheckUsl(wNegacija, chProd)
        CheckUsl(wNegacija, chNivel)
        CheckUsl(wNegacija, chPrenosnici)
        CheckUsl(wNegacija, chDevKalk)
        CheckUsl(wNegacija, chRazno)

    End Sub

    ''' <summary>
    ''' Changes only visible checkboxes, so the hidden optional ones keep their current state.
    ''' </summary>
    Private Sub CheckUsl(ByVal wOn As Boolean, ByVal wChkControl As System.Windows.Forms.CheckBox)
        With wChkControl
            If .Visible = True Then
                .Checked = wOn
            End If
        End With
    End Sub

End Class
