Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds the form for a single SSCC label. KojTekstEtiketa ends up with exactly one entry, and
    ''' only its bSif_bar is filled in here.
    ''' </summary>
    Public Sub New(ByVal VoForma As WTrgP.EkranOpst, ByVal SSCC_Oznaka As String, ByVal ImeFajl As String)
        ' Field initializers run after MyBase.New and before the lines below, so every default
        ' declared on this form, such as printer, margins and fonts, is already in place when
        ' PecatiOpst is called.
        MyBase.New()
        ' Both values are stored before PecatiOpst(1), so they are already set when it runs.
        bVoForm = VoForma
        bImeFajl = ImeFajl
        ' ReDim with 0 gives one element at index 0 and drops any earlier contents.
        ReDim KojTekstEtiketa(0)
        ' "00" is the GS1 application identifier for an SSCC, so an 18-digit code becomes a
        ' 20-digit string. The length and digits of SSCC_Oznaka are not checked here, so whatever
        ' is passed goes through unchanged.
        KojTekstEtiketa(0).bSif_bar = "00" + SSCC_Oznaka
        PecatiOpst(1)
    End Sub
#End Region

    Dim iey As Integer, mblnInitialized As Boolean
    Private bBrLin As Long
    Private bVo As String, bIzlez As String

    ''' <summary>
    ''' ValutaValuta has no initializer, so it starts as Nothing rather than "" like the strings
    ''' around it.
    ''' </summary>
    Private ValutaValuta As String
    'od 19.09.2006
    'do ovie -  19.09.2006
    'od 05.10.2006
    'do tuka 05.10.2006
    'od 22.06.2010
    'do tuka 22.06.2010
    '              27.04.2012 - DODADENA KATEGORIJA ZA EUR - PARIEUR, DENAREUR      PARIEUR  DENAREUR
    ''' <summary>
    ''' Like ValutaValuta, EValutaValuta starts as Nothing, not "".
    ''' </summary>
    Private EValutaValuta As String

    'od 05.01.2010
    'od 07.10.2010


    'Site cinjenici vo vrska so ovaa etiketa

End Class
