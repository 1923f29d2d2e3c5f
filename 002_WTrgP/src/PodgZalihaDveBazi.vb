' Collects an organisational-unit code and an article code range, then hands them with the output
' target KadeIzv to IzvEdnost.ZalihaDveBazi when the display runs. The class overrides PodgOpst
' hooks: NacrtajEkran lays out the three lookup fields in the left panel, DrugoLoad sets focus,
' names the range boxes and selects on-screen output, and IzvrsiPrikaz passes the raw field texts
' on.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Public Class PodgZalihaDveBazi
    Inherits PodgOpst

#Region "ErrorProvider"
    Dim GreskaProv As New ErrorProvider
#End Region

#Region "Deklaracii"

    ''' <summary>
    ''' Split on commas gives one element per comma-separated entry of TekParam.TipDokProd, so a
    ''' setting with no comma becomes a one-element array.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

#End Region

#Region "Constructor"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        ' Required for Windows Form Designer support
        txtOe = New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
        ' Both ends of the article range use the same KatArt lookup, each with its own name label.
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub
#End Region

#Region "Metodi"


    Protected Overrides Function ImeInterno() As String
        ' The internal name is the current user's name plus a fixed suffix, e.g. user "U1" gives
        ' "U1ProdSporedba".
        Return modPrv.ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, _
        TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        DodPoleOpisMe("m-oe", 6, lblOe, txtOe, lblImeOe, 10)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOe
        IminjataPostavi()
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        ' Gives the two article-range boxes separate Name values, so they can be told apart by
        ' name.
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Call IzvEdnost.ZalihaDveBazi(KadeIzv, txtOe.Text, txtArtOd.Text, txtArtDo.Text)
    End Sub

    ''' <summary>
    ''' With no Return, the function yields Nothing rather than a menu array.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
    End Function

#End Region

#Region "Validiranje"
    'Form Specific

#End Region
End Class
