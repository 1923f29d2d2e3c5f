''' <summary>
''' Prints one chosen document in one of up to ten layouts. The user picks a layout radio button and
''' enters org unit, document code and document number, and IzvrsiPrikaz turns the checked radio
''' into a layout string from "1" to "10". With btnEkran checked, the request goes to
''' IzvCD.PecSpecDok with KadeIzv; otherwise it goes to IzvMater.DevFraITI with the fixed first
''' argument "E". DrugoLoad checks btnEkran and hides the print and XLS buttons, so the IzvCD path
''' is the default. Pressing F12 in a document number box fills it from UnvPreglBrDok.PreglBrDok
''' once org unit and document code are filled in.
''' </summary>
Public Class PodgPecSpecDok

    '''''''''''''''''
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        Dim fontMnogGolemNum As New Font(TekProm.fontTekNum, 10)
        Dim fontMnogGolemTxt As New Font(TekProm.fontTek, 10)
        fontMnogGolemNum.Dispose()
        fontMnogGolemTxt.Dispose()

        '--- Opsta postavka ---
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '--- levo --- 
        NovContainer(pnlLev)

        NovGroupRadio(grboxFaktura, pnlLev, "prazen")
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 1", optTreb)
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 2", chPLT)
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 3", optSmetka)
        ' Layout 1 is preselected, so a show without touching the radios yields izgled "1".
        optTreb.Checked = True
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 4", optTovList)
        ' Layouts 5 and 6 are added to the group only when ItiDali is not "D" or the current user
        ' passes SpecGlavenUser.
        If TekParam.ItiDali <> "D" OrElse Korisnik.SpecGlavenUser() Then
            DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 5", optPackListITI)
            DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 6", optIzgled6)
        End If
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 7", optIzgled7)
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 8", optIzgled8)
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 9", optIzgled9)
        DodPoleRadio(EkranOpst.PrefixNeKod & "Izgled 10", optIzgled10)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
        ZavrsiNovBezGroup()

        '--- desno ---
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        btnEkran.Checked = True
        btnPreview.Visible = True
        btnPrint.Visible = False
        btnXLS.Visible = False

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer      'vo slucaj da sakame posebno
        Return 570
    End Function


    Protected Overrides Sub IzvrsiPrikaz()

        Dim IsPecSpecDok As Boolean

        IsPecSpecDok = True

        ' An empty org unit, a blank document code or a blank document number ends the method
        ' without calling any report. Otherwise the values are passed as typed, without trimming.
        If txtOrgEd.Text <> "" Then

            If txtSifraDok.Text.Trim = "" Then Exit Sub
            If txtBrDok.Text.Trim = "" Then Exit Sub
            ' The ElseIf chain takes the first checked option in order; if none is checked, the
            ' default "1" stands.
            Dim izgled As String = "1"
            If optTreb.Checked Then
                izgled = "1"

            ElseIf chPLT.Checked Then

                izgled = "2"

            ElseIf optSmetka.Checked Then
                izgled = "3"
            ElseIf optTovList.Checked Then
                izgled = "4"
            ElseIf optPackListITI.Checked Then
                izgled = "5"
            ElseIf optIzgled6.Checked Then
                izgled = "6"
            ElseIf optIzgled7.Checked Then
                izgled = "7"
            ElseIf optIzgled8.Checked Then
                izgled = "8"
            ElseIf optIzgled9.Checked Then
                izgled = "9"
            ElseIf optIzgled10.Checked Then
                izgled = "10"
            End If


            ' IsPecSpecDok is always True here, so this branch is taken exactly when btnEkran is
            ' checked.
            If btnEkran.Checked = IsPecSpecDok Then
                IzvCD.PecSpecDok(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, izgled)
            Else
                IzvMater.DevFraITI("E", txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, izgled)
            End If
        End If

    End Sub

    ''' <summary>
    ''' F12 does nothing until both org unit and document code are non-blank; both are passed to
    ''' PreglBrDok, and its result replaces the text in the box.
    ''' </summary>
    Private Sub txtBrDok_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBrDok.KeyDown
        If e.KeyCode = Keys.F12 Then
            If txtOrgEd.Text.Trim <> "" Then
                If txtSifraDok.Text.Trim <> "" Then
                    txtBrDok.Text = UnvPreglBrDok.PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' This is the same F12 lookup as for txtBrDok, writing the result into txtBrDokDo.
    ''' </summary>
    Private Sub txtBrDokDo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDokDo.KeyDown
        If e.KeyCode = Keys.F12 Then
            If txtOrgEd.Text.Trim <> "" Then
                If txtSifraDok.Text.Trim <> "" Then
                    txtBrDokDo.Text = UnvPreglBrDok.PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)
                End If
            End If
        End If
    End Sub
End Class
