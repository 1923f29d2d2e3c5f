' Every shared Sub here runs one report in the same way. It builds a SqlCommand for a stored
' procedure on the shared connection cn, sending each empty string argument as DBNull and
' converting the others to dates, integers or plain strings. It also puts together title and
' subtitle text. It then creates a report form, hands it the command through PostTekRep, and calls
' Startuvaj. The form is shown only when EkranPrinter is "E" or "G". BarKonf also fills a set of
' layout and company variables through NajdiPodZaDok, attaches a Logo subreport and passes those
' values to the form before Startuvaj.
Imports System.Data.SqlClient

Partial Public Class IzvMater
    Public Shared Sub PregDogovReal(ByVal EkranPrinter As String, ByVal Broj_Proekt As String, ByVal Datum_Do As String, ByVal KojIzv As String)
        Dim cm As New SqlCommand
        Dim frm As IzvPreglOpst
        Dim NaslovIzvestaj As String = "crPrPopis"
        Dim ImeProc As String = "sp_Situacija_Dogovoreno_Realizirano"
        Dim Naslov As String = ""

        If KojIzv = "P" Then
            Naslov = "PREGLED NA DOGOVORENO/REALIZIRANO PO PROEKT"
        ElseIf KojIzv = "S" Then
            Naslov = "SPECIFIKACIJA NA DOGOVORENO/REALIZIRANO PO PROEKT"
            ImeProc = "sp_Situacija_Dogovoreno_Realizirano_PoProekt"
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeProc
            If KojIzv = "P" Then
                ' When Konv.TxtVoInt gives 0, the project filter is sent as NULL rather than as
                ' project 0.
                If Konv.TxtVoInt(Broj_Proekt) = 0 Then
                    .Parameters.Add(New SqlParameter("@Broj_Proekt", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Broj_Proekt", Konv.TxtVoInt(Broj_Proekt)))
                End If
            End If
            If Datum_Do = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                ' Convert.ToDateTime reads the text with the current culture. Text it cannot read
                ' throws here, before any form is created.
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(Datum_Do)))
            End If
        End With
        ' This report form gets empty strings for both subtitle parts, so only the title describes
        ' it.
        frm = New IzvPreglOpst(NaslovIzvestaj, ImeProc, Naslov, "", "")
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        ' The command must be attached before Startuvaj, which works with it.
        frm.PostTekRep(cm)
        frm.Startuvaj()
        ' For any other EkranPrinter value the form is started but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub
    Public Shared Sub SporedbaPlanskiCeni(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Sif_GrOrg As String, ByVal KoiOe As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal TipDok As String)
        Dim cm As New SqlCommand
        Dim frm As IzvPreglMater
        Dim NaslovIzvestaj As String = "crSporedbaPlanCeniPoDok"
        Dim ImeProc As String = "sp_SporedbaPlanCeniPoDok"
        Dim Naslov As String = ""
        Dim Podnaslov As String = ""
        Dim PodnaslovRedovi As String = ""

        Naslov = "SPOREDBA NA PLANSKI CENI PO DOKUMENTI"
        If OrgEd <> "" Then
            Dim oe As New BazaOrgEd
            Dim gr As Greski
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, gr) Then
                Podnaslov = Podnaslov & OrgEd & " " & oe.ImeOE & vbNewLine
            End If
        End If
        If Sif_GrOrg <> "" Then
            ' KoiOe is only display text; the procedure receives Sif_GrOrg, not KoiOe.
            Podnaslov = Podnaslov & "Za Org.Ed: " & KoiOe
        End If
        ' The date line is added even when both dates are empty, so it then shows whatever
        ' Konv.DateTimeVoDat returns for empty text.
        PodnaslovRedovi = PodnaslovRedovi + "Dokumenti od:" + Konv.DateTimeVoDat(DatDokOd) + " do " + Konv.DateTimeVoDat(DatDokDo)
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            .Parameters.Clear()
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_oe", OrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_oe", DBNull.Value))
            End If
            ' IIf returns Object here, so either DBNull.Value or the string goes through the same
            ' SqlParameter(name, value) constructor.
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(Sif_GrOrg = "", DBNull.Value, Sif_GrOrg)))
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDok = "", DBNull.Value, TipDok)))
        End With
        frm = New IzvPreglMater(NaslovIzvestaj, ImeProc, Naslov, Podnaslov, PodnaslovRedovi)
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        ' Orientacija is set explicitly only in this report and in RazlCeniLanvenexCenGrOrg; the
        ' other forms keep their default.
        frm.Orientacija = "P"
        frm.PostTekRep(cm)
        frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub
    Public Shared Sub BrojVlezovi(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Sifra_OE As String)
        Dim cm As New SqlCommand
        Dim Naslov As String
        Dim Podnaslov As String
        Dim PodnaslovRedovi As String
        Dim ImeProcedura As String = "sp_PodigniBrVlezovi"
        Dim NaslovIzvestaj As String = "crBrojVlezovi"
        Naslov = "PREGLED NA BROJ NA VLEZOVI PO DEN"
        ' Zemi.JazikIzv "AL" replaces the whole title; the procedure and report name stay the
        ' same.
        If Zemi.JazikIzv = "AL" Then
            Naslov = "DATA NUMRI HYRES"
        End If
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura
            If Sifra_OE <> "" Then
                ' Konv.TxtVoInt16 gives the org unit code as a 16-bit integer here, while the
                ' other reports send it as a string.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(Sifra_OE)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            End If
            If DatOd <> "" Then
                ' DatOd and DatDo are optional: an empty one becomes NULL, so the procedure
                ' receives an open range on that side.
                .Parameters.Add(New SqlParameter("@DatumOd", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@DatumOd", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@DatumDo", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@DatumDo", DBNull.Value))
            End If
        End With
        Dim Frm As New IzvPreglMater(NaslovIzvestaj, ImeProcedura, Naslov, Podnaslov, PodnaslovRedovi)
        Frm.Text = Naslov
        Frm.OutPutNa = EkranPrinter
        Frm.PostTekRep(cm)
        Frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Frm.Show()
        End If
    End Sub
    Public Shared Sub RazlCeniLanvenexCenGrOrg(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
                  ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, _
                  ByVal Lokacija As String, ByVal Komintent As String, ByVal Tarifa As String)
        Dim cm As New SqlCommand
        Dim frm As IzvPreglMater
        Dim Naslov As String
        Dim Podnaslov As String
        Dim PodnaslovRedovi As String
        Dim gr As Greski
        Dim ImeProc As String = "sp_RazlCeniLanvenexCenGrOrg"
        Dim NaslovIzvestaj As String = "RazlCeniLanvenexCenGrOrg"
        Naslov = "RAZLIKI NA TEKOVNI CENI SO CENI OD CENOVNICI PO GRUPI ORG.ED"
        Dim Orientacija As String = "P"

        Podnaslov = ""
        PodnaslovRedovi = ""

        If SifOrgEd.Trim = "" Then
            Call Msg.Por("VnOrgEd")
            Exit Sub
        End If
        Dim oe As New BazaOrgEd
        ' Each lookup below adds to the subtitle only when its Podigni call succeeds. Unknown
        ' codes are still sent as filters, but they are not described.
        If oe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, gr) Then
            Podnaslov = Podnaslov & SifOrgEd & " " & oe.ImeOE & vbNewLine
        End If
        ' For example, ArtikalOd "100" with ArtikalDo "" gives the line "Artikli od 100 do ", and
        ' the procedure gets @Sifra_Od "100" with @Sifra_Do NULL.
        If (ArtikalOd <> "") Or (ArtikalDo <> "") Then
            Podnaslov = Podnaslov & "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbNewLine
        End If
        If Komintent <> "" Then
            Dim Kup As New BazaKomint
            If Kup.Podigni(Komintent, PodigniOpcii.Postoecki, gr) Then
                Podnaslov = Podnaslov & "Komintent: " & Komintent & " " & Kup.ImeKup.Trim & vbNewLine
            End If
        End If
        If Grupa <> "" Then
            Dim Gru As New BazaGrupi
            If Gru.Podigni(Grupa, PodigniOpcii.Postoecki, gr) Then
                ' This line has no trailing vbNewLine, unlike the lines above it. The subgroup
                ' text goes into PodnaslovRedovi instead of Podnaslov.
                Podnaslov = Podnaslov & "Grupa: " & Grupa & " " & Gru.ImeGrupa
            End If
        End If
        If Podgrupa <> "" Then
            Dim pod As New BazaPodgrupi
            If pod.Podigni(Podgrupa, PodigniOpcii.Postoecki, gr) Then
                PodnaslovRedovi = "Podgrupa: " & Podgrupa & " " & pod.ImePodGr & vbNewLine
            End If
        End If
        ' Lokacija and Tarifa act only as procedure filters; they never appear in the subtitle.
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", SifOrgEd))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            If Tarifa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            End If
        End With
        frm = New IzvPreglMater(NaslovIzvestaj, ImeProc, Naslov, Podnaslov, PodnaslovRedovi)
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        frm.Orientacija = Orientacija
        frm.PostTekRep(cm)
        ' When TekParam.Drzava is "BH", Startuvaj is given "HR"; every other country uses the call
        ' without an argument.
        If TekParam.Drzava = "BH" Then
            frm.Startuvaj("HR")
        Else
            frm.Startuvaj()
        End If
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub
    ''' <summary>
    ''' BrojNaKopii below 1 returns at once, so nothing is queried or shown. BrDena is not used in
    ''' the query; it is passed on to KonfBaranje only.
    ''' </summary>
    Public Shared Sub BarKonf(ByVal EkranPrinter As String, ByVal Datum As String, _
               ByVal SifKupOd As String, ByVal SifKupDo As String, ByVal KoiKta As String, ByVal BrojNaKopii As Integer, ByVal BrDena As Integer)
        If BrojNaKopii < 1 Then
            Exit Sub
        End If
        Dim cm As New SqlCommand
        Dim cm1 As New SqlCommand
        Dim frm As IzvPreglMater
        Dim NaslovIzvestaj As String = "crBaranjeKonf"
        Dim ImeProc As String = "sp_KonfirmacijaSaldo"
        Dim Naslov As String = "DOPIS"
        Dim Podnaslov As String = ""
        Dim PodnaslovRedovi As String = ""

        ' For Drzava "SR" a different report name is used, with the same procedure and parameters.
        If TekParam.Drzava = "SR" Then
            NaslovIzvestaj = "crBaranjeKonfSR"
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            .Parameters.Clear()
            If SifKupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", SifKupOd))
            End If
            If SifKupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", SifKupDo))
            End If
            ' Datum has no empty check like the other arguments; it always goes through
            ' Konv.ObjVoDate.
            .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(Datum)))
            If KoiKta = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto_Anal", KoiKta))
            End If
        End With

        ' "BK" is the first argument to NajdiPodZaDok; the variables below are passed to it
        ' together with RedenBroj and RedenBroj4, both starting at 0.
        Dim VoSQL_GodSaldo As String = "BK"
        Dim RedenBroj As Integer = 0
        Dim RedenBroj4 As Integer = 0
        Dim OrgEdIme As String, OrgEdAdresa As String, PravnoLice As String, PosebnaAp As String, Lokac As String _
            , NazivPoeni As String, NazivValuta As String, Tip_Partner As String, NazivTipDok As String _
            , ZiroSmetka As String, SifOrgan As String, SifOrgan2 As String, TretiOrgan As String, WebSmetka As String _
            , TekstLogo As String, VkIznos As String
        Dim LogoID As Integer, AltSifArt As Integer, AltImeArt As Integer
        Dim Font1 As Font, Font2 As Font, Font3 As Font, Font4 As Font, Font5 As Font, Font6 As Font, Font7 As Font, Font8 As Font
        Dim Koord1 As Koordinati, Koord2 As Koordinati, Koord3 As Koordinati, Koord4 As Koordinati _
            , Koord5 As Koordinati, Koord6 As Koordinati, Koord7 As Koordinati, Koord8 As Koordinati
        Dim PomTekst1 As String = "", PomTekst2 As String = "", PomTekst3 As String = "", PomTekst4 As String = "" _
            , PomTekst5 As String = "", PomTekst6 As String = "", PomTekst7 As String = "", PomTekst8 As String = "" _
            , PomTekst9 As String = "", PomTekst10 As String = "", PomTekst11 As String = "", PomTekst12 As String = "" _
            , PomTekst13 As String = ""
        Dim PomBroj1 As Integer = 0, PomBroj2 As Integer = 0

        ' Argument order must match NajdiPodZaDok exactly. The values of these variables after
        ' this call feed the Logo query, KonfBaranje and FormatFaktLogo.
        Call NajdiPodZaDok(VoSQL_GodSaldo, RedenBroj, RedenBroj4, _
              OrgEdIme, OrgEdAdresa, PravnoLice, PosebnaAp, Lokac, NazivPoeni, NazivValuta, Tip_Partner, NazivTipDok, _
              ZiroSmetka, SifOrgan, SifOrgan2, TretiOrgan, WebSmetka, _
              Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
              Koord1, Koord2, Koord3, LogoID, TekstLogo, _
              PomTekst1, PomTekst2, PomTekst3, PomTekst4, PomTekst5, PomBroj1, PomBroj2, _
              VkIznos, Koord4, Koord5, Koord6, Koord7, PomTekst6, PomTekst7, _
              AltSifArt, AltImeArt, PomTekst8, Koord8, _
              PomTekst9, PomTekst10, PomTekst11, PomTekst12, PomTekst13, "")
        frm = New IzvPreglMater(NaslovIzvestaj, ImeProc, Naslov, Podnaslov.Trim(), PodnaslovRedovi.Trim)
        ' KolkuKopii takes the copy count, which the check at the top keeps at 1 or more.
        frm.KolkuKopii = BrojNaKopii
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        frm.PostTekRep(cm)
        ' cm1 keeps the default text command type. LogoID is an Integer, so the concatenation
        ' always gives a numeric literal. If LogoID still holds its default 0, the query asks for
        ' LogoID 0.
        With cm1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst from Logo where LogoID=" & LogoID
        End With
        ' The Logo rows are attached as a subreport under the name "Logo", next to the main
        ' command from PostTekRep.
        frm.PostSubReport(cm1, "Logo")

        ' The empty strings and the 0 fill KonfBaranje slots that this report does not use.
        ' VkIznos and BrDena are the only values here beyond the org unit, account and partner
        ' text.
        frm.KonfBaranje("", "", "", "", OrgEdIme, OrgEdAdresa, PravnoLice, PosebnaAp, Lokac, NazivPoeni, NazivValuta, Tip_Partner, "", _
                 ZiroSmetka, SifOrgan, SifOrgan2, TretiOrgan, WebSmetka, "", "", "", "", "", "", "", VkIznos, "", 0, "", "", "", _
                 BrDena)

        ' The font and coordinate variables are passed to FormatFaktLogo as they stand after
        ' NajdiPodZaDok, together with AltSifArt and AltImeArt.
        frm.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, _
            Font8, Koord1, Koord2, Koord3, _
            TekstLogo, Koord4, Koord5, Koord6, Koord7, "", AltSifArt, AltImeArt, Koord8)
        ' The delivery date is printed as a dot-separated day.month.four-digit-year string from
        ' the same Datum that was sent as @Datum_Do.
        frm.DatumIspor(Format(Konv.ObjVoDate(Datum), "dd.MM.yyyy"))

        ' DodajSifraZa is called with the procedure name before Startuvaj.
        frm.DodajSifraZa(ImeProc)
        frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub

End Class
