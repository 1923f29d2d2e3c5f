' Runs one of three stored procedures for an optional organisational unit code and a date, and
' reports the outcome in TekstPoraki. The screen always has a start date. It also has an end date
' when the DaliDatumDoKonsolProm parameter is "D". IzvrsiObrabotka either calls the procedure once
' for the start date, or calls it once per day inside one transaction and commits only if every
' day succeeds. When Zemi.OgraniciSamoNaOrgedVns is set, the unit code field is forced to that
' value on load, again on a 200 ms timer tick, and on validation.
Imports System.Data.SqlClient
Public Class ObrRasknProm
    Inherits WTrgP.ObrOpst
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    ''' <summary>
    ''' Read once per form instance. "D" selects sp_RaskProm_1_za_1, "K" selects sp_RaskPrometKaf,
    ''' and any other value selects sp_RaskPromet, in both the single-day and the per-day paths.
    ''' </summary>
    Private Dokr100PoSmetki As String = TekParam.ZemiStr("Dokr_100_Po_Smetki")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'Ова се должи на потребата на Designer-от, не го бришете
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 10, 880)

        MyBase.SetirajParamForma(TekProm.TipoviMaski.Mala)
        MyBase.SetFontSizeTxtLbl(10, 9)

        MyBase.NovGroup(grboxOsn)
        MyBase.DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("datum", 8, lblOdDo, txtOd)
        ' The end-date field is only laid out in range mode. txtDo still exists and is set to
        ' today either way, but IzvrsiObrabotka ignores it unless this flag is "D".
        If bDaliDatumDoKonsolProm = "D" Then
            DodPole("m-datdo", 8, lblDo, txtDo)
        End If

        MyBase.ZavrsiGroup(550)
    End Sub

    Private lblOdDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDo As New Label
    Private WithEvents txtDo As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' The same "D" test decides both the layout above and the branch taken in IzvrsiObrabotka.
    ''' </summary>
    Private bDaliDatumDoKonsolProm As String = TekParam.ZemiStr("DaliDatumDoKonsolProm")

    Protected Overrides Sub DrugoLoad()
        MyBase.Width = MyBase.Width + 200
        ' The restricted code is written and locked here, then written again when the timer fires.
        ' The timer is one-shot because its Tick handler disables it first.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
            bTimer = New System.Windows.Forms.Timer
            bTimer.Interval = 200
            bTimer.Enabled = True
        End If

        TekstPoraki.Height = 60
        TekstPoraki.Width = 560
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 12)
        DefKontrola(True)

        ' Both dates default to today, so an unchanged range takes the single-day path.
        txtOd.Value = Date.Today
        txtDo.Value = Date.Today
    End Sub

    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
        End If
    End Sub

    Private Sub DefKontrola(ByVal wGore As Boolean)
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    Private Sub KaziGreska(ByVal wTekstGreska As String)
        ' Messages are appended, never cleared, so the text accumulates across runs; the colour
        ' reflects only the latest outcome.
        TekstPoraki.Text = TekstPoraki.Text & vbCrLf & wTekstGreska
        TekstPoraki.BackColor = Color.Red
    End Sub

    Private Sub KaziUspeh(ByVal wTekstUspeh As String)
        TekstPoraki.Text = TekstPoraki.Text & vbCrLf & wTekstUspeh
        TekstPoraki.BackColor = Color.YellowGreen
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()

        If bDaliDatumDoKonsolProm = "D" Then
            ' Equal dates go to the single-day path. If the start date is after the end date,
            ' lUspeh starts False, the loop never runs, and the empty transaction is rolled back
            ' with a failure message.
            If txtOd.Value <> txtDo.Value Then
                Dim iDatumTek As Date = txtOd.Value
                Dim iDatumDo As Date = txtDo.Value
                Dim SqlTrans As SqlTransaction
                Dim lUspeh As Boolean = (iDatumTek <= iDatumDo)

                ' Example: start on the 1st and end on the 3rd gives three calls in one
                ' transaction. If the call for the 2nd fails, the loop stops and the work for the
                ' 1st is rolled back too.
                SqlTrans = cn.BeginTransaction
                While (iDatumTek <= iDatumDo)

                    ' A failing day stops the loop immediately, so later days are never attempted.
                    If Not CistoKonsolPrometPeriod(SqlTrans, iDatumTek) Then
                        lUspeh = False
                        Exit While
                    End If

                    iDatumTek = iDatumTek.AddDays(1)
                End While
                If lUspeh Then
                    SqlTrans.Commit()
                    KaziUspeh(resTek.GetStrRob("uspesno"))
                Else
                    SqlTrans.Rollback()
                    KaziGreska(resTek.GetStrRob("neuspesno"))
                End If
            Else
                'Прваидложуе барање да се обработи за еден ден, редовниот начин на работа
                CistoKonsolPromet()
            End If
        Else
            'Прваидложуе барање да се обработи за еден ден, редовниот начин на работа
            CistoKonsolPromet()
        End If

        ' Focus moves to cmdKraj after either path finishes.
        ActiveControl = cmdKraj

    End Sub

    Private Function CistoKonsolPrometPeriod(ByVal sqlTrans As SqlTransaction, ByVal Datum As Date) As Boolean
        Dim cmd As New SqlCommand
        Dim UspesnoIzvrseno As Boolean
        Try
            With cmd
                .Connection = cn
                ' Enlisting the command in the caller's transaction lets all days commit or roll
                ' back together.
                .Transaction = sqlTrans
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                ' This overrides the 500-second timeout set two lines above.
                .CommandTimeout = TekOpc.TimeOutOgromen()

                If Dokr100PoSmetki = "D" Then
                    .CommandText = "sp_RaskProm_1_za_1"
                ElseIf Dokr100PoSmetki = "K" Then
                    .CommandText = "sp_RaskPrometKaf"
                Else
                    .CommandText = "sp_RaskPromet"
                End If

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Za_Datum", Datum))
                ' The unit parameter is sent only when a code is entered; otherwise the procedure
                ' receives just the date and the output parameter.
                If txtOrgEd.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtOrgEd.Text.Trim))
                End If

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                UspesnoIzvrseno = True

                ' Any non-zero @Greska marks the day as failed. The message for the whole range is
                ' shown by the caller, not here.
                If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                    'Грешка
                    UspesnoIzvrseno = False
                End If
            End With

        Catch ex As Exception
            KaziGreska(ex.Message)
        End Try

        Return UspesnoIzvrseno
    End Function

    Private Sub CistoKonsolPromet()
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = TekOpc.TimeOutOgromen()

                If Dokr100PoSmetki = "D" Then
                    .CommandText = "sp_RaskProm_1_za_1"
                ElseIf Dokr100PoSmetki = "K" Then
                    .CommandText = "sp_RaskPrometKaf"
                Else
                    .CommandText = "sp_RaskPromet"
                End If

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Za_Datum", txtOd.Value))
                If txtOrgEd.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtOrgEd.Text.Trim))
                End If

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    KaziUspeh(resTek.GetStrRob("uspesno"))
                Else
                    KaziGreska(resTek.GetStrRob("neuspesno"))
                End If

            End With

        Catch ex As Exception
            KaziGreska(ex.Message)
        End Try
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' On leaving the field, any other code typed by a restricted user is replaced with the
        ' restricted one, and the name label is refreshed through BazaOrgEd.ImeDaj.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            If txtOrgEd.Text.Trim = Zemi.OgraniciSamoNaOrgedVns Then
            Else
                txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
                lblImeOrgEd.Text = BazaOrgEd.ImeDaj(txtOrgEd.Text)
            End If
        End If

    End Sub

End Class
