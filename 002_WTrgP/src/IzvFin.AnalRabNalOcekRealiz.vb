' Builds and opens three report windows, plus a helper that reads one record from sp_NajdiLogo
' into ByRef arguments. Each public routine works in the same way. It turns its filter arguments
' into two header texts, MaticaVo and ParametriVo, looking up display names through Podigni calls.
' It then fills a stored-procedure SqlCommand on modPrv.cn, sending DBNull for most empty filters.
' Finally it drives an IzvPreglFin in a fixed order: construct, set Text and OutPutNa, call
' PostTekRep(cmd), make an optional mode call, call Startuvaj, and call Show only for output "E"
' or "G".
Partial Public Class IzvFin
    ''' <summary>
    ''' Copies each column of the sp_NajdiLogo result into the matching ByRef argument through
    ''' ObjVoStr; "Ziro" goes to Smetka and "DDVBroj" goes to DDV. If several rows come back, each
    ''' pass of the loop overwrites the arguments, so the last row wins. If no rows come back, every
    ''' argument keeps the value the caller passed in.
    ''' </summary>
    Private Shared Sub NajdiPodZaDok(ByVal TipObr As String, ByVal Sifra_OE As Integer, ByVal Sifra_Dok As Integer, ByRef VratiTipObr As String, ByRef ImePret As String, ByRef Adresa As String, ByRef Mesto As String, ByRef Smetka As String, ByRef Banka As String, ByRef DDV As String, ByRef Telefon As String, ByRef EMail As String, ByRef TekstDolu1 As String, ByRef TekstDolu2 As String, ByRef TekstDolu3 As String, ByRef TekstDolu4 As String, ByRef TekstDolu5 As String, ByRef TekstDolu6 As String, ByRef TekstDolu7 As String)
        Dim da As SqlClient.SqlDataReader, cmd As New SqlClient.SqlCommand

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NajdiLogo"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@TipObr", TipObr))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_Dok))
            ' The reader holds the shared connection cn. The command needs cn to be open already,
            ' and the Close below must run before cn can execute another command.
            da = .ExecuteReader
        End With
        With da
            Do While .Read()
                VratiTipObr = ObjVoStr(da("TipObr"))
                ImePret = ObjVoStr(da("ImePret"))
                Adresa = ObjVoStr(da("Adresa"))
                Mesto = ObjVoStr(da("Mesto"))
                Smetka = ObjVoStr(da("Ziro"))
                Banka = ObjVoStr(da("Banka"))
                DDV = ObjVoStr(da("DDVBroj"))
                Telefon = ObjVoStr(da("Telefon"))
                EMail = ObjVoStr(da("EMail"))
                TekstDolu1 = ObjVoStr(da("TextDolu1"))
                TekstDolu2 = ObjVoStr(da("TextDolu2"))
                TekstDolu3 = ObjVoStr(da("TextDolu3"))
                TekstDolu4 = ObjVoStr(da("TextDolu4"))
                TekstDolu5 = ObjVoStr(da("TextDolu5"))
                TekstDolu6 = ObjVoStr(da("TextDolu6"))
                TekstDolu7 = ObjVoStr(da("TextDolu7"))
            Loop
            .Close()
        End With
    End Sub

    Public Shared Sub AnalRabNal(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal KoiRN As String, ByVal Stavki As DaNe, ByVal KoiRabNal As String, ByVal rab As String, ByVal SifPrj As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim izv As IzvPreglFin
        Dim NaslovnaStrana, NaslovReport, MaticaVo, ParametriVo, TipNaPV As String
        Dim SoStavki, Popup As String
        Dim Gres As Greski

        NaslovReport = "crAnalRabNal" : TipNaPV = "sp_Anal_RabNal"
        NaslovnaStrana = "ANALITIKA NA RABOTNI NALOZI"
        ' Popup stays "D" unless Stavki is Ne, and it is later passed to izv.Gotovina.
        ParametriVo = "" : MaticaVo = "" : Popup = "D"
        If Stavki = DaNe.Ne Then Popup = "N"
        If OrgEd <> "" Then
            Dim Org As New BazaOrgEd
            ' The organisational unit appears in the header only when Podigni finds it, but the
            ' SQL filter below still uses OrgEd either way.
            If Org.Podigni(OrgEd, PodigniOpcii.Postoecki, Gres) Then MaticaVo = OrgEd & " " & Org.ImeOE & vbCrLf
        End If
        ' The date range goes into the header only when both dates are given and they differ, so
        ' 01/03/2024 to 01/03/2024 adds no line, although the procedure still receives both dates.
        If (DatNalOd <> "") And (DatNalDo <> "") And (DatNalOd <> DatNalDo) Then MaticaVo = MaticaVo & "od " & Convert.ToString(Format(Convert.ToDateTime(DatNalOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatNalDo), "dd/MM/yyyy")) & vbCrLf
        ' The number range needs both ends and gets no trailing line break, unlike the date line.
        If (BrNalOd <> "") And (BrNalDo <> "") Then MaticaVo = MaticaVo & "od " & Convert.ToString(BrNalOd) & " do " & Convert.ToString(BrNalDo)
        ' The Dim and the nested If after the colon both belong to the outer single-line If, so
        ' the lookup runs only for a non-empty KupOd. ParametriVo is replaced here, not appended
        ' to.
        If KupOd <> "" Then Dim Odkup As New BazaKomint : If Odkup.Podigni(KupOd, PodigniOpcii.Postoecki, Gres) Then ParametriVo = "od " & KupOd & " " & Odkup.ImeKup
        ' If KupOd was empty or not found, ParametriVo begins with " do " and has no "od" part.
        If KupDo <> "" Then Dim Dokup As New BazaKomint : If Dokup.Podigni(KupDo, PodigniOpcii.Postoecki, Gres) Then ParametriVo = ParametriVo & " do " & KupDo & " " & Dokup.ImeKup
        If SifPrj <> "" Then ParametriVo = ParametriVo & vbCrLf & "Proekt:" & SifPrj.ToString & " - " & BazaProekt.ImeDaj(SifPrj)
        ' The Else If pairs with the first If. Any KoiRabNal value other than "D" or "N" adds no
        ' header line, but it is still sent as @Standardni.
        If KoiRabNal = "D" Then ParametriVo = ParametriVo & vbCrLf & "Standardni rabotni nalozi" Else If KoiRabNal = "N" Then ParametriVo = ParametriVo & vbCrLf & "Rabotni nalozi za razlo`uvawe"
        With cmd
            .Connection = modPrv.cn
            ' Uses TekOpc.TimeOutOgromen, not the TimeOutStd used by the lookup helper.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = TipNaPV
            ' Each empty filter string becomes DBNull. A non-empty code is converted with ObjVoInt
            ' or ObjVoDate, and customer and worker codes go through unchanged as strings.
            If OrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            If DatNalOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", ObjVoDate(DatNalOd)))
            If DatNalDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", ObjVoDate(DatNalDo)))
            If BrNalOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@BrojRabNOd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@BrojRabNOd", ObjVoInt(BrNalOd)))
            If BrNalDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@BrojRabNDo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@BrojRabNDo", ObjVoInt(BrNalDo)))
            If KupOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupOd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupOd", KupOd))
            If KupDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupDo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupDo", KupDo))
            If rab = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", rab))
            ' KoiRN and KoiRabNal are always sent as given, even when they are empty.
            .Parameters.Add(New SqlClient.SqlParameter("@KoiRN", KoiRN))
            .Parameters.Add(New SqlClient.SqlParameter("@Standardni", KoiRabNal))
            ' When SifPrj is empty, @Broj_Proekt is left out entirely rather than sent as DBNull,
            ' so the procedure's handling of an absent parameter applies.
            If SifPrj <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt", SifPrj))
        End With

        izv = New IzvPreglFin(NaslovReport, TipNaPV, NaslovnaStrana, MaticaVo, ParametriVo)
        izv.Text = NaslovnaStrana
        izv.OutPutNa = EkranPrinter
        ' The command reaches the report only after every parameter has been added.
        izv.PostTekRep(cmd)

        izv.Gotovina(Popup)
        izv.Startuvaj()
        ' For any other output code, the routine returns without showing the window.
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then izv.Show()
    End Sub
    Public Shared Sub OcekRealiz(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KupOd As String, ByVal KupDo As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Kto As String, ByVal SifZa As String, ByVal PoKomint As DaNe, ByVal KoiPat As String, ByVal KomercKako As String, ByVal PoSkala As DaNe, ByVal KojaSkala As KakovReport, ByVal PoIOS As Boolean, ByVal TipKup As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim izv As IzvPreglFin
        Dim NaslovnaStrana, NaslovReport, MaticaVo, ParametriVo, TipNaPV As String
        Dim SoStavki, OrientPejz, Popup As String
        Dim Gres As Greski, ord, Skala, OcSkala As String

        NaslovReport = "crOcekRealizPoKomint" : TipNaPV = "sp_OcekuvRealizPoKomint"
        NaslovnaStrana = "O^EKUVANA REALIZACIJA"
        ' These defaults describe a plain report: no popup, no item lines, portrait orientation
        ' "P", and scale "1" with an empty OcSkala.
        ParametriVo = "" : MaticaVo = "" : Popup = "N" : SoStavki = "N" : OrientPejz = "P" : OcSkala = "" : Skala = "1"
        If TekParam.Drzava = "BH" Then NaslovnaStrana = "O^EKIVANA REALIZACIJA"
        ' Every statement after Then on this line, including the inner If, runs only when PoSkala
        ' is Da. A scale report switches procedure, forces output "G" so the window is shown at
        ' the end, and sets both Skala and OcSkala to "2" only for PoPodelba2.
        If PoSkala = DaNe.Da Then TipNaPV = "sp_OcekuvRealizPoKomint_Skala" : EkranPrinter = "G" : If KojaSkala = KakovReport.PoPodelba2 Then Skala = "2" : OcSkala = "2"
        ' A per-partner report adds item lines ("D") and switches to landscape ("L").
        If PoKomint = DaNe.Da Then SoStavki = "D" : OrientPejz = "L"
        ' Only "1" takes the first branch. Every other value, including empty, takes the Else
        ' branch and also replaces the report title.
        If SifZa = "1" Then
            MaticaVo = "KUPUVA^" & vbCrLf : If TekParam.Drzava = "BH" Then MaticaVo = "KUPAC" & vbCrLf
        Else
            MaticaVo = "DOBAVUVA^" & vbCrLf
            ' This overrides the "BH" title chosen earlier, with its own "BH" variant.
            NaslovnaStrana = "OBVRSKI" : If TekParam.Drzava = "BH" Then NaslovnaStrana = "OBVRSKE"
        End If
        If OrgEd <> "" Then
            Dim Org As New BazaOrgEd
            If Org.Podigni(OrgEd, PodigniOpcii.Postoecki, Gres) Then MaticaVo = MaticaVo + OrgEd & " " & Org.ImeOE & vbCrLf
        End If
        If PoSkala = DaNe.Da Then
            ' A scale report shows only DatOd as a single date and ignores DatDo. DatOd must be a
            ' parseable date, because Convert.ToDateTime here and ObjVoDate below get no empty
            ' check.
            MaticaVo = MaticaVo + "za " + Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & vbCrLf
        Else
            If (DatOd <> "") And (DatDo <> "") And (DatOd <> DatDo) Then MaticaVo = MaticaVo + "od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        End If
        If Kto <> "" Then
            Dim Anal As New BazaAnal
            ' The account line ends without a line break, which is why "Po IOS" below starts with
            ' vbCrLf.
            If Anal.Podigni(Kto, PodigniOpcii.Postoecki, Gres) Then MaticaVo = MaticaVo + Kto & " " & Anal.ImeAnal
        End If
        If (PoSkala = DaNe.Da) AndAlso (PoIOS = True) Then MaticaVo = MaticaVo + vbCrLf + "Po IOS"

        If KupOd <> "" Then Dim Odkup As New BazaKomint : If Odkup.Podigni(KupOd, PodigniOpcii.Postoecki, Gres) Then ParametriVo = "od " & KupOd & " " & Odkup.ImeKup
        If KupDo <> "" Then Dim Dokup As New BazaKomint : If Dokup.Podigni(KupDo, PodigniOpcii.Postoecki, Gres) Then ParametriVo = ParametriVo & " do " & KupDo & " " & Dokup.ImeKup
        ' KomercKako is shown in parentheses after the list of KoiPat values.
        If KoiPat <> "" Then ParametriVo = ParametriVo & vbCrLf & "Patnici: " & KoiPat & "(" & KomercKako & ")"

        If TipKup <> "" Then Dim TipKu As New BazaGTipKup : If TipKu.Podigni(TipKup, PodigniOpcii.Postoecki, Gres) Then ParametriVo = ParametriVo & vbCrLf & TipKup & " " & TipKu.ImeTipKup

        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = TipNaPV
            ' @Sifra_Za is always sent, even when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifZa))
            If OrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            ' The two procedures take different date parameters. The scale one gets @DatumPresm
            ' and @KojaSkala, while the other gets @DatumOd and @DatumDo, with DBNull for empty
            ' values.
            If PoSkala = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumPresm", ObjVoDate(DatOd)))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaSkala", Skala))
                ' @PoIOS is added only when PoIOS is True; otherwise the parameter is absent
                ' rather than sent as "N".
                If PoIOS = True Then .Parameters.Add(New SqlClient.SqlParameter("@PoIOS", "D"))
            Else
                If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", ObjVoDate(DatOd)))
                If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", ObjVoDate(DatDo)))
            End If
            If KupOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupOd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupOd", KupOd))
            If KupDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupDo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupDo", KupDo))
            If Kto = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            If KoiPat = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Pat", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_pat", KoiPat))
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
            ' IIf returns Object, so both DBNull.Value and the string fit one parameter value. An
            ' empty TipKup is sent as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
        End With

        izv = New IzvPreglFin(NaslovReport, TipNaPV, NaslovnaStrana, MaticaVo, ParametriVo)
        izv.Text = NaslovnaStrana
        izv.OutPutNa = EkranPrinter
        ' This is "P" by default, or "L" when PoKomint is Da.
        izv.Orientacija = OrientPejz
        izv.PostTekRep(cmd)

        ' This report calls OcekReal with SoStavki where AnalRabNal calls Gotovina.
        izv.OcekReal(SoStavki)
        ' OcSkala is "" unless a PoPodelba2 scale was chosen, in which case it is "2".
        izv.Startuvaj(OcSkala)
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then izv.Show()
    End Sub
    Public Shared Sub AnalFinRazl(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrOd As String, ByVal BrDo As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim izv As IzvPreglFin
        Dim NaslovnaStrana, NaslovReport, MaticaVo, ParametriVo, TipNaPV As String
        Dim Gres As Greski

        NaslovReport = "crAnalFinRazl"
        TipNaPV = "sp_Anal_FinRazl"
        NaslovnaStrana = "ANALITIKA NA FINANSISKI RAZLIKI"
        ParametriVo = "" : MaticaVo = ""
        If OrgEd <> "" Then
            Dim Org As New BazaOrgEd
            If Org.Podigni(OrgEd, PodigniOpcii.Postoecki, Gres) Then MaticaVo = OrgEd & " " & Org.ImeOE & vbCrLf
        End If
        ' As in AnalRabNal, the date range appears in the header only when both dates are set and
        ' differ.
        If (DatOd <> "") And (DatDo <> "") And (DatOd <> DatDo) Then MaticaVo = MaticaVo + "od " + Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") + " do " + Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") + vbCrLf
        ' Here the two number bounds are added independently. For example, BrOd "" and BrDo "50"
        ' give just " do 50".
        If BrOd <> "" Then MaticaVo = MaticaVo + "od " & Convert.ToString(BrOd)
        If BrDo <> "" Then MaticaVo = MaticaVo + " do " & Convert.ToString(BrDo)

        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = TipNaPV
            ' Each empty bound is sent as DBNull. The unit and number bounds go through ObjVoInt,
            ' and the dates go through ObjVoDate.
            If OrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", ObjVoDate(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", ObjVoDate(DatDo)))
            If BrOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin_Od", ObjVoInt(BrOd)))
            If BrDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin_Do", ObjVoInt(BrDo)))
        End With

        izv = New IzvPreglFin(NaslovReport, TipNaPV, NaslovnaStrana, MaticaVo, ParametriVo)
        izv.Text = NaslovnaStrana
        izv.OutPutNa = EkranPrinter
        izv.PostTekRep(cmd)

        ' No mode call sits between PostTekRep and Startuvaj in this report, and ParametriVo stays
        ' empty.
        izv.Startuvaj()
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then izv.Show()
    End Sub

End Class
