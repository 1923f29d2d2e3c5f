' Lets the user pick an article, see its purchase price, tax percent, stock and current selling
' price, and enter a new selling price or margin that is saved as a regular or promotional price
' record; it also handles cell entry and exit and saving for a grid of promotional prices. Control
' runs from txtWArt_Validated into CistoPrikaziArt_W, which either loads a saved price into change
' mode through Napolni_W or starts new-entry mode through VleziVoModVnes_W. Obraboti_W and
' CistaObrab_W then write the result in one SQL transaction. bTekOperac_W is the shared mode flag
' that decides whether saving is allowed and which prompt is shown, and Odnovo_W sets it back to
' Nedef after each save or cancel. Margins are recomputed by PresmMarzi_W from the text the label
' and text box controls show, so those controls hold the working state between methods.
Partial Public Class ObrSMCenArtProdTab
    Inherits ObrOpst

    ''' <summary>
    ''' Runs when the article code is accepted. An empty code clears the article name and both
    ''' ranges; otherwise both ranges are filled for the trimmed code. In new-entry mode the form is
    ''' refilled from the article's master data without reloading saved prices. In any other mode
    ''' CistoPrikaziArt_W looks up saved prices and may open a selection dialog.
    ''' </summary>
    Private Sub txtWArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWArt.Validated
        If txtWArt.Text.Trim = "" Then
            Me.lblWImeArt.Text = ""

            'iscisti nabaveni na rang
            Cisti_NNN()

            'iscisti dobaveni na rang
            Cisti_DDD()
        Else
            'napolni nabaveni na rang
            Napolni_NNN(txtWArt.Text.Trim)

            'napolni dobaveni na rang
            Napolni_DDD(txtWArt.Text.Trim)
        End If


        'vrati go na tekovniot datum
        CistDatumVaznostW()

        If Me.bTekOperac_W = TekOperac.Nov Then
            Me.Iscisti_W()
            PostaviReadOnly_W(False)
            ' Locks the article code field while the price fields are editable.
            PostaviReadOnly_Glava_W(True)
            Polinja_Pri_Nov_W()
        Else
            CistoPrikaziArt_W()
        End If
    End Sub

    ''' <summary>
    ''' Switches to new-entry mode. Iscisti_W runs first and resets the type option to regular,
    ''' which is why PostaviReadOnly_W at the end enables the validity dates. Polinja_Pri_Nov_W
    ''' clears the fields again and then refills them from the article record.
    ''' </summary>
    Private Sub VleziVoModVnes_W()
        Me.Iscisti_W()
        Me.bTekOperac_W = TekOperac.Nov
        SetDaliMozeEditOperac_W()
        Polinja_Pri_Nov_W()
        DefPoleW_CenaMarza()
        PostaviReadOnly_W(False)
        PostaviReadOnly_Glava_W(True)
    End Sub


    ''' <summary>
    ''' Moves focus to the field the user is set up to type first: the new price when the
    ''' SMProdPrvoCena parameter is "D", otherwise the new margin.
    ''' </summary>
    Private Sub DefPoleW_CenaMarza()
        If TekParam.SMProdPrvoCena = "D" Then
            txtWNovaCenaProd.Focus()
            txtWNovaCenaProd.SelectAll()
        Else
            txtWNovaMarzaProc.Focus()
            txtWNovaMarzaProc.SelectAll()
        End If
    End Sub


    ''' <summary>
    ''' Refreshes only the stock label. It is used after a saved price is loaded, because Napolni_W
    ''' blanks that label. If the lookup fails, nothing changes.
    ''' </summary>
    Private Sub Popolni_Zaliha_W()
        Dim sArt As String
        Dim cArtPodat As UnvSM.SMArtPodat


        sArt = Me.txtWArt.Text.Trim
        If sArt = "" Then Exit Sub
        If UnvSM.NajdiArtPodat("1", sArt, cArtPodat) = True Then
            Me.lbltxtWTekSost.Text = cArtPodat.ZalihaCela.ToString("0.###")
        End If

    End Sub


    Private Sub Polinja_Pri_Nov_W()
        Dim sArt As String
        Dim cArtPodat As UnvSM.SMArtPodat

        ' The code is read before Iscisti_W runs. Iscisti_W leaves txtWArt alone, so every figure
        ' label stays empty if the lookup fails.
        sArt = Me.txtWArt.Text.Trim
        Iscisti_W()
        If sArt = "" Then Exit Sub
        If UnvSM.NajdiArtPodat("1", sArt, cArtPodat) = True Then
            PopolniOdArtPodat_W(cArtPodat)
        End If
    End Sub

    ''' <summary>
    ''' Shows the article's purchase price, tax percent, stock and current gross price, and derives
    ''' the current margin from them.
    ''' </summary>
    Private Sub PopolniOdArtPodat_W(ByVal cArtPodat As UnvSM.SMArtPodat)
        Me.lbltxtWTekNabCena.Text = cArtPodat.NabCenaNeto.ToString("0.00#")
        Me.lbltxtWProcOsn.Text = cArtPodat.ProcOsn.ToString("0.##")
        Me.lbltxtWTekSost.Text = cArtPodat.ZalihaCela.ToString("0.###")
        Me.lbltxtWTekProdCena.Text = cArtPodat.ProdCenaBruto.ToString("0.##")


        Dim dTemp As Decimal

        If cArtPodat.ProdCenaBruto <> 0 Then
            ' Margin is the tax-free selling price minus the net purchase price, as a percentage
            ' of the gross selling price. Example: gross 118, tax 18 and purchase 80 give 118 /
            ' 1.18 = 100, then 100 - 80 = 20, then 20 / 118 × 100 = 16.95. With a zero gross price
            ' dTemp stays 0 and the label shows 0.00.
            dTemp = (((cArtPodat.ProdCenaBruto / (1 + (cArtPodat.ProcOsn / 100))) - cArtPodat.NabCenaNeto) / cArtPodat.ProdCenaBruto) * 100
        End If
        Me.lbltxtWTekMarzaProc.Text = dTemp.ToString("0.00")

    End Sub

    ''' <summary>
    ''' Returns the W side to its idle state: mode Nedef, fields cleared, price inputs read-only and
    ''' the article code editable again. The article code itself is kept, and the ranges are cleared
    ''' only when it is already empty. wDaliFokusArt puts the cursor back in the article code with
    ''' its text selected.
    ''' </summary>
    Private Sub Odnovo_W(ByVal wDaliFokusArt As Boolean)

        Me.bTekOperac_W = TekOperac.Nedef
        SetDaliMozeEditOperac_W()

        Me.Iscisti_W()

        Me.PostaviReadOnly_W(True)

        Me.PostaviReadOnly_Glava_W(False)

        If Me.txtWArt.Text.Trim = "" Then
            'iscisti nabaveni na rang
            Cisti_NNN()

            'iscisti dobaveni na rang
            Cisti_DDD()
        End If

        CistDatumVaznostW() 'vrati go na tekovniot datum

        If wDaliFokusArt = True Then
            Me.ActiveControl = txtWArt
            txtWArt.SelectAll()
        End If

    End Sub


    ''' <summary>
    ''' Looks up saved prices for the entered article and decides between changing one of them and
    ''' entering a new one.
    ''' </summary>
    Private Sub CistoPrikaziArt_W()
        Dim sArt As String
        Dim cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim Pods As DataSet
        Dim sGreska As String
        Dim bNapolnilKake As Boolean
        Dim sRedAkc As String

        ' An empty article code only resets the form, without moving focus.
        sArt = txtWArt.Text.Trim
        If sArt = "" Then
            Odnovo_W(False)
            Exit Sub
        End If

        'popolni od cenovnik

        Pods = New DataSet()
        bNapolnilKake = False

        sRedAkc = "R" 'default vo slucaj da ne verneme ID cenovnik

        ' When the lookup succeeds, the user picks from its first table. The dialog returns both
        ' the chosen price ID and a type code, which is read into sRedAkc.
        If BazaTenokSMCenArtProd.PodigniIdniCenovnici(sArt, "S", Pods, sGreska) = True Then
            Dim frmSelCen As New frmSelektCena(Pods.Tables(0))
            frmSelCen.ShowDialog()

            Dim sIDPro As String
            Dim IDPro As Integer
            sIDPro = frmSelCen.OdbranCenId
            IDPro = Konv.ObjVoInt(sIDPro)

            sRedAkc = frmSelCen.RedAkc
            frmSelCen.Dispose()


            ' A positive ID whose header loads puts the form into change mode on that record. If
            ' the header fails to load, bNapolnilKake stays False and the code falls through to
            ' new-entry mode.
            If IDPro > 0 Then
                If BazaTenokSMCenArtProd.PodigniCenGlava_1(sArt, IDPro, cGlavaCen, sGreska) = True Then
                    Napolni_W(cGlavaCen)
                    PostaviReadOnly_W(False)
                    PostaviReadOnly_Glava_W(True)
                    bTekOperac_W = TekOperac.Izmena
                    SetDaliMozeEditOperac_W()
                    Popolni_Zaliha_W()
                    bNapolnilKake = True
                End If
            Else
                ' No ID together with an empty type code drops the article and returns focus to
                ' it. No ID with a non-empty type code falls through and creates a new price of
                ' that type.
                If sRedAkc = "" Then
                    txtWArt.Text = ""
                    Me.lblWImeArt.Text = ""
                    Odnovo_W(True)
                    Exit Sub
                End If
            End If
        Else
            ' A failed lookup also clears the article, but does not refocus it.
            txtWArt.Text = ""
            Me.lblWImeArt.Text = ""
            Odnovo_W(False)
            Exit Sub

        End If

        If bNapolnilKake = True Then
            DefPoleW_CenaMarza()
            Exit Sub
        End If

        ' From here a new price is being created. For type A the user must also choose a
        ' promotional list. Its validity dates are copied into the date pickers, which are then
        ' disabled.
        VleziVoModVnes_W()

        If sRedAkc = "A" Then
            If RazresiKojAkcCenovnik_W(sArt) = False Then
                txtWArt.Text = ""
                Me.lblWImeArt.Text = ""
                Odnovo_W(False)
                Exit Sub
            End If

            optAkciski_W.Checked = True
            txtWVaziOd.Enabled = False
            txtWVaziDo.Enabled = False
        Else
            optRedoven_W.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a promotional price list for the article and loads its ID, name and
    ''' validity dates into the form. It returns True only when a list was picked, the article is
    ''' not already in it and its header loaded. Every early Exit Function returns the default
    ''' False: when no lists exist, when the query fails, and when the dialog gives no ID.
    ''' </summary>
    Private Function RazresiKojAkcCenovnik_W(ByVal wArt As String) As Boolean
        Dim cGlavaAkcCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim Pods As DataSet
        Dim sGreska As String = ""
        Dim bVratilNesto As Boolean = False

        Pods = New DataSet()


        If BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen("A", Pods, sGreska) = True Then
            If Pods.Tables(0).Rows.Count < 1 Then
                Msg.Kazi("nema-akciski-cenovnici")
                Exit Function
            End If

            Dim frmSelAkcCen As New frmSelektAkcCen(Pods.Tables(0))
            frmSelAkcCen.ShowDialog()

            Dim sIDCensProd As String
            Dim IDCensProd As Integer
            sIDCensProd = frmSelAkcCen.OdbranCenId
            frmSelAkcCen.Dispose()
            IDCensProd = Konv.ObjVoInt(sIDCensProd)

            If IDCensProd > 0 Then

                Dim DaliVeke As String = ""
                ' The already-in-list check blocks only when its query succeeds and answers D. A
                ' failed query lets the selection continue.
                If BazaTenokSMCenArtProd.Art_Dali_Veke_Vo_Akcijata(wArt, IDCensProd, DaliVeke) = True Then
                    If DaliVeke = "D" Then
                        Msg.Kazi("art-veke-vo-akcijata")
                        Exit Function
                    End If
                End If

                If BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava(IDCensProd, cGlavaAkcCen, sGreska) = True Then
                    Me.lbltxtIDAkcCen_W.Text = cGlavaAkcCen.SmCenArtProdGrupenId.ToString
                    Me.lblImeAkcCen_W.Text = cGlavaAkcCen.SmCenProdAkc_Ime

                    Me.txtWVaziOd.Value = cGlavaAkcCen.Vazi_Od
                    Me.txtWVaziDo.Value = cGlavaAkcCen.Vazi_Do

                    bVratilNesto = True
                End If
            End If
        Else
            Exit Function
        End If

        Return bVratilNesto
    End Function


    ''' <summary>
    ''' Resets all price fields for a fresh entry: valid from today (the client's date), valid to
    ''' MaxDatCen, regular type and no promotional list. The article code, its name and the
    ''' purchase-price date are not touched.
    ''' </summary>
    Private Sub Iscisti_W()
        Me.lbltxtWIDCen.Text = ""
        Me.lbltxtWProcOsn.Text = ""

        Me.lbltxtWTekNabCena.Text = ""
        Me.lbltxtWTekProdCena.Text = ""
        Me.lbltxtWTekMarzaProc.Text = ""

        Me.txtWVaziOd.Value = Date.Today
        Me.txtWVaziDo.Value = MaxDatCen()

        Me.txtWNovaCenaProd.Text = ""
        Me.txtWNovaMarzaProc.Text = ""

        Me.lbltxtWTekSost.Text = ""

        Me.optRedoven_W.Checked = True
        Me.lbltxtIDAkcCen_W.Text = ""
        Me.lblImeAkcCen_W.Text = ""

    End Sub

    ''' <summary>
    ''' Fills the form from a saved price header. For a non-empty article code it starts from the
    ''' article's purchase price and its tariff's tax percent. It then replaces that purchase price
    ''' with the net price valid on the header's purchase-price date, if one exists. If the article
    ''' or the tariff cannot be loaded, the matching value stays 0.
    ''' </summary>
    Private Sub Napolni_W(ByVal cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava)


        Dim dProcOsn As Decimal
        Dim dNabCenaNeto As Decimal

        If cGlavaCen.Sifra_Art <> "" Then


            Dim cGreska As Greski
            Dim cGreskaTar As Greski
            Dim cArtikl As New BazaArtikl

            If cArtikl.Podigni(cGlavaCen.Sifra_Art, PodigniOpcii.Postoecki, cGreska) = True Then
                dNabCenaNeto = cArtikl.Nabavna

                Dim cTarifa As New BazaTarifi
                If cTarifa.Podigni(cArtikl.Sifra_Tar, PodigniOpcii.Postoecki, cGreskaTar) = True Then
                    dProcOsn = cTarifa.ProcOsn
                End If
            End If

            Dim DatNabCNov As Date
            ' ProvDatNabC returns in DatNabCNov the purchase-price date checked against the
            ' validity range. The header is updated so that the price lookup below and the date
            ' picker both use the adjusted date.
            ProvDatNabC(cGlavaCen.DatumNabC, cGlavaCen.Vazi_Od, cGlavaCen.Vazi_Do, _
              DatNabCNov)
            cGlavaCen.DatumNabC = DatNabCNov

            Dim dNaCenaDat As Decimal
            dNaCenaDat = 0

            Dim c As New BazaTenokSMCenArtNab.NabCeniStru
            If BazaTenokSMCenArtNab.DajNabCenaDat(cGlavaCen.Sifra_Art, cGlavaCen.DatumNabC, c) = True Then
                dNaCenaDat = c.NetoNabavna
                dNabCenaNeto = dNaCenaDat
            End If
        End If


        Me.txtWArt.Text = cGlavaCen.Sifra_Art
        Me.lblWImeArt.Text = BazaArtikl.ImeDaj(cGlavaCen.Sifra_Art)

        Me.lbltxtWTekNabCena.Text = dNabCenaNeto.ToString("0.00#")
        Me.lbltxtWProcOsn.Text = dProcOsn.ToString("0.##")

        'cenov red
        If cGlavaCen.TipRedAkc = "A" Then
            Me.optAkciski_W.Checked = True
            Me.lbltxtIDAkcCen_W.Text = cGlavaCen.SMCenArtProdGrupenId.ToString
            Me.lblImeAkcCen_W.Text = cGlavaCen.OpisCenArtProd
        Else
            Me.optRedoven_W.Checked = True
            Me.lbltxtIDAkcCen_W.Text = ""
            Me.lblImeAkcCen_W.Text = ""
        End If

        Me.lbltxtWTekProdCena.Text = cGlavaCen.CenaProd.ToString("0.00")

        Me.lbltxtWTekMarzaProc.Text = ""

        Me.lbltxtWIDCen.Text = cGlavaCen.SmCenArtProdId.ToString
        Me.txtWVaziOd.Value = cGlavaCen.Vazi_Od
        Me.txtWVaziDo.Value = cGlavaCen.Vazi_Do
        Me.txtWZemiVaznost.Value = cGlavaCen.DatumNabC
        Me.txtWNovaCenaProd.Text = cGlavaCen.CenaProd.ToString("0.00")
        Me.txtWNovaMarzaProc.Text = ""
        ' Stock is left blank here; CistoPrikaziArt_W fills it afterwards with Popolni_Zaliha_W.
        Me.lbltxtWTekSost.Text = ""


        ' The new price starts equal to the current one, so PresmMarzi_W fills both margin fields
        ' with the same value, computed from the labels just set.
        PresmMarzi_W()

    End Sub

    ''' <summary>
    ''' A changed purchase-price date is first re-checked against the validity range. Then, for a
    ''' non-empty article, the form shows the net purchase price valid on that date and recomputes
    ''' the margins. If no price is found for the date, the previous purchase price and margins
    ''' stay.
    ''' </summary>
    Private Sub txtWZemiVaznost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWZemiVaznost.Validated
        Dim DatNabCNov As Date
        ProvDatNabC(Me.txtWZemiVaznost.Value, CDate(Me.txtWVaziOd.Value), CDate(Me.txtWVaziDo.Value), DatNabCNov)
        Me.txtWZemiVaznost.Value = DatNabCNov

        Dim sArt As String
        Dim c As BazaTenokSMCenArtNab.NabCeniStru

        sArt = Me.txtWArt.Text.Trim
        If sArt = "" Then Exit Sub

        If BazaTenokSMCenArtNab.DajNabCenaDat(sArt, Me.txtWZemiVaznost.Value, c) = True Then
            Me.lbltxtWTekNabCena.Text = c.NetoNabavna.ToString("0.00#")
            PresmMarzi_W()
        End If
    End Sub

    ''' <summary>
    ''' Uses the server's date, whereas Iscisti_W uses the client's Date.Today.
    ''' </summary>
    Private Sub CistDatumVaznostW()
        Me.txtWZemiVaznost.Value = bDenesNaServerot
    End Sub

    ''' <summary>
    ''' A valid-from date earlier than the server's today is raised to today; later dates are kept.
    ''' </summary>
    Private Sub txtWVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWVaziOd.Validated
        'dodadeno 06.02.2008
        If Me.txtWVaziOd.Value < bDenesNaServerot Then
            Dim pTmpDenes As DateTime

            pTmpDenes = bDenesNaServerot
            Me.txtWVaziOd.Value = pTmpDenes
        End If
    End Sub

    ''' <summary>
    ''' The same rule applies to the valid-to date: anything before the server's today becomes
    ''' today.
    ''' </summary>
    Private Sub txtWVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWVaziDo.Validated
        'dodadeno 06.02.2008
        If Me.txtWVaziDo.Value < bDenesNaServerot Then
            Dim pTmpDenes As DateTime

            pTmpDenes = bDenesNaServerot
            Me.txtWVaziDo.Value = pTmpDenes
        End If
    End Sub

    ''' <summary>
    ''' Re-colours the margin box when either the price box or the margin box is left, and when
    ''' focus enters the date pickers or the price box.
    ''' </summary>
    Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaCenaProd.Leave, txtWNovaMarzaProc.Leave
        MarzaBojaW()
    End Sub

    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWZemiVaznost.Enter, txtWVaziOd.Enter, txtWVaziDo.Enter, txtWNovaCenaProd.Enter
        MarzaBojaW()
    End Sub

    ''' <summary>
    ''' Recomputes both margins from what the controls currently show, with the same formula as
    ''' PopolniOdArtPodat_W. The inputs are parsed from formatted label text, so they carry the
    ''' display rounding. The new margin is written back into txtWNovaMarzaProc, replacing whatever
    ''' was typed there. Example: new price 120, tax 18 and purchase 80 give 120 / 1.18 = 101.69,
    ''' minus 80 = 21.69, divided by 120 = 18.08 percent. A zero new price gives 0.00.
    ''' </summary>
    Private Sub PresmMarzi_W()
        Dim iProcOsn, iProdCenaBruto, iNabCenaNeto, DTekMar, DNovMar, DNovCena As Decimal

        iNabCenaNeto = Konv.TxtVoDec(Me.lbltxtWTekNabCena.Text)
        iProdCenaBruto = Konv.TxtVoDec(Me.lbltxtWTekProdCena.Text)
        iProcOsn = Konv.TxtVoDec(Me.lbltxtWProcOsn.Text)
        DNovCena = Konv.TxtVoDec(Me.txtWNovaCenaProd.Text)

        If iProdCenaBruto <> 0 Then
            DTekMar = (((iProdCenaBruto / (1 + (iProcOsn / 100))) - iNabCenaNeto) / iProdCenaBruto) * 100
        End If
        Me.lbltxtWTekMarzaProc.Text = DTekMar.ToString("0.00")
        If DNovCena <> 0 Then
            DNovMar = (((DNovCena / (1 + (iProcOsn / 100))) - iNabCenaNeto) / DNovCena) * 100
        End If
        Me.txtWNovaMarzaProc.Text = DNovMar.ToString("0.00")
        MarzaBojaW()
    End Sub

    ''' <summary>
    ''' Paints the new margin light coral when it falls outside the configured range and a non-zero
    ''' new price is entered. Otherwise it takes the valid-from picker's background as the normal
    ''' colour.
    ''' </summary>
    Private Sub MarzaBojaW()
        If DozvolenaMarza(Konv.TxtVoDec(Me.txtWNovaMarzaProc.Text)) = False AndAlso Konv.TxtVoDec(Me.txtWNovaCenaProd.Text) <> 0 Then
            Me.txtWNovaMarzaProc.BackColor = Color.LightCoral
            Exit Sub
        End If
        Me.txtWNovaMarzaProc.BackColor = Me.txtWVaziOd.BackColor
    End Sub

    ''' <summary>
    ''' Both bounds are inclusive, so a margin equal to SmProdMinMarza or SmProdMaxMarza is allowed.
    ''' </summary>
    Private Shared Function DozvolenaMarza(ByVal wProcMarza As Decimal) As Boolean
        If wProcMarza < TekParam.SmProdMinMarza OrElse wProcMarza > TekParam.SmProdMaxMarza Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Derives a new selling price from the typed margin, the purchase price label and the tax
    ''' percent, and shows it with at most two decimals.
    ''' </summary>
    Private Sub PresmProdCena_W()

        Dim iProcOsn, iProdCenaBruto, iNabCenaNeto, dProdCena, dProcMarza As Decimal

        iNabCenaNeto = Konv.TxtVoDec(Me.lbltxtWTekNabCena.Text)
        iProcOsn = Konv.TxtVoDec(Me.lbltxtWProcOsn.Text)
        dProcMarza = Konv.TxtVoDec(Me.txtWNovaMarzaProc.Text)

        dProdCena = PresmProdCena_SpecMarza(iNabCenaNeto, dProcMarza, iProcOsn)

        Me.txtWNovaCenaProd.Text = dProdCena.ToString("0.##")

    End Sub

    ''' <summary>
    ''' Enables or locks the editing fields. A promotional price keeps its validity dates disabled
    ''' in every state. The type options are enabled exactly when the price fields are read-only, so
    ''' the type cannot be switched while a price is being edited.
    ''' </summary>
    Private Sub PostaviReadOnly_W(ByVal wReadOnly As Boolean)

        If Me.optAkciski_W.Checked = True Then
            Me.txtWVaziOd.Enabled = False
            Me.txtWVaziDo.Enabled = False
        Else
            Me.txtWVaziOd.Enabled = Not wReadOnly
            Me.txtWVaziDo.Enabled = Not wReadOnly
        End If

        Me.txtWNovaCenaProd.ReadOnly = wReadOnly
        Me.txtWNovaMarzaProc.ReadOnly = wReadOnly
        Me.optAkciski_W.Enabled = wReadOnly
        Me.optRedoven_W.Enabled = wReadOnly

    End Sub


    Private Sub PostaviReadOnly_Glava_W(ByVal wReadOnly As Boolean)


        Me.txtWArt.ReadOnly = wReadOnly


    End Sub

    ''' <summary>
    ''' Saves the W entry. Nothing happens without an article. In Browse or Nedef mode nothing is
    ''' saved and the form is reset. The process button is disabled during the save, and the form is
    ''' reset afterwards whether or not the save succeeded.
    ''' </summary>
    Private Sub Obraboti_W()

        If Me.txtWArt.Text.Trim = "" Then Exit Sub

        If bTekOperac_W = TekOperac.Browse OrElse bTekOperac_W = TekOperac.Nedef Then
            Msg.Kazi("nema-promeni")
            Odnovo_W(True)
            Exit Sub
        End If


        Me.cmdObrabotka.Enabled = False
        CistaObrab_W()
        Me.cmdObrabotka.Enabled = True

        Odnovo_W(True)

    End Sub

    ''' <summary>
    ''' Builds a price header from the form, runs the pre-save checks and writes the header in one
    ''' transaction on cn.
    ''' </summary>
    Private Sub CistaObrab_W()

        ' Running this first also makes the margin box agree with the price before both are passed
        ' to the checks.
        PresmMarzi_W() 'mi trebaat proc. za marzite

        Dim cGlTemp As BazaTenokSMCenArtProd.SMCenArtProdGlava
        cGlTemp.SmCenArtProdId = Konv.TxtVoInt(Me.lbltxtWIDCen.Text)
        cGlTemp.Sifra_Art = Me.txtWArt.Text.Trim
        cGlTemp.SmCenArtProd_Ime = ""
        cGlTemp.Vazi_Od = Me.txtWVaziOd.Value
        cGlTemp.Vazi_Do = Me.txtWVaziDo.Value

        If optAkciski_W.Checked Then
            cGlTemp.TipRedAkc = "A"
            cGlTemp.SMCenArtProdGrupenId = Konv.TxtVoInt(Me.lbltxtIDAkcCen_W.Text)
            cGlTemp.OpisCenArtProd = Me.lblImeAkcCen_W.Text.Trim
        Else
            cGlTemp.TipRedAkc = "R"
            cGlTemp.SMCenArtProdGrupenId = 0
            cGlTemp.OpisCenArtProd = ""
        End If

        cGlTemp.Aktiven = "D"

        cGlTemp.CenaProd = Konv.TxtVoDec(Me.txtWNovaCenaProd.Text)
        cGlTemp.DatumNabC = Me.txtWZemiVaznost.Value

        Dim iIDDrugCena As Integer

        ' When ProverkiPredAz returns False, nothing is written. A positive iIDDrugCena that it
        ' returns is closed inside the transaction below.
        Dim bProverkaPredZ As Boolean = ProverkiPredAz(cGlTemp, _
                    Me.bTekOperac_W, iIDDrugCena, Konv.TxtVoDec(Me.txtWNovaMarzaProc.Text), _
                    Konv.TxtVoDec(Me.lbltxtWTekNabCena.Text))

        If bProverkaPredZ = False Then Exit Sub

        Dim sGreskaEx As String = ""
        Dim tran As SqlClient.SqlTransaction

        Try
            tran = cn.BeginTransaction

            Dim IzvrseniSkriptite As Boolean
            IzvrseniSkriptite = True

            If iIDDrugCena > 0 Then 'id-to na stapot cenovnik
                ' The other price ends the day before the new one starts. For example, a new
                ' valid-from of the 10th closes it on the 9th, so the two periods do not overlap.
                IzvrseniSkriptite = BazaTenokSMCenArtProd.ZatvoriCenDoDatum(iIDDrugCena, cGlTemp.Sifra_Art, cGlTemp.Vazi_Od.AddDays(-1), tran, sGreskaEx)
            End If

            ' A positive ID updates the loaded record; otherwise a new record is inserted. AndAlso
            ' skips this write if closing the other price already failed.
            If cGlTemp.SmCenArtProdId > 0 Then
                IzvrseniSkriptite = IzvrseniSkriptite AndAlso BazaTenokSMCenArtProd.IzmeniCenGlava(cGlTemp, tran, sGreskaEx)
            Else
                IzvrseniSkriptite = IzvrseniSkriptite AndAlso BazaTenokSMCenArtProd.ZacuvajCenGlava(cGlTemp, tran, sGreskaEx)
            End If

            ' On a reported failure everything is rolled back and the error text, if any, is
            ' shown.
            If IzvrseniSkriptite = False Then
                tran.Rollback()

                If sGreskaEx <> "" Then
                    MsgBox(sGreskaEx)
                End If
                Exit Sub
            End If

            tran.Commit()

            ' ProveriPopolnetost runs only after a successful commit.
            ProveriPopolnetost(cGlTemp.Sifra_Art)

        Catch ex As Exception

            Dim sGreskaSistemska As String = ex.Message
            ' The rollback has its own Try so that a failure there cannot stop the messages below.
            ' This includes the case where BeginTransaction threw and tran was never assigned.
            Try
                tran.Rollback()
            Catch ex1 As Exception
            End Try


            If sGreskaEx <> "" Then
                MsgBox(sGreskaEx)
            End If


            MsgBox(sGreskaSistemska)

        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the form matches the stored active record, compared as a regular price with
    ''' today's purchase-price date. Without an article or a positive ID it returns False. It
    ''' returns True only when the comparison succeeds and answers D.
    ''' </summary>
    Private Function PotpolnoIst_W() As Boolean
        Dim cCenGl As BazaTenokSMCenArtProd.SMCenArtProdGlava

        cCenGl.SmCenArtProdId = Konv.TxtVoInt(Me.lbltxtWIDCen.Text)
        cCenGl.Sifra_Art = Me.txtWArt.Text.Trim
        cCenGl.SmCenArtProd_Ime = ""
        cCenGl.Vazi_Od = Me.txtWVaziOd.Value
        cCenGl.Vazi_Do = Me.txtWVaziDo.Value
        cCenGl.TipRedAkc = "R"
        cCenGl.Aktiven = "D"  'go zema samo aktivnite
        cCenGl.CenaProd = Konv.TxtVoDec(Me.txtWNovaCenaProd.Text)
        cCenGl.SMCenArtProdGrupenId = 0
        cCenGl.OpisCenArtProd = ""
        cCenGl.DatumNabC = Date.Today

        If cCenGl.Sifra_Art = "" OrElse cCenGl.SmCenArtProdId <= 0 Then Return False

        Dim sTemp As String
        If BazaTenokSMCenArtProd.IstaLiECenGlava(cCenGl, sTemp) = True AndAlso sTemp = "D" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Offers to save pending work before starting a new price. Saving goes through Odnovo_W, which
    ''' keeps the article code, so new-entry mode then starts for the same article. With no article,
    ''' the form is reset with focus on the article code.
    ''' </summary>
    Private Sub cmdNovCen_W_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNovCen_W.Click
        PrasajSrediPotvrda_W()

        If txtWArt.Text.Trim <> "" Then
            VleziVoModVnes_W()
        Else
            bTekOperac_W = TekOperac.Nov
            Odnovo_W(True)
        End If
    End Sub

    ''' <summary>
    ''' Asks about saving only in change or new mode; any other mode returns without a prompt.
    ''' </summary>
    Private Sub PrasajSrediPotvrda_W()
        If bTekOperac_W = TekOperac.Izmena Then
            PrasajPriIzm_W()
            Exit Sub
        End If

        If bTekOperac_W = TekOperac.Nov Then
            PrasajPriNov_W()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Without a positive new price no prompt appears.
    ''' </summary>
    Private Sub PrasajPriNov_W()
        If Konv.TxtVoDec(Me.txtWNovaCenaProd.Text.Trim) <= 0 Then Exit Sub

        If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) = True Then
            Obraboti_W()
        End If
    End Sub

    Private Sub PrasajPriIzm_W()
        ' An unchanged record is not offered for saving.
        If PotpolnoIst_W() = True Then Exit Sub

        If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) = True Then
            Obraboti_W()
        End If
    End Sub

    ''' <summary>
    ''' Shows the mode caption from resources; Browse and Nedef share the listing caption.
    ''' </summary>
    Private Sub SetDaliMozeEditOperac_W()
        If bTekOperac_W = TekOperac.Izmena Then
            Me.lblTekOperac_W.Text = resTek.GetStrRob("akc-odbaza")
        Else
            If bTekOperac_W = TekOperac.Nov Then
                Me.lblTekOperac_W.Text = resTek.GetStrRob("akc-nov")
            Else
                Me.lblTekOperac_W.Text = resTek.GetStrRob("akc-listanje")
            End If
        End If

    End Sub

    Private Sub txtWNovaCenaProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaCenaProd.Validated
        PresmMarzi_W()
    End Sub

    Private Sub txtWNovaMarzaProc_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaMarzaProc.Enter
        ' Remembers the margin on entry so that leaving the box can tell whether the user changed
        ' it.
        bBeseProcMarza_W = Konv.TxtVoDec(txtWNovaMarzaProc.Text)
    End Sub

    Private Sub txtWNovaMarzaProc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaMarzaProc.Validated
        Dim dTaswira As Decimal = Konv.TxtVoDec(txtWNovaMarzaProc.Text)
        ' Only a changed margin rewrites the price. PresmMarzi_W then derives the margin back from
        ' the rounded price, so the shown margin can differ slightly from the typed one.
        If dTaswira <> bBeseProcMarza_W Then
            PresmProdCena_W()
        End If
        PresmMarzi_W()
    End Sub

    ''' <summary>
    ''' Grid cell handler for the promotional rows. Like the other Y entry and exit handlers here,
    ''' it returns True.
    ''' </summary>
    Private Function txtYSifArt_Vlez() As Boolean
        bBeseY_Art = txtYSifArt.Text.Trim
        Return True
    End Function

    Private Function txtYSifArt_Izlez() As Boolean
        Dim iPrviNaliKade As Integer
        ' When a non-empty code has changed, the row is filled from the article and checked
        ' against the other rows. A duplicate only triggers a warning naming the first line with
        ' that article, and the cell is still left.
        If txtYSifArt.Text.Trim <> "" AndAlso txtYSifArt.ImaPromena Then
            Napolni_Od_Art_Y()
            If ProvIstiArt_Y(txtYSifArt.Text.Trim, lstPerCenCeni.TekovnaRedica, iPrviNaliKade) = True Then
                Msg.Norrelor("art-poveke-stv", "." & txtYSifArt.Text & ": Linija " & iPrviNaliKade.ToString, DaNe.Ne, True)
            End If
        End If
        Return True
    End Function

    Private Function txtYNamalProc_Vlez() As Boolean
        ' Remembers the discount percent on entry for the comparison on exit.
        bBeseNamalProc_Y = Konv.TxtVoDec(txtYNamalProc.Text)
        Return True
    End Function

    Private Function txtYNamalProc_Izlez() As Boolean
        Dim dTaswira As Decimal
        If txtYSifArt.Text.Trim <> "" Then
            dTaswira = Konv.TxtVoDec(txtYNamalProc.Text)
            ' The promotional price is recomputed only when the discount percent differs from its
            ' value on entry, and only for a row with an article.
            If dTaswira <> bBeseNamalProc_Y Then
                'presmetaj temelno
                Presm_Akc_Cena_Y()
            End If

        End If
        Return True
    End Function

    Private Function txtYNovaCena_Izlez() As Boolean
        ' Leaving the price cell recomputes the row's percentages, but only for a row with an
        ' article.
        If txtYSifArt.Text.Trim <> "" Then
            PresmProcenti_Txt_Y()
        End If
        Return True
    End Function

    ''' <summary>
    ''' On exit the purchase-price date is clamped to the validity range again. If it differs from
    ''' the value stored on entry, the net purchase price for that date is fetched and shown with up
    ''' to four decimals, and the percentages are recomputed. If no price exists for the date, the
    ''' row is left unchanged.
    ''' </summary>
    Private Function txtYDatumNabC_Izlez() As Boolean
        Dim DatNabCNov As Date
        ProvDatNabC(txtYDatumNabC.DatumBox.Value, CDate(txtYVaziOd.Value), CDate(txtYVaziDo.Value), DatNabCNov)
        If DatNabCNov <> CDate(txtYDatumNabC.DatumBox.Value) Then
            txtYDatumNabC.DatumBox.Value = DatNabCNov
        End If

        If bBeseYDatumNabC <> txtYDatumNabC.DatumBox.Value Then
            Dim sArt As String
            Dim c As BazaTenokSMCenArtNab.NabCeniStru

            sArt = txtYSifArt.Text.Trim
            If sArt <> "" Then
                Dim dNabCenaDat As Decimal
                dNabCenaDat = 0

                If BazaTenokSMCenArtNab.DajNabCenaDat(sArt, txtYDatumNabC.DatumBox.Value, c) = True Then
                    dNabCenaDat = c.NetoNabavna
                    txtYTekNabCena.Text = dNabCenaDat.ToString("0.00##")
                    PresmProcenti_Txt_Y()
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Clamps the date before storing it, so an automatic adjustment alone does not count as a
    ''' change on exit.
    ''' </summary>
    Private Function txtYDatumNabC_Vlez() As Boolean
        Dim DatNabCNov As Date
        ProvDatNabC(txtYDatumNabC.DatumBox.Value, CDate(txtYVaziOd.Value), CDate(txtYVaziDo.Value), DatNabCNov)
        If DatNabCNov <> CDate(txtYDatumNabC.DatumBox.Value) Then
            txtYDatumNabC.DatumBox.Value = DatNabCNov
        End If
        bBeseYDatumNabC = txtYDatumNabC.DatumBox.Value
        Return True
    End Function

    ''' <summary>
    ''' Saves the promotional grid. It needs a positive list ID and a passing duplicate check. The
    ''' form is reset only when CistaObrab_Y reports success, so a failed save keeps the user's
    ''' rows.
    ''' </summary>
    Private Sub Obraboti_Y()

        If Konv.ObjVoInt(Me.lbltxtYIdAkcCen.Text) <= 0 Then
            Msg.Kazi("ne-e-vnesen-id")
            Exit Sub
        End If

        If ProvDuplArt_Y() = False Then
            Exit Sub
        End If

        Me.cmdObrabotka.Enabled = False
        Dim bUspeheno As Boolean = CistaObrab_Y()
        Me.cmdObrabotka.Enabled = True

        If bUspeheno = False Then Exit Sub

        Odnovo_Y(True)

    End Sub

    ''' <summary>
    ''' Clears the header, including its key, and leaves the grid with one empty row and no focus
    ''' change before making it read-only.
    ''' </summary>
    Private Sub Odnovo_Y(ByVal wDaliFocus As Boolean)

        OdnovoYGlava(True)
        With lstPerCenCeni
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

        GridY_ReadOnlyStavi(True)

    End Sub

    ''' <summary>
    ''' wDaliKluc clears the promotional list ID and name. In every case the list button is enabled,
    ''' and the three dates are set to the server's today and disabled.
    ''' </summary>
    Private Sub OdnovoYGlava(ByVal wDaliKluc As Boolean)

        If wDaliKluc = True Then
            lbltxtYIdAkcCen.Text = ""
            lbltxtYImeAkcCen.Text = ""

        End If

        cmdYOdberiAkcCen.Enabled = True

        'postaveno 11.03.2009
        txtYVaziOd.Value = bDenesNaServerot
        txtYVaziDo.Value = bDenesNaServerot

        'postaveno 20.02.2008
        txtYDefDatNabC.Value = bDenesNaServerot

        txtYVaziOd.Enabled = False
        txtYVaziDo.Enabled = False
        txtYDefDatNabC.Enabled = False

    End Sub

    ''' <summary>
    ''' Same rule as the W valid-from date: a date earlier than the server's today becomes today.
    ''' </summary>
    Private Sub txtYVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYVaziOd.Validated
        'dodadeno 06.02.2008
        If Me.txtYVaziOd.Value < bDenesNaServerot Then
            Dim pTmpDenes As DateTime

            pTmpDenes = bDenesNaServerot
            Me.txtYVaziOd.Value = pTmpDenes
        End If
    End Sub

End Class
