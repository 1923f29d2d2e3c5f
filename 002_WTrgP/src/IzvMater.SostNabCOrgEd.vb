' Builds and launches material reports, each from one stored procedure call on the shared
' connection Cn. Each Sub turns its string filters into SqlParameters, sending DBNull for empty
' optional ones. It also builds header text from org-unit, group and customer lookups. The command
' then goes to a new IzvPreglMater in a fixed order: constructor, Text and OutPutNa,
' PostTekRep(cmd), any extra setters, then Startuvaj. The form is shown only when EkranPrinter is
' "E" or "G". SostNabCOrgEd and KafArtAnomalii return with a Msg.Por prompt before any of this
' when a required org unit is empty.
Imports System.io
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports WTrgP.Konsolid.KonstKonsolid

Partial Public Class IzvMater

    ''' <summary>
    ''' The header text here comes from IzvPreglOpisi.PopolniOpcii, not from local lookups; its
    ''' output reaches the report through FlaOpisi.
    ''' </summary>
    Public Shared Sub SumPrTipDok(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal PoKojDatum As String, ByVal Oper As String, ByVal MatDok As UpFakt.DaNe, ByVal FinDok As UpFakt.DaNe)
        Dim cmd As New SqlCommand
        Dim IPR As IzvPreglMater
        Dim IPO As IzvPreglOpisi
        Dim FlaOpisi() As String
        Dim Forma As String = "crSumPrTipDok"
        Dim Proc As String = "sp_Pregl_Sumaren_PoDok"
        Dim Naslov As String = "SUMAREN PREGLED PO TIPOVI DOKUMENTI"
        Dim Opis As String = ""
        Dim FlaSel As String = ""
        ' Both flags start as "D" and become "N" only when their DaNe argument is exactly Ne, so
        ' any other value keeps "D".
        Dim StoFin As String = "D"
        Dim StoMat As String = "D"
        If MatDok = UpFakt.DaNe.Ne Then StoMat = "N"
        If FinDok = UpFakt.DaNe.Ne Then StoFin = "N"
        ' The header tests the trimmed operator, but @Sifra_Oper below tests the raw string, so an
        ' operator of only spaces adds no header line yet is sent to the procedure as is.
        If Oper.Trim <> "" Then Opis = "Operator: " & Oper
        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Proc
            ' IIf evaluates both branches, so ObjVoInt and ObjVoDate run even when the string is
            ' empty; the empty test only chooses which result is sent.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Oper)))
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            .Parameters.Add(New SqlParameter("@FinDok", StoFin))
            .Parameters.Add(New SqlParameter("@MaterDok", StoMat))
        End With
        IPR = New IzvPreglMater(Forma, Proc, Naslov, Opis, FlaSel)
        ' Set before FlaOpisi is assigned; both are set before PostTekRep and Startuvaj.
        IPR.ImaFlaOpisi = True
        IPO = New IzvPreglOpisi
        ' Only the org unit, group, date range and PoKojDatum carry real values; every other
        ' filter is blank or Ne. FlaOpisi is passed into the call and then assigned to
        ' IPR.FlaOpisi, so whatever the call leaves in it becomes the report's description lines.
        IPO.PopolniOpisi(OrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", "", "", "", UpFakt.DaNe.Ne, "", UpFakt.DaNe.Ne, "", UpFakt.DaNe.Ne, "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", "", "", "", "", "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", UpFakt.DaNe.Ne, "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", UpFakt.DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", "", "", "", UpFakt.DaNe.Ne, "", FlaOpisi, "", "")
        IPR.FlaOpisi = FlaOpisi
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.PostTekRep(cmd)
        IPR.Startuvaj()
        ' For any other EkranPrinter value the form is not shown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If
    End Sub

    ''' <summary>
    ''' When OrgEd is given it alone is named in the header, and KoiOE is not looked up. Both codes
    ''' are still sent to the procedure.
    ''' </summary>
    Public Shared Sub NeraskStavki(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String)
        Dim cmd As New SqlCommand
        Dim ImaParamteri As String
        Dim RasponOE As String
        Dim Proc As String = "sp_NerasknizeniStavki"
        Dim Naslov As String = "PREGLED NA NERASKNI@ENI STAVKI"
        Dim Forma As String = "crPrNeraskStavki"

        Dim IPR As IzvPreglMater
        If OrgEd <> "" Then
            Dim oe As BazaOrgEd = New BazaOrgEd
            Dim Greska As Greski
            ' Podigni's result decides only whether the header line is added; Greska is not
            ' inspected, so an unknown code silently leaves the line out.
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                RasponOE = RasponOE & OrgEd & " " & oe.ImeOE & vbNewLine
            End If
        ElseIf KoiOE <> "" Then
            Dim GrOe As BazaGrOrg = New BazaGrOrg
            Dim Greska As Greski
            If GrOe.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                RasponOE = RasponOE & KoiOE & " " & GrOe.ImeGrOrg & vbNewLine
            End If
        End If
        ' The range line depends only on the start date; the end date is formatted whatever it
        ' holds.
        If DatDokOd <> "" Then
            RasponOE = RasponOE & "dok. od " & DateTimeVoDat(DatDokOd) & " do " & DateTimeVoDat(DatDokDo)
        End If
        ' Example: ArtikalOd "100" and ArtikalDo "" give "Artikli od 100 do ", while both bounds
        ' still go to the procedure, the empty one as DBNull.
        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            ImaParamteri = "Artikli od " & ArtikalOd & " do " & ArtikalDo
        End If
        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            ' Each optional filter becomes DBNull when empty. Dates go through Convert.ToDateTime,
            ' which parses with the current culture and throws FormatException on text it cannot
            ' read.
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            If KoiOE = "" Then .Parameters.Add(New SqlParameter("@Gr_Org", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Gr_Org", KoiOE))
            If ArtikalOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_ArtOd", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_ArtOd", ArtikalOd))
            If ArtikalDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_ArtDo", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_ArtDo", ArtikalDo))
            If DatDokOd = "" Then .Parameters.Add(New SqlParameter("@Datum_EvidOd", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_EvidOd", Convert.ToDateTime(DatDokOd)))
            If DatDokDo = "" Then .Parameters.Add(New SqlParameter("@Datum_EvidDo", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_EvidDo", Convert.ToDateTime(DatDokDo)))
        End With
        ' RasponOE and ImaParamteri become the report's two description blocks; either may still
        ' be unassigned if no filter added text.
        IPR = New IzvPreglMater(Forma, Proc, Naslov, RasponOE, ImaParamteri)
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.PostTekRep(cmd)
        IPR.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If
        cmd = Nothing

    End Sub

    ''' <summary>
    ''' PoArt "D" selects the per-article form in "P" orientation, otherwise the form stays in "L".
    ''' The local currency code from TekParam goes to the report through SifValMK.
    ''' </summary>
    Public Shared Sub AnalDevFra(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal TipDokProd As String, ByVal SifKup As String, ByVal KoiOe As String, ByVal PoArt As String, ByVal PoTarifi As UpFakt.DaNe)
        Dim cmd As New SqlCommand
        Dim ImaParamteri As String
        Dim RasponOE As String
        Dim Proc As String = "sp_Anal_DevFra"
        Dim Naslov As String = "ANALITIKA NA DEVIZNI FAKTURI"
        Dim Forma As String = "crAnalDevFra"

        Dim Denar As String = TekParam.ZemiStr("SifraDenar").Trim

        Dim IPR As IzvPreglMater
        Dim Orient As String = "L"
        ' IIf returns Object, so ObjVoStr converts the chosen "D" or "N" back to a String
        ' parameter value.
        Dim PoTari As String = ObjVoStr(IIf(PoTarifi = UpFakt.DaNe.Da, "D", "N"))
        ' Only an exact "D" switches form and orientation, while PoArt itself is sent verbatim as
        ' @PoArtikli.
        If PoArt = "D" Then
            Forma = "crAnalDevFraArt"
            Orient = "P"
        End If

        ' KoiOe is never looked up for the header here; it only reaches the procedure as @KoiOE.
        If OrgEd <> "" Then
            Dim oe As BazaOrgEd = New BazaOrgEd
            Dim Greska As Greski
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                RasponOE = RasponOE & OrgEd & " " & oe.ImeOE & vbNewLine
            End If
        End If

        If DatDokOd <> "" Then
            RasponOE = RasponOE & "dok. od " & DateTimeVoDat(DatDokOd) & " do " & DateTimeVoDat(DatDokDo)
        End If
        ' The type line ends with a newline so the customer text follows on its own line. Example:
        ' TipDokProd "F" and a found customer "5" give "Tip na dokument: F", a line break, then "5
        ' " plus the customer name.
        If TipDokProd <> "" Then
            ImaParamteri = "Tip na dokument: " & TipDokProd & vbNewLine
        End If
        If SifKup <> "" Then
            Dim komit As BazaKomint = New BazaKomint
            Dim Greska As Greski
            If komit.Podigni(SifKup, PodigniOpcii.Postoecki, Greska) Then
                ImaParamteri = ImaParamteri & SifKup & " " & komit.ImeKup
            End If
        End If

        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            If SifKup = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
            If DatDokOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            If DatDokDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            If TipDokProd = "" Then .Parameters.Add(New SqlParameter("@TipDok", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@TipDok", TipDokProd))
            If KoiOe = "" Then .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOe))
            .Parameters.Add(New SqlParameter("@PoArtikli", PoArt))
            .Parameters.Add(New SqlParameter("@PoTarifi", PoTari))
        End With

        IPR = New IzvPreglMater(Forma, Proc, Naslov, RasponOE, ImaParamteri)
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.Orientacija = Orient
        IPR.PostTekRep(cmd)
        ' Called after PostTekRep and before Startuvaj, like every report setter in this class.
        IPR.SifValMK(Denar)
        IPR.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other reports, the org-unit text replaces RasponOE rather than being appended,
    ''' and the date range goes into ImaParamteri. A numbered line built from TekParam reaches the
    ''' report through DDVBroj.
    ''' </summary>
    Public Shared Sub ETU(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String)

        Dim cmd As New SqlCommand
        Dim ImaParamteri As String
        Dim RasponOE As String

        Dim Proc As String = "sp_ETU"
        Dim Naslov As String = "EVIDENCIJA ZA TRGOVSKI USLUGI"
        Dim Forma As String = "crETU"
        ' The "EDB: " prefix is always present, even when the stored parameter is blank.
        Dim BrojEDB As String = "EDB: " & TekParam.ZemiStr("EDB")

        Dim Orient As String = "L"
        If OrgEd <> "" Then
            Dim oe As BazaOrgEd = New BazaOrgEd
            Dim Greska As Greski
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                RasponOE = OrgEd & " " & oe.ImeOE
            End If
        End If

        If DatDokOd <> "" Then
            ImaParamteri = "dok. od " & DateTimeVoDat(DatDokOd) & " do " & DateTimeVoDat(DatDokDo)
        End If

        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            If DatDokOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            If DatDokDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
        End With
        Dim IPR As IzvPreglMater
        IPR = New IzvPreglMater(Forma, Proc, Naslov, RasponOE, ImaParamteri)
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.Orientacija = Orient
        IPR.PostTekRep(cmd)
        IPR.DDVBroj(BrojEDB)
        IPR.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If


    End Sub

    ''' <summary>
    ''' Quantities come from OrgEd and purchase prices from OrgEdNabC, which both must be non-empty.
    ''' The header states both units and whether prices include tax. Labels come from IzvIfcKom
    ''' report fields where they exist, with fixed fallback text otherwise.
    ''' </summary>
    Public Shared Sub SostNabCOrgEd(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal OrgEdNabC As String, ByVal Datum As String, ByVal Danok As UpFakt.DaNe, ByVal Podr As UpFakt.Podreduvanje, ByVal ArtOd As String, ByVal ArtDo As String, ByVal KoiArt As UpFakt.KojaZaliha, ByVal PrikVred As UpFakt.DaNe)
        Dim cmd As New SqlCommand
        Dim ImaParamteri As String
        Dim RasponOE As String
        Dim Proc As String = "sp_Zaliha_SoCeniOdDrugaOe"
        Dim Naslov As String = "SOSTOJBA NA DATUM (po nab. ceni)"
        Dim Forma As String = "crSostNabCOrgEd"

        Dim IPR As IzvPreglMater
        Dim DDV As String = "D"
        Dim Podred As String = "S"
        Dim KoiArto As String = "S"
        Dim VsePrik As String = "D"
        Dim Ifc As New IzvIfcKom
        Dim PolinjaZalRaz As IzvIfc.PolinjaReport
        Dim PrecZalRaz As String

        ' Exits after prompting before any lookup or command is built, so no report object is
        ' created.
        If OrgEd = "" Then Msg.Por("VnOrgEdKolic") : Exit Sub
        If OrgEdNabC = "" Then Msg.Por("VnOrgEdNabC") : Exit Sub
        If PrikVred = UpFakt.DaNe.Ne Then VsePrik = "N"
        ' Each stock selection maps to a one-letter code plus a label from a report field, or a
        ' fixed fallback. For a KoiArt value other than the four tested, KoiArto stays "S" and
        ' PrecZalRaz stays Nothing, so ImaParamteri below starts with a bare line break.
        If KoiArt = UpFakt.KojaZaliha.NeNula Then
            KoiArto = "R"
            If Ifc.NajdiPoleReportIma("kkZalRaz", PolinjaZalRaz) Then
                PrecZalRaz = PolinjaZalRaz.Tekst
            Else
                PrecZalRaz = "Zaliha razli~na od 0"
            End If
        ElseIf KoiArt = UpFakt.KojaZaliha.Pozitivni Then
            KoiArto = "P"
            If Ifc.NajdiPoleReportIma("kkZalPoz", PolinjaZalRaz) Then
                PrecZalRaz = PolinjaZalRaz.Tekst
            Else
                PrecZalRaz = "Pozitivna zaliha"
            End If
        ElseIf KoiArt = UpFakt.KojaZaliha.Negativni Then
            KoiArto = "N"
            If Ifc.NajdiPoleReportIma("kkZalNeg", PolinjaZalRaz) Then
                PrecZalRaz = PolinjaZalRaz.Tekst
            Else
                PrecZalRaz = "Negativna zaliha"
            End If
        ElseIf KoiArt = UpFakt.KojaZaliha.Nula Then
            KoiArto = "0"
            If Ifc.NajdiPoleReportIma("kkZalNula", PolinjaZalRaz) Then
                PrecZalRaz = PolinjaZalRaz.Tekst
            Else
                PrecZalRaz = "Zaliha = 0"
            End If
        End If
        If Danok = UpFakt.DaNe.Ne Then
            DDV = "N"
        End If
        ' Ordering is "S" unless PoIme is chosen, which gives "A".
        If Podr = UpFakt.Podreduvanje.PoIme Then
            Podred = "A"
        End If

        ' One BazaOrgEd instance serves both lookups, so the second Podigni replaces the first
        ' unit's data. Each ImeOE must be read right after its own call.
        Dim oe As BazaOrgEd = New BazaOrgEd
        Dim Greska As Greski
        If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
            RasponOE = RasponOE & "Koli~ini od org.ed. " & OrgEd & " " & oe.ImeOE & vbNewLine
        End If
        If oe.Podigni(OrgEdNabC, PodigniOpcii.Postoecki, Greska) Then
            RasponOE = RasponOE & "Nabavni ceni od org.ed. " & OrgEdNabC & " " & oe.ImeOE & vbNewLine
        End If
        If Danok = UpFakt.DaNe.Da Then
            RasponOE = RasponOE & "Ceni so danok"
        Else
            RasponOE = RasponOE & "Ceni bez danok"
        End If
        ' Example with no custom labels, ArtOd "10" and ArtDo "20": the selection label, a line
        ' break, "za datum " plus the date and a line break, then "Artikli od 10 do 20" and a line
        ' break. Only the upper-bound text ends its line.
        ImaParamteri = PrecZalRaz & vbNewLine & "za datum " & DateTimeVoDat(Datum) & vbNewLine
        If ArtOd <> "" Then
            If Ifc.NajdiPoleReportIma("kkArtOd", PolinjaZalRaz) Then
                ImaParamteri = ImaParamteri & PolinjaZalRaz.Tekst & ArtOd
            Else
                ImaParamteri = ImaParamteri & "Artikli od " & ArtOd
            End If
        End If

        If ArtDo <> "" Then
            ' The "kkDo" label text, when found, replaces " do " and is placed directly before
            ' ArtDo.
            If Ifc.NajdiPoleReportIma("kkDo", PolinjaZalRaz) Then
                ImaParamteri = ImaParamteri & PolinjaZalRaz.Tekst & ArtDo & vbNewLine
            Else
                ImaParamteri = ImaParamteri & " do " & ArtDo & vbNewLine
            End If
        End If

        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OEZal", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OEZal", ObjVoInt(OrgEd)))
            If OrgEdNabC = "" Then .Parameters.Add(New SqlParameter("@Sifra_OECeni", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OECeni", ObjVoInt(OrgEdNabC)))
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            If Datum = "" Then .Parameters.Add(New SqlParameter("@Datum", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            ' These three codes are always sent, as single-letter values set above.
            .Parameters.Add(New SqlParameter("@Podred", Podred))
            .Parameters.Add(New SqlParameter("@Koi_Artikli", KoiArto))
            .Parameters.Add(New SqlParameter("@SoDDV", DDV))
        End With
        IPR = New IzvPreglMater(Forma, Proc, Naslov, RasponOE, ImaParamteri)
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.PostTekRep(cmd)
        ' Passes "N" only when PrikVred is Ne, otherwise "D".
        IPR.PrikVredn(VsePrik)
        IPR.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If
    End Sub
    ''' <summary>
    ''' Only cmd, bound to sp_PakListaZaPec_Stavki, reaches the report. All four keys are converted
    ''' without an emptiness check, and both header strings stay empty.
    ''' </summary>
    Public Shared Sub PakListaPDA(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal BrojPak As Integer, ByVal MestoPak As String, ByVal SifraPak As String)
        Dim cmd As New SqlCommand
        Dim cmdStav As New SqlCommand
        Dim cmdStavGrup As New SqlCommand
        Dim cmdDrugi As New SqlCommand
        Dim IPR As IzvPreglMater
        Dim Forma As String = "crPakListaPDA"
        Dim ProcStav As String = "sp_PakListaZaPec_Stavki"
        Dim ProcStavGrup As String = "sp_PakLista_Stavki_Grup"
        Dim Naslov As String = "PAKING LISTA"
        Dim Kolona As String = "P"
        Dim RasponOrg As String = ""
        Dim ImaParamteri As String = ""

        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcStav
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Pak", BrojPak))
            .Parameters.Add(New SqlParameter("@Mesto_Pak", ObjVoInt(MestoPak)))
            .Parameters.Add(New SqlParameter("@Sifra_Pak", ObjVoInt(SifraPak)))
        End With

        IPR = New IzvPreglMater(Forma, ProcStav, Naslov, RasponOrg, ImaParamteri)
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.PostTekRep(cmd)
        IPR.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If

    End Sub
    ''' <summary>
    ''' OrgEd is required, while an empty KoiPrik is sent as DBNull. If the org unit lookup fails,
    ''' RasponOrg stays "" and the report runs with no header text.
    ''' </summary>
    Public Shared Sub KafArtAnomalii(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiPrik As String)
        Dim cmd As New SqlCommand
        Dim IPR As IzvPreglMater
        Dim RasponOrg As String = ""
        Dim ImaParamteri As String = ""
        Dim Forma As String = "crKafArtAnomalii"
        Dim Proc As String = "sp_Izv_Art_Anomalii"
        Dim Naslov As String = "KONTROLEN IZVE[TAJ NA ARTIKLI"

        If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        Dim Oe As BazaOrgEd = New BazaOrgEd
        Dim Greska As Greski
        If Oe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
            RasponOrg = OrgEd & " " & Oe.ImeOE
        End If

        With cmd
            .Connection = Cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@KoiAnom", IIf(KoiPrik = "", DBNull.Value, KoiPrik)))
        End With

        IPR = New IzvPreglMater(Forma, Proc, Naslov, RasponOrg, ImaParamteri)
        IPR.Text = Naslov
        IPR.OutPutNa = EkranPrinter
        IPR.PostTekRep(cmd)
        IPR.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IPR.Show()
        End If

    End Sub

End Class
