' Shows a modal prompt built in code that lists two numbered messages and takes the user's choice,
' typed as 1 or 2, exposing it through Izbrano. The constructor fills the label texts, then
' NacrtajEkran sizes the form, places the button and calls NacrtajPrasanja to position and style
' the labels and entry box before adding the controls. A choice is accepted either when the entry
' box loses focus or when the button is clicked; both paths check it with ProvValidiran, store the
' number and close the form. Enter is turned into Tab, so typing a digit and pressing Enter
' completes the prompt.
Option Explicit On 
Option Strict On
Imports System.ComponentModel
Public Class MsgDveOpc
    Inherits System.Windows.Forms.Form
#Region " Baranje za prompt "


    Public Sub New(ByVal Naslov As String, ByVal GoreTekst1 As String, ByVal GoreTekst2 As String, _
    ByVal Poraka1 As String, ByVal OpisPoraka1 As String, ByVal Poraka2 As String, ByVal OpisPoraka2 As String, _
    ByVal Izbor As String, ByVal DefIzbor As String, ByVal TekstKopce As String)
        ' The base constructor call comes first so the field initializers have already created the
        ' labels and entry box before their Text is set below.
        MyBase.New()
        lblOpis1.Text = GoreTekst1
        lblOpis2.Text = GoreTekst2
        ' The "1. " and "2. " prefixes match the only values ProvValidiran accepts, so the user
        ' sees which digit picks which message.
        lblPoraka1.Text = "1. " & Poraka1
        lblPoraka2.Text = "2. " & Poraka2
        lblOpisPoraka1.Text = OpisPoraka1
        lblOpisPoraka2.Text = OpisPoraka2
        lblIzbor.Text = Izbor
        ' DefIzbor pre-fills the entry box; if it is "1" or "2", leaving the box or clicking the
        ' button accepts it as it stands.
        txtIzbor.Text = DefIzbor
        KopceDA.Text = TekstKopce
        Me.Text = Naslov
        NacrtajEkran()
        ' KeyPreview lets the form's KeyPress handler see Enter before the focused control does.
        Me.KeyPreview = True
    End Sub
#End Region
#Region " Kreiranje na kontroli "
    Private bDefKopce As DaNe = DaNe.Da
    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private lblOpis1 As New System.Windows.Forms.Label
    Private lblOpis2 As New System.Windows.Forms.Label
    Private lblPoraka1 As New System.Windows.Forms.Label
    Private lblPoraka2 As New System.Windows.Forms.Label
    Private lblOpisPoraka1 As New System.Windows.Forms.Label
    Private lblOpisPoraka2 As New System.Windows.Forms.Label
    Private WithEvents lblIzbor As New System.Windows.Forms.Label
    Private WithEvents txtIzbor As New OpstTextBox
    Private bMozeEsc As Boolean = True
    Private bSirinaPole As Integer = 30
    Private bVisinaPole As Integer = 16

#End Region
#Region " Opisni promenlivi "
    ''' <summary>
    ''' Stays 0 until a valid choice is accepted, so a caller that reads Izbrano after the form was
    ''' closed any other way gets 0.
    ''' </summary>
    Private bIzbor As Integer = 0
    ReadOnly Property Izbrano() As Integer
        Get
            Return bIzbor
        End Get
    End Property

#End Region
#Region " Forma "
    Private Sub NacrtajEkran()
        Me.SuspendLayout()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(294, 228)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        'Button
        KopceDA.Location = New System.Drawing.Point(74, 188)
        KopceDA.Size = New System.Drawing.Size(80, 24)
        ' With TabIndex 100 against the entry box's 2, Tab from the entry box moves focus on to
        ' the button.
        KopceDA.TabIndex = 100

        '
        NacrtajPrasanja()
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.KopceDA, Me.lblOpis1, Me.lblOpis2, Me.lblPoraka1, Me.lblOpisPoraka1, Me.lblPoraka2, Me.lblOpisPoraka2, Me.lblIzbor, Me.txtIzbor})
        Me.ResumeLayout(False)
    End Sub
    Private Sub NacrtajPrasanja()
        Dim F As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FT As New System.Drawing.Font(TekProm.fontTek, 10)

        '
        lblOpis1.Location = New System.Drawing.Point(25, 18)
        lblOpis1.AutoSize = True
        lblOpis1.Font = F
        lblOpis2.Location = New System.Drawing.Point(25, 42)
        lblOpis2.AutoSize = True
        lblOpis2.Font = FT
        'Poraka
        lblPoraka1.Location = New System.Drawing.Point(25, 78)
        lblPoraka1.Size = New System.Drawing.Size(130, 16)
        lblPoraka1.Font = F
        lblOpisPoraka1.Location = New System.Drawing.Point(170, 78)
        lblOpisPoraka1.Size = New System.Drawing.Size(45, 16)
        lblOpisPoraka1.Font = F
        '
        'Poraka2
        lblPoraka2.Location = New System.Drawing.Point(25, 102)
        lblPoraka2.Size = New System.Drawing.Size(130, 16)
        lblPoraka2.Font = F
        lblOpisPoraka2.Location = New System.Drawing.Point(170, 102)
        lblOpisPoraka2.Size = New System.Drawing.Size(45, 16)
        lblOpisPoraka2.Font = F
        '
        'PoraciIzbor
        lblIzbor.Location = New System.Drawing.Point(25, 130)
        lblIzbor.Size = New System.Drawing.Size(130, 16)
        lblIzbor.Font = F
        txtIzbor.Location = New System.Drawing.Point(172, 130)
        txtIzbor.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
        txtIzbor.TabIndex = 2
        txtIzbor.Font = F

    End Sub

#End Region
#Region " Procedura "
    Private Function ProvValidiran() As Boolean
        ' Trims before comparing, so " 2 " counts as 2, while empty text, "12" or anything else is
        ' rejected.
        Return txtIzbor.Text.Trim = "1" OrElse txtIzbor.Text.Trim = "2"
    End Function
#End Region
#Region "Eventi"
    Private Sub txtIzbor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzbor.Validated
        ' Runs when focus leaves the entry box, including after the Tab sent for Enter; invalid
        ' text just lets focus move on without closing the form.
        If ProvValidiran() Then
            ' The conversion cannot fail here because ProvValidiran has let through only "1" or
            ' "2".
            bIzbor = Convert.ToInt32(txtIzbor.Text.Trim)
            Me.Close()
        End If
    End Sub

    Private Sub KopceDA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles KopceDA.Click
        If ProvValidiran() Then
            bIzbor = Convert.ToInt32(txtIzbor.Text.Trim)
            Me.Close()
            Exit Sub
        End If
        ' Invalid input beeps and puts focus back in the entry box so the user can type again.
        Beep()
        Me.ActiveControl = txtIzbor
    End Sub
    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            ' The queued Tab moves focus off the entry box, which raises its Validated event, and
            ' Handled keeps the Enter character from reaching the control.
            SendKeys.Send(vbTab)
            e.Handled = True
        End If
    End Sub

#End Region
End Class
