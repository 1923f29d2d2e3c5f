''' <summary>
''' Dialozi za izbor. Opcii (i OpciiDat) prasuva edna ili povekje vrednosti: po naslovot doagaat
''' prasanje, vrednost (ByRef) i po nea po zelba sifrovnik so dolzina ("OrgEd", 3), samo dolzina (8),
''' objasnuvanje "(1 - n)", True/False (dali se menuva), DaNe (dali moze prazno) i potoa slednoto
''' prasanje. OpciiGrp/OpciiGrpRes davaat eden izbor (od 1, 0 koga se otkaze), OpciiOpt i OpciiChk
''' davaat pole so izbranite (od 0). Tekstovite se kluci od ResNorrelor; kluc bez tekst se pokazuva
''' kakov sto e, a so EkranOpst.PrefixNeKod e cist tekst.
''' </summary>
Public Class Izbor
    Inherits System.Windows.Forms.Form

    ''' <summary>Edno prasanje od dijalogot, kako sto go dava povikot.</summary>
    Private Class Prasanje
        Public Tekst As String
        Public Vrednost As Object
        ''' <summary>
        ''' This is the type of the passed value, or String when the value was Nothing. It decides
        ''' which control NacrtajEkran builds and how VrednostOdPole converts the answer back.
        ''' </summary>
        Public Tip As Type
        ''' <summary>
        ''' This is the index in the Arg array where the value came from, so the answer is written
        ''' back to the same slot the Opcii overload reads.
        ''' </summary>
        Public KojArg As Integer
        Public Tabela As String = ""
        ''' <summary>
        ''' The first numeric extra after the value sets this and Dolz. Any later numbers go into
        ''' Dodatni.
        ''' </summary>
        Public ImaDolz As Boolean = False
        Public Dolz As Integer = 0
        ' Po dolzinata: pomestuvanje i sirina na imeto od sifrovnikot (-70, 200).
        Public Dodatni As New List(Of Integer)
        ''' <summary>
        ''' A False extra disables the field. Disabled fields get no focus, are not validated and
        ''' are never treated as the last field, but they are still written back.
        ''' </summary>
        Public MozeMenuva As Boolean = True
        ''' <summary>
        ''' This is used only by the table-code field (TugaSifra). Set it with DaNe.Da.
        ''' </summary>
        Public MozePrazna As Boolean = False
        Public Objasnuvanje As String = ""
        ''' <summary>
        ''' NacrtajEkran creates this control. It is Nothing until then.
        ''' </summary>
        Public Pole As Control
    End Class

    ''' <summary>
    ''' This list is shared with Prasaj, which reads each question's Pole after ShowDialog returns.
    ''' </summary>
    Private bPrasanja As List(Of Prasanje)
    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private WithEvents KopceNE As New System.Windows.Forms.Button
    ''' <summary>
    ''' This single provider is passed to every TugaSifra on the form.
    ''' </summary>
    Private bGreska As New ErrorProvider

    ''' <summary>Prazen dijalog; go koristi podrazbiranata instanca (With Izbor ... .Opcii).</summary>
    Public Sub New()
        ' With no questions the form shows only the two buttons and is 300 wide, because wMaxX
        ' starts at 280.
        Me.New("", New List(Of Prasanje))
    End Sub

    Private Sub New(ByVal Naslov As String, ByVal Prasanja As List(Of Prasanje))
        MyBase.New()
        bPrasanja = Prasanja
        Me.Text = TekstOd(Naslov)
        ' The controls are built before KopceNE is made the cancel button, so Esc clicks KopceNE
        ' and the answer is No.
        NacrtajEkran()
        Me.KeyPreview = True
        Me.CancelButton = KopceNE
    End Sub

    Private Sub NacrtajEkran()
        Dim rm As ResN = ResNasi.ResNorrelorDaj()
        Dim Fnt As New System.Drawing.Font(TekProm.fontTek, 10)
        ' Each question takes a 30-pixel row starting at y 15.
        Dim wY As Integer = 15
        Dim wSirLbl As Integer = 0
        ' The layout width never drops below 280, so the form is at least 300 wide.
        Dim wMaxX As Integer = 280

        SuspendLayout()
        For Each P As Prasanje In bPrasanja
            ' The first pass measures every label so all fields line up in one column. For
            ' example, a widest label of 120 puts the fields at x 145.
            wSirLbl = Math.Max(wSirLbl, TextRenderer.MeasureText(TekstOd(P.Tekst), Fnt).Width)
        Next
        Dim wPoleX As Integer = 15 + wSirLbl + 10

        For Each P As Prasanje In bPrasanja
            Dim Lbl As New Label
            Lbl.Text = TekstOd(P.Tekst)
            Lbl.Font = Fnt
            Lbl.AutoSize = True
            Lbl.Location = New System.Drawing.Point(15, wY + 3)
            Controls.Add(Lbl)

            ' The width is the length, or 10 when there is none, with a minimum of 2, times 9 plus
            ' 10. Length 3 gives 37, no length gives 100, and length 1 gives 28.
            Dim wSirPole As Integer = Math.Max(If(P.ImaDolz AndAlso P.Dolz > 0, P.Dolz, 10), 2) * 9 + 10
            Dim wDesno As Integer
            ' The checks run in this order: Boolean, then Date, then table, then numeric types,
            ' then any other type as text. So a Date or Boolean value never gets a table field.
            If P.Tip Is GetType(Boolean) Then
                Dim Chk As New OpstCheckBox
                Chk.Checked = CBool(P.Vrednost)
                Chk.Size = New System.Drawing.Size(20, 20)
                P.Pole = Chk
            ElseIf P.Tip Is GetType(Date) Then
                Dim Dat As New DatumTextBox(False)
                Dim wDat As Date = CDate(P.Vrednost)
                ' A date outside the control's range leaves the control's own value, and that
                ' value is what comes back.
                If wDat >= Dat.MinDate AndAlso wDat <= Dat.MaxDate Then Dat.Value = wDat
                Dat.Size = New System.Drawing.Size(110, 22)
                P.Pole = Dat
            ElseIf P.Tabela <> "" Then
                Dim LblIme As New Label
                LblIme.Font = Fnt
                LblIme.AutoSize = False
                Dim Tuga As New TugaSifra(P.Tabela, P.Dolz, LblIme, bGreska, P.MozePrazna)
                Tuga.Text = Konv.ObjVoStr(P.Vrednost)
                Tuga.Size = New System.Drawing.Size(wSirPole, 22)
                ' Dodatni(0) shifts the name label and Dodatni(1) sets its width. They default to
                ' 0 and 200.
                Dim wPom As Integer = If(P.Dodatni.Count > 0, P.Dodatni(0), 0)
                Dim wSirIme As Integer = If(P.Dodatni.Count > 1, P.Dodatni(1), 200)
                LblIme.Location = New System.Drawing.Point(wPoleX + wSirPole + 10 + wPom, wY + 3)
                LblIme.Size = New System.Drawing.Size(wSirIme, 20)
                Controls.Add(LblIme)
                ' A wide name label can widen the whole form.
                wMaxX = Math.Max(wMaxX, LblIme.Right)
                P.Pole = Tuga
            ElseIf IsNumericTip(P.Tip) Then
                ' True is passed for the integer types and False for Decimal, Double and Single.
                Dim Num As New NumTextBox(P.Tip Is GetType(Integer) OrElse P.Tip Is GetType(Short) OrElse P.Tip Is GetType(Long) OrElse P.Tip Is GetType(Byte))
                Num.Text = Konv.ObjVoStr(P.Vrednost)
                Num.Size = New System.Drawing.Size(wSirPole, 22)
                P.Pole = Num
            Else
                Dim Txt As New OpstTextBox
                If P.ImaDolz AndAlso P.Dolz > 0 Then Txt.MaxLength = P.Dolz
                Txt.Text = Konv.ObjVoStr(P.Vrednost)
                Txt.Size = New System.Drawing.Size(wSirPole, 22)
                P.Pole = Txt
            End If
            P.Pole.Font = Fnt
            P.Pole.Location = New System.Drawing.Point(wPoleX, wY)
            P.Pole.Enabled = P.MozeMenuva
            Controls.Add(P.Pole)
            wDesno = P.Pole.Right

            If P.Objasnuvanje <> "" Then
                Dim LblObj As New Label
                LblObj.Text = P.Objasnuvanje
                LblObj.Font = Fnt
                LblObj.AutoSize = True
                LblObj.Location = New System.Drawing.Point(wDesno + 10, wY + 3)
                Controls.Add(LblObj)
                ' The explanation label counts toward the row's right edge, so the form widens to
                ' fit it.
                wDesno = wDesno + 10 + LblObj.PreferredWidth
            End If
            wMaxX = Math.Max(wMaxX, wDesno)
            wY = wY + 30
        Next

        KopceDA.Text = rm.GetStrRob("KopceVORED")
        KopceNE.Text = rm.GetStrRob("KopceNE")
        KopceDA.Size = New System.Drawing.Size(80, 24)
        KopceNE.Size = New System.Drawing.Size(80, 24)
        ' The buttons are centred 20 pixels apart. For example, a width of 300 puts KopceDA at 60
        ' and KopceNE at 160.
        Dim wSirForma As Integer = wMaxX + 20
        KopceDA.Location = New System.Drawing.Point(wSirForma \ 2 - 90, wY + 10)
        KopceNE.Location = New System.Drawing.Point(wSirForma \ 2 + 10, wY + 10)
        Controls.AddRange(New System.Windows.Forms.Control() {KopceDA, KopceNE})

        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ' The height leaves room below the last row for the buttons at wY + 10.
        ClientSize = New System.Drawing.Size(wSirForma, wY + 50)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ResumeLayout(False)
    End Sub

    Private Sub Izbor_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        For Each P As Prasanje In bPrasanja
            ' Focus goes to the first enabled field in question order. If every field is disabled,
            ' focus stays where the form puts it.
            If P.Pole.Enabled Then P.Pole.Focus() : Exit For
        Next
    End Sub

    ''' <summary>Enter odi na slednoto pole; na poslednoto (ili na KopceDA) go potvrduva izborot.</summary>
    Private Sub Izbor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview lets the form see Enter before the control does. All other keys pass through
        ' untouched.
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Suppressing the key stops Enter from also reaching the focused control.
        e.Handled = True : e.SuppressKeyPress = True
        If ActiveControl Is KopceNE Then
            DialogResult = DialogResult.No
            Exit Sub
        End If
        ' When the focused text box's VoRed returns False, Enter does nothing and focus stays on
        ' it.
        If TypeOf ActiveControl Is OpstTextBox AndAlso Not CType(ActiveControl, OpstTextBox).VoRed() Then Exit Sub
        Dim Posleden As Control = Nothing
        For Each P As Prasanje In bPrasanja
            ' This finds the last enabled field in question order. Enter there confirms instead of
            ' moving on.
            If P.Pole.Enabled Then Posleden = P.Pole
        Next
        If ActiveControl Is KopceDA OrElse ActiveControl Is Posleden Then
            Potvrdi()
        Else
            ' Enter moves to the next tab stop and wraps around from the end.
            SelectNextControl(ActiveControl, True, True, True, True)
        End If
    End Sub

    Private Sub KopceDA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Potvrdi()
    End Sub

    Private Sub KopceNE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        DialogResult = DialogResult.No
    End Sub

    Private Sub Potvrdi()
        For Each P As Prasanje In bPrasanja
            ' Every enabled text field is checked in order. The first whose VoRed returns False
            ' gets focus and the dialog stays open.
            If P.Pole.Enabled AndAlso TypeOf P.Pole Is OpstTextBox AndAlso Not CType(P.Pole, OpstTextBox).VoRed() Then
                P.Pole.Focus()
                Exit Sub
            End If
        Next
        ' Yes is set only after every check passes. Prasaj treats anything else as a refusal.
        DialogResult = DialogResult.Yes
    End Sub

    ''' <summary>Vrednosta od poleto, vo tipot sto go imase vrednosta na povikot.</summary>
    Private Shared Function VrednostOdPole(ByVal P As Prasanje) As Object
        ' Checkboxes and dates are read by control type. Other answers are read by the original
        ' value's type.
        If TypeOf P.Pole Is OpstCheckBox Then Return CType(P.Pole, OpstCheckBox).Checked
        If TypeOf P.Pole Is DatumTextBox Then Return CType(P.Pole, DatumTextBox).Value.Date
        If P.Tip Is GetType(String) Then Return P.Pole.Text
        ' The text is read as a decimal and then converted to the original type. For example, "12"
        ' for an Integer gives 12, and "2.5" rounds to 2.
        If IsNumericTip(P.Tip) Then Return Convert.ChangeType(Konv.TxtVoDec(P.Pole.Text), P.Tip)
        ' For any other type, the value from the call is returned as it was given.
        Return P.Vrednost
    End Function

    Private Shared Function IsNumericTip(ByVal Tip As Type) As Boolean
        Select Case Type.GetTypeCode(Tip)
            Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Decimal, TypeCode.Double, TypeCode.Single
                ' Enums report an integer type code, so they are excluded here and fall through to
                ' text fields.
                Return Not Tip.IsEnum
        End Select
        Return False
    End Function

    ''' <summary>Tekstot na klucot od ResNorrelor; kluc bez tekst (ili vekje tekst) ostanuva kakov sto e.</summary>
    Private Shared Function TekstOd(ByVal Kluc As String) As String
        If Kluc Is Nothing Then Return ""
        ' A key with PrefixNeKod is returned as plain text without the prefix.
        If Kluc.StartsWith(EkranOpst.PrefixNeKod) Then Return EkranOpst.OcistiOdPrefix(Kluc, EkranOpst.PrefixNeKod)
        Dim wTekst As String = ResNasi.ResNorrelorDaj().GetStrRob(Kluc)
        If wTekst = "" Then Return Kluc
        Return wTekst
    End Function

    ''' <summary>Ime na sifrovnik: zbor so golema pocetna bukva, bez crticki i prazni mesta (OrgEd, KatArt).</summary>
    Private Shared Function LiciNaTabela(ByVal Zbor As String) As Boolean
        ' The first character must be an ASCII capital letter, and every character must be a
        ' letter or a digit.
        If Zbor = "" OrElse Not (Zbor(0) >= "A"c AndAlso Zbor(0) <= "Z"c) Then Return False
        For Each c As Char In Zbor
            If Not Char.IsLetterOrDigit(c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Gi cita argumentite po naslovot (prasanje, vrednost, dodatoci ...) i go pokazuva dijalogot.
    ''' Na potvrda gi vrakja vrednostite vo Arg i dava True.
    ''' </summary>
    Private Shared Function Prasaj(ByVal Naslov As String, ByVal Arg() As Object) As Boolean
        Dim Lista As New List(Of Prasanje)
        Dim i As Integer = 0
        While i < Arg.Length
            ' Zbor na krajot bez vrednost ("D", "") nema sto da prasa.
            If Not TypeOf Arg(i) Is String OrElse i + 1 >= Arg.Length Then
                i += 1
                Continue While
            End If
            Dim P As New Prasanje
            P.Tekst = CStr(Arg(i))
            P.Vrednost = Arg(i + 1)
            P.KojArg = i + 1
            ' A Nothing value becomes a String question. Its answer comes back as the field's
            ' text.
            If P.Vrednost Is Nothing Then P.Tip = GetType(String) Else P.Tip = P.Vrednost.GetType
            i += 2
            ' Extras are consumed until an argument matches none of the rules below. That argument
            ' starts the next question.
            Do While i < Arg.Length
                Dim a As Object = Arg(i)
                If a Is Nothing Then
                    i += 1
                ElseIf TypeOf a Is Boolean Then
                    P.MozeMenuva = CBool(a) : i += 1
                ElseIf TypeOf a Is DaNe Then
                    P.MozePrazna = (CType(a, DaNe) = DaNe.Da) : i += 1
                ElseIf IsNumericTip(a.GetType) Then
                    If Not P.ImaDolz Then
                        P.ImaDolz = True : P.Dolz = CInt(a)
                    Else
                        P.Dodatni.Add(CInt(a))
                    End If
                    i += 1
                ElseIf TypeOf a Is String AndAlso CStr(a).StartsWith("(") Then
                    P.Objasnuvanje = CStr(a) : i += 1
                ElseIf TypeOf a Is String AndAlso P.Tabela = "" AndAlso Not P.ImaDolz AndAlso LiciNaTabela(CStr(a)) _
                       AndAlso i + 1 < Arg.Length AndAlso Arg(i + 1) IsNot Nothing AndAlso IsNumericTip(Arg(i + 1).GetType) Then
                    P.Tabela = CStr(a) : i += 1
                Else
                    Exit Do
                End If
            Loop
            ' Prazno prasanje ("", "", 0) ne se pokazuva.
            If P.Tekst.Trim <> "" Then Lista.Add(P)
        End While
        ' With no questions the dialog is not shown at all.
        If Lista.Count = 0 Then Return False

        Dim F As New Izbor(Naslov, Lista)
        ' No, or closing the window, returns False and leaves Arg untouched.
        If F.ShowDialog() <> DialogResult.Yes Then Return False
        For Each P As Prasanje In Lista
            ' Disabled fields are written back as well.
            Arg(P.KojArg) = VrednostOdPole(P)
        Next
        Return True
    End Function

    Public Shared Function Opcii(Of T1)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1) As Boolean
        Dim A() As Object = {P1, V1}
        ' Values are copied back even when Prasaj returns False. In that case they are the
        ' originals, because Arg is left untouched.
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1)
    End Function

    Public Shared Function Opcii(Of T1, T2)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2) As Boolean
        Dim A() As Object = {P1, V1, A2}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3) As Boolean
        Dim A() As Object = {P1, V1, A2, A3}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4, T5)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4, A5}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4) : A5 = CType(A(5), T5)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4, T5, T6)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5, ByRef A6 As T6) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4, A5, A6}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4) : A5 = CType(A(5), T5) : A6 = CType(A(6), T6)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4, T5, T6, T7)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5, ByRef A6 As T6, ByRef A7 As T7) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4, A5, A6, A7}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4) : A5 = CType(A(5), T5) : A6 = CType(A(6), T6) : A7 = CType(A(7), T7)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4, T5, T6, T7, T8, T9)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5, ByRef A6 As T6, ByRef A7 As T7, ByRef A8 As T8, ByRef A9 As T9) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4, A5, A6, A7, A8, A9}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4) : A5 = CType(A(5), T5) : A6 = CType(A(6), T6) : A7 = CType(A(7), T7)
        A8 = CType(A(8), T8) : A9 = CType(A(9), T9)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4, T5, T6, T7, T8, T9, T10)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5, ByRef A6 As T6, ByRef A7 As T7, ByRef A8 As T8, ByRef A9 As T9, ByRef A10 As T10) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4, A5, A6, A7, A8, A9, A10}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4) : A5 = CType(A(5), T5) : A6 = CType(A(6), T6) : A7 = CType(A(7), T7)
        A8 = CType(A(8), T8) : A9 = CType(A(9), T9) : A10 = CType(A(10), T10)
    End Function

    Public Shared Function Opcii(Of T1, T2, T3, T4, T5, T6, T7, T8, T9, T10, T11, T12, T13, T14, T15)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5, ByRef A6 As T6, ByRef A7 As T7, ByRef A8 As T8, ByRef A9 As T9, ByRef A10 As T10, ByRef A11 As T11, ByRef A12 As T12, ByRef A13 As T13, ByRef A14 As T14, ByRef A15 As T15) As Boolean
        Dim A() As Object = {P1, V1, A2, A3, A4, A5, A6, A7, A8, A9, A10, A11, A12, A13, A14, A15}
        Opcii = Prasaj(Naslov, A)
        V1 = CType(A(1), T1) : A2 = CType(A(2), T2) : A3 = CType(A(3), T3) : A4 = CType(A(4), T4) : A5 = CType(A(5), T5) : A6 = CType(A(6), T6) : A7 = CType(A(7), T7)
        A8 = CType(A(8), T8) : A9 = CType(A(9), T9) : A10 = CType(A(10), T10) : A11 = CType(A(11), T11) : A12 = CType(A(12), T12) : A13 = CType(A(13), T13)
        A14 = CType(A(14), T14) : A15 = CType(A(15), T15)
    End Function

    ''' <summary>Sifra i datum (Date vrednost dobiva pole za datum), isto kako Opcii.</summary>
    Public Shared Function OpciiDat(Of T1, T2, T3, T4, T5, T6)(ByVal Naslov As String, ByVal P1 As String, ByRef V1 As T1, ByRef A2 As T2, ByRef A3 As T3, ByRef A4 As T4, ByRef A5 As T5, ByRef A6 As T6) As Boolean
        Return Opcii(Naslov, P1, V1, A2, A3, A4, A5, A6)
    End Function

    ''' <summary>Eden od ponudenite tekstovi; Izbrano e od 1, 0 koga se otkaze.</summary>
    Public Shared Function OpciiGrp(ByVal Naslov As String, ByVal Opciite() As String, ByRef Izbrano As Integer) As Boolean
        ' Izbrano counts from 1, but the form counts from 0, so 0 is passed as -1.
        Dim F As New IzborOpstGrp(Opciite, Izbrano - 1)
        F.Naslov = TekstOd(Naslov)
        If F.ShowDialog() = DialogResult.Yes Then
            Izbrano = F.Izbrano + 1
            Return True
        End If
        ' Cancelling always sets Izbrano to 0, whatever it held before.
        Izbrano = 0
        Return False
    End Function

    ''' <summary>Kako OpciiGrp, no opciite se kluci od ResNorrelor.</summary>
    Public Shared Function OpciiGrpRes(ByVal Naslov As String, ByVal Kluci() As String, ByRef Izbrano As Integer) As Boolean
        ' The translated array has the same bounds as Kluci.
        Dim Opciite(UBound(Kluci)) As String
        For k As Integer = 0 To UBound(Kluci)
            Opciite(k) = TekstOd(Kluci(k))
        Next
        Return OpciiGrp(Naslov, Opciite, Izbrano)
    End Function

    ''' <summary>Izbor so kopcinja za opcija; Izbrano se polozbite od 0. Na otkazuvanje Izbrano ostanuva.</summary>
    Public Shared Function OpciiOpt(ByVal Naslov As String, ByVal Opciite() As String, ByRef Izbrano() As Integer) As Boolean
        ' The current Izbrano is passed in as the starting choice.
        Dim F As New IzborOpstOpt(Opciite, Izbrano)
        F.Naslov = TekstOd(Naslov)
        If F.ShowDialog() <> DialogResult.Yes Then Return False
        Izbrano = F.Izbrano
        Return True
    End Function

    ''' <summary>Povekje stiklirani opcii; Izbrano se polozbite od 0 (prazno pole koga nema nisto).</summary>
    Public Shared Function OpciiChk(ByVal Naslov As String, ByVal Opciite() As String, ByRef Izbrano() As Integer) As Boolean
        ' Nothing becomes an empty array, so the caller gets an empty array even if they cancel.
        If Izbrano Is Nothing Then Izbrano = New Integer() {}
        Dim F As New IzborOpstChk(Opciite, Izbrano)
        F.Naslov = TekstOd(Naslov)
        If F.ShowDialog() <> DialogResult.Yes Then Return False
        Izbrano = F.Izbrano
        Return True
    End Function

End Class
