' Builds and tears down the left menu panel of the main form. MeniLevoPrik clears the panel
' through MeniLevoBrisi, which frees the old controls and puts back a close button and a print
' button. MeniLevoPostavi then lays out a clickable link for each option and a bold label for each
' heading. SetirajParam sets the shared font size, item width, item height and spacing that the
' layout reads, so it only affects builds that come after it. LevoAktivno gates every rebuild, and
' the printer group box is carried over from build to build instead of being disposed.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Public Class MeniLevo
    ''' <summary>
    ''' Layout settings shared by every build, in pixels except the font size in points;
    ''' SetirajParam may overwrite them.
    ''' </summary>
    Private Shared KonfOpcVisina As Integer = 15
    Private Shared KonfGoleminaFont As Integer = 9
    Private Shared KonfOpcSirina As Integer = 200
    Private Shared KonfVertRast As Integer = 10

    Public Shared Sub SetirajParam(ByVal MojaTipMaska As TekProm.TipoviMaski)

        ' Only the Gusta mask changes the settings; any other mask keeps the last values,
        ' including those left by an earlier Gusta call.
        If MojaTipMaska = TekProm.TipoviMaski.Gusta Then
            If EkranParam.TekRezolucija = EkranParam.Rezolucija.r1024_768 Then
                KonfGoleminaFont = 10
                KonfOpcSirina = 200
                KonfOpcVisina = 15
                KonfVertRast = 10
            Else
                KonfGoleminaFont = 8
                KonfOpcSirina = 140
                KonfOpcVisina = 12
                KonfVertRast = 8
            End If
        End If
    End Sub

    '****************************************************************************************
    ' ‘ункци€ MeniLevoPrik()
    '
    '******************************************************************************************

    Public Shared Sub MeniLevoPrik(ByVal Moznosti() As String)

        ' While the panel is deactivated, or either menu flag below is set, the current panel is
        ' left exactly as it is.
        If Not LevoAktivno Then
            Exit Sub
        End If

        If Zemi.MeniProdDali = "D" Then
            Exit Sub
        End If

        If Zemi.MeniOznPC <> "" Then
            Exit Sub
        End If

        ' The panel is cleared before the Nothing check, so a Nothing list leaves only the close
        ' and print buttons.
        MeniLevoBrisi()

        If Moznosti Is Nothing Then
            Exit Sub
        End If

        MeniLevoPostavi(Moznosti)

    End Sub

    Private Shared Sub MeniLevoPostavi(ByVal Moznosti() As String)
        Dim MaxElMeni As Integer
        Dim indx As Integer
        Dim Counter As Integer
        Dim MojFontLabelOpc As System.Drawing.Font
        Dim MojFontLabelKat As System.Drawing.Font
        Dim ElemSize As System.Drawing.Size
        Dim odd As Boolean

        Counter = 1
        ' Fresh fonts are made on each build; OslobodiKontroli gathers them from the controls and
        ' disposes them on the next clear.
        MojFontLabelOpc = New System.Drawing.Font(TekProm.fontTekNum, KonfGoleminaFont)
        MojFontLabelKat = New System.Drawing.Font(TekProm.fontTekNum, KonfGoleminaFont, System.Drawing.FontStyle.Bold)
        ' At least a line of the font high: Mono draws no text whose line does not fit its box.
        ElemSize = New System.Drawing.Size(KonfOpcSirina, Math.Max(KonfOpcVisina, MojFontLabelKat.Height))

        MaxElMeni = UBound(Moznosti)

        Dim lnklblOne As System.Windows.Forms.LinkLabel
        Dim lblOne As System.Windows.Forms.Label

        For indx = 0 To MaxElMeni
            odd = True
            ' An entry whose first character is "h" becomes a bold heading label; every other
            ' entry becomes a clickable option.
            If VB.Left(Moznosti(indx), 1) = "h" Then odd = False

            If odd Then
                lnklblOne = New System.Windows.Forms.LinkLabel
                With lnklblOne
                    .Size = ElemSize
                    ' Options stack downward by their index among all entries, so headings leave
                    ' gaps. With height 15 and spacing 10, index 0 sits at y 25 and index 1 at y
                    ' 50.
                    .Location = New System.Drawing.Point(5, 15 + (indx + 1) * KonfVertRast + indx * KonfOpcVisina)
                    .Font = MojFontLabelOpc
                    .ForeColor = Color.Navy
                    .Text = MeniAktSite.MeniMapIme(Moznosti(indx))
                    ' The menus' "&" shown as the tiles show it: Mono's LinkLabel draws a name with
                    ' a mnemonic in Cyrillic as scattered letters.
                    .UseMnemonic = False
                    .Name = Moznosti(indx)
                End With
            Else
                lblOne = New System.Windows.Forms.Label
                With lblOne
                    .Size = ElemSize
                    ' Headings stack upward from the panel's bottom edge. The first one, with
                    ' Counter 1, height 15 and spacing 10, sits 40 pixels above the bottom.
                    .Location = New System.Drawing.Point(5, oForm.pnlLevoPrv.Height - 5 - ((Counter + 1) * KonfVertRast + Counter * KonfOpcVisina))
                    .Font = MojFontLabelKat
                    .ForeColor = Color.Black
                    .Text = MeniAktSite.MeniMapIme(Moznosti(indx))
                    .Name = Moznosti(indx)
                End With
            End If

            If Not odd Then
                oForm.pnlLevoPrv.Controls.Add(lblOne)
                lblOne.ForeColor = Color.Black
                Counter = Counter + 1
            Else
                ' An option is shown only when per-user special menus are off and the user either
                ' has no menu rights or has an entry in htMoznostiMap. The Click handler is
                ' attached either way.
                If Not MeniParam.SpecMenijaPoKor Then
                    If (Not PrivKor.Meni_Ima) OrElse (Not MeniDef.htMoznostiMap.Item(lnklblOne.Name) Is Nothing) Then
                        oForm.pnlLevoPrv.Controls.Add(lnklblOne)
                    End If
                End If
                AddHandler lnklblOne.Click, AddressOf Opcija_Click
            End If

        Next

        ' The printer box survives each clear, so it is re-added here and reopened on top if it
        ' was open before.
        oForm.pnlLevoPrv.Controls.Add(oForm.grboxPrinteri)
        oForm.grboxPrinteri.Location = New System.Drawing.Point(0, 25)
        If oForm.grboxPrinteri.Tag = "M" Then oForm.grboxPrinteri.BringToFront()


    End Sub
    Private Shared Sub MeniLevoBrisi()
        Dim bttnEx, bttnPrint As System.Windows.Forms.Button
        Dim ikona As System.Drawing.Image

        OslobodiKontroli()

        bttnEx = New System.Windows.Forms.Button
        oForm.pnlLevoPrv.Controls.Add(bttnEx)
        bttnEx.Location = New System.Drawing.Point(0, 0)
        bttnEx.Size = New System.Drawing.Size(20, 20)
        bttnEx.FlatStyle = FlatStyle.Popup
        bttnEx.TextAlign = ContentAlignment.TopRight
        bttnEx.Text = "X"
        bttnEx.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        bttnEx.BackColor = SystemColors.ScrollBar
        AddHandler bttnEx.Click, AddressOf Gore_Click

        bttnPrint = New System.Windows.Forms.Button
        oForm.pnlLevoPrv.Controls.Add(bttnPrint)
        bttnPrint.Location = New System.Drawing.Point(bttnEx.Left + bttnEx.Width + 5, 0)
        bttnPrint.Size = New System.Drawing.Size(20, 20)
        bttnPrint.FlatStyle = FlatStyle.Popup
        bttnPrint.TextAlign = ContentAlignment.TopRight
        ' Image.FromFile keeps the file open while the image lives. Copying it into a new Bitmap
        ' lets the file be released at once, while the button keeps its own copy, which
        ' OslobodiPodocna disposes later.
        ikona = System.Drawing.Image.FromFile(PatekaExe & "print.ico")
        bttnPrint.Image = New System.Drawing.Bitmap(ikona)
        ikona.Dispose()
        bttnPrint.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        bttnPrint.BackColor = SystemColors.Info
        bttnPrint.ImageAlign = ContentAlignment.MiddleCenter
        AddHandler bttnPrint.Click, AddressOf Print_Click
    End Sub

    Private Shared Sub OslobodiKontroli()
        ' The controls are copied out first because Clear empties the collection that still has to
        ' be disposed.
        Dim kontroli(oForm.pnlLevoPrv.Controls.Count - 1) As System.Windows.Forms.Control
        Dim fontovi As New System.Collections.ArrayList
        Dim ctl As System.Windows.Forms.Control

        oForm.pnlLevoPrv.Controls.CopyTo(kontroli, 0)
        For Each ctl In kontroli
            ' Each distinct font is listed once so it is disposed once. The panel's own font is
            ' skipped because a control with no font of its own reports its parent's.
            If Not ctl Is oForm.grboxPrinteri AndAlso Not ctl.Font Is oForm.pnlLevoPrv.Font AndAlso Not fontovi.Contains(ctl.Font) Then fontovi.Add(ctl.Font)
        Next
        oForm.pnlLevoPrv.Controls.Clear()
        ' An option or the close button clears the panel from inside its own Click, and the
        ' control still works on itself after the handler returns, so the old controls are
        ' disposed only once the current event is over.
        If oForm.IsHandleCreated Then
            oForm.BeginInvoke(New Action(Of System.Windows.Forms.Control(), System.Collections.ArrayList)(AddressOf OslobodiPodocna), kontroli, fontovi)
        Else
            OslobodiPodocna(kontroli, fontovi)
        End If
    End Sub

    Private Shared Sub OslobodiPodocna(ByVal kontroli() As System.Windows.Forms.Control, ByVal fontovi As System.Collections.ArrayList)
        Dim ctl As System.Windows.Forms.Control
        Dim fnt As System.Drawing.Font

        For Each ctl In kontroli
            ' The printer group box is reused by the next build, so it is never disposed.
            If Not ctl Is oForm.grboxPrinteri Then
                If TypeOf ctl Is System.Windows.Forms.ButtonBase AndAlso Not CType(ctl, System.Windows.Forms.ButtonBase).Image Is Nothing Then
                    CType(ctl, System.Windows.Forms.ButtonBase).Image.Dispose()
                End If
                ctl.Dispose()
            End If
        Next
        For Each fnt In fontovi
            fnt.Dispose()
        Next
    End Sub

    Private Shared Sub Gore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeaktLevo()
    End Sub

    Private Shared Sub Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A Tag of "M" marks the printer box as open. Closing it shrinks it to zero size, sends it
        ' behind the other controls and empties the printer text.
        If oForm.grboxPrinteri.Tag = "M" Then
            oForm.lstPrinteri.Text = ""
            oForm.grboxPrinteri.Size = New Size(0, 0)
            oForm.grboxPrinteri.SendToBack()
            oForm.grboxPrinteri.Tag = ""
        Else
            oForm.grboxPrinteri.Size = New Size(150, 50)
            oForm.grboxPrinteri.BringToFront()
            oForm.grboxPrinteri.Tag = "M"
        End If
    End Sub
    Private Shared Sub Opcija_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Name holds the raw menu entry set in MeniLevoPostavi, read late-bound under Option
        ' Strict Off.
        MeniAktSite.MeniAkt(sender.Name)

    End Sub

    ''' <summary>
    ''' When False, MeniLevoPrik ignores every request, so the panel stays empty until AktLevo is
    ''' called.
    ''' </summary>
    Public Shared LevoAktivno As Boolean = True

    Public Shared Sub AktDeaktToggle()
        If LevoAktivno Then DeaktLevo() Else AktLevo()
    End Sub

    Public Shared Sub DeaktLevo()
        OslobodiKontroli()
        LevoAktivno = False
        modPrv.oForm.LevPanelGolemina(False)
    End Sub

    Public Shared Sub AktLevo()
        LevoAktivno = True
        ' No controls are rebuilt here; the options appear again on the next MeniLevoPrik call.
        modPrv.oForm.LevPanelGolemina(True)
    End Sub

End Class
