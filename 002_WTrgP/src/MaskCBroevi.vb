''' <summary>
''' Edits one BazaCBroevi record on a small form laid out in NacrtajEkran. When MojBroj raises
''' DodeliOdObj, its CarBroj, Ime, Ime2, Stapka and SpecProc values are copied into the text boxes.
''' Each editable box writes its value back to MojBroj from its Validated handler. The SpecProc
''' field is placed on the form only when the carbr_konsign parameter is not "N".
''' </summary>
Public Class MaskCBroevi
    Inherits MaskOpst

    Private WithEvents MojBroj As BazaCBroevi

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(50, "", True, GreskaProv)
    Private WithEvents txtIme2 As New StrTextBox(50, "", True, GreskaProv)
    Private WithEvents txtStapka As New NumTextBox
    Private WithEvents txtSpecProc As New NumTextBox
    Private lblSifra As New Label
    Private lblIme As New Label
    Private lblIme2 As New Label
    Private lblStapka As New Label
    Private lblSpecProc As New Label
    Private grboxOsn As New GroupBox
    Private WithEvents txtSifra As Kluc
    ''' <summary>
    ''' Read and trimmed once per form instance. NacrtajEkran compares it exactly to "N", so any
    ''' other value, empty included, shows the SpecProc field.
    ''' </summary>
    Private CarBrKonsign As String = TekParam.ZemiStr("carbr_konsign").Trim

    Public Sub New(ByVal LokObj As BazaCBroevi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojBroj = LokObj

        ' Built after MojBroj is assigned because the key box receives that same record object
        ' together with the four navigation buttons.
        txtSifra = New Kluc("CBroevi", 10, MojBroj, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        'GRUPA "Osnovni vlezni podatoci"
        NovGroup(grboxOsn)
        DodPole("m-car_broj", 10, lblSifra, txtSifra)
        DodPole("Ime", 50, lblIme, txtIme)
        DodPole("m-imeanal2", 50, lblIme2, txtIme2)
        DodPole("m-carproc", 6, lblStapka, txtStapka)
        ' Even when this field is not placed, MojBroj_DodeliOdObj still fills txtSpecProc.
        If CarBrKonsign <> "N" Then
            DodPole("proc_za_konsig", 6, lblSpecProc, txtSpecProc)
        End If
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MojBroj.Odnovo()
        ' Odnovo resets the record, and the handler is then called directly so the boxes show the
        ' reset values.
        MojBroj_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MojBroj_DodeliOdObj() Handles MojBroj.DodeliOdObj
        With MojBroj
            txtSifra.Text = .CarBroj
            txtIme.Text = .Ime
            txtIme2.Text = .Ime2
            ' Numbers are written here with Convert.ToString and read back with Convert.ToDecimal
            ' in the Validated handlers, both using the current culture, so the text round-trips
            ' in one format.
            txtStapka.Text = Convert.ToString(.Stapka)
            txtSpecProc.Text = Convert.ToString(.SpecProc)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojBroj.Ime = txtIme.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
        MojBroj.Ime2 = txtIme2.Text
    End Sub

    Private Sub txtSpecProc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecProc.Validated
        MojBroj.SpecProc = Convert.ToDecimal(txtSpecProc.Text)
    End Sub

    Private Sub txtStapka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStapka.Validated
        MojBroj.Stapka = Convert.ToDecimal(txtStapka.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-preggr", "a-podgr", "a-pregpgr"}
    End Function

End Class
