' Runs a return against an invoice: the user enters an org unit, a document code and a number, and
' when MojDokr raises DodeliOdObj, PodigniDokr checks the invoice, finds its realized order and
' any return sub-order, then PodigniStavki fills the grid with delivered and returned quantities.
' The flags wDaliPovratnica, wDaliMagStvar and wDaliIzmenaPovrat are set while loading and cleared
' by Odnovo, and they decide both how the grid is filled and which path IzvrsiObrabotka takes.
' While the return is not yet realized, saving creates or updates a return order with code 66,
' links a new one as a sub-order and posts a nalog. Once the return is realized, saving cuts the
' invoice items by the scanned warehouse quantities, sets realized quantities and closes the
' invoice with status S. Each save runs in one SqlTransaction that is rolled back if any step
' fails.
Imports WTrgP
Imports System.Data.SqlClient

Namespace Global.WTrgP
   Public Class ObrPovratOdFakt
      Inherits ObrOpst
#Region "Akt Vnatresni Varijabli "
      ''' <summary>
      ''' Set True when focus enters a text box in the item panel and False when it enters a header
      ''' field or button. MozePreviewNavig reads it to block preview navigation while the grid is
      ''' in use.
      ''' </summary>
      Private bGridAktiven As Boolean
#End Region
#Region "Akt Kontroli"
      ''' <summary>
      ''' The invoice being returned. It is declared WithEvents, so its DodeliOdObj event drives
      ''' PodigniDokr.
      ''' </summary>
      Private WithEvents MojDokr As BazaDokr
      ''' <summary>
      ''' PorakaCekajTemp is created in DrugoLoad and shown around the load in cmdPrik_Click, so
      ''' that click handler relies on DrugoLoad having run first.
      ''' </summary>
      Protected PorakaCekajTemp, PorakaCekajPredl As JaviPor
      Private bCenaFormat As String
      Private bKolicFormat As String
      Private bPakuvFormat As String
      Private resMat As ResN = ResNasi.ResMatDaj()
#End Region
#Region "Podatoci za stavri"
      ''' <summary>
      ''' True when warehouse rows were found for the return sub-order. The grid's return quantities
      ''' then come from those rows, and OdiVoNovRed refuses a quantity lower than them.
      ''' </summary>
      Private wDaliMagStvar As Boolean
      ''' <summary>
      ''' True while a return order is still to be made or edited. It becomes False once the return
      ''' sub-order is realized ("D"), which switches IzvrsiObrabotka to adjusting the invoice.
      ''' Odnovo sets it back to True.
      ''' </summary>
      Private wDaliPovratnica As Boolean = True
      ''' <summary>
      ''' True when an existing return order is being changed rather than a new one created. It
      ''' stops IzvrsiObrabotka from filling a fresh header and from writing the sub-order link a
      ''' second time.
      ''' </summary>
      Private wDaliIzmenaPovrat As Boolean
      ''' <summary>
      ''' Sub-orders of the invoice's order, filled by DajPodNaracki. Only the first one of type
      ''' Povratnica is used.
      ''' </summary>
      Private wPodNaracki() As UnvNarForm.NarPodNar
      ''' <summary>
      ''' Order ID of that return sub-order, or -1 after Odnovo.
      ''' </summary>
      Private wNarID_Povrat As Integer
      ''' <summary>
      ''' Order ID found for the invoice's real key in PodigniDokr. It becomes the parent in the
      ''' sub-order link, and a zero or a failed lookup rejects the invoice.
      ''' </summary>
      Private wNarIDOdDokr As Integer
      ''' <summary>
      ''' The return order. It is loaded with its items when a return sub-order exists, or given a
      ''' new header in IzvrsiObrabotka.
      ''' </summary>
      Private MojNaracPovrat As New BazaNaracki
      ''' <summary>
      ''' Warehouse rows loaded by the return sub-order's order ID. NajdiKolicOdMagStavr sums them
      ''' per article.
      ''' </summary>
      Private MojMagStavrPovrat() As BazaMagStavr.MagStavrStav
#End Region
      Private resPorTek As ResN = ResNasi.ResPorDaj()
      ''' <summary>
      ''' Order code given to a new return order in IzvrsiObrabotka.
      ''' </summary>
      Private bSifraNarZaPovratBRZ As String = "66"
      ''' <summary>
      ''' Gates both the nalog posting for a return order and the whole invoice-adjustment path. It
      ''' starts True and nothing in this class changes it.
      ''' </summary>
      Private bSakamIzmenaNaFaktura As Boolean = True

      ''' <summary>
      ''' The invoice object is created after InitializeComponent, and assigning the WithEvents
      ''' field hooks its DodeliOdObj handler.
      ''' </summary>
      Public Sub New(ByVal AktMoznost As String)
         MyBase.New("", AktMoznost)
         InitializeComponent()

         MojDokr = New BazaDokr
      End Sub

      Protected Overrides Function ImeObrabotka() As String
         Return ""
      End Function


      Protected Overrides Function ImaDodOpc() As Boolean
         Return False
      End Function
      Protected Overrides Function ImaPonisti() As Boolean
         Return True
      End Function

      ''' <summary>
      ''' Builds the header group (three key fields, operator, delivery date), then the item grid
      ''' inside pnlStavki. It then hooks the focus handlers and marks the three key fields with
      ''' DelOdKluc.
      ''' </summary>
      Protected Overrides Sub NacrtajEkran()
         GreskaProv.ContainerControl = Me
         OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1100)
         SetirajParamForma(TekProm.TipoviMaski.Gusta)
         NovGroup(grboxOsn)
         DodPoleOpis("p-OE", 3, lblSifOe, txtSifOe, lblImeOe, 30)
         DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
         DodPole("m-brdok", 8, lblBrDok, txtBrDok)
         DodPoleDesnoOpis("p-operator", 6, lblOperator, txtOperator, lblImeOperator, 8)
         DodButton("prazen", 10, cmdPrik)
         cmdPrik.Text = resTek.GetStrRob("m-prikazi") & " (F4)"
         DodPoleDesno("m-dat-ispor", 8, lblDatumIsp, txtDatumIsp)
         txtDatumIsp.Value = Date.Today
         DodLabela("", lblLegenda)
         ZavrsiGroup(810)
         NovBezGroup()

         Dim fontTekNum10, fontTekNum9 As Font
         Dim fontTekst10 As New Font(TekProm.fontTek, 10)
         fontTekNum10 = New Font(TekProm.fontTekNum, 10)
         fontTekNum9 = New Font(TekProm.fontTekNum, 9)

         '######### posle definiraj kontrolata MojList
         pnlStavki.Location = New System.Drawing.Point(5, 160)
         pnlStavki.Size = New System.Drawing.Size(810, 210)
         MojList = New NasLstEd("MojLstFakt", 1, 5, 800, 200, Nothing, True, fontTekNum9, fontTekst10)
         With MojList
            .TabIndex = 0
            .MozeBrisenjeRed = False
            .PocniCrtanje()
            ' Column order must match the string array built in PodigniStavki: article, name,
            ' unit, delivered, returned, price, rabat, tax flag, then the hidden warehouse
            ' quantity.
            .DodajKolona("sifra_art", resTek.GetStrRob("m-sifart"), txtPloviSifraArt, 90, True, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtPloviImeArt, 300, True, Nothing)
            .DodajKolona("edmera", resTek.GetStrRob("m-edmskr"), txtPloviEdMera, 40, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("isporacani"), txtPloviKolic, 80, True, Nothing)
            ' kolicPovrat is the only column added with False as its fifth argument. It is the
            ' column that PodigniStavki fills with the return quantity and that OdiVoNovRed and
            ' the + key work on.
            .DodajKolona("kolicPovrat", resTek.GetStrRob("m-zavrak"), txtPloviKolicPovrat, 80, False, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtPloviCena, 60, True, Nothing)
            .DodajKolona("rabat", resTek.GetStrRob("m-rabat"), txtPloviRabat, 60, True, Nothing)
            .DodajKolona("danokDali", resTek.GetStrRob("mp-So_danok"), txtPloviDanok, 60, True, Nothing)
            ' Zero width hides this column. It carries the summed warehouse quantity that
            ' OdiVoNovRed and IzvrsiObrabotka read back.
            .DodajKolona("kolicPovratMagStavr", "", txtPloviKolicMagStavr, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is registered as the row callback and returns False to reject a row's
            ' quantities.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
         End With
         pnlStavki.Controls.AddRange(New Control() {MojList, txtPloviSifraArt, txtPloviImeArt, txtPloviEdMera, txtPloviKolic, txtPloviKolicPovrat, _
                                       txtPloviCena, txtPloviRabat, txtPloviDanok})
         Me.Controls.AddRange(New Control() {pnlStavki})
         ZavrsiNovBezGroup()
         DodajHandleri()
         MojList.Pocni()
         txtSifOe.DelOdKluc = True
         txtSifDok.DelOdKluc = True
         txtBrDok.DelOdKluc = True

      End Sub

      ''' <summary>
      ''' Cancel clears the grid, the flags and both business objects, and re-enables the key
      ''' fields.
      ''' </summary>
      Protected Overrides Sub IzvrsiPonistuvanje()
         Odnovo(True)
         Me.ActiveControl = txtSifOe
      End Sub

      ''' <summary>
      ''' DoEvents lets the wait message paint before the work starts. Odnovo(False) clears the grid
      ''' and flags but leaves the keys as typed, and the keys are then trimmed into MojDokr. If any
      ''' of the three is blank, focus just returns to the org unit field.
      ''' </summary>
      Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click

         PorakaCekajTemp.Javi()
         Application.DoEvents()
         If txtSifOe.Text.Trim <> "" AndAlso txtSifDok.Text.Trim <> "" AndAlso txtBrDok.Text.Trim <> "" Then
            Me.Odnovo(False)
            MojDokr.Odnovo()
            MojNaracPovrat.Odnovo()

            MojDokr.Sifra_oe = txtSifOe.Text.Trim
            MojDokr.Sifra_dok = txtSifDok.Text.Trim
            MojDokr.Broj_dok = txtBrDok.Text.Trim
         Else
            Me.ActiveControl = txtSifOe
         End If
         PorakaCekajTemp.Brisi()
      End Sub

      ''' <summary>
      ''' Widens the form to the panel, places lblObjasni just above the operator field and creates
      ''' the wait message. It keeps the operator field disabled until Cepnato locks an invoice.
      ''' </summary>
      Protected Overrides Sub DrugoLoad()
         txtSifOe.Text = ""
         Me.Width = pnlStavki.Width + 100
         Me.Controls.Add(lblObjasni)
         lblObjasni.Size = New Drawing.Size(300, 35)
         lblObjasni.Location = New Drawing.Point(lblOperator.Left, lblOperator.Top - 22)
         lblObjasni.BringToFront()


         lblLegenda.Width = 400
         lblLegenda.Font = New System.Drawing.Font(TekProm.fontTekNum, 11)

         PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
         ForsirajNajlevoNajgore()
         pnlStavki.BackColor = pnlLev.BackColor
         txtOperator.Enabled = False
         TekstPoraki.Visible = True
         TekstPoraki.Height = 100
         DefKontrola(True)
      End Sub

      ''' <summary>
      ''' The argument is not used; focus always goes to the org unit field.
      ''' </summary>
      Private Sub DefKontrola(ByVal wGore As Boolean)
         Me.ActiveControl = txtSifOe
      End Sub

      ''' <summary>
      ''' Fixed form height, also passed to OpstiPodatociForma in NacrtajEkran.
      ''' </summary>
      Protected Overrides Function TocnaVisina() As Integer
         Return 580
      End Function

      ''' <summary>
      ''' Header controls get Pole_Enter and panel text boxes get Pole_Enter1, so bGridAktiven
      ''' follows whichever area last took focus.
      ''' </summary>
      Private Sub DodajHandleri()

         DodajHandleriBlok(grboxOsn)

         Dim MojaKontrola As Control
         For Each MojaKontrola In pnlStavki.Controls
            If TypeOf MojaKontrola Is OpstTextBox Then
               AddHandler MojaKontrola.Enter, AddressOf Pole_Enter1
            End If
         Next
      End Sub

      Private Sub DodajHandleriBlok(ByVal MojBlok As System.Windows.Forms.Control)
         Dim MojaKontrola As Control

         For Each MojaKontrola In MojBlok.Controls
            If TypeOf MojaKontrola Is OpstTextBox _
                OrElse TypeOf MojaKontrola Is DatumTextBox OrElse TypeOf MojaKontrola Is System.Windows.Forms.Button Then
               AddHandler MojaKontrola.Enter, AddressOf Pole_Enter
            End If
         Next
      End Sub


      Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
         bGridAktiven = False
      End Sub

      Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
         bGridAktiven = True
      End Sub

      Protected Overrides Function MozePreviewNavig() As Boolean
         If bGridAktiven Then
            Return False
         End If
         Return True

      End Function
      ''' <summary>
      ''' Pressing + in the return cell copies the delivered quantity and moves to the next row, so
      ''' the whole line is returned. The + character itself is swallowed.
      ''' </summary>
      Private Sub txtKolicPovrat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPloviKolicPovrat.KeyPress
         Dim tt As String = e.KeyChar
         If tt = "+" Then
            e.Handled = True
            txtPloviKolicPovrat.Text = txtPloviKolic.Text
            MojList.OdiVoNarednaRedica()
         End If
      End Sub
      ''' <summary>
      ''' A positive return above the delivered quantity is refused: delivered 10 and typed 12
      ''' fails. When warehouse rows exist, the return may not drop below what was already scanned:
      ''' scanned 4 and typed 3 fails, while 4 or more passes. A zero return skips the first check.
      ''' </summary>
      Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean

         Dim wKolicIsporac, wKolicPovrat, wKolicPovratMagst As Decimal

         wKolicIsporac = Konv.ObjVoDec(MojList.Pole("kolic"))
         wKolicPovrat = Konv.ObjVoDec(MojList.Pole("kolicPovrat"))
         wKolicPovratMagst = Konv.ObjVoDec(MojList.Pole("kolicPovratMagStavr"))

         If wKolicPovrat > 0 And wKolicPovrat > wKolicIsporac Then
            MsgBox("Pogolema kolicina od inicijalnata naracka")
            Return False
         End If

         If wKolicPovratMagst >= 0 AndAlso wKolicPovrat < wKolicPovratMagst AndAlso wDaliMagStvar = True Then
            MsgBox("Veke e primena kolicina :" & wKolicPovratMagst.ToString(bKolicFormat))
            Return False
         End If
         Return True
      End Function
      ''' <summary>
      ''' F4 is only marked handled here; the show button's caption advertises it.
      ''' </summary>
      Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
         If e.KeyCode = Keys.F4 Then
            e.Handled = True
         End If
      End Sub
#Region " sobiranje na Narachka "

      ''' <summary>
      ''' Called when the grid is filled. It locks the invoice key fields and opens the operator
      ''' field for input.
      ''' </summary>
      Private Sub Cepnato()
         OvozmoziKontroli(False)
      End Sub

      ''' <summary>
      ''' False locks the keys and clears and enables the operator field. True clears the keys and
      ''' their name labels, enables them, disables the operator field and focuses the org unit.
      ''' </summary>
      Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)
         If Ovozm = False Then
            txtSifOe.Enabled = False
            txtSifDok.Enabled = False
            txtBrDok.Enabled = False
            txtOperator.Enabled = True
            txtOperator.Text = ""
            lblImeOperator.Text = ""
         Else
            txtSifOe.Text = ""
            txtSifOe.Enabled = True
            lblImeOe.Text = ""

            txtSifDok.Text = ""
            txtSifDok.Enabled = True
            lblImeDok.Text = ""

            txtBrDok.Text = ""
            txtBrDok.Enabled = True

            txtOperator.Enabled = False

            Me.ActiveControl = txtSifOe
         End If
      End Sub

      ''' <summary>
      ''' Copies the text untrimmed on validation; cmdPrik_Click later writes trimmed values.
      ''' </summary>
      Private Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
         MojDokr.Sifra_oe = txtSifOe.Text
      End Sub

      Private Sub txtSifra_dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
         MojDokr.Sifra_dok = txtSifDok.Text
      End Sub

      Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
      End Sub
      ''' <summary>
      ''' PodigniDokr runs whenever MojDokr raises DodeliOdObj.
      ''' </summary>
      Private Sub MojDokr_DodeliOdObj() Handles MojDokr.DodeliOdObj
         PodigniDokr()
      End Sub
      ''' <summary>
      ''' The checks run in order, and any failure shows a message and resets the form. The invoice
      ''' needs items, a zero Broj_nal, a status other than S and a linked order ID, and that order
      ''' must be realized. The return sub-order then sets the flags and the legend before the grid
      ''' is filled.
      ''' </summary>
      Private Sub PodigniDokr()

         Dim i As Integer = 0

         TekstPoraki.Text = ""
         lblObjasni.Text = ""
         lblObjasni.BackColor = lblImeOe.BackColor
         If (MojDokr.Stavki Is Nothing OrElse UBound(MojDokr.Stavki) < 0) Then
            Msg.Por("p-nemaStavr")
            Odnovo(True)
            Exit Sub
         End If

         ' A document with a positive Broj_nal is refused.
         If MojDokr.Broj_nal > 0 Then
            Msg.Norrelor("prokn-dok", "", DaNe.Da, True, "KopceVORED", "pregled")
            Odnovo(True)
            Exit Sub
         End If

         ' S is the status IzvrsiObrabotka writes through StaviStatusDok after adjusting the
         ' invoice, so such an invoice has already been processed.
         If MojDokr.DokrStat.Trim = "S" Then
            Msg.Por("p-vekeZatvPovrat")
            Odnovo(True)
            Exit Sub
         End If

         If Not UnvNarVoDokr.DajNarIdZaSlozenKluc(MojDokr.RealOe, MojDokr.RealDok, MojDokr.RealBroj, wNarIDOdDokr) OrElse wNarIDOdDokr = 0 Then
            Msg.Por("p-nemaNarWMS")
            Odnovo(True)
            Exit Sub
         End If

         '########## Naracka mora da bide realizirana za da se pravi povrat vo maket #########
         If UnvNarForm.DaliRealiziranaNaracka(wNarIDOdDokr) = False Then
            Msg.Por("p-dokUsteSprema")
            Odnovo(True)
            Exit Sub
         End If

         ' ########## Najdi podnaracki 
         If UnvNarForm.DajPodNaracki("", "", "", wNarIDOdDokr, "", False, "", "", wPodNaracki) Then
            ' If no return sub-order is among them, wDaliPovratnica keeps its current value, which
            ' is True after Odnovo.
            If (Not wPodNaracki Is Nothing) AndAlso UBound(wPodNaracki) >= 0 Then
               For i = 0 To UBound(wPodNaracki)
                  If wPodNaracki(i).TipPodnar = TipPodNaracka.Povratnica Then
                     wNarID_Povrat = wPodNaracki(i).NarID_PodNar
                     Dim NarId As Integer = wNarID_Povrat
                     Dim SO, SN, BN As String
                     ' Loading the existing return order with its items marks this as an edit. If
                     ' the items cannot be loaded, the method stops before the grid is filled.
                     If UnvNarForm.NajdiNarPoNarID(NarId, SO, SN, BN, Nothing) Then
                        MojNaracPovrat.ForsNov = False
                        If Not MojNaracPovrat.Podigni(SO, SN, BN, PodigniOpcii.SoStavki) Then
                           Msg.Por("p-nePodig-nar")
                           Exit Sub
                        End If
                        wDaliIzmenaPovrat = True
                     End If

                     ' ########## Najdi ja vo magb-stavr
                     If BazaMagStavr.UnvPodigniMagStavr_PoNarID(cn, wPodNaracki(i).NarID_PodNar, MojMagStavrPovrat) = True Then
                        ' wDaliMagStvar is True only when the lookup succeeds and returns at least
                        ' one row.
                        If UBound(MojMagStavrPovrat) >= 0 Then
                           wDaliMagStvar = True
                        Else
                           wDaliMagStvar = False
                        End If
                     Else
                        wDaliMagStvar = False
                     End If

                     ' Only the first return sub-order is considered. A realized one ("D") means
                     ' the return is done and the invoice itself is to be adjusted.
                     If wPodNaracki(i).Realiziran = "D" Then
                        wDaliPovratnica = False
                        Exit For
                     End If
                     wDaliPovratnica = True
                     Exit For
                  End If
               Next
            End If
         Else
            ' If the sub-order lookup fails, the invoice is treated as needing a new return.
            wDaliPovratnica = True
         End If

         '########## Poraka dali postoi de Sakame da napravime povratnica odnosno dokr-nar 66
         If wDaliPovratnica = True Then
            ' For a new or editable return the legend prompts for a return order. Otherwise it
            ' names the existing return order by replacing "__" with its key.
            lblLegenda.Text = resTek.GetStrRob("m-napraviPovrat-Nar")
         Else
            lblLegenda.Text = resTek.GetStrRob("m-napraviDokr-Nar").Replace("__", UnvFormat.OeDokBroj(MojNaracPovrat.Sifra_oe, MojNaracPovrat.Sifra_Nar, MojNaracPovrat.Broj_Nar))
         End If

         PodigniStavki()

      End Sub

      ''' <summary>
      ''' For a new return with no scans, each row shows 0 and the grid is editable. An edited
      ''' return shows the quantity from the return order. With scanned rows both the visible and
      ''' hidden columns show the scanned sum, so scans of 3 and 2 give 5. For a realized return the
      ''' grid is read-only and shows the scanned sum or 0.
      ''' </summary>
      Private Sub PodigniStavki()
         '##########  Sekoja stavka od dokr se odnesuva na zbir od kol vo magstavr
         '            Ne vo naracka bidejdi taa nema da go smeni statusot

         Dim rr As Int32 = 0, kk As Int32 = UBound(MojDokr.Stavki)
         Dim MojaCena, KolicIsporac, KolicPovratNaracPov, KolicPovratMagStav As Decimal
         Dim pStrStavr, pImeArt, pEdMera, pDanDokCena As String
         Dim PodUces As Decimal

         Try
            Cepnato()
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            ' ##########  Samo iformacisko da vidis kolkava e vkupnata real kolicina ##########
            With MojDokr
               For rr = 0 To kk
                  pStrStavr = .Stavki(rr).STSifra_Art
                  pImeArt = .Stavki(rr).STImeArt
                  pEdMera = .Stavki(rr).STEdMera
                  KolicIsporac = .Stavki(rr).STKolic
                  MojaCena = .Stavki(rr).STDokCena
                  PodUces = .Stavki(rr).STUces
                  pDanDokCena = .Stavki(rr).STDanDokCena
                  If wDaliPovratnica = True Then
                     '########## Definiraj gi kontrolite
                     MojList.EditabilenGrid = True
                     If wDaliMagStvar = False Then
                        If wDaliIzmenaPovrat = True Then
                           KolicPovratNaracPov = NajdiKolicOdNaracPovrat(pStrStavr)
                           KolicPovratMagStav = KolicPovratNaracPov
                        Else
                           KolicPovratNaracPov = 0
                           KolicPovratMagStav = 0
                        End If
                     Else
                        ' Scanned rows mean a return order already exists, so saving must update
                        ' it rather than build a new header and link.
                        wDaliIzmenaPovrat = True
                        KolicPovratMagStav = NajdiKolicOdMagStavr(pStrStavr)
                        KolicPovratNaracPov = KolicPovratMagStav
                     End If
                  Else
                     MojList.EditabilenGrid = False
                     If wDaliMagStvar = True Then
                        KolicPovratMagStav = NajdiKolicOdMagStavr(pStrStavr)
                        KolicPovratNaracPov = KolicPovratMagStav
                     Else
                        KolicPovratNaracPov = 0
                        KolicPovratMagStav = 0
                     End If
                  End If
                  ' PodUces is shown with up to three decimals, and the array order must match the
                  ' columns defined in NacrtajEkran.
                  MojList.DodajRedica(New String() {pStrStavr, pImeArt, pEdMera, KolicIsporac.ToString(bKolicFormat), KolicPovratNaracPov.ToString(bKolicFormat), MojaCena.ToString(bCenaFormat), _
                                       PodUces.ToString("0.###"), pDanDokCena, KolicPovratMagStav.ToString(bKolicFormat)})
               Next
            End With
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
         Catch ex As Exception
            MessageBox.Show(ex.GetBaseException().ToString & " " & ex.Message)
         End Try

      End Sub

      ''' <summary>
      ''' Sums Kolic over all warehouse rows whose article code matches exactly, without trimming.
      ''' It returns 0 when nothing matches or no rows are loaded.
      ''' </summary>
      Private Function NajdiKolicOdMagStavr(ByVal Sifra_Art As String) As Decimal
         Dim bb As Int32
         Dim KolicIseporacana As Decimal = 0

         bb = 0
         If Not MojMagStavrPovrat Is Nothing AndAlso UBound(MojMagStavrPovrat) >= 0 Then
            For bb = 0 To UBound(MojMagStavrPovrat)
               If MojMagStavrPovrat(bb).Sifra_Art = Sifra_Art Then
                  KolicIseporacana += MojMagStavrPovrat(bb).Kolic
               End If
            Next
         End If
         Return KolicIseporacana
      End Function

      ''' <summary>
      ''' The same sum over the return order's items, adding STKolic for each matching article.
      ''' </summary>
      Private Function NajdiKolicOdNaracPovrat(ByVal Sifra_Art As String) As Decimal
         Dim bb As Int32
         Dim KolicIseporacana As Decimal = 0

         bb = 0
         If Not MojNaracPovrat Is Nothing AndAlso UBound(MojNaracPovrat.Stavki) >= 0 Then
            For bb = 0 To UBound(MojNaracPovrat.Stavki)
               If MojNaracPovrat.Stavki(bb).STSifra_Art = Sifra_Art Then
                  KolicIseporacana += MojNaracPovrat.Stavki(bb).STKolic
               End If
            Next
         End If
         Return KolicIseporacana
      End Function
#End Region
#Region " Setiranje na parametri "
      ''' <summary>
      ''' Sets the numeric settings of the delivered, returned and price navigation boxes. Both
      ''' quantity boxes get TekParam.KDec and share bKolicFormat, and the price box gets
      ''' bCenaFormat.
      ''' </summary>
      Private Sub PostaviNumParam()

         Me.txtPloviKolic.PostaviFormat(0, TekParam.KDec, 99999999, bKolicFormat)
         Me.txtPloviKolicPovrat.PostaviFormat(0, TekParam.KDec, 99999999, bKolicFormat)
         Me.txtPloviCena.PostaviFormat(2, 5, 100000000, bCenaFormat)
      End Sub

#End Region

#Region " Odnovo "

      ''' <summary>
      ''' Leaves the grid with one empty row and optionally unlocks the keys. It clears the invoice
      ''' and the return order and restores every flag and ID: IDs to -1, wDaliPovratnica to True
      ''' and the other two flags to False.
      ''' </summary>
      Protected Sub Odnovo(ByVal resetKontroli As Boolean)

         MojList.PocniCrtanje()
         MojList.BrisiLista()
         MojList.DodajRedica()
         MojList.ZavrsiCrtanjeBezFokus()
         MojList.PocniBezFokus()
         If resetKontroli Then
            Me.OvozmoziKontroli(True)
         End If
         MojDokr.Odnovo()
         MojNaracPovrat.Odnovo()

         ReDim Me.wPodNaracki(-1)
         Me.wNarID_Povrat = -1
         wNarIDOdDokr = -1
         wDaliPovratnica = True
         wDaliMagStvar = False
         wDaliIzmenaPovrat = False
         lblLegenda.Text = ""
      End Sub

#End Region
      ''' <summary>
      ''' wDaliPovratnica chooses between building the return order and adjusting the invoice.
      ''' Messages accumulate in TekstPoraki, green on success and red on failure. The form is reset
      ''' only when no error occurred, so failures stay on screen.
      ''' </summary>
      Protected Overrides Sub IzvrsiObrabotka()
         Dim aRez As Greski
         Dim r, i As Int32
         Dim KolicIseporacana, KolicPorakana, KolicMagStv As Decimal
         Dim NetoTransakcija As Boolean
         Dim xStavrID As String

         Dim brVratNar As Int32 = MojList.BrojNaRedici
         Dim Tra As SqlTransaction
         Dim strRez As String = ""
         Dim ErVraten As Boolean = False
         Dim brvnat As Int32 = -1

         Dim bVratenaNar As New BazaNaracki

         Dim MojaOdrPov As StaNaracki
         Dim MojiOdrPovrat() As StaNaracki
         Dim kk As Int32
         Dim OOko As String = ""

         TekstPoraki.Text = ""
         TekstPoraki.BackColor = Color.White
         lblObjasni.Text = ""
         lblObjasni.BackColor = lblImeOe.BackColor
         ' Only a new return gets a header: the org unit from the invoice, code 66, the next
         ' number, the invoice customer and today's date from the server. An edited return keeps
         ' its loaded header.
         If wDaliPovratnica = True AndAlso Not wDaliIzmenaPovrat Then
            MojNaracPovrat.Sifra_oe = MojDokr.Sifra_oe
            MojNaracPovrat.Sifra_Nar = Me.bSifraNarZaPovratBRZ
            MojNaracPovrat.Broj_Nar = MojNaracPovrat.SledenBroj

            MojNaracPovrat.ForsNov = True
            MojNaracPovrat.Sifra_Kup = MojDokr.Sifra_Kup
            MojNaracPovrat.Datum_dok = TekParam.ZemiDenesenDatumOdServer
         ElseIf (wDaliPovratnica = True AndAlso wDaliIzmenaPovrat = True) Then
         End If

         ' Kreiralaj Povratnica Naracka-->stava vrateno na Naracka
         If wDaliPovratnica = True Then
            ReDim MojiOdrPovrat(-1)
            ' Items copied from the invoice serve as templates, and grid rows are matched to them
            ' by article code.
            bVratenaNar.KopirajOdDokr(MojDokr, True, False, True, False, True, True, True)
            ' Grid rows are addressed from 1. A row is kept when its return quantity is positive;
            ' when scans exist, every article row is kept, so a scanned article returned at 0 is
            ' still written. The matched invoice item supplies the prices, and its STKolic is
            ' replaced by the returned quantity.
            For kk = 0 To (brVratNar - 1)
               KolicIseporacana = Konv.ObjVoDec(MojList.Pole("kolic", kk + 1))
               KolicPorakana = Konv.ObjVoDec(MojList.Pole("kolicPovrat", kk + 1))
               KolicMagStv = Konv.ObjVoDec(MojList.Pole("kolicPovratMagStavr", kk + 1))
               OOko = Konv.ObjVoStr(MojList.Pole("sifra_art", kk + 1))
               If OOko.Trim <> "" Then
                  If KolicPorakana > 0 OrElse Me.wDaliMagStvar = True Then
                     If ObrPovratOdFakt.DajStaNarStavkaPoSifra(bVratenaNar.Stavki, OOko, MojaOdrPov) Then
                        brvnat += 1
                        ReDim Preserve MojiOdrPovrat(brvnat)
                        MojiOdrPovrat(brvnat) = MojaOdrPov
                        MojiOdrPovrat(brvnat).STKolic = KolicPorakana
                     Else
                        MsgBox("Stavkata " + OOko + " ja nema vo fakturata.")
                     End If
                  End If
               End If
            Next
            ' With no qualifying row nothing is saved, and since ErVraten stays False the form is
            ' simply reset.
            If brvnat >= 0 Then
               With MojNaracPovrat
                  Try
                     .Stavki = MojiOdrPovrat
                     .NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, "")
                     Tra = cn.BeginTransaction
                     If .Zacuvaj(aRez, Tra) = True Then
                        'mora da zapise vo aspp vo nar-podnaracki da ja pamti vrskata
                        If wDaliIzmenaPovrat = False Then
                           ' The link from the invoice's order to the new return order is written
                           ' only on the first save, inside the same transaction.
                           If ObrPodelNar.ZacuvajNarPodelnar(TipPodNaracka.Povratnica, "W", wNarIDOdDokr, .NarID, Tra) = False Then
                              ErVraten = True
                              TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("p-ne-podNar-zacuv") & ": " & wNarIDOdDokr.ToString & " :->" & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & Chr(13) & Chr(10)
                           Else
                              TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("p-zacuvPodNar") & ": " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & Chr(13) & Chr(10)
                           End If
                        End If

                        If ErVraten = False Then
                           If bSakamIzmenaNaFaktura = True Then
                              ' Posts the nalog for the return order, passing the invoice's storno
                              ' document code, the delivery date and the operator. strRez receives
                              ' the failure text.
                              If ObrZbMarkPrevNalog.PostaviNalog(.Sifra_oe, .Sifra_Nar, .Broj_Nar, MojDokr.Sifra_Dok_Storno, MojDokr.Sifra_oe, _
                                                                 txtDatumIsp.Value, "NAR_BRZA", MojDokr.Sifra_prim, "D", txtOperator.Text.Trim, Tra, strRez) = False Then
                                 ErVraten = True
                                 TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("m-neVnes-nalog") & " : " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & " : " & strRez & Chr(13) & Chr(10)
                              Else
                                 TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("m-uspehVnes-nalog") & " : " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & " : " & Chr(13) & Chr(10)
                              End If
                           End If
                        Else
                           ErVraten = True
                        End If

                        If ErVraten = True Then
                           Tra.Rollback()
                           TekstPoraki.BackColor = Color.Red
                           TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("nevneseno") & " " & _
                           UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & " : " & _
                           aRez.Poraka & Chr(13) & Chr(10)
                        Else
                           Tra.Commit()
                           lblObjasni.Text = resTek.GetStrRob("p-povratBrz-Nar").Replace("__", UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar))
                           lblObjasni.BackColor = Color.LightYellow
                           TekstPoraki.BackColor = Color.Green
                           TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("vneseno") & " " & _
                           UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & Chr(13) & Chr(10)
                        End If
                     Else
                        ErVraten = True
                        Tra.Rollback()
                        TekstPoraki.BackColor = Color.Red
                        TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("nevneseno") & " " & _
                        UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & " : " & _
                        aRez.Poraka & Chr(13) & Chr(10)
                     End If
                  Catch ex As Exception
                     ErVraten = True
                     ' After an exception the rollback is attempted and its own failure is
                     ' ignored, so the original message is the one shown.
                     Try
                        Tra.Rollback()
                     Catch exRollback As Exception
                     End Try
                     TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("nevneseno") & " " & _
                     UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar) & " : " & _
                     ex.Message & Chr(13) & Chr(10)
                  End Try
               End With
            End If
         Else
            ' The return is realized, so the invoice items are reduced by the scanned quantities
            ' and the invoice is closed.
            If bSakamIzmenaNaFaktura = True Then
               Dim stavrI As Int32 = -1
               Dim MojiStavri() As Stavr
               Dim MagKolic, NovaKol As Decimal

               ReDim MojiStavri(-1)
               With MojDokr
                  If UBound(MojMagStavrPovrat) >= 0 Then
                     ' Sized to the full item count, then trimmed to stavrI. If every item is
                     ' dropped, the invoice is left with an empty item list.
                     ReDim MojiStavri(UBound(.Stavki))
                     ' For each invoice item, the summed scanned rows with the same article are
                     ' subtracted. Invoiced 10 and scanned 4 leaves 6. Scanned 10 or more drops
                     ' the item. Items with no scanned row are kept unchanged.
                     For r = 0 To UBound(.Stavki)
                        NetoTransakcija = True
                        xStavrID = .Stavki(r).STSifra_Art
                        For i = 0 To UBound(MojMagStavrPovrat)
                           If xStavrID = MojMagStavrPovrat(i).Sifra_Art Then
                              MagKolic = .Stavki(r).STKolic
                              NovaKol = NajdiKolicOdMagStavr(xStavrID)
                              If MagKolic - NovaKol > 0 Then
                                 .Stavki(r).STKolic = MagKolic - NovaKol
                                 Exit For
                              Else
                                 NetoTransakcija = False
                                 Exit For
                              End If
                           End If
                        Next
                        If NetoTransakcija = True Then
                           stavrI += 1
                           MojiStavri(stavrI) = .Stavki(r)
                        End If
                     Next
                     ReDim Preserve MojiStavri(stavrI)
                     .Stavki = MojiStavri
                     .NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, MojDokr.Kod_Danok)
                  Else
                     ' Without scanned rows the user must confirm, with No as the default, before
                     ' the invoice is saved unchanged. Declining resets the form.
                     If Not Msg.Norrelor("k-nemaSken-dok", "", DaNe.Ne, False) Then
                        Odnovo(True)
                        Exit Sub
                     End If
                  End If
                  Tra = cn.BeginTransaction
                  If .Zacuvaj(aRez, Tra) Then
                     ' Setiraj go Status na dokrument na zatvoren,ama prvo setiraj ja real kolicina
                     'Setiraj go stavrID vo vektor
                     Dim xStavrRez() As String = {System.Convert.ToString(MojDokr.DokrID)}
                     strRez = ""
                     If Not UnvNarForm.PostaviRealKolicOdStavrVoNar(xStavrRez, MojNaracPovrat.NarID, strRez, Tra) Then
                        ErVraten = True
                        TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("p-ne-Real-kolic") & _
                        " " & UnvFormat.OeDokBroj(MojNaracPovrat.Sifra_oe, MojNaracPovrat.Sifra_Nar, MojNaracPovrat.Broj_Nar) & strRez & Chr(13) & Chr(10)
                     End If

                     If ErVraten = False Then
                        If StaviStatusDok(Tra, System.Convert.ToInt32(.Sifra_oe), System.Convert.ToInt32(.Sifra_dok), System.Convert.ToInt32(.Broj_dok), "S") = False Then
                           ErVraten = True
                           TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("p-ne-zacuvStatDokr") & _
                        " " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok) & Chr(13) & Chr(10)
                        End If

                     End If

                  Else
                     ErVraten = True
                  End If

                  If ErVraten = False Then
                     Tra.Commit()
                     lblObjasni.Text = resTek.GetStrRob("p-izmFaktBrz-Nar").Replace("__", UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok))
                     lblObjasni.BackColor = Color.LightGreen
                     TekstPoraki.BackColor = Color.Green
                     TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("vneseno") & " " & _
                     UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok) & Chr(13) & Chr(10)

                  Else
                     Tra.Rollback()
                     TekstPoraki.BackColor = Color.Red
                     TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("nevneseno") & " " & _
                     UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok) & aRez.Poraka & Chr(13) & Chr(10)
                  End If
               End With
            End If
         End If

         If Not ErVraten Then
            Odnovo(True)
         End If
      End Sub

      ''' <summary>
      ''' Linear search that returns the first item whose trimmed article code equals Sifra_Art as
      ''' given, without trimming it. wNajdena is left unchanged when nothing matches or the array
      ''' is Nothing.
      ''' </summary>
      Public Shared Function DajStaNarStavkaPoSifra(ByVal StNarac() As StaNaracki, ByVal Sifra_Art As String, ByRef wNajdena As StaNaracki) As Boolean

         Dim bStNar As Int32 = -1
         Dim kk As Int32 = 0

         If Not StNarac Is Nothing Then
            bStNar = UBound(StNarac)
            For kk = 0 To bStNar
               If StNarac(kk).STSifra_Art.Trim = Sifra_Art Then
                  wNajdena = StNarac(kk)
                  Return True
               End If
            Next
         End If
         Return False
      End Function

      ''' <summary>
      ''' Runs sp_Stavi_StatusDok on cn within the caller's transaction, so the status change
      ''' commits or rolls back with the rest. Any exception is shown and turned into False.
      ''' </summary>
      Private Function StaviStatusDok(ByVal sqlTrans As SqlTransaction, ByVal Sifra_Oe As Int32, ByVal Sifra_Dok As Int32, ByVal Broj_Dok As Int32, ByVal wOznaka As String) As Boolean
         Dim cmd As New SqlCommand
         Try
            With cmd
               .Connection = cn
               .CommandType = CommandType.StoredProcedure
               .Transaction = sqlTrans
               .CommandText = "sp_Stavi_StatusDok"
               .Parameters.Clear()
               .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_Oe))
               .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_Dok))
               .Parameters.Add(New SqlParameter("@Broj_Dok", Broj_Dok))
               .Parameters.Add(New SqlParameter("@Dokr_Stat", wOznaka))
               .ExecuteNonQuery()
            End With
         Catch ex As Exception
            MsgBox(ex.Message)
            Return False
         End Try
         Return True
      End Function

   End Class
End Namespace
