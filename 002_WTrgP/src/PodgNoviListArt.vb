' Gathers the filters for IzvDM5.NovolistArt. These are two date ranges captioned by the
' dat-art-vlst and dat-art-izlst keys, each with its own checkbox, plus a status text and Grupi,
' Podgrupi, Asortiman and Oblast codes. DrugoLoad starts both ranges from 1/1/2000 to 31/12/2050,
' and the ValueChanged handlers untick a range's checkbox whenever one of its dates changes.
' IzvrsiPrikaz sends only the ranges whose checkbox is clear.
Imports WTrgP.PodgOpst

Public Class PodgNoviListArt
    Inherits PodgOpst
    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblOd_Kr As New Label
    Private lblDo_Kr As New Label
    Private WithEvents txtOd_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite_Kr As New OpstCheckBox
    Private lblch_Kr As New Label
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblOblast As New Label
    Private lblImeOblast As New Label
    Private WithEvents txtOblast As New TugaSifra("Oblast", 10, lblImeOblast, Nothing)
    Private lblAsort As New Label
    Private lblImeAsort As New Label
    Private WithEvents txtAsort As New TugaSifra("Asortiman", 10, lblImeAsort, Nothing)
    Private lblStatusArt As New Label
    Private WithEvents txtStatusArt As New OpstTextBox

    Public Sub New(ByVal AktMoznost As String)
        ' Passes an extra False to the base constructor, a third argument that the other screens
        ' omit.
        MyBase.New("", AktMoznost, False)
        InitializeComponent()
    End Sub


    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)


        DodPoleMe(AltIm.NajdiOpcImeMaska("dat-art-vlst"), 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleMe(AltIm.NajdiOpcImeMaska("dat-art-izlst"), 8, lblOd_Kr, txtOd_Kr)
        DodPoleMeDesnoTxt(1, 8, lblOd_Kr, txtDo_Kr)
        DodPoleMe("prazen", 10, lblch_Kr, chSite_Kr)

        ' The status field is a plain two-character text box with no lookup; its text is trimmed
        ' before use.
        DodPoleMe(AltIm.NajdiOpcImeMaska("status"), 2, lblStatusArt, txtStatusArt)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Grupa"), 6, lblGr, txtGr, lblImeGr, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-asortiman"), 10, lblAsort, txtAsort, lblImeAsort, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-oblast"), 10, lblOblast, txtOblast, lblImeOblast, 10)
        ZavrsiNovBezGroup()
        ' pnlDesen is opened but receives no fields before DefContainer, so every filter sits in
        ' pnlLev.
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        ' Both ranges start wide, 1/1/2000 to 31/12/2050, written day first as
        ' DatVre.NapraviDatumVreme receives them here, with the time set to midnight.
        txtOd.Value = DatVre.NapraviDatumVreme("1/1/2000", "00:00:00")
        txtDo.Value = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
        chSite.Text = resTek.GetStrRob("p-check")

        txtOd_Kr.Value = DatVre.NapraviDatumVreme("1/1/2000", "00:00:00")
        txtDo_Kr.Value = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
        ' Each checkbox gets its caption from the same p-check resource.
        chSite_Kr.Text = resTek.GetStrRob("p-check")

        grpKadePrikazi.Visible = False
    End Sub
    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd

    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        ' These locals have no initializer, so a ticked checkbox leaves its pair as Nothing rather
        ' than an empty string when handed to NovolistArt.
        Dim Od As String
        Dim Do_ As String
        Dim Od_Kr As String
        Dim Do_Kr As String


        If chSite.Checked = False Then
            Od = txtOd.Value.ToString
            Do_ = txtDo.Value.ToString
        End If
        If chSite_Kr.Checked = False Then
            Od_Kr = txtOd_Kr.Value.ToString
            Do_Kr = txtDo_Kr.Value.ToString
        End If



        ' The call gets the literal "G", then both ranges, then the subgroup before the group,
        ' then asortiman, oblast and the trimmed status. The lookup codes are not trimmed.
        IzvDM5.NovolistArt("G", Od, Do_, Od_Kr, Do_Kr, txtPodg.Text, txtGr.Text, _
         txtAsort.Text, txtOblast.Text, txtStatusArt.Text.Trim)

    End Sub

    ''' <summary>
    ''' Editing either end of the first range unticks chSite, which puts that range back into the
    ''' filter for IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False

    End Sub

    ''' <summary>
    ''' The same rule applies to the second range and chSite_Kr.
    ''' </summary>
    Private Sub txtOd_Kr_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd_Kr.ValueChanged, txtDo_Kr.ValueChanged
        chSite_Kr.Checked = False

    End Sub
End Class
