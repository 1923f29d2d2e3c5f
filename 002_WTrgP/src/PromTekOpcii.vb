' Small dialog for editing the two server timeout values held in TekParam. The constructor lays
' out the controls in code and prefills both boxes from TekParam.DefTimeOut and DefTimeOutIzv. The
' confirm button writes both values back only if each is at least 10, and then closes the dialog
' in every case. Enter, Up and Down are turned into Tab or Shift+Tab, so the keyboard moves focus
' between fields.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.SqlDbType


Public Class PromTekOpcii


    Dim bDefKopce As DaNe = DaNe.Da

    Private bMozeEsc As Boolean = True
    ''' <summary>
    ''' Width and height shared by both text boxes.
    ''' </summary>
    Private bSirinaPole As Integer = 60
    Private bVisinaPole As Integer = 16

    Public Sub New()
        MyBase.New()
        NacrtajEkran()
        ' With CancelButton set, Esc triggers KopceNE and closes the form; KeyPreview lets the
        ' form's KeyPress and KeyUp handlers see keys before the focused control does.
        Me.CancelButton = KopceNE
        Me.KeyPreview = True
    End Sub

    Private Function ProvValidiran() As Boolean
        ' Both values must be at least 10, whatever number Konv.TxtVoInt makes from the text; for
        ' example, 9 in either box beeps and fails.
        If Konv.TxtVoInt(txtTimeOut.Text.Trim) < 10 OrElse Konv.TxtVoInt(txtTimeOutIzv.Text.Trim) < 10 Then
            Beep()
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub NacrtajEkran()
        Dim resNorrelor As ResN = ResNasi.ResNorrelorDaj

        ' Layout is suspended while controls are placed; ResumeLayout(False) ends the suspension
        ' without forcing an immediate layout pass.
        Me.SuspendLayout()
        'KopceDA
        Me.KopceDA.Location = New System.Drawing.Point(74, 118)
        Me.KopceDA.Size = New System.Drawing.Size(80, 24)
        Me.KopceDA.TabIndex = 100
        Me.KopceDA.Text = resNorrelor.GetStrRob("KopceVORED")

        'KopceNE 	
        Me.KopceNE.Location = New System.Drawing.Point(194, 118)
        Me.KopceNE.Size = New System.Drawing.Size(80, 24)
        Me.KopceNE.TabIndex = 101
        Me.KopceNE.Text = resNorrelor.GetStrRob("KopceIZLEZ")

        ' The labels and text boxes are set up here, before AddRange puts them on the form.
        NacrtajPrasanja(resNorrelor)

        'Forma
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(294, 155)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = resNorrelor.GetStrRob("tek-opcii")

        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.KopceDA, _
                        Me.KopceNE, _
                        Me.lblTimeOut, _
                        Me.txtTimeOut, _
                        Me.lblTimeOutIzv, _
                        Me.txtTimeOutIzv})

        Me.ResumeLayout(False)
    End Sub


    Private Sub NacrtajPrasanja(ByVal resNorrelor As ResN)
        ' One font object is shared by both labels and both text boxes.
        Dim font10 As New System.Drawing.Font(TekProm.fontTekNum, 10)

        'timeout
        Me.lblTimeOut.Location = New System.Drawing.Point(5, 18)
        Me.lblTimeOut.Size = New System.Drawing.Size(190, 32)
        Me.lblTimeOut.Font = font10
        Me.lblTimeOut.Text = resNorrelor.GetStrRob("serv-timeout")
        Me.txtTimeOut.Location = New System.Drawing.Point(200, 18)
        Me.txtTimeOut.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
        Me.txtTimeOut.TabIndex = 1
        Me.txtTimeOut.Font = font10
        Me.txtTimeOut.Text = TekParam.DefTimeOut.ToString()

        'timeoutizv
        Me.lblTimeOutIzv.Location = New System.Drawing.Point(5, 18 + 35)
        Me.lblTimeOutIzv.Size = New System.Drawing.Size(190, 32)
        Me.lblTimeOutIzv.Font = font10
        Me.lblTimeOutIzv.Text = resNorrelor.GetStrRob("serv-timeout-izv")
        Me.txtTimeOutIzv.Location = New System.Drawing.Point(200, 18 + 35)
        Me.txtTimeOutIzv.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
        ' Tab order runs txtTimeOut (1), txtTimeOutIzv (4), KopceDA (100), then KopceNE (101).
        Me.txtTimeOutIzv.TabIndex = 4
        Me.txtTimeOutIzv.Font = font10
        Me.txtTimeOutIzv.Text = TekParam.DefTimeOutIzv.ToString()

    End Sub

    ''' <summary>
    ''' If validation fails, nothing is saved, but Close after the Try still shuts the dialog.
    ''' </summary>
    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Try
            If Me.ProvValidiran Then
                TekParam.DefTimeOut = Konv.TxtVoInt(txtTimeOut.Text.Trim)
                TekParam.DefTimeOutIzv = Konv.TxtVoInt(txtTimeOutIzv.Text.Trim)

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Msg.Kazi("neuspesno")
        End Try
        Me.Close()
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click

        Me.Close()

    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter (13) is swallowed and sent as Tab, so it moves to the next control.
        If e.KeyChar = Chr(13) Then
            System.Windows.Forms.SendKeys.Send(Chr(9))
            e.Handled = True
        End If

    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim bStrelka As Boolean = False
        Try
            ' Matching is done by type name, so only TextBox, OpstTextBox and NumTextBox get
            ' arrow-key navigation; arrows on the buttons pass through unchanged.
            Select Case Me.ActiveControl.GetType.Name
                Case _
                             "TextBox", _
                           "OpstTextBox", _
                            "NumTextBox"
                    bStrelka = True
                Case Else

            End Select

            If bStrelka = True Then

                If e.KeyCode = System.Windows.Forms.Keys.Down Then
                    System.Windows.Forms.SendKeys.Send(Chr(9))
                ElseIf e.KeyCode = System.Windows.Forms.Keys.Up Then
                    ' The "+" prefix in SendKeys means Shift, so Up sends Shift+Tab and moves
                    ' focus backward.
                    System.Windows.Forms.SendKeys.Send("+" & Chr(9))

                End If

            End If
        Catch ex As Exception
            ' Any error during navigation is shown with its base exception text followed by its
            ' message.
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException().ToString() & " " & ex.Message)
        End Try

    End Sub


End Class
