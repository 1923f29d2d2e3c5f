' Runs a report backed by the stored procedure sp_ProdPoKup and shows it through an IzvPreglKomerc
' object. ProdPoKup turns each enum option from the caller into a one-character code and builds
' subheading text from lookups of the selected filter codes. It then fills a stored-procedure
' command in which blank filter strings are sent as NULL. Control passes in a fixed order: the
' report object is built with names and headings, given a description array from IzvPreglOpisi,
' handed the command, given display codes, started, and shown on screen only for the "E" or "G"
' targets. Option Strict is off, so implicit narrowing conversions are allowed here.
Option Strict Off
Option Explicit On

Partial Public Class IzvKomerc

#Region "Komercijalni-Izvestai"

    ''' <summary>
    ''' Each DaNe flag is compared with Da or Ne only. A string filter counts as unset when it
    ''' equals the empty string, and numeric filters are converted only when non-empty. EkranPrinter
    ''' is forwarded to OutPutNa and also decides whether the form is shown at the end.
    ''' </summary>
    Public Shared Sub ProdPoKup(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, ByVal Konto As String, _
    ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, _
    ByVal PodgCena As KojaCena, ByVal Pakuvanje As DaNe, ByVal Podvleci As Podvleci, ByVal Dijagram As DaNe, ByVal StandKol As DaNe, _
    ByVal NovaStrana As DaNe, ByVal KOjaGOrgEd As String, ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, _
    ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, _
    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
    ByVal PoMeseci As DaNe, ByVal Stavki As DaNe, ByVal Nabavki As DaNe, ByVal TipDokProd As String, ByVal SamoDevDok As DaNe, _
    ByVal PoOrgEd As DaNe, ByVal PrikKolic As String, ByVal Pat As String, ByVal IstTek As String, ByVal TipDokNab As String, ByVal Pod6 As String, ByVal Pod7 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal GrKup As String, ByVal GrArt As String, _
    ByVal PrethBaza As DaNe, ByVal ParalelniBazi As String)


        ' The command is created fresh on each call and filled completely before PostTekRep
        ' receives it.
        Dim cmd As New SqlClient.SqlCommand
        Dim objIzvestaj As IzvPreglKomerc
        Dim ObjOpisi As IzvPreglOpisi
        Dim PodgotvenaCena As String
        Dim Pod As String
        Dim sLin() As String
        Dim PodLista As String
        Dim org As String
        Dim NazivSP, NazivRep, MesDodNas, VidP, VidKomint, Pokaz1, Pokaz2, Pokaz3 As String
        Dim objGreski As Greski
        Dim PrikDevCena, EdnaVakva, StandKolSt, NovaStranaSt As String
        Dim Zaglavie As String
        Dim StavkiSt, Orient As String

        ' These defaults give the per-month report, and the blocks below override them. NazivSP is
        ' only passed to the IzvPreglKomerc constructor, while NazivRep is also used as the
        ' command's CommandText.
        NazivSP = "crProdPoKupPoMes"
        NazivRep = "sp_ProdPoKup"
        Zaglavie = "PRODA@BA PO KUPUVA^I, MESECI I ARTIKLI"
        VidP = "S"
        Orient = "L"
        VidKomint = "K"
        Pod = ""
        org = ""
        StavkiSt = "D"
        MesDodNas = "1"
        Pokaz1 = "N"
        Pokaz2 = "K"
        Pokaz3 = "X"

        ' Turning off the per-month breakdown switches to the name crProdPoKup and to orientation
        ' "P" instead of "L". The stored procedure stays the same.
        If PoMeseci = DaNe.Ne Then
            Orient = "P"
            NazivSP = "crProdPoKup"
        End If
        If Stavki = DaNe.Ne Then
            StavkiSt = "N"
        End If
        If SamoDevDok = DaNe.Da Then
            Pokaz1 = "D"
        End If
        If PoOrgEd = DaNe.Da Then
            Pokaz2 = "O"
            Zaglavie = "PRODA@BA PO ORG. EDINICI, MESECI I ARTIKLI"
        End If

        ' Ordering codes: PoIme gives "A", PoVrednost gives "3", and any other value keeps the
        ' default "S".
        If Podred = PodreduvanjeKomerc.PoIme Then
            VidP = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            VidP = "3"
        End If

        If KomObj = KomintObjekt.Objekt Then
            VidKomint = "O"
        End If
        StandKolSt = "N"
        PrikDevCena = "D"
        NovaStranaSt = "N"
        EdnaVakva = "D"
        ' The price codes do not follow the order of the checks: Krajna is 1, SoRabat 2, Osnovna 3
        ' and DeviznaNPS 4. For example, KojaCena.Osnovna sends "3" to both TopListaProdKup and
        ' PopolniOpisi. Only these four values assign PodgotvenaCena.
        If PodgCena = KojaCena.Krajna Then
            PodgotvenaCena = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            PodgotvenaCena = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            PodgotvenaCena = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            PodgotvenaCena = "4"
        End If
        ' Underline code: PodvlKrajna gives 1, PodvlSoRabat gives 2, and any other value gives 3.
        If Podvleci = Podvleci.PodvlKrajna Then
            PodLista = "1"
        ElseIf Podvleci = Podvleci.PodvlSoRabat Then
            PodLista = "2"
        Else
            PodLista = "3"
        End If
        ' StandKolSt follows the Pakuvanje flag and PrikDevCena follows Dijagram. Both, along with
        ' NovaStranaSt, are consumed only by TopListaProdKup.
        If Pakuvanje = DaNe.Da Then
            StandKolSt = "D"
        End If
        If Dijagram = DaNe.Ne Then
            PrikDevCena = "N"
        End If
        If NovaStrana = DaNe.Da Then
            NovaStranaSt = "D"
        End If
        If Razbij = DaNe.Ne Then
            EdnaVakva = "N"
        End If
        ' Nabavki switches the @Sifra_Za code to "2" and changes the heading. It also blanks the
        ' document-type filter of the mode not chosen, so PopolniOpisi later receives only one of
        ' TipDokProd and TipDokNab. Because this runs after the PoOrgEd block, its heading wins:
        ' PoOrgEd = Da together with Nabavki = Da gives the NABAVKA heading.
        If Nabavki = DaNe.Da Then
            MesDodNas = "2"
            Zaglavie = "NABAVKA PO DOBAVUVA^I, MESECI I ARTIKLI"
            TipDokProd = ""
        Else
            TipDokNab = ""
        End If
        ' Pokaz3 starts as "X", and only "K" causes @PrethBazaOd to be added. Without PrethBaza
        ' the command carries no such parameter at all.
        If PrethBaza = DaNe.Da Then Pokaz3 = "K"

        ' Pod collects subheading lines. A Konto that is found replaces Pod instead of appending
        ' to it, so with SamoDevDok = Da and a found Konto the note set here is lost. If the
        ' lookup fails, Pod is left unchanged.
        If SamoDevDok = DaNe.Da Then
            Pod = "Devizni ceni(samo devizni dokumenti)"
        End If
        If Konto <> "" Then
            Dim Komit As New BazaKomint
            If Komit.Podigni(Konto, PodigniOpcii.Postoecki, objGreski) = True Then
                Pod = "Dobavuva~: " & Konto & " " & Komit.ImeKup
            End If
        End If
        ' The lookups for Pod6, Pod7, Drugo6 and Drugo7 go into org, not Pod. Each found code adds
        ' a line break before itself, so a non-empty org always starts with vbCrLf. A code that is
        ' not found adds nothing to org but is still sent as a filter below.
        If Pod6 <> "" Then
            Dim Pod6Baz As New BazaKDrugo6
            If Pod6Baz.Podigni(Pod6, PodigniOpcii.Postoecki, objGreski) = True Then
                org = org & vbCrLf & Pod6 & "  " & Pod6Baz.Ime
            End If
        End If
        If Pod7 <> "" Then
            Dim Pod7Baz As New BazaKDrugo7
            If Pod7Baz.Podigni(Pod7, PodigniOpcii.Postoecki, objGreski) = True Then
                org = org & vbCrLf & Pod7 & "  " & Pod7Baz.Ime
            End If
        End If

        ' A new BazaDrugoX is created for each code, and KoeDrugo is set to "6" or "7" before
        ' Podigni runs.
        If Drugo6 <> "" Then
            Dim pDrugo As New BazaDrugoX
            pDrugo.KoeDrugo = "6"
            If pDrugo.Podigni(Drugo6, PodigniOpcii.Postoecki, objGreski) = True Then
                org = org & vbCrLf & Drugo6 & " " & pDrugo.Ime
            End If
        End If
        If Drugo7 <> "" Then
            Dim pDrugo As New BazaDrugoX
            pDrugo.KoeDrugo = "7"
            If pDrugo.Podigni(Drugo7, PodigniOpcii.Postoecki, objGreski) = True Then
                org = org & vbCrLf & Drugo7 & " " & pDrugo.Ime
            End If
        End If
        ' GrKup, GrArt and ParalelniBazi are appended as raw text. Single quotes are stripped from
        ' ParalelniBazi only for this displayed line.
        If GrKup <> "" Then
            Pod = Pod & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        End If
        If GrArt <> "" Then
            Pod = Pod & vbCrLf & "Grupi na Artikli: " & GrArt
        End If
        If ParalelniBazi <> "" Then
            Pod = Pod & vbCrLf & "Paralaleni bazi: " & Replace(ParalelniBazi, "'", "")
        End If


        ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so the order of
        ' the Add calls does not affect binding. The timeout comes from TekOpc.TimeOutGolem.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivRep

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", MesDodNas))
            .Parameters.Add(New SqlClient.SqlParameter("@PoOeKup", Pokaz2))
            ' SifOrgEd is converted first, and a converted value of 0 is sent as NULL. So "0", and
            ' any text that converts to 0, means no unit filter.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If

            ' Pod1 to Pod7, SifTip and Brand are converted with TxtVoInt16, while Drugo1 to Drugo7
            ' and Pat use ObjVoInt. Empty strings skip conversion and go as NULL.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If


            ' Convert.ToDateTime parses with the current culture and throws FormatException for
            ' text that is not a date. That ends the method before any report object is created.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' PoKojDatum, IstTek (as @KomercKako), EdnaVakva and Pokaz1 are sent as given, even
            ' when empty, because they have no NULL branch.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))

            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If


            ' Article and customer bounds stay strings. Each empty bound becomes NULL
            ' independently of the other bound.
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If VidP = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", VidP))
            End If


            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If

            If VidKomint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", VidKomint))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", EdnaVakva))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

            ' Only one document-type parameter can carry a value. When Nabavki is Da, @TipDokProd
            ' is forced to NULL; otherwise @TipDokNab is.
            If Nabavki = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
                If TipDokNab = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDoknab", TipDokNab))
                End If
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", DBNull.Value))
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                End If
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@DevCena", Pokaz1))

            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IstTek))

            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If


            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If
            If GrArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If
            If Pokaz3 = "K" Then
                .Parameters.Add(New SqlClient.SqlParameter("@PrethBazaOd", Pokaz3))
            End If
            ' The procedure receives the full ParalelniBazi text, quotes included, unlike the
            ' displayed subheading line.
            If ParalelniBazi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalelniBazi))
            End If

        End With

        ' The names, heading and the Pod and org texts built above go to the constructor.
        ' ImaFlaOpisi is set before the description array is attached.
        objIzvestaj = New IzvPreglKomerc(NazivSP, NazivRep, Zaglavie, Pod, org)
        objIzvestaj.ImaFlaOpisi = True

        ' PopolniOpisi receives the same filter values used for the command, after the Nabavki
        ' block has cleared one document type, along with sLin. That array is then attached as
        ' FlaOpisi. KOjaGOrgEd is used only here and is never sent to the procedure.
        ObjOpisi = New IzvPreglOpisi()
        ObjOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, KOjaGOrgEd, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", TipDokProd, TipDokNab, "", "", Brand, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, _
                   "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, _
                   Regioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", VidKomint, EdnaVakva, PoKojDatum, IstTek, "", "", PodgotvenaCena, "", "", "", DaNe.Ne, "", sLin, "", "")

        ' The properties are set before PostTekRep receives the finished command. TopListaProdKup
        ' then gets the display codes before Startuvaj runs.
        objIzvestaj.FlaOpisi = sLin
        objIzvestaj.Text = Zaglavie
        objIzvestaj.OutPutNa = EkranPrinter
        objIzvestaj.Orientacija = Orient
        objIzvestaj.PostTekRep(cmd)

        ' Codes passed, in order: PodgotvenaCena (price code), StandKolSt, PodLista (underline
        ' code), PrikDevCena, PrikKolic as given, NovaStranaSt, VidP (ordering) and StavkiSt.
        objIzvestaj.TopListaProdKup(PodgotvenaCena, StandKolSt, PodLista, PrikDevCena, PrikKolic, NovaStranaSt, VidP, StavkiSt)

        objIzvestaj.Startuvaj()
        ' Only "E" and "G" show the form. For any other EkranPrinter value, Startuvaj runs and
        ' Show is not called here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            objIzvestaj.Show()
        End If

    End Sub

#End Region

End Class
