' Builds two price panels for this form at run time and copies lookup values into its fields.
' DodajPanelFce and DodajPanelKoiCeni each place labels and inputs row by row, adding a fixed row
' height to a running top coordinate tp. A row is added only when the settings in TekParam or
' bVoForma enable that price, and the final tp then sets the panel's height. Both panels read the
' same count of configured prices and the same invoice-price flag, so prices 1–3 and the invoice
' price appear in both panels under the same conditions. PrikDodPolinja and DajBojaGol_Od_BarKod
' fill text fields from MojList and txtSifraArt.
Partial Public Class MaskNarStavki
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region 'windows form designer

#Region "================HELPER FUNKCII ZA OVA JA INSTANCA NA FORMATA======================== "


    ''' <summary>
    ''' Builds the price and margin panel: a header row, then a row for price 0, then one editable
    ''' row for each enabled price. Row 0 shows its value in a bordered, right-aligned label rather
    ''' than an input, and it has no margin box. Each row adds heightRed to tp, and the final tp
    ''' sets the panel height. Example: with CeniFixKolku = 2 and the invoice price on, tp = 7 + 23
    ''' × 5 = 122, so the panel is 126 high.
    ''' </summary>
    Private Sub DodajPanelFce(ByVal KojFontOpisi As System.Drawing.Font, ByVal KojFontNaslovi As System.Drawing.Font)
        Const topMargine As Int32 = 7
        Const heightRed As Int32 = 23
        Const ParVelev As Int32 = 75
        ' The three blocks below test > 0, > 1 and > 2. A count of 0 shows none of rows 1–3, and
        ' any count of 3 or more shows all three.
        Dim iFiksCeni As Int32 = TekParam.CeniFixKolku
        '---
        Dim tp As Int32 = topMargine 'Control top coordinante - zgolemuvaj ja za sekoj sleden red
        Dim CeloH As Int32 = 17
        ' Margin boxes use this width, which is narrower than the ParVelev width of the price
        ' boxes.
        Dim SirinaMarza As Int32 = 60
        ' Column x positions: captions at LeftCen, prices at LeftFakt, margins at LeftMar. The
        ' header labels reuse the last two so that each heading sits above its column.
        Dim LeftCen As Int32 = 30
        Dim LeftFakt As Int32 = 120
        Dim LeftMar As Int32 = 200
        '--------------------
        lblFceCena.Text = resMat.GetStrRob("fce-cena")
        ' The header uses topMargine directly, which equals tp at this point.
        lblFceCena.Location = New Point(LeftFakt, topMargine)
        lblFceCena.Font = KojFontNaslovi : lblFceCena.AutoSize = True
        lblFceMarza.Text = resMat.GetStrRob("fce-marza")
        lblFceMarza.Location = New Point(LeftMar, topMargine)
        lblFceMarza.Font = KojFontNaslovi : lblFceMarza.AutoSize = True
        pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena, lblFceMarza})
        tp += heightRed
        '1) Dodadi lblFceCena0 ImeCena nabavna vrednost 
        lblFceCenaNab.Text = TekParam.CenaNaslov0
        lblFceCenaNab.Location = New Point(LeftCen, tp)
        lblFceCenaNab.Font = KojFontOpisi : lblFceCenaNab.AutoSize = True
        lblFceCenaNabVredn.Location = New Point(LeftFakt, tp)
        lblFceCenaNabVredn.Font = KojFontNaslovi : lblFceCenaNabVredn.Size = New System.Drawing.Size(ParVelev, CeloH)
        lblFceCenaNabVredn.TextAlign = System.Drawing.ContentAlignment.MiddleRight : lblFceCenaNabVredn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCenaNab, lblFceCenaNabVredn})
        tp += heightRed
        '2) Dodadi gi i ostanatite koi sto se definirani
        If iFiksCeni > 0 Then
            lblFceCena1.Text = TekParam.CenaNaslov1
            lblFceCena1.Location = New Point(LeftCen, tp)
            lblFceCena1.Font = KojFontOpisi : lblFceCena1.AutoSize = True

            txtFceCena1.Location = New Point(LeftFakt, tp)
            txtFceCena1.Font = KojFontNaslovi : txtFceCena1.Size = New System.Drawing.Size(ParVelev, CeloH)
            ' Every price box and margin box in this panel gets this same PostaviFormat call.
            txtFceCena1.PostaviFormat(2, 2, 100000000)
            txtFceMarza1.Location = New Point(LeftMar, tp)
            txtFceMarza1.Font = KojFontNaslovi : txtFceMarza1.Size = New System.Drawing.Size(SirinaMarza, CeloH)
            txtFceMarza1.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena1, txtFceCena1, txtFceMarza1})
            tp += heightRed
        End If
        If iFiksCeni > 1 Then
            lblFceCena2.Text = TekParam.CenaNaslov2
            lblFceCena2.Location = New Point(LeftCen, tp)
            lblFceCena2.Font = KojFontOpisi : lblFceCena2.AutoSize = True
            txtFceCena2.Location = New Point(LeftFakt, tp)
            txtFceCena2.Font = KojFontNaslovi : txtFceCena2.Size = New System.Drawing.Size(ParVelev, CeloH)
            txtFceCena2.PostaviFormat(2, 2, 100000000)
            txtFceMarza2.Location = New Point(LeftMar, tp)
            txtFceMarza2.Font = KojFontNaslovi : txtFceMarza2.Size = New System.Drawing.Size(SirinaMarza, CeloH)
            txtFceMarza2.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena2, txtFceCena2, txtFceMarza2})
            tp += heightRed
        End If
        If iFiksCeni > 2 Then
            lblFceCena3.Text = TekParam.CenaNaslov3
            lblFceCena3.Location = New Point(LeftCen, tp)
            lblFceCena3.Font = KojFontOpisi : lblFceCena3.AutoSize = True
            txtFceCena3.Location = New Point(LeftFakt, tp)
            txtFceCena3.Font = KojFontNaslovi : txtFceCena3.Size = New System.Drawing.Size(ParVelev, CeloH)
            txtFceCena3.PostaviFormat(2, 2, 100000000)
            txtFceMarza3.Location = New Point(LeftMar, tp)
            txtFceMarza3.Font = KojFontNaslovi : txtFceMarza3.Size = New System.Drawing.Size(SirinaMarza, CeloH)
            txtFceMarza3.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCena3, txtFceCena3, txtFceMarza3})
            tp += heightRed
        End If
        '5) Fakturna cena 
        If TekParam.FakturnaSifrovnik = "D" Then
            lblFceCenaFak.Text = bVoForma.ImeCenaFakturna
            lblFceCenaFak.Location = New Point(LeftCen, tp)
            lblFceCenaFak.Font = KojFontOpisi : lblFceCenaFak.AutoSize = True
            txtFceCenaFak.Location = New Point(LeftFakt, tp)
            txtFceCenaFak.Font = KojFontNaslovi : txtFceCenaFak.Size = New System.Drawing.Size(ParVelev, CeloH)
            txtFceCenaFak.PostaviFormat(2, 2, 100000000)
            txtFceMarzaFak.Location = New Point(LeftMar, tp)
            txtFceMarzaFak.Font = KojFontNaslovi : txtFceMarzaFak.Size = New System.Drawing.Size(SirinaMarza, CeloH)
            txtFceMarzaFak.PostaviFormat(2, 2, 100000000)
            pnlFce.Controls.AddRange(New System.Windows.Forms.Control() {lblFceCenaFak, txtFceCenaFak, txtFceMarzaFak})
            tp += heightRed
        End If

        'PolinjaCeni
        pnlFce.Location = New Point(501, 58)
        pnlFce.Size = New System.Drawing.Size(270, tp + 4)
        pnlFce.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        ' The rows are laid out even when the panel starts hidden. bFcePrikazan only decides
        ' whether it is shown.
        pnlFce.Visible = bFcePrikazan

    End Sub
    ''' <summary>
    ''' Builds the price-choice panel as two columns in one panel. The left column lists prices 1–3
    ''' by CeniFixKolku, then always price 0 at its foot. The right column, shifted right by
    ''' ParNaslov, lists prices 4–6 by CeniFixDod, then the special, catalog purchase and invoice
    ''' prices when their settings allow.
    ''' </summary>
    Private Sub DodajPanelKoiCeni(ByVal KojFont As System.Drawing.Font)
        Const topMargine As Int32 = 7
        Const heightRed As Int32 = 18
        Const ParNaslov As Int32 = 105
        Const LeftCen0Cen1 As Int32 = 3
        Const LeftOpisa As Int32 = 15

        Dim iCen, tp As Int32
        iCen = TekParam.CeniFixKolku
        tp = topMargine
        'kreiranje radio kopcinja za slobodno definirani ceni
        If iCen > 0 Then
            btnCena1.Location = New Point(LeftCen0Cen1, tp)
            lblCena1.Text = TekParam.CenaNaslov1
            ' In every row, the caption sits 4 pixels below the top of its button.
            lblCena1.Location = New Point(LeftOpisa, 4 + tp)
            lblCena1.Font = KojFont : lblCena1.AutoSize = True
            ' Only btnCena1 is preset as checked, and only when at least one configured price
            ' exists. With CeniFixKolku = 0, this method checks no button.
            btnCena1.Checked = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena1, btnCena1})
            tp += heightRed
        End If
        If iCen > 1 Then
            btnCena2.Location = New Point(LeftCen0Cen1, tp)
            lblCena2.Text = TekParam.CenaNaslov2
            lblCena2.Location = New Point(LeftOpisa, 4 + tp)
            lblCena2.Font = KojFont : lblCena2.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena2, btnCena2})
            tp += heightRed
        End If
        If iCen > 2 Then
            btnCena3.Location = New Point(LeftCen0Cen1, tp)
            lblCena3.Text = TekParam.CenaNaslov3
            lblCena3.Location = New Point(LeftOpisa, 4 + tp)
            lblCena3.Font = KojFont : lblCena3.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena3, btnCena3})
            tp += heightRed
        End If
        ' Price 0 follows the configured prices, so it lands at 7 + 18 × n, which is at most 7 +
        ' 54 = 61. The left column therefore never outgrows the minimum height of 90.
        btnCena0.Location = New Point(LeftCen0Cen1, tp)
        lblCena0.Text = TekParam.CenaNaslov0
        lblCena0.Location = New Point(LeftOpisa, 4 + tp)
        lblCena0.Font = KojFont : lblCena0.AutoSize = True
        pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena0, btnCena0})

        ' tp restarts at the top for the right column, and the left column's tp is dropped. The
        ' height computed below therefore follows the right column only.
        iCen = TekParam.CeniFixDod : tp = topMargine
        If iCen > 0 Then
            btnCena4.Location = New Point(LeftCen0Cen1 + ParNaslov, tp)
            lblCena4.Text = TekParam.CenaNaslov4
            lblCena4.Location = New Point(LeftOpisa + ParNaslov, 4 + tp)
            lblCena4.Font = KojFont : lblCena4.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena4, btnCena4})
            tp += heightRed
        End If
        If iCen > 1 Then
            btnCena5.Location = New Point(LeftCen0Cen1 + ParNaslov, tp)
            lblCena5.Text = TekParam.CenaNaslov5
            lblCena5.Location = New Point(LeftOpisa + ParNaslov, 4 + tp)
            lblCena5.Font = KojFont : lblCena5.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena5, btnCena5})
            tp += heightRed
        End If
        If iCen > 2 Then
            btnCena6.Location = New Point(LeftCen0Cen1 + ParNaslov, tp)
            lblCena6.Text = TekParam.CenaNaslov6
            lblCena6.Location = New Point(LeftOpisa + ParNaslov, 4 + tp)
            lblCena6.Font = KojFont : lblCena6.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblCena6, btnCena6})
            tp += heightRed
        End If
        ' As with the invoice price, only the exact string "D" adds the special-price row. Its
        ' caption comes from TekParam.ZemiStr, trimmed.
        If TekParam.SpeCenaSifrovnik = "D" Then
            btnSpeCena.Location = New Point(LeftCen0Cen1 + ParNaslov, tp)
            lblSpeCena.Text = TekParam.ZemiStr("cena_naslov_spe").Trim
            lblSpeCena.Location = New Point(LeftOpisa + ParNaslov, 4 + tp)
            lblSpeCena.Font = KojFont : lblSpeCena.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblSpeCena, btnSpeCena})
            tp += heightRed
        End If
        'Dodadi go ImeCenaNabKatalog
        If bVoForma.NabCenaSifrovnik <> "N" Then
            btnKatNabCena.Location = New Point(LeftCen0Cen1 + ParNaslov, tp)
            lblKatNabCena.Text = FixImeNabcKata
            lblKatNabCena.Location = New Point(LeftOpisa + ParNaslov, 4 + tp)
            lblKatNabCena.Font = KojFont : lblKatNabCena.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblKatNabCena, btnKatNabCena})
            tp += heightRed
        End If
        '5) 'Fakturna cena sifrovnik
        If TekParam.FakturnaSifrovnik = "D" Then
            btnFakturna.Location = New Point(LeftCen0Cen1 + ParNaslov, tp)
            lblFakturna.Text = bVoForma.ImeCenaFakturna
            lblFakturna.Location = New Point(LeftOpisa + ParNaslov, 4 + tp)
            lblFakturna.Font = KojFont : lblFakturna.AutoSize = True
            pnlKoiCeni.Controls.AddRange(New System.Windows.Forms.Control() {lblFakturna, btnFakturna})
            tp += heightRed
        End If
        ' The width is fixed at 230. The height is at least 90 and grows with tp when the
        ' right-hand column needs more room; the top then moves up by as much, so that the box
        ' still ends where a 90-high one does, inside the items panel, which clips below that.
        Dim VisKoiCeni As Int32 = Math.Max(90, tp + topMargine)
        pnlKoiCeni.Location = New Point(620, 233 + 90 - VisKoiCeni)
        pnlKoiCeni.Size = New System.Drawing.Size(230, VisKoiCeni)

    End Sub
    Private Sub MojList_Prifateno(ByVal Redica As Integer) Handles MojList.Prifateno


    End Sub

    ''' <summary>
    ''' Copies the values MojList.Pole returns for the named fields into the tariff, base percent,
    ''' margin, stock, current price and description controls. lblWHMSost is set only when
    ''' PrikZalWHM is not blank or whitespace; otherwise it keeps whatever text it had.
    ''' </summary>
    Private Sub PrikDodPolinja()
        txtSifraTar.Text = MojList.Pole("sifra_tar") : lblProcOsn.Text = MojList.Pole("procosn")
        txtMarza.Text = MojList.Pole("marza") : lblTekSost.Text = MojList.Pole("zaliha")
        lblTekCena.Text = MojList.Pole("tekcena") : bVoForma.SlobTekstUsl.Text = MojList.Pole("imemat")
        If bVoForma.PrikZalWHM.Trim <> "" Then
            lblWHMSost.Text = MojList.Pole("zalihaWHM")
        End If
    End Sub
    ''' <summary>
    ''' Does anything only when DaliPelveLin is "D". It then copies the color and size codes from
    ''' txtSifraArt, but only into empty boxes and only from non-empty values, so codes already
    ''' typed are kept.
    ''' </summary>
    Private Sub DajBojaGol_Od_BarKod()
        If TekParam.DaliPelveLin = "D" Then
            If txtSifBoja.Text = "" AndAlso txtSifraArt.Sifra_Boja <> "" Then txtSifBoja.Text = txtSifraArt.Sifra_Boja
            If txtSifVel.Text = "" AndAlso txtSifraArt.Sifra_Gol <> "" Then txtSifVel.Text = txtSifraArt.Sifra_Gol
        End If
    End Sub
    
#End Region '=================================HELPER FUNKCII
End Class
