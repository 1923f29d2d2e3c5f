' Looks up one article for the current order line through a stored procedure and fills the line's
' fields from the procedure's output parameters: names, unit, tax, margin, price, discount flags
' and stock. The form's warehouse settings pick the procedure; in the warehouse-group modes the
' extended procedure also returns stock for three more org units, and these are added to or
' replace the local stock. The price is then converted between tax-inclusive and net, adjusted by
' fixed-price, tender, margin and discount rules, and written to MojList and the text boxes. The
' discount, weight and quantity-discount steps run after the lookup. An optional second procedure
' on the same command then fills a separate WHM stock figure.
Imports System.Data.SqlClient

Partial Public Class MaskNarStavki

    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal ForsirajCena As Boolean, _
                                ByRef wNajdeSpecificenRabat As Boolean)
        Dim danv As String
        Dim pCena, pProcOsn As Decimal
        Dim oVlez, oIzlez As Object
        Dim PoslednaSostojba As Decimal
        Dim cmdNajdi As SqlClient.SqlCommand
        Dim TekProcedura As String
        Dim PCenaOd, vlez1, vlez2, vlez3, ZalihaLoko2, ZalihZbir As Decimal
        Dim Uspesno As Boolean
        Dim ArtPodat As UnvSM.SMArtPodat
        Dim ImaRabat As Boolean = False
        Dim PrvoPodgrTend As Boolean = False
        Dim RabaOdTend As Boolean = False
        Dim TipZbirenMag As String
        Dim pDevMagaSePodelStavki As Boolean = False
        Dim NapolniSamoZbirenZal As Boolean = False
        Dim NazivZbirenMag As String = ""
        Dim RabatOdPodgr As Boolean = False
        Dim MpCena As Decimal
        Dim KolicInterna As Integer
        Dim pEdMera As String


        ' Reset first so that every early exit and every failed lookup reports that no specific
        ' discount was found.
        wNajdeSpecificenRabat = False
        ' The article code and the form's org unit are both required; with either one blank
        ' nothing is looked up and no field changes.
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub
        If bVoForma.txtSifra_oe.Text.Trim = "" Then Exit Sub
        cmdNajdi = New SqlClient.SqlCommand
        ' DaliZbirenMag picks the mode: "D" adds the stock of the extra warehouses, "1" uses only
        ' the first extra warehouse, "2" adds one combined warehouse. Any other value with
        ' GrpZalNar1 set behaves like "D", and anything else uses the plain procedure.
        TipZbirenMag = bVoForma.MojNar.DaliZbirenMag
        If TipZbirenMag = "D" Then
            pDevMagaSePodelStavki = True
            NapolniSamoZbirenZal = False
            TekProcedura = "SP_lanvenex_opsiren4"
        ElseIf TipZbirenMag = "1" Then ' polnej od site magacini kogj vleguvas vo zbir mag na tekovniot distributer
            NapolniSamoZbirenZal = True
            pDevMagaSePodelStavki = False
            TekProcedura = "SP_lanvenex_opsiren4"
        ElseIf TipZbirenMag = "2" Then
            NazivZbirenMag = "2"
            pDevMagaSePodelStavki = False
            TekProcedura = "SP_lanvenex_opsiren4"
        ElseIf bVoForma.GrpZalNar1 <> "" Then
            pDevMagaSePodelStavki = True
            NapolniSamoZbirenZal = False
            TekProcedura = "SP_lanvenex_opsiren4"
        Else
            pDevMagaSePodelStavki = False
            NapolniSamoZbirenZal = False
            TekProcedura = "SP_lanvenex_opsiren"
        End If

        ' cn must already be open, because neither this call nor the WHM call below opens it
        ' before ExecuteNonQuery.
        With cmdNajdi
            .CommandType = CommandType.StoredProcedure
            .CommandText = TekProcedura
            .Connection = cn
            .Parameters.Clear()
            ' Only the article code and the org units are inputs. Every other parameter is an
            ' output that the procedure fills.
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))

            ' The group warehouse code replaces the form's org unit when set, so price and base
            ' stock then come from the group's main unit. Both are parsed to a 16-bit integer by
            ' Konv.TxtVoInt16.
            If bVoForma.GrpZalNar1 <> "" Then
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.GrpZalNar1)))
            Else
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
            End If

            ' Char outputs come back space-padded to their declared length, which is why the text
            ' values are trimmed when they are read below.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Rabat_Dali", SqlDbType.Char, 1))
            .Parameters("@Rabat_Dali").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            ' Decimal outputs get scale 4 so that prices, margins and quantities keep four decimal
            ' places instead of being rounded to whole numbers.
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4

            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4

            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4

            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4

            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@PCena4", SqlDbType.Decimal))
            .Parameters("@PCena4").Direction = ParameterDirection.Output
            .Parameters("@PCena4").Scale = 4
            .Parameters.Add(New SqlParameter("@PCena5", SqlDbType.Decimal))
            .Parameters("@PCena5").Direction = ParameterDirection.Output
            .Parameters("@PCena5").Scale = 4
            .Parameters.Add(New SqlParameter("@PCena6", SqlDbType.Decimal))
            .Parameters("@PCena6").Direction = ParameterDirection.Output
            .Parameters("@PCena6").Scale = 4

            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imabroevi", SqlDbType.Int))
            .Parameters("@imabroevi").Direction = ParameterDirection.Output

            ' The extended procedure is chosen exactly when one of these three flags is set, so
            ' the extra warehouse parameters below are added only for SP_lanvenex_opsiren4 and never
            ' for SP_lanvenex_opsiren.
            If pDevMagaSePodelStavki OrElse NapolniSamoZbirenZal OrElse (NazivZbirenMag = "2") Then

                ' With a second warehouse group only @sifra_oe1 is a real unit. @sifra_oe2 and
                ' @sifra_oe3 are sent as 0, so the procedure gets no usable unit for them.
                If bVoForma.GrpZalNar2 <> "" Then
                    KolicInterna = 0
                    .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(bVoForma.GrpZalNar2)))
                    .Parameters.Add(New SqlParameter("@sifra_oe2", KolicInterna))
                    .Parameters.Add(New SqlParameter("@sifra_oe3", KolicInterna))

                ElseIf NapolniSamoZbirenZal AndAlso Zemi.ZemiKonfig("NarSpecOeZal").Trim <> "" Then

                    .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(Zemi.ZemiKonfig("NarSpecOeZal").Trim)))
                    .Parameters.Add(New SqlParameter("@sifra_oe2", Konv.TxtVoInt16(bVoForma.MojNar.OeVtora)))
                    .Parameters.Add(New SqlParameter("@sifra_oe3", Konv.TxtVoInt16(bVoForma.MojNar.OePrva)))
                ElseIf NazivZbirenMag = "2" Then

                    ' In mode "2" the form's own org unit sits in the second slot. Only the first
                    ' slot's stock is read back below.
                    .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(bVoForma.MojNar.OeVtora)))
                    .Parameters.Add(New SqlParameter("@sifra_oe2", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
                    .Parameters.Add(New SqlParameter("@sifra_oe3", Konv.TxtVoInt16(bVoForma.MojNar.OePrva)))
                Else
                    ' The default first extra unit comes from TekParam.OrgSpecZal2, followed by
                    ' the order's second and first units.
                    .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(TekParam.OrgSpecZal2)))
                    .Parameters.Add(New SqlParameter("@sifra_oe2", Konv.TxtVoInt16(bVoForma.MojNar.OeVtora)))
                    .Parameters.Add(New SqlParameter("@sifra_oe3", Konv.TxtVoInt16(bVoForma.MojNar.OePrva)))
                End If

                ' Each extra unit returns its own in/out quantities, price and tax flag. Only the
                ' in/out pairs are read back in this method.
                .Parameters.Add(New SqlParameter("@vlez1", SqlDbType.Decimal))
                .Parameters("@vlez1").Direction = ParameterDirection.Output
                .Parameters("@vlez1").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez1", SqlDbType.Decimal))
                .Parameters("@izlez1").Direction = ParameterDirection.Output
                .Parameters("@izlez1").Scale = 4

                .Parameters.Add(New SqlParameter("@cena1", SqlDbType.Decimal))
                .Parameters("@cena1").Direction = ParameterDirection.Output
                .Parameters("@cena1").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena1", SqlDbType.Char, 1))
                .Parameters("@dancena1").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@vlez2", SqlDbType.Decimal))
                .Parameters("@vlez2").Direction = ParameterDirection.Output
                .Parameters("@vlez2").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez2", SqlDbType.Decimal))
                .Parameters("@izlez2").Direction = ParameterDirection.Output
                .Parameters("@izlez2").Scale = 4

                .Parameters.Add(New SqlParameter("@cena2", SqlDbType.Decimal))
                .Parameters("@cena2").Direction = ParameterDirection.Output
                .Parameters("@cena2").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena2", SqlDbType.Char, 1))
                .Parameters("@dancena2").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@vlez3", SqlDbType.Decimal))
                .Parameters("@vlez3").Direction = ParameterDirection.Output
                .Parameters("@vlez3").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez3", SqlDbType.Decimal))
                .Parameters("@izlez3").Direction = ParameterDirection.Output
                .Parameters("@izlez3").Scale = 4

                .Parameters.Add(New SqlParameter("@cena3", SqlDbType.Decimal))
                .Parameters("@cena3").Direction = ParameterDirection.Output
                .Parameters("@cena3").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena3", SqlDbType.Char, 1))
                .Parameters("@dancena3").Direction = ParameterDirection.Output
            End If
            ' The procedure's return code is read through a ReturnValue parameter. Its name is not
            ' sent, so adding it last does not matter.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            ' Zero means success. On any other code nothing is filled, but the discount steps
            ' after this block still run, using the bTek values left from an earlier lookup.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                Uspesno = True
                ' The @dancena flag, "D" or "N", tells whether @cena already includes tax. It
                ' decides the conversions below.
                danv = Convert.ToString(cmdNajdi.Parameters("@dancena").Value)
                bTekLokac = Konv.ObjVoStr(cmdNajdi.Parameters("@Lokacija").Value).Trim
                ' bTekKomerc keeps the original packing factor, because bTekFaktor may later be
                ' replaced by the weight or by weight times factor.
                bTekFaktor = Konv.ObjVoDec(cmdNajdi.Parameters("@imakomerc").Value)
                bTekKomerc = bTekFaktor

                bTekRabatDali = Konv.ObjVoStr(cmdNajdi.Parameters("@Rabat_Dali").Value).Trim
                ' With RabatArtDali "W", every branch leaves the flag at "N", so VidiRabatPodelArt
                ' is skipped. In other modes a forced participation setting of "D" turns a missing
                ' article discount on.
                If TekParam.RabatArtDali = "W" Then
                    If bTekRabatDali = "D" Then
                        If bVoForma.bForsUcesKom = "D" Then
                            bTekRabatDali = "N"
                        Else
                            bTekRabatDali = "N"
                        End If
                    Else
                        bTekRabatDali = "N"
                    End If
                ElseIf bTekRabatDali <> "D" Then
                    If bVoForma.bForsUcesKom = "D" Then
                        bTekRabatDali = "D"
                    End If
                End If
                bTekPgr = Konv.ObjVoStr(cmdNajdi.Parameters("@sifra_podg").Value)
                ' An article with no packing factor falls back to its weight as the factor, unless
                ' packing option "K" is set.
                If bTekFaktor = 0 Then
                    If bVoForma.PakuvOpc <> "K" Then
                        bTekFaktor = Konv.ObjVoDec(cmdNajdi.Parameters("@tezina").Value)
                    End If
                End If
                bTekTezina = Konv.ObjVoDec(cmdNajdi.Parameters("@tezina").Value)
                bTekRokKontrDali = Konv.ObjVoStr(cmdNajdi.Parameters("@RokKontrDali").Value).Trim
                bTekImaBroevi = Konv.ObjVoInt(cmdNajdi.Parameters("@ImaBroevi").Value)
                bTekKto = Konv.ObjVoStr(cmdNajdi.Parameters("@Kto").Value).Trim

                With MojList
                    ' The tax code and tax rate are overwritten only when forced or when the line
                    ' has no tax code yet, so an existing choice is kept on a plain re-lookup.
                    If ForsirajCena OrElse (Konv.TxtVoDec(.Pole("sifra_tar")) = 0) Then
                        .Stavi("sifra_tar", Convert.ToString(cmdNajdi.Parameters("@sifra_tar").Value))
                        .Stavi("procosn", Convert.ToString(cmdNajdi.Parameters("@procosn").Value))
                    End If
                    pEdMera = Convert.ToString(cmdNajdi.Parameters("@edmera").Value)
                    ' For units starting with KG, the factor becomes weight times packing factor
                    ' in thousandths. For example, weight 250 and factor 12 give 250*12/1000 = 3.
                    If bTekTezina > 0 AndAlso bTekKomerc > 0 AndAlso (bVoForma.KomercMnoziNeto = "D") AndAlso pEdMera.ToUpper.StartsWith("KG") Then
                        bTekFaktor = (bTekTezina * bTekKomerc) / 1000
                    End If
                    If TekParam.DM5 = "D" Then
                        pEdMera = pEdMera.ToLower
                    End If
                    .Stavi("edmera", pEdMera)
                    Me.txtEdMera.Text = pEdMera
                    ' A NULL margin or price is stored as 0 rather than left empty.
                    oVlez = cmdNajdi.Parameters("@proc_marza").Value
                    If IsDBNull(oVlez) Then oVlez = 0
                    .Stavi("marza", Convert.ToString(oVlez))
                    oVlez = cmdNajdi.Parameters("@cena").Value
                    If IsDBNull(oVlez) Then oVlez = 0
                    ' tekcena always shows the current stored price, even when the editable price
                    ' below is kept.
                    .Stavi("tekcena", Convert.ToDecimal(oVlez).ToString(bCenaFormat))
                    ' The editable price is recomputed only when forced or when the line's price
                    ' is still 0.
                    If ForsirajCena OrElse (Konv.TxtVoDec(MojList.Pole("cena")) = 0) Then
                        pCena = Convert.ToDecimal(oVlez)
                        pProcOsn = Konv.ObjVoDec(cmdNajdi.Parameters("@procosn").Value)
                        ' The stored price is matched to the form's tax checkbox. With tax rate
                        ' 18, a tax-inclusive 118 becomes 118/1.18 = 100 when tax is unchecked. A
                        ' net 100 becomes 118 when tax is checked.
                        If danv = "D" And Not bVoForma.chkSoDanok.Checked Then
                            pCena = pCena / (1 + (pProcOsn / 100))
                        ElseIf danv = "N" And bVoForma.chkSoDanok.Checked = True Then
                            pCena = pCena * (1 + (pProcOsn / 100))
                        End If
                        ' Fixed-price recalculation runs for outgoing orders when CeniFixKolku is
                        ' positive. For incoming orders it runs when PredlCenaVlezNar is on and
                        ' the order type names a price.
                        If TekParam.CeniFixKolku > 0 AndAlso bVoForma.MojNar.VlIzl = "I" Then
                            PresmFixProdCena(pCena, cmdNajdi, wSifArt)
                        ElseIf (bVoForma.PredlCenaVlezNar = "D") AndAlso (bVoForma.MojNar.VlIzl = "V") _
                           AndAlso (bVoForma.MojNar.KojaCenaTipNar <> "") Then
                            PresmFixProdCena(pCena, cmdNajdi, wSifArt)
                        End If

                        ' Tender prices are checked against the converted price. RabaOdTend,
                        ' ImaRabat and PCenaOd are passed in here and are what the discount steps
                        ' below test.
                        VidiTendCena(pCena, wSifArt, pProcOsn, RabaOdTend, ImaRabat, PCenaOd)
                        ' ==============2.0.1======================
                        If bVoForma.NarMarza = "U" AndAlso Konv.TxtVoDec(bVoForma.txtProcMarza.Text) <> 0 Then
                            ' A user margin raises the price and rounds it to one decimal. For
                            ' example, 100 with margin 12.5 gives 112.5.
                            pCena = Math.Round(pCena * (1 + (Konv.TxtVoDec(bVoForma.txtProcMarza.Text) / 100)), 1)
                        End If
                        ' ==============/2.0.1======================
                        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                            ' In these modes the price is taken directly from @fakturna and the
                            ' offered discount from @gotcena. This discards the tax conversion and
                            ' the margin applied above.
                            pCena = Konv.ObjVoDec(cmdNajdi.Parameters("@fakturna").Value)
                            Dim ponudenRabat As Decimal = Konv.ObjVoDec(cmdNajdi.Parameters("@gotcena").Value)
                            Me.txtRabat.Text = ponudenRabat.ToString("0.##")
                        End If
                        Me.txtCena.Text = pCena.ToString(bCenaFormat)

                        ' For foreign-currency documents the raw price goes into txtAltKolic, and
                        ' DevCenaVoDokCena then converts it for the document.
                        If bVoForma.MojNar.DokCenaDevTipD = "D" Then
                            Me.txtAltKolic.Text = pCena.ToString
                            DevCenaVoDokCena()
                        End If

                        ' PCenaOd holds the found discount. With several discounts allowed and no
                        ' quantity split, it goes to txtRabat or txtPloviUcesOsn depending on
                        ' RabatCenovEAkc; otherwise it always goes to txtRabat.
                        If ImaRabat Then
                            If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
                                If bVoForma.RabatCenovEAkc = "D" Then
                                    Me.txtRabat.Text = PCenaOd.ToString
                                Else
                                    Me.txtPloviUcesOsn.Text = PCenaOd.ToString
                                End If
                            Else
                                Me.txtRabat.Text = PCenaOd.ToString
                            End If
                            wNajdeSpecificenRabat = True
                        End If

                        If bVoForma.MojNar.VlIzl = "I" Then
                            If bVoForma.PovRabatiVoGrid = "2" Then
                                If bVoForma.AkciiPodelKup = "1" Then
                                    'PovRabatiVoGrid	K= Konstanten rabat
                                    '                 1 = Rabat Pod
                                    '                 2 = Akcisk rabat
                                    If bVoForma.RabatCenovEAkc <> "D" OrElse PCenaOd <= 0 Then
                                        If UnvMater.DajRabatZaAkcija(wSifArt, bVoForma.SegaKomintKDrugo1, bVoForma.txtDatum_dok.Value, PCenaOd, bVoForma.MojNar.Sifra_Kup) Then
                                            Me.txtRabat.Text = PCenaOd.ToString
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If bVoForma.MojNar.VlIzl = "I" AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMal Then
                            ' Only modes "0" and "2" call OdrSpecRabat here. Modes "1" and "3"
                            ' skip it in this method.
                            Dim PomocSpecRabatMod As String = bVoForma.SpecRabatMod
                            '0 - Ne gi povlekuvaj spec rabati
                            '1 - Povlekuvaj gi spec rabati vo grid
                            '2 - Povlekuvaj gi vo posebno pole nadesno ko vreme
                            '3 - Podredi gi spec rabati po red na dadenost Vo db FIFO.xls
                            If PomocSpecRabatMod = "0" OrElse PomocSpecRabatMod = "2" Then

                                OdrSpecRabat(cmdNajdi, PomocSpecRabatMod, PrvoPodgrTend, True)
                            End If
                            ' This flag is set only in this branch, so the subgroup discount step
                            ' after the lookup can only run for outgoing orders outside DM5 and
                            ' UpMal.
                            If bVoForma.RabatOdPodgr = "D" Then
                                RabatOdPodgr = True
                            End If
                            '============= 2. 0. 4 =========ispraven bug(Rabat Od Pod)======================
                            MpCena = Convert.ToDecimal(oVlez)
                            ' This price is matched to the warehouse tax checkbox chkMagSoDanok,
                            ' not chkSoDanok, so txtPCena and txtCena can differ in tax.
                            If danv = "D" And Not bVoForma.chkMagSoDanok.Checked Then
                                pProcOsn = Convert.ToDecimal(cmdNajdi.Parameters("@procosn").Value)
                                MpCena = MpCena / (1 + (pProcOsn / 100))
                            ElseIf danv = "N" And bVoForma.chkMagSoDanok.Checked = True Then
                                pProcOsn = Convert.ToDecimal(cmdNajdi.Parameters("@procosn").Value)
                                MpCena = MpCena * (1 + (pProcOsn / 100))
                            End If
                            '============ 2. 0. 4 =========ispraven bug(Rabat Od Pod)=======================
                            Me.txtPCena.Text = MpCena.ToString(bCenaFormat)
                        ElseIf TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                            ' In DM5 or UpMal mode the shown sale price is the gross price
                            ' returned by UnvSM.NajdiArtPodat for the form's org unit.
                            UnvSM.NajdiArtPodat(bVoForma.txtSifra_oe.Text, wSifArt, ArtPodat)
                            MpCena = ArtPodat.ProdCenaBruto
                            Me.txtPCena.Text = MpCena.ToString(bCenaFormat)
                        Else
                            MpCena = 0
                            Me.txtPCena.Text = MpCena.ToString(bCenaFormat)
                        End If
                    Else
                        ' When the price is kept, the tender check still runs with price 0, so the
                        ' discount flags are still set for the steps below.
                        VidiTendCena(0, wSifArt, Convert.ToDecimal(cmdNajdi.Parameters("@procosn").Value), _
                                    RabaOdTend, ImaRabat, PCenaOd)
                    End If
                    ' Local stock is in minus out, with NULL read as 0. For example, in 100 and
                    ' out 40 give 60.
                    oVlez = cmdNajdi.Parameters("@vlez").Value
                    If IsDBNull(oVlez) Then oVlez = 0
                    oIzlez = cmdNajdi.Parameters("@izlez").Value
                    If IsDBNull(oIzlez) Then oIzlez = 0
                    ZalihaLoko2 = Convert.ToDecimal(oVlez) - Convert.ToDecimal(oIzlez)

                    ' Adding mode sums all the units: 60 plus extra units of 10, 5 and 0 gives 75.
                    ' Only-combined mode replaces the result with the first unit's 10.
                    If pDevMagaSePodelStavki OrElse NapolniSamoZbirenZal Then
                        vlez1 = Konv.ObjVoDec(cmdNajdi.Parameters("@vlez1").Value) - _
                             Konv.ObjVoDec(cmdNajdi.Parameters("@izlez1").Value)
                        vlez2 = Konv.ObjVoDec(cmdNajdi.Parameters("@vlez2").Value) - _
                            Konv.ObjVoDec(cmdNajdi.Parameters("@izlez2").Value)
                        vlez3 = Konv.ObjVoDec(cmdNajdi.Parameters("@vlez3").Value) - _
                            Konv.ObjVoDec(cmdNajdi.Parameters("@izlez3").Value)
                        If NapolniSamoZbirenZal Then
                            ZalihaLoko2 = vlez1
                        Else
                            ZalihaLoko2 = ZalihaLoko2 + vlez1 + vlez2 + vlez3
                        End If
                    ElseIf (NazivZbirenMag = "2") Then
                        ZalihZbir = 0
                        ZalihZbir = Konv.ObjVoDec(cmdNajdi.Parameters("@vlez1").Value) - _
                            Konv.ObjVoDec(cmdNajdi.Parameters("@izlez1").Value)
                        ZalihaLoko2 = ZalihaLoko2 + ZalihZbir
                    End If
                    .Stavi("zaliha", ZalihaLoko2.ToString(bKolicFormat))

                    ' FceNapolni must run while the lookup's outputs are still on cmdNajdi,
                    ' because the WHM call below clears its parameters.
                    FceNapolni(cmdNajdi)
                    If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                        ' Reservations are computed from the final combined stock, not from the
                        ' local balance alone.
                        NapolniParamNaracAkoTreba(wSifArt, ZalihaLoko2)
                    Else
                        NapolniRezerv(wSifArt, ZalihaLoko2, True, 0, 0)
                    End If
                End With
            Else
                Uspesno = False
            End If
        End With
        ' For outgoing orders with RabatArtDali "D" or "A", an article without the discount flag
        ' has its discount cleared. This also runs after a failed lookup.
        If bVoForma.MojNar.VlIzl = "I" Then
            If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
                If bTekRabatDali <> "D" Then
                    txtRabat.Text = "0"
                End If
            End If
        End If

        ' The subgroup discount is used only when no specific discount was found and no first
        ' subgroup tender was set. A tender discount blocks it unless RabatPodgrTend is something
        ' other than "N".
        If RabatOdPodgr Then
            If Not (RabaOdTend) OrElse bVoForma.RabatPodgrTend <> "N" Then
                If Not (ImaRabat) AndAlso Not (PrvoPodgrTend) Then
                    VidiRabatPoPodgr(wSifArt)
                End If
            End If
        End If

        'RabatArtDali   Kakov rabat se povlekuva za artikal
        '               W=Od Faktor-Realiziran
        '               D=Od Realiziran - fakturen rabat
        '               A=Od tekovna izmena

        If bTekRabatDali = "D" Then
            ' The split-article discount runs whenever the flag ends as "D", including a flag
            ' forced on above.
            VidiRabatPodelArt(True)
        End If

        If bVoForma.PrikTezStavka = "D" Then
            PrikTezStavkaEdna()
        End If

        ' For outgoing orders using quantity-conditional discounts with a positive quantity, the
        ' split-article quantity discount is fetched. The field is written only when the lookup
        ' reports success.
        If (bVoForma.MojNar.Rabati3 = "3" AndAlso bVoForma.MojNar.KolicUslRabat = "A") AndAlso bVoForma.MojNar.VlIzl = "I" AndAlso Konv.TxtVoDec(txtKolic.Text) > 0 Then
            Dim PloviUcesKol As Decimal = 0
            If UnvRabat.ZemiKolicRabatSoPodelArt(Konv.TxtVoDec(txtKolic.Text), PloviUcesKol, Me.txtSifraArt.Text, "") Then
                txtPloviUcesKol.Text = PloviUcesKol.ToString
            End If
        End If

        VidiBtn()

        ' The WHM stock is looked up only when a WHM unit is configured. The category status is
        ' sent only when it is set, so otherwise the procedure uses its own default.
        If bVoForma.PrikZalWHM <> "" Then
            With cmdNajdi
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_WHM_Daj_Zaliha_Art"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_oe_WHM", bVoForma.PrikZalWHM))
                .Parameters.Add(New SqlParameter("@Sifra_art", wSifArt))
                If bVoForma.ZalWHMKatStatus <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_KatStatus", bVoForma.ZalWHMKatStatus))
                End If
                .Parameters.Add(New SqlParameter("@Sostojba", SqlDbType.Decimal))
                .Parameters("@Sostojba").Direction = ParameterDirection.Output
                ' Scale 6 keeps six decimal places on the WHM balance before it is formatted with
                ' bKolicFormat.
                .Parameters("@Sostojba").Scale = 6

                .ExecuteNonQuery()

                PoslednaSostojba = Konv.ObjVoDec(cmdNajdi.Parameters("@Sostojba").Value)
                MojList.Stavi("zalihaWHM", PoslednaSostojba.ToString(bKolicFormat))
            End With
        End If
    End Sub

End Class
