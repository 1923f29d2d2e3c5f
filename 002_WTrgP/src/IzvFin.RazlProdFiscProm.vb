' Builds and launches financial and fiscal reports. Each Shared Sub turns its string filters into
' header text for the report and into a stored-procedure SqlCommand on the shared connection cn,
' where an empty filter is sent as DBNull. It then hands the report name, procedure name, title,
' header and command to a report form (IzvPreglFin or IzvPreglMater). The calls run in a fixed
' order: construct the form, set Text and OutPutNa, call PostTekRep with the command, make any
' report-specific setup call, then Startuvaj, and finally Show for screen output. PreglRazlProd
' and PreglFinRazl also execute their procedure once themselves, to read a document date for the
' header before the form receives the command.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class IzvFin
	
    ''' <summary>
    ''' Analytics report over planned-price records, filtered by org unit, document date range and
    ''' record number range, read through sp_Anal_ProdRazl. modVal stays empty, and the header
    ''' PomStr2 is built from whichever filters are filled in.
    ''' </summary>
    Public Shared Sub AnalRazlProd(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrOd As String, ByVal BrDo As String)
        Dim Xcmd As New SqlCommand
        Dim rptIzvPreglFin As IzvPreglFin ' Forma
        Dim NazRep As String, Proverka As Greski
        Dim AnalRazlProd As String = "crAnalProdRazl"
        Dim SPAnalProdRazl As String = "sp_Anal_ProdRazl"
        Dim modVal As String = "", PomStr2 As String = ""
        Dim PomOrgE As BazaOrgEd
        NazRep = "ANALITIKA NA ZAPISNICI PO PLANSKI CENI"
        modVal = ""
        PomStr2 = ""

        ' If the org unit lookup fails, only the header line is skipped; the @Sifra_Oe parameter
        ' is still sent from OrgEd below.
        If OrgEd <> "" Then
            PomOrgE = New BazaOrgEd
            If PomOrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, Proverka) = True Then
                PomStr2 = OrgEd & " " & PomOrgE.ImeOE & vbCrLf
            End If
        End If


        ' The date line is added only when both bounds are given and differ. With a single bound,
        ' or equal bounds, no header line appears, but the bounds still reach the procedure.
        ' Convert.ToDateTime throws on a string it cannot parse.
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            PomStr2 = PomStr2 & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If

        ' Number range text gets no trailing newline. For example, BrOd "5" with BrDo "" gives "od
        ' 5", and BrOd "" with BrDo "9" gives " do 9".
        If BrOd <> "" Then PomStr2 = PomStr2 & "od " & Convert.ToString(BrOd)
        If BrDo <> "" Then PomStr2 = PomStr2 & " do " & Convert.ToString(BrDo)

        With Xcmd
            .Connection = cn
            ' This sub and PrFiscProm use the TimeOutOgromen timeout; the other subs in this class
            ' use TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPAnalProdRazl

            ' Each empty filter string is sent as DBNull; a non-empty one is converted by Konv to
            ' an integer or date.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Konv.ObjVoDate(DatDo)))
            End If

            If BrOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_RazlProd_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_RazlProd_Od", Konv.ObjVoInt(BrOd)))
            End If
            If BrDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_RazlProd_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_RazlProd_Do", Konv.ObjVoInt(BrDo)))
            End If
        End With
        rptIzvPreglFin = New IzvPreglFin(AnalRazlProd, SPAnalProdRazl, NazRep, PomStr2, modVal)
        rptIzvPreglFin.Text = NazRep 'Ova se pojavuva vo progress prozorecot

        rptIzvPreglFin.OutPutNa = EkranPrinter
        ' The command is only prepared here, never executed, before it is passed to the form.
        rptIzvPreglFin.PostTekRep(Xcmd)
        rptIzvPreglFin.Startuvaj()
        ' The form is shown only for output codes "E" and "G"; for any other code it is not shown
        ' from here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rptIzvPreglFin.Show()
    End Sub
	
    Public Shared Sub PrFiscProm(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Podr As Podreduvanje, ByVal KojDen As Integer, ByVal PoFiscProm As String, ByVal PoNacPlak As DaNe, ByVal PrikSostKasa As Boolean)
        Dim Xcmd As New SqlCommand
        Dim rptIzvPreglFin As IzvPreglFin ' Forma
        Dim NazRep As String, Proverka As Greski
        Dim PrFiscProm As String = "crPrFiscProm"
        Dim SPPrFiscProm As String = "sp_Pregl_FiskProm"
        Dim modVal As String = "", PomStr2 As String = ""
        Dim PomOrgE As BazaOrgEd
        Dim TipPodreduvanje As String = "O"
        Dim KompletPrfFisk As String
        Dim VidIzvestaj As String = "L"
        NazRep = "PREGLED NA FISKALEN PROMET"
        ' PrikSostKasa changes only the title here; further down it also makes Startuvaj receive
        ' "skasa".
        If PrikSostKasa = True Then NazRep = "PREGLED NA SOSTOJBA NA KASATA"
        modVal = ""
        PomStr2 = ""

        KompletPrfFisk = TekParam.ZemiStr("prfiscprom_kompl")

        ' When payment-method breakdown is off, the basic report is used in orientation "P";
        ' otherwise the default "L" stays.
        If PoNacPlak = DaNe.Ne Then
            PrFiscProm = "crPrFiscOsnov"
            VidIzvestaj = "P"
        Else


            ' With the full-report parameter set to "D" and an ordering other than by document
            ' date, the mode is forced to "Z". That overrides the caller's PoFiscProm for both the
            ' procedure and the form.
            If KompletPrfFisk = "D" AndAlso Podr <> Podreduvanje.PoDatDok Then
                PoFiscProm = "Z"
                PrFiscProm = "crPrFiscPromKompl"
            End If
        End If
        ' Ordering code defaults to "O"; ordering by date gives "D".
        If Podr = Podreduvanje.PoDatum Then
            TipPodreduvanje = "D"
        ElseIf Podr = Podreduvanje.PoDatDok Then
            PrFiscProm = "crMesFiscProm"
            If PoFiscProm = "F" Then
                modVal = "po fiskalen promet"
            ElseIf PoFiscProm = "A" Then
                modVal = "po analitika na materijalni dokumenti"
            ElseIf PoFiscProm = "Z" Then
                modVal = "sporedba so analitika na materijalni dokumenti"
            End If
        End If

        ' A single org unit takes precedence in the header over the KoiOE list, which is shown as
        ' given. Both values are still sent as parameters.
        If OrgEd <> "" Then
            PomOrgE = New BazaOrgEd
            If PomOrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, Proverka) = True Then
                PomStr2 = OrgEd & " " & PomOrgE.ImeOE & vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            PomStr2 = "Org. edinici: " & KoiOE & vbCrLf
        End If

        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            PomStr2 = PomStr2 & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If

        With Xcmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPPrFiscProm
            ' IIf evaluates both branches, so Konv.ObjVoInt and Konv.ObjVoDate run even on empty
            ' strings; only the selected value is sent.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            ' PoFiscProm is sent as is, possibly forced to "Z" above, with no DBNull mapping.
            .Parameters.Add(New SqlParameter("@PoFiscAnal", PoFiscProm))
        End With
        rptIzvPreglFin = New IzvPreglFin(PrFiscProm, SPPrFiscProm, NazRep, PomStr2, modVal)
        rptIzvPreglFin.Text = NazRep 'Ova se pojavuva vo progress prozorecot
        rptIzvPreglFin.OutPutNa = EkranPrinter
        rptIzvPreglFin.Orientacija = VidIzvestaj
        rptIzvPreglFin.PostTekRep(Xcmd)

        ' Must follow PostTekRep and precede Startuvaj, so the form has the ordering code, the day
        ' and the final mode before it starts.
        rptIzvPreglFin.PregFiscProm(TipPodreduvanje, KojDen, PoFiscProm)
        If PrikSostKasa = True Then
            rptIzvPreglFin.Startuvaj("skasa")
        Else
            rptIzvPreglFin.Startuvaj()
        End If
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rptIzvPreglFin.Show()
    End Sub
	
    ''' <summary>
    ''' Received/returned report through sp_Izv_PrimVrat_FiskProm, filtered by org unit, date range
    ''' and cash register number. It always uses orientation "P" and the standard timeout.
    ''' </summary>
    Public Shared Sub PrFiscPrdVrat(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrKasa As String)
        Dim Xcmd As New SqlCommand
        Dim rptIzvPreglFin As IzvPreglFin ' Forma
        Dim NazRep As String, Proverka As Greski
        Dim PrFiscPrdVrat As String = "crPrFiscProdVrat"
        Dim SPPrFiscPrdVrat As String = "sp_Izv_PrimVrat_FiskProm"
        Dim modVal As String = "", PomStr2 As String = ""
        Dim PomOrgE As BazaOrgEd
        Dim PrintNaSir As String = "P"

        NazRep = "IZVE[TAJ ZA PRIMENO/VRATENO"
        modVal = ""
        PomStr2 = ""


        If OrgEd <> "" Then
            PomOrgE = New BazaOrgEd
            If PomOrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, Proverka) = True Then
                PomStr2 = OrgEd & " " & PomOrgE.ImeOE & vbCrLf
            End If
        End If


        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            PomStr2 = PomStr2 & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If

        ' The register number goes into modVal rather than the header. For example, BrKasa "3"
        ' gives "Br. kasa:3", and the same value is sent as @BrKasa.
        If BrKasa <> "" Then modVal = "Br. kasa:" & BrKasa

        With Xcmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPPrFiscPrdVrat
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@BrKasa", IIf(BrKasa = "", DBNull.Value, Konv.ObjVoInt(BrKasa))))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With
        rptIzvPreglFin = New IzvPreglFin(PrFiscPrdVrat, SPPrFiscPrdVrat, NazRep, PomStr2, modVal)
        rptIzvPreglFin.Text = NazRep 'Ova se pojavuva vo progress prozorecot
        rptIzvPreglFin.OutPutNa = EkranPrinter
        rptIzvPreglFin.Orientacija = PrintNaSir
        rptIzvPreglFin.PostTekRep(Xcmd)
        rptIzvPreglFin.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rptIzvPreglFin.Show()

    End Sub

    ''' <summary>
    ''' Shows one planned-price record identified by org unit and record number. The sub first runs
    ''' sp_PodigniRazlProdDat itself to fetch the record's date for the header, then gives the same
    ''' command to an IzvPreglMater form.
    ''' </summary>
    Public Shared Sub PreglRazlProd(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrDok As String)
        Dim Xcmd As New SqlCommand
        Dim DatDok As String = ""
        Dim rptIzvPreglMater As IzvPreglMater ' Forma
        Dim CrystalReport As String = "crPreglRazlProd"
        Dim SpPreglRazlProd As String = "sp_PodigniRazlProdDat"
        Dim PreglRazlProd As String = "PREGLED NA ZAPISNIK NA PLANSKI CENI BR. "
        Dim PodTab1 As String = ""
        Dim SostOE As BazaOrgEd, Proverka As Greski
        Dim mod5 As String = ""

        ' Both keys are required. If either is empty, the "VnOrgEdBrDok" message is shown and no
        ' report is built.
        If OrgEd = "" Or BrDok = "" Then
            Msg.Por("VnOrgEdBrDok")
            Exit Sub
        End If
        ' Title gets "org/number" appended, e.g. OrgEd "12" and BrDok "45" give "... BR. 12/45".
        ' Whitespace-only values pass the check above but are not appended.
        If OrgEd.Trim <> "" Then PreglRazlProd = PreglRazlProd & OrgEd
        If BrDok.Trim <> "" Then PreglRazlProd = PreglRazlProd & "/" & BrDok

        SostOE = New BazaOrgEd
        If SostOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Proverka) = True Then
            PodTab1 = "Org. edinica: " & OrgEd & " " & SostOE.ImeOE & vbCrLf
        End If

        With Xcmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpPreglRazlProd
            .Parameters.Clear()
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If BrDok = "" Then
                .Parameters.Add(New SqlParameter("@Broj_RazlProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_RazlProd", Konv.ObjVoInt(BrDok)))
            End If

            ' @Datum_Dok is an output parameter, seeded with today's date and read after
            ' execution. It stays in the collection when the command is later passed to the form.
            .Parameters.Add(New SqlParameter("@Datum_Dok", SqlDbType.DateTime))
            .Parameters("@Datum_Dok").Value = Date.Today
            .Parameters("@Datum_Dok").Direction = ParameterDirection.Output

            ' Runs the procedure synchronously on cn at this point, only to obtain the output
            ' date.
            .ExecuteNonQuery()

            ' A DBNull output leaves DatDok empty, so the header gets no date line. Otherwise the
            ' value is turned into a string and then into date text by Konv.
            If .Parameters("@Datum_Dok").Value Is DBNull.Value Then
                DatDok = ""
            Else : DatDok = Konv.DateTimeVoDat(Konv.ObjVoStr(.Parameters("@Datum_Dok").Value))
            End If
        End With
        ' Date text is appended without a trailing newline, as the header's last line.
        If DatDok.Trim <> "" Then PodTab1 = PodTab1 & "Datum: " & DatDok

        rptIzvPreglMater = New IzvPreglMater(CrystalReport, SpPreglRazlProd, PreglRazlProd, PodTab1, mod5)
        rptIzvPreglMater.Text = PreglRazlProd 'Ova se pojavuva vo progress prozorecot

        rptIzvPreglMater.OutPutNa = EkranPrinter
        rptIzvPreglMater.PostTekRep(Xcmd)

        rptIzvPreglMater.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rptIzvPreglMater.Show()


    End Sub

    Public Shared Sub PreglFinRazl(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrDok As String)
        Dim Xcmd As New SqlCommand
        Dim DatDok As String = ""
        Dim rptIzvPreglMater As IzvPreglMater ' Forma
        Dim CrystalReport As String = "crPreglRazlFin"
        Dim SpPreglRazlFin As String = "sp_PodigniRazlFinDat"
        Dim PreglRazlFin As String = "ZAPISNIK ZA FINANSISKI RAZLIKI BR. "
        Dim PodTab1 As String = ""
        Dim SostOE As BazaOrgEd, Proverka As Greski
        Dim mod5 As String = ""

        Dim ZacuvajKlaKto As String

        ' The grouping setting is read before the key check, so it is fetched even when the sub
        ' exits early.
        ZacuvajKlaKto = TekParam.KontoVoKata
        If OrgEd = "" Or BrDok = "" Then
            Msg.Por("VnOrgEdBrDok")
            Exit Sub
        End If
        If OrgEd.Trim <> "" Then PreglRazlFin = PreglRazlFin & OrgEd
        If BrDok.Trim <> "" Then PreglRazlFin = PreglRazlFin & "/" & BrDok

        SostOE = New BazaOrgEd
        If SostOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Proverka) = True Then
            PodTab1 = "Org. edinica: " & OrgEd & " " & SostOE.ImeOE & vbCrLf
        End If

        With Xcmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpPreglRazlFin
            .Parameters.Clear()
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If BrDok = "" Then
                .Parameters.Add(New SqlParameter("@Broj_RazlFin", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_RazlFin", Konv.ObjVoInt(BrDok)))
            End If

            .Parameters.Add(New SqlParameter("@Datum_Dok", SqlDbType.DateTime))
            .Parameters("@Datum_Dok").Value = Date.Today
            .Parameters("@Datum_Dok").Direction = ParameterDirection.Output

            .ExecuteNonQuery()

            If .Parameters("@Datum_Dok").Value Is DBNull.Value Then
                DatDok = ""
            Else : DatDok = Konv.DateTimeVoDat(Konv.ObjVoStr(.Parameters("@Datum_Dok").Value))
            End If
        End With
        If DatDok.Trim <> "" Then PodTab1 = PodTab1 & "Datum: " & DatDok

        rptIzvPreglMater = New IzvPreglMater(CrystalReport, SpPreglRazlFin, PreglRazlFin, PodTab1, mod5)
        rptIzvPreglMater.Text = PreglRazlFin 'Ova se pojavuva vo progress prozorecot

        rptIzvPreglMater.OutPutNa = EkranPrinter
        rptIzvPreglMater.PostTekRep(Xcmd)

        ' Grouping is set after PostTekRep and before Startuvaj, so it is in place when the report
        ' starts.
        rptIzvPreglMater.GrpBy(ZacuvajKlaKto)
        rptIzvPreglMater.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rptIzvPreglMater.Show()


    End Sub

    ''' <summary>
    ''' Document overview report through sp_PregledNaDokumenti, filtered by org unit, document type
    ''' and date range. The chosen price kind is passed to the form as a one-letter code.
    ''' </summary>
    Public Shared Sub PreglDok(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Tipdok As String, ByVal dKojaCena As KojaCena, ByVal ImeCena As String)
        Dim PomCmd As New SqlCommand
        Dim rptIzvPreglFin As IzvPreglFin ' Forma
        Dim PomOrgE As BazaOrgEd
        Dim Pomtipdok As BazaTipDok
        Dim NazRep As String, Proverka As Greski
        Dim PrFiscProm As String = "crPreglDok"
        Dim SPPreglDok As String = "sp_PregledNaDokumenti"
        Dim PomStr2 As String = "", Modval As String = ""
        Dim KakovaCena As String
        NazRep = "PREGLED NA DOKUMENTI"

        ' Price code mapping: DogCena gives "D", MalCena gives "M", and any other KojaCena value
        ' keeps "O".
        KakovaCena = "O"
        If dKojaCena = KojaCena.DogCena Then
            KakovaCena = "D"
        ElseIf dKojaCena = KojaCena.MalCena Then
            KakovaCena = "M"
        End If

        ' The org unit and document type lookups run even when their codes are empty. A failed
        ' lookup only drops that header line.
        PomOrgE = New BazaOrgEd
        If PomOrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, Proverka) = True Then
            PomStr2 = "Org. ed.: " & OrgEd & " " & PomOrgE.ImeOE & vbCrLf
        End If

        Pomtipdok = New BazaTipDok
        If Pomtipdok.Podigni(Tipdok, PodigniOpcii.Postoecki, Proverka) = True Then
            PomStr2 = PomStr2 & "Tip na dok.: " & Tipdok & " " & Pomtipdok.ImeDok & vbCrLf
        End If
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            PomStr2 = PomStr2 & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If

        ' ImeCena is appended last with no newline, so it ends the header text.
        PomStr2 = PomStr2 & ImeCena
        With PomCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            ' Parameters.Clear is not called here, unlike in the other subs; PomCmd is newly
            ' created, so its collection starts empty.
            .CommandText = SPPreglDok
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If Tipdok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(Tipdok)))
            End If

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
        End With
        rptIzvPreglFin = New IzvPreglFin(PrFiscProm, SPPreglDok, NazRep, PomStr2, Modval)
        rptIzvPreglFin.Text = NazRep 'Ova se pojavuva vo progress prozorecot
        rptIzvPreglFin.OutPutNa = EkranPrinter
        rptIzvPreglFin.PostTekRep(PomCmd)
        ' The price code reaches the form through PreglDok, after PostTekRep and before Startuvaj.
        ' It is not sent as a procedure parameter.
        rptIzvPreglFin.PreglDok(KakovaCena)
        rptIzvPreglFin.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rptIzvPreglFin.Show()

    End Sub


End Class
