''' <summary>
''' Multiline text box, skipped by Tab, that fills itself with fixed texts listed for a document
''' type. The document type's KoiFixText is split on spaces and filtered by bPodTip, and the chosen
''' code is looked up in BazaFixTekst to set Text. bTekFix keeps the position between calls:
''' OdnovoLista resets it, DefTekst jumps to the first code when that code carries a "+", and
''' SledenLista steps to the next code, wrapping back to the first.
''' </summary>
Public Class OpstTextMultBox
    Inherits OpstTextBox

    Private bTekFix As Integer = -1
    Private bPodTip As String

    Public Sub New(ByVal PodTip As String)
        MyBase.New()
        Me.TabStop = False
        ScrollBars = Windows.Forms.ScrollBars.Both
        Multiline = True
        AcceptsReturn = True

        bPodTip = PodTip
    End Sub

    Public Sub OdnovoLista()
        'vo sekoj nov dokument se bara soodveten tekst
        bTekFix = -1
    End Sub

    Public Sub DefTekst(ByVal SifDok As String)
        'Povtorno predlozuvame del tekst
        PredloziOdLista(SifDok, True)
    End Sub

    Public Sub SledenLista(ByVal SifDok As String)
        'Predlozuvame del tekst
        PredloziOdLista(SifDok, False)
    End Sub

    Private Sub PredloziOdLista(ByVal SifDok As String, ByVal SamoAkoEDef As Boolean)

        Dim G As Greski
        If SifDok = "" Then Return

        Dim BTD As New BazaTipDok

        If BTD.Podigni(SifDok, PodigniOpcii.Postoecki, G) Then
            Dim wFT As String = BTD.KoiFixText.Trim

            If wFT = "" Then Return

            Dim wPo As String = wFT
            Dim Niza() As String = wPo.Split(" ")

            Dim s As String

            Dim w, j As Integer
            If Niza Is Nothing Then Exit Sub

            If UBound(Niza) < 0 Then Exit Sub
            Dim Max As Integer = -1

            Dim NizaStav() As String

            For w = 0 To UBound(Niza)
                'Prvin vadi samo pak tie sto se bazani na Tip
                If bPodTip = "D" AndAlso Konv.TxtVoInt(Niza(w).Replace("+", "")) < 100 OrElse bPodTip = "G" AndAlso Konv.TxtVoInt(Niza(w).Replace("+", "")) >= 100 Then
                    Max += 1
                    ReDim Preserve NizaStav(Max)
                    NizaStav(Max) = Niza(w)
                End If
            Next

            If Max < 0 Then Return  '...nema stavki vo nizata so prefiltrirani

            If SamoAkoEDef Then
                'Default fix tekst e otogas koga ima +
                s = NizaStav(0)
                If s.IndexOf("+") < 0 Then Return
                bTekFix = 0
            Else
                ' Example: KoiFixText "5+ 12 150" with bPodTip "D" keeps {"5+", "12"}. Starting
                ' from -1, successive calls give "5", then "12", then wrap back to "5".
                bTekFix += 1
                If bTekFix > UBound(NizaStav) Then bTekFix = 0
            End If

            s = NizaStav(bTekFix)
            s = s.Replace("+", "")

            Dim BFT As New BazaFixTekst
            BFT.PodTip = bPodTip

            If BFT.Podigni(s, PodigniOpcii.Postoecki, G) Then
                Me.Text = BFT.FixTekst
            End If

        End If
    End Sub

End Class
