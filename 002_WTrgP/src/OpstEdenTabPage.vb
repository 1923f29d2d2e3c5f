' Tab page variant that only sets its look. It uses a default background colour, or for the Podg
' and Obr screen types a distinct colour and a single-line border, and PodTip goes straight to the
' base page.
Imports System.Windows.Forms
Imports System.Drawing
Public Class OpstEdenTabPage
    Inherits OpstTabPage


    Public Sub New(ByVal PodTip As String)
        MyBase.New(PodTip)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))
    End Sub
    Public Sub New(ByVal PodTip As String, ByVal KojEkran As TipoviEkrani)
        MyBase.New(PodTip)
        ' Any other TipoviEkrani value leaves the base page's colour and border unchanged.
        If KojEkran = TipoviEkrani.Podg Then
            Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))
            Me.BorderStyle = BorderStyle.FixedSingle
        ElseIf KojEkran = TipoviEkrani.Obr Then
            Me.BackColor = System.Drawing.Color.FromArgb(CType(247, Byte), CType(214, Byte), CType(214, Byte))
            Me.BorderStyle = BorderStyle.FixedSingle
        End If
    End Sub

    Private Sub OpstEdenTabPage_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
    End Sub

End Class
