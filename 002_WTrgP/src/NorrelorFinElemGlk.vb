' A form for editing a colon-delimited string of twelve fields. The fields are four classification
' codes (txtPodgrupa, txtGrupa, txtPodOblast, txtOblast), an unused slot, txtGrOrg, and a key code
' for each of those positions. NacrtajEkran lays out each code box with its key box beside it.
' SerijalizirajVredn converts between the boxes and the string, and the shared SerijalizirajElem
' and OdSerijalizVoTxt do the same conversion on plain strings, so callers need no form instance.
' Validated handlers clear the other classification boxes whenever one is filled, and reject a
' txtGrOrg code whose record has FinIzvKod below 1.
Partial Public Class NorrelorFinElemGlk
    Inherits NorrelorOpst

    ''' <summary>
    ''' Attached to the form as its container in NacrtajEkran, before any field is added.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider()

    Private lblPodgrupa As New System.Windows.Forms.Label()
    Private lblImePodgrupa As New System.Windows.Forms.Label()
    ''' <summary>
    ''' Each code box is built with the label that shows the name for its code.
    ''' OdSerijaliziranoVoTxt also writes those name labels directly when loading a string.
    ''' </summary>
    Public WithEvents txtPodgrupa As New TugaSifra( _
      "Podgrupi", 6, lblImePodgrupa)
    Private lblGrupa As New System.Windows.Forms.Label()
    Private lblImeGrupa As New System.Windows.Forms.Label()
    Public WithEvents txtGrupa As New TugaSifra( _
      "Grupi", 3, lblImeGrupa)
    Private lblPodOblast As New System.Windows.Forms.Label()
    Private lblImePodOblast As New System.Windows.Forms.Label()
    Public WithEvents txtPodOblast As New TugaSifra( _
      "PodOblast", 10, lblImePodOblast)
    Private lblOblast As New System.Windows.Forms.Label()
    Private lblImeOblast As New System.Windows.Forms.Label()
    Public WithEvents txtOblast As New TugaSifra( _
      "Oblast", 10, lblImeOblast)

    Private lblGrOrg As New System.Windows.Forms.Label()
    Private lblImeGrOrg As New System.Windows.Forms.Label()
    Public WithEvents txtGrOrg As New TugaSifra( _
    "GrOrg", 6, lblImeGrOrg, True)

    ''' <summary>
    ''' The five key boxes all use the "FKluc" source. In the string, txtKluc1 to txtKluc4 sit six
    ''' positions after txtPodgrupa, txtGrupa, txtPodOblast and txtOblast, and txtKlucG sits six
    ''' after the unused slot, so each key stays paired with the row it is drawn beside.
    ''' </summary>
    Private lblKluc1 As New System.Windows.Forms.Label()
    Private lblImeKluc1 As New System.Windows.Forms.Label()
    Public WithEvents txtKluc1 As New TugaSifra("FKluc", lblImeKluc1, Nothing, True)

    Private lblKluc2 As New System.Windows.Forms.Label()
    Private lblImeKluc2 As New System.Windows.Forms.Label()
    Public WithEvents txtKluc2 As New TugaSifra("FKluc", lblImeKluc2, Nothing, True)

    Private lblKluc3 As New System.Windows.Forms.Label()
    Private lblImeKluc3 As New System.Windows.Forms.Label()
    Public WithEvents txtKluc3 As New TugaSifra("FKluc", lblImeKluc3, Nothing, True)

    Private lblKluc4 As New System.Windows.Forms.Label()
    Private lblImeKluc4 As New System.Windows.Forms.Label()
    Public WithEvents txtKluc4 As New TugaSifra("FKluc", lblImeKluc4, Nothing, True)

    Private lblKlucG As New System.Windows.Forms.Label()
    Private lblImeKlucG As New System.Windows.Forms.Label()
    Public WithEvents txtKlucG As New TugaSifra("FKluc", lblImeKlucG, Nothing, True)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Must be set before fields are added so that error icons have a container to draw in.
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(pnlLev)
        ' Set before the DodPoleDesnoOpisMe calls, each of which places a key box on the same row
        ' as the field added just before it.
        KonfPlusXDesno = 450

        ' Rows run from the top: txtGrOrg with txtKlucG, then the classification fields from
        ' txtOblast down to txtPodgrupa, each with its matching key box.
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_orged"), 6, lblGrOrg, txtGrOrg, lblImeGrOrg, 10)
        Me.DodPoleDesnoOpisMe("p-kluc_rasp", 4, lblKlucG, txtKlucG, lblImeKlucG, 15)

        Me.NadoluTekMe(1)
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-oblast"), 6, lblOblast, txtOblast, lblImeOblast, 10)
        Me.DodPoleDesnoOpisMe("p-kluc_rasp", 4, lblKluc4, txtKluc4, lblImeKluc4, 15)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-podoblast"), 6, lblPodOblast, txtPodOblast, lblImePodOblast, 10)
        Me.DodPoleDesnoOpisMe("p-kluc_rasp", 4, lblKluc3, txtKluc3, lblImeKluc3, 15)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Grupa"), 6, lblGrupa, txtGrupa, lblImeGrupa, 10)
        Me.DodPoleDesnoOpisMe("p-kluc_rasp", 4, lblKluc2, txtKluc2, lblImeKluc2, 15)

        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodgrupa, txtPodgrupa, lblImePodgrupa, 10)
        Me.DodPoleDesnoOpisMe("p-kluc_rasp", 4, lblKluc1, txtKluc1, lblImeKluc1, 15)

        Me.ZavrsiNovBezGroup()

        Me.NovContainer(pnlDesen)

        Me.DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPodgrupa
        Me.Width = 850
        Me.Height = 450

    End Sub

    ''' <summary>
    ''' The getter reads the boxes into a string, and the setter fills the boxes and their name
    ''' labels from one.
    ''' </summary>
    Public Property SerijalizirajVredn() As String
        Get
            Return OdTxtVoSerijalizirano()
        End Get
        Set(ByVal Value As String)
            OdSerijaliziranoVoTxt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Builds the same twelve-field layout as SerijalizirajElem, with positions 4 and 10 always
    ''' empty because the form has no boxes for them. For example, Podgrupa "12", GrOrg "5" and
    ''' Kluc1 "K1" with all else blank gives "12:::::5:K1:::::".
    ''' </summary>
    Private Function OdTxtVoSerijalizirano() As String

        Dim wDel As String = ":"
        Return _
          txtPodgrupa.Text.Trim & wDel & txtGrupa.Text.Trim & wDel & _
          txtPodOblast.Text.Trim & wDel & txtOblast.Text.Trim & wDel & _
          wDel & txtGrOrg.Text.Trim & wDel & _
          txtKluc1.Text.Trim & wDel & txtKluc2.Text.Trim & wDel & _
          txtKluc3.Text.Trim & wDel & txtKluc4.Text.Trim & wDel & _
          wDel & txtKlucG.Text.Trim

    End Function

    ''' <summary>
    ''' Joins twelve values with ":" in the order the Split-based readers expect. A value that
    ''' itself contains ":" would shift every later field when read back.
    ''' </summary>
    Public Shared Function SerijalizirajElem(ByVal wFDrugo1 As String, ByVal wFDrugo2 As String, _
                                             ByVal wFDrugo3 As String, ByVal wFDrugo4 As String, ByVal wFDrugo5 As String, _
                                             ByVal wFGrOrg As String, _
                                             ByVal wFDr1Kluc As String, ByVal wFDr2Kluc As String, ByVal wFDr3Kluc As String, _
                                             ByVal wFDr4Kluc As String, ByVal wFDr5Kluc As String, ByVal wFGrKluc As String) As String
        Dim wDel As String = ":"
        Return _
          wFDrugo1.Trim & wDel & wFDrugo2.Trim & wDel & wFDrugo3.Trim & wDel & wFDrugo4.Trim & wDel & wFDrugo5 & wDel & _
          wFGrOrg.Trim & wDel & _
          wFDr1Kluc.Trim & wDel & wFDr2Kluc.Trim & wDel & wFDr3Kluc.Trim & wDel & _
          wFDr4Kluc.Trim & wDel & wFDr5Kluc.Trim & wDel & wFGrKluc.Trim
    End Function


    Private Function OdSerijaliziranoVoTxt(ByVal wSerijalizirano As String) As String
        ' A string with no ":" yields a one-element array, so an empty input gives a single "" at
        ' index 0.
        Dim wNiza() As String = _
            wSerijalizirano.Split(New Char() {":"c})
        ' Pads the array to indices 0..11, so strings with fewer fields leave the missing
        ' positions as Nothing instead of causing an index error. Any fields beyond twelve are
        ' dropped.
        ReDim Preserve wNiza(11)

        Me.txtPodgrupa.Text = Konv.ObjVoStr(wNiza(0))
        Me.lblImePodgrupa.Text = BazaPodgrupi.ImeDaj(txtPodgrupa.Text)

        Me.txtGrupa.Text = Konv.ObjVoStr(wNiza(1))
        Me.lblImeGrupa.Text = BazaGrupi.ImeDaj(txtGrupa.Text)
        Me.txtPodOblast.Text = Konv.ObjVoStr(wNiza(2))
        Me.lblImePodOblast.Text = BazaPodOblast.ImeDaj(txtPodOblast.Text)
        Me.txtOblast.Text = Konv.ObjVoStr(wNiza(3))
        Me.lblImeOblast.Text = BazaOblast.ImeDaj(txtOblast.Text)

        ' Indices 4 and 10 are skipped because the form has no box for them, so a value stored
        ' there is lost when the string is rebuilt from the form.
        Me.txtGrOrg.Text = Konv.ObjVoStr(wNiza(5))
        Me.lblImeGrOrg.Text = BazaGrOrg.ImeDaj(txtGrOrg.Text)

        Me.txtKluc1.Text = Konv.ObjVoStr(wNiza(6))
        Me.lblImeKluc1.Text = BazaFKluc.ImeDaj(txtKluc1.Text)
        Me.txtKluc2.Text = Konv.ObjVoStr(wNiza(7))
        Me.lblImeKluc2.Text = BazaFKluc.ImeDaj(txtKluc2.Text)
        Me.txtKluc3.Text = Konv.ObjVoStr(wNiza(8))
        Me.lblImeKluc3.Text = BazaFKluc.ImeDaj(txtKluc3.Text)
        Me.txtKluc4.Text = Konv.ObjVoStr(wNiza(9))
        Me.lblImeKluc4.Text = BazaFKluc.ImeDaj(txtKluc4.Text)

        ' Index 11 holds the key paired with txtGrOrg, which is stored in txtKlucG.
        Me.txtKlucG.Text = Konv.ObjVoStr(wNiza(11))
        Me.lblImeKlucG.Text = BazaFKluc.ImeDaj(txtKlucG.Text)


    End Function

    ''' <summary>
    ''' Fills the ByRef arguments from the string using the same padding and positions as
    ''' OdSerijaliziranoVoTxt. Unlike the form path, it keeps positions 4 and 10.
    ''' </summary>
    Public Shared Function OdSerijalizVoTxt(ByVal wSerijalizirano As String, _
                                     ByRef wFDrugo1 As String, ByRef wFDrugo2 As String, _
                                     ByRef wFDrugo3 As String, ByRef wFDrugo4 As String, ByRef wFDrugo5 As String, _
                                     ByRef wFGrOrg As String, _
                                     ByRef wFDr1Kluc As String, ByRef wFDr2Kluc As String, ByRef wFDr3Kluc As String, _
                                     ByRef wFDr4Kluc As String, ByRef wFDr5Kluc As String, ByRef wFGrKluc As String) As Boolean
        Dim wNiza() As String = _
            wSerijalizirano.Split(New Char() {":"c})
        ReDim Preserve wNiza(11)

        wFDrugo1 = Konv.ObjVoStr(wNiza(0))
        wFDrugo2 = Konv.ObjVoStr(wNiza(1))
        wFDrugo3 = Konv.ObjVoStr(wNiza(2))
        wFDrugo4 = Konv.ObjVoStr(wNiza(3))
        wFDrugo5 = Konv.ObjVoStr(wNiza(4))

        wFGrOrg = Konv.ObjVoStr(wNiza(5))

        wFDr1Kluc = Konv.ObjVoStr(wNiza(6))
        wFDr2Kluc = Konv.ObjVoStr(wNiza(7))
        wFDr3Kluc = Konv.ObjVoStr(wNiza(8))
        wFDr4Kluc = Konv.ObjVoStr(wNiza(9))
        wFDr5Kluc = Konv.ObjVoStr(wNiza(10))

        wFGrKluc = Konv.ObjVoStr(wNiza(11))

    End Function

    ''' <summary>
    ''' Filling this box clears the other three classification boxes ("234"). Leaving it blank
    ''' changes nothing, so the other boxes survive an empty entry.
    ''' </summary>
    Private Sub txtPodgrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodgrupa.Validated
        If txtPodgrupa.Text.Trim <> "" Then BlankSite("234")

    End Sub

    Private Sub txtGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa.Validated
        If txtGrupa.Text.Trim <> "" Then BlankSite("134")

    End Sub

    Private Sub txtPodOblast_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodOblast.Validated
        If txtPodOblast.Text.Trim <> "" Then BlankSite("124")

    End Sub

    Private Sub txtOblast_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOblast.Validated
        If txtOblast.Text.Trim <> "" Then BlankSite("123")

    End Sub

    ''' <summary>
    ''' Each digit in wKoiRbr selects a box to clear, along with its name label: 1 is txtPodgrupa, 2
    ''' is txtGrupa, 3 is txtPodOblast and 4 is txtOblast. For example, "134" clears all but
    ''' txtGrupa. The digits' order and any repeats do not matter.
    ''' </summary>
    Private Sub BlankSite(ByVal wKoiRbr As String)
        If wKoiRbr.IndexOf("1") >= 0 Then
            txtPodgrupa.Text = ""
            lblImePodgrupa.Text = ""
        End If
        If wKoiRbr.IndexOf("2") >= 0 Then
            txtGrupa.Text = ""
            lblImeGrupa.Text = ""
        End If
        If wKoiRbr.IndexOf("3") >= 0 Then
            txtPodOblast.Text = ""
            lblImePodOblast.Text = ""
        End If
        If wKoiRbr.IndexOf("4") >= 0 Then
            txtOblast.Text = ""
            lblImeOblast.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' A blank code only clears the name label. A non-blank code is loaded as an existing record.
    ''' </summary>
    Private Sub txtGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrg.Validated
        Dim wSif As String = txtGrOrg.Text.Trim
        Dim wGreska As Greski
        If wSif = "" Then lblImeGrOrg.Text = "" : Exit Sub

        Dim wGrOrg As New BazaGrOrg()
        ' When the record cannot be loaded, the code is left as entered and no message is shown.
        If wGrOrg.Podigni(wSif, PodigniOpcii.Postoecki, wGreska) Then
            ' A record found with FinIzvKod of 0 or less is refused: the box and its label are
            ' cleared after the message.
            If wGrOrg.FinIzvKod < 1 Then
                MsgBox("Nedozvolena grupa org.ed -- nema finansiski kod")
                Me.txtGrOrg.Text = "" : Me.lblImeGrOrg.Text = ""
                Exit Sub
            End If
        End If

    End Sub

End Class
