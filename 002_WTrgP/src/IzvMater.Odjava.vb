' Builds and launches a material report from a large set of filter and display options. The method
' first requires an organisational unit or a unit group, then uses its flags to choose the stored
' procedure, the data-source name and the report layout. It turns the enum options into
' single-letter codes and builds three header texts from lookups and filter values. It then fills
' a stored-procedure SqlCommand, sending each empty string filter as DBNull. Finally it hands the
' command and the codes to an IzvPreglMater form in a fixed sequence and starts it.
Imports System.Data.SqlClient

Partial Public Class IzvMater

#Region "Odjava na materijalno"


    ''' <summary>
    ''' Shared entry point that returns nothing and works through its side effects: it shows a
    ''' message and stops, or it configures, starts and possibly shows a report form. It relies on
    ''' the shared connection cn and the timeout from TekOpc, and its date and numeric strings are
    ''' converted with library calls that throw on bad text.
    ''' </summary>
    Public Shared Sub Odjava(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
    ByVal DatDokOd As String, _
    ByVal DatDokDo As String, _
    ByVal Podred As Podreduvanje, _
    ByVal Danok As DaNe, _
    ByVal ArtikalOd As String, _
    ByVal ArtikalDo As String, _
    ByVal DatNalOd As String, _
    ByVal DatNalDo As String, _
    ByVal Komintent As String, _
    ByVal Grupa As String, _
    ByVal Podgrupa As String, _
    ByVal Lokacija As String, _
    ByVal Vredn As DaNe, _
    ByVal SoVredSaldo As DaNe, _
    ByVal GOrgEd As String, _
    ByVal SoStavki As DaNe, _
    ByVal sKojRep As KakovReport, _
    ByVal Brand As String, _
    ByVal PoOrgEd As DaNe, _
    ByVal PrikVredVlez As DaNe, _
    ByVal VklPren As DaNe, _
    ByVal PrikRazl As DaNe, _
    ByVal KojaRazl As KojaZaliha, _
    ByVal DozvArt As DaNe, _
    ByVal DobOdKatart As DaNe, _
    ByVal ZBrand As String, _
    ByVal wKojaCena As KojaCena, _
    ByVal Aktivni As DaNe, _
    ByVal spOdjava As DaNe, _
    ByVal BrzaOdjava As DaNe, _
    ByVal SiteArt As String, _
    ByVal KoiArt As String, _
    ByVal AktArt As String, _
    ByVal Drugo1 As String, _
    ByVal Drugo2 As String, _
    ByVal Drugo3 As String, _
    ByVal Drugo4 As String, _
    ByVal Drugo5 As String, _
    ByVal Drugo6 As String, _
    ByVal Drugo7 As String, _
    ByVal VklDokPop As DaNe, _
    ByVal Div As String, _
    ByVal KojCen As String)

        Dim Izborno As String
        Dim cmd As New SqlCommand
        Dim NazivNaIzvestajOE As String
        Dim NazivNaIzvestajPar As String
        Dim Primarna As Greski
        Dim SqlNazSP As String, RepName As String, RepNameR As String
        Dim PodredStr As String, SaldoStr As String, SoSvk As String
        Dim PoOE As String
        Dim VredOdjava As String
        Dim KoiArtikli As String
        Dim KVredZal As String
        Dim BezPromOdPren As String
        Dim BezPromOdPopis As String
        Dim SoPrenos As String
        Dim DobOd As String
        Dim AktDanok As String
        Dim KCena As String
        Dim PrerRasp As String
        Dim SoDozvArt As String

        ' These defaults are what the procedure and form receive when no flag overrides them. With
        ' every optional flag off, the procedure is sp_stavr_prom_art_n with price code "D",
        ' supplier source "K" and value code "S". RepNameR is always reassigned by the branches
        ' below.
        SqlNazSP = "sp_stavr_prom_art_n"
        RepName = "sp_stavr_prom_art_n"
        NazivNaIzvestajOE = "ODJAVA"
        AktDanok = "D"
        RepNameR = "crOdjava"
        SaldoStr = "N"
        SoSvk = "N"
        PoOE = "N"
        KoiArtikli = ""
        PrerRasp = ""
        VredOdjava = "N"
        SoPrenos = "D"
        BezPromOdPren = "N"
        KVredZal = "S"
        SoDozvArt = "N"
        DobOd = "K"
        KCena = "D"
        BezPromOdPopis = "N"

        ' At least one unit filter is required, otherwise a keyed message is shown and nothing is
        ' built. If both are given, the header uses SifOrgEd, but both values are still passed as
        ' parameters.
        If SifOrgEd = "" And GOrgEd = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If

        ' The layout depends on two things: whether differences are shown and whether the report
        ' is standard. For example, PrikRazl=Da with a non-standard report gives crOdjavaR.
        ' KVredZal keeps "S" when KojaRazl is none of the three values tested.
        If PrikRazl = DaNe.Da Then
            If sKojRep = KakovReport.Standarden Then
                RepNameR = "crOdjavaStR"
            Else
                RepNameR = "crOdjavaR"
            End If
            If KojaRazl = KojaZaliha.Negativni Then
                KVredZal = "M"
            ElseIf KojaRazl = KojaZaliha.Pozitivni Then
                KVredZal = "P"
            ElseIf KojaRazl = KojaZaliha.NeNula Then
                KVredZal = "R"
            End If
        Else
            If sKojRep = KakovReport.Standarden Then
                RepNameR = "crOdjavaSt"
            Else
                RepNameR = "crOdjava"
            End If
        End If
        ' spOdjava wins over BrzaOdjava and replaces the layout chosen above. For example,
        ' PrikRazl=Ne with a standard report gives crOdjavaStR2, not crOdjavaSt. BrzaOdjava
        ' changes only the procedure, so RepName stays sp_stavr_prom_art_n.
        If spOdjava = DaNe.Da Then
            SqlNazSP = "sp_Odjava"
            RepName = "sp_Odjava"
            If sKojRep = KakovReport.Standarden Then
                RepNameR = "crOdjavaStR2"
            Else
                RepNameR = "crOdjavaR2"
            End If
        ElseIf BrzaOdjava = DaNe.Da Then
            SqlNazSP = "sp_Odjava_View"
        End If

        ' The flags below map Da/Ne to the "D"/"N" letters that the form methods expect.
        If PrikVredVlez = DaNe.Da Then
            VredOdjava = "D"
        End If

        If DozvArt = DaNe.Da Then
            SoDozvArt = "D"
        End If

        If SoVredSaldo = DaNe.Da Then
            SaldoStr = "D"
        Else
            SaldoStr = "N"
        End If

        If Podred = Podreduvanje.PoIme Then
            PodredStr = "I"
        Else
            PodredStr = "S"
        End If

        If SoStavki = DaNe.Da Then
            SoSvk = "D"
        End If

        If PoOrgEd = DaNe.Da Then
            PoOE = "D"
        End If

        ' Leaving out transfers changes three things: it clears SoPrenos, it sets the procedure
        ' flag, and it starts the PrerRasp description. Later lines add vbCrLf in front of each
        ' part, so PrerRasp may begin with a line break. It is trimmed when passed on.
        If VklPren = DaNe.Ne Then
            SoPrenos = "N"
            BezPromOdPren = "D"
            PrerRasp = "bez prenosnici"
        End If
        If VklDokPop = DaNe.Ne Then
            BezPromOdPopis = "D"
            PrerRasp = PrerRasp & vbCrLf & "bez dok. od popis"
        End If
        ' Both branches add a line, so PrerRasp always holds at least a supplier-source line.
        If DobOdKatart = DaNe.Ne Then
            DobOd = "S"
            PrerRasp = PrerRasp & vbCrLf & "Dobavuva~ od dokument"
        Else
            PrerRasp = PrerRasp & vbCrLf & "Dobavuva~ od {ifrovnik na artikli"
        End If
        ' The price choice applies only outside sp_Odjava. In that mode KCena stays "D", no price
        ' line is added, and @KojaCena is not sent, yet KCena still reaches Prikazi.
        If spOdjava = DaNe.Ne Then
            If wKojaCena = KojaCena.NabCena Then
                KCena = "N"
                PrerRasp = PrerRasp & vbCrLf & "Posledni nabavni ceni"
            ElseIf wKojaCena = KojaCena.NNabCena Then
                KCena = "P"
                PrerRasp = PrerRasp & vbCrLf & "Prose~ni nabavni ceni"
            Else
                PrerRasp = PrerRasp & vbCrLf & "Proda`ni ceni"
            End If
        End If
        If Aktivni = DaNe.Da Then
            PrerRasp = PrerRasp & vbCrLf & "Aktivni artikli"
        End If

        ' AktDanok is set only here, and Izborno starts with an upper-cased resource text for the
        ' tax mode.
        If Danok = DaNe.Da Then
            AktDanok = "D"
            Izborno = UCase(resOpisi.GetStrRob("p-sodanok")) & vbCrLf
        ElseIf Danok = DaNe.Ne Then
            AktDanok = "N"
            Izborno = UCase(resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
        End If

        ' Each lookup adds a header line only when Podigni returns True. An unknown code leaves
        ' its line out without any message.
        Dim Bazaoe As BazaOrgEd

        If SifOrgEd <> "" Then
            Bazaoe = New BazaOrgEd
            If Bazaoe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Primarna) Then NazivNaIzvestajPar = NazivNaIzvestajPar & SifOrgEd & " " & Bazaoe.ImeOE & vbCrLf
        ElseIf GOrgEd <> "" Then
            Dim BazaGrOrgEd = New BazaGrOrg
            If BazaGrOrgEd.Podigni(GOrgEd, PodigniOpcii.Postoecki, Primarna) Then NazivNaIzvestajPar = NazivNaIzvestajPar & GOrgEd & " " & BazaGrOrgEd.ImeGrOrg & vbCrLf
        End If

        ' Both dates are formatted through Konv.DateTimeVoDat. The range line is added when the
        ' from-date is set, even if the to-date is empty.
        If DatDokOd <> "" Then
            NazivNaIzvestajPar = NazivNaIzvestajPar & "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        End If

        If DatNalOd <> "" Then
            NazivNaIzvestajPar = NazivNaIzvestajPar & "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
        End If

        ' The article range has no trailing line break, unlike the other header lines.
        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            NazivNaIzvestajPar = NazivNaIzvestajPar & "Artikli od " & ArtikalOd & " do " & ArtikalDo
        End If

        ' The customer name is trimmed and goes into Izborno, not into the unit header.
        If Komintent <> "" Then
            Dim Bazak = New BazaKomint
            If Bazak.Podigni(Komintent, PodigniOpcii.Postoecki, Primarna) Then Izborno = Izborno & Komintent & " " & Bazak.ImeKup.Trim & vbCrLf
        End If

        If Grupa <> "" Then
            Izborno = Izborno & "Grupa na artikli: " & Grupa
        End If

        If Podgrupa <> "" Then
            Izborno = Izborno & vbCrLf & "Podgrupi: " & Podgrupa
        End If

        ' Brand and second-brand names build KoiArtikli, which the form receives trimmed.
        If Brand <> "" Then
            Dim Brnd As New BazaBrand
            If Brnd.Podigni(Brand, PodigniOpcii.Postoecki, Primarna) Then
                KoiArtikli = KoiArtikli & Brand & " " & Brnd.ImeBrend
            End If
        End If

        If ZBrand <> "" Then
            Dim ZBr As New BazaZbBrand
            If ZBr.Podigni(ZBrand, PodigniOpcii.Postoecki, Primarna) Then
                KoiArtikli = KoiArtikli & vbCrLf & ZBrand & " " & ZBr.ImeBrend
            End If
        End If

        ' The command uses the shared connection and the procedure chosen above, with the large
        ' timeout from TekOpc.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlNazSP

            ' These four codes are always sent, whatever procedure was chosen.
            .Parameters.Add(New SqlParameter("@BezPromOdPren", BezPromOdPren))
            .Parameters.Add(New SqlParameter("@BezPromOdPopis", BezPromOdPopis))
            .Parameters.Add(New SqlParameter("@SoDozvArt", SoDozvArt))
            .Parameters.Add(New SqlParameter("@DobavOd", DobOd))

            ' The unit code is sent as a 16-bit integer. Convert.ToInt16 throws on non-numeric
            ' text or on values beyond the Int16 range.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", GOrgEd))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            ' Only sp_stavr_prom_art_n receives the order dates, the document to-date and the
            ' price code. sp_Odjava and sp_Odjava_View get @Datum_Dok_Od as their only date.
            ' Convert.ToDateTime parses with the current culture.
            If spOdjava = DaNe.Ne AndAlso BrzaOdjava = DaNe.Ne Then
                If DatNalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
                End If

                If DatNalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If

                If DatDokDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
                End If

                .Parameters.Add(New SqlParameter("@KojaCena", KCena))
            End If

            ' The document from-date is sent for every procedure.
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            ' AktDanok starts as "D" and is only ever set to "D" or "N", so @SoDDV receives a
            ' letter in every path.
            If AktDanok = "" Then
                .Parameters.Add(New SqlParameter("@SoDDV", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SoDDV", AktDanok))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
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

            ' Brand-type codes are converted through Konv.ObjVoInt, while article codes and group
            ' codes are sent as the strings given.
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.ObjVoInt(Brand)))
            End If

            If ZBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Drg1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg1", Konv.ObjVoInt(ZBrand)))
            End If

            ' Active filtering sends "D" or NULL and never "N".
            If Aktivni = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@Aktiven", "D"))
            Else
                .Parameters.Add(New SqlParameter("@Aktiven", DBNull.Value))
            End If

            ' IIf evaluates both branches and returns Object, so the parameter value is either
            ' DBNull or the string. AktArt goes to @DozvArt, which is a separate parameter from
            ' @SoDozvArt.
            .Parameters.Add(New SqlParameter("@SiteArt", IIf(SiteArt = "", DBNull.Value, SiteArt)))
            .Parameters.Add(New SqlParameter("@KoiArt", IIf(KoiArt = "", DBNull.Value, KoiArt)))
            .Parameters.Add(New SqlParameter("@DozvArt", IIf(AktArt = "", DBNull.Value, AktArt)))

            ' Drugo1 through Drugo7 follow the same pattern: an empty string becomes NULL, and any
            ' other value is converted with Konv.ObjVoInt.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If

            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If

            ' Division and price-type codes end the parameter list and use the same empty-to-NULL
            ' rule.
            If Div = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            If KojCen = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipC", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_TipC", Konv.ObjVoInt(KojCen)))
            End If

            ' The form receives both report names and the three header texts built above. The unit
            ' and customer codes are set on it separately.
            Dim frmIzvPreg As New IzvPreglMater(RepNameR, RepName, NazivNaIzvestajOE, NazivNaIzvestajPar, Izborno)
            frmIzvPreg.gSifraOe = SifOrgEd
            frmIzvPreg.gNekojParam = Komintent.Trim

            frmIzvPreg.Text = NazivNaIzvestajOE
            frmIzvPreg.OutPutNa = EkranPrinter
            frmIzvPreg.Orientacija = "P"
            ' The command is attached first, then the options. OdjavaR runs only when differences
            ' are shown, and PrikOpis runs only for the standard layout. Startuvaj comes after all
            ' configuration. The form is displayed only for output "E" or "G". Any other
            ' EkranPrinter value still starts the report but does not call Show.
            frmIzvPreg.PostTekRep(cmd)
            frmIzvPreg.Odjava(PodredStr, SaldoStr, SoSvk, KoiArtikli.Trim, PrerRasp.Trim, PoOE, VredOdjava, SoPrenos, PrikRazl, BezPromOdPopis)
            If PrikRazl = DaNe.Da Then frmIzvPreg.OdjavaR(KVredZal, PodredStr)
            frmIzvPreg.Prikazi(KCena)
            If sKojRep = KakovReport.Standarden Then frmIzvPreg.PrikOpis(SoDozvArt)
            frmIzvPreg.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then frmIzvPreg.Show()
        End With
    End Sub
#End Region

End Class
