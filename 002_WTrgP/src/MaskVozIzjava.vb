''' <summary>
''' Edits one BazaVozIzjava record in a single group of fields: organisational unit, declaration
''' number, file number, declaration date, approval number and date, and article code. Data flows
''' into the controls through the DodeliOdObj handler, which the object raises and OdPocetok calls
''' directly after Odnovo. It flows back one property at a time through each control's Validated
''' handler. Entering an empty number field fetches the next number from the object, and both
''' printing paths pass the current article code to IzvMater.PecatiIzjava.
''' </summary>
Public Class MaskVozIzjava
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents so that a DodeliOdObj raised by the object refills the controls; it is
    ''' only wired once the constructor assigns it.
    ''' </summary>
    Private WithEvents MojVozIzjava As BazaVozIzjava

    Private GreskaProv As New ErrorProvider
    Private lblSifra, lblBroj_Izjava, lblDelovoden_Br, lblDatum_Izjava, lblOdobr_br, lblOdobr_Datum, lblSifra_Art As New Label
    Private lblImeOrgEd, lblImeArt As New Label

    Private WithEvents txtBroj_Izjava As New NumTextBox
    Private WithEvents txtDelovoden_Br As New StrTextBox(20, "", True, Nothing)
    Private WithEvents txtDatum_Izjava As New DatumTextBox
    Private WithEvents txtOdobr_Datum As New DatumTextBox
    Private WithEvents txtOdobr_br As New StrTextBox(5, "", True, Nothing)
    Private grboxOsn As New GroupBox
    Private WithEvents txtSifra As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private WithEvents txtSifra_art As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Public Sub New(ByVal LokObj As BazaVozIzjava, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        ' Assigned after the base constructor and InitializeComponent have run, so the DodeliOdObj
        ' handler is attached only from this point on.
        MojVozIzjava = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 410, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 4, lblSifra, txtSifra, lblImeOrgEd, 10)
        DodPole("m-brizv", 10, lblBroj_Izjava, txtBroj_Izjava)
        DodPole("m-delovbr", 15, lblDelovoden_Br, txtDelovoden_Br)
        DodPole("m-datizv", 8, lblDatum_Izjava, txtDatum_Izjava)
        DodPole("m-odobr", 5, lblOdobr_br, txtOdobr_br)
        DodPole("m-ododat", 8, lblOdobr_Datum, txtOdobr_Datum)
        DodPoleOpis("p-art", 8, lblSifra_Art, txtSifra_art, lblImeArt, 10)
        ZavrsiGroup(624)

        txtSifra.DelOdKluc = True
        txtBroj_Izjava.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        grboxOsn.Height = 300
        Me.Width += 30
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the object, and the handler is then called directly so the controls show
        ' the reset values whether or not the object raises the event.
        MojVozIzjava.Odnovo()
        MojVozIzjava_DodeliOdObj()

        If txtSifra.Visible AndAlso txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojVozIzjava_DodeliOdObj() Handles MojVozIzjava.DodeliOdObj
        With MojVozIzjava
            txtSifra.Text = .Sifra_oe
            ' A zero number is shown as "0", which the Enter handler treats as missing because it
            ' is below 1.
            txtBroj_Izjava.Text = .Broj_izjava.ToString
            txtDelovoden_Br.Text = .Delovoden_br
            txtDatum_Izjava.Value = .Datum_izjava
            txtOdobr_br.Text = .Odobr_Br
            txtOdobr_Datum.Value = .Odobr_Datum
            txtSifra_art.Text = .Sifra_Art
        End With
    End Sub

    Private Sub txtBroj_Izjava_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Izjava.Validated
        ' Text is converted back to an integer, the reverse of the ToString used when filling the
        ' control.
        MojVozIzjava.Broj_izjava = Konv.ObjVoInt(txtBroj_Izjava.Text)
    End Sub

    Private Sub txtDelovoden_Br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDelovoden_Br.Validated
        MojVozIzjava.Delovoden_br = txtDelovoden_Br.Text
    End Sub

    Private Sub txtOdobr_Datum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdobr_Datum.Validated
        MojVozIzjava.Odobr_Datum = txtOdobr_Datum.Value
    End Sub

    Private Sub txtDatum_Izjava_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Izjava.Validated
        MojVozIzjava.Datum_izjava = txtDatum_Izjava.Value
    End Sub

    Private Sub txtOdobr_br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdobr_br.Validated
        MojVozIzjava.Odobr_Br = txtOdobr_br.Text
    End Sub

    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_art.Validated
        MojVozIzjava.Sifra_Art = txtSifra_art.Text
    End Sub

    Private Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated
        MojVozIzjava.Sifra_oe = txtSifra.Text
    End Sub


    Protected Overrides Sub CistPregled()
        ' Preview uses mode "E" and always one copy for the current article code.
        IzvMater.PecatiIzjava("E", txtSifra_art.Text, True, 1, "")
    End Sub

    Private Sub txtBroj_Izjava_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Izjava.Enter
        ' For example, a number of "0" with organisational unit "01" is replaced by
        ' SledenBroj(cn); when the unit is empty the field is left unchanged.
        If Konv.TxtVoInt(txtBroj_Izjava.Text) < 1 And txtSifra.Text <> "" Then
            txtBroj_Izjava.Text = MojVozIzjava.SledenBroj(cn)
        End If
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
        Dim nBroj As Integer

        ' The copy count comes from parameter F3VozIzjava, and a missing, zero or negative value
        ' becomes 1 before the user is asked.
        nBroj = TekParam.ZemiInt("F3VozIzjava")
        If nBroj <= 0 Then nBroj = 1
        If nBroj Then
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", nBroj) Then
                ' Lets pending window messages, such as the repaint after the dialog closes, run
                ' before printing starts.
                Application.DoEvents()
                IzvMater.PecatiIzjava("P", txtSifra_art.Text, True, nBroj, "")
            End If
        End If
    End Sub

End Class
