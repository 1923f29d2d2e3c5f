' Builds two reports for IzvFin: ProdVrat and BlagIzv. Each turns its string filters into header
' text and a stored-procedure SqlCommand, then hands both to a report viewer object. BlagIzv first
' runs its procedure to read output values (previous balance, order number, DaliDev flag), picks
' the report layout from them, and may attach a totals subreport. When draft printing is enabled,
' BlagIzv registers DraftBlagIzv as the viewer's draft routine. That routine takes the report
' object and a DataSet and prints a fixed-width text version with running totals. DraftBlagIzv
' reads the shared PrikKom value that BlagIzv sets.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports PrnDraft

Partial Public Class IzvFin

#Region "Prodadeno/vrateno po dokumenti"
    ''' <summary>
    ''' Every filter is a string where "" means no filter. An empty filter becomes a DBNull
    ''' parameter and adds nothing to the header text.
    ''' </summary>
    Public Shared Sub ProdVrat(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String _
           , ByVal Komint As String, ByVal wKomerc As String _
           , ByVal BrOd As String, ByVal BrDo As String)

        Dim sdr, sdrTot As SqlCommand
        sdr = New SqlCommand
        sdrTot = New SqlCommand

        Dim Izv As IzvPreglMater

        Dim rName As String = "crProdVrat"
        Dim spName As String = "sp_GrupNaDok"

        Dim NaslovSt As String

        Dim sPom As String
        Dim Greska As Greski

        Dim Headers As String
        Dim Headers2 As String = ""
        Dim Headers3 As String = ""

        Dim sBaza As String
        Dim aOpis As String
        Dim BazaKom As BazaKomint
        Dim BazaObj As BazaKObj

        NaslovSt = "PRODADENO / VRATENO PO DOKUMENTI"

        Headers = ""
        sBaza = ""

        ' The Komint line is added only if the lookup finds an existing record. A failed lookup
        ' leaves Headers empty and raises no error.
        If Komint <> "" Then
            BazaKom = New BazaKomint
            If BazaKom.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                Headers = Komint & " " & BazaKom.ImeKup & vbCrLf
            End If
        End If

        If wKomerc <> "" Then
            BazaObj = New BazaKObj
            ' The object lookup takes both Komint and wKomerc, so the object name is resolved
            ' together with the given Komint.
            If BazaObj.Podigni(Komint, wKomerc, PodigniOpcii.Postoecki, Greska) Then
                Headers += wKomerc & " " & BazaObj.ImeObj & vbCrLf
            End If
        End If

        ' The date line appears only when both dates are given and differ, so one date alone or
        ' two equal dates add nothing. Convert.ToDateTime throws on a string it cannot parse.
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            Headers += "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If

        ' The number range has no trailing line break. BrOd 10 and BrDo 20 give "od 10 do 20", and
        ' either end can appear alone.
        If BrOd <> "" Then
            Headers += "od " & Convert.ToString(BrOd)
        End If

        If BrDo <> "" Then
            Headers += " do " & Convert.ToString(BrDo)
        End If

        With sdr
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = spName
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))
            End If

            If BrOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_DokOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_DokOd", Konv.ObjVoInt(BrOd)))
            End If

            If BrDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_DokDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_DokDo", Konv.ObjVoInt(BrDo)))
            End If

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Komint", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Komint", Konv.ObjVoInt(Komint)))
            End If

            ' These two document codes are fixed and are sent on every call, whatever the other
            ' filters are.
            .Parameters.Add(New SqlParameter("@Sifra_Dok1", Konv.ObjVoInt("68")))
            .Parameters.Add(New SqlParameter("@Sifra_Dok2", Konv.ObjVoInt("69")))

            If wKomerc = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            End If
        End With

        ' Headers2 is passed empty. The command must be posted before Startuvaj. The form is shown
        ' only for output "E" or "G".
        Izv = New IzvPreglMater(rName, spName, NaslovSt, Headers, Headers2)
        Izv.Text = NaslovSt
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(sdr)
        Izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If


    End Sub

#End Region


#Region "Blagajnicki Izvestaj"
    ''' <summary>
    ''' SifNal is required. DatNal must parse as a date because it is converted without a check.
    ''' Empty strings for the other filters become DBNull or are left out.
    ''' </summary>
    Public Shared Sub BlagIzv(ByVal EkranPrinter As String, ByVal SifNal As String, ByVal DatNal As String _
    , ByVal PrikKomint As WTrgP.DaNe _
    , ByVal BrNalog As String _
    , ByVal OrgEd As String, ByVal PoOrgEd As WTrgP.DaNe _
    , ByVal Kto As String, ByVal TipBlag As String _
    , ByVal PodrPoID As WTrgP.DaNe)

        Dim sdr, sdrTot As SqlCommand
        sdr = New SqlCommand
        sdrTot = New SqlCommand

        Dim TblName As String = "BlagIzv"
        Dim Izv As IzvPreglFin

        Dim rName As String = "crBlagIzv"
        Dim spName As String = "sp_Blagajnicki_Izv"

        Dim NaslovSt As String
        Dim Headers As String
        Dim Headers2 As String = ""
        Dim Headers3 As String = ""

        Dim sBaza As String
        Dim aOpis As String
        Dim BazaNal As BazaTipNal
        Dim BazaKom As BazaKomint
        Dim BazaObj As BazaKObj
        Dim Greska As Greski
        Dim PredSost As Decimal
        Dim BrojNal As String
        Dim PodrKax As String
        Dim Podred As String
        Dim DaliDev As String
        Dim DaliRasprLik As String

        DaliDev = "N"
        DaliRasprLik = "N"

        NaslovSt = UCase(resOpisi.GetStrRob("rt-blagizv"))

        Headers = ""
        sBaza = ""
        aOpis = ""
        PredSost = 0

        BrojNal = ""
        Podred = ""

        ' Without SifNal a message is shown and the method returns before any database work.
        If SifNal = "" Then
            Msg.Por("VnSifNal")
            Exit Sub
        End If

        ' PrikKom is shared with DraftBlagIzv, which prints names only when it is "D". This method
        ' only ever sets it to "N", so Da leaves its current value in place.
        If PrikKomint = DaNe.Ne Then PrikKom = "N"

        ' DaliRasprLik goes to Izv.BlagIzv. Setting PoOrgEd to Da also rules out the crBlagIzvR
        ' layout chosen below.
        If PoOrgEd = DaNe.Da Then DaliRasprLik = "D"

        ' Podred is sent as @Podred only when PodrPoID is Da.
        If PodrPoID = DaNe.Da Then Podred = "I"

        BazaNal = New BazaTipNal
        If BazaNal.Podigni(SifNal, PodigniOpcii.Postoecki, Greska) Then
            Headers = SifNal & " " & BazaNal.ImeNal & vbCrLf
        End If

        ' If the order lookup failed, the header holds only the converted date.
        If DatNal <> "" Then
            Headers += Konv.DateTimeVoDat(DatNal)
        End If

        If TipBlag.Trim <> "" Then
            aOpis = "Tip: " & TipBlag
        End If

        With sdr
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = spName
            .Parameters.Clear()
            If SifNal <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(SifNal)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            End If

            If BrNalog <> "" Then
                .Parameters.Add(New SqlParameter("@Br_Nal_Prik", Konv.ObjVoInt(BrNalog)))
            Else
                .Parameters.Add(New SqlParameter("@Br_Nal_Prik", DBNull.Value))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto_Anal", Kto))
            End If

            ' This conversion is unconditional, so an empty or malformed DatNal throws before the
            ' procedure runs. The totals command repeats the same conversion.
            .Parameters.Add(New SqlParameter("@Datum_Nal", Convert.ToDateTime(DatNal)))

            ' @TipBlag and @Podred are left out entirely when empty, unlike the other filters,
            ' which are sent as DBNull.
            If TipBlag.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@TipBlag", TipBlag))
            End If

            If Podred <> "" Then .Parameters.Add(New SqlParameter("@Podred", Podred))

            ' Three output parameters are read back after execution: previous balance (decimal,
            ' scale 4), order number, and the one-character DaliDev flag.
            .Parameters.Add(New SqlParameter("@Preth_Sost", SqlDbType.Decimal))
            .Parameters("@Preth_Sost").Value = DBNull.Value
            .Parameters("@Preth_Sost").Scale = 4
            .Parameters("@Preth_Sost").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Broj_Nalog", SqlDbType.Int))
            .Parameters("@Broj_Nalog").Value = 0
            .Parameters("@Broj_Nalog").Scale = 0
            .Parameters("@Broj_Nalog").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@DaliDev", SqlDbType.Char, 1))
            .Parameters("@DaliDev").Value = ""
            .Parameters("@DaliDev").Direction = ParameterDirection.Output

            ' The procedure runs here only to fill the outputs before the report is built. The
            ' same command object, parameters included, is then posted to the viewer.
            ' ExecuteNonQuery needs cn to be open already.
            .ExecuteNonQuery()
            ' A NULL previous balance is treated as 0.
            If .Parameters("@Preth_Sost").Value Is Convert.DBNull Then
                PredSost = 0
            Else
                PredSost = Convert.ToDecimal(.Parameters("@Preth_Sost").Value)
            End If
            BrojNal = Konv.ObjVoStr(.Parameters("@Broj_Nalog").Value)
            DaliDev = Konv.ObjVoStr(.Parameters("@DaliDev").Value)

        End With

        ' DaliDev "D" selects crBlagIzvDev. Otherwise crBlagIzvR is used only when
        ' TekParam.DaliAvic is "D" and PoOrgEd is Ne; every other case keeps crBlagIzv.
        If DaliDev = "D" Then
            rName = "crBlagIzvDev"
        Else
            If TekParam.DaliAvic = "D" AndAlso PoOrgEd = DaNe.Ne Then
                rName = "crBlagIzvR"
            End If
        End If

        Izv = New IzvPreglFin(rName, spName, NaslovSt, Headers, aOpis)
        ' Draft printing is offered only when the draft_blagizv parameter is "D" and the DaliDev
        ' layout is not in use.
        If TekParam.ZemiStr("draft_blagizv") = "D" AndAlso DaliDev <> "D" Then
            Izv.DraftDali = True
            Izv.RutinaPecatiDraft = AddressOf DraftBlagIzv
        End If
        Izv.Text = NaslovSt
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(sdr)
        ' The output values and the PrikKom and DaliRasprLik flags are passed to the viewer, after
        ' the command has been posted.
        Izv.BlagIzv(PredSost, SifNal, BrojNal, DatNal, PrikKom, DaliRasprLik)

        ' The totals command uses the same filters as the main one except @Br_Nal_Prik and
        ' @Podred. No CommandTimeout is set, so the SqlCommand default applies.
        If DaliDev = "D" Then
            With sdrTot
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Blagajnicki_Izv_Sum"
                .Parameters.Clear()
                If SifNal <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(SifNal)))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                End If

                If OrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
                End If

                If Kto = "" Then
                    .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto_Anal", Kto))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Nal", Convert.ToDateTime(DatNal)))

                If TipBlag.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@TipBlag", TipBlag))
                End If
            End With

            Izv.PostSubReport(sdrTot, "sp_Blagajnicki_Izv_Sum")
        End If

        ' Startuvaj runs only after the optional subreport is posted, so the subreport is in place
        ' before the report starts.
        Izv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If

    End Sub


    ''' <summary>
    ''' Prints a plain-text version of the BlagIzv report from the first table of dsTek. The layout
    ''' is a fixed width of 136 characters: header, column titles, one line per entry, totals block
    ''' and signature lines.
    ''' </summary>
    Private Shared Sub DraftBlagIzv(ByVal KojIzv As IzvPreglOpst, ByVal dsTek As DataSet)
        Dim Izv As IzvPreglFin
        Dim adresa, drlinija As String
        Dim Line As String
        Dim dt As DataTable
        Dim Redni As Integer = 0
        Dim Datum As String
        Dim Naslov As String
        Dim Opis As String
        Dim VkDolzi, VkPobaruva, SoDolzi, SoPobaruva, preth As Decimal
        Dim kom As String
        Dim brdok As String
        Dim Orgdel As String
        Dim OrgEd As Decimal
        Dim Rd As DataRow
        Dim Br As Integer
        Dim i As Integer
        Dim NASiPOD As String
        Dim primanja, novosaldo As Decimal

        Dim RazF As Short
        Dim SmetkaPrn As String = Zemi.SmetkaPrn

        ' The two Zemi settings are converted to Int16 and passed with SmetkaPrn to
        ' PostaviPrinter.
        RazF = Konv.TxtVoInt16(Zemi.DraftFaktVis)
        Dim PrvoStr As Short = Konv.TxtVoInt16(Zemi.DraftFaktSir)

        Dim dd As New PrnDraft.DraftPrnClass()
        Naslov = TekParam.ImePret
        adresa = TekParam.AdresaPret
        ' CType throws if KojIzv is not an IzvPreglFin. The cast is needed to read sSifNal, sBrNal
        ' and sDatNal for the title line.
        Izv = CType(KojIzv, IzvPreglFin)

        Line = ""
        dd.PostaviPrinter(SmetkaPrn, RazF, PrvoStr)
        dd.PostaviFont("Elt")

        If Naslov.Trim <> "" Then dd.PecatiRed(4, Naslov)
        dd.SkokniRed()
        If adresa.Trim <> "" Then dd.PecatiRed(4, adresa)

        dd.PecatiRed(0, "-".PadLeft(136, "-"c))
        dd.SkokniRed()
        dd.SkokniRed()
        dd.PostaviNeDraftFont(TekProm.fontTek, 12)
        ' The title line is the report title, then "br.<order code>/<order number>", then the
        ' order date as dd/MM/yyyy.
        Line = KojIzv.sNslRep & "   br." & Izv.sSifNal & "/" & Izv.sBrNal & "  od " & Format(Convert.ToDateTime(Izv.sDatNal), "dd/MM/yyyy")
        dd.PecatiRed(20, Line)
        dd.PostaviFont("Normal")
        dd.SkokniRed()
        dd.SkokniRed()

        dd.PecatiRed(0, KojIzv.sKomentar)

        dd.PecatiRed(0, KojIzv.sAvtor)
        dd.SkokniRed()

        dd.PostaviFont("Condensed")

        ' The column widths are 6, 12, 40, 7, 14 and 14, then konto, org. unit and komintent. The
        ' detail line below uses the same widths so values sit under these titles.
        drlinija = "Reden".PadRight(6) & "Datum".PadRight(12) _
                     & "Opis".PadRight(40) & "Broj na".PadLeft(7) _
                     & "Vlez".PadLeft(14) & "Izlez".PadLeft(14) _
                     & "  Konto".PadRight(10) & " Org." & " Komintent".PadRight(21)

        NASiPOD = "broj".PadRight(6) & " ".PadRight(12) _
                     & " ".PadLeft(40) & "dokum.".PadLeft(7) _
                     & " ".PadLeft(14) & " ".PadLeft(14) _
                     & " ".PadRight(10) & "  ed." & " ".PadRight(22)

        dd.PecatiRed(0, "-".PadLeft(136, "-"c))
        dd.PecatiRed(0, drlinija)
        dd.PecatiRed(0, NASiPOD)
        dd.PecatiRed(0, "-".PadLeft(136, "-"c))

        dt = dsTek.Tables(0)


        Br = dt.Rows.Count
        For i = 0 To Br - 1
            Rd = dt.Rows(i)

            With Rd
                ' Only rows without PrethSost count as entries and get a running number. Rows that
                ' carry PrethSost are not printed, but they still add to all three sums.
                If .Item("PrethSost") Is DBNull.Value Then
                    Redni += 1
                End If
                VkDolzi = Konv.ObjVoDec(.Item("Dolzi"))
                VkPobaruva = Konv.ObjVoDec(.Item("Pobaruva"))


                Datum = Format(Konv.ObjVoDate(.Item("Dod_Datum")), "dd/MM/yyyy")
                Opis = Konv.ObjVoStr(.Item("Opis")).Trim & "  " & Konv.ObjVoStr(.Item("Opis2")).Trim

                brdok = Konv.ObjVoStr(.Item("Broj_dok"))
                kom = Konv.ObjVoStr(.Item("Kto_Anal"))

                OrgEd = Konv.ObjVoDec(.Item("Sifra_Oe"))

                ' With PrikKom "D" the last column shows Lice, or ImeKup when Lice is blank;
                ' otherwise it is blank.
                If PrikKom = "D" Then
                    If Konv.ObjVoStr(.Item("Lice")).Trim <> "" Then
                        Orgdel = Konv.ObjVoStr(.Item("Lice")).Trim
                    Else
                        Orgdel = Konv.ObjVoStr(.Item("ImeKup")).Trim
                    End If

                Else
                    Orgdel = " "
                End If

                ' The running sums start at the Decimal default of 0 and cover every row in the
                ' table.
                SoDolzi = SoDolzi + VkDolzi
                SoPobaruva = SoPobaruva + VkPobaruva
                preth = preth + Konv.ObjVoDec(.Item("PrethSost"))
            End With

            If Rd.Item("PrethSost") Is DBNull.Value Then
                ' Opis is padded then cut to exactly 40 characters, and Orgdel is padded to 25
                ' then cut to 21, so long text cannot shift the columns.
                Line = Format(Redni, "#0").PadRight(6) _
                 & Datum.PadRight(12) & Mid(Opis.PadRight(40), 1, 40) & brdok.PadLeft(7) _
                 & Format(VkDolzi, "#,###,###0.00").PadLeft(14) & Format(VkPobaruva, "#,###,###0.00").PadLeft(14) & " " _
                 & kom.PadLeft(10) & Format(OrgEd, "##0").PadLeft(4) _
                 & " " & Mid(Orgdel.PadRight(25), 1, 21)

                dd.PecatiRed(0, Line)

            End If

        Next
        dd.PecatiRed(0, "-".PadLeft(136, "-"c))
        ' The labels are padded to 65 characters, which equals 6+12+40+7. This puts the sums
        ' directly under the Vlez and Izlez columns.
        Line = "                    Vkupno".PadRight(65) & Format(SoDolzi, "#,###,###0.00").PadLeft(14) _
            & Format(SoPobaruva, "#,###,###0.00").PadLeft(14)
        dd.PecatiRed(0, Line)

        Line = "                    Prethodno saldo".PadRight(65) & Format(preth, "#,###,###0.00").PadLeft(14)
        dd.PecatiRed(0, Line)
        ' Example: previous balance 1,000.00, receipts 500.00 and payments 300.00 give total
        ' receipts of 1,500.00 and a new balance of 1,200.00.
        primanja = SoDolzi + preth
        Line = "                    Vkupno primanja".PadRight(65) & Format(primanja, "#,###,###0.00").PadLeft(14)
        dd.PecatiRed(0, Line)

        Line = "                    Se odbivaat isplati".PadRight(65) & Format(SoPobaruva, "#,###,###0.00").PadLeft(14)
        dd.PecatiRed(0, Line)

        dd.PecatiRed(30, "-".PadLeft(72, "-"c))
        novosaldo = primanja - SoPobaruva

        Line = "                    Novo saldo".PadRight(65) & Format(novosaldo, "#,###,###0.00").PadLeft(14)
        dd.PecatiRed(0, Line)

        dd.SkokniRed()
        dd.SkokniRed()
        dd.SkokniRed()
        dd.SkokniRed()
        dd.SkokniRed()
        dd.SkokniRed()
        ' These two signature lines are printed after six blank lines, at the end of the draft.
        dd.PecatiRed(10, "___________________                                          ___________________")
        dd.PecatiRed(10, "     BLAGAJNIK                                                   KONTROLIRAL")

        dd.ZavrsiPrinter(0, "")

        ' DoEvents lets the UI process pending messages once printing has finished.
        Application.DoEvents()
    End Sub
#End Region


End Class
