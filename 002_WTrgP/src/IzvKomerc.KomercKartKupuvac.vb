' Builds two commercial reports as shared methods of the partial class IzvKomerc. Each one turns
' string filter arguments into a stored-procedure SqlCommand on the shared connection cn and hands
' it to an IzvPreglKomerc report window. Every optional filter follows one rule: an empty string
' becomes DBNull.Value; otherwise the text is sent as is, through Konv.ObjVoInt, or through
' Convert.ToDateTime. KomercKartKupuvac also posts a second command as a subreport and calls
' KomKKup, while PrdNplPoKomint posts a single command. In both, the report is configured, its
' command posted and Startuvaj called, and the window is shown only for output target "E" or "G".
Imports System.Data.SqlClient
Imports WTrgP.Komerc
Imports WTrgP.Magacin
Imports WTrgP.ProdNaBaranje
Imports System.Windows.Forms

Partial Public Class IzvKomerc


#Region "Izvestaj - KomercKartKupuvac"
    ''' <summary>
    ''' Posts sp_Brand_ProdPoMes as the main command, with GroupBy and the Razbij flag, and then
    ''' sp_Prod_Napl_PoMes as a subreport with the same filters minus those two. TekGodina is used
    ''' only for the KomKKup call.
    ''' </summary>
    Public Shared Sub KomercKartKupuvac(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                        ByVal DatOd As String, ByVal DatDo As String, ByVal KupOd As String, ByVal KupDo As String, _
                                        ByVal TipKup As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                                    ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal Pat As String, _
                                    ByVal IstTek As String, ByVal Objekti As String, ByVal TipDokProd As String, _
                                    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                    ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, ByVal PodgCena As KojaCena, _
                                    ByVal GroupBy As String, ByVal TekGodina As Integer)

        Dim CrKomKatVr1 As String
        Dim sRest As New System.Data.SqlClient.SqlCommand
        Dim sRestSub As System.Data.SqlClient.SqlCommand
        Dim Rep As IzvPreglKomerc
        Dim RepOpisi As IzvPreglOpisi
        Dim CrKomKatOpis As String
        Dim NazivRep As String
        Dim SqlRest As String
        Dim FlagNaslov As String
        Dim KodCena As String
        Dim FlaOpisi() As String
        Dim FlagRazbij As String

        ' NazivRep and SqlRest both go to the IzvPreglKomerc constructor, and SqlRest is also the
        ' CommandText of sRest.
        NazivRep = "crKomercKartKupuvac"
        SqlRest = "sp_Brand_ProdPoMes"

        ' FlagNaslov is used twice: as a constructor argument and as the window Text.
        FlagNaslov = "KOMERCIJALNA KARTICA NA KUPUVA^"
        ' CrKomKatOpis and CrKomKatVr1 stay empty and are only passed to the constructor.
        CrKomKatOpis = ""
        CrKomKatVr1 = ""
        ' Orientacija is set on the report only in this method; PrdNplPoKomint never assigns it.
        Dim Orientacija As String = "L"

        ' The flag starts as "D", and only DaNe.Ne turns it into "N", so any other DaNe value
        ' sends "D". It reaches @RazbijSostav of the main command and PopolniOpisi, but not the
        ' subreport command.
        FlagRazbij = "D"
        If Razbij = DaNe.Ne Then
            FlagRazbij = "N"
        End If

        ' Maps the price choice to a text code: Krajna gives "1", SoRabat "2", Osnovna "3" and
        ' DeviznaNPS "4". The branch order is not the numeric order. The code goes to @KojaCena of
        ' both commands and to PopolniOpisi.
        If PodgCena = KojaCena.Krajna Then
            KodCena = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            KodCena = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            KodCena = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            KodCena = "4"
        End If

        ' The command is only configured here; nothing in this method executes it, and it is
        ' handed to Rep.PostTekRep.
        With sRest
            .Connection = cn
            ' The same TekOpc.TimeOutGolem() value is used for the subreport command as well.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            .CommandText = SqlRest
            ' GroupBy is sent as given, even when empty, and no DBNull mapping is applied to it.
            ' @Podelba exists only on this main command.
            .Parameters.Add(New SqlParameter("@Podelba", GroupBy))
            .Parameters.Add(New SqlParameter("@KojaCena", KodCena))
            ' Empty means no filter and is sent as NULL. Otherwise the value is the result of
            ' Konv.ObjVoInt on the text rather than the raw string.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            ' KoiOrgEd is sent as raw text, unlike SifOrgEd, which is converted.
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            ' Pod1 through Pod5 each get the same empty-to-NULL rule and the same Konv.ObjVoInt
            ' conversion, independently of one another.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.ObjVoInt(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.ObjVoInt(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.ObjVoInt(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.ObjVoInt(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.ObjVoInt(Pod5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.ObjVoInt(SifTip)))
            End If
            ' Convert.ToDateTime parses with the current culture, so a non-empty string it cannot
            ' read throws FormatException before any report object is created. DatOd and DatDo are
            ' bound separately, so giving only DatOd sends NULL for @Datum_Do.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' PoKojDatum is always sent as given, so an empty string reaches the procedure as an
            ' empty string, not NULL.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            ' KupOd and KupDo go as text with no conversion. Each side of the range is
            ' independent, so KupOd "100" with an empty KupDo sends "100" and NULL.
            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If
            ' Regioni, KoiGradovi, Objekti and TipDokProd are passed through as text when
            ' non-empty.
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If
            ' Pat is converted with Konv.ObjVoInt like the other numeric codes.
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' IstTek is always sent as given, like PoKojDatum.
            .Parameters.Add(New SqlParameter("@KomercKako", IstTek))
            .Parameters.Add(New SqlParameter("@RazbijSostav", FlagRazbij))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Objekti = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Objekti))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If

        End With
        ' The report object is created only after the main command is fully parameterised, though
        ' the command is attached later through PostTekRep.
        Rep = New IzvPreglKomerc(NazivRep, SqlRest, FlagNaslov, CrKomKatOpis, CrKomKatVr1)
        ' ImaFlaOpisi is set before FlaOpisi itself is assigned.
        Rep.ImaFlaOpisi = True
        RepOpisi = New IzvPreglOpisi


        ' The call relies on position: each comma is one optional parameter slot, so adding or
        ' removing a comma moves every later value onto a different parameter. The filters are
        ' passed as the original strings, not the converted values, and FlaOpisi is the final
        ' argument.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, , DatOd, DatDo, , , , , ,
                                      , , , , , KupOd, , KupDo, , ,
                                      , , , , , , , , TipKup, ,
                                      , , , TipDokProd, , , , , , ,
                                      , , , , , , , , , ,
                                      , , , , , , , , Pat, ,
                                      , , , , , , , KoiGradovi, , ,
                                      Regioni, Pod1, , , Pod2, , , Pod3, , ,
                                      Pod4, , , Pod5, , , , , , ,
                                      , , , , , FlagRazbij, , , , ,
                                      KodCena, , , , , ,
                                      FlaOpisi)

        ' Assigned after PopolniOpisi, so the report receives the array as it stands after that
        ' call.
        Rep.FlaOpisi = FlaOpisi
        Rep.Text = FlagNaslov
        ' OutPutNa gets the same EkranPrinter value that the final check tests.
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Orientacija
        ' The main command is posted before KomKKup and before the subreport is added.
        Rep.PostTekRep(sRest)
        Rep.KomKKup(TekGodina)
        ' A separate command object is used for the subreport. It shares the connection cn and the
        ' timeout with sRest but no parameters.
        sRestSub = New SqlCommand
        With sRestSub
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            ' The parameter names and conversions mirror the main command. The differences are
            ' that @Podelba and @RazbijSostav are absent, so GroupBy and Razbij do not affect this
            ' procedure.
            .CommandText = "sp_Prod_Napl_PoMes"

            .Parameters.Add(New SqlParameter("@KojaCena", KodCena))
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.ObjVoInt(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.ObjVoInt(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.ObjVoInt(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.ObjVoInt(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.ObjVoInt(Pod5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.ObjVoInt(SifTip)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            .Parameters.Add(New SqlParameter("@KomercKako", IstTek))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Objekti = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Objekti))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If
            ' Posted inside the With block after the last parameter is added, so the report
            ' receives the command complete. The name argument repeats the CommandText.
            Rep.PostSubReport(sRestSub, "sp_Prod_Napl_PoMes")
        End With

        ' Startuvaj runs only after both the main and subreport commands have been posted.
        Rep.Startuvaj()
        ' Only "E" or "G" make the window appear. With any other value the method ends after
        ' Startuvaj without calling Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

#End Region

#Region "Izvestaj - ProdNaplataPoKomint"
    ''' <summary>
    ''' Reports through the single procedure sp_Prod_Napl_Po_Komint. Unlike KomercKartKupuvac it has
    ''' no GroupBy, Razbij or TekGodina arguments and no subreport, and it adds the Komint_Kobj
    ''' switch taken from KomObj.
    ''' </summary>
    Public Shared Sub PrdNplPoKomint(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                    ByVal DatOd As String, ByVal DatDo As String, ByVal KupOd As String, ByVal KupDo As String, _
                                    ByVal TipKup As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                                    ByVal KoiGradovi As String, ByVal Pat As String, _
                                    ByVal IstTek As String, ByVal Objekti As String, ByVal TipDokProd As String, _
                                    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                    ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, ByVal PodgCena As KojaCena, _
                                    ByVal KomObj As KomintObjekt)

        Dim CrKomKatVr1 As String
        Dim sRest As New System.Data.SqlClient.SqlCommand
        Dim Rep As IzvPreglKomerc
        Dim RepOpisi As IzvPreglOpisi
        Dim CrKomKatOpis As String
        Dim NazivRep As String
        Dim SqlRest As String
        Dim FlagNaslov As String
        Dim KodCena As String
        Dim FlaOpisi() As String
        Dim Komint_Kobj As String

        NazivRep = "crProdNaplPoKomint"
        SqlRest = "sp_Prod_Napl_Po_Komint"

        ' As in the method above, the title is both a constructor argument and the window Text.
        FlagNaslov = "PRODA@BA/NAPLATA PO KOMINTENT"
        CrKomKatOpis = ""
        CrKomKatVr1 = ""

        ' Defaults to "K". Only KomintObjekt.Objekt gives "O", so every other KomObj value sends
        ' "K".
        Komint_Kobj = "K"
        If KomObj = KomintObjekt.Objekt Then
            Komint_Kobj = "O"
        End If
        ' This is the same price-code mapping as in KomercKartKupuvac, and the two must give the
        ' same codes if both reports are to agree.
        If PodgCena = KojaCena.Krajna Then
            KodCena = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            KodCena = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            KodCena = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            KodCena = "4"
        End If
        ' The parameters match the first method's main command except that @Podelba and
        ' @RazbijSostav are omitted and @Komint_Kobj follows @KomercKako.
        With sRest
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            .CommandText = SqlRest
            .Parameters.Add(New SqlParameter("@KojaCena", KodCena))
            ' Each filter below follows the empty-to-DBNull rule. Numeric codes go through
            ' Konv.ObjVoInt and dates through Convert.ToDateTime, which throws on unreadable text.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.ObjVoInt(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.ObjVoInt(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.ObjVoInt(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.ObjVoInt(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.ObjVoInt(Pod5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.ObjVoInt(SifTip)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' PoKojDatum and, further down, IstTek are sent unchanged even when empty.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            .Parameters.Add(New SqlParameter("@KomercKako", IstTek))
            ' Sends "K" or "O" as worked out above; this value is never NULL.
            .Parameters.Add(New SqlParameter("@Komint_Kobj", Komint_Kobj))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Objekti = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Objekti))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If
        End With
        ' The empty CrKomKatOpis and CrKomKatVr1 are passed only to satisfy the constructor.
        Rep = New IzvPreglKomerc(NazivRep, SqlRest, FlagNaslov, CrKomKatOpis, CrKomKatVr1)
        Rep.ImaFlaOpisi = True

        RepOpisi = New IzvPreglOpisi


        ' The argument layout matches the call in KomercKartKupuvac except that Komint_Kobj
        ' occupies a slot one position earlier than FlagRazbij does there, so the two values reach
        ' different parameters.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, , DatOd, DatDo, , , , , ,
                                      , , , , , KupOd, , KupDo, , ,
                                      , , , , , , , , TipKup, ,
                                      , , , TipDokProd, , , , , , ,
                                      , , , , , , , , , ,
                                      , , , , , , , , Pat, ,
                                      , , , , , , , KoiGradovi, , ,
                                      Regioni, Pod1, , , Pod2, , , Pod3, , ,
                                      Pod4, , , Pod5, , , , , , ,
                                      , , , , Komint_Kobj, , , , , ,
                                      KodCena, , , , , ,
                                      FlaOpisi)

        ' Copied after PopolniOpisi, as in the first method.
        Rep.FlaOpisi = FlaOpisi

        Rep.Text = FlagNaslov
        Rep.OutPutNa = EkranPrinter
        ' PostTekRep is followed directly by Startuvaj, with no KomKKup call or subreport in
        ' between. Orientacija is left at whatever the report object holds.
        Rep.PostTekRep(sRest)
        Rep.Startuvaj()
        ' As above, only "E" or "G" show the window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub
#End Region

End Class
