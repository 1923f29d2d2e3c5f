''' <summary>
''' Edits the sale prices of one article for each organisational-unit group, backed by a
''' BazaCenGrOrg object whose DodeliOdObj event, also called directly after a reset, refills the
''' form. Validating an article code queries the article's periodic price-list entries through
''' stored procedures and lists them in a coloured text box. In sales mode (bDaliProd) a grid shows
''' each group's price, allowed flag, margin and stock, and price and margin are kept in step both
''' ways: editing a price recomputes its margin, and editing a margin recomputes the price. Buttons
''' propose prices from a margin scheme or from each row's previous margin. On accept, ProveriStavki
''' writes the grid rows back into the item array handed to the data object. String parameters read
''' from TekParam when the form is created switch several of these behaviours.
''' </summary>
Public Class MaskCenGrOrg
    Inherits MaskOpst

    ''' <summary>
    ''' Data object for the article being edited; its DodeliOdObj event is handled below to repaint
    ''' the form and grid.
    ''' </summary>
    Private WithEvents MojCenGrOrg As BazaCenGrOrg

    '
    Private bGridAktiven As Boolean = False
    '
    Private Stavki() As StavkiCeni
    '
    Private sPoraka As String = ""
    '
    Private bDaliProd As Boolean
    ''' <summary>
    ''' Parameters are read once, as strings, when the form is created; only the exact values tested
    ''' below ("D", "P" or non-empty) change any behaviour.
    ''' </summary>
    Private bSmeniCeniVoLanveNexOdCenGrOrg As String = TekParam.ZemiStr("SmeniCeniVoLanveNexOdCenGrOrg")
    Private bCenGrOrgPoOznaka As String = TekParam.ZemiStr("CenGrOrgPoOznaka")
    ''' <summary>
    ''' "D" or "P" makes ProveriArtVoPerCen also fetch the unit list into OrgEdBez902; only "P"
    ''' makes ProveriStavki show that list in a message on accept.
    ''' </summary>
    Private bNe902AkoPerCen As String = TekParam.ZemiStr("Ne902AkoPerCen")
    Private bUpdLanveNexDrBaza As String = TekParam.ZemiStr("UpdLanveNexDrBaza").Trim
    ''' <summary>
    ''' Non-empty turns on a second purchase-price field (txtNabCena1) in sales mode and relabels
    ''' the first one.
    ''' </summary>
    Private bDrBazaSifKup As String = TekParam.ZemiStr("DrBazaSifKup").Trim
    ''' <summary>
    ''' When "D", every price and margin calculation first multiplies the purchase price by (1 +
    ''' lblPOsn / 100).
    ''' </summary>
    Private bNabCKatArtBezDDV As String = TekParam.ZemiStr("NabCKatArtBezDDV")

    ''' <summary>
    ''' Format strings passed to PostaviFormat and then used with ToString for purchase prices
    ''' (bNabCena) and sale prices (bCena).
    ''' </summary>
    Private bNabCena As String
    Private bCena As String

    ''' <summary>
    ''' Stores the data object and mode, then passes the parameter values the data object needs
    ''' before any article is loaded.
    ''' </summary>
    Sub New(ByVal LokObj As BazaCenGrOrg, ByVal AktMoznost As String, ByVal DaliProd As Boolean)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        '
        MojCenGrOrg = LokObj
        bDaliProd = DaliProd

        MojCenGrOrg.SmeniCeniVoLanveNexOdCenGrOrg = bSmeniCeniVoLanveNexOdCenGrOrg

        MojCenGrOrg.UpdLanveNexDrBaza = bUpdLanveNexDrBaza
        MojCenGrOrg.DrBazaSifKup = bDrBazaSifKup
        ' The other database name is read only when UpdLanveNexDrBaza is set.
        If bUpdLanveNexDrBaza <> "" Then MojCenGrOrg.PrevzOdImeDrugaBaza = TekParam.ZemiStr("PrevzOdImeDrugaBaza")
    End Sub


    ''' <summary>
    ''' Builds the screen: the header group with article code, prices and margin-scheme controls,
    ''' then, only in sales mode, the editable grid with one row per group. Without sales mode only
    ''' the article and purchase-price fields exist, and lstCenGrOrg stays Nothing, which
    ''' PresmSiteMarzi checks for.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim foNum As New Font(TekProm.fontTekNum, 10)
        Dim fo As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        '
        Me.OpstiPodatociForma("meni-CenGrOrg", 570, TekProm.fontTekNum, 9)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

#Region " Gornja forma "
        '
        Me.NovGroup(grboxOsn)
        '
        Me.DodPoleOpis("m-sifart", 6, Me.lblSifArt, txtSifArt, Me.lblImeArt, 30)
        Me.DodLabelaDesno(1, 10, lblOznakaGrOrg, "", 45)
        lblOznakaGrOrg.Left += 220
        '
        If bDaliProd Then
            Me.DodPole("tekcena", 8, lblTekC, lblTekCena)
            Me.DodLabelaDesno(1, 5, lblPOsn, "", 25)
            Me.DodPoleDesnoBezLbl(22, chAkcProd, lblAkcProd, 30)
            '
            Me.NadoluTekMe(1)
            '
            Me.DodPole("m-nabcena", 8, lblNabCena, txtNabCena)
            If bNabCKatArtBezDDV = "D" Then lblNabCena.Text = resTek.GetStrRob("m-netonabc")
            ' With the second-database parameter set, a second purchase-price box is placed on the
            ' same line, and the label text changes to cover both boxes.
            If bDrBazaSifKup <> "" Then
                lblNabCena.Text = resTek.GetStrRob("m-nabceni2")
                Me.DodPoleDesnoBezLbl(8, txtNabCena1, lblNabCena, 23)
            End If
            ' The propose-by-previous-margin button is kept out of the tab order so tabbing moves
            ' through the input fields only.
            Me.DodPoleDesnoBezLbl(20, Me.cmdPredlPoPrethProc, Me.lblNabCena, 30)
            Me.cmdPredlPoPrethProc.Text = resTek.GetStrRob("cmd-predl-popreth")
            Me.cmdPredlPoPrethProc.TabStop = False
        Else
            Me.DodPole("m-nabcena", 8, lblNabCena, txtNabCena)
        End If
        '
        If bDaliProd Then
            Me.DodPoleOpis("m-semamarza", 3, Me.lblSifGrpMarza, Me.txtGrpMarza, Me.lblImeGrpMarza, 20)
            Me.DodPoleDesnoBezLbl(22, cmdPredl, lblSifGrpMarza, 30)
            Me.cmdPredl.Text = resTek.GetStrRob("cmd-predl-posema") & " (F4)"
        End If


        Me.ZavrsiGroup(790)

#End Region
        '
        '
        Me.NovBezGroup()
        If bDaliProd Then
            txtCena.Font = foNum
            txtMarza.Font = foNum
            txtZaliha.Font = foNum
            txtCenaR.Font = foNum
#Region " Kontroli "
            'ListEditorovi
            lstCenGrOrg = New NasLstEd("cengr", 10, 180, 550, 300, Nothing, True, foNum, fo)
            With lstCenGrOrg
                .PocniCrtanje()
                .SpecFontKoloni = True

                .DodajKolona("grorg", resTek.GetStrRob("Sifra"), txtSifGrOrg, 80, True, Nothing)
                .DodajKolona("imegr", resTek.GetStrRob("p-gr_orged"), txtImeGrOrg, 260, True, Nothing)
                ' Leaving the price cell runs Cena_Izlez to recompute that row's margin, and
                ' leaving the margin cell runs Marza_Izlez to recompute the price; the other
                ' columns have no exit callback.
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 90, False, AddressOf Me.Cena_Izlez)
                .DodajKolona("dozv", resTek.GetStrRob("m-dozv"), Me.txtDozv, 80, False, Nothing)
                .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, 90, False, AddressOf Me.Marza_Izlez)
                .DodajKolona("zaliha", resTek.GetStrRob("p-zaliha"), Me.txtZaliha, 80, True, Nothing)
                ' Zero-width columns are hidden but still carry per-row data: the current-price
                ' value (cenar), the margin as loaded or last proposed (marzast), the rounding
                ' rule (zaokr) and the flag that selects the price base (danceni).
                .DodajKolona("cenar", resTek.GetStrRob("m-cena-pos"), Me.txtCenaR, 0, True, Nothing)
                .DodajKolona("marzast", "", Me.txtMarzaSt, 0, True, Nothing)   'skrien
                .DodajKolona("zaokr", "", txtZaokr, 0, True, Nothing)   'skrien
                .DodajKolona("danceni", "", txtDanCeni, 0, True, Nothing)   'skrien
                '
                .DodajRedica()
                '
                .ZavrsiCrtanje()
                ' OdiVoNovRed always returns True, so moving to another grid row is never blocked.
                .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)
                '
                Me.DodajHandleri()
                '
                .Pocni()
            End With
            '
            Me.Controls.AddRange(New Control() {lstCenGrOrg, txtSifGrOrg, txtImeGrOrg, _
                txtCena, Me.txtDozv, txtMarza, Me.txtZaliha, txtCenaR, Me.txtMarzaSt, _
                Me.txtZaokr, Me.txtDanCeni})
#End Region
        End If
        Me.ZavrsiNovBezGroup()
        '
        Me.PostaviNumParam()
        txtSifArt.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Only called while drawing the grid in sales mode; header fields clear bGridAktiven on Enter
    ''' and the grid editors set it.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifArt.Enter, AddressOf Me.Pole_Enter
        AddHandler txtNabCena.Enter, AddressOf Me.Pole_Enter
        AddHandler txtNabCena1.Enter, AddressOf Me.Pole_Enter
        AddHandler txtGrpMarza.Enter, AddressOf Me.Pole_Enter
        AddHandler txtCena.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDozv.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtMarza.Enter, AddressOf Me.Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Purchase prices get 4 decimals and sale prices 2, both capped at 1000000000.
    ''' </summary>
    Private Sub PostaviNumParam()

        txtNabCena.PostaviFormat(2, 4, 1000000000, bNabCena)
        txtNabCena1.PostaviFormat(2, 4, 1000000000, bNabCena)
        txtCena.PostaviFormat(2, 2, 1000000000, bCena)
        txtCenaR.PostaviFormat(2, 2, 1000000000, bCena)

    End Sub

    ''' <summary>
    ''' After load, focuses the article code, widens the form, adds the price-list box in sales
    ''' mode, and, if CenGrOrgPoOznaka is "D", asks for a group mark in a modal dialog. A blank
    ''' answer leaves the data object's OznGrOrg unchanged.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        '
        ActiveControl = txtSifArt
        lblTekCena.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Width += 160
        chAkcProd.Text = resTek.GetStrRob("p-akcija")
        chAkcProd.Width = 70
        '
        If bDaliProd Then DodajPrikaziArtVoPerCen()
        Me.cmdPredlPoPrethProc.Left = Me.PrikaziArtVoPerCen.Left
        Me.cmdPredl.Left = Me.PrikaziArtVoPerCen.Left

        '
        If bCenGrOrgPoOznaka = "D" Then
            Dim OznGrOrg As New NorrelorOznGrOrg("a-qwe")
            OznGrOrg.ShowDialog()

            Dim SebOznGrOrg As String = OznGrOrg.txtOzn.Text.Trim
            OznGrOrg.Dispose()
            If SebOznGrOrg <> "" Then
                MojCenGrOrg.OznGrOrg = SebOznGrOrg
                Me.lblOznakaGrOrg.Text = SebOznGrOrg
            End If

        End If
    End Sub

    ''' <summary>
    ''' Places the read-only multiline price-list box just to the right of the promotion checkbox,
    ''' inside the header group, in its neutral colour.
    ''' </summary>
    Private Sub DodajPrikaziArtVoPerCen()
        Me.PrikaziArtVoPerCen.Multiline = True
        Me.PrikaziArtVoPerCen.TabStop = False
        Me.PrikaziArtVoPerCen.ScrollBars = ScrollBars.Both
        Me.PrikaziArtVoPerCen.Width = 350
        Me.PrikaziArtVoPerCen.Height = 50
        Me.PrikaziArtVoPerCen.Location = New Point(Me.chAkcProd.Location.X + Me.chAkcProd.Width + 10, Me.chAkcProd.Location.Y)
        Me.PrikaziArtVoPerCen.BackColor = Color.FromArgb(189, 189, 214)
        Me.grboxOsn.Controls.Add(Me.PrikaziArtVoPerCen)

    End Sub
    ''' <summary>
    ''' Nothing means no entries, or a failed lookup: the box is cleared and gets the neutral
    ''' colour. Otherwise the box turns yellowish, and each entry adds a line with code, price and
    ''' start date; the end date is added for every type except "2".
    ''' </summary>
    Private Sub OboiLblOznaciArtVoPerCen(ByVal acGoImaVoCen() As GoImaVoCen)
        Dim i As Integer
        If acGoImaVoCen Is Nothing Then
            Me.PrikaziArtVoPerCen.Text = ""
            Me.PrikaziArtVoPerCen.BackColor = Color.FromArgb(189, 189, 214)
        Else
            Me.PrikaziArtVoPerCen.BackColor = Color.FromArgb(255, 255, 192)
            Me.PrikaziArtVoPerCen.Text = resTek.GetStrRob("m-goimavopercen") & Chr(13) & Chr(10)
            For i = 0 To UBound(acGoImaVoCen)
                If acGoImaVoCen(i).TipCen <> "2" Then
                    Me.PrikaziArtVoPerCen.Text = Me.PrikaziArtVoPerCen.Text & resTek.GetStrRob("m-sifra") & ":" & acGoImaVoCen(i).Sifra_TipC _
                        & " " & resTek.GetStrRob("m-cena") & ":" & acGoImaVoCen(i).Cena & " " & resTek.GetStrRob("m-od") & acGoImaVoCen(i).Datum_Od _
                        & " " & resTek.GetStrRob("m-do") & acGoImaVoCen(i).Datum_Do & Chr(13) & Chr(10)

                Else
                    Me.PrikaziArtVoPerCen.Text = Me.PrikaziArtVoPerCen.Text & resTek.GetStrRob("m-sifra") & ":" & acGoImaVoCen(i).Sifra_TipC _
                        & " " & resTek.GetStrRob("m-cena") & ":" & acGoImaVoCen(i).Cena & " " & resTek.GetStrRob("m-od") & acGoImaVoCen(i).Datum_Od _
                        & Chr(13) & Chr(10)

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets the data object and redraws from it, then clears the labels and the promotion
    ''' checkbox so that nothing from the previous article stays on screen.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        Me.MojCenGrOrg.Odnovo()
        Me.MojCenGrOrg_DodeliOdObj()
        '
        If Me.txtSifArt.Visible AndAlso Me.txtSifArt.Enabled Then ActiveControl = txtSifArt
        Me.lblTekCena.Text = ""
        Me.lblPOsn.Text = ""
        Me.PrikaziArtVoPerCen.Text = ""

        chAkcProd.Checked = False
    End Sub

    ''' <summary>
    ''' Copies both purchase prices and the price items from the data object, then refills the grid
    ''' in sales mode. Each row's margin is computed against a base purchase price, and the group
    ''' rows are followed by a stock-total row and an empty entry row. last stays -1 when there are
    ''' no items, so the loop is skipped and only the total row (0) is added.
    ''' </summary>
    Private Sub MojCenGrOrg_DodeliOdObj() Handles MojCenGrOrg.DodeliOdObj
        Dim i, last As Integer
        Dim dZal As Decimal = 0 'iniclan
        Dim dNc As Decimal
        '
        last = -1
        With Me.MojCenGrOrg
            Me.txtNabCena.Text = .Nabavna.ToString(bNabCena)
            Me.txtNabCena1.Text = .NabCenaDrBaza.ToString(bNabCena)
            '
            If .StavkiCeni Is Nothing Then
                Me.Stavki = Nothing
            Else
                last = UBound(.StavkiCeni)
                ReDim Me.Stavki(last)
                Array.Copy(.StavkiCeni, Me.Stavki, last + 1)
            End If
            '
        End With

        Dim dPOsn As Decimal = 0
        ' The percentage is looked up by article code and shown in lblPOsn; all later calculations
        ' read it back from that label, not from a variable.
        UnvMater.NajdiPOsnZaArt(txtSifArt.Text, dPOsn)
        Me.lblPOsn.Text = dPOsn.ToString
        dNc = Konv.TxtVoDec(Me.txtNabCena.Text)
        If bNabCKatArtBezDDV = "D" Then
            dNc = dNc * (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
        End If

        If bDaliProd Then
            '
            Me.lstCenGrOrg.PocniCrtanje()
            Me.lstCenGrOrg.BrisiLista()
            '
            For i = 0 To last
                dZal += Me.Stavki(i).Zaliha
                If dNc <> 0 Then
                    ' Rows with DanCeni "N" take their margin from the purchase price divided back
                    ' by (1 + p/100). Example with NabCKatArtBezDDV "D", p 18, purchase 100 and
                    ' price 130: dNc = 118; an "N" row gets 130/100 → 30.00, and any other row
                    ' gets 130/118 → 10.17.
                    If Me.Stavki(i).DanCeni = "N" Then
                        Me.Stavki(i).Proc_Marza = Presm_1_Marza(dNc / (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100)), Me.Stavki(i).Iznos)
                    Else
                        Me.Stavki(i).Proc_Marza = Presm_1_Marza(dNc, Me.Stavki(i).Iznos)
                    End If
                Else
                    Me.Stavki(i).Proc_Marza = 0
                End If
                '
                Dim LokPodatoci() As String = {Me.Stavki(i).Sifra, Me.Stavki(i).Ime, Me.Stavki(i).Iznos.ToString(bCena), _
                                            Me.Stavki(i).Fleg, Me.Stavki(i).Proc_Marza.ToString(), Me.Stavki(i).Zaliha.ToString(), _
                                            Me.Stavki(i).CenaR.ToString(), Me.Stavki(i).Proc_Marza.ToString(), Me.Stavki(i).Zaokr_ZC, Me.Stavki(i).DanCeni}
                Me.lstCenGrOrg.DodajRedica(LokPodatoci)
            Next i
            '
            Me.lstCenGrOrg.DodajRedica(New String() {"", "Vkupna zaliha", "", "", "", dZal.ToString(), "", "", "", ""})
            '
            Me.lstCenGrOrg.DodajRedica()
            '
            Me.lstCenGrOrg.ZavrsiCrtanjeBezFokus()
            Me.lstCenGrOrg.PocniBezFokus()
        End If
        'dinamicka marza
        Me.PresmSiteMarzi()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim dr As Boolean
        '
        dr = Me.ProveriStavki()
        '
        DrugoProveriAkc = dr
    End Function

    ''' <summary>
    ''' Always returns True, so accepting is never refused from here. In sales mode it sets the
    ''' promotion flag, shows the units listed in OrgEdBez902 when the parameter is "P", and copies
    ''' each grid row that has a group code back into Stavki in order. The array is then cut to the
    ''' number of rows copied and handed to the data object.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim lLast, i As Integer
        Dim sSt As String

        If Me.bDaliProd = False Then Return True

        If Me.chAkcProd.Checked = True Then
            Me.MojCenGrOrg.AkcProd = "D"
        Else
            Me.MojCenGrOrg.AkcProd = "N"
        End If

        lLast = Me.lstCenGrOrg.BrojNaRedici
        Me.GreskaProv.SetError(Me.lstCenGrOrg, "")
        oForm.staPrv.Panels(0).Text = ""
        '
        Dim porOrgBezTrga As String = ""
        ' OrgEdBez902 is Nothing after a code change and an empty array when the second query
        ' returned no rows; in the empty case UBound is -1, the loop does not run and no message
        ' is shown.
        If Me.bNe902AkoPerCen = "P" AndAlso Me.MojCenGrOrg.OrgEdBez902 IsNot Nothing Then
            Dim i2 As Integer
            For i2 = 0 To UBound(Me.MojCenGrOrg.OrgEdBez902)
                If i2 = 0 Then
                    porOrgBezTrga = Me.MojCenGrOrg.OrgEdBez902(i2)
                Else
                    porOrgBezTrga = porOrgBezTrga & ", " & Me.MojCenGrOrg.OrgEdBez902(i2)
                End If
            Next
            If porOrgBezTrga <> "" Then
                Msg.Por("cena-neprom-vo", porOrgBezTrga)
            End If

        End If
        '
        If lLast > 0 Then
            Dim iBrojStvk As Integer
            iBrojStvk = -1
            ' Grid rows are 1-based, hence i + 1; rows without a group code (the total and empty
            ' rows) do not advance iBrojStvk.
            For i = 0 To lLast - 1
                If Me.lstCenGrOrg.Pole("grorg", i + 1).Trim() <> "" Then
                    iBrojStvk = iBrojStvk + 1
#Region " Pravo prizemanje "
                    sSt = Me.lstCenGrOrg.Pole("dozv", i + 1).Trim
                    ' Any value other than "N", blank included, is stored as "D".
                    If sSt <> "N" Then sSt = "D"
                    Me.Stavki(iBrojStvk).Sifra = Me.lstCenGrOrg.Pole("grorg", i + 1).Trim
                    Me.Stavki(iBrojStvk).Iznos = Konv.TxtVoDec(Me.lstCenGrOrg.Pole("cena", i + 1))
                    Me.Stavki(iBrojStvk).CenaR = Konv.TxtVoDec(Me.lstCenGrOrg.Pole("cenar", i + 1))
                    Me.Stavki(iBrojStvk).Fleg = sSt
                    Me.Stavki(iBrojStvk).DanCeni = Me.lstCenGrOrg.Pole("danceni", i + 1)
#End Region
                End If
            Next i
            '
            ReDim Preserve Me.Stavki(iBrojStvk)
            Me.MojCenGrOrg.StavkiCeni = Me.Stavki
        End If
        '
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is refused while a grid editor has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Passes the new code to the data object, shows its current price, and clears the unit list
    ''' from the previous article before the price-list lookup refills it. Focus moves to the
    ''' purchase price only when a code was entered.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        Me.MojCenGrOrg.Sifra_Art = txtSifArt.Text
        Me.lblTekCena.Text = Me.MojCenGrOrg.TekCena.ToString()
        Me.MojCenGrOrg.OrgEdBez902 = Nothing

        Me.ProveriArtVoPerCen(Me.txtSifArt.Text)

        If txtSifArt.Text <> "" Then
            Me.ActiveControl = Me.txtNabCena
        End If
    End Sub
    Private Sub ProveriArtVoPerCen(ByVal Sifra_Art As String)
        Dim GoImaVoCen() As GoImaVoCen
        Dim lbr As Integer
        Dim retVal As Boolean = False
        lbr = -1
        Dim dr As SqlClient.SqlDataReader

        If Sifra_Art <> "" Then
            Dim br As Integer = 0
            Dim Cmd As New System.Data.SqlClient.SqlCommand
            Dim iGreska As Integer

            Try
                With Cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ArtEVoPerCenovnik"

                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))

                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int)) 'Greska
                    .Parameters("@Greska").Direction = ParameterDirection.Output

                    dr = Cmd.ExecuteReader()

                    Dim i As Integer
                    Do While dr.Read()
                        lbr = lbr + 1

                        ' The array grows by one element per row read; with no rows it stays
                        ' Nothing, which the display routine treats as no entries.
                        ReDim Preserve GoImaVoCen(lbr)

                        i = lbr
                        GoImaVoCen(i).Sifra_TipC = Konv.ObjVoStr(dr("Sifra_TipC"))
                        GoImaVoCen(i).TipCen = Konv.ObjVoStr(dr("TipCen"))
                        GoImaVoCen(i).Sifra_Art = Konv.ObjVoStr(dr("Sifra_Art"))
                        GoImaVoCen(i).Datum_Od = Konv.ObjVoDate(dr("Datum_Od"))
                        GoImaVoCen(i).Datum_Do = Konv.ObjVoDate(dr("Datum_Do"))
                        GoImaVoCen(i).Cena = Konv.ObjVoDec(dr("Cena"))
                        If GoImaVoCen(i).TipCen = "" OrElse GoImaVoCen(i).TipCen = "1" Then
                            br += 1
                        End If
                    Loop
                    dr.Close()
                    ' The output parameter is set only after the reader is closed.
                    iGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                    If iGreska = 0 Then
                        retVal = True
                    Else
                        retVal = False
                        GoImaVoCen = Nothing
                        br = 0
                    End If
                End With

                If br > 0 Then
                    If Me.bNe902AkoPerCen = "D" OrElse Me.bNe902AkoPerCen = "P" Then
                        Dim lOrgBezTrga As Integer = -1
                        Dim OrgEdBez902() As String
                        ' Starts as an empty array (upper bound -1), so OrgEdBez902 is set to an
                        ' empty array, not Nothing, when the second procedure returns no rows.
                        ReDim OrgEdBez902(lOrgBezTrga)
                        With Cmd
                            ' The same command object is reused, so it keeps its connection and
                            ' the stored-procedure command type; only the name and parameters
                            ' change.
                            .CommandText = "sp_ArtEVoPerCenovnikPoOE"

                            .Parameters.Clear()
                            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
                            dr = Cmd.ExecuteReader()
                        End With

                        With dr
                            Do While .Read()
                                lOrgBezTrga = lOrgBezTrga + 1
                                ReDim Preserve OrgEdBez902(lOrgBezTrga)
                                OrgEdBez902(lOrgBezTrga) = Konv.ObjVoStr(dr("Sifra_OE"))
                            Loop
                            .Close()
                        End With
                        Me.MojCenGrOrg.OrgEdBez902 = OrgEdBez902
                    End If
                End If
            Catch ex As Exception
                retVal = False
                MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
            End Try
        End If
        OboiLblOznaciArtVoPerCen(GoImaVoCen)
    End Sub
    ''' <summary>
    ''' Four menu entries, the first one blank.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sa(3) As String
        sa(0) = ""
        sa(1) = "a-CenGrOrg"
        sa(2) = "a-ceni_po_grorged"
        sa(3) = "a-sporedba"
        Return sa
    End Function

    ''' <summary>
    ''' Stores the purchase price on the data object and, in sales mode, recomputes every row's
    ''' margin against it.
    ''' </summary>
    Private Sub txtNabCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabCena.Validated
        'formiranje iznosi
        Me.MojCenGrOrg.Nabavna = Konv.TxtVoDec(Me.txtNabCena.Text)
        If bDaliProd Then
            Me.PresmSiteMarzi()
        End If ' marza
    End Sub

    ''' <summary>
    ''' Copies the new price into the hidden current-price column when that column is zero or
    ''' negative, or when the row's stored cena and cenar were equal. Example: cena 100 and cenar
    ''' 100, new price 120 makes cenar 120; if cenar was 95 it stays 95.
    ''' </summary>
    Private Sub txtCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Validated
        Dim DenesnaCena As Decimal = Konv.TxtVoDec(Me.txtCenaR.Text)
        If DenesnaCena <= 0 OrElse Konv.TxtVoDec(Me.lstCenGrOrg.Pole("cena")) = Konv.TxtVoDec(Me.lstCenGrOrg.Pole("cenar")) Then
            'ako nema unesena posebna zad cenata (prevz od leta) i pod na nac
            Me.txtCenaR.Text = Me.txtCena.Text
        End If
    End Sub

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Me.bDaliProd Then
            Me.PredlOdSema()
            e.Handled = True
        End If
    End Sub

    Private Sub cmdPredl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredl.Click
        Me.PredlOdSema()
    End Sub
    ''' <summary>
    ''' Needs a scheme code and a loaded article. Loads the margin scheme, and for each grid row
    ''' with a group code takes the first scheme item for that group, sets the price to the base
    ''' purchase price × (1 + margin/100) rounded by the row's zaokr rule, and stores the margin in
    ''' both marza and marzast. Rows with no matching scheme item keep their values.
    ''' </summary>
    Private Sub PredlOdSema()
        Dim Greski As Greski
        Dim SemaMarza As New BazaGrpMarza
        If Me.txtGrpMarza.Text = "" Then
            Msg.Por("nevnes-sema")
            Exit Sub
        End If
        If Me.MojCenGrOrg.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("VnArt")
            Exit Sub
        End If
        '
        Try
            Dim i, j As Integer
            Dim dNovaC, dNc As Decimal
            '
            dNc = Konv.TxtVoDec(Me.txtNabCena.Text)
            If bNabCKatArtBezDDV = "D" Then
                dNc = dNc * (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
            End If

            SemaMarza.Grupa_Marza = Me.txtGrpMarza.Text
            If SemaMarza.Podigni(True, PodigniOpcii.Postoecki, Greski) Then
                For i = 1 To Me.lstCenGrOrg.BrojNaRedici
                    If Me.lstCenGrOrg.Pole("grorg", i) <> "" Then

                        For j = 0 To UBound(SemaMarza.StavkiMarzi)
                            If SemaMarza.StavkiMarzi(j).Sif_GrOrg = Me.lstCenGrOrg.Pole("grorg", i) Then
                                If Me.lstCenGrOrg.Pole("danceni", i) = "N" Then
                                    dNovaC = UnvZaokr.Zaokr((dNc / (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))) * (1 + (SemaMarza.StavkiMarzi(j).Proc_Marza / 100)), Me.lstCenGrOrg.Pole("zaokr", i))
                                Else
                                    ' Example: purchase 100 with no percentage adjustment and a
                                    ' scheme margin of 25 gives 125 before the row's rounding rule
                                    ' is applied.
                                    dNovaC = UnvZaokr.Zaokr(dNc * (1 + (SemaMarza.StavkiMarzi(j).Proc_Marza / 100)), Me.lstCenGrOrg.Pole("zaokr", i))
                                End If
                                Me.lstCenGrOrg.Stavi("cena", i, dNovaC.ToString())
                                Me.lstCenGrOrg.Stavi("marza", i, SemaMarza.StavkiMarzi(j).Proc_Marza.ToString())
                                Me.lstCenGrOrg.Stavi("marzast", i, SemaMarza.StavkiMarzi(j).Proc_Marza.ToString())
                                Exit For
                            End If
                        Next j
                    End If
                Next i
            End If
            '
            Me.lstCenGrOrg.OsveziOdLista()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the margin of each group row from its current price and the base purchase price,
    ''' using the same DanCeni rule as DodeliOdObj. With a zero purchase price the margins are left
    ''' as they are. Errors are shown in a message box rather than passed on.
    ''' </summary>
    Private Sub PresmSiteMarzi()
        If Me.lstCenGrOrg Is Nothing Then Exit Sub 'marza presm pri inic tekst boks NC
        Try
            Dim i As Integer
            Dim dNovaM, dNovaC, dNc As Decimal
            dNc = Konv.TxtVoDec(Me.txtNabCena.Text)
            If bNabCKatArtBezDDV = "D" Then
                dNc = dNc * (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
            End If

            For i = 1 To Me.lstCenGrOrg.BrojNaRedici
                If Me.lstCenGrOrg.Pole("grorg", i) <> "" Then
                    dNovaC = Konv.ObjVoDec(Me.lstCenGrOrg.Pole("cena", i))
                    If dNc <> 0 Then
                        If Me.lstCenGrOrg.Pole("danceni", i) = "N" Then
                            dNovaM = Presm_1_Marza(dNc / (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100)), dNovaC)
                        Else
                            dNovaM = Presm_1_Marza(dNc, dNovaC)
                        End If

                        Me.lstCenGrOrg.Stavi("marza", i, dNovaM.ToString())
                    End If
                End If
            Next i
            '
            Me.lstCenGrOrg.OsveziOdLista()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Grid exit callback for the margin cell: on a group row it sets the price from the purchase
    ''' price and margin, rounded by the row's zaokr rule. Example: purchase 200, margin 10 → 220
    ''' before rounding. It always returns True.
    ''' </summary>
    Private Function Marza_Izlez() As Boolean
        If Me.txtSifGrOrg.Text.Trim() <> "" Then
            Dim dNc, dMarza As Decimal
            dMarza = Konv.TxtVoDec(Me.txtMarza.Text)
            dNc = Konv.TxtVoDec(Me.txtNabCena.Text)
            If bNabCKatArtBezDDV = "D" Then
                dNc = dNc * (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
            End If

            If Me.txtDanCeni.Text = "N" Then
                Me.txtCena.Text = UnvZaokr.Zaokr(dNc / (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100)) * (1 + (dMarza / 100)), Me.txtZaokr.Text).ToString()
            Else
                Me.txtCena.Text = UnvZaokr.Zaokr(dNc * (1 + (dMarza / 100)), Me.txtZaokr.Text).ToString(bCena)
            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Grid exit callback for the price cell: on a group row it recomputes the margin from the new
    ''' price, dividing by (1 + p/100) first for DanCeni "N". A zero purchase price leaves the
    ''' margin unchanged. It always returns True.
    ''' </summary>
    Private Function Cena_Izlez() As Boolean
        If Me.txtSifGrOrg.Text.Trim() <> "" Then
            Dim dNc, dNovaC As Decimal
            dNovaC = Konv.TxtVoDec(Me.txtCena.Text)
            dNc = Konv.TxtVoDec(Me.txtNabCena.Text)
            If bNabCKatArtBezDDV = "D" Then
                dNc = dNc * (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
            End If

            If dNc <> 0 Then
                If Me.txtDanCeni.Text = "N" Then
                    dNc = dNc / (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
                    Me.txtMarza.Text = Presm_1_Marza(dNc, dNovaC).ToString()
                Else
                    Me.txtMarza.Text = Presm_1_Marza(dNc, dNovaC).ToString()
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Margin in percent, rounded to 2 decimals with Math.Round's default to-even rule: 125 against
    ''' 100 gives 25.00, and 90 against 100 gives -10.00. A zero purchase price gives 0 instead of
    ''' dividing.
    ''' </summary>
    Private Function Presm_1_Marza(ByVal wNabCena As Decimal, ByVal wNovaCena As Decimal) As Decimal
        Dim dMarza As Decimal = 0
        If wNabCena <> 0 Then
            dMarza = Math.Round(((wNovaCena / wNabCena) - 1) * 100, 2)
        End If
        Return dMarza
    End Function

    ''' <summary>
    ''' Moves focus straight into the grid's price editor once a scheme code has been entered.
    ''' </summary>
    Private Sub txtGrpMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpMarza.Validated
        Me.ActiveControl = Me.txtCena
    End Sub

    ''' <summary>
    ''' Needs a positive purchase price and a loaded article. It reprices each group row from its
    ''' marzast value, rounded by the row's zaokr rule, then recomputes all margins so that the
    ''' visible margins reflect the rounded prices.
    ''' </summary>
    Private Sub cmdPredlPoPrethProc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlPoPrethProc.Click
        If Konv.TxtVoDec(Me.txtNabCena.Text) <= 0 Then
            Msg.Por("VnNabC")
            Exit Sub
        End If
        If Me.MojCenGrOrg.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("VnArt")
            Exit Sub
        End If
        '
        Dim i As Integer
        Dim NovaCena, PrethMarza, dNc As Decimal
        dNc = Konv.TxtVoDec(Me.txtNabCena.Text)
        If bNabCKatArtBezDDV = "D" Then
            dNc = dNc * (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100))
        End If
        '
        Try
            For i = 1 To Me.lstCenGrOrg.BrojNaRedici
                If Me.lstCenGrOrg.Pole("grorg", i) <> "" Then
                    PrethMarza = Konv.TxtVoDec(Me.lstCenGrOrg.Pole("marzast", i))
                    If Me.lstCenGrOrg.Pole("danceni", i) = "N" Then
                        NovaCena = UnvZaokr.Zaokr(dNc / (1 + (Konv.TxtVoDec(Me.lblPOsn.Text) / 100)) * (1 + (PrethMarza / 100)), Me.lstCenGrOrg.Pole("zaokr", i))
                    Else
                        NovaCena = UnvZaokr.Zaokr(dNc * (1 + (PrethMarza / 100)), Me.lstCenGrOrg.Pole("zaokr", i))
                    End If
                    Me.lstCenGrOrg.Stavi("cena", i, NovaCena.ToString())
                End If
            Next i
            PresmSiteMarzi()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the data object's promotion flag in step with the checkbox: "D" when checked and "N"
    ''' otherwise; ProveriStavki sets it again on accept.
    ''' </summary>
    Private Sub chAkcProd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chAkcProd.CheckedChanged
        Dim lPromSost As Boolean = True
        If chAkcProd.Checked = lPromSost Then
            Me.MojCenGrOrg.AkcProd = "D"
        Else
            Me.MojCenGrOrg.AkcProd = "N"
        End If
    End Sub

    ''' <summary>
    ''' Stores the second purchase price only; unlike the first, it does not trigger any margin
    ''' recalculation.
    ''' </summary>
    Private Sub txtNabCena1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabCena1.Validated
        Me.MojCenGrOrg.NabCenaDrBaza = Konv.TxtVoDec(Me.txtNabCena1.Text)
    End Sub
End Class
