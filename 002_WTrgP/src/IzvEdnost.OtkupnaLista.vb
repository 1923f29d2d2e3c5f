' Builds and launches a set of stored-procedure reports. Each shared method turns its filter
' arguments into a title, subtitle and footer text, fills a new SqlCommand with the procedure name
' and parameters, and hands both to a new IzvPreglEdnost or IzvPreglOpst window. Every method
' follows the same order: set Text and OutPutNa, pass the command through PostTekRep, call
' Startuvaj, and only then Show or ShowDialog the window for certain output codes. Where BazaOrgEd
' or BazaKomint lookups are used, the unit or partner name is added to the subtitle only when
' Podigni returns True. Empty filter strings are mostly sent as DBNull or left out of the
' parameter list.
Partial Public Class IzvEdnost

    Public Shared Sub OtkupnaLista(ByVal EkranPrinter As String, ByVal Sifra_OE As String, ByVal Sifra_Dok As String, _
            ByVal Datum_Dok_Od As Date, ByVal Datum_Dok_Do As Date, ByVal SiteDatumi As Boolean, _
            ByVal Sifra_Kup As String, ByVal wIsplatna As Boolean, ByVal BrojLista As String, ByVal Markirani As String, _
            ByVal BrOtkLista As String)

        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglEdnost
        Dim strPodnaslov As String
        Dim strNaslovDole As String
        Dim vkBazaKomint As BazaKomint
        Dim vkBazaOrgEd As BazaOrgEd
        Dim strNaslov As String
        Dim Greski As Greski, strImeProc As String

        Const CrTakva = "crNemaTakov"
        strImeProc = "sp_OtkupnaLista"
        strNaslov = "OTKUPNA"
        If wIsplatna Then
            strImeProc = "sp_OtkupnaLista_Isplatna"
            strNaslov = "ISPLATNA"
        End If
        strNaslov = strNaslov & " LISTA br. "
        ' Codes are appended with no separator between them. Sifra_OE "5" with BrojLista "12"
        ' gives "OTKUPNA LISTA br. 512  ". A non-empty BrOtkLista adds two spaces before it and
        ' three after it.
        If Sifra_OE <> "" Then strNaslov = strNaslov & Sifra_OE
        If BrojLista <> "" Then strNaslov = strNaslov & BrojLista & "  "
        If BrOtkLista <> "" Then strNaslov = strNaslov & "  " & BrOtkLista & "   "
        ' Only the start date goes into the title. Its year is cut to two digits by Substring(2,
        ' 2), so 2004 gives "04", and the month and day follow after going through
        ' TekProm.SrediSifra with length 2.
        If Not SiteDatumi Then
            strNaslov = strNaslov + "  " + _
                  Datum_Dok_Od.Year.ToString.Substring(2, 2) + TekProm.SrediSifra(Datum_Dok_Od.Month.ToString, 2) + _
                  TekProm.SrediSifra(Datum_Dok_Od.Day.ToString, 2)
        End If
        '26.10.2004--- a ova sporedi ja ovde za da pojde prvo
        strPodnaslov = "" : strNaslovDole = ""
        ' The subtitle is reset first so that the unit line, when Podigni finds the unit, comes
        ' before the date and partner lines. Each of these lines ends in vbNewLine.
        vkBazaOrgEd = New BazaOrgEd
        If vkBazaOrgEd.Podigni(Sifra_OE, PodigniOpcii.Postoecki, Greski) Then
            strPodnaslov = "PUNKT: " & Sifra_OE & " " & vkBazaOrgEd.ImeOE & vbNewLine
        End If
        ' SiteDatumi adds no date line. A single-day range prints one date; otherwise the line
        ' prints the start date, then " do:", then the end date.
        If SiteDatumi Then
        ElseIf Datum_Dok_Od = Datum_Dok_Do Then
            strPodnaslov = strPodnaslov & "DATUM: " & Datum_Dok_Od.ToShortDateString & vbNewLine
        Else
            strPodnaslov = strPodnaslov & "DATUM: " & Datum_Dok_Od.ToShortDateString & _
                    " do:" & Datum_Dok_Do.ToShortDateString & vbNewLine
        End If
        vkBazaKomint = New BazaKomint
        If vkBazaKomint.Podigni(Sifra_Kup, PodigniOpcii.Postoecki, Greski) Then
            strPodnaslov = strPodnaslov & "KOMINTENT: " & Sifra_Kup & " " & vkBazaKomint.ImeKup & vbNewLine
        End If

        ' The command is only configured here, not executed; it reaches the report through
        ' PostTekRep.
        With cm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = strImeProc

            ' IIf turns an empty code into DBNull.Value, so the procedure receives SQL NULL for
            ' that filter instead of an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
            'a ova vo prodol
            If SiteDatumi Then
                ' With SiteDatumi the date parameters are still sent, but as DBNull. CRR_Report
                ' and CFR_Report instead leave them out entirely.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Datum_Dok_Od))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Datum_Dok_Do))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojLista", IIf(BrojLista = "", DBNull.Value, BrojLista)))
            ' BrOtkLista is sent under the parameter name @Ispratnica.
            .Parameters.Add(New SqlClient.SqlParameter("@Ispratnica", IIf(BrOtkLista = "", DBNull.Value, BrOtkLista)))
            If wIsplatna Then
                ' Only the Isplatna procedure receives @SamoMark; sp_OtkupnaLista is called
                ' without it.
                .Parameters.Add(New SqlClient.SqlParameter("@SamoMark", IIf(Markirani = "", DBNull.Value, Markirani)))
            End If

        End With
        ' The constructor receives the title, subtitle and footer strings, and Text is set to the
        ' same title.
        vIzvestaj = New IzvPreglEdnost(CrTakva, strImeProc, strNaslov, strPodnaslov, strNaslovDole)
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        ' PostTekRep receives the command before Startuvaj is called, the same order every method
        ' in this class uses.
        vIzvestaj.PostTekRep(cm)
        vIzvestaj.Startuvaj()

        ' The window is shown only for output codes "E" and "G". For any other code Startuvaj
        ' still runs, but Show is not called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If

    End Sub
    ''' <summary>
    ''' Runs sp_Otkup_SpecPoArt with a fixed title. Unlike OtkupnaLista there is no all-dates flag,
    ''' so both dates are always sent and always printed in the subtitle.
    ''' </summary>
    Public Shared Sub SpecifArt_OtkupnaLista(ByVal EkranPrinter As String, ByVal Sifra_OE As String, ByVal Sifra_Dok As String, _
            ByVal Datum_Dok_Od As Date, ByVal Datum_Dok_Do As Date, _
            ByVal Sifra_Kup As String, ByVal PrikPo As String)

        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglEdnost
        Dim strPodnaslov As String
        Dim strNaslovDole As String
        Dim vkBazaKomint As BazaKomint
        Dim vkBazaOrgEd As BazaOrgEd
        Dim strNaslov As String
        Dim Greski As Greski, strImeProc As String


        Const CrTakva = "crNemaTakov"
        strImeProc = "sp_Otkup_SpecPoArt"
        strNaslov = "SPECIFIKACIJA NA OTKUP PO ARTIKLI"

        strPodnaslov = "" : strNaslovDole = ""
        vkBazaOrgEd = New BazaOrgEd
        If vkBazaOrgEd.Podigni(Sifra_OE, PodigniOpcii.Postoecki, Greski) Then
            strPodnaslov = "PUNKT: " & Sifra_OE & " " & vkBazaOrgEd.ImeOE & vbNewLine
        End If

        If Datum_Dok_Od = Datum_Dok_Do Then
            strPodnaslov = strPodnaslov & "DATUM: " & Datum_Dok_Od.ToShortDateString & vbNewLine
        Else
            strPodnaslov = strPodnaslov & "DATUM: " & Datum_Dok_Od.ToShortDateString & _
                    " do:" & Datum_Dok_Do.ToShortDateString & vbNewLine
        End If
        vkBazaKomint = New BazaKomint
        If vkBazaKomint.Podigni(Sifra_Kup, PodigniOpcii.Postoecki, Greski) Then
            ' ImeKup is trimmed here, whereas OtkupnaLista appends it untrimmed.
            strPodnaslov = strPodnaslov & "KOMINTENT: " & Sifra_Kup & " " & vkBazaKomint.ImeKup.Trim & vbNewLine
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = strImeProc

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Datum_Dok_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Datum_Dok_Do))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
            ' PrikPo is sent as given, even when empty, and the same value selects the Startuvaj
            ' argument below.
            .Parameters.Add(New SqlClient.SqlParameter("@PrikPo", PrikPo))
        End With

        vIzvestaj = New IzvPreglEdnost(CrTakva, strImeProc, strNaslov, strPodnaslov, strNaslovDole)
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        vIzvestaj.PostTekRep(cm)
        ' PrikPo "C" passes "ceni" to Startuvaj and "D" passes "denovi". Any other value,
        ' including empty, uses the call with no argument.
        If PrikPo = "C" Then
            vIzvestaj.Startuvaj("ceni")
        ElseIf PrikPo = "D" Then
            vIzvestaj.Startuvaj("denovi")
        Else
            vIzvestaj.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If

    End Sub
    ''' <summary>
    ''' Reports a single order identified by unit, order type and number. Sifra_Kup, Datum_Nar and
    ''' Rok only affect the header and footer texts, not the query.
    ''' </summary>
    Public Shared Sub PreglNaracSlika(ByVal EkranPrinter As String, ByVal PrikaziKakoShowDialog As Boolean, _
            ByVal Sifra_OE As String, ByVal Sifra_Nar As String, ByVal Broj_Nar As String, _
            ByVal Sifra_Kup As String, ByVal Datum_Nar As Date, ByVal Rok As Integer)
        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglEdnost
        Dim strPodnaslov As String
        Dim strNaslovDole As String
        Dim vkBazaKomint As BazaKomint
        Dim strNaslov As String
        Dim Greski As Greski, strImeProc As String
        Const CrTakva = "crNemaTakov"
        strImeProc = "sp_Pregl_Narac_Slika"
        ' The order number text comes from UnvFormat.OeDokBroj over the same three key parts that
        ' are later passed as parameters.
        strNaslov = "NARA^KA BR." + UnvFormat.OeDokBroj(Sifra_OE, Sifra_Nar, Broj_Nar)
        ' The footer shows the order date and that date plus Rok days. Datum_Nar of 1 March with
        ' Rok 30 gives 31 March as the second date; a negative Rok gives an earlier date.
        strPodnaslov = "" : strNaslovDole = "Datum: " & Datum_Nar.ToShortDateString & "   Va`nost: " & Datum_Nar.AddDays(Rok).ToShortDateString
        vkBazaKomint = New BazaKomint
        If vkBazaKomint.Podigni(Sifra_Kup, PodigniOpcii.Postoecki, Greski) Then
            strPodnaslov = strPodnaslov & "KOMINTENT: " & Sifra_Kup & " " & vkBazaKomint.ImeKup.Trim & vbNewLine
        End If
        ' When the "firmarpt" parameter equals "dm", a different procedure is used. The title and
        ' texts built above stay the same.
        If TekParam.ZemiStr("firmarpt") = "dm" Then
            strImeProc = "sp_Pregl_Narac_Slika_DM"
        End If

        ' No CommandTimeout is set, so the SqlCommand default applies. The three key parts are
        ' sent as given, without DBNull substitution.
        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strImeProc
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Sifra_Nar))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Broj_Nar))
        End With
        vIzvestaj = New IzvPreglEdnost(CrTakva, strImeProc, strNaslov, strPodnaslov, strNaslovDole)
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        vIzvestaj.PostTekRep(cm)
        vIzvestaj.Startuvaj()

        ' Unlike the other methods, only "G" shows the window here. PrikaziKakoShowDialog chooses
        ' the modal ShowDialog, which blocks until the window closes, over Show.
        If EkranPrinter = "G" Then
            If PrikaziKakoShowDialog Then
                vIzvestaj.ShowDialog()
            Else
                vIzvestaj.Show()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs sp_CRR_report in landscape, taking the report name from IzvPreglOpst.ImeRptKojStoGoNema
    ''' rather than a fixed constant.
    ''' </summary>
    Public Shared Sub CRR_Report(ByVal EkranPrinter As String, ByVal OrgEd As String, _
            ByVal SiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, _
            ByVal TipDokPovrat As String, ByVal Patnik As String)

        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglEdnost
        Dim strPodnaslov As String
        Dim strNaslovDole As String
        Dim strNaslov As String
        Dim Greski As Greski, strImeProc As String
        Dim strImeRptKojStoGoNema As String
        strImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        strImeProc = "sp_CRR_report"
        strNaslov = "CRR (Claims, Returns & Refusals)"
        strPodnaslov = "" : strNaslovDole = ""
        Dim orient As String
        orient = "L"

        ' Each subtitle part starts with vbNewLine, and Trim removes the leading break when the
        ' strings reach the constructor. With all dates and unit 3 found, the text becomes "Org.
        ' ed.: 3 " followed by ImeOE, with no blank first line.
        If Not SiteDat Then
            strPodnaslov = strPodnaslov + vbNewLine + "od " + DatOd.ToShortDateString + " do " + DatDo.ToShortDateString
        End If
        '-----------------
        If OrgEd <> "" Then
            ' The unit line is added only when OrgEd is non-empty and Podigni succeeds. The unit
            ' filter is still sent to the procedure even when the lookup fails.
            Dim vkBazaOrgEd As New BazaOrgEd
            If vkBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greski) Then
                strPodnaslov = strPodnaslov & vbNewLine & "Org. ed.: " & OrgEd & " " & vkBazaOrgEd.ImeOE
            End If
        End If
        '-----------------
        If TipDokPovrat <> "" Then
            ' The footer is set only when TipDokPovrat is non-empty; otherwise it stays empty.
            strNaslovDole = "Tip dok povratnici: " + TipDokPovrat
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strImeProc

            '--Dodadeno 06.09.2005
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok_Storno", IIf(TipDokPovrat = "", DBNull.Value, TipDokPovrat)))
            ' OrgEd and Patnik are converted with Konv.ObjVoInt before being sent, while
            ' TipDokPovrat goes as a string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Storno", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' With SiteDat the date parameters are omitted rather than sent as DBNull, so the
            ' procedure is called without them.
            If Not SiteDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DatDo))
            End If

            '--Do tuka 06.09.2005
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Storno", IIf(Patnik = "", DBNull.Value, Konv.ObjVoInt(Patnik))))
        End With

        ' Trim removes the leading vbNewLine from the subtitle and any surrounding whitespace from
        ' the footer.
        vIzvestaj = New IzvPreglEdnost(strImeRptKojStoGoNema, strImeProc, strNaslov, strPodnaslov.Trim, strNaslovDole.Trim)
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        ' Orientacija is set before PostTekRep and Startuvaj, so the landscape setting is in place
        ' when the report starts.
        vIzvestaj.Orientacija = orient
        vIzvestaj.PostTekRep(cm)

        vIzvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If

    End Sub
    ''' <summary>
    ''' Has the same structure as CRR_Report but runs sp_Naracano_Isporacano_CFR. The footer lists
    ''' TipNaracList, while TipDokList is only sent as a filter.
    ''' </summary>
    Public Shared Sub CFR_Report(ByVal EkranPrinter As String, ByVal OrgEd As String, _
            ByVal SiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, _
            ByVal TipNaracList As String, ByVal wSifPat As String, ByVal TipDokList As String)

        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglEdnost
        Dim strPodnaslov As String
        Dim strNaslovDole As String
        Dim strNaslov As String
        Dim Greski As Greski, strImeProc As String
        Dim strImeRptKojStoGoNema As String
        strImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        strImeProc = "sp_Naracano_Isporacano_CFR"
        strNaslov = "CFR (Case Fill Rate)"
        strPodnaslov = "" : strNaslovDole = ""
        Dim orient As String
        orient = "L"

        If Not SiteDat Then
            strPodnaslov = strPodnaslov + vbNewLine + "od " + DatOd.ToShortDateString + " do " + DatDo.ToShortDateString
        End If
        '-----------------
        If OrgEd <> "" Then
            Dim vkBazaOrgEd As New BazaOrgEd
            If vkBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greski) Then
                strPodnaslov = strPodnaslov & vbNewLine & "Org. ed.: " & OrgEd & " " & vkBazaOrgEd.ImeOE
            End If
        End If
        '-----------------
        If TipNaracList <> "" Then
            strNaslovDole = "Tip nar.: " + TipNaracList
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strImeProc

            .Parameters.Add(New SqlClient.SqlParameter("@TipNaracList", IIf(TipNaracList = "", DBNull.Value, TipNaracList)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokList", IIf(TipDokList = "", DBNull.Value, TipDokList)))
            ' Only the unit code goes through Konv.ObjVoInt. wSifPat is sent as a string, unlike
            ' Patnik in CRR_Report.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Fri", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            If Not SiteDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DatDo))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(wSifPat = "", DBNull.Value, wSifPat)))
        End With

        vIzvestaj = New IzvPreglEdnost(strImeRptKojStoGoNema, strImeProc, strNaslov, strPodnaslov.Trim, strNaslovDole.Trim)
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        vIzvestaj.Orientacija = orient
        vIzvestaj.PostTekRep(cm)
        vIzvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If

    End Sub
    ''' <summary>
    ''' Runs sp_list_ekvivart with no filters in an IzvPreglOpst window, using the fixed report name
    ''' crPrGrOrgEd and the timeout from TimeOutStd.
    ''' </summary>
    Public Shared Sub PregEkvivArt(ByVal EkranPrinter As String)
        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglOpst
        Dim strNaslov As String
        Dim strImeProc As String
        Dim strImeRpt As String
        strImeRpt = "crPrGrOrgEd"
        strImeProc = "sp_list_ekvivart"
        strNaslov = "PREGLED NA ARTIKLI ZA ZAMENA"

        With cm
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = strImeProc
        End With
        ' The subtitle and footer are passed as empty strings, and the command carries no
        ' parameters.
        vIzvestaj = New IzvPreglOpst(strImeRpt, strImeProc, strNaslov, "", "")
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        vIzvestaj.PostTekRep(cm)
        vIzvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_KartIOS_ExpNapl for one partner. All date filters arrive as strings, and each
    ''' optional filter is added to the command only when it is non-empty.
    ''' </summary>
    Public Shared Sub ExnNaplIOS(ByVal EkranPrinter As String, _
                                 ByVal SifKomint As String, _
                                 ByVal SifOrgEd As String, _
                                 ByVal Konto As String, _
                                 ByVal DaliIos As DaNe, _
                                 ByVal KupDob As KupuvacDobavuvac, _
                                 ByVal DatDokOd As String, _
                                 ByVal DatDokDo As String, _
                                 ByVal DatNalOd As String, _
                                 ByVal DatNalDo As String, _
                                 ByVal GSifOrgEd As String, _
                                 ByVal DatDospOd As String, _
                                 ByVal DatDospDo As String, _
                                 ByVal Pat As String, _
                                 ByVal TipNal As String, _
                                 ByVal Divizija As String, _
                                 ByVal KoiPat As String)

        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglEdnost
        Dim strPodnaslov As String
        Dim strNaslovDole As String
        Dim strNaslov As String
        Dim strImeProc As String
        Dim strKoiFri As String
        Dim vSifraZa As String

        Const CrTakva = "crNemaTakov"
        strImeProc = "sp_KartIOS_ExpNapl"
        strNaslov = ""
        strPodnaslov = "" : strNaslovDole = ""

        ' A partner code is required. Without it the method shows a message through Msg.Por and
        ' returns before any command or window is created.
        If SifKomint = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If

        ' strKoiFri is always "F" and is sent as @KoiFri.
        strKoiFri = "F"

        ' The title comes from a resource string chosen by partner kind and is upper-cased; the
        ' subtitle and footer stay empty.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            strNaslov = UCase(resOpisi.GetStrRob("rt-ioskup"))
        Else
            strNaslov = UCase(resOpisi.GetStrRob("rt-iosdob"))
        End If

        ' vSifraZa is "1" for Kupuvac and "2" for any other value. The non-empty check below
        ' therefore always passes, and @Sifra_Za is always sent.
        If KupDob = (KupuvacDobavuvac.Kupuvac) Then
            vSifraZa = "1"
        Else
            vSifraZa = "2"
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strImeProc

            If Not vSifraZa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", vSifraZa))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", strKoiFri))
            ' Date strings are parsed with Convert.ToDateTime using the current culture, and text
            ' that does not parse throws FormatException before the report is created. An empty
            ' string leaves the parameter out instead of sending DBNull.
            If DatDokOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If DatNalOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If DatDospOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
            End If
            If DatDospDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
            End If
            ' SifOrgEd is converted with Convert.ToInt32, which throws on non-numeric text, while
            ' GSifOrgEd is sent as a string under @Koi_OE.
            If SifOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
            End If
            ' TipNal and Divizija go through Konv.ObjVoInt rather than Convert.ToInt32.
            If TipNal <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
            End If
            If Divizija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            End If
            If Konto <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Pat <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
            End If
            If KoiPat <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
            End If

        End With

        vIzvestaj = New IzvPreglEdnost(CrTakva, strImeProc, strNaslov, strPodnaslov, strNaslovDole)
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        vIzvestaj.PostTekRep(cm)
        vIzvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If

    End Sub
    ''' <summary>
    ''' Runs sp_list_formuli with no parameters and no CommandTimeout, so the SqlCommand default
    ''' applies. It passes the crNemaTakov name, like the IzvPreglEdnost methods, but to an
    ''' IzvPreglOpst window.
    ''' </summary>
    Public Shared Sub PregFormulaDef(ByVal EkranPrinter As String)
        Dim cm As New SqlClient.SqlCommand
        Dim vIzvestaj As IzvPreglOpst
        Dim strNaslov As String
        Dim strImeProc As String
        Const CrTakva = "crNemaTakov"
        strImeProc = "sp_list_formuli"
        strNaslov = "PREGLED NA FORMULI"

        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strImeProc
        End With
        vIzvestaj = New IzvPreglOpst(CrTakva, strImeProc, strNaslov, "", "")
        vIzvestaj.Text = strNaslov
        vIzvestaj.OutPutNa = EkranPrinter
        vIzvestaj.PostTekRep(cm)
        vIzvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            vIzvestaj.Show()
        End If
    End Sub

End Class
