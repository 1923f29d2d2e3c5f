' A small window converts an article's quantity and price by a factor. The constructor flags
' choose which of the two conversions are active. Each conversion also controls whether its source
' box can be edited. Validating any input box refreshes the two result labels, which show quantity
' times factor and price divided by factor, rounded to four decimals. The first time the factor is
' validated, the original price is first multiplied by that factor.
Option Strict On
Public Class NorrelorElegKonv

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblArtikl As New System.Windows.Forms.Label
    Private lbltxtImeArtikl As New System.Windows.Forms.Label

    Private lblOrigKolic As New System.Windows.Forms.Label
    Public WithEvents txtOrigKolic As New NumTextBox("+0")

    Private lblFaktor As New System.Windows.Forms.Label
    Public WithEvents txtFaktor As New NumTextBox("+0")

    Private lblOrigCena As New System.Windows.Forms.Label
    Public WithEvents txtOrigCena As New NumTextBox("+0")

    Private lblNovaKolic As New System.Windows.Forms.Label
    Public lbltxtNovaKolic As New System.Windows.Forms.Label

    Private lblNovaCena As New System.Windows.Forms.Label
    Public lbltxtNovaCena As New System.Windows.Forms.Label

    ''' <summary>
    ''' The two conversion flags are fixed by the constructor. When a flag is False, its input box
    ''' is read-only and its result label is never written.
    ''' </summary>
    Private bDaliKonvKolic As Boolean
    Private bDaliKonvCena As Boolean
    ''' <summary>
    ''' This starts True and is cleared by the first factor validation that reaches the price
    ''' adjustment, so that adjustment runs at most once per instance.
    ''' </summary>
    Private bPrvoVrvenjeFaktor As Boolean = True
    Private bImeArt As String

    Sub New(ByVal AktMoznost As String, ByVal wDaliKonvKolic As Boolean, ByVal wDaliKonvCena As Boolean, ByVal wImeArt As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

        bDaliKonvKolic = wDaliKonvKolic
        bDaliKonvCena = wDaliKonvCena

        bImeArt = wImeArt
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "Konverzija na Koli~ina i Cena"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(Me.pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        Me.DodPoleMe("p-art", 18, lblArtikl, lbltxtImeArtikl)
        lbltxtImeArtikl.Height = CInt(lbltxtImeArtikl.Height * 1.5)

        NadoluTekMe(0.2F)

        lbltxtImeArtikl.BorderStyle = BorderStyle.FixedSingle


        Me.DodPoleMe("p-kolicina", 8, Me.lblOrigKolic, Me.txtOrigKolic)
        ' A disabled quantity conversion leaves the box visible but read-only and removes it from
        ' the tab order.
        If Me.bDaliKonvKolic = False Then
            Me.txtOrigKolic.ReadOnly = True
            Me.txtOrigKolic.TabStop = False
        End If

        Me.DodPoleMe("m-faktor", 8, Me.lblFaktor, Me.txtFaktor)
        Me.DodPoleMe("m-cena", 8, Me.lblOrigCena, Me.txtOrigCena)
        If Me.bDaliKonvCena = False Then
            Me.txtOrigCena.ReadOnly = True
            Me.txtOrigCena.TabStop = False
        End If

        NadoluTekMe(0.5F)

        Me.DodPoleMe("presm-kolic", 8, Me.lblNovaKolic, Me.lbltxtNovaKolic)
        lbltxtNovaKolic.BorderStyle = BorderStyle.FixedSingle

        Me.DodPoleMe("presm-cena", 8, Me.lblNovaCena, Me.lbltxtNovaCena)
        lbltxtNovaCena.BorderStyle = BorderStyle.FixedSingle

        Me.ZavrsiNovBezGroup()

        NovContainer(Me.pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        lbltxtImeArtikl.Text = bImeArt

        ' Focus starts on the quantity box even when that box is read-only.
        Me.ActiveControl = txtOrigKolic
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Private Sub txtOrigKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrigKolic.Validated
        PresmNovaKolic()
    End Sub

    Private Sub txtOrigCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrigCena.Validated
        PresmNovaCena()
    End Sub

    ''' <summary>
    ''' The price adjustment must run before the recalculations so the new price is computed from
    ''' the adjusted original price.
    ''' </summary>
    Private Sub txtFaktor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFaktor.Validated
        AdjOrigCenaPrethodno()

        PresmNovaKolic()
        PresmNovaCena()
    End Sub

    Private Sub PresmNovaKolic()
        If Me.bDaliKonvKolic = False Then Return

        Dim nFaktor As Decimal = Konv.TxtVoDec(Me.txtFaktor.Text)
        ' A zero factor is replaced by one, so the result equals the input and the division in the
        ' price calculation cannot fail.
        If nFaktor = Decimal.Zero Then nFaktor = Decimal.One

        ' For example, quantity 3 with factor 12 gives 36.
        Me.lbltxtNovaKolic.Text = Math.Round(Konv.TxtVoDec(Me.txtOrigKolic.Text) * nFaktor, 4).ToString
    End Sub

    Private Sub PresmNovaCena()
        If Me.bDaliKonvCena = False Then Return

        Dim nFaktor As Decimal = Konv.TxtVoDec(Me.txtFaktor.Text)
        If nFaktor = Decimal.Zero Then nFaktor = Decimal.One

        ' For example, price 120 with factor 12 gives 10.
        Me.lbltxtNovaCena.Text = Math.Round(Konv.TxtVoDec(Me.txtOrigCena.Text) / nFaktor, 4).ToString
    End Sub

    Private Sub AdjOrigCenaPrethodno()
        If Me.bDaliKonvCena = False Then Return
        ' Once the flag is cleared, later factor changes leave the original price untouched.
        If Me.bPrvoVrvenjeFaktor = False Then Return
        Me.bPrvoVrvenjeFaktor = False

        Dim nFaktor As Decimal = Konv.TxtVoDec(Me.txtFaktor.Text)
        If nFaktor = Decimal.Zero Then nFaktor = Decimal.One

        ' For example, price 10 with factor 12 becomes 120, and the price recalculation that
        ' follows then shows 10.
        Me.txtOrigCena.Text = Math.Round(Konv.TxtVoDec(Me.txtOrigCena.Text) * nFaktor, 4).ToString
    End Sub

    ''' <summary>
    ''' This lets a caller refresh both results after setting the input boxes directly, without
    ''' waiting for validation events.
    ''' </summary>
    Public Sub OsveziRezultati()
        PresmNovaKolic()
        PresmNovaCena()
    End Sub
End Class
