''' <summary>
''' A form for one tariff record that binds a code, a name and a base percentage to a BazaTarifi
''' object. Whenever that object raises DodeliOdObj, its values are copied into the text boxes. The
''' name and percentage go back to the object as each of their boxes is validated. The code box is a
''' Kluc that is given the form's four navigation buttons.
''' </summary>
Public Class MaskTarifi
    Inherits MaskOpst

    Private WithEvents MoiTarifi As BazaTarifi
    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtProcOsn As New NumTextBox
    Private lblSifra As New Label, lblIme As New Label, lblProcOsn As New Label
    Private grboxOsn As New GroupBox
    Private sPoraka As String = ""

    '+++константен конструктор договорен со ОбјаснувачкаМаска
    Public Sub New(ByVal LokObj As BazaTarifi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MoiTarifi = LokObj
        ' MoiTarifi has to be assigned before this line, since the key box gets the object itself
        ' and would otherwise receive Nothing.
        Me.txtSifra = New Kluc("Tarifi", 3, MoiTarifi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Attaching the provider to this form lets the name box report its errors on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-tar", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(Me.grboxOsn)
        DodPole("m-SifTar", 3, Me.lblSifra, Me.txtSifra)
        DodPole("m-ImeTar", 30, Me.lblIme, Me.txtIme)
        DodPole("m-ProcOsn", 4, Me.lblProcOsn, Me.txtProcOsn)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiTarifi.Odnovo()
        MoiTarifi_DodeliOdObj() 'овозможува рачно прикажување на првиот логички запис
        'во случај кога нема видлив контрол за внес на шифра
        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MoiTarifi_DodeliOdObj() Handles MoiTarifi.DodeliOdObj
        With MoiTarifi
            Me.txtSifra.Text = .Sifra_Tarifa
            Me.txtIme.Text = .ImeTarifa
            ' Convert.ToString formats the decimal with the current culture's decimal separator.
            Me.txtProcOsn.Text = Convert.ToString(.ProcOsn)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiTarifi.ImeTarifa = Me.txtIme.Text
    End Sub

    Private Sub txtProcOsn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcOsn.Validated
        ' Empty or non-numeric text makes Convert.ToDecimal throw instead of storing a value.
        MoiTarifi.ProcOsn = Convert.ToDecimal(Me.txtProcOsn.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim listaMeni As String()

        ' ReDim with an upper bound of 2 makes three slots, indexes 0 to 2.
        ReDim listaMeni(2)

        listaMeni(0) = "a-pregtar"
        listaMeni(1) = "a-katart"
        listaMeni(2) = "a-pregart"
        Return listaMeni
    End Function
End Class
