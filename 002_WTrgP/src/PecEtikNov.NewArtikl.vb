' Keeps the calling form and file name, fills a single label entry with one article's code, name,
' quantity and barcode, then calls PecatiOpst with 1.
Imports System.Drawing.Printing

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal ImeArt As String, ByVal Kolic As Decimal, ByVal BarKod As String, ByVal ImeFajl As String)

        bVoForm = VoForma
        bImeFajl = ImeFajl
        ' ReDim drops any earlier entries, so exactly one label entry exists before PecatiOpst
        ' runs.
        ReDim KojTekstEtiketa(0)
        KojTekstEtiketa(0).bSif_art = SifArt
        KojTekstEtiketa(0).bImeart = ImeArt
        KojTekstEtiketa(0).bTezina = Kolic
        KojTekstEtiketa(0).bSif_bar = BarKod

        PecatiOpst(1)

    End Sub

#Region " Variables and Objects Definition"

#Region " Code_A"

#End Region

#End Region

End Class
