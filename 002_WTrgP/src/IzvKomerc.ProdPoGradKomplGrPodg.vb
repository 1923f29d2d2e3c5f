' Two shared report launchers on IzvKomerc turn filter arguments into a stored-procedure
' SqlCommand, hand it to a new IzvPreglKomerc form and start it. ProdPoGrad_Kompl sends only the
' filters that are not blank and gets its header text from DajKoment, PolniKoment and sInfo.
' ProdPoGrPodg sends every filter and uses DBNull for blank ones, and it fills a descriptions
' array through IzvPreglOpisi.PopolniOpisi. In both, the command is built in full before
' PostTekRep, then the report variant is chosen and Startuvaj runs. Both use the shared connection
' cn and the TekOpc.TimeOutGolem timeout.
Imports WTrgP.modPrv

Partial Public Class IzvKomerc

    Public Shared Sub ProdPoGrad_Kompl(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String,
     ByVal wSiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, ByVal ArtOd As String, ByVal Artdo As String,
     ByVal Brand As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Grupa As String, ByVal Podgr As String,
     ByVal Lokac As String, ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal Pod1 As String, ByVal Pod2 As String,
     ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal TipKup As String,
     ByVal PoKojDatum As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String,
     ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal wPoArt As Boolean, ByVal wPoKom As Boolean,
     ByVal TipDokProd As String, ByVal wKtoDob As String)
        Dim s As String, nazRep As String, SQLcom As New SqlClient.SqlCommand, frmRPK As IzvPreglKomerc
        Dim SP As String, repName As String, Orient As String, wPom As String, Spec As String, Zbir As String
        Dim SpecInfo As String

        ' These are starting values. Spec is set to "N" again below before any use, so "D" never
        ' reaches the procedure.
        repName = "crNemaTakv"
        SP = "sp_ProdPoGradovi_Kompl"
        nazRep = "PRODA@BA PO GRADOVI"
        Orient = "L"
        Spec = "D"
        Zbir = ""
        s = ""
        wPom = ""
        SpecInfo = ""

        ' This value is what @RazbijSostav receives. It is later reused as the variant name given
        ' to Startuvaj.
        Spec = "N"
        ' Filters are passed by position. Only Pod1 and Pod2 of the five Pod codes take part in
        ' the header text. The results come back through sInfo after PolniKoment(Koment).
        DajKoment(SifOrgEd, KoiOE, "", DatOd.ToShortDateString, DatDo.ToShortDateString, ArtOd, Artdo, KupOd, KupDo, wKtoDob, Grupa,
         Podgr, TipKup, Brand, Pod1, Pod2, "", "", "", "", "", "", "", Lokac, "", "", "", "", "", "", "", "", TipDokProd, "", "", "", "", "", "")
        PolniKoment(Koment)
        ' Order of sInfo: index 0 is the header, 1 is the summary line, 2 is the prefix for the
        ' city list, and 3 is the composition info.
        s = sInfo(0) : Zbir = sInfo(1)
        ' For example, with sInfo(2) = "A; " and KoiGradovi = "3,7" the result is "A; Gradovi:
        ' 3,7".
        wPom = sInfo(2) + "Gradovi: " + KoiGradovi
        SpecInfo = sInfo(3)

        With SQLcom
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure : .Parameters.Clear()
            .CommandText = SP
            ' A filter that is empty after trimming is left out of the command altogether. Numeric
            ' codes are converted with TxtVoInt16 and ranges are sent as text.
            If SifOrgEd.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            If KoiOE.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))

            ' When wSiteDat is True, no date bounds are sent. @PoKojDatum is sent in every case.
            If wSiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))

            If TipKup.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipKup", TipKup))
            If Brand.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            If KupOd.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            If KupDo.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            If ArtOd.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            If Artdo.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", Artdo))
            If Grupa.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            If Podgr.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))

            If Lokac.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            If KoiGradovi.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))

            ' Pod codes are sent as Int16, while the Drugo codes further down go through ObjVoInt.
            If Pod1.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            If Pod2.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            If Pod3.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            If Pod4.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            If Pod5.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))

            If Drugo1.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            If Drugo2.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            If Drugo3.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            If Drugo4.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            If Drugo5.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))

            If SifTip.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            ' Sent in every case, unlike the optional filters above it.
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", Spec))

            ' The Boolean switches are turned into the "D"/"N" flags the procedure expects.
            If wPoArt = True Then .Parameters.Add(New SqlClient.SqlParameter("@PoArt", "D")) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@PoArt", "N"))
            If wPoKom = True Then .Parameters.Add(New SqlClient.SqlParameter("@PoKom", "D")) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@PoKom", "N"))

            If TipDokProd.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
            If wKtoDob.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", wKtoDob))
        End With

        ' The form takes the report name, the procedure name, the title, the header text and the
        ' summary line.
        frmRPK = New IzvPreglKomerc(repName, SP, nazRep, s, Zbir)
        frmRPK.Text = nazRep : frmRPK.OutPutNa = EkranPrinter : frmRPK.Orientacija = Orient
        ' The command must be complete at this point. Parameters added after PostTekRep would not
        ' be part of what the form was given.
        frmRPK.PostTekRep(SQLcom)

        ' Picks the variant: both flags give "kom_art", only wPoArt gives "art", only wPoKom gives
        ' "kom", and neither leaves "".
        Spec = ""
        If wPoArt = True And wPoKom = True Then Spec = "kom_art" Else _
         If wPoArt = True Then Spec = "art" Else If wPoKom = True Then Spec = "kom"

        frmRPK.Startuvaj(Spec)
        ' Only the output codes "E" and "G" show the form. Any other code relies on Startuvaj
        ' alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmRPK.Show()
    End Sub

    Public Shared Sub ProdPoGrPodg(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String,
     ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal Artdo As String, ByVal Brand As String,
     ByVal Kup As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal SoDanok As DaNe,
      ByVal TipDokProd As String, ByVal PrikArt As DaNe, ByVal PrikBrand As DaNe, ByVal Skraten As DaNe,
      ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String)
        ' LanveNex is first the @PoArtikli flag and is later reused as the second argument to
        ' ProdGrPodgBrand.
        Dim SQLcom As New SqlClient.SqlCommand(), SoDDV As String, LanveNex As String, SoBrand As String, s As String
        Dim frmPPG As IzvPreglKomerc, FlaOpisi() As String, SP As String, repName As String, nazRep As String
        Dim frmIPO As IzvPreglOpisi, Orient As String, VidIzv As String, Zbir As String

        SP = "sp_ProdPoGrupi_Podgrupi"
        repName = "crProdPoGrPodg" : nazRep = "PRODA@BA PO GRUPI I PODGRUPI NA ARTIKLI"
        ' Defaults: amounts with VAT ("D"), no article rows, no brand split, and report kind "G".
        Orient = "L" : s = "" : Zbir = "" : SoDDV = "D" : LanveNex = "N" : SoBrand = "N" : VidIzv = "G"

        If SoDanok = DaNe.Ne Then SoDDV = "N"
        If PrikArt = DaNe.Da Then LanveNex = "D"
        ' Showing brands switches the kind to "B" and forces article rows. SoBrand becomes "D"
        ' only when articles are also requested.
        If PrikBrand = DaNe.Da Then
            VidIzv = "B" : LanveNex = "D"
            If PrikArt = DaNe.Da Then SoBrand = "D"
        End If

        ' In a single-line If both statements after Then run together. A short report is portrait
        ' with crProdPoGrPodgArtS; otherwise it uses crProdPoGrPodgArt, so the name set earlier is
        ' always replaced.
        If Skraten = DaNe.Da Then Orient = "P" : repName = "crProdPoGrPodgArtS" Else repName = "crProdPoGrPodgArt"

        With SQLcom
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure : .Parameters.Clear()
            .CommandText = SP
            ' Because of the brand rule above, a brand display also asks the procedure for article
            ' rows.
            .Parameters.Add(New SqlClient.SqlParameter("@PoArtikli", LanveNex))
            ' Here every parameter is always present, with DBNull for blank input. The test has no
            ' Trim, so a string of spaces is sent as a value.
            If SifOrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            If KoiOE = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))

            ' Convert.ToDateTime parses under the current culture. Text it cannot parse throws a
            ' FormatException before any form is created.
            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))

            If Brand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Brand))
            If Kup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Kup))

            If ArtOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            If Artdo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", Artdo))

            If Grupa = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            If Podgr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))

            ' @PocnuvaSo is added only for Da. @KolkuMesta is always sent after ObjVoInt
            ' conversion.
            If PocnuvaSo = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", Konv.ObjVoInt(KolkuMesta)))

            If Lokac = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))

            .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", SoDDV))

            If TipDokProd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProdazba", DBNull.Value)) Else _
             .Parameters.Add(New SqlClient.SqlParameter("@TipDokProdazba", TipDokProd))

        End With

        frmPPG = New IzvPreglKomerc(repName, SP, nazRep, s, Zbir)
        ' The flag tells the form that a descriptions array will be supplied before it starts.
        frmPPG.ImaFlaOpisi = True : frmIPO = New IzvPreglOpisi
        ' The same filters and the VAT flag are passed so the descriptions match the query.
        ' FlaOpisi goes in near the end and is Nothing unless PopolniOpisi assigns it.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, Artdo, Kup, _
         DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, Grupa, "", DaNe.Ne, Podgr, "", _
         DaNe.Ne, "", "", "", TipDokProd, "", "", "", "", DaNe.Ne, Brand, "", _
         DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
         DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", _
         DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
         DaNe.Ne, "", "", DaNe.Ne, "", "", _
         DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", SoDDV, "", DaNe.Ne, "", FlaOpisi, "", "")

        frmPPG.FlaOpisi = FlaOpisi
        frmPPG.Text = nazRep : frmPPG.OutPutNa = EkranPrinter : frmPPG.Orientacija = Orient
        frmPPG.PostTekRep(SQLcom)
        ' Excel export uses fixed columns of width 1500, set after the command is posted and
        ' before Startuvaj.
        frmPPG.FixniColVoExcel = True : frmPPG.FixSirKolExcel = 1500

        ' With brands shown, ProdGrPodgBrand gets ("B", "D") only when articles are also shown,
        ' and ("B", "N") otherwise. Without brands it gets ("G", "D") or ("G", "N").
        If PrikBrand = DaNe.Da Then LanveNex = SoBrand
        frmPPG.ProdGrPodgBrand(VidIzv, LanveNex)
        frmPPG.Startuvaj()
        ' The form is displayed on screen only for "E" or "G", as in ProdPoGrad_Kompl.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmPPG.Show()
    End Sub
End Class
