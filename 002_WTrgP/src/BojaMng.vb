''' <summary>
''' Keeps the application's menu colours and brushes in shared fields, so a single call to
''' PostaviSemaBoi changes them for every reader of the properties. "D" selects pale green, "P"
''' selects papaya whip, and a comma-separated "R,G,B" text selects a custom colour. The menu
''' colour, MDI colour and MDI brush always change together. The active-background colour and brush
''' are fixed and never change.
''' </summary>
Public Class BojaMng
    Private Shared bBojaKvadrMeni As Color = Color.Beige
    Private Shared bBojaMdiMeni As Color = Color.Beige
    Private Shared bBojaAktivnaPozadina As Color = Color.FromArgb(189, 189, 214)

    Private Shared bBrushMdiMeni As Brush = Brushes.Beige
    Private Shared bBrushAktivnaPozadina As Brush = New SolidBrush(Color.FromArgb(189, 189, 214))

    Public Shared Sub PostaviSemaBoi(ByVal wParam As String)
        ' The "D" and "P" checks do not trim, so " D" falls through to the comma branch and,
        ' having no commas, changes nothing.
        If wParam = "D" Then
            bBojaKvadrMeni = Color.PaleGreen
            bBojaMdiMeni = Drawing.Color.PaleGreen
            bBrushMdiMeni = Brushes.PaleGreen
        ElseIf wParam = "P" Then
            bBojaKvadrMeni = Color.PapayaWhip
            bBojaMdiMeni = Drawing.Color.PapayaWhip
            bBrushMdiMeni = Brushes.PapayaWhip
        ElseIf wParam.Trim <> "" Then
            Dim sBoja As String() = wParam.Split(","c)
            ' Fewer than three parts leave the current scheme unchanged. Extra parts are ignored,
            ' so "255,200,150,9" gives red 255, green 200 and blue 150.
            If Not sBoja Is Nothing AndAlso sBoja.Length >= 3 Then
                ' Color.FromArgb throws when a component lies outside 0 to 255.
                Dim b As Color = Color.FromArgb(Konv.TxtVoInt(sBoja(0)), _
                                                Konv.TxtVoInt(sBoja(1)), _
                                                Konv.TxtVoInt(sBoja(2)))
                bBojaKvadrMeni = b
                bBojaMdiMeni = b
                bBrushMdiMeni = New SolidBrush(b)
            End If
        End If
    End Sub

    Public Shared ReadOnly Property BojaKvadrMeni() As Color
        Get
            Return bBojaKvadrMeni
        End Get
    End Property

    Public Shared ReadOnly Property BojaMdMeni() As Color
        Get
            Return bBojaMdiMeni
        End Get
    End Property

    Public Shared ReadOnly Property BojaAktivnaPozadina() As Color
        Get
            Return bBojaAktivnaPozadina
        End Get
    End Property

    Public Shared ReadOnly Property BrushMdMeni() As Brush
        Get
            Return bBrushMdiMeni
        End Get
    End Property

    Public Shared ReadOnly Property BrushAktivnaPozadina() As Brush
        Get
            Return bBrushAktivnaPozadina
        End Get
    End Property
End Class
