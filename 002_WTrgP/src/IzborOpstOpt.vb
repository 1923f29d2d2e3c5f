' Shows a modal multiple-choice dialog that builds one button and label per option string and
' returns the indices of every checked button. The constructor stores the preselected index array
' and the option count, then lays out the rows, pre-checking each index in that array. The rows
' are more compact than in the single-choice variant. Izbrano rebuilds its result from the checked
' buttons each time it is read. Enter and the confirm button end with DialogResult.Yes, and digit
' keys check options by position.
Option Strict Off
Option Explicit On

Public Class IzborOpstOpt
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public Sub New(ByVal Opciite() As String, ByVal KoeIzbrano() As Integer)
        MyBase.New()

        ' Stored before NacrtajEkran so NacrtajPrasanja can test each row index against it.
        bIzbrano = KoeIzbrano
        bKolkuOpcii = UBound(Opciite) + 1


        NacrtajEkran(Opciite)

        KeyPreview = True
        ' Escape triggers KopceDA as the form's cancel button, so its Click handler runs for
        ' Escape as well.
        CancelButton = KopceDA

        Me.BringToFront()
    End Sub
    Private Sub NacrtajEkran(ByVal Opciite() As String)
        Dim wMaxY As Integer
        Dim StrRob As ResN

        wMaxY = 0
        Me.SuspendLayout()

        NacrtajPrasanja(Opciite, wMaxY)

        StrRob = ResNasi.ResNorrelorDaj()

        KopceDA.Location = New System.Drawing.Point(74, wMaxY + 10)
        KopceDA.Size = New System.Drawing.Size(80, 24)

        KopceDA.TabIndex = 100
        KopceDA.Text = StrRob.GetStrRob("KopceVORED")

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ' With 3 options the rows sit at y 10, 30 and 50, and wMaxY is 70, so the button goes at y
        ' 80 and the client height is 120.
        Me.ClientSize = New System.Drawing.Size(294, wMaxY + 50)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        Me.Controls.AddRange(New System.Windows.Forms.Control() {KopceDA})

        Me.ResumeLayout(False)
    End Sub

    Private Sub NacrtajPrasanja(ByVal Opciite() As String, ByRef wMaxY As Integer)
        Dim Lbl As System.Windows.Forms.Label
        Dim RB As OpstRadioButton
        wMaxY = wMaxY + 10

        For i As Integer = 0 To UBound(Opciite)
            Lbl = New System.Windows.Forms.Label
            RB = New OpstRadioButton
            RB.KojPoRed = i

            RB.Location = New System.Drawing.Point(10, wMaxY)
            RB.Size = New System.Drawing.Size(15, 15)


            ' Membership test only: order and duplicates in the preselected array have no effect,
            ' and values outside 0..count-1 match no row.
            If Array.IndexOf(bIzbrano, i) >= 0 Then
                RB.Checked = True
            Else : RB.Checked = False
            End If

            Lbl.Text = Opciite(i)
            Lbl.Location = New System.Drawing.Point(30, wMaxY)
            Lbl.Font = New System.Drawing.Font(TekProm.fontTek, 10.0!)
            Lbl.AutoSize = True

            Me.Controls.AddRange(New System.Windows.Forms.Control() {RB, Lbl})
            wMaxY = wMaxY + 20
        Next i
    End Sub
    Private Sub KopceDA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub

#End Region
    Dim KonfProsecnaSirinaChar As Single = 11.5

    Private bIzbrano() As Integer
    Private bKolkuOpcii As Integer

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            DialogResult = System.Windows.Forms.DialogResult.Yes
            e.Handled = True
            Return
        End If
        ' Digits 1 to 9 up to the option count check the matching button. A key press here only
        ' sets Checked to true and never clears a button.
        If e.KeyChar >= "1" AndAlso e.KeyChar <= "9" AndAlso Convert.ToInt32(e.KeyChar.ToString()) <= bKolkuOpcii Then
            Dim NagodaN As Integer = Convert.ToInt32(e.KeyChar.ToString()) - 1

            Dim aa As System.Windows.Forms.Control
            Dim RadioButton As OpstRadioButton
            For Each aa In Me.Controls
                If TypeOf aa Is OpstRadioButton Then
                    RadioButton = CType(aa, OpstRadioButton)
                    If RadioButton.KojPoRed = NagodaN Then
                        RadioButton.Checked = True
                        Exit For
                    End If
                End If
            Next

            e.Handled = True
        End If
    End Sub

    Public Property Naslov() As String
        Get
            Return Me.Text()
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading overwrites bIzbrano with the current checked indices, so values written through the
    ''' setter are not returned.
    ''' </summary>
    Public Property Izbrano() As Integer()
        Get
            Dim ctlA As System.Windows.Forms.Control
            Dim k As Integer = -1
            ' ReDim with upper bound -1 makes an empty array, so the result is empty, not Nothing,
            ' when no button is checked.
            ReDim bIzbrano(k)
            For Each ctlA In Me.Controls
                If TypeOf ctlA Is OpstRadioButton Then
                    Dim RadioButton As OpstRadioButton = CType(ctlA, OpstRadioButton)
                    If RadioButton.Checked Then
                        k = k + 1
                        ' Grows the array one slot per checked button in Controls order. For
                        ' example, buttons 0 and 2 checked give {0, 2}.
                        ReDim Preserve bIzbrano(k)
                        bIzbrano(k) = RadioButton.KojPoRed
                    End If
                End If
            Next
            Return bIzbrano
        End Get
        Set(ByVal Value() As Integer)
            bIzbrano = Value
        End Set
    End Property


End Class
