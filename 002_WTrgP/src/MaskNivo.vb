' Edits one BazaNivo record through a form built on MaskOpst. The constructor stores the object
' and puts a Kluc key field into txtSifra, tied to that object and to the four navigation buttons.
' NacrtajEkran then lays out seven labelled fields in one group. Values go from the object to the
' form through MoeNivo_DodeliOdObj, which runs on the object's DodeliOdObj event and is also
' called from OdPocetok. Values go back from each field's Validated handler into one property per
' field.
Option Strict Off
Option Explicit On 
Public Class MaskNivo
	Inherits MaskOpst

    Private sPoraka As String = ""
    Private WithEvents MoeNivo As BazaNivo

    Public Sub New(ByVal LokObj As BazaNivo, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoeNivo = LokObj
        ' This must follow the assignment of MoeNivo, because the key field is built around that
        ' object; it also replaces the txtSifra instance that InitializeComponent created.
        txtSifra = New Kluc("Nivo", 2, MoeNivo, True, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-nivo", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(Me.grboxOsn)
        DodPole("Sifra", 2, Me.lblSifra, Me.txtSifra)
        DodPole("Ime", 30, Me.lblIme, Me.txtIme)
        DodPole("m-nivo", 2, Me.lblPrioritet, Me.txtPrioritet)
        DodPole("m-rok", 3, Me.lblRok_Dosp, Me.txtRok_Dosp)
        DodPole("mp-Uces", 4, Me.lblUces, Me.txtUces)
        DodPole("mp-Kasa", 4, Me.lblKasa, Me.txtKasa)
        DodPole("mp-KojaCena", 2, Me.lblKojaCena, Me.txtKojaCena)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtSifra
    End Sub

#Region "Dodeluva Od Objekt"
    Protected Overrides Sub OdPocetok()
		' Odnovo runs before the copy, so the fields show the object's state as Odnovo leaves it.
		MoeNivo.Odnovo()
		MoeNivo_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra

	End Sub

    Private Sub MoeNivo_DodeliOdObj() Handles MoeNivo.DodeliOdObj
        With MoeNivo
            Me.txtSifra.Text = .Sifra_Nivo
            Me.txtIme.Text = .ImeNivo
            Me.txtPrioritet.Text = Convert.ToString(.Prioritet)
            Me.txtRok_Dosp.Text = Convert.ToString(.Rok_Dosp)
            Me.txtUces.Text = .Uces.ToString
            Me.txtKasa.Text = .Kasa.ToString
            Me.txtKojaCena.Text = .KojaCena
        End With
	End Sub
#End Region
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoeNivo.ImeNivo = Me.txtIme.Text
    End Sub
    Private Sub txtPrioritet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrioritet.Validated
        ' Convert.ToInt32 throws FormatException for empty or non-numeric text and
        ' OverflowException outside the Int32 range; nothing here catches it, and the other
        ' numeric handlers behave the same way.
        MoeNivo.Prioritet = Convert.ToInt32(Me.txtPrioritet.Text)
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MoeNivo.Uces = Convert.ToInt32(Me.txtUces.Text)
    End Sub
    Private Sub txtKojaCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaCena.Validated
        MoeNivo.KojaCena = Me.txtKojaCena.Text
    End Sub

    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        MoeNivo.Kasa = Convert.ToInt32(Me.txtKasa.Text)
    End Sub
    Private Sub txtRok_Dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok_Dosp.Validated
        MoeNivo.Rok_Dosp = Convert.ToInt32(Me.txtRok_Dosp.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 0 gives a one-element array.
        Dim l(0) As String
        l(0) = "a-komint"
        Return l
    End Function

End Class
