' Builds four financial reports in the shared report form IzvPreglFin. Each public shared method
' turns its filter arguments into parameters for one stored procedure, and empty optional strings
' become DBNull. It assembles header text that describes the filters, looking up names of units,
' unit groups, order types or customers where it can. Every method then follows the same order:
' construct the form, set Text and OutPutNa, pass the command with PostTekRep, run any
' report-specific setup, call Startuvaj, and Show the form only for output target "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvFin

    ''' <summary>
    ''' Report driven by the scheme number Sema and an optional unit or unit group. KojIzv only
    ''' chooses between the short ("S") and full ("P") variant.
    ''' </summary>
    Public Shared Sub IzvPromBlag(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Sema As String, ByVal KojIzv As KakovReport)

        Dim cmd As New SqlCommand, Crep As IzvPreglFin, Par As String
        Dim Naslov As String, NazivSP As String
        Dim PoteklaGreska As Greski, StrTabela As String
        Dim SemaParam As String

        StrTabela = "crIzvPromBlag"
        NazivSP = "sp_PrometPoSema"
        Naslov = "IZVE[TAJ ZA PROMET/BLAGAJNA"

        ' The same letter goes to the procedure as @Koj_Izv and to Crep.PromBlag, so the data and
        ' the layout agree on the variant.
        Dim Skraten As String = "P"
        If KojIzv = KakovReport.Skraten Then
            Skraten = "S"
        End If

        ' The header shows the single unit in preference to the group, but both values are still
        ' sent to the procedure on their own. If Podigni fails, no unit line is written and Par
        ' stays Nothing until the period is appended.
        Dim OE As BazaOrgEd
        If SifOrgEd <> "" Then
            OE = New BazaOrgEd
            If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, PoteklaGreska) Then
                Par = "Org.ed.: " & SifOrgEd & " " & OE.ImeOE & vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            Dim GrOE As BazaGrOrg
            GrOE = New BazaGrOrg
            If GrOE.Podigni(KoiOE, PodigniOpcii.Postoecki, PoteklaGreska) Then
                Par = "Org.ed.: " & KoiOE & " " & GrOE.ImeGrOrg & vbCrLf
            End If
        End If
        Par &= "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)

        ' This second header always names the scheme. The date line is added only when both dates
        ' are given, and it uses a fixed dd/MM/yyyy format rather than Konv.DateTimeVoDat.
        SemaParam = "[ema br. " & Sema & vbCrLf
        If (DatOd <> "") And (DatDo <> "") Then
            SemaParam &= "od " & Format(CDate(DatOd), "dd/MM/yyyy") & " do " & _
                Format(CDate(DatDo), "dd/MM/yyyy")
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSP

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' CDate parses with the current culture, so a date string that does not parse
                ' throws here, before the form is created.
                .Parameters.Add(New SqlParameter("@Datum_Od", CDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", CDate(DatDo)))
            End If


            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoStr(SifOrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            End If

            .Parameters.Add(New SqlParameter("@Koj_Izv", Skraten))
            ' Sema has no DBNull branch and is always sent, converted through Konv.ObjVoInt.
            .Parameters.Add(New SqlParameter("@Sema_DnIzvSkr", Konv.ObjVoInt(Sema)))

        End With
        ' Par becomes the first header and SemaParam the second. SporedbaMatFin and PreglNaplata
        ' pass ParOpisi in that second position instead.
        Crep = New IzvPreglFin(StrTabela, NazivSP, Naslov, Par, SemaParam)
        Crep.Text = Naslov
        Crep.OutPutNa = EkranPrinter
        ' PostTekRep must receive the command before PromBlag and Startuvaj run, because those two
        ' calls follow it on the same form.
        Crep.PostTekRep(cmd)
        Crep.PromBlag(Skraten)
        Crep.Startuvaj()
        ' For any other EkranPrinter value, nothing here calls Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Crep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Compares material and financial records for accounts, units and order types. Each DaNe flag
    ''' is passed to the procedure as a "D" or "N" letter.
    ''' </summary>
    Public Shared Sub SporedbaMatFin(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOe As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Kto As String, ByVal OdOrgEd As DaNe, ByVal Cena As KojaCena, ByVal SoDanok As DaNe, ByVal SifNal As String, ByVal PoMes As DaNe, ByVal DokBezNal As DaNe, ByVal DatNeazOd As String, ByVal DatNeazDo As String, ByVal PrikRazl As DaNe)

        Dim cmd As New SqlCommand, Crep As IzvPreglFin, Par As String, ParOpisi As String
        Dim Naslov As String, StrTabela As String, NazivSP As String
        Dim PoteklaGreska As Greski

        StrTabela = "crSporMatFin"
        NazivSP = "sp_Materijalno_Finansovo"
        Naslov = "SPOREDBA NA MATERIJALNO I FINANSOVO"
        ParOpisi = ""
        Par = ""


        ' Every flag starts as "N" and turns to "D" only for DaNe.Da. TakNabCena instead starts at
        ' "D", the value used when Cena is neither NabCena nor SoRabat.
        Dim TakOdOE As String = "N"
        Dim TakPoMes As String = "N"
        Dim SoDan As String = "N"
        Dim BezBrNal As String = "N"
        Dim TakNabCena As String = "D"
        Dim PrikRazlC As String = "N"
        If OdOrgEd = DaNe.Da Then
            TakOdOE = "D"
        End If
        If SoDanok = DaNe.Da Then
            SoDan = "D"
        End If
        If PoMes = DaNe.Da Then
            TakPoMes = "D"
        End If
        If DokBezNal = DaNe.Da Then
            BezBrNal = "D"
        End If
        If PrikRazl = DaNe.Da Then
            PrikRazlC = "D"
        End If
        ' The price choice maps NabCena to "N", SoRabat to "M" and anything else to "D". ParOpisi
        ' is assigned here rather than appended, so the price description is always its first
        ' line.
        If Cena = KojaCena.NabCena Then
            TakNabCena = "N"
            ParOpisi = resOpisi.GetStrRob("n-nab_cena") & vbCrLf
        ElseIf Cena = KojaCena.SoRabat Then
            TakNabCena = "M"
            ParOpisi = resOpisi.GetStrRob("mag-cena") & vbCrLf
        Else
            ParOpisi = resOpisi.GetStrRob("cena-po-dok") & vbCrLf
        End If

        ' Quotes are removed only for display. For example, Kto "'1200','1300'" shows as 1200,1300
        ' while @Kto still gets the quoted text.
        Par = "Konta: " & Replace(Kto, "'", "") & vbCrLf

        Dim OE As BazaOrgEd
        ' As in IzvPromBlag, the unit wins over the group in the header, and a failed lookup adds
        ' no line.
        If OrgEd <> "" Then
            OE = New BazaOrgEd
            If OE.Podigni(OrgEd, PodigniOpcii.Postoecki, PoteklaGreska) Then
                Par &= resTek.GetStrRob("m-oe") & OrgEd & " " & OE.ImeOE & vbCrLf
            End If
        ElseIf KoiOe <> "" Then
            Dim GrOE As BazaGrOrg
            GrOE = New BazaGrOrg
            If GrOE.Podigni(KoiOe, PodigniOpcii.Postoecki, PoteklaGreska) Then
                Par &= resTek.GetStrRob("m-oe") & KoiOe & " " & GrOE.ImeGrOrg & vbCrLf
            End If
        End If

        If SifNal <> "" Then
            Dim TipNal As BazaTipNal
            TipNal = New BazaTipNal
            If TipNal.Podigni(SifNal, PodigniOpcii.Postoecki, PoteklaGreska) Then
                ' The order-type line is the last part of Par, so it has no trailing line break.
                Par &= "Tip na nalog: " & SifNal & " " & TipNal.ImeNal
            End If
        End If

        ' This line is written only when the start date is set. The end date is printed whatever
        ' it holds.
        If DatNalOd <> "" Then
            ParOpisi &= "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
        End If
        If DatNeazOd <> "" Then
            ParOpisi &= resOpisi.GetStrRob("dok-bez-nalog") & Konv.DateTimeVoDat(DatNeazOd) & " do " & Konv.DateTimeVoDat(DatNeazDo) & vbCrLf
        End If
        If SoDanok = DaNe.Da Then
            ParOpisi &= resOpisi.GetStrRob("ceni-so-danok")
        End If

        With cmd
            .Connection = cn
            ' This report uses TekOpc.TimeOutOgromen, while the other three use TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = NazivSP
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Here the unit code and later the order type go through Konv.ObjVoInt, while
                ' IzvPromBlag sends the unit code through Konv.ObjVoStr.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If KoiOe = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOe))
            End If


            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Konv.ObjVoDate(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Konv.ObjVoDate(DatNalDo)))
            End If

            If DatNeazOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_DokOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_DokOd", Konv.ObjVoDate(DatNeazOd)))
            End If

            If DatNeazDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_DokDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_DokDo", Konv.ObjVoDate(DatNeazDo)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If

            If SifNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(SifNal)))
            End If

            ' The six flags are always sent as single letters, never as DBNull.
            .Parameters.Add(New SqlParameter("@SamoOdOrgEd", TakOdOE))
            .Parameters.Add(New SqlParameter("@PoKojaCena", TakNabCena))
            .Parameters.Add(New SqlParameter("@CenaSoDanok", SoDan))
            .Parameters.Add(New SqlParameter("@PoMeseci", TakPoMes))
            .Parameters.Add(New SqlParameter("@BezBrNal", BezBrNal))
            .Parameters.Add(New SqlParameter("@PrikRazlCeni", PrikRazlC))
        End With

        Crep = New IzvPreglFin(StrTabela, NazivSP, Naslov, Par, ParOpisi)
        Crep.Text = Naslov
        Crep.OutPutNa = EkranPrinter
        Crep.PostTekRep(cmd)
        ' TakPoMes goes to SpMatFin as well, so the form layout follows the same monthly choice
        ' the procedure received.
        Crep.SpMatFin(TakPoMes)
        Crep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Crep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Collection review filtered by one optional customer and a document date range.
    ''' </summary>
    Public Shared Sub PreglNaplata(ByVal EkranPrinter As String, ByVal Kup As String, ByVal DatOd As String, ByVal DatDo As String)
        Dim cmd As New SqlCommand, Crep As IzvPreglFin, Par As String
        Dim Naslov As String, StrTabela As String, NazivSP As String
        Dim PoteklaGreska As Greski, ParOpisi As String

        StrTabela = "crPreglNaplata"
        NazivSP = "sp_PreglNaplata"
        Naslov = "PREGLED NA NAPLATA"
        ' Par keeps its default of Nothing when no customer is given or the lookup fails. ParOpisi
        ' does the same when DatOd is empty.
        If Kup <> "" Then
            Dim vKup As BazaKomint
            vKup = New BazaKomint
            If vKup.Podigni(Kup, PodigniOpcii.Postoecki, PoteklaGreska) Then
                Par = Kup & " " & vKup.ImeKup
            End If
        End If
        If DatOd <> "" Then
            ParOpisi = "dokumenti od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = NazivSP
            ' Each date is tested separately, so one bound can be open (DBNull) while the other is
            ' set.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", CDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", CDate(DatDo)))
            End If

            If Kup = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kup))
            End If

        End With

        Crep = New IzvPreglFin(StrTabela, NazivSP, Naslov, Par, ParOpisi)
        Crep.Text = Naslov
        Crep.OutPutNa = EkranPrinter
        Crep.PostTekRep(cmd)
        ' This report has no specific setup call between PostTekRep and Startuvaj.
        Crep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Crep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Customer financial state, filtered by document dates, a customer code range, five KPod
    ''' codes, region and city lists, type, level, activity and account.
    ''' </summary>
    Public Shared Sub StasaniFakt(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal KupOd As String, ByVal kupdo As String, _
    ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, _
    ByVal KPod5 As String, ByVal Regioni As String, ByVal Gradovi As String, _
    ByVal SifTip As String, ByVal TipKup As String, ByVal SifPat As String, ByVal IstTek As String, _
    ByVal Nivo As String, ByVal Aktiven As String, ByVal MozeIsporaka As String, ByVal Kto As String)

        Dim cmd As New SqlCommand, Crep As IzvPreglFin, IzvOpisi As IzvPreglOpisi
        Dim Naslov As String, StrTabela As String, NazivSP As String
        Dim temp1() As String, Par As String, ParOpisiFin As String

        StrTabela = "crStasaniFakt"
        NazivSP = "sp_StasaniFakturi"
        Naslov = "FINANSISKA SOSTOJBA NA KUPUVA^I"
        ParOpisiFin = ""
        Par = ""

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSP

            ' IIf evaluates both branches, so Konv.ObjVoDate and Konv.ObjVoInt also run when the
            ' string is empty, and only their results are dropped. The value reaches SqlParameter
            ' as Object.
            .Parameters.Add(New SqlParameter("@Datum_DokOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_DokDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_KupOd", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_KupDo", IIf(kupdo = "", DBNull.Value, kupdo)))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat))))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(IstTek = "", DBNull.Value, IstTek)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@Aktiven", IIf(Aktiven = "", DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlParameter("@MozeIsporaka", IIf(MozeIsporaka = "", DBNull.Value, MozeIsporaka)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
        End With

        ' Par and ParOpisiFin stay empty because the header text for this report comes from
        ' FlaOpisi instead.
        Crep = New IzvPreglFin(StrTabela, NazivSP, Naslov, Par, ParOpisiFin)
        ' ImaFlaOpisi is set before FlaOpisi is assigned below.
        Crep.ImaFlaOpisi = True
        IzvOpisi = New IzvPreglOpisi
        ' PopolniOpisi takes a long positional list. The filters sit in fixed slots, with "" or
        ' DaNe.Ne in every unused slot, so adding or moving an argument shifts all the others. The
        ' array temp1 is declared without a size and passed in last but two.
        IzvOpisi.PopolniOpisi("", "", "", DatOd, DatDo, "", "", "", "", "", "", _
        "", "", "", DaNe.Ne, KupOd, DaNe.Ne, kupdo, _
        DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", _
        "", DaNe.Ne, "", TipKup, _
        DaNe.Ne, "", "", "", "", "", "", _
        "", "", DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", _
        KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, _
        "", "", DaNe.Ne, "", SifPat, DaNe.Ne, "", "", DaNe.Ne, Nivo, _
        DaNe.Ne, "", DaNe.Ne, Gradovi, "", _
        DaNe.Ne, Regioni, "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", "", "", "", "", IstTek, "", "", "", "", "", "", DaNe.Ne, "", temp1, "", "")
        ' Whatever PopolniOpisi left in temp1 becomes the form's filter description.
        Crep.FlaOpisi = temp1
        Crep.Text = Naslov
        Crep.OutPutNa = EkranPrinter
        Crep.PostTekRep(cmd)
        Crep.Startuvaj()
        ' As in the other reports, only "E" and "G" lead to Show here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Crep.Show()
        End If
    End Sub

End Class
