' Three shared report routines on the partial class IzvFin all follow the same path. Each one
' turns its caller's options into short letter codes and looks up the names behind the entered
' codes to build heading and filter text. It then fills a stored-procedure SqlCommand on the
' shared connection cn, with one named parameter per filter, where an empty argument is sent as
' DBNull. Finally it passes the report name, procedure name, title and texts to a new IzvPreglFin,
' gives it the command through PostTekRep and calls Startuvaj. A Podigni lookup adds text only
' when it succeeds, so an unknown code leaves the heading unchanged but is still sent to the
' procedure.
Imports System.Data.SqlClient
Partial Public Class IzvFin
  ''' <summary>
  ''' The letter flags start at their defaults and change only for the enum values tested below. For
  ''' example, Stavki = Ne and GroupBy = PoKomint give Stav "N" and GrBy "K", and those are passed
  ''' to IzvestajIn.DnProm.
  ''' </summary>
  Public Shared Sub DnProm(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, _
                           ByVal DatOd As String, ByVal DatDo As String, ByVal Kom As String, _
                           ByVal Stavki As DaNe, ByVal GroupBy As GrupirajPo, ByVal Smetki As DaNe, _
                           ByVal Nacin As String, ByVal TipKartKor As String, _
                           ByVal KorOd As String, ByVal KorDo As String, _
                           ByVal DatZacOd As String, ByVal DatZacDo As String, _
                           ByVal Aktiven As String, ByVal Analiza As DaNe, _
                           ByVal Izn1 As Decimal, ByVal Izn2 As Decimal, ByVal Izn3 As Decimal, _
                           ByVal Zbiren As DaNe, ByVal KredKlub As String, ByVal Podr As Podreduvanje, ByVal Tuzen As String)

    Dim SQLCom As New SqlCommand
    Dim SQLCom1 As New SqlCommand
    Dim NazRep, ImeRep, NazRep1, ImeRep1, Naslov, PomOE, Filtri, Filtri1 As String
    Dim Stav As String = "D"
    Dim GrBy As String = "O"
    Dim Zbir As String = "N"
    Dim St As String = ""
    Dim TT1 As String = "D"
    Dim Analytic As String = "N"
    Dim KV1 As String = "PROMET NA KARTI^KI"

    Dim IzvestajIn As IzvPreglFin
    Dim Err As Greski

    Dim KorSoOE As String
    ' KorSoOE is read once and used in two places: it picks the org-unit key for the user lookups,
    ' and it decides whether @KorSoOE is added to the command.
    KorSoOE = TekParam.ZemiStr("KorSoOE")

    Naslov = ""
    Filtri = "SMETKI" + vbCrLf

    If Stavki = DaNe.Ne Then Stav = "N"
    If Zbiren = DaNe.Da Then Zbir = "D"
    If Analiza = DaNe.Da Then Analytic = "D"
    If GroupBy = GrupirajPo.PoKomint Then GrBy = "K"
    If GroupBy = GrupirajPo.PoDatum Then GrBy = "D"

    NazRep = "crDnProm"
    NazRep1 = "sp_Pregl_Smetki"

    ' With no grouping, the ordered layout is used and GrBy carries the ordering letter instead.
    ' PoSifra gives "S", PoIme gives "A", and any other Podr keeps TT1's default "D".
    If GroupBy = GrupirajPo.PoNisto Then
      NazRep = "crDnPromPodreden"
      If Podr = Podreduvanje.PoSifra Then
        TT1 = "S"
      ElseIf Podr = Podreduvanje.PoIme Then
        TT1 = "A"
      End If
      GrBy = TT1
    End If

    ' Smetki picks both the title and @FraUpl: Ne gives "U" and Da gives "F". Any other value
    ' leaves St empty, so @FraUpl is sent as DBNull.
    If Smetki = DaNe.Ne Then
      KV1 = "PREGLED NA UPLATI OD KARTI^KI"
      St = "U"
    ElseIf Smetki = DaNe.Da Then
      KV1 = "PREGLED NA SMETKI OD KARTI^KI"
      St = "F"
    End If


    If OrgEd <> "" Then
      Dim tBazaOE As New BazaOrgEd
      If tBazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Err) Then
        Naslov = "Org. ed.: " + OrgEd + " " + tBazaOE.ImeOE + vbCrLf
      End If
    End If

    If GOrgEd <> "" Then
      Dim tBazaGOE As New BazaGrOrg
      If tBazaGOE.Podigni(GOrgEd, PodigniOpcii.Postoecki, Err) Then
        Naslov = Naslov + "Grupa na org. ed.: " + GOrgEd + " " + tBazaGOE.ImeGrOrg + vbCrLf
      End If
    End If


    ' The date line is added only when both bounds are given. Convert.ToDateTime throws if either
    ' string does not parse as a date.
    If DatOd <> "" And DatDo <> "" Then
      Naslov = Naslov + "od " + Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") + " do " + Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") + vbCrLf
    End If

    If Kom <> "" Then
      Dim tBazaKomint As New BazaKomint
      If tBazaKomint.Podigni(Kom, PodigniOpcii.Postoecki, Err) Then
        Naslov = Naslov + "Kominent: " + Kom + " " + tBazaKomint.ImeKup
      End If
    End If

    ' Any KredKlub other than "KR" or "KL" gets the combined heading. The value itself goes to
    ' @Kred_Klub unchanged.
    If KredKlub = "KR" Then
      Naslov = Naslov + vbCrLf + "KREDITNI KARTI^KI"
    ElseIf KredKlub = "KL" Then
      Naslov = Naslov + vbCrLf + "KLUB KARTI^KI"
    Else
      Naslov = Naslov + vbCrLf + "KLUB I KREDITNI KARTI^KI"
    End If


    If Nacin <> "" Then
      Filtri = Filtri + "Na~in na pla}awe: " + Nacin
    End If

    If TipKartKor <> "" Then
      Dim tBazaTipKart As New BazaTipKartKor
      If tBazaTipKart.Podigni(TipKartKor, PodigniOpcii.Postoecki, Err) Then
        Filtri = Filtri + vbCrLf + TipKartKor + " " + tBazaTipKart.Ime
      End If
    End If

    ' The user lookup key depends on the mode. When KorSoOE is not "D" and no OrgEd is given, the
    ' fixed org key "1" is used; otherwise OrgEd is used. In the OrgEd cases the org unit's name
    ' is also added after the user.
    If KorOd <> "" Then
      Dim tBazaKorisnik As New BazaKartKor
      If KorSoOE <> "D" Then
        If OrgEd = "" Then
          If tBazaKorisnik.Podigni("1", KorOd, PodigniOpcii.Postoecki, Err) Then
            Filtri = Filtri + vbCrLf + "Korisnik: " + KorOd + " " + tBazaKorisnik.ImeKor
          End If
        Else
          If tBazaKorisnik.Podigni(OrgEd, KorOd, PodigniOpcii.Postoecki, Err) Then
            Filtri = Filtri + vbCrLf + "Korisnik: " + KorOd + " " + tBazaKorisnik.ImeKor
          End If
          If OrgEd <> "" Then
            Dim tBazaOrgEd As New BazaOrgEd
            If tBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Err) Then
              Filtri = Filtri + vbCrLf + "Org. ed.: " + OrgEd + " " + tBazaOrgEd.ImeOE
            End If
          End If
        End If
      Else
        If tBazaKorisnik.Podigni(OrgEd, KorOd, PodigniOpcii.Postoecki, Err) Then
          Filtri = Filtri + vbCrLf + "Korisnik: " + KorOd + " " + tBazaKorisnik.ImeKor
        End If
        If OrgEd <> "" Then
          Dim tBazaOrgEd As New BazaOrgEd
          If tBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Err) Then
            Filtri = Filtri + vbCrLf + "Org. ed.: " + OrgEd + " " + tBazaOrgEd.ImeOE
          End If
        End If
      End If
    End If

    ' The upper bound repeats the KorOd lookup, but its text is joined with " do " onto the same
    ' line as the lower bound instead of starting a new line.
    If KorDo <> "" Then
      Dim tBazaKorisnik As New BazaKartKor
      If KorSoOE <> "D" Then
        If OrgEd = "" Then
          If tBazaKorisnik.Podigni("1", KorDo, PodigniOpcii.Postoecki, Err) Then
            Filtri = Filtri + " do " + KorDo + " " + tBazaKorisnik.ImeKor
          End If
        Else
          If tBazaKorisnik.Podigni(OrgEd, KorDo, PodigniOpcii.Postoecki, Err) Then
            Filtri = Filtri + " do " + KorDo + " " + tBazaKorisnik.ImeKor
          End If
          If OrgEd <> "" Then
            Dim tBazaOrgEd As New BazaOrgEd
            If tBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Err) Then
              Filtri = Filtri + " do " + OrgEd + " " + tBazaOrgEd.ImeOE
            End If
          End If
        End If
      Else
        If tBazaKorisnik.Podigni(OrgEd, KorDo, PodigniOpcii.Postoecki, Err) Then
          Filtri = Filtri + " do " + KorDo + " " + tBazaKorisnik.ImeKor
        End If
        If OrgEd <> "" Then
          Dim tBazaOrgEd As New BazaOrgEd
          If tBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Err) Then
            Filtri = Filtri + " do " + OrgEd + " " + tBazaOrgEd.ImeOE
          End If
        End If
      End If
    End If

    ' Either bound alone is enough to add this line, so DateTimeVoDat may receive an empty string
    ' for the other bound.
    If DatZacOd <> "" OrElse DatZacDo <> "" Then
      Filtri = Filtri + vbCrLf + "za~leneti od " + DateTimeVoDat(DatZacOd) _
            + " do " + DateTimeVoDat(DatZacDo)
    End If

    ' Only "D" and "N" add text here. At the parameter stage only "S" becomes DBNull, and any
    ' other value is sent as given.
    If Aktiven = "D" Then
      Filtri = Filtri + vbCrLf + "AKTIVNI"
    ElseIf Aktiven = "N" Then
      Filtri = Filtri + vbCrLf + "NEAKTIVNI"
    End If

    If Tuzen = "D" Then
      Filtri = Filtri + vbCrLf + "TU@ENI"
    ElseIf Tuzen = "N" Then
      Filtri = Filtri + vbCrLf + "NETU@ENI"
    End If


    ' Parameters are added by name for a stored procedure, so the order they are added in does not
    ' matter.
    With SQLCom
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd
      .CommandType = CommandType.StoredProcedure
      .CommandText = NazRep1

      If St <> "" Then
        .Parameters.Add(New SqlParameter("@FraUpl", St))
      Else
        .Parameters.Add(New SqlParameter("@FraUpl", DBNull.Value))
      End If

      If OrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
      Else
        ' Org and group codes are converted with ObjVoInt, while the customer and payment codes
        ' below are sent as strings.
        .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
      End If

      If GOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", ObjVoInt(GOrgEd)))
      End If

      If DatOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Od", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
      End If

      If DatDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Do", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Do", ObjVoDate(DatDo)))
      End If

      If Kom = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
      End If

      If Nacin = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Nac", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Nac", Nacin))
      End If

      ' Unlike the other filters, @KorSoOE is left out entirely when the setting is not "D",
      ' rather than sent as DBNull.
      If KorSoOE = "D" Then
        .Parameters.Add(New SqlParameter("@KorSoOE", KorSoOE))
      End If

      If TipKartKor = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", ObjVoInt(TipKartKor)))
      End If
      ' IIf returns Object, which lets DBNull and a string share one expression.
      .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", (IIf(KorOd = "", System.DBNull.Value, KorOd))))
      .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", (IIf(KorDo = "", System.DBNull.Value, KorDo))))
      ' IIf evaluates both branches, so ObjVoDate is also called on an empty string; that result
      ' is discarded in favour of DBNull.
      .Parameters.Add(New SqlParameter("@Dat_Zacl_Od", (IIf(DatZacOd = "", System.DBNull.Value, ObjVoDate(DatZacOd)))))
      .Parameters.Add(New SqlParameter("@Dat_Zacl_Do", (IIf(DatZacDo = "", System.DBNull.Value, ObjVoDate(DatZacDo)))))
      .Parameters.Add(New SqlParameter("@Aktiven", (IIf(Aktiven = "S", System.DBNull.Value, Aktiven))))
      .Parameters.Add(New SqlParameter("@Kred_Klub", KredKlub))
      .Parameters.Add(New SqlParameter("@Tuzen", (IIf(Tuzen = "S", System.DBNull.Value, Tuzen))))
    End With


    ' Trim removes the line breaks at the edges. For example, with no org, date or customer,
    ' Naslov is vbCrLf followed by the card heading, and Trim drops the leading break. Likewise
    ' "SMETKI" plus vbCrLf with no filters trims to "SMETKI".
    IzvestajIn = New IzvPreglFin(NazRep, NazRep1, KV1, Naslov.Trim, Filtri.Trim)

    ' The title, output target, command and DnProm options are all set on the report before
    ' Startuvaj is called.
    With IzvestajIn
      .Text = KV1
      .OutPutNa = EkranPrinter
      .PostTekRep(SQLCom)
      .DnProm(Stav, GrBy, Zbir, Analytic, Izn1, Izn2, Izn3)
      .Startuvaj()
      ' The window is shown only for targets "E" or "G"; any other target relies on Startuvaj
      ' alone.
      If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
    End With
  End Sub

  ''' <summary>
  ''' Both user bounds are looked up under the fixed org key "1", and the customer name goes into
  ''' the second text slot.
  ''' </summary>
  Public Shared Sub KontrPreglKor(ByVal EkranPrinter As String, ByVal KorOd As String, _
                                  ByVal KorDo As String, ByVal Kup As String)

    Dim SQLCom As New SqlCommand
    Dim NazRep, ImeRep, Naslov, PomOE, KV1, Filtri, Filtri1 As String
    Dim IzvestajIn As IzvPreglFin
    Dim Err As Greski

    ImeRep = "crKontrPreglKor"
    NazRep = "sp_PregledKorisnici_BezTipKor_Limit"
    Filtri = ""
    Filtri1 = ""
    KV1 = "KONTROLEN PREGLED NA KORISNICI"

    If KorOd <> "" Then
      Dim tBazaKorisnik As New BazaKartKor
      If tBazaKorisnik.Podigni("1", KorOd, PodigniOpcii.Postoecki, Err) Then
        Filtri = "Korisnik: " + KorOd + " " + tBazaKorisnik.ImeKor
      End If
    End If

    ' If only KorDo is given, Filtri begins with " do ", because the lower bound added nothing.
    If KorDo <> "" Then
      Dim tBazaKorisnik As New BazaKartKor
      If tBazaKorisnik.Podigni("1", KorDo, PodigniOpcii.Postoecki, Err) Then
        Filtri = Filtri + " do " + KorDo + " " + tBazaKorisnik.ImeKor
      End If
    End If

    If Kup <> "" Then
      Dim tBazaKomint As New BazaKomint
      If tBazaKomint.Podigni(Kup, PodigniOpcii.Postoecki, Err) Then
        Filtri1 = Kup + " " + tBazaKomint.ImeKup
      End If
    End If

    With SQLCom
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd
      .CommandType = CommandType.StoredProcedure
      ' The same procedure name is both run by the command and passed to IzvPreglFin.
      .CommandText = NazRep

      .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", (IIf(KorOd = "", System.DBNull.Value, KorOd))))
      .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", (IIf(KorDo = "", System.DBNull.Value, KorDo))))
      .Parameters.Add(New SqlParameter("@Sifra_Kup", (IIf(Kup = "", System.DBNull.Value, Kup))))

    End With

    IzvestajIn = New IzvPreglFin(ImeRep, NazRep, KV1, Filtri, Filtri1)

    With IzvestajIn
      .Text = KV1
      .OutPutNa = EkranPrinter
      .PostTekRep(SQLCom)
      .Startuvaj()
      If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
    End With
  End Sub

  ''' <summary>
  ''' The same flow is used here, but Specif chooses between two layouts.
  ''' </summary>
  Public Shared Sub DepozKorisnici(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, _
                          ByVal KorOd As String, ByVal KorDo As String, ByVal Specif As String)
    Dim SQLCom As New SqlCommand
    Dim NazRep, NazRep1, ImeRep, Naslov, PomOE, KV1, Filtri, Filtri1 As String
    Dim IzvestajIn As IzvPreglFin
    Dim Err As Greski

    ImeRep = "crIzvKartDepozD"
    NazRep = "sp_IzvKartDepoz"
    NazRep1 = "sp_IzvKartDepoz"
    KV1 = "IZVE[TAJ ZA DEPOZITI"
    Filtri = ""
    Filtri1 = ""

    ' With Specif "N", the layout, the title and the procedure name given to IzvPreglFin all
    ' change. The command still runs sp_IzvKartDepoz, and "N" reaches it through @Specif. Any
    ' other Specif keeps the "D" layout.
    If Specif = "N" Then
      ImeRep = "crIzvKartDepozN"
      KV1 = "SPECIFIKACIJA NA DEPOZITI"
      NazRep1 = "sp_IzvKartDepozN"
    End If

    If DatOd <> "" And DatDo <> "" Then
      ' CStr formats these dates by the current culture, unlike DnProm, which uses the fixed
      ' dd/MM/yyyy pattern.
      Filtri = Filtri + "od " + CStr(ObjVoDate(DatOd)) + " do " + CStr(ObjVoDate(DatDo))
    End If

    ' The user range text goes into Filtri1, while the date range stays in Filtri.
    If KorOd <> "" Then
      Dim tBazaKorisnik As New BazaKartKor
      If tBazaKorisnik.Podigni("1", KorOd, PodigniOpcii.Postoecki, Err) Then
        Filtri1 = KorOd + " " + tBazaKorisnik.ImeKor
      End If
    End If

    If KorDo <> "" Then
      Dim tBazaKorisnik As New BazaKartKor
      If tBazaKorisnik.Podigni("1", KorDo, PodigniOpcii.Postoecki, Err) Then
        Filtri1 = Filtri1 + " do " + KorDo + " " + tBazaKorisnik.ImeKor
      End If
    End If

    With SQLCom
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd
      .CommandType = CommandType.StoredProcedure
      .CommandText = NazRep

      If DatOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Od", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
      End If

      If DatDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Do", System.DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Do", ObjVoDate(DatDo)))
      End If

      .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", (IIf(KorOd = "", System.DBNull.Value, KorOd))))
      .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", (IIf(KorDo = "", System.DBNull.Value, KorDo))))
      ' Specif is sent as given, with no DBNull mapping, so an empty string reaches the procedure
      ' as an empty string.
      .Parameters.Add(New SqlParameter("@Specif", Specif))

    End With

    ' NazRep1 goes to the report, while SQLCom keeps NazRep; the two differ only when Specif is
    ' "N".
    IzvestajIn = New IzvPreglFin(ImeRep, NazRep1, KV1, Filtri, Filtri1)

    With IzvestajIn
      .Text = KV1
      .OutPutNa = EkranPrinter
      .PostTekRep(SQLCom)
      .Startuvaj()
      If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
    End With
  End Sub
End Class
