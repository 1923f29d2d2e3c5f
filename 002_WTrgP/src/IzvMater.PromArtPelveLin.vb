' Builds and runs several material reports as stored-procedure calls on the shared connection cn.
' Each shared sub turns its filter arguments into header text, using the Baza lookup classes to
' add names to codes, and fills one SqlCommand in which an empty filter string becomes a DBNull
' parameter. It then creates an IzvPreglMater form and calls it in a fixed order: first the output
' target and layout settings, then PostTekRep with the command, then Startuvaj, and Show only when
' EkranPrinter is "E" or "G". PromArtPelveLin also passes filter descriptions and calls Prikazi
' before Startuvaj. The subs keep no state between calls beyond what they read from cn and TekOpc.
Partial Public Class IzvMater


    ''' <summary>
    ''' Builds and runs the item turnover report by colour and size. Every filter string may be
    ''' empty, which means no value for that filter. With SpecIzvProdPelveLin = Da, both the warehouse
    ''' and the sales group are required, and the sub exits with a message if either is missing.
    ''' </summary>
    Public Shared Sub PromArtPelveLin(ByVal EkranPrinter As String, ByVal KoiOeMag As String, ByVal KoiOeProd As String, _
        ByVal SiteDatumi As Boolean, ByVal DatumOd As Date, ByVal DatumDo As Date, _
        ByVal Art As String, ByVal SifBoja As String, ByVal SifVel As String, _
        ByVal Gr As String, ByVal Podg As String, _
        ByVal Brand As String, ByVal Lok As String, ByVal Div As String, _
        ByVal APod1 As String, _
            ByVal APod2 As String, ByVal APod3 As String, ByVal APod4 As String, _
            ByVal APod5 As String, _
            ByVal APod6 As String, ByVal APod7 As String, ByVal Valuta As String, _
            ByVal PrikVal As DaNe, _
            ByVal SpecIzvProdPelveLin As DaNe, ByVal Sifra_OE As String, ByVal SamoPromet As Boolean, ByVal CasOd As String, ByVal CasDo As String)

        Dim CSQuery As New SqlClient.SqlCommand
        Dim frmRep As IzvPreglMater
        Dim Opisi As IzvPreglOpisi
        Dim Par1, Par2, NazivRep, CritDaNe As String
        Dim NazivProc As String
        Dim F1 As String
        Dim FlaOpisi() As String
        Dim gr1OrgBaza As BazaGrOrg
        Dim boiBaza As BazaBoja
        Dim velBaza As BazaVelicina
        Dim gBaza As BazaDrugoX
        Dim dBaza As BazaDrugoX
        Dim sekDrgBaza As BazaDrugoX
        Dim Gres As Greski
        Dim MagBaza As BazaGrOrg
        Dim ProdBaza As BazaGrOrg
        Dim HBaza As BazaOrgEd
        Dim ArtBaza As BazaArtikl

        ' These report and procedure names are used whenever SpecIzvProdPelveLin is not Ne. The
        ' check below replaces both for Ne, and the same parameter list is then sent to whichever
        ' procedure is chosen.
        NazivRep = "crPromArtPelveLin"
        NazivProc = "sp_Promet_BoiGolemini"


        Par1 = "PROMET NA ARTIKLI PO BOI I GOLEMINI"
        F1 = ""
        Par2 = ""

        ' CritDaNe is "D" when currency display is requested and "N" otherwise. It reaches the
        ' form only through Prikazi, after the command has been attached.
        CritDaNe = Konv.ObjVoStr(IIf(PrikVal = DaNe.Da, "D", "N"))

        If SpecIzvProdPelveLin = DaNe.Ne Then
            NazivRep = "crNemaTakov"
            NazivProc = "sp_Promet_Izlez_BoiGolemini"
        End If

        ' This check runs before any lookup or command setup, so the early Exit Sub creates no
        ' form and runs no query.
        If SpecIzvProdPelveLin = DaNe.Da Then
            If KoiOeMag = "" Then
                Msg.Por("VnGOrgEd-Mag")
                Exit Sub
            End If
            If KoiOeProd = "" Then
                Msg.Por("VnGOrgEd-Prod")
                Exit Sub
            End If
        End If

        ' A single BazaGrOrg instance serves both lookups, so the warehouse name must be copied
        ' into F1 before the second Podigni replaces ImeGrOrg. If only the sales-group lookup
        ' succeeds, F1 begins with vbCrLf, and F1.Trim when the form is built removes it.
        gr1OrgBaza = New BazaGrOrg
        If gr1OrgBaza.Podigni(KoiOeMag, PodigniOpcii.Postoecki, Gres) Then
            F1 = "Gr.Org.ed. mag.: " & KoiOeMag & " " & gr1OrgBaza.ImeGrOrg
        End If

        If gr1OrgBaza.Podigni(KoiOeProd, PodigniOpcii.Postoecki, Gres) Then
            F1 = F1 & vbCrLf & "Gr.Org.ed. prod.: " & KoiOeProd & " " & gr1OrgBaza.ImeGrOrg
        End If

        ' The time range goes into the header only when CasOd is set. CasDo is shown exactly as
        ' given.
        If CasOd <> "" Then
            F1 = F1 & vbCrLf & "^as od: " & CasOd & " do " & CasDo
        End If

        ' Par2 gathers the descriptions of colour, size and the extra attributes 6 and 7, and
        ' every entry after colour starts with vbCrLf. For example, with no colour and size "3"
        ' found, Par2 is vbCrLf & "3 name", and Trim later strips the leading break. APod1 to
        ' APod5 get no header line here; they reach the output only as parameters and as
        ' descriptions through PopolniOpisi.
        If SifBoja <> "" Then
            boiBaza = New BazaBoja
            If boiBaza.Podigni(SifBoja, PodigniOpcii.Postoecki, Gres) Then
                Par2 = Par2 & SifBoja & " " & boiBaza.Ime
            End If
        End If 'boja

        If SifVel <> "" Then
            velBaza = New BazaVelicina
            If velBaza.Podigni(SifVel, PodigniOpcii.Postoecki, Gres) Then
                Par2 = Par2 & vbCrLf & SifVel & " " & velBaza.Ime
            End If
        End If 'velicina

        If APod6 <> "" Then
            gBaza = New BazaDrugoX
            gBaza.KoeDrugo = "6"

            If gBaza.Podigni(APod6, PodigniOpcii.Postoecki, Gres) Then
                Par2 = Par2 & vbCrLf & APod6 & "  " & gBaza.Ime
            End If
        End If '6

        If APod7 <> "" Then
            dBaza = New BazaDrugoX
            dBaza.KoeDrugo = "7"

            If dBaza.Podigni(APod7, PodigniOpcii.Postoecki, Gres) Then
                Par2 = Par2 & vbCrLf & APod7 & "  " & dBaza.Ime
            End If
        End If '7

        ' The command uses the long timeout TimeOutGolem. Because CommandType is StoredProcedure,
        ' SqlClient matches parameters by name, so the order of the Add calls below does not
        ' matter.
        With CSQuery
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivProc

            ' Sifra_OE, colour, size, brand, division and every APod value are converted with
            ' Konv.ObjVoInt. Warehouse, sales group, item, group, subgroup, location and currency
            ' are passed as strings.
            If Sifra_OE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
            End If

            ' When SiteDatumi is True, neither date parameter is added, so the procedure receives
            ' no @Datum_Od or @Datum_Do argument at all.
            If SiteDatumi = False Then

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatumDo))

            End If

            If KoiOeMag = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEMag", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEMag", KoiOeMag))
            End If
            If KoiOeProd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEProd", KoiOeProd))
            End If


            If Art = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Art))
            End If


            If Gr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If
            If SifBoja = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", Konv.ObjVoInt(SifBoja)))
            End If
            If SifVel = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", Konv.ObjVoInt(SifVel)))
            End If


            ' The Brand filter is sent under the name @Sifra_Drg.
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.ObjVoInt(Brand)))
            End If

            If Div = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            If APod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod1", Konv.ObjVoInt(APod1)))
            End If

            If APod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod2", Konv.ObjVoInt(APod2)))
            End If

            If APod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod3", Konv.ObjVoInt(APod3)))
            End If

            If APod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod4", Konv.ObjVoInt(APod4)))
            End If

            If APod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod5", Konv.ObjVoInt(APod5)))
            End If

            If APod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod6", Konv.ObjVoInt(APod6)))
            End If

            If APod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@APod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@APod7", Konv.ObjVoInt(APod7)))
            End If

            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If

            If Valuta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Valuta", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Valuta", Valuta))
            End If


            ' @SamoSoPromet is always sent: "D" when SamoPromet is True and "N" otherwise.
            .Parameters.Add(New SqlClient.SqlParameter("@SamoSoPromet", IIf(SamoPromet = True, "D", "N")))
            ' @CasOd and @CasDo are added together and only when CasOd is non-empty. CasDo is
            ' passed as given, even if it is empty.
            If CasOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@CasOd", CasOd))
                .Parameters.Add(New SqlClient.SqlParameter("@CasDo", CasDo))
            End If

        End With


        ' The form is built only after the command is complete. F1 is its fourth argument and Par2
        ' its fifth, and both are trimmed so that leading or trailing line breaks from the
        ' concatenation above are removed.
        frmRep = New IzvPreglMater(NazivRep, NazivProc, Par1, F1.Trim, Par2.Trim)
        ' ImaFlaOpisi is set here, and FlaOpisi is filled by PopolniOpisi and assigned to the form
        ' below, before PostTekRep and Prikazi run.
        frmRep.ImaFlaOpisi = True

        Opisi = New IzvPreglOpisi
        ' The positional argument list carries the item, group, subgroup, brand, location, APod1
        ' to APod5 and currency filters, with every DaNe flag set to Ne. The dates go in through
        ' Konv.ObjVoStr even when SiteDatumi is True and the query ignores them. FlaOpisi goes in
        ' uninitialised and is read back afterwards.
        IzvPreglOpisi.PopolniOpisi("", "", "", Konv.ObjVoStr(DatumOd), Konv.ObjVoStr(DatumDo), _
            "", "", "", "", "", "", Art, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Gr, DaNe.Ne, "", _
            Podg, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", _
            "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", Lok, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", APod1, DaNe.Ne, "", APod2, _
            DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", _
            DaNe.Ne, "", Valuta, "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        frmRep.FlaOpisi = FlaOpisi

        frmRep.Text = Par1
        frmRep.OutPutNa = EkranPrinter
        frmRep.Orientacija = "L"
        ' The command is attached before Prikazi and Startuvaj, because those calls come after the
        ' form holds it. Show runs only for the "E" and "G" targets; any other EkranPrinter value
        ' leaves the form unshown after Startuvaj.
        frmRep.PostTekRep(CSQuery)
        frmRep.Prikazi(CritDaNe)
        frmRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRep.Show()
        End If

    End Sub

    Public Shared Sub PreglCrrKodovi(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
        ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podgr As String)

        Dim CSQuery As New SqlClient.SqlCommand
        Dim frmRep As IzvPreglMater
        Dim Par1, Par2, NazivRep As String
        Dim NazivProc As String
        Dim F1 As String
        Dim MagBaza As BazaGrOrg
        Dim Gres As Greski
        Dim HBaza As BazaOrgEd
        Dim ArtBaza As BazaArtikl
        Dim ArtBaza1 As BazaArtikl

        ' The header is built from three parts. Par2 holds the organisational unit and always ends
        ' with the document date range, and Par1 holds the article range.
        NazivRep = "crSporedbaPoGod"
        NazivProc = "sp_PreglCrrKodovi"


        F1 = "PREGLED NA CRR KODOVI"
        Par1 = ""
        Par2 = ""


        ' OrgEd takes priority: KoiOE is looked up only when OrgEd is empty. Both filters are
        ' still sent as separate parameters below.
        If OrgEd <> "" Then
            HBaza = New BazaOrgEd
            If HBaza.Podigni(OrgEd, PodigniOpcii.Postoecki, Gres) Then
                Par2 = OrgEd & " " & HBaza.ImeOE & vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            MagBaza = New BazaGrOrg
            If MagBaza.Podigni(KoiOE, PodigniOpcii.Postoecki, Gres) Then
                Par2 = KoiOE & " " & MagBaza.ImeGrOrg & vbCrLf
            End If

        End If

        ' The article range text is assembled in pieces. With ArtOd "A1" and ArtDo "A9", both
        ' found, Par1 becomes "A1 name-A9 name" followed by vbCrLf. If only ArtDo is found, Par1
        ' starts with "-", which Trim does not remove.
        If ArtOd <> "" Then
            ArtBaza = New BazaArtikl
            If ArtBaza.Podigni(ArtOd, PodigniOpcii.Postoecki, Gres) Then
                Par1 = ArtOd & " " & ArtBaza.ImeArt

            End If
        End If

        If ArtDo <> "" Then
            ArtBaza1 = New BazaArtikl
            If ArtBaza1.Podigni(ArtDo, PodigniOpcii.Postoecki, Gres) Then
                Par1 = Par1 & "-" & ArtDo & " " & ArtBaza1.ImeArt & vbCrLf
            End If
        End If
        ' The dates are formatted for the header with Konv.DateTimeVoDat, and the same strings are
        ' converted with Convert.ToDateTime for the parameters. DatOd and DatDo must therefore be
        ' parseable dates, because Convert.ToDateTime throws a FormatException on text it cannot
        ' parse.
        Par2 = Par2 & "dok. od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)


        With CSQuery
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivProc

            ' Each filter uses IIf to send DBNull for an empty string. OrgEd is converted to an
            ' integer, while KoiOE, the article range and the subgroup are passed as text.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))

            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))


        End With


        ' Here the third constructor argument is the title text F1, and Par1 and Par2 carry the
        ' article and unit descriptions. Neither Text nor Orientacija is set before PostTekRep.
        frmRep = New IzvPreglMater(NazivRep, NazivProc, F1, Par1.Trim, Par2.Trim)

        frmRep.OutPutNa = EkranPrinter
        frmRep.PostTekRep(CSQuery)
        frmRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Item composition by colour. It reuses the crPromArtPelveLin layout with a different procedure.
    ''' There is no date filter and no orientation is set.
    ''' </summary>
    Public Shared Sub SostavArtPelveLin(ByVal EkranPrinter As String, ByVal Art As String, ByVal SifBoja As String)

        Dim CSQuery As New SqlClient.SqlCommand
        Dim frmRep As IzvPreglMater
        Dim Par1, Par2, CritDaNe, NazivRep As String
        Dim NazivProc As String
        Dim F1 As String
        Dim boiBaza As BazaBoja
        Dim Gres As Greski

        NazivRep = "crPromArtPelveLin"
        NazivProc = "sp_PregledSostavBoi"

        Par1 = "SOSTAVNICA NA ARTIKL PO BOI I GOLEMINI"
        F1 = ""
        Par2 = ""


        ' Only the colour is looked up for the header. The article code goes to the query but gets
        ' no description line, so F1 stays empty.
        If SifBoja <> "" Then
            boiBaza = New BazaBoja
            If boiBaza.Podigni(SifBoja, PodigniOpcii.Postoecki, Gres) Then
                Par2 = Par2 & SifBoja & " " & boiBaza.Ime
            End If
        End If 'boja


        With CSQuery
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivProc

            ' The procedure gets only @Sifra_Art and @Sifra_Boja, each sent as DBNull when empty.
            ' The colour is converted to an integer.
            If Art = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Art))
            End If

            If SifBoja = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", Konv.ObjVoInt(SifBoja)))
            End If


        End With

        ' The form is created with the same layout name that PromArtPelveLin uses. It gets no
        ' FlaOpisi and no Prikazi call, and Startuvaj follows PostTekRep directly.
        frmRep = New IzvPreglMater(NazivRep, NazivProc, Par1, F1.Trim, Par2.Trim)

        frmRep.Text = Par1
        frmRep.OutPutNa = EkranPrinter
        frmRep.PostTekRep(CSQuery)
        frmRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRep.Show()
        End If

    End Sub

    Public Shared Sub KnigaNaOruzje(ByVal EkranPrinter As String, ByVal VlIzl As VlezIzlez, ByVal OrgEd As String, _
    ByVal KoiOE As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
    ByVal APod1 As String)
        Dim CSQueryI As New SqlClient.SqlCommand
        Dim CSQueryV As New SqlClient.SqlCommand
        Dim frmRep As IzvPreglMater
        Dim par1, par2 As String
        Dim NazivRep As String
        Dim NazivProc As String
        Dim Podig As Boolean
        Dim Orientacija As String
        Dim HBaza As BazaOrgEd
        Dim MagBaza As BazaGrOrg
        Dim gBaza As BazaDrugoX
        Dim Gres As Greski
        Dim AA As String
        Dim F9 As String

        ' These are the settings for the Vlez case: report crKnigaOruzjeV, orientation "P" and the
        ' first title. The Izlez branch replaces the report, the title and the orientation.
        NazivRep = "crKnigaOruzjeV"
        NazivProc = "sp_KnigaOruzje"
        F9 = "KNIGA NA ORU@JE I MUNICIJA OD DOBAVUVA^I"
        par1 = ""
        par2 = ""
        Orientacija = "P"
        ' AA is "V" for Vlez and "I" for any other VlIzl value. It is sent as @VlIzl so that a
        ' single procedure serves both report variants.
        AA = Konv.ObjVoStr(IIf(VlIzl = VlezIzlez.Vlez, "V", "I"))

        If VlIzl = VlezIzlez.Izlez Then
            NazivRep = "crKnigaOruzjeI"
            F9 = "KNIGA NA PRODA@BA NA "
            Orientacija = "L"

            ' In the Izlez case APod1 is required, and this check exits before any lookup or
            ' command setup when it is empty.
            If APod1 = "" Then
                Msg.Por("VnVidOruz")
                Exit Sub
            End If
        End If

        If OrgEd <> "" Then
            HBaza = New BazaOrgEd
            Podig = HBaza.Podigni(OrgEd, PodigniOpcii.Postoecki, Gres)
            If Podig = True Then
                par2 = OrgEd & " " & HBaza.ImeOE
            End If
        End If

        ' par2 is assigned here rather than appended, so when OrgEd and KoiOE are both found, only
        ' the KoiOE description remains. The APod1 description is then appended after a vbCrLf.
        If KoiOE <> "" Then
            MagBaza = New BazaGrOrg
            Podig = MagBaza.Podigni(KoiOE, PodigniOpcii.Postoecki, Gres)
            If Podig = True Then
                par2 = KoiOE & " " & MagBaza.ImeGrOrg
            End If
        End If
        If APod1 <> "" Then
            gBaza = New BazaDrugoX
            gBaza.KoeDrugo = "1"
            Podig = gBaza.Podigni(APod1, PodigniOpcii.Postoecki, Gres)
            If Podig = True Then
                par2 = par2 & vbCrLf & APod1 & " " & gBaza.Ime
            End If
        End If

        ' The date line appears only when DatDokOd is set. On the command, each date is sent
        ' independently, as a DateTime or as DBNull.
        If DatDokOd <> "" Then
            par1 = "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
        End If

        ' This command uses TimeOutStd rather than TimeOutGolem. OrgEd and APod1 are converted to
        ' integers, while KoiOE is sent as text under @Sif_GrOrg.
        With CSQueryI
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivProc
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", AA))

            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", KoiOE))
            End If

            If APod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(APod1)))
            End If

            If DatDokOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDokDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            End If
        End With

        ' F9 is both the report title and the window text. It is passed untrimmed, while par1 and
        ' par2 are trimmed.
        frmRep = New IzvPreglMater(NazivRep, NazivProc, F9, par1.Trim, par2.Trim)

        frmRep.Text = F9
        frmRep.OutPutNa = EkranPrinter
        ' The orientation chosen above goes to the form before PostTekRep, so the Izlez report
        ' runs with "L" and the Vlez report with "P".
        frmRep.Orientacija = Orientacija
        frmRep.PostTekRep(CSQueryI)
        frmRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRep.Show()
        End If
    End Sub

    Public Shared Sub PreglOneBalance(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal SiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date)

        Dim CSQuery As New SqlClient.SqlCommand
        Dim frmRep As IzvPreglMater
        Dim Par1, Par2, CritDaNe As String
        Dim NazivProc As String
        Dim F1 As String
        Dim NazivRep As String

        NazivProc = "sp_Pregl_OneBalance"
        Par1 = "PROVERKA NA SALDO ZA ONE"
        NazivRep = "crPreglNagradaFors"
        Par2 = ""
        F1 = ""
        CritDaNe = ""

        If SiteDat = False Then
            ' The date header is built only when a range is selected, from the resource strings
            ' "p-od" and "p-do" around the two dates formatted by Konv.ObjVoDate.
            Par2 = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)
        End If

        With CSQuery
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivProc


            ' @Tip is NULL whenever Konv.TxtVoInt(OrgEd) gives 0 or less. For example, OrgEd "5"
            ' sends 5, and OrgEd "0" sends NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@Tip", IIf(Konv.TxtVoInt(OrgEd) <= 0, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' For all dates this procedure receives explicit NULLs, whereas PromArtPelveLin omits
            ' the date parameters.
            If SiteDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            End If


        End With
        frmRep = New IzvPreglMater(NazivRep, NazivProc, Par1, F1.Trim, Par2.Trim)

        frmRep.Text = Par1
        frmRep.OutPutNa = EkranPrinter
        frmRep.PostTekRep(CSQuery)
        ' This sub calls Startuvaj with CritDaNe, which is always the empty string here. Prikazi
        ' is not called, and no FlaOpisi are set.
        frmRep.Startuvaj(CritDaNe)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRep.Show()
        End If
    End Sub

End Class
