' Four shared methods of IzvMater each open one report over a stored procedure on the shared
' connection cn. Each method turns its string and DaNe filters into SqlCommand parameters: an
' empty string becomes DBNull, and other values become int, date or string. It also looks up
' organisation, group or article names for the heading text. The command, the report name, the
' procedure name, the title and two heading strings then go to a new IzvPreglMater. PostTekRep and
' any report option setters are called before Startuvaj, and the form is shown only when
' EkranPrinter is "E" or "G".
Imports System.Data.SqlClient
Partial Public Class IzvMater

#Region "Kniga na Trg"

    ''' <summary>
    ''' Runs sp_PregledKnigaTrg with an optional organisation unit, document date range and internal
    ''' number range, where any empty argument becomes NULL. Non-empty dates go through
    ''' Convert.ToDateTime and numbers through Konv.ObjVoInt, so input those conversions reject
    ''' fails here before any report is created.
    ''' </summary>
    Shared Sub AnalKnigaTrg(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
    ByVal IntBrOd As String, ByVal IntBrDo As String)
        Dim cmdIzv As New SqlCommand
        Dim Rep As IzvPreglMater
        Dim strVodOE, strVodDat, strNazivSP, strCrep, strZapros As String
        Dim g As Greski
        strZapros = "sp_PregledKnigaTrg"
        strNazivSP = "ANALITIKA NA TRGOVSKA KNIGA"
        strCrep = "crAnalKnigaTrg"
        ' The organisation line, ending in CR/LF, is added only when the lookup finds the unit.
        ' Otherwise strVodOE stays Nothing, and concatenation below treats it as empty.
        If OrgEd <> "" Then
            Dim o As New BazaOrgEd
            If o.Podigni(OrgEd, PodigniOpcii.Postoecki, g) Then
                strVodOE = OrgEd & " " & o.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        ' The date heading is built only when a start date is given, but it formats DatDokDo as
        ' well.
        If DatDokOd <> "" Then _
        strVodDat = "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)

        ' The internal number text is appended to the organisation heading, not the date heading.
        ' For example, OrgEd "5" named "X" with numbers 10 and 20 gives "5 X", CR/LF, "interen
        ' broj od 10 do 20". With only IntBrDo the text starts with " do ".
        If IntBrOd <> "" Then strVodOE = strVodOE & "interen broj od " & IntBrOd
        If IntBrDo <> "" Then strVodOE = strVodOE & " do " & IntBrDo


        With cmdIzv
            .Connection = cn
            ' Uses TekOpc.TimeOutOgromen, while the other three methods use TekOpc.TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = strZapros
            ' Each parameter name must match the stored procedure's parameter list.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If IntBrOd = "" Then
                .Parameters.Add(New SqlParameter("@InterenBr_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@InterenBr_Od", Konv.ObjVoInt(IntBrOd)))
            End If

            If IntBrDo = "" Then
                .Parameters.Add(New SqlParameter("@InterenBr_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@InterenBr_Do", Konv.ObjVoInt(IntBrDo)))
            End If
        End With

        ' strVodDat is Nothing here when no start date was given.
        Rep = New IzvPreglMater(strCrep, strZapros, strNazivSP, strVodOE, strVodDat)
        Rep.Text = strNazivSP

        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cmdIzv)
        Rep.Startuvaj()
        ' For any other output value the form is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

#End Region


#Region "Pregled na dnevna zaliha i produba"
    ''' <summary>
    ''' Runs sp_Art_TopLista_PoPresmetka for daily stock and sales with optional organisation, date,
    ''' article, group, subgroup, stock-source, table and five Drugo filters. The DaNe flags are
    ''' sent as "D"/"N" strings.
    ''' </summary>
    Shared Sub DnZalProd(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, _
ByVal ArtOd As String, ByVal ArtDo As String, ByVal Grupa As String, ByVal Podgr As String, ByVal ZalOdOE As String, ByVal Drugo1 As String, ByVal Drugo2 As String, _
ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
ByVal Asort As DaNe, ByVal TabIzv As String, ByVal GotPoDok As DaNe)
        Dim cmd1 As New SqlCommand
        Dim strCRep, strStorProc, StrNaziv, StrVodHead, strVodTab, StrPodredi As String
        Dim Rep As IzvPreglMater
        Dim RepOp As IzvPreglOpisi
        Dim o As BazaOrgEd
        Dim arr() As String
        Dim Asort1, bezzal As String
        Dim g As Greski

        strCRep = "crDnZalProd"
        strStorProc = "sp_Art_TopLista_PoPresmetka"
        StrNaziv = "PREGLED NA DNEVNA ZALIHA I PRODA@BA"
        StrPodredi = "S"
        StrVodHead = ""
        strVodTab = ""
        Asort1 = "N"
        bezzal = "N"

        ' The flag is inverted: GotPoDok = Ne gives "D". The same bezzal value is sent as
        ' @GotovinaPoPresm and later passed to Rep.DnevnaZalProd, so the procedure and the report
        ' see the same setting.
        If GotPoDok = DaNe.Ne Then bezzal = "D"

        ' Asort Da becomes "D", and anything else keeps "N".
        If Asort = DaNe.Da Then Asort1 = "D"
        ' The stock-source heading appears only when the lookup of ZalOdOE succeeds. Otherwise
        ' StrVodHead stays empty, but the code is still sent below.
        If ZalOdOE <> "" Then
            o = New BazaOrgEd
            If o.Podigni(ZalOdOE, PodigniOpcii.Postoecki, g) Then
                StrVodHead = "Zaliha od org. ed.: " & ZalOdOE & " " & o.ImeOE
            End If
        End If
        ' The table heading is the raw table code with no lookup.
        If TabIzv <> "" Then
            strVodTab = "Tabela za izve{taj: " & TabIzv
        End If
        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strStorProc

            ' @GotovinaPoPresm is always sent, because bezzal is never empty.
            .Parameters.Add(New SqlParameter("@GotovinaPoPresm", bezzal))

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            End If

            ' KoiOrgEd is passed as a string, unlike OrgEd, which is converted to int.
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If


            If ZalOdOE = "" Then
                .Parameters.Add(New SqlParameter("@ZalihaODOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", ZalOdOE))
            End If

            ' Drugo1 to Drugo5 are each converted to int when present, so non-numeric input fails
            ' in Konv.ObjVoInt.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' Article, group, subgroup and table codes are passed through as strings unchanged.
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            ' @Podred is always "S" in this report.
            .Parameters.Add(New SqlParameter("@Podred", StrPodredi))

            .Parameters.Add(New SqlParameter("@Asortiman", Asort1))

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            If TabIzv = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tabela", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tabela", TabIzv))
            End If

        End With

        ' ImaFlaOpisi = True tells the report to use the description lines assigned to FlaOpisi
        ' below.
        Rep = New IzvPreglMater(strCRep, strStorProc, StrNaziv, StrVodHead, strVodTab)
        Rep.ImaFlaOpisi = True

        RepOp = New IzvPreglOpisi
        ' Only this report's filters are passed, and every other slot is "" or DaNe.Ne. arr has no
        ' value before this call and is the array later handed to FlaOpisi.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOrgEd, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, _
        DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, _
        "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
        "", "", "", "", "", "", "", "", "", "", "", _
        "", DaNe.Ne, "", arr, "", "")

        ' arr is assigned unchanged from the PopolniOpisi call.
        Rep.FlaOpisi = arr
        Rep.Text = StrNaziv
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cmd1)
        ' The option is set after PostTekRep and before Startuvaj, matching the order the other
        ' methods use for SamoStavki.
        Rep.DnevnaZalProd(bezzal)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub


#End Region

#Region "Pregled i analitika na planski cenovnici"

    ''' <summary>
    ''' Runs sp_PreglPlanCeni for plan prices on one date. It needs OrgEd or KoiOE; if both are
    ''' empty it shows the "VnOrgEd" message and returns without building a command or report.
    ''' </summary>
    Shared Sub PregPlanC(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal Datum As String, ByVal ArtOd As String, ByVal ArtDo As String, _
   ByVal Danok As DaNe, ByVal Podr As Podreduvanje, ByVal CeniIzmNaDat As DaNe, ByVal Stavki As DaNe)

        Dim cmd1 As New SqlCommand
        Dim strCRep, strStorProc, StrNaziv, StrVodHead, StrVodTab, Podred, KakoSoDanok, samostavki As String
        Dim Rep As IzvPreglMater
        Dim g As Greski
        strCRep = "crPreglPlanC"
        strStorProc = "sp_PreglPlanCeni"
        StrNaziv = "PREGLED NA PLANSKI CENI"
        StrVodHead = ""
        StrVodTab = ""
        KakoSoDanok = "D"
        Podred = "S"
        samostavki = "D"
        Dim izmnadat As String = "D"

        ' This check runs before any heading or command work, so nothing is created on that path.
        If OrgEd = "" AndAlso KoiOE = "" Then Msg.Por("VnOrgEd") : Exit Sub
        ' Ordering is "A" only for PoIme, and every other Podreduvanje value sends "S".
        If Podr = Podreduvanje.PoIme Then Podred = "A"
        ' CeniIzmNaDat controls both @IzmNaDatum and the date wording in the heading below.
        If CeniIzmNaDat = DaNe.Ne Then izmnadat = "N"
        If Stavki = DaNe.Ne Then samostavki = "N"
        ' The tax choice sets @SoDanok and also starts StrVodTab with "BEZ DANOK" or "SO DANOK"
        ' plus CR/LF.
        If Danok = DaNe.Ne Then
            KakoSoDanok = "N"
            StrVodTab = "BEZ DANOK" & Chr(13) & Chr(10)
        Else
            StrVodTab = "SO DANOK" & Chr(13) & Chr(10)
        End If

        ' OrgEd wins over KoiOE for the heading, and KoiOE is looked up as a BazaGrOrg. Both
        ' values are still sent to the procedure when given.
        If OrgEd <> "" Then
            Dim bzo As New BazaOrgEd
            If bzo.Podigni(OrgEd, PodigniOpcii.Postoecki, g) Then
                StrVodHead = OrgEd & " " & bzo.ImeOE
            End If
        ElseIf KoiOE <> "" Then
            Dim bzog As New BazaGrOrg
            If bzog.Podigni(KoiOE, PodigniOpcii.Postoecki, g) Then
                StrVodHead = KoiOE & " " & bzog.ImeGrOrg
            End If
        End If

        ' The date goes on a new line after the organisation. Ne gives "do <date>" and Da gives
        ' "samo na <date>".
        If CeniIzmNaDat = DaNe.Ne Then
            StrVodHead = StrVodHead & Chr(13) & Chr(10) & "do " & Konv.DateTimeVoDat(Datum)
        Else
            StrVodHead = StrVodHead & Chr(13) & Chr(10) & "samo na " & Konv.DateTimeVoDat(Datum)
        End If

        ' Each article line is added only when its lookup succeeds. For example, with tax, 100
        ' named A and 200 named B give "SO DANOK", CR/LF, "100 A do 200 B".
        If ArtOd <> "" Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtOd, PodigniOpcii.Postoecki, g) Then
                StrVodTab = StrVodTab & ArtOd & " " & art.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtDo, PodigniOpcii.Postoecki, g) Then
                StrVodTab = StrVodTab & " do " & ArtDo & " " & art.ImeArt
            End If

        End If

        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strStorProc

            ' IIf evaluates both branches, so Konv.ObjVoInt(OrgEd) is called even when OrgEd is
            ' empty; its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))

            ' The date has no empty case here and always goes through Konv.ObjVoDate.
            .Parameters.Add(New SqlParameter("@Datum", Konv.ObjVoDate(Datum)))

            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))

            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

            .Parameters.Add(New SqlParameter("@SoDanok", KakoSoDanok))

            .Parameters.Add(New SqlParameter("@Podred", Podred))

            .Parameters.Add(New SqlParameter("@IzmNaDatum", izmnadat))

            ' @SamoPoslCena is always "N" from this method.
            .Parameters.Add(New SqlParameter("@SamoPoslCena", "N"))


        End With

        Rep = New IzvPreglMater(strCRep, strStorProc, StrNaziv, StrVodHead, StrVodTab)

        Rep.Text = StrNaziv
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cmd1)
        ' samostavki is "N" only when Stavki is Ne.
        Rep.SamoStavki(samostavki)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub


    ''' <summary>
    ''' Runs sp_Analitika_PlanCeni with the same organisation requirement as PregPlanC, but without
    ''' tax, ordering or item options. Here the date goes in the first heading and the organisation
    ''' and articles go in the second.
    ''' </summary>
    Shared Sub AnalPlanC(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal Datum As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal CeniIzmNaDat As DaNe)

        Dim cmd1 As New SqlCommand
        Dim strCRep, strStorProc, StrNaziv, StrVodHead, StrVodTab As String
        Dim Rep As IzvPreglMater
        Dim g As Greski
        strCRep = "crAnalPlanC"
        strStorProc = "sp_Analitika_PlanCeni"
        StrNaziv = "ANALITIKA NA PLANSKI CENOVNICI"
        StrVodHead = ""
        StrVodTab = ""
        Dim izmnadat As String = "D"

        If OrgEd = "" AndAlso KoiOE = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If CeniIzmNaDat = DaNe.Ne Then izmnadat = "N"



        ' StrVodHead is empty at this point, so the heading is a CR/LF followed by the formatted
        ' date, which puts the date on a second line.
        StrVodHead = StrVodHead & Chr(13) & Chr(10) & "" & Konv.DateTimeVoDat(Datum)

        If OrgEd <> "" Then
            Dim bzo As New BazaOrgEd
            If bzo.Podigni(OrgEd, PodigniOpcii.Postoecki, g) Then
                ' This assignment replaces StrVodTab rather than appending to it, and the article
                ' text below is appended after it.
                StrVodTab = OrgEd & " " & bzo.ImeOE & Chr(13) & Chr(10)
            End If
        ElseIf KoiOE <> "" Then
            Dim bzog As New BazaGrOrg
            If bzog.Podigni(KoiOE, PodigniOpcii.Postoecki, g) Then
                StrVodTab = KoiOE & " " & bzog.ImeGrOrg & Chr(13) & Chr(10)
            End If
        End If

        If ArtOd <> "" Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtOd, PodigniOpcii.Postoecki, g) Then
                StrVodTab = StrVodTab & ArtOd & " " & art.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtDo, PodigniOpcii.Postoecki, g) Then
                StrVodTab = StrVodTab & " do " & ArtDo & " " & art.ImeArt
            End If

        End If

        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strStorProc

            ' The same IIf pattern as in PregPlanC converts OrgEd even when it is empty.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))

            .Parameters.Add(New SqlParameter("@Datum", Konv.ObjVoDate(Datum)))

            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))

            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

            ' Only the date-mode flag is sent, with no tax, ordering or last-price parameters.
            .Parameters.Add(New SqlParameter("@IzmNaDatum", izmnadat))

        End With

        Rep = New IzvPreglMater(strCRep, strStorProc, StrNaziv, StrVodHead, StrVodTab)

        Rep.Text = StrNaziv
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cmd1)
        ' No option setter is called between PostTekRep and Startuvaj in this report.
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

#End Region

End Class
