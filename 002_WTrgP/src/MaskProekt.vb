''' <summary>
''' A Windows Forms screen for editing one project record held in a BazaProekt object, built on the
''' shared MaskOpst base. The constructor hands the object to the base and builds the key field with
''' the base's navigation buttons. NacrtajEkran lays the fields out and DrugoLoad then resizes them.
''' Data moves both ways: each DodeliOdObj event from the object copies every value into the
''' controls, and each control's Validated handler writes its own value back. OdPocetok resets the
''' object and refreshes the screen by calling the same copy routine directly.
''' </summary>
Public Class MaskProekt
    Inherits MaskOpst

    ''' <summary>
    ''' Key field, assigned only in the constructor because it needs MojProekt and the navigation
    ''' buttons.
    ''' </summary>
    Private WithEvents txtSifra As Kluc

    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event reaches MojProekt_DodeliOdObj below.
    ''' </summary>
    Private WithEvents MojProekt As BazaProekt

    Private GreskaProv As New ErrorProvider

    Private lblSifra As New Label, lblIme As New Label, lblSifra_Kup As New Label, lblImeKup As New Label _
    , lblImeKOntakt As New Label, lblDatum_Otv As New Label, lblDatum_Ocek_Zatv As New Label _
    , lblOpisPredmet As New Label, lblDAtum_Zavrseno As New Label, lblZavrseno As New Label _
    , lblopis As New Label

    Private WithEvents txtIme As New StrTextBox(100, "", False, GreskaProv)
    ''' <summary>
    ''' Both client code boxes are given the label that shows the looked-up name, so each code is
    ''' tied to its own name label.
    ''' </summary>
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing, True)
    Private WithEvents txtImeKontakt As New StrTextBox(50, "", True, Nothing)
    Private WithEvents txtDatum_Otv As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatum_Ocek_Zatv As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtOpisPredmet As New OpstTextMultBox("")
    Private WithEvents txtDatum_Zavrseno As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtZavrseno As New StrTextBox(1, "DN", True, Nothing)

    Private lblSifra_Kup2 As New Label, lblImeKup2 As New Label
    Private WithEvents txtSifra_Kup2 As New TugaSifra("Komint", 6, lblImeKup2, Nothing, True)

    Private grboxOsn As New GroupBox

    Public Sub New(ByVal LokObj As BazaProekt, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojProekt = LokObj
        ' Field initializers run before the constructor body, when MojProekt is still Nothing, so
        ' the key box must be built here after the assignment.
        txtSifra = New Kluc("Proekt", 6, MojProekt, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' The error provider is attached to the form before layout, since txtIme was constructed
        ' with it and reports errors through it.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 610, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        ' Fields are placed in call order inside grboxOsn; NadoluTek inserts a gap, and the Desno
        ' variants put a field on the right of the previous one.
        DodPole("m-brproekt", 7, lblSifra, txtSifra)
        DodPole("m-imeproekt", 60, lblIme, txtIme)
        NadoluTek(1)
        DodPoleOpis("m-komint", 5, lblSifra_Kup, txtSifra_Kup, lblImeKup, 10)
        DodPoleOpis("m-komint2", 5, lblSifra_Kup2, txtSifra_Kup2, lblImeKup2, 10)
        DodPole("m-kontakt", 30, lblImeKOntakt, txtImeKontakt)
        NadoluTek(1)
        DodPole("m-dat-otv", 8, lblDatum_Otv, txtDatum_Otv)
        DodPoleDesno("m-datocekzatv", 8, lblDatum_Ocek_Zatv, txtDatum_Ocek_Zatv)

        DodPole("m-datzavr", 8, lblDAtum_Zavrseno, txtDatum_Zavrseno)
        DodPoleDesno("m-zatv", 2, lblZavrseno, txtZavrseno, lblopis, "m-dn")
        DodPole("m-opis", 50, lblOpisPredmet, txtOpisPredmet)

        ZavrsiGroup(900)
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Runs after layout, so these sizes override those set in NacrtajEkran.
        ActiveControl = txtSifra
        Width += 150
        grboxOsn.Height = 300

        txtOpisPredmet.Height = 100
        txtOpisPredmet.TabStop = True
        txtOpisPredmet.Font = New Font(TekProm.fontTekNum, txtOpisPredmet.Font.Size)
        ' The key box shares the font object just created for the description box.
        txtSifra.Font = txtOpisPredmet.Font
    End Sub

    Protected Overrides Sub OdPocetok()
        MojProekt.Odnovo()
        ' Called directly, not through the event, so the cleared values show at once.
        MojProekt_DodeliOdObj()
        ' Focus returns to the key only when it can take it, for example not while it is hidden.
        If txtSifra.Visible AndAlso txtSifra.Enabled Then ActiveControl = txtSifra
    End Sub

    Private Sub MojProekt_DodeliOdObj() Handles MojProekt.DodeliOdObj
        With MojProekt
            txtIme.Text = .ImeProekt
            txtSifra_Kup.Text = .Sifra_Kup
            ' Contact and dates go through Konv, while the other fields are assigned as they
            ' stand.
            txtImeKontakt.Text = Konv.ObjVoStr(.ImeKontakt)
            txtDatum_Otv.Value = Konv.ObjVoDate(.Datum_Otv)
            txtDatum_Ocek_Zatv.Value = Konv.ObjVoDate(.Datum_Ocek_zatv)
            txtOpisPredmet.Text = .OpisPredmet
            txtDatum_Zavrseno.Value = Konv.ObjVoDate(.Datum_Zavrseno)
            txtZavrseno.Text = .Zatvoreno
            txtSifra_Kup2.Text = .Sifra_Kup2
            ' Client names come from the object itself, not from a new lookup by code.
            lblImeKup.Text = .ImeKup
            lblImeKup2.Text = .ImeKup2
        End With
    End Sub

    ''' <summary>
    ''' Validated fires only after validation succeeds on leaving the box, so the object gets each
    ''' edit one field at a time.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojProekt.ImeProekt = txtIme.Text
    End Sub

    Private Sub txtImeKOntakt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKontakt.Validated
        MojProekt.ImeKontakt = txtImeKontakt.Text
    End Sub
    Private Sub txtOpisPredmet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisPredmet.Validated
        MojProekt.OpisPredmet = txtOpisPredmet.Text
    End Sub
    Private Sub txtZavrseno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZavrseno.Validated
        MojProekt.Zatvoreno = txtZavrseno.Text
    End Sub
    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        MojProekt.Sifra_Kup = txtSifra_Kup.Text
    End Sub
    Private Sub txtDatum_Otv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Otv.Validated
        ' The date is passed through Konv.ObjVoDate on the way back too, just as on the way in.
        MojProekt.Datum_Otv = Konv.ObjVoDate(txtDatum_Otv.Value)
    End Sub
    Private Sub txtDatum_Ocek_Zatv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Ocek_Zatv.Validated
        MojProekt.Datum_Ocek_zatv = Konv.ObjVoDate(txtDatum_Ocek_Zatv.Value)
    End Sub
    Private Sub txtDatum_Zavrseno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Zavrseno.Validated
        MojProekt.Datum_Zavrseno = Konv.ObjVoDate(txtDatum_Zavrseno.Value)
    End Sub
    Private Sub txtSifra_Kup2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup2.Validated
        MojProekt.Sifra_Kup2 = txtSifra_Kup2.Text
    End Sub

    Protected Overrides Sub CistPregled()
        IzvEdnost.PregProekt("G")
    End Sub
End Class
