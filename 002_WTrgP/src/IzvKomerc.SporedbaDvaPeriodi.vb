' Builds and opens a report that compares sales across two date periods. The one shared method
' works in a fixed order. First it turns optional supplier and classification codes into caption
' text by looking up their names. Next it fills a stored-procedure command, sending each empty
' filter string as DBNull. Last it hands the command to a report object, starts that report in a
' mode chosen from two display options and shows it only for screen-type outputs.
Imports System.Data.SqlClient
Imports WTrgP.Opcii.TekOpc
Imports WTrgP.Klasi
Partial Public Class IzvKomerc 

    ''' <summary>
    ''' All filters arrive as strings. Period 2 gets the same filters as period 1. The four dates
    ''' must be text that Convert.ToDateTime accepts, or an exception is thrown before any report
    ''' object exists.
    ''' </summary>
    Public Shared Sub SporedbaDvaPeriodi(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal DatOd2 As String, ByVal DatDo2 As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kup As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipDokProd As String, ByVal Brand As String, ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, ByVal APod6 As String, ByVal APod7 As String, ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, ByVal KPod6 As String, ByVal KPod7 As String, ByVal Gradovi As String, ByVal Regioni As String, ByVal SifTip As String, ByVal Tipkup As String, ByVal SifPat As String, ByVal SifPatDo As String, ByVal Nivo As String, ByVal GrpBy As String, ByVal PrikaziPodatok As String, ByVal SifZa As String, ByVal Dob As String, ByVal SoDanok As String, ByVal objekt As String, ByVal grad As String, ByVal grupi As String, ByVal podgrupi As String, ByVal GrPat As String, ByVal PrikPo As String, ByVal patnici As String, ByVal PrikProd As String)

        Dim Sql1 As New SqlCommand
        Dim Ram1 As String
        Dim Izvestaj As IzvPreglKomerc
        Dim IzvOpisi As IzvPreglOpisi
        Dim Potsql As String
        Dim Rep As String
        Dim Potpis As String
        Dim FlaOpisi As String()
        Dim Greska As Greski
        Dim Dobavuvac As BazaKomint
        Dim Ram2 As String
        Dim PProd As String = "crSporedbaPoGod"
        Potsql = "sp_SporedbaDvaPeriodi"
        Rep = "SPOREDBA NA PRODA@BATA ZA DVA PERIODI"
        Potpis = "S"
        Ram1 = ""
        Ram2 = ""
        Dim OrPecati As String = "P"
        Dim GrupirajPo As String = ""
        Dim KomintentFil As String = "N"
        ' The fixed "N" is always sent as @KFSifra_Kup, whatever customer filter is given.
        Dim KFSifra_Kup As String = "N"
        ' The supplier name is added to the caption only when Podigni finds the code. If the
        ' lookup fails, the code still filters through @Kto but is left out of the caption.
        If Dob <> "" Then
            Dobavuvac = New BazaKomint
            If Dobavuvac.Podigni(Dob, PodigniOpcii.Postoecki, Greska) Then
                Ram1 &= "Dobavuva~: " & Dob & " " & Dobavuvac.ImeKup
            End If
        End If
        ' Each period goes on its own line. When there is no supplier line, Ram1 starts with a
        ' line break, which the Trim in the report constructor call removes.
        Ram1 &= vbCrLf & "PREIOD 1:" & DatOd & "-" & DatDo
        Ram1 &= vbCrLf & "PREIOD 2:" & DatOd2 & "-" & DatDo2
        ' Ram2 gathers the names of up to four classification codes. The first one assigns and the
        ' others append after a line break, with Trim dropping a leading break left by an earlier
        ' empty or failed lookup. For example, with KPod6 empty and KPod7 "12" named "X", Ram2
        ' becomes "12  X" with no blank first line.
        If KPod6 <> "" Then
            Dim k6 As New BazaKDrugo6
            If k6.Podigni(KPod6, PodigniOpcii.Postoecki, Greska) Then Ram2 = KPod6 & "  " & k6.Ime
        End If
        If KPod7 <> "" Then
            Dim k7 As New BazaKDrugo7
            If k7.Podigni(KPod7, PodigniOpcii.Postoecki, Greska) Then Ram2 = (Ram2 & vbCrLf & KPod7 & "  " & k7.Ime).Trim
        End If
        If APod6 <> "" Then
            ' The same BazaDrugoX type serves both article fields. KoeDrugo is set to "6" here and
            ' to "7" below before each lookup runs.
            Dim k6 As New BazaDrugoX
            k6.KoeDrugo = "6"
            If k6.Podigni(APod6, PodigniOpcii.Postoecki, Greska) Then Ram2 = (Ram2 & vbCrLf & APod6 & " " & k6.Ime).Trim
        End If
        If APod7 <> "" Then
            Dim k7 As New BazaDrugoX
            k7.KoeDrugo = "7"
            If k7.Podigni(APod7, PodigniOpcii.Postoecki, Greska) Then Ram2 = (Ram2 & vbCrLf & APod7 & " " & k7.Ime).Trim
        End If
        If GrpBy = "A" Then
            GrupirajPo = "Artikal"
        ElseIf GrpBy = "K" Then
            GrupirajPo = "Komintent"
        ElseIf GrpBy = "O" Then
            GrupirajPo = "Objekt"
        End If

        ' Runs on the shared connection cn with the long timeout from TimeOutGolem. Parameters are
        ' cleared first so the command holds only the ones added below.
        With Sql1
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Potsql

            ' This pattern repeats below: an empty string becomes DBNull and any other value is
            ' passed through. Because IIf evaluates both branches, ObjVoInt is called even when
            ' the input is empty.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", System.DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", System.DBNull.Value, KoiOE)))
            ' All four dates are converted without an empty check, so a blank date fails here
            ' rather than becoming DBNull.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od2", Convert.ToDateTime(DatOd2)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do2", Convert.ToDateTime(DatDo2)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", System.DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", System.DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", System.DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", System.DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", System.DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", System.DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", System.DBNull.Value, ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", System.DBNull.Value, ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", System.DBNull.Value, ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", System.DBNull.Value, ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", System.DBNull.Value, ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", System.DBNull.Value, ObjVoInt(APod6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", System.DBNull.Value, ObjVoInt(APod7))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", System.DBNull.Value, ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", System.DBNull.Value, ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", System.DBNull.Value, Kup)))
            .Parameters.Add(New SqlParameter("@KFSifra_Kup", KFSifra_Kup))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dob = "", System.DBNull.Value, Dob)))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", System.DBNull.Value, ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", System.DBNull.Value, ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", System.DBNull.Value, ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", System.DBNull.Value, ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", System.DBNull.Value, ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", System.DBNull.Value, ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", System.DBNull.Value, ObjVoInt(KPod7))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", System.DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", System.DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", System.DBNull.Value, ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", System.DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", System.DBNull.Value, Nivo)))
            ' A single code in SifPat wins. Otherwise the patnici list is used, and DBNull only
            ' when both are empty. For example, SifPat "" and patnici "3,5" sends "3,5".
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", IIf(patnici = "", System.DBNull.Value, patnici), SifPat)))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(objekt = String.Empty, System.DBNull.Value, objekt)))
            .Parameters.Add(New SqlParameter("@Sifra_Grad", IIf(grad = String.Empty, System.DBNull.Value, grad)))
            .Parameters.Add(New SqlParameter("@GrPat", IIf(GrPat = String.Empty, System.DBNull.Value, GrPat)))
            ' Unlike the other filters, @Grupi and @Podgrupi are left out entirely when empty. In
            ' that case SQL Server applies the procedure's own default for them, if it declares
            ' one.
            If grupi <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Grupi", grupi))
            End If
            If podgrupi <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Podgrupi", podgrupi))
            End If
            ' These last four are always sent exactly as received, so an empty string arrives as
            ' an empty string, not as DBNull.
            .Parameters.Add(New SqlParameter("@VratiSto", GrpBy))
            .Parameters.Add(New SqlParameter("@Prikazi", PrikaziPodatok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))
        End With


        ' PProd, the procedure name, the title and the two trimmed caption blocks go to the
        ' constructor. The properties below are then set before the command is handed over.
        Izvestaj = New IzvPreglKomerc(PProd, Potsql, Rep, Ram1.Trim, Ram2.Trim)
        Izvestaj.ImaFlaOpisi = True
        IzvOpisi = New IzvPreglOpisi

        Izvestaj.FlaOpisi = FlaOpisi
        Izvestaj.Text = Rep
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = OrPecati
        ' The filled command is passed to the report before it is started, so Startuvaj runs
        ' against these parameters.
        Izvestaj.PostTekRep(Sql1)
        ' Four start modes come from the two options. PrikPo "V" with PrikProd "P" gives "prodv",
        ' and "V" alone gives "vred". Any other PrikPo with "P" gives "prodt", and everything else
        ' starts with no argument.
        If PrikPo = "V" Then
            If PrikProd = "P" Then
                Izvestaj.Startuvaj("prodv")
            Else
                Izvestaj.Startuvaj("vred")
            End If
        ElseIf PrikProd = "P" Then
            Izvestaj.Startuvaj("prodt")
        Else
            Izvestaj.Startuvaj()
        End If

        ' Show is called only for "E" or "G". For any other EkranPrinter value, output rests on
        ' what Startuvaj does with OutPutNa.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izvestaj.Show()
    End Sub

End Class
