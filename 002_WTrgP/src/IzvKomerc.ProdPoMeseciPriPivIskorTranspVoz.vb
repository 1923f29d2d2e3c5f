' Builds two reports by running a stored procedure and passing the command to the IzvPreglKomerc
' report class, which displays or prints the result. ProdPoMeseciPriPiv turns many optional filter
' strings into stored procedure parameters, sending a database null for each empty filter. It also
' assembles header text from lookups of the Dob, KPod6, KPod7, APod6 and APod7 codes.
' IskorTranspVoz follows the same path with only OrgEd, a date range and SifPat. In both, the
' command is filled first, handed over with PostTekRep, and only then is Startuvaj called. The
' form is shown only when EkranPrinter is "E" or "G".
Imports System.Data.SqlClient
Imports WTrgP.Cls

Partial Public Class IzvKomerc

    Public Shared Sub ProdPoMeseciPriPiv(ByVal EkranPrinter As String,
                                       ByVal OrgEd As String, ByVal KoiOE As String,
                                       ByVal DatOd As String, ByVal DatDo As String,
                                       ByVal ArtOd As String, ByVal ArtDo As String,
                                       ByVal Kup As String,
                                       ByVal Grupa As String, ByVal Podgr As String,
                                       ByVal Lokac As String,
                                       ByVal TipDokProd As String, ByVal Brand As String,
                                       ByVal ZBrand As String, ByVal APod1 As String,
                                       ByVal APod2 As String, ByVal APod3 As String,
                                       ByVal APod4 As String, ByVal APod5 As String,
                                       ByVal APod6 As String, ByVal APod7 As String,
                                       ByVal KPod1 As String, ByVal KPod2 As String,
                                       ByVal KPod3 As String, ByVal KPod4 As String,
                                       ByVal KPod5 As String, ByVal KPod6 As String,
                                       ByVal KPod7 As String,
                                       ByVal SifTip As String, ByVal Tipkup As String,
                                       ByVal SifPat As String, ByVal KomercKako As String,
                                       ByVal Nivo As String, ByVal KlkGodNazad As Integer,
                                       ByVal GrpBy As String,
                                       ByVal PrikaziPodatok As String, ByVal BrDec As Integer,
                                       ByVal Dijagram As DaNe,
                                       ByVal SifZa As String, ByVal KojIzv As String,
                                       ByVal Dob As String, ByVal KFKomint As DaNe,
                                       ByVal PoObj As String)

        Dim Cmd As New SqlCommand
        Dim Rpt As IzvPreglKomerc
        Dim Opisi As IzvPreglOpisi
        ' OpisKup and OpisKup67 become the two description blocks passed to the report
        ' constructor. OpisGrpBy is the caption for the grouping column passed to SporedbaGod.
        Dim OpisKup, OpisKup67, OpisGrpBy As String
        ' Left unassigned here; whatever PopolniOpisi leaves in it is what the report receives as
        ' its filter description lines.
        Dim FlaOpisi() As String
        Dim GreskaTekst As Greski
        Dim ReportName As String = "crSporedbaPoGod"
        Dim StoredProcedureName As String = "sp_ProdPoMeseciPriPiv"
        Dim Naslov As String = "PRODA@BA PO MESECI"

        Dim VlOrient As String
        Dim Dec, KFOrgEd As String

        VlOrient = "S"

        OpisKup = ""
        OpisKup67 = ""
        OpisGrpBy = ""
        Dim ImaGodKom As String = "P"

        Dec = "N"
        KFOrgEd = "N"
        ' KFKomint is reduced to a "D"/"N" flag for @KFSifra_Kup; any value other than DaNe.Da
        ' gives "N".
        If KFKomint = DaNe.Da Then KFOrgEd = "D"

        ' The supplier line is added only when the lookup succeeds; a code that Podigni cannot
        ' load still filters the query through @Kto but adds no header text.
        If Dob <> "" Then
            Dim KupFajl As New BazaKomint
            If KupFajl.Podigni(Dob, PodigniOpcii.Postoecki, GreskaTekst) = True Then
                OpisKup &= "Dobavuva~: " & Dob & " " & KupFajl.ImeKup
            End If
        End If

        ' With no supplier line, OpisKup starts with a line break, for example vbCrLf & "VREDNOST"
        ' when PrikaziPodatok is "V". The Trim at report construction removes it. An unknown
        ' PrikaziPodatok adds nothing but is still sent as @Prikazi.
        If PrikaziPodatok = "K" Then
            OpisKup &= vbCrLf & "KOLI^INA"
        ElseIf PrikaziPodatok = "V" Then
            OpisKup &= vbCrLf & "VREDNOST"
        ElseIf PrikaziPodatok = "H" Then
            OpisKup &= vbCrLf & "HEKTOLITRI"
        End If

        If KPod6 <> "" Then
            Dim PFajl As New BazaKDrugo6
            If PFajl.Podigni(KPod6, PodigniOpcii.Postoecki, GreskaTekst) = True Then
                OpisKup67 = KPod6 & "  " & PFajl.Ime
            End If
        End If

        ' Each added line is prefixed with vbCrLf and then trimmed, so the first line that
        ' actually appears carries no leading break. For example, with KPod6 empty and KPod7 "12",
        ' the string becomes vbCrLf & "12  " & name, and Trim drops the leading CR LF.
        If KPod7 <> "" Then
            Dim Pfajl As New BazaKDrugo7
            If pFajl.Podigni(KPod7, PodigniOpcii.Postoecki, GreskaTekst) = True Then
                OpisKup67 &= vbCrLf & KPod7 & "  " & pFajl.Ime
                OpisKup67 = OpisKup67.Trim
            End If
        End If

        If APod6 <> "" Then
            ' The same lookup class serves both APod6 and APod7; KoeDrugo must be set before
            ' Podigni to choose which list the code is looked up in.
            Dim Pfajl As New BazaDrugoX
            Pfajl.KoeDrugo = "6"
            If pFajl.Podigni(APod6, PodigniOpcii.Postoecki, GreskaTekst) = True Then
                OpisKup67 &= vbCrLf & APod6 & " " & pFajl.Ime
                OpisKup67 = OpisKup67.Trim
            End If
        End If

        If APod7 <> "" Then
            Dim Pfajl As New BazaDrugoX
            Pfajl.KoeDrugo = "7"
            If pFajl.Podigni(APod7, PodigniOpcii.Postoecki, GreskaTekst) = True Then
                OpisKup67 &= vbCrLf & APod7 & " " & pFajl.Ime
                OpisKup67 = OpisKup67.Trim
            End If
        End If


        ' Only the caption depends on this mapping; an unlisted GrpBy leaves OpisGrpBy empty, yet
        ' the raw code is still sent unchanged as @VratiSto.
        If GrpBy = "A" Then
            OpisGrpBy = "Artikal"
        ElseIf GrpBy = "P" Then
            OpisGrpBy = "Podgrupa"
        ElseIf GrpBy = "B" Then
            OpisGrpBy = "Brend"
        ElseIf GrpBy = "G" Then
            OpisGrpBy = "Podelba na artikal 1"
        ElseIf GrpBy = "M" Then
            OpisGrpBy = "Mesec"
        ElseIf GrpBy = "D" Then
            OpisGrpBy = "Datum"
        ElseIf GrpBy = "O" Then
            OpisGrpBy = "Org. edinica"
        ElseIf GrpBy = "4" Then
            OpisGrpBy = "Pod. na artikal 4 i 5"
        End If

        With Cmd
            .Connection = cn
            ' Uses the long timeout option, since the procedure may aggregate several years of
            ' rows.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StoredProcedureName

            ' IIf evaluates both branches, so Konv.ObjVoInt runs even when the string is empty;
            ' only the chosen result reaches the parameter. The same holds for every conversion in
            ' this pattern below.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", System.DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", System.DBNull.Value, KoiOE)))

            ' The dates have no empty-string guard, unlike the other filters, so both must always
            ' be supplied.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", System.DBNull.Value, TipDokProd)))

            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", System.DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", System.DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", System.DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", System.DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", System.DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", System.DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", System.DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", System.DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", System.DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", System.DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", System.DBNull.Value, Konv.ObjVoInt(APod6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", System.DBNull.Value, Konv.ObjVoInt(APod7))))

            ' Brand and ZBrand go to the generic @Sifra_Drg and @Sifra_Drg1 parameters as
            ' integers.
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", System.DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", System.DBNull.Value, Konv.ObjVoInt(ZBrand))))

            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", System.DBNull.Value, Kup)))
            .Parameters.Add(New SqlParameter("@KFSifra_Kup", KFOrgEd))

            ' The supplier code filters through @Kto as a string, with no integer conversion.
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dob = "", System.DBNull.Value, Dob)))


            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", System.DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", System.DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", System.DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", System.DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", System.DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", System.DBNull.Value, Konv.ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", System.DBNull.Value, Konv.ObjVoInt(KPod7))))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", System.DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", System.DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", System.DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", System.DBNull.Value, SifPat)))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(KomercKako = "", System.DBNull.Value, KomercKako)))
            ' These last values are passed as given, with no null mapping, so an empty GrpBy,
            ' PrikaziPodatok or SifZa reaches the procedure as an empty string.
            .Parameters.Add(New SqlParameter("@KolkuGodNazad", KlkGodNazad))
            .Parameters.Add(New SqlParameter("@VratiSto", GrpBy))

            .Parameters.Add(New SqlParameter("@Prikazi", PrikaziPodatok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))

            .Parameters.Add(New SqlParameter("@PoObj", IIf(PoObj = "", System.DBNull.Value, PoObj)))

        End With

        ' The two description strings are trimmed here, which removes the leading line breaks left
        ' by the concatenations above.
        Rpt = New IzvPreglKomerc(ReportName, StoredProcedureName, Naslov, OpisKup.Trim, OpisKup67.Trim)
        Rpt.ImaFlaOpisi = True

        Opisi = New IzvPreglOpisi
        ' The long argument list is positional; most slots are empty strings or DaNe.Ne for
        ' filters this report does not use. Shifting any argument would attach a value to the
        ' wrong description.
        Opisi.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, Kup,
                           KFKomint, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne,
                           "", Tipkup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, DaNe.Ne,
                           "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne,
                           "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne,
                           "", "", DaNe.Ne, "", APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne,
                           "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako,
                           "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        Rpt.FlaOpisi = FlaOpisi
        Rpt.Text = Naslov

        Rpt.OutPutNa = EkranPrinter
        ' Orientacija gets the fixed "P".
        Rpt.Orientacija = ImaGodKom
        ' The command is handed over before SporedbaGod and Startuvaj, so the report has its data
        ' source before the year comparison is configured and the output is produced.
        Rpt.PostTekRep(Cmd)
        ' The base year for the comparison is taken from the end date only. A range from one year
        ' into the next is labelled with the later year.
        Rpt.SporedbaGod(Convert.ToDateTime(DatDo).Year, OpisGrpBy, BrDec, Dec)
        ' PoObj "D" selects the Startuvaj("O") variant; any other value, including empty, uses the
        ' default start.
        If PoObj = "D" Then
            Rpt.Startuvaj("O")
        Else
            Rpt.Startuvaj()
        End If

        ' For other output codes the report is produced by Startuvaj without opening the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_IzvIskorTranspVozila for one OrgEd, a date range and an optional SifPat, reusing the
    ''' crSporedbaPoGod layout and the same create, PostTekRep, Startuvaj and Show sequence as
    ''' ProdPoMeseciPriPiv.
    ''' </summary>
    Public Shared Sub IskorTranspVoz(ByVal EkranPrinter As String,
                                       ByVal OrgEd As String,
                                       ByVal DatOd As String, ByVal DatDo As String,
                                       ByVal SifPat As String)

        Dim Cmd As New SqlCommand
        Dim Rpt As IzvPreglKomerc
        Dim Opisi As IzvPreglOpisi
        Dim OpisKup, OpisKup67, OpisGrpBy As String
        Dim ReportName As String = "crSporedbaPoGod"
        Dim StoredProcedureName As String = "sp_IzvIskorTranspVozila"
        Dim Naslov As String = "IZVE[TAJ ZA ISKORISTENOST NA TRANSPORTNI VOZILA"

        Dim VlOrient As String
        Dim Dec, KFOrgEd As String

        VlOrient = "S"

        OpisKup = ""
        OpisKup67 = ""
        Dim ImaGodKom As String = "P"
        OpisGrpBy = ""

        Dec = "N"
        KFOrgEd = "N"


        ' The header always carries this single fixed line; the leading vbCrLf is removed by the
        ' Trim at report construction.
        OpisKup &= vbCrLf & "HEKTOLITRI"

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StoredProcedureName

            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", System.DBNull.Value, Konv.ObjVoInt(OrgEd))))

            ' This procedure names its date parameters @Datum_Od and @Datum_Do, not @Datum_Dok_Od
            ' and @Datum_Dok_Do, so they cannot be copied across between the two methods.
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))

            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", System.DBNull.Value, SifPat)))

        End With

        Rpt = New IzvPreglKomerc(ReportName, StoredProcedureName, Naslov, OpisKup.Trim, OpisKup67.Trim)
        Rpt.ImaFlaOpisi = True

        Opisi = New IzvPreglOpisi

        Rpt.Text = Naslov

        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = ImaGodKom
        Rpt.PostTekRep(Cmd)
        ' SporedbaGod is not called here, so no grouping caption or decimal setting is passed to
        ' the report.
        Rpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()

    End Sub

End Class
