' Builds two sales report previews from caller-supplied filter strings. Each shared sub first
' builds a header text (Podn) and a description block (Complex) by looking up the names of
' selected codes. It then configures a stored-procedure SqlCommand on the shared connection cn,
' mapping empty filters to DBNull. The command and both texts go to a new IzvPreglKomerc, which is
' started and is shown only when the output code is "E" or "G". The command is fully parameterised
' before PostTekRep, and Startuvaj runs after it.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class IzvKomerc


    ''' <summary>
    ''' Sends two date ranges and about forty filters to one procedure. Empty strings become DBNull,
    ''' and integer-coded filters pass through Konv.ObjVoInt. The PrikPo/PrikProd pair picks the
    ''' Startuvaj variant.
    ''' </summary>
    Public Shared Sub SporedbaDvaPeriodiPoPatnik(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal DatOd2 As String, ByVal DatDo2 As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kup As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipDokProd As String, ByVal Brand As String, ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, ByVal APod6 As String, ByVal APod7 As String, ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, ByVal KPod6 As String, ByVal KPod7 As String, ByVal Gradovi As String, ByVal Regioni As String, ByVal SifTip As String, ByVal Tipkup As String, ByVal SifPat As String, ByVal SifPatDo As String, ByVal Nivo As String, ByVal GrpBy As String, ByVal PrikaziPodatok As String, ByVal SifZa As String, ByVal Dob As String, ByVal SoDanok As String, ByVal objekt As String, ByVal grad As String, ByVal grupi As String, ByVal podgrupi As String, ByVal GrPat As String, ByVal PrikPo As String, ByVal patnici As String, ByVal PrikProd As String)



        Dim cmdReportTekst As New SqlCommand
        Dim Pregled As IzvPreglKomerc
        Dim OpisBox As IzvPreglOpisi


        Dim Titl, Podn, ImePar, Complex As String, FlaOpisi() As String

        Dim Sql, NazivReport, TipIzvor, SqlOpis As String

        Dim StoreProc As String = "crSporedbaPoGod"
        ' SqlOpis is the procedure the command executes, not StoreProc. NazivReport is both the
        ' constructor title and the window text.
        SqlOpis = "sp_SporedbaDvaPeriodiPoPatnik" : NazivReport = "SPOREDBA NA PRODAŽBATA ZA DVA PERIODI PO PATNIK"
        TipIzvor = "S"
        Podn = ""
        Complex = ""
        Dim Orientacija As String = "P"
        ' Greska receives lookup errors but no branch reads it, so a failed lookup only drops that
        ' name from the header. OvlSi is fixed at "N" and is what @KFSifra_Kup receives.
        ImePar = "" : Dim Greska As Greski : Dim OvlSi As String = "N" : Dim VoFunkcija As String = "N"


        ' The supplier line appears only when Podigni finds an existing record; an unknown code
        ' still filters through @Kto.
        If Dob <> "" Then
            Dim Kupuv As New BazaKomint
            If Kupuv.Podigni(Dob, PodigniOpcii.Postoecki, Greska) Then
                Podn = Podn & "Dobavuvač: " & Dob & " " & Kupuv.ImeKup
            End If
        End If

        ' The period lines are always appended. When no supplier line was added, Podn starts with
        ' vbCrLf, and the Trim passed to the constructor removes it.
        Podn = Podn & vbCrLf & "PREIOD 1:" & DatOd & "-" & DatDo
        Podn = Podn & vbCrLf & "PREIOD 2:" & DatOd2 & "-" & DatDo2

        'Artikli
        If KPod6 <> "" Then
            ' Complex is assigned rather than appended here because it is the first entry. Later
            ' found codes are appended on new lines, so up to four lines result.
            Dim Arti As New BazaKDrugo6
            If Arti.Podigni(KPod6, PodigniOpcii.Postoecki, Greska) Then
                Complex = KPod6 & "  " & Arti.Ime
            End If
        End If
        If KPod7 <> "" Then
            Dim Arti As New BazaKDrugo7
            If Arti.Podigni(KPod7, PodigniOpcii.Postoecki, Greska) Then

                ' The Trim drops the leading line break when KPod6 was empty or not found. For
                ' example, KPod7 alone yields just "code  name".
                Complex = (Complex & vbCrLf & KPod7 & "  " & Arti.Ime).Trim

            End If
        End If
        If APod6 <> "" Then
            ' KoeDrugo is set before Podigni so the same class looks up the APod6 code with "6"
            ' and, below, the APod7 code with "7". These lines use one space between code and
            ' name, while the KPod lines use two.
            Dim Arti As New BazaDrugoX : Arti.KoeDrugo = "6"
            If Arti.Podigni(APod6, PodigniOpcii.Postoecki, Greska) Then

                Complex = (Complex & vbCrLf & APod6 & " " & Arti.Ime).Trim

            End If
        End If
        If APod7 <> "" Then
            Dim Arti As New BazaDrugoX : Arti.KoeDrugo = "7"
            If Arti.Podigni(APod7, PodigniOpcii.Postoecki, Greska) Then

                Complex = (Complex & vbCrLf & APod7 & " " & Arti.Ime).Trim

            End If
        End If


        With cmdReportTekst
            .Connection = cn
            ' The timeout comes from TekOpc.TimeOutGolem rather than the SqlCommand default of 30
            ' seconds.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlOpis

            ' IIf evaluates both branches, so Konv.ObjVoInt(OrgEd) runs even when OrgEd is empty;
            ' its result is then discarded. This holds for every Konv.ObjVoInt parameter below.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' Convert.ToDateTime parses with the current culture. An empty or unparsable date
            ' throws FormatException here, before any preview object is created.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od2", Convert.ToDateTime(DatOd2)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do2", Convert.ToDateTime(DatDo2)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New SqlParameter("@KFSifra_Kup", OvlSi))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", DBNull.Value, Konv.ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", DBNull.Value, Konv.ObjVoInt(KPod7))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            ' SifPat takes precedence, then the patnici list, then DBNull. For example, SifPat ""
            ' and patnici "3,5" send "3,5"; SifPat "7" sends "7" whatever patnici holds.
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", IIf(patnici = "", DBNull.Value, patnici), SifPat)))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(objekt = "", DBNull.Value, objekt)))
            .Parameters.Add(New SqlParameter("@Sifra_Grad", IIf(grad = "", DBNull.Value, grad)))
            .Parameters.Add(New SqlParameter("@GrPat", IIf(GrPat = "", DBNull.Value, GrPat)))
            ' @Grupi and @Podgrupi are added only when non-empty, unlike the other filters, which
            ' are always sent. So the procedure must supply its own defaults for these two.
            If grupi <> "" Then .Parameters.Add(New SqlParameter("@Grupi", grupi))
            If podgrupi <> "" Then .Parameters.Add(New SqlParameter("@Podgrupi", podgrupi))
            ' These four are passed verbatim, so an empty string reaches the procedure as ""
            ' rather than DBNull.
            .Parameters.Add(New SqlParameter("@VratiSto", GrpBy))
            .Parameters.Add(New SqlParameter("@Prikazi", PrikaziPodatok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))
        End With

        ' StoreProc is passed alongside the procedure name. The trimmed Podn and Complex become
        ' the header and description texts.
        Pregled = New IzvPreglKomerc(StoreProc, SqlOpis, NazivReport, Podn.Trim, Complex.Trim)
        Pregled.ImaFlaOpisi = True
        OpisBox = New IzvPreglOpisi() : Pregled.FlaOpisi = FlaOpisi
        Pregled.Text = NazivReport
        Pregled.OutPutNa = EkranPrinter
        Pregled.Orientacija = Orientacija
        ' The command is handed over only after every parameter has been added.
        Pregled.PostTekRep(cmdReportTekst)

        ' PrikPo "V" with PrikProd "P" gives "prodv", and PrikPo "V" otherwise gives "vred".
        ' Another PrikPo with "P" gives "prodt", and anything else calls Startuvaj with no
        ' argument. For example, PrikPo "T" and PrikProd "P" select "prodt".
        If PrikPo = "V" Then
            If PrikProd = "P" Then
                Pregled.Startuvaj("prodv")
            Else
                Pregled.Startuvaj("vred")
            End If
        Else
            If PrikProd = "P" Then
                Pregled.Startuvaj("prodt")
            Else
                Pregled.Startuvaj()
            End If
        End If

        ' Only "E" and "G" call Show. Any other EkranPrinter value leaves Startuvaj as the last
        ' call.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Pregled.Show()

    End Sub

    ''' <summary>
    ''' Uses one period, typed as Date so no parsing occurs, and at most one article code. It
    ''' follows the same preview sequence as the comparison report.
    ''' </summary>
    Public Shared Sub JalvarexDadeniPopusti(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal ArtOd As String)



        Dim cmdReportTekst As New SqlCommand
        Dim Pregled As IzvPreglKomerc
        Dim OpisBox As IzvPreglOpisi


        Dim Titl, Podn, ImePar, Complex As String, FlaOpisi() As String

        Dim Sql, NazivReport, TipIzvor, SqlOpis As String

        Dim StoreProc As String = "crSporedbaPoGod"
        SqlOpis = "Sp_Jalvarex_DadeniPopustiPoArt" : NazivReport = "DADENI POPUSTI"
        TipIzvor = "S"
        Podn = ""
        Complex = ""
        Dim Orientacija As String = "P"
        ImePar = "" : Dim Greska As Greski : Dim OvlSi As String = "N" : Dim VoFunkcija As String = "N"


        ' Concatenating a Date formats it with the current culture. The leading vbCrLf is removed
        ' by the Trim at construction.
        Podn = Podn & vbCrLf & "PREIOD:" & DatOd & "-" & DatDo

        'Artikli

        If ArtOd <> "" Then
            Dim Arti As New BazaArtikl
            If Arti.Podigni(ArtOd, PodigniOpcii.Postoecki, Greska) Then

                ' The Trim applies inside the parentheses and removes the leading break. Because
                ' Complex starts empty, the result is "code name" on a single line.
                Complex = Complex & (vbCrLf & ArtOd & " " & Arti.ImeArt).Trim

            End If
        End If


        With cmdReportTekst
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlOpis

            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            ' The article filter is sent whenever ArtOd is non-empty, even if the name lookup
            ' above failed and left Complex empty.
            .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(ArtOd = "", DBNull.Value, ArtOd)))

        End With

        Pregled = New IzvPreglKomerc(StoreProc, SqlOpis, NazivReport, Podn.Trim, Complex.Trim)
        Pregled.ImaFlaOpisi = True
        OpisBox = New IzvPreglOpisi() : Pregled.FlaOpisi = FlaOpisi
        Pregled.Text = NazivReport
        Pregled.OutPutNa = EkranPrinter
        Pregled.Orientacija = Orientacija
        Pregled.PostTekRep(cmdReportTekst)

        ' This report has one layout, so Startuvaj is always called without an argument.
        Pregled.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Pregled.Show()
    End Sub


End Class
