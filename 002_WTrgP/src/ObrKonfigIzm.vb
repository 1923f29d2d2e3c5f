' Changes a configuration entry by field name through the stored procedure sp_Konfig. When the
' field name is validated, PodigniKonfig reads its current value from sp_KonfigPole. The form then
' hides the type and size inputs if a value exists, or shows the type list if none does. The
' public fields bTip and bVredn carry the chosen type and the value between the event handlers and
' IzvrsiObrabotka. The save reads those fields, not the controls, so the Validating handlers of
' cboDataType and txtVrednost must have run before a save.
Imports System.Data.SqlClient
Imports System.ComponentModel

Public Class ObrKonfigIzm

    Public bPole, bVredn, bTip As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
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

        ' Field name, type, size, value and action are placed in the left panel, in that order.
        DodPoleMe("m-pole", 15, lblPole, txtPole)
        DodPoleMe("m-tip", 10, lblDataType, cboDataType)

        DodPoleMeDesnoTxt(1, 4, Me.lblGolemina, txtGolemina)

        DodPoleMe("sto", 12, Me.lblVrednost, Me.txtVrednost)
        DodPoleMe("m-zapocni", 2, Me.lblAkcija, Me.txtAkcija)

        Me.NovContainer(Me.pnlDesen)       'Nov kontejner desno

        Me.DefContainer()   'Default vo tastatura - od desno vo levo

    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim trab As System.Windows.Forms.TextBox

        Me.TekstPoraki.Top += 40

        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        Me.cboDataType.Font = New Font(TekProm.fontTekNum, 10)
        Me.txtPole.Font = New Font(TekProm.fontTekNum, 10)
        Me.txtVrednost.Font = New Font(TekProm.fontTekNum, 10)
        ' The order of these items matters: txtPole_Validated picks index 0, which is "char".
        Me.cboDataType.Items.Add("char")
        Me.cboDataType.Items.Add("varchar")
        Me.cboDataType.Items.Add("int")
        Me.cboDataType.Items.Add("smallint")
        Me.cboDataType.Items.Add("decimal")
        Me.cboDataType.Items.Add("smalldatetime")
        ' The size box is moved 60 pixels to the right and hidden until a type that needs a size
        ' is chosen.
        trab = Me.txtGolemina
        trab.Left += 60
        Me.txtGolemina.Visible = False


        Me.ActiveControl = Me.txtPole

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim cmd As SqlCommand = New SqlCommand
        Dim trag As SqlTransaction

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Konfig"
                ' The timeout is 180 seconds.
                .CommandTimeout = 180
                .Transaction = trag
                .Parameters.Clear()
                .Parameters.Add("@Pole", Me.txtPole.Text)
                .Parameters.Add("@DataType", Me.bTip)
                ' The size is sent as text without conversion, and an empty box sends NULL.
                If Me.txtGolemina.Text = "" Then
                    .Parameters.Add("@Golemina", DBNull.Value)
                Else
                    .Parameters.Add("@Golemina", Me.txtGolemina.Text)
                End If
                ' bVredn is already quoted by txtVrednost_Validating when it holds a non-digit.
                ' When it is empty it goes as NULL.
                If Me.bVredn = "" Then
                    .Parameters.Add("@Vrednost", DBNull.Value)
                Else
                    .Parameters.Add("@Vrednost", Me.bVredn)
                End If
                .Parameters.Add("@Akcija", Me.txtAkcija.Text)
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

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtPole
        ' This clears the type, size, value and action but keeps the field name and focuses it for
        ' the next entry. bTip and bVredn keep their old contents until their handlers run again.
        Me.cboDataType.SelectedIndex = -1
        Me.txtGolemina.Text = ""
        Me.txtVrednost.Text = ""
        Me.txtAkcija.Text = ""
    End Sub

    Protected Function PodigniKonfig() As String
        Dim cmd As New SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_KonfigPole"
            .Parameters.Clear()
            ' An empty field name is sent as NULL.
            .Parameters.Add(New SqlParameter("@Pole", _
                IIf(Me.txtPole.Text = "", DBNull.Value, Me.txtPole.Text)))
            ' @Vred is an output parameter of up to 50 characters. Its value, converted by
            ' Konv.ObjVoStr, is stored in bVredn and also returned.
            .Parameters.Add(New SqlParameter("@Vred", SqlDbType.VarChar))
            .Parameters("@Vred").Direction = ParameterDirection.Output
            .Parameters("@Vred").Size = 50
            .ExecuteNonQuery()

            Me.bVredn = Konv.ObjVoStr(.Parameters("@Vred").Value)
        End With

        Return bVredn
    End Function

    Private Sub cboDataType_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles cboDataType.Validating
        ' Only char, varchar and decimal show the size box and move focus to it. Any other type
        ' clears and hides the size box.
        If Me.cboDataType.Text = "char" Or Me.cboDataType.Text = "varchar" Or _
            Me.cboDataType.Text = "decimal" Then
            Me.txtGolemina.Visible = True
            Me.txtGolemina.Focus()
        Else
            Me.txtGolemina.Text = ""
            Me.txtGolemina.Visible = False
        End If

        ' The save reads the type from here, so changing SelectedIndex in code does not update
        ' bTip until this handler runs.
        Me.bTip = Me.cboDataType.Text
    End Sub

    Private Sub txtPole_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPole.Validated
        Dim tekVred As String

        tekVred = Me.PodigniKonfig()

        Me.txtVrednost.Text = tekVred

        ' With no current value the entry is treated as new: the type defaults to the first item,
        ' and the list is shown only when a field name was typed. With an existing value the type
        ' and size are cleared and hidden.
        If tekVred = "" Then
            cboDataType.SelectedIndex = 0
            If Me.txtPole.Text = "" Then
                Me.cboDataType.Visible = False
            Else
                Me.cboDataType.Visible = True
            End If
            Me.txtGolemina.Text = ""
            If Me.txtPole.Text <> "" Then Me.cboDataType.Focus()
        Else
            Me.txtGolemina.Text = ""
            Me.cboDataType.SelectedIndex = -1
            Me.cboDataType.Visible = False
            Me.txtGolemina.Visible = False
        End If

        Me.TekstPoraki.Text = ""
    End Sub

    Private Sub txtVrednost_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVrednost.Validating
        Dim i, j, tu As Integer

        tu = 0
        ' This counts the characters that are not digits. For example, "12" gives 0 and bVredn
        ' stays 12, while "12a" gives 1 and bVredn becomes '12a' with single quotes. Empty text
        ' skips the loop and leaves bVredn empty.
        For j = 0 To Len(Me.txtVrednost.Text) - 1
            If Char.IsDigit(txtVrednost.Text.Chars(j)) = False Or _
                txtVrednost.Text.Substring(j, 1) = " " Then
                tu += 1
            End If
        Next

        If tu > 0 Then
            Me.bVredn = "'" + txtVrednost.Text + "'"
        Else
            Me.bVredn = txtVrednost.Text
        End If
    End Sub
End Class
