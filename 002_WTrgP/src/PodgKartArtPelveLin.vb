''' <summary>
''' A report-parameter form for the KartArtPelveLin report. NacrtajEkran lays out the input fields,
''' and DrugoLoad fills in default values and wires the privilege filter onto the article field.
''' IzvrsiPrikaz reads the fields and passes their text to IzvMater.KartArtPelveLin. Validation
''' handlers keep the org unit and org group fields mutually exclusive. They also reload the object
''' list whenever the partner code changes.
''' </summary>
Public Class PodgKartArtPelveLin

    '********** Komponentite *****************
    Private GreskaProv As ErrorProvider = New ErrorProvider
    Private cPrivFilt As PrivFilt
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Unlike the org unit field, the group field gets no error provider (Nothing) and an extra
    ''' True argument.
    ''' </summary>
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblArt, lblImeArt As New Label
    Private WithEvents txtArt As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblKomint, lblImeKomint As New Label
    Private WithEvents txtKomint As TugaSifra = New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents lstObj As OpstSifComboBox = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    ''' <summary>
    ''' Partner code whose objects were last loaded into lstObj, so validation reloads the list only
    ''' when the code actually changes.
    ''' </summary>
    Private bBeseKom As String
    Private lblOd, lblDo As New Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private WithEvents chDanok As OpstCheckBox = New OpstCheckBox
    Private WithEvents chDokCena As OpstCheckBox = New OpstCheckBox
    Private grboxKojIzv, grboxCh As New GroupBox

    Private lblSifBoja As New Label
    Private lblImeBoja As New Label
    Public WithEvents txtSifBoja As TugaSifra = New TugaSifra("Boja", 4, lblImeBoja, GreskaProv)

    Private lblSifVel As New Label
    Private lblImeVel As New Label
    Private WithEvents txtSifVel As TugaSifra = New TugaSifra("Velicina", 3, lblImeVel, Nothing)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The internal name is prefixed with ImeNaUserot, so each user gets a separate name.
        Return ImeNaUserot & "KartArtPelveLin"
    End Function

    ''' <summary>
    ''' Fields appear on the left panel in the order the DodPole calls run; the right panel gets no
    ''' fields before DefContainer.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)


        DodPoleOpisMe("p-art", 10, lblArt, txtArt, lblImeArt, 10)


        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits on the same row to the right of txtOd and shares the lblOd caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe("boja", 5, lblSifBoja, txtSifBoja, lblImeBoja, 30)

        DodPoleOpisMe("m-velicina", 5, lblSifVel, txtSifVel, lblImeVel, 30)


        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)

        ZavrsiNovBezGroup()

        '***********************************
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    '*************************************************
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        ' Assigning txtOd.Value raises ValueChanged, and txtOd_ValueChanged then leaves chSite
        ' unchecked, so the date range is active by default.
        txtOd.Value = PrvDatumGod(Now)
        chDanok.CheckState = CheckState.Checked
        chDokCena.CheckState = CheckState.Checked
        ' Priority order: an enforced org unit also locks both org fields read-only; otherwise the
        ' default org unit is used, then the default group, and otherwise "1".
        If OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If

        txtArt.VoForma = Me
        IminjataPostavi()
        ' Runs after txtArt.VoForma is set, so the article field holds its form and privilege
        ' filter before the user looks anything up.
        PostaviPrivFilt()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKomint.Name = "tKomint"
        txtArt.Name = "tArt"
        chDokCena.Name = "cDokCena"
        txtSifBoja.Name = "tSifBoja"
        txtSifVel.Name = "tSifVel"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtArt
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Dat1, Dat2 As String
        Dim Gres As Greski
        Dim DanokVidliv As DaNe = DaNe.Da
        Dim DokCena As DaNe = DaNe.Da
        Dim NemaPodatoci As DaNe = DaNe.Ne

        ' When a default brand is configured and the article loads, the report is skipped unless
        ' the article's DrgPodel matches that brand. If the article cannot be loaded, the report
        ' still runs.
        If TekParam.DefSifBrand <> "" Then
            Dim banter As New BazaArtikl
            If banter.Podigni(txtArt.Text, PodigniOpcii.Postoecki, Gres) Then
                If banter.DrgPodel <> TekParam.DefSifBrand Then Exit Sub
            End If
        End If
        Dim Objekt As String = ""
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then Objekt = lstObj.SelektiranaSifra
        If Not chDanok.Checked Then DanokVidliv = DaNe.Ne
        If Not chDokCena.Checked Then DokCena = DaNe.Ne

        ' With chSite checked, Dat1 and Dat2 stay Nothing, so the report receives no date bounds.
        If Not chSite.Checked Then
            Dat1 = Convert.ToString(txtOd.Value)
            Dat2 = Convert.ToString(txtDo.Value)
        End If

        ' KadeIzv comes from the base form, and every other argument is the raw text of a field.
        IzvMater.KartArtPelveLin(KadeIzv, txtArt.Text, txtOrgEd.Text, txtGOrgEd.Text, Dat1, Dat2, txtKomint.Text, txtSifBoja.Text, txtSifVel.Text)

    End Sub

    ''' <summary>
    ''' Editing either date clears the checkbox, so the typed range is the one used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Entering an org unit clears the group; the next handler does the reverse, so at most one
        ' of the two is filled after validation.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim TekstKom As String = txtKomint.Text.Trim
        ' Example: bBeseKom "" and the user types "123" gives a cleared list, objects for "123"
        ' loaded, and bBeseKom set to "123". Emptying the field later clears the list and resets
        ' bBeseKom to "".
        If bBeseKom <> TekstKom Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If TekstKom <> "" Then
                UnvKomObj.KomObjZemi(TekstKom, lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' The first entry is an empty string; the rest are menu resource keys.
        Dim PocMeniLevo() As String = {"", "a-pregorg", "a-pregart", "a-tekzal", "a-sostart", _
            "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}
        Return PocMeniLevo
    End Function

    Private Sub PostaviPrivFilt()
        txtArt.PrivFiltIme = PrivFilt.IminjaPrivil.Artikl
        cPrivFilt = New PrivFilt
        ' Privileges are resolved for this form and AktMoznost before the filter object is
        ' attached to the article field.
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
        txtArt.PrivFiltObjekt = cPrivFilt
    End Sub

End Class
