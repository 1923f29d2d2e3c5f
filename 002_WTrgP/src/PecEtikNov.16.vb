Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form
    Private Sub AdjDekl(ByRef wDeklArt As String, ByVal wSlobTekstArt As String)
        If DodajPakDekl = "D" Then
            ' The caller's declaration is changed in place. If it is Nothing, VB concatenation
            ' treats it as empty, so the result starts with a line break.
            wDeklArt = wDeklArt & vbCrLf & wSlobTekstArt
        End If
    End Sub
#Region " TekstEtiketa "
    ''' <summary>
    ''' A Structure, so assigning a label copies all fields.
    ''' </summary>
    Private Structure TekstEtiketa
        Dim bSif_art As String
        Dim bImeart As String
        Dim bImeArt2 As String
        Dim bSif_bar As String
        Dim bSif_bar2 As String
        Dim bImeObj As String
        Dim bCena As Double
        Dim bCenaBezDDV As Double
        Dim bCenaSoDDV As Double
        Dim bCenaPak As Double
        Dim bImaKomerc As Double
        Dim bImaBroevi As Double
        Dim bDDVProc As Double
        Dim bDogCena As Double
        Dim bMalCena As Double
        Dim bGotCena As Double
        Dim bSpeCena As Double
        Dim bStaraCena As Double
        Dim bDeklArt As String
        Dim bImePodg As String
        Dim bDatRok As String
        Dim bEdMera As String
        Dim bOrgEd As Integer
        Dim bAltImeArt As String
        Dim bStaraCenaSoDDV As Double
        Dim bStaraCenaBezDDV As Double
        Dim bStaraMalCena As Double
        Dim bStaraGotCena As Double
        Dim bStaraCenaPak As Double
        Dim bStaraDogCena As Double
        Dim bCena2 As Double
        Dim bTezina As Double
        Dim bBTezina As Double
        Dim bAltIme2 As String
        Dim bIme_3 As String
        Dim bTekst As String
        Dim bIme_4 As String
        Dim bRokTraDen As Integer
        Dim bVoPDA As String
        Dim bLinKup1 As String
        Dim bLinKup2 As String
        Dim bLinKup3 As String
        Dim bLinKup4 As String
        Dim bLinKup5 As String
        Dim bLinFir1 As String
        Dim bLinFir2 As String
        Dim bLinFir3 As String
        Dim bLinFir4 As String
        Dim bLinFir5 As String
        Dim bNeto As String
        Dim bBruto As String
        Dim bBrKutija As String
        Dim bSlobTekstArt As String
    End Structure
#End Region
End Class
