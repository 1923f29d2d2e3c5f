' A form that changes the user records in KartKor that belong to one customer code, either their
' new limit (Novi_Limi) or their Aktiven status. Two radio buttons pick the mode, and their
' CheckedChanged handlers show the matching input and hide the other. IzvrsiObrabotka does nothing
' unless the confirmation box holds "D". It then checks the inputs and calls PromeniLimint or
' PromeniAktiven, which run a parameterized UPDATE on the shared connection cn and report the
' result in TekstPoraki.
Imports System.Data.SqlClient

Public Class ObrPromKartKor

    Private bSifKup As String

    ''' <summary>
    ''' The input controls are built here, before InitializeComponent, so that the layout code in
    ''' NacrtajEkran finds them already created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtSifra_Kup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
        txtLimit = New NumTextBox()

        txtAktiven = New StrTextBox(1, "ND", False, Nothing)

        btnLimit = New OpstRadioButton()
        btnAktiven = New OpstRadioButton()

        txtAkcija = New StrTextBox(1, "DN", False, GreskaProv)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "GRUPNA PROMENA NA PODATOCI ZA KORISNICI"
    End Function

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
        DodPoleOpisMe("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
        ' Status mode is checked by default, which is why the limit label and box start hidden
        ' just below.
        NovGroupRadio(grboxSts, pnlLev, "Promeni")

        DodPoleRadio("m-aktiven", btnAktiven)
        btnAktiven.Checked = True

        DodPoleRadio("m-limit", btnLimit)

        ZavrsiGroupRadio(190)
        NovBezGroup()
        DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblAktDaNe, "p-da_ne")
        DodPoleMe("m-limit", 6, lblLimit, txtLimit)
        lblLimit.Visible = False
        txtLimit.Visible = False

        ZavrsiNovBezGroup()
        DodPoleMe("m-zapocni", 2, lblAkcija, txtAkcija)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim FontText As Font = New Font(TekProm.fontTekNum, 11)
        TekstPoraki.Height = 50

        ' Moves the limit row up 40 and the confirmation row up 70, so the limit box, which is
        ' only shown in place of the status row, and the confirmation row sit nearer the status
        ' row's slot.
        txtLimit.Top = txtLimit.Top - 40
        lblLimit.Top = lblLimit.Top - 40
        lblAkcija.Top = lblAkcija.Top - 70
        txtAkcija.Top = txtAkcija.Top - 70
        Me.ActiveControl = txtSifra_Kup
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim bSifKup As String
        Dim bLimit As Decimal
        Dim bAktiven As String
        ' Any confirmation value other than "D" ends the method silently without updating
        ' anything.
        If txtAkcija.Text = "D" Then
            If btnLimit.Checked = True Then
                ' The limit is converted before validation. The empty-text check further down
                ' stops the update before this value is used.
                bLimit = Konv.ObjVoDec(txtLimit.Text)
            End If
            If btnAktiven.Checked = True Then
                bAktiven = txtAktiven.Text
            End If
            bSifKup = txtSifra_Kup.Text
            ' Validation runs in order: customer code, then limit or status for the checked mode.
            ' The first failure shows a message and exits before any database call.
            If bSifKup = "" Then
                MessageBox.Show("Vnesete Komintent")
                Exit Sub
            End If
            If btnLimit.Checked = True Then
                If txtLimit.Text = "" Then
                    MessageBox.Show("Vnesete Limit")
                    Exit Sub
                End If
            End If
            If btnAktiven.Checked = True Then
                If txtAktiven.Text = "" Then
                    MessageBox.Show("Vnesete Aktiven ili Neaktiven komintent")
                    Exit Sub
                End If
            End If
            ' Each update is gated only by its own radio button's Checked state.
            If btnLimit.Checked = True Then
                PromeniLimint(bSifKup, bLimit)
            End If
            If btnAktiven.Checked = True Then
                PromeniAktiven(bSifKup, bAktiven)
            End If
            Me.ActiveControl = txtSifra_Kup
        End If
    End Sub

    ''' <summary>
    ''' Sets Novi_Limi on every KartKor row with this Sifra_Kup, except rows whose Aktiven is 'N'; a
    ''' NULL Aktiven counts as active. It stamps IzmenetNa with the server time and IzmenetOd with
    ''' the database user. TekstPoraki is blanked first so a failure leaves no old success text. For
    ''' customer 000123 and limit 5000, the message ends "komintent 000123 Limit=5000".
    ''' </summary>
    Private Sub PromeniLimint(ByVal pSifraKup As String, ByVal pLimit As Decimal)
        TekstPoraki.Text = " "

        Try
            Dim objComm As New SqlClient.SqlCommand()
            With objComm
                ' Set SQLCommand object properties.
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "Update KartKor Set Novi_Limi = @Novi_Limi" & _
                               ", IzmenetNa=GetDate(), IzmenetOd=User_Name() Where Sifra_Kup = @Sifra_Kup" & _
                               " And (Aktiven <> 'N' Or Aktiven Is Null)"
                .Parameters.Add(New SqlParameter("@Novi_Limi", pLimit))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifraKup))
                .ExecuteNonQuery()

                TekstPoraki.Text = "Izmenet limit za korisnicite od komintent " & pSifraKup & " Limit=" & pLimit
            End With
        Catch Exc As Exception
            MessageBox.Show(Exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the limit update, this sets Aktiven on all rows of the customer, whatever their
    ''' current status. Errors only show a message box.
    ''' </summary>
    Private Sub PromeniAktiven(ByVal pSifraKup As String, ByVal pAktiven As String)
        TekstPoraki.Text = " "

        Try
            Dim objComm As New SqlClient.SqlCommand()
            With objComm
                ' Set SQLCommand object properties.
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "Update KartKor Set Aktiven = @Aktiven" & _
                                ", IzmenetNa=GetDate(), IzmenetOd=User_Name() Where Sifra_Kup = @Sifra_Kup"
                .Parameters.Add(New SqlParameter("@Aktiven", pAktiven))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifraKup))
                .ExecuteNonQuery()

                TekstPoraki.Text = "Izmenet status za korisnicite od komintent " & pSifraKup & " Aktiven=" & pAktiven
            End With
        Catch Exc As Exception
            MessageBox.Show(Exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, clears all four inputs and returns focus to the customer code. The radio
    ''' selection is kept.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        txtSifra_Kup.Text = ""
        txtLimit.Text = ""
        txtAktiven.Text = ""
        txtAkcija.Text = ""
        Me.ActiveControl = txtSifra_Kup
    End Sub

    ''' <summary>
    ''' Clears only the customer code and the limit, leaving status and confirmation untouched.
    ''' </summary>
    Private Sub BlanPolinja()
        txtSifra_Kup.Text = ""
        txtLimit.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function

    Private Sub btnLimit_CheckedChanged(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles btnLimit.CheckedChanged
        ' The handler also fires when the button is unchecked. The If makes only the newly checked
        ' button change visibility.
        If btnLimit.Checked = True Then
            lblAktiven.Visible = False
            txtAktiven.Visible = False
            lblAktDaNe.Visible = False

            lblLimit.Visible = True
            txtLimit.Visible = True
        End If

    End Sub

    Private Sub btnAktiven_CheckedChanged(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles btnAktiven.CheckedChanged
        If btnAktiven.Checked = True Then
            lblLimit.Visible = False
            txtLimit.Visible = False

            lblAktiven.Visible = True
            txtAktiven.Visible = True
            lblAktDaNe.Visible = True
        End If

    End Sub

End Class
