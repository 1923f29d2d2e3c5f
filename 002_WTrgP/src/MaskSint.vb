' Edits one BazaSint record: a key box, two name lines, two short-name lines and a Str_Kto field.
' When the record raises DodeliOdObj, every box is refilled from its properties. Each box's
' Validated handler writes its text straight back to the matching property, so the record holds an
' edit as soon as focus leaves that box.
Imports System.Data.SqlClient

Public Class MaskSint
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"
  Dim GreskaProv As New ErrorProvider
  Dim bDolzKtoIme As Integer = TekParam.ZemiInt("Dolz_Kto_Ime")

  Private lblSifra As New Label
  Private lblIme As New Label
  Private lblIme2 As New Label
  Private lblSIme As New Label
  Private lblSIme2 As New Label

  ''' <summary>
  ''' The name box takes Dolz_Kto_Ime when that is greater than 40, otherwise 40. A parameter of 60
  ''' gives 60, and one of 25 gives 40.
  ''' </summary>
  WithEvents txtIme As New WTrgP.StrTextBox(CType(IIf(bDolzKtoIme > 40, bDolzKtoIme, 40), Integer), "", False, GreskaProv)
  WithEvents txtIme2 As New WTrgP.StrTextBox(40, "", True, GreskaProv)
  WithEvents txtSIme As New WTrgP.StrTextBox(40, "", True, GreskaProv)
  WithEvents txtSIme2 As New WTrgP.StrTextBox(40, "", True, GreskaProv)

  Private lblStrKto As New Label
  WithEvents txtStrKto As New WTrgP.OpstTextBox

  Private grboxOsn As New GroupBox

  WithEvents txtSifra As Kluc
  Private WithEvents MojSint As BazaSint
#End Region

#Region "Osnovni"
  Public Sub New(ByVal LokObj As BazaSint, ByVal AktMoznost As String)
    MyBase.New(LokObj, AktMoznost)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    MojSint = LokObj
    ' Built here instead of at its declaration because it needs MojSint, set on the line above,
    ' and the four navigation buttons.
    txtSifra = New Kluc("Sint", 3, MojSint, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
  End Sub
#End Region

#Region "Iscrtuvanje na ekran"
  Protected Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl = Me

    OpstiPodatociForma("meni-sint", 550, TekProm.fontTekNum, 9)
    SetirajParamForma(TekProm.TipoviMaski.Gusta)

    NovGroup(grboxOsn)
    DodPole("m-sint", 3, lblSifra, txtSifra)
    DodPole("Ime", 38, lblIme, txtIme)
    DodPole("prazen", 38, lblIme2, txtIme2)
    DodPole("m-strime", 38, lblSIme, txtSIme)
    DodPole("prazen", 38, lblSIme2, txtSIme2)
    DodPole("p-str-konto", 5, lblStrKto, txtStrKto)
    ZavrsiGroup(624)

  End Sub
  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = txtSifra
    ' The short-name boxes switch to the numeric font at load, at the base font size.
    txtSIme.Font = New System.Drawing.Font(TekProm.fontTekNum, TekProm.fontGol)
    txtSIme2.Font = New System.Drawing.Font(TekProm.fontTekNum, TekProm.fontGol)
  End Sub

  Protected Overrides Sub OdPocetok()
    MojSint.Odnovo()
    ' Called directly after the reset so the boxes show the emptied record.
    MojSint_DodeliOdObj()
    If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
  End Sub
#End Region

#Region "Pole Handlers"

  Private Sub MojSint_DodeliOdObj() Handles MojSint.DodeliOdObj
    With MojSint
      txtSifra.Text = .Kto_Sint
      txtIme.Text = .ImeSint
      txtIme2.Text = .ImeSint2
      txtSIme.Text = .SImeSint
      txtSIme2.Text = .SImeSint2
      txtStrKto.Text = .Str_Kto
    End With
  End Sub

  Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
    MojSint.ImeSint = txtIme.Text
  End Sub

  Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
    MojSint.ImeSint2 = txtIme2.Text
  End Sub

  Private Sub txtSIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSIme.Validated
    MojSint.SImeSint = txtSIme.Text
  End Sub

  Private Sub txtSIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSIme2.Validated
    MojSint.SImeSint2 = txtSIme2.Text
  End Sub
  Private Sub txtStrKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrKto.Validated
    ' Only Str_Kto is trimmed; the name fields are stored exactly as typed.
    MojSint.Str_Kto = txtStrKto.Text.Trim
  End Sub

#End Region

    Protected Overrides Function DefMeniLevo() As String()
        Dim Mko() As String = {"a-ktoan", "a-sint", "a-klas", "", "a-pregkto", "a-preg_klas", "a-preg_sint", "h-F8p", "h-F12"}
        Return Mko
    End Function
End Class
