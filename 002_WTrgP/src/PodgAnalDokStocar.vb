' Collects the filters for a document analysis report and passes them to
' IzvMater.PreglAnalDokStocar. The filters are a date range, an organisational unit, a document
' type, a range of document numbers, a division, a cost centre, a direction and a presentation
' mode. The constructor creates every label and input before InitializeComponent. NacrtajEkran
' then lays them out through the inherited layout helpers, and DrugoLoad fills in captions,
' positions and defaults. IzvrsiPrikaz turns the radio choices into short code letters. The change
' handlers keep the output target (screen or preview) in step with the presentation mode.
Imports System.Windows.Forms
Imports WTrgP.ModPrv
Public Class PodgAnalDokStocar
    Inherits WTrgP.PodgOpst

    Private GreskaProv As ErrorProvider = New ErrorProvider()
    Private SKojIzv As String

    ''' <summary>
    ''' The controls are created here because the layout and validation code later uses these
    ''' fields. Each TugaSifra is handed its description label, so a looked-up name has somewhere to
    ''' appear.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.new("", AktMoznost, False)

        lblDatum_Od = New Label()
        lblDatum_Do = New Label()
        lblSifra_Oe = New Label()
        lblSifra_Div = New Label()
        lblSifra_TrosM = New Label()
        lblSifra_Rab = New Label()
        lblSifra_Mas = New Label()
        lblSif_Oper = New Label()
        lblImeOe = New Label()
        lblImeDiv = New Label()
        lblImeTrosM = New Label()
        lblImeRab = New Label()
        lblImeMas = New Label()
        lblImeOper = New Label()

        txtOrged = New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
        txtSifraDiv = New TugaSifra("Divizii", lblImeDiv, GreskaProv, True)
        txtSifraTrosM = New TugaSifra("TrosokMesto", lblImeTrosM, GreskaProv, True)

        lblOpisDok = New Label()
        lblSifDok = New Label()
        txtSifDok = New TugaSifra("TipDok", 6, lblOpisDok, Nothing)
        lblBrDok = New Label()
        txtBrDokOd = New OpstTextBox()
        txtBrDokDo = New OpstTextBox()
        txtDatumOd = New DatumTextBox()
        txtDatumDo = New DatumTextBox()
        lblch = New Label()
        chSite = New OpstCheckBox()
        grbox = New GroupBox()
        grboxPrik = New GroupBox()
        optSite = New OpstRadioButton()
        optVlez = New OpstRadioButton()
        optIzlez = New OpstRadioButton()
        optDetalno = New OpstRadioButton()
        optPoKategorii = New OpstRadioButton()
        optPoOrged = New OpstRadioButton()

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function


    ''' <summary>
    ''' The calls must stay in this order. Fields are added to the current container, and each group
    ''' of radio buttons has to be opened before its buttons are added and closed afterwards.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("m-oe", 3, lblSifra_Oe, txtOrged, lblImeOe, 20)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblOpisDok, 20)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, lblSifra_Div, txtSifraDiv, lblImeDiv, 10)
        DodPoleOpisMe("m-imetrosm", 6, lblSifra_TrosM, txtSifraTrosM, lblImeTrosM, 10)
        DodPoleMe("m-datod", 10, lblDatum_Od, txtDatumOd)
        DodPoleMe("p-DatumDo", 10, lblDatum_Do, txtDatumDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()
        NovGroupRadio(grbox, pnlLev, "p-VlIz")
        DodPoleRadio("prazen", optSite)
        DodPoleRadio("prazen", optVlez)
        DodPoleRadio("prazen", optIzlez)
        optSite.Checked = True
        ZavrsiGroupRadio(190)
        NovGroupRadio(grboxPrik, pnlLev, "m-prikazi")
        DodPoleRadio("prazen", optDetalno)
        DodPoleRadio("prazen", optPoKategorii)
        DodPoleRadio("prazen", optPoOrged)
        optSite.Checked = True
        ZavrsiGroupRadio(200)
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrged
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim site As Boolean = True
        Dim k_p_g As String
        Dim p_statistika As String
        Dim viziz As String = ""
        k_p_g = "G"
        p_statistika = "D"
        If optVlez.Checked Then
            viziz = "V"
        ElseIf optIzlez.Checked Then
            viziz = "I"
        End If

        ' site is always True here, so the first test is the same as asking whether optPoKategorii
        ' is checked. Example: if optPoOrged is checked, k_p_g becomes E and p_statistika becomes
        ' O.
        If optPoKategorii.Checked = site OrElse optPoOrged.Checked Then
            k_p_g = "E"
            p_statistika = "K"
            If optPoOrged.Checked Then p_statistika = "O"
        End If
        IzvMater.PreglAnalDokStocar(k_p_g, txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text, lblImeOe.Text, _
     txtSifraDiv.Text, lblImeDiv.Text, txtSifraTrosM.Text, lblImeTrosM.Text, chSite.Checked, viziz, p_statistika _
     , txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text)
    End Sub


    ''' <summary>
    ''' The radio groups are placed here, after layout. The direction group sits 30 pixels below the
    ''' check box, and the presentation group sits to its right at the same height. Detailed mode is
    ''' the default, and the start date is filled from PrvDatumGod(Now).
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrged
        chSite.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("site")

        optSite.Text = resTek.GetStrRob("site")

        optVlez.Text = resTek.GetStrRob("p-vlez")
        optIzlez.Text = resTek.GetStrRob("p-izlez")

        grbox.Top = chSite.Top + 30
        txtDatumOd.Value = PrvDatumGod(Now)
        btnEkran.Checked = True

        grboxPrik.Left = grbox.Left + grbox.Width
        grboxPrik.Top = grbox.Top
        optDetalno.Text = resTek.GetStrRob("p-detalno")
        optPoKategorii.Text = resTek.GetStrRob("p-po-kat")
        optPoOrged.Text = resTek.GetStrRob("p-po_orged")
        optDetalno.Checked = True
        With optPoOrged
            .Width = .Width + 20
        End With

    End Sub
    Public Property KojIzv() As String
        Get
            KojIzv = SKojIzv
        End Get
        Set(ByVal Value As String)
            SKojIzv = Value
        End Set
    End Property


    ''' <summary>
    ''' The detailed listing goes to the screen.
    ''' </summary>
    Private Sub optDetalno_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDetalno.CheckedChanged
        If optDetalno.Checked Then
            btnEkran.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The summary by category goes to preview output.
    ''' </summary>
    Private Sub optPoKategorii_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoKategorii.CheckedChanged
        If optPoKategorii.Checked Then
            btnPreview.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The summary by organisational unit also goes to preview output.
    ''' </summary>
    Private Sub optPoOrged_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoOrged.CheckedChanged
        If optPoOrged.Checked Then
            btnPreview.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' When only one bound of the document number range is filled in, it is copied to the other
    ''' bound. Example: From empty and To 120 becomes From 120 and To 120. This runs only when the
    ''' To box is validated.
    ''' </summary>
    Private Sub txtBrDokDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokDo.Validated
        If (txtBrDokOd.Text <> "" OrElse txtBrDokDo.Text <> "") Then
            If txtBrDokOd.Text = "" Then
                txtBrDokOd.Text = txtBrDokDo.Text
            ElseIf txtBrDokDo.Text = "" Then
                txtBrDokDo.Text = txtBrDokOd.Text
            End If
        End If
    End Sub


End Class
