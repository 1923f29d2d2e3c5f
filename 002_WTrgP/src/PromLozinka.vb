' A modal dialog changes the password of the current SQL Server login. The user types the current
' password, the new one and a confirmation into three masked fields. The confirm button first runs
' ProvValidiran, which requires all three fields to be filled and the last two to match. It then
' calls master.dbo.sp_password on the shared connection cn, and if the return code is zero it
' stores the new password in Passwordot. The form closes after every confirm click, whether or not
' it succeeded. Enter and the arrow keys move focus between fields.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class PromLozinka

    Private bDefKopce As DaNe = DaNe.Da
    Private bMozeEsc As Boolean = True
    Private bSirinaPole As Integer = 130
    Private bVisinaPole As Integer = 16
    Private bMaxObidi As Integer = 5
    Private bTekObidi As Integer = 0
    Private bValidiran As Boolean = False

    ''' <summary>
    ''' All eight controls are created before NacrtajEkran positions them and adds them to the form.
    ''' </summary>
    Public Sub New()
        KopceDA = New System.Windows.Forms.Button
        KopceNE = New System.Windows.Forms.Button
        lblPoraka1 = New System.Windows.Forms.Label
        lblPoraka2 = New System.Windows.Forms.Label
        lblPoraka3 = New System.Windows.Forms.Label
        txtIzbor1 = New OpstTextBox
        txtIzbor2 = New OpstTextBox
        txtIzbor3 = New OpstTextBox

        NacrtajEkran()

        ' Izlez na Escape
        CancelButton = KopceNE
        KeyPreview = True
    End Sub

    Public ReadOnly Property KorValidiran() As Boolean
        Get
            Return bValidiran
        End Get
    End Property

    Private Function ProvValidiran() As Boolean
        ' The first panel of the oForm status bar is cleared before every check.
        oForm.staPrv.Panels(0).Text = ""
        ' If any of the three fields is blank, the check fails with a beep and the "morasite"
        ' message.
        If txtIzbor1.Text.Trim = "" OrElse txtIzbor2.Text.Trim = "" OrElse txtIzbor3.Text.Trim = "" Then
            bValidiran = False
            Beep()
            Msg.Kazi("morasite")
            Return False
        End If

        ' The comparison is exact and case-sensitive; the Validated handlers have normally trimmed
        ' both fields by the time it runs.
        If txtIzbor2.Text <> txtIzbor3.Text Then
            Msg.Kazi("neistipwd")
            Return False
        End If

        Return True
    End Function

    Private Function PremnoguObidi() As Boolean
        If bTekObidi > bMaxObidi Then Return True
        Return False
    End Function

    Private Sub NacrtajEkran()
        Dim resLok As New Resources.ResourceManager(GetType(MsgKraj))
        Dim resNacrt As ResN = ResNasi.ResNorrelorDaj

        SuspendLayout()
        With KopceDA
            .Location = New Drawing.Point(74, 118)
            .Size = New Drawing.Size(80, 24)
            .TabIndex = 100
            .Text = resNacrt.GetStrRob("KopceVORED")
        End With

        With KopceNE
            .Location = New Drawing.Point(194, 118)
            .Size = New Drawing.Size(80, 24)
            .TabIndex = 101
            .Text = resNacrt.GetStrRob("KopceIZLEZ")
        End With


        NacrtajPrasanja(resNacrt)

        AutoScaleBaseSize = New Drawing.Size(5, 13)
        ClientSize = New Drawing.Size(294, 155)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Icon = resLok.GetObject("$this.Icon")
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = resNacrt.GetStrRob("promena-lozinka")
        Controls.AddRange(New System.Windows.Forms.Control() {KopceDA, _
                                                              KopceNE, _
                                                              lblPoraka1, _
                                                              txtIzbor1, _
                                                              lblPoraka2, _
                                                              txtIzbor2, _
                                                              lblPoraka3, _
                                                              txtIzbor3})
        ResumeLayout(False)
    End Sub

    Private Sub NacrtajPrasanja(ByVal resNorrelor As ResN)
        Dim FontVnesTekst As New Font(TekProm.fontTekNum, 10)
        With lblPoraka1
            .Location = New Drawing.Point(5, 18)
            .Size = New Drawing.Size(150, 16)
            .Font = FontVnesTekst
            .Text = resTek.GetStrRob("m-stpwd")
        End With

        With txtIzbor1
            .Location = New Drawing.Point(160, 18)
            .Size = New Drawing.Size(bSirinaPole, bVisinaPole)
            .TabIndex = 1
            .Font = FontVnesTekst
            .PasswordChar = "*"c
        End With


        With lblPoraka2
            .Location = New Drawing.Point(5, 48)
            .Size = New Drawing.Size(150, 16)
            .Font = FontVnesTekst
            .Text = resTek.GetStrRob("m-novpwd")
        End With

        With txtIzbor2
            .Location = New Drawing.Point(160, 48)
            .Size = New Drawing.Size(bSirinaPole, bVisinaPole)
            ' Tab indexes 1, 2 and 3, followed by 100 and 101 for the buttons, give the order old,
            ' new, confirmation, confirm, exit when Enter or Down is pressed.
            .TabIndex = 2
            .Font = FontVnesTekst
            .PasswordChar = "*"c
        End With


        With lblPoraka3
            .Location = New Drawing.Point(5, 78)
            .Size = New Drawing.Size(150, 16)
            .Font = FontVnesTekst
            .Text = resTek.GetStrRob("m-novpwd-potv")
        End With

        With txtIzbor3
            .Location = New Drawing.Point(160, 78)
            .Size = New Drawing.Size(bSirinaPole, bVisinaPole)
            .TabIndex = 3
            .Font = FontVnesTekst
            .PasswordChar = "*"c
        End With
    End Sub

    ''' <summary>
    ''' Close runs after every path, including a failed check, a nonzero return code or an
    ''' exception, so each retry needs the dialog to be opened again.
    ''' </summary>
    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Try
            If ProvValidiran() Then
                Dim cmd As New SqlCommand
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "master.dbo.sp_password"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@old", txtIzbor1.Text))
                    .Parameters.Add(New SqlParameter("@new", txtIzbor2.Text))
                    ' A null login name makes sp_password act on the login of the connection
                    ' itself.
                    .Parameters.Add(New SqlParameter("@loginame", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    ' The parameter name is arbitrary; the ReturnValue direction makes it receive
                    ' the procedure's RETURN code, where zero means success.
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()

                    Dim wGreska As Integer = Convert.ToInt32(.Parameters("@Greska").Value)
                    If wGreska = 0 Then
                        ' The trimmed new password is kept only when the server reports success.
                        Passwordot = txtIzbor2.Text.Trim
                        Msg.Kazi("uspesno")
                    Else
                        Msg.Kazi("neuspesno")
                    End If
                End With
            End If
        Catch ex As Exception
            ' The exception text is shown first, then the general failure message.
            MsgBox(ex.Message)
            Msg.Kazi("neuspesno")
        End Try
        Close()
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        bValidiran = False
        Close()
    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Chr(9))
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Down sends Tab and Up sends Shift+Tab, since "+" means Shift in SendKeys. This happens only
    ''' when the active control's type name is exactly TextBox or OpstTextBox. If there is no active
    ''' control, the exception is caught and shown.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim bElement As Boolean = False
        Try
            Dim nControlName As String = ActiveControl.GetType.Name
            If nControlName = "TextBox" OrElse nControlName = "OpstTextBox" Then bElement = True

            If bElement Then
                If e.KeyCode = Keys.Down Then
                    SendKeys.Send(Chr(9))
                ElseIf e.KeyCode = Keys.Up Then
                    SendKeys.Send("+" & Chr(9))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The field is trimmed when focus leaves it, and clicking the confirm button moves focus, so
    ''' the trimming happens before the Click handler runs.
    ''' </summary>
    Private Sub txtIzbor1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIzbor1.Validated
        txtIzbor1.Text = txtIzbor1.Text.Trim()
    End Sub

    Private Sub txtIzbor2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIzbor2.Validated
        txtIzbor2.Text = txtIzbor2.Text.Trim()
    End Sub

    Private Sub txtIzbor3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIzbor3.Validated
        txtIzbor3.Text = txtIzbor3.Text.Trim()
    End Sub
End Class
