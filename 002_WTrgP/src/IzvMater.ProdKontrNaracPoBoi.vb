' Builds and opens sales, stock and document-check reports, and runs one stored procedure against
' a single document. Each report method turns its filter arguments into header text by looking up
' the names of the chosen unit, unit group, group, subgroup or article. It then fills a
' stored-procedure SqlCommand on the shared connection cn, sending DBNull for each empty filter.
' The command goes to a new IzvPreglMater through PostTekRep, then Startuvaj runs, and the window
' is shown only for output "E" or "G". A failed name lookup only shortens the header; the
' parameter is still sent.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class IzvMater

#Region "Proverki Prodadeni i zalihi"

    ''' <summary>
    ''' Converts unit, document type and number with Konv.ObjVoInt and runs sp_PostaviDokNeispecFisk
    ''' once. It returns False without calling the database when any argument is empty, False after
    ''' showing the exception text when the call fails, and True otherwise. The procedure's row
    ''' count is not read.
    ''' </summary>
    Public Shared Function OtvFiscDok(ByVal OrgEd As String, _
        ByVal TipDok As String, _
        ByVal BrDok As String) As Boolean


        Dim Com As New SqlCommand
        Dim ImePrv As String = "sp_PostaviDokNeispecFisk"

        ' One empty argument is enough to refuse. VB string comparison treats Nothing as equal to
        ' "", so a Nothing argument is refused the same way.
        If OrgEd = "" Or TipDok = "" Or BrDok = "" Then
            Msg.Por("MoraOrgSifBrDok")
            Return False
        End If

        Try

            ' cn is not opened here. ExecuteNonQuery throws on a closed connection, and the Catch
            ' below turns that into a message box and False.
            With Com
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd()
                .CommandType = CommandType.StoredProcedure
                .CommandText = ImePrv
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(TipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDok)))
                .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Compares dispatch notes against invoices through sp_Proveri_Ispratnici_vs_Fakturi. The first
    ''' header line holds the accounting unit and the period. The second holds the distribution
    ''' group, plus "SAMO RAZLIKI" when only differences are asked for.
    ''' </summary>
    Public Shared Sub KontrIsprVSFakt(ByVal EkranPrinter As String, _
            ByVal DatOd As String, ByVal DatDo As String, _
            ByVal OrgEdKnig As String, ByVal KoiOeDist As String, _
            ByVal SamoRazl As DaNe)


        Dim Com As New SqlCommand
        Dim NazRep As String = "crIsprVSFakt"
        Dim ImePrv As String = "sp_Proveri_Ispratnici_vs_Fakturi"
        Dim NazIzv As String
        Dim ImeFil As String
        Dim KoiDist As String
        Dim SQ As String

        Dim GGO As Greski


        NazIzv = "KONTROLEN IZVE[TAJ - ISPRATNICI/FAKTURI"
        ImeFil = ""
        KoiDist = ""

        ' The procedure takes the DaNe choice as a one-letter flag: DaNe.Da becomes "D" and
        ' anything else stays "N".
        SQ = "N"
        If SamoRazl = DaNe.Da Then
            SQ = "D"
        End If


        ' When the lookup fails, ImeFil stays empty and the period text below still starts with a
        ' line break. For example, unit "12" whose lookup succeeds gives "12 " followed by its
        ' name.
        If OrgEdKnig <> "" Then
            Dim B As New BazaOrgEd
            If B.Podigni(OrgEdKnig, PodigniOpcii.Postoecki, GGO) Then ImeFil = OrgEdKnig + " " + B.ImeOE
        End If


        If DatOd <> "" Then
            ' Only DatOd is checked here. An empty DatDo leaves the end of the period blank in
            ' the header.
            ImeFil = ImeFil + vbCrLf + "dokument od " + _
            Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) + " do " + _
            If(DatDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy"))) + vbCrLf
        End If

        ' This code is used only for the header name here. It goes to the procedure as text, while
        ' OrgEdKnig is converted to an integer.
        If KoiOeDist <> "" Then
            Dim B1 As New BazaGrOrg
            If B1.Podigni(KoiOeDist, PodigniOpcii.Postoecki, GGO) Then KoiDist = KoiOeDist + " " + B1.ImeGrOrg
        End If


        If SamoRazl = DaNe.Da Then
            KoiDist = KoiDist + vbCrLf + "SAMO RAZLIKI"
        End If


        With Com
            .Connection = cn
            ' This is the only report in the file that uses the larger timeout, TimeOutGolem; the
            ' others use TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImePrv
            .Parameters.Add(New SqlParameter("@SamoRazliki", SQ))
            ' IIf evaluates both branches, so Konv.ObjVoInt is called even on an empty string. Its
            ' result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OEKnig", IIf(OrgEdKnig = "", DBNull.Value, Konv.ObjVoInt(OrgEdKnig))))
            .Parameters.Add(New SqlParameter("@KoiOEDist", IIf(KoiOeDist = "", DBNull.Value, KoiOeDist)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With

        ' The constructor takes the report name, procedure name, title and two header strings, in
        ' that order. Every report in this file then sets Text and OutPutNa and passes the command
        ' before calling Startuvaj.
        Dim HG As New IzvPreglMater(NazRep, ImePrv, NazIzv, ImeFil, KoiDist)
        HG.Text = NazIzv
        HG.OutPutNa = EkranPrinter
        HG.PostTekRep(Com)
        HG.Startuvaj()

        ' For any other output value, Startuvaj has already run but the window is never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            HG.Show()
        End If

    End Sub

    ''' <summary>
    ''' Reports sales by colour and size through sp_Prodazba_Boi_Golemini. The first header collects
    ''' the article range, group and subgroup. The second collects the period and the unit or unit
    ''' group.
    ''' </summary>
    Public Shared Sub ProdPoBoi(ByVal EkranPrinter As String, _
                                ByVal DatOd As String, _
                                ByVal DatDo As String, _
                                ByVal OrgEd As String, _
                                ByVal KoiOe As String, _
                                ByVal ArtOd As String, _
                                ByVal ArtDo As String, _
                                ByVal Gr As String, ByVal Podg As String)

        Dim Com As New SqlCommand
        Dim NazRep As String = "crProdPoBoi"
        Dim ImePrv As String = "sp_Prodazba_Boi_Golemini"
        Dim GGO As Greski

        Dim NazIzv As String = "PRODA@BA PO BOI i GOLEMINI"
        Dim ImeFil As String = ""
        Dim KoiDist As String = ""

        ' The two article ends are looked up separately. With ArtOd "" and ArtDo "A5" found,
        ' ImeFil starts as " do A5 " followed by its name.
        If ArtOd <> "" Then
            Dim A As New BazaArtikl
            If A.Podigni(ArtOd, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + ArtOd + " " + A.ImeArt
        End If

        If ArtDo <> "" Then
            Dim A1 As New BazaArtikl
            If A1.Podigni(ArtDo, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + " do " + ArtDo + " " + A1.ImeArt
        End If

        If Gr <> "" Then
            Dim B1 As New BazaGrupi
            If B1.Podigni(Gr, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + vbCrLf + Gr + " " + B1.ImeGrupa
        End If

        If Podg <> "" Then
            Dim B2 As New BazaPodgrupi
            If B2.Podigni(Podg, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + vbCrLf + Podg + " " + B2.ImePodGr
        End If


        ' KoiDist starts with the period. When DatOd is empty, the unit line added below begins
        ' with a bare line break.
        If DatOd <> "" Then KoiDist = "dokument od " + _
        Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) + " do " + _
        If(DatDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")))

        ' A unit code wins over a unit group for the header only. Both values are still sent as
        ' parameters below.
        If OrgEd <> "" Then
            Dim A As New BazaOrgEd
            If A.Podigni(OrgEd, PodigniOpcii.Postoecki, GGO) Then KoiDist = KoiDist + vbCrLf + OrgEd + " " + A.ImeOE
        Else
            If KoiOe <> "" Then
                Dim A1 As New BazaGrOrg
                If A1.Podigni(KoiOe, PodigniOpcii.Postoecki, GGO) Then KoiDist = KoiDist + vbCrLf + KoiOe + " " + A1.ImeGrOrg
            End If
        End If


        With Com
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImePrv
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOe = "", DBNull.Value, KoiOe)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
        End With

        Dim HG As New IzvPreglMater(NazRep, ImePrv, NazIzv, ImeFil, KoiDist)
        HG.Text = NazIzv
        HG.OutPutNa = EkranPrinter
        HG.PostTekRep(Com)
        HG.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            HG.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs the sales control overview through sp_Prodazba_KontrolenPregled. The title and the
    ''' period labels come from resOpisi rather than fixed text, and the title is upper-cased. The
    ''' unit name goes in the first header line and the period in the second.
    ''' </summary>
    Public Shared Sub KontrPoBoi(ByVal EkranPrinter As String, _
                                ByVal DatOd As String, _
                                ByVal DatDo As String, _
                                ByVal OrgEd As String, _
                                ByVal KoiOe As String)


        Dim Com As New SqlCommand
        Dim NazRep As String = "crKontrBoi"
        Dim ImePrv As String = "sp_Prodazba_KontrolenPregled"
        Dim GGO As Greski
        Dim NazIzv As String = UCase(resOpisi.GetStrRob("rt-kontrpregl_prom"))
        Dim ImeFil As String = ""
        Dim VoPer As String = ""

        If DatOd <> "" Then VoPer = resOpisi.GetStrRob("p-dok_od") + _
        Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) + resOpisi.GetStrRob("p-do") + _
        If(DatDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")))


        ' As in ProdPoBoi, OrgEd takes the header over KoiOe, while both are passed to the
        ' procedure.
        If OrgEd <> "" Then
            Dim A As New BazaOrgEd
            If A.Podigni(OrgEd, PodigniOpcii.Postoecki, GGO) Then ImeFil = OrgEd + " " + A.ImeOE
        Else
            If KoiOe <> "" Then
                Dim A1 As New BazaGrOrg
                If A1.Podigni(KoiOe, PodigniOpcii.Postoecki, GGO) Then ImeFil = KoiOe + " " + A1.ImeGrOrg
            End If
        End If

        With Com
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImePrv
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOe = "", DBNull.Value, KoiOe)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With

        Dim HG As New IzvPreglMater(NazRep, ImePrv, NazIzv, ImeFil, VoPer)
        HG.Text = NazIzv
        HG.OutPutNa = EkranPrinter
        HG.PostTekRep(Com)
        HG.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            HG.Show()
        End If

    End Sub

    ''' <summary>
    ''' Builds an order proposal from sales and stock through sp_Prodazba_Zaliha_ZaNaracka, with
    ''' separate units for sales and for stock. Two DaNe choices become the letter flags KoiArt ("S"
    ''' or "Z") and SoBoiGolemini ("D" or "N"). The colour-and-size flag also picks the report
    ''' variant passed to Startuvaj.
    ''' </summary>
    Public Shared Sub NaracPoBoi(ByVal EkranPrinter As String, _
                                ByVal DatOd As String, _
                                ByVal DatDo As String, _
                                ByVal OrgEd As String, _
                                ByVal OrgEdZal As String, _
                                ByVal SamoSoZal As DaNe, _
                                ByVal SoGolBoi As DaNe, _
                                ByVal ArtOd As String, _
                                ByVal ArtDo As String, _
                                ByVal Gr As String, _
                                ByVal Podg As String)

        Dim Com As New SqlCommand
        Dim NazRep As String = "crNarackaBoi"
        Dim ImePrv As String = "sp_Prodazba_Zaliha_ZaNaracka"
        Dim GGO As Greski

        Dim NazIzv As String = "NARA^KA SPORED PRODA@BA I ZALIHA"
        Dim ImeFil As String = ""
        Dim DopKr As String = ""
        ' These are the defaults: all articles ("S") and colours and sizes shown ("D"). Each is
        ' changed only by its matching DaNe argument.
        Dim KoiArtCB As String = "S"
        Dim SoGolCB As String = "D"


        ' DopKr is built in a fixed order: the stock-only note, then the period, then the article
        ' range. With SamoSoZal Da and DatOd set, the period follows "SAMO SO ZALIHA" on its own
        ' line.
        If SamoSoZal = DaNe.Da Then
            KoiArtCB = "Z"
            DopKr = "SAMO SO ZALIHA" + vbCrLf
        End If


        If SoGolBoi = DaNe.Ne Then SoGolCB = "N"
        If DatOd <> "" Then DopKr = DopKr + "dokument od " + _
        Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) + " do " + _
        If(DatDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")))

        If OrgEd <> "" Then
            Dim A As New BazaOrgEd
            If A.Podigni(OrgEd, PodigniOpcii.Postoecki, GGO) Then ImeFil = "Org.ed. proda~ba: " + OrgEd + " " + A.ImeOE
        End If

        If OrgEdZal <> "" Then
            Dim A1 As New BazaOrgEd
            If A1.Podigni(OrgEdZal, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + vbCrLf + "Org.ed. zaliha: " + OrgEdZal + " " + A1.ImeOE
        End If


        If Gr <> "" Then
            Dim B1 As New BazaGrupi
            If B1.Podigni(Gr, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + vbCrLf + Gr + " " + B1.ImeGrupa
        End If


        If Podg <> "" Then
            Dim PG As New BazaPodgrupi
            If PG.Podigni(Podg, PodigniOpcii.Postoecki, GGO) Then ImeFil = ImeFil + vbCrLf + Podg + " " + PG.ImePodGr
        End If


        ' Unlike ProdPoBoi, the article range goes into the second header string here, not ImeFil.
        If ArtOd <> "" Then
            Dim A As New BazaArtikl
            If A.Podigni(ArtOd, PodigniOpcii.Postoecki, GGO) Then DopKr = DopKr + vbCrLf + ArtOd + " " + A.ImeArt
        End If

        If ArtDo <> "" Then
            Dim A1 As New BazaArtikl
            If A1.Podigni(ArtDo, PodigniOpcii.Postoecki, GGO) Then
                ' A lone upper bound starts its own line. A pair stays on one line: "A1 name1 do
                ' A5 name5".
                If ArtOd <> "" Then
                    DopKr = DopKr + " do " + ArtDo + " " + A1.ImeArt
                Else
                    DopKr = DopKr + vbCrLf + " do " + ArtDo + " " + A1.ImeArt
                End If
            End If
        End If

        With Com
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImePrv
            .Parameters.Add(New SqlParameter("@KoiArt", KoiArtCB))
            .Parameters.Add(New SqlParameter("@SoBoiGolemini", SoGolCB))
            .Parameters.Add(New SqlParameter("@Sifra_OE_Prod", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_OE_Zal", IIf(OrgEdZal = "", DBNull.Value, Konv.ObjVoInt(OrgEdZal))))
            .Parameters.Add(New SqlParameter("@Datum_Prod_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Prod_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

        End With

        ' DopKr is passed in the position the other reports use for the period or unit text.
        Dim HG As New IzvPreglMater(NazRep, ImePrv, NazIzv, ImeFil, DopKr)

        HG.Text = NazIzv

        HG.OutPutNa = EkranPrinter
        HG.PostTekRep(Com)
        ' The same "D"/"N" flag sent to the procedure is given to the viewer. When the flag is
        ' "N", Startuvaj receives "BezGolBoi"; otherwise it runs with no argument.
        HG.PrikGolBoi(SoGolCB)
        If SoGolBoi = DaNe.Ne Then
            HG.Startuvaj("BezGolBoi")
        Else
            HG.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            HG.Show()
        End If

    End Sub

#End Region

End Class
