' Fills and controls a work-order document form: it looks up an article through a stored procedure
' and fills the current item row's unit, price and stock, sets up the form on load, resets it, and
' copies a document object into the controls and checks whether it may be edited. OdPocetok resets
' the document object and then calls MojDokRabNal_DodeliOdObj, which also runs on the object's
' DodeliOdObj event. That handler sets the two tax checkboxes, chkSoDanokTros and
' chkMagSoDanokTros, and SpecDodPolinja later reads them to decide whether looked-up prices get
' tax added or removed. NajdiDefaultFaza asks the database for a default phase code and returns an
' empty string on any error.
Imports System.Drawing.Printing
Imports System.IO
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic

Partial Public Class MaskDokRabNal

    Inherits MaskOpst







    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByRef SpecFakt As Decimal)


        ' Trimming first makes a code of only spaces count as empty, so no database call is made
        ' for it.
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then
            Return
        End If
        Dim wCena, wProCosn As Decimal
        Dim wEdMera As String
        Dim wObjCena As Object

        Dim vcnn As New SqlClient.SqlCommand
        Dim vcom As String
        vcom = "SP_lanvenex_opsiren"


        Dim pr As SqlClient.SqlParameter
        Dim wDanCena As String
        Dim wLogCena, wLogCena1, wImaMag As Boolean

        Dim wZal As Decimal
        With vcnn
            .CommandType = CommandType.StoredProcedure
            .CommandText = vcom
            .Connection = cn
            .Parameters.Clear()
            pr = .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            pr = .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOETros.Text)))
            ' wLogCena1 holds whether document prices include tax and wImaMag the same for
            ' warehouse prices. Both are read from the checkboxes here and steer the tax
            ' conversions further down.
            wLogCena1 = chkSoDanokTros.Checked
            wImaMag = chkMagSoDanokTros.Checked

            pr = .Parameters.Add(New SqlClient.SqlParameter("@imeart", SqlDbType.Char, 40))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@imeart2", SqlDbType.Char, 40))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", SqlDbType.Char, 10))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@edmera", SqlDbType.Char, 5))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@alt_ime", SqlDbType.Char, 40))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@kto", SqlDbType.Char, 6))
            pr.Direction = ParameterDirection.Output

            ' Scale 4 on the decimal outputs keeps four fractional digits in the returned amounts.
            pr = .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@smatusl", SqlDbType.Char, 1))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@procosn", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@cena", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@dogcena", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@malcena", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@gotcena", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@specena", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@fakturna", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@nabavna", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@dancena", SqlDbType.Char, 1))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@popusmar", SqlDbType.Char, 1))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@imakomerc", SqlDbType.Int))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@tezina", SqlDbType.Float))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4

            pr = .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", SqlDbType.Decimal))
            pr.Direction = ParameterDirection.Output
            pr.Scale = 4


            pr = .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            pr.Direction = ParameterDirection.Output

            pr = .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            pr.Direction = ParameterDirection.Output

            ' The procedure's return value lands in @Greska. Only 0 is treated as success; any
            ' other value leaves every field and SpecFakt as they were.
            pr = .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            pr.Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wLogCena = True
                wDanCena = Convert.ToString(vcnn.Parameters("@dancena").Value)
                ' The integer @imakomerc is passed back to the caller as a decimal through the
                ' ByRef SpecFakt.
                SpecFakt = Konv.ObjVoDec(vcnn.Parameters("@imakomerc").Value)
                bTekRokKontrDali = Konv.ObjVoStr(vcnn.Parameters("@RokKontrDali").Value).Trim
                wEdMera = Konv.ObjVoStr(vcnn.Parameters("@edmera").Value).Trim
                With lstStavki2
                    txtEdM2.Text = wEdMera

                    Dim wStavena As Boolean
                    ' wStavena is True when the caller forces it or when the row's current price
                    ' is 0. Example: not forced and the row price is 12.5, so wStavena is False
                    ' and txtCena2/txtPCena2 keep their values.
                    wStavena = Not (Not DrugArtiklPaZatoaForsiraj AndAlso Konv.TxtVoDec(.Pole("cena")) <> 0) 'nemoze da se stavi neaktivna cena ako prethodno stoi cena razlicna od nula (zatoa sto vo TekSmetkaCena e mozebi vo definirana cena nadredeniot artikal ednostavno ne moze od tie razmisli, s theam go menuvam toa
                    wObjCena = vcnn.Parameters("@cena").Value
                    ' A NULL catalog price becomes 0, so the Convert.ToDecimal below cannot fail
                    ' on DBNull.
                    If IsDBNull(wObjCena) Then
                        wObjCena = 0
                    End If
                    ' For cost documents (bTrosIliProiz "T") with either parameter set to "D", a
                    ' non-negative @nnabcena replaces the catalog price. It counts as tax-free
                    ' unless the document checkbox is on, in which case it is grossed up. Example:
                    ' 100 with @procosn 18 gives 118, marked "D".
                    If TekParam.NNabMestoKatC = "D" OrElse TrosProsCena = "D" Then
                        If bTrosIliProiz = "T" Then
                            Dim nnabcena As Decimal
                            nnabcena = Konv.ObjVoDec(vcnn.Parameters("@nnabcena").Value)
                            If nnabcena >= 0 Then
                                wDanCena = "N"
                                If chkSoDanokTros.Checked Then
                                    wProCosn = vcnn.Parameters("@procosn").Value
                                    nnabcena = nnabcena * (1D + wProCosn / 100)
                                    wDanCena = "D"
                                End If
                                wObjCena = nnabcena
                            End If
                        End If
                    End If

                    wCena = Convert.ToDecimal(wObjCena)
                    Dim wPCena As Decimal

                    ' wPCena starts from the same base price as wCena but is converted on its own
                    ' against the warehouse flag, so the two can end up different.
                    wPCena = wCena

                    ' tekcena keeps the price as read, before any tax conversion.
                    .Stavi("tekcena", wCena.ToString(bPCenaFormat))

                    bTekSmatUsl = Konv.ObjVoStr(vcnn.Parameters("@smatusl").Value)
                    .Stavi("smatusl", bTekSmatUsl)
                    txtPloviUsl.Text = bTekSmatUsl

                    ' Brings wCena to the document's tax mode. Example with @procosn 18: a
                    ' tax-inclusive 118 on a tax-free document becomes 118 / 1.18 = 100. A
                    ' tax-free 100 on a tax-inclusive document becomes 118. When the modes match,
                    ' the price is unchanged.
                    If wDanCena = "D" And Not wLogCena1 Then
                        wProCosn = vcnn.Parameters("@procosn").Value
                        wCena = wCena / (1D + (wProCosn / 100))
                    ElseIf wDanCena = "N" And wLogCena1 Then
                        wProCosn = vcnn.Parameters("@procosn").Value
                        wCena = wCena * (1D + (wProCosn / 100))
                    End If

                    ' The same conversion for wPCena, but against the warehouse checkbox. With
                    ' document on and warehouse off, a tax-free 100 yields wCena 118 and wPCena
                    ' 100.
                    If wDanCena = "D" And Not wImaMag Then

                        wProCosn = vcnn.Parameters("@procosn").Value
                        wPCena = wPCena / (1D + (wProCosn / 100))
                    ElseIf wDanCena = "N" And wImaMag Then
                        wProCosn = vcnn.Parameters("@procosn").Value
                        wPCena = wPCena * (1D + (wProCosn / 100))
                    End If

                    ' Plan-price lookup, fixed-price recalculation and writing the price textboxes
                    ' all happen only when the price may be placed.
                    If wStavena Then
                        If bTrosIliProiz = "P" Then
                            If PlanCProizPredl = "D" Then
                                Dim wPlanskaC As Decimal
                                ' wPlanskaC is seeded from @procosn and passed to NajdiPlanskaC
                                ' twice, once for each price with its own tax flag.
                                wPlanskaC = Konv.ObjVoDec(vcnn.Parameters("@procosn").Value)
                                NajdiPlanskaC(wPlanskaC, wSifArt, txtSifOETros.Text, MojDokRabNal.Datum_dok, wCena, wLogCena1)
                                NajdiPlanskaC(wPlanskaC, wSifArt, txtSifOETros.Text, MojDokRabNal.Datum_dok, wPCena, wImaMag)

                                If MoraDaImaPlanCena = "D" AndAlso MojDokRabNal.VleciPlanskaC = "D" Then
                                    If wCena <= 0 Then
                                    End If
                                End If
                            End If
                        End If
                        ' Fixed-price recalculation runs separately for the document price
                        ' (bPredvidenaCena) and the warehouse price (bPredvidenaCenaM). It is
                        ' skipped when the mode is Nikoja, and the same command object is passed
                        ' along each time.
                        If bPredvidenaCena <> UnvMater.FiksniCeni.Nikoja Then
                            UnvMater.PresmFixCena(wCena, vcnn, txtSifOETros.Text, wSifArt, bPredvidenaCena, False)
                        End If
                        If bPredvidenaCenaM <> UnvMater.FiksniCeni.Nikoja Then
                            UnvMater.PresmFixCena(wPCena, vcnn, txtSifOETros.Text, wSifArt, bPredvidenaCenaM, False)
                        End If

                        txtCena2.Text = wCena.ToString(bPCenaFormat)
                        txtPCena2.Text = wPCena.ToString(bPCenaFormat)
                    End If

                    ' Runs whether or not the price was placed, and reads price, quantity and
                    ' percentage back from the textboxes. So it uses whatever price is now shown.
                    PrikNetoCenaBrutoKolic(Konv.TxtVoDec(txtCena2.Text), Konv.TxtVoDec(txtKolic2.Text), Konv.TxtVoDec(txtKaloProc.Text))

                    wObjCena = vcnn.Parameters("@vlez").Value
                    If IsDBNull(wObjCena) Then
                        wObjCena = 0
                    End If
                    ' bBeseCena and bBesePCena are taken from the textboxes after formatting, so
                    ' they match exactly what the user sees.
                    bBeseCena = Konv.TxtVoDec(txtCena2.Text)
                    bBesePCena = Konv.TxtVoDec(txtPCena2.Text)

                    Dim wCena2 As Object
                    wCena2 = vcnn.Parameters("@izlez").Value
                    If IsDBNull(wCena2) Then
                        wCena2 = 0
                    End If

                    ' Stock is @vlez minus @izlez, with NULL counted as 0. Example: in 50 and out
                    ' 20 give 30, formatted with bKolicFormat.
                    wZal = Convert.ToDecimal(wObjCena) - Convert.ToDecimal(wCena2)
                    .Stavi("zaliha", wZal.ToString(bKolicFormat))

                    ' When DaliPelveLin is "D", a key of the form "article color:size" is built
                    ' from the three textboxes. For "A1", "RED" and "M" it is "A1 RED:M". The
                    ' stock above is replaced only if the lookup succeeds and returns a quantity
                    ' above zero.
                    If TekParam.DaliPelveLin = "D" Then
                        With txtSifArt2
                            Dim MoznaPelvelin As String = ""
                            MoznaPelvelin = .Text.Trim & " " & txtSifBoja.Text.Trim & ":" & txtSifVel.Text()
                            Dim wDefaultZaliha As Decimal
                            If DajZalihaSoMagPelveLin(txtSifOETros.Text, .Text, MoznaPelvelin, wDefaultZaliha) Then
                                If wDefaultZaliha > 0 Then
                                    lstStavki2.Stavi("zaliha", wDefaultZaliha.ToString(bKolicFormat))
                                End If
                            End If
                        End With
                    End If

                End With
            Else
                ' On a nonzero return code, nothing on the form changes.
                wLogCena = False
            End If

        End With

    End Sub

    ''' <summary>
    ''' Load-time setup. It moves focus to the org unit field, makes the article, quantity and price
    ''' boxes editable, splits the comma-separated PredlLotZaLokacVoTreb into acPredlLotZaLokac,
    ''' adjusts the layout and creates the scale form.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ForsirajNajlevo()
        Me.ActiveControl = txtSifOETros
        txtSifArt2.MozeReadOnly = False
        txtKolic2.MozeReadOnly = False
        txtCena2.MozeReadOnly = False
        ' SlobTekst is cast to Control so its font can be set to the numeric font at size 10.
        CType(SlobTekst, Control).Font = New Font(TekProm.fontTekNum, 10)
        acPredlLotZaLokac = Me.PredlLotZaLokacVoTreb.Split(New Char() {","c})
        With lblBrRab
            ' Narrowing by 20 while moving right by 20 keeps the label's right edge in place.
            ' BringToFront keeps it above overlapping controls.
            .Width = .Width - 20
            .Left = .Left + 20
            lblBrRab.BringToFront()
        End With
        With lblBrDok
            .Left = .Left + 60
        End With
        With txtBrDok
            .Left = .Left + 60
        End With

        Dim wKojaVaga As String = ""

        ' Without the config file, or with a value other than ZV, LANRAVAN or CALNOREL, the default scale
        ' form is used. Exactly one of the four scale fields is created, and the others stay
        ' Nothing.
        If File.Exists(PatekaKonfig + "VagaKonfig.xml") Then

            ' The scale type is read trimmed from the KojaFirmaVaga entry, so surrounding spaces
            ' in the file do not stop a match below.
            wKojaVaga = Zemi.ZemiDrugXML(PatekaKonfig, "VagaKonfig.xml", "KojaFirmaVaga").Trim
        End If

        If wKojaVaga = "ZV" Then
            frmOdVagaZV = New NorrelorOdVagaZV("a")
        ElseIf wKojaVaga = "LANRAVAN" Then
            frmOdVagaLANRAVAN = New NorrelorOdVagaLANRAVAN("a")
        ElseIf wKojaVaga = "CALNOREL" Then
            frmOdVagaCALNOREL = New NorrelorOdVagaCALNOREL("a")
        Else
            frmOdVaga = New NorrelorOdVaga("a")
        End If


    End Sub


    ''' <summary>
    ''' Resets the form for a new document. It clears the document object, clears the last lot for
    ''' the MiA special mask, empties the article map, and copies the emptied object into the
    ''' controls. It also clears the lot, raw-article and quantity fields.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojDokRabNal.Odnovo()
        If TekParam.PosebniMaski = PosebniMaskiMozni.MiA Then
            bPoslLot = ""
        End If


        MapArtNapolni(False, Nothing, 1, "", "")
        MojDokRabNal_DodeliOdObj()
        ' Focus moves only when the org unit box can take it, because setting ActiveControl on a
        ' hidden or disabled control would not work.
        If txtSifOETros.Visible And txtSifOETros.Enabled Then
            Me.ActiveControl = txtSifOETros
        End If
        bLotOdRabNal = ""
        wSifArtSur = ""
        txtZaKolic.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the document object into the controls, then decides whether editing may go on. It
    ''' cancels via Ponisti_Akc for a posted document, missing rights, a wrong work order, a
    ''' declined change warning or a date that is too old. Finally it fills the article map and
    ''' predicted prices.
    ''' </summary>
    Private Sub MojDokRabNal_DodeliOdObj() Handles MojDokRabNal.DodeliOdObj

        txtBrRabNal.ReadOnly = False
        With MojDokRabNal
            txtSifOETros.Text = .Sifra_oe
            lblImeOrgTros.Text = BazaOrgEd.ImeDaj(.Sifra_oe)
            txtSifDok.Text = .Sifra_dok
            lblImeDok.Text = BazaTipDok.DajIme(.Sifra_dok)
            txtBrDok.Text = .Broj_dok
            txtBrRabNal.Text = .BrojRabN
            ' The customer field is filled only when KomintVoDokRabNal is "D".
            If KomintVoDokRabNal = "D" Then
                txtKomint.Text = .Sifra_Kup
            End If

            txtDatDok.Value = .Datum_dok
            txtOpis.Text = .Opis
            txtPolupr.Text = .PoluprDali
            txtIdentif_br.Text = .Identif_Br
            txtSifSmena.Text = .SifraSmena
            txtBrRab.Text = .GrupaDokRab.ToString
            SlobTekst.Text = .TekstPosle
            txtKolicTopli.Text = .Kolic_Topli.ToString
            txtSifra_PFaza.Text = .Sifra_PFaza


            If .DanDokCena = "D" Then
                chkSoDanokTros.Checked = True
            Else
                chkSoDanokTros.Checked = False
            End If

            If .DanMagCena = "D" Then
                chkMagSoDanokTros.Checked = True
            Else
                chkMagSoDanokTros.Checked = False
            End If
            ' For a new document, the values just set are overridden. The document checkbox is
            ' always off, while the warehouse checkbox and both object flags follow the org unit's
            ' OEDanCena.
            If .SostObj = SostDataObj.DefiniranNov Then
                Me.chkSoDanokTros.Checked = False
                If .OEDanCena = "D" Then
                    Me.chkMagSoDanokTros.Checked = True
                    .DanDokCena = "D"
                    .DanMagCena = "D"
                Else
                    Me.chkMagSoDanokTros.Checked = False
                    .DanDokCena = "N"
                    .DanMagCena = "N"
                End If
            End If


        End With

        ' Binds the item list to the document's Stavki collection.
        DodeliMat(lstStavki2, MojDokRabNal.Stavki)

        ' A nonzero Broj_nal marks the document as posted, so it is shown but cancelled. Otherwise
        ' the user's rights for this org unit, document type and state are checked.
        If MojDokRabNal.Broj_nal <> 0 Then
            MsgBox("Proknizen dokument--ne moze da se menuva")
            Ponisti_Akc()
        Else
            If Not TekKorisnik.ProvDozvOrgTip(MojDokRabNal.Sifra_oe, MojDokRabNal.Sifra_dok, "", MojDokRabNal.SostObj, False, "") Then
                Korisnik.NemaPriv()
                Ponisti_Akc(True)
            End If
        End If


        ' The remaining checks apply only to documents loaded from the database; new ones skip
        ' them.
        If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.RabNalGen Then
                ' When work orders are generated, the loaded document must belong to the work
                ' order fixed on entry, bFixRabNalId.
                If MojDokRabNal.RabNalId <> Konv.TxtVoInt(Me.bFixRabNalId) Then
                    MsgBox("Dokumentot ne pripagja na odbraniot RABOTEN NALOG pri vlez vo maskata")
                    Ponisti_Akc(True)
                    Return

                End If
            End If
            If TekParam.IzmMatPredupredi Then

                If Not DaliDaProdolziSoIzm() Then
                    Ponisti_Akc(True)
                    Return
                End If
            End If
            If TekParam.IzmSamoNaDenesniDok <> "" AndAlso TekParam.IzmSamoNaDenesniDok <> "N" Then
                Dim wTekDatum As Date
                wTekDatum = TekParam.ZemiDenesenDatumOdServer()
                Dim wDenovi As Integer
                ' The setting is a number of days made negative. Example: "3" gives -3, so against
                ' server date D the cutoff is D minus 3. A document dated before the cutoff is
                ' refused, while one dated exactly on it passes.
                wDenovi = Konv.TxtVoInt(TekParam.IzmSamoNaDenesniDok) * (-1)
                ' With IzmSamoDDDatVnes "D", the entry date is compared instead of the document
                ' date.
                If TekParam.IzmSamoDDDatVnes = "D" Then
                    If MojDokRabNal.Datum_Vnes < wTekDatum.AddDays(wDenovi) Then
                        Msg.Por("nemozeizmstdok")
                        Ponisti_Akc(True)
                        Return
                    End If
                Else
                    If MojDokRabNal.Datum_dok < wTekDatum.AddDays(wDenovi) Then
                        Msg.Por("nemozeizmstdok")
                        Ponisti_Akc(True)
                        Return
                    End If
                End If
            End If
            If Me.ZabraniPromenaBrojRabNalog = "D" Then
                txtBrRabNal.ReadOnly = True
            End If
        End If

        ' Loaded documents fill the article map from their own items, sign, org unit and Sifra_Za.
        ' Everything else gets an empty map.
        If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            MapArtNapolni(True, MojDokRabNal.Stavki, MojDokRabNal.Znak, MojDokRabNal.Sifra_oe, MojDokRabNal.Sifra_Za)
        Else
            MapArtNapolni(False, Nothing, 1, "", "")
        End If
        If Not MojDokRabNal.SostObj = SostDataObj.Nedefiniran Then

            PredvCeniVidi()
        End If

        ' Re-runs the work order number validation for a loaded document with a number, passing
        ' Nothing as sender and arguments.
        If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza AndAlso txtBrRabNal.Text.Trim <> "" Then
            txtBrRabNal_Validated(Nothing, Nothing)
        End If


    End Sub
    ''' <summary>
    ''' Calls sp_NajdiDefaultFazaZaRN with the org unit, the work order number and bTrosIliProiz,
    ''' and returns the output phase code as a string.
    ''' </summary>
    Private Function NajdiDefaultFaza() As String

        ' Set first, so any exception caught below leaves the result as an empty string.
        NajdiDefaultFaza = ""
        Dim cmd As SqlClient.SqlCommand
        Dim pr As SqlClient.SqlParameter
        Try
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiDefaultFazaZaRN"
                .Parameters.Clear()

                pr = .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtSifOETros.Text))
                pr = .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", txtBrRabNal.Text))
                pr = .Parameters.Add(New SqlClient.SqlParameter("@ProizIliTros", bTrosIliProiz))

                pr = .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PFaza", SqlDbType.Int))
                pr.Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                NajdiDefaultFaza = Konv.ObjVoStr(.Parameters("@Sifra_PFaza").Value)


            End With
        Catch ex As Exception

        End Try
    End Function


End Class    'MaskDokRabNal
