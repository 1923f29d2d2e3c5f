' Looks up an article's prices and stock for either of two item grids, and copies the MojRabNal
' object's values into the form with its edit rules. SpecDodPolinja calls a stored procedure with
' the article code and the code from txtSifOEProiz or txtSifOETros, chosen by KojGrid. It converts
' the returned price by a percentage to match the form's check boxes, then writes the results into
' lstStavki or lstStavki2 and the price text boxes. OdPocetok resets MojRabNal and calls
' MojRabNal_DodeliOdObj, which also runs on the object's DodeliOdObj event. That handler fills the
' controls, sets the check boxes for new objects and loads both item arrays into the grids. It
' discards the document when the date, ownership, lock or permission checks fail.
Imports System.Data.SqlClient

Partial Public Class MaskZapPrerab
    Inherits MaskOpst

#Region "Private Fields"

#End Region

    '0 -citac
    '1 -izlez
    '2 - vlez
    '3 - prerab
    '4 nabavka
    '5 reklamacija
    '6 voagent
    '7 trgprodnaloz
    '8 plan-rab-nal
    '9 magacinski izlez
    '10 Konsignacija-izdat
    '11 Iva kniga - fakturna
    '12 Izdaden-avansen-dok
    '13 Nalog za otpis

    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer, _
    ByRef SpecFakt As Decimal)
        ' Trimming first means a code made only of spaces counts as empty, so the method returns
        ' without calling the database or touching either grid.
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub

        Dim wCena As Decimal, wDanCena As String, Nabavna As Decimal
        Dim wKolic As Decimal, CenaDob As Decimal, wProcMarza As Decimal
        Dim vlNow As Object, izlNow As Object
        Dim wDod As Boolean, wTipObj As Decimal
        Dim DaliSoDanok As Boolean, DaliMoeMagCenaSoDanok As Boolean
        Dim ldrT As SqlDataReader
        Dim SCSpecMk As New SqlCommand
        Dim SQLSCSpecMk As String
        Dim DrStav As NasLstEd
        Dim wVleznaPC As Decimal, wIzleznaPC As Decimal
        Dim wCenaZaPlan As Decimal
        Dim PromKojStav As String
        Dim PromDanCena As String
        Dim VoPresmetka As Boolean
        Dim PromCenaRenames As Decimal
        Dim wZaliha0 As Decimal

        ' The procedure takes only the article code and the code from one of the two OE text boxes
        ' as input and returns everything else through output parameters; its return value lands
        ' in @Greska.
        SQLSCSpecMk = "SP_lanvenex_opsiren"
        With SCSpecMk
            .CommandType = CommandType.StoredProcedure
            .CommandText = SQLSCSpecMk
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            ' KojGrid = 1 selects the Proiz code and check boxes; any other value falls to the
            ' Tros set, while later branches test for exactly 2, so a value such as 3 would read
            ' Tros inputs but skip the grid-2-only steps.
            If KojGrid = 1 Then
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOEProiz.Text)))
                DaliSoDanok = chkSoDanokProiz.Checked
                DaliMoeMagCenaSoDanok = chkMagSoDanokProiz.Checked
            Else
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOETros.Text)))
                DaliSoDanok = chkSoDanokTros.Checked
                DaliMoeMagCenaSoDanok = chkMagSoDanokTros.Checked
            End If
            ' Char output parameters need an explicit size for ADO.NET to return their text; a
            ' size smaller than the procedure's column would cut the value short.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            '---------
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            ' Scale 4 keeps four fractional digits in the returned decimal instead of letting it
            ' come back rounded.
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

            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            ' Only a zero return value lets the outputs be read; any other value leaves the grids,
            ' text boxes and SpecFakt untouched.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                VoPresmetka = True
                wDanCena = Convert.ToString(SCSpecMk.Parameters("@dancena").Value)
                ' SpecFakt is ByRef, so the caller gets @imakomerc through it, and only on a
                ' successful call.
                SpecFakt = Konv.ObjVoDec(SCSpecMk.Parameters("@imakomerc").Value)
                ' Stored in a form field, so later code sees the flag of the most recently
                ' looked-up article.
                bTekRokKontrDali = Konv.ObjVoStr(SCSpecMk.Parameters("@RokKontrDali").Value).Trim
                Nabavna = Konv.ObjVoDec(SCSpecMk.Parameters("@Nabavna").Value)

                ' DrStav points at the grid matching KojGrid, and every Pole and Stavi call below
                ' goes to that grid.
                If KojGrid = 1 Then
                    DrStav = lstStavki
                Else
                    DrStav = lstStavki2
                End If

                ' - VO SINGLE ROW MODE VO GRID

                wDod = If(Not DrugArtiklPaZatoaForsiraj AndAlso Konv.TxtVoDec(DrStav.Pole("cena")) <> 0, False, True)

                ' A NULL price becomes 0 so Convert.ToDecimal does not fail on a missing value.
                vlNow = SCSpecMk.Parameters("@cena").Value
                If IsDBNull(vlNow) Then vlNow = 0
                wCena = Convert.ToDecimal(vlNow)
                ' wCenaZaPlan keeps the raw @cena for the grid-2 branch below, after wCena may
                ' have been replaced.
                wCenaZaPlan = wCena

                '- kaj repromaterijal vo prer.vlez moze da ima cena teloven artikal treba da se zeme nabavnata.
                PromKojStav = wDanCena
                If KojGrid = 2 Then '--vlez vo prerab
                    ' In grid 2, when either flag is "D", @nnabcena replaces the price and the
                    ' flag becomes "N", so the conversions below treat it as a value without the
                    ' percentage.
                    If TrosProsCena = "D" OrElse MojRabNal.VleciKatProsOETros = "D" Then 'za promet na sopstvena v0 o.e.
                        vlNow = SCSpecMk.Parameters("@nnabcena").Value
                        If IsDBNull(vlNow) Then vlNow = 0
                        wCena = Convert.ToDecimal(vlNow)
                        wDanCena = "N"
                    End If
                End If
                ' PromCenaRenames starts from the same price but is converted against the second
                ' check box, giving the second price shown to the user.
                PromCenaRenames = wCena

                ' The "tekcena" field gets the price before any percentage conversion.
                DrStav.Stavi("tekcena", wCena.ToString(bPCenaFormat))

                ' The flag is saved before the override below so the second conversion can use the
                ' unaltered one.
                PromDanCena = wDanCena
                '- zapisnicka, RK vo daliNab dok-cenata e nabavna
                If ZapisnDokCeNabavna = "D" AndAlso _
                    (KojGrid = 1 OrElse (KojGrid = 2 And wVlIzlTros = "V")) Then
                    wDanCena = "D"
                    wCena = Nabavna
                End If
                ' A "D" flag with the box unchecked divides by 1 + procosn/100, and an "N" flag
                ' with the box checked multiplies; for example, 118 with procosn 18 becomes 100,
                ' and 100 becomes 118. Matching states, or any other flag value, leave the price
                ' unchanged.
                If (wDanCena = "D" And Not DaliSoDanok) Then
                    wProcMarza = Convert.ToDecimal(SCSpecMk.Parameters("@procosn").Value)
                    wCena = wCena / (1 + (wProcMarza / 100))
                ElseIf ((wDanCena = "N") And DaliSoDanok) Then
                    wProcMarza = Convert.ToDecimal(SCSpecMk.Parameters("@procosn").Value)
                    wCena = wCena * (1 + (wProcMarza / 100))
                End If

                '-ista cena vo zaliha i vo discount-ot na prod.cena, tretiraj ja kako dopolnitelna veliocina
                wDanCena = PromDanCena
                ' Same divide or multiply rule, applied to the second price and governed by
                ' DaliMoeMagCenaSoDanok.
                If (wDanCena = "D" And Not DaliMoeMagCenaSoDanok) Then
                    wProcMarza = Convert.ToDecimal(SCSpecMk.Parameters("@procosn").Value)
                    PromCenaRenames = PromCenaRenames / (1 + (wProcMarza / 100))
                ElseIf ((wDanCena = "N") And DaliMoeMagCenaSoDanok) Then
                    wProcMarza = Convert.ToDecimal(SCSpecMk.Parameters("@procosn").Value)
                    PromCenaRenames = PromCenaRenames * (1 + (wProcMarza / 100))
                End If

                ' Only the price boxes depend on wDod; the stock fields below are written on every
                ' successful lookup.
                If wDod Then

                    '======presmetka na prodajna cena na vlez vo prerab
                    If (bPomosen = "N" AndAlso KojGrid = 1 AndAlso _
                    PlanCProizPredl = "D") Then
                        wProcMarza = Konv.ObjVoDec(SCSpecMk.Parameters("@procosn").Value)

                        NajdiPlanskaC(wProcMarza, wSifArt, txtSifOEProiz.Text, MojRabNal.Datum_Otv, wCena, DaliSoDanok)
                        NajdiPlanskaC(wProcMarza, wSifArt, txtSifOEProiz.Text, MojRabNal.Datum_Otv, PromCenaRenames, DaliMoeMagCenaSoDanok)

                        ' This only shows a message: when both flags are "D" and wCena is still
                        ' zero or negative, the method goes on and fills the boxes anyway.
                        If MoraDaImaPlanCena = "D" AndAlso _
                        MojRabNal.VleciPlanskaCProiz = "D" AndAlso wCena <= 0 Then
                            Msg.Por("nema-cenaplan") ': mora da postoi barem postojna cena na art.
                        End If
                    ElseIf _
                           (bPomosen = "N" AndAlso KojGrid = 2 AndAlso _
                            PromSifraPrerab = "D") Then

                        '--prodajna za prerab promet, 'falsificirano' to oti inaku VO OBA GRIDA se zema NABAVNATA
                        '-- ova nema potreba da se nadati vo OBAZHI treba nabavnata da ja nadajt
                        '---na nabavnata da nema promena da e (ZapisnDokCeNabavna = "D") zatoa pravime vakva 'falsifikacija'

                        PromCenaRenames = wCenaZaPlan
                        If PromKojStav = "D" AndAlso Not DaliMoeMagCenaSoDanok Then
                            wProcMarza = Convert.ToDecimal(SCSpecMk.Parameters("@procosn").Value)
                            PromCenaRenames = PromCenaRenames / _
                                                      (1 + (wProcMarza / 100))
                        ElseIf PromKojStav = "N" Then
                            If DaliMoeMagCenaSoDanok Then
                                wProcMarza = Convert.ToDecimal(SCSpecMk.Parameters("@procosn").Value)
                                PromCenaRenames = PromCenaRenames * _
                                                          (1 + (wProcMarza / 100))
                            End If
                        End If
                    End If

                    ' PresmFixProdCena runs only when bPredlKojaCena is neither empty nor "0", and
                    ' gets wCena with the executed command so it can read the other outputs.
                    If bPredlKojaCena <> "" AndAlso bPredlKojaCena <> "0" Then PresmFixProdCena(wCena, SCSpecMk, "", wSifArt, bPredlKojaCena)

                    '--postavuvanje vo grid
                    If KojGrid = 1 Then
                        txtCena.Text = wCena.ToString(bPCenaFormat)
                        txtPCena.Text = PromCenaRenames.ToString(bPCenaFormat)
                    Else
                        txtCena2.Text = wCena.ToString(bPCenaFormat)
                        txtPCena2.Text = PromCenaRenames.ToString(bPCenaFormat)
                    End If
                End If 'dodavanje prviot zapis

                ' Both stock totals fall back to 0 when NULL so the subtraction below never meets
                ' DBNull.
                vlNow = SCSpecMk.Parameters("@vlez").Value
                If IsDBNull(vlNow) Then vlNow = 0

                izlNow = SCSpecMk.Parameters("@izlez").Value
                If IsDBNull(izlNow) Then izlNow = 0

                wVleznaPC = Convert.ToDecimal(vlNow)
                wIzleznaPC = Convert.ToDecimal(izlNow)

                ' Stock is @vlez minus @izlez; for example, 50 in and 12 out gives 38, and a
                ' larger out total gives a negative figure.
                wZaliha0 = wVleznaPC - wIzleznaPC
                DrStav.Stavi("zaliha", wZaliha0.ToString(bKolicFormat))

                '0-citac, 1-magacinski
                If KojGrid = 2 Then
                    ' In grid 2 only, when bZapPrerabKolicDat is "D", the stock for the
                    ' txtSifOETros code as of the document date in txtDatDok goes into "zaldat".
                    If Me.bZapPrerabKolicDat = "D" Then
                        Dim ZalD As Decimal
                        UnvMater.ZalihaDat_1_Art(txtSifOETros.Text, wSifArt, txtDatDok.Value, ZalD)
                        DrStav.Stavi("zaldat", ZalD.ToString(bKolicFormat))
                    End If
                End If

                ' Drops the local reference only; the grid keeps the values written into it.
                DrStav = Nothing
            Else
                VoPresmetka = False
            End If
        End With
    End Sub ' SpecDodPolinja

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on txtSifOETros, the code that grid 2's lookups use.
        ForsirajNajlevo()
        Me.ActiveControl = txtSifOETros
        ' dodadeno na 8.12.2004

        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtCena.MozeReadOnly = False
        txtAltKolic.MozeReadOnly = False

        txtSifArt2.MozeReadOnly = False
        txtKolic2.MozeReadOnly = False
        txtCena2.MozeReadOnly = False
        txtAltKolic2.MozeReadOnly = False

        SlobTekst.Font = New Font(TekProm.fontTekNum, 10.0!)

        Dim Gr As Greski
        Dim DokPromm As New BazaTipDok
        ' wVlIzlTros comes from the document type MojRabNal.SifraDokTros; if Podigni fails it
        ' keeps its previous value, which SpecDodPolinja then uses.
        If DokPromm.Podigni(MojRabNal.SifraDokTros, PodigniOpcii.Postoecki, Gr) Then
            Me.wVlIzlTros = DokPromm.Vl_Izl
        End If
        'zapaseno na  12.12.2003 novo dadeno
        If bPomosen = "D" Then
            ' Each control is placed 10 pixels right of the one before it, so these lines must
            ' stay in order; lblBrRab shrinks by 60 and lblSifSmena by 20 to make room.
            lblBrRab.Left = txtBrGotovi.Left + txtBrGotovi.Width + 10
            lblBrRab.Width = lblBrRab.Width - 60
            txtBrRab.Left = lblBrRab.Left + lblBrRab.Width + 10

            lblSifSmena.Left = txtBrRab.Left + txtBrRab.Width + 10
            lblSifSmena.Width = lblSifSmena.Width - 20
            txtSifSmena.Left = lblSifSmena.Left + lblSifSmena.Width + 10

            lblImeSmena.Left = txtSifSmena.Left + txtSifSmena.Width + 10
        End If

        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            ' The validation handler is called directly with Nothing for sender and arguments, so
            ' that handler must not rely on either.
            txtSifOEProiz.Text = Zemi.OgraniciSamoNaOrgedVns.Trim
            txtSifOEProiz_Validated(Nothing, Nothing)
        End If
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Clearing VoModZaListanje first keeps the locked-document check in MojRabNal_DodeliOdObj
        ' active after a reset.
        VoModZaListanje = False
        MojRabNal.Odnovo()

        ' The empty call matches the one MojRabNal_DodeliOdObj makes for objects not loaded from
        ' the database.
        MapArtNapolni(False, Nothing, 1, "", "")
        MojRabNal_DodeliOdObj()

        ' Focus moves only when the box can accept it.
        If txtSifOETros.Visible And txtSifOETros.Enabled Then
            Me.ActiveControl = txtSifOETros
        End If
    End Sub


#Region "VO GRIDOT"


    ''' <summary>
    ''' Runs both on the object's DodeliOdObj event and when OdPocetok calls it directly.
    ''' </summary>
    Private Sub MojRabNal_DodeliOdObj() Handles MojRabNal.DodeliOdObj

        With MojRabNal
            ' Name labels and supplier fields are blanked, not loaded, so they stay empty until
            ' other code fills them.
            lblImeOrgProiz.Text = ""
            lblImeOrgTros.Text = ""
            lblImeDobav.Text = ""
            txtDobav.Text = ""

            txtSifOETros.Text = .Sifra_OeTros
            txtBrRabNal.Text = .BrojRabN
            txtSifOEProiz.Text = .Sifra_OeProiz

            txtDatDok.Value = .Datum_Otv
            txtOpis.Text = .Opis

            txtSifra_PFaza.Text = .Sifra_PFaza
            txtBrGotovi.Text = .BrGotovi.ToString
            txtKolicTopli.Text = .KolicTopli.ToString
            txtSifSmena.Text = .Sifra_Smena
            txtBrRab.Text = .GrupaDokRab.ToString

            '-------------------------------
            txtAltBrRN.Text = .Alt_BrojRN
            SlobTekst.Text = .TekstPosle
            SetPoslOeDokBroj()

            'hm vo REEXP drug maticen dokument za prer i trosok
            'tuka ako treba rucno da se smeni da znae deka e sodanok...
            'inace uste vo dodeliodobj mora da se isprazni chkDanOEProiz,chkDanOETros..
            '...a ova da se zakaci u applchange...

            If .DanCenaTros = "D" Then
                chkSoDanokTros.Checked = True
            Else
                chkSoDanokTros.Checked = False
            End If
            If .DanMagCenaTros = "D" Then
                chkMagSoDanokTros.Checked = True
            Else
                chkMagSoDanokTros.Checked = False
            End If

            If .DanCenaProiz = "D" Then
                chkSoDanokProiz.Checked = True
            Else
                chkSoDanokProiz.Checked = False
            End If
            If .DanMagCenaProiz = "D" Then
                chkMagSoDanokProiz.Checked = True
            Else
                chkMagSoDanokProiz.Checked = False
            End If

            txtPoluprProiz.Text = .PoluprDaliProiz
            txtPoluprTros.Text = .PoluprDaliTros

            '--dokolku e odosooneta cena za promet na O.E. od
            '--repromateijal iz naba8vka odnosno promet se pravi fizicki
            '---ke moze da iska bez uslovot za nabavka
            If .SostObj = SostDataObj.DefiniranNov Then
                '--bugfix1.0.204.6915
                If bPomosen = "D" OrElse _
                  (ForsPrerabDokNetoTros = "D" OrElse ForsPrerabDokNetoProiz = "D") Then
                    ' bPomosen "D" clears both the Tros and Proiz first-price boxes, whatever the
                    ' Fors flags say.
                    If bPomosen = "D" OrElse ForsPrerabDokNetoTros = "D" Then
                        chkSoDanokTros.Checked = False
                        .DanCenaTros = "N"
                    End If
                    If bPomosen = "D" OrElse ForsPrerabDokNetoProiz = "D" Then
                        chkSoDanokProiz.Checked = False
                        .DanCenaProiz = "N"
                    End If
                    If .OEDanCenaTros = "D" Then
                        chkMagSoDanokTros.Checked = True
                        .DanMagCenaTros = "D"
                    Else
                        chkMagSoDanokTros.Checked = False
                        .DanMagCenaTros = "N"
                    End If
                    If .OEDanCenaProiz = "D" Then
                        chkMagSoDanokProiz.Checked = True
                        .DanMagCenaProiz = "D"
                    Else
                        chkMagSoDanokProiz.Checked = False
                        .DanMagCenaProiz = "N"
                    End If
                ElseIf .OEDanCenaTros = "D" Then
                    chkSoDanokTros.Checked = True : .DanCenaTros = "D"
                    chkMagSoDanokTros.Checked = True : .DanMagCenaTros = "D"
                Else
                    chkSoDanokTros.Checked = False : .DanCenaTros = "N"
                    chkMagSoDanokTros.Checked = False : .DanMagCenaTros = "N"
                End If
            End If ' definiran nov

            '-------------
        End With

        '-----
        ' bug 1.0.201 za greska vo pnedlog toa sto mora da se pristapit im prviot dodaden vo priemniud
        ' dodadeno na 198...!!---
        DodeliMat(lstStavki, MojRabNal.MatProizStavki)
        DodeliMat(lstStavki2, MojRabNal.MatTrosStavki)
        '------------------

        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum _
        AndAlso MojRabNal.WHM_1LokProiz <> "" Then
            ' The "whmlokac" column locks only when WHMNov10 is on, PocDatWHM10 is later than
            ' Konv.DefDatum and WHM_1LokProiz is non-empty.
            lstStavki.PoleSetReadOnly("whmlokac", True)
        End If

        '---dekodira dali formata na lista e sprevo
        ' promeneto 15.12.2004
        If MojRabNal.Sifra_OeProiz <> "" AndAlso MojRabNal.Broj_Dok_Proiz <> "" AndAlso _
        ProveriVoNalog(MojRabNal.Sifra_OeProiz, MojRabNal.Sifra_Dok_Proiz, MojRabNal.Broj_Dok_Proiz, _
            MojRabNal.Sifra_OeTros, MojRabNal.Sifra_Dok_Tros) AndAlso _
            Not VoModZaListanje Then
            MsgBox("Proknizen dokument--ne moze da se menuva")
            Me.Ponisti_Akc()
        End If
        '*** OVA GUBI DEFAULTNI PARAMETRI OD DOKUMENTOT OD OE!!!

        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            'i citaj od baza, ako ke vrakja true, nemoze da otvori ili obri{e ili izmeeni nalog
            If MojRabNal.RabNalGenZapTek AndAlso _
                MojRabNal.RabNalIdOdDokrTros() <> Konv.TxtVoInt(bFixRabNalId) Then
                MsgBox("Dokumentot ne pripagja na odbraniot RABOTEN NALOG pri vlez vo maskata")
                Me.Ponisti_Akc(True)
                Exit Sub
            End If

            '--parametrizacija u parametri
            'ne e na samo denesen da najmat pred 90 dena
            'ama vo parametrizacija moze da stoi u parame vrednosta od vo koj pocten den moze da stoi
            'prodavnicki ceni za predhodni datumi
            If TekParam.IzmSamoNaDenesniDok <> "" AndAlso TekParam.IzmSamoNaDenesniDok <> "N" Then
                Dim DenesDatum As Date = TekParam.ZemiDenesenDatumOdServer
                ' The setting is a day count made negative; for example, "90" gives -90, so
                ' anything dated before the server's today minus 90 days is refused.
                Dim pocten As Integer = Konv.TxtVoInt(TekParam.IzmSamoNaDenesniDok) * -1
                ' "D" compares the Tros document's entry date; any other value compares the date
                ' in txtDatDok. Both use the server's date, not the local clock.
                If TekParam.IzmSamoDDDatVnes = "D" Then
                    If MojRabNal.MojDokrTrosObj.Datum_Vnes < DenesDatum.AddDays(pocten) Then
                        Msg.Por("nemozeizmstdok")
                        Me.Ponisti_Akc(True) : Exit Sub
                    End If
                ElseIf (txtDatDok.Value < DenesDatum.AddDays(pocten)) Then
                    Msg.Por("nemozeizmstdok")
                    Me.Ponisti_Akc(True) : Exit Sub
                End If
            End If

            ' Editing is blocked only when both item arrays exist and hold at least one element
            ' (UBound >= 0); an empty or missing side leaves the document editable.
            If ZapPrerabZabraniIzmena.Trim = "D" AndAlso _
            Not MojRabNal.MatProizStavki Is Nothing AndAlso UBound(MojRabNal.MatProizStavki) >= 0 AndAlso _
            Not MojRabNal.MatTrosStavki Is Nothing AndAlso UBound(MojRabNal.MatTrosStavki) >= 0 Then
                Msg.Por("ne-izmena-zapisnik")
                Me.Ponisti_Akc(True) : Exit Sub
            End If
        End If

        ' The permission check runs for every object state, after the stored-document checks;
        ' failure shows NemaPriv and discards.
        If Not TekKorisnik.ProvDozvOrgTip(MojRabNal.Sifra_OeTros, MojRabNal.Sifra_Dok_Proiz, MojRabNal.Sifra_OeProiz, _
        MojRabNal.SostObj, False, "") Then Korisnik.NemaPriv() : Ponisti_Akc(True)

        ' A stored object fills the article map from its Tros items with the Tros document's sign,
        ' document code and Sifra_Za.
        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            MapArtNapolni(True, MojRabNal.MatTrosStavki, MojRabNal.MojDokrTrosObj.Znak, MojRabNal.Sifra_Dok_Tros, MojRabNal.MojDokrTrosObj.Sifra_Za)
        Else
            MapArtNapolni(False, Nothing, 1, "", "")
        End If

    End Sub


#End Region

End Class
