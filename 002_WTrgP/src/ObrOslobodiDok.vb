Imports System.Data.SqlClient
Public Class ObrOslobodiDok

    Private WithEvents txtSifra_Oe As WTrgP.TugaSifra

    Private WithEvents txtBrojDok As WTrgP.OpstTextBox

    Private WithEvents txtSifra_Dok As WTrgP.TugaSifra

    Private WithEvents txtAkcija As WTrgP.StrTextBox

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    ''' <summary>
    ''' Snapshot of the three key fields taken at the start of IzvrsiObrabotka and passed unchanged
    ''' (untrimmed) as the SQL parameters.
    ''' </summary>
    Private bSifOe, bSifDok, bBrojDok As String

    Private lblSifra_Oe As New Label, lblImeOrg As New Label
    Private lblBrojDok As New Label, lblAkcija As New Label
    Private lblSifra_Dok As New Label, lblImeDok As New Label

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        ' Each code box gets the label that shows its looked-up name and the shared error
        ' provider; those name labels are cleared together with the boxes after each run.
        txtSifra_Oe = New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
        txtBrojDok = New OpstTextBox
        txtSifra_Dok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
        ' The action box is built with a length of 1 and the characters "DN"; IzvrsiObrabotka
        ' treats only an exact "D" as the go-ahead.
        txtAkcija = New StrTextBox(1, "DN", False, GreskaProv)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = "OSLOBODI DOKUMENT"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The error provider must be bound to this form before the fields that report through it
        ' are laid out.
        GreskaProv.ContainerControl() = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.5F)

        DodPoleOpisMe("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 30)
        DodPoleOpisMe("m-SifDok", 3, lblSifra_Dok, txtSifra_Dok, lblImeDok, 30)
        DodPoleMe("m-brdok", 6, lblBrojDok, txtBrojDok)
        DodPoleMe("m-zapocni", 2, lblAkcija, txtAkcija)

        NadoluTekMe(0.3F)

        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Dim fontNum As New System.Drawing.Font(TekProm.fontTekNum, 11)
        fontNum.Dispose()

        TekstPoraki.Height = 50
        Me.ActiveControl = txtSifra_Oe

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        ' Values are copied before validation, so a failed check leaves both the fields and the
        ' form untouched for correction.
        bSifOe = txtSifra_Oe.Text
        bSifDok = txtSifra_Dok.Text
        bBrojDok = txtBrojDok.Text

        ' Trim makes a blank or whitespace-only entry count as missing, but the stored value
        ' itself is not trimmed.
        If txtSifra_Oe.Text.Trim = "" Then
            MessageBox.Show("Vnesete Organizaciona edinica")
            Exit Sub
        End If
        If txtSifra_Dok.Text.Trim = "" Then
            MessageBox.Show("Vnesete {ifra na dokument")
            Exit Sub
        End If
        If txtBrojDok.Text.Trim = "" Then
            MessageBox.Show("Vnesete broj na dokument")
            Exit Sub
        End If

        ' Any other value, including an empty box, skips the update and only shows the "N"
        ' message.
        If txtAkcija.Text = "D" Then

            Try

                Dim sqlcomm As New SqlCommand

                With sqlcomm
                    ' Uses the shared connection cn, which must already be open; otherwise
                    ' ExecuteNonQuery throws and the Catch shows the message.
                    .Connection = cn
                    .CommandType = CommandType.Text
                    ' Clears Blokiran on every row matching all three keys; if none match, zero
                    ' rows change and the success text is still shown.
                    .CommandText = "Update Dokr Set Blokiran = NULL Where " & _
                        "Sifra_Oe = @SifraOe And Sifra_Dok = @SifraDok And Broj_Dok = @BrojDok"
                    .Parameters.AddWithValue("@SifraOe", bSifOe)
                    .Parameters.AddWithValue("@SifraDok", bSifDok)
                    .Parameters.AddWithValue("@BrojDok", bBrojDok)
                    .ExecuteNonQuery()
                    TekstPoraki.Text = "Dokumentot e osloboden"
                End With

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        Else
            TekstPoraki.Text = "Zapocni poleto e postaveno na N"
        End If

        ' Reached after success, error or skip, so the form is always reset for the next document.
        txtSifra_Oe.Text = ""
        lblImeOrg.Text = ""
        txtSifra_Dok.Text = ""
        lblImeDok.Text = ""
        txtBrojDok.Text = ""
        txtAkcija.Text = ""

        Me.ActiveControl = txtSifra_Oe

    End Sub

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtSifra_Oe

    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function

End Class
