' Two forms built on ObrOpst that take input on a small mask and, only when txtAkcija holds "D",
' run stored procedures on the connection cn. In ObrPolniKnigaTrg, NacrtajEkran lays out the
' fields and DrugoLoad hides the start-date and unit fields, which chVnes_CheckedChanged shows
' again. Its IzvrsiObrabotka first runs sp_PolniKnigaTrgZV up to txtDatum, then, if chVnes is
' checked, sp_VnesiFiskPromVoKnigaTrg with the date range and unit filters.
' ObrPolniAkciiPromoStaTemp passes the txtArtPaket code to sp_PolniAkciiPromoStaTemp. Each run
' reports through TekstPoraki or a message box, then resets its first input and focuses it.
Imports System.Data.SqlClient
Partial Public Class ObrPolniKnigaTrg
    Inherits ObrOpst

    ''' <summary>
    ''' Set from txtDatum at the start of each IzvrsiObrabotka run.
    ''' </summary>
    Private bDatum As DateTime

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "POLNI TRGOVSKA KINGA"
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
        DodPoleMe("m-vnfiskvokngtrg", 5, lblVnes, chVnes)
        DodPoleMe("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPoleMe("m-datpolni", 8, lblDatum, txtDatum)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        NadoluTekMe(0.3)
        DodPoleMe("m-zapocni", 2, lblAkcija, txtAkcija)

        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Dim FontIzgenerirajRazm As New Font(TekProm.fontTekNum, 11)

        TekstPoraki.Height = 50
        ActiveControl = txtDatum
        ' These eight controls are hidden at load whatever chVnes holds, and they appear only
        ' after chVnes changes to checked, since they matter only to the second procedure.
        lblGOrgEd.Visible = False
        txtGOrgEd.Visible = False
        lblGImeOrgEd.Visible = False
        lblOrgEd.Visible = False
        txtOrgEd.Visible = False
        lblImeOrgEd.Visible = False
        lblDatumOd.Visible = False
        txtDatumOd.Visible = False
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 460
    End Function
    ''' <summary>
    ''' Both procedure calls share TekOpc.TimeOutOgromen as their timeout, and each has its own Try,
    ''' so a failure in one does not skip what follows.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Pov As Boolean

        ' Pov is always True, so comparing chVnes.Checked with it is the same as testing Checked
        ' alone.
        Pov = True
        bDatum = txtDatum.Value

        ' Only the exact text "D" runs anything; any other value, such as "N", ends at the message
        ' in the Else branch.
        If txtAkcija.Text = "D" Then
            Dim cmdIzv As New SqlCommand
            Dim cmdNab As New SqlCommand

            Try
                With cmdIzv
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutOgromen()
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear()


                    .CommandText = "sp_PolniKnigaTrgZV"
                    .Parameters.Add(New SqlParameter("@Datum_do", txtDatum.Value))

                    .ExecuteNonQuery()
                    TekstPoraki.Text = "Preneseno vo trgovska kniga"
                End With

            Catch ex As Exception
                ' The error message is shown and execution continues to the chVnes check below.
                MessageBox.Show(ex.Message)
                Exit Try
            End Try

            ' This second procedure runs whenever chVnes is checked, whether or not the first one
            ' succeeded.
            If chVnes.Checked = Pov Then
                Try
                    With cmdNab
                        .Connection = cn
                        .CommandTimeout = TekOpc.TimeOutOgromen()
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.Clear()


                        .CommandText = "sp_VnesiFiskPromVoKnigaTrg"
                        .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                        .Parameters.Add(New SqlParameter("@DatumOd", txtDatumOd.Value))
                        ' An empty unit field is sent as DBNull rather than an empty string; for
                        ' example txtOrgEd "" and txtGOrgEd "12" send @Sifra_Oe as NULL and
                        ' @Koi_Oe as "12".
                        .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))
                        .Parameters.Add(New SqlParameter("@Koi_Oe", IIf(txtGOrgEd.Text = "", DBNull.Value, txtGOrgEd.Text)))
                        .ExecuteNonQuery()
                        ' On success this replaces the message written by the first procedure.
                        TekstPoraki.Text = "Vnesen fisk. promet vo trgovska kniga"
                    End With
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Exit Try
                End Try
            End If
        Else
            TekstPoraki.Text = "Zapocni poleto e postaveno na N"
        End If
        ' Runs after every attempt, including failures and a non-"D" action, so the next run
        ' starts from today's date.
        txtDatum.Value = Today
        ActiveControl = txtDatum
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtDatum
    End Sub

    ''' <summary>
    ''' Together with txtGOrgEd_Validated, filling one unit field clears the other, so after
    ''' validation only one filter is left to send.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the same eight controls that DrugoLoad hides, keeping the visible fields in
    ''' step with whether the second procedure will run.
    ''' </summary>
    Private Sub chVnes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVnes.CheckedChanged
        Dim Pov As Boolean

        Pov = True
        If chVnes.Checked = Pov Then
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
            lblOrgEd.Visible = True
            txtOrgEd.Visible = True
            lblImeOrgEd.Visible = True
            lblDatumOd.Visible = True
            txtDatumOd.Visible = True
        Else
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
            lblOrgEd.Visible = False
            txtOrgEd.Visible = False
            lblImeOrgEd.Visible = False
            lblDatumOd.Visible = False
            txtDatumOd.Visible = False
        End If

    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function
End Class
Partial Public Class ObrPolniAkciiPromoStaTemp
    Inherits ObrOpst

    Private bDatum As DateTime

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "VNES NA AKCII"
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
        DodPoleOpisMe("m-artpaket", 8, lblArtPaket, txtArtPaket, lblIme, 10)
        DodPoleMe("m-zapocni", 2, lblAkcija, txtAkcija)

        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Dim FontIzgenerirajRazm As New Font(TekProm.fontTekNum, 11)

        TekstPoraki.Height = 50
        ActiveControl = txtArtPaket
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    ''' <summary>
    ''' No CommandTimeout is set here, so the SqlCommand default applies instead of
    ''' TekOpc.TimeOutOgromen.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtAkcija.Text = "D" Then
            Dim cmdIzv As New SqlCommand

            Try
                With cmdIzv
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear()


                    .CommandText = "sp_PolniAkciiPromoStaTemp"
                    ' The code is passed as typed, including an empty string, with no DBNull
                    ' substitution.
                    .Parameters.Add(New SqlParameter("@Sifra_art_paket", txtArtPaket.Text))

                    .ExecuteNonQuery()
                    TekstPoraki.Text = "Gotovo!!!"
                End With

            Catch ex As Exception
                ' Failures are shown in a message box and TekstPoraki keeps its previous text.
                MessageBox.Show(ex.Message)
                Exit Try
            End Try

        Else
            TekstPoraki.Text = "Zapocni poleto e postaveno na N"
        End If
        ' Cleared after every attempt, so each package code is entered afresh.
        txtArtPaket.Text = ""
        ActiveControl = txtArtPaket
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtArtPaket
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function
End Class
