' Lookup form for picking an article. When a row is chosen in a result from one of the matching
' procedures, it copies Sifra_Art and ImeArt from that row and closes itself. The caller then
' reads the two values through NajdenArtikl and NajdenoIme.
Imports System.Data.SqlClient
Imports WTrgP.Cmp
Imports WTrgP.Cmp.clsComponent
Imports CrystalDecisions.CrystalReports.Engine

Public Class IzvPreglAuto
    Inherits IzvPreglOpst

    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""
    Public gKupuvacDobavuvac As KupuvacDobavuvac
    Public gKto As String = ""
    Public gFiltTab As FilterTabela = Nothing
    Public sDatDokOd As DateTime
    Public sDatDokDo As DateTime
    Public SifZa As String = ""
    Public sSiteDatumi As Boolean
    Public sDatum As DateTime
    Private bNajdenArtikl As String = ""
    Private bNajdenoIme As String = ""

    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal acOpcKoloni As String(), ByVal acNevidliviKoloni As String())
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
        ' The column lists are passed on to the base-class properties right after base
        ' construction.
        OpcKoloniSet = acOpcKoloni
        NevidliviKoloniSet = acNevidliviKoloni
    End Sub

    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        '1
        Dim ImeProc As String = sImeStProc.ToLower.Trim
        Dim ImePol As String = ImeNaPoleto.ToLower.Trim
        Dim Izbor As Boolean = False
        Try
            ' Matching is by prefix on the lower-cased name, so any procedure starting with
            ' sp_najdiartikal_oem qualifies, plus sp_daj_voz_kup by exact name.
            If ImeProc.StartsWith("sp_najdiartikal_oem") OrElse ImeProc.StartsWith("sp_najdiartikal_oem_kol") OrElse ImeProc = "sp_daj_voz_kup" Then
                ' Izbor is set before the column reads, so a missing column gives only the error
                ' message and not the fallback message.
                Izbor = True
                bNajdenArtikl = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                bNajdenoIme = gTabelata.Rows(TekRedNulaBaziran).Item("ImeArt").ToString
                Me.Close()
            End If

        Catch exception As Exception
            MsgBox(exception.Message)
        End Try
        If Izbor = False Then
            MsgBox("Nema nareden izvestaj")
        End If
    End Sub

    Sub Auto_Prebar()

    End Sub
    Sub Art_Za_Kup_Prebar()

    End Sub

    ''' <summary>
    ''' Stays empty until a row is chosen; the setter lets a caller preset or clear the value.
    ''' </summary>
    Public Property NajdenArtikl() As String
        Get
            Return bNajdenArtikl
        End Get
        Set(ByVal Value As String)
            bNajdenArtikl = Value
        End Set
    End Property
    Public Property NajdenoIme() As String
        Get
            Return bNajdenoIme
        End Get
        Set(ByVal Value As String)
            bNajdenoIme = Value
        End Set
    End Property

End Class
