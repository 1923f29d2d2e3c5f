' Builds the price-choice panel and copies fields from the current MojList row into the form.
' DodajPanelKoiCeni places button and label pairs in two columns. Each column keeps its own
' running vertical offset, so only the rows that are enabled take up space. The number of rows in
' each column comes from TekParam. PrikDodPolinja reads named fields through MojList.Pole and
' writes them into text boxes and labels.
Partial Public Class MaskNarStavBO

    ''' <summary>
    ''' Left column: up to three numbered prices from CeniFixKolku, then btnCena0 at the bottom.
    ''' Right column: up to three more from CeniFixDod, plus an optional extra row. Every label sits
    ''' 12 px right of and 4 px below its button so the text lines up with it.
    ''' </summary>
    Private Sub DodajPanelKoiCeni(ByVal KojFont As Font)
        Dim KolCeni As Integer = TekParam.CeniFixKolku
        Dim GorL As Integer = 7
        Dim GorR As Integer = 7
        Dim rStep As Integer = 18
        Dim VerOdstoj As Integer = 3
        Dim HorL As Integer = 15
        Dim HorR As Integer = 105
        ' GorEd and GorDes are independent cursors, so the right column always starts at the top,
        ' whatever the left holds.
        Dim GorEd As Integer = GorL
        Dim GorDes As Integer = GorR
        If KolCeni > 0 Then
            btnCena1.Location = New Point(VerOdstoj, GorEd)
            lblCena1.Text = TekParam.CenaNaslov1
            lblCena1.Location = New Point(HorL, 4 + GorEd)
            lblCena1.Font = KojFont
            lblCena1.AutoSize = True
            ' Only the first price is checked here; if KolCeni is 0 this method leaves every
            ' button unchecked.
            btnCena1.Checked = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena1, btnCena1})
            ' For example, with KolCeni = 2, btnCena1 is at y 7 and btnCena2 at y 25. btnCena0
            ' then lands at y 43, with its label at y 47.
            GorEd = GorEd + rStep
        End If
        If KolCeni > 1 Then
            btnCena2.Location = New Point(VerOdstoj, GorEd)
            lblCena2.Text = TekParam.CenaNaslov2
            lblCena2.Location = New Point(HorL, 4 + GorEd)
            lblCena2.Font = KojFont
            lblCena2.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblCena2, btnCena2})
            GorEd = GorEd + rStep
        End If
        If KolCeni > 2 Then
            btnCena3.Location = New Point(VerOdstoj, GorEd)
            lblCena3.Text = TekParam.CenaNaslov3
            lblCena3.Location = New Point(HorL, 4 + GorEd)
            lblCena3.Font = KojFont
            lblCena3.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblCena3, btnCena3})
            GorEd = GorEd + rStep
        End If

        ' btnCena0 is placed unconditionally, directly after however many left rows were added.
        btnCena0.Location = New Point(VerOdstoj, GorEd)
        lblCena0.Text = TekParam.CenaNaslov0
        lblCena0.Location = New Point(HorL, 4 + GorEd)
        lblCena0.Font = KojFont
        lblCena0.AutoSize = True
        pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblCena0, btnCena0})

        Dim KolDod As Integer = TekParam.CeniFixDod
        If KolDod > 0 Then
            ' Right-column controls are shifted by HorR, putting buttons at x 108 and labels at x
            ' 120.
            btnCena4.Location = New Point(VerOdstoj + HorR, GorDes)
            lblCena4.Text = TekParam.CenaNaslov4
            lblCena4.Location = New Point(HorL + HorR, 4 + GorDes)
            lblCena4.Font = KojFont
            lblCena4.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblCena4, btnCena4})
            GorDes = GorDes + rStep
        End If
        If KolDod > 1 Then
            btnCena5.Location = New Point(VerOdstoj + HorR, GorDes)
            lblCena5.Text = TekParam.CenaNaslov5
            lblCena5.Location = New Point(HorL + HorR, 4 + GorDes)
            lblCena5.Font = KojFont
            lblCena5.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblCena5, btnCena5})
            GorDes = GorDes + rStep
        End If
        If KolDod > 2 Then
            btnCena6.Location = New Point(VerOdstoj + HorR, GorDes)
            lblCena6.Text = TekParam.CenaNaslov6
            lblCena6.Location = New Point(HorL + HorR, 4 + GorDes)
            lblCena6.Font = KojFont
            lblCena6.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblCena6, btnCena6})
            GorDes = GorDes + rStep
        End If
        ' The extra row only appears when the flag equals exactly "D"; its caption comes from
        ' bVoForma rather than TekParam.
        If TekParam.FakturnaSifrovnik = "D" Then
            btnFakturna.Location = New Point(VerOdstoj + HorR, GorDes)
            lblFakturna.Text = bVoForma.ImeCenaFakturna
            lblFakturna.Location = New Point(HorL + HorR, 4 + GorDes)
            lblFakturna.Font = KojFont
            lblFakturna.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New Windows.Forms.Control() {lblFakturna, btnFakturna})
            GorDes = GorDes + rStep
        End If

        ' Position and size are fixed, whatever the counts. Four rows per column reach y 61, which
        ' fits inside the 90 px height.
        pnlKoiCeni.Location = New Point(620, 233)
        pnlKoiCeni.Size = New System.Drawing.Size(230, 90)

    End Sub

    Private Sub MojList_Prifateno(ByVal Redica As Integer) Handles MojList.Prifateno

    End Sub

    Private Sub PrikDodPolinja()
        txtSifraTar.Text = MojList.Pole("sifra_tar")
        lblProcOsn.Text = MojList.Pole("procosn")
        lblTekSost.Text = MojList.Pole("zaliha")
        lblTekCena.Text = MojList.Pole("tekcena")
        bVoForma.SlobTekstUsl.Text = MojList.Pole("imemat")
    End Sub

End Class
