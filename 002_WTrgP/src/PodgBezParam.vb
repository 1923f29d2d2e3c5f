''' <summary>
''' Parameterless report form on PodgOpst that keeps the table code it was constructed with. On
''' load, when the parameter maska_grid_pregl trims to "G", it checks btnEkran for these table
''' codes: six-character codes starting with "Drugo", "DrgPodel", "DrgPodel1", "Grupi", or
''' "Podgrupi" in any letter case. The height is fixed at 300, and ImaDodOpc returns False.
''' </summary>
Public Class PodgBezParam
    Inherits PodgOpst
    Dim bKodTabela As String

    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String)
        MyBase.New(KodTabela, AktMoznost)

        ' This call is necessary by the Windows Form Designer.
        InitializeComponent()
        bKodTabela = KodTabela

    End Sub
    Protected Overrides Sub DrugoLoad()
        If TekParam.ZemiStr("maska_grid_pregl").Trim = "G" Then
            If bKodTabela.StartsWith("Drugo") AndAlso bKodTabela.Length = 6 Then
                btnEkran.Checked = True
            ElseIf bKodTabela = "DrgPodel" Then
                btnEkran.Checked = True
            ElseIf bKodTabela = "DrgPodel1" Then
                btnEkran.Checked = True
            ElseIf bKodTabela = "Grupi" Then
                btnEkran.Checked = True
            ElseIf bKodTabela.ToUpper = "Podgrupi".ToUpper Then
                btnEkran.Checked = True
            End If
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

End Class
