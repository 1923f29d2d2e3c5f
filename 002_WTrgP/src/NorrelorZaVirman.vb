''' <summary>
''' A form that gathers a payer code, a date, a code and a method. When the payer field validates,
''' VratiBankaSmetka looks up that payer's account and bank over the connection cn. The
''' Kom_Banki_Sifr parameter decides whether the lookup reads the KBanki and Banki tables or the
''' Komint table.
''' </summary>
Public Class NorrelorZaVirman
    Inherits NorrelorOpst
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        lblDatum = New System.Windows.Forms.Label
        lblSifra = New System.Windows.Forms.Label
        lblNalogodavac = New System.Windows.Forms.Label
        lblImeNalogodavac = New System.Windows.Forms.Label
        lblNacin = New System.Windows.Forms.Label
        lblBanka = New System.Windows.Forms.Label
        lblSmetka = New System.Windows.Forms.Label

        ' The date box is built with the BezIdniPovekeOd30 restriction, unlike the plain date
        ' boxes on the other forms.
        txtDatVir = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.BezIdniPovekeOd30)
        txtSifra = New OpstTextBox
        txtNacin = New OpstTextBox
        txtNalogodavac = New TugaSifra("Komint", 6, lblImeNalogodavac, Nothing)
        txtSmetka = New OpstTextBox
        txtBanka = New OpstTextBox

        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " funkcii "
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 950)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-nalogodavac", 7, lblNalogodavac, txtNalogodavac, lblImeNalogodavac, 10)
        DodPoleMe("datum", 9, lblDatum, txtDatVir)
        DodPoleMe("m-sifra", 5, lblSifra, txtSifra)
        DodPoleMe("m-fiscnac", 5, lblNacin, txtNacin)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtNalogodavac
        txtSifra.Text = ""
        ' The bank and account labels start hidden.
        lblBanka.Visible = False
        lblSmetka.Visible = False
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    ''' <summary>
    ''' Although it is named ValueChanged, this handler is wired to Validated, so the lookup runs
    ''' when the payer field passes validation rather than on every keystroke.
    ''' </summary>
    Private Sub txtNalogodavac_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalogodavac.Validated
        VratiBankaSmetka()
    End Sub

    Private Sub VratiBankaSmetka()

        Dim Banka As String
        Dim Smetka As String

        Dim cmdSel As New SqlClient.SqlCommand
        Dim rdrSel As SqlClient.SqlDataReader

        ' A value of exactly "D" reads from KBanki joined to Banki; any other value reads the Ziro
        ' and Banka columns of Komint.
        If TekParam.ZemiStr("Kom_Banki_Sifr") = "D" Then
            With cmdSel
                .Connection = cn
                .CommandType = CommandType.Text
                ' Only the payer's bank entry with RbrBan = 1 is read, and the bank name comes
                ' from Banki through Sifra_Ban.
                .CommandText = "Select K.ZiroSka,B.ImeBanka From KBanki K Inner Join Banki B on K.Sifra_Ban=B.Sifra_Ban Where K.RbrBan = 1 And K.Sifra_Kup=@Sifra_Kup"
                ' The payer code is sent as a parameter, untrimmed, exactly as typed.
                .Parameters.AddWithValue("@Sifra_Kup", txtNalogodavac.Text)
                rdrSel = .ExecuteReader
            End With

            ' Only the first row is read. If there is none, Smetka and Banka remain Nothing, and
            ' Convert.ToString turns a DBNull column into an empty string.
            If rdrSel.Read Then
                Smetka = Convert.ToString(rdrSel.Item(0))
                Banka = Convert.ToString(rdrSel.Item(1))
            End If
            ' The reader is closed before leaving so that cn can run further commands, since
            ' SqlClient allows one open reader per connection unless multiple active result sets
            ' are enabled.
            rdrSel.Close()

        Else
            With cmdSel
                .Connection = cn
                .CommandType = CommandType.Text
                ' This branch reads the account and bank stored directly on the payer's Komint
                ' row.
                .CommandText = "Select K.Ziro,K.Banka From Komint K Where K.Sifra_Kup=@Sifra_Kup"
                .Parameters.AddWithValue("@Sifra_Kup", txtNalogodavac.Text)
                rdrSel = .ExecuteReader
            End With

            If rdrSel.Read Then
                Smetka = Convert.ToString(rdrSel.Item(0))
                Banka = Convert.ToString(rdrSel.Item(1))
            End If
            rdrSel.Close()
        End If


    End Sub

#End Region

End Class
