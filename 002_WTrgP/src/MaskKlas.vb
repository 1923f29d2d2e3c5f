' An entry screen edits a BazaKlas record: its code, a name and short name of two lines each, and
' Str_Kto. The Kluc code field is tied to the record object and the navigation buttons.
' DodeliOdObj fills all six boxes from the object, and each box's Validated handler writes only
' its own property back. OdPocetok resets the object, reloads the boxes and refocuses the code
' field.
#Region " Imports "

Imports System.Windows.Forms
Imports System.Data.SqlClient

#End Region

Public Class MaskKlas
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"

    Private WithEvents MojKlas As BazaKlas
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once, when the form instance is created. It must stay above txtIme, whose initializer
    ''' uses it.
    ''' </summary>
    Private bDolzKtoIme As Integer = TekParam.ZemiInt("Dolz_Kto_Ime")

    'Labeli
    Private lblSifra As New Label
    Private lblIme As New Label, lblIme2 As New Label
    Private lblSIme As New Label, lblSIme2 As New Label

    ''' <summary>
    ''' The name box length is Dolz_Kto_Ime when that exceeds 40, otherwise 40: a setting of 60
    ''' gives 60, and 25 gives 40.
    ''' </summary>
    Private WithEvents txtIme As New StrTextBox(IIf(bDolzKtoIme > 40, bDolzKtoIme, 40), "", False, GreskaProv)
    Private WithEvents txtIme2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSIme As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSIme2 As New StrTextBox(40, "", True, GreskaProv)
    Private grboxOsn As New GroupBox

    Private WithEvents txtSifra As Kluc
    Private lblStrKto As New System.Windows.Forms.Label
    Private WithEvents txtStrKto As New OpstTextBox

#End Region

#Region "Konstruktor"

    Public Sub New(ByVal LokObj As BazaKlas, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MojKlas = LokObj
        ' The key "Klas" is passed with 1, where the KDrugo screens pass 4.
        txtSifra = New Kluc("Klas", 1, MojKlas, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#End Region

#Region " MaskKlas imple "

#Region "Public"

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-klas", 550, TekProm.fontTekNum, 9)

        'Sekoj drug tip maska (vo zavisnost od sirinata) so odgovarajucite losci za crtanje
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Nov Grupa
        NovGroup(grboxOsn)
        ' The code field is 2 wide. The second line of each name pair uses the "prazen" label key.
        DodPole("m-klas", 2, lblSifra, txtSifra)
        DodPole("Ime", 38, lblIme, txtIme)
        DodPole("prazen", 38, lblIme2, txtIme2)
        DodPole("m-strime", 38, lblSIme, txtSIme)
        DodPole("prazen", 38, lblSIme2, txtSIme2)
        DodPole("p-str-konto", 2, lblStrKto, txtStrKto)
        ZavrsiGroup(624)
    End Sub

    ''' <summary>
    ''' The short-name boxes get a font built from fontTekNum and fontGol, replacing the font they
    ''' had after layout.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        txtSIme.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
        txtSIme2.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
    End Sub

    ''' <summary>
    ''' The order is reset, reload, then refocus, so the boxes show the object as it is after
    ''' Odnovo.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojKlas.Odnovo()
        MojKLas_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojKLas_DodeliOdObj() Handles MojKlas.DodeliOdObj
        With MojKlas
            ' Kto_Klas goes in as it is, without the SrediSifra padding used on the KDrugo
            ' screens.
            txtSifra.Text = .Kto_Klas
            txtIme.Text = .ImeKlas
            txtIme2.Text = .ImeKlas2
            txtSIme.Text = .SImeKlas
            txtSIme2.Text = .SImeKlas2
            txtStrKto.Text = .Str_Kto
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojKlas.ImeKlas = txtIme.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
        MojKlas.ImeKlas2 = txtIme2.Text
    End Sub

    Private Sub txtSIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSIme.Validated
        MojKlas.SImeKlas = txtSIme.Text
    End Sub

    Private Sub txtSIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSIme2.Validated
        MojKlas.SImeKlas2 = txtSIme2.Text
    End Sub

    ''' <summary>
    ''' Only this value is trimmed before storing; the name boxes store their text as typed.
    ''' </summary>
    Private Sub txtStrKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrKto.Validated
        MojKlas.Str_Kto = txtStrKto.Text.Trim
    End Sub

#End Region

#Region "Protected"

    ''' <summary>
    ''' Left-menu keys for this screen. The list includes one empty-string entry, passed like the
    ''' rest.
    ''' </summary>
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"a-ktoan", "a-sint", "a-klas", "", "a-pregkto", "a-preg_klas", "a-preg_sint", "h-F8p", "h-F12"}
    End Function

#End Region

#End Region

End Class
