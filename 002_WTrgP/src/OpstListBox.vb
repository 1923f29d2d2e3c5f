' List box that expands while in use and shrinks back to one row when left. Entering or clicking
' grows it by item count, while double-click, the Enter key and validation collapse it and scroll
' the selection to the top.
Imports System.Windows.Forms

Public Class OpstListBox
    Inherits ListBox
    Private bDelOdKluc As Boolean = False

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Chr(13) Then
            ' Enter is treated as a double-click, so it collapses the list and, through SendKeys,
            ' tabs on to the next control.
            OnDoubleClick(e)
        End If
        MyBase.OnKeyPress(e)


    End Sub
    Private Function ListBoxVoRed() As Boolean
        Return (True)
    End Function
    Private Sub OpstListBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        ' The list gets 15 pixels per item up to ten items, so 4 items give 60; longer lists stop
        ' at 150 and scroll.
        If Me.Items.Count <= 10 Then
            Me.Height = Me.Items.Count * 15
        Else
            Me.Height = 150
        End If
        Me.ScrollAlwaysVisible = True

    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        OnEnter(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        Me.Height = 20
        Me.TopIndex = Me.SelectedIndex
        MyBase.OnDoubleClick(e)
        SendKeys.Send(vbTab)
    End Sub
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        Me.Height = 20
        Me.TopIndex = Me.SelectedIndex
        MyBase.OnValidating(e)
    End Sub

    Public Sub New()
        MyBase.New()
        Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End Sub

    Public Property DelOdKluc() As Boolean
        Get
            Dim bDelOdKluc1 As Boolean
            bDelOdKluc1 = bDelOdKluc

            Return bDelOdKluc1

        End Get
        Set(ByVal Value As Boolean)
            bDelOdKluc = Value
        End Set
    End Property
End Class
