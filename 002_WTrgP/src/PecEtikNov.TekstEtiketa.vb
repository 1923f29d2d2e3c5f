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
    ''' One entry per row returned for the article. The constructor fills bSif_art, bCena, bSif_bar
    ''' and bImeart; the other fields keep their default values at that point.
    ''' One label's data. A new entry has 0 in every Decimal field and Nothing in every String
    ''' field until assigned, and the SSCC constructor fills only bSif_bar.
    ''' This is a value type. KojTekstEtiketa(X).bLinKup1 = ... writes into the array element
    ''' itself, but copying an element into a local and changing the local leaves the array
    ''' untouched. String members stay Nothing, not "", until assigned.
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
        Dim bBoja As String
        Dim bDatVal As Date
        Dim bDatAzuir As DateTime
        Dim BrBodi As Double
        Dim BrPoeni As Int32
        Dim bGramaza As Double
        Dim bCenaPariEtik As Decimal 'Cena zapisana na ovaa etiketa
        Dim bCenaStaraEtik As Decimal   'STAROTO ILI POGRESNO VCITANATA CENA
        Dim bCenaValutaEtik As Decimal
        Dim bTezinaEtik As Decimal                      'DODADENO NA 20.10.2010
        Dim bImeEtik As String 'Ime na artikl etiketa
        Dim bImeEtik1 As String
        Dim bTekstPush As String                    'Podgotveno site cinjenici ima ili nema "Celi ili Polovina puska" itn
        Dim bTekPrn As String                      'Konkretnata fraza sto se pecati-za BrojPush se koristi tekstot
        Dim bSifArt As String                      'ova sifra za artikal i barkod e od glava na rec primka
        Dim bPodSifArt As String                   'dodadeno na 10.12.2007
        Dim bRokTraenje As String
        Dim bRokTraenjeDat As String                  'NA 10.10.2011 zatoa sto od varijabilno stana na lice mesto - so to mora da se presmeta so rokot
        Dim bLTSys_trgovija As String                   'NA 10.10.2011 za proverka - da ne se etiketira ispravkata
        Dim bAdrKup As String
        Dim bBarKod As String                   'Barkodot za artikl etiketa
        Dim bKategorija As String
    End Structure
#End Region
End Class
