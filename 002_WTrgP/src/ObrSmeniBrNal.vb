' Collects a source type code and number and a target type code and number, then passes them to
' the sp_SmeniBrNal stored procedure. IzvrsiObrabotka runs CistoSmeni, which first queries the
' source status through ProveriNalog and then the target status through ProveriNalog1. Only if
' neither check failed or returned a blocking status does CistoSmeni call sp_SmeniBrNal inside a
' transaction. The checks and the update all write their results into TekstPoraki. The checks
' report query failures through the shared iGreska flag, which CistoSmeni reads after each call.
Imports System.Data.SqlClient

Public Class ObrSmeniBrNal

    Private sqlTrans As SqlTransaction
    Private tekReader As SqlDataReader
    ''' <summary>
    ''' Set to 1 by either status check when its query throws. CistoSmeni clears it before the
    ''' checks and stops as soon as it is non-zero.
    ''' </summary>
    Private iGreska As Integer
    Private sCmdAzur As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The left panel stacks a description label, the source type (with a name label), the source
    ''' number, the target type (with a name label) and the target number.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.2)
        DodLabelaMe("", lblOpis)
        DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleMe("m-smeniodnal", 7, lblBrNal, txtBrNal)
        DodPoleOpisMe("m-SifNalvo", 3, lblSifNalVo, txtSifNalVo, lblImeNalVo, 30)
        DodPoleMe("m-smenivonal", 7, lblBrNalVo, txtBrNalVo)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtSifNal


        lblOpis.Text = resTek.GetStrRob("a-promopis")
        TekstPoraki.Visible = True
        TekstPoraki.Height = 20
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function

    ''' <summary>
    ''' Focus moves to cmdKraj after the run, whether the change succeeded, was refused or failed.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        CistoSmeni()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order: target number present, then source status, then target
    ''' status. Each failed check shows a message and returns before any data is changed, so
    ''' sp_SmeniBrNal runs only when all checks pass.
    ''' </summary>
    Private Sub CistoSmeni()

        Dim BN As New BazaNalozi
        Dim cmd As New SqlCommand


        ' Only the target number is tested for emptiness here. The other three fields go straight
        ' to the database checks.
        If txtBrNalVo.Text = "" Then
            Msg.Por("a-vnbrpref")
            Exit Sub
        End If
        Dim sqlTrans As SqlClient.SqlTransaction
        ' Cleared so that a failure left from an earlier run does not block this one.
        iGreska = 0
        Dim StatusOd As String = ProveriNalog(ObjVoInt(txtSifNal.Text), ObjVoInt(txtBrNal.Text))
        If iGreska <> 0 Then Exit Sub
        ' Status "D" for the source stops with the closed-order message, showing the fields as
        ' type/number.
        If StatusOd = "D" Then

            Msg.Por("ZatvNal", txtSifNal.Text & "/" & txtBrNal.Text)
            Exit Sub
        End If
        ' The target check receives both pairs. "K" stops with the a-navimastavki message, and "D"
        ' stops with the closed-order message for the target. Any other status lets the change
        ' proceed.
        Dim StatusVo As String = ProveriNalog1(ObjVoInt(txtSifNal.Text), ObjVoInt(txtBrNal.Text), ObjVoInt(txtSifNalVo.Text), ObjVoInt(txtBrNalVo.Text))
        If iGreska <> 0 Then Exit Sub
        If StatusVo = "K" Then
            Msg.Por("a-navimastavki")

            Exit Sub
        End If
        If StatusVo = "D" Then
            Msg.Por("ZatvNal", txtSifNalVo.Text & "/" & txtBrNalVo.Text)
            Exit Sub
        End If
        Try
            sqlTrans = cn.BeginTransaction()

            With cmd
                .Connection = cn
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SmeniBrNal"
                .Parameters.Clear()
                ' The stored procedure receives the raw field text, whereas the status checks
                ' received the values after ObjVoInt conversion.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_NalOd", txtSifNal.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_NalVo", txtSifNalVo.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@BrOd", txtBrNal.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@BrVo", txtBrNalVo.Text))
                .ExecuteNonQuery()
            End With


            sqlTrans.Commit()
            ' Text is appended, not replaced.
            TekstPoraki.Text += vbCrLf & resTek.GetStrRob("uspesno")
            TekstPoraki.ResetBackColor()
        Catch ex As Exception
            ' Undoes the work of sp_SmeniBrNal so a failed change leaves no partial update. The
            ' error text is then appended in red.
            If sqlTrans IsNot Nothing Then sqlTrans.Rollback()
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text += resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message

        End Try

    End Sub
    ''' <summary>
    ''' Asks sp_ProveriNalog for the one-character status of a single order through an output
    ''' parameter. When the query throws, the error goes into TekstPoraki and iGreska becomes 1.
    ''' </summary>
    Private Function ProveriNalog(ByVal Sifra As Integer, ByVal Broj As Integer) As String
        Dim cmd As New SqlClient.SqlCommand
        Try


            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProveriNalog"
                .Parameters.Clear()


                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Sifra))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Broj))
                .Parameters.Add(New SqlClient.SqlParameter("@Status", SqlDbType.Char, 1))
                .Parameters("@Status").Direction = ParameterDirection.Output
                .Parameters("@Status").Value = ""
                .ExecuteNonQuery()
                Return ObjVoStr(.Parameters("@Status").Value)
            End With

        Catch ex As Exception
            ' The function then ends without a Return, so it yields Nothing. CistoSmeni relies on
            ' iGreska rather than this value.
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text += resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message
            iGreska = 1
        End Try

    End Function
    ''' <summary>
    ''' Same output-parameter scheme as ProveriNalog, but with both pairs sent, so the procedure can
    ''' judge the target together with the source. Failures are reported the same way through
    ''' TekstPoraki and iGreska.
    ''' </summary>
    Private Function ProveriNalog1(ByVal SifraOd As Integer, ByVal BrojOd As Integer, ByVal SifraVo As Integer, ByVal BrojVo As Integer) As String
        Dim cmd As New SqlClient.SqlCommand
        Try


            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProveriNalog1"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_NalOd", SifraOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_NalOd", BrojOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_NalVo", SifraVo))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_NalVo", BrojVo))
                .Parameters.Add(New SqlClient.SqlParameter("@Status", SqlDbType.Char, 1))
                .Parameters("@Status").Direction = ParameterDirection.Output
                .Parameters("@Status").Value = ""
                .ExecuteNonQuery()
                Return ObjVoStr(.Parameters("@Status").Value)
            End With

        Catch ex As Exception
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text += resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message
            iGreska = 1
        End Try

    End Function
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-tipnal", "a-nalogotv", "-", "a-nalog", "a-tipdok"}
    End Function

    ''' <summary>
    ''' Once the source type is validated, it is copied into the target type, so by default both use
    ''' the same type. The user can still overwrite the target afterwards.
    ''' </summary>
    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated

        txtSifNalVo.Text = txtSifNal.Text
    End Sub
End Class
