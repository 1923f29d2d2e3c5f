' Fills the extra fields of an invoice line from the database when an article code is entered, and
' loads a whole document object into the form's controls and line grid. NajdiDodPolinja looks up
' the tariff code and base percentage through one stored procedure when forced or when no tariff
' is shown yet, then hands over to SpecDodPolinja. SpecDodPolinja calls a second procedure with
' many output parameters and writes the unit, factor, weight, service flag, prices and stock into
' lstStavki, the text boxes and the bTek fields. OdPocetok resets MojDevFra and the grid, then
' runs MojDevFra_DodeliOdObj, which also handles the object's DodeliOdObj event. That handler
' copies the object's fields into the controls and rebuilds the grid, and it may cancel editing
' because of the order number, transfer flag, SMST state, date limits or a confirmation prompt.
Imports System.Data.SqlClient

Partial Public Class MaskDevFra
    Inherits MaskOpst

    ''' <summary>
    ''' The article code is trimmed first. A blank code returns before any database work and before
    ''' SpecDodPolinja, so neither the tariff nor the other line fields change.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        'Ovaa procedura nao kako e napolneno txtDSifTar pa napolni ja stavi treba da go napravi toa
        'i pokraj toa sto treba ona da go izvika SpecDodPolinja
        'DrugArtiklPaZatoaForsiraj  tekuvata netocna vrednost ne ja resetira na OpsektekDurgArtikl
        '(samite parametrenje ovo treba da go napravat)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub
        ' Declared outside the Try so the Catch block can close it. It is still Nothing if the
        ' failure happens before ExecuteReader returns.
        Dim dr As SqlDataReader

        Try
            ' Without forcing, a tariff already in txtDSifTar is kept. This way a tariff the user
            ' changed on the same article is not overwritten.
            If DrugArtiklPaZatoaForsiraj OrElse txtDSifTar.Text.Trim = "" Then
                Dim cm As New SqlCommand
                With cm
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Pregl_Katart_Kratok"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))

                    dr = .ExecuteReader
                End With
                With dr
                    ' Only the first row is read, and with no row every field keeps its value.
                    ' Tariff and base percentage go both to the display controls and the editable
                    ' boxes, and into the current grid row under "ptar" and "posn".
                    If .Read Then
                        txtDSifTar.Text = System.Convert.ToString(dr("Sifra_tar"))
                        lblDPOsn.Text = System.Convert.ToString(dr("procosn"))
                        txtSifTar.Text = txtDSifTar.Text
                        txtPOsn.Text = lblDPOsn.Text
                        lstStavki.Stavi("ptar", txtDSifTar.Text)
                        lstStavki.Stavi("posn", lblDPOsn.Text)
                    End If
                    ' The reader must be closed before SpecDodPolinja runs its own command on the
                    ' same connection cn. Otherwise that command fails unless the connection
                    ' allows multiple active result sets.
                    .Close()
                End With
            End If

        Catch exp As Exception
            ' The error is only shown in a message box. The inner Try swallows any failure of the
            ' close or the message itself, so execution always reaches SpecDodPolinja.
            Try
                If dr IsNot Nothing Then dr.Close()
                MessageBox.Show(exp.Message)
            Catch
            End Try
        End Try

        'Napolnuvanje na minside
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)
    End Sub

    ''' <summary>
    ''' Calls SP_lanvenex_opsiren with the article and OE code and reads its output parameters.
    ''' Fields change only when the return code is 0, and the weight display at the end runs either
    ''' way.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        'Vo DrugArtiklPaZatoaForsiraj ke odi da ja stavi na true samo ako e treba soodvestniot
        'OpstekDrugArtikl da se snima vo predefinirano (inicijalno) stanje
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub

        'Popolnituvanje na drugi polinja

        Dim cm As New SqlCommand
        Dim NazSP As String = "SP_lanvenex_opsiren"
        Dim sdod As Object, dcn As Object

        With cm
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            ' The OE code comes from txtSifOE as text and is converted with Konv.TxtVoInt16, so
            ' the procedure's stock and prices depend on the OE currently shown.
            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOE.Text)))
            ' Char outputs need an explicit size or the returned value is cut off. Most decimal
            ' outputs also get Scale 4 so four fractional digits come back.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float)).Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", System.Data.SqlDbType.SmallDateTime)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", System.Data.SqlDbType.SmallDateTime)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            ' The procedure's return code arrives here. Any non-zero value skips every field
            ' update below.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

            ' This call is outside any Try, so a database error here propagates to the caller.
            .ExecuteNonQuery()

            If System.Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                Dim wEdM As String = System.Convert.ToString(cm.Parameters("@edmera").Value)
                lstStavki.Stavi("edm", wEdM)
                txtEdM.Text = wEdM

                'Odreduvanje na danocna cena i komericaolen faktor
                Dim wDCena As String = System.Convert.ToString(cm.Parameters("@dancena").Value)
                'Posle ke saka da go smeni za da mnozi i uceu pa ke treba posebno da go zeme
                bTekFaktor = Konv.ObjVoDec(cm.Parameters("@imakomerc").Value)
                ' bTekKomerc keeps the raw commercial factor, while bTekFaktor may be replaced by
                ' the weight rules below.
                bTekKomerc = bTekFaktor
                bTekRokKontrDali = Konv.ObjVoStr(cm.Parameters("@RokKontrDali").Value).Trim
                bTekTezina = Konv.ObjVoDec(cm.Parameters("@tezina").Value)
                'Kaj KM kolicinata ukupno  e izrazena vo osnovna edinica mera, /1000
                If bTekTezina > 0 AndAlso bTekKomerc > 0 AndAlso _
                    KomercMnoziNeto = "D" AndAlso wEdM.ToUpper.StartsWith("KG") Then
                    ' Example: weight 0.5, commercial factor 24, unit "KG", KomercMnoziNeto "D"
                    ' gives a factor of 0.5 * 24 / 1000 = 0.012.
                    bTekFaktor = CDec(bTekTezina * bTekKomerc / 1000)
                End If
                ' When the factor is still 0 and MnoziPakuvTez is anything but "N" (blank
                ' included), the weight becomes the factor. That weight may itself be 0.
                If bTekFaktor = 0 AndAlso (Not MnoziPakuvTez = "N") Then bTekFaktor = bTekTezina

                bTekSmatUsl = Konv.ObjVoStr(cm.Parameters("@smatusl").Value)
                lstStavki.Stavi("smatusl", bTekSmatUsl)

                ' The currency price is recomputed only when forced or when the row's "devcena"
                ' parses to 0. This keeps a price the user typed for the same article.
                Dim SoDevCena As Boolean = DrugArtiklPaZatoaForsiraj OrElse _
                    Konv.TxtVoDec(lstStavki.Pole("devcena")) = 0

                dcn = cm.Parameters("@cena").Value
                ' A missing catalogue price counts as 0.
                If IsDBNull(dcn) Then dcn = 0
                Dim ddc As Decimal = System.Convert.ToDecimal(dcn)

                Dim wOsn As Decimal = Konv.ObjVoDec(cm.Parameters("@procosn").Value)
                ' When @dancena is "D", the price includes tax and is made net. Example: 118 with
                ' a base of 18 gives 118 / 1.18 = 100.
                If wDCena = "D" Then ddc /= (1 + (wOsn / 100))
                Dim pcena As Decimal = ddc

                Dim wVidCeni As String
                ' If CeniPoPodgrupiImaDevFra returns True, only price kinds "M" and "S" replace
                ' pcena with the weight-subgroup price. Otherwise, when VleciPlanskaC is "D", a
                ' planned price is used, made net with the same rate if it is flagged "D". These
                ' overrides affect only pcena, not ddc.
                If CeniPoPodgrupiImaDevFra(wVidCeni) Then
                    Dim dPosebnaCena As Decimal
                    If UnvMater.NajdiCenaSporedTezPodgr(wSifArt, dPosebnaCena) Then
                        If wVidCeni = "M" OrElse wVidCeni = "S" Then pcena = dPosebnaCena
                    End If
                ElseIf MojDevFra.VleciPlanskaC = "D" Then
                    Dim dCena As Decimal = 0, wDCenaPLCena As String = ""
                    If UnvMater.NajdiPlanskaCena(txtSifOE.Text, wSifArt, MojDevFra.Datum_dok, dCena, wDCenaPLCena) Then
                        If wDCenaPLCena = "D" Then
                            pcena = dCena / (1 + (wOsn / 100))
                        Else
                            pcena = dCena
                        End If
                    End If
                End If

                ' pcena feeds "tekcena" and txtPCena, while ddc keeps the catalogue net price for
                ' the currency branch.
                lstStavki.Stavi("tekcena", pcena.ToString(bPCenaFormat))
                txtPCena.Text = pcena.ToString(bPCenaFormat)

                If SoDevCena Then
                    Dim wKurs As Decimal = Konv.TxtVoDec(txtKurs.Text)
                    ' The net price is divided by the exchange rate and rounded to 2 decimals.
                    ' Example: 100 / 61.5 = 1.626, which becomes 1.63. A blank or zero rate leaves
                    ' ddc in local money.
                    If wKurs > 0 Then ddc = Math.Round(ddc / wKurs, 2)

                    ' The fixed sale-price calculation runs only when bPredlKojaCena holds a value
                    ' other than blank or "0".
                    If Not (bPredlKojaCena = "" OrElse bPredlKojaCena = "0") _
                        Then PresmFixProdCena(ddc, cm, "", wSifArt, bPredlKojaCena)
                    ' VidiTendCena is called in both branches. When the price is not being
                    ' recomputed, it gets 0 instead of a price.
                    Call VidiTendCena(ddc, wSifArt, cm)

                    txtDevCena.Text = ddc.ToString(bPCenaFormat)

                    ' Service items ("U") with no quantity get a default quantity of 1.
                    If Konv.ObjVoStr(cm.Parameters("@smatusl").Value) = "U" Then
                        If Konv.ObjVoDec(txtKolic.Text) = 0 Then txtKolic.Text = "1"
                    End If
                Else
                    Call Me.VidiTendCena(0, wSifArt, cm)
                End If

                dcn = cm.Parameters("@vlez").Value
                If IsDBNull(dcn) Then dcn = 0
                sdod = cm.Parameters("@izlez").Value
                If IsDBNull(sdod) Then sdod = 0

                ' Stock is inflow minus outflow, with missing values as 0. Example: 120 in and 45
                ' out gives 75, formatted with bKolicFormat.
                Dim dZal As Decimal = System.Convert.ToDecimal(dcn) - System.Convert.ToDecimal(sdod)
                lstStavki.Stavi("zaliha", dZal.ToString(bKolicFormat))

            End If

            ' Checked regardless of the procedure's return code.
            If PrikTezStavka = "D" Then PrikTezStavkaEdna()
        End With
    End Sub

    'Eventi isto ke se nasleduvaat
    '------------------------------------------------------------
    Protected Overrides Sub DrugoLoad()
        ' Runs once while the form loads, before any document is shown. Focus starts on the OE
        ' code.
        ForsirajNajlevo()
        Me.ActiveControl = Me.txtSifOE

        ' Postavi dodavawe i promena kolicina na matricata        
        txtSifArt.MozeReadOnly = False
        ' These grid edit controls are made editable so quantities, prices and discounts can be
        ' changed on the lines.
        txtKolic.MozeReadOnly = False
        txtDevCena.MozeReadOnly = False
        txtUces.MozeReadOnly = False
        txtRabat2.MozeReadOnly = False
        txtPCena.MozeReadOnly = False

        chkDenLogo.TabStop = False

        ' These parameters are read once here and reused for the life of the form.
        bForsKomerc = TekParam.ZemiStr("dok_fors_komerc")
        DivOdPatZaAzur = TekParam.ZemiStr("DivOdPatZaAzur")

        lblParitet.TextAlign = ContentAlignment.TopRight
        txtParitet.Font = New Font(TekProm.fontTekNum, 9)

        lblSifPat.TextAlign = ContentAlignment.MiddleRight

        lblImeKup.AutoSize = False

        SlobTekst.Font = New Font(TekProm.fontTekNum, 10)
        SlobTekstG.Font = New Font(TekProm.fontTekNum, 10)
        SlobTekstUsl.Font = New Font(TekProm.fontTekNum, 10)

        MagStTipd = TekParam.ZemiStr("MagSt_so_tipd")
        ' A blank parameter splits into a single empty element. The next check turns that case
        ' into False, so the flag is True only for a real list such as "A,B".
        acMagStTipd = MagStTipd.Split(","c)
        MagStTipdIma = CBool(IIf(acMagStTipd IsNot Nothing AndAlso UBound(acMagStTipd) >= 0, True, False))
        If acMagStTipd IsNot Nothing AndAlso acMagStTipd.Length = 1 AndAlso acMagStTipd(0) = "" Then MagStTipdIma = False

    End Sub

    ' Funkcija koja treba da bide napolnena doVraten objekt ima sodran, napolni go Listview-to
    'Isto ke se nasleduva
    Protected Overrides Sub OdPocetok()

        'napravi go praznoven
        MojDevFra.Odnovo()

        'napolni gi artiklite i stavi kurzor na oficiten element
        MapArtNapolni(False, Nothing, 1, "", "")

        ' Fills the controls from the object that Odnovo has just reset, using the same routine
        ' that handles the DodeliOdObj event.
        MojDevFra_DodeliOdObj()

        ' Focus moves to the OE code only when that control can actually take it.
        If txtSifOE.Visible And txtSifOE.Enabled Then
            'Treba da bide less sifra OE-to
            Me.ActiveControl = Me.txtSifOE
        End If

    End Sub

    ''' <summary>
    ''' Copies every document field into its control, refreshes dependent lookups and the grid, then
    ''' decides whether editing stays allowed. Order matters: the grid is filled before the checks
    ''' so a cancelled document still shows its lines.
    ''' </summary>
    Private Sub MojDevFra_DodeliOdObj() Handles MojDevFra.DodeliOdObj
        ' Reset each time a document is assigned.
        SegaCeniKomintTend = False

        With MojDevFra
            txtSifOE.Text = .Sifra_oe
            txtSifDok.Text = .Sifra_dok
            txtBrDevF.Text = .Broj_DevF
            txtStorno.Text = .Storno
            txtDatDok.Value = .Datum_dok
            txtECD.Text = .ECD
            txtOpis.Text = .Opis
            txtSifVal.Text = .KojaVal
            txtKurs.Text = System.Convert.ToString(.Kurs)
            txtSifKup.Text = .Sifra_Kup
            txtVozilo.Text = .Vozilo
            txtKojaSmetka.Text = .KojaSmetka
            txtKto.Text = .Kto
            txtRok.Text = .Rok_Dosp.ToString
            ' The due date is the document date plus Rok_Dosp days, for example 30 days later for
            ' a 30-day term.
            txtDatum_dosp.Value = .Datum_dok.AddDays(.Rok_Dosp)
            txtParitet.Text = .Paritet
            txtSifraPat.Text = .Sifra_Pat
            txtIznPrevoz.Text = .IznPrevoz.ToString

            'nie ovde ke dodade novi transformacii samo gi zema tekovite vrednosti
            PresmDospevanje(True)

            txtIspratnica.Text = .Ispratnica
            txtSwift.Text = .Swift
            txtKoleti.Text = .Koleti.ToString
            txtPaleti.Text = .Paleti.ToString
            txtBruto.Text = .Bruto.ToString
            txtNeto.Text = .Neto.ToString

            SlobTekst.Text = .TekstPosle
            SlobTekstG.Text = .TekstPred
            SlobTekstUsl.Text = ""

            chkSoDanok.Checked = .SoDanok
            If .DenLogo = "D" Then chkDenLogo.Checked = True Else chkDenLogo.Checked = False

            ' The customer lookup runs only when a customer code is present.
            If Not .Sifra_Kup.Trim = "" Then Call CistoKom(.Sifra_Kup)
            txtSifKlient.Text = MojDevFra.BazaDokrVrzana.Sifra_Kor
            ' For an undefined object, the organisation, document and client names are cleared,
            ' along with the client code just copied above.
            If MojDevFra.SostObj = SostDataObj.Nedefiniran Then lblImeOrg.Text = "" : lblImeDok.Text = ""
            If MojDevFra.SostObj = SostDataObj.Nedefiniran Then txtSifKlient.Text = "" : lblImeKlient.Text = ""
            lblImeKup.Text = ""
            lblImeVal.Text = ""
            lblImeKto.Text = ""

            txtSifNal.Text = .Sifra_nal
            Dim wBroj_nal As Integer = .Broj_nal
            ' A zero order number shows iBrNal instead.
            If wBroj_nal = 0 Then txtBrNal.Text = System.Convert.ToString(iBrNal) Else txtBrNal.Text = wBroj_nal.ToString

            ' New documents take the first account of their document type and the default free
            ' texts. Setting Text does not raise Validated, so the handlers are called directly to
            ' push the defaults into MojDevFra.
            If .SostObj = SostDataObj.DefiniranNov Then

                txtKto.Text = BazaTipDok.PrvoKonto(txtSifDok.Text)
                .Kto = txtKto.Text

                SlobTekst.DefTekst(txtSifDok.Text)
                SlobTekst_Validated(Nothing, Nothing)

                SlobTekstG.DefTekst(txtSifDok.Text)
                SlobTekstG_Validated(Nothing, Nothing)

            End If

            Call ZemiListaObj(.Sifra_Kup, .Sifra_Obj)

        End With

        ' Copies the object's lines into MatStavki and the grid before any cancel check below.
        DodeliMatStavki()

        ' Only the first matching lock applies: an order number, then a transferred flag, then an
        ' SMST state of "L", "D" or "T". Only the order case calls Ponisti_Akc without True.
        If MojDevFra.Broj_nal <> 0 Then
            Msg.Por("prokdoknemen")
            Ponisti_Akc()
        ElseIf MojDevFra.Prenesen = "D" Then
            Msg.Por("prendoknemen")
            Ponisti_Akc(True)
        ElseIf MojDevFra.SMST = "L" OrElse MojDevFra.SMST = "D" OrElse MojDevFra.SMST = "T" Then
            Msg.Kazi("smstdoknemen")
            Ponisti_Akc(True)
        End If

        ' Example: IzmSamoNaDenesniDok "3" gives iKolku = -3, so a stored document older than the
        ' server's today minus 3 days is refused. The entry date is compared when IzmSamoDDDatVnes
        ' is "D", otherwise the document date. Blank or "N" turns the check off.
        If MojDevFra.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not TekParam.IzmSamoNaDenesniDok = "" Then
                If Not TekParam.IzmSamoNaDenesniDok = "N" Then

                    Dim dDenesen As DateTime = TekParam.ZemiDenesenDatumOdServer
                    Dim iKolku As Integer = Konv.TxtVoInt(TekParam.IzmSamoNaDenesniDok) * (-1)

                    If TekParam.IzmSamoDDDatVnes = "D" Then

                        If MojDevFra.BazaDokrVrzana.Datum_Vnes < dDenesen.AddDays(iKolku) Then
                            Msg.Por("nemozeizmstdok")
                            Ponisti_Akc(True)
                            Exit Sub
                        End If
                    Else
                        If MojDevFra.Datum_dok < dDenesen.AddDays(iKolku) Then
                            Msg.Por("nemozeizmstdok")
                            Ponisti_Akc(True)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' The early exits here and above skip the text list reset and the grid fill below.
            If TekParam.IzmMatPredupredi Then
                If Not DaliDaProdolziSoIzm() Then
                    Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
        End If

        SlobTekst.OdnovoLista()
        SlobTekstG.OdnovoLista()

        'matricata prvo od kontola vo komentari
        If MojDevFra.SostObj = SostDataObj.DefiniranOdBaza Then
            ' Stored documents refill the article grid from their own lines with the stored sign
            ' and OE. All others start with an empty grid.
            MapArtNapolni(True, MojDevFra.MatDevFraStavki, MojDevFra.BazaDokrVrzana.Znak, MojDevFra.Sifra_oe, "1")
        Else
            MapArtNapolni(False, Nothing, 1, "", "")
        End If

    End Sub

    ''' <summary>
    ''' Copies the object's line array into MatStavki and redraws the grid from it. Lines with a
    ''' blank article code are skipped, and a call with no values is added after the loop.
    ''' </summary>
    Private Sub DodeliMatStavki()
        ReDim MatStavki(UBound(MojDevFra.MatDevFraStavki))
        Array.Copy(MojDevFra.MatDevFraStavki, MatStavki, UBound(MojDevFra.MatDevFraStavki) + 1)
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        Dim strSer As String = ""
        Dim i As Integer
        For i = 0 To UBound(MatStavki)
            Dim pom2 As String
            If Not MatStavki(i).StSifra_Art = "" Then
                If MatStavki(i).STKontrSer Is Nothing Then
                    pom2 = ""
                Else : pom2 = MatStavki(i).STKontrSer
                End If
                ' The value order must match the grid's columns. The discount column shows
                ' STUcesOsn when PovRabatiVoGrid is "2" and rabati3 is "3", otherwise StUces.
                ' strSer is always blank here.
                Dim arg() As String = New String() _
                {MatStavki(i).StSifra_Art _
                , MatStavki(i).StImeArt _
                , MatStavki(i).StEdMera _
                , MatStavki(i).STSifBoja _
                , MatStavki(i).STimeBoja _
                , MatStavki(i).STSifVelic _
                , MatStavki(i).StImeVelic _
                , MatStavki(i).StAltKolic.ToString _
                , System.Convert.ToString(MatStavki(i).StPaleti) _
                , strSer _
                , System.Convert.ToString(MatStavki(i).StKolic) _
                , System.Convert.ToString(MatStavki(i).StDevCena) _
                , Konv.ObjVoStr(IIf(PovRabatiVoGrid = "2" And rabati3 = "3", MatStavki(i).STUcesOsn, MatStavki(i).StUces)) _
                , System.Convert.ToString(MatStavki(i).StMagCena) _
                , System.Convert.ToString(MatStavki(i).STUcesDod) _
                , Konv.ObjVoStr(MatStavki(i).StDobav) _
                , Konv.ObjVoStr(MatStavki(i).StImeDobav) _
                , MatStavki(i).StPTar _
                , System.Convert.ToString(MatStavki(i).StPOsn) _
                , "" _
                , "" _
                , MatStavki(i).STImeMat _
                , pom2 _
                , MatStavki(i).StTezina.ToString _
                , MatStavki(i).SDaliVoIzjava _
                , MatStavki(i).STEdmSto _
                , "" _
                }
                lstStavki.DodajRedica(arg)
            End If

        Next i
        lstStavki.DodajRedica()

        lstStavki.ZavrsiCrtanjeBezFokus()

        lstStavki.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' Keeps the object's closing text in step with the control. It is also called directly for new
    ''' documents.
    ''' </summary>
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojDevFra.TekstPosle = SlobTekst.Text
    End Sub

    ''' <summary>
    ''' Same as above for the opening text.
    ''' </summary>
    Private Sub SlobTekstG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Validated
        MojDevFra.TekstPred = SlobTekstG.Text
    End Sub

    ''' <summary>
    ''' The conditions text goes only into the selected grid row under "imemat", never into
    ''' MojDevFra. With no row selected (TekRed below 0) it is dropped.
    ''' </summary>
    Private Sub SlobTekstUsl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Validated
        If lstStavki.TekRed >= 0 Then
            lstStavki.Stavi("imemat", SlobTekstUsl.Text.Trim)
        End If
    End Sub

End Class
