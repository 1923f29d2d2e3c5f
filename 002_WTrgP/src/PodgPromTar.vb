' Parameter form for a report: NacrtajEkran lays out a left and a right panel through the base
' class's builder calls, and DrugoLoad fills captions and defaults. The Validated and
' CheckedChanged handlers keep the three sources of unit codes (txtOrgEd, txtGOrgEd, lstOrgEd)
' mutually exclusive and show or hide the dependent check boxes. When the report runs,
' IzvrsiPrikaz reads the controls into local arguments and calls IzvMater.PromTar or
' IzvMater.PromTarPoOrgEd, or, with chStrana checked, calls PromTar once per unit code.
' IzvrsiPrikaz relies on the item order set in PopolniListi and on txtKniga being upper-cased by
' its Validated handler.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Public Class PodgPromTar

    Dim sVlIzl As String

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        MyBase.OpstiPodatociForma("a-promtar", 550, TekProm.fontTekNum, 9, 880)

        MyBase.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The base builder places controls in call order: each NovGroup or NovBezGroup is closed
        ' by its matching Zavrsi call before the next one opens, and DefContainer finishes the
        ' layout once both panels are filled.
        MyBase.NovContainer(pnlLev)

        MyBase.NovBezGroup()
        ' The Opis variants place a third label beside the edit box, which DrugoLoad or the base
        ' class fills with a description.
        MyBase.DodPoleOpisMe("meni-prom_tar", 2, lblKniga, txtKniga, lblOpisKniga, 15)
        MyBase.ZavrsiNovBezGroup()

        MyBase.NovGroup(grboxOrg, pnlLev, "prazen")

        MyBase.DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        MyBase.DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ' lstOrgEd is the third source of unit codes; IzvrsiPrikaz reads its checked items only
        ' when txtOrgEd and txtGOrgEd are both empty.
        MyBase.DodPole("p-OE", 15, lblLstOE, lstOrgEd)

        MyBase.NadoluTekMe(1.6)

        MyBase.DodPole("prazen", 18, lblStrana, chStrana)

        MyBase.DodPole("prazen", 18, lblGrpPoOrgEd, chGrpPoOrgEd)

        MyBase.ZavrsiGroup(400)

        MyBase.NovBezGroup()

        MyBase.DodPoleMe("m-datdok", 8, lblOd, txtOd)

        ' Reuses lblOd, so txtDo has no label of its own and forms the upper end of the range that
        ' txtOd starts.
        MyBase.DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        ' lblch is moved level with chSite in DrugoLoad, once the caption is set.
        MyBase.DodPoleMe("prazen", 10, lblch, chSite)

        MyBase.DodPoleMe("prazen", 15, lblstavki, chStavki)

        MyBase.DodPoleMe("prazen", 15, lblPromCeni, chPromCeni)

        MyBase.DodPoleMe("prazen", 19, lblSubRPod1, chSubRPod1)

        ' lstPodr gets its two items in PopolniListi, not here.
        MyBase.DodPoleMe("p-podr", 14, lblPodr, lstPodr)

        MyBase.ZavrsiNovBezGroup()

        MyBase.NovContainer(pnlDesen)

        MyBase.NovGroup(grboxPodr, "prazen")

        MyBase.DodPoleOpis("p-TD", 6, lblSifDok, txtSifDok, lblImeSifDok, 10)

        MyBase.DodPoleOpis("p-TN", 5, lblSifNal, txtSifNal, lblImeNal, 10)

        MyBase.DodPole("prazen", 15, lblKTipNal, chKTipNal)

        MyBase.DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)

        MyBase.DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)

        MyBase.DodPole("prazen", 10, lblch1, chSite1)

        MyBase.DodPole("prazen", 10, lblPoDatum, chPoDatum)

        MyBase.ZavrsiGroup(400)

        MyBase.DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()


        ActiveControl = txtKniga
        lblOpisKniga.Text = resTek.GetStrRob("p-lblVI")
        chSite.Text = resTek.GetStrRob("p-check")
        ' Each empty label is given its check box's Top so the two stay on one line.
        lblch.Top = chSite.Top

        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top


        ' chSite1 is checked only after both start dates are set, because setting a date can raise
        ' ValueChanged, whose handler unchecks the matching check box.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked

        chPromCeni.Text = resTek.GetStrRob("meni-promcena")
        chPromCeni.CheckState = CheckState.Checked

        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")


        chPoDatum.Text = resTek.GetStrRob("p-po_dat")

        chSubRPod1.Text = resTek.GetStrRob("p-podzb_pod1")
        ' chSubRPod1 starts hidden; txtKniga_Validated and chGrpPoOrgEd_CheckedChanged decide
        ' later whether it is shown.
        chSubRPod1.Visible = False


        chPoDatum.CheckState = CheckState.Checked

        ' Falls back to unit "1" when no default unit is configured.
        If TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        Else
            txtOrgEd.Text = "1"
        End If
        ' A non-empty restriction overrides the default and locks both code fields, so the user
        ' can choose only the configured unit.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        End If

        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60

        chStrana.Text = resTek.GetStrRob("p-strana")
        lstPodr.Height += 5

        chKTipNal.Text = resTek.GetStrRob("p-kontra")
        ' chKTipNal is shown only once txtSifNal has a value, by txtSifNal_Validated.
        chKTipNal.Visible = False

        chGrpPoOrgEd.Text = resTek.GetStrRob("p-grppo_orged")

        Call PopolniListi()
    End Sub

    Private Sub PopolniListi()
        '13.12.2012
        Dim varp As ArrayList = New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With varp
            ' The order matters: IzvrsiPrikaz maps SelectedIndex 1, the second item, to
            ' Podreduvanje.PoDatDok. Both items carry the same value, so the index is read rather
            ' than the value.
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))

        End With
        With lstPodr
            .DataSource = varp
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub


    Protected Overrides Sub NaknPoPotv()

        ActiveControl = txtKniga

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim VlezIzlPromTar As VlezIzlez
        Dim PoPodredba As Podreduvanje

        Dim DanokEvidNaVl As DaNe
        Dim PoDatumForma As DaNe
        Dim SubR1 As DaNe
        Dim ChToCak As DaNe
        Dim PromCeni As DaNe
        Dim GrPoOrgEd As DaNe

        Dim DatDokO As String
        Dim DatDokD As String

        Dim DatNalO As String
        Dim DatNalD As String

        Dim OrgEd As String
        Dim NizaOrgEd As String

        Dim BGO As BazaGrOrg
        Dim Gr As Greski
        Dim BGO1 As BazaGrOrg
        Dim Gr1 As Greski

        Dim i As Integer

        Dim z As String()

        ' Defaults before the controls are read. DanokEvidNaVl is set to Da here and again below,
        ' and is never set to Ne.
        PromCeni = DaNe.Da
        GrPoOrgEd = DaNe.Da
        DanokEvidNaVl = DaNe.Da
        PoDatumForma = DaNe.Ne
        VlezIzlPromTar = VlezIzlez.Izlez
        SubR1 = DaNe.Ne

        OrgEd = ""
        NizaOrgEd = ""
        ChToCak = DaNe.Ne
        PoPodredba = Podreduvanje.Nema


        ' Index 0 or no selection keeps Podreduvanje.Nema.
        If lstPodr.SelectedIndex = 1 Then
            PoPodredba = Podreduvanje.PoDatDok
        End If

        ' Priority is txtOrgEd, then the group in txtGOrgEd, then the checked list items. Here a
        ' single code goes to OrgEd and a list goes to NizaOrgEd. For example, txtOrgEd "5" gives
        ' OrgEd "5" and NizaOrgEd empty.
        If chStrana.Checked = False Then
            If (txtOrgEd.Text.Trim <> "") Then
                OrgEd = txtOrgEd.Text.Trim
                NizaOrgEd = ""

            ElseIf ((txtGOrgEd.Text.Trim <> "") And (txtOrgEd.Text.Trim = "")) Then
                BGO = New BazaGrOrg
                ' If Podigni returns False, NizaOrgEd stays empty; the error object it fills is
                ' not read.
                If (BGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Gr)) Then
                    NizaOrgEd = BGO.DajNizaOrgEd
                End If
                BGO = Nothing
                OrgEd = ""
            Else
                OrgEd = ""
                NizaOrgEd = lstOrgEd.DajCekirani
            End If
        Else

            ' When chStrana is checked, even a single code goes into NizaOrgEd, so the per-code
            ' loop below handles every case the same way.
            If (txtOrgEd.Text.Trim <> "") Then
                NizaOrgEd = txtOrgEd.Text.Trim

            ElseIf ((txtGOrgEd.Text.Trim <> "") And (txtOrgEd.Text.Trim = "")) Then
                BGO1 = New BazaGrOrg

                If (BGO1.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Gr1)) Then
                    NizaOrgEd = BGO1.DajNizaOrgEd
                End If
                BGO1 = Nothing

            Else
                NizaOrgEd = lstOrgEd.DajCekirani
            End If

            ' For example, "1,3,7" gives z = {"1","3","7"}. An empty string gives one empty
            ' element, so the loop still makes one call.
            z = Split(NizaOrgEd, ",")

        End If

        ' 07.05.13
        If chSite.Checked = False Then

            ' When chSite is checked, these dates stay Nothing and are passed that way; the same
            ' holds for the posting dates with chSite1.
            DatDokO = Convert.ToString(txtOd.Value)
            DatDokD = Convert.ToString(txtDo.Value)
        End If

        If chSite1.Checked = False Then

            DatNalO = Convert.ToString(txtDatNalOd.Value)
            DatNalD = Convert.ToString(txtDatNalDo.Value)

        End If

        If chPromCeni.Checked = False Then

            PromCeni = DaNe.Ne
        End If

        ' GrPoOrgEd follows chStavki. chGrpPoOrgEd only chooses which IzvMater method is called.
        If chStavki.Checked = False Then

            GrPoOrgEd = DaNe.Ne
        End If

        If chPoDatum.Checked = True Then
            PoDatumForma = DaNe.Da
        End If

        If chSubRPod1.Checked = True Then
            SubR1 = DaNe.Da
        End If
        If chKTipNal.Checked = True Then
            ChToCak = DaNe.Da
        End If

        DanokEvidNaVl = DaNe.Da
        ' Only "V", ignoring surrounding spaces, selects the input ledger; any other value gives
        ' output. The Validated handler upper-cases the field first.
        If txtKniga.Text.Trim = "V" Then
            VlezIzlPromTar = VlezIzlez.Vlez
        End If

        If chStrana.Checked = False Then

            If chGrpPoOrgEd.Checked = True Then
                ' PromTarPoOrgEd takes its arguments in a different order from PromTar and
                ' receives neither SubR1 nor PoPodredba.
                IzvMater.PromTarPoOrgEd(KadeIzv, VlezIzlPromTar, DatDokO, DatDokD, DatNalO, DatNalD, txtSifDok.Text, DanokEvidNaVl, PoDatumForma, OrgEd, NizaOrgEd, txtSifNal.Text, ChToCak, GrPoOrgEd, PromCeni)

            Else
                IzvMater.PromTar(KadeIzv, VlezIzlPromTar, DatDokO, DatDokD, DatNalO, DatNalD, txtSifDok.Text, PromCeni, GrPoOrgEd, DanokEvidNaVl, PoDatumForma, SubR1, OrgEd, NizaOrgEd, txtSifNal.Text, PoPodredba, ChToCak)

            End If

        Else
            ' One report call per code, with that code as OrgEd and an empty list. For example,
            ' three codes give three PromTar calls.
            For i = 0 To UBound(z)
                IzvMater.PromTar(KadeIzv, VlezIzlPromTar, DatDokO, DatDokD, DatNalO, DatNalD, txtSifDok.Text, PromCeni, GrPoOrgEd, DanokEvidNaVl, PoDatumForma, SubR1, z(i), "", txtSifNal.Text, PoPodredba, ChToCak)
            Next

        End If



    End Sub

    ''' <summary>
    ''' Editing either document date unchecks chSite, so IzvrsiPrikaz uses the edited range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked

    End Sub
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked

    End Sub

    Private Sub txtKniga_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKniga.Validated
        ' Upper-casing here lets IzvrsiPrikaz and chGrpPoOrgEd_CheckedChanged compare against "V"
        ' only.
        txtKniga.Text = UCase(txtKniga.Text)
        If (txtKniga.Text.Trim = "V") Then

            chDanok.Visible = True
            chPoDatum.Visible = True
            chPromCeni.Visible = True
            chSubRPod1.Checked = False
            chSubRPod1.Visible = False

        Else

            chDanok.Visible = False
            chPoDatum.Visible = False
            ' Unchecking raises chPromCeni_CheckStateChanged, which also hides chDanok and
            ' chPoDatum. chPoDatum is only hidden, so its checked state still sets PoDatumForma.
            chPromCeni.Checked = False
            chPromCeni.Visible = False
            chSubRPod1.Visible = True

        End If
        PrikaziCistoNaslov()

    End Sub

    Private Sub chPromCeni_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPromCeni.CheckStateChanged
        ' CheckState 0 is Unchecked; Indeterminate counts as checked and shows both boxes.
        If chPromCeni.CheckState = 0 Then
            chDanok.Visible = False

            chPoDatum.Visible = False
        Else
            chDanok.Visible = True
            chPoDatum.Visible = True

        End If


    End Sub

    ''' <summary>
    ''' Entering a unit code clears the group and the list selection, which matches the priority
    ''' order in IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()

        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()

        End If

    End Sub

    ''' <summary>
    ''' Checking list items clears both code fields, unless the unit is locked by the restriction
    ''' set in DrugoLoad.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True AndAlso Zemi.OgraniciSamoNaOrgedIzv = "" Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""

        End If

    End Sub

    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        If txtSifNal.Text <> "" Then
            chKTipNal.Visible = True
        Else

            chKTipNal.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' chStrana and chGrpPoOrgEd exclude each other, because IzvrsiPrikaz checks chStrana first and
    ''' would ignore chGrpPoOrgEd.
    ''' </summary>
    Private Sub chStrana_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chStrana.CheckedChanged
        If chStrana.Checked = True Then
            chGrpPoOrgEd.Checked = False
        End If
    End Sub

    Private Sub chGrpPoOrgEd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chGrpPoOrgEd.CheckedChanged
        If chGrpPoOrgEd.Checked = True Then
            chStrana.Checked = False
            chSubRPod1.Checked = False
            chSubRPod1.Visible = False
        Else
            ' When grouping is turned off, chSubRPod1 returns only for a txtKniga value other than
            ' "V", as in txtKniga_Validated.
            chSubRPod1.Visible = (txtKniga.Text.Trim <> "V")
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Fixed array handed to the base class; its entries use the same key style as the form key
        ' passed to OpstiPodatociForma.
        Return New String() {"", "a-ispfakt", "a-kalk", "a-pregtipnal", "a-pregkomint", "a-pregart", "a-pregtipdok", "a-analmatdok"}
    End Function

End Class
