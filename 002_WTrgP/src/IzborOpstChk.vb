''' <summary>
''' Shows a small dialog with one checkbox and label per option string. It pre-ticks the options
''' whose zero-based indices are in the array passed in, and returns the ticked indices through
''' Izbrano. The constructor builds every control at once: NacrtajPrasanja stacks the rows and
''' reports their bottom edge, and NacrtajEkran uses that edge to place the single button and size
''' the form. The button, Enter and Escape all close with Yes, and digit keys tick options by
''' position. Izbrano should be read after the dialog closes, since it rebuilds its array from the
''' boxes as they are then.
''' </summary>
Public Class IzborOpstChk
    Inherits System.Windows.Forms.Form

    Dim KonfProsecnaSirinaChar As Single = 11.5

    Private WithEvents KopceDA As New System.Windows.Forms.Button

    ''' <summary>
    ''' Holds the caller's array of ticked indices until Izbrano is read, then the array rebuilt
    ''' from the checkboxes.
    ''' </summary>
    Dim bIzbrano() As Int32
    ''' <summary>
    ''' Option count, which limits the digit keys that are accepted.
    ''' </summary>
    Dim bKolkuOpcii As Integer

    Public Sub New(ByVal Opciite() As String, _
                    ByVal KoeIzbrano() As Int32)
        MyBase.New()

        ' Must be stored before drawing, because NacrtajPrasanja reads it to set each row's first
        ' tick.
        bIzbrano = KoeIzbrano

        bKolkuOpcii = UBound(Opciite) + 1

        NacrtajEkran(Opciite)

        Me.KeyPreview = True
        ' Escape clicks the only button, so it too ends with Yes.
        Me.CancelButton = KopceDA
        Me.BringToFront()

    End Sub

    Private Sub NacrtajEkran(ByVal Opciite() As String)
        Dim wMaxY As Integer = 0
        Dim rm As ResN

        SuspendLayout()

        ' wMaxY comes back ByRef as the bottom of the last row; three options leave it at 70, so
        ' the button sits at 80 and the client area is 120 high.
        NacrtajPrasanja(Opciite, wMaxY)

        rm = ResNasi.ResNorrelorDaj()

        '
        'Kopce
        '
        KopceDA.Location = New System.Drawing.Point(74, wMaxY + 10)
        KopceDA.Size = New System.Drawing.Size(80, 24)
        KopceDA.TabIndex = 100
        KopceDA.Text = rm.GetStrRob("KopceVORED")

        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ClientSize = New System.Drawing.Size(294, wMaxY + 50)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        Controls.AddRange(New System.Windows.Forms.Control() {KopceDA})
        ResumeLayout(False)
    End Sub

    Private Sub NacrtajPrasanja(ByVal Opciite() As String, ByRef wMaxY As Integer)
        Dim lblPoraka As Label
        Dim OpsCheck As OpstCheckBox

        ' Rows start 10 pixels down and each takes 20, so row n is at 10 + 20n.
        wMaxY = wMaxY + 10



        For koj As Integer = 0 To UBound(Opciite)
            lblPoraka = New Label

            OpsCheck = New OpstCheckBox
            ' KojPoRed keeps the row index, so key presses and Izbrano can map a box back to its
            ' option.
            OpsCheck.KojPoRed = koj
            OpsCheck.Location = New System.Drawing.Point(10, wMaxY)
            OpsCheck.Size = New System.Drawing.Size(15, 15)

            ' An empty array leaves every row unticked.
            If Array.IndexOf(bIzbrano, koj) >= 0 Then

                OpsCheck.Checked = True
            Else
                OpsCheck.Checked = False
            End If


            lblPoraka.Text = Opciite(koj)
            lblPoraka.Location = New System.Drawing.Point(30, wMaxY)
            lblPoraka.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            lblPoraka.AutoSize = True
            Controls.AddRange(New System.Windows.Forms.Control() {OpsCheck, lblPoraka})

            wMaxY = wMaxY + 20
        Next

    End Sub

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Me.DialogResult = DialogResult.Yes
    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim wKoja As OpstCheckBox
        ' Enter closes with Yes whatever has focus, because KeyPreview lets the form see keys
        ' first.
        If e.KeyChar() = CChar(ChrW(Keys.Enter)) Then
            Me.DialogResult = DialogResult.Yes
            e.Handled = True

        ElseIf e.KeyChar >= "1" AndAlso e.KeyChar <= "9" AndAlso Convert.ToInt32(e.KeyChar.ToString) <= bKolkuOpcii Then
            Dim KojIma As Integer = Convert.ToInt32(e.KeyChar.ToString) - 1
            Dim wCnt As Control
            For Each wCnt In Me.Controls
                If TypeOf wCnt Is OpstCheckBox Then
                    wKoja = CType(wCnt, OpstCheckBox)
                    If wKoja.KojPoRed = KojIma Then
                        ' Only ticks: pressing the same digit again does not clear the box.
                        wKoja.Checked = True
                        Exit For
                    End If
                End If
            Next

            e.Handled = True
        End If

    End Sub

    Public Property Naslov() As String
        Get
            Naslov = Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Public Property Izbrano() As Int32()
        Get
            Dim cControl As Control
            Dim kon As Integer = -1
            Dim wKoja As OpstCheckBox

            ' ReDim to -1 gives an empty array, so with nothing ticked the result is empty rather
            ' than Nothing.
            ReDim bIzbrano(kon)

            For Each cControl In Me.Controls

                If TypeOf cControl Is OpstCheckBox Then
                    wKoja = CType(cControl, OpstCheckBox)
                    If wKoja.Checked Then

                        kon = kon + 1

                        ' Grows by one per ticked box, so the indices come out in Controls order,
                        ' which is row order.
                        ReDim Preserve bIzbrano(kon)
                        bIzbrano(kon) = wKoja.KojPoRed

                    End If

                End If

            Next

            Izbrano = bIzbrano

        End Get
        Set(ByVal Value As Integer())
            ' Only replaces the stored array: boxes already drawn keep their state, and the next
            ' Get rebuilds the value from them.
            bIzbrano = Value
        End Set
    End Property

End Class
