' Builds and launches the sales and collection by customer report. Filter strings become header
' text and parameters of a stored-procedure command, and both go to an IzvPreglKomerc form.
' DajKoment and PolniKoment fill the shared Koment and sInfo, from which ss and sii are read.
' Record lookups then add description lines to podatok3 and podatok4. The command is built on the
' shared connection cn and handed to the form with the descriptions, ordering letter and month
' count, and Startuvaj runs last.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class IzvKomerc

    ''' <summary>
    ''' Most filters use an empty string to mean "no filter" and are sent as DBNull.Value.
    ''' PoKojDatum and IstTek are the exceptions and are always sent as given.
    ''' </summary>
    Public Shared Sub ProdNaplPoKomint(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal KoiGradovi As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
    ByVal SifTip As String, ByVal TipKup As String, ByVal PoKojDatum As String, ByVal Regioni As String, ByVal Pat As String, ByVal Podr As PodreduvanjeKomerc, ByVal TipDokProd As String, ByVal Kolku As String, ByVal IstTek As String, ByVal GrKup As String, ByVal GrArt As String)

        Dim cm As New SqlCommand
        Dim DefiniraniProcedureDataSet1, KoiProcedure As String
        KoiProcedure = "crProdNaplKomint"
        ' This name is both the command's CommandText and the second argument to the form
        ' constructor. KoiProcedure goes only to the constructor.
        DefiniraniProcedureDataSet1 = "sp_DenoviNaNaplata"
        Dim sTitl As String = "PRODA@BA I NAPLATA PO KOMINTENTI"
        Dim ss As String = ""
        Dim sii As String = ""
        Dim podatok3 As String = ""
        Dim podatok4 As String = ""
        Dim podatok5 As String = ""
        Dim podatok6 As String = ""
        ' Podr becomes "A" for PoIme and "V" for PoVrednost, and any other value keeps "S". The
        ' letter is sent as @Podred and also passed to PNKomint.
        Dim Podr1 = "S" 'Sumiraj

        Dim izvGOd As Integer = 2003
        Dim izvGDo As Integer = 2003
        Dim izvMOd As Integer = 1
        Dim izvMDo As Integer = 1
        Dim izvDOd As Integer = 1
        Dim izvDDo As Integer = 1
        Dim iBrMOd As Integer = 31
        Dim iBrMDo As Integer = 31
        Dim lKolProcB As Double = 0
        Dim DeltaCen As Integer = 0
        ' Inclusive month count. DateDiff counts month boundaries, so 15 Jan to 3 Mar gives 2,
        ' plus 1 makes 3. It stays 0 when there is no start date or no end date.
        If DatOd <> "" AndAlso DatDo <> "" Then DeltaCen = Konv.ObjVoInt(DateDiff(DateInterval.Month, Convert.ToDateTime(DatOd), Convert.ToDateTime(DatDo))) + 1

        If Podr = PodreduvanjeKomerc.PoIme Then
            Podr1 = "A"
        ElseIf Podr = PodreduvanjeKomerc.PoVrednost Then
            Podr1 = "V"
        End If

        ' ss and sii are read from sInfo only after this call and PolniKoment, so they hold
        ' whatever those two calls leave there.
        DajKoment(SifOrgEd, KoiOE, "", DatOd, DatDo, "", "", KupOd, KupDo, "", "", "", TipKup, "", Pod1, Pod2, _
            "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)

        ss = sInfo(0)
        sii = sInfo(1)

        'rDrug3 
        Dim greska As Greski 'nema potrebe se plni greska kaj Podigni
        ' Each lookup adds its line only when Podigni returns True. A code that is not found
        ' leaves its line out, and this method raises no error for it.
        If Pod3 <> "" Then
            Dim rDrug3 As New BazaKDrugo3
            If rDrug3.Podigni(Pod3, PodigniOpcii.Postoecki, greska) Then podatok3 = Pod3 & " " & rDrug3.Ime & vbNewLine
        End If
        'rDrug4 
        If Pod4 <> "" Then
            Dim rDrug4 As New BazaKDrugo4
            If rDrug4.Podigni(Pod4, PodigniOpcii.Postoecki, greska) Then podatok3 = podatok3 & Pod4 & " " & rDrug4.Ime & vbNewLine
        End If
        'rDrug5 
        If Pod5 <> "" Then
            Dim rDrug5 As New BazaKDrugo5
            ' Unlike the Pod3 and Pod4 lines, Pod5's line has no trailing newline. The Pat line
            ' therefore starts with one.
            If rDrug5.Podigni(Pod5, PodigniOpcii.Postoecki, greska) Then podatok3 = podatok3 & Pod5 & " " & rDrug5.Ime
        End If
        If Pat <> "" Then
            Dim rPat As New BazaPatnici
            If rPat.Podigni(Pat, PodigniOpcii.Postoecki, greska) Then podatok3 = podatok3 & vbNewLine & Pat & " " & rPat.Ime & "(" & IstTek & ")" 'IstTek
        End If
        'Gradovi
        If KoiGradovi <> "" Then podatok4 = "Gradovi: " & KoiGradovi & vbNewLine
        'Regioni
        If Regioni <> "" Then podatok4 += "Regioni: " & Regioni & vbNewLine
        'TipDokProd
        If TipDokProd <> "" Then podatok4 += "Tip dok. proda`ba: " & TipDokProd & vbNewLine
        'PoKojDatum
        If PoKojDatum = "V" Then podatok4 += "Po datum na vnes"
        'rDrug2
        If Pod2 <> "" Then
            Dim rDrug2 As New BazaKDrugo2
            ' Pod2's description goes into Koment(4), not podatok3, and this write happens after
            ' PolniKoment has run.
            If rDrug2.Podigni(Pod2, PodigniOpcii.Postoecki, greska) Then Koment(4) = Pod2 & " " & rDrug2.Ime
        End If
        'GrKup
        If GrKup <> "" Then podatok3 += vbNewLine & "Grupi na Komintenti-Objekti: " & GrKup
        'GrArt
        If GrArt <> "" Then podatok3 += vbNewLine & "Grupi na Artikli: " & GrArt

        With cm
            .Connection = cn
            ' The command runs on the shared connection cn, with the timeout that
            ' TekOpc.TimeOutGolem returns.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = DefiniraniProcedureDataSet1
            'vlezna
            If SifOrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            If KoiOE = "" Then .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))

            ' Convert.ToDateTime throws on text it cannot parse. DatOd and DatDo were already
            ' converted the same way for DeltaCen.
            If DatOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))

            ' No empty check here, so an empty PoKojDatum is sent as an empty string rather than
            ' DBNull. Only "V" also changes the header text.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))

            If TipKup = "" Then .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            If KupOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            If KupDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))

            If KoiGradovi = "" Then .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))

            If Regioni = "" Then .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))

            If Pod1 = "" Then .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            If Pod2 = "" Then .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            If Pod3 = "" Then .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            If Pod4 = "" Then .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            If Pod5 = "" Then .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))

            If SifTip = "" Then .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            If Pat = "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            If Kolku = "" Then .Parameters.Add(New SqlParameter("@Kolku", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kolku", Konv.ObjVoInt(Kolku)))

            If TipDokProd <> "" Then .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd)) Else .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            ' Podr1 starts as "S" and is only ever replaced by "A" or "V", so the DBNull branch is
            ' never taken.
            If Podr1 = "" Then .Parameters.Add(New SqlParameter("@Podred", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Podred", Podr1))

            .Parameters.Add(New SqlParameter("@KomercKako", IstTek))

            If GrKup = "" Then .Parameters.Add(New SqlParameter("@GrKup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            If GrArt = "" Then .Parameters.Add(New SqlParameter("@GrArt", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@GrArt", GrArt))
        End With

        ' The form gets both procedure names, the title and the two sInfo strings. The command
        ' itself is passed in separately below.
        Dim frmPRk As IzvPreglKomerc = New IzvPreglKomerc(KoiProcedure, DefiniraniProcedureDataSet1, sTitl, ss, sii)

        frmPRk.Text = sTitl
        frmPRk.OutPutNa = EkranPrinter

        ' The command, the trimmed description blocks, the ordering letter and the month count are
        ' all handed over before Startuvaj is called.
        frmPRk.PostTekRep(cm)
        frmPRk.Opis3456(podatok3.Trim, podatok4.Trim, podatok5.Trim, podatok6.Trim)
        frmPRk.PNKomint(Podr1, DeltaCen)
        frmPRk.Startuvaj()
        ' Startuvaj runs for every EkranPrinter value, but the form is shown only for "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmPRk.Show()
    End Sub


End Class
