''' <summary>
''' Date picker that checks a typed value on validation against a window of days around today and
''' restores the value it had on entry if the typed value falls outside. Enter records the starting
''' value and clears the typed flag, KeyPress sets the flag, and Validating consumes it, so only
''' keyboard edits made since focus arrived are checked. The window starts from TekParam values and
''' can be changed by the OgranicuvanjaDatum chosen in the constructor or by MaxNanapred.
''' Constructors also choose a date-only, date-and-time or time-only display, each starting at
''' today.
''' </summary>
Public Class DatumTextBox
    Inherits DateTimePicker
    Dim bDelOdKluc As Boolean
    Dim bForsEnabled As Boolean = False
    Dim bMaxNanazad As Integer = TekParam.MaxDniNanazad
    Dim bMaxNanapred As Integer = TekParam.MaxDniNanapred
    Dim bOgraniciDatum As OgranicuvanjaDatum = OgranicuvanjaDatum.Standardno
    Dim bCepnat As Boolean = False
    Dim bBeseDatum As Date
    Dim bPrivFiltIme As PrivFilt.IminjaPrivil = PrivFilt.IminjaPrivil.Nema
    Dim bPrivFiltAkt As Boolean
    Private Sub SamoDatum()
        Me.Format = DateTimePickerFormat.Short
        Me.CustomFormat = "dd.MM.yy"
        Me.Value = Date.Today
    End Sub
    Private Sub Datum_i_Vreme_Format()
        Me.Format = DateTimePickerFormat.Custom
        Me.CustomFormat = "dd.MM.yy   HH:mm"
        Me.Value = Date.Today
    End Sub
    Public Sub New()
        SamoDatum()
    End Sub
    Public Sub New(ByVal OgraniciDatum As OgranicuvanjaDatum)
        SamoDatum()
        bOgraniciDatum = OgraniciDatum
        ' Only two modes change the window: StandardnoBezIdni allows no future days, and
        ' BezIdniPovekeOd30 allows 30 days ahead and 4000 back. Standardno and Nema keep the
        ' TekParam limits.
        If bOgraniciDatum = OgranicuvanjaDatum.StandardnoBezIdni Then
            bMaxNanapred = 0
        ElseIf bOgraniciDatum = OgranicuvanjaDatum.BezIdniPovekeOd30 Then
            bMaxNanapred = 30
            bMaxNanazad = 4000
        End If
    End Sub
    Public Sub Moze_so_Vreme()
        Datum_i_Vreme_Format()
    End Sub
    Public Sub New(ByVal OgraniciDatum As OgranicuvanjaDatum, ByVal Datum_i_Vreme As Boolean)
        If Datum_i_Vreme = True Then
            Datum_i_Vreme_Format()
        Else
            SamoDatum()
        End If
        bOgraniciDatum = OgraniciDatum
        If bOgraniciDatum = OgranicuvanjaDatum.StandardnoBezIdni Then
            bMaxNanapred = 0
        ElseIf bOgraniciDatum = OgranicuvanjaDatum.BezIdniPovekeOd30 Then
            bMaxNanapred = 30
            bMaxNanazad = 4000
        End If
    End Sub
    Public Sub New(ByVal SoVreme As Boolean)
        If SoVreme = True Then
            ' The time-only form leaves the limit mode at Standardno.
            Me.Format = DateTimePickerFormat.Time
            Me.Value = Date.Today
        Else
            SamoDatum()
        End If
    End Sub
    Public Enum OgranicuvanjaDatum
        Nema = 0
        Standardno = 1
        StandardnoBezIdni = 2
        BezIdniPovekeOd30 = 3
    End Enum
    ''' <summary>
    ''' Stored for callers only; nothing in this class reads this flag or ForsEnabled.
    ''' </summary>
    Public Property DelOdKluc() As Boolean
        Get
            Return bDelOdKluc
        End Get
        Set(ByVal Value As Boolean)
            bDelOdKluc = Value
        End Set
    End Property
    Public Property ForsEnabled() As Boolean
        Get
            Return bForsEnabled
        End Get
        Set(ByVal Value As Boolean)
            bForsEnabled = Value
        End Set
    End Property
    Private Sub DatumTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Up and Down are marked handled, so they are not processed further as edits of the value.
        If e.KeyCode = Keys.Down Then e.Handled = True
        If e.KeyCode = Keys.Up Then e.Handled = True
    End Sub
    Private Sub DatumTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
        Dim vxDatTa As Date
        If bCepnat = True Then
            bCepnat = False
            If bOgraniciDatum = OgranicuvanjaDatum.Nema Then Exit Sub
            vxDatTa = Date.Today
            ' E.g. with bMaxNanazad 30 and bMaxNanapred 0, a typed date one day after today is out
            ' of range, so three beeps sound and the entry value comes back. Mode Nema skips the
            ' check but still clears the flag.
            If Me.Value < vxDatTa.AddDays(-bMaxNanazad) OrElse Me.Value > vxDatTa.AddDays(bMaxNanapred) Then
                Beep()
                Beep()
                Beep()
                Me.Value = bBeseDatum
            End If
        End If
    End Sub
    Private Sub DatumTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        bCepnat = True
    End Sub
    Private Sub DatumTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        bCepnat = False
        bBeseDatum = Me.Value
    End Sub
    Private Sub DatumTextBox_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CloseUp
    End Sub
    ''' <summary>
    ''' Replaces whatever forward limit the constructor set; it takes effect at the next validation.
    ''' </summary>
    Public WriteOnly Property MaxNanapred() As Integer
        Set(ByVal Value As Integer)
            bMaxNanapred = Value
        End Set
    End Property
    Public WriteOnly Property PrivFiltAkt() As Boolean
        Set(ByVal Value As Boolean)
            bPrivFiltAkt = Value
        End Set
    End Property
    Public Property PrivFiltIme() As PrivFilt.IminjaPrivil
        Set(ByVal Value As PrivFilt.IminjaPrivil)
            bPrivFiltIme = Value
        End Set
        Get
            Return bPrivFiltIme
        End Get
    End Property
    Public Sub PrivFiltSamoOvaaVr(ByVal wSetVrednost As String)
        ' Raising MinDate blocks earlier dates entirely, apart from the day-window check.
        Me.MinDate = ObjVoDate(wSetVrednost)
        bPrivFiltAkt = True
    End Sub
End Class
