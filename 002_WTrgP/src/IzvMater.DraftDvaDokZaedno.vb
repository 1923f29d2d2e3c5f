' Prints one document's item lines as a text printout and prepares a periodic report for a single
' organisational unit. DraftDvaDokZaedno runs a caller-named stored procedure twice on one
' command: first to read header values from output parameters, then to read item rows. It buffers
' the rows, sums two value totals, looks up display names, and writes header, paged table, totals
' and signature lines through one PrnDraft printer object. PerIzvMag checks its input, builds
' caption text and an unexecuted command for sp_IzvZaMag, and hands both to an IzvPreglMater form.
Imports PrnDraft
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Nothing is returned, and database or printer exceptions reach the caller. The second key set
    ''' sends the same unit and number, but passes the document type through ParNaDok instead of
    ''' ObjVoInt.
    ''' </summary>
    Private Shared Sub DraftDvaDokZaedno(ByVal sImeProc As String, ByVal SifOrgEd As String, ByVal SifDok As String, ByVal BrDok As String)
        Dim AdresaPret As String
        Dim cmd As New SqlCommand
        Dim pDatDok As String
        Dim test As PrnDraft.DraftPrn = New PrnDraft.DraftPrnClass
        Dim Draft15 As String
        Dim draft As String
        Dim ImePret As String
        Dim i As Integer
        Dim TrgImePret As String = ""
        Dim MagOE As String = ""
        Dim sImeOE As String = ""
        Dim TrgImeSoprRFZ As String = ""
        Dim MestoPret As String
        Dim TipDok As BazaTipDok
        Dim OrgEd As BazaOrgEd
        Dim Tabela() As StavkiDvaDok = New StavkiDvaDok() {}
        Dim ImeDok As String = ""
        Dim pSifObj As String
        Dim pOpis As String
        Dim gr As Greski
        Dim kol As Integer
        Dim pCena As String
        Dim pEdMera As String
        Dim pSifKup As String
        Dim pPrimac As String
        Dim pImeArt As String
        Dim pKol1, pKol2 As String
        Dim NazKolic1, NazKolic2 As String
        Dim Stav As String
        Dim SmetkaPrinter As String = Zemi.SmetkaPrn

        ImePret = TekParam.ImePret
        AdresaPret = TekParam.AdresaPret
        MestoPret = TekParam.MestoPret
        Stav = ""

        Dim pSifArt As String
        Dim DrPom As SqlDataReader
        Dim testbroj As Integer = 1

        pSifArt = ""
        pImeArt = ""
        pEdMera = ""
        pKol1 = ""
        pKol2 = ""
        pDatDok = ""
        pPrimac = ""
        pSifKup = ""
        pOpis = ""

        Draft15 = Zemi.Draft15

        ' Table sections use the "Condensed" font unless Zemi.Draft15 is exactly "D", which
        ' selects "Cond15".
        draft = "Condensed"
        If Draft15 = "D" Then
            draft = "Cond15"
        End If

        If TekParam.ImePret = "" Then ImePret = Zemi.ImePret
        If TekParam.AdresaPret = "" Then AdresaPret = Zemi.AdresaPret
        If TekParam.MestoPret = "" Then MestoPret = Zemi.MestoPret

        OrgEd = New BazaOrgEd
        If OrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, gr) Then
            MagOE = SifOrgEd + " " + OrgEd.ImeOE
        End If

        TipDok = New BazaTipDok

        Dim IznosResegm1 As Decimal
        Dim IznosResegm2 As Decimal
        Dim OrgEdPrimac As BazaOrgEd
        Dim Kupuvac As BazaKomint

        ' For unit 5, type 20 and number 137 this gives the type name followed by "  5-20/137". If
        ' the type cannot be loaded, ImeDok stays empty.
        If TipDok.Podigni(SifDok, PodigniOpcii.Postoecki, gr) Then
            ImeDok = TipDok.ImeDok + "  " + SifOrgEd + _
               "-" + SifDok + "/" + BrDok
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", ObjVoInt(SifDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", ObjVoInt(BrDok)))

            .Parameters.Add(New SqlParameter("@Sifra_OE2", ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok2", ParNaDok(SifDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok2", ObjVoInt(BrDok)))

            .Parameters.Add(New SqlParameter("@DaliShift", "D"))

            ' The output parameters get only a type, a size and a placeholder value; the procedure
            ' fills them. The sizes 15, 50 and 30 cap the text it can return.
            .Parameters.Add(New SqlParameter("@Sifra_PRIM", SqlDbType.Int))
            .Parameters("@Sifra_PRIM").Value = DBNull.Value
            .Parameters("@Sifra_PRIM").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Sifra_Kup", SqlDbType.VarChar))
            .Parameters("@Sifra_Kup").Size = 15
            .Parameters("@Sifra_Kup").Value = ""
            .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Datum_Dok", SqlDbType.DateTime))
            .Parameters("@Datum_Dok").Value = Date.Today
            .Parameters("@Datum_Dok").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Opis", SqlDbType.VarChar))
            .Parameters("@Opis").Size = 50
            .Parameters("@Opis").Value = ""
            .Parameters("@Opis").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Sifra_Obj", SqlDbType.Int))
            .Parameters("@Sifra_Obj").Value = DBNull.Value
            .Parameters("@Sifra_Obj").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@ImeObj", SqlDbType.VarChar))
            .Parameters("@ImeObj").Size = 30
            .Parameters("@ImeObj").Value = ""
            .Parameters("@ImeObj").Direction = ParameterDirection.Output

            ' Output parameters are read from this non-query run, before the same command is
            ' executed again as a reader at the end of the block.
            .ExecuteNonQuery()

            If .Parameters("@Sifra_PRIM").Value Is DBNull.Value Then
                pPrimac = ""
            Else
                pPrimac = ObjVoStr(.Parameters("@Sifra_PRIM").Value)

            End If

            If .Parameters("@Sifra_Kup").Value Is DBNull.Value Then
                pSifKup = ""
            Else
                pSifKup = ObjVoStr(.Parameters("@Sifra_Kup").Value)

            End If

            If .Parameters("@Datum_Dok").Value Is DBNull.Value Then
                pDatDok = ""
            Else
                pDatDok = DateTimeVoDat(ObjVoStr(.Parameters("@Datum_Dok").Value))
            End If

            If .Parameters("@Opis").Value Is DBNull.Value Then
                pOpis = ""
            Else
                pOpis = ObjVoStr(.Parameters("@Opis").Value)
            End If

            pSifObj = ObjVoStr(.Parameters("@Sifra_Obj").Value)

            ' The object name is appended only when the object code is not blank.
            If pSifObj.Trim <> "" Then
                pSifObj = pSifObj + "  " + ObjVoStr(.Parameters("@ImeObj").Value)
            End If

            DrPom = .ExecuteReader()

        End With

        ' Tabela grows by one slot per row, so i ends at the last index. With no rows it stays the
        ' zero-length array from its declaration. Both quantities are stored as absolute values
        ' but the price is not. For example, Kolic -3, Kolic2 2 and DokCena 10 add 30 to the first
        ' total and 20 to the second.
        i = -1
        While DrPom.Read
            i = i + 1

            ReDim Preserve Tabela(i)
            With Tabela(i)

                .SifArt = ObjVoStr(DrPom("Sifra_Art"))
                .ImeArt = ObjVoStr(DrPom("ImeArt"))
                .EdMera = ObjVoStr(DrPom("EdMera"))
                .Kolic = Math.Abs(ObjVoDec(DrPom("Kolic")))
                .Kolic2 = Math.Abs(ObjVoDec(DrPom("Kolic2")))
                .DokCena = ObjVoDec(DrPom("DokCena"))

                IznosResegm1 = IznosResegm1 + (.Kolic * .DokCena)
                IznosResegm2 = IznosResegm2 + (.Kolic2 * .DokCena)

            End With
        End While
        ' The reader is closed here, before the later lookups and printing.
        DrPom.Close()

        If pPrimac.Trim <> "" Then
            OrgEdPrimac = New BazaOrgEd
            If OrgEdPrimac.Podigni(pPrimac, PodigniOpcii.Postoecki, gr) Then
                TrgImePret = pPrimac + " " + OrgEdPrimac.ImeOE
            End If
        End If

        sImeOE = "Datum: " + pDatDok

        If pSifKup.Trim <> "" Then
            Kupuvac = New BazaKomint
            If Kupuvac.Podigni(pSifKup, PodigniOpcii.Postoecki, gr) Then
                TrgImeSoprRFZ = pSifKup + " " + Kupuvac.ImeKup
            End If
        End If

        NazKolic1 = ""
        NazKolic2 = ""
        ' MaskDGen fills the two quantity column headings through ByRef arguments, chosen by
        ' document type.
        MaskDGen.NaslovKolicDvaDokOdredi(SifDok, NazKolic1, NazKolic2)

        ' Page height and width come from the Zemi draft settings, converted to Int16.
        test.PostaviPrinter(SmetkaPrinter, Konv.TxtVoInt16(Zemi.DraftFaktVis), Konv.TxtVoInt16(Zemi.DraftFaktSir))
        test.PostaviNeDraftFont(TekProm.fontTek, 16)

        If ImePret.Trim <> "" Then
            test.PecatiRed(4, ImePret)
        End If
        test.PostaviFont("Zdebeleni")
        test.SkokniRed()
        If AdresaPret.Trim <> "" Then
            test.PecatiRed(4, AdresaPret)
        End If
        If MestoPret.Trim <> "" Then
            test.PecatiRed(4, MestoPret)
        End If

        test.PostaviFont(draft)

        ' The 136-dash rule frames the condensed sections.
        test.PecatiRed(0, "-".PadLeft(136, "-"c))

        test.SkokniRed()
        test.SkokniRed()

        test.PostaviNeDraftFont(TekProm.fontTek, 12)

        test.PecatiRed(50, ImeDok)

        test.SkokniRed()

        test.PostaviFont("Normal")

        test.PecatiRed(5, pOpis)
        test.PecatiRed(5, TrgImePret)
        test.PecatiRed(5, MagOE)
        test.PecatiRed(5, sImeOE)

        test.SkokniRed()

        test.PecatiRed(5, TrgImeSoprRFZ)
        If pSifObj.Trim <> "" Then
            test.PecatiRed(5, pSifObj)
        End If

        test.SkokniRed()

        test.PostaviFont(draft)
        test.PecatiRed(0, "-".PadLeft(136, "-"c))

        ' The column widths 45, 10, 13, 14 and 14 make 96 characters. Each item row at 297 is also
        ' 96 characters (45+1+7+15+14+14), so headings sit over their values.
        Stav = "Artikl".PadRight(45) + _
                "  E.M.    " + _
                NazKolic1.PadLeft(13) + _
                NazKolic2.PadLeft(14) + _
                "Cena".PadLeft(14)
        test.PecatiRed(0, Stav)

        test.PecatiRed(0, "-".PadLeft(136, "-"c))

        ' With an empty Tabela, UBound is -1 and the loop body never runs.
        For i = 0 To UBound(Tabela)

            pSifArt = Tabela(i).SifArt
            pImeArt = Tabela(i).ImeArt
            pEdMera = Tabela(i).EdMera
            ' Two decimals with digit grouping, so 1234.5 prints as "1,234.50".
            pCena = Format(Tabela(i).DokCena, "###,###0.00")

            pKol1 = Format(Tabela(i).Kolic, "###,###0.00")
            pKol2 = Format(Tabela(i).Kolic2, "###,###0.00")

            ' kol counts rows on the current page. The 43rd row closes the page with a rule and
            ' starts a new one. The new page repeats the title and column header, then prints that
            ' row as row 1.
            kol = kol + 1

            If kol > 42 Then
                kol = 1
                test.PecatiRed(0, "-".PadLeft(136, "-"c))
                test.NovaStrana()
                testbroj = testbroj + 1

                test.PostaviNeDraftFont(TekProm.fontTek, 12)

                test.PecatiRed(50, ImeDok)
                test.SkokniRed()
                test.SkokniRed()
                test.SkokniRed()
                test.PostaviFont(draft)

                test.PecatiRed(0, "-".PadLeft(136, "-"c))
                test.PecatiRed(0, Stav)
                test.PecatiRed(0, "-".PadLeft(136, "-"c))
            End If

            test.PecatiRed(0, _
            (pSifArt + " " + pImeArt).PadRight(45) + " " + _
            pEdMera.PadRight(7) + _
            pKol1.PadLeft(15) + _
            pKol2.PadLeft(14) + _
            pCena.PadLeft(14))

        Next

        test.PecatiRed(0, "-".PadLeft(136, "-"c))

        ' The 33 spaces plus the 20-character label fill the 53 columns of article and unit. The
        ' totals therefore fall under the two quantity columns and the price column. The third
        ' figure is the difference, for example 30 - 20 printing as 10.00.
        test.PecatiRed(0, _
        Space(33) + _
        "Vkupno (vrednosno)".PadRight(20) + _
        Format(IznosResegm1, "###,###,###,###0.00").PadLeft(15) + _
        Format(IznosResegm2, "###,###,###,###0.00").PadLeft(14) + _
        Format(IznosResegm1 - IznosResegm2, "###,###,###,###0.00").PadLeft(14))

        test.SkokniRed()
        test.SkokniRed()
        test.SkokniRed()
        test.SkokniRed()
        test.SkokniRed()
        test.SkokniRed()

        test.PecatiRed(10, _
        "___________________                                          ___________________")
        test.PecatiRed(10, _
        "       PRIMIL                                                       PREDAL")

        ' DoEvents after finishing the print job lets the UI process pending messages.
        test.ZavrsiPrinter(0, "")
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds, without executing, a stored procedure command for one unit and date range, and
    ''' configures an IzvPreglMater report with it. An empty unit code shows the "VnDatOrgEd"
    ''' message and returns before anything is built.
    ''' </summary>
    Public Shared Sub PerIzvMag(ByVal EkranPrinter As String, _
                                      ByVal SifOrgEd As String, _
                                      ByVal DatDokOd As String, _
                                      ByVal DatDokDo As String, _
                                      ByVal PrikPrSost As DaNe)
        Dim cmd, cmd1 As New SqlCommand
        Dim rutSema As String = "crPerIzvMag"
        Dim rutProc As String = "sp_IzvZaMag"
        Dim Naslov As String = "PERIODI^EN IZVE[TAJ ZA MAGACIN"
        Dim Filter As String = ""
        Dim SubFilter As String = ""
        Dim IzvPreg As IzvPreglMater
        Dim SoPocSost As String
        Dim OrgEd As BazaOrgEd
        Dim gr As Greski

        SoPocSost = "N"
        If SifOrgEd = "" Then
            Por("VnDatOrgEd")
            Exit Sub
        End If

        ' The "D"/"N" flag is sent as @SoPocSost and is also passed to IzvPreg.PerIzvMag.
        If PrikPrSost = DaNe.Da Then
            SoPocSost = "D"
        End If

        OrgEd = New BazaOrgEd
        ' Filter is the caption line for the unit and stays empty if the unit cannot be loaded.
        If OrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, gr) Then
            Filter = Filter + SifOrgEd + " " + OrgEd.ImeOE + vbCrLf
        End If
        ' With equal dates the caption is "dok. od X" with one line break. With different dates it
        ' becomes "dok. od X do Y" with two breaks. DatDokOd is formatted even when only DatDokDo
        ' was given.
        If DatDokOd <> "" Or DatDokDo <> "" Then
            SubFilter = "dok. od " + DateTimeVoDat(DatDokOd)
            If DatDokOd <> DatDokDo Then
                SubFilter = SubFilter + " do " + DateTimeVoDat(DatDokDo) + vbCrLf
            End If
            SubFilter = SubFilter + vbCrLf
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = rutProc

            .Parameters.Clear()
            ' The unit code must parse as an integer and each given date as a date. Convert.ToInt32
            ' and Convert.ToDateTime throw on a malformed string; an empty date is sent as DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Datum_Od", If(DatDokOd <> "", CObj(Convert.ToDateTime(DatDokOd)), DBNull.Value)))
            .Parameters.Add(New SqlParameter("@Datum_Do", If(DatDokDo <> "", CObj(Convert.ToDateTime(DatDokDo)), DBNull.Value)))
            .Parameters.Add(New SqlParameter("@SoPocSost", SoPocSost))
        End With

        IzvPreg = New IzvPreglMater(rutSema, rutProc, Naslov, Filter, SubFilter)
        ' Draft printing through DraftPerIzvMag is enabled only when the "draft_izvdist" parameter
        ' equals "D".
        If TekParam.ZemiStr("draft_izvdist") = "D" Then
            IzvPreg.DraftDali = True
            IzvPreg.RutinaPecatiDraft = AddressOf DraftPerIzvMag
        End If
        IzvPreg.Text = Naslov
        IzvPreg.OutPutNa = EkranPrinter
        ' The command is handed to the form here. The form is configured first and Startuvaj is
        ' called last.
        IzvPreg.PostTekRep(cmd)
        IzvPreg.PerIzvMag(SoPocSost)

        IzvPreg.Startuvaj()

        ' The form is shown only for output "E" or "G". For other values, Startuvaj runs without
        ' showing it.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPreg.Show()
        End If

    End Sub

End Class
