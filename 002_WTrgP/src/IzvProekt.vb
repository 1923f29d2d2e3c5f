' This file builds and shows the review of documents by project. PreglDokProekt chooses the stored
' procedure and has OpstiParamProekt fill a command with only the filters that were given. It then
' adds the project-position flag and the optional summary flag. Next it collects description lines
' through IzvPreglOpisi.PopolniOpisi and appends the period to them. Finally it passes the command
' to an IzvPreglProekt form, starts it with a layout key, and shows the form for screen output.
Imports WTrgP
Namespace Global.WTrgP
Public Class IzvProekt
    Public Shared Sub PreglDokProekt(ByVal EkranPrinter As String, ByVal SiteDatumiDali As Boolean, ByVal DatOd As DateTime, ByVal DatDo As DateTime, ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal BrojProekt As String, ByVal wDaliCrossTab As Boolean, ByVal wDaliZbiren As Boolean, ByVal wDaliPoArt As Boolean, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal wListaDok As String, ByVal wListaNar As String)
        Dim sPomOpisi As String
        Dim cmd As New SqlClient.SqlCommand

        Dim IzvPre As IzvPreglProekt
        Dim IzvPreO As IzvPreglOpisi

        Dim CrTab As String
        Dim sImeRap As String
        Dim sNasl As String
        Dim sKom As String = ""
        Dim sAvt As String = ""

        Dim Komunic As IzvIfcKom

        Dim aniz As String()

        Dim sSqlProc As String
        ' 20140111 prvoto prt skreno od bekend
        sSqlProc = "sp_proekt_pregl_dok"
        ' 20140122 vo slucaj na pecatenje po art. verzija
        If (wDaliPoArt) Then sSqlProc = "sp_proekt_pregl_art"
        sNasl = "PREGLED NA DOKUMENTI PO PROEKTI"
        sKom = ""
        sAvt = ""
        sImeRap = "crNemaTakov"

        Komunic = New IzvIfcKom

        ' False with an empty KoiArt means that neither @Datum_Sost nor the three article-kind
        ' flags are added. Passing True for the date filter adds @Datum_Od and @Datum_Do unless
        ' SiteDatumiDali is set.
        OpstiParamProekt(cmd, sSqlProc, False, Nothing, SifOe, ListaOrgEd, BrojProekt, "", ArtikalOd, ArtikalDo, Konto, Grupa, Podgrupa, Lokacija, True, SiteDatumiDali, DatOd, DatDo, wListaDok, wListaNar)

        With cmd
            ' Unlike the filters, this parameter is always sent. @Zbiren is added only for the
            ' summary variant.
            .Parameters.Add(New SqlClient.SqlParameter("@ProektPozDali", TekParam.ProektPoz))       '20131222 mora i kaj ostanatite ne samo art DDV i crosstab
            If wDaliZbiren Then .Parameters.Add(New SqlClient.SqlParameter("@Zbiren", "D"))
        End With
        IzvPre = New IzvPreglProekt(sImeRap, sSqlProc, sNasl, sKom, sAvt)
        IzvPre.ImaFlaOpisi = True

        IzvPreO = New IzvPreglOpisi
        ' aniz goes in uninitialised, and the code after the call copes with it being Nothing,
        ' empty, or already holding lines.
        IzvPreglOpisi.PopolniOpisi(SifOe, ListaOrgEd, "", DatOd.ToShortDateString, DatDo.ToShortDateString, "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aniz, "", "")
        sPomOpisi = ""
        ' The period text uses the current culture's short date format and stays empty when all
        ' dates are requested.
        If Not SiteDatumiDali Then
            sPomOpisi &= " za period " & DatOd.ToShortDateString & " - " & DatDo.ToShortDateString
        End If
        ' With no description lines, a single line holding the period text is created. Otherwise
        ' a non-empty period is appended in parentheses to the first line.
        If aniz Is Nothing OrElse aniz.Length = 0 Then
            ' ReDim with bound 0 gives exactly one element, and that element is an empty string
            ' when SiteDatumiDali is True.
            ReDim aniz(0)
            aniz(0) = sPomOpisi
        ElseIf sPomOpisi <> "" Then
            aniz(0) &= "  (" & sPomOpisi & ")"
        End If
        IzvPre.FlaOpisi = aniz
        IzvPre.Text = sNasl    'Za Ime na Prozorec
        IzvPre.OutPutNa = EkranPrinter
        IzvPre.PostTekRep(cmd)
        CrTab = ""
        ' The layout key gives cross-tab priority over summary: "ctab" if wDaliCrossTab is set,
        ' otherwise "zbiren" if wDaliZbiren is set, otherwise empty.
        If wDaliCrossTab Then
            CrTab = "ctab"
        ElseIf wDaliZbiren Then
            CrTab = "zbiren"
        End If
        IzvPre.Startuvaj(CrTab)
        ' Any other output code, such as "P", starts the report without showing the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPre.Show()
        End If
    End Sub
    ''' <summary>
    ''' Sets up cmdOvde as a stored procedure call on cn with the long timeout. Each optional
    ''' parameter is added only when its input is non-empty or its flag is set, so otherwise the
    ''' procedure's own defaults apply.
    ''' </summary>
    Private Shared Sub OpstiParamProekt(ByVal cmdOvde As System.Data.SqlClient.SqlCommand, ByVal sImeProc As String, ByVal DaliNaDat As System.Boolean, ByVal NaDat As System.DateTime, ByVal SifOe As System.String, ByVal ListaOrgEd As System.String, ByVal BrojProekt As System.String _
                                        , ByVal KoiArt As System.String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal DaliFilterPoDat As System.Boolean, ByVal DaliSiteDat As System.Boolean, ByVal DatumOd As System.DateTime _
                                        , ByVal DatumDo As System.DateTime, ByVal wListaDok As String, ByVal wListaNar As String)
        With cmdOvde
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc
            If SifOe <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SifOe))
            If ListaOrgEd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Lista_OE", ListaOrgEd))
            ' The project number text is converted to an integer by Konv.TxtVoInt before it is
            ' sent.
            If BrojProekt <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt", Konv.TxtVoInt(BrojProekt)))
            ' 20140310 find dok in lista, dok nar, proekt, etc
            If wListaDok <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ListaDok", wListaDok))
            If wListaNar <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ListaNar", wListaNar))
            ' KoiArt must be exactly three characters, and each "D" turns on one flag; for example
            ' "DND" adds @DaliNovi and @DaliOdjNeFakt. Any other length adds none of the three.
            If KoiArt.Length = 3 Then
                If KoiArt.Substring(0, 1) = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@DaliNovi", "D"))
                If KoiArt.Substring(1, 1) = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@DaliOdjFakt", "D"))
                If KoiArt.Substring(2, 1) = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DaliOdjNeFakt", "D"))
                End If
            End If
            ' NaDat is sent only when DaliNaDat is True and is ignored otherwise.
            If DaliNaDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Sost", NaDat))
            End If
            ' The date range is sent only when date filtering is requested and not all dates are
            ' wanted, so both bounds are always sent together.
            If DaliFilterPoDat AndAlso Not DaliSiteDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatumDo))
            End If
            If ArtikalOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            If ArtikalDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            '2009-0101 za eksportiranje vo xml format go dodadov ja ova konto. Mora da go ima vo sp vo where
            If Konto <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            If Grupa <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            If Podgrupa <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            If Lokacija <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
        End With
    End Sub
End Class
End Namespace
