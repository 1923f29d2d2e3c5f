' Shows a small form with one input field and, when processed, passes that field's text to a
' stored procedure inside a transaction on the shared connection cn. Layout, load-time setup and
' processing are separate overrides; processing opens the transaction itself, so cn must already
' be open.
Imports System.Data.SqlClient

Public Class ObrSmeniBilans

    Private bZapocni As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleMe("m-vobil", 2, lblBilans, txtBIlans)

        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Dim f As New Font(TekProm.fontTekNum, 11)
        TekstPoraki.Height = 50
        ' Focus starts on the input so the value can be typed immediately.
        Me.ActiveControl = txtBIlans
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim sqlTrans As SqlClient.SqlTransaction
        Dim cmd As SqlClient.SqlCommand

        bZapocni = txtBIlans.Text

        Try

            cmd = New SqlClient.SqlCommand
            sqlTrans = cn.BeginTransaction

            With cmd
                .Connection = cn
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "xx_AM_KupDob"
                .Parameters.Clear()
                ' The raw text goes in unchanged as a string value; Clear ensures only this one
                ' parameter is sent.
                .Parameters.Add("@PostBil", txtBIlans.Text)

                .ExecuteNonQuery()
            End With


            ' The text is set before Commit. If the commit fails, "Gotovo" is already shown when
            ' the error box appears.
            TekstPoraki.Text = "Gotovo"
            sqlTrans.Commit()
        Catch ex As Exception
            ' sqlTrans is still Nothing if BeginTransaction itself threw, so the check keeps the
            ' handler from failing before the message is shown.
            If sqlTrans IsNot Nothing Then sqlTrans.Rollback()
            MessageBox.Show(ex.Message)
        End Try


    End Sub


End Class
