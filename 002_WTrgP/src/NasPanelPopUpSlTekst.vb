''' <summary>
''' Prozorec za vnes na sloboden (dopolnitelen) tekst, na pr. za tovarniot list. STekst go vrakja
''' vnesenoto; Esc go ostava prazno.
''' </summary>
Public Class NasPanelPopUpSlTekst
    Inherits System.Windows.Forms.Form

    Private txtTekst As New System.Windows.Forms.TextBox
    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private WithEvents KopceNE As New System.Windows.Forms.Button

    ''' <summary>
    ''' Filled only by KopceDA; Cancel or Esc leaves it empty.
    ''' </summary>
    Private bSTekst As String = ""

    ''' <summary>
    ''' StartPosition is Manual, so the form opens exactly at xKoor, yKoor in screen coordinates.
    ''' </summary>
    Public Sub New(ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Zadolzitelen As String)
        MyBase.New()
        Dim rm As ResN = ResNasi.ResNorrelorDaj()

        SuspendLayout()
        ' Multiline with a vertical scroll bar, so text longer than the 420 by 120 box can still
        ' be entered and read.
        txtTekst.Multiline = True
        txtTekst.ScrollBars = ScrollBars.Vertical
        txtTekst.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        txtTekst.Location = New System.Drawing.Point(10, 10)
        txtTekst.Size = New System.Drawing.Size(420, 120)
        txtTekst.TabIndex = 0

        KopceDA.Location = New System.Drawing.Point(130, 140)
        KopceDA.Size = New System.Drawing.Size(80, 24)
        KopceDA.Text = rm.GetStrRob("KopceVORED")
        KopceDA.TabIndex = 1
        KopceNE.Location = New System.Drawing.Point(230, 140)
        KopceNE.Size = New System.Drawing.Size(80, 24)
        KopceNE.Text = rm.GetStrRob("KopceNE")
        KopceNE.TabIndex = 2
        ' Esc presses KopceNE. No AcceptButton is set, so Enter in the multiline box starts a new
        ' line instead of confirming.
        Me.CancelButton = KopceNE

        Controls.AddRange(New System.Windows.Forms.Control() {txtTekst, KopceDA, KopceNE})
        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ClientSize = New System.Drawing.Size(440, 175)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        Location = New System.Drawing.Point(xKoor, yKoor)
        ResumeLayout(False)
    End Sub

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        ' Trim removes leading and trailing spaces and line breaks, so an all-blank entry gives an
        ' empty STekst even after OK.
        bSTekst = txtTekst.Text.Trim
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        ' Cancel clears any text kept from an earlier OK, so the caller always reads an empty
        ' STekst.
        bSTekst = ""
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public ReadOnly Property STekst() As String
        Get
            Return bSTekst
        End Get
    End Property

End Class
