' Builds and opens two sales reports. Each method turns its filter strings into a stored-procedure
' SqlCommand, sending an empty string as DBNull, and hands that command to a new IzvPreglKomerc
' form along with a report name, title, measure label and group caption. The same filter values
' also go to IzvPreglOpisi.PopolniOpisi together with a Flag array, which is then attached to the
' report. PostTekRep, any report-specific setup and Startuvaj run in that order, and the form is
' shown only for the output targets "E" or "G". Both commands use the shared connection modPrv.cn
' and the TekOpc.TimeOutGolem timeout.
Imports System.Data.SqlClient
Imports WTrgP.IzborFormi

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means no filter. RabDenMes, RabDenPer
    ''' and PrikKolic are never sent to the stored procedure. They go to Rpt.SledProd after the
    ''' command has been posted, and PrikKolic also picks the measure label.
    ''' </summary>
    Public Shared Sub SledProdNedeli(ByVal EkranPrinter As String,
                          ByVal OrgEd As String,
                          ByVal KoiOE As String,
                          ByVal DatOd As String,
                          ByVal DatDo As String,
                          ByVal ArtOd As String,
                          ByVal ArtDo As String,
                          ByVal KupOd As String,
                          ByVal KupDo As String,
                          ByVal Konto As String,
                          ByVal Grupa As String,
                          ByVal Podgr As String,
                          ByVal Lokac As String,
                          ByVal TipKup As String,
                          ByVal Brand As String,
                          ByVal Nivo As String,
                          ByVal KPod1 As String,
                          ByVal KPod2 As String,
                          ByVal KPod3 As String,
                          ByVal KPod4 As String,
                          ByVal KPod5 As String,
                          ByVal APod1 As String,
                          ByVal APod2 As String,
                          ByVal APod3 As String,
                          ByVal APod4 As String,
                          ByVal APod5 As String,
                          ByVal SifTip As String,
                          ByVal Regioni As String,
                          ByVal Gradovi As String,
                          ByVal TipDokProd As String,
                          ByVal RabDenMes As Integer,
                          ByVal RabDenPer As Integer,
                          ByVal PrikKolic As String,
                          ByVal GrKup As String,
                          ByVal GrArt As String)
        Dim CrReportName As String = "crSledProdNed"
        Dim StorProcName As String = "sp_Plan_Realiz_PoNedeli"
        Dim RedBroj As String = "SLEDEWE NA PRODA@BA PO NEDELI"
        Dim Mera As String = "KOLI^INA"
        Dim GrGroup As String = ""

        ' The command is only built in this method, not executed. It reaches the report through
        ' PostTekRep.
        Dim sqlKomanda As New SqlClient.SqlCommand
        ' The measure label changes only when PrikKolic is exactly "N". Any other value, including
        ' an empty one, keeps the default.
        If PrikKolic = "N" Then
            Mera = "SSU"
        End If
        ' Each non-empty group list adds its own line, so the caption starts with a line break.
        ' For example, GrKup = "A" and GrArt = "" give vbCrLf + "Grupi na Komintenti-Objekti: A".
        If GrKup <> "" Then
            GrGroup = GrGroup + vbCrLf + "Grupi na Komintenti-Objekti: " + GrKup
        End If
        If GrArt <> "" Then
            GrGroup = GrGroup + vbCrLf + "Grupi na Artikli: " + GrArt
        End If

        ' With CommandType.StoredProcedure, SqlClient matches parameters by name. The order of the
        ' Add calls therefore has no effect, but each name must match a parameter of the
        ' procedure.
        With sqlKomanda
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = StorProcName

            ' IIf evaluates both arms, so Konv.ObjVoInt and Konv.ObjVoDate run even when the input
            ' is empty, and only their result is dropped. If a conversion throws on "", it would
            ' throw here too.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' Range, account, group, location and list filters are sent as raw strings. Only the
            ' org unit, the dates, the KPod/APod codes, the brand and the type code are converted
            ' to Integer or Date first.
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Konto = "", DBNull.Value, Konto)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            ' These explicit If blocks give the same result as the IIf lines above: an empty
            ' string becomes NULL, and anything else is sent as the raw string.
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
        End With

        Dim Rpt As New IzvPreglKomerc(CrReportName, StorProcName, RedBroj, Mera, GrGroup)
        Rpt.ImaFlaOpisi = True
        Dim fOpisi As New IzvPreglOpisi
        ' Flag starts as Nothing and is passed into PopolniOpisi. FlaOpisi then receives whatever
        ' Flag holds after that call.
        Dim Flag() As String = Nothing
        ' Arguments are positional, so every slot in this long list must stay aligned with
        ' PopolniOpisi's parameters. Slots this report does not use are filled with "" or DaNe.Ne.
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", Flag, "", "")
        Rpt.FlaOpisi = Flag
        Rpt.Text = RedBroj

        Rpt.OutPutNa = EkranPrinter
        ' The command is handed over before SledProd and Startuvaj. SledProd receives the two
        ' integer day values and the quantity switch that the stored procedure never sees.
        Rpt.PostTekRep(sqlKomanda)
        Rpt.SledProd(RabDenMes, RabDenPer, PrikKolic)
        Rpt.Startuvaj()
        ' For any other EkranPrinter value, Startuvaj still runs, but the form is not opened.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rpt.Show()
        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern as SledProdNedeli, but with a route code, a second brand code, an
    ''' active flag and a DaNe switch. There is no measure label and no SledProd step, and the page
    ''' layout is fixed to "L".
    ''' </summary>
    Public Shared Sub KomBezProd(ByVal EkranPrinter As String,
                      ByVal OrgEd As String,
                      ByVal SifPat As String,
                      ByVal DatOd As String,
                      ByVal DatDo As String,
                      ByVal ArtOd As String,
                      ByVal ArtDo As String,
                      ByVal KupOd As String,
                      ByVal KupDo As String,
                      ByVal Grupa As String,
                      ByVal Podgr As String,
                      ByVal Brand As String,
                      ByVal ZBrand As String,
                      ByVal KPod1 As String,
                      ByVal KPod2 As String,
                      ByVal KPod3 As String,
                      ByVal KPod4 As String,
                      ByVal KPod5 As String,
                      ByVal APod1 As String,
                      ByVal APod2 As String,
                      ByVal APod3 As String,
                      ByVal APod4 As String,
                      ByVal APod5 As String,
                      ByVal Regioni As String,
                      ByVal Gradovi As String,
                      ByVal Aktiven As String,
                      ByVal GrKup As String, ByVal GrArt As String,
                      ByVal PatKomintPat As DaNe)
        Dim GrGroup As String = ""
        Dim CrReportName As String = "crKomBezProd"
        Dim StorProcName As String = "sp_KomintentiBezProdazba"
        Dim RedBroj As String = "KOMINTENTI BEZ IZVR[ENA PRODA@BA"
        Dim Mera As String = ""

        Dim sqlKomanda As New SqlClient.SqlCommand
        ' Orientacija is assigned to the report before PostTekRep and Startuvaj are called.
        Dim Orientacija As String = "L"
        Dim sPatOdKomintPat As String = "N"

        ' This is the same caption rule as in SledProdNedeli: each non-empty group list adds its
        ' own line, starting with a line break.
        If GrKup <> "" Then
            GrGroup = GrGroup + vbCrLf + "Grupi na Komintenti-Objekti: " + GrKup
        End If
        If GrArt <> "" Then
            GrGroup = GrGroup + vbCrLf + "Grupi na Artikli: " + GrArt
        End If
        ' The DaNe switch is sent as the string "D" or "N" in @PatOdKomintPat. Any value other
        ' than DaNe.Da gives "N".
        If PatKomintPat = DaNe.Da Then
            sPatOdKomintPat = "D"
        End If

        With sqlKomanda
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = StorProcName

            ' Here too, IIf evaluates both arms, so the Integer and Date conversions run even on
            ' empty inputs before DBNull is chosen.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' The route code and the second brand code follow the same rule as the other numeric
            ' codes: empty becomes NULL, otherwise the value is converted to Integer.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
            ' Aktiven is the only filter sent without the empty-to-NULL mapping. An empty Aktiven
            ' therefore reaches the procedure as an empty string, not NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", Aktiven))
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
            ' This parameter is always sent, because sPatOdKomintPat is never empty.
            .Parameters.Add(New SqlClient.SqlParameter("@PatOdKomintPat", sPatOdKomintPat))
        End With

        Dim Rpt As New IzvPreglKomerc(CrReportName, StorProcName, RedBroj, Mera, GrGroup)
        Rpt.ImaFlaOpisi = True
        Dim fOpisi As New IzvPreglOpisi
        Dim Flag() As String = Nothing
        ' ZBrand and SifPat fill slots that SledProdNedeli leaves empty, while the KoiOE and
        ' TipKup slots are "" here. Argument positions must stay aligned with PopolniOpisi's
        ' parameters.
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, "", "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", Flag, "", "")
        Rpt.FlaOpisi = Flag
        Rpt.Text = RedBroj

        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = Orientacija
        Rpt.PostTekRep(sqlKomanda)
        Rpt.Startuvaj()
        ' As in SledProdNedeli, only "E" and "G" open the form; other targets only run Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rpt.Show()
        End If

    End Sub

End Class
