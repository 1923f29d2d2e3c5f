''' <summary>
''' A data-entry form derived from MaskOpst that edits one BazaBrand object. The constructor passes
''' the object to the base, keeps it in MoiBrand, and then builds the Kluc key field from that
''' object and the four navigation buttons. NacrtajEkran lays out every field in one group box.
''' Values travel to the screen through MoiBrand_DodeliOdObj, which runs on the object's DodeliOdObj
''' event and from OdPocetok after Odnovo. They travel back through each control's Validated
''' handler, so an edit reaches MoiBrand only once its control has validated.
''' </summary>
Public Class MaskBrand
    Inherits WTrgP.MaskOpst

    Private WithEvents MoiBrand As BazaBrand
    ''' <summary>
    ''' Read and trimmed once, when the form is created. A later change to TekParam.KojaFirma does
    ''' not affect the layout of a form that already exists.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim

#Region "Objekti na maska         " 'FFFFFFFFFFFFFFFFFFFF

    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider

    Dim WithEvents txtIme As New StrTextBox(30, , , GreskaProv)
    Dim lblSifra As New Label        '=1=
    Dim lblIme As New Label    '=2=
    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim lblZbBrand, lblImeZbBrand As New Label
    Dim WithEvents lstZbBrand As New OpstTugaComboBox("DrgPodel1", True)
    Dim lblMinSuma As New Label
    Dim WithEvents txtMinSuma As New NumTextBox("0+")
    Dim lblUces As New Label
    Private WithEvents txtUces As New NumTextBox("0+")

#End Region

#Region "Konstruktor za MaskBrand "
    Public Sub New(ByVal LokObj As BazaBrand, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MoiBrand = LokObj
        ' Set before the Kluc is built, so the object already carries this flag when the key field
        ' attaches to it.
        MoiBrand.ImeTugaSifra = True
        ' Built here rather than at its declaration, because it needs MoiBrand and the navigation
        ' buttons, which are ready only after MyBase.New and InitializeComponent.
        txtSifra = New Kluc("DrgPodel", 5, MoiBrand, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
#End Region

#Region "Nacrtaj Ekran          " '  &&&&&&&&&&&&&&&&&&&&&&&&&&&&

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-brand", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 4, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ' The label text comes from AltIm.NajdiOpcImeMaska instead of a fixed key, unlike the
        ' other fields.
        DodPole(AltIm.NajdiOpcImeMaska("zbbrand"), 20, lblZbBrand, lstZbBrand)

        ' An exact, case-sensitive match against the trimmed parameter. When it fails, txtMinSuma
        ' and txtUces are not placed on the form, but MoiBrand_DodeliOdObj still writes values
        ' into them.
        If KojaFirma = "WELBEVIO" Then
            DodPole("p-minsuma", 5, lblMinSuma, txtMinSuma)
            DodPole("mp-Uces", 5, lblUces, txtUces)
        End If

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        txtIme.Font = New System.Drawing.Font(TekProm.fontTekNum, txtIme.Font.Size)
        ' Takes its size from txtIme, so the combo box and the name box render at the same size.
        lstZbBrand.Font = New System.Drawing.Font(TekProm.fontTekNum, txtIme.Font.Size)
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiBrand.Odnovo()
        Call MoiBrand_DodeliOdObj()
        ' ActiveControl accepts only a visible, enabled control, so the check stops the focus
        ' change from throwing when the key field is hidden or locked.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
#End Region

    Private Sub MoiBrand_DodeliOdObj() Handles MoiBrand.DodeliOdObj
        With MoiBrand
            txtSifra.Text = CStr(.Sifra_Brand)
            txtIme.Text = .ImeBrend
            lstZbBrand.NajdiPrikazi(.Sif_Zbiren, .ImeZbBrand)
            txtMinSuma.Text = .MinSuma
            txtUces.Text = .Uces
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiBrand.ImeBrend = txtIme.Text
    End Sub

    Private Sub lstZbBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstZbBrand.Validated
        ' Trimmed, so padding around the selected code is not stored in Sif_Zbiren.
        MoiBrand.Sif_Zbiren = lstZbBrand.SelektiranaSifra().Trim()
    End Sub

    Private Sub txtMinSuma_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinSuma.Validated
        MoiBrand.MinSuma = txtMinSuma.Text
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MoiBrand.Uces = txtUces.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-podgr", "a-grupi", "a-drgpodel", "a-drgpodel1"}
        ' When DM5 is "D", the four-entry default is replaced as a whole by a ten-entry list, in
        ' which "-" appears twice.
        If TekParam.DM5 = "D" Then
            DefMeniLevo = New String() {"a-podgr", "a-grupi", "a-podoblast", "a-oblast", "a-asortiman", "-", "a-drgpodel", "a-drgpodel1", "-", "a-layoutunit"}
        End If
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 325
    End Function

End Class
