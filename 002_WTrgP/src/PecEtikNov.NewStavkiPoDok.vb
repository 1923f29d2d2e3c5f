' Builds one label record for every label to be printed from the items of a single stored
' document, then sends them to printing. The constructor checks the document key and picks one of
' two stored procedures. It streams the rows and keeps only those whose sequence number is inside
' the requested range. For each label it fills one slot of the shared KojTekstEtiketa array with
' codes, names and current and old prices, with and without VAT. Finally it calls PecatiOpst if at
' least one label was produced; the fields set here (Kurs, bVoForm, bImeFajl, bImePrinter,
' BrDokPecVrednost) are what that printing step reads.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports WTrgP.modPrv
Imports System.Drawing.Printing

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does all of its work in the constructor. It reads from the shared connection cn, so that
    ''' connection must already be open. dKojaCena chooses the price shown as the current one and
    ''' dKojaCenaSt chooses the one shown as the old one. RbrOd and RbrDo limit which item sequence
    ''' numbers are printed. brEtik multiplies the number of labels for each item.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, _
                   ByVal BrojDok As String, ByVal SifraPrim As String, ByVal brEtik As Integer, _
                    ByVal ImeFajl As String, ByVal KolicPoDok As DaNe, ByVal dKojaCena As KojaCena, _
                   ByVal RbrOd As String, ByVal RbrDo As String, ByVal ZgolNamCeni As DaNe, _
                   ByVal CeniOdKasa As DaNe, ByVal dKojaCenaSt As KojaCena, ByVal ImePrinter As String, _
                    ByVal wKurs As Decimal)

        '*** 17.02.05 - dodadeno selekcija po stavki (RbrOd, RbrDo) ******************************************
        Dim sKojaCena As String, KojaCena_B As String, KojaDogCena As String, KojaDogCena_B As String, StarAPC As String
        ' Inclusive bounds on the item sequence number, parsed from RbrOd and RbrDo.
        Dim RbrOd2 As Int64, RbrDo2 As Int64

        Dim iPom As Decimal
        Dim indPE As Integer

        Dim stCena As String
        Dim wCmd As SqlCommand
        Dim wSql As String
        Dim rs As SqlDataReader
        Dim sZgolNamCeni As String
        Dim sPodg As String
        Dim RbrAktStv As Int64
        Dim vkKol As Decimal
        Dim bIspratnica As String

        ' Default procedure; it is replaced by sp_PecEtik_RazlCeni when a price-change filter is
        ' requested.
        wSql = "sp_StavkiPoDok"

        sZgolNamCeni = ""

        ' Tenant parameter that chooses how the Ime_3 and Ime_4 names are combined into bTekst
        ' further down.
        sPodg = TekParam.ZemiStr("PecAltIme")

        Kurs = wKurs

        ' Each missing part of the document key shows a message and leaves the constructor before
        ' any query runs. bVoForm is set only after the org unit check passes.
        If SifOrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        bVoForm = VoForma
        If SifraDok = "" Then Msg.Por("VnTipDok") : Exit Sub
        If BrojDok = "" Then Msg.Por("VnBrDok") : Exit Sub

        ' Document reference printed on the labels, e.g. 5-12/340. A non-empty Ispratnica column
        ' can overwrite it later.
        BrDokPecVrednost = Konv.ObjVoStr(SifOrgEd) & "-" & Konv.ObjVoStr(SifraDok) & "/" & Konv.ObjVoStr(BrojDok)

        ' Any value other than Nisto switches to the price-difference procedure, which also
        ' receives @ZgolNam as Z for Da or N for Ne.
        If ZgolNamCeni <> DaNe.Nisto Then
            wSql = "sp_PecEtik_RazlCeni"
        End If

        If ZgolNamCeni = DaNe.Da Then
            sZgolNamCeni = "Z"
        ElseIf ZgolNamCeni = DaNe.Ne Then
            sZgolNamCeni = "N"
        End If

        ' Tenant flags that tell whether each stored price already includes VAT. The value D means
        ' it does.
        sKojaCena = TekParam.Cena2SoDanok.ToString.Trim
        KojaDogCena = TekParam.Cena1SoDanok.ToString.Trim
        StarAPC = "N"


        ' StarAPC holds the VAT-included flag for the price chosen by dKojaCena. It stays N,
        ' meaning VAT is added, for Osnovna and Kataloska, which do not read it.
        If dKojaCena = KojaCena.DogCena Then
            StarAPC = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            StarAPC = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            StarAPC = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            StarAPC = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        KojaCena_B = TekParam.Cena2SoDanok.ToString.Trim
        KojaDogCena_B = TekParam.Cena1SoDanok.ToString.Trim
        stCena = "N"
        ' stCena plays the same role as StarAPC, but for the old price chosen by dKojaCenaSt.
        If dKojaCenaSt = KojaCena.DogCena Then
            stCena = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.MalCena Then
            stCena = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.GotCena Then
            stCena = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
            stCena = TekParam.CenaSpeSoDanok.ToString.Trim
        End If


        ' An empty or zero upper bound is widened to a very large number, so only the lower bound
        ' limits the rows.
        RbrOd2 = Konv.ObjVoInt64(RbrOd)
        RbrDo2 = Konv.ObjVoInt64(RbrDo)
        If RbrDo2 = 0 Then : RbrDo2 = 999999999999999 : End If


        ' Stored in form fields for the printing routine called at the end.
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter

        wCmd = New SqlCommand
        With wCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = wSql

            .Parameters.Clear()

            '*** Dodadeno zatoa sto vo selektot parametarot ZgolNam se sporeduva penesto LIKE
            If ZgolNamCeni <> DaNe.Nisto Then : .Parameters.Add(New SqlParameter("@ZgolNam", sZgolNamCeni)) : End If

            ' Key parts are converted to integers before they are bound. An empty SifraPrim binds
            ' NULL, and @Imadodatna is always NULL.
            .Parameters.Add(New SqlParameter("@Sifra_OE", CType(Konv.TxtVoInt16(SifOrgEd), Object)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", CType(Konv.TxtVoInt16(SifraDok), Object)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", CType(Konv.TxtVoInt(BrojDok), Object)))

            If SifraPrim = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prim", CType(Konv.TxtVoInt16(SifraPrim), Object)))
            End If

            .Parameters.Add(New SqlParameter("@Imadodatna", System.DBNull.Value))

        End With

        ' The reader is opened before the Try, so the Finally block closes it only once it exists.
        ' The loop may therefore leave early through an exception or a cancel request without
        ' leaking the reader.
        rs = wCmd.ExecuteReader
        Try

        ' Index of the last filled label. It stays -1 when no label is produced, and that
        ' suppresses printing.
        indPE = -1


        Do While rs.Read
            RbrAktStv = Konv.ObjVoInt64(rs("Rbr"))

            ' Rows outside the RbrOd2 to RbrDo2 range are still read but produce no labels.
            If RbrAktStv >= RbrOd2 AndAlso RbrAktStv <= RbrDo2 Then

                vkKol = Math.Abs(Konv.ObjVoDec(rs("Kolic")))

                '22.02.05 - 022413 - input vo dlg - ako ima kolicina - ja zema kol od dokumentot
                '- ako nema, zema 1 etiketa
                If vkKol < 1 OrElse KolicPoDok = DaNe.Ne Then
                    ' The sign of the quantity is dropped. A quantity below 1, or a request not to
                    ' use document quantities, gives one label per copy. Example: Kolic -3 with
                    ' brEtik 2 gives 3 * 2 = 6 labels, and Kolic 0.4 with brEtik 2 gives 2 labels.
                    vkKol = 1
                End If

                vkKol = vkKol * brEtik

                'snimaj ja kolicinata od prometot
                For iPom = 1 To vkKol

                    ' The For loop uses a Decimal counter, so a fractional count is cut down. For
                    ' example, a count of 2.5 runs twice.
                    indPE = indPE + 1

                    ' The array grows by one slot per label, and Preserve keeps the labels already
                    ' filled.
                    ReDim Preserve KojTekstEtiketa(indPE)

                    With KojTekstEtiketa(indPE)
                        .bSif_art = Konv.ObjVoStr(rs("Sifra_Art")).Trim

                        ' The barcode source depends on the tenant. TAC always uses the article
                        ' code. BIL uses Nomen and falls back to the article code when Nomen is
                        ' blank. Every other tenant uses Nomen as it is, even when it is blank.
                        If TekParam.KojaFirma = "TAC" Then
                            .bSif_bar = .bSif_art
                        ElseIf TekParam.KojaFirma = "BIL" Then
                            '*** 04072004 - .Nomen

                            .bSif_bar = Konv.ObjVoStr(rs("Nomen")).Trim
                            If .bSif_bar = "" Then
                                .bSif_bar = .bSif_art
                            End If

                        Else

                            .bSif_bar = Konv.ObjVoStr(rs("Nomen")).Trim
                        End If


                        ' Article names are upper-cased and trimmed. The other text columns are
                        ' only trimmed.
                        .bImeart = UCase$(Konv.ObjVoStr(rs("ImeArt"))).Trim
                        .bImeArt2 = UCase$(Konv.ObjVoStr(rs("ImeArt2"))).Trim
                        .bImaKomerc = Konv.ObjVoDouble(rs("ImaKomerc"))
                        .bDDVProc = Konv.ObjVoDouble(rs("ProcOsn"))
                        .bDeklArt = Konv.ObjVoStr(rs("DeklArt")).Trim
                        .bAltImeArt = Konv.ObjVoStr(rs("Alt_Ime")).Trim
                        .bImePodg = Konv.ObjVoStr(rs("Ime_Podg")).Trim
                        .bAltIme2 = Konv.ObjVoStr(rs("Alt_ime2")).Trim


                        .bIme_3 = Konv.ObjVoStr(rs("Ime_3")).Trim
                        .bIme_4 = Konv.ObjVoStr(rs("Ime_4")).Trim
                        .bTekst = ""
                        ' 3 or 4 puts one extra name into bTekst. 34 and 43 join both names with
                        ' two spaces, in the given order. 3/4 only upper-cases both names and
                        ' leaves bTekst empty.
                        If sPodg = "3" Then
                            .bTekst = UCase(.bIme_3)
                        ElseIf sPodg = "4" Then
                            .bTekst = UCase(.bIme_4)
                        ElseIf sPodg = "3/4" Then
                            .bIme_3 = UCase(.bIme_3)
                            .bIme_4 = UCase(.bIme_4)
                        ElseIf sPodg = "34" Then
                            .bTekst = UCase(.bIme_3 & "  " & .bIme_4)
                        ElseIf sPodg = "43" Then
                            .bTekst = UCase(.bIme_4 & "  " & .bIme_3)

                        End If

                        ' Osnovna takes its VAT flag from the row's DanMagCena column, while the
                        ' other price kinds use the tenant flag in StarAPC. Example with ProcOsn
                        ' 18 and a VAT-included price of 118: without VAT is 118 / 1.18 = 100,
                        ' with VAT is 118. If the price excludes VAT, 100 becomes 118.
                        If dKojaCena = KojaCena.Osnovna Then
                            .bCena = Konv.ObjVoDouble(rs("MagCena"))
                            If Konv.ObjVoStr(rs("DanMagCena")) = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.DogCena Then
                            .bCena = Konv.ObjVoDouble(rs("DogCena"))
                            If StarAPC = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.MalCena Then
                            .bCena = Konv.ObjVoDouble(rs("MalCena"))
                            If StarAPC = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.GotCena Then
                            .bCena = Konv.ObjVoDouble(rs("GotCena"))
                            If StarAPC = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.SpeCena Then
                            .bCena = Konv.ObjVoDouble(rs("SpeCena"))
                            If StarAPC = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If

                            '*** 24.02.05 - 022412 - za Kataloska cena
                        ElseIf dKojaCena = KojaCena.Kataloska Then
                            ' The catalogue price is taken from the Cena column with its sign
                            ' removed, and it is used unchanged for both the with-VAT and
                            ' without-VAT values.
                            .bCena = Math.Abs(Math.Round(Konv.ObjVoDouble(rs("Cena")), 2))
                            .bCenaBezDDV = .bCena
                            .bCenaSoDDV = .bCena
                            '***********************************************************************************************


                        End If

                        ' Package price is the VAT-included unit price times ImaKomerc. For
                        ' example, 118 * 6 gives 708.
                        .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)


                        ' Retail and contract prices are always filled, whichever price was chosen
                        ' above. VAT is added unless the tenant flag marks that price as already
                        ' including it.
                        If sKojaCena = "D" Then
                            .bMalCena = Math.Round(Konv.ObjVoDouble(rs("MalCena")), 2)
                        Else
                            .bMalCena = Math.Round(Konv.ObjVoDouble(rs("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                        If KojaDogCena = "D" Then
                            .bDogCena = Math.Round(Konv.ObjVoDouble(rs("DogCena")), 2)
                        Else
                            .bDogCena = Math.Round(Konv.ObjVoDouble(rs("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If


                        ' Same calculation as for the current price, but driven by dKojaCenaSt so
                        ' that an old price can be printed next to the new one.
                        If dKojaCenaSt = KojaCena.Osnovna Then
                            .bStaraCena = Konv.ObjVoDouble(rs("MagCena"))
                            If Konv.ObjVoStr(rs("DanMagCena")) = "D" Then
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")), 2)
                            Else
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MagCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.DogCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs("DogCena"))
                            If stCena = "D" Then
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")), 2)
                            Else
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.MalCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs("MalCena"))
                            If stCena = "D" Then
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")), 2)
                            Else
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.GotCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs("GotCena"))
                            If stCena = "D" Then
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")), 2)
                            Else
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("GotCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If
                        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
                            .bStaraCena = Konv.ObjVoDouble(rs("SpeCena"))
                            If stCena = "D" Then
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")) / (1 + (.bDDVProc / 100)), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")), 2)
                            Else
                                .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")), 2)
                                .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(rs("SpeCena")) * (1 + (.bDDVProc / 100)), 2)
                            End If

                        End If


                        ' Old package price, computed the same way as bCenaPak but from the old
                        ' VAT-included price.
                        .bStaraCenaPak = Math.Round(.bStaraCenaSoDDV * .bImaKomerc, 2)



                        ' KojaCena_B and KojaDogCena_B were read from the same tenant flags as
                        ' sKojaCena and KojaDogCena, so these old values follow the same VAT rule
                        ' as bMalCena and bDogCena.
                        If KojaCena_B = "D" Then
                            .bStaraMalCena = Math.Round(Konv.ObjVoDouble(rs("MalCena")), 2)
                        Else
                            .bStaraMalCena = Math.Round(Konv.ObjVoDouble(rs("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                        If KojaDogCena_B = "D" Then
                            .bStaraDogCena = Math.Round(Konv.ObjVoDouble(rs("DogCena")), 2)
                        Else
                            .bStaraDogCena = Math.Round(Konv.ObjVoDouble(rs("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If


                        ' When prices come from the till, only bCena is replaced, looked up by
                        ' article code. The with-VAT and without-VAT values computed above stay as
                        ' they are.
                        If CeniOdKasa = DaNe.Da Then
                            .bCena = Math.Round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(.bSif_art)), 2)
                        End If

                        ' A non-empty Ispratnica replaces the document reference for the whole
                        ' print job, except when the tenant location is BRCKO. If several rows
                        ' carry one, the last label filled sets it.
                        bIspratnica = Konv.ObjVoStr(rs("Ispratnica"))
                        If bIspratnica.Trim <> "" Then
                            If TekParam.MestoPret.Trim.ToUpper <> "BRCKO" Then
                                BrDokPecVrednost = bIspratnica
                            End If
                        End If

                    End With


                    ' A cancel request from the calling form leaves the whole row loop, not just
                    ' this item. Labels already filled are still printed below.
                    If bVoForm.SakaPrekin = True Then
                        Exit Do
                    End If

                Next
            End If

        Loop
        Finally
            ' Runs on normal end, on cancel and on exceptions thrown while reading.
            rs.Close()
        End Try

        ' Printing starts only when at least one label was filled. An empty document, or a range
        ' with no rows, prints nothing and shows no message.
        If indPE >= 0 Then
            PecatiOpst(1)
        End If

    End Sub

End Class
