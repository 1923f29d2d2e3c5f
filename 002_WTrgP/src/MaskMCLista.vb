' Edit form for a BazaMCLista record, laid out by NacrtajEkran as a key group (list number and
' position code) and a data group (name, short name, ordinal, active flag). DodeliOdObj copies the
' object's values into the text boxes, and each box's Validated handler writes its text back to
' the object. Boxes and object therefore stay in step in both directions. OdPocetok resets the
' object and then repaints the boxes from it.
Partial Public Class MaskMCLista
    Inherits MaskOpst

    ''' <summary>
    ''' WithEvents lets MojaMCLista_DodeliOdObj below handle this object's DodeliOdObj event.
    ''' </summary>
    Private WithEvents MojaMCLista As BazaMCLista

    ''' <summary>
    ''' The same object goes to the base constructor and, after InitializeComponent, into
    ''' MojaMCLista, so form and base work on one record.
    ''' </summary>
    Sub New(ByVal LokObj As BazaMCLista, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojaMCLista = LokObj

    End Sub
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-OE", 550, tekprom.FontTekNum, 9)
        SetirajParamForma(tekprom.TipoviMaski.Gusta)

        NovGroup(grboxKluc)
        DodPole("m-brmclista", 3, lblBrMCLista, txtBrMCLista)
        DodPoleOpis("m-mcpozicija", 3, lblSif_MCPozicija, txtSif_MCPozicija, lblImeMCPoz, 30)
        ZavrsiGroup(624)

        NovGroup(grbPodat)
        DodPole("m-imemclista", 30, lblImeMCLista, txtImeMCLista)
        DodPole("m-skrimelista", 10, lblSkrImeMCLista, txtSkrImeMCLista)
        DodPole("m-mcrbr", 3, lblRbr, txtRbr)
        DodPoleOpis("m-mcaktiven", 2, lblAktiven, txtAktiven, lblOpisAktiven, 20)
        ZavrsiGroup(624)


        ' Only the two boxes of the key group are flagged DelOdKluc.
        txtBrMCLista.DelOdKluc = True
        txtSif_MCPozicija.DelOdKluc = True

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtBrMCLista

        ' The description text is read from resources at load time, after NacrtajEkran has built
        ' the controls.
        lblOpisAktiven.Text = resTek.GetString("m-mcopisaktiven")
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' A fixed height, independent of the field count.
        Return 580
    End Function

    Protected Overrides Sub OdPocetok()
        ' Odnovo must come first so that the direct handler call below copies the reset values
        ' into the boxes; focus then returns to the first key field.
        MojaMCLista.Odnovo()
        MojaMCLista_DodeliOdObj()
        Me.ActiveControl = Me.txtBrMCLista
    End Sub
    Private Sub MojaMCLista_DodeliOdObj() Handles MojaMCLista.DodeliOdObj
        With MojaMCLista

            ' Convert.ToString gives an empty string for Nothing, so unset properties show as
            ' blank boxes.
            txtBrMCLista.Text = Convert.ToString(.Br_MCLista)
            txtSif_MCPozicija.Text = Convert.ToString(.Sif_MCPozicija)
            txtImeMCLista.Text = Convert.ToString(.ImeMCLista)
            txtSkrImeMCLista.Text = Convert.ToString(.SkrImeMCLista)
            txtRbr.Text = Convert.ToString(.Rbr)
            txtAktiven.Text = Convert.ToString(.Aktiven)

        End With
    End Sub

    Private Sub txtBrMCLista_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrMCLista.Validated
        ' Numeric fields go through konv.ObjVoInt so the object receives an Integer; text fields
        ' are copied as typed.
        MojaMCLista.Br_MCLista = konv.ObjVoInt(txtBrMCLista.Text)
    End Sub
    Private Sub txtSif_MCPozicija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif_MCPozicija.Validated
        MojaMCLista.Sif_MCPozicija = txtSif_MCPozicija.Text
    End Sub
    Private Sub txtImeMCLista_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeMCLista.Validated
        MojaMCLista.ImeMCLista = txtImeMCLista.Text
    End Sub
    Private Sub txtSkrImeMCLista_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrImeMCLista.Validated
        MojaMCLista.SkrImeMCLista = txtSkrImeMCLista.Text
    End Sub

    Private Sub txtRbr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbr.Validated
        MojaMCLista.Rbr = konv.ObjVoInt(txtRbr.Text)
    End Sub
    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MojaMCLista.Aktiven = konv.ObjVoStr(txtAktiven.Text)
    End Sub

End Class
