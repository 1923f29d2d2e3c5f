' Runs a date-based stock report. It checks that an organizational unit or a group of units was
' chosen, then turns the enum options into one-letter flags. It looks up display names for the
' chosen filters to build header text blocks, and builds a stored-procedure command whose
' parameters mirror those filters. All of this goes to an IzvPreglMater form, whose calls run in a
' set order: PostTekRep with the command, then Opis3456 with the extra header blocks, then ZalDat
' with the flags, then Startuvaj, and Show only for screen output.
Imports System.Data.SqlClient

Partial Public Class IzvMater

  ''' <summary>
  ''' Every filter argument is a string where an empty value means "no filter" and becomes a NULL
  ''' parameter. Datum must be convertible by Convert.ToDateTime in the current culture, or the
  ''' method throws before the report is created. SifOrgEd, Brand, ZbBrand and the Drugo/KDrugo
  ''' codes must be numeric when not empty.
  ''' </summary>
  Public Shared Sub ZalihaDatum(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, ByVal Danok As DaNe, ByVal Tarifa As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal Datum As String, ByVal PoArtikl As DaNe, ByVal Stavki As DaNe, ByVal PrikPakuv As DaNe, ByVal PrikTezina As DaNe, ByVal dKojaCena As KojaCena, ByVal sImeCena As String, ByVal DalieSoDanok As String, ByVal Razbij As DaNe, ByVal PrikIskl As DaNe, ByVal PrikVredn As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal KFLok As DaNe, ByVal RekPoEdMera As DaNe, ByVal SiteArt As DaNe, ByVal PrikUL As DaNe, ByVal PrikLok As DaNe, ByVal KolicOd As String, ByVal KolicDo As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal PrikVredProm As DaNe, ByVal Katart_KtoAnal As String, ByVal SifDiv As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String)
    Dim Privez2 As String
    Dim cm As New SqlCommand()
    Dim rep As IzvPreglMater
    Dim DaliIskl, PrikKF, Koi_Artikli, Privez1, Kriterium As String
    Dim zvIfc As IzvIfcKom
    Dim Naslov, Privez3, Privez4, Privez5, Privez6 As String
    Dim ErrOE As Greski
    Dim Podred, SpecFirma, RekPEM, ImeProc, ImeProcRep As String
    ' The starting ImeRep is always replaced in the PoArtikl branch below, so it only acts as a
    ' default.
    Dim ImeRep As String = "crZalNaDatum"
    ImeProc = "sp_zaliha_datum"
    ' ImeProcRep is never changed, so the report gets the sp_zaliha_datum name even when Razbij
    ' switches the command itself to the _sostav procedure.
    ImeProcRep = "sp_zaliha_datum"
    Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-tekzaldat"))
    Dim KojaCenaKod, SoDDV As String
    Dim Orientacija As String = "P"
    Privez1 = ""
    Kriterium = ""
    Privez2 = ""
    Koi_Artikli = ""
    ' These are defaults. Each flag is overwritten below only when its matching option is Da.
    ' PrikKF starts as "" rather than "N" so that, unless KFLok is Da, the @KFLokacija parameter
    ' is sent as NULL and the location header shows the bare code.
    SoDDV = "D"
    Dim PrikStavki As String = "D"
    Dim PrikLokac As String
    Dim PrikPak As String = "N"
    Dim PrikTez As String = "N"
    PrikLokac = "N"
    KojaCenaKod = "C"
    DaliIskl = "N"
    PrikKF = ""
    RekPEM = "N"
    Dim PrikUloz, PrikVred, sProsNab As String
    Dim PrikSite As String = "N"
    PrikUloz = "N"
    PrikVred = "N"
    SpecFirma = "N"
    sProsNab = "N"
    Privez3 = ""
    Privez4 = ""
    Privez5 = ""
    Privez6 = ""
    zvIfc = New IzvIfcKom()

    ' With neither a unit code nor a unit group, the user gets a message and the method returns
    ' before any lookup or query.
    If SifOrgEd = "" And KoiOE = "" Then
      Msg.Por("VnOrgEdGOrgEd")
      Exit Sub
    End If

    ' SpecFirma becomes "D" only for the firm code TAC; it is passed on to ZalDat.
    If TekParam.KojaFirma = "TAC" Then
      SpecFirma = "D"
    End If
    If Razbij = DaNe.Da Then
      ImeProc = "sp_zaliha_datum_sostav"
    End If
    ' The flag is inverted: @Iskluci is "D" when PrikIskl is Ne.
    If PrikIskl = DaNe.Ne Then
      DaliIskl = "D"
    End If
    If KFLok = DaNe.Da Then
      PrikKF = "D"
    End If
    If RekPoEdMera = DaNe.Da Then
      RekPEM = "D"
    End If
    If SiteArt = DaNe.Da Then
      PrikSite = "D"
    End If
    If PrikUL = DaNe.Da Then
      PrikUloz = "D"
    End If
    If PrikVredn = DaNe.Da Then
      PrikVred = "D"
    End If
    If PrikLok = DaNe.Da Then
      PrikLokac = "D"
    End If
    If PrikPakuv = DaNe.Da Then
      PrikPak = "D"
    End If
    If PrikTezina = DaNe.Da Then
      PrikTez = "D"
    End If
    If PrikVredProm = DaNe.Da Then
      sProsNab = "D"
    End If

    ' PoArtikl Da always picks crZalNaDatumPoArt, whatever PrikVredn is. Otherwise PrikVredn Ne
    ' picks the layout without values.
    If PoArtikl = DaNe.Ne Then
      If PrikVredn = DaNe.Ne Then
        ImeRep = "crZalNaDatumBezVredn"
      Else
        ImeRep = "crZalNaDatum"
      End If
    Else
      ImeRep = "crZalNaDatumPoArt"
    End If

    ' Each price choice maps to a letter. An unmatched value keeps the default "C". Only NNabCena
    ' also replaces the title, and adds " NA DATUM" when PrikVredProm is Da.
    If dKojaCena = KojaCena.NNabCena Then
      KojaCenaKod = "N"
      Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-tekzal_pros_nabc"))
      If PrikVredProm = DaNe.Da Then
        Naslov &= " NA DATUM"
      End If
    ElseIf dKojaCena = KojaCena.NabCena Then
      KojaCenaKod = "P"
    ElseIf dKojaCena = KojaCena.DogCena Then
      KojaCenaKod = "D"
    ElseIf dKojaCena = KojaCena.MalCena Then
      KojaCenaKod = "M"
    ElseIf dKojaCena = KojaCena.GotCena Then
      KojaCenaKod = "G"
    ElseIf dKojaCena = KojaCena.SpeCena Then
      KojaCenaKod = "S"
    End If

    ' If no branch matches, Podred stays Nothing. In VB, Nothing = "" is True for strings, so
    ' @Podred is then sent as NULL.
    If Podreduv = Podreduvanje.PoGrupa Then
      Podred = "G"
    ElseIf Podreduv = Podreduvanje.PoIme Then
      Podred = "A"
    ElseIf Podreduv = Podreduvanje.PoSifra Then
      Podred = "S"
    ElseIf Podreduv = Podreduvanje.PoPodgr Then
      Podred = "P"
    ElseIf Podreduv = Podreduvanje.PoLokacija Then
      Podred = "L"
    ElseIf Podreduv = Podreduvanje.PoKomintent Then
      Podred = "K"
    End If

    If Stavki = DaNe.Ne Then
      PrikStavki = "N"
    End If

    ' For a KojaZaliha value not listed here, Koi_Artikli stays "", @Koi_Artikli becomes NULL and
    ' no header line is added.
    If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
      Koi_Artikli = "S"
      Privez1 = modPrv.resOpisi.GetStrRob("n-zal_razl_nula") & vbCrLf
    ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
      Koi_Artikli = "N"
      Privez1 = modPrv.resOpisi.GetStrRob("n-zal_neg") & vbCrLf
    ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
      Koi_Artikli = "P"
      Privez1 = modPrv.resOpisi.GetStrRob("n-zal_poz") & vbCrLf
    ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
      Koi_Artikli = "0"
      Privez1 = modPrv.resOpisi.GetStrRob("n-zal_edn_nula") & vbCrLf
    End If

    ' If Danok is neither Da nor Ne, SoDDV keeps its default "D" and no tax line is added.
    If Danok = DaNe.Da Then
      SoDDV = "D"
      Privez1 = Privez1 & sImeCena & UCase(modPrv.resOpisi.GetStrRob("p-sodanok")) & vbCrLf
    ElseIf Danok = DaNe.Ne Then
      SoDDV = "N"
      Privez1 = Privez1 & sImeCena & UCase(modPrv.resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
    End If

    ' The header is built in blocks. Privez1 and Privez2 go to the report constructor; Privez3 to
    ' Privez6 go to Opis3456 after trimming, and Privez6 always stays empty. Each lookup below
    ' adds text only when Podigni succeeds; a failed lookup is skipped silently, and ErrOE is
    ' reused by every call.
    Dim Pole As IzvIfc.PolinjaReport
    Dim dbOrgEd As BazaOrgEd
    Dim dbKomint As BazaKomint
    Dim dbGrupa As BazaGrupi
    Dim dbPodgrupa As BazaPodgrupi
    Dim dbBrand, dbZbBrand As BazaBrand
    Dim dbDrugo1, dbDrugo2, dbDrugo3, dbDrugo4, dbDrugo5 As BazaDrugoX
    Dim dbTarifa As BazaTarifi
    Dim dbAnal As BazaAnal
    Dim dbDiv As BazaDivizii

    If SifOrgEd <> "" Then
      dbOrgEd = New BazaOrgEd()
      If dbOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, ErrOE) Then
        Privez1 = Privez1 & SifOrgEd & " " & dbOrgEd.ImeOE & vbCrLf
      End If
    End If
    If ArtikalOd <> "" Then
      ' No line break is added here, so the "to" part on the next lines continues on the same
      ' header line. For example, from A1 to A9 becomes one line.
      Privez1 = Privez1 & modPrv.resOpisi.GetStrRob("p-art_od") & ArtikalOd
    End If
    If ArtikalDo <> "" Then
      ' If the report defines a field named "kkDo", its text is the label; otherwise the "p-do"
      ' resource string is used.
      If zvIfc.NajdiPoleReportIma("kkDo", Pole) Then
        Privez1 = Privez1 & Pole.Tekst & ArtikalDo & vbCrLf
      Else
        Privez1 = Privez1 & modPrv.resOpisi.GetStrRob("p-do") & ArtikalDo & vbCrLf
      End If
    End If
    If Komintent <> "" Then
      dbKomint = New BazaKomint()
      If dbKomint.Podigni(Komintent, PodigniOpcii.Postoecki, ErrOE) Then
        Privez1 = Privez1 & Komintent & " " & dbKomint.ImeKup.Trim() & vbCrLf
      End If
    End If
    If Grupa <> "" Then
      dbGrupa = New BazaGrupi()
      If dbGrupa.Podigni(Grupa, PodigniOpcii.Postoecki, ErrOE) Then
        ' No line break is appended, so the group name is the last text of Privez1.
        Privez1 = Privez1 & Grupa & " " & dbGrupa.ImeGrupa
      End If
    End If
    If Podgrupa <> "" Then
      dbPodgrupa = New BazaPodgrupi()
      If dbPodgrupa.Podigni(Podgrupa, PodigniOpcii.Postoecki, ErrOE) Then
        ' Privez2 is assigned rather than appended, which works because it is still empty at this
        ' point.
        Privez2 = Podgrupa & " " & dbPodgrupa.ImePodGr & vbCrLf
      End If
    End If
    If Lokacija <> "" Then
      ' The "p-kontralok" prefix is used only when KFLok was Da.
      If PrikKF = "" Then
        Privez2 = Privez2 & Lokacija & vbCrLf
      Else
        Privez2 = Privez2 & modPrv.resOpisi.GetStrRob("p-kontralok") & Lokacija & vbCrLf
      End If
    End If
    If Brand <> "" Then
      dbBrand = New BazaBrand()
      If dbBrand.Podigni(Brand, PodigniOpcii.Postoecki, ErrOE) Then
        Privez2 = Privez2 & Brand & " " & dbBrand.ImeBrend & vbCrLf
      End If
    End If
    If ZbBrand <> "" Then
      dbZbBrand = New BazaBrand()
      If dbZbBrand.Podigni(ZbBrand, PodigniOpcii.Postoecki, ErrOE) Then
        ' Like Drugo3 below, this entry ends without a line break; the trailing-space trim at
        ' Opis3456 only affects Privez3 to Privez6.
        Privez2 = Privez2 & ZbBrand & " " & dbZbBrand.ImeBrend
      End If
    End If
    If Drugo1 <> "" Then
      dbDrugo1 = New BazaDrugoX()
      dbDrugo1.KoeDrugo = "1"
      If dbDrugo1.Podigni(Drugo1, PodigniOpcii.Postoecki, ErrOE) Then
        Privez3 = Privez3 & Drugo1 & " " & dbDrugo1.Ime & vbCrLf
      End If
    End If
    If Drugo2 <> "" Then
      dbDrugo2 = New BazaDrugoX()
      dbDrugo2.KoeDrugo = "2"
      If dbDrugo2.Podigni(Drugo2, PodigniOpcii.Postoecki, ErrOE) Then
        Privez3 = Privez3 & Drugo2 & " " & dbDrugo2.Ime & vbCrLf
      End If
    End If
    If Drugo3 <> "" Then
      dbDrugo3 = New BazaDrugoX()
      dbDrugo3.KoeDrugo = "3"
      If dbDrugo3.Podigni(Drugo3, PodigniOpcii.Postoecki, ErrOE) Then
        Privez3 = Privez3 & Drugo3 & " " & dbDrugo3.Ime
      End If
    End If
    If Drugo4 <> "" Then
      dbDrugo4 = New BazaDrugoX()
      dbDrugo4.KoeDrugo = "4"
      If dbDrugo4.Podigni(Drugo4, PodigniOpcii.Postoecki, ErrOE) Then
        ' Privez4 is assigned here, not appended. This is safe because Privez4 is still empty at
        ' this point.
        Privez4 = Drugo4 & " " & dbDrugo4.Ime & vbCrLf
      End If
    End If
    If Drugo5 <> "" Then
      dbDrugo5 = New BazaDrugoX()
      dbDrugo5.KoeDrugo = "5"
      If dbDrugo5.Podigni(Drugo5, PodigniOpcii.Postoecki, ErrOE) Then
        Privez4 = Privez4 & Drugo5 & " " & dbDrugo5.Ime & vbCrLf
      End If
    End If
    If Tarifa <> "" Then
      dbTarifa = New BazaTarifi()
      If dbTarifa.Podigni(Tarifa, PodigniOpcii.Postoecki, ErrOE) Then
        Privez4 = Privez4 & Tarifa & " " & dbTarifa.ImeTarifa & vbCrLf
      End If
    End If
    If Razbij = DaNe.Da Then
      ' Razbij adds a closing note to Privez4, matching the switch to the _sostav procedure.
      Privez4 &= modPrv.resOpisi.GetStrRob("p-razbsostav")
    End If

    ' The report date is always the first line of Privez5, in dd/MM/yy format. The unit group code
    ' and the analytic account or division names follow on their own lines.
    Privez5 = Format(Convert.ToDateTime(Datum), "dd/MM/yy").ToString() & vbCrLf
    If KojaGOrgEd <> "" Then
      Privez5 &= KojaGOrgEd
    End If
    If Katart_KtoAnal <> "" Then
      dbAnal = New BazaAnal()
      If dbAnal.Podigni(Katart_KtoAnal, PodigniOpcii.Postoecki, ErrOE) Then
        Privez5 = Privez5 & vbCrLf & Katart_KtoAnal & " " & dbAnal.ImeAnal
      End If
    End If
    If SifDiv <> "" Then
      dbDiv = New BazaDivizii()
      If dbDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, ErrOE) Then
        Privez5 = Privez5 & vbCrLf & SifDiv & " " & dbDiv.Ime
      End If
    End If

    With cm
      .Connection = modPrv.cn
      ' The command waits three times the "huge" timeout setting, because the query runs over the
      ' whole range of articles.
      .CommandTimeout = 3 * TekOpc.TimeOutOgromen()
      .CommandType = CommandType.StoredProcedure
      .CommandText = ImeProc
      ' Each optional filter follows the same pattern: an empty string is sent as DBNull,
      ' otherwise the value is sent, converted where needed. Convert.ToInt16 throws
      ' OverflowException for a unit code above 32767 and FormatException for non-numeric text.
      If SifOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
      End If
      If KoiOE = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      End If
      If Koi_Artikli = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Artikli", Koi_Artikli))
      End If
      If Podred = "" Then
        .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Podred", Podred))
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
      If Komintent = "" Then
        .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Kto", Komintent))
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
      If PrikKF = "" Then
        .Parameters.Add(New SqlParameter("@KFLokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KFLokacija", PrikKF))
      End If
      If Tarifa = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
      End If
      If Brand = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
      Else
        ' Brand codes are converted to Int32, so a non-numeric brand text throws before the query
        ' runs.
        .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
      End If
      If ZbBrand = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
      End If
      .Parameters.Add(New SqlParameter("@SoDDV", SoDDV))
      ' Datum is converted again here, so the query date and the header date come from the same
      ' string.
      .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
      .Parameters.Add(New SqlParameter("@Iskluci", DaliIskl))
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
      ' @SiteArt and, below, @ProsNabCena are added only for sp_zaliha_datum. The _sostav
      ' procedure used when Razbij is Da gets neither of them.
      If Razbij = DaNe.Ne Then
        .Parameters.Add(New SqlParameter("@SiteArt", PrikSite))
      End If
      If KDrugo1 = "" Then
        .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
      End If
      If KDrugo2 = "" Then
        .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
      End If
      If KDrugo3 = "" Then
        .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
      End If
      If KDrugo4 = "" Then
        .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
      End If
      If KDrugo5 = "" Then
        .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
      End If
      ' Unlike the other filters, KDrugo6 and KDrugo7 are left out entirely when empty instead of
      ' being sent as NULL.
      If KDrugo6 <> "" Then
        .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
      End If
      If KDrugo7 <> "" Then
        .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
      End If
      If Razbij = DaNe.Ne Then
        .Parameters.Add(New SqlParameter("@ProsNabCena", sProsNab))
      End If
      If Katart_KtoAnal = "" Then
        .Parameters.Add(New SqlParameter("@Katart_KtoAnal", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Katart_KtoAnal", Katart_KtoAnal))
      End If
      ' IIf evaluates both branches, so Konv.ObjVoInt is called on SifDiv even when it is empty.
      ' The result is discarded and DBNull is sent.
      .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
    End With

    ' The constructor gets the report layout, the procedure name, the title and the first two
    ' header blocks.
    rep = New IzvPreglMater(ImeRep, ImeProcRep, Naslov, Privez1, Privez2)
    rep.gSifraOe = SifOrgEd
    rep.gGrupaOe = KoiOE
    rep.Text = Naslov
    rep.OutPutNa = EkranPrinter
    rep.Orientacija = Orientacija
    ' The prepared command is handed over before the header and flag settings below, and Startuvaj
    ' is the last call to run.
    rep.PostTekRep(cm)
    rep.Opis3456(Privez3.Trim(), Privez4.Trim(), Privez5.Trim(), Privez6.Trim())
    ' KolicOd and KolicDo, the quantity range, are not sent to the procedure; they go only to the
    ' report through ZalDat, together with the one-letter flags.
    rep.ZalDat(PrikStavki, PrikPak, PrikTez, KojaCenaKod, DalieSoDanok, SoDDV, Podred, RekPEM, PrikUloz, PrikVred, PrikLokac, SpecFirma, KolicOd, KolicDo, ImeRep, sProsNab)
    rep.Startuvaj()
    ' Only the output modes "E" and "G" show the form. For any other value, Startuvaj alone
    ' handles the output.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rep.Show()
    End If
  End Sub

End Class
