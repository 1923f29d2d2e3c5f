' Three shared report launchers for the partial class IzvKomerc, each following the same path from
' filter strings to a shown report. Each builds caption text from the filters, using Podigni
' lookups with PodigniOpcii.Postoecki to add names for coded filters. Each then fills a SqlCommand
' for a stored procedure on the shared connection cn, sending an empty filter as DBNull. That
' command goes to a new IzvPreglKomerc in the same order every time: constructor, Text, OutPutNa,
' optional layout settings, PostTekRep, then Startuvaj. The report window is shown only when the
' output code is "E" or "G".
Imports System.Data.SqlClient


Partial Public Class IzvKomerc
    

    ''' <summary>
    ''' frm collects one line per non-empty filter and goPom one "code  name" line per KPod code
    ''' that Podigni finds. For example, OrgEd "5" with DatOd empty and nothing else set gives frm
    ''' "za Org.Ed:5" + vbCrLf + "za site datumi" + vbCrLf, which is trimmed before it reaches the
    ''' report.
    ''' </summary>
    Public Shared Sub Izlozenost(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DAtDo As String, ByVal SifPat As String, ByVal GrPat As String, ByVal Kup As String, ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, _
    ByVal KPod6 As String, ByVal KPod7 As String, ByVal Art As String, ByVal ArtDo As String)
        Dim storedProcedure As String
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim rapName As String
        Dim dt As IzvPreglKomerc
        Dim rptFile, frm, hdr, txtFtr, orient As String, PrBr01 As String, fZemiOd As String
        Dim goPom As String
        Dim gErr As Greski
        rapName = "crNemaRpt"
        storedProcedure = "sp_IzlozenostArt"
        hdr = "IZLO@ENOST NA ARTIKLI NA DADEN DATUM"
        rptFile = "S"
        frm = ""
        goPom = ""
        orient = "P"
        txtFtr = ""
        fZemiOd = "N"
        PrBr01 = "N"
        ' A date line is added in both branches below, so frm always has at least one line.
        If OrgEd <> "" Then frm = "za Org.Ed:" & OrgEd & vbCrLf
        If DatOd <> "" Then
            frm = frm & "datum od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DAtDo) & vbCrLf
        Else : frm = frm & "za site datumi" & vbCrLf
        End If
        If SifPat <> "" Then frm = frm & "za komercijalist " & SifPat & vbCrLf
        If GrPat <> "" Then frm = frm & "za grupa patnici " & GrPat & vbCrLf
        If Kup <> "" Then frm = frm & "za kupuva~ " & Kup & vbCrLf
        If Art <> "" Then frm = frm & "artikal od " & Art & vbCrLf
        If ArtDo <> "" Then frm = frm & "artikal do " & ArtDo & vbCrLf

        ' The seven KPod blocks follow one pattern: a name line is added only when Podigni returns
        ' True. An unknown code adds no caption line but is still sent to the procedure. Trim
        ' drops the padding when Ime is empty, so "7  " becomes "7".
        If KPod1 <> "" Then
            Dim KP1 As New BazaKDrugo1
            If KP1.Podigni(KPod1, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod1 & "  " & KP1.Ime).Trim & vbCrLf
        End If
        If KPod2 <> "" Then
            Dim KP2 As New BazaKDrugo2
            If KP2.Podigni(KPod2, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod2 & "  " & KP2.Ime).Trim & vbCrLf
        End If
        If KPod3 <> "" Then
            Dim KP3 As New BazaKDrugo3
            If KP3.Podigni(KPod3, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod3 & "  " & KP3.Ime).Trim & vbCrLf
        End If
        If KPod4 <> "" Then
            Dim KP4 As New BazaKDrugo4
            If KP4.Podigni(KPod4, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod4 & "  " & KP4.Ime).Trim & vbCrLf
        End If
        If KPod5 <> "" Then
            Dim KP5 As New BazaKDrugo5
            If KP5.Podigni(KPod5, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod5 & "  " & KP5.Ime).Trim & vbCrLf
        End If
        If KPod6 <> "" Then
            Dim KP6 As New BazaKDrugo6
            If KP6.Podigni(KPod6, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod6 & "  " & KP6.Ime).Trim & vbCrLf
        End If
        If KPod7 <> "" Then
            Dim KP7 As New BazaKDrugo7
            If KP7.Podigni(KPod7, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & (KPod7 & "  " & KP7.Ime).Trim & vbCrLf
        End If
        ' CommandTimeout comes from TekOpc.TimeOutOgromen. SporNarIsporPoPat uses this timeout for
        ' its main command, while its subreport and EvidRedovnNaracki use TimeOutGolem.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = storedProcedure
            ' VB's IIf evaluates both branches before choosing, so Konv.ObjVoInt runs even when
            ' the filter is empty and only the DBNull result is used. The same holds for every IIf
            ' parameter in this file.
            .Parameters.Add(New SqlParameter("@Sifra_OE", CObj(IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd)))))
            .Parameters.Add(New SqlParameter("@Koi_OE", CObj(IIf(KoiOE = "", DBNull.Value, KoiOE))))
            ' The dates use an explicit If rather than IIf, so Convert.ToDateTime runs only on
            ' non-empty text. Unparsable text throws before any report object exists.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            End If
            If DAtDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_do", Convert.ToDateTime(DAtDo)))
            End If
            .Parameters.Add(New SqlParameter("@GrPat", CObj(IIf(GrPat = "", DBNull.Value, GrPat))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", CObj(IIf(Kup = "", DBNull.Value, Kup))))
            .Parameters.Add(New SqlParameter("@KPod1", CObj(IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1)))))
            .Parameters.Add(New SqlParameter("@KPod2", CObj(IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2)))))
            .Parameters.Add(New SqlParameter("@KPod3", CObj(IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3)))))
            .Parameters.Add(New SqlParameter("@KPod4", CObj(IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4)))))
            .Parameters.Add(New SqlParameter("@KPod5", CObj(IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5)))))
            .Parameters.Add(New SqlParameter("@KPod6", CObj(IIf(KPod6 = "", DBNull.Value, Konv.ObjVoInt(KPod6)))))
            .Parameters.Add(New SqlParameter("@KPod7", CObj(IIf(KPod7 = "", DBNull.Value, Konv.ObjVoInt(KPod7)))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", CObj(IIf(Art = "", DBNull.Value, Art))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", CObj(IIf(ArtDo = "", DBNull.Value, ArtDo))))
        End With
        ' Trim removes the trailing vbCrLf left by the last appended line in both strings.
        dt = New IzvPreglKomerc(rapName, storedProcedure, hdr, frm.Trim, goPom.Trim)
        dt.Text = hdr
        dt.OutPutNa = EkranPrinter
        dt.Orientacija = orient
        dt.PostTekRep(cmd)
        dt.Startuvaj()
        ' Any other output code gets no Show call here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then dt.Show()

    End Sub


    Public Shared Sub SporNarIsporPoPat(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal SifPat As String, ByVal GrPat As String, ByVal TipNar As String)
        Dim storedProcedure As String
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim rapName As String
        Dim dt As IzvPreglKomerc
        Dim hdr, frm, goPom As String
        Dim gErr As Greski
        rapName = "crSporNarIsporPoPat"
        storedProcedure = "sp_Naracano_Isporacano_Detalno"
        hdr = "SPOREDBA NARA^ANO-ISPORA^ANO PO KOMERCIJALISTI"
        frm = ""
        goPom = ""
        ' The date range appears in the caption only when DatOd is set, and DatDo is formatted
        ' alongside it without its own check.
        If DatOd <> "" Then
            frm = "od " & CStr(Konv.ObjVoDate(DatOd)) & " do " & CStr(Konv.ObjVoDate(DatDo))
        End If
        ' When TipNar is found, its name goes on a new line after the dates. If no date line
        ' exists, the leading vbCrLf is removed by the later Trim.
        If TipNar <> "" Then
            Dim pnr As New BazaTipNar
            If pnr.Podigni(TipNar, PodigniOpcii.Postoecki, gErr) = True Then
                frm = frm & vbCrLf & TipNar & " " & pnr.ImeNar
            End If
        End If
        ' Only this test trims GrPat, so a value of only spaces skips the lookup. The untrimmed
        ' test in the parameters below still sends that value as @KoiPat.
        If GrPat.Trim <> "" Then
            Dim KP6 As New BazaGrPat
            If KP6.Podigni(GrPat, PodigniOpcii.Postoecki, gErr) = True Then goPom = goPom & vbCrLf & GrPat & " " & KP6.ImeGrPat
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = storedProcedure
            .Parameters.Add(New SqlParameter("@Sifra_Pat", CObj(IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat)))))
            .Parameters.Add(New SqlParameter("@KoiPat", CObj(IIf(GrPat = "", DBNull.Value, GrPat))))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Od", CObj(IIf(DatOd = "", DBNull.Value, Convert.ToDateTime(DatOd)))))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Do", CObj(IIf(DatDo = "", DBNull.Value, Convert.ToDateTime(DatDo)))))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", CObj(IIf(TipNar = "", DBNull.Value, TipNar))))
            ' "K" selects the main-report variant of the procedure output; the subreport command
            ' below passes "A".
            .Parameters.Add(New SqlParameter("@PoKomintArt", "K"))
        End With
        ' No Orientacija is set here, unlike the other two launchers.
        dt = New IzvPreglKomerc(rapName, storedProcedure, hdr, frm.Trim, goPom.Trim)
        dt.Text = hdr
        dt.OutPutNa = EkranPrinter
        dt.PostTekRep(cmd)

        ' This command must mirror the main command's filter parameters, so a filter added above
        ' needs adding here too. It uses the shorter TimeOutGolem.
        Dim cmdSub As New System.Data.SqlClient.SqlCommand
        With cmdSub
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_Naracano_Isporacano_Detalno"
            .Parameters.Add(New SqlParameter("@Sifra_Pat", CObj(IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat)))))
            .Parameters.Add(New SqlParameter("@KoiPat", CObj(IIf(GrPat = "", DBNull.Value, GrPat))))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Od", CObj(IIf(DatOd = "", DBNull.Value, Convert.ToDateTime(DatOd)))))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Do", CObj(IIf(DatDo = "", DBNull.Value, Convert.ToDateTime(DatDo)))))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", CObj(IIf(TipNar = "", DBNull.Value, TipNar))))
            .Parameters.Add(New SqlParameter("@PoKomintArt", "A"))
            ' The subreport is registered under the name "sp_Naracano_Isporacano_Detalno1" with
            ' its own command, before Startuvaj runs.
            dt.PostSubReport(cmdSub, "sp_Naracano_Isporacano_Detalno1")
        End With

        dt.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then dt.Show()
    End Sub

    ''' <summary>
    ''' Unlike the others, this launcher puts the date range into hdr itself, on a second line. frm
    ''' holds one filter name, and goPom stays empty.
    ''' </summary>
    Public Shared Sub EvidRedovnNaracki(ByVal EkranPrinter As String, ByVal Pat As String, ByVal GrPat As String, ByVal DatOd As String, ByVal DatDo As String)
        Dim storedProcedure As String
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim rapName As String
        Dim dt As IzvPreglKomerc
        Dim hdr, frm As String
        Dim gErr As Greski
        rapName = "crEvidRedovnNarac"
        storedProcedure = "sp_Komercijalisti_Naracki_Redovnost"
        ' Konv.ObjVoDate is called on both dates here regardless of whether they are empty, since
        ' the header is built unconditionally.
        hdr = "REDOVNOST I VR[EWE NA NARA^KI NA KOMERCIJALISTI" & vbCrLf & "od " & CStr(Konv.ObjVoDate(DatOd)) & " do " & CStr(Konv.ObjVoDate(DatDo))
        frm = ""
        Dim goPom As String = ""
        If Pat <> "" Then
            Dim kppat As New BazaPatnici
            If kppat.Podigni(Pat, PodigniOpcii.Postoecki, gErr) = True Then frm = Pat & " " & kppat.Ime
        End If
        ' This assignment overwrites frm rather than appending, so when both Pat and GrPat are
        ' found, only the group line remains.
        If GrPat <> "" Then
            Dim KP6 As New BazaGrPat
            If KP6.Podigni(GrPat, PodigniOpcii.Postoecki, gErr) = True Then frm = GrPat & " " & KP6.ImeGrPat
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = storedProcedure
            ' Both @Sifra_PAt and @KoiPat are sent when both filters are given; the overwrite
            ' above affects only the caption.
            .Parameters.Add(New SqlParameter("@Sifra_PAt", CObj(IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat)))))
            .Parameters.Add(New SqlParameter("@KoiPat", CObj(IIf(GrPat = "", DBNull.Value, GrPat))))
            ' Dates are converted with Konv.ObjVoDate here, not Convert.ToDateTime as in the other
            ' two launchers.
            .Parameters.Add(New SqlParameter("@Datum_Od", CObj(IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd)))))
            .Parameters.Add(New SqlParameter("@Datum_Do", CObj(IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo)))))
        End With
        dt = New IzvPreglKomerc(rapName, storedProcedure, hdr, frm.Trim, goPom.Trim)
        dt.Text = hdr
        dt.OutPutNa = EkranPrinter
        ' Landscape orientation is set before PostTekRep. FixSirKolExcel is set after it, but both
        ' come before Startuvaj.
        dt.Orientacija = "L"
        dt.PostTekRep(cmd)
        dt.FixSirKolExcel = 2000
        dt.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then dt.Show()
    End Sub


End Class
