' Collects an organizational unit code, a date range and one of three radio options, then runs a
' stored procedure with them. NacrtajEkran puts the unit field and the two date boxes in the left
' panel and the option group in the right panel. DrugoLoad selects the first option and focuses
' the unit field. IzvrsiObrabotka turns the checked option into a one-letter mode and stops if the
' unit code is blank. It then calls one of two procedures, a separate one for mode "P", and shows
' the outcome in TekstPoraki.
Partial Public Class ObrPresmAkcRabat
    Inherits ObrOpst

    ''' <summary>
    ''' Every TugaSifra field below gets this error provider. NacrtajEkran binds it to the form
    ''' before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private bSifOe, bDatumOd, bDatumDo As String

    Private lblSifra_Art As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, Me.lblImeArt, GreskaProv)

    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeOrg As New System.Windows.Forms.Label
    ''' <summary>
    ''' The length 3 given here matches the width 3 that NacrtajEkran passes to DodPoleOpisMe for
    ''' this field.
    ''' </summary>
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, Me.lblImeOrg, GreskaProv)
    Private lblDatOd As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblSifra_Pat As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 3, Me.lblImePat, GreskaProv)

    Private lblSifra_Dok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Dok As New TugaSifra("TipDok", 3, Me.lblImeDok, GreskaProv)

    Private grboxOpc As New System.Windows.Forms.GroupBox
    Private WithEvents optSiteArt As New OpstRadioButton
    Private WithEvents optSiteOsven1 As New OpstRadioButton
    Private WithEvents optPoedinecno As New OpstRadioButton


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Function ImeObrabotka() As String
        Return "PRESMETKA NA AKCISKI PAKETI"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)

        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()

        Me.NadoluTekMe(0.5)

        ' Places the unit code field with width 3, followed by its description label with width
        ' 30.
        DodPoleOpisMe("p-OE", 3, Me.lblSifra_Oe, Me.txtSifra_Oe, Me.lblImeOrg, 30)

        DodPoleMe("datum", 8, lblDatOd, Me.txtDatOd)
        ' The end date box goes to the right of the start date box and reuses lblDatOd, so the
        ' range has only one caption.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, Me.txtDatDo)

        Me.NadoluTekMe(0.3)

        Me.ZavrsiNovBezGroup()

        Me.NovContainer(Me.pnlDesen)
        ' The three radio buttons share one group box, so checking one clears the others.
        Me.NovGroupRadio(Me.grboxOpc, pnlDesen, "prazen")

        DodPoleRadio("m-siteart", Me.optSiteArt)
        DodPoleRadio("m-siteosven1", Me.optSiteOsven1)
        DodPoleRadio("m-poedinecno", Me.optPoedinecno)

        Me.ZavrsiGroupRadio(190)
        Me.DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim xx As New System.Drawing.Font(TekProm.fontTekNum, 11)
        TekstPoraki.Height = 50
        ' Checking the first option at load means a mode is already chosen if the user changes
        ' nothing.
        optSiteArt.Checked = True

        Me.ActiveControl = Me.txtSifra_Oe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim Ok As Boolean = True
        Dim Cmd As New SqlClient.SqlCommand
        Dim Komanda As String
        Dim OEStr As String

        TekstPoraki.Text = ""

        ' "S" is preset, so it stays as the mode if no button turns out to be checked.
        Komanda = "S"
        ' Ok is True, so each test only asks whether that button is checked. The first match sets
        ' the mode.
        If optSiteArt.Checked = Ok Then
            Komanda = "S"
        ElseIf optSiteOsven1.Checked = Ok Then
            Komanda = "O"
        ElseIf optPoedinecno.Checked = Ok Then
            Komanda = "P"
        End If

        ' The unit code is sent untrimmed, while the blank check below trims it. For example, "
        ' 5" passes the check and is sent as "  5".
        OEStr = Me.txtSifra_Oe.Text

        ' This check returns before any command work is done, leaving TekstPoraki empty from the
        ' step above.
        If txtSifra_Oe.Text.Trim = "" Then
            MessageBox.Show("Vnesete Organizaciona edinica")
            Exit Sub
        End If

        Try
            With Cmd
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                ' Mode "P" goes to its own procedure, which still receives "P" as @KojaObr. Modes
                ' "S" and "O" share the other procedure.
                If Komanda = "P" Then
                    .CommandText = "sp_AkciiPromo_tlk_Zapisi_Poedinecno"
                Else
                    .CommandText = "sp_AkciiPromo_tlk_Zapisi"
                End If

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OEStr))

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))

                .Parameters.Add(New SqlClient.SqlParameter("@KojaObr", Komanda))

                ' Runs on the shared connection modPrv.cn with no transaction, so the procedure
                ' decides what it commits.
                .ExecuteNonQuery()

            End With

            TekstPoraki.Text = TekstPoraki.Text & "Postapkata zavr{i"
            ' Clears a red background left by an earlier failed run.
            TekstPoraki.ResetBackColor()
        Catch ex As Exception
            ' Any exception from building or running the command ends up here. Only a fixed
            ' failure text is shown, not the exception details.
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text = "Neuspesno"
        End Try
        ' Focus goes back to the unit field, ready for the next run.
        Me.ActiveControl = txtSifra_Oe
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtSifra_Oe
    End Sub

    ''' <summary>
    ''' Empties the unit field and the document type field.
    ''' </summary>
    Private Sub BlanPolinja()
        Me.txtSifra_Oe.Text = ""
        Me.txtSifra_Dok.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim arrOputstva() As String

    End Function
End Class
