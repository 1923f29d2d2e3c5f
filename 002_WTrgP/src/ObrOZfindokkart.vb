' Runs a stored procedure for one customer and one analytic account once the user confirms with
' "D". The constructor builds two lookup fields and a D/N field that share one ErrorProvider, and
' NacrtajEkran places them on the left panel. IzvrsiObrabotka checks the inputs, calls
' sp_OZFinDokKart on the shared connection, reports the outcome in TekstPoraki, and then resets
' the form for the next pair.
Imports System.Data.SqlClient
Public Class ObrOZfindokkart
    Inherits ObrOpst

    Private WithEvents txtAkcija As StrTextBox
    Private WithEvents txtKto As TugaSifra
    Private WithEvents txtSifra_Kup As TugaSifra
    Private GreskaProv As New ErrorProvider
    Private bDatum As Date


    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private lblAkcija As New Label


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' Each lookup field is handed the label that will show its description, so these labels
        ' must already exist when the constructor runs.
        txtSifra_Kup = New TugaSifra("Komint", 6, Me.lblImeKup, GreskaProv)
        txtKto = New TugaSifra("Anal", 6, Me.lblImeKto, GreskaProv)
        ' IzvrsiObrabotka acts only on the exact text "D". Any other value in this field just
        ' shows the "postaveno na N" message.
        txtAkcija = New StrTextBox(1, "DN", False, GreskaProv)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Function ImeObrabotka() As String
        Return "OTV. ZATV. FIN. DOK. KARTICA"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("komint", 8, Me.lblSifra_Kup, Me.txtSifra_Kup, Me.lblImeKup, 10)
        DodPoleOpisMe("konto", 8, Me.lblKto, Me.txtKto, Me.lblImeKto, 10)
        DodPoleMe("m-zapocni", 2, Me.lblAkcija, Me.txtAkcija)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim fnt As New System.Drawing.Font(TekProm.fontTekNum, 11)
        Me.TekstPoraki.Height = 50

        Me.ActiveControl = Me.txtSifra_Kup

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        If Me.txtAkcija.Text = "D" Then

            Dim vCmd As New SqlCommand


            Try
                ' Exit Sub inside the Try skips the reset at the end, so on a missing code the
                ' user's input stays in place for correction.
                If Me.txtSifra_Kup.Text = "" Then
                    MsgBox("Vnesete komintent!")
                    Exit Sub
                End If

                If Me.txtKto.Text = "" Then
                    MsgBox("Vnesete konto!")
                    Exit Sub
                End If

                With vCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    ' The command is new on every call, so Clear only makes sure that exactly the
                    ' two parameters below are sent.
                    .Parameters.Clear()
                    .CommandText = "sp_OZFinDokKart"




                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Me.txtSifra_Kup.Text))
                    .Parameters.Add(New SqlParameter("@Kto_Anal", Me.txtKto.Text))

                    ' Any result from the procedure is ignored. The success text is set only if
                    ' this call does not throw.
                    .ExecuteNonQuery()

                    Me.TekstPoraki.Text = "OTVORENO!!!"

                End With


            Catch ex As Exception
                ' After a failure the message box is shown and execution still falls through to
                ' the reset below.
                MessageBox.Show(ex.Message)
            End Try
        Else
            Me.TekstPoraki.Text = "Zapocni poleto e postaveno na N"
        End If


        ' Reached after success, after a caught exception, and after the non-"D" branch, but not
        ' after the empty-field exits.
        Me.txtSifra_Kup.Text = ""
        Me.txtKto.Text = ""

        Me.ActiveControl = Me.txtSifra_Kup

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtSifra_Kup
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return Nothing
    End Function

End Class
