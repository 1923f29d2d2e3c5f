' Shared launchers that each turn their filter arguments into heading text and a stored-procedure
' SqlCommand, then open one report form. The heading comes from lookups such as BazaTipNal,
' BazaOrgEd and BazaAnal, and the command is bound to cn with every empty filter string sent as
' DBNull. The report object is a new IzvPreglNal or IzvPreglMater, always driven in the same
' order: set Text, OutPutNa and Orientacija, call PostTekRep with the command, call the
' report-specific setup, then Startuvaj, and Show only for E or G. A few launchers run the
' procedure first to read output parameters that choose the layout. All of them read the shared
' TekParam, TekOpc and resOpisi, and BrutoBilans temporarily swaps resOpisi.
Option Explicit On

Public Class IzvNal


    Public Enum KoiNalozi
        Site
        Zatvoreni
        Nezatvoreni
    End Enum
    Public Shared Sub NalogFin(ByVal EkranPrinter As String, _
                               ByVal TipNal As String, _
                               ByVal BrNal As String, _
                               ByVal SifOrgEd As String, _
                               ByVal Podr As Podreduvanje, _
                               ByVal PrikDDV As DaNe, _
                               ByVal DatNal As String, _
                               ByVal KupDob As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim DaliDev As String = ""
        Dim NaslN As String
        Dim NaslN1 As String
        Dim GrBy As String
        Dim ImeNal As String
        Dim Vertikal As String = "P"
        Dim Greska As Greski

        Dim oIzv As IzvPreglNal
        Dim crRepName As String = "crPrFinNal"
        Dim SPName As String = "sp_Preg_FinNal"


        ' GrBy is the grouping key handed to oIzv.FinNal: S by default, D for Podreduvanje.PoDatum
        ' and B for PoDatNal; PoKasa keeps S but switches to the _i report variants.
        GrBy = "S"
        Dim BazaTN As New BazaTipNal
        ' ImeNal is filled only when Podigni returns True; for an unknown type the title still
        ' shows TipNal, with empty parentheses.
        If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then ImeNal = BazaTN.ImeNal
        NaslN = "PREGLED NA NALOG " & TipNal & " (" & ImeNal & ") /" & BrNal

        ' The date line goes into the second subtitle only in the by-date case; when a number is
        ' given, NaslN1 is left unassigned.
        If BrNal = "" Then NaslN1 = "Datum na nalog: " & Konv.DateTimeVoDat(DatNal)
        ' The PrikDDV choice is made before the Podr branch so that PoKasa can replace it with its
        ' own pair: Da gives crPrFinNalSoDDV normally and crPrFinNalSoDDV_i under PoKasa.
        If PrikDDV = DaNe.Da Then crRepName = "crPrFinNalSoDDV"


        If Podr = Podreduvanje.PoDatum Then
            GrBy = "D"
        ElseIf Podr = Podreduvanje.PoDatNal Then
            GrBy = "B"
        ElseIf Podr = Podreduvanje.PoKasa Then
            crRepName = "crPrFinNal_i"
            If PrikDDV = DaNe.Da Then crRepName = "crPrFinNalSoDDV_i"
        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
            ' @Sifra_Nal and @Broj_Nal go through Konv.TxtVoInt, and @Datum_Nal through
            ' Konv.ObjVoDate, so these three are always sent, never DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(TipNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal", Konv.ObjVoDate(DatNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", KupDob))

            ' An empty order number becomes DBNull, the same case in which the date-only subtitle
            ' was built above.
            If BrNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(BrNal)))
            End If
            ' Convert.ToInt32 throws FormatException for non-numeric text; only a non-empty
            ' SifOrgEd reaches it.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If

            ' @DaliDev is a one-character output parameter, seeded with an empty value before
            ' execution.
            .Parameters.Add(New SqlClient.SqlParameter("@DaliDev", SqlDbType.Char, 1))
            .Parameters("@DaliDev").Value = ""
            .Parameters("@DaliDev").Direction = ParameterDirection.Output
            ' The procedure runs here only to read @DaliDev before the layout is fixed. For
            ' example, a returned D sets Vertikal to L, and any other value, including DBNull
            ' turned into text by Konv.ObjVoStr, keeps P.
            .ExecuteNonQuery()
            DaliDev = Konv.ObjVoStr(.Parameters("@DaliDev").Value)
        End With
        If DaliDev = "D" Then Vertikal = "L"

        ' The constructor takes report name, procedure name and two subtitle lines. The calls
        ' below keep the order used by every launcher here: properties first, then PostTekRep,
        ' then the report-specific setup (FinNal here), and then Startuvaj.
        oIzv = New IzvPreglNal(crRepName, SPName, NaslN, NaslN1, "")
        oIzv.Text = NaslN
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = Vertikal
        oIzv.PostTekRep(SQLCom)
        oIzv.FinNal(GrBy)
        oIzv.Startuvaj()


        ' Only the output codes E and G open the form; any other EkranPrinter value leaves oIzv
        ' unshown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()
    End Sub

    ''' <summary>
    ''' Runs sp_Specif_Nal with optional filters for TipNal, date range, number range, SifOrgEd, Kto
    ''' and the TipKom side. Sporedba collects the first subtitle line by line: side, type, dates
    ''' and numbers. NaslovN2 collects the second: SifOrgEd, then Kto. The same filters become
    ''' procedure parameters, and each empty one is sent as DBNull.
    ''' </summary>
    Public Shared Sub SpecNal(ByVal EkranPrinter As String, _
                              ByVal TipKom As TipKomintent, _
                              ByVal TipNal As String, _
                              ByVal DatOd As String, _
                              ByVal DatDo As String, _
                              ByVal BrNalOd As String, _
                              ByVal BrNalDo As String, _
                              ByVal SifOrgEd As String, _
                              ByVal Kto As String, _
                              ByVal PrikStavki As DaNe)


        Dim SQLCom As New SqlClient.SqlCommand

        Dim Sporedba As String
        Dim Naslov As String
        Dim Kom As String
        Dim NaslovN2 As String
        Dim DaliStavki As String
        Dim Greska As Greski

        Dim oIzv As IzvPreglNal

        Dim crRepName As String = "crPrSpecNal"
        Dim SPName As String = "sp_Specif_Nal"
        Naslov = "SPECIFIKACIJA NA FINANSISKI NALOZI"
        Kom = ""
        ' DaliStavki is D unless PrikStavki is Ne. It reaches the report only through SpecFinNal
        ' and never the procedure.
        DaliStavki = "D"
        If PrikStavki = DaNe.Ne Then DaliStavki = "N"


        ' TipKom maps to the @Sifra_Za code: Dobavuvac gives 2 and Kupuvac gives 1. Any other
        ' value leaves Kom empty, so the parameter is DBNull and the heading starts with SITE.
        If TipKom = TipKomintent.Dobavuvac Then
            Kom = "2"
            Sporedba = "DOBAVUVA^" & vbCrLf
        ElseIf TipKom = TipKomintent.Kupuvac Then
            Kom = "1"
            Sporedba = "KUPUVA^" & vbCrLf
        Else
            Kom = ""
            Sporedba = "SITE" & vbCrLf
        End If


        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                Sporedba = Sporedba & "Tip na nalog: " & TipNal & " " & BazaTN.ImeNal & vbCrLf
            End If
        End If

        ' Either end of the range is enough to add the period line; a missing end is still passed
        ' through Konv.DateTimeVoDat.
        If DatOd <> "" Or DatDo <> "" Then
            Sporedba = Sporedba & "nalozi vo period od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & vbCrLf
        End If
        ' Unlike the lines above, this one has no trailing vbCrLf, so any line appended after it
        ' would continue on the same row.
        If BrNalOd <> "" Or BrNalDo <> "" Then
            Sporedba = Sporedba & "nalozi od " & BrNalOd & " do " & BrNalDo
        End If

        ' NaslovN2 gets the SifOrgEd line only when Podigni succeeds. The Kto part is appended
        ' after it, so an unknown SifOrgEd leaves only the Kto line in the second subtitle.
        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NaslovN2 = "Org.ed.: " & SifOrgEd & " " & BazaOE.ImeOE & vbCrLf
            End If
        End If

        If Kto <> "" Then
            Dim BazaAn As New BazaAnal
            If BazaAn.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                NaslovN2 = NaslovN2 & "Konto: " & Kto & " " & BazaAn.ImeAnal
            End If
        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                ' Type, SifOrgEd and side codes are converted with Convert.ToInt16. Text outside
                ' -32768 to 32767 throws OverflowException, and non-numeric text throws
                ' FormatException, before any query runs.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt16(TipNal)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", System.DBNull.Value))
            Else
                ' Order numbers use Convert.ToInt32 and dates use Convert.ToDateTime, so every
                ' non-empty bound must be parseable text.
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If
            If BrNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatDo)))
            End If
            If Kom = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", Convert.ToInt16(Kom)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If

        End With

        ' Unlike FinNal, the command is not executed here; it is only handed to the report, and no
        ' Orientacija is assigned.
        oIzv = New IzvPreglNal(crRepName, SPName, Naslov, Sporedba, NaslovN2)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.SpecFinNal(DaliStavki) 'SPECIFIKACIJA NA FINANSISKI NALOZI
        oIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()


    End Sub


    Public Shared Sub SpecMatNal(ByVal EkranPrinter As String, _
                                 ByVal VI As VlezIzlez, _
                                 ByVal TipKom As SpecTipKomint, _
                                 ByVal TipNal As String, _
                                 ByVal DatOd As String, _
                                 ByVal DatDo As String, _
                                 ByVal BrNalOd As String, _
                                 ByVal BrNalDo As String, _
                                 ByVal SifOrgEd As String, _
                                 ByVal PrSifOrgEd As String, _
                                 ByVal SoRabat As DaNe, _
                                 ByVal PrikStavki As DaNe, _
                                 ByVal PoOrgEd As DaNe)

        Dim SQLCom As New SqlClient.SqlCommand

        Dim Sporedba As String
        Dim NaslovN2 As String
        Dim Naslov As String
        Dim Kom As String
        Dim NaslN2 As String
        Dim Greska As Greski

        Dim DaliStavki As String
        Dim DaliPrenIzlez As String = "N"

        Dim PokaziNabavni As String = "N"
        Dim PokaziStavki As String = "N"
        Dim PokaziSoRabat As String
        Dim PokaziPoOe As String
        Dim oIzv As IzvPreglNal

        Dim crRepName As String = "crSpecMatNalV"
        Dim SPName As String = "sp_SpecifMatNal"
        Naslov = "SPECIFIKACIJA NA MATERIJALNI NALOZI"
        Kom = ""
        DaliStavki = "V"
        PokaziNabavni = "N"
        PokaziStavki = "N"
        PokaziSoRabat = "N"
        PokaziPoOe = "N"
        NaslN2 = ""
        ' PokaziNabavni follows the global TekParam.PrikNabCIzl and not any argument. The other
        ' three flags come from the DaNe arguments: D for Da and N otherwise.
        If TekParam.PrikNabCIzl = "D" Then PokaziNabavni = "D"
        If SoRabat = DaNe.Da Then PokaziSoRabat = "D"
        If PrikStavki = DaNe.Da Then PokaziStavki = "D"
        If PoOrgEd = DaNe.Da Then PokaziPoOe = "D"
        ' The issuing unit's Nabavni value is trimmed into DaliPrenIzlez, which is read below only
        ' when VI is Izlez.
        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            NaslovN2 = "Org. edinica " & SifOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NaslovN2 = NaslovN2 & " " & BazaOE.ImeOE
                DaliPrenIzlez = Konv.ObjVoStr(BazaOE.Nabavni).Trim
                NaslN2 = BazaOE.PrikNabcDet
            End If
        End If

        ' VI decides three things at once: the @VlIzl code (V, I, or DBNull for any other value),
        ' the report (crSpecMatNalV only for Vlez, crSpecMatNalI otherwise) and the title suffix.
        If VI = VlezIzlez.Vlez Then
            DaliStavki = "V"
            crRepName = "crSpecMatNalV"
            Naslov = "SPECIFIKACIJA NA MATERIJALNI NALOZI - VLEZNI"
        ElseIf VI = VlezIzlez.Izlez Then
            DaliStavki = "I"
            crRepName = "crSpecMatNalI"
            Naslov = "SPECIFIKACIJA NA MATERIJALNI NALOZI - IZLEZNI"
        Else
            DaliStavki = ""
            crRepName = "crSpecMatNalI"
            Naslov = "SPECIFIKACIJA NA MATERIJALNI NALOZI"
        End If


        ' For example, SifOrgEd 5 with VI Izlez, and a unit whose Nabavni trims to P, gives
        ' crSpecMatNalMagC. The same unit with VI Vlez keeps crSpecMatNalV because DaliStavki is
        ' then V.
        If SifOrgEd.Trim <> "" AndAlso DaliStavki = "I" AndAlso DaliPrenIzlez = "P" Then
            crRepName = "crSpecMatNalMagC"
        End If

        ' Five TipKom values map to @Sifra_Za: Site is empty (sent as DBNull), Kupuvac 1,
        ' Dobavuvac 2, Prenosnica 3 and InterenDokument 9. Kom is sent as a string here, whereas
        ' SpecNal converts it to Int16.
        If TipKom = SpecTipKomint.Site Then
            Kom = ""
            Sporedba = "SITE" & vbCrLf
        ElseIf TipKom = SpecTipKomint.Kupuvac Then
            Kom = "1"
            Sporedba = "KUPUVA^" & vbCrLf
        ElseIf TipKom = SpecTipKomint.Dobavuvac Then
            Kom = "2"
            Sporedba = "DOBAVUVA^" & vbCrLf
        ElseIf TipKom = SpecTipKomint.Prenosnica Then
            Kom = "3"
            Sporedba = "PRENOSNICA" & vbCrLf
        ElseIf TipKom = SpecTipKomint.InterenDokument Then
            Kom = "9"
            Sporedba = "INTEREN DOKUMENT" & vbCrLf
        End If

        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                Sporedba = Sporedba & "Tip na nalog: " & TipNal & " " & BazaTN.ImeNal & vbCrLf
            End If
        End If

        If DatOd <> "" Or DatDo <> "" Then
            Sporedba = Sporedba & "nalozi vo period od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & vbCrLf
        End If
        If BrNalOd <> "" Or BrNalDo <> "" Then
            Sporedba = Sporedba & "nalozi od " & BrNalOd & " do " & BrNalDo
        End If

        ' The receiving unit is appended straight after the issuing unit's text with no line
        ' break, so with both set the second subtitle shows them on one line.
        If PrSifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(PrSifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NaslovN2 = NaslovN2 & "Org.ed.prima~: " & PrSifOrgEd & " " & BazaOE.ImeOE
            End If
        End If

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt16(TipNal)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            If PrSifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(PrSifOrgEd)))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If
            If BrNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatDo)))
            End If

            If Kom = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", Kom))
            End If
            If DaliStavki = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DaliStavki))
            End If

        End With


        ' No Orientacija is set, and the command is not run before the report is built.
        oIzv = New IzvPreglNal(crRepName, SPName, Naslov, Sporedba, NaslovN2)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        'SPECIFIKACIJA NA MATERIJALNI NALOZI
        oIzv.SpecMatNal(PokaziNabavni, PokaziSoRabat, PokaziStavki, PokaziPoOe)
        oIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub


#Region "MatNalog"

    ''' <summary>
    ''' Shows one order identified by TipNal and BrNal, with VlIzl V or I, plus a second subreport
    ''' of the same order from sp_Pregl_MatNal_PoTarifi. Which price columns show depends on the
    ''' issuing unit's settings and on TekParam.PrikNabCIzl. The discount, bar-code, item-line and
    ''' ordering flags go to the report through oIzv.MatNalog.
    ''' </summary>
    Public Shared Sub MatNalog(ByVal EkranPrinter As String, _
                               ByVal TipNal As String, _
                               ByVal BrNal As String, _
                               ByVal SifOrgEd As String, _
                               ByVal OEPrima As String, _
                               ByVal VlIzl As String, _
                               ByVal SoRabat As DaNe, _
                               ByVal Stavki As DaNe, _
                               ByVal Podr As Podreduvanje, _
                               ByVal TipDok As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim SQLCom1 As SqlClient.SqlCommand
        Dim DaliCeni As String = "D"
        Dim DaliRabat As String = "N"
        Dim sNabMagC As String = ""
        Dim DaliNabCI As String = "N"
        Dim oIzv As IzvPreglNal
        Dim Greska As Greski
        Dim crRepName As String
        Dim sSPMagBar As String = "sp_Pregled_MatNal"
        Dim BazaOE As New BazaOrgEd
        Dim BazaTN As New BazaTipNal
        Dim NaslovN As String
        Dim sNaslovG As String
        Dim sNaslN As String
        Dim PomBarKod As String = "N"
        Dim PomVertikal As String = "D"
        Dim PomVertikal1 As String = "D"
        Dim PomFirma As String = TekParam.KojaFirma.Trim
        Dim NabCIzl As String = ""

        ' Both type and number are required; if either is missing, the VnSifBrNalog message is
        ' shown and nothing is built.
        If TipNal = "" Or BrNal = "" Then
            Msg.Por("VnSifBrNalog")
            Exit Sub
        End If
        ' PomVertikal1 carries the item-line flag (N when Stavki is Ne), and PomVertikal carries
        ' the ordering: B for PoSifra, D otherwise. Both are passed only to oIzv.MatNalog.
        If Stavki = DaNe.Ne Then PomVertikal1 = "N"
        If Podr = Podreduvanje.PoSifra Then PomVertikal = "B"

        Dim TN As New BazaTipNal
        If TN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then sNaslN = TN.ImeNal
        sNaslovG = "PREGLED NA MATERIJALEN NALOG  tip " & TipNal & " (" & sNaslN & ") /" & BrNal

        If SoRabat = DaNe.Da Then DaliRabat = "D"
        ' The bar-code flag turns on for a single configured firm code read from
        ' TekParam.KojaFirma, trimmed first so padding in the setting does not matter.
        If PomFirma = "ZLEB" Then PomBarKod = "D"

        ' Any VlIzl other than V, the empty string included, picks crPrMatNalI, while @VlIzl
        ' becomes DBNull only for the empty string.
        If VlIzl = "V" Then
            crRepName = "crPrMatNalV"
        Else
            crRepName = "crPrMatNalI"
        End If

        ' BazaOE is loaded for the issuing unit, and its Nabavni, CeniSoDanok and PrikNabcDet
        ' values are copied out at once, because the same BazaOE object is reloaded below for
        ' OEPrima.
        If SifOrgEd <> "" Then
            NaslovN = "Org. edinica " & SifOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NaslovN = NaslovN & " " & BazaOE.ImeOE
                DaliNabCI = Konv.ObjVoStr(BazaOE.Nabavni).Trim
                NabCIzl = Konv.ObjVoStr(BazaOE.CeniSoDanok)
                sNabMagC = BazaOE.PrikNabcDet
            End If
        End If
        ' DaliCeni starts as D. It stays D only when the issuing unit has Nabavni D or PrikNabcDet
        ' D and TekParam.PrikNabCIzl is also D; every other case sets N. For example, Nabavni P
        ' with PrikNabcDet N falls into the Else branch and gives N.
        If DaliNabCI = "D" OrElse sNabMagC = "D" Then
            If Not TekParam.PrikNabCIzl = "D" Then
                DaliCeni = "N"
            End If
        Else : DaliCeni = "N"
        End If
        If DaliNabCI = "P" AndAlso SifOrgEd.Trim <> "" AndAlso VlIzl = "I" Then
            crRepName = "crPrMatNalIMagC"

        End If
        ' With no issuing unit, the checks above always end in N (DaliNabCI stays N and sNabMagC
        ' stays empty), so this line brings back D whenever TekParam.PrikNabCIzl is D.
        If SifOrgEd = "" Then
            If TekParam.PrikNabCIzl = "D" Then DaliCeni = "D"
        End If
        ' Reloading BazaOE here overwrites its fields with the receiving unit, which is why the
        ' issuing unit's values were copied out earlier.
        If OEPrima <> "" Then
            NaslovN = NaslovN & vbCrLf & "Org.edinica prima " & OEPrima
            If BazaOE.Podigni(OEPrima, PodigniOpcii.Postoecki, Greska) Then NaslovN = NaslovN & " " & BazaOE.ImeOE
        End If

        ' TipNal cannot be empty here because of the check at the top, so this line is always
        ' added; the title above already looked the type up once, through TN.
        If TipNal <> "" Then
            NaslovN = NaslovN & vbCrLf & "Tip na nalog " & TipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then NaslovN = NaslovN & " " & BazaTN.ImeNal
        End If

        ' NaslovN ends with the document-type list and a direction line; any VlIzl other than V
        ' gets the Izlezni line.
        If TipDok <> "" Then NaslovN += vbCrLf + "Tipovi na dokumenti: " + TipDok.Trim
        If VlIzl = "V" Then
            NaslovN += vbCrLf + "Vlezni Dokumenti"
        Else
            NaslovN += vbCrLf + "Izlezni Dokumenti"
        End If

        ' sp_Pregl_MatNal runs with TekOpc.TimeOutGolem instead of the TimeOutStd used by FinNal
        ' and SpecNal.
        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sSPMagBar
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt16(TipNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(BrNal)))

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If OEPrima = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Konv.TxtVoInt16(OEPrima)))
            End If

            If VlIzl = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzl))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", TipDok))
            End If

        End With

        ' The general title goes to both the constructor and Text; NaslovN, holding units, type,
        ' document types and direction, is the first subtitle.
        oIzv = New IzvPreglNal(crRepName, sSPMagBar, sNaslovG, NaslovN, "")

        oIzv.Text = sNaslovG
        oIzv.OutPutNa = EkranPrinter

        oIzv.PostTekRep(SQLCom)
        oIzv.MatNalog(DaliCeni, DaliRabat, PomBarKod, PomVertikal1, NabCIzl, PomVertikal)
        ' The subreport needs its own SqlCommand: ADO.NET throws ArgumentException when a
        ' SqlParameter that already belongs to one command is added to another, so the same five
        ' filters are rebuilt as new parameter objects.
        SQLCom1 = New SqlClient.SqlCommand
        With SQLCom1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_Pregled_MatNal_PoTarifi"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt16(TipNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(BrNal)))

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If OEPrima = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Konv.TxtVoInt16(OEPrima)))
            End If

            If VlIzl = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzl))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", TipDok))
            End If

        End With

        ' PostSubReport gets the second command with the procedure name, after MatNalog and before
        ' Startuvaj.
        oIzv.PostSubReport(SQLCom1, "sp_Pregled_MatNal_PoTarifi")

        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()
    End Sub


#End Region

    Public Shared Sub KngFkt(ByVal EkranPrinter As String, _
                             ByVal VlIz As VlezIzlez, _
                             ByVal DatDokOd As String, _
                             ByVal DatDokDo As String, _
                             ByVal DatNalOd As String, _
                             ByVal DatNalDo As String, _
                             ByVal SifOrgEd As String, _
                             ByVal TipNal As String, _
                             ByVal Kto As String, _
                             ByVal BrNal As String, _
                             ByVal Stavki As DaNe, _
                             ByVal GrpBy As String, _
                             ByVal wDaliTros As Boolean, _
                             ByVal KojaKnigaFakt As String, _
                             ByVal TipNalLst As String)

        Dim IzvestajKofiguracii As Boolean = True
        Dim SQLCom As SqlClient.SqlCommand

        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String
        Dim DoO As String
        Dim VertikalL As String

        Dim DokrFakt As String
        Dim StavkiKF As String
        Dim DaliStavki As String
        Dim DaliPren As String
        Dim TipEdb As String
        Dim TipEdbVnes As String


        Dim oIzv As IzvPreglNal
        Dim crRepName As String
        Dim SPName As String

        Dim Greska As Greski

        ' sJaz becomes a report-name suffix: MK gives none, and any other code X gives _X, so SR
        ' turns crPrKnigaFaktV into crPrKnigaFaktV_SR.
        Dim sJaz As String = Zemi.JazikIzv
        If sJaz <> "MK" Then sJaz = "_" & sJaz Else sJaz = ""

        crRepName = "crPrKnigaFaktV" & sJaz
        SQLCom = New SqlClient.SqlCommand
        Dim sSPAK As String = "sp_Kniga_Fakt"
        SPName = "sp_Kniga_Fakt"
        Naslov = UCase(resOpisi.GetStrRob("rt-knigafakt_V"))
        ' TipNalTros_KS is read for every Drzava but is used only by the KS part of the parameter
        ' list.
        Dim TipNalTros As String = TekParam.ZemiStr("TipNalTros_KS").Trim
        DoO = "V"
        VertikalL = "L"
        ' These TekParam settings feed the procedure directly. An empty Dokr_Vo_KnigaDDV defaults
        ' to D and an empty Dok_Od_KasStav to N, just below.
        DokrFakt = TekParam.ZemiStr("Dokr_Vo_KnigaDDV")
        StavkiKF = TekParam.ZemiStr("Dok_Od_KasStav")
        DaliPren = TekParam.ZemiStr("KnigaFakt_DaliPren")
        DaliStavki = "D"
        TipEdbVnes = TekParam.ZemiStr("EDB")
        TipEdb = TekParam.ZemiStr("DevK_TipD_CarFra")

        If DokrFakt = "" Then DokrFakt = "D"
        If StavkiKF = "" Then StavkiKF = "N"
        If Stavki = DaNe.Ne Then DaliStavki = "N"
        ' DaliPren stays D only for VlIz Izlez with the setting D; every other combination,
        ' including a blank setting, forces N.
        If VlIz <> VlezIzlez.Izlez OrElse DaliPren <> "D" Then DaliPren = "N"
        If VlIz = VlezIzlez.Invest Then
            Naslov = "LIBRIT E BLERJEVE INVESTIVE"
            DoO = "I"
            VlIz = VlezIzlez.Vlez
        End If
        ' For Vlez, BH switches to its own procedure and report and adds a title line for
        ' KojaKnigaFakt R, A, N or C. Other countries set DoO to 2 unless it is I, and CG gets
        ' crPrKnigaFaktV_CG.
        If VlIz = VlezIzlez.Vlez Then
            If TekParam.Drzava = "BH" Then
                sSPAK = "sp_Kniga_FaktVl_BH"
                SPName = "sp_KnigaFaktVl_BH"
                Naslov = "EVIDENCIJA PRIMLJENIH RA~UNA"
                crRepName = "crPrKnigaFaktV_BH"
                If KojaKnigaFakt = "R" Then Naslov += vbCrLf + "(REDOVNE ISPORUKE)"
                If KojaKnigaFakt = "A" Then Naslov += vbCrLf + "(AVANSI)"
                If KojaKnigaFakt = "N" Then Naslov += vbCrLf + "(NEREZIDENTI)"
                If KojaKnigaFakt = "C" Then Naslov += vbCrLf + "(CARINA)"
                DoO = "2"
            Else

                If DoO <> "I" Then
                    DoO = "2"
                    If TekParam.Drzava = "CG" Then
                        crRepName = "crPrKnigaFaktV_CG"
                    Else : crRepName = "crPrKnigaFaktV" & sJaz
                    End If

                End If
            End If
        ElseIf VlIz = VlezIzlez.Izlez Then
            ' The BH Izlez title has no C line. Elsewhere DoO is 1 and the title comes from
            ' rt-knigafakt_I.
            If TekParam.Drzava = "BH" Then
                sSPAK = "sp_Kniga_FaktIzl_BH"
                SPName = "sp_KnigaFaktIzl_BH"
                Naslov = "EVIDENCIJA IZDANIH RA~UNA"
                crRepName = "crPrKnigaFaktI_BH"
                If KojaKnigaFakt = "R" Then Naslov += vbCrLf + "(REDOVNE ISPORUKE)"
                If KojaKnigaFakt = "A" Then Naslov += vbCrLf + "(AVANSI)"
                If KojaKnigaFakt = "N" Then Naslov += vbCrLf + "(NEREZIDENTI)"
            Else
                DoO = "1"
                Naslov = UCase(resOpisi.GetStrRob("rt-knigafakt_I"))
                If TekParam.Drzava = "CG" Then
                    crRepName = "crPrKnigaFaktI_CG"
                Else : crRepName = "crPrKnigaFaktI" & sJaz
                End If
            End If
        End If
        ' This Drzava chain runs after the direction branch and overrides it. SR and HR replace
        ' procedure, report and title for both directions, so only the DoO set above survives from
        ' it.
        If TekParam.Drzava = "SR" Then
            If VlIz = VlezIzlez.Izlez Then
                sSPAK = "sp_Kniga_FaktIzlSR"
                SPName = "sp_Kniga_FaktIzlSR"
                Naslov = UCase(resOpisi.GetStrRob("rt-kng_iz_fakt"))
                crRepName = "crPrKnigaFaktID" & sJaz

            Else
                sSPAK = "sp_Kniga_FaktVlSR"
                SPName = "sp_Kniga_FaktVlSR"
                Naslov = UCase(resOpisi.GetStrRob("rt-kng_vl_fakt"))
                crRepName = "crPrKnigaFaktVD" & sJaz
            End If
        ElseIf TekParam.Drzava = "HR" Then
            If VlIz = VlezIzlez.Izlez Then
                sSPAK = "sp_Kniga_FaktIzl_HR"
                SPName = "sp_Kniga_FaktIzl_HR"
                Naslov = "KNJIGA IZDANIH (IZLAZNIH RA^UNA)"
                crRepName = "crPrKnigaFaktID" & sJaz
            Else
                sSPAK = "sp_Kniga_FaktVl_HR"
                SPName = "sp_Kniga_FaktVl_HR"
                Naslov = "KNJIGA PRIMLJENIH (ULAZNIH RA^UNA)"
                crRepName = "crPrKnigaFaktVD" & sJaz
            End If
        ElseIf TekParam.Drzava = "KS" Then
            If wDaliTros = True Then
                sSPAK = "sp_Kniga_Fakt_KS"
                SPName = "sp_Kniga_Fakt"
                DoO = "2"
                KojaKnigaFakt = "S"
                Naslov = "LIBRI I SHPENZIMEVE"
                crRepName = "crPrKnigaFaktV" & sJaz
            Else
                If DoO = "2" Then
                    Naslov = "LIBRI I BLERJES"
                    KojaKnigaFakt = "H"
                ElseIf DoO = "1" Then
                    Naslov = "LIBRI I SHITJES"
                    KojaKnigaFakt = "D"
                Else
                    DoO = "2"
                    KojaKnigaFakt = "I" 'inv
                    Naslov = "LIBRI I INVESTIMEVE"
                End If
                sSPAK = "sp_Kniga_Fakt_KS"

            End If
        ElseIf TekParam.Drzava = "MK" Then
            ' MK with wDaliTros switches to sp_Kniga_Fakt_tr and forces EkranPrinter to G, so the
            ' form is shown whatever output the caller asked for.
            If wDaliTros = True Then
                sSPAK = "sp_Kniga_Fakt_tr"
                SPName = "sp_Kniga_Fakt_tr"
                Naslov = "KNIGA NA TROSOCI"
                EkranPrinter = "G"
            End If

        Else
            ' Every Drzava outside this chain, BH and CG included, lands here. BH never sends
            ' @Sifra_Za, so for BH the reset DoO reaches only KngFakt.
            If wDaliTros = True Then DoO = "V"
        End If


        ' NaslN collects SifOrgEd and both date ranges, and NaslN1 collects TipNal, BrNal and Kto;
        ' the last line of each has no trailing break.
        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NaslN = SifOrgEd & " " & BazaOE.ImeOE & vbCrLf
            End If
        End If

        If DatDokOd <> "" Or DatDokDo <> "" Then
            NaslN = NaslN & resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        End If
        If DatNalOd <> "" Or DatNalDo <> "" Then
            NaslN = NaslN & resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)
        End If

        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                NaslN1 = NaslN1 & resOpisi.GetStrRob("p-tipnal") & TipNal & " " & BazaTN.ImeNal & vbCrLf
            End If
        End If
        If BrNal <> "" Then
            NaslN1 = NaslN1 & resOpisi.GetStrRob("p-brnal") & BrNal & vbCrLf
        End If

        If Kto <> "" Then
            Dim BazaAnal As New BazaAnal
            If BazaAnal.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                NaslN1 = NaslN1 & Kto & " " & BazaAnal.ImeAnal
            End If
        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sSPAK
            ' These three parameters are left out only for KS with wDaliTros.
            If Not (TekParam.Drzava = "KS" And wDaliTros) Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dok_Od_Dokr", DokrFakt))
                .Parameters.Add(New SqlClient.SqlParameter("@Dok_Od_KasStav", StavkiKF))
                .Parameters.Add(New SqlClient.SqlParameter("@DaliPrenIzlez", DaliPren))
            End If
            ' @KojaKnigaFakt goes to BH and KS. @Sifra_Za goes to KS and to every Drzava outside
            ' SR, BH and KS, so SR receives neither.
            If TekParam.Drzava = "SR" OrElse TekParam.Drzava = "BH" OrElse TekParam.Drzava = "KS" Then
                If TekParam.Drzava = "BH" OrElse TekParam.Drzava = "KS" Then
                    If KojaKnigaFakt = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@KojaKnigaFakt", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@KojaKnigaFakt", KojaKnigaFakt))
                    End If
                    If TekParam.Drzava = "KS" Then
                        If DoO = "" Then
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", System.DBNull.Value))
                        Else
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DoO))
                        End If
                    End If
                End If
            Else
                If DoO = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DoO))
                End If
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If


            If BrNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", System.DBNull.Value))
            Else
                ' BrNal uses Konv.ObjVoInt, while TipNal and SifOrgEd use Convert.ToInt32, which
                ' throws FormatException on non-numeric text.
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.ObjVoInt(BrNal)))
            End If


            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If
            ' IzvestajKofiguracii is always True, so this sends @TipNalTros for KS with wDaliTros
            ' or for KS without it when DoO is 2. An empty TipNalTros_KS setting never sends it.
            If TekParam.Drzava = "KS" Then
                If TipNalTros <> "" Then
                    If wDaliTros = IzvestajKofiguracii OrElse (Not wDaliTros AndAlso DoO = "2") Then
                        .Parameters.Add(New SqlClient.SqlParameter("@TipNalTros", TipNalTros))
                    End If
                End If
            End If
            ' @KoiNal carries TipNalLst for KS only; an empty list becomes DBNull.
            If TekParam.Drzava = "KS" Then
                If TipNalLst = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiNal", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiNal", TipNalLst))
                End If
            End If

        End With

        oIzv = New IzvPreglNal(crRepName, SPName, Naslov, NaslN, NaslN1)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = VertikalL
        oIzv.PostTekRep(SQLCom)
        oIzv.KngFakt(DoO, DaliStavki, GrpBy)

        ' Outside BH the report starts with a key: KS_T for KS with wDaliTros, otherwise KS_I for
        ' Izlez and KS_V for the rest, for every non-BH Drzava. Before that, SR and HR receive the
        ' EDB setting, HR also BrDejnost, and MK with Vlez gets DevK_TipD_CarFra as a number
        ' through TipDok.
        If Not (TekParam.Drzava = "BH") Then
            If TekParam.Drzava = "SR" Then
                oIzv.EDB(TipEdbVnes) 'ova ne treba vo Bosna
            ElseIf TekParam.Drzava = "MK" AndAlso VlIz = VlezIzlez.Vlez Then
                oIzv.TipDok(Konv.ObjVoInt(TipEdb))
            End If
            If TekParam.Drzava = "HR" Then

                oIzv.EDB(TipEdbVnes) 'ova ne treba vo Bosna
                Dim StrIzv As String = ""
                StrIzv = TekParam.ZemiStr("BrDejnost")
                oIzv.BrDejnost(StrIzv)

            End If

            If wDaliTros And TekParam.Drzava = "KS" Then
                oIzv.Startuvaj("KS_T")
            Else
                If VlIz = VlezIzlez.Izlez Then
                    oIzv.Startuvaj("KS_I")
                Else
                    oIzv.Startuvaj("KS_V")
                End If
            End If
        Else

            oIzv.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_Subanal_Sintetika for an optional date range, TipNal and Kto; SoSaldo reaches only
    ''' the report, through SporAFDGK.
    ''' </summary>
    Public Shared Sub KompAfdGk(ByVal EkranPrinter As String, _
                                ByVal DatNalOd As String, _
                                ByVal DatNalDo As String, _
                                ByVal Kto As String, _
                                ByVal TipNal As String, _
                                ByVal SoSaldo As DaNe)


        Dim SQLCom As New SqlClient.SqlCommand
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String
        Dim oIzv As IzvPreglNal

        Dim crRepName As String = "crKompAFDGK"
        Dim SPName As String = "sp_Subanal_Sintetika"

        Dim Greska As Greski
        Naslov = "SPOREDBA NA FINANSISKI I NALOZI OD GLAVNA KNIGA"

        ' NaslN holds the Kto line and NaslN1 the dates and TipNal; each stays unassigned when its
        ' filters are empty or the lookup fails.
        If Kto <> "" Then
            Dim BazaAn As New BazaAnal
            If BazaAn.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                NaslN = "Konto: " & Kto & " " & BazaAn.ImeAnal
            End If
        End If

        If DatNalOd <> "" Or DatNalDo <> "" Then
            NaslN1 = "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
        End If
        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                NaslN1 = NaslN1 & "Tip nalog: " & TipNal & " " & BazaTN.ImeNal
            End If
        End If

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPName
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If


        End With

        oIzv = New IzvPreglNal(crRepName, SPName, Naslov, NaslN, NaslN1)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.SporAFDGK(SoSaldo)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()
    End Sub


    Public Shared Sub PreglNalogPoOrgEd(ByVal EkranPrinter As String, _
                                   ByVal Sifra_Nal As String, _
                                   ByVal Broj_Nal As String, _
                                   ByVal OrgEd As String, _
                                   ByVal DatumNal As String, _
                                   ByVal DatumNalDo As String, _
                                   ByVal TDolu1 As String, _
                                   ByVal TDolu2 As String, _
                                   ByVal KoiOE As String, _
                                   ByVal KoiKta As String)


        Dim PomNaslov As String
        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal

        Dim sDatNalog As String = DatumNal
        Dim PomStr As String

        Dim BazaTN As BazaTipNal
        Dim DaliDev As String = "N"

        Dim crRepName As String = "crPreglNalPoOrgEd"
        Dim SPName As String = "sp_Pregl_Nalog_Datum"

        Dim DaliStavki As String = "N"
        Dim Greska As Greski
        Dim ImeNal As String

        ' Only the type is mandatory; Broj_Nal appears only in the title and is never a parameter.
        If Sifra_Nal = "" Then
            Msg.Por("VnSifNalog")
            Exit Sub
        End If

        BazaTN = New BazaTipNal
        If BazaTN.Podigni(Sifra_Nal, PodigniOpcii.Postoecki, Greska) Then ImeNal = BazaTN.ImeNal
        PomStr = "PREGLED NA NALOG  tip " & Sifra_Nal & " (" & ImeNal & ")  broj " & Broj_Nal

        ' PomNaslov starts with the KoiKta line; when that is empty, the later lines begin with
        ' vbCrLf, leaving a leading break in the subtitle.
        If KoiKta <> "" Then PomNaslov = "Konta: " & KoiKta
        If KoiOE <> "" Then PomNaslov = PomNaslov & vbCrLf & "Gr. org. ed.: " & KoiOE
        If OrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                PomNaslov = PomNaslov & vbCrLf & OrgEd & "  " & BazaOE.ImeOE
            End If
        End If
        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPName
            .Parameters.Add(New SqlClient.SqlParameter("@SoGrOrg", "D"))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(Sifra_Nal)))
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If

            If KoiKta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Kta", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Kta", KoiKta))
            End If


            ' Both dates go through Konv.ObjVoDate and are always sent, never as DBNull, unlike
            ' the optional filters above.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nalog_Od", Konv.ObjVoDate(DatumNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nalog_Do", Konv.ObjVoDate(DatumNalDo)))

        End With

        ' The report object is given sp_Pregl_Nalog_SubAn as its procedure name while the command
        ' runs sp_Pregl_Nalog_Datum. PrNal receives the start date with empty per-unit flags, and
        ' Grupiraj receives the fixed N.
        oIzv = New IzvPreglNal(crRepName, "sp_Pregl_Nalog_SubAn", PomStr, PomNaslov, "")
        oIzv.Text = PomStr
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.PrNal(sDatNalog, "", "", TDolu1, TDolu2)
        oIzv.Grupiraj(DaliStavki)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub


    ''' <summary>
    ''' Prints one order by type and number or, with DadenNalog Da, one type over a date range.
    ''' KakovIzv and PoDivizii pick report and procedure. In single mode the procedure runs first to
    ''' return the order date and DaliDev, and DaliDev D switches to the Dev layouts. For Detalen, a
    ''' draft routine can be registered with the report.
    ''' </summary>
    Public Shared Sub PreglNalog(ByVal EkranPrinter As String, _
                                   ByVal Sifra_Nal As String, _
                                   ByVal Broj_Nal As String, _
                                   ByVal BrojNaKopii As Integer, _
                                   ByVal KakovIzv As KakovReport, _
                                   ByVal OrgEd As String, _
                                   ByVal PoOrgEd As DaNe, _
                                   ByVal PoOrgEdPrima As DaNe, _
                                   ByVal Strana As DaNe, _
                                   ByVal DadenNalog As DaNe, _
                                   ByVal DatumNal As String, _
                                   ByVal DatumNalDo As String, _
                                   ByVal TDolu1 As String, _
                                   ByVal TDolu2 As String, _
                                   ByVal Grupiraj As DaNe, _
                                   ByVal PoDivizii As DaNe, _
                                   ByVal KoiOe As String)


        ' A copy count below 1 returns before anything is built; otherwise the count is passed to
        ' KolkuKopii.
        If BrojNaKopii < 1 Then Exit Sub

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal

        Dim sDatNalog As String = DatumNal ' noviot datum - ako e devizen vo prav kurs
        Dim PomStr As String

        Dim BazaTN As BazaTipNal
        Dim DaliDev As String = "N"
        Dim Vertikalno As String = "P"
        Dim DaliPoOE As String = "N"
        Dim DaliOESt As String = "N"
        Dim DaliStavki As String = "N"
        Dim PomTxt1 As String = TekParam.ZemiStr("PreglNal_Tekst1")
        Dim PomTxt2 As String = TekParam.ZemiStr("PreglNal_Tekst2")
        Dim PomDivKako As String = TekParam.ZemiStr("PreglNal_DivKakoTros")

        Dim crRepName As String = "crPreglNalSubAn"
        Dim SPName As String = "sp_Pregl_Nalog_SubAn"
        Dim SPName1 As String = "sp_Pregl_Nalog_SubAn"
        Dim Greska As Greski
        Dim ImeNal As String

        ' DaliStavki starts from Grupiraj, and some PoDivizii layouts below force it to D.
        If Grupiraj = DaNe.Da Then DaliStavki = "D"

        ' Blank footer texts fall back to the PreglNal_Tekst1 and PreglNal_Tekst2 settings; text
        ' made only of spaces counts as blank.
        If TDolu1.Trim = "" Then TDolu1 = PomTxt1
        If TDolu2.Trim = "" Then TDolu2 = PomTxt2

        ' Single mode needs both type and number. Date mode needs only the type and switches to
        ' sp_Pregl_Nalog_Datum, but the KakovIzv branch below runs later and replaces that with
        ' sp_Pregl_Nalog_SubAn_Divizii when PoDivizii is Da.
        If DadenNalog = DaNe.Ne Then
            If Sifra_Nal = "" Or Broj_Nal = "" Then
                Msg.Por("VnSifBrNalog")
                Exit Sub
            End If
        Else
            If Sifra_Nal = "" Then
                Msg.Por("VnSifNalog")
                Exit Sub
            End If

            SPName = "sp_Pregl_Nalog_Datum"
        End If

        BazaTN = New BazaTipNal
        If BazaTN.Podigni(Sifra_Nal, PodigniOpcii.Postoecki, Greska) Then ImeNal = BazaTN.ImeNal
        PomStr = resOpisi.GetStrRob("rt-preglnal_tip") & Sifra_Nal & " (" & ImeNal & ")  " & resOpisi.GetStrRob("fa-br").ToLower & " " & Broj_Nal

        ' PoOrgEdPrima is tested second, so with both flags Da, DaliPoOE ends as P.
        If PoOrgEd = DaNe.Da Then DaliPoOE = "D"
        If PoOrgEdPrima = DaNe.Da Then DaliPoOE = "P"
        If Strana = DaNe.Da Then DaliOESt = "D"
        ' KakovIzv picks the report: PoUplati crPreglNalSubAnPoKta, Detalen crPreglNalSubAnDet,
        ' Skraten crPreglNalSubAnSint, and any other value keeps crPreglNalSubAn. PoDivizii
        ' switches to the _Div report and the Divizii procedure for both names, and for PoUplati
        ' also forces DaliStavki to D.
        If KakovIzv = KakovReport.PoUplati Then
            crRepName = "crPreglNalSubAnPoKta"
            If PoDivizii = DaNe.Da Then
                SPName = "sp_Pregl_Nalog_SubAn_Divizii"
                SPName1 = "sp_Pregl_Nalog_SubAn_Divizii"
                DaliStavki = "D"
                crRepName = "crPreglNalSubAnPoKta_Div"
            End If
        ElseIf KakovIzv = KakovReport.Detalen Then
            crRepName = "crPreglNalSubAnDet"
            If PoDivizii = DaNe.Da Then
                SPName = "sp_Pregl_Nalog_SubAn_Divizii"
                SPName1 = "sp_Pregl_Nalog_SubAn_Divizii"
                crRepName = "crPreglNalSubAnDet_Div"
            End If
        ElseIf KakovIzv = KakovReport.Skraten Then
            crRepName = "crPreglNalSubAnSint"
            If PoDivizii = DaNe.Da Then
                SPName = "sp_Pregl_Nalog_SubAn_Divizii"
                SPName1 = "sp_Pregl_Nalog_SubAn_Divizii"
                crRepName = "crPreglNalSubAnSint_Div"
            End If
        End If

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(Sifra_Nal)))
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOe = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOe))
            End If

            ' Single mode declares @Datum_Nalog and @DaliDev as outputs and executes now, before
            ' the report exists, so their values can choose the layout. Date mode sends the range
            ' and @SoGrOrg N instead and reads nothing back.
            If DadenNalog = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.TxtVoInt(Broj_Nal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nalog", SqlDbType.DateTime))
                .Parameters("@Datum_Nalog").Value = Date.Today
                .Parameters("@Datum_Nalog").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@DaliDev", SqlDbType.Char, 1))
                .Parameters("@DaliDev").Value = ""
                .Parameters("@DaliDev").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                ' A DBNull date leaves sDatNalog empty; otherwise the returned date replaces the
                ' caller's DatumNal for the heading passed to PrNal.
                If .Parameters("@Datum_Nalog").Value Is DBNull.Value Then
                    sDatNalog = ""
                Else
                    sDatNalog = Konv.DateTimeVoDat(Konv.ObjVoStr(.Parameters("@Datum_Nalog").Value))
                End If
                DaliDev = Konv.ObjVoStr(.Parameters("@DaliDev").Value)

            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nalog_Od", Konv.ObjVoDate(DatumNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nalog_Do", Konv.ObjVoDate(DatumNalDo)))
                .Parameters.Add(New SqlClient.SqlParameter("@SoGrOrg", "N"))

            End If


        End With


        ' DaliDev D switches to the Dev report of the same kind. Landscape stays for Detalen and
        ' for the generic crPrNalSubAnDev, while PoUplati and Skraten go back to portrait. Under
        ' PoDivizii all three force DaliStavki to D. SPName is reassigned after CommandText was
        ' set, so only SPName1 reaches the report constructor.
        If DaliDev = "D" Then
            Vertikalno = "L"
            If KakovIzv = KakovReport.PoUplati Then
                crRepName = "crPrNalSubAnPoKtaDev"
                Vertikalno = "P"
                If PoDivizii = DaNe.Da Then
                    SPName = "sp_Pregl_Nalog_SubAn_Divizii"
                    SPName1 = "sp_Pregl_Nalog_SubAn_Divizii"
                    DaliStavki = "D"
                    crRepName = "crPrNalSubAnPoKtaDev_Div"
                End If
            ElseIf KakovIzv = KakovReport.Detalen Then
                crRepName = "crPrNalSubAnDetDev"
                If PoDivizii = DaNe.Da Then
                    SPName = "sp_Pregl_Nalog_SubAn_Divizii"
                    SPName1 = "sp_Pregl_Nalog_SubAn_Divizii"
                    DaliStavki = "D"
                    crRepName = "crPrNalSubAnDetDev_Div"
                End If

            ElseIf KakovIzv = KakovReport.Skraten Then
                Vertikalno = "P"
                crRepName = "crPrNalSubAnSintDev"
                If PoDivizii = DaNe.Da Then
                    SPName = "sp_Pregl_Nalog_SubAn_Divizii"
                    SPName1 = "sp_Pregl_Nalog_SubAn_Divizii"
                    DaliStavki = "D"
                    crRepName = "crPrNalSubAnSintDev_Div"
                End If
            Else
                crRepName = "crPrNalSubAnDev"
            End If
        End If

        oIzv = New IzvPreglNal(crRepName, SPName1, PomStr, "", "")
        ' The draft routine applies only when draft_preglnal is D and the layout is Detalen;
        ' DraftPreglNalog is then registered through RutinaPecatiDraft as an AddressOf delegate.
        Dim DraftIzlez As Boolean = (TekParam.ZemiStr("draft_preglnal") = "D")
        If DraftIzlez AndAlso KakovIzv = KakovReport.Detalen Then
            oIzv.DraftDali = True
            oIzv.RutinaPecatiDraft = AddressOf DraftPreglNalog
        End If
        oIzv.KolkuKopii = BrojNaKopii

        oIzv.Text = PomStr
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = Vertikalno
        oIzv.PostTekRep(SQLCom)

        oIzv.PrNal(sDatNalog, DaliPoOE, DaliOESt, TDolu1, TDolu2)
        ' Grupiraj runs for the PoDivizii layouts of PoUplati and Skraten and for Detalen without
        ' DaliDev D. Detalen with DaliDev D, and every other combination, skips it.
        If (KakovIzv = KakovReport.PoUplati AndAlso PoDivizii = DaNe.Da) _
                   OrElse (KakovIzv = KakovReport.Skraten AndAlso PoDivizii = DaNe.Da) _
                   OrElse (KakovIzv = KakovReport.Detalen AndAlso DaliDev <> "D") Then
            oIzv.Grupiraj(DaliStavki)
        End If

        ' Under PoDivizii the PreglNal_DivKakoTros setting goes to Prikazi before the report
        ' starts.
        If PoDivizii = DaNe.Da Then oIzv.Prikazi(PomDivKako)
        oIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub

    ''' <summary>
    ''' Callback registered by PreglNalog that prints the first table of the report's data set as
    ''' fixed-width text through PrnDraft. It prints a header from TekParam, the title and order
    ''' date, one row per record and closing totals. Each row's Dolzi/Pobaruva pair comes from the F
    ''' columns when usable, otherwise from the S columns, and running sums produce the totals.
    ''' </summary>
    Private Shared Sub DraftPreglNalog(ByVal KojIzv As IzvPreglOpst, ByVal dsTek As DataSet)
        Dim SmetkaP As String = Zemi.SmetkaPrn
        Dim BrRedFaktVis As Short = Konv.TxtVoInt16(Zemi.DraftFaktVis)
        Dim BrRedFaktSir As Short = Konv.TxtVoInt16(Zemi.DraftFaktSir)
        Dim DraftSmet As PrnDraft.DraftPrn = New PrnDraft.DraftPrnClass
        Dim NazFir As String = TekParam.ImePret
        Dim AdrFir As String = TekParam.AdresaPret
        Dim SubanRed As String
        Dim KoiIzv As IzvPreglNal
        Dim dtVo As DataTable
        Dim iBr As Integer
        Dim iBrOd As Integer

        ' The cast is needed to reach sDatNal on IzvPreglNal; CType throws InvalidCastException
        ' for any other IzvPreglOpst subtype.
        KoiIzv = CType(KojIzv, IzvPreglNal)

        ' Printer name, height and width come from Zemi settings, with the sizes converted to
        ' Short by Konv.TxtVoInt16.
        DraftSmet.PostaviPrinter(SmetkaP, BrRedFaktVis, BrRedFaktSir)

        DraftSmet.PostaviFont("Elt")

        If NazFir.Trim <> "" Then
            DraftSmet.PecatiRed(4, NazFir)
        End If
        DraftSmet.SkokniRed()
        If AdrFir.Trim <> "" Then
            DraftSmet.PecatiRed(4, AdrFir)
        End If
        ' Each rule is 136 dashes: PadLeft(136, "-"c) on a one-dash string pads it to that total
        ' width.
        DraftSmet.PecatiRed(0, "-".PadLeft(136, "-"c))
        DraftSmet.SkokniRed()
        DraftSmet.SkokniRed()

        DraftSmet.PostaviNeDraftFont(TekProm.fontTek, 12)
        DraftSmet.PecatiRed(20, KojIzv.sNslRep)
        DraftSmet.PostaviFont("Normal")

        DraftSmet.SkokniRed()
        DraftSmet.PecatiRed(5, "Datum na nalog: " & KoiIzv.sDatNal)

        DraftSmet.SkokniRed()

        DraftSmet.PostaviFont("Condensed")

        ' The header widths mirror the data rows: 6, 10, 7, 6, 12, 12 and 20, then two 15-wide
        ' amounts, 103 characters before the 25-character name column.
        SubanRed = "Reden".PadRight(6) & _
                   "Konto".PadRight(10) & _
                   "Suban.".PadRight(7) & _
                   "Org.".PadLeft(6) & _
                   "Datum".PadRight(12) & _
                   "Valuta".PadRight(12) & _
                   "Opis".PadRight(20) & _
                   "Dolzi".PadLeft(15) & _
                   "Pobaruva".PadLeft(15)

        DraftSmet.PecatiRed(0, "-".PadLeft(136, "-"c))
        DraftSmet.PecatiRed(0, SubanRed)
        DraftSmet.PecatiRed(0, "-".PadLeft(136, "-"c))

        Dim cKonto, crOrg, cKupDob, cSifraDok, BrDok As String
        Dim dtDataBaza, crRokVal, imeKup, crDok As String
        Dim RokVal As Double
        Dim dtDolzi, dtPobaruva, VkSaldoDolzi, VkSaldoPobaruva As Decimal
        Dim dtDolD, dtPobD, VkSD, VkSP As Decimal
        Dim iDolzi, iPobar, iDD, iPD As Decimal
        Dim VkDolzi, VkPobaruva, VkDD, VkPD As Decimal
        Dim dSaldo, dSaldoD As Decimal

        ' Only Tables(0) is read; an empty table prints the headers followed by zero totals.
        dtVo = dsTek.Tables(0)
        iBr = dtVo.Rows.Count

        For iBrOd = 0 To iBr - 1


            Dim dcolS As DataRow = dtVo.Rows(iBrOd)

            With dcolS

                ' Row numbers are 1-based: index 0 prints as 1.
                SubanRed = Konv.ObjVoStr(iBrOd + 1)

                cKonto = Konv.ObjVoStr(.Item("Kto_Anal"))
                cKupDob = Konv.ObjVoStr(.Item("Sifra_Kup"))
                crOrg = Konv.ObjVoStr(.Item("Sifra_OE"))

                ' When FDatum is present it is the base date and Rok is the term. Without it,
                ' Datum_dok is used and the term is 0, so the second date column equals the first.
                If .Item("FDatum") Is DBNull.Value Then
                    dtDataBaza = Format(Convert.ToDateTime(.Item("Datum_dok")), "dd/MM/yyyy")
                Else
                    dtDataBaza = Format(Convert.ToDateTime(.Item("FDatum")), "dd/MM/yyyy")
                End If

                If .Item("FDatum") Is DBNull.Value Then
                    RokVal = 0
                Else
                    RokVal = Convert.ToDouble(.Item("Rok"))
                End If

                ' The due column adds RokVal days to the base date. For example, day 10 of a month
                ' with Rok 15 prints day 25 of that month.
                crRokVal = Format(DateAdd(DateInterval.Day, RokVal, Convert.ToDateTime(dtDataBaza)), "dd/MM/yyyy")


                ' The name falls back to ImeAnal when ImeKup is DBNull or blank, and two leading
                ' spaces separate it from the Pobaruva amount.
                If .Item("ImeKup") Is DBNull.Value Or Konv.ObjVoStr(.Item("ImeKup")).Trim = "" Then
                    imeKup = "  " & Konv.ObjVoStr(.Item("ImeAnal"))
                Else
                    imeKup = "  " & Konv.ObjVoStr(.Item("ImeKup"))
                End If
                cSifraDok = Konv.ObjVoStr(.Item("Sifra_dok"))
                BrDok = Konv.ObjVoStr(.Item("Broj_dok"))
                ' Codes outside 801 to 808 print as unit-code/number: Sifra_OE 3, Sifra_dok 500
                ' and Broj_dok 12 give "3-500/12  ". Codes 801 to 808 print only Broj_dok, and a
                ' DBNull code prints nothing.
                If .Item("Sifra_dok") IsNot DBNull.Value Then
                    If Konv.ObjVoInt(cSifraDok) < 801 Or Konv.ObjVoInt(cSifraDok) > 808 Then
                        crDok = Konv.ObjVoStr(.Item("Sifra_OE")) & "-" & cSifraDok & "/" & BrDok & "  "
                    Else
                        crDok = BrDok
                    End If
                Else
                    crDok = ""
                End If

                ' A blank Brojdok appends Opis instead, and a filled one is appended only for
                ' codes outside 801 to 808. PadRight(20) below does not shorten longer text, so a
                ' long value moves the amounts to the right.
                If .Item("Brojdok") Is DBNull.Value Or Konv.ObjVoStr(.Item("Brojdok")).Trim = "" Then
                    crDok = crDok & Konv.ObjVoStr(.Item("Opis"))
                Else
                    If Konv.ObjVoInt(cSifraDok) < 801 Or Konv.ObjVoInt(cSifraDok) > 808 Then crDok = crDok & Konv.ObjVoStr(.Item("Brojdok")).Trim

                End If
                dtDolzi = Konv.ObjVoDec(.Item("FDolzi"))
                dtPobaruva = Konv.ObjVoDec(.Item("FPobar"))
                VkSaldoDolzi = Konv.ObjVoDec(.Item("SDolzi"))
                VkSaldoPobaruva = Konv.ObjVoDec(.Item("SPobar"))

                dtDolD = Konv.ObjVoDec(.Item("FDolDev"))
                dtPobD = Konv.ObjVoDec(.Item("FPobDev"))
                VkSD = Konv.ObjVoDec(.Item("SDolDev"))
                VkSP = Konv.ObjVoDec(.Item("SPobDev"))


                ' FDolzi/FPobar are used when both are present and their sum is nonzero; otherwise
                ' SDolzi/SPobar stand in. For example, FDolzi 0, FPobar 0 and SDolzi 120 print 120
                ' in the Dolzi column. The Dev pair below follows the same rule.
                If .Item("FDolzi") Is DBNull.Value Or .Item("FPobar") Is DBNull.Value Then
                    iDolzi = VkSaldoDolzi
                    iPobar = VkSaldoPobaruva
                Else
                    If (dtDolzi + dtPobaruva) <> 0 Then
                        iDolzi = dtDolzi
                        iPobar = dtPobaruva
                    Else
                        iDolzi = VkSaldoDolzi
                        iPobar = VkSaldoPobaruva
                    End If
                End If

                If .Item("FDolDev") Is DBNull.Value Or .Item("FPobDev") Is DBNull.Value Then
                    iDD = VkSD
                    iPD = VkSP
                Else
                    If (dtDolD + dtPobD) <> 0 Then
                        iDD = dtDolD
                        iPD = dtPobD
                    Else
                        iDD = VkSD
                        iPD = VkSP
                    End If
                End If

                ' Running sums: rows of 100/0 and then 0/40 give VkDolzi 100, VkPobaruva 40 and
                ' dSaldo 60 after the second row. The Saldo line prints the value reached at the
                ' last row.
                VkDolzi = VkDolzi + iDolzi
                VkPobaruva = VkPobaruva + iPobar
                VkDD = VkDD + iDD
                VkPD = VkPD + iPD

                dSaldo = VkDolzi - VkPobaruva

                dSaldoD = VkDD - VkPD

            End With
            ' The amounts use "#,###,###0.00", so 1234.5 prints as 1,234.50, right-aligned in 15
            ' characters; Mid cuts the name to 25.
            SubanRed = SubanRed.PadRight(6) & _
                     cKonto.PadRight(10) & _
                     cKupDob.PadRight(7) & _
                     crOrg.PadRight(6) & _
                     dtDataBaza.PadRight(12) & _
                     crRokVal.PadRight(12) & _
                     crDok.PadRight(20) & _
                     Format(iDolzi, "#,###,###0.00").PadLeft(15) & _
                     Format(iPobar, "#,###,###0.00").PadLeft(15) & _
                     Mid(imeKup.PadRight(25), 1, 25)

            DraftSmet.PecatiRed(0, SubanRed)
            DraftSmet.PecatiRed(0, "-".PadLeft(136, "-"c))

        Next

        DraftSmet.PecatiRed(0, "-".PadLeft(136, "-"c))

        ' Sixty-one spaces plus the 12-character label place the totals at column 73, the same
        ' offset as the Dolzi column in every row (6+10+7+6+12+12+20).
        DraftSmet.PecatiRed(0, "".PadLeft(61) & "Vkupno:     " & Format(VkDolzi, "#,###,###0.00").PadLeft(15) & Format(VkPobaruva, "#,###,###0.00").PadLeft(15))

        DraftSmet.PecatiRed(0, "".PadLeft(61) & "Saldo:      " & Format(dSaldo, "#,###,###0.00").PadLeft(15))

        ' ZavrsiPrinter closes the draft job; Application.DoEvents then processes pending window
        ' messages before control returns.
        DraftSmet.ZavrsiPrinter(0, "")
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Prints a card for Kto_Anal, optionally as a synthetic card, in the Dev layout, by divisions,
    ''' grouped PoNalog, with SoSubAnal, or over ParalBazi. Report, procedure and orientation are
    ''' chosen in layered steps, and each later step overrides the earlier ones. SPNaziv is the
    ''' procedure that actually runs, while SPName is the name handed to the report, and the two
    ''' differ for the division and PovekeBazi variants.
    ''' </summary>
    Public Shared Sub AnalKartKto(ByVal EkranPrinter As String, _
                              ByVal Kto_Anal As String, _
                        ByVal ImeKonto As String, _
                         ByVal DatNal_Od As String, _
                         ByVal DatNal_Do As String, _
                         ByVal DatDok_Od As String, _
                         ByVal DatDok_Do As String, _
                         ByVal SifOrgEd As String, _
                         ByVal Analiticki As DaNe, _
                         ByVal KojReport As KakovReport, _
                         ByVal GrpBy As String, _
                         ByVal Podr As Podreduvanje, _
                         ByVal DevKart As DaNe, _
                         ByVal SoSubAnal As DaNe, _
                         ByVal Komint As String, _
                         ByVal TekGod As Integer, _
                         ByVal PrikStavki As DaNe, _
                         ByVal TipNal As String, _
                         ByVal Valuta As String, _
                         ByVal Divizija As String, _
                         ByVal GOrgEd As String, _
                         ByVal PoDivizii As DaNe, _
                         ByVal ParalBazi As String, _
                         ByVal SifTrosM As String, _
                         ByVal SifTrosV As String, _
                         ByVal Sif4Tros As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal
        Dim DaliPrikStavki As String
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String
        Dim sVL As String

        Dim PodredByDat As String

        Dim DaliPromet As String
        Dim ddd As String
        Dim crRepName As String = "crAnalKartKto"
        Dim SPNaziv As String = "sp_AnalKart"
        Dim SPName As String = "sp_AnalKart"
        Dim Greska As Greski

        Naslov = UCase(resOpisi.GetStrRob("rt-kartanalkto"))
        NaslN = ""
        NaslN1 = ""
        DaliPromet = "D"
        PodredByDat = "D"
        sVL = "P"
        DaliPrikStavki = "D"
        ddd = ""
        ' Kto_Anal is required; without it the VnKto message is shown and nothing runs.
        If Kto_Anal = "" Then
            Msg.Por("VnKto")
            Exit Sub
        End If

        ' Base choice: without DevKart, Analiticki Ne changes the title and sets DaliPromet to N.
        ' With DevKart, crAnalKartKtoDev is used in landscape with its own titles. In both cases
        ' PoDivizii selects sp_AnalKart_Divizii and sets the Startuvaj key to div.
        If DevKart = DaNe.Ne Then

            If Analiticki = DaNe.Ne Then
                Naslov = UCase(resOpisi.GetStrRob("rt-kartsintkto"))
                DaliPromet = "N"
            End If

            If PoDivizii = DaNe.Da Then
                SPNaziv = "sp_AnalKart_Divizii"
                crRepName = "crAnalKartKto_Div"
                ddd = "div"
            End If

        Else
            crRepName = "crAnalKartKtoDev"

            If PoDivizii = DaNe.Da Then
                SPNaziv = "sp_AnalKart_Divizii"
                crRepName = "crAnalKartKtoDev_Div"
                ddd = "div"
            End If
            sVL = "L"
            If Analiticki = DaNe.Ne Then
                Naslov = "DEVIZNA KARTICA NA SINTETI^KO KONTO"
                DaliPromet = "N"

            Else
                Naslov = "DEVIZNA KARTICA NA ANALITI^KO KONTO"
            End If
        End If

        ' PoNalog picks the grouped report matching the DevKart and PoDivizii variant; the grouped
        ' Dev layouts go back to portrait.
        If KojReport = KakovReport.PoNalog Then
            If PoDivizii = DaNe.Da Then
                If DevKart = DaNe.Ne Then
                    crRepName = "crAnalKartKtoGrp_Div" 'PoNalog
                Else
                    crRepName = "crAnalKartKtoGrpDev_Div" 'PoNalog
                    sVL = "P"
                End If
            Else
                If DevKart = DaNe.Ne Then
                    crRepName = "crAnalKartKtoGrp" 'PoNalog
                Else
                    crRepName = "crAnalKartKtoGrpDev" 'PoNalog
                    sVL = "P"
                End If
            End If
        End If
        ' SoSubAnal overrides every earlier report choice and forces KojReport to PoDokument and
        ' portrait. The div key set earlier is kept, so a division SoSubAnal card still starts
        ' with div.
        If SoSubAnal = DaNe.Da Then
            KojReport = KakovReport.PoDokument
            If PoDivizii = DaNe.Da Then
                crRepName = "crSubAnalKartKto_Div"
                SPNaziv = "sp_SubAnalKart_Divizii"
                SPName = "sp_SubAnalKart"
            Else
                crRepName = "crSubAnalKartKto"
                SPNaziv = "sp_SubAnalKart"
                SPName = "sp_SubAnalKart"
                If ParalBazi <> "" Then
                    SPNaziv = "sp_SubAnalKart_PovekeBazi"
                End If
            End If

            sVL = "P"
            Naslov = UCase(resOpisi.GetStrRob("rt-kartanalktosub"))
        ElseIf ParalBazi <> "" Then
            If PoDivizii = DaNe.Ne Then
                SPNaziv = "sp_AnalKart_PovekeBazi"
            End If
        End If
        ' PodredByDat is D by default, N for PoDatNal, and B for PoSifra only when SoSubAnal is
        ' Da; otherwise PoSifra stays D.
        If SoSubAnal = DaNe.Da Then
            If Podr = Podreduvanje.PoDatNal Then
                PodredByDat = "N"
            ElseIf Podr = Podreduvanje.PoSifra Then
                PodredByDat = "B"
            End If
        Else
            If Podr = Podreduvanje.PoDatNal Then PodredByDat = "N"
        End If
        ' DaliPrikStavki goes only to AnalKartKonto and never to the procedure.
        If PrikStavki = DaNe.Ne Then
            DaliPrikStavki = "N"
        End If


        ' The Kto_Anal line is assigned rather than appended, so NaslN1 always starts with it;
        ' NaslN collects the dates, Komint, Tros and units.
        NaslN1 = "Konto: " & Kto_Anal & " " & ImeKonto & vbCrLf
        If DatNal_Od <> "" Or DatNal_Do <> "" Then
            NaslN = NaslN & resOpisi.GetStrRob("p-nal_od") & Konv.ObjVoDate(DatNal_Od) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatNal_Do) & vbCrLf
        End If

        If DatDok_Od <> "" Or DatDok_Do <> "" Then
            NaslN = NaslN & resOpisi.GetStrRob("p-dok_od") & Konv.ObjVoDate(DatDok_Od) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDok_Do)
        End If

        ' The Komint name joins the subtitle only when SoSubAnal is Da, the same case in which
        ' @Sifra_Kup is sent.
        If Komint <> "" Then
            Dim BazaKup As New BazaKomint
            If BazaKup.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                If SoSubAnal = DaNe.Da Then NaslN = NaslN & Komint & " " & BazaKup.ImeKup & vbCrLf
            End If
        End If
        If Sif4Tros <> "" Then
            NaslN = NaslN & vbCrLf & resOpisi.GetStrRob("trosok") & Sif4Tros.Trim
        End If

        If Valuta <> "" Then
            Dim BazaVal As New BazaValuti
            If BazaVal.Podigni(Valuta, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & Valuta & " " & BazaVal.ImeVal
        End If
        ' In the heading SifOrgEd takes precedence over GOrgEd, but the procedure still receives
        ' both @Sifra_OE and @KoiOE.
        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then NaslN = NaslN & SifOrgEd & " " & BazaOE.ImeOE
        Else
            If GOrgEd <> "" Then
                Dim BGr As New BazaGrOrg
                If BGr.Podigni(GOrgEd, PodigniOpcii.Postoecki, Greska) Then NaslN = NaslN & GOrgEd & " " & BGr.ImeGrOrg
            End If
        End If
        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & vbCrLf & TipNal & " " & BazaTN.ImeNal
        End If
        If Divizija <> "" Then
            Dim BazaDiv As New BazaDivizii
            If BazaDiv.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & vbCrLf & AltIm.NajdiOpcImeMaska("p-divizija") & " " & BazaDiv.Ime
        End If
        If ParalBazi.Trim <> "" Then NaslN1 = NaslN1 & vbCrLf & ParalBazi.Trim
        If SifTrosM <> "" Then NaslN1 = NaslN1 & vbCrLf & resOpisi.GetStrRob("trosok") & SifTrosM
        If SifTrosV <> "" Then NaslN1 = NaslN1 & vbCrLf & resOpisi.GetStrRob("trosok") & SifTrosV

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            ' The two PovekeBazi procedures get @ParalenliBazi; the others get the three Tros
            ' filters only under PoDivizii. IIf evaluates both arms, which is harmless here
            ' because each arm is a plain value.
            If SPNaziv = "sp_SubAnalKart_PovekeBazi" Or SPNaziv = "sp_AnalKart_PovekeBazi" Then
                If ParalBazi.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalBazi))
                End If
            Else
                If PoDivizii = DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(SifTrosM = "", System.DBNull.Value, SifTrosM)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosV", IIf(SifTrosV = "", System.DBNull.Value, SifTrosV)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_4Tros", IIf(Sif4Tros = "", System.DBNull.Value, Sif4Tros)))
                End If
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", GOrgEd))
            End If

            ' The same Kto_Anal text goes to @Kto_Anal when Analiticki is Da, or to @Kto_Sint when
            ' it is Ne.
            If Analiticki = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", Kto_Anal))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Sint", Kto_Anal))
            End If

            If DatNal_Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNal_Od)))
            End If
            If DatNal_Do = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNal_Do)))
            End If


            If DatDok_Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDok_Od)))
            End If
            If DatDok_Do = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDok_Do)))
            End If

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
            End If
            ' SoSubAnal cards send @Sifra_Kup and @Podred, while the others send @KojaVal instead,
            ' so the two parameter sets never mix.
            If SoSubAnal = DaNe.Da Then
                If Komint = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Konv.ObjVoStr(Komint)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", PodredByDat))
            Else
                If Valuta = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", Valuta))
                End If
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Tek_Godina", TekGod))

            If Divizija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", System.DBNull.Value))
            End If


        End With

        ' Trim drops the trailing vbCrLf left by the last appended line of each subtitle.
        oIzv = New IzvPreglNal(crRepName, SPName, Naslov, NaslN.Trim, NaslN1.Trim)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = sVL
        oIzv.PostTekRep(SQLCom)
        oIzv.AnalKartKonto(DaliPromet, GrpBy, PodredByDat, DaliPrikStavki, KojReport, SoSubAnal)
        oIzv.Startuvaj(ddd)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()
    End Sub

    ''' <summary>
    ''' Prints the BrutoBilans report with optional KoiKlasi, KtoSint, Grupa, SifOrgEd or GOrgEd,
    ''' division, Tros codes, ParalBazi and the StranskiBB variant. It picks procedure and report,
    ''' builds two subtitle blocks, sends every filter (empty ones as DBNull) and stores the period
    ''' on the report object. SpecTxtRutina is handed to RutinaSpecTxtIzv.
    ''' </summary>
    Public Shared Sub BrutoBilans(ByVal EkranPrinter As String, _
                                  ByVal SpecTxtRutina As SrvTxt.SpecStaviVoTxt, _
                              ByVal KoiKlasi As String, _
                              ByVal DatNal_Od As String, _
                              ByVal DatNal_Do As String, _
                              ByVal SifOrgEd As String, _
                              ByVal SamoSint As DaNe, _
                              ByVal ZaklList As DaNe, _
                              ByVal PoOrgEd As DaNe, _
                              ByVal PoGrupi As DaNe, _
                              ByVal KratokIzv As DaNe, _
                              ByVal GOrgEd As String, _
                              ByVal KtoSint As String, _
                              ByVal Grupa As String, _
                              ByVal Divizija As String, _
                              ByVal BezDiv As DaNe, _
                              ByVal ParalBazi As String, _
                              ByVal PoDivizii As DaNe, _
                              ByVal KtoPocSo As String, _
                              ByVal SifTrosM As String, _
                              ByVal SifTrosV As String, _
                              ByVal Sif4Tros As String, _
                              ByVal StranskiBB As DaNe, ByVal Kurs As Decimal, ByVal Donos As Boolean)

        ' For StranskiBB the shared resOpisi is switched to the AN set before any text is read,
        ' and it is reset from Zemi.JazikIzv after Startuvaj; every GetStrRob call in between uses
        ' the switched set.
        If StranskiBB = DaNe.Da Then resOpisi = ResNasi.ResOpisiDaj("AN")

        Dim SQLCom As New SqlClient.SqlCommand
        Dim crRepName As String
        Dim sNaslovG As String

        Dim oIzv As IzvPreglNal

        crRepName = "crBrutoBilans"
        Dim SPNaziv As String = "sp_BrutoBilans"
        Dim SPName As String = "sp_BrutoBilans"
        Dim Greska As Greski
        sNaslovG = UCase(resOpisi.GetStrRob("rt-brutobilans"))
        Dim sKl As String = ""  'po klasi
        Dim sNaslSint As String = "" ' od sint. konto i grupa
        Dim DaliZaklList As String = "N"
        Dim PoSint As String = "N"
        Dim sPokaziVoList As String = "L"
        Dim DaliOrgEd As String = "N"
        Dim DaliSaldo As String = "N"
        Dim BezDivizija As String = "N"
        Dim ddd As String = ""


        ' Procedure precedence: ParalBazi first, then PoDivizii (which also sets the Divizii start
        ' key), then StranskiBB with its own report. With ParalBazi set, StranskiBB still switches
        ' the texts but keeps crBrutoBilans.
        If ParalBazi <> "" Then
            SPNaziv = "sp_BrutoBilans_PovekeBazi"
        ElseIf PoDivizii = DaNe.Da Then
            SPNaziv = "sp_BrutoBilans_Divizii"
            ddd = "Divizii"
        ElseIf StranskiBB = DaNe.Da Then
            SPNaziv = "sp_BrutoBilans_Stranski"
            SPName = "sp_BrutoBilans_Stranski"
            crRepName = "crBrutoBilans_Str"

        End If

        If SamoSint = DaNe.Da Then PoSint = "D"
        ' Title precedence: the rt-zaklList title replaces the default, and any KoiKlasi, KtoSint
        ' or Grupa filter replaces both with rt-specpokonta.
        If ZaklList = DaNe.Da Then
            DaliZaklList = "D"
            sNaslovG = UCase(resOpisi.GetStrRob("rt-zaklList"))
        End If

        If PoOrgEd = DaNe.Da Then DaliOrgEd = "D"
        If PoGrupi = DaNe.Da Then DaliSaldo = "D"

        If BezDiv = DaNe.Da Then BezDivizija = "D"

        If KoiKlasi <> "" Or KtoSint <> "" Or Grupa <> "" Then
            sNaslovG = UCase(resOpisi.GetStrRob("rt-specpokonta"))
        End If


        ' KratokIzv uses crBrutoBilansK in portrait; every other layout keeps L.
        If KratokIzv = DaNe.Da Then
            crRepName = "crBrutoBilansK"
            sPokaziVoList = "P"
        End If


        If KoiKlasi <> "" Then
            sKl = resOpisi.GetStrRob("klasi") & KoiKlasi & vbCrLf

        End If

        If DatNal_Od <> "" Or DatNal_Do <> "" Then
            sKl = sKl & resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatNal_Od) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatNal_Do) & vbCrLf
        End If

        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                sKl = sKl & SifOrgEd & " " & BazaOE.ImeOE

            End If
        ElseIf GOrgEd.Trim <> "" Then
            Dim BazaGrOE As New BazaGrOrg
            If BazaGrOE.Podigni(GOrgEd, PodigniOpcii.Postoecki, Greska) Then
                sKl = sKl & GOrgEd & " " & BazaGrOE.ImeGrOrg
            End If
        End If

        If Sif4Tros <> "" Then
            sKl = sKl & vbCrLf & resOpisi.GetStrRob("trosok") & Sif4Tros.Trim
        End If
        ' A nonzero Kurs is shown through Format(Kurs, ""), the general number format, while @Kurs
        ' is always sent, 0 included.
        If Kurs <> 0 Then
            sKl = sKl & vbCrLf & resOpisi.GetStrRob("kurs") & Format(Kurs, "")
        End If

        If KtoSint <> "" Then
            Dim BazaSint As New BazaSint
            If BazaSint.Podigni(KtoSint, PodigniOpcii.Postoecki, Greska) Then sNaslSint = resOpisi.GetStrRob("sintkonto") & KtoSint & " " & BazaSint.ImeSint & vbCrLf

        End If
        If Grupa.Trim <> "" Then sNaslSint = sNaslSint & resOpisi.GetStrRob("grpkonta") & Grupa

        If Divizija <> "" Then
            Dim BazaDivizija As New BazaDivizii
            If BazaDivizija.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) Then sNaslSint = sNaslSint & vbCrLf & Divizija & " " & BazaDivizija.Ime
        ElseIf BezDiv = DaNe.Da Then
            sNaslSint = sNaslSint & vbCrLf & "BEZ VNESENA DIVIZIJA"
        End If
        If ParalBazi.Trim <> "" Then sNaslSint = sNaslSint & vbCrLf & ParalBazi.Trim

        If SifTrosM <> "" Then sNaslSint = sNaslSint & vbCrLf & resOpisi.GetStrRob("trosok") & SifTrosM
        If SifTrosV <> "" Then sNaslSint = sNaslSint & vbCrLf & resOpisi.GetStrRob("trosok") & SifTrosV

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv

            ' This mirrors the procedure choice above, so each variant gets its own extra
            ' parameters: @ParalenliBazi first, otherwise the three Tros filters under PoDivizii.
            If ParalBazi.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalBazi))
            ElseIf PoDivizii = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(SifTrosM = "", System.DBNull.Value, SifTrosM)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosV", IIf(SifTrosV = "", System.DBNull.Value, SifTrosV)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_4Tros", IIf(Sif4Tros = "", System.DBNull.Value, Sif4Tros)))
            End If
            If KoiKlasi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKlasi", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKlasi", KoiKlasi))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GOrgEd))
            End If
            If KtoSint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KtoSint", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KtoSint", KtoSint))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Grupa", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Grupa", Grupa))
            End If
            ' If() is used instead of IIf because IIf evaluates both arms, and Convert.ToDateTime
            ' of an empty string throws FormatException; CObj gives both arms the Object type.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", If(DatNal_Od = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNal_Od)))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", If(DatNal_Do = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNal_Do)))))


            If Divizija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", System.DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@BezDivizija", BezDivizija))

            ' KtoPocSo is sent as @PocnuvaSo and is not shown in any subtitle.
            .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", IIf(KtoPocSo = "", System.DBNull.Value, KtoPocSo)))

            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", Kurs))

        End With

        ' crBrutoBilans_Dn applies only when the procedure is the plain sp_BrutoBilans, compared
        ' case-insensitively; the ParalBazi, PoDivizii and StranskiBB runs ignore Donos.
        If (SPNaziv.ToLower() = "sp_brutobilans") Then
            If Donos Then
                crRepName = "crBrutoBilans_Dn"
            End If

        End If
        oIzv = New IzvPreglNal(crRepName, SPName, sNaslovG, sKl.Trim, sNaslSint.Trim)
        oIzv.RutinaSpecTxtIzv = SpecTxtRutina

        ' The period strings and the current year go onto the report object; the year comes from
        ' Date.Today, not from the period.
        oIzv.gDatNalOd = DatNal_Od
        oIzv.gDatNalDo = DatNal_Do
        oIzv.gTekGodina = Date.Today.Year

        oIzv.Text = sNaslovG
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = sPokaziVoList
        oIzv.PostTekRep(SQLCom)
        oIzv.BrutoBilans(DaliZaklList, PoSint, DaliOrgEd, DaliSaldo)
        oIzv.Startuvaj(ddd)
        If StranskiBB = DaNe.Da Then resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_Pregl_Nalozi with the date range, TipNal, the SamoNesl flag and KoiNalozi. With
    ''' SostNaKta it runs sp_Izv_Konta_GStav with only the date range instead. The D/N flags reach
    ''' the report through PreglNalozi, and crPregledNalozi is the report in both modes.
    ''' </summary>
    Public Shared Sub PregledNalozi(ByVal EkranPrinter As String, _
                                    ByVal TipNal As String, _
                                    ByVal DatNal_Od As String, _
                                    ByVal DatNal_Do As String, _
                                    ByVal SamoNesl As DaNe, _
                                    ByVal Nalozi As KoiNalozi, _
                                    ByVal Stavki As DaNe, _
                                    ByVal GrpBy As GrupirajPo, _
                                    ByVal SostNaKta As DaNe)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal

        Dim crRepName As String = "crPregledNalozi"
        Dim SPNaziv As String = "sp_Pregl_Nalozi"
        Dim Naslov As String
        Dim NaslN As String


        Dim DaliSamoNesl As String = "N"
        Dim DaliDatuts As String = "N"
        Dim DaliStav As String = "D"
        Dim Greska As Greski


        Naslov = resOpisi.GetStrRob("rt-lista_na_nalozi")
        Dim DaliZatvoreni As String = ""

        If SostNaKta = DaNe.Da Then
            Naslov = "SOSTOJBA NA KONTA"
            SPNaziv = "sp_Izv_Konta_GStav"
        End If

        If SamoNesl = DaNe.Da Then
            DaliSamoNesl = "D"
        End If

        If Stavki = DaNe.Ne Then
            DaliStav = "N"
        End If

        ' DaliDatuts is TN for GrupirajPo.PoDokument and N otherwise; it goes only to PreglNalozi.
        If GrpBy = GrupirajPo.PoDokument Then
            DaliDatuts = "TN"
        End If

        If Nalozi = IzvNal.KoiNalozi.Zatvoreni Then
            DaliZatvoreni = "D"
        ElseIf Nalozi = IzvNal.KoiNalozi.Nezatvoreni Then
            DaliZatvoreni = "N"
        End If

        If DatNal_Od <> "" OrElse DatNal_Do <> "" Then
            NaslN = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatNal_Od) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatNal_Do) & vbCrLf
        End If

        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then NaslN = NaslN & TipNal & " " & BazaTN.ImeNal
        End If

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv

            ' The two procedures take the same dates under different names: @Datum_Od/@Datum_Do
            ' versus @Datum_Nal_Od/@Datum_Nal_Do.
            If SostNaKta = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", If(DatNal_Od = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNal_Od)))))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", If(DatNal_Do = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNal_Do)))))

                ' A TipNal for which Konv.TxtVoInt gives 0 is sent as DBNull, so a zero type means
                ' no type filter.
                If Konv.TxtVoInt(TipNal) = 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(TipNal)))

                End If

                .Parameters.Add(New SqlClient.SqlParameter("@SamoNesloz", DaliSamoNesl))
                If DaliZatvoreni = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Zatvoreni", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Zatvoreni", DaliZatvoreni))
                End If
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", If(DatNal_Od = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNal_Od)))))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", If(DatNal_Do = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNal_Do)))))
            End If


        End With


        oIzv = New IzvPreglNal(crRepName, SPNaziv, Naslov, NaslN, "")
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.PreglNalozi(DaliSamoNesl, DaliStav, DaliDatuts)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()


    End Sub


    ''' <summary>
    ''' Runs sp_DDVPrijava, or for BH sp_DDVPrijava_BH with its own report and title, for a date
    ''' range. Both dates go through Convert.ToDateTime without an empty check, so an empty string
    ''' throws FormatException before the report is built.
    ''' </summary>
    Public Shared Sub DDVPrijava(ByVal EkranPrinter As String, _
                             ByVal DatNal_Od As String, _
                             ByVal DatNal_Do As String, _
                             ByVal Povrat As Boolean, _
                             ByVal ParalBazi As String, _
                              ByVal DostaviDo As String)



        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal
        Dim crRepName As String = "crDDVPrijava"
        Dim SPNaziv As String = "sp_DDVPrijava"
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String

        Naslov = "DDV PRIJAVA"
        NaslN1 = ""

        If TekParam.Drzava = "BH" Then
            crRepName = "crDDVPrijava_BH"
            SPNaziv = "sp_DDVPrijava_BH"
            Naslov = "PDV PRIJAVA"
        End If

        ' @Povrat is sent, as 1, only when Povrat is True; otherwise the parameter is left out of
        ' the command.
        Dim DaliPovrat As Integer
        If Povrat = True Then DaliPovrat = 1

        If DatNal_Od <> "" OrElse DatNal_Do <> "" Then
            ' The BH heading formats both dates as dd.MM.yyyy and puts the DostaviDo date into the
            ' second subtitle. Other countries print Konv.ObjVoDate results with default
            ' formatting.
            If TekParam.Drzava = "BH" Then
                NaslN = (Konv.ObjVoDate(DatNal_Od).ToString("dd.MM.yyyy") & "           DO        " & Konv.ObjVoDate(DatNal_Do).ToString("dd.MM.yyyy")) & vbCrLf
                NaslN1 = NaslN1 & Konv.ObjVoDate(DostaviDo).ToString("dd.MM.yyyy")
            Else
                NaslN = "vo periodot od " & Konv.ObjVoDate(DatNal_Od) & " do " & Konv.ObjVoDate(DatNal_Do) & vbCrLf
            End If

        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNal_Od)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNal_Do)))
            If DaliPovrat = 1 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Povrat", DaliPovrat))
            End If
            If ParalBazi.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalBazi))
            End If

        End With


        oIzv = New IzvPreglNal(crRepName, SPNaziv, Naslov, NaslN, NaslN1)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()


    End Sub

    ''' <summary>
    ''' Runs sp_PregledTransNal with date and number ranges, SifOrgEd, Prev, VidVoz and a city list,
    ''' plus a subreport from sp_PresmTrosPrevoz_TransNal. Both commands carry the same range
    ''' filters, and the subreport also gets the Skopje code and Kurs. The four display flags go
    ''' only to PrTransNal.
    ''' </summary>
    Public Shared Sub PreglTranspNal(ByVal EkranPrinter As String, _
                                     ByVal DatNalOd As String, _
                                     ByVal DatNalDo As String, _
                                     ByVal BrNalOd As String, _
                                     ByVal BrNalDo As String, _
                                     ByVal SifOrgEd As String, _
                                     ByVal Prev As String, _
                                     ByVal KoiGradovi As String, _
                                     ByVal KFGradovi As DaNe, _
                                     ByVal VidVoz As String, _
                                     ByVal Skopje As String, _
                                     ByVal PrikPresm As DaNe, _
                                     ByVal SamoPresm As DaNe, _
                                     ByVal Kurs As Decimal, ByVal PrikPrevoznik As DaNe)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim SQLCom2 As SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal


        Dim crRepName As String = "crPrTranspNal"
        Dim SPNaziv As String = "sp_PregledTransNal"
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String
        Dim Greska As Greski

        Naslov = "PREGLED NA TRANSPORTNI NALOZI"
        Dim DaliGradoviOd As String = "N"
        Dim DaliVertikalno As String = "L"
        Dim DaliBrNal As String = "N"
        Dim DaliPrikPres As String = "N"
        Dim DaliSamoPres As String = "N"
        Dim DaliPrikPrevoznik As String = "D"

        ' Equal, non-empty from and to numbers mean a single order: the title names it and
        ' DaliBrNal becomes D. Any other non-empty range goes into the subtitle.
        If BrNalOd = BrNalDo AndAlso BrNalOd <> "" Then
            DaliBrNal = "D"
            Naslov = "TRANSPORTEN NALOG BR. " & BrNalOd
        ElseIf BrNalOd <> "" OrElse BrNalDo <> "" Then
            NaslN = "nalozi od " & BrNalOd & " do " & BrNalDo & vbCrLf
        End If

        If KFGradovi = DaNe.Da Then DaliGradoviOd = "D"
        If PrikPresm = DaNe.Da Then DaliPrikPres = "D"

        If SamoPresm = DaNe.Da Then DaliSamoPres = "D"
        If PrikPrevoznik = DaNe.Ne Then DaliPrikPrevoznik = "N"
        If DatNalOd <> "" OrElse DatNalDo <> "" Then
            NaslN += "nalozi vo period od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
        End If

        If VidVoz <> "" Then
            Dim BazaVV As New BazaVidVozila
            If BazaVV.Podigni(VidVoz, PodigniOpcii.Postoecki, Greska) Then
                NaslN += "Tip na vozilo: " & VidVoz & " " & BazaVV.ImeVidVoz
            End If
        End If
        ' A Kurs of 1 is left out of the subtitle; any other value is shown through Konv.ObjVoStr.
        If Kurs <> 1 Then NaslN += vbCrLf & "Kurs: " & Konv.ObjVoStr(Kurs)

        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then NaslN1 = "Org.ed.: " & SifOrgEd & " " & BazaOE.ImeOE & vbCrLf
        End If

        If Prev <> "" Then
            Dim BazaPrev As New BazaPrevoznik
            If BazaPrev.Podigni(Prev, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & "Prevoznik: " & Prev & " " & BazaPrev.ImePrev & vbCrLf

        End If
        ' KFGradovi Da turns the city list into the bez gradovi line in the heading and sends
        ' @KF_Gradovi D.
        If KoiGradovi <> "" Then
            If KFGradovi = DaNe.Da Then
                NaslN1 = NaslN1 & "bez gradovi: " & KoiGradovi
            Else
                NaslN1 = NaslN1 & "Gradovi: " & KoiGradovi
            End If
        End If

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_TransOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_TransOd", Convert.ToInt32(BrNalOd)))
            End If

            If BrNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_TransDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_TransDo", Convert.ToInt32(BrNalDo)))
            End If

            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNalOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNalOd", Convert.ToDateTime(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNalDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNalDo", Convert.ToDateTime(DatNalDo)))
            End If

            If Prev = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", Prev))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Vid_Voz", IIf(VidVoz = "", System.DBNull.Value, VidVoz)))

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Gradovi", DaliGradoviOd))
        End With

        oIzv = New IzvPreglNal(crRepName, SPNaziv, Naslov, NaslN, NaslN1)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = DaliVertikalno
        oIzv.PostTekRep(SQLCom)
        oIzv.PrTransNal(DaliBrNal, DaliPrikPres, DaliSamoPres, DaliPrikPrevoznik)

        ' The subreport needs its own command because one SqlParameter cannot belong to two
        ' commands. Unit and numbers use Konv.ObjVoInt inside IIf, which runs the conversion even
        ' for empty text, while the dates use If() so that Convert.ToDateTime never sees an empty
        ' string.
        SQLCom2 = New SqlClient.SqlCommand
        With SQLCom2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_PresmTrosPrevoz_TransNal"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(SifOrgEd = "", System.DBNull.Value, Konv.ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_TransOd", IIf(BrNalOd = "", System.DBNull.Value, Konv.ObjVoInt(BrNalOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_TransDo", IIf(BrNalDo = "", System.DBNull.Value, Konv.ObjVoInt(BrNalDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNalOd", If(DatNalOd = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNalOd)))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNalDo", If(DatNalDo = "", System.DBNull.Value, CObj(Convert.ToDateTime(DatNalDo)))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Vid_Voz", IIf(VidVoz = "", System.DBNull.Value, VidVoz)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Grad_Glaven", IIf(Skopje = "", System.DBNull.Value, Konv.ObjVoInt(Skopje))))
            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", Kurs))

        End With

        oIzv.PostSubReport(SQLCom2, "sp_PresmTrosPrevoz_TransNal")

        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_RasporedNaKonta, or with sKojIzv BB one of the sp_Specifikacija procedures chosen by
    ''' Zbiren, PoOrgEd and PoOrgKomint, together with the crBrutoBilansSubAnal report. Filters for
    ''' TipNal, SifOrgEd, the date range, Klasa and the Kto range become parameters, with DBNull for
    ''' empty ones.
    ''' </summary>
    Public Shared Sub RaspPoKonta(ByVal EkranPrinter As String, _
                             ByVal TipNal As String, _
                             ByVal DatOd As String, _
                             ByVal DatDo As String, _
                             ByVal SifOrgEd As String, _
                             ByVal Kto As String, _
                             ByVal KtoDo As String, _
                             ByVal Klasa As String, _
                             ByVal sKojIzv As String, _
                             ByVal Zbiren As DaNe, _
                             ByVal PoKtaKomint As DaNe, _
                             ByVal PoOrgEd As DaNe, _
                             ByVal PoOrgKomint As DaNe, ByVal KoiOE As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal

        Dim Sporedba As String
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN2 As String
        Dim crRepName As String = "crRaspPoKonta"
        Dim SPNaziv As String = "sp_RasporedNaKonta"
        Dim Greska As Greski
        Naslov = "Raspored na konta po vid na kni`ewe"
        NaslN = ""
        Sporedba = ""
        NaslN2 = ""
        ' Later assignments win: PoOrgKomint beats PoOrgEd, which beats Zbiren, and none of them
        ' applies unless sKojIzv is BB.
        If sKojIzv = "BB" Then
            crRepName = "crBrutoBilansSubAnal"
            SPNaziv = "sp_Specifikacija_Po_Konta"
            Naslov = "Bruto bilans - subanaliti~ki".ToUpper
            If Zbiren = DaNe.Da Then
                SPNaziv = "sp_Specifikacija_Po_Konta_Zbirna"
            End If

            If PoOrgEd = DaNe.Da Then
                SPNaziv = "sp_Specifikacija_Po_OE_Konta"
            End If

            If PoOrgKomint = DaNe.Da Then
                SPNaziv = "sp_Specifikacija_Po_Oe_Komint_Konta"
            End If

        End If

        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                Sporedba = Sporedba & TipNal & " " & BazaTN.ImeNal & vbCrLf
            End If
        End If
        If DatOd <> "" Or DatDo <> "" Then
            Sporedba = Sporedba & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & vbCrLf
        End If


        ' SifOrgEd takes precedence over KoiOE; for KoiOE only the group name from BazaGrOrg goes
        ' into the heading.
        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NaslN2 = "Org.ed: " & SifOrgEd & " " & BazaOE.ImeOE & vbCrLf

            End If
        ElseIf KoiOE <> "" Then
            Dim BGr As New BazaGrOrg
            If BGr.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                NaslN2 = "Org.ed: " & BGr.ImeGrOrg & vbCrLf
            End If
        End If

        If Kto <> "" Then
            Dim BazaAn As New BazaAnal
            If BazaAn.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                NaslN2 = NaslN2 & "Konto: " & Kto & " " & BazaAn.ImeAnal
            End If
        End If
        ' The Kto range shares one line, and Klasa follows on its own line.
        If KtoDo <> "" Then
            Dim BazaAn2 As New BazaAnal
            If BazaAn2.Podigni(KtoDo, PodigniOpcii.Postoecki, Greska) Then
                NaslN2 = NaslN2 & " do konto: " & KtoDo & " " & BazaAn2.ImeAnal
            End If
        End If
        If Klasa <> "" Then
            Dim BazaKo As New BazaKlas
            If BazaKo.Podigni(Klasa, PodigniOpcii.Postoecki, Greska) Then
                NaslN2 = NaslN2 & vbCrLf & Klasa & " " & BazaKo.ImeKlas
            End If
        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt16(TipNal)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatDo)))
            End If
            If Klasa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Klasa", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Klasa", Klasa))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Od", Kto))
            End If

            If KtoDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Do", KtoDo))
            End If


        End With

        oIzv = New IzvPreglNal(crRepName, SPNaziv, Naslov, Sporedba.Trim, NaslN2.Trim)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()
    End Sub


    ''' <summary>
    ''' Runs sp_AnalKart_VidTrosok for an account range, date ranges, currency, SifOrgEd or GOrgEd,
    ''' TipNal, Divizija and Trosok, in portrait. PrikStavki is a string handed to KartTrosStavki.
    ''' </summary>
    Public Shared Sub KartTrosMesto(ByVal EkranPrinter As String, _
                                   ByVal Kto_Anal As String, _
                                   ByVal Kto_AnalDo As String, _
                         ByVal DatNal_Od As String, _
                         ByVal DatNal_Do As String, _
                         ByVal DatDok_Od As String, _
                         ByVal DatDok_Do As String, _
                         ByVal SifOrgEd As String, _
                         ByVal TekGod As Integer, _
                         ByVal TipNal As String, _
                         ByVal Valuta As String, _
                         ByVal Divizija As String, _
                         ByVal GOrgEd As String, _
                         ByVal KtoSint As String, _
                         ByVal Trosok As String, _
                         ByVal PrikStavki As String)


        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal
        Dim Greska As Greski
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String

        Dim crRepName As String = "crAnalKartTrosMesto"
        Dim SPNaziv As String = "sp_AnalKart_VidTrosok"
        Naslov = UCase(resOpisi.GetStrRob("rt-kartanalkto"))
        NaslN = ""
        NaslN1 = ""
        Dim DoO As String = "P"

        ' NaslN gathers the account range, KtoSint, both date ranges and Valuta, and NaslN1
        ' gathers SifOrgEd or GOrgEd, TipNal and Divizija; each part appears only when its lookup
        ' succeeds.
        If Kto_Anal <> "" Then
            Dim BazaAnal As New BazaAnal
            If BazaAnal.Podigni(Kto_Anal, PodigniOpcii.Postoecki, Greska) Then
                NaslN = resOpisi.GetStrRob("p-od") & Kto_Anal & " " & BazaAnal.ImeAnal

            End If
        End If

        If Kto_AnalDo <> "" Then
            Dim BazaAnal1 As New BazaAnal
            If BazaAnal1.Podigni(Kto_AnalDo, PodigniOpcii.Postoecki, Greska) Then
                NaslN = NaslN & resOpisi.GetStrRob("p-do") & Kto_AnalDo & " " & BazaAnal1.ImeAnal
            End If
        End If

        If KtoSint <> "" Then
            Dim BazaAnal2 As New BazaSint
            If BazaAnal2.Podigni(KtoSint, PodigniOpcii.Postoecki, Greska) Then
                NaslN = NaslN & vbCrLf & KtoSint & " " & BazaAnal2.ImeSint
            End If
        End If

        If DatNal_Od <> "" OrElse DatNal_Do <> "" Then
            NaslN = NaslN & vbCrLf & resOpisi.GetStrRob("p-nal_od") & Konv.ObjVoDate(DatNal_Od) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatNal_Do) & vbCrLf
        End If


        If DatDok_Od <> "" OrElse DatDok_Do <> "" Then
            NaslN = NaslN & vbCrLf & resOpisi.GetStrRob("p-dok_od") & Konv.ObjVoDate(DatDok_Od) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDok_Do)
        End If


        If Valuta <> "" Then
            Dim BazaVal As New BazaValuti
            If BazaVal.Podigni(Valuta, PodigniOpcii.Postoecki, Greska) Then
                NaslN = NaslN & vbCrLf & Valuta & " " & BazaVal.ImeVal
            End If
        End If

        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & SifOrgEd & " " & BazaOE.ImeOE
        Else
            If GOrgEd <> "" Then
                Dim BGr As New BazaGrOrg
                If BGr.Podigni(GOrgEd, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & GOrgEd & " " & BGr.ImeGrOrg
            End If
        End If

        If TipNal <> "" Then
            Dim BazaTN As New BazaTipNal
            If BazaTN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & vbCrLf & TipNal & " " & BazaTN.ImeNal
        End If
        If Divizija <> "" Then
            Dim BazaDiv As New BazaDivizii
            If BazaDiv.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) Then NaslN1 = NaslN1 & vbCrLf & Divizija & " " & BazaDiv.Ime
        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            If Kto_Anal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Od", Kto_Anal))
            End If

            If Kto_AnalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal_Do", Kto_AnalDo))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", GOrgEd))
            End If

            If DatNal_Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNal_Od)))
            End If

            If DatNal_Do = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNal_Do)))
            End If

            If DatDok_Od = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDok_Od)))
            End If
            If DatDok_Do = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDok_Do)))
            End If

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
            End If


            If Valuta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", Valuta))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Tek_Godina", TekGod))

            If Divizija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", System.DBNull.Value))
            End If
            ' Trosok is sent as @Sifra_TrosM through Konv.ObjVoInt; an empty code becomes DBNull.
            If Trosok <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(Trosok)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", System.DBNull.Value))
            End If

        End With


        oIzv = New IzvPreglNal(crRepName, SPNaziv, Naslov, NaslN.Trim, NaslN1.Trim)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = DoO
        oIzv.PostTekRep(SQLCom)
        oIzv.Startuvaj()
        oIzv.KartTrosStavki(PrikStavki)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_ExportGLK for a mandatory date range with TekOpc.TimeOutOgromen and shows the result
    ''' through the crDDVPrijava report.
    ''' </summary>
    Public Shared Sub ExportGLK(ByVal EkranPrinter As String, _
                             ByVal DatNal_Od As String, _
                             ByVal DatNal_Do As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglNal
        Dim crRepName As String = "crDDVPrijava"
        Dim SPNaziv As String = "sp_ExportGLK"
        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String


        Naslov = "Glavna Kniga"
        NaslN1 = ""

        If DatNal_Od <> "" OrElse DatNal_Do <> "" Then
            NaslN = Konv.ObjVoDate(DatNal_Od).ToString("dd.MM.yyyy") & "           DO        " & Konv.ObjVoDate(DatNal_Do).ToString("dd.MM.yyyy") & vbCrLf
        End If


        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            ' Both dates go through Convert.ToDateTime without an empty check, so an empty string
            ' throws FormatException.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNal_Od)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNal_Do)))

        End With


        oIzv = New IzvPreglNal(crRepName, SPNaziv, Naslov, NaslN, NaslN1)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.PostTekRep(SQLCom)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()


    End Sub

    ''' <summary>
    ''' Runs sp_PromAnalkLASpOoRGeD through IzvPreglMater for KoiKlasi, Kto_Sint, GrOrg and a Date
    ''' range in portrait. The dates go straight into the parameters, while the heading uses
    ''' Date.ToString, which prints the time part in the current culture's format.
    ''' </summary>
    Public Shared Sub PromAnalKlasOrgEd(ByVal EkranPrinter As String, _
                                     ByVal KoiKlasi As String, _
                                     ByVal DatumOd As Date, _
                                     ByVal DatumDo As Date, _
                                     ByVal KojaOpc As String, _
                                     ByVal Kto_Sint As String, _
                                     ByVal GrOrg As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglMater

        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String
        Dim crRepName As String = "crPregSostojbaDatum"
        Dim SPNaziv As String = ""


        Naslov = ""
        NaslN = ""
        NaslN1 = ""
        Naslov = "SINTETIKA PO MJESTIMA STROSKOVA"
        SPNaziv = "sp_PromAnalkLASpOoRGeD"

        NaslN1 = NaslN1 & "PERIOD:" & DatumOd.ToString & " - " & DatumDo.ToString
        NaslN1 = NaslN1 & vbCrLf & "Gr.Org.Jed:" & GrOrg.ToString
        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            .Parameters.Clear()
            If KoiKlasi <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKlasi", KoiKlasi))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKlasi", System.DBNull.Value))
            End If

            If Kto_Sint <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Sint", Kto_Sint))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Sint", System.DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", DatumOd))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DatumDo))

            If GrOrg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrOrg", GrOrg))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrOrg", System.DBNull.Value))
            End If

        End With

        oIzv = New IzvPreglMater(crRepName, SPNaziv, Naslov, NaslN, NaslN1)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = "P"
        oIzv.PostTekRep(SQLCom)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_List_Nerasp_Konta for a Date range with optional Nalog, Kto and Group. Unlike the
    ''' other launchers, empty optional filters are left out of the command rather than sent as
    ''' DBNull, so the procedure's parameter defaults decide.
    ''' </summary>
    Public Shared Sub PreglNeraspKonta(ByVal EkranPrinter As String, _
                                  ByVal Nalog As String, _
                                  ByVal DatumOd As Date, _
                                  ByVal DatumDo As Date, _
                                  ByVal Kto As String, _
                                    ByVal Group As String)

        Dim SQLCom As New SqlClient.SqlCommand
        Dim oIzv As IzvPreglMater

        Dim Naslov As String
        Dim NaslN As String
        Dim NaslN1 As String
        Dim crRepName As String = "crPreglNeraspKonta"
        Dim SPNaziv As String = "sp_List_Nerasp_Konta"

        NaslN1 = ""
        NaslN = ""
        Naslov = "PREGLED NA NERASPREDELENI KONTA"
        ' Only Group A and R add a title suffix; any other non-empty value is still sent as @Gr.
        If Group = "A" Then
            Naslov = Naslov & " - ARTIKLI"
        ElseIf Group = "R" Then
            Naslov = Naslov & " - REGIONI"
        End If

        If Nalog <> "" Then
            ' The type and account names come from the shared BazaTipNal.DajIme and
            ' BazaAnal.ImeDaj helpers instead of a Podigni call.
            NaslN = "Tip nalog:" & Nalog & ": " & BazaTipNal.DajIme(Nalog)
        End If

        If Kto <> "" Then
            NaslN = NaslN & vbCrLf & "Konto: " & BazaAnal.ImeDaj(Kto)
        End If

        NaslN1 = "PERIOD:" & DatumOd.ToShortDateString & " - " & DatumDo.ToShortDateString()

        With SQLCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPNaziv
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", DatumOd))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DatumDo))

            If Nalog <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Nalog))
            End If

            If Kto <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", Kto))
            End If
            If Group <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Gr", Group))
            End If

        End With

        ' The period line is passed as the first subtitle and the Nalog/Kto lines as the second,
        ' the reverse of the NaslN, NaslN1 order used by the other launchers.
        oIzv = New IzvPreglMater(crRepName, SPNaziv, Naslov, NaslN1, NaslN)
        oIzv.Text = Naslov
        oIzv.OutPutNa = EkranPrinter
        oIzv.Orientacija = "P"
        oIzv.PostTekRep(SQLCom)
        oIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then oIzv.Show()

    End Sub


End Class
