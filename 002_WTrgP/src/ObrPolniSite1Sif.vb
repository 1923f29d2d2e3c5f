''' <summary>
''' Runs one stored procedure on demand. NacrtajEkran lays out a single two-character input field,
''' and DrugoLoad puts the focus on it. IzvrsiObrabotka copies the entry into bZapocni and calls
''' sp_tlk_polni_Site1Sif on the shared connection cn only when the entry is exactly "D".
''' </summary>
Public Class ObrPolniSite1Sif  'VLEZNI
    Inherits ObrOpst

    Dim bZapocni As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(Me.pnlLev)

        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleMe("m-zapocni", 2, lblZapocni, txtZapocni)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad() 'Overrides sub DrugoLoad of Class
        Dim Font As New Font(TekProm.fontTekNum, 11)

        TekstPoraki.Height = 50

        Me.ActiveControl = txtZapocni

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function


    Protected Overrides Sub IzvrsiObrabotka()

        bZapocni = txtZapocni.Text

        ' Any other entry, such as a blank field or a lowercase "d", returns without touching the
        ' database or the message area.
        If bZapocni <> "D" Then Return

        Try
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_tlk_polni_Site1Sif"
                .Parameters.Clear()
                ' The command sends no parameters. On success the message area shows "Gotovo". On
                ' an exception only a message box appears, and the message area keeps its earlier
                ' text.
                .ExecuteNonQuery()
                TekstPoraki.Text = "Gotovo"
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

End Class
