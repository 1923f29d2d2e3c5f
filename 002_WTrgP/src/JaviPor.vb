' Shows a centred, multiline TextBox as a status banner laid over a given container. The
' constructor sets its position, height, message and background colour from a level, taking the
' message text from ResNasi.StatusPor. Javi, JaviPecatenjeVoTek and JaviBrisenje add the box to
' the container's Controls when it is not already there, then bring it to the front. Brisi and
' BrisiBrisenje remove it again and restore the text kept in PrethPoraka. The shown state is
' tracked in bPrikazano.
Option Strict On
Option Explicit On 
Imports System.Windows.Forms
Imports System.Drawing
Public Class JaviPor
    Inherits System.Windows.Forms.TextBox
    Public Enum OpasNivo
        Opasno = 0
        Azuriranje = 1
        Pregled = 2
        Pecatenje = 3
        Brisenje = 4
        ProcesiranjeVoTek = 5
    End Enum

    Public Enum JaviDodOpc
        Nisto = 0
        Prekin = 1
    End Enum
    ''' <summary>
    ''' True only between a show call and a hide call, so the box is added to and removed from
    ''' bVoForm.Controls at most once per cycle.
    ''' </summary>
    Private bPrikazano As Boolean = False
    Private bOpasNivo As OpasNivo
    Private bVoForm As ContainerControl
    ''' <summary>
    ''' Text to restore when a temporary printing or deleting message is hidden.
    ''' </summary>
    Private PrethPoraka As String = ""
    Public Sub New(ByVal Nivo As OpasNivo, ByVal VoForm As ContainerControl, ByVal DodOpc As JaviDodOpc)
        bOpasNivo = Nivo
        bVoForm = VoForm
        Me.TextAlign = CType(System.Windows.Forms.HorizontalAlignment.Center, System.Windows.Forms.HorizontalAlignment)
        Me.Size = New Size(250, 60)
        ' Any option other than Nisto raises the height from 60 to 110 to leave room for the extra
        ' warning line.
        If DodOpc <> JaviDodOpc.Nisto Then
            Me.Height = 110
        End If
        Me.Multiline = True
        Me.Font = New System.Drawing.Font(TekProm.fontTek, CSng(12))
        Dim wPoraka As String
        Dim wPorUpozor As String
        ' wPorUpozor is appended only when the option is Prekin, and only in the Pregled branch
        ' and the fallback branch.
        wPoraka = ResNasi.StatusPor(bOpasNivo, wPorUpozor)
        If bOpasNivo = OpasNivo.Opasno Then
            Me.Location = New Point(80, 90)
            Me.ForeColor = System.Drawing.Color.Black
            Me.Text = vbCrLf + wPoraka + vbCrLf
        ElseIf bOpasNivo = OpasNivo.Azuriranje Then
            Me.Location = New Point(200, 200)
            Me.ForeColor = System.Drawing.Color.Black
            Me.Text = vbCrLf + wPoraka + vbCrLf
        ElseIf bOpasNivo = OpasNivo.Pregled Then
            Me.Location = New Point(80, 140)
            Me.ForeColor = System.Drawing.Color.Black
            Me.Text = vbCrLf + wPoraka + vbCrLf
            If DodOpc = JaviDodOpc.Prekin Then
                Me.Text = Me.Text + vbCrLf + wPorUpozor + vbCrLf
            End If
        ElseIf bOpasNivo = OpasNivo.ProcesiranjeVoTek Then
            Me.Location = New Point(80, 90)
            Me.ForeColor = System.Drawing.Color.Black
            Me.Text = vbCrLf + wPoraka + vbCrLf
        Else
            Me.Location = New Point(80, 140)
            Me.ForeColor = System.Drawing.Color.Black
            Me.Text = vbCrLf + wPoraka + vbCrLf
            If DodOpc = JaviDodOpc.Prekin Then
                Me.Text = Me.Text + vbCrLf + wPorUpozor + vbCrLf
            End If
        End If
        PostaviBoja(bOpasNivo)
        ' Keeps the constructor's message so Brisi can return to it after a temporary message.
        PrethPoraka = Me.Text
    End Sub
    Public Sub JaviPecatenjeVoTek()
        ' A second call before BrisiBrisenje saves the printing message itself, so the constructor
        ' text is no longer kept.
        PrethPoraka = Me.Text
        Dim wPorUpozor As String = ""
        Me.Text = vbCrLf + ResNasi.StatusPor(OpasNivo.Pecatenje, wPorUpozor) + vbCrLf
        ' The empty Then branch means the box is added only when it is not already shown.
        If bPrikazano Then
        Else
            bVoForm.Controls.Add(Me)
        End If
        bPrikazano = True
        Me.BringToFront()
    End Sub
    Public Sub JaviBrisenje()
        PrethPoraka = Me.Text
        Dim wPorUpozor As String = ""
        Me.Text = vbCrLf + ResNasi.StatusPor(OpasNivo.Brisenje, wPorUpozor) + vbCrLf
        If bPrikazano Then
        Else
            bVoForm.Controls.Add(Me)
        End If
        bPrikazano = True
        Me.BringToFront()
    End Sub
    Public Sub BrisiBrisenje()
        If bPrikazano Then
            bVoForm.Controls.Remove(Me)
        End If
        ' The text is restored even when the box was not shown.
        Me.Text = PrethPoraka
        bPrikazano = False
    End Sub
    Public Sub Javi()
        If bPrikazano Then
        Else
            bVoForm.Controls.Add(Me)
        End If
        bPrikazano = True
        Me.BringToFront()
    End Sub
    Public Sub Brisi()
        If bPrikazano Then
            bVoForm.Controls.Remove(Me)
        End If
        bPrikazano = False
        Me.Text = PrethPoraka
    End Sub
    Private Function BojaOpasno() As Color
        Return Color.FromArgb(CType(247, Byte), CType(214, Byte), CType(214, Byte))
    End Function
    Private Function BojaPregled() As Color
        Return Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))
    End Function
    Private Function BojaAzuriranje() As Color
        Return Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))
    End Function
    ''' <summary>
    ''' Returns to the constructor's level colour after PostaviBoja was called with another level.
    ''' </summary>
    Public Sub PostaviBojaDef()
        PostaviBoja(bOpasNivo)
    End Sub
    ''' <summary>
    ''' Opasno and ProcesiranjeVoTek share the pinkish colour; Pecatenje and Brisenje fall through
    ''' to the greenish Pregled colour.
    ''' </summary>
    Public Sub PostaviBoja(ByVal wOpasNivo As OpasNivo)
        If wOpasNivo = OpasNivo.Opasno Then
            Me.BackColor = BojaOpasno()
        ElseIf wOpasNivo = OpasNivo.Azuriranje Then
            Me.BackColor = BojaAzuriranje()
        ElseIf wOpasNivo = OpasNivo.Pregled Then
            Me.BackColor = BojaPregled()
        ElseIf wOpasNivo = OpasNivo.ProcesiranjeVoTek Then
            Me.BackColor = BojaOpasno()
        Else
            Me.BackColor = BojaPregled()
        End If
    End Sub
End Class
