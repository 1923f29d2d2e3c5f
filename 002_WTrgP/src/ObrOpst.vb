Public Class ObrOpst
    Inherits EkranOpst
    Protected pnlLev As New Panel
    Protected pnlDesen As New Panel
    Protected WithEvents cmdObrabotka As New Button
    Protected WithEvents cmdKraj As New Button
    Protected TekstPoraki As New TextBox
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
    End Sub
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String, ByVal PocniRasireno As Boolean)
        MyBase.New(AktMoznost)
    End Sub
    Protected Overridable Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overridable Function ImaDodOpc() As Boolean
        Return True
    End Function
    Protected Overridable Sub NacrtajEkran()
    End Sub
    Protected Overridable Sub DrugoLoad()
    End Sub
    Protected Overridable Sub IzvrsiObrabotka()
    End Sub
    Protected Overridable Sub NaknPoPotv()
    End Sub
    Protected Overridable Function TocnaVisina() As Integer
        Return KonfDefVisinaForma
    End Function
    Protected Overridable Function DaliMozePak() As Boolean
        Return True
    End Function
    Protected Overridable Function ImaPonisti() As Boolean
        Return False
    End Function
    Protected Overridable Sub IzvrsiPonistuvanje()
    End Sub
    Protected Overridable Function ImaPecati() As Boolean
        Return False
    End Function
    Protected Overridable Sub IzvrsiPrikazOdKlasa()
    End Sub
    Protected Overridable Function ImaBrisi() As Boolean
        Return False
    End Function
    Protected Overridable Sub IzvrsiBrisenje()
    End Sub
    Protected Overridable Function BojaPozadinaAktuelna() As Color
        Return BojaPozadinaObr
    End Function
    Protected Overridable Function BojaNaslov() As Color
        Return BojaPozadinaObr
    End Function
    Public Shared ReadOnly Property BojaPozadinaObr() As Color
        Get
            Return Color.FromArgb(247, 214, 214)
        End Get
    End Property
End Class
