' Builds and launches an item-card report for one article, with its movements and, when a start
' date is given, its opening totals. Input flags arrive as DaNe values and are turned into "D"/"N"
' strings before they are passed to stored procedures and to the report form. If a document or
' posting start date is set, sp_stavr_prom_art runs first to sum inputs and outputs up to the day
' before that start. sp_Razl_Kumul can add earlier price-difference totals, and sp_Stavr_RazlProd
' can add earlier value totals. cmdIzv is configured for sp_stavr_kart_art but not executed here.
' It is handed to the IzvPreglMater form together with the subreport commands, the totals and the
' flags, and the form is shown only for screen or grid output.
Imports System.Data.SqlClient
Partial Public Class IzvMater

#Region " Kartica artikal "

  Public Shared Sub KarticaArtikal(ByVal EkranPrinter As String, _
                                  ByVal SifArtikal As String, _
                                  ByVal SifOrgEd As String, _
                                  ByVal SoDDV As DaNe, _
                                  ByVal SoRazlCeni As DaNe, _
                                  ByVal DatDokOd As String, _
                                  ByVal DatDokDo As String, _
                                  ByVal DatNalOd As String, _
                                  ByVal DatNalDo As String, _
                                  ByVal Prodazna As DaNe, _
                                  ByVal RastOpagj As RastiOpagja, _
                                  ByVal KoiOE As String, _
                                  ByVal Komint As String, _
                                  ByVal PoMagCeni As DaNe, _
                                  ByVal wKomerc As String, _
                                  ByVal PrikKontrSer As DaNe, _
                                  ByVal KontrSer As String, _
                                  ByVal PrikVredn As DaNe, _
                                  ByVal PrikZbFakt As DaNe, _
                                  ByVal PrikAltKolic As DaNe, _
                                  ByVal PrikPren As DaNe)

    ' When DaliAvic is "D", the user also needs the NabavniCeni privilege. Without it the report
    ' is refused before any query runs.
    If TekParam.DaliAvic = "D" AndAlso TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
      Msg.Kazi("nedov-ovlast")
      Exit Sub
    End If

    Dim cmdIzv As New SqlCommand
    Dim cmdRazlPrK As New SqlCommand
    Dim frmIzvPreglMater As IzvPreglMater

    Dim NaslovRTF As String, SubNaslovReportaRTF As String
    Dim RefTekst As String
    Dim SumaVlezi As Decimal, SumaIzlezi As Decimal
    Dim SumaRazlN As Decimal, SumaRazlD As Decimal
    Dim Greska As Greski
    Dim SoCena As String, PoMagPodat As String, PrelivoP As String
    Dim StoranjeVo As String
    Dim PrikDatVoc As String, ZbFakt As String, SoKontrSer As String
    Dim SoDDVSoRazlCeni As String
    Dim SoAltKolic As String, KriteriumMagacin As String
    Dim SumaVredMagOd As Decimal, SumaVredMagDo As Decimal
    Dim PrenVoObj As String

    Dim strSelPart As String, WhereKriterNov As String

    Dim frmIzvIfcKom As IzvIfcKom

    ' podeseni promenlivi
    strSelPart = "crKartArt"
    ' Passed to the form as its criterion name and kept equal to the procedure that cmdIzv finally
    ' holds.
    WhereKriterNov = "sp_stavr_kart_art"

    NaslovRTF = UCase(resOpisi.GetStrRob("rt-kartart"))
    RefTekst = ""
    SubNaslovReportaRTF = ""
    ' Defaults below describe the fullest variant: with VAT, price differences shown, by selling
    ' price, transfers included. The DaNe parameters only switch them off, or switch on the extra
    ' options.
    SoDDVSoRazlCeni = "D"
    PrelivoP = "D"
    PrikDatVoc = "D"
    SumaVlezi = 0
    SumaIzlezi = 0
    SumaVredMagOd = 0
    SumaVredMagDo = 0
    SumaRazlN = 0
    SumaRazlD = 0
    KriteriumMagacin = "O"
    StoranjeVo = "N"
    SoKontrSer = "N"
    SoCena = "N"
    ZbFakt = "N"
    SoAltKolic = "N"
    PrenVoObj = "D"
    PoMagPodat = ""

    frmIzvIfcKom = New IzvIfcKom

    ' A blank article code stops the report with a prompt. Every procedure below filters on
    ' @Sifra_Art.
    If SifArtikal = "" Then
      Msg.Por("VnArtikl")
      Exit Sub
    End If
    ' A specific org unit takes priority. KoiOE is cleared so every procedure below receives
    ' @KoiOE as NULL and filters only by @Sifra_OE.
    If SifOrgEd <> "" AndAlso KoiOE <> "" Then KoiOE = ""
    ' Without values the quantity-only layout crKartArtKol is used. The procedures and totals stay
    ' the same.
    If PrikVredn = DaNe.Ne Then strSelPart = "crKartArtKol"
    If PrikZbFakt = DaNe.Da Then ZbFakt = "D"
    If PrikAltKolic = DaNe.Da Then SoAltKolic = "D"
    If SoDDV = DaNe.Ne Then SoDDVSoRazlCeni = "N"
    If SoRazlCeni = DaNe.Ne Then PrelivoP = "N"
    ' In a single-line If both statements after Then are conditional. Warehouse prices therefore
    ' set StoranjeVo and also give Startuvaj the "mag" data name.
    If PoMagCeni = DaNe.Da Then StoranjeVo = "D" : PoMagPodat = "mag"
    If Prodazna = DaNe.Ne Then PrikDatVoc = "N"
    If PrikKontrSer = DaNe.Da Then SoKontrSer = "D"
    If PrikPren = DaNe.Ne Then PrenVoObj = "N"

    'naslov na reportot
    Dim mSifOE As New BazaOrgEd
    ' Each lookup appends a line to the header only when the record exists. An unknown org unit,
    ' article or partner is simply left out of the header, and the report still runs.
    If mSifOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
      RefTekst &= SifOrgEd & " " & mSifOE.ImeOE & vbCrLf
    End If

    Dim mSifArtikl As New BazaArtikl
    If mSifArtikl.Podigni(SifArtikal, PodigniOpcii.Postoecki, Greska) Then
      If TekParam.DaliAvic = "D" Then
        RefTekst &= SifArtikal & "  " & mSifArtikl.AltIme2.Trim & _
                                  "  " & mSifArtikl.ImeArt & vbCrLf
      Else
        RefTekst &= SifArtikal & " " & mSifArtikl.ImeArt & vbCrLf
      End If
    End If
    ' Choosing a partner sets SoCena to "D". That later suppresses the sp_Razl_Stav subreport,
    ' which has no partner filter.
    If Komint <> "" Then
      SoCena = "D"
      Dim mSifKomint As New BazaKomint
      If mSifKomint.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
        RefTekst &= Komint & " " & mSifKomint.ImeKup
      End If
    End If
    If SoDDV = DaNe.Da Then
      RefTekst &= resOpisi.GetStrRob("p-ceni_soddv")
    Else
      RefTekst &= resOpisi.GetStrRob("p-ceni_bezddv")
    End If
    ' The subtitle gets one line per date range that has at least one bound. The price-basis line
    ' is always appended after them.
    If DatDokOd <> "" Or DatDokDo <> "" Then
      SubNaslovReportaRTF = resOpisi.GetStrRob("p-dok_od") & _
                   Konv.DateTimeVoDat(DatDokOd) & _
                   resOpisi.GetStrRob("p-do") & _
                   Konv.DateTimeVoDat(DatDokDo) & vbCrLf
    End If
    If DatNalOd <> "" Or DatNalDo <> "" Then
      SubNaslovReportaRTF = SubNaslovReportaRTF & resOpisi.GetStrRob("p-nal_od") & _
                   Konv.DateTimeVoDat(DatNalOd) & _
                   resOpisi.GetStrRob("p-do") & _
                   Konv.DateTimeVoDat(DatNalDo) & vbCrLf
    End If
    If Prodazna = DaNe.Da Then
      SubNaslovReportaRTF = SubNaslovReportaRTF & resOpisi.GetStrRob("p-prod_cena")
    Else
      SubNaslovReportaRTF = SubNaslovReportaRTF & resOpisi.GetStrRob("p-mag_cena")
    End If
    If PrikPren = DaNe.Ne Then
      SubNaslovReportaRTF = SubNaslovReportaRTF & vbCrLf & _
        resOpisi.GetStrRob("bez-prenosnici")
    End If

    ' KriteriumMagacin is "O" for Opagjacki and "R" for any other RastiOpagja value. Only the form
    ' uses it.
    If RastOpagj = RastiOpagja.Opagjacki Then
      KriteriumMagacin = "O"
    Else
      KriteriumMagacin = "R"
    End If

    With cmdIzv
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = "sp_stavr_prom_art"

      ' Opening totals are fetched only when a period start exists. With no start date all four
      ' sums stay 0, so the card starts from zero.
      If DatDokOd <> "" Or DatNalOd <> "" Then
        .Parameters.Clear()
        If SifOrgEd = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
        End If
        If KoiOE = "" Then
          .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
        End If
        .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
        ' The lower bound is NULL and the upper bound is the day before the chosen start, so the
        ' procedure sums everything before the period. A start on the 1st of a month gives totals
        ' through the last day of the previous month.
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
        If DatNalOd <> "" Then
          .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
        Else
          .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
        End If
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
        If DatDokOd <> "" Then
          .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
        Else
          .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
        End If
        If Komint = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
        End If
        If wKomerc <> "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Obj", ObjVoInt(wKomerc)))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
        End If
        If KontrSer = "" Then
          .Parameters.Add(New SqlParameter("@KontrSer", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@KontrSer", KontrSer))
        End If
        .Parameters.Add(New SqlParameter("@SoPrenosnici", PrenVoObj))
        ' The parameter is added only for warehouse prices. Otherwise it is omitted, and the
        ' procedure's own default applies.
        If StoranjeVo = "D" Then
          .Parameters.Add(New SqlParameter("@CenaPl_POsnOdArt_BezDDV", "D"))
        End If
        .Parameters.Add(New SqlParameter("@SoDDV", SoDDVSoRazlCeni))
        .Parameters.Add(New SqlParameter("@PoProdaznaC", PrikDatVoc))
        .Parameters.Add(New SqlParameter("@Vlez", SqlDbType.Decimal))
        .Parameters("@Vlez").Value = DBNull.Value
        .Parameters("@Vlez").Scale = 4
        .Parameters("@Vlez").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlParameter("@Izlez", SqlDbType.Decimal))
        .Parameters("@Izlez").Value = DBNull.Value
        .Parameters("@Izlez").Scale = 4
        .Parameters("@Izlez").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlParameter("@Vr_Vlez", SqlDbType.Decimal))
        .Parameters("@Vr_Vlez").Value = DBNull.Value
        .Parameters("@Vr_Vlez").Scale = 4
        .Parameters("@Vr_Vlez").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlParameter("@Vr_Izlez", SqlDbType.Decimal))
        .Parameters("@Vr_Izlez").Value = DBNull.Value
        .Parameters("@Vr_Izlez").Scale = 4
        .Parameters("@Vr_Izlez").Direction = ParameterDirection.Output
        .ExecuteNonQuery()
        ' The output values are read in this order: quantity in, value in, quantity out, value
        ' out. SumaVredMagOd and SumaVredMagDo therefore hold the value of inputs and the value of
        ' outputs, not opening and closing values.
        SumaVlezi = Convert.ToDecimal(.Parameters("@Vlez").Value)
        SumaVredMagOd = Convert.ToDecimal(.Parameters("@Vr_Vlez").Value)
        SumaIzlezi = Convert.ToDecimal(.Parameters("@Izlez").Value)
        SumaVredMagDo = Convert.ToDecimal(.Parameters("@Vr_Izlez").Value)
        '
        'Razlika na promet vo proteklo vreme
        '
        If SoRazlCeni = DaNe.Da And DatDokOd <> "" Then
          ' The same command object is reused. Clearing the parameters first is required, because
          ' sp_Razl_Kumul takes a different parameter set than sp_stavr_prom_art.
          .Parameters.Clear()
          .CommandText = "sp_Razl_Kumul"
          If SifOrgEd = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
          Else
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
          End If
          If KoiOE = "" Then
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
          Else
            .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
          End If
          .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
          .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
          ' As with the opening totals, the range ends on the day before DatDokOd, with an open
          ' lower bound.
          .Parameters.Add(New SqlParameter("@Datum_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
          .Parameters.Add(New SqlParameter("@KumulTipRazlika", "N"))
          .Parameters.Add(New SqlParameter("@RazlikaNet", SqlDbType.Decimal))
          .Parameters("@RazlikaNet").Value = DBNull.Value
          .Parameters("@RazlikaNet").Scale = 4
          .Parameters("@RazlikaNet").Direction = ParameterDirection.Output
          .Parameters.Add(New SqlParameter("@RazlikaDan", SqlDbType.Decimal))
          .Parameters("@RazlikaDan").Value = DBNull.Value
          .Parameters("@RazlikaDan").Scale = 4
          .Parameters("@RazlikaDan").Direction = ParameterDirection.Output
          .ExecuteNonQuery()
          ' A NULL output, meaning no differences, is turned into 0 so the totals handed to the
          ' form are always numbers.
          If .Parameters("@RazlikaNet").Value Is DBNull.Value Then
            SumaRazlN = 0
          Else
            SumaRazlN = Convert.ToDecimal(.Parameters("@RazlikaNet").Value)
          End If
          If .Parameters("@RazlikaDan").Value Is DBNull.Value Then
            SumaRazlD = 0
          Else
            SumaRazlD = Convert.ToDecimal(.Parameters("@RazlikaDan").Value)
          End If
        End If
      End If
      ' The parameters are cleared again because cmdIzv may still hold the opening-total or
      ' difference parameters. This final setup is not executed here; the form receives it through
      ' PostTekRep.
      .Parameters.Clear()
      .CommandText = "sp_stavr_kart_art"
      If SifOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
      End If
      If KoiOE = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      End If
      .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
      .Parameters.Add(New SqlParameter("@PrikZbFakt", ZbFakt))
      ' Unlike the opening totals, the card query uses the exact user-entered bounds. Any blank
      ' bound becomes NULL, leaving that side of the range open.
      If DatNalOd <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
      End If
      If DatNalDo <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
      End If
      If DatDokOd <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
      End If
      If DatDokDo <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
      End If
      If Komint = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
      End If
      If wKomerc <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Obj", ObjVoInt(wKomerc)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
      End If
      .Parameters.Add(New SqlParameter("@PrikKontrSer", SoKontrSer))
      If KontrSer = "" Then
        .Parameters.Add(New SqlParameter("@KontrSer", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KontrSer", KontrSer))
      End If
      .Parameters.Add(New SqlParameter("@SoPrenosnici", PrenVoObj))
      If StoranjeVo = "D" Then
        .Parameters.Add(New SqlParameter("@CenaPl_POsnOdArt_BezDDV", "D"))
      End If
    End With

    ' The header and subtitle are trimmed so the trailing vbCrLf of their last line does not add
    ' an empty line to the report.
    frmIzvPreglMater = New IzvPreglMater(strSelPart, WhereKriterNov, _
                                         NaslovRTF, _
                                         RefTekst.Trim, SubNaslovReportaRTF.Trim)
    frmIzvPreglMater.gSifraOe = SifOrgEd

    frmIzvPreglMater.Text = NaslovRTF
    frmIzvPreglMater.OutPutNa = EkranPrinter
    frmIzvPreglMater.PostTekRep(cmdIzv)
    ' With FLXGAkt on, the form gets concrete dates even when the user left them blank. A blank
    ' start becomes the first date of the current year, and a blank end becomes today. The names
    ' tell the form which cmdIzv parameters those dates correspond to.
    If TekParam.FLXGAkt Then
      If DatDokOd <> "" Then
        frmIzvPreglMater.FLXG_DatOd = ObjVoDate(DatDokOd)
      Else
        frmIzvPreglMater.FLXG_DatOd = DatVre.PrvDatumGod(Date.Now)
      End If
      If DatDokDo <> "" Then
        frmIzvPreglMater.FLXG_DatDo = ObjVoDate(DatDokDo)
      Else
        frmIzvPreglMater.FLXG_DatDo = Date.Today
      End If
      frmIzvPreglMater.FLXG_ImeDatOd = "@Datum_Dok_Od"
      frmIzvPreglMater.FLXG_ImeDatDo = "@Datum_Dok_Do"
    End If

    ' The sp_Razl_Stav subreport is prepared only when three conditions hold: the report does not
    ' use warehouse prices, price differences are requested, and no partner is chosen.
    If StoranjeVo = "N" AndAlso PrelivoP = "D" AndAlso SoCena = "N" Then
      'potreben del od reportot so podatocite za razlikata na promet vo proteklo vreme
      'odnosno reportot sp_Razl_Stav
      With cmdRazlPrK
        .Connection = cn
        .CommandTimeout = TekOpc.TimeOutStd()
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_Razl_Stav"
        .Parameters.Clear()
        If SifOrgEd = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
        End If
        If KoiOE = "" Then
          .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
        End If
        .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
        If DatDokOd <> "" Then
          .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
        Else
          .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
        End If
        If DatDokDo <> "" Then
          .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
        Else
          .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
        End If
      End With
      ' Subreports are attached only for screen, printer or XLS output. For "G" the form gets the
      ' main command only.
      If EkranPrinter = "E" Or EkranPrinter = "P" Or EkranPrinter = "XLS" Then
        frmIzvPreglMater.PostSubReport(cmdRazlPrK, "sp_Razl_Stav")
      End If
    End If
    'RAZLIKA NA MAGACINSKI CENI
    With cmdRazlPrK
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = "sp_Stavr_RazlProd"
      .Parameters.Clear()
      If SifOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
      End If
      If KoiOE = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      End If
      .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
      .Parameters.Add(New SqlParameter("@SoDDV", SoDDVSoRazlCeni))
      If DatNalOd <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
      End If
      If DatNalDo <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
      End If
      If DatDokOd <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
      End If
      If DatDokDo <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
      End If
      .Parameters.Add(New SqlParameter("@PrethVr_Vlez", SqlDbType.Decimal))
      .Parameters("@PrethVr_Vlez").Value = DBNull.Value
      .Parameters("@PrethVr_Vlez").Scale = 4
      .Parameters("@PrethVr_Vlez").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlParameter("@PrethVr_Izlez", SqlDbType.Decimal))
      .Parameters("@PrethVr_Izlez").Value = DBNull.Value
      .Parameters("@PrethVr_Izlez").Scale = 4
      .Parameters("@PrethVr_Izlez").Direction = ParameterDirection.Output
      ' This procedure runs for every output type, before the form is fed, because its output
      ' values may change the value totals.
      .ExecuteNonQuery()
      ' Earlier value totals are added only for warehouse prices, and NULL outputs are skipped.
      ' For example, 1000 from sp_stavr_prom_art plus 50 from @PrethVr_Vlez gives SumaVredMagOd =
      ' 1050.
      If PoMagCeni = DaNe.Da Then
        If Not (.Parameters("@PrethVr_Vlez").Value Is DBNull.Value) Then _
          SumaVredMagOd = SumaVredMagOd + Convert.ToDecimal(.Parameters("@PrethVr_Vlez").Value)
        If Not (.Parameters("@PrethVr_Izlez").Value Is DBNull.Value) Then _
          SumaVredMagDo = SumaVredMagDo + Convert.ToDecimal(.Parameters("@PrethVr_Izlez").Value)
      End If
      If EkranPrinter = "E" Or EkranPrinter = "P" Or EkranPrinter = "XLS" Then
        frmIzvPreglMater.PostSubReport(cmdRazlPrK, "sp_Stavr_RazlProd")
      End If
    End With
    ' When DaliAvic is "D", the form prints in English and switches its title font, matching the
    ' AltIme2 name added to the header.
    If TekParam.DaliAvic = "D" Then
      frmIzvPreglMater.JazikZaPec = "EN"
      frmIzvPreglMater.SetFontNaslovLat()
    End If
    ' All totals and "D"/"N" flags are handed over after both procedures have run, so the form
    ' receives the final value sums.
    frmIzvPreglMater.KarticaArtikal(SumaVlezi, SumaIzlezi, SumaVredMagOd, _
                           SumaVredMagDo, SumaRazlN, SumaRazlD, _
                           SoDDVSoRazlCeni, PrelivoP, PrikDatVoc, _
                         KriteriumMagacin, StoranjeVo, SoCena, _
                              SoAltKolic)
    'za subreport datasetot
    If PoMagPodat <> "" Then
      frmIzvPreglMater.Startuvaj(New Object() {"cKolicV", SumaVlezi, _
                                 "cKolicI", SumaIzlezi, _
                                 "cVrednV", SumaVredMagOd, _
                                 "cVrednI", SumaVredMagDo}, _
                                 PoMagPodat)
    Else
      frmIzvPreglMater.Startuvaj(New Object() {"cKolicV", SumaVlezi, _
                                 "cKolicI", SumaIzlezi, _
                                 "cVrednV", SumaVredMagOd, _
                                 "cVrednI", SumaVredMagDo})
    End If

    ' The form is shown only for "E" and "G". For printer and XLS output the method ends after
    ' Startuvaj.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frmIzvPreglMater.Show()
    End If

  End Sub
#End Region
End Class
