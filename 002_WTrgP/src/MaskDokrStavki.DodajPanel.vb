' Builds three panels of the form at run time and records which price the current item is expected
' to use. Each panel is a stack of caption/value rows, and settings from TekParam and bVoForma
' decide which rows appear. Each builder keeps a running vertical offset that starts at 7 and
' grows by a fixed step for every row it adds, so a skipped row leaves no gap. DodajPanelKoiCeni
' creates lblOpisMagCena with empty text, which PredvideniCeniStavi then fills in; the builder
' must therefore run first, or it would wipe that text. PrikDodPolinja copies fields of the
' current MojList row into display controls.
Partial Public Class MaskDokrStavki

    ''' <summary>
    ''' Lays out pnlSkol with a stock row that always appears, a second stock row that appears only
    ''' when OrgSpecZal2 is set, and the packaging row. Captions use KojFontOpisi and value boxes
    ''' use KojFontNaslovi. With both stock rows the offsets are 7, 30 and 53, ending at 76, so the
    ''' panel height is 86; without the second row they are 7 and 30, ending at 53, for a height of
    ''' 63.
    ''' </summary>
    Private Sub DodajPanelSkol(ByVal KojFontOpisi As System.Drawing.Font, ByVal KojFontNaslovi As System.Drawing.Font)
        Dim VtorPomest, Zgolemi, DolgZnac, WidthLbl, Vis As Integer
        Dim LebelX, KontrX As Integer

        VtorPomest = 7 'Pomestuvanje "Broj" i "Komercijalno pakuvanje"
        Zgolemi = 23
        WidthLbl = 95
        Vis = 17
        LebelX = 10
        KontrX = 50
        lblSkolZal1.Text = TekParam.OrgSpecZal1
        lblSkolZal1.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblSkolZal1.Font = KojFontOpisi
        lblSkolZal1.AutoSize = True
        ' Value boxes sit at x 50 with a fixed 95x17 size and right alignment, so the numbers in
        ' different rows line up on their right edge.
        lblSkolZalTek1.Location = New System.Drawing.Point(KontrX, VtorPomest) : lblSkolZalTek1.Font = KojFontNaslovi
        lblSkolZalTek1.Size = New System.Drawing.Size(WidthLbl, Vis)
        lblSkolZalTek1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        lblSkolZalTek1.BorderStyle = BorderStyle.FixedSingle
        pnlSkol.Controls.AddRange(New Control() {lblSkolZal1, lblSkolZalTek1})
        VtorPomest = VtorPomest + Zgolemi
        ' An empty OrgSpecZal2 skips the whole row and does not advance the offset, so "Pak" moves
        ' up into its place.
        If TekParam.OrgSpecZal2 <> "" Then
            lblSkolZal2.Text = TekParam.OrgSpecZal2
            lblSkolZal2.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblSkolZal2.Font = KojFontOpisi
            lblSkolZal2.AutoSize = True
            lblSkolZalTek2.Location = New System.Drawing.Point(KontrX, VtorPomest) : lblSkolZalTek2.Font = KojFontNaslovi
            lblSkolZalTek2.Size = New System.Drawing.Size(WidthLbl, Vis)
            lblSkolZalTek2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            lblSkolZalTek2.BorderStyle = BorderStyle.FixedSingle
            pnlSkol.Controls.AddRange(New Control() {lblSkolZal2, lblSkolZalTek2})
            VtorPomest = VtorPomest + Zgolemi
        End If
        lblKomercPak.Text = "Pak"
        lblKomercPak.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblKomercPak.Font = KojFontOpisi
        lblKomercPak.AutoSize = True
        lblKomercPakTek.Location = New System.Drawing.Point(KontrX, VtorPomest) : lblKomercPakTek.Font = KojFontNaslovi
        lblKomercPakTek.Size = New System.Drawing.Size(WidthLbl, Vis)
        lblKomercPakTek.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        ' The packaging value has no border, unlike the two stock values above it.
        lblKomercPakTek.BorderStyle = BorderStyle.None
        pnlSkol.Controls.AddRange(New Control() {lblKomercPak, lblKomercPakTek})
        VtorPomest = VtorPomest + Zgolemi
        pnlSkol.Location = New System.Drawing.Point(21, 120)
        ' The height is the final offset plus a 10-pixel bottom margin, so the border fits tightly
        ' around the rows that were actually added.
        pnlSkol.Size = New System.Drawing.Size(190, VtorPomest + 10)
        pnlSkol.BorderStyle = BorderStyle.FixedSingle
        ' The panel is fully built even when bSkolPrikazan hides it, so it can be shown later
        ' without rebuilding.
        pnlSkol.Visible = bSkolPrikazan
    End Sub

    ''' <summary>
    ''' Lays out pnlFce as a grid. A header row puts the price and margin captions over the columns
    ''' at x 160 and 280, and a purchase-price row shows a read-only value. Next come an editable
    ''' price box and margin box for each fixed price (up to three, per CeniFixKolku), then a
    ''' faktura row when FakturnaSifrovnik is "D". With CeniFixKolku 2 and no faktura row, the rows
    ''' start at 7, 30, 53 and 76, the offset ends at 99, and the height is 113.
    ''' </summary>
    Private Sub DodajPanelFce(ByVal KojFontOpisi As System.Drawing.Font, ByVal KojFontNaslovi As System.Drawing.Font)
        Dim VtorPomest, Zgolemi, DolgZnac, WidthLbl, Vis, LevoPole, VtoroPole As Integer
        Dim LebelX, KontrX As Integer
        Dim brCeni As Integer

        brCeni = TekParam.CeniFixKolku
        VtorPomest = 7 'Pomestuvanje "Broj" i "Komercijalno pakuvanje"
        Zgolemi = 23
        WidthLbl = 95
        DolgZnac = 17
        ' Vis here is the 70-pixel width of the margin boxes, while DolgZnac gives every row its
        ' 17-pixel height.
        Vis = 70
        LebelX = 10
        KontrX = 160
        LevoPole = 160
        VtoroPole = 280
        lblFceCena.Text = resMat.GetStrRob("fce-cena")
        lblFceCena.Location = New System.Drawing.Point(LevoPole, VtorPomest) : lblFceCena.Font = KojFontNaslovi
        lblFceCena.AutoSize = True
        lblFceMarza.Text = resMat.GetStrRob("fce-marza")
        lblFceMarza.Location = New System.Drawing.Point(VtoroPole, VtorPomest) : lblFceMarza.Font = KojFontNaslovi
        lblFceMarza.AutoSize = True
        pnlFce.Controls.AddRange(New Control() {lblFceCena, lblFceMarza})
        VtorPomest = VtorPomest + Zgolemi
        lblFceCenaNab.Text = TekParam.CenaNaslov0
        lblFceCenaNab.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblFceCenaNab.Font = KojFontOpisi
        lblFceCenaNab.AutoSize = True
        lblFceCenaNabVredn.Location = New System.Drawing.Point(KontrX, VtorPomest) : lblFceCenaNabVredn.Font = KojFontNaslovi
        lblFceCenaNabVredn.Size = New System.Drawing.Size(WidthLbl, DolgZnac)
        lblFceCenaNabVredn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        lblFceCenaNabVredn.BorderStyle = BorderStyle.FixedSingle
        pnlFce.Controls.AddRange(New Control() {lblFceCenaNab, lblFceCenaNabVredn})
        VtorPomest = VtorPomest + Zgolemi
        ' The thresholds are cumulative: a count of 0 shows no editable rows, and a count above 3
        ' still shows only three.
        If brCeni > 0 Then
            lblFceCena1.Text = TekParam.CenaNaslov1
            lblFceCena1.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblFceCena1.Font = KojFontOpisi
            lblFceCena1.AutoSize = True
            txtFceCena1.Location = New System.Drawing.Point(KontrX, VtorPomest) : txtFceCena1.Font = KojFontNaslovi
            txtFceCena1.Size = New System.Drawing.Size(WidthLbl, DolgZnac)
            txtFceCena1.PostaviFormat(2, 2, 100000000)
            txtFceMarza1.Location = New System.Drawing.Point(VtoroPole, VtorPomest) : txtFceMarza1.Font = KojFontNaslovi
            txtFceMarza1.Size = New System.Drawing.Size(Vis, DolgZnac)
            txtFceMarza1.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New Control() {lblFceCena1, txtFceCena1, txtFceMarza1})
            VtorPomest = VtorPomest + Zgolemi
        End If
        If brCeni > 1 Then
            lblFceCena2.Text = TekParam.CenaNaslov2
            lblFceCena2.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblFceCena2.Font = KojFontOpisi
            lblFceCena2.AutoSize = True
            txtFceCena2.Location = New System.Drawing.Point(KontrX, VtorPomest) : txtFceCena2.Font = KojFontNaslovi
            txtFceCena2.Size = New System.Drawing.Size(WidthLbl, DolgZnac)
            txtFceCena2.PostaviFormat(2, 2, 100000000)
            txtFceMarza2.Location = New System.Drawing.Point(VtoroPole, VtorPomest) : txtFceMarza2.Font = KojFontNaslovi
            txtFceMarza2.Size = New System.Drawing.Size(Vis, DolgZnac)
            txtFceMarza2.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New Control() {lblFceCena2, txtFceCena2, txtFceMarza2})
            VtorPomest = VtorPomest + Zgolemi
        End If
        If brCeni > 2 Then
            lblFceCena3.Text = TekParam.CenaNaslov3
            lblFceCena3.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblFceCena3.Font = KojFontOpisi
            lblFceCena3.AutoSize = True
            txtFceCena3.Location = New System.Drawing.Point(KontrX, VtorPomest) : txtFceCena3.Font = KojFontNaslovi
            txtFceCena3.Size = New System.Drawing.Size(WidthLbl, DolgZnac)
            txtFceCena3.PostaviFormat(2, 2, 100000000)
            txtFceMarza3.Location = New System.Drawing.Point(VtoroPole, VtorPomest) : txtFceMarza3.Font = KojFontNaslovi
            txtFceMarza3.Size = New System.Drawing.Size(Vis, DolgZnac)
            txtFceMarza3.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New Control() {lblFceCena3, txtFceCena3, txtFceMarza3})
            VtorPomest = VtorPomest + Zgolemi
        End If
        ' Only an exact "D" adds the faktura row; it uses the same price and margin columns as the
        ' fixed-price rows.
        If TekParam.FakturnaSifrovnik = "D" Then
            lblFceCenaFak.Text = bVoForma.ImeCenaFakturna
            lblFceCenaFak.Location = New System.Drawing.Point(LebelX, VtorPomest) : lblFceCenaFak.Font = KojFontOpisi
            lblFceCenaFak.AutoSize = True
            txtFceCenaFak.Location = New System.Drawing.Point(KontrX, VtorPomest) : txtFceCenaFak.Font = KojFontNaslovi
            txtFceCenaFak.Size = New System.Drawing.Size(WidthLbl, DolgZnac)
            txtFceCenaFak.PostaviFormat(2, 2, 100000000)
            txtFceMarzaFak.Location = New System.Drawing.Point(VtoroPole, VtorPomest) : txtFceMarzaFak.Font = KojFontNaslovi
            txtFceMarzaFak.Size = New System.Drawing.Size(Vis, DolgZnac)
            txtFceMarzaFak.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New Control() {lblFceCenaFak, txtFceCenaFak, txtFceMarzaFak})
            VtorPomest = VtorPomest + Zgolemi
        End If
        pnlFce.Location = New System.Drawing.Point(401, 58)
        ' The height is the final offset plus 14, so the panel grows with each optional row.
        pnlFce.Size = New System.Drawing.Size(370, VtorPomest + 14)
        pnlFce.BorderStyle = BorderStyle.FixedSingle
        pnlFce.Visible = bFcePrikazan
    End Sub
    ''' <summary>
    ''' Fills pnlKoiCeni with two columns of choice buttons, each paired with a caption. The left
    ''' column holds fixed prices 1 to 3, followed by the lblOpisMagCena line. The right column
    ''' restarts at the top with price 0, then the optional special, catalogue-purchase and faktura
    ''' choices. Captions sit 4 pixels lower than their buttons and start at x 15 while buttons
    ''' start at x 3, and the right column adds 105 to both.
    ''' </summary>
    Private Sub DodajPanelKoiCeni(ByVal KojFont As System.Drawing.Font)
        Dim brColni, i As Integer
        Dim VtorPomest, Zgolemi, DolganZnac, KakvaVis, LevDonRed, LevDonKol As Integer
        Dim LevoPole, CenaFak, VtorPomLbl As Integer

        brColni = TekParam.CeniFixKolku
        VtorPomLbl = 7
        Zgolemi = 18 ' Pomestuvanje Skol.zaliha od Cena
        DolganZnac = 15
        LevoPole = 105
        LevDonKol = 3
        LevDonRed = 4
        VtorPomest = VtorPomLbl

        If brColni > 0 Then
            btnCena1.Location = New System.Drawing.Point(LevDonKol, VtorPomest)  'ova e zatoa sto poradi tabulacija
            lblCena1.Text = TekParam.CenaNaslov1.Trim
            lblCena1.Location = New System.Drawing.Point(DolganZnac, LevDonRed + VtorPomest) : lblCena1.Font = KojFont
            lblCena1.AutoSize = True
            ' Only the first fixed price is pre-checked; when CeniFixKolku is 0, this method
            ' checks no button at all.
            btnCena1.Checked = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblCena1, btnCena1})
            VtorPomest = VtorPomest + Zgolemi
        End If
        If brColni > 1 Then
            btnCena2.Location = New System.Drawing.Point(LevDonKol, VtorPomest)  'ova e zatoa sto poradi tabulacija
            lblCena2.Text = TekParam.CenaNaslov2.Trim
            lblCena2.Location = New System.Drawing.Point(DolganZnac, LevDonRed + VtorPomest) : lblCena2.Font = KojFont
            lblCena2.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblCena2, btnCena2})
            VtorPomest = VtorPomest + Zgolemi
        End If
        If brColni > 2 Then
            btnCena3.Location = New System.Drawing.Point(LevDonKol, VtorPomest)  'ova e zatoa sto poradi tabulacija
            lblCena3.Text = TekParam.CenaNaslov3.Trim
            lblCena3.Location = New System.Drawing.Point(DolganZnac, LevDonRed + VtorPomest) : lblCena3.Font = KojFont
            lblCena3.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblCena3, btnCena3})
            VtorPomest = VtorPomest + Zgolemi
        End If
        ' The description line starts empty here and takes the next left-column slot after the
        ' fixed prices; PredvideniCeniStavi fills in its text.
        lblOpisMagCena.Text = ""
        lblOpisMagCena.Location = New System.Drawing.Point(LevDonKol, LevDonRed + VtorPomest) : lblOpisMagCena.Font = KojFont
        lblOpisMagCena.AutoSize = True
        pnlKoiCeni.Controls.Add(lblOpisMagCena)
        VtorPomest = VtorPomest + Zgolemi

        '"A" se odvoiva od "B","C",."Speciellana" i "angro" i .....
        'Se dodava VtorPomest posebno
        VtorPomest = VtorPomLbl
        ' Resetting the offset above lets price 0 share its top row with price 1, shifted right by
        ' LevoPole.
        btnCena0.Location = New System.Drawing.Point(LevDonKol + LevoPole, VtorPomest) 'ova e zatoa sto poradi tabulacija
        lblCena0.Text = TekParam.CenaNaslov0.Trim
        lblCena0.Location = New System.Drawing.Point(DolganZnac + LevoPole, LevDonRed + VtorPomest) : lblCena0.Font = KojFont
        lblCena0.AutoSize = True
        pnlKoiCeni.Controls.AddRange(New Control() {lblCena0, btnCena0})
        VtorPomest = VtorPomest + Zgolemi
        If TekParam.SpeCenaSifrovnik = "D" Then
            btnSpeCena.Location = New System.Drawing.Point(LevDonKol + LevoPole, VtorPomest)
            lblSpeCena.Text = TekParam.ZemiStr("cena_naslov_spe").Trim
            lblSpeCena.Location = New System.Drawing.Point(DolganZnac + LevoPole, LevDonRed + VtorPomest) : lblSpeCena.Font = KojFont
            lblSpeCena.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblSpeCena, btnSpeCena})
            VtorPomest = VtorPomest + Zgolemi
        End If
        ' This row uses a different test from its neighbours: it shows for any value except
        ' exactly "N", while the special and faktura rows need exactly "D".
        If bVoForma.NabCenaSifrovnik <> "N" Then
            btnKatNabCena.Location = New System.Drawing.Point(LevDonKol + LevoPole, VtorPomest)
            lblKatNabCena.Text = FixImeNabcKata
            lblKatNabCena.Location = New System.Drawing.Point(DolganZnac + LevoPole, LevDonRed + VtorPomest) : lblKatNabCena.Font = KojFont
            lblKatNabCena.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblKatNabCena, btnKatNabCena})
            VtorPomest = VtorPomest + Zgolemi
        End If
        If TekParam.FakturnaSifrovnik = "D" Then
            btnFakturna.Location = New System.Drawing.Point(LevDonKol + LevoPole, VtorPomest)
            lblFakturna.Text = bVoForma.ImeCenaFakturna
            lblFakturna.Location = New System.Drawing.Point(DolganZnac + LevoPole, LevDonRed + VtorPomest) : lblFakturna.Font = KojFont
            lblFakturna.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblFakturna, btnFakturna})
            VtorPomest = VtorPomest + Zgolemi
        End If
        ' Unlike the other two panels, the size here is fixed no matter how many rows were added,
        ' and the vertical position moves with OffVisoka.
        pnlKoiCeni.Location = New System.Drawing.Point(620, 233 + OffVisoka)
        pnlKoiCeni.Size = New System.Drawing.Size(230, 90)
    End Sub

    ''' <summary>
    ''' Stores only the expected price number; it leaves lblOpisMagCena and the other stored values
    ''' as they are.
    ''' </summary>
    Public Sub PredvidenaCenaDokStavi(ByVal wPredvidena As Int32)
        PredvidenaCena = wPredvidena
    End Sub
    ''' <summary>
    ''' Stores the expected price numbers and the two VleziCena strings. It then sets lblOpisMagCena
    ''' to bOpisKatNabCena followed by the caption of the price numbered PredvidenaCenaM. Numbers 1
    ''' to 3 are the fixed prices; CeniFixKolku plus 1, 2, 3 and 4 are price 0, the special price,
    ''' the catalogue purchase price and the faktura price. For example, with CeniFixKolku 3, a
    ''' PredvidenaCenaM of 4 appends CenaNaslov0.
    ''' </summary>
    Public Sub PredvideniCeniStavi(ByVal wPredvidena As Int32, ByVal wPredvidenaM As Int32, ByVal wVleziCena As String, ByVal wVleziCenaM As String)
        PredvidenaCena = wPredvidena
        PredvidenaCenaM = wPredvidenaM
        VleziCena = wVleziCena
        VleziCenaM = wVleziCenaM
        lblOpisMagCena.Text = bOpisKatNabCena
        ' The relative codes are tested before the fixed ones. So with CeniFixKolku 0, a value of
        ' 1 gives CenaNaslov0 and a value of 2 gives the special caption, not CenaNaslov1 or
        ' CenaNaslov2.
        If PredvidenaCenaM = TekParam.CeniFixKolku + 1 Then
            lblOpisMagCena.Text = lblOpisMagCena.Text + TekParam.CenaNaslov0
        Else
            If PredvidenaCenaM = TekParam.CeniFixKolku + 2 Then
                lblOpisMagCena.Text = lblOpisMagCena.Text + TekParam.CenaNaslovSpe
            ElseIf PredvidenaCenaM = TekParam.CeniFixKolku + 3 Then
                lblOpisMagCena.Text = lblOpisMagCena.Text + FixImeNabcKata
            ElseIf PredvidenaCenaM = TekParam.CeniFixKolku + 4 Then
                lblOpisMagCena.Text = lblOpisMagCena.Text + bVoForma.ImeCenaFakturna
            ElseIf PredvidenaCenaM = 1 Then
                lblOpisMagCena.Text = lblOpisMagCena.Text + TekParam.CenaNaslov1
            ElseIf PredvidenaCenaM = 2 Then
                lblOpisMagCena.Text = lblOpisMagCena.Text + TekParam.CenaNaslov2
            ElseIf PredvidenaCenaM = 3 Then
                lblOpisMagCena.Text = lblOpisMagCena.Text + TekParam.CenaNaslov3
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the current MojList row into the display controls by field name: tariff code, base
    ''' percentage, margin, stock, current price, and the item name into bVoForma's free-text field.
    ''' </summary>
    Private Sub PrikDodPolinja()
        txtSifraTar.Text = MojList.Pole("sifra_tar")
        lblProcOsn.Text = MojList.Pole("procosn")
        txtMarza.Text = MojList.Pole("marza")
        lblTekSost.Text = MojList.Pole("zaliha")
        lblTekCena.Text = MojList.Pole("tekcena")
        bVoForma.SlobTekstUsl.Text = MojList.Pole("imemat")
    End Sub

End Class
