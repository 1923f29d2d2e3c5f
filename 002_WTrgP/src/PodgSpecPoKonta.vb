''' <summary>
''' Builds a parameter form and passes its values to IzvFin.SpecPoKonta. NacrtajEkran lays out the
''' controls in two containers. The left one holds a three-way radio group, the txtPodr and txtOrgEd
''' fields, and two date ranges, each with its own checkbox. The right one holds code and name
''' ranges. DrugoLoad then moves some controls and sets defaults. IzvrsiPrikaz reads the controls
''' into strings and an enum. A checked checkbox sends empty strings in place of its date range.
''' Changing any date picker clears the checkbox for its range, so the checkbox and the dates stay
''' consistent.
''' </summary>
Public Class PodgSpecPoKonta

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev) 'containerot LEV

        NovGroupRadio(grboxKupDob, pnlLev, "p-prik") ' group radio buttoni od lev strana 
        DodPoleRadio("p-kup_dob", optKupDob)
        DodPoleRadio("m-kupuvac", optKup)
        DodPoleRadio("m-dobavuvac", optDob)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        NadoluTekMe(0.01!)
        DodPoleOpisMe("podr", 2, lblPodr, txtPodr, lblPodrOpis, 15)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ZavrsiNovBezGroup()

        NovGroup(grboxSelect, "prazen")
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 10, lblch, chSite)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        ZavrsiGroup(390)

        NovContainer(pnlDesen)   'containerot DESEN

        NovGroup(grboxKomint, "komint")
        DodPole("Sifra", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPole("Ime", 6, lblImeKomint, txtImeOd)
        DodPoleDesnoTxt(1, 6, lblImeKomint, txtImeDo)
        ZavrsiGroup(450)

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPodr
        lblPodrOpis.Text = resTek.GetStrRob("p-opispodr")
        ' Each checkbox is raised 10 pixels, and its label's Top is copied from it so the two stay
        ' aligned.
        chSite.Top -= 10
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Top -= 10
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top
        ' The dates are assigned before the checkboxes are checked. Setting a date can raise
        ' ValueChanged, which unchecks the checkbox. Checking afterwards therefore leaves both
        ' ranges ticked on open.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now())
        txtOd.Value = DatVre.PrvDatumGod(Now())
        chSite.CheckState = CheckState.Checked
        chSite1.CheckState = CheckState.Checked
        optKupDob.Checked = True
        grboxSelect.Top -= 70
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtPodr
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return (ZgolemenaVisina(2.5!))
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim ZemiDatNal As Boolean = True
        Dim DatDok1 As String
        Dim DatDok2 As String
        Dim DatNal1 As String
        Dim DatNal2 As String
        Dim TipKupDob As Podreduvanje
        Dim Str As String = "0"
        ' With the checkbox ticked, empty strings go to SpecPoKonta instead of the picker values.
        ' With it cleared, the values are converted with Convert.ToString.
        If chSite.Checked <> True Then
            DatDok1 = Convert.ToString(txtOd.Value)
            DatDok2 = Convert.ToString(txtDo.Value)
        Else
            DatDok1 = ""
            DatDok2 = ""
        End If


        If chSite1.Checked <> True Then


            DatNal1 = Convert.ToString(txtDatNalOd.Value)
            DatNal2 = Convert.ToString(txtDatNalDo.Value)
        Else

            DatNal1 = ""
            DatNal2 = ""
        End If


        ' Only "S" chooses PoSifra; anything else, empty included, gives PoIme. Because
        ' txtPodr_Validated upper-cases the text, a typed "s" also counts.
        If txtPodr.Text.Trim = "S" Then
            TipKupDob = Podreduvanje.PoSifra
        Else
            TipKupDob = Podreduvanje.PoIme
        End If
        ' ZemiDatNal is always True here, so this tests only Checked. optKup gives "1" and optDob
        ' gives "2". With optKupDob selected, Str keeps its initial "0".
        If optKup.Checked = ZemiDatNal Then
            Str = "1"

        ElseIf optDob.Checked = ZemiDatNal Then
            Str = "2"

        End If

        IzvFin.SpecPoKonta(KadeIzv, TipKupDob, txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtImeOd.Text.Trim, txtImeDo.Text.Trim, _
                            txtOrgEd.Text.Trim, DatDok1, DatDok2, DatNal1, DatNal2, Str)


    End Sub

    Private Sub txtPodr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodr.Validated
        txtPodr.Text = UCase(txtPodr.Text.Trim)
    End Sub

    Private Sub txtOrged_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
        txtOrgEd.Text = Trim(txtOrgEd.Text)
    End Sub

    ''' <summary>
    ''' Editing either end of the first range clears chSite, so the typed dates are the ones sent.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' Returns five entries, with an empty string at index 0.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim arr(4) As String

        arr(0) = ""
        arr(1) = "a-pregkto"
        arr(2) = "a-pregkomint"
        arr(3) = "a-specifkup"
        arr(4) = "a-specifdob"
        Return arr
    End Function
End Class
