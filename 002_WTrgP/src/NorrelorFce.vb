''' <summary>
''' Shows one article's purchase price next to up to three fixed sale prices and an optional invoice
''' price, each paired with a margin percentage, and keeps each price and its margin in step. The
''' constructor stores the net purchase price and tax percent. NacrtajEkran builds the panel with
''' DodajPanelFce, whose visible rows depend on TekParam.CeniFixKolku and
''' TekParam.FakturnaSifrovnik. It then calls NapolniFce, which loads the article's prices and calls
''' FcePresm to fill the purchase price label and the margins. From then on, leaving a price box
''' recomputes its margin through FcePresmEdenRed, and leaving a margin box recomputes its price
''' through FcePresmEdenRed_Prod, both measured against the purchase price label. ZacuvajAkoTreba
''' writes the four price boxes back for the article.
''' </summary>
Public Class NorrelorFce
    Inherits NorrelorOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' "D" or "N": whether the purchase price and the margins are compared on a tax-inclusive
    ''' basis. It is fixed in the constructor and passed as the purchase-side flag to both margin
    ''' routines.
    ''' </summary>
    Private bFceSoDan As String

    Private WithEvents pnlFce As New System.Windows.Forms.Panel
    Private lblFceCena As New System.Windows.Forms.Label
    Private lblFceMarza As New System.Windows.Forms.Label
    Private lblFceCenaNab As New System.Windows.Forms.Label
    Private lblFceCenaNabVredn As New System.Windows.Forms.Label
    Private lblFceCena1 As New System.Windows.Forms.Label
    Private WithEvents txtFceCena1 As New NumTextBox
    Private WithEvents txtFceMarza1 As New NumTextBox
    Private lblFceCena2 As New System.Windows.Forms.Label
    Private WithEvents txtFceCena2 As New NumTextBox
    Private WithEvents txtFceMarza2 As New NumTextBox
    Private lblFceCena3 As New System.Windows.Forms.Label
    Private WithEvents txtFceCena3 As New NumTextBox
    Private WithEvents txtFceMarza3 As New NumTextBox
    Private lblFceCenaFak As New System.Windows.Forms.Label
    Private WithEvents txtFceCenaFak As New NumTextBox
    Private WithEvents txtFceMarzaFak As New NumTextBox
    Private WithEvents btnShowArt As New System.Windows.Forms.Button
    Private resMat As ResN
    Private bSifArt As String
    Private bBeseGotCena As Decimal              'Gotovinska
    Private bBeseDogCena As Decimal             'Cena dogovorna
    Private bBeseMalCena As Decimal            'Cena malopro
    Private bBeseFakturna As Decimal
    ''' <summary>
    ''' Net purchase price as received. Tax is added only in FcePresm, and only when bFceSoDan is
    ''' "D".
    ''' </summary>
    Private bVleznaCena As Decimal
    Private bDanDokCena As String
    ''' <summary>
    ''' Tax percent used for every basis conversion: 18 means multiply or divide by 1.18.
    ''' </summary>
    Private bProcOsn As Decimal

    Public Sub New(ByVal wresMat As ResN, ByVal wSifArt As String, _
                   ByVal wVleznaCena As Decimal, ByVal wDanDokCena As String, _
                   ByVal wProcOsn As Decimal)

        MyBase.New("", "")
        InitializeComponent()
        bSifArt = wSifArt
        resMat = wresMat
        bVleznaCena = wVleznaCena
        bDanDokCena = wDanDokCena
        bProcOsn = wProcOsn

        ' Defaults to tax-inclusive. It switches to "N" only when a first price row exists and
        ' that price is kept without tax, so the purchase price is shown on the same basis as
        ' price 1.
        bFceSoDan = "D"
        If TekParam.CeniFixKolku > 0 Then
            If TekParam.Cena1SoDanok = "N" Then bFceSoDan = "N"
        End If

    End Sub


    Protected Overrides Function ImeIzvestaj() As String
        Return "Kalkulacija na ceni"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 320, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)

        Dim KojaFontaOpisi As Integer = 12          'mal font
        ' A positive FontMatTocki overrides the 12-point size used for both row labels and value
        ' boxes.
        If TekParam.FontMatTocki > 0 Then KojaFontaOpisi = TekParam.FontMatTocki
        Dim KojMalFont As Integer = 9
        Dim KojFontOpisi As New System.Drawing.Font(TekProm.fontTek, KojaFontaOpisi)
        Dim KojFontNaslovi As New System.Drawing.Font(TekProm.fontTekNum, KojaFontaOpisi)
        ' The panel and its boxes must exist before NapolniFce writes into them and FcePresm reads
        ' the purchase price label back.
        DodajPanelFce(KojFontOpisi, KojFontNaslovi)
        Me.Controls.Add(pnlFce)
        NapolniFce()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevoNajgore()
    End Sub

    Private Sub NapolniFce()
        Dim Greski As Greski
        Dim KojBaza As New BazaArtikl
        ' If the article cannot be loaded, the boxes stay empty and FcePresm is skipped, so the
        ' purchase label and all margins stay blank.
        If KojBaza.Podigni(bSifArt, PodigniOpcii.Postoecki, Greski) Then

            bBeseDogCena = KojBaza.Dogcena
            bBeseMalCena = KojBaza.Malcena
            bBeseGotCena = KojBaza.Gotcena
            bBeseFakturna = KojBaza.Fakturna

            ' All four boxes are filled, even those for rows DodajPanelFce did not add.
            ' ZacuvajAkoTreba therefore writes back the loaded values, at two decimals, for hidden
            ' rows.
            txtFceCena1.Text = bBeseDogCena.ToString("0.00")
            txtFceCena2.Text = bBeseMalCena.ToString("0.00")
            txtFceCena3.Text = bBeseGotCena.ToString("0.00")
            txtFceCenaFak.Text = bBeseFakturna.ToString("0.00")

            FcePresm()
        End If

    End Sub

    Private Sub DodajPanelFce(ByVal KojFontOpisi As System.Drawing.Font, ByVal KojFontNaslovi As System.Drawing.Font)
        Dim CeniFixKolku As Integer = TekParam.CeniFixKolku
        Dim dPom, dNasl, dKoraka, dVrednW, dMarzaW, DvaNasl, dMarzaPoz As Integer
        ' Rows are stacked every dKoraka pixels from dPom. With the invoice row and three prices:
        ' header at 7, purchase at 30, invoice at 53, prices at 76, 99 and 122.
        dPom = 7            'VerPoz
        dKoraka = 23
        dVrednW = 95
        dMarzaW = 70
        Dim tabNabCena As Integer = 10
        dNasl = 17
        DvaNasl = 160
        dMarzaPoz = 280

        'Cena, Marza
        lblFceCena.Text = resMat.GetStrRob("fce-cena")
        lblFceCena.Location = New System.Drawing.Point(DvaNasl, dPom)
        lblFceCena.Font = KojFontNaslovi
        lblFceCena.AutoSize = True
        lblFceMarza.Text = resMat.GetStrRob("fce-marza")
        lblFceMarza.Location = New System.Drawing.Point(dMarzaPoz, dPom)
        lblFceMarza.Font = KojFontNaslovi
        lblFceMarza.AutoSize = True
        pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena, lblFceMarza})

        'Nabaven 
        dPom += dKoraka
        lblFceCenaNab.Text = "Nab.Cena"
        lblFceCenaNab.Location = New System.Drawing.Point(tabNabCena, dPom)
        lblFceCenaNab.Font = KojFontOpisi
        lblFceCenaNab.AutoSize = True
        lblFceCenaNabVredn.Location = New System.Drawing.Point(DvaNasl, dPom)
        lblFceCenaNabVredn.Font = KojFontNaslovi
        lblFceCenaNabVredn.Size = New System.Drawing.Size(dVrednW, dNasl)
        lblFceCenaNabVredn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        lblFceCenaNabVredn.BorderStyle = BorderStyle.FixedSingle
        pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCenaNab, lblFceCenaNabVredn})

        'Fakturna cena 
        dPom += dKoraka
        ' The invoice row sits directly under the purchase price. When it is shown, every sale
        ' price row moves down one step.
        If TekParam.FakturnaSifrovnik = "D" Then
            lblFceCenaFak.Text = "Fakturna"
            lblFceCenaFak.Location = New System.Drawing.Point(tabNabCena, dPom)
            lblFceCenaFak.Font = KojFontOpisi
            lblFceCenaFak.AutoSize = True

            txtFceCenaFak.Location = New System.Drawing.Point(DvaNasl, dPom)
            txtFceCenaFak.Font = KojFontNaslovi
            txtFceCenaFak.Size = New System.Drawing.Size(dVrednW, dNasl)
            txtFceCenaFak.PostaviFormat(2, 2, 100000000)
            txtFceMarzaFak.Location = New System.Drawing.Point(dMarzaPoz, dPom)
            txtFceMarzaFak.Font = KojFontNaslovi
            txtFceMarzaFak.Size = New System.Drawing.Size(dMarzaW, dNasl)
            txtFceMarzaFak.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCenaFak, txtFceCenaFak, txtFceMarzaFak})

            dPom += dKoraka
        End If

        'Prodajna cena 1  
        If CeniFixKolku > 0 Then
            lblFceCena1.Text = TekParam.CenaNaslov1             '"Produkt.1"
            lblFceCena1.Location = New System.Drawing.Point(tabNabCena, dPom)
            lblFceCena1.Font = KojFontOpisi
            lblFceCena1.AutoSize = True

            txtFceCena1.Location = New System.Drawing.Point(DvaNasl, dPom)
            txtFceCena1.Font = KojFontNaslovi
            txtFceCena1.Size = New System.Drawing.Size(dVrednW, dNasl)
            txtFceCena1.PostaviFormat(2, 2, 100000000)
            txtFceMarza1.Location = New System.Drawing.Point(dMarzaPoz, dPom)
            txtFceMarza1.Font = KojFontNaslovi
            txtFceMarza1.Size = New System.Drawing.Size(dMarzaW, dNasl)
            txtFceMarza1.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena1, txtFceCena1, txtFceMarza1})

            dPom += dKoraka
        End If

        'Prodajna cena 2        
        If CeniFixKolku > 1 Then
            lblFceCena2.Text = TekParam.CenaNaslov2                               '"Produkt.2"
            lblFceCena2.Location = New System.Drawing.Point(tabNabCena, dPom)
            lblFceCena2.Font = KojFontOpisi
            lblFceCena2.AutoSize = True

            txtFceCena2.Location = New System.Drawing.Point(DvaNasl, dPom)
            txtFceCena2.Font = KojFontNaslovi
            txtFceCena2.Size = New System.Drawing.Size(dVrednW, dNasl)
            txtFceCena2.PostaviFormat(2, 2, 100000000)
            txtFceMarza2.Location = New System.Drawing.Point(dMarzaPoz, dPom)
            txtFceMarza2.Font = KojFontNaslovi
            txtFceMarza2.Size = New System.Drawing.Size(dMarzaW, dNasl)
            txtFceMarza2.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena2, txtFceCena2, txtFceMarza2})

            dPom += dKoraka
        End If

        'Prodajna cena 3  
        If CeniFixKolku > 2 Then
            lblFceCena3.Text = TekParam.CenaNaslov3                                  '"Prodaj.3"
            lblFceCena3.Location = New System.Drawing.Point(tabNabCena, dPom)
            lblFceCena3.Font = KojFontOpisi
            lblFceCena3.AutoSize = True

            txtFceCena3.Location = New System.Drawing.Point(DvaNasl, dPom)
            txtFceCena3.Font = KojFontNaslovi
            txtFceCena3.Size = New System.Drawing.Size(dVrednW, dNasl)
            txtFceCena3.PostaviFormat(2, 2, 100000000)
            txtFceMarza3.Location = New System.Drawing.Point(dMarzaPoz, dPom)
            txtFceMarza3.Font = KojFontNaslovi
            txtFceMarza3.Size = New System.Drawing.Size(dMarzaW, dNasl)
            txtFceMarza3.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena3, txtFceCena3, txtFceMarza3})

            dPom += dKoraka
        End If

        ' This extra step leaves an empty row between the last price and the button.
        dPom += dKoraka
        'btnShowArt
        btnShowArt.Location = New System.Drawing.Point(DvaNasl, dPom)
        btnShowArt.Font = KojFontNaslovi
        btnShowArt.Size = New System.Drawing.Size(60, 30)
        btnShowArt.Text = "Artikl"
        btnShowArt.TabStop = False
        pnlFce.Controls.Add(btnShowArt)

        dPom += dKoraka

        'pnlFce
        pnlFce.Location = New System.Drawing.Point(10, 30)
        ' Height follows the rows actually added. In the full case above, dPom ends at 191, so the
        ' panel is 205 high.
        pnlFce.Size = New System.Drawing.Size(370, dPom + 14)
        pnlFce.BorderStyle = BorderStyle.FixedSingle

    End Sub

    Private Sub FcePresm()
        Dim bNabCena, bPosn As Decimal
        bNabCena = bVleznaCena
        bPosn = bProcOsn
        ' Example: purchase price 100 with tax 18 becomes 118 here.
        If bFceSoDan = "D" Then            'Formiraj ja vleznata cena soo dan.
            bNabCena = bNabCena * (1 + bPosn / 100)
        End If
        ' Rounded to two decimals for display. The Validated handlers reread this text, so later
        ' recalculations use the rounded figure, not bVleznaCena.
        lblFceCenaNabVredn.Text = Math.Round(bNabCena, 2, MidpointRounding.ToEven).ToString("0.00")
        ' Only the sale price rows get margins here. The invoice margin stays empty until one of
        ' its boxes is validated.
        If TekParam.CeniFixKolku > 0 Then
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, bNabCena, bPosn)
        End If
        If TekParam.CeniFixKolku > 1 Then
            FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, bNabCena, bPosn)
        End If
        If TekParam.CeniFixKolku > 2 Then
            FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, bNabCena, bPosn)
        End If
    End Sub

    Private Sub FcePresmEdenRed(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, _
                 ByVal txtProcMarzaFix As NumTextBox, ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal)
        ' With no purchase price, a margin is undefined, so the box is cleared instead of dividing
        ' by zero.
        If wNabCena = 0 Then
            txtProcMarzaFix.Text = ""
        Else
            Dim bProcMarza, bProdCena As Decimal
            bProdCena = Konv.TxtVoDec(txtProdCenaFix.Text)
            ' The sale price is moved onto the purchase price's tax basis before comparing.
            ' Example: price 118 with tax against a net purchase price, tax 18, gives 118 / 1.18 =
            ' 100.
            If wDanProdCena = "D" AndAlso wDanNab = "N" Then
                bProdCena = bProdCena / (1 + wPosn / 100)
            ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
                bProdCena = bProdCena * (1 + wPosn / 100)
            End If
            ' Margin is the percentage over the purchase price. Example: price 150 against
            ' purchase 118 gives 100 × (150 / 118 − 1) = 27.12.
            bProcMarza = Math.Round(100 * ((bProdCena / wNabCena) - 1), 2)
            txtProcMarzaFix.Text = bProcMarza.ToString("0.00")
        End If
    End Sub

    Private Sub FcePresmEdenRed_Prod(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, _
                                     ByVal txtProcMarzaFix As NumTextBox, ByVal wDanNab As String, _
                                     ByVal wNabCena As Decimal, ByVal wPosn As Decimal, ByVal wZaokr As Integer)
        ' Without a purchase price, nothing is changed and the existing price is kept.
        If wNabCena = 0 Then Exit Sub

        Dim bProcMarza, bProdCena As Decimal
        bProdCena = wNabCena
        bProcMarza = Konv.TxtVoDec(txtProcMarzaFix.Text)
        ' Inverse of the conversion in FcePresmEdenRed. The purchase price is put onto the sale
        ' price's tax basis first. Example: purchase 118 with tax for a net price, tax 18, gives
        ' 100.
        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            bProdCena = bProdCena * (1 + wPosn / 100)
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            bProdCena = bProdCena / (1 + wPosn / 100)
        End If
        ' Adds the margin and rounds to wZaokr decimals; Math.Round accepts only 0 to 28 here.
        ' Example: 100 with margin 25 gives 125. The text always shows two decimals, whatever
        ' wZaokr is.
        bProdCena = Math.Round((bProdCena * (1 + (bProcMarza / 100))), wZaokr, MidpointRounding.ToEven)
        txtProdCenaFix.Text = bProdCena.ToString("0.00")

    End Sub

    ''' <summary>
    ''' Each row's handlers pass that row's own tax flag and, for margins, its own rounding setting.
    ''' The purchase price is always read from the label.
    ''' </summary>
    Private Sub txtFceCena1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena1.Validated
        FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), bProcOsn)
    End Sub

    Private Sub txtFceMarza1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza1.Validated
        FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), _
                             bProcOsn, TekParam.Cena1Zaokr)
    End Sub

    Private Sub txtFceCena2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena2.Validated
        FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), bProcOsn)
    End Sub

    Private Sub txtFceMarza2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza2.Validated
        FcePresmEdenRed_Prod(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), _
                             bProcOsn, TekParam.Cena2Zaokr)
    End Sub

    Private Sub txtFceCena3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena3.Validated
        FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), bProcOsn)
    End Sub

    Private Sub txtFceMarza3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza3.Validated
        FcePresmEdenRed_Prod(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), _
                             bProcOsn, TekParam.Cena3Zaokr)
    End Sub

    Private Sub txtFceCenaFak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCenaFak.Validated
        ' The invoice row uses price 1's tax flag and rounding rather than settings of its own.
        FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), bProcOsn)
    End Sub

    Private Sub txtFceMarzaFak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarzaFak.Validated
        FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), _
                             bProcOsn, TekParam.Cena1Zaokr)
    End Sub

    Public Sub ZacuvajAkoTreba()
        ' All four boxes are passed, whatever rows are visible. Nothing here checks whether any
        ' value changed.
        UnvMater.ZacuvajFixCeni(bSifArt, Konv.TxtVoDec(txtFceCena1.Text), Konv.TxtVoDec(txtFceCena2.Text), _
                                Konv.TxtVoDec(txtFceCena3.Text), Konv.TxtVoDec(txtFceCenaFak.Text))

    End Sub

    Private Sub btnShowArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowArt.Click
        MeniAktSite.MeniAkt("a-katart")
    End Sub
End Class
