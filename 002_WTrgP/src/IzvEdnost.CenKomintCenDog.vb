' Builds and opens four price-list reports in the shared report viewer IzvPreglEdnost. Each shared
' method turns its filter arguments into two readable condition blocks, stbUslov and stbUslov2,
' that the viewer receives with the report and procedure names. It also puts the same filters as
' parameters on a SqlCommand that calls a stored procedure over the shared connection cn. The
' command is passed to the viewer with PostTekRep before Startuvaj is called, and Show is called
' only for output "E" or "G". An empty argument means "no filter": the first two methods then
' leave the parameter out, while the last two send DBNull.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System
Partial Public Class IzvEdnost

    Public Shared Sub CenKomintIzveden(ByVal EkranPrinter As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Tarifa As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal Dob As String)
        Dim cmKomint As New SqlCommand
        Dim stbUslov As String
        Dim stbUslov2 As String
        Dim stbForm As String
        Dim sp As String
        Dim frep As IzvPreglEdnost
        ' Report name handed to the viewer constructor together with the procedure name.
        Dim nr As String = "crNemaTakov"
        sp = "sp_cen_kom_izveden"
        stbForm = "CENOVNIK ZA KOMINTENT"
        stbUslov = ""
        stbUslov2 = ""
        Dim tmpOsn_Cen_Kom As String
        ' Current value of the "osn_cen_kom" setting from TekParam, passed unchanged as
        ' @Osn_Cen_Kom so the procedure sees the setting in force when the report is requested.
        tmpOsn_Cen_Kom = TekParam.ZemiStr("osn_cen_kom")


        '*****USLOVI******
        stbUslov = stbUslov + "Komintent: " & Komintent & " " & UnvKomObj.KomDajIme(Komintent).Trim & vbCrLf
        If Dob <> "" Then
            stbUslov = stbUslov + "Dobavuva~: " & UnvKomObj.KomDajIme(Dob).Trim & vbCrLf
        End If
        ' The range line appears when either bound is set; with ArtikalOd "100" and ArtikalDo ""
        ' it reads "Artikli od 100 do " and an open upper bound.
        If ArtikalOd <> "" OrElse ArtikalDo <> "" Then
            stbUslov = stbUslov + "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbCrLf
        End If

        If Grupa <> "" Then
            stbUslov = stbUslov + "Grupa: " & BazaGrupi.ImeDaj(Grupa) & vbCrLf
        End If
        ' Subgroup, location, brand, group brand and tariff go into the second condition block;
        ' customer, supplier, article range and group stay in the first.
        If Podgrupa <> "" Then
            stbUslov2 = stbUslov2 + "Podgrupa: " & BazaPodgrupi.ImeDaj(Podgrupa) & vbCrLf
        End If
        If Lokacija <> "" Then
            stbUslov2 = stbUslov2 + "Lokacija: " & Lokacija & vbCrLf
        End If
        If Brand <> "" Then
            stbUslov2 = stbUslov2 + "Brand: " & BazaBrand.ImeDaj(Brand) & vbCrLf
        End If
        If ZbBrand <> "" Then
            stbUslov2 = stbUslov2 + "Zbiren brand: " & BazaZbBrand.ImeDaj(ZbBrand) & vbCrLf
        End If
        If Tarifa <> "" Then
            stbUslov2 = stbUslov2 + "Tarifa: " & BazaTarifi.ImeDaj(Tarifa) & vbCrLf
        End If

        '*************************
        'Ja sredsultam Parameterot

        With cmKomint
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            ' 4 is CommandType.StoredProcedure, so CommandText is taken as the procedure name
            ' rather than SQL text.
            .CommandType = 4
            .CommandText = sp
            ' Only @Sifra_Kup and @Osn_Cen_Kom are always sent; the rest are added only when
            ' non-empty, so SQL Server requires the procedure to declare defaults for any it may
            ' not receive.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komintent))
            .Parameters.Add(New SqlClient.SqlParameter("@Osn_Cen_Kom", tmpOsn_Cen_Kom))
            If Dob <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Dob))
            End If
            If ArtikalOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            If Grupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            If Tarifa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            End If
            If Brand <> "" Then
                ' Convert.ToInt32 throws FormatException for a non-numeric Brand, which stops the
                ' method before the viewer is created.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
        End With

        frep = New IzvPreglEdnost(nr, sp, stbForm, stbUslov, stbUslov2)

        frep.Text = stbForm
        frep.OutPutNa = EkranPrinter

        ' The viewer gets the fully parameterised command first; Startuvaj follows, and Show is
        ' called only for screen-type output.
        frep.PostTekRep(cmKomint)
        frep.Startuvaj()
        ' Any other EkranPrinter value still runs Startuvaj but never calls Show, so no window is
        ' opened.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frep.Show()
        End If
    End Sub


    ''' <summary>
    ''' Combined price list whose sKojIzv switches between two procedures; wKojaPodel is always sent
    ''' and the customer may be given as a range Komintent to KomDo.
    ''' </summary>
    Public Shared Sub CenKomintKombiniran(ByVal EkranPrinter As String, ByVal wKojaPodel As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Tarifa As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal Dob As String, ByVal sKojIzv As String, ByVal KomDo As String)
        Dim cmKomint As New SqlCommand
        Dim stbUslov As String
        Dim stbUslov2 As String
        Dim stbForm As String
        Dim sp As String
        Dim frep As IzvPreglEdnost

        Dim nr As String = "crNemaTakov"
        sp = "sp_cen_kombiniran"
        stbForm = "CENOVNIK ZA KOMINTENT"
        ' With sKojIzv "C", the call uses sp_cen_kup_podel, the commercial-terms title and a
        ' header "Komintent: A - B" without a name lookup; any other value keeps sp_cen_kombiniran
        ' and prints the customer's name.
        If sKojIzv = "C" Then
            sp = "sp_cen_kup_podel"
            stbForm = "KOMERCIJALNI USLOVI PO KOMINTENTI"
        End If
        stbUslov = ""
        stbUslov2 = ""
        If sKojIzv = "C" Then
            stbUslov = stbUslov + "Komintent: " & Komintent & " - " & KomDo & vbCrLf
        Else
            stbUslov = stbUslov + "Komintent: " & Komintent & " " & UnvKomObj.KomDajIme(Komintent).Trim & vbCrLf
        End If
        If Dob <> "" Then
            stbUslov = stbUslov + "Dobavuva~: " & UnvKomObj.KomDajIme(Dob).Trim & vbCrLf
        End If
        If ArtikalOd <> "" OrElse ArtikalDo <> "" Then
            stbUslov = stbUslov + "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbCrLf
        End If

        If Grupa <> "" Then
            stbUslov = stbUslov + "Grupa: " & BazaGrupi.ImeDaj(Grupa) & vbCrLf
        End If
        If Podgrupa <> "" Then
            stbUslov2 = stbUslov2 + "Podgrupa: " & BazaPodgrupi.ImeDaj(Podgrupa) & vbCrLf
        End If
        If Lokacija <> "" Then
            stbUslov2 = stbUslov2 + "Lokacija: " & Lokacija & vbCrLf
        End If
        If Brand <> "" Then
            stbUslov2 = stbUslov2 + "Brand: " & BazaBrand.ImeDaj(Brand) & vbCrLf
        End If
        If ZbBrand <> "" Then
            stbUslov2 = stbUslov2 + "Zbiren brand: " & BazaZbBrand.ImeDaj(ZbBrand) & vbCrLf
        End If
        If Tarifa <> "" Then
            stbUslov2 = stbUslov2 + "Tarifa: " & BazaTarifi.ImeDaj(Tarifa) & vbCrLf
        End If

        '*************************
        'Ja sredsultam Parameterot

        With cmKomint
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = 4
            .CommandText = sp

            ' Unlike CenKomintIzveden, the customer is optional here, and no @Osn_Cen_Kom is sent.
            If Komintent <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komintent))
            End If
            If KomDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomDo))
            End If
            ' @KojaPodel is added unconditionally, so an empty wKojaPodel reaches the procedure as
            ' an empty string, not as an omitted parameter.
            .Parameters.Add(New SqlClient.SqlParameter("@KojaPodel", wKojaPodel))
            If Dob <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Dob))
            End If
            If ArtikalOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            If Grupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            If Tarifa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            End If
            If Brand <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
        End With

        frep = New IzvPreglEdnost(nr, sp, stbForm, stbUslov, stbUslov2)

        frep.Text = stbForm
        frep.OutPutNa = EkranPrinter

        frep.PostTekRep(cmKomint)
        frep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frep.Show()
        End If
    End Sub

    Public Shared Sub SpecCenDog(ByVal EkranPrinter As String, ByVal wSiteDat As Boolean, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal Kom As String, ByVal TipKup As String, ByVal Pat As String, ByVal TipCen As String, ByVal Aktiven As String, ByVal DogBr As String)
        Dim cmSpecCen As New SqlCommand
        Dim stbUslov As String
        Dim stbUslov2 As String
        Dim stbForm As String
        Dim sp As String
        Dim frep As IzvPreglEdnost

        Dim nr As String = "crSpecCenDog"
        sp = "sp_SpecCenDog"
        stbForm = "SPECIFIKACIJA NA CENOVNICI PO KOMINTENTI"
        stbUslov = ""
        stbUslov2 = ""
        ' Later header parts are prefixed with vbCrLf, so when DogBr is empty stbUslov starts with
        ' a line break; the Trim calls before the viewer is built remove it.
        If DogBr <> "" Then
            stbUslov = "Dogovor broj: " & DogBr
        End If
        If Kom <> "" Then
            Dim d As New BazaKomint
            Dim Greska As Greski
            ' The customer line is added only when Podigni finds an existing record; if the lookup
            ' fails, the code still filters by Kom but the header leaves it out.
            If d.Podigni(Kom, PodigniOpcii.Postoecki, Greska) Then stbUslov = stbUslov & vbCrLf & Kom & " " & d.ImeKup
        End If
        If TipKup <> "" Then
            Dim d As New BazaGTipKup
            Dim Greska As Greski
            If d.Podigni(TipKup, PodigniOpcii.Postoecki, Greska) Then stbUslov = stbUslov & vbCrLf & TipKup & " " & d.ImeTipKup
        End If
        If wSiteDat = False Then
            stbUslov = stbUslov & vbCrLf & "po~.va`nost od " & DatumOd.ToShortDateString & " do " & DatumDo.ToShortDateString
        End If

        ' "D" and "N" produce a header line; "S" adds no line and, at the parameter step, becomes
        ' DBNull, meaning no activity filter.
        If Aktiven = "D" Then
            stbUslov2 = stbUslov2 & vbCrLf & "Samo aktivni"
        ElseIf Aktiven = "N" Then
            stbUslov2 = stbUslov2 & vbCrLf & "Samo neaktivni"
        End If

        If Pat <> "" Then
            Dim p As New BazaPatnici
            Dim Greska As Greski
            ' Salesperson header uses the same lookup rule as customer and customer type: shown
            ' only when Podigni succeeds.
            If p.Podigni(Pat, PodigniOpcii.Postoecki, Greska) Then stbUslov2 = stbUslov2 & vbCrLf & Pat & " " & p.Ime
        End If
        '*************************
        'Ja sredsultam Parameterot

        With cmSpecCen

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = 4
            .Parameters.Clear()

            .CommandText = sp
            If wSiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DatumDo))
            End If

            ' Every filter parameter is always present here, with DBNull standing for "no filter",
            ' so the procedure receives the same parameter set on every call apart from the
            ' optional dates.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kom = "", DBNull.Value, Kom)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            ' TipCen and Aktiven use "S" as the no-filter value, whereas the text filters use the
            ' empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@TipCenovnik", IIf(TipCen = "S", DBNull.Value, TipCen)))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", IIf(Aktiven = "S", DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlClient.SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
            ' IIf evaluates both arguments, so Konv.ObjVoInt(Pat) runs even when Pat is empty;
            ' only the result is discarded.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
        End With


        ' String.Trim removes the leading and trailing CR/LF left by the header-building steps
        ' above.
        frep = New IzvPreglEdnost(nr, sp, stbForm, stbUslov.Trim(), stbUslov2.Trim())

        frep.Text = stbForm
        frep.OutPutNa = EkranPrinter

        frep.PostTekRep(cmSpecCen)
        frep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Contract price-list analysis with two independent date ranges: contract validity, controlled
    ''' by SiteDat, and turnover, controlled by SiteDatPromet, plus article, group and activity
    ''' filters.
    ''' </summary>
    Public Shared Sub AnalCenDog(ByVal EkranPrinter As String, _
    ByVal DatumOd As Date, _
    ByVal DatumDo As Date, _
    ByVal SiteDat As Boolean, _
    ByVal Kom As String, _
    ByVal TipKup As String, _
    ByVal Pat As String, _
    ByVal TipCen As String, _
    ByVal Aktiven As String, _
    ByVal DogBr As String, _
    ByVal ArtOd As String, _
    ByVal ArtDo As String, _
    ByVal Podg As String, _
    ByVal Gr As String, _
    ByVal AktivenS As String, _
    ByVal ProdBezDog As DaNe, _
    ByVal PrikPromet As Boolean, _
    ByVal DatumPrometOd As Date, _
    ByVal DatumPrometDo As Date, _
    ByVal SiteDatPromet As Boolean, _
    ByVal VkupnoPoDogovor As Boolean)

        Dim cmSpecCen As New SqlCommand
        Dim stbUslov As String
        Dim stbUslov2 As String
        Dim spSta As String
        Dim spPromet As String
        Dim stbForm As String
        Dim lOriPromet As String
        Dim lPro As String
        Dim frep As IzvPreglEdnost
        Dim nrSta As String

        nrSta = "crSpecCenDogSta"
        spSta = "sp_SpecCenDogSta"
        spPromet = "sp_SpecCenDogSta"
        ' With CenDogVr "D", both the report name and the procedure run by the command get "_vr";
        ' spPromet keeps the base name and is the procedure name given to the viewer.
        If TekParam.CenDogVr = "D" Then
            nrSta = nrSta + "_vr"
            spSta = spSta + "_vr"
        End If

        stbForm = "ANALITIKA NA CENOVNICI PO KOMINTENTI"
        stbUslov = ""
        stbUslov2 = ""
        ' lOriPromet starts as "L" and becomes "P" when PrikPromet is False; it is used for both
        ' Orientacija and Orient.
        lOriPromet = "L"
        lPro = "D"

        ' lPro is "N" only for DaNe.Ne; any other ProdBezDog value sends "D" as @DajProdBezDog.
        If ProdBezDog = DaNe.Ne Then
            lPro = "N"
        End If

        If DogBr <> "" Then
            stbUslov = "Dogovor broj: " & DogBr
        End If
        If Kom <> "" Then

            stbUslov = stbUslov & vbCrLf & Kom & " " & UnvKomObj.KomDajIme(Kom)
        End If
        If TipKup <> "" Then
            stbUslov = stbUslov & vbCrLf & BazaGTipKup.ImeDaj(TipKup)
        End If
        If SiteDat = False Then

            stbUslov = stbUslov & vbCrLf & " Po~etok na va`nost od " & DatumOd.ToShortDateString & " do " & DatumDo.ToShortDateString
        End If

        If Aktiven = "D" Then
            stbUslov = stbUslov & vbCrLf & "Samo aktivni cenovnici"
        ElseIf Aktiven = "N" Then
            stbUslov = stbUslov & vbCrLf & "Samo neaktivni cenovnici"
        End If


        ' With only ArtDo set, stbUslov2 begins " do X name"; the Trim at construction removes the
        ' leading space.
        If ArtOd <> "" Then
            stbUslov2 = ArtOd & " " & BazaArtikl.ImeDaj(ArtOd)
        End If
        If ArtDo <> "" Then
            stbUslov2 = stbUslov2 & " do " & ArtDo & " " & BazaArtikl.ImeDaj(ArtDo)
        End If

        If Gr <> "" Then
            stbUslov2 = stbUslov2 & vbCrLf & Gr & " " & BazaGrupi.ImeDaj(Gr)
        End If
        If Podg <> "" Then
            ' The subgroup line ends with its own line break, so a following salesperson or
            ' activity line is preceded by an empty line.
            stbUslov2 = stbUslov2 & vbCrLf & Podg & " " & BazaPodgrupi.ImeDaj(Podg) & vbCrLf
        End If

        If Pat <> "" Then
            stbUslov2 = stbUslov2 & vbCrLf & Pat & " " & BazaPatnici.ImeDaj(Pat)
        End If
        If AktivenS = "D" Then
            stbUslov2 = stbUslov2 & vbCrLf & "Samo aktivni artikli"
        ElseIf AktivenS = "N" Then
            stbUslov2 = stbUslov2 & vbCrLf & "Samo neaktivni artikli"
        End If
        If PrikPromet = False Then
            lOriPromet = "P"
        End If
        '*************************
        'Ja sredsultam Parameterot

        With cmSpecCen

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = 4
            .Parameters.Clear()

            .CommandText = spSta
            If SiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DatumDo))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kom = "", DBNull.Value, Kom)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            ' "S" again means no filter for TipCen, Aktiven and AktivenS, while the code, article
            ' and group filters use the empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@TipCenovnik", IIf(TipCen = "S", DBNull.Value, TipCen)))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", IIf(Aktiven = "S", DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlClient.SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlClient.SqlParameter("@AktivenSta", IIf(AktivenS = "S", DBNull.Value, AktivenS)))
            .Parameters.Add(New SqlClient.SqlParameter("@DajProdBezDog", lPro))

            ' PrikPromet is sent as "D" or "N" on every call, while lOriPromet is derived from the
            ' same flag.
            .Parameters.Add(New SqlClient.SqlParameter("@PrikPromet", IIf(PrikPromet = True, "D", "N")))

            ' Turnover dates are sent only when SiteDatPromet is False, independently of the
            ' validity-date choice above.
            If SiteDatPromet = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Promet_Od", DatumPrometOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Promet_Do", DatumPrometDo))
            End If

            ' @VkupnoPoDogovor is sent only as "D"; when the flag is False, the parameter is
            ' omitted rather than sent as "N".
            If VkupnoPoDogovor = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@VkupnoPoDogovor", "D"))
            End If

        End With

        frep = New IzvPreglEdnost(nrSta, spPromet, stbForm, stbUslov.Trim(), stbUslov2.Trim())

        frep.Text = stbForm
        frep.OutPutNa = EkranPrinter
        ' Orientation is set as a property before the command is posted and applied again through
        ' Orient afterwards.
        frep.Orientacija = lOriPromet
        frep.PostTekRep(cmSpecCen)
        frep.Orient(lOriPromet)
        ' VkupnoPoDogovor takes precedence: with both flags True, Startuvaj receives "Vkupno";
        ' with only PrikPromet True, it receives "promet"; otherwise no argument.
        If VkupnoPoDogovor = True Then
            frep.Startuvaj("Vkupno")
        ElseIf PrikPromet = True Then
            frep.Startuvaj("promet")
        Else
            frep.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frep.Show()
        End If
    End Sub

End Class
