' Extends the IzvPreglMater report form with setters that push caller values into the loaded
' Crystal Reports document in oRpt, as parameter values or formula text, plus the confirm handler
' that turns grid rows into a new order. Each setter acts only when sOutput is "E", "P" or "XLS".
' All parameter setters pass the shared pvCollection to ApplyCurrentValues; some clear it before
' adding and others add to what it already holds. CistoSprovediPotvrda picks an action from the
' name of the stored procedure held in sImeStProc. For two of those names it calls VnesiNaracki,
' which reads gTabelata, looks up price and tariff per article, builds the items, saves one order
' through BazaNaracki and offers to print it.
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class IzvPreglMater
    Inherits WTrgP.IzvPreglOpst

    ''' <summary>
    ''' Sets the text, contact and amount parameters of the loaded report in three groups: short
    ''' text parameters, long text split into halves, then the three numeric values after the
    ''' collection is cleared. Nothing happens unless sOutput is E, P or XLS.
    ''' </summary>
    Public Sub PakLista(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, _
        ByVal sTar As String, ByVal Podred As String, ByVal Kasa As Decimal, ByVal DaliIspr As String, _
        ByVal KojObrazec As TipObrazec, ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, _
        ByVal Smetka As String, ByVal Banka As String, ByVal DDVBroj As String, ByVal Telefon As String, _
        ByVal EMail As String, ByVal SlobTekst As String, ByVal Tekst2 As String, ByVal Tekst3 As String, _
        ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, ByVal KasaPoDDV As Decimal, _
        ByVal sIznosSoBukvi As String, ByVal Patnik As String, ByVal Tekst7 As String, ByVal Opis3 As String, _
        ByVal Opis4 As String, ByVal PrikPodg As String, ByVal TekstPred As String, ByVal Razdrobi As String, _
        ByVal PrikBarKod As String, ByVal Opis As String)
        ' izvestaj dokument od pakuvanje i magacin od vlez na roba
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim sCijaN As String
            Dim sCijaF As String

            sCijaN = TekParam.ZemiStr("CijaNarac").Trim
            sCijaF = TekParam.ZemiStr("CijaFakt").Trim
            Dim pvGenBroj As New ParameterDiscreteValue
            Dim pvMarza As New ParameterDiscreteValue
            Dim pvTar As New ParameterDiscreteValue
            Dim pvPatnik As New ParameterDiscreteValue
            Dim pvOpis3 As New ParameterDiscreteValue
            Dim pvOpis4 As New ParameterDiscreteValue
            Dim pvPrikPodg As New ParameterDiscreteValue
            Dim pvPrikBarKod As New ParameterDiscreteValue

            ' The first values are added to whatever pvCollection already holds on entry, since it
            ' is not cleared at this point.
            pvGenBroj.Value = BrojDok
            pvCollection.Add(pvGenBroj)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            pvMarza.Value = sMarza
            pvCollection.Add(pvMarza)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            pvTar.Value = sTar
            pvCollection.Add(pvTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            pvPatnik.Value = Patnik
            pvCollection.Add(pvPatnik)
            oRpt.DataDefinition.ParameterFields("Patnik").ApplyCurrentValues(pvCollection)

            pvOpis3.Value = Opis3
            pvCollection.Add(pvOpis3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            pvOpis4.Value = Opis4
            pvCollection.Add(pvOpis4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            pvPrikPodg.Value = PrikPodg
            pvCollection.Add(pvPrikPodg)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            pvPrikBarKod.Value = PrikBarKod
            pvCollection.Add(pvPrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)


            Dim pvImePret As New ParameterDiscreteValue
            Dim pvAdresa As New ParameterDiscreteValue
            Dim pvMesto As New ParameterDiscreteValue
            Dim pvSmetka As New ParameterDiscreteValue
            Dim pvBanka As New ParameterDiscreteValue
            Dim pvDDVBroj As New ParameterDiscreteValue
            Dim pvTelefon As New ParameterDiscreteValue
            Dim pvEMail As New ParameterDiscreteValue
            Dim pvTekst2 As New ParameterDiscreteValue
            Dim pvTekst2a As New ParameterDiscreteValue
            Dim pvTekst3 As New ParameterDiscreteValue
            Dim pvTekst3a As New ParameterDiscreteValue
            Dim pvTekst4 As New ParameterDiscreteValue
            Dim pvTekst5 As New ParameterDiscreteValue
            Dim pvTekst6 As New ParameterDiscreteValue
            Dim pvTekst7 As New ParameterDiscreteValue
            Dim pvIznosSoBukvi As New ParameterDiscreteValue
            Dim pvRazdrobi As New ParameterDiscreteValue
            Dim L2vo, L3vo, dL2, dL3 As Integer
            Dim Tekst As String
            Dim TekstSk As String
            Dim Tekst1 As String
            Dim Tekst1s As String
            Dim Tekst1k As String

            ' Lengths are measured on the trimmed text. When either one is over 250 characters it
            ' is cut into two halves, sent as Tekst2/Tekst2a or Tekst3/Tekst3a. Shorter text goes
            ' whole into the first parameter and the second gets an empty string.
            dL2 = Len(Tekst2.Trim)
            dL3 = Len(Tekst3.Trim)
            Tekst1 = ""
            Tekst1s = ""
            Tekst1k = ""
            TekstSk = ""
            If dL2 > 250 Then
                ' Worked example with no surrounding spaces: length 300 splits at 150, giving
                ' characters 1-150 and then 151 onward. For 301, Math.Round(150.5) rounds to the
                ' even 150 by default, so the second part gets 151 characters.
                L2vo = Konv.ObjVoInt(Math.Round(dL2 / 2))
                Tekst1 = Mid(Tekst2, 1, L2vo)
                Tekst1s = Mid(Tekst2, L2vo + 1)
            Else
                Tekst1 = Tekst2
                Tekst1s = ""
            End If
            ' Same split for Tekst3, into Tekst1k and TekstSk.
            If dL3 > 250 Then
                L3vo = Konv.ObjVoInt(Math.Round(dL3 / 2))
                Tekst1k = Mid(Tekst3, 1, L3vo)
                TekstSk = Mid(Tekst3, L3vo + 1)
            Else
                Tekst1k = Tekst3
                TekstSk = ""
            End If
            Tekst = ""

            Dim fld As FormulaFieldDefinition
            Dim flds As FormulaFieldDefinitions
            ' SlobodenTekst
            flds = oRpt.DataDefinition.FormulaFields
            ' Free text and the header text go into formula fields, not parameters. Their formula
            ' text is whatever UnvFunkcii.KreirajRTF builds from the input, and it replaces the
            ' formula already in the report.
            fld = flds.Item("SlobodenTekst")
            fld.Text = UnvFunkcii.KreirajRTF(SlobTekst)
            'TekstPred
            fld = flds.Item("TekstPred")
            fld.Text = UnvFunkcii.KreirajRTF(TekstPred)

            pvImePret.Value = ImePret
            pvCollection.Add(pvImePret)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)

            pvAdresa.Value = Adresa
            pvCollection.Add(pvAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            pvMesto.Value = Mesto
            pvCollection.Add(pvMesto)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)

            pvSmetka.Value = Smetka
            pvCollection.Add(pvSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)

            pvBanka.Value = Banka
            pvCollection.Add(pvBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            pvDDVBroj.Value = DDVBroj
            pvCollection.Add(pvDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            pvTelefon.Value = Telefon
            pvCollection.Add(pvTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            pvEMail.Value = EMail
            pvCollection.Add(pvEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            pvTekst2.Value = Tekst1
            pvCollection.Add(pvTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)

            pvTekst2a.Value = Tekst1s
            pvCollection.Add(pvTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            pvTekst3.Value = Tekst1k
            pvCollection.Add(pvTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)
            pvTekst3a.Value = TekstSk
            pvCollection.Add(pvTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            pvTekst4.Value = Tekst4
            pvCollection.Add(pvTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            pvTekst5.Value = Tekst5
            pvCollection.Add(pvTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            pvTekst6.Value = Tekst6
            pvCollection.Add(pvTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            pvTekst7.Value = Tekst7
            pvCollection.Add(pvTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            pvIznosSoBukvi.Value = sIznosSoBukvi
            pvCollection.Add(pvIznosSoBukvi)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            pvRazdrobi.Value = Razdrobi
            pvCollection.Add(pvRazdrobi)
            oRpt.DataDefinition.ParameterFields("Razdrobi").ApplyCurrentValues(pvCollection)
            ' filter
            pvCollection.Clear()
            ' The collection was cleared just above, so the three numeric parameters start from a
            ' collection without the string values added earlier.
            Dim pvKasa As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvKasaPoDDV As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvToc200 As New ParameterDiscreteValue()

            pvKasa.Value = Kasa
            pvCollection.Add(pvKasa)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            pvKasaPoDDV.Value = KasaPoDDV
            pvCollection.Add(pvKasaPoDDV)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            pvToc200.Value = dToc200
            pvCollection.Add(pvToc200)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Sets Cena and Tezina on the loaded report. pvCollection is cleared first, so values left by
    ''' earlier setters are dropped before these two are added.
    ''' </summary>
    Public Sub Ambalaza(ByVal Cena As Decimal, ByVal Tezina As Decimal)
        ' izvestaj dokument od pakuvanje i magacin od vlez na roba
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvCena As New ParameterDiscreteValue
            Dim pvTezina As New ParameterDiscreteValue

            ' filter
            pvCollection.Clear()
            pvCena.Value = Cena
            pvCollection.Add(pvCena)
            oRpt.DataDefinition.ParameterFields("Cena").ApplyCurrentValues(pvCollection)

            pvTezina.Value = Tezina
            pvCollection.Add(pvTezina)
            oRpt.DataDefinition.ParameterFields("Tezina").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Adds a single PrikPOsnPren value without clearing pvCollection, so it is added after
    ''' whatever the collection already holds.
    ''' </summary>
    Public Sub PrikPOsnPren(ByVal PrikPOsnPren As String)
        ' izvestaj dokument od stavrnip
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvPrikPOsnPren As New ParameterDiscreteValue

            pvPrikPOsnPren.Value = PrikPOsnPren
            pvCollection.Add(pvPrikPOsnPren)
            oRpt.DataDefinition.ParameterFields("PrikPOsnPren").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets seven numeric parameters, starting from an emptied pvCollection. Integer and decimal
    ''' arguments are stored as they are passed.
    ''' </summary>
    Public Sub DogKredit(ByVal BrRati As Integer, ByVal ProcQualerex As Decimal, ByVal VkGlavn As Decimal, ByVal VkKamata As Decimal, _
    ByVal PlatRati As Integer, ByVal PlatVednas As Decimal, ByVal Kurs As Decimal)
        ' izvestaj dokument od pakuvanje i magacin od vlez na roba
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvBrRati As New ParameterDiscreteValue
            Dim pvProcQualerex As New ParameterDiscreteValue
            Dim pvVkGlavn As New ParameterDiscreteValue
            Dim pvVkKamata As New ParameterDiscreteValue
            Dim pvPlatRati As New ParameterDiscreteValue
            Dim pvPlatVednas As New ParameterDiscreteValue
            Dim pvKurs As New ParameterDiscreteValue

            pvCollection.Clear()
            pvBrRati.Value = BrRati
            pvCollection.Add(pvBrRati)
            oRpt.DataDefinition.ParameterFields("BrRati").ApplyCurrentValues(pvCollection)

            pvProcQualerex.Value = ProcQualerex
            pvCollection.Add(pvProcQualerex)
            oRpt.DataDefinition.ParameterFields("ProcQualerex").ApplyCurrentValues(pvCollection)

            pvVkGlavn.Value = VkGlavn
            pvCollection.Add(pvVkGlavn)
            oRpt.DataDefinition.ParameterFields("VkGlavn").ApplyCurrentValues(pvCollection)

            pvVkKamata.Value = VkKamata
            pvCollection.Add(pvVkKamata)
            oRpt.DataDefinition.ParameterFields("VkKamata").ApplyCurrentValues(pvCollection)

            pvPlatRati.Value = PlatRati
            pvCollection.Add(pvPlatRati)
            oRpt.DataDefinition.ParameterFields("PlatRati").ApplyCurrentValues(pvCollection)

            pvPlatVednas.Value = PlatVednas
            pvCollection.Add(pvPlatVednas)
            oRpt.DataDefinition.ParameterFields("PlatVednas").ApplyCurrentValues(pvCollection)

            pvKurs.Value = Kurs
            pvCollection.Add(pvKurs)
            oRpt.DataDefinition.ParameterFields("Kurs").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Runs the confirm action for the grid, chosen by the lower-cased, trimmed value of
    ''' sImeStProc. The branch order matters because the first matching condition wins.
    ''' </summary>
    Protected Overrides Sub CistoSprovediPotvrda()
        Dim sImeSP As String

        sImeSP = sImeStProc.ToLower.Trim

        ' Order type 60 with an empty customer code, so VnesiNaracki falls back to the
        ' KomintZaNarTreb setting. The next branch uses type 44 and passes gNekojParam as the
        ' customer.
        If sImeSP = "sp_rabnal_suroviniposostav" Then
            ' pravenje na narackata na surovini od kalkulacija na vid za proizvodstvo
            VnesiNaracki("60", sImeSP, "")
        ElseIf sImeSP = "sp_stavr_prom_art_n" Then
            ' pravenje na narackata na povraten materijal od promenet desen/na rasfaseni besplatni (lotariski)prod. karti
            VnesiNaracki("44", sImeSP, gNekojParam)
        ElseIf sImeSP = "sp_trebovanjeminmaxopt" AndAlso TekParam.ZemiStr("nar_form_avt_minmaxopt") = "D" Then
            ' The min/max procedure takes this branch only when the nar_form_avt_minmaxopt setting
            ' is D. Otherwise it falls through to the DaliPelveLin test below.
            UnvNarForm.FormNar(gSifraOe, gTabelata)
            Close()
        ElseIf TekParam.DaliPelveLin = "D" AndAlso sImeSP <> "sp_zemifaktzaprijava" AndAlso sImeSP <> "sp_pregled_narac_art_prepis" Then
            ' When DaliPelveLin is D, any remaining procedure opens the order form except the two
            ' names excluded here, which must still reach their own branches below. The form is
            ' closed afterwards.
            UnvNarForm.FormNar(gSifraOe, gTabelata)
            Close()
        ElseIf sImeSP = "sp_zemifaktzaprijava" Then
            ' Calls VnesiIznosAnFinDok and then closes the form.
            VnesiIznosAnFinDok()
            Close()
        ElseIf sImeSP = "sp_pregled_narac_art_prepis" Then
            ' Unlike the other order-form branches, this one leaves the form open after
            ' NapraviPrepis.
            UnvNarForm.NapraviPrepis(gTabelata)
        Else
            ' Any other procedure name only gets a message box and changes nothing.
            MsgBox("Nema sto da se raboti pri potvrda")
        End If

    End Sub

    ''' <summary>
    ''' Builds one order of type bFixTipNar from the rows of gTabelata and saves it. wImeProc
    ''' selects which article and price columns are read. wSifKup is the customer code, replaced by
    ''' the KomintZaNarTreb setting when empty. The item array starts with 101 slots, grows by 50
    ''' when full and is trimmed to the used count before saving.
    ''' </summary>
    Private Sub VnesiNaracki(ByVal bFixTipNar As String, ByVal wImeProc As String, ByVal wSifKup As String)
        Dim bSifArt As String
        Dim dKol As Decimal
        Dim sSifKup As String
        Dim sMsg1, sMsg As String
        Dim dCena As Decimal
        Dim i, j As Integer
        Dim sStVal As String
        Dim iBrStavki As Integer
        Dim NovaNar As BazaNaracki
        Dim Greski As Greski
        Dim StavNar() As StaNaracki
        Dim iMaxStavki As Integer

        sMsg1 = ""
        sSifKup = wSifKup

        If wSifKup = "" Then
            sSifKup = TekParam.ZemiStr("KomintZaNarTreb")
        End If
        NovaNar = New BazaNaracki
        iMaxStavki = 100
        j = -1
        ' Indexes 0 to 100, so 101 slots. j is the last used index, and -1 means no item yet.
        ReDim StavNar(iMaxStavki)
        ' The loop stops at Rows.Count - 2, so the last row of gTabelata is never read.
        For i = 0 To gTabelata.Rows.Count - 2
            If wImeProc = "sp_rabnal_suroviniposostav" Then
                ' Only these two procedure names assign bSifArt. Rows whose trimmed article code
                ' is empty are skipped.
                bSifArt = gTabelata.Rows(i).Item("Sifra_Sur").ToString.Trim
            ElseIf wImeProc = "sp_stavr_prom_art_n" Then
                bSifArt = gTabelata.Rows(i).Item("Sifra_Art").ToString.Trim
            End If
            If bSifArt <> "" Then
                dKol = 0
                Try
                    ' A value that cannot be converted is ignored and leaves the quantity at 0,
                    ' which drops the row at the test below.
                    dKol = Konv.ObjVoDec(gTabelata.Rows(i).Item("nar1"))
                Catch
                End Try
                ' vo narackata vo kolku stoi kolicinata, ne e narocito vo negativni, zatoa e potrebna ova filteriranje
                If dKol > 0 Then
                    If wImeProc = "sp_rabnal_suroviniposostav" Then
                        dCena = Konv.ObjVoDec(gTabelata.Rows(i).Item("SCena"))
                    ElseIf wImeProc = "sp_stavr_prom_art_n" Then
                        dCena = 0
                    End If

                    Dim x As String
                    Dim dCeniTar As Decimal
                    Dim ImeArt As String
                    Dim SEdMer As String
                    Dim SifTar As String
                    Dim PopBaranje As Decimal
                    Dim NajdeCena As Boolean

                    x = ""
                    ' ako ne najde cena ne gi vnesuva naracki
                    NajdeCena = UnvMater.NajdiCeniITar(gSifraOe, bSifArt, dCeniTar, SifTar, PopBaranje, ImeArt, SEdMer, x)
                    ' NajdiCeniITar reports whether a price was found. The values it leaves in
                    ' dCeniTar, SifTar, PopBaranje, ImeArt and SEdMer are what the item below is
                    ' built from. Rows without a found price add no item. The tariff code is first
                    ' passed through TekProm.SrediSifra with 3.
                    SifTar = TekProm.SrediSifra(SifTar, 3)
                    If NajdeCena AndAlso dKol > 0 Then
                        ' Worked example: when the 102nd item arrives, j becomes 101 and passes
                        ' iMaxStavki 100. The array is then resized to indexes 0..150, and ReDim
                        ' Preserve keeps the items already stored.
                        j = j + 1
                        If j > iMaxStavki Then
                            iMaxStavki = iMaxStavki + 50
                            ReDim Preserve StavNar(iMaxStavki)
                        End If
                        With StavNar(j)
                            .STSifra_Art = bSifArt
                            .STImeArt = ImeArt
                            .STSEdmera = SEdMer

                            ' The row number is the zero-based item index j, so the first item
                            ' gets 0.
                            .STRBr = j
                            .STKolic = dKol
                            .STPTar = SifTar
                            .STPOsn = PopBaranje
                            .STPOsnPren = .STPOsn

                            ' Both document and stock price take the tariff price from the lookup.
                            ' Their N flags and the zero share match the header flags set below.
                            .STDokCena = dCeniTar
                            .STMagCena = dCeniTar
                            .STUces = 0
                            .STDanDokCena = "N"
                            .STDanMagCena = "N"
                            .STCenaIznos = "N"
                            .STImeMat = ""
                            .STEdMera = ""
                            .STKontrSer = ""

                        End With
                    End If
                End If
            End If
        Next
        ' Trims the array to exactly j + 1 items. With no items, j is -1 and the array becomes
        ' empty, and the header block below is skipped.
        iMaxStavki = j
        ReDim Preserve StavNar(iMaxStavki)

        If j > -1 Then                              ' Ima VneseniArtikli
            With NovaNar
                ' Odnovo resets the order object before the header is filled. Sifra_oe and
                ' Sifra_Nar are set before SledenBroj runs, so they are already on the object when
                ' the next number is taken.
                .Odnovo()
                .ForsNov = True
                .Sifra_oe = gSifraOe
                .Sifra_Nar = bFixTipNar
                sStVal = .SledenBroj()
                .Broj_Nar = sStVal
                .Datum_dok = Date.Today
                .Sifra_Kup = sSifKup
                .DanDokCena = "N"
                .DanMagCena = "N"
                .CenaIznos = ""

                ' The items are attached before NajdiSmestiZbirovi is called with the header's
                ' document and stock price flags.
                .Stavki = StavNar
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

                ' The success message is built only when Zacuvaj returns True, so a failed save
                ' ends in the same message as an order with no items.
                If .Zacuvaj(Greski) Then
                    sMsg1 = "Vnesen dokument " & gSifraOe & "-" & bFixTipNar & "/" & .Broj_Nar & vbCr
                End If
            End With
        End If
        If sMsg1 = "" Then
            MsgBox("NE E VNESEN NI EDEN DOKUMENT")
        Else
            MsgBox(sMsg1)
            Dim Kolku As Integer
            Kolku = 1

            ' Kolku starts at 1 before Izbor.Opcii is called. Printing through IzvMater.Naracka
            ' with output P happens only when that call returns True, and it uses the saved
            ' order's number.
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", Kolku) Then
                IzvMater.Naracka("P", gSifraOe, bFixTipNar, NovaNar.Broj_Nar, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Puts the text into the TekstKreditDog formula field through KreirajRTF_RTRIM. pvCollection
    ''' is not touched.
    ''' </summary>
    Public Sub DogKreditTekst(ByVal Tekst As String)
        ' izvestaj dokument od dogovor za kredit
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim sImePolinja As String = ""
            Dim fld As FormulaFieldDefinition
            Dim flds As FormulaFieldDefinitions

            flds = oRpt.DataDefinition.FormulaFields
            fld = flds.Item("TekstKreditDog")
            fld.Text = UnvFunkcii.KreirajRTF_RTRIM(Tekst)
        End If
    End Sub

    ''' <summary>
    ''' Sets the same four Tekst4 to Tekst7 parameters that PakLista sets, without clearing
    ''' pvCollection first.
    ''' </summary>
    Public Sub TekstoviDolu(ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, ByVal Tekst7 As String)
        ' izvestaj od fin dok
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvTekst4 As New ParameterDiscreteValue
            Dim pvTekst5 As New ParameterDiscreteValue
            Dim pvTekst6 As New ParameterDiscreteValue
            Dim pvTekst7 As New ParameterDiscreteValue


            pvTekst4.Value = Tekst4
            pvCollection.Add(pvTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            pvTekst5.Value = Tekst5
            pvCollection.Add(pvTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            pvTekst6.Value = Tekst6
            pvCollection.Add(pvTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            pvTekst7.Value = Tekst7
            pvCollection.Add(pvTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Adds one PrikImeMat value to the existing pvCollection without clearing it, as PrikPOsnPren
    ''' does.
    ''' </summary>
    Public Sub PrikImeMat(ByVal PrikImeMat As String)
        ' izvestaj dokument od stavrnip
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvPrikImeMat As New ParameterDiscreteValue

            pvPrikImeMat.Value = PrikImeMat
            pvCollection.Add(pvPrikImeMat)
            oRpt.DataDefinition.ParameterFields("PrikImeMat").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Fills formula fields TekstTXT1 and TekstTXT2 through KreirajRTF_RTRIM. The field collection
    ''' is fetched again for the second, and it is the same FormulaFields of oRpt.
    ''' </summary>
    Public Sub TekstOdTxt_2(ByVal Tekst1 As String, ByVal Tekst2 As String)
        ' izvestaj od fin dok
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim sImePolinja As String = ""
            Dim fld As FormulaFieldDefinition
            Dim flds As FormulaFieldDefinitions

            flds = oRpt.DataDefinition.FormulaFields
            fld = flds.Item("TekstTXT1")
            fld.Text = UnvFunkcii.KreirajRTF_RTRIM(Tekst1)

            flds = oRpt.DataDefinition.FormulaFields
            fld = flds.Item("TekstTXT2")
            fld.Text = UnvFunkcii.KreirajRTF_RTRIM(Tekst2)

        End If
    End Sub

    ''' <summary>
    ''' Overwrites the TekstPred formula even when the text is empty. Apostrophes are removed first
    ''' here, which the TekstPred formula set in PakLista does not do.
    ''' </summary>
    Public Sub TekstPred(ByVal TekstPred As String)
        ' izvestaj od fin dok
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim sImePolinja As String = ""
            Dim fld As FormulaFieldDefinition
            Dim flds As FormulaFieldDefinitions

            If TekstPred <> "" Then
                TekstPred = Replace(TekstPred, "'", "")
            End If

            flds = oRpt.DataDefinition.FormulaFields
            fld = flds.Item("TekstPred")
            fld.Text = UnvFunkcii.KreirajRTF(TekstPred)
        End If
    End Sub

    ''' <summary>
    ''' Sets the Datum parameter from an emptied pvCollection.
    ''' </summary>
    Public Sub Datum(ByVal Datum As Date)
        ' izvestaj od fin dok
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvDatum As New ParameterDiscreteValue

            ' filter
            pvCollection.Clear()
            pvDatum.Value = Datum
            pvCollection.Add(pvDatum)
            oRpt.DataDefinition.ParameterFields("Datum").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' pvCollection is cleared before each of the two parameters, so Opis8 and Opis9 are each
    ''' applied with only their own value.
    ''' </summary>
    Public Sub DodOpis89(ByVal Opis8 As String, ByVal Opis9 As String)
        ' izvestaj od fin dok
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvOpis8 As New ParameterDiscreteValue
            Dim pvOpis9 As New ParameterDiscreteValue

            ' filter
            pvCollection.Clear()
            pvOpis8.Value = Opis8
            pvCollection.Add(pvOpis8)
            oRpt.DataDefinition.ParameterFields("Opis8").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            pvOpis9.Value = Opis9
            pvCollection.Add(pvOpis9)
            oRpt.DataDefinition.ParameterFields("Opis9").ApplyCurrentValues(pvCollection)

        End If
    End Sub


End Class
