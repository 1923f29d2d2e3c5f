' Prepares GS1 label data and prints it. The constructor decodes the GS1 barcode text with
' BarAnalizaGS1.DekodirajBarKod, reads the article through BazaArtikl and then its subgroup
' through BazaPodgrupi. It fills a single-entry KojTekstEtiketa array from the article name, the
' barcode text and the decoded fields, and calls PecatiOpst last.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Drawing2D
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    '-----НОВО

    ''---------------------------------------------------------------------------

    '------------ Snimeni vrednosti sto odnesuvaat na etiketestana ----------------------------------------------
    '---------------- LOKACII i prav agol
    '----------------------------------
    '----------------------- Celen tekst na deklaracija. Vo sprotivno se zema od tabelata deklaracii ----------
    '----------------------------------------------------------------------------------------------------------
    ''-------------------------------------------------------------------------------------------------------------------

    Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal SpecOzn As String, ByVal CelTekstDekl As String, ByVal KolkuEtik As Integer, ByVal DzabeParam As DaNe, ByVal LotKolic As String, ByVal ImeFajl As String)

        Dim ZapisGS1 As BarAnalizaGS1.ZapisGS1
        Dim BazaPodg As BazaPodgrupi
        Dim BazaArt As BazaArtikl
        Dim MsgGreska As Greski
        Dim ImeArt As String
        Dim ImePodg As String = ""
        Dim Nom As String
        Dim SifPodg As String

        bVoForm = VoForma
        bKojaEtiketa = "ean128"

        Dim i As Integer

        bImeFajl = ImeFajl
        ZapisGS1 = Nothing
        Dim GreskaG5 As String = ""
        ' If decoding fails, the constructor returns at once and nothing is loaded or printed;
        ' bVoForm, bKojaEtiketa and bImeFajl are already set by then.
        If BarAnalizaGS1.DekodirajBarKod(SpecOzn, ZapisGS1, GreskaG5) = False Then
            Exit Sub
        End If
        BazaArt = New BazaArtikl
        ' When this returns anything but True, ImeArt, Nom and SifPodg stay Nothing, and the
        ' subgroup lookup receives Nothing as its code.
        If BazaArt.Podigni(SifArt, PodigniOpcii.Postoecki, MsgGreska) = True Then
            ImeArt = BazaArt.ImeArt.Trim
            Nom = BazaArt.Nom
            SifPodg = BazaArt.Sifra_podg
        End If
        BazaPodg = New BazaPodgrupi
        If BazaPodg.Podigni(SifPodg, PodigniOpcii.Postoecki, MsgGreska) = True Then
            SifPodg = BazaPodg.ImePodGr.Trim
        End If

        ReDim KojTekstEtiketa(0)
        i = 0
        KojTekstEtiketa(i).bImeArt = ImeArt
        KojTekstEtiketa(i).bSif_bar = SpecOzn

        If ZapisGS1.Identif_Art <> "" Then
            ' A 13-character identifier gives its first 12 characters to bSif_bar2, e.g.
            ' 1234567890128 becomes 123456789012; other lengths leave it unset.
            If Len(ZapisGS1.Identif_Art) = 13 Then
                KojTekstEtiketa(i).bSif_bar2 = Mid(ZapisGS1.Identif_Art, 1, 12)
            End If
        End If

        KojTekstEtiketa(i).bImePodg = GreskaG5
        KojTekstEtiketa(i).bDeklArt = CelTekstDekl
        KojTekstEtiketa(i).bImeArt2 = LotKolic
        KojTekstEtiketa(i).bCena = ZapisGS1.NetoTezina
        ' Six characters are read as YYMMDD and rearranged to DD.MM.YY, e.g. 250131 becomes
        ' 31.01.25; other lengths leave bDatRok unset.
        If ZapisGS1.RokTraenje.Trim.Length = 6 Then
            KojTekstEtiketa(i).bDatRok = ZapisGS1.RokTraenje.Substring(4, 2) & "." & ZapisGS1.RokTraenje.Substring(2, 2) & "." & ZapisGS1.RokTraenje.Substring(0, 2)
        End If

        ' A negative KolkuEtik builds the label data without printing.
        If KolkuEtik >= 0 Then
            PecatiOpst(KolkuEtik)
        End If
    End Sub
End Class
