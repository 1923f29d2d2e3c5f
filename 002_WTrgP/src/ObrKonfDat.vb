' Saves limits for entering and changing documents. A business year, a closed-through date and
' three optional day counts go to the stored procedure sp_ZacuvajKonfDat, and
' sp_Kreiraj_Constraints runs after it. The class overrides hooks of its base form: NacrtajEkran
' lays out the labelled fields, DrugoLoad sets up the year picker and a default closing date, and
' IzvrsiObrabotka does the save. Both database calls use the shared connection cn and write their
' result to TekstPoraki. The second call overwrites the first call's message, so the save keeps
' its own outcome in a flag.
Imports System.Data.SqlClient
Imports System.ComponentModel

Public Class ObrKonfDat

    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor gets an empty first argument and the caller's AktMoznost.
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ("OGRANI^UVAWA ZA VNES I IZMENA NA DOKUMENTI")
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        ' TocnaVisina supplies the form height here, 420.
        Me.OpstiPodatociForma("meni-azurdok", TocnaVisina, _
            TekProm.fontTekNum, 9, 880)        'Funct za iscrtuvanje forma

        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)        'Setiranje parametri za forma

        Me.NovContainer(Me.pnlLev) 'Nov kontejner levo

        ' Each DodPoleMe call pairs a key and a number with a label and its input control, and
        ' adds them to the left panel opened just above.
        Me.DodPoleMe("m-delovgod", 5, lblDelovGod, Me.txtDelovGod)
        Me.DodPoleMe("m-zatvdo", 8, Me.lblZatvoreno_Do, Me.txtZatvoreno_Do)

        Me.DodPoleMe("m-idnidennal", 4, Me.lblIdni_Denovi_Nal, Me.txtIdni_Denovi_Nal)
        Me.DodPoleMe("m-idnidendok", 4, Me.lblIdni_Denovi_Dok, Me.txtIdni_Denovi_Dok)
        Me.DodPoleMe("m-idnidennar", 4, Me.lblIdni_Denovi_Nar, Me.txtIdni_Denovi_Nar)


        Me.NovContainer(Me.pnlDesen)       'Nov kontejner desno

        Me.DefContainer()   'Default vo tastatura - od desno vo levo

    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim dat As Date

        Me.TekstPoraki.Top += 40

        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)

        ' The picker shows and spins only the year, and the save reads only Value.Year.
        Me.txtDelovGod.Format = DateTimePickerFormat.Custom
        Me.txtDelovGod.CustomFormat = "yyyy"
        Me.txtDelovGod.ShowUpDown = True

        Try
            ' The default is the last day of the previous year, built as an M/D/Y string: year Y
            ' gives "12/31/" followed by Y-1.
            DatVre.NapraviDatumMDY("12/31/" + (Date.Today.Year - 1).ToString, dat)
            Me.txtZatvoreno_Do.Value = dat
        Catch r As Exception
            MsgBox(r.Message)
            ' If that fails, the error is shown and the date becomes the day before the date
            ' DatVre.PrvDatumGod gives for today.
            Me.txtZatvoreno_Do.Value = DatVre.PrvDatumGod(Date.Today).AddDays(-1)
        End Try

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim cmd As SqlCommand = New SqlCommand
        Dim zacuvano As Boolean = False
        Dim trag As SqlTransaction

        Try
            With cmd
                .Connection = cn

                ' The save uses the timeout value TekOpc.TimeOutOgromen.
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajKonfDat"
                .Transaction = trag
                .Parameters.Clear()
                .Parameters.Add("@Delov_God", Me.txtDelovGod.Value.Year)
                .Parameters.Add("@Zatvoreno_Do", Me.txtZatvoreno_Do.Value)
                ' An empty day-count box is sent as NULL. Any other text goes through
                ' Konv.TxtVoInt, and the same rule holds for all three counts.
                If Me.txtIdni_Denovi_Nal.Text = "" Then
                    .Parameters.Add("@Idni_Denovi_Nal", DBNull.Value)
                Else
                    .Parameters.Add("@Idni_Denovi_Nal", Konv.TxtVoInt(Me.txtIdni_Denovi_Nal.Text))
                End If
                If Me.txtIdni_Denovi_Dok.Text = "" Then
                    .Parameters.Add("@Idni_Denovi_Dok", DBNull.Value)
                Else
                    .Parameters.Add("@Idni_Denovi_Dok", Konv.TxtVoInt(Me.txtIdni_Denovi_Dok.Text))
                End If
                If Me.txtIdni_Denovi_Nar.Text = "" Then
                    .Parameters.Add("@Idni_Denovi_Nar", DBNull.Value)
                Else
                    .Parameters.Add("@Idni_Denovi_Nar", Konv.TxtVoInt(Me.txtIdni_Denovi_Nar.Text))
                End If
                .ExecuteNonQuery()

            End With

            ' The flag is set only after ExecuteNonQuery returns without an exception.
            zacuvano = True
            Me.TekstPoraki.Text = resTek.GetStrRob("uspesno")
            Me.TekstPoraki.ResetBackColor()

        Catch ex As Exception
            Me.TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            Me.TekstPoraki.BackColor = Color.Red
            Me.TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)

        End Try

        ' This runs after the save even when the save failed. A failed save keeps its own message.
        Me.KreirajConstraint()
        ' KreirajConstraint writes its own result into TekstPoraki, so after a failed save the
        ' failure text is put back here. The colours stay as KreirajConstraint left them.
        If Not zacuvano Then
            Me.TekstPoraki.Text = resTek.GetStrRob("neuspesno")
        End If


    End Sub

    ''' <summary>
    ''' Runs sp_Kreiraj_Constraints with no parameters. Success resets the message colour, and
    ''' failure shows the error and turns the message red.
    ''' </summary>
    Protected Sub KreirajConstraint()
        Dim cmd As SqlCommand = New SqlCommand
        Dim trag As SqlTransaction

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Kreiraj_Constraints"
                .Transaction = trag
                .Parameters.Clear()
                .ExecuteNonQuery()
            End With

            Me.TekstPoraki.Text = resTek.GetStrRob("uspesno")
            Me.TekstPoraki.ResetBackColor()

        Catch ex As Exception
            Me.TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            Me.TekstPoraki.BackColor = Color.Red
            Me.TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Left empty, so this override adds no work.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

    End Sub

    ''' <summary>
    ''' Runs sp_PodigniKonfDat with no parameters and ignores any result. Unlike the other calls, it
    ''' has no exception handling.
    ''' </summary>
    Protected Sub PodigniKonfDat()
        Dim cmd As New SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKonfDat"
            .Parameters.Clear()
            .ExecuteNonQuery()
        End With
    End Sub


End Class
