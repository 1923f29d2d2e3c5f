''' <summary>
''' A fixed-size login dialog that asks for a user name and password, built entirely in code with
''' its labels taken from resource strings. The constructor creates the controls and calls
''' NacrtajEkran, which first lets NacrtajPrasanja place the labels and fields and then places the
''' buttons, form size and icon. When Zemi.SoDialUp is "D", an extra connection checkbox is shown
''' and the button row and form height grow through ByRef offsets. Validated handlers copy the typed
''' values into ImeNaUserot and Passwordot, which callers read after closing through LoginImeSega
''' and PasswordSega, along with KorValidiran and EksternaKonekcija.
''' </summary>
Public Class KorNajavi
    Inherits System.Windows.Forms.Form

    Private bDefKopce As DaNe = DaNe.Da
    Public Sub New()
        KopceDA = New System.Windows.Forms.Button
        KopceNE = New System.Windows.Forms.Button
        lblPoraka1 = New Label
        lblPoraka2 = New Label
        txtIzbor1 = New WTrgP.OpstTextBox
        txtIzbor2 = New WTrgP.OpstTextBox
        chkEksterna = New WTrgP.OpstCheckBox
        NacrtajEkran()
        ' Escape clicks KopceNE, so closing with Esc goes through the same cancel path and sets
        ' bGotovo.
        Me.CancelButton = KopceNE
        ' Lets the form's KeyUp handler see keys before the focused control does.
        Me.KeyPreview = True
    End Sub

    Private bMozeEsc As Boolean = True
    Private bSirinaPole As Integer = 130
    Private bSirinaPoleChk As Integer = 210
    Private bVisinaPole As Integer = 16
    ''' <summary>
    ''' PremnoguObidi returns True only once bTekObidi is greater than bMaxObidi, which is 6 with
    ''' the default of 5.
    ''' </summary>
    Private bMaxObidi As Integer = 5
    Private bTekObidi As Integer = 0
    Public ReadOnly Property KorValidiran() As Boolean
        Get
            Return bValidiran
        End Get
    End Property
    Public Property EksternaKonekcija() As Boolean
        Get
            ' The checkbox is created in the constructor even when it is never added to the form,
            ' so this getter and setter work in either mode.
            Return chkEksterna.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkEksterna.Checked = Value
        End Set
    End Property
    Private bValidiran As Boolean = False
    ''' <summary>
    ''' Set only by the cancel button; once True, BiloSto_Enter no longer tries to close the dialog
    ''' when focus moves.
    ''' </summary>
    Private bGotovo As Boolean = False
    Private lblPoraka1 As Label
    Private lblPoraka2 As Label
    Private Function ProvValidiran() As Boolean
        bValidiran = True
        Return bValidiran
    End Function
    Private Function PremnoguObidi() As Boolean
        If bTekObidi > bMaxObidi Then
            Return True
        End If
        Return False
    End Function

    Private Sub NacrtajEkran()
        ' OffY is the Y of the button row and ExtraY the client height; NacrtajPrasanja adds 30 to
        ' both in dial-up mode, giving 118 and 158.
        Dim OffY As Integer = 88
        Dim ExtraY As Integer = 128
        ' The picture and the form icon come from the resource set tied to the MsgKraj type, not
        ' from resNorrelor.
        Dim resMsgGreski As New Resources.ResourceManager(GetType(WTrgP.MsgKraj))
        Dim resNorrelor As ResN = ResNasi.ResNorrelorDaj()
        PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        ' Must run before the buttons are placed, because it may move OffY and ExtraY down for the
        ' checkbox row.
        NacrtajPrasanja(resNorrelor, OffY, ExtraY)
        With KopceDA
            .Location = New System.Drawing.Point(74, OffY)
            .Size = New System.Drawing.Size(80, 24)
            .TabIndex = 100
            .Text = resNorrelor.GetStrRob("KopceVORED")
        End With
        With KopceNE
            .Location = New System.Drawing.Point(194, OffY)
            .Size = New System.Drawing.Size(80, 24)
            .TabIndex = 101
            .Text = resNorrelor.GetStrRob("KopceIZLEZ")
        End With
        CausesValidation = False
        PictureBox1.Image = CType(resMsgGreski.GetObject("PictureBox1.Image"), System.Drawing.Bitmap)
        With PictureBox1
            .Location = New System.Drawing.Point(8, 24)
            .Size = New System.Drawing.Size(56, 56)
        End With
        Me.PictureBox1.TabStop = False
        With Me
            .AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            .ClientSize = New System.Drawing.Size(294, ExtraY)
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            .Icon = CType(resMsgGreski.GetObject("$this.Icon"), System.Drawing.Icon)
            .StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            .Text = resNorrelor.GetStrRob("najava-korisnik")
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1, Me.KopceDA, Me.KopceNE, _
                                                                    Me.lblPoraka1, Me.txtIzbor1, Me.lblPoraka2, Me.txtIzbor2})
            ' Same "D" test as in NacrtajPrasanja, so the checkbox is added only when it has also
            ' been laid out.
            If Zemi.SoDialUp = "D" Then
                .Controls.Add(Me.chkEksterna)
            End If
        End With
        Me.ResumeLayout(False)
    End Sub
    Private Sub NacrtajPrasanja(ByVal resNorrelor As ResN, ByRef OffY As Integer, ByRef ExtraY As Integer)
        Dim TekFont As System.Drawing.Font = New System.Drawing.Font(fontTekNum, 10)
        With lblPoraka1
            .Location = New System.Drawing.Point(65, 18)
            .Size = New System.Drawing.Size(75, 16)
            .Font = TekFont
            .Text = resNorrelor.GetStrRob("korisnik")
        End With
        With txtIzbor1
            .Location = New System.Drawing.Point(160, 18)
            .Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
            .TabIndex = 1
            .Font = TekFont
        End With
        With lblPoraka2
            .Location = New System.Drawing.Point(65, 48)
            .Size = New System.Drawing.Size(75, 16)
            .Font = TekFont
            .Text = resNorrelor.GetStrRob("lozinka")
        End With
        With txtIzbor2
            .Location = New System.Drawing.Point(160, 48)
            .Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
            .TabIndex = 2
            .Font = TekFont
            ' Masks the typed password on screen; Text still holds the real characters.
            .PasswordChar = "*"c
        End With

        If Zemi.SoDialUp = "D" Then
            With chkEksterna
                .Location = New System.Drawing.Point(65, 80)
                .Size = New System.Drawing.Size(bSirinaPoleChk, bVisinaPole)
                .Text = resNorrelor.GetStrRob("veke-vosp-konekc")
                .Font = TekFont
                .TabIndex = 3
                .Checked = False
            End With

            ' Makes room for the checkbox row at Y 80: the buttons move from 88 to 118.
            OffY += 30
            ExtraY += 30
        End If

    End Sub

    Private Sub txtIzbor2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzbor2.Validated
        ' A blank or all-space password is ignored, so Passwordot keeps whatever value it had
        ' before.
        If txtIzbor2.Text.Trim = "" Then
            Exit Sub
        End If
        Passwordot = txtIzbor2.Text.Trim
    End Sub

    Private Sub KopceDA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        ' OrElse skips the attempt check when ProvValidiran already returns True.
        If ProvValidiran() OrElse PremnoguObidi() Then
            Me.Close()
        End If
    End Sub
    Private Sub KopceNE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        ' Clears the result first, so a caller reading KorValidiran after cancel sees False.
        bValidiran = False
        bGotovo = True
        Me.Close()
    End Sub


    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim bValidPole As Boolean = False
        Try
            ' KeyUp can arrive while no control has focus; ActiveControl would be Nothing here.
            If Me.ActiveControl Is Nothing Then
                Exit Sub
            End If
            Dim sKon As String = Me.ActiveControl.GetType.Name

            If sKon = "TextBox" OrElse sKon = "OpstTextBox" Then
                bValidPole = True
            End If
        Catch ex As Exception
            ' Any error is shown to the user in a message box rather than propagated.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    Private Sub txtIzbor1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzbor1.Validated
        ' Unlike the password, the user name is stored even when it is empty after trimming.
        ImeNaUserot = txtIzbor1.Text.Trim
    End Sub

    Private Sub KorNajavi_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Brings the dialog to the foreground as soon as it loads.
        Activate()
    End Sub

    ''' <summary>
    ''' Entering either text box or the OK button runs the same close test as OK, but only after a
    ''' non-blank password has been typed and the dialog was not cancelled.
    ''' </summary>
    Private Sub BiloSto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzbor1.Enter, txtIzbor2.Enter, KopceDA.Enter
        If bGotovo = False Then
            If txtIzbor2.Text.Trim = "" Then
                Exit Sub
            End If

            If ProvValidiran() OrElse PremnoguObidi() Then
                Me.Close()
            End If
        End If
    End Sub

    Private Sub txtIzbor1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIzbor1.KeyDown
        ' Down or Enter in the user name field moves focus to the password field.
        If (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Enter) Then
            txtIzbor2.Focus()
        End If
    End Sub

    Private Sub txtIzbor2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIzbor2.KeyDown
        ' Down or Enter moves to the OK button, and Up goes back to the user name field.
        If (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Enter) Then
            KopceDA.Focus()
            Exit Sub
        End If

        If (e.KeyCode = Keys.Up) Then
            txtIzbor1.Focus()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns the value stored by the last Validated event of the user name field, not the field's
    ''' current text.
    ''' </summary>
    Public ReadOnly Property LoginImeSega() As String
        Get
            Return ImeNaUserot
        End Get
    End Property

    Public ReadOnly Property PasswordSega() As String
        Get
            Return Passwordot
        End Get
    End Property
End Class
