Imports System.Web.UI.Page
Imports WTrgP.BarCode.Barcode

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds a single label record from the arguments once GS1Barkod has decoded, then passes
    ''' KolkuEtik to PecatiOpst.
    ''' </summary>
    Public Sub New( _
    ByVal VoForma As EkranOpst, _
    ByVal SifArt As String, ByVal ImeArt As String, ByVal GS1Barkod As String, ByVal Lotbr As String, ByVal RokUpotreba As String, _
    ByVal KolkuEtik As Integer, ByVal Kolic As Decimal, ByVal ImeFajl As String)
        MyBase.New()
        bVoForm = VoForma
        bImeFajl = ImeFajl
        Dim Ana As BarAnalizaGS1.ZapisGS1
        Dim IsprZpt As String = ""
        ' On a decoding failure only the message is shown: KojTekstEtiketa is not rebuilt and
        ' nothing is printed. bVoForm and bImeFajl have already been set above, so they keep the
        ' passed values either way.
        If BarAnalizaGS1.DekodirajBarKod(GS1Barkod, Ana, IsprZpt) = False Then
            Msg.Kazi("gr-format-GS128")
        Else
            ' ReDim without Preserve discards any earlier content and leaves exactly one record at
            ' index 0, the only one this constructor fills.
            ReDim KojTekstEtiketa(0)
            ' This local hides the field iBrojac of the same name, so the field keeps its value.
            Dim iBrojac As Integer = 0
            KojTekstEtiketa(iBrojac).bSifra = SifArt
            KojTekstEtiketa(iBrojac).bIme = ImeArt
            KojTekstEtiketa(iBrojac).bBarkod = GS1Barkod
            ' IsprZpt starts empty, and whatever it holds after the decoding call is what gets
            ' kept as the display text.
            KojTekstEtiketa(iBrojac).bBarkodPrik = IsprZpt
            ' The "0.###" format drops trailing zeros and rounds to three decimals, using the
            ' current culture's decimal separator. For example, 12.50 becomes "12.5", 3 becomes
            ' "3" and 1.23456 becomes "1.235".
            KojTekstEtiketa(iBrojac).bCount = Kolic.ToString("0.###")
            KojTekstEtiketa(iBrojac).bBatch = Lotbr
            If RokUpotreba.Trim.Length = 6 Then
                ' The six characters are read as three two-digit pairs and printed in reverse pair
                ' order, joined with dots. For example, "250131" becomes "31.01.25". Any other
                ' trimmed length leaves bBestBefore unset.
                KojTekstEtiketa(iBrojac).bBestBefore = RokUpotreba.Trim.Substring(4, 2) & "." & RokUpotreba.Trim.Substring(2, 2) & "." & RokUpotreba.Trim.Substring(0, 2)
            End If
            ' A negative count builds the record without printing, while zero is still passed on
            ' to PecatiOpst.
            If KolkuEtik >= 0 Then
                PecatiOpst(KolkuEtik)
            End If
        End If
    End Sub

#End Region

    '-----------------------------------------------------------------------------

    '-----------------------------------------------------------------------------
    'The data characters

    '---------------------------------------------------------------------------------
    '  StartA, StartB and StartC are special characters
    '  (start of data for different code sets). Their bar
    '  code coding is defined in the arrays below.
    '  Stop and Term are special (stop code and termination
    '  bar at the end), and their bar code representation
    '  is defined here.
    '------------------------------------------------------

End Class
