''' <summary>
''' Asks the user to confirm by typing "D" into one field, then runs the stored procedure
''' sp_tlk_Truncate_Log for the database named by modPrv.ImeNaBazata. It overrides ObrOpst hooks:
''' NacrtajEkran lays out the field, DrugoLoad focuses it, and IzvrsiObrabotka does the work and
''' reports into TekstPoraki or a message box.
''' </summary>
Public Class ObrTruncateLog
    Inherits ObrOpst
    Private WithEvents txtZapocni As StrTextBox
    Private GreskaProv As New ErrorProvider
    Private bZapocni As String

    Private lblZapocni As New Label

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtZapocni = New StrTextBox(1, "ND", False, GreskaProv)

        ' Ова е повикот кој е неопходен за Windows Form Designer.
        InitializeComponent()

        ' Додадај ги сите иницијализации тука после повикот до InitializeComponent()
    End Sub
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' zemi go ErrorProvider
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880) 'master
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.5)
        DodPoleMe("m-zapocni", 2, lblZapocni, txtZapocni)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim font1 As New Font(TekProm.fontTekNum, 11)
        font1.Dispose()
        TekstPoraki.Height = 50

        ActiveControl = txtZapocni
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    Protected Overrides Sub IzvrsiObrabotka()

        bZapocni = txtZapocni.Text

        ' Any text other than "D", including an empty field, returns without a message.
        If bZapocni <> "D" Then Exit Sub

        Try
            Dim myCommand As New SqlClient.SqlCommand
            With myCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_tlk_Truncate_Log"
                .Parameters.Clear()
                ' The database name goes in as the @Baza parameter rather than being built into
                ' the command text.
                .Parameters.Add("@Baza", modPrv.ImeNaBazata)
                .ExecuteNonQuery()

                ' Set only after ExecuteNonQuery returns without throwing.
                TekstPoraki.Text = "Gotovo"
            End With

        Catch ex As Exception
            ' On any failure, TekstPoraki keeps its previous text.
            MessageBox.Show(ex.Message)
        End Try


    End Sub

End Class
