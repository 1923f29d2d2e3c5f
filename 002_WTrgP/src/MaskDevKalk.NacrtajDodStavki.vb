' Lays out and wires the extra item fields and two more tabs of a document form, and tracks
' whether the user is editing the item grid or a header field. Field Enter handlers set
' bGridAktiven, which MozePreviewNavig reads, and grid-field entry also reapplies the altkolic
' column rules through NapredStavki. When an article is chosen, NajdiDodPolinja reads its extra
' data from a stored procedure. It copies the values both into the detail controls and into the
' current lstStavki row, then passes control to SpecDodPolinja. OdiVoNovRed decides whether the
' grid may leave a row, checking the alternate quantity and then recalculating margins.
Imports System.Data.SqlClient


Partial Public Class MaskDevKalk
   Inherits MaskOpstSoTab

   ''' <summary>
   ''' Builds the group of extra item fields at fixed pixel coordinates in two rows, y 12–13 and y
   ''' 39. The group's top is taken from lstStavki.Top + 135, so lstStavki must already be placed
   ''' before this runs.
   ''' </summary>
   Private Sub NacrtajDodStavki()
      Dim fontStavki As New Font(TekProm.fontTek, 10)
      Dim fontMojDataGrid As New Font(TekProm.fontTekNum, 9)

      grboxDodStavki.Location = New Point(30, lstStavki.Top + 135)
      grboxDodStavki.Size = New Size(600, 65)

      lblSifTar.Text = resTek.GetStrRob("tarifa")
      lblSifTar.Location = New Point(6, 13)
      lblSifTar.AutoSize = True
      lblSifTar.Font = fontMojDataGrid

      txtDSifTar.Location = New Point(54, 12)
      txtDSifTar.Size = New Size(30, 18)

      lblDDvProc.Text = resTek.GetStrRob("m-ProcOsn")
      lblDDvProc.Location = New Point(160, 13)
      lblDDvProc.Size = New Size(55, 18)
      lblDDvProc.Font = fontMojDataGrid

      lblDPOsn.Location = New Point(220, 13)
      lblDPOsn.Size = New Size(30, 17)
      lblDPOsn.BorderStyle = BorderStyle.FixedSingle
      lblDPOsn.Font = fontMojDataGrid

      lblpTekSost.Text = resMat.GetStrRob("md-teksost")
      lblpTekSost.Location = New Point(297, 13)
      lblpTekSost.AutoSize = True
      lblpTekSost.Font = fontMojDataGrid

      lblTekSost.Location = New Point(350, 12)
      lblTekSost.Size = New Size(80, 17)
      lblTekSost.BorderStyle = BorderStyle.FixedSingle
      lblTekSost.Font = fontMojDataGrid
      lblTekSost.BackColor = System.Drawing.Color.GreenYellow

      lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
      lblpTekCena.Location = New Point(455, 13)
      lblpTekCena.AutoSize = True
      lblpTekCena.Font = fontMojDataGrid

      lblTekCena.Location = New Point(500, 12)
      lblTekCena.Size = New Size(70, 18)
      lblTekCena.BorderStyle = BorderStyle.FixedSingle
      lblTekCena.Font = fontMojDataGrid

      lblSifCarB.Text = resTek.GetStrRob("m-carb")
      lblSifCarB.Location = New Point(4, 39)
      lblSifCarB.AutoSize = True
      lblSifCarB.Font = fontMojDataGrid

      txtDCarBroj.Location = New Point(54, 39)
      txtDCarBroj.Size = New Size(100, 18)

      lblpNabVr.Text = resMat.GetStrRob("md-nabvr")
      lblpNabVr.Location = New Point(160, 39)
      lblpNabVr.AutoSize = True
      lblpNabVr.Font = fontMojDataGrid

      lblNabVr.Location = New Point(208, 39)
      lblNabVr.Size = New Size(60, 18)
      lblNabVr.BorderStyle = BorderStyle.FixedSingle
      lblNabVr.Font = fontMojDataGrid
      lblNabVr.BackColor = System.Drawing.Color.Yellow

      ' Chains from lblNabVr's right edge: 208 + 60 + 5 = 273. cmdAktRabat then starts at 273 + 60
      ' + 5 = 338, and cmdAktCar at 338 + 38 = 376, ending at 414, just left of lblTrPoC at 415.
      lblNabVrStav.Location = New Point(lblNabVr.Left + lblNabVr.Width + 5, 39)
      lblNabVrStav.Size = New Size(60, 18)
      lblNabVrStav.BorderStyle = BorderStyle.FixedSingle
      lblNabVrStav.Font = fontMojDataGrid
      lblNabVrStav.BackColor = System.Drawing.Color.LightPink

      Dim cmd As Button

      cmd = cmdAktRabat : cmd.Location = New Point(lblNabVrStav.Left + lblNabVrStav.Width + 5, 39) : cmd.Size = New Size(38, 20)
      cmd.Text = resTek.GetStrRob("akt-rabat") : cmd.TabStop = False : cmd.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
      ' Setting cmd to Nothing only drops the local alias; the button is still held by its own
      ' field and is added to the group below.
      cmd.FlatStyle = Windows.Forms.FlatStyle.Popup : cmd.TextAlign = ContentAlignment.MiddleCenter : cmd = Nothing

      cmd = cmdAktCar : cmd.Location = New Point(cmdAktRabat.Left + cmdAktRabat.Width, 39) : cmd.Size = New Size(38, 20)
      cmd.Text = resTek.GetStrRob("akt-car") : cmd.TabStop = False : cmd.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
      cmd.FlatStyle = Windows.Forms.FlatStyle.Popup : cmd.TextAlign = ContentAlignment.MiddleCenter : cmd = Nothing


      lblTrPoC.Text = resTek.GetStrRob("m-trpo")
      lblTrPoC.Location = New Point(415, 39)
      lblTrPoC.Size = New Size(85, 18)
      lblTrPoC.Font = fontMojDataGrid

      txtDTrPoCar.Location = New Point(500, 39)
      txtDTrPoCar.Size = New Size(70, 18)

      ' Locations set above are relative to the group, because the controls become its children
      ' only here.
      grboxDodStavki.Controls.AddRange(New Control() {lblSifTar, txtDSifTar, lblDDvProc, lblDPOsn, _
                                                    lblSifCarB, txtDCarBroj, lblpNabVr, lblNabVr, _
                                                    lblpTekSost, lblTekSost, lblpTekCena, lblTekCena, _
                                                    lblTrPoC, _
                                                    txtDTrPoCar, lblNabVrStav, cmdAktRabat, cmdAktCar})
      MojTab1.Controls.AddRange(New Control() {grboxDodStavki})

      lblMagSoDanok.Text = resTek.GetStrRob("mdev-prod-so-dan")
      ' Placed 20 px right of the group's right edge: 30 + 600 + 20 = 650, and 20 px below the
      ' group's top.
      lblMagSoDanok.Location = New Point(grboxDodStavki.Location.X + grboxDodStavki.Width + 20, grboxDodStavki.Location.Y + 20)
      lblMagSoDanok.AutoSize = True

      ' Sits under the label, indented 20 px and 10 px below the label's current height.
      chkMagSoDanok.Location = New Point(lblMagSoDanok.Location.X + 20, lblMagSoDanok.Location.Y + lblMagSoDanok.Height + 10)
      chkMagSoDanok.TabStop = False

      MojTab1.Controls.AddRange(New Control() {lblMagSoDanok, chkMagSoDanok})


   End Sub
   ''' <summary>
   ''' Builds the MojTabCN tab with two editable lists, each bound to its own editor textboxes. Each
   ''' list follows the same order: PocniCrtanje, the columns, DodajRedica, ZavrsiCrtanje, then
   ''' Pocni. Only lstNaim gets a row-change callback, and that callback always allows the move.
   ''' </summary>
   Private Sub TabZaCarNaim()
      NovTabEden("m-carb", MojTabCN, MojTabCel)
      NovContainer(MojTabCN)

      Dim fontStavki As New Font(TekProm.fontTek, 10)
      Dim fontTekoven As New Font(TekProm.fontTekNum, 10)

      NovBezGroup()
      lstNaim = New NasLstEd(resTek.GetStrRob("m-stavki"), 20, 20, 400, 200, Nothing, True, fontTekoven, fontStavki)
      With lstNaim
         .PocniCrtanje()
         .DodajKolona("carbr", resTek.GetStrRob("m-carb"), txtCarBr, 90)
         .DodajKolona("imecb", resTek.GetStrRob("Ime"), txtImeCB, 120, True)
         .DodajKolona("d1", resTek.GetStrRob("m-danok1"), txtDanok1, 100)
         .DodajKolona("d2", resTek.GetStrRob("m-danok2"), txtDanok2, 90)
         .DodajRedica()
         .ZavrsiCrtanje()
         .PostaviCallBackRutini(AddressOf OdiVoNovRedCN)
         DodajHandleriCN()
         .Pocni()
      End With
      ' The editor textboxes are added to the tab next to the list so they can be shown over its
      ' cells.
      MojTabCN.Controls.AddRange(New Control() {lstNaim, txtCarBr, txtImeCB, txtDanok1, txtDanok2})

      lstNaimSt = New NasLstEd(resTek.GetStrRob("prazen"), 55, 235, 100, 160, Nothing, True, fontTekoven, fontStavki)
      With lstNaimSt
         .PocniCrtanje()
         .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpisSt, 250)
         .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 80)
         .DodajRedica()
         .ZavrsiCrtanje()
         DodajHandleriCN()
         .Pocni()
      End With
      MojTabCN.Controls.AddRange(New Control() {lstNaimSt, txtOpisSt, txtIznos})
      ZavrsiNovBezGroup()
   End Sub
   ''' <summary>
   ''' Builds the summary cost tab. The flag TekParam.DM5 = "D" swaps some label keys, and in that
   ''' mode txtPrelevman and txtAkciza are not placed at all. NadoluTekMe(1) is called in some of
   ''' those branches in place of a field.
   ''' </summary>
   Private Sub TabZaProbna()
      NovTabEden("m-zbirno", MojTabProbna, MojTabCel)
      NovContainer(MojTabProbna)

      DodPoleMe("m-prevoz", 6, lblPrevoz, txtPrevoz)
      If TekParam.DM5 = "D" Then
         DodPoleMe("zavisni-tros-wuk", 6, lblOsiguruv, txtOsiguruv)
         NadoluTekMe(1)
      Else
         DodPoleMe("m-osiguruv", 6, lblOsiguruv, txtOsiguruv)
      End If
      DodPoleMe("m-car-bez-prel", 6, lblCarina, txtCarina)
      If TekParam.DM5 = "D" Then
         NadoluTekMe(1)
      Else
         DodPoleMe("m-prelevman", 6, lblPrelevman, txtPrelevman)
      End If
      DodPoleMe("m-spedicija", 6, lblSpedicija, txtSpedicija)
      If TekParam.DM5 = "D" Then
         DodPoleMe("sanit-analiza", 6, lblBProvizija, txtBProvizija)
      Else
         DodPoleMe("m-bproviz", 6, lblBProvizija, txtBProvizija)
         DodPoleMe("m-akciza", 6, lblAkciza, txtAkciza)
      End If
      DodPoleMe("m-drugo", 6, lblDrugo, txtDrugo)


      NadoluTekMe(1)
      DodPoleMe("m-ddv-tar1", 6, lblDodDanok1, txtDodDanok1)
      DodPoleMe("m-ddv-tar2", 6, lblDodDanok2, txtDodDanok2)
      NadoluTekMe(1)
      ' Unlike the other fields, this one has width 2 plus an extra label with its own text key.
      DodPoleMe("m-prevoz-po-tez", 2, lblPrevozPoTez, txtPrevozPoTez, lblDodPrevozPoTez, "m-dod-dane")

      ZavrsiNovBezGroup()
   End Sub

   ''' <summary>
   ''' Copies the current lstStavki row's stored values into the detail controls. lblImeCarBr is
   ''' cleared rather than looked up.
   ''' </summary>
   Private Sub PrikDodPolinja()
      With lstStavki
         txtDSifTar.Text = .Pole("ptar")
         lblDPOsn.Text = .Pole("posn")
         txtDCarBroj.Text = .Pole("carbr")
         lblImeCarBr.Text = ""
         txtDTrPredCar.Text = .Pole("trpred")
         txtDTrPoCar.Text = .Pole("trpo")

         lblTekSost.Text = .Pole("zaliha")
         lblTekCena.Text = .Pole("tekcena")
      End With

   End Sub

   ''' <summary>
   ''' Always returns True, so lstNaim never blocks leaving a row.
   ''' </summary>
   Private Function OdiVoNovRedCN(ByVal OdRed As Integer) As Boolean
      Return True
   End Function

   ''' <summary>
   ''' Only txtSifOE is switched by this override.
   ''' </summary>
   Protected Overrides Sub DozvoliKluc(ByVal Dozvoli As Boolean)
      txtSifOE.Enabled = Dozvoli
   End Sub

   ''' <summary>
   ''' Focuses txtSifOE when it is enabled; otherwise, for example after DozvoliKluc(False), focus
   ''' goes to txtDatDok.
   ''' </summary>
   Protected Overrides Sub PostaviPrvaKontrolaAktivna()
      If (txtSifOE.Enabled) Then
         Me.ActiveControl = txtSifOE
      Else
         Me.ActiveControl = txtDatDok
      End If
   End Sub
   ''' <summary>
   ''' Attaches Pole_Enter1 to the lstNaim and lstNaimSt editor boxes, so entering them counts as
   ''' grid focus.
   ''' </summary>
   Private Sub DodajHandleriCN()

      AddHandler txtOpisSt.Enter, AddressOf Pole_Enter1
      AddHandler txtIznos.Enter, AddressOf Pole_Enter1

      AddHandler txtCarBr.Enter, AddressOf Pole_Enter1
      AddHandler txtDanok1.Enter, AddressOf Pole_Enter1
      AddHandler txtDanok2.Enter, AddressOf Pole_Enter1
   End Sub
   ''' <summary>
   ''' Header and summary fields get Pole_Enter and clear bGridAktiven. Item-grid editor fields get
   ''' Pole_Enter1 and set it. The four extra-field boxes in grboxDodStavki count as non-grid.
   ''' </summary>
   Private Sub DodajHandleriGlavni()
      AddHandler txtSifOE.Enter, AddressOf Pole_Enter
      AddHandler txtBrKalk.Enter, AddressOf Pole_Enter
      AddHandler txtSifDok.Enter, AddressOf Pole_Enter
      AddHandler txtBrDok.Enter, AddressOf Pole_Enter
      AddHandler txtSifNal.Enter, AddressOf Pole_Enter
      AddHandler txtBrNal.Enter, AddressOf Pole_Enter
      AddHandler txtStorno.Enter, AddressOf Pole_Enter
      AddHandler txtECD.Enter, AddressOf Pole_Enter
      AddHandler txtOpis.Enter, AddressOf Pole_Enter
      AddHandler txtRok.Enter, AddressOf Pole_Enter
      AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
      AddHandler txtGenUces.Enter, AddressOf Pole_Enter
      AddHandler txtKasa.Enter, AddressOf Pole_Enter
      AddHandler txtMojaSuma.Enter, AddressOf Pole_Enter

      AddHandler txtPrevoz.Enter, AddressOf Pole_Enter
      AddHandler txtOsiguruv.Enter, AddressOf Pole_Enter
      AddHandler txtCarina.Enter, AddressOf Pole_Enter
      AddHandler txtPrelevman.Enter, AddressOf Pole_Enter
      AddHandler txtSpedicija.Enter, AddressOf Pole_Enter
      AddHandler txtBProvizija.Enter, AddressOf Pole_Enter
      AddHandler txtAkciza.Enter, AddressOf Pole_Enter
      AddHandler txtDrugo.Enter, AddressOf Pole_Enter
      AddHandler txtDodDanok1.Enter, AddressOf Pole_Enter
      AddHandler txtDodDanok2.Enter, AddressOf Pole_Enter
      AddHandler txtPrevozPoTez.Enter, AddressOf Pole_Enter

      '---Da denote Aktivno_Grid---
      AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
      AddHandler txtKolic.Enter, AddressOf Pole_Enter1
      AddHandler txtAltKolic.Enter, AddressOf Pole_Enter1

      AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
      AddHandler txtDevCena.Enter, AddressOf Pole_Enter1
      AddHandler txtUces.Enter, AddressOf Pole_Enter1
      AddHandler txtProdCena.Enter, AddressOf Pole_Enter1
      AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
      AddHandler txtSifVel.Enter, AddressOf Pole_Enter1
      AddHandler txtKalo.Enter, AddressOf Pole_Enter1
      AddHandler txtCarProc.Enter, AddressOf Pole_Enter1
      AddHandler txtProcMarza.Enter, AddressOf Pole_Enter1


      AddHandler txtDSifTar.Enter, AddressOf Pole_Enter
      AddHandler txtDCarBroj.Enter, AddressOf Pole_Enter
      AddHandler txtDTrPoCar.Enter, AddressOf Pole_Enter
      AddHandler txtDTrPredCar.Enter, AddressOf Pole_Enter

   End Sub

   ''' <summary>
   ''' Enabled only when TekParam.ListajDokrMaska is "D"; any other value, including an empty one,
   ''' disables it.
   ''' </summary>
   Protected Overrides Function MozeKopceNavig() As Boolean
      If TekParam.ListajDokrMaska = "D" Then Return True
      Return False
   End Function

   Protected Overrides Function SamHandleNavig() As Boolean
      If TekParam.ListajDokrMaska = "D" Then Return True
      Return False
   End Function

   Protected Overrides Function MozeKopcePregled() As Boolean
      Return False
   End Function

   ''' <summary>
   ''' An open TekovenFindok decides for itself. Otherwise preview navigation is refused while the
   ''' grid has focus, so arrow and page keys stay with the grid.
   ''' </summary>
   Protected Overrides Function MozePreviewNavig() As Boolean
      If Not TekovenFindok Is Nothing Then Return TekovenFindok.MozeTabPreviewNavig()
      If bGridAktiven Then Return False
      Return True
   End Function

   Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
      bGridAktiven = False
   End Sub
   ''' <summary>
   ''' Besides flagging grid focus, reapplies the altkolic column setup each time a grid field is
   ''' entered.
   ''' </summary>
   Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
      bGridAktiven = True
      NapredStavki()
   End Sub
   ''' <summary>
   ''' For Kgr_AltKolic "D" or "P", the altkolic column is 80 px wide and editable. Any other value
   ''' gives it width 0 and makes it read-only, which hides it.
   ''' </summary>
   Private Sub NapredStavki()
      If TekParam.Kgr_AltKolic = "D" OrElse TekParam.Kgr_AltKolic = "P" Then
         lstStavki.PoleSetSirina("altkolic", 80)
         lstStavki.PoleSetReadOnly("altkolic", False)
      Else
         lstStavki.PoleSetSirina("altkolic", 0)
         lstStavki.PoleSetReadOnly("altkolic", True)
      End If
   End Sub



   ''' <summary>
   ''' Row-change check for the item grid: returning False keeps the cursor on the current row.
   ''' </summary>
   Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
      Dim vlKol As Decimal
      Dim vlNapomena As String
      ' Only "D" runs this check; "P" shows the column but skips validation. When ProvLogic fails,
      ' the user sees vlKol and vlNapomena and can still accept. Answering no cancels the move.
      If TekParam.Kgr_AltKolic = "D" Then
         If Not rtnZelez.ProvLogic(txtSifArt.Text, Konv.TxtVoDec(txtKolic.Text), Konv.TxtVoDec(txtAltKolic.Text), vlKol, vlNapomena, bTekZelPellelor) Then
            If Not Msg.Norrelor("kgr-m-ke-bide", vlKol.ToString + " (ref " + vlNapomena + ")", DaNe.Ne, True) Then Return False
         End If
      End If

      ' With both margin flags at "D", the following row is set up from the current one and all
      ' margins are recalculated on every row change.
      If MarzaRedDali = "D" AndAlso MarzaRedPaziIstiArt = "D" Then
         If Not ProveriIdenticniPreth(OdRed) Then
         End If
         PostaviNaredniIdenticni(OdRed)
         ReKalkMarzi()
      End If

      Return True
   End Function
   ''' <summary>
   ''' Fills the tariff, base percent and number fields for an article from sp_Pregl_Katart_Kratok.
   ''' A blank or whitespace code returns at once, without calling SpecDodPolinja.
   ''' </summary>
   Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)

      wSifArt = wSifArt.Trim
      If wSifArt = "" Then Exit Sub

      Dim cmd As SqlCommand

      Dim rdr As SqlDataReader
      Dim pomDec As Decimal
      Dim ex As System.Exception


      Try
         ' Queries only when forced or when no tariff is shown yet, so an already filled row keeps
         ' its values unless DrugArtiklPaZatoaForsiraj is True.
         If DrugArtiklPaZatoaForsiraj OrElse txtDSifTar.Text.Trim = "" Then
            cmd = New SqlCommand()
            With cmd
               .CommandType = CommandType.StoredProcedure
               .CommandText = "sp_Pregl_Katart_Kratok"
               .Connection = cn
               .Parameters.Clear()
               .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
               rdr = .ExecuteReader()
            End With

            With rdr
               ' Only the first returned row is used; when there is none, the fields stay
               ' unchanged.
               If .Read() = True Then
                  txtDSifTar.Text = Convert.ToString(.Item("Sifra_tar"))
                  lblDPOsn.Text = Convert.ToString(.Item("procosn"))
                  ' Each value is written to three places: the detail box, the matching main-form
                  ' box, and the current lstStavki row. This keeps them in agreement.
                  txtSifTar.Text = txtDSifTar.Text
                  txtPOsn.Text = lblDPOsn.Text
                  With lstStavki
                     .Stavi("ptar", txtDSifTar.Text)
                     .Stavi("posn", lblDPOsn.Text)
                  End With

                  txtDCarBroj.Text = Konv.ObjVoStr(.Item("carbroj"))
                  txtCarBroj.Text = txtDCarBroj.Text
                  lstStavki.Stavi("carbr", txtDCarBroj.Text)

                  ' stapka is copied only when VleciCarinaOdCarBroj is "D" and DM5 is not "D".
                  If VleciCarinaOdCarBroj = "D" AndAlso TekParam.DM5 <> "D" Then
                     txtCarProc.Text = Konv.ObjVoStr(.Item("stapka"))
                  End If

                  If TekParam.PrelevmVoAkciza = "D" Then
                     ' "0.##" drops trailing zeros and rounds to two places: 12.50 gives "12.5", 3
                     ' gives "3", and 1.234 gives "1.23".
                     pomDec = Konv.ObjVoDec(.Item("ProcKalo"))
                     txtPrelev.Text = pomDec.ToString("0.##")
                     lstStavki.Stavi("prelev", txtPrelev.Text)
                  End If


               End If
               ' The reader must be closed before the same SqlConnection can run another command.
               .Close()
            End With
         End If
      Catch ex
         ' On any error, closes the reader if it was opened and shows the message. Any failure
         ' inside this handler is swallowed.
         Try
            If Not rdr Is Nothing Then rdr.Close()
            MessageBox.Show(ex.Message)
         Catch
         End Try
      End Try
      ' Runs even when no query was made or the query failed, as long as the article code was
      ' non-blank.
      SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)
   End Sub

End Class
