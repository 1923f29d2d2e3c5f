' Label that shows an icon read from a file path fixed at construction, scaled to a requested
' height. It starts hidden and sized for height 1, and callers resize it later through Postavi.
Imports System.Windows.Forms

Public Class OpstLblSlika
    Inherits Label
    Private bLokacIkona As String
    Public Sub New(ByVal LokacIkona As String)
        bLokacIkona = LokacIkona
        CistoNov()
    End Sub

    Private Sub CistoNov()
        Me.Visible = False
        Postavi(1)
    End Sub

    Public Sub Postavi(ByVal visina As Integer)

        If visina = 0 Then visina = 1
        Dim MojaIkona As Image = Nothing
        Dim MojaMapa As Drawing.Bitmap

        Try
            MojaIkona = Image.FromFile(bLokacIkona)
            ' Width keeps the aspect ratio, so a 64x32 icon at visina 20 becomes 40x20. Any
            ' failure in this block collapses the label to 0x0.
            MojaMapa = New Drawing.Bitmap(MojaIkona, CType(visina * (MojaIkona.Width / MojaIkona.Height), Integer), visina)
            Dim StaraSlika As Image = Me.Image
            Me.Image = MojaMapa
            If StaraSlika IsNot Nothing Then StaraSlika.Dispose()
            Me.Size = New System.Drawing.Size(Me.Image.Width, Me.Image.Height)
        Catch MyEx As Exception
            Me.Size = New System.Drawing.Size(0, 0)
        Finally
            If MojaIkona IsNot Nothing Then MojaIkona.Dispose()
        End Try

    End Sub

End Class
