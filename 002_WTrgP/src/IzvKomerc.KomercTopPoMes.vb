' Runs the monthly sales-by-salesperson report, or by brand when the caller asks for grouping by
' subgroup, through the stored procedure sp_Prod_KomercPoMes. KomercTopPoMes turns the caller's
' filter strings into named SQL parameters, sending DBNull for each filter left empty. It also
' builds header texts: the account code with its name, and the brand range.
' IzvPreglOpisi.PopolniOpisi then fills the filter description lines. An IzvPreglKomerc report
' object is then given the command, its grouping mode and its output target, and is started, with
' Show called only for the "E" and "G" targets.
Imports System.Data.SqlClient
Partial Public Class IzvKomerc

#Region "Izveshtaj po komercijalisti/brendovi - Pregled po meseci"
    ''' <summary>
    ''' Nearly every filter arrives as text, and an empty string means "no filter". PrikaziPo picks
    ''' salesperson or brand grouping, PodgCena picks the price kind, Razbij picks the D/N split
    ''' flag, and EkranPrinter picks the output target.
    ''' </summary>
    Public Shared Sub KomercTopPoMes(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrandOd As String, ByVal BrandDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal PodgCena As KojaCena, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Razbij As DaNe, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Objekti As String, ByVal KoiGradovi As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Pat As String, ByVal IstTek As String, ByVal PrikaziPo As Podreduvanje, ByVal TipDokProd As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim izvestaj As IzvPreglKomerc
        Dim izvest As IzvPreglOpisi
        Dim OrientRed As String
        Dim lMesTur As String
        Dim Opis1() As String
        Dim Greski As WTrgP.Greski
        Dim Razb, KoiCena As String
        Dim ImeRep, SpName, ImeRepTar As String


        ' The report name, procedure name and title are fixed here; only the title is swapped
        ' later for brand grouping.
        ImeRep = "crTopKomercPoMes"
        SpName = "sp_Prod_KomercPoMes"
        ImeRepTar = "PRODA@BA PO KOMERCIJALISTI PO MESECI"
        OrientRed = "L"
        Dim lKonto As String = ""

        Dim PoleReport As New IzvIfc.PolinjaReport
        Dim ifch As New IzvIfcKom
        Dim ListaBrendovi As String = ""
        ' Razb and toa start at "N" and "P"; they change only for DaNe.Da and
        ' Podreduvanje.PoPodgr, so every other value keeps these defaults.
        Razb = "N"

        Dim toa As String = "P"

        If Razbij = DaNe.Da Then
            Razb = "D"
        End If
        ' toa is sent as @PrikaziPo and again to TopKomercPoMes, so the query grouping and the
        ' report layout stay in step ("P" for salespeople, "B" for brands).
        If PrikaziPo = Podreduvanje.PoPodgr Then
            toa = "B"
            ImeRepTar = "PRODA@BA PO BRENDOVI PO MESECI"
        End If

        ' Maps the price choice to the code the procedure expects: Krajna gives "1", SoRabat gives
        ' "2", Osnovna gives "3" and DeviznaNPS gives "4".
        If PodgCena = KojaCena.Krajna Then
            KoiCena = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            KoiCena = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            KoiCena = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            KoiCena = "4"
        End If

        ' The account text for the header is built only when Podigni finds the account. For
        ' example, Konto "1200" with ImeKup "X" gives "1200 X"; a lookup that fails leaves lKonto
        ' as "". The @Kto filter below still uses Konto either way.
        If Konto <> "" Then
            Dim Kontna As New BazaKomint
            If Kontna.Podigni(Konto, PodigniOpcii.Postoecki, Greski) = True Then
                lKonto = lKonto + Konto + " " + Kontna.ImeKup
            End If
        End If

        ' Brand header: a label found through NajdiPoleReportIma is joined directly to the code
        ' with no added space, otherwise a default wording is used. For example, with no labels,
        ' BrandOd "5" and BrandDo "" give "Brendovi od 5 do ". This text uses the raw strings, so
        ' it can show a range even when the brand parameters below go out as DBNull.
        If BrandOd <> "" OrElse BrandDo <> "" Then
            If ifch.NajdiPoleReportIma("kkBrandOd", PoleReport) = True Then
                ListaBrendovi = PoleReport.Tekst + BrandOd
            Else
                ListaBrendovi = "Brendovi od " + BrandOd
            End If
            If ifch.NajdiPoleReportIma("kkBrandDo", PoleReport) = True Then
                ListaBrendovi = ListaBrendovi + PoleReport.Tekst + BrandDo
            Else
                ListaBrendovi = ListaBrendovi + " do " + BrandDo
            End If
        End If

        With cmd
            .Connection = cn
            ' The timeout comes from TekOpc.TimeOutGolem rather than the default, since this
            ' procedure aggregates a whole period month by month.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so the order
            ' of the Add calls below does not matter; only the names must match the procedure.
            .Parameters.Clear()
            .CommandText = SpName

            Dim prm1 As New SqlParameter("@PrikaziPo", toa)
            .Parameters.Add(prm1)

            Dim prm9 As New SqlParameter("@KojaCena", KoiCena)
            .Parameters.Add(prm9)

            ' Each optional filter follows the same pattern: an empty string becomes DBNull,
            ' otherwise the value is converted or passed as text. Each If and Else branch is its
            ' own scope, so names such as prm10, prm25 or prm10o can be declared again in later
            ' blocks without clashing.
            If SifOrgEd = "" Then
                Dim prm10 As New SqlParameter("@Sifra_OE", DBNull.Value)
                .Parameters.Add(prm10)
            Else
                Dim prm10 As New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd))
                .Parameters.Add(prm10)
            End If

            If KoiOrgEd = "" Then
                Dim prm11 As New SqlParameter("@KoiOE", DBNull.Value)
                .Parameters.Add(prm11)
            Else
                Dim prm11 As New SqlParameter("@KoiOE", KoiOrgEd)
                .Parameters.Add(prm11)
            End If

            ' The Pod1 to Pod5 codes go through Konv.TxtVoInt16, while the Drugo1 to Drugo5 values
            ' below go through Konv.ObjVoInt.
            If Pod1 = "" Then
                Dim prm25 As New SqlParameter("@Pod1", DBNull.Value)
                .Parameters.Add(prm25)
            Else
                Dim prm25 As New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1))
                .Parameters.Add(prm25)
            End If
            If Pod2 = "" Then
                Dim prm26 As New SqlParameter("@Pod2", DBNull.Value)
                .Parameters.Add(prm26)
            Else
                Dim prm26 As New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2))
                .Parameters.Add(prm26)
            End If
            If Pod3 = "" Then
                Dim prm27 As New SqlParameter("@Pod3", DBNull.Value)
                .Parameters.Add(prm27)
            Else
                Dim prm27 As New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3))
                .Parameters.Add(prm27)
            End If
            If Pod4 = "" Then
                Dim prm28 As New SqlParameter("@Pod4", DBNull.Value)
                .Parameters.Add(prm28)
            Else
                Dim prm28 As New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4))
                .Parameters.Add(prm28)
            End If
            If Pod5 = "" Then
                Dim prm29 As New SqlParameter("@Pod5", DBNull.Value)
                .Parameters.Add(prm29)
            Else
                Dim prm29 As New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5))
                .Parameters.Add(prm29)
            End If

            If Drugo1 = "" Then
                Dim prm30 As New SqlParameter("@Drugo1", DBNull.Value)
                .Parameters.Add(prm30)
            Else
                Dim prm30 As New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1))
                .Parameters.Add(prm30)
            End If
            If Drugo2 = "" Then
                Dim prm31 As New SqlParameter("@Drugo2", DBNull.Value)
                .Parameters.Add(prm31)
            Else
                Dim prm31 As New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2))
                .Parameters.Add(prm31)
            End If
            If Drugo3 = "" Then
                Dim prm25 As New SqlParameter("@Drugo3", DBNull.Value)
                .Parameters.Add(prm25)
            Else
                Dim prm25 As New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3))
                .Parameters.Add(prm25)
            End If
            If Drugo4 = "" Then
                Dim prm26 As New SqlParameter("@Drugo4", DBNull.Value)
                .Parameters.Add(prm26)
            Else
                Dim prm26 As New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4))
                .Parameters.Add(prm26)
            End If
            If Drugo5 = "" Then
                Dim prm27 As New SqlParameter("@Drugo5", DBNull.Value)
                .Parameters.Add(prm27)
            Else
                Dim prm27 As New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5))
                .Parameters.Add(prm27)
            End If

            If SifTip = "" Then
                Dim prm14 As New SqlParameter("@Sifra_Tip", DBNull.Value)
                .Parameters.Add(prm14)
            Else
                Dim prm14 As New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip))
                .Parameters.Add(prm14)
            End If

            If ArtOd = "" Then
                Dim prm12 As New SqlParameter("@Sifra_Art_Od", DBNull.Value)
                .Parameters.Add(prm12)
            Else
                Dim prm12 As New SqlParameter("@Sifra_Art_Od", ArtOd)
                .Parameters.Add(prm12)
            End If

            If ArtDo = "" Then
                Dim prm13 As New SqlParameter("@Sifra_Art_Do", DBNull.Value)
                .Parameters.Add(prm13)
            Else
                Dim prm13 As New SqlParameter("@Sifra_Art_Do", ArtDo)
                .Parameters.Add(prm13)
            End If

            ' Convert.ToDateTime parses with the current culture and throws FormatException on
            ' text it cannot read. Only an empty string avoids the conversion.
            If DatOd = "" Then
                Dim prm2 As New SqlParameter("@Datum_Od", DBNull.Value)
                .Parameters.Add(prm2)
            Else
                Dim prm2 As New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd))
                .Parameters.Add(prm2)
            End If

            If DatDo = "" Then
                Dim prm3 As New SqlParameter("@Datum_Do", DBNull.Value)
                .Parameters.Add(prm3)
            Else
                Dim prm3 As New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo))
                .Parameters.Add(prm3)
            End If

            ' @PoKojDatum, like @PrikaziPo, @RazbijSostav and @KomercKako, is always sent as
            ' given, with no DBNull mapping.
            Dim PoKojD As New SqlParameter("@PoKojDatum", PoKojDatum)
            .Parameters.Add(PoKojD)

            ' The brand bounds are tested by their integer value rather than by emptiness, so a
            ' code that converts to 0 is sent as DBNull, which means no brand bound.
            If Konv.TxtVoInt(BrandOd) = 0 Then
                Dim prm6 As New SqlParameter("@Sifra_Brand_Od", DBNull.Value)
                .Parameters.Add(prm6)
            Else
                Dim prm6 As New SqlParameter("@Sifra_Brand_Od", Konv.TxtVoInt16(BrandOd))
                .Parameters.Add(prm6)
            End If

            If Konv.TxtVoInt(BrandDo) = 0 Then
                Dim prm7 As New SqlParameter("@Sifra_Brand_Do", DBNull.Value)
                .Parameters.Add(prm7)
            Else
                Dim prm7 As New SqlParameter("@Sifra_Brand_Do", Konv.TxtVoInt16(BrandDo))
                .Parameters.Add(prm7)
            End If

            ' Customer and article codes, account, group, subgroup, location and customer type are
            ' passed as text without conversion.
            If KupOd = "" Then
                Dim prm17 As New SqlParameter("@Sifra_Kup_Od", DBNull.Value)
                .Parameters.Add(prm17)
            Else
                Dim prm17 As New SqlParameter("@Sifra_Kup_Od", KupOd)
                .Parameters.Add(prm17)
            End If
            If KupDo = "" Then
                Dim prm18 As New SqlParameter("@Sifra_Kup_Do", DBNull.Value)
                .Parameters.Add(prm18)
            Else
                Dim prm18 As New SqlParameter("@Sifra_Kup_Do", KupDo)
                .Parameters.Add(prm18)
            End If
            If Konto = "" Then
                Dim prm19 As New SqlParameter("@Kto", DBNull.Value)
                .Parameters.Add(prm19)
            Else
                Dim prm19 As New SqlParameter("@Kto", Konto)
                .Parameters.Add(prm19)
            End If

            If Grupa = "" Then
                Dim prm20 As New SqlParameter("@Sifra_Gr", DBNull.Value)
                .Parameters.Add(prm20)
            Else
                Dim prm20 As New SqlParameter("@Sifra_Gr", Grupa)
                .Parameters.Add(prm20)
            End If
            If Podgr = "" Then
                Dim prm21 As New SqlParameter("@Sifra_Podg", DBNull.Value)
                .Parameters.Add(prm21)
            Else
                Dim prm21 As New SqlParameter("@Sifra_Podg", Podgr)
                .Parameters.Add(prm21)
            End If
            If Lokac = "" Then
                Dim prm22 As New SqlParameter("@Lokacija", DBNull.Value)
                .Parameters.Add(prm22)
            Else
                Dim prm22 As New SqlParameter("@Lokacija", Lokac)
                .Parameters.Add(prm22)
            End If

            If TipKup = "" Then
                Dim prm23 As New SqlParameter("@Tipkup", DBNull.Value)
                .Parameters.Add(prm23)
            Else
                Dim prm23 As New SqlParameter("@Tipkup", TipKup)
                .Parameters.Add(prm23)
            End If

            Dim prm18s As New SqlParameter("@RazbijSostav", Razb)
            .Parameters.Add(prm18s)

            ' Objekti, KoiGradovi and Regioni are forwarded unchanged as single strings.
            If Objekti = "" Then
                Dim prm10o As New SqlParameter("@Sifra_Obj", DBNull.Value)
                .Parameters.Add(prm10o)
            Else
                Dim prm10o As New SqlParameter("@Sifra_Obj", Objekti)
                .Parameters.Add(prm10o)
            End If

            If KoiGradovi = "" Then
                Dim prm10o As New SqlParameter("@Sifra_Grad", DBNull.Value)
                .Parameters.Add(prm10o)
            Else
                Dim prm10o As New SqlParameter("@Sifra_Grad", KoiGradovi)
                .Parameters.Add(prm10o)
            End If

            If Regioni = "" Then
                Dim prm10r As New SqlParameter("@Koi_Regioni", DBNull.Value)
                .Parameters.Add(prm10r)
            Else
                Dim prm10r As New SqlParameter("@Koi_Regioni", Regioni)
                .Parameters.Add(prm10r)
            End If

            ' Pat is the only one of these later filters converted to a number, through
            ' Konv.ObjVoInt.
            If Pat = "" Then
                Dim prm10o As New SqlParameter("@Sifra_Pat", DBNull.Value)
                .Parameters.Add(prm10o)
            Else
                Dim prm10o As New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat))
                .Parameters.Add(prm10o)
            End If

            ' IstTek goes straight to @KomercKako and is also passed to PopolniOpisi below, so the
            ' description matches the query.
            Dim prm10T As New SqlParameter("@KomercKako", IstTek)
            .Parameters.Add(prm10T)

            If TipDokProd = "" Then
                Dim prm31d As New SqlParameter("@TipDokProd", DBNull.Value)
                .Parameters.Add(prm31d)
            Else
                Dim prm31d As New SqlParameter("@TipDokProd", TipDokProd)
                .Parameters.Add(prm31d)
            End If
        End With

        ' The report receives the header texts built above, lKonto and ListaBrendovi, together
        ' with the report name, procedure name and title.
        izvestaj = New IzvPreglKomerc(ImeRep, SpName, ImeRepTar, lKonto, ListaBrendovi)
        ' ImaFlaOpisi is switched on so the description lines assigned to FlaOpisi below are used.
        izvestaj.ImaFlaOpisi = True
        'Napolni opisi


        izvest = New IzvPreglOpisi

        ' PopolniOpisi takes its arguments by position, so each filter must sit in the slot its
        ' signature expects. The literal "" and DaNe.Ne values fill slots for filters this report
        ' does not offer. Opis1 is handed in unsized and is read straight after the call.
        Call IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", "", DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, Regioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", Razb, PoKojDatum, IstTek, "", "", KoiCena, Objekti, "", "", DaNe.Ne, "", Opis1, "", "")

        ' FlaOpisi gets whatever Opis1 holds after PopolniOpisi returns.
        izvestaj.FlaOpisi = Opis1

        ' The title is the one chosen above, either the salesperson or the brand variant,
        ' depending on PrikaziPo.
        izvestaj.Text = ImeRepTar
        izvestaj.OutPutNa = EkranPrinter
        ' OrientRed was fixed to "L" above.
        izvestaj.Orientacija = OrientRed

        ' The fully built command is handed over here, before the layout call and before
        ' Startuvaj.
        izvestaj.PostTekRep(cmd) 'prasman

        ' toa is the same "P" or "B" value that was sent as @PrikaziPo.
        izvestaj.TopKomercPoMes(toa)

        izvestaj.Startuvaj()

        ' Show is called only for the "E" and "G" targets; for any other EkranPrinter value,
        ' Startuvaj is the last call made.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izvestaj.Show()
        End If

    End Sub 'KomercTopPoMes

#End Region
End Class
