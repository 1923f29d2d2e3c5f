' Four shared routines set up report windows for summary documents and for promotional actions.
' Each routine turns its filter arguments into two header texts, ImeParam and OE_Naz. For each
' entered code it looks up a display name through a Baza object's Podigni and appends the name
' only when that lookup succeeds. It then points one SqlCommand at a stored procedure on the
' shared connection cn, with the large timeout and the filters as parameters, sending DBNull for
' most blank filters. The command goes to an IzvPreglMater window with the report name, procedure
' name, title and header texts, and the window is started and shown only for output mode "E" or
' "G". Only the control report runs its procedure here, to read totals from output parameters
' before the window is built.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' KojIzv picks the variant. "D" gives a document listing, "Z" the summary listing whose title,
    ''' orientation and numbering can change, and "T" a waybill with its own report layout; any
    ''' other value keeps the defaults. ImeParam gathers period, carrier, destination, order and
    ''' traveller, while OE_Naz gathers unit, document type, number range, city and client.
    ''' </summary>
    Public Shared Sub PregZbDokr(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date, ByVal Broj_Od As String, ByVal Broj_Do As String, ByVal Sifra_Dok As String, ByVal Sifra_Prev As String, ByVal Markiran As String, _
            ByVal KojIzv As String, ByVal Stavki As DaNe, ByVal Potpis As DaNe, _
            ByVal SifNal As String, ByVal BrNal As String, ByVal Grad As String, ByVal Podr As Podreduvanje, ByVal Pat As String, ByVal Komint As String, _
            ByVal PrikKDrugo1 As DaNe, _
            ByVal Naslov As String, ByVal Prevoznik As String, ByVal Destin As String, ByVal SlTekst As String, Optional ByVal IsporakaBr As String = "")

        Dim cm As New System.Data.SqlClient.SqlCommand, IzvWin As IzvPreglMater
        Dim ImeRpt As String = "crPreglZbDokr"
        Dim ImeSPBase As String
        Dim ImeIzv As String = "PREGLED PO ZBIRNI FAKTURI", ImeParam As String = ""
        Dim OE_Naz As String = ""
        ' Defaults are portrait "P", row numbering "D", no detail documents (SoDokr Ne) and "N"
        ' for the extra column flag; the branches below only switch them.
        Dim SoDokr As DaNe = DaNe.Ne, Orientacija As String = "P", Red_Br As String = "D", ZemiOE As String, KoeDrugo1 As String = "N"
        ImeSPBase = "sp_Pregl_ZbDok"
        Dim Grupno As String
        Dim PrikazTeza As String
        Dim Naziv1 As String
        ' PrikazTeza "D" later overrides the detail flag given to the window, Grupno goes
        ' unchanged to GrpBy, and a non-blank Naziv1 replaces the default "Z" title.
        PrikazTeza = TekParam.ZemiStr("PrikTez_ZbDokr").Trim
        Grupno = TekParam.ZemiStr("GrpPoGrad_ZbDokr").Trim
        Naziv1 = TekParam.ZemiStr("Naslov_ZbDokr").Trim

        ' For "Z" the stored title beats the default, and a non-empty Naslov beats both because it
        ' is assigned last.
        If KojIzv = "D" Then
            ImeIzv = "PREGLED NA DOKUMENTI"
        ElseIf KojIzv = "Z" Then
            If Naziv1 <> "" Then ImeIzv = Naziv1
            If Naslov <> "" Then ImeIzv = Naslov
            ' With the signature option the "Z" report becomes landscape ("L"); without item lines
            ' Red_Br becomes "N".
            If Potpis = DaNe.Da Then Orientacija = "L"
            If Stavki = DaNe.Ne Then Red_Br = "N"
        ElseIf KojIzv = "T" Then
            ImeRpt = "crPreglZbDokrT"
            ' The waybill title carries only the end date; Datum_Od appears only in the period
            ' line built below.
            ImeIzv = "TOVAREN LIST za den: " + Konv.DateTimeVoDat(Datum_Do.ToString)
        End If

        ' Maps the sort choice to the one-letter code passed to PreglZbDokr: city "G", traveller
        ' "P", anything else "X".
        If Podr = Podreduvanje.PoGrad Then
            ZemiOE = "G"
        ElseIf Podr = Podreduvanje.PoPatnik Then
            ZemiOE = "P"
        Else
            ZemiOE = "X"
        End If

        If PrikKDrugo1 = DaNe.Da Then
            KoeDrugo1 = "D"
        End If

        ImeParam = "Period od " + Konv.DateTimeVoDat(Datum_Od.ToString) + " do " + Konv.DateTimeVoDat(Datum_Do.ToString)
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim boz As Greski
        Dim BazaOrg As BazaOrgEd
        Dim BazaPrev As BazaPrevoznik
        Dim BazaPat As BazaPatnici
        Dim BazaGrad As BazaGrad
        Dim BazaKup As BazaKomint

        ' Lookups use PodigniOpcii.Postoecki and add text only when Podigni returns True; an
        ' unknown code is left out of the header but is still sent as a filter below.
        If OrgEd <> "" Then
            BazaOrg = New BazaOrgEd
            If BazaOrg.Podigni(OrgEd, PodigniOpcii.Postoecki, boz) Then
                OE_Naz = OrgEd + " " + BazaOrg.ImeOE + vbNewLine
            End If
        End If


        ' The unit and document type lines end in vbNewLine, so the number range gets its own
        ' line. For example, unit 5 named N, type 10 and numbers 1 to 9 give "5 N", "Tip dok. 10"
        ' and " broj od 1 broj do 9".
        If (Sifra_Dok <> "") Then
            OE_Naz += "Tip dok. " + Sifra_Dok + vbNewLine
        End If

        If (Broj_Od <> "") Then
            OE_Naz += " broj od " + Broj_Od
        End If

        If (Broj_Do <> "") Then
            OE_Naz += " broj do " + Broj_Do
        End If

        ' A found carrier goes on a new line with its name, and free text Prevoznik follows on
        ' that same line after two spaces; without a code the free text takes a new line alone.
        If Sifra_Prev <> "" Then
            BazaPrev = New BazaPrevoznik
            If BazaPrev.Podigni(Sifra_Prev, PodigniOpcii.Postoecki, boz) Then
                ImeParam += vbNewLine + "Prevoznik: " + Sifra_Prev + " " + BazaPrev.ImePrev
            End If
            If Prevoznik <> "" Then
                ImeParam += "  " + Prevoznik
            End If
        ElseIf Prevoznik <> "" Then
            ImeParam += vbNewLine + Prevoznik
        End If

        If Destin <> "" Then
            ImeParam += vbNewLine + "Destinacija: " + Destin
        End If

        If SifNal <> "" Then
            ImeParam += vbNewLine + "Nalog: " + SifNal + "/" + BrNal
        End If

        ' Traveller, city and client names each start a new line once their code is found: the
        ' traveller goes into ImeParam, city and client into OE_Naz.
        If Pat.Trim <> "" Then
            BazaPat = New BazaPatnici
            If BazaPat.Podigni(Pat, PodigniOpcii.Postoecki, boz) Then
                ImeParam = ImeParam + vbNewLine + Pat + " " + BazaPat.Ime
            End If
        End If

        If Grad <> "" Then
            BazaGrad = New BazaGrad
            If BazaGrad.Podigni(Grad, PodigniOpcii.Postoecki, boz) Then
                OE_Naz = OE_Naz + vbNewLine + Grad + " " + BazaGrad.ImeGrad
            End If
        End If

        If Komint <> "" Then
            BazaKup = New BazaKomint
            If BazaKup.Podigni(Komint, PodigniOpcii.Postoecki, boz) Then
                OE_Naz = OE_Naz + vbNewLine + Komint + " " + BazaKup.ImeKup
            End If
        End If

        ' cmd is only a second reference to cm, so the command set up through it is the one later
        ' handed to the window; it is not executed here.
        cmd = cm
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSPBase
            ' Unit, order, city and traveller codes become integers through Konv.ObjVoInt, while
            ' document numbers, document type and client code are sent as strings.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

            ' An unset Date equals Nothing, its default value, and the date parameter is then left
            ' out of the call instead of being sent as DBNull.
            If (Datum_Od <> Nothing) Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
            End If

            If (Datum_Do <> Nothing) Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            End If

            .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(Broj_Od = "", DBNull.Value, Broj_Od)))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(Broj_Do = "", DBNull.Value, Broj_Do)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
            ' The procedure always gets "S" here, whatever KojIzv was passed; the variant reaches
            ' it through @OdDokr_ZbDokr and the window settings instead.
            .Parameters.Add(New SqlParameter("@KojIzv", "S"))
            .Parameters.Add(New SqlParameter("@Markiran", Markiran))
            ' The carrier filter is sent only when Markiran is not "N", so with "N" a given
            ' Sifra_Prev still shows in the header but does not filter.
            If Markiran <> "N" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(Sifra_Prev = "", DBNull.Value, Sifra_Prev)))
            End If

            ' Both the document listing and the waybill ask the procedure for detail documents,
            ' and SoDokr tells the window the same.
            If KojIzv = "D" Or KojIzv = "T" Then
                .Parameters.Add(New SqlParameter("@OdDokr_ZbDokr", "D"))
                SoDokr = DaNe.Da
            End If

            .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(SifNal = "", DBNull.Value, Konv.ObjVoInt(SifNal))))
            .Parameters.Add(New SqlParameter("@Broj_Nal", IIf(BrNal = "", DBNull.Value, Konv.ObjVoInt(BrNal))))
            .Parameters.Add(New SqlParameter("@Sifra_Grad", IIf(Grad = "", DBNull.Value, Konv.ObjVoInt(Grad))))
            ' A blank traveller or client sends DBNull; otherwise the traveller goes as an integer
            ' and the client as the entered string.
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If

            ' @Smena is added only for a non-empty delivery number and is otherwise absent from
            ' the call.
            If IsporakaBr <> "" Then
                .Parameters.Add(New SqlParameter("@Smena", IsporakaBr))
            End If

        End With

        ' Clears only the local alias; cm still holds the configured command and its parameters.
        cmd = Nothing

        ' This runs after the parameters are built, so @OdDokr_ZbDokr stays as set above while the
        ' window gets DaNe.Nisto.
        If PrikazTeza = "D" Then
            SoDokr = DaNe.Nisto
        End If


        ' Both header texts are trimmed, which drops the trailing vbNewLine that the unit or
        ' document type line can leave.
        IzvWin = New IzvPreglMater(ImeRpt, ImeSPBase, ImeIzv, ImeParam.Trim, OE_Naz.Trim)
        IzvWin.Text = ImeIzv
        IzvWin.OutPutNa = EkranPrinter
        IzvWin.Orientacija = Orientacija
        ' The command and all options reach the window before Startuvaj; the closing text goes
        ' through TekstPred only for the waybill.
        IzvWin.PostTekRep(cm)
        IzvWin.PreglZbDokr(SoDokr, Red_Br, ZemiOE)
        IzvWin.GrpBy(Grupno)
        IzvWin.PrikKDrugo1(KoeDrugo1)
        If KojIzv = "T" Then IzvWin.TekstPred(SlTekst)

        IzvWin.Startuvaj()

        ' Any other output mode ends after Startuvaj without showing the window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvWin.Show()

    End Sub

    ''' <summary>
    ''' The control report filters by unit group, up to three document types and an optional
    ''' carrier. It runs its procedure once here to collect nine totals through output parameters,
    ''' then gives the window both those values and the same command.
    ''' </summary>
    Public Shared Sub KontrZbDokr(ByVal EkranPrinter As String, ByVal GrOrgEd As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date, ByVal Sifra_Dok As String, ByVal Sifra_Dok2 As String, ByVal Sifra_Dok3 As String, ByVal Sifra_Prev As String, _
                ByVal KojIzv As String)

        Dim cm As New System.Data.SqlClient.SqlCommand, IzvWin As IzvPreglMater
        Dim ImeRpt As String = "crKontrolenZbDokr"
        Dim ImeSPBase As String
        Dim ImeIzv As String = "KONTROLEN IZVE[TAJ NA ZBIRNI DOKUMENTI", ImeParam As String = ""
        Dim OE_Naz As String = ""
        Dim SoDokr As DaNe = DaNe.Ne
        ' These hold the nine output values, which are filled after ExecuteNonQuery.
        Dim SumPoIsp, SumDanIsp, SumBrIsp, SumPoDok, SumDanDok, SumBrDok, brisp, RazlPoIspZbDok, RazlDanIspZbDok As Decimal
        ImeSPBase = "sp_Kontrolen_Izv_ZbFakt"

        ' "D" changes only the title; report and procedure stay the same.
        If KojIzv = "D" Then ImeIzv = "PREGLED PO FAKTURI"
        ImeParam = "Period od " + Konv.DateTimeVoDat(Datum_Od.ToString) + " do " + Konv.DateTimeVoDat(Datum_Do.ToString)
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim boz As Greski
        Dim BazaGrOrg As BazaGrOrg
        Dim BazaTipDok As BazaTipDok
        Dim BazaPrev As BazaPrevoznik

        ' Only the group and the first document type get names in the header; Sifra_Dok2 and
        ' Sifra_Dok3 act only as filters.
        If GrOrgEd <> "" Then
            BazaGrOrg = New BazaGrOrg
            If BazaGrOrg.Podigni(GrOrgEd, PodigniOpcii.Postoecki, boz) Then
                OE_Naz = GrOrgEd + " " + BazaGrOrg.ImeGrOrg + vbNewLine
            End If
        End If

        If (Sifra_Dok <> "") Then
            BazaTipDok = New BazaTipDok
            If BazaTipDok.Podigni(Sifra_Dok, PodigniOpcii.Postoecki, boz) Then
                OE_Naz += "Tip dok. " + Sifra_Dok + " " + BazaTipDok.ImeDok + vbNewLine
            End If
        End If

        If Sifra_Prev <> "" Then
            BazaPrev = New BazaPrevoznik
            If BazaPrev.Podigni(Sifra_Prev, PodigniOpcii.Postoecki, boz) Then
                ImeParam = ImeParam + vbNewLine + "Prevoznik " + Sifra_Prev + " " + BazaPrev.ImePrev
            End If
        End If

        cmd = cm
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSPBase
            ' The group code goes as a string and the three document types as integers; both dates
            ' are always sent through Konv.ObjVoDate.
            .Parameters.Add(New SqlParameter("@Sifra_GrOrg", IIf(GrOrgEd = "", DBNull.Value, GrOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Konv.ObjVoInt(Sifra_Dok))))
            .Parameters.Add(New SqlParameter("@Sifra_Dok2", IIf(Sifra_Dok2 = "", DBNull.Value, Konv.ObjVoInt(Sifra_Dok2))))
            .Parameters.Add(New SqlParameter("@Sifra_Dok3", IIf(Sifra_Dok3 = "", DBNull.Value, Konv.ObjVoInt(Sifra_Dok3))))
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(Datum_Od)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(Datum_Do)))
            .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(Sifra_Prev = "", DBNull.Value, Sifra_Prev)))

            ' Amount and tax outputs are decimals with scale 4, so four fractional digits come
            ' back; the count outputs (@Br_*) get no scale.
            .Parameters.Add(New SqlParameter("@PoIsprat", SqlDbType.Decimal))
            .Parameters("@PoIsprat").Direction = ParameterDirection.Output
            .Parameters("@PoIsprat").Scale = 4

            .Parameters.Add(New SqlParameter("@Danok_Isprat", SqlDbType.Decimal))
            .Parameters("@Danok_Isprat").Direction = ParameterDirection.Output
            .Parameters("@Danok_Isprat").Scale = 4

            .Parameters.Add(New SqlParameter("@Br_Isprat", SqlDbType.Decimal))
            .Parameters("@Br_Isprat").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@PoDok", SqlDbType.Decimal))
            .Parameters("@PoDok").Direction = ParameterDirection.Output
            .Parameters("@PoDok").Scale = 4

            .Parameters.Add(New SqlParameter("@Danok_Dok", SqlDbType.Decimal))
            .Parameters("@Danok_Dok").Direction = ParameterDirection.Output
            .Parameters("@Danok_Dok").Scale = 4

            .Parameters.Add(New SqlParameter("@Br_Isprat_Dok", SqlDbType.Decimal))
            .Parameters("@Br_Isprat_Dok").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Br_Dok", SqlDbType.Decimal))
            .Parameters("@Br_Dok").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@PoIspZbFakt", SqlDbType.Decimal))
            .Parameters("@PoIspZbFakt").Direction = ParameterDirection.Output
            .Parameters("@PoIspZbFakt").Scale = 4

            .Parameters.Add(New SqlParameter("@Danok_IspZbFakt", SqlDbType.Decimal))
            .Parameters("@Danok_IspZbFakt").Direction = ParameterDirection.Output
            .Parameters("@Danok_IspZbFakt").Scale = 4

            ' ExecuteNonQuery needs cn to be open already, and the output values can be read only
            ' after it returns.
            .ExecuteNonQuery()

            SumPoIsp = Konv.ObjVoDec(.Parameters("@PoIsprat").Value)
            SumDanIsp = Konv.ObjVoDec(.Parameters("@Danok_Isprat").Value)
            SumBrIsp = Konv.ObjVoDec(.Parameters("@Br_Isprat").Value)
            SumPoDok = Konv.ObjVoDec(.Parameters("@PoDok").Value)
            SumDanDok = Konv.ObjVoDec(.Parameters("@Danok_Dok").Value)
            SumBrDok = Konv.ObjVoDec(.Parameters("@Br_Isprat_Dok").Value)
            ' brisp comes from @Br_Dok and SumBrDok from @Br_Isprat_Dok; the variables are then
            ' passed to KontrZbDokr on the window in this same order.
            brisp = Konv.ObjVoDec(.Parameters("@Br_Dok").Value)
            RazlPoIspZbDok = Konv.ObjVoDec(.Parameters("@PoIspZbFakt").Value)
            RazlDanIspZbDok = Konv.ObjVoDec(.Parameters("@Danok_IspZbFakt").Value)

        End With

        cmd = Nothing

        ' Here the header texts are passed untrimmed, so OE_Naz may keep a trailing vbNewLine.
        IzvWin = New IzvPreglMater(ImeRpt, ImeSPBase, ImeIzv, ImeParam, OE_Naz)
        IzvWin.Text = ImeIzv
        IzvWin.OutPutNa = EkranPrinter
        IzvWin.PostTekRep(cm)
        ' The totals are set before PreglZbDokr and Startuvaj; the listing gets no detail
        ' documents, an empty numbering code and sort code "X".
        IzvWin.KontrZbDokr(SumPoIsp, SumDanIsp, SumBrIsp, SumPoDok, SumDanDok, SumBrDok, brisp, RazlPoIspZbDok, RazlDanIspZbDok)
        IzvWin.PreglZbDokr(SoDokr, "", "X")

        IzvWin.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvWin.Show()

    End Sub

    ''' <summary>
    ''' Lists defined promotional actions, optionally narrowed to one action mark and one article or
    ''' package code. Only the article's name goes into the header, while the action mark is used
    ''' only as a filter.
    ''' </summary>
    Public Shared Sub PregAkciiPromo(ByVal EkranPrinter As String, ByVal ImeAkc As String, ByVal Art As String)

        Dim cm As New System.Data.SqlClient.SqlCommand, IzvWin As IzvPreglMater
        Dim ImeRpt As String = "crPreglAkciiPromo"
        Dim ImeSPBase As String
        Dim ImeIzv As String = "PREGLED NA DEFINIRANI AKCII", ImeParam As String = ""
        Dim OE_Naz As String = ""
        ImeSPBase = "sp_Pregl_AkciiPromo"
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim boz As Greski

        ' The article name appears only when the article is found; otherwise ImeParam stays empty,
        ' and OE_Naz is always empty here.
        If Art <> "" Then
            Dim BazaArt As New BazaArtikl
            If BazaArt.Podigni(Art, PodigniOpcii.Postoecki, boz) Then
                ImeParam = Art + " " + BazaArt.ImeArt
            End If

        End If

        cmd = cm
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSPBase
            .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlParameter("@Ozn_Akcija", IIf(ImeAkc = "", DBNull.Value, ImeAkc)))
        End With

        cmd = Nothing

        IzvWin = New IzvPreglMater(ImeRpt, ImeSPBase, ImeIzv, ImeParam, OE_Naz)
        IzvWin.Text = ImeIzv
        IzvWin.OutPutNa = EkranPrinter
        IzvWin.PostTekRep(cm)
        IzvWin.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvWin.Show()

    End Sub

    ''' <summary>
    ''' Reports articles sold under one action, which is required. Article, tax mode, document dates
    ''' and either one unit or a unit group narrow the report.
    ''' </summary>
    Public Shared Sub ProdAkciiPromo(ByVal EkranPrinter As String, ByVal Akc As String, ByVal Art As String, ByVal Danok As DaNe, ByVal DatOd As String, ByVal DatDo As String, ByVal OrgEd As String, ByVal KoiOe As String)

        Dim cm As New System.Data.SqlClient.SqlCommand, IzvWin As IzvPreglMater
        Dim ImeRpt As String = "crProdPoAkciiPromo"
        Dim ImeSPBase As String
        Dim ImeIzv As String = "PREGLED NA PRODADENI ARTIKLI PO AKCIJA", ImeParam As String = ""
        Dim OE_Naz As String = ""
        ImeSPBase = "sp_Prodazba_AkciiPromo"
        Dim SoDanok As String = "N"
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim boz As Greski

        ' Without an action, Msg.Por shows its message and the sub returns before any lookup,
        ' command or window is created.
        If Akc = "" Then Msg.Por("VnAkcija") : Exit Sub
        ImeParam = "Akcija: " + Akc + vbNewLine

        If Art <> "" Then
            Dim BazaArt As New BazaArtikl
            If BazaArt.Podigni(Art, PodigniOpcii.Postoecki, boz) Then
                ImeParam += Art + " " + BazaArt.ImeArt
            End If
        End If

        ' The date line depends only on DatOd. DatDo is added to it when set.
        If DatOd <> "" Then
            ' Convert.ToDateTime reads the text with the current culture and throws on text it
            ' cannot parse; the "/" in the format becomes the culture's date separator.
            ImeParam = ImeParam + vbNewLine + "dokument od " + Format((Convert.ToDateTime(DatOd)), "dd/MM/yyyy")
            If DatDo <> "" Then ImeParam += " do " + Format((Convert.ToDateTime(DatDo)), "dd/MM/yyyy")
            ImeParam += vbNewLine
        End If

        ' The header names the unit when OrgEd is given and the group only otherwise, yet both
        ' codes are passed to the procedure below.
        If OrgEd <> "" Then
            Dim BazaOrg As New BazaOrgEd
            If BazaOrg.Podigni(OrgEd, PodigniOpcii.Postoecki, boz) Then
                OE_Naz = OrgEd + " " + BazaOrg.ImeOE + vbNewLine
            End If
        ElseIf KoiOe <> "" Then
            Dim BazaGO As New BazaGrOrg
            If BazaGO.Podigni(KoiOe, PodigniOpcii.Postoecki, boz) Then
                OE_Naz = KoiOe + " " + BazaGO.ImeGrOrg + vbNewLine
            End If
        End If

        ' "SO DANOK" follows the unit line's vbNewLine, so it sits on its own line; @SoDDV gets
        ' "D" when Danok is Da and "N" otherwise.
        If Danok = DaNe.Da Then
            SoDanok = "D"
            OE_Naz += "SO DANOK"
        End If

        cmd = cm
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSPBase
            .Parameters.Add(New SqlParameter("@Ozn_Akcija", IIf(Akc = "", DBNull.Value, Akc)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlParameter("@SoDDV", SoDanok))
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOe = "", DBNull.Value, KoiOe)))
            ' Dates stay text until here; blank ones become DBNull and the others go through
            ' Konv.ObjVoDate.
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))

        End With

        cmd = Nothing

        ' The command has not been executed at this point and reaches the window only through
        ' PostTekRep.
        IzvWin = New IzvPreglMater(ImeRpt, ImeSPBase, ImeIzv, ImeParam, OE_Naz)
        IzvWin.Text = ImeIzv
        IzvWin.OutPutNa = EkranPrinter
        IzvWin.PostTekRep(cm)
        IzvWin.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvWin.Show()

    End Sub

End Class
