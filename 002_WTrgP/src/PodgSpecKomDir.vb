''' <summary>
''' Collects the parameters for a partner specification report and passes them all to
''' IzvFin.SpecKomintDir. The report covers an analytic account, an organizational unit, a partner
''' code range, a document date range and an order date range. It also takes a checked list of
''' podelba5 categories, a report variant and a podelba4 switch. NacrtajEkran places the controls on
''' a left and a right panel, and DrugoLoad then fills defaults and lists. IzvrsiPrikaz reads the
''' controls and turns the selected variant into three DaNe flags. The date ValueChanged handlers
''' uncheck the matching "all" box, so any date edit makes that range count.
''' </summary>
Public Class PodgSpecKomDir

    'Master pateka
    Private Const m_MP As String = ""

    ''' <summary>
    ''' Shared with txtSifZa through its constructor. NacrtajEkran binds it to this form as its
    ''' container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblKto As New Label
    Private lblImeKto As New Label 'da se izvadi imeto na analitichkat
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing) 'sifra na analitichka konto
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label 'da se izvadi imeto na organizacionata edinica
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing) 'sifra na organizaciona edinica
    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Date boxes have no range restriction. They are declared WithEvents so the ValueChanged
    ''' handlers below can clear chSite and chSite1.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' While checked, the document date range is ignored and IzvrsiPrikaz leaves sod and sdo as
    ''' Nothing.
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Same rule as chSite, but for the order date pair txtDatNalOd and txtDatNalDo.
    ''' </summary>
    Private chSite1 As New OpstCheckBox
    Private lblch1 As New Label
    Private lblKojaSpec As New Label
    Private WithEvents lstKojaSpec As New OpstListBox
    Private lblSifZa As New Label
    Private lblImeSifZa As New Label
    ''' <summary>
    ''' Takes one character. IzvrsiPrikaz passes the raw text to the report, so the value typed here
    ''' reaches IzvFin unchanged.
    ''' </summary>
    Private WithEvents txtSifZa As New StrTextBox(1, "21", False, Me.GreskaProv) 'sluzi za KupuvacDobavuvac 1-Kupuvac, 2-Dobavuvac
    Private lblKPodel5 As New Label
    ''' <summary>
    ''' Its checked items are read as a single string by DajCekiraniPoNovo when the report runs.
    ''' </summary>
    Private WithEvents lstKPodel5 As New OpstChkListBox 'sifra na sifra za komint vo podelba5
    Private lblSifra As New Label
    Private lblSifraDo As New Label
    Private lblImeSifraOd As New Label
    Private lblImeSifraDo As New Label
    ''' <summary>
    ''' From and to ends of the partner code range. Both are sent as plain text, so an empty field
    ''' is passed as an empty string.
    ''' </summary>
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifraDo, Nothing)
    Private lblSamoKDrugo4 As New Label
    Private WithEvents chSamoKDrugo4 As New OpstCheckBox

#Region "NACRTAJ EKRAN"


    ''' <summary>
    ''' Hands the empty master path and the active option key to the base form before the designer
    ''' setup runs.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New(m_MP, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String

        ' Appends a fixed suffix to the current user's name, so the returned internal name differs
        ' for each user.
        Return modPrv.ImeNaUserot & "SpecKomDir"

    End Function

    Protected Overrides Function ImeIzvestaj() As String

        Return "SPECIFIKACIJA NA DOL@NICI (direkcija)"

    End Function



    ''' <summary>
    ''' Layout calls must keep their order: NovContainer, then NovBezGroup, then the fields, then
    ''' ZavrsiNovBezGroup for each panel, and DefContainer last. NadoluTekMe moves the current row
    ''' down by the given amount, and DodPoleMeDesnoTxt puts the second box of a range to the right
    ''' under the same label.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        'opsto
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Sredna)


        'levi panel
        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()


        Me.NadoluTekMe(0.1)
        Me.DodPoleOpisMe("p-kup_dob", 2, lblSifZa, txtSifZa, lblImeSifZa, 15)

        Me.DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        Me.DodPoleMe("m-datdok", 8, lblOd, txtOd)
        Me.DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        Me.DodPoleMe("prazen", 10, lblch, chSite)

        Me.DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' The caption comes from AltIm.NajdiOpcImeMaska rather than a fixed resource key.
        Me.DodPoleMe(AltIm.NajdiOpcImeMaska("podelba5"), 10, lblKPodel5, lstKPodel5)

        Me.NadoluTekMe(3.5)
        Me.DodPoleMe("p-prik", 15, lblKojaSpec, lstKojaSpec)




        Me.ZavrsiNovBezGroup()

        'Desen panel
        Me.NovContainer(Me.pnlDesen)
        Me.NovBezGroup()


        Me.NadoluTekMe(0.01)


        Me.DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        Me.DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)


        Me.DodPoleMe("prazen", 10, lblch1, chSite1)

        Me.DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        Me.DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        Me.DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        Me.DodPoleMe("prazen", 20, lblSamoKDrugo4, chSamoKDrugo4)
        Me.ZavrsiNovBezGroup()

        Me.DefContainer()

    End Sub

#End Region

#Region "LOAD"


    ''' <summary>
    ''' The date defaults are set before the two "all" boxes are checked. Setting txtOd.Value and
    ''' txtDatNalOd.Value fires ValueChanged, which unchecks those boxes, so reversing the order
    ''' would leave both ranges active.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtKto
        Me.txtSifZa.Text = "1"
        ' Mid keeps at most the first 22 characters of the resource text.
        Me.lblImeSifZa.Text = Mid(resTek.GetStrRob("p-lblTipKom"), 1, 22)
        Me.chSite.Text = resTek.GetStrRob("p-check")
        ' PrvDatumGod(Now) sets both "from" dates to the first date of the current year.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.Text = resTek.GetStrRob("p-check")
        chSite1.Checked = True
        Me.chSite.Checked = True

        Me.lstKojaSpec.Height += 5
        Me.PopolniKojaSpec()
        Me.lstKPodel5.Height = 150
        Me.lstKPodel5.Width = 200
        Me.lstKPodel5.PopolniLista("KDrugo5")

        ' Aligns the partner name label with the code label above it.
        Me.lblImeSifraOd.Left = Me.lblSifra.Left
        ' Strips the "#nekod#" marker from the podelba4 caption before it is used in the checkbox
        ' text.
        Dim tekstReplace As String = Replace(AltIm.NajdiOpcImeMaska("podelba4"), "#nekod#", "")
        Me.chSamoKDrugo4.Text = resTek.GetStrRob("p-i") & " " & tekstReplace
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtKto.Name = "tKto"
        Me.lstKojaSpec.Name = "olbKojaSpec"
        Me.txtSifZa.Name = "tSifZa"
        Me.txtSifraOd.Name = "tSifraOd"
        Me.txtSifraDo.Name = "tSifraDo"
        Me.chSamoKDrugo4.Name = "cSamoKDrugo4"
    End Sub

    ''' <summary>
    ''' Builds four entries that all carry an empty code. The chosen variant therefore can only be
    ''' told apart by SelectedIndex, which IzvrsiPrikaz relies on.
    ''' </summary>
    Private Sub PopolniKojaSpec()

        Dim ArrLst As New ArrayList

        Me.lstKojaSpec.Font = New Font(TekProm.fontTekNum, 9)


        ArrLst.Clear()

        With ArrLst
            .Add(New ArrListBox(resTek.GetStrRob("p-saldo_dolpob"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-tek_prom"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-bez_tekprom"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-prik_pocsaldo"), ""))
        End With

        With Me.lstKojaSpec
            .DataSource = ArrLst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
#End Region

    ''' <summary>
    ''' After confirmation, focus returns to the type code field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtSifZa
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.2)

    End Function

    ''' <summary>
    ''' Variant flags are (tip, sData, sIsto). Index 0 keeps the defaults (Da, Ne, Ne), index 1
    ''' gives (Da, Ne, Da), index 2 gives (Ne, Ne, Da) and index 3 gives (Da, Da, Ne). For example,
    ''' picking the fourth entry sends sData = Da.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim VoPrak As Boolean = True
        Dim sod, sdo, sDatDokOd, sDatDokDo As String
        Dim KupDob As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
        Dim strcheklista As String = Me.lstKPodel5.DajCekiraniPoNovo()
        Dim tip As DaNe
        Dim sData As DaNe

        tip = DaNe.Da
        Dim sIsto As DaNe, sSamoKDrugo4 As DaNe

        sData = DaNe.Ne
        sIsto = DaNe.Ne
        sSamoKDrugo4 = DaNe.Ne

        ' A date pair is read only when its "all" box is clear. Otherwise its strings stay Nothing
        ' and the report gets no limit for that range.
        If chSite.Checked = False Then
            sod = Convert.ToString(txtOd.Value)
            sdo = Convert.ToString(txtDo.Value)
        End If
        If chSite1.Checked = False Then
            sDatDokOd = Convert.ToString(txtDatNalOd.Value)
            sDatDokDo = Convert.ToString(txtDatNalDo.Value)
        End If

        'proverka ako ostane prazno vo prazno
        If chSite.Checked = False And chSite1.Checked = False Then
            Msg.Por("NeDatNalDatDok")
        End If

        If Me.txtSifZa.Text = "2" Then KupDob = KupuvacDobavuvac.Dobavuvac

        'dali e vo prav ili uslovno
        If lstKojaSpec.SelectedIndex = 1 Then
            tip = DaNe.Da
            sData = DaNe.Ne
            sIsto = DaNe.Da
        ElseIf lstKojaSpec.SelectedIndex = 2 Then
            tip = DaNe.Ne
            sData = DaNe.Ne
            sIsto = DaNe.Da
        ElseIf lstKojaSpec.SelectedIndex = 3 Then
            tip = DaNe.Da
            sData = DaNe.Da
            sIsto = DaNe.Ne
        End If

        ' VoPrak is always True, so this sets the flag exactly when the checkbox is checked.
        If Me.chSamoKDrugo4.Checked = VoPrak Then sSamoKDrugo4 = DaNe.Da


        IzvFin.SpecKomintDir(Me.KadeIzv, Me.txtSifraOd.Text, Me.txtSifraDo.Text, Me.txtKto.Text, sod, sdo, Me.txtOrgEd.Text, sDatDokOd, sDatDokDo, strcheklista, Me.txtSifZa.Text, tip, sData, sIsto, sSamoKDrugo4)
    End Sub

#Region "Event Handler-i"

    ''' <summary>
    ''' Any edit to a date end switches off the matching "all" box, so the typed range takes effect
    ''' without a separate click.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.Checked = False
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.Checked = False
    End Sub

#End Region

#Region "MENI"

    ''' <summary>
    ''' Returns ten menu keys with an empty first slot. The order of the array is the order the base
    ''' form receives them.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim s As String()
        Dim meni(9) As String

        meni(0) = ""
        meni(1) = "a-specifkup"
        meni(2) = "a-specifdob"
        meni(3) = "a-kartdob"
        meni(4) = "a-kartkup"
        meni(5) = "a-pregkomint"
        meni(6) = "a-analfindok"
        meni(7) = "h-F8p"
        meni(8) = "h-F11"
        meni(9) = "h-F12"

        s = meni

        Return s
    End Function

#End Region


End Class
