''' <summary>
''' A row-pick dialog built on IzvPreglOpstPick: SprovediOdNestoStoIzbra copies one column of the
''' chosen zero-based row of gTabelata, as a string, into OdbranaVrednost. The column is
''' ImePoleVrati when that is non-empty; otherwise it is the search field ImePolePrebar, which
''' ImeNaPoleZaPrebar passes to the base together with ImePolePrebarPrior.
''' </summary>
Public Class IzvPreglPick
    Inherits IzvPreglOpstPick

    Public Enum IzvestaiMozni
        PredPriem
        StilTXT
        Doznaki
        StilSifra
        ArtOdStil
    End Enum
    ''' <summary>
    ''' Current report kind, read and written through IzvestajTekoven; PredPriem() is a shortcut
    ''' that sets it to IzvestaiMozni.PredPriem.
    ''' </summary>
    Private bIzvestajTekoven As IzvestaiMozni
    Public bSifOe As String, bSifDok As String, bBrojDok As String
    Public ImePolePrebar As String = ""
    Public ImePolePrebarPrior As String = ""
    Public ImePoleVrati As String = ""

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub
    Public Sub New(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal wSirina As Int32, ByVal wVisina As Int32)
        MyBase.New(ImeNaStoredProc, ReportNaslov, Komentar, Avtor, wSirina, wVisina)
    End Sub
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim ImeStProc As String, ImePole As String, SoIzbrano As Boolean, WImePoleZaPrebar As String

        ImeStProc = sImeStProc.ToLower.Trim
        ImePole = ImeNaPoleto.ToLower.Trim
        SoIzbrano = False
        WImePoleZaPrebar = Konv.ObjVoStr(ImeNaPoleZaPrebar).Trim
        ' An empty search-field name falls back to sifra_art, so when every name field is empty
        ' the returned value comes from the sifra_art column.
        If WImePoleZaPrebar = "" Then WImePoleZaPrebar = "sifra_art"

        Try
            Dim WImePoleVrati As String
            WImePoleVrati = WImePoleZaPrebar
            If ImePoleVrati <> "" Then
                WImePoleVrati = ImePoleVrati
            End If
            ' Example: with ImePoleVrati "" and ImePolePrebar "sifra_art", row 2 returns the
            ' sifra_art value of the third row. An out-of-range row or a missing column is caught
            ' below, and OdbranaVrednost keeps its earlier value.
            OdbranaVrednost = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item(WImePoleVrati))
        Catch ex As Exception

        End Try
    End Sub
    Public Property IzvestajTekoven() As IzvestaiMozni
        Get
            Return bIzvestajTekoven
        End Get
        Set(ByVal Value As IzvestaiMozni)
            bIzvestajTekoven = Value
        End Set
    End Property
    Public Sub PredPriem()
        bIzvestajTekoven = IzvestaiMozni.PredPriem
    End Sub
    Protected Overrides ReadOnly Property ImeNaPoleZaPrebar() As String
        Get
            Return ImePolePrebar
        End Get
    End Property
    Protected Overrides ReadOnly Property ImeNaPoleZaPrebarPrior() As String
        Get
            Return ImePolePrebarPrior
        End Get
    End Property
End Class
