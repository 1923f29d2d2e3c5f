' Three entry screens edit a record's code and name on a shared base form; they differ mainly in
' record type, code-field width and menu. Each constructor keeps the record object and builds its
' Kluc code field from that object and the four navigation buttons. The object's DodeliOdObj event
' copies its values into the boxes, and validating the name box writes the name back. OdPocetok
' resets the object, reloads the boxes and returns focus to the code field.
#Region "Imports"
Imports System.Windows.Forms
#End Region

''' <summary>
''' Unlike the two fixed variants below, this one builds its code field key from the number passed
''' in. It also overrides the form height and the extra check.
''' </summary>
Public Class MaskKDrugoX
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' GreskaProv must stay declared above this line: field initializers run in declaration order,
    ''' so moving it below would pass Nothing here.
    ''' </summary>
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents MoiKDrugoX As BazaKDrugoX
    Private WithEvents txtSifra As Kluc

    'Labeli
    Private lblSifra As New Label
    Private lblIme As New Label

    Private grboxOsn As New GroupBox
    Private BrojKD As Integer

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Kluc is created only after MyBase.New, InitializeComponent and the MoiKDrugoX assignment,
    ''' because it takes both the record object and the navigation buttons.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKDrugoX, ByVal AktMoznost As String, ByVal BrKD As Integer)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoiKDrugoX = LokObj
        ' The number becomes part of the key, e.g. BrKD = 3 gives "KDrugo3".
        txtSifra = New Kluc("KDrugo" & BrKD.ToString, 4, MoiKDrugoX, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        BrojKD = BrKD
    End Sub

#End Region

#Region "MaskDrugi imple"

    Protected Overrides Sub NacrtajEkran()
        ' The error provider handed to the text boxes reports on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        ' The code field is laid out 5 wide here and 3 wide in the other variants. All three
        ' handlers format its text with SrediSifra and length 4.
        DodPole("Sifra", 5, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Only this variant sets a fixed height; the other two do not override it.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 375
    End Function

    ''' <summary>
    ''' The object is reset first, so the handler copies its values as they stand after Odnovo
    ''' rather than the record shown before.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiKDrugoX.Odnovo()
        MoiDrugoX_DodeliOdObj()
        ' Focus moves only when the code field is both visible and enabled.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Called directly from OdPocetok as well as on the event, so the boxes follow every change the
    ''' object announces.
    ''' </summary>
    Private Sub MoiDrugoX_DodeliOdObj() Handles MoiKDrugoX.DodeliOdObj
        With MoiKDrugoX
            txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
        End With
    End Sub

    ''' <summary>
    ''' The name reaches the object only once the box has validated, not on each keystroke.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugoX.Ime = txtIme.Text
    End Sub

    ''' <summary>
    ''' Returns True without any check of its own.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return True
    End Function

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"a-podel_art1", "a-podel_art2", "a-podel_art3", "a-podel_art4", _
                     "a-podel_art5", "a-podel_art6", "a-podel_art7", _
                     "-", "a-drgpodel", "a-drgpodel1"}
    End Function

#End Region


End Class

''' <summary>
''' Fixed variant bound to BazaKDrugo7 under the key "KDrugo7". It otherwise mirrors MaskKDrugoX but
''' has no height or check override.
''' </summary>
Public Class MaskKDrugo7
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"

    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents MoiKDrugo7 As BazaKDrugo7

    'Labeli
    Private lblSifra As New Label
    Private lblIme As New Label
    Private grboxOsn As New GroupBox

    Private sPoraka As String = ""

#End Region

#Region "Konstruktor"

    Public Sub New(ByVal LokObj As BazaKDrugo7, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoiKDrugo7 = LokObj
        txtSifra = New Kluc("KDrugo7", 4, MoiKDrugo7, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#End Region

#Region "MaskKDrugo7 imple"

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiKDrugo7.Odnovo()
        MoiKDrugo7_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiKDrugo7_DodeliOdObj() Handles MoiKDrugo7.DodeliOdObj
        With MoiKDrugo7
            txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo7.Ime = txtIme.Text
    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function

#End Region

End Class

''' <summary>
''' Same as MaskKDrugo7 but bound to BazaKDrugo6 under "KDrugo6". Its fields are declared in another
''' order, which still works because GreskaProv precedes txtIme.
''' </summary>
Public Class MaskKDrugo6
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"

    Private WithEvents MoiKDrugo6 As BazaKDrugo6
    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)

    'Labeli
    Private lblSifra As New Label
    Private lblIme As New Label
    Private grboxOsn As New GroupBox

    Private sPoraka As String = ""

#End Region

#Region "Konstruktori"

    Public Sub New(ByVal LokObj As BazaKDrugo6, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoiKDrugo6 = LokObj
        txtSifra = New Kluc("KDrugo6", 4, MoiKDrugo6, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#End Region

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiKDrugo6.Odnovo()
        MoiKDrugo6_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiKDrugo6_DodeliOdObj() Handles MoiKDrugo6.DodeliOdObj
        With MoiKDrugo6
            txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo6.Ime = txtIme.Text
    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function

End Class
