''' <summary>
''' Izbor na komintent i negov objekt. Po izbor na komintentot listata se polni so negovite objekti
''' (UnvKomObj.KomObjZemi). ImaRez e True samo koga e potvrden izbor so komintent.
''' </summary>
Public Class NasPanelPopUpKomintObj
    Inherits System.Windows.Forms.Form

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    ''' <summary>
    ''' The customer code box, given lblImeKomint as its name label; its Validated event drives the
    ''' object list below.
    ''' </summary>
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblObj As New Label
    ''' <summary>
    ''' Shows the objects of the chosen customer as code and name; it is emptied or refilled each
    ''' time the customer box is validated.
    ''' </summary>
    Private lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private WithEvents KopceNE As New System.Windows.Forms.Button

    ''' <summary>
    ''' Results read by the caller after ShowDialog; they stay False and empty until KopceDA accepts
    ''' a choice.
    ''' </summary>
    Private bImaRez As Boolean = False
    Private bSifKup As String = ""
    Private bSifObj As String = ""

    Public Sub New(ByVal VoForma As Form, ByVal xKoor As Integer, ByVal yKoor As Integer)
        MyBase.New()
        Dim rm As ResN = ResNasi.ResNorrelorDaj()
        Dim Fnt As New System.Drawing.Font(TekProm.fontTekNum, 10)

        SuspendLayout()
        lblKomint.Text = resTek.GetStrRob("komint")
        lblKomint.Location = New System.Drawing.Point(10, 14)
        lblKomint.AutoSize = True
        txtKomint.Location = New System.Drawing.Point(110, 10)
        txtKomint.Size = New System.Drawing.Size(70, 22)
        txtKomint.Font = Fnt
        txtKomint.TabIndex = 0
        lblImeKomint.Location = New System.Drawing.Point(190, 14)
        lblImeKomint.Size = New System.Drawing.Size(240, 18)

        lblObj.Text = resTek.GetStrRob("objekt")
        lblObj.Location = New System.Drawing.Point(10, 46)
        lblObj.AutoSize = True
        lstObj.Location = New System.Drawing.Point(110, 42)
        lstObj.Size = New System.Drawing.Size(320, 22)
        lstObj.Font = Fnt
        lstObj.TabIndex = 1

        KopceDA.Location = New System.Drawing.Point(130, 80)
        KopceDA.Size = New System.Drawing.Size(80, 24)
        KopceDA.Text = rm.GetStrRob("KopceVORED")
        KopceDA.TabIndex = 2
        KopceNE.Location = New System.Drawing.Point(230, 80)
        KopceNE.Size = New System.Drawing.Size(80, 24)
        KopceNE.Text = rm.GetStrRob("KopceNE")
        KopceNE.TabIndex = 3
        ' Esc presses KopceNE, so leaving by key also sets ImaRez to False.
        Me.CancelButton = KopceNE

        Controls.AddRange(New System.Windows.Forms.Control() {lblKomint, txtKomint, lblImeKomint, lblObj, lstObj, KopceDA, KopceNE})
        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ClientSize = New System.Drawing.Size(440, 115)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterParent
        Location = New System.Drawing.Point(xKoor, yKoor)
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the customer box. A blank code empties the object list, so no object
    ''' of an earlier customer stays to be picked; otherwise the list is reloaded for the trimmed
    ''' code.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        If txtKomint.Text.Trim = "" Then
            lstObj.BrisiCelaLista()
        Else
            UnvKomObj.KomObjZemi(txtKomint.Text.Trim, lstObj)
        End If
    End Sub

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        bSifKup = txtKomint.Text.Trim
        ' A customer is required: without one the dialog stays open, beeps and returns focus to
        ' the customer box, and ImaRez keeps its value.
        If bSifKup = "" Then
            Beep()
            Me.ActiveControl = txtKomint
            Return
        End If
        ' Only the customer is checked, so the object code may come back empty when nothing is
        ' selected in the list.
        bSifObj = Konv.ObjVoStr(lstObj.SelektiranaSifra()).Trim
        bImaRez = True
        ' On a modal form, setting DialogResult closes it and ShowDialog returns OK.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        ' ImaRez is set to False here. SifKup and SifObj are not cleared, so callers should test
        ' ImaRez before reading them.
        bImaRez = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public ReadOnly Property ImaRez() As Boolean
        Get
            Return bImaRez
        End Get
    End Property

    Public ReadOnly Property SifKup() As String
        Get
            Return bSifKup
        End Get
    End Property

    Public ReadOnly Property SifObj() As String
        Get
            Return bSifObj
        End Get
    End Property

End Class
