' Three shared report launchers on IzvMater follow the same pattern. Each builds a SqlCommand for
' a stored procedure on the shared connection cn with the TekOpc.TimeOutGolem timeout. It hands
' that command to a new IzvPreglMater through PostTekRep, then calls Startuvaj, and shows the form
' only for output "E" or "G". AAnalOdobr maps many filter strings to parameters, sending empty
' ones as DBNull, and fills description flags through IzvPreglOpisi.PopolniOpisi.
' PreglSPrometAdhCela builds its header text by looking up names for the entered codes, and
' PreglPrikNarBezDat takes only a date range.
Imports System.Data.SqlClient
Imports WTrgP.AccessManagement
Imports WTrgP.Konstanti
Partial Public Class IzvMater

#Region "Analitika na odobruvanja i zadol'ovanja po artikli"

    ''' <summary>
    ''' An empty string in any filter argument means "no filter" and is sent as DBNull. TipDok,
    ''' OrgEd and brand go through Convert.ToInt32, so a non-numeric value such as "abc" throws
    ''' FormatException before anything reaches the database. Pat, wKomerc, SifReg and Drugo1..7 go
    ''' through Konv.ObjVoInt, and the remaining codes are passed as strings.
    ''' </summary>
    Public Shared Sub AAnalOdobr _
        (ByVal EkranPrinter As String, _
         ByVal TipDok As String, _
         ByVal OrgEd As String, _
         ByVal GrOrg As String, _
         ByVal DatDokOd As String, _
         ByVal DatDokDo As String, _
         ByVal Komint As String, _
         ByVal VI As VlezIzlez, _
         ByVal ArtOd As String, _
         ByVal ArtDo As String, _
         ByVal Grupa As String, _
         ByVal Podg As String, _
         ByVal Pat As String, _
         ByVal KomercKako As String, _
         ByVal Drugo1 As String, _
         ByVal Drugo2 As String, _
         ByVal Drugo3 As String, _
         ByVal Drugo4 As String, _
         ByVal Drugo5 As String, _
         ByVal Drugo6 As String, _
         ByVal Drugo7 As String, _
         ByVal wKomerc As String, _
         ByVal SifReg As String, _
         ByVal brand As String, _
         ByVal TipDokProd As String, _
         ByVal KoiGradovi As String, _
         ByVal KoiRegioni As String, _
         ByVal KoiOE As String, _
         ByVal TipKup As String, _
         ByVal dobav As String, _
         ByVal Zbirno As String, _
         ByVal KDrugo1 As String, _
         ByVal KDrugo2 As String, _
         ByVal KDrugo3 As String, _
         ByVal KDrugo4 As String, _
         ByVal KDrugo5 As String, _
         ByVal KDrugo6 As String, _
         ByVal KDrugo7 As String)

        Dim del As New SqlCommand 'Del na rekordi na koj se primeni query-to
        Dim rep As IzvPreglMater
        Dim repOpisi As IzvPreglOpisi
        Dim ImeFormOpisi As String
        Dim Naslov As String
        Dim ZglobenNaslov As String
        Dim FlaOpisiGrupaRob() As String
        ' The procedure name is used both as CommandText and as the second argument of the
        ' IzvPreglMater constructor.
        Dim SQL As String = "sp_Odobrenie_Analitika_Art"
        Naslov = "ANALITIKA NA ODOBRENIJA-ZADOL@ENIJA PO ARTIKLI"
        ZglobenNaslov = ""
        ImeFormOpisi = ""
        Dim imeRep As String
        imeRep = "crAAnalOdobr"

        Dim vl As String
        ' vl starts as "V", so an enum value other than the three tested below keeps "V". Site
        ' yields "" and is sent as DBNull at @VlIzl, meaning both directions.
        vl = "V"
        If VI = VlezIzlez.Vlez Then vl = "V"
        If VI = VlezIzlez.Izlez Then vl = "I"
        If VI = VlezIzlez.Site Then vl = ""

        With del
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SQL
            ' Example: TipDok "12" binds @Sifra_Dok = 12 (Int32), while TipDok "" binds DBNull.
            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If GrOrg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", GrOrg))
            End If
            ' Convert.ToDateTime parses with the current culture, so the date strings must match
            ' the machine's date format.
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
            End If
            ' The wKomerc argument feeds @Sifra_Obj, not a parameter named after it; the test is
            ' inverted compared with the neighbouring blocks but gives the same empty-to-DBNull
            ' result.
            If wKomerc <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
            If vl = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", vl))
            End If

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
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If

            ' brand uses Convert.ToInt32 and throws on bad input, whereas Pat goes through
            ' Konv.ObjVoInt like the Drugo values.
            If brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(brand)))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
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

            ' KoiGradovi, and the Koi/TipKup values below, are passed as raw strings, so any list
            ' format they carry is interpreted by the procedure.
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(KoiRegioni = "", DBNull.Value, KoiRegioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", IIf(SifReg = "", DBNull.Value, Konv.ObjVoInt(SifReg))))
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))
            ' The dobav argument is bound to @Kto.
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(dobav = "", DBNull.Value, dobav)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            ' Unlike every other filter, @Zbirno is left out of the call entirely when empty
            ' rather than sent as DBNull. The same Zbirno value is also passed to Startuvaj.
            If Zbirno <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Zbirno", Zbirno))

            End If

            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(KDrugo1 = "", DBNull.Value, KDrugo1)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", IIf(KDrugo2 = "", DBNull.Value, KDrugo2)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo3", IIf(KDrugo3 = "", DBNull.Value, KDrugo3)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo4", IIf(KDrugo4 = "", DBNull.Value, KDrugo4)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo5", IIf(KDrugo5 = "", DBNull.Value, KDrugo5)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo6", IIf(KDrugo6 = "", DBNull.Value, KDrugo6)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo7", IIf(KDrugo7 = "", DBNull.Value, KDrugo7)))
        End With

        ' Both ImeFormOpisi and ZglobenNaslov are still empty here. This report's descriptions
        ' come from FlaOpisi instead, which is why ImaFlaOpisi is set.
        rep = New IzvPreglMater(imeRep, SQL, Naslov, ImeFormOpisi.Trim, ZglobenNaslov.Trim)
        rep.ImaFlaOpisi = True

        repOpisi = New IzvPreglOpisi()
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, _
            "", "", DatDokOd, DatDokDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, Komint, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podg, DaNe.Ne, "", "", DaNe.Ne, "", TipDok, "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", SifReg, DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, "", "", "", wKomerc, "", "", DaNe.Ne, "", FlaOpisiGrupaRob, "", "")

        rep.FlaOpisi = FlaOpisiGrupaRob
        rep.gSifraOe = OrgEd
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        ' The command goes to the viewer first and Startuvaj runs after it, with Show last; every
        ' launcher in this class uses that order.
        rep.PostTekRep(del)
        rep.Startuvaj(Zbirno)

        ' For any other output code the method ends without showing the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub


#End Region

#Region "Pregled na prodaba spored specijalni ceni"

    ''' <summary>
    ''' SiteDat True ignores DatOd and DatDo and sends both dates as DBNull. GrpBy chooses between
    ''' article grouping "A" and the default "K", which is passed to rep.GrpBy.
    ''' </summary>
    Public Shared Sub PreglSPrometAdhCela _
        (ByVal EkranPrinter As String, _
         ByVal OrgEd As String, _
         ByVal SiteDat As Boolean, _
         ByVal DatOd As Date, _
         ByVal DatDo As Date, _
         ByVal Oper As String, _
         ByVal BrKasa As String, _
         ByVal KlucSodrz As String, _
         ByVal Dobav As String, _
         ByVal GrpBy As GrupirajPo, _
         ByVal TipKartKor As String, _
         ByVal KomintKor As String)

        Dim del As New SqlCommand 'Del na rekordi na koj se primeni query-to
        Dim rep As IzvPreglMater
        Dim ImeFormOpisi As String
        Dim ProcNazivFormOpisi As String
        Dim Naslov As String
        Dim ZglobenNaslov As String
        Dim err As Greski
        Dim GBY As String
        ProcNazivFormOpisi = "sp_Pregl_SPrometADH_Cela"
        Naslov = "PREGLED NA PRODA@BA PO SPECIJALNI CENI"
        Dim ImeRep As String = "crPreglSPrometADHCela"
        ImeFormOpisi = ""
        ZglobenNaslov = ""
        ' Only GrupirajPo.PoArtkl gives "A"; every other value keeps "K".
        GBY = "K"
        If GrpBy = GrupirajPo.PoArtkl Then
            GBY = "A"
        End If

        'Tukoj se podgotvuvaat opisite, ako postojat

        If OrgEd <> "" Then
            ' Each lookup appends "code name" only when Podigni succeeds. A code that is not found
            ' adds nothing to the description, yet it is still sent as a filter. The same err
            ' variable is reused by every lookup.
            Dim boe As New BazaOrgEd
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, err) Then
                ImeFormOpisi &= OrgEd & " " & boe.ImeOE & vbCrLf
            End If
        End If

        If Oper <> "" Then
            Dim bo As New BazaOperatori
            If bo.Podigni(Oper, PodigniOpcii.Postoecki, err) Then
                ImeFormOpisi &= vbCrLf & Oper & " " & bo.Ime_Oper
            End If
        End If

        If Dobav <> "" Then
            Dim bk As New BazaKomint
            If bk.Podigni(Dobav, PodigniOpcii.Postoecki, err) Then
                ImeFormOpisi &= vbCrLf & Dobav & " " & bk.ImeKup
            End If
        End If

        ' KomintKor is resolved through BazaKomint just like Dobav, so both appear as partner
        ' names in the description.
        If KomintKor <> "" Then
            Dim bk As New BazaKomint
            If bk.Podigni(KomintKor, PodigniOpcii.Postoecki, err) Then
                ImeFormOpisi &= vbCrLf & KomintKor & " " & bk.ImeKup
            End If
        End If

        If SiteDat = False Then
            ' The date range goes into ZglobenNaslov, built from the "p-od" and "p-do" resource
            ' strings around the formatted dates, and only when a range applies.
            ZglobenNaslov = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)
        End If

        If BrKasa <> "" Then
            ZglobenNaslov &= vbCrLf & resOpisi.GetStrRob("kasa") & " " & BrKasa
        End If

        ' The card type name is added to ZglobenNaslov, not to ImeFormOpisi like the other
        ' looked-up names.
        If TipKartKor <> "" Then
            Dim bt As New BazaTipKartKor
            If bt.Podigni(TipKartKor, PodigniOpcii.Postoecki, err) Then
                ZglobenNaslov &= vbCrLf & TipKartKor & " " & bt.Ime
            End If
        End If

        With del
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' ProcNazivFormOpisi holds the stored procedure name and is also passed to the
            ' IzvPreglMater constructor.
            .CommandText = ProcNazivFormOpisi

            ' Because of IIf, Konv.ObjVoInt(OrgEd) runs even when OrgEd is empty; the same holds
            ' for Oper, BrKasa and TipKartKor below.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

            If SiteDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                ' DatOd and DatDo are already Date values, so they are bound without conversion.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Konv.ObjVoInt(Oper))))
            .Parameters.Add(New SqlClient.SqlParameter("@BrKasa", IIf(BrKasa = "", DBNull.Value, Konv.ObjVoInt(BrKasa))))
            .Parameters.Add(New SqlClient.SqlParameter("@KlucSodrz", IIf(KlucSodrz = "", DBNull.Value, KlucSodrz)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipKartKor", IIf(TipKartKor = "", DBNull.Value, Konv.ObjVoInt(TipKartKor))))
            .Parameters.Add(New SqlClient.SqlParameter("@Kom_KartKor", IIf(KomintKor = "", DBNull.Value, KomintKor)))

        End With
        rep = New IzvPreglMater(ImeRep, ProcNazivFormOpisi, Naslov, ImeFormOpisi.Trim, ZglobenNaslov.Trim)
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(del)
        ' GrpBy receives the "A" or "K" flag after PostTekRep and before Startuvaj.
        rep.GrpBy(GBY)
        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

#End Region

#Region "Pregled za prikazna narackite koi sogi zadolzuvale drugo a nesozdale isporaka"
    ''' <summary>
    ''' Both dates are required here. There is no empty-string check, and each string is converted
    ''' with Konv.ObjVoDate for both the header and the procedure parameters.
    ''' </summary>
    Public Shared Sub PreglPrikNarBezDat(ByVal EkranPrinter As String, _
                                                    ByVal DatOd As String, _
                                                    ByVal DatDo As String)

        Dim del As New SqlCommand 'Del na rekordi na koj se primeni query-to
        Dim rep As IzvPreglMater
        Dim ImeFormOpisi As String
        Dim ProcNazivFormOpisi As String
        Dim Naslov As String
        Dim ZglobenNaslov As String
        ProcNazivFormOpisi = "sp_PrikNarBezDatIsporaka"
        Naslov = "NARA^KI BEZ DATUM NA ISPORAKA"
        Dim ImeRep As String = "crPreglNagradaFors"
        ImeFormOpisi = ""
        ZglobenNaslov = ""
        Dim GRBy As String
        GRBy = ""
        ' The header is always built, since there is no "all dates" option in this report.
        ZglobenNaslov = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)

        With del
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcNazivFormOpisi

            ' The parameters hold the result of Konv.ObjVoDate, the same conversion used for the
            ' header text, so both show the same range.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))


        End With
        rep = New IzvPreglMater(ImeRep, ProcNazivFormOpisi, Naslov, ImeFormOpisi.Trim, ZglobenNaslov.Trim)
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(del)
        ' Startuvaj is called without a Zbirno argument, and no GrpBy call is made for this
        ' report.
        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub
#End Region

End Class
