' Three shared report launchers share one pattern. Each one looks up the names behind the filter
' codes to build header text. It then fills a stored procedure command on the shared connection
' cn, using a timeout taken from TekOpc. It hands the header text and the command to a report
' form. The calls on the form run in a fixed order: construct it, set Text and OutPutNa, pass the
' command through PostTekRep, call Startuvaj, and finally call Show, but only when the output
' target is "E" or "G".
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class IzvMater
    ''' <summary>
    ''' Header text is split in two: Kom holds the date range and org unit, and Kom2 holds the
    ''' document type and currency. Each optional filter is added as a parameter only when it is
    ''' set. Otherwise the parameter is left out of the call entirely.
    ''' </summary>
    Public Shared Sub GrProdRazlC(ByVal EkranPrinter As String, ByVal Orged As String, ByVal DaliSiteDat As Boolean, ByVal DatOd As Date, ByVal Datdo As Date, ByVal TipDokProd As String, ByVal PrikNegStavki As Boolean, ByVal GrpBy As String, ByVal Val As String)
        ' NeStrikaj is fixed at True, so the later comparison sends @prikNegStavk = "D" only when
        ' PrikNegStavki is True. When PrikNegStavki is False, the parameter is omitted.
        Dim NeStrikaj As Boolean = True
        Dim cmd, cmd2 As New SqlCommand
        Dim IzvPreglMater As IzvPreglMater
        Dim Kom As String
        Dim Greska As Greski
        Dim NazivRep As String = "crNemaTakov"
        Dim strSQL As String = "sp_prod_grupiran_klienti_kombiniran"
        Dim NaslovRep As String
        Dim Kom2 As String
        Greska = Nothing
        NaslovRep = "GRUPNA PRODA@BA SO RAZLIKI VO CENI I BROJ NA SMETKI"
        Kom = ""
        Kom2 = ""
        ' The range is written in "dd.MM.yyyy do dd.MM.yyyy" form. When DaliSiteDat is True, Kom
        ' stays empty here.
        If DaliSiteDat = False Then
            Kom = Format(DatOd, "dd.MM.yyyy") & " do " & Format(Datdo, "dd.MM.yyyy")
        End If
        If Orged <> "" Then
            Dim oe As New BazaOrgEd
            ' If the lookup fails, the header simply lacks the org unit line. Greska is reused by
            ' every lookup and is not inspected afterwards.
            If oe.Podigni(Orged, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & Orged & " " & oe.ImeOE
            End If
        End If
        If TipDokProd <> "" Then
            Kom2 = "Tip dok.prod.: " & TipDokProd
        End If
        If Val <> "" Then
            Dim oV As New BazaValuti
            If oV.Podigni(Val, PodigniOpcii.Postoecki, Greska) Then
                Kom2 = Kom2 & vbNewLine & Val & " " & oV.ImeVal
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = strSQL
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@GroupBy", GrpBy))
            ' The parameter gets the code converted by Konv.ObjVoInt, while the header shows the
            ' raw text.
            If Orged <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(Orged)))
            If DaliSiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(Datdo)))
            End If
            If TipDokProd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDok", TipDokProd))
            If PrikNegStavki = NeStrikaj Then .Parameters.Add(New SqlClient.SqlParameter("@prikNegStavk", "D"))
            If Val <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Valuta", Val))
        End With
        ' Trim removes the leading vbNewLine left when an earlier part is empty. For example, with
        ' DaliSiteDat True and org unit 5, Kom is vbNewLine & "5 Name", and Trim turns it into "5
        ' Name".
        IzvPreglMater = New IzvPreglMater(NazivRep, strSQL, NaslovRep, Kom.Trim, Kom2.Trim)
        IzvPreglMater.Text = NaslovRep
        IzvPreglMater.OutPutNa = EkranPrinter
        ' The extra parentheses pass a copy of the reference, so PostTekRep cannot replace the
        ' caller's cmd variable even if its parameter is ByRef.
        IzvPreglMater.PostTekRep((cmd))
        IzvPreglMater.Startuvaj()
        ' For any other EkranPrinter value, only Startuvaj runs and the form is never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPreglMater.Show()
    End Sub

    ''' <summary>
    ''' Unlike GrProdRazlC, every parameter is always sent, with DBNull.Value standing in for an
    ''' empty filter. The procedure therefore always receives the full parameter list.
    ''' </summary>
    Public Shared Sub IzvZaAmbalaza(ByVal EkranPrinter As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date, ByVal OrgEd As String, ByVal KoiOE As String, ByVal Amb_Od As String, ByVal Amb_Do As String, ByVal Art_Od As String, ByVal Art_Do As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal KDrugo2 As String)
        Dim cmd As New SqlCommand
        Dim IzvPreglKomerc As IzvPreglKomerc
        Dim Kom As String
        Dim Kom2 As String
        Dim Greska As Greski
        Dim NazivRep As String = "crIzvZaAmbalaza"
        Dim strSQL As String = "sp_IzvZaAmbalaza"
        Dim Naslov As String
        Greska = Nothing
        Naslov = "IZVE[TAJ ZA SOSTOJBA NA AMBALA@A"
        Kom = ""
        Kom2 = ""
        ' Kom2 begins with vbNewLine because it is built from an empty string. That newline is
        ' removed by the Trim when the form is constructed.
        Kom2 = Kom2 & vbNewLine & "Datum na prv popis: " & Datum_Od.ToString("dd.MM.yyyy")
        Kom2 = Kom2 & vbNewLine & "Datum na vtor popis: " & Datum_Do.ToString("dd.MM.yyyy")
        ' The header checks trim the codes, but the parameter checks compare the untrimmed text. A
        ' code made only of spaces therefore adds no header line, yet it is still sent as a value.
        If OrgEd.Trim <> "" Then
            Dim oe As New BazaOrgEd
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & "Za org.ed. " & OrgEd & " " & oe.ImeOE
            End If
        End If
        If KoiOE.Trim <> "" Then
            Dim oe As New BazaGrOrg
            If oe.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & "Za grupa org.ed: " & KoiOE & " " & oe.ImeGrOrg
            End If
        End If
        If Amb_Od.Trim <> "" Then
            Dim amb1 As New BazaAmbal
            If amb1.Podigni(Amb_Od, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & "Ambala`a: " & Amb_Od & " " & amb1.ImeAmb
            End If
        End If
        If Amb_Do.Trim <> "" Then
            ' The range end goes onto the same line as the start, and only when it differs from
            ' the start. With Amb_Od "10" and Amb_Do "20", the line reads "Ambala`a: 10 Name - 20
            ' Name". With equal codes, only the start appears. If Amb_Od is empty, " - 20 Name" is
            ' appended to whatever line came last.
            If Amb_Od <> Amb_Do Then
                Dim amb As New BazaAmbal
                If amb.Podigni(Amb_Do, PodigniOpcii.Postoecki, Greska) Then
                    Kom = Kom & " - " & Amb_Do & " " & amb.ImeAmb
                End If
            End If
        End If
        If Art_Od.Trim <> "" Then
            Dim art1 As New BazaArtikl
            If art1.Podigni(Art_Od, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & "Artikl: " & Art_Od & " " & art1.ImeArt
            End If
        End If
        If Art_Do.Trim <> "" Then
            If Art_Od <> Art_Do Then
                Dim art As New BazaArtikl
                If art.Podigni(Art_Do, PodigniOpcii.Postoecki, Greska) Then
                    Kom = Kom & " - " & Art_Do & " " & art.ImeArt
                End If
            End If
        End If
        If Drugo4.Trim <> "" Then
            Dim PodX As New BazaDrugoX
            ' KoeDrugo is set before Podigni, and the same class serves both the "4" and "5"
            ' lookups. Only the KoeDrugo value differs between the two uses.
            PodX.KoeDrugo = "4"
            If PodX.Podigni(Drugo4, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & "Za podel.art.4: " & Drugo4 & " " & PodX.Ime
            End If
        End If
        If Drugo5.Trim <> "" Then
            Dim PodX As New BazaDrugoX
            PodX.KoeDrugo = "5"
            If PodX.Podigni(Drugo5, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & vbNewLine & "Za podel.art.5: " & Drugo5 & " " & PodX.Ime
            End If
        End If
        With cmd
            .Connection = cn
            ' This report uses TimeOutGolem, whereas GrProdRazlC uses TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strSQL
            ' The dates are sent as Date values directly, without passing through Konv.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum_Do))
            If OrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            End If
            If KoiOE <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            End If
            If Amb_Od <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb_Od", Amb_Od))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb_Od", DBNull.Value))
            End If
            If Amb_Do <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb_Do", Amb_Do))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb_Do", DBNull.Value))
            End If
            If Art_Od <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", Art_Od))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If
            If Art_Do <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", Art_Do))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If
            If Drugo4 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Drugo4))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            End If
            If Drugo5 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Drugo5))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            End If
            ' KDrugo2 only reaches the procedure; it adds nothing to the header.
            If KDrugo2 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", KDrugo2))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", DBNull.Value))
            End If
        End With
        IzvPreglKomerc = New IzvPreglKomerc(NazivRep, strSQL, Naslov, Kom.Trim, Kom2.Trim)
        IzvPreglKomerc.Text = Naslov
        IzvPreglKomerc.OutPutNa = EkranPrinter
        IzvPreglKomerc.PostTekRep((cmd))
        IzvPreglKomerc.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPreglKomerc.Show()
    End Sub

    ''' <summary>
    ''' Sifra_Oe_Spor is required. When it is empty, a message keyed "VnOrgEdZaSpor" is shown, and
    ''' the method exits before any command or form is created. Kom2 serves as both the title and
    ''' the form text, Kom holds the order description, and Kom3 holds the comparison org unit.
    ''' </summary>
    Public Shared Sub SporedbaCeniOdNaracLanvenex(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, ByVal Sifra_Nar As String, ByVal Broj_Nar As String, ByVal Sifra_Oe_Spor As String)
        Dim cmd As New SqlCommand
        Dim IzvPreglMater As IzvPreglMater
        Dim Kom As String
        Dim Kom2 As String, Kom3 As String
        Dim Greska As Greski
        Dim NazivRep As String = "crSporCeniNaracLanvenex"
        Dim strSQL As String = "sp_SporedbaCeniOdNaracSoLanvenex"
        Kom2 = ""
        Kom = ""
        Kom3 = ""
        Kom2 = "SPOREDBA NA CENI OD NARACKA SO AKTUELNI CENI"
        If Sifra_Oe_Spor = "" Then
            Call Msg.Por("VnOrgEdZaSpor")
            Exit Sub
        End If
        ' Each Kom line ends with vbNewLine. Unlike the other two reports, these header strings
        ' are passed to the form without Trim.
        If Sifra_Oe <> "" Then
            Dim Oe As New BazaOrgEd
            If Oe.Podigni(Sifra_Oe, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & Sifra_Oe & " " & Oe.ImeOE & vbNewLine
            End If
        End If
        If Sifra_Nar <> "" Then
            Dim Nar As New BazaTipNar
            If Nar.Podigni(Sifra_Nar, PodigniOpcii.Postoecki, Greska) Then
                Kom = Kom & Sifra_Nar & " " & Nar.ImeNar & vbNewLine
            End If
        End If
        If Broj_Nar <> "" Then
            ' Broj_Nar is appended with a leading space after any newline left by the earlier
            ' lookups.
            Kom = Kom & " Broj.Nar " & Broj_Nar
        End If
        ' This check always passes here, because the empty case has already exited.
        If Sifra_Oe_Spor <> "" Then
            Dim Oe As New BazaOrgEd
            If Oe.Podigni(Sifra_Oe_Spor, PodigniOpcii.Postoecki, Greska) Then
                Kom3 = Kom3 & "Org.Edinica za poredba: " & Sifra_Oe_Spor & " " & Oe.ImeOE & vbNewLine
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = strSQL
            .Parameters.Clear()
            ' IIf evaluates both branches, so Konv.ObjVoInt is called even for an empty code, and
            ' its result is then discarded. IIf returns Object, which Option Strict Off accepts as
            ' the parameter value.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", IIf(Sifra_Nar = "", DBNull.Value, Konv.ObjVoInt(Sifra_Nar))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", IIf(Broj_Nar = "", DBNull.Value, Konv.ObjVoInt(Broj_Nar))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_Za_Spor", IIf(Sifra_Oe_Spor = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe_Spor))))
        End With
        IzvPreglMater = New IzvPreglMater(NazivRep, strSQL, Kom2, Kom, Kom3)
        IzvPreglMater.Text = Kom2
        IzvPreglMater.OutPutNa = EkranPrinter
        ' Orientacija is set to "P" only in this report; the other two leave the form's own
        ' setting.
        IzvPreglMater.Orientacija = "P"
        IzvPreglMater.PostTekRep((cmd))
        IzvPreglMater.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPreglMater.Show()
    End Sub
End Class
