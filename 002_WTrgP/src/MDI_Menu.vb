' Builds the main form's menu bar from nested string-array definitions and paints its items.
' MeniMdi.MeniNacrtaj chooses one definition table from global settings and adds a top-level menu
' for each row. It fills each menu with MeniMdiOpcija items, and for codes ending in "+" it calls
' RekurzMeniNacrtaj, which looks them up in the additional definitions. Every item carries an
' option code, and Meni_Click passes that code to MeniAktSite.MeniAkt. MeniMdiOpcija measures and
' paints itself once it is given a font or an image. The shared MojFont is created in MeniNacrtaj
' before any item is built, and the recursive helper relies on that order.
Option Strict On
Option Explicit On

Public Class MeniMdiOpcija
    Inherits System.Windows.Forms.MenuItem

    ''' <summary>
    ''' Option code handed to MeniAktSite.MeniAkt on click; the value "-" also makes OnDrawItem
    ''' paint a separator line instead of text.
    ''' </summary>
    Private bKodOpcija As String
    ''' <summary>
    ''' Default 8-point font; it stays in use when an item is owner-drawn only because it has an
    ''' image.
    ''' </summary>
    Dim Fontot As New Font(TekProm.fontTekNum, 8)
    Dim BojaTekst As Color = Color.Black
    ''' <summary>
    ''' Same colour as normal text, so a selected item differs only by its background brush and
    ''' border.
    ''' </summary>
    Dim BojaAktivenTekst As Color = Color.Black
    Dim BrushPozadina As Brush = BojaMng.BrushMdMeni
    Dim BrushAktivnaPozadina As Brush = BojaMng.BrushAktivnaPozadina

    ''' <summary>
    ''' Owner drawing is switched on only when a font is supplied; with Nothing the item keeps the
    ''' standard system rendering.
    ''' </summary>
    Sub New(ByVal Text As String, ByVal OnClick As EventHandler, ByVal KodOpcija As String, ByVal MojFont As Font)
        MyBase.New(Text, OnClick)
        bKodOpcija = KodOpcija
        If Not MojFont Is Nothing Then
            Fontot = MojFont
            OwnerDraw = True
        End If
    End Sub

    ''' <summary>
    ''' A font or an image on its own is enough to enable owner drawing; with an image but no font
    ''' the default Fontot is used for text.
    ''' </summary>
    Sub New(ByVal Text As String, ByVal OnClick As EventHandler, ByVal KodOpcija As String, ByVal MojFont As Font, ByVal KojImage As Image)
        MyBase.New(Text, OnClick)
        bKodOpcija = KodOpcija
        If Not MojFont Is Nothing Then
            Fontot = MojFont
            OwnerDraw = True
        End If
        If Not KojImage Is Nothing Then
            Image = KojImage
            OwnerDraw = True
        End If
    End Sub

    Protected Overloads Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)
        ' Height adds 5 pixels to the text height, and width adds 30 to leave room for the
        ' 25-pixel image gutter. For example, a measured size of 120.4 by 13.6 gives a width of
        ' 150 and a height of 19 (CInt rounds 18.6 up).
        e.ItemHeight = CInt(e.Graphics.MeasureString(Text, Fontot).Height + 5)
        e.ItemWidth = CInt(e.Graphics.MeasureString(Text, Fontot).Width + 30)
    End Sub

    Protected Overloads Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)

        MyBase.OnDrawItem(e)

        ' The Enabled test comes first, so a disabled item is never drawn highlighted, even while
        ' it is selected.
        Dim Oznacena As Boolean
        Oznacena = False

        Dim BojaTekstOBJ As Color
        If Not Enabled Then

            BojaTekstOBJ = SystemColors.GrayText

        ElseIf (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

            Oznacena = True
            BojaTekstOBJ = BojaAktivenTekst

        Else

            BojaTekstOBJ = BojaTekst

        End If
        ' Background and text start 25 pixels in from the left edge of the item; the image is
        ' drawn in that strip at offset 3.
        Dim X As Integer = e.Bounds.Left + 25
        Dim Y As Integer = e.Bounds.Top + 2
        Dim W As Integer = e.Bounds.Width
        Dim H As Integer = e.Bounds.Height

        ' The separator test uses the option code, not the displayed text.
        If bKodOpcija = "-" Then
            Dim SeperPen As New Pen(BojaTekstOBJ, 1)
            e.Graphics.FillRectangle(BrushPozadina, X, Y, W, H)
            ' With a height of 20, Y is the top plus 2, so the line is drawn at the top plus 12.
            e.Graphics.DrawLine(SeperPen, X + 3, Y + H \ 2, X + W - 6, Y + H \ 2)
            SeperPen.Dispose()
        ElseIf Oznacena Then
            Dim BorderPen As New Pen(BojaTekstOBJ, 1)
            e.Graphics.FillRectangle(BrushAktivnaPozadina, X, Y, W, H)
            ' these are bounds, so the drawn pixel is at offset + width - 1.
            e.Graphics.DrawRectangle(BorderPen, X, Y, W, H - 1)
            BorderPen.Dispose()
            Using TekstBrush As New SolidBrush(BojaTekstOBJ)
                e.Graphics.DrawString(Text, Fontot, TekstBrush, X, Y + 2)
            End Using
        Else
            e.Graphics.FillRectangle(BrushPozadina, X, Y, W, H)
            Using TekstBrush As New SolidBrush(BojaTekstOBJ)
                e.Graphics.DrawString(Text, Fontot, TekstBrush, X, Y + 2)
            End Using
        End If

        ' The image is drawn last, over the background, and a disabled item gets a greyed copy on
        ' the system menu colour.
        If Not Image Is Nothing Then
            If Not Enabled Then
                ControlPaint.DrawImageDisabled(e.Graphics, Image, e.Bounds.Left + 3, e.Bounds.Top + 2, SystemColors.Menu)
            Else
                e.Graphics.DrawImage(Image, e.Bounds.Left + 3, e.Bounds.Top + 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Read by Meni_Click to decide which action to run.
    ''' </summary>
    Property KodOpcija() As String
        Get
            Return bKodOpcija
        End Get
        Set(ByVal Value As String)
            bKodOpcija = Value
        End Set
    End Property

    ''' <summary>
    ''' The copy (Mono's MDI window merges copies of the menu while a screen is maximised) is a
    ''' MeniMdiOpcija too, with the same code, font and image.
    ''' </summary>
    Public Overloads Overrides Function CloneMenu() As MenuItem
        ' The copy starts with empty text and no handler, and CloneMenu(Me) then copies this
        ' item's MenuItem state onto it. Passing Fontot, which is never Nothing, makes sure the
        ' copy is owner-drawn as well.
        Dim Kopija As New MeniMdiOpcija("", Nothing, bKodOpcija, Fontot, bImage)
        Kopija.CloneMenu(Me)
        Return Kopija
    End Function

    ''' <summary>
    ''' Backing field for Image; it is set by the second constructor and passed on to copies.
    ''' </summary>
    Private bImage As Image

    Property Image() As Image
        Get
            Return bImage
        End Get
        Set(ByVal Value As Image)
            bImage = Value
        End Set
    End Property
End Class

Public Class MeniMdi

    ''' <summary>
    ''' Created in MeniNacrtaj and shared by every item, including those built by the recursive
    ''' helper.
    ''' </summary>
    Private Shared MojFont As Font
    ''' <summary>
    ''' Point size for MojFont; SetirajParam changes it only for the Gusta layout.
    ''' </summary>
    Private Shared KonfGoleminaFont As Integer = 10
    ''' <summary>
    ''' Prefixed to every option's text but not to nested submenu headings.
    ''' </summary>
    Private Shared bPad As String = " "

    ''' <summary>
    ''' For Gusta the size is 9 at 800x600 and 10 otherwise; Mala leaves the current value
    ''' unchanged.
    ''' </summary>
    Private Shared Sub SetirajParam(ByVal MojaTipMaska As TekProm.TipoviMaski)
        If MojaTipMaska = TekProm.TipoviMaski.Gusta Then
            If EkranParam.TekRezolucija = EkranParam.Rezolucija.r_800_600 Then
                KonfGoleminaFont = 9
            Else
                KonfGoleminaFont = 10
            End If
        ElseIf MojaTipMaska = TekProm.TipoviMaski.Mala Then
        End If
    End Sub

    Public Shared Sub MeniNacrtaj(ByVal Glavnata As Form)
        Dim wMeniPodIme As String
        Dim wIndex As Integer
        Dim wPodMeni As String
        ' Joined directly in front of the image file names returned by MeniDef.DajSlika.
        Dim PrefIc As String = PatekaExe
        SetirajParam(TekProm.TipoviMaski.Gusta)
        MojFont = New Font(TekProm.fontTekNum, KonfGoleminaFont)
        ' Runs before any DajSlika lookup in the loops below.
        MeniDef.InicSlikiMap()

        Dim PodMeni As MenuItem
        Dim ImageSlika As Bitmap
        Dim PodSlika As String

        Dim MeniDefPole()() As String
        Dim MeniDodMdiPole()() As String
        Dim index As Integer
        ' When a PC or group marker is set, the full definition is used and the additional table
        ' becomes a single empty row, so "+" codes are looked up in that empty table.
        If Zemi.MeniOznPC <> "" Then
            MeniDefPole = MeniDef.MdiMeniDefinicija
            Dim MeniDodMdiPole_Prazna()() As String = {New String() {}}
            MeniDodMdiPole = MeniDodMdiPole_Prazna
        Else
            If TekParam.MeniSistem = "K" Then
                MeniDefPole = MeniDef.MdiMeniSamoXDefinicija
            ElseIf Zemi.MeniProdDali = "D" Then
                MeniDefPole = MeniDef.MdiMeniSamoProdDefinicija
            Else
                MeniDefPole = MeniDef.MdiMeniDefinicija
            End If
            MeniDodMdiPole = MeniDef.MdiMeniDodatniDefinicija
        End If

        ' In each row, element 0 is the name key of the top-level menu and elements 1 onward are
        ' option codes.
        For index = 0 To UBound(MeniDefPole)

            wMeniPodIme = MeniAktSite.MeniMapIme(MeniDefPole(index)(0).ToString)

            PodMeni = Glavnata.Menu.MenuItems.Add(wMeniPodIme)

            'Dodaj gi opciite vo podmenito
            With PodMeni
                ' The first top-level menu also receives the list of open MDI child windows.
                If index = 0 Then .MdiList = True
                For wIndex = 1 To UBound(MeniDefPole(index))
                    wPodMeni = MeniDefPole(index)(wIndex)
                    ' A trailing "+" marks a nested submenu that is defined in the additional
                    ' table.
                    If wPodMeni.EndsWith("+") Then
                        RekurzMeniNacrtaj(PodMeni, wPodMeni, MeniDodMdiPole)
                    Else
                        ' Separators get no image but still carry the click handler, with code
                        ' "-".
                        If wPodMeni = "-" Then
                            wMeniPodIme = bPad + MeniAktSite.MeniMapIme(wPodMeni)
                            PodMeni.MenuItems.Add(New MeniMdiOpcija(wMeniPodIme, New EventHandler(AddressOf Meni_Click), wPodMeni, MojFont))
                        Else
                            wMeniPodIme = bPad + MeniAktSite.MeniMapIme(wPodMeni)
                            PodSlika = MeniDef.DajSlika(wPodMeni)
                            If PodSlika Is Nothing Then
                                ImageSlika = Nothing
                            Else
                                ' The bitmap is loaded from disk for every item, and a missing
                                ' file makes the Bitmap constructor throw out of MeniNacrtaj.
                                ImageSlika = New Bitmap(PrefIc & PodSlika)
                            End If
                            PodMeni.MenuItems.Add(New MeniMdiOpcija(wMeniPodIme, New EventHandler(AddressOf Meni_Click), wPodMeni, MojFont, ImageSlika))
                        End If
                    End If
                Next
            End With
        Next
    End Sub

    Private Shared Sub RekurzMeniNacrtaj(ByVal PrethMeni As MenuItem, ByVal KodAkcija As String, ByVal MeniDodMdiPole()() As String)
        Dim acMeniZaVcituvanje() As String
        Dim PodPodMeni As MenuItem
        Dim wMeniPodIme As String

        Dim indexMain As Integer
        ' Removes the trailing "+", so "abc+" is looked up as "abc".
        Dim wOsnMen As String = KodAkcija.Substring(0, KodAkcija.Length - 1)
        Dim PrefIc As String = PatekaExe

        ' If the code is not found, nothing is added and the "+" entry disappears from the menu.
        If MeniDef.LocirajMeni(wOsnMen, acMeniZaVcituvanje, MeniDodMdiPole) Then

            wMeniPodIme = MeniAktSite.MeniMapIme(acMeniZaVcituvanje(0).ToString)

            ' The submenu heading is also a MeniMdiOpcija, keeps its "+" code and has no image.
            PodPodMeni = New MeniMdiOpcija(wMeniPodIme, New EventHandler(AddressOf Meni_Click), KodAkcija, MojFont)
            PrethMeni.MenuItems.Add(PodPodMeni)


            ' Nested entries follow the same rules as top-level ones, so submenus can nest to any
            ' depth.
            For indexMain = 1 To UBound(acMeniZaVcituvanje)
                KodAkcija = acMeniZaVcituvanje(indexMain)

                If KodAkcija.EndsWith("+") Then
                    RekurzMeniNacrtaj(PodPodMeni, KodAkcija, MeniDodMdiPole)
                Else
                    If KodAkcija = "-" Then
                        wMeniPodIme = bPad & MeniAktSite.MeniMapIme(KodAkcija)
                        PodPodMeni.MenuItems.Add(New MeniMdiOpcija(wMeniPodIme, New EventHandler(AddressOf Meni_Click), KodAkcija, MojFont))
                    Else
                        wMeniPodIme = bPad & MeniAktSite.MeniMapIme(KodAkcija)
                        Dim PodSlika As String = MeniDef.DajSlika(KodAkcija)
                        Dim ImageSlika As Bitmap
                        If PodSlika Is Nothing Then
                            ImageSlika = Nothing
                        Else
                            ImageSlika = New Bitmap(PrefIc & PodSlika)
                        End If
                        PodPodMeni.MenuItems.Add(New MeniMdiOpcija(wMeniPodIme, New EventHandler(AddressOf Meni_Click), KodAkcija, MojFont, ImageSlika))
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The cast holds because only MeniMdiOpcija items (and their copies, see CloneMenu) are given
    ''' this handler here.
    ''' </summary>
    Private Shared Sub Meni_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim miSender As MeniMdiOpcija = CType(sender, MeniMdiOpcija)
        ' Separators also dispatch here, with the code "-".
        MeniAktSite.MeniAkt(miSender.KodOpcija)
    End Sub

End Class
