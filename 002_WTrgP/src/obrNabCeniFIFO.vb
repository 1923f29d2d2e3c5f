''' <summary>
''' Runs the stored procedure sp_NabCeni_FIFO for a date range typed into two date boxes, passing
''' along the fixed FIFO start date held in TekParam.PocDatFIFO, which the form shows but does not
''' let the user change. The result is reported in TekstPoraki, which is reset on success and turned
''' red with a message box on failure.
''' </summary>
Public Class obrNabCeniFIFO
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region

    Protected Overrides Function ImeObrabotka() As String
        Return "PRESMETKA NA NABAVNI CENI PO FIFO"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        ' The end date sits to the right of the start date and reuses its label, so the two boxes
        ' read as a single from–to range.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)


        DodLabelaMe("p-poc_datum", lblInicDat)

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        With TekstPoraki
            ' Moves the message area down 40 pixels so it clears the extra start-date label.
            .Top = .Top + 40
        End With

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)

        lblInicDat.Text = "Fiksiran poceten datum " + Convert.ToString(TekParam.PocDatFIFO)
        Me.ActiveControl = Me.txtDatOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function


    Protected Overrides Sub IzvrsiObrabotka()
        Dim cmd As New SqlClient.SqlCommand
        Dim Trans As SqlClient.SqlTransaction
        Dim ex As Exception

        Try

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NabCeni_FIFO"
                ' A timeout of 2700 seconds, or 45 minutes, allows for a long calculation over
                ' wide ranges.
                .CommandTimeout = 2700
                .Transaction = Trans
                .Parameters.Clear()

                .Parameters.Add("@PocDatum", TekParam.PocDatFIFO)
                .Parameters.Add("@Datum_od", txtDatOd.Value)
                .Parameters.Add("@Datum_do", txtDatDo.Value)

                .ExecuteNonQuery()
            End With

            TekstPoraki.Text = resTek.GetStrRob("uspesno")
            TekstPoraki.ResetBackColor()

        Catch ex
            ' Any exception from the call lands here, so the user sees both the failure text and
            ' the raw exception message.
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub
End Class
