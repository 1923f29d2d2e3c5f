' A form closes open exchange-rate differences for one analytic account and customer up to a
' chosen date. IzvrsiObrabotka requires both codes and an existing foreign-currency account. It
' then shows a preview of the open differences and asks for confirmation, with No as the default
' answer. Only after the user confirms does it call the shared ZatvKursniRazl, which runs a stored
' procedure on the shared connection and reports success or failure.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class ObrZatvKursRazl

#Region " Windows Form Designer generated code "
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        DodPoleOpisMe("m-kto", 6, lblKtoAnal, txtKtoAnal, lblImeKtoAnal, 10)
        DodPoleOpisMe("komint", 6, lblKup, txtKup, lblImeKup, 10)
        DodPoleMe("p-zakl_so", 9, lblDat, txtDat)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKtoAnal
    End Sub

    ''' <summary>
    ''' A fixed height, kept separate from the 380 passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim wKtoAnal, wKomint As String
        Dim wGreski As Greski
        wKtoAnal = txtKtoAnal.Text.Trim
        wKomint = txtKup.Text.Trim

        'proverki ...
        If wKtoAnal = "" Then
            Msg.Por("VnKto")
            Exit Sub
        End If
        If wKomint = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If
        Dim wOvaaBazaAnal As New BazaAnal
        ' The account must already exist; any load failure stops processing with a generic error
        ' message.
        If Not wOvaaBazaAnal.Podigni(wKtoAnal, PodigniOpcii.Postoecki, wGreski) Then
            Msg.Por("neoc-greska")
            Exit Sub
        End If
        ' Only foreign-currency accounts, flagged "D", can carry exchange-rate differences to
        ' close.
        If wOvaaBazaAnal.DaliDev <> "D" Then
            Msg.Por("kto-mora-devizno")
            Exit Sub
        End If

        'nema problemi, da.....
        IzvEdnost.PreglOtvKursniRazl("G", wKtoAnal, wKomint, txtDat.Value)
        ' If the user declines the preview prompt or leaves its default of No, nothing is changed.
        If Not Msg.Norrelor("zatv-otv-kursni-razl", DaNe.Ne, True) Then
            Exit Sub
        End If

        'imam da i kje go napravam
        ZatvKursniRazl(wKtoAnal, wKomint, txtDat.Value)

        Exit Sub
    End Sub

    Private Sub txtKup_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtKup.Validating
        'trim spaces
        txtKup.Text = Trim(txtKup.Text)

    End Sub

    Private Sub txtKtoAnal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtKtoAnal.Validating
        'trim spaces
        txtKtoAnal.Text = Trim(txtKtoAnal.Text)
    End Sub

    ''' <summary>
    ''' Public and Shared, so other code can close differences directly, without this form's checks
    ''' or confirmation.
    ''' </summary>
    Public Shared Sub ZatvKursniRazl(ByVal wKto As String, ByVal wKomint As String, ByVal DatDo As Date)
        Dim wCommand As New System.Data.SqlClient.SqlCommand
        Try
            With wCommand
                ' Uses the application's shared open connection, so no connection is opened or
                ' closed here.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()

                .CommandText = "sp_zatv_kursni_razl"

                .Parameters.Add(New SqlParameter("@Kto", wKto))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wKomint))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))

                .ExecuteNonQuery()
            End With

            Msg.Por("Uspesno")

        Catch ex As Exception
            ' Any exception shows the raw error text followed by the failure message, and nothing
            ' is rethrown to the caller.
            MsgBox(ex.Message)
            Msg.Por("Neuspesno")
        End Try
    End Sub


End Class
