' A modal dialog asks for one code and records whether it matches the code expected for the chosen
' kind of authorization. Each shared Avtoriziraj function creates the form, sets PodTipLoz before
' showing it, and returns KorValidiran once it closes. The confirm button runs ProvValidiran,
' which passes the trimmed entry to AlgorPwd. AlgorPwd picks the check by PodTipLoz: a PBKDF2
' digest comparison, a number built from the date and company name, or a code built from weekday
' names. bValidiran is the only result callers read, and the cancel button and Escape both clear
' it.
Option Strict On


Public Class KorNorrelorLoz

    Private bDefKopce As DaNe = DaNe.Da
    Private bMozeEsc As Boolean = True
    Private bSirinaPole As Integer = 130
    Private bVisinaPole As Integer = 16
    ''' <summary>
    ''' Attempt limit; PremnoguObidi needs the counter to be strictly greater, so the sixth confirm
    ''' click closes the dialog.
    ''' </summary>
    Private bMaxObidi As Integer = 5
    Private bTekObidi As Integer = 0
    ''' <summary>
    ''' Starts false, so a dialog closed without a matching code reports failure to the caller.
    ''' </summary>
    Private bValidiran As Boolean = False


#Region "Osnovni funkcii"
    ''' <summary>
    ''' The controls must exist before NacrtajEkran, because it sets their properties and adds them
    ''' to the form.
    ''' </summary>
    Public Sub New()
        KopceDA = New System.Windows.Forms.Button
        KopceNE = New System.Windows.Forms.Button
        lblPoraka1 = New System.Windows.Forms.Label
        txtIzbor1 = New OpstTextBox

        NacrtajEkran()

        ' Izlez na Escape
        CancelButton = KopceNE
        ' The form sees key presses before the focused control, so Preview_KeyPress can turn Enter
        ' into Tab.
        KeyPreview = True
    End Sub

    Public ReadOnly Property KorValidiran() As Boolean
        Get
            Return bValidiran
        End Get
    End Property

    ''' <summary>
    ''' A blank entry fails without calling AlgorPwd; otherwise the result of AlgorPwd is stored in
    ''' bValidiran as well as returned.
    ''' </summary>
    Private Function ProvValidiran() As Boolean
        If txtIzbor1.Text.Trim = "" Then
            bValidiran = False
            Return False
        End If

        'proveruva dali vnesenata lozinka vo edit boxot odgovara so prasanjeto
        bValidiran = AlgorPwd(txtIzbor1.Text.Trim)
        Return bValidiran
    End Function

    Private Function PremnoguObidi() As Boolean
        If bTekObidi > bMaxObidi Then Return True
        Return False
    End Function

    Private Sub NacrtajEkran()

        ' This manager is used only to load the form icon from the MsgKraj resources; all texts
        ' come from resNacrt.
        Dim resLok As New Resources.ResourceManager(GetType(MsgKraj))
        Dim resNacrt As ResN = ResNasi.ResNorrelorDaj

        SuspendLayout()
        With KopceDA
            .Location = New Drawing.Point(74, 118)
            .Size = New Drawing.Size(80, 24)
            ' Tab indexes 100 and 101 put the buttons after the entry field, which has index 1, so
            ' Enter moves from the field to the confirm button.
            .TabIndex = 100
            .Text = resNacrt.GetStrRob("KopceVORED")
        End With

        With KopceNE
            .Location = New Drawing.Point(194, 118)
            .Size = New Drawing.Size(80, 24)
            .TabIndex = 101
            .Text = resNacrt.GetStrRob("KopceIZLEZ")
        End With


        NacrtajPrasanja(resNacrt)

        AutoScaleBaseSize = New Drawing.Size(5, 13)
        ClientSize = New Drawing.Size(294, 155)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        ' The cast is required because Option Strict On forbids the implicit conversion from
        ' Object.
        Icon = CType(resLok.GetObject("$this.Icon"), Icon)
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = resNacrt.GetStrRob("avtorizacija")
        Controls.AddRange(New System.Windows.Forms.Control() {KopceDA, _
                                                              KopceNE, _
                                                              lblPoraka1, _
                                                              txtIzbor1})

        ResumeLayout(False)
    End Sub

    Private Sub NacrtajPrasanja(ByVal resNorrelor As ResN)
        Dim FontVnesTekst As New Font(TekProm.fontTekNum, 10)
        With lblPoraka1
            .Location = New Drawing.Point(5, 18)
            .Size = New Drawing.Size(150, 16)
            .Font = FontVnesTekst
            .Text = resTek.GetStrRob("m-lozinka")
        End With

        With txtIzbor1
            .Location = New Drawing.Point(160, 18)
            .Size = New Drawing.Size(bSirinaPole, bVisinaPole)
            .TabIndex = 1
            .Font = FontVnesTekst
            .PasswordChar = "*"c
        End With

    End Sub

    ''' <summary>
    ''' On success Close is requested, but the handler still runs to the end: the field is cleared
    ''' and the counter is increased before the form actually closes.
    ''' </summary>
    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        'Proveruva dali e smestena lozinkata vo promenlivata bValidiran eq true=lozinkata e tocna, eq false= lozinkata ne e tocna
        If ProvValidiran() Then
            Close()
        End If
        txtIzbor1.Text = ""
        txtIzbor1.Focus()

        ' Every click counts, successful ones included; on the sixth click the form closes with
        ' bValidiran holding the result of that last check.
        bTekObidi += 1
        If PremnoguObidi() = True Then
            Close()
        End If
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        bValidiran = False
        Close()
    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Chr(9))
            e.Handled = True
        End If
    End Sub

    Private Sub txtIzbor1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIzbor1.Validated
        txtIzbor1.Text = txtIzbor1.Text.Trim()
    End Sub

    ''' <summary>
    ''' The three digest kinds upper-case the entry first, so they ignore case. The two grid kinds
    ''' share AlgorPwdGrid. Every other kind falls through to the weekday code below.
    ''' </summary>
    Private Function AlgorPwd(ByVal wVnese As String) As Boolean
        If bPodTipLoz = PodTipoviLoz.PromenaNaCena Then
            Return DigestNaKod(wVnese.ToUpper) = "936CCC6EC42C6E957CE83BCDE484BD6C4FDC57A7"
        ElseIf bPodTipLoz = PodTipoviLoz.PromenaCenaETC Then
            Return DigestNaKod(wVnese.ToUpper) = "5BEC364DA4A78A84B901AB56F78174AD91497B1D"
        ElseIf bPodTipLoz = PodTipoviLoz.BrisenjeBaza Then
            Return DigestNaKod(wVnese.ToUpper) = "7EBB9F0F046D74953A42868FB058ECED5D1DEA77"
        ElseIf bPodTipLoz = PodTipoviLoz.IzlezPoleGrid Then
            Return AlgorPwdGrid(wVnese)
        ElseIf bPodTipLoz = PodTipoviLoz.IzlezRedicaGrid Then
            Return AlgorPwdGrid(wVnese)
        End If

        ' DayOfWeek runs from Sunday = 0 to Saturday = 6, and DajImeDen uses the same numbering.
        Dim wtoday As DateTime = Today
        Dim wTo1 As Integer = CInt(wtoday.DayOfWeek) 'odgovara rbr vo nedelata
        Dim wKoderogengen, wDenTo1, wDenTo2, wDenTo3, wDenTo4, wPwdDen As String

        wDenTo1 = DajImeDen(wTo1)
        ' Offsets can go past 6; DajImeDen wraps them, so Friday (5) + 3 = 8 becomes 1, Monday.
        wDenTo2 = DajImeDen(wTo1 + 1)
        wDenTo3 = DajImeDen(wTo1 + 2)
        wDenTo4 = DajImeDen(wTo1 + 3)

        ' Example on a Wednesday (3): the days are Wednesday, Thursday, Friday and Saturday. The
        ' standard code takes W, h, i to give "whi". DeviznaKalk takes the second letter of the
        ' fourth day instead, giving "wai".
        If bPodTipLoz = PodTipoviLoz.DeviznaKalk Then
            wKoderogengen = wDenTo1.Substring(0, 1) & wDenTo4.Substring(1, 1) & wDenTo3.Substring(2, 1)
        Else
            wKoderogengen = wDenTo1.Substring(0, 1) & wDenTo2.Substring(1, 1) & wDenTo3.Substring(2, 1)
        End If

        ' Both sides are lower-cased, so the comparison ignores case.
        wKoderogengen = wKoderogengen.ToLower

        If wKoderogengen = wVnese.ToLower Then Return True

        Return False
    End Function
    ' The fixed codes are kept only as their PBKDF2 digests (salted with the kind of authorization),
    ' so that they can't be read from the program.
    Private Function DigestNaKod(ByVal wVnese As String) As String
        ' The salt is the enum member's name as text. With 10000 iterations, 20 bytes become 40
        ' upper-case hex digits once BitConverter's dashes are removed. That matches the form of
        ' the constants compared in AlgorPwd.
        Using wKdf As New System.Security.Cryptography.Rfc2898DeriveBytes(wVnese, System.Text.Encoding.UTF8.GetBytes(bPodTipLoz.ToString), 10000)
            Return BitConverter.ToString(wKdf.GetBytes(20)).Replace("-", "")
        End Using
    End Function
    ''' <summary>
    ''' Example: if day, month, year minus 2000 and weekday add up to 39, the number is 39 * 7877 =
    ''' 307203. The last character of the company name is appended, and the comparison ignores case.
    ''' </summary>
    Private Function AlgorPwdGrid(ByVal wVnese As String) As Boolean       'zema predvid denovi i mesec i godina
        Dim wtoday As DateTime = Today
        Dim den As Integer = wtoday.Day
        Dim mesec As Integer = wtoday.Month
        Dim godina As Integer = wtoday.Year - 2000
        Dim wTo1 As Integer = CInt(wtoday.DayOfWeek) 'odgovara rbr vo nedelata

        Dim iko As String
        Dim pwdgrd, zdruzam As String

        pwdgrd = CStr(((den + mesec + godina + wTo1) * 7877))
        zdruzam = ""
        ' A blank company name adds no suffix, so the code is the number alone.
        If TekParam.ImePret.Trim <> "" Then
            zdruzam = TekParam.ImePret.Trim.Substring(TekParam.ImePret.Trim.Length - 1)
        End If

        iko = (pwdgrd & zdruzam)

        iko = iko.ToLower

        If iko = wVnese.ToLower Then Return True


        Return False
    End Function

    ''' <summary>
    ''' Inputs 7 to 13 lose 7 to map back onto 0 to 6. The names are fixed English text, whatever
    ''' the current culture.
    ''' </summary>
    Private Function DajImeDen(ByVal RbrDen As Integer) As String
        Dim denovi As Integer = RbrDen
        If RbrDen > 6 Then
            RbrDen = RbrDen - 7
        End If
        Select Case RbrDen
            Case 0
                Return "Sunday"
            Case 1
                Return "Monday"
            Case 2
                Return "Tuesday"
            Case 3
                Return "Wednesday"
            Case 4
                Return "Thursday"
            Case 5
                Return "Friday"
            Case 6
                Return "Saturday"
        End Select
    End Function
#End Region

#Region "Funkcii za poinakvi tipovi na avtorizacija"
    ''' <summary>
    ''' Uses the default kind Standarden. The Using block disposes the form after its result has
    ''' been read, since ShowDialog leaves a closed form undisposed.
    ''' </summary>
    Public Shared Function Avtoriziraj() As Boolean
        Using wForm As New KorNorrelorLoz
            wForm.ShowDialog()
            Return wForm.KorValidiran
        End Using
    End Function
    ''' <summary>
    ''' DeviznaKalk changes only the day whose second letter goes into the weekday code.
    ''' </summary>
    Public Shared Function Avtoriziraj_Alt() As Boolean
        Using wForm As New KorNorrelorLoz
            wForm.PodTipLoz = PodTipoviLoz.DeviznaKalk
            wForm.ShowDialog()
            Return wForm.KorValidiran
        End Using
    End Function

    Public Shared Function AvtorizirajBrisenjeNaBaza() As Boolean
        Using wForm As New KorNorrelorLoz
            wForm.PodTipLoz = PodTipoviLoz.BrisenjeBaza
            wForm.ShowDialog()
            Return wForm.KorValidiran
        End Using
    End Function

    Public Shared Function AvtorizirajIzlezOdPoleGrid() As Boolean
        Using wForm As New KorNorrelorLoz
            wForm.PodTipLoz = PodTipoviLoz.IzlezPoleGrid
            wForm.ShowDialog()
            Return wForm.KorValidiran
        End Using
    End Function

    Public Shared Function AvtorizirajIzlezOdRedicaGrid() As Boolean
        Using wForm As New KorNorrelorLoz
            wForm.PodTipLoz = PodTipoviLoz.IzlezRedicaGrid
            wForm.ShowDialog()
            Return wForm.KorValidiran
        End Using
    End Function

    ''' <summary>
    ''' AlgorPwd reads this at each check, so it has to be set before the dialog is shown.
    ''' </summary>
    Public Property PodTipLoz() As PodTipoviLoz
        Get
            Return bPodTipLoz
        End Get
        Set(ByVal Value As PodTipoviLoz)
            bPodTipLoz = Value
        End Set
    End Property
    Private bPodTipLoz As PodTipoviLoz = PodTipoviLoz.Standarden


    ''' <summary>
    ''' Each member selects a check in AlgorPwd. Its name is also the PBKDF2 salt, so renaming
    ''' PromenaNaCena, PromenaCenaETC or BrisenjeBaza would change their digests.
    ''' </summary>
    Public Enum PodTipoviLoz
        Standarden
        PromenaNaCena
        PromenaCenaETC
        BrisenjeBaza
        DeviznaKalk
        IzlezPoleGrid
        IzlezRedicaGrid
    End Enum
#End Region

End Class
