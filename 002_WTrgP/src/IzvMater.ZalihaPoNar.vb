' Builds a stock-by-orders report request and opens it in an IzvPreglMater report. The flags
' NaDatum and Razbij choose the stored procedure, the report name and the title. Enum options are
' mapped to one-letter codes. Each filter code is looked up to add readable header text to Opis1,
' Opis2 or CrTitRozen4. A stored-procedure command on the shared connection cn then gets one
' parameter per filter, with DBNull for empty filters. The command is not run here; it goes to the
' report through PostTekRep before Startuvaj is called.
Imports System.Data.SqlClient

Partial Public Class IzvMater

  Public Shared Sub ZalihaPoNar(ByVal EkranPrinter As String, _
                                ByVal SifOrgEd As String, _
                                ByVal ArtikalOd As String, _
                                ByVal ArtikalDo As String, _
                                ByVal Grupa As String, _
                                ByVal Podgrupa As String, _
                                ByVal Lokacija As String, _
                                ByVal Komintent As String, _
                                ByVal Podreduv As Podreduvanje, _
                                ByVal Tarifa As String, _
                                ByVal Brand As String, _
                                ByVal ZbBrand As String, _
                                ByVal KFLok As DaNe, _
                                ByVal GrNar As String, _
                                ByVal Razbij As DaNe, _
                                ByVal NaDatum As DaNe, _
                                ByVal Datum As String, _
                                ByVal KoiOE As String, _
                                ByVal PrikIskl As DaNe, _
                                ByVal KojaZaliha As KojaZaliha, _
                                ByVal OrgEdZal As String)

    ' Default report name held in Aplikacija; the dated mode replaces it with crZalPoNarDatum.
    Const pcSProc1 As String = "crZalPoNar"

    Dim SqlCmd As New SqlClient.SqlCommand
    Dim Rep As IzvPreglMater
    Dim qSpored As String
    Dim qKFLok As String
    Dim Aplikacija As String = pcSProc1
    Dim Opis1 As String = ""
    Dim Opis2 As String = ""
    Dim qKoiArt As String = ""
    Dim qKoiSos As String = "N"
    Dim qIsk As String = "N"
    Dim qRazb As String = "N"
    Dim w As Greski

    ' pcSProc21 becomes the command text and pcSProc2 goes to the report constructor; they differ
    ' only in the undated mode with Razbij = Da.
    Dim pcSProc21 As String = "sp_SoNar_zaliha_oe"
    Dim pcSProc2 As String = "sp_SoNar_zaliha_oe"
    Dim CrTitRozen1 As String = "ZALIHA PO NARA^KI"
    Dim CrTitRozen2 As String = ""
    Dim CrTitRozen4 As String = ""

    ' An empty qKFLok later turns into a DBNull @KFLokacija.
    If KFLok = DaNe.Da Then qKFLok = "D" Else qKFLok = ""
    If PrikIskl = DaNe.Da Then qIsk = "D"
    ' At least one of SifOrgEd or KoiOE is required; otherwise the message keyed VnOrgEd is shown
    ' and nothing is built.
    If SifOrgEd = "" And KoiOE = "" Then Msg.Por("VnOrgEd") : Exit Sub

    ' Example: NaDatum = Ne and Razbij = Da runs sp_SoNar_Zaliha_Oe_Sostav, while the report still
    ' receives sp_SoNar_zaliha_oe. With NaDatum = Da, both are sp_SostNarac_Datum and Razbij is
    ' passed as the "D"/"N" value qRazb instead of selecting a procedure.
    If NaDatum = DaNe.Ne Then
      If Razbij = DaNe.Da Then
        pcSProc21 = "sp_SoNar_Zaliha_Oe_Sostav"
      End If
    Else
      If Razbij = DaNe.Da Then qRazb = "D"
      pcSProc21 = "sp_SostNarac_Datum"
      pcSProc2 = "sp_SostNarac_Datum"
      CrTitRozen1 = "ZALIHA PO NARA^KI NA DATUM"
      ' Only the first ten characters go into the title, but the whole Datum string must later
      ' parse with Convert.ToDateTime.
      CrTitRozen4 = "Datum: " + Left(Datum, 10)
      Aplikacija = "crZalPoNarDatum"
    End If

    ' If Podreduv matches no branch, qSpored stays Nothing, which VB compares equal to "", so
    ' @Tip_Podr is sent as DBNull.
    If Podreduv = Podreduvanje.PoGrupa Then
      qSpored = "G"
    ElseIf Podreduv = Podreduvanje.PoIme Then
      qSpored = "A"
    ElseIf Podreduv = Podreduvanje.PoSifra Then
      qSpored = "S"
    ElseIf Podreduv = Podreduvanje.PoPodgr Then
      qSpored = "P"
    ElseIf Podreduv = WTrgP.Podreduvanje.PoLokacija Then
      qSpored = "L"
    ElseIf Podreduv = Podreduvanje.PoKomintent Then
      qSpored = "K"
    End If

    ' qKoiArt starts as "", so an unmatched KojaZaliha also yields a DBNull @Koi_Artikli.
    If KojaZaliha = KojaZaliha.NeNula Then
      qKoiArt = "S"
    ElseIf KojaZaliha = KojaZaliha.Negativni Then
      qKoiArt = "N"
    ElseIf KojaZaliha = KojaZaliha.Pozitivni Then
      qKoiArt = "P"
    ElseIf KojaZaliha = KojaZaliha.Nula Then
      qKoiArt = "0"
    End If

    If SifOrgEd <> "" Then
      Dim Org As New BazaOrgEd
      ' When Podigni returns False, the code is simply left out of the header and the report still
      ' runs with the filter applied.
      If Org.Podigni(SifOrgEd, PodigniOpcii.Postoecki, w) Then
        Opis1 = Opis1 & SifOrgEd & " " & Org.ImeOE & vbCrLf
      End If
    End If

    If KoiOE <> "" Then Opis1 &= "Org.ed.: " & KoiOE

    ' A stock unit sets qKoiSos to "D", which reaches Rep.Prikazi only in the undated, non-split
    ' mode.
    If OrgEdZal <> "" Then
      qKoiSos = "D"
      Dim OrgZal As New BazaOrgEd
      If OrgZal.Podigni(OrgEdZal,
                        PodigniOpcii.Postoecki, w) Then
        Opis1 = Opis1 & vbCrLf & "Org.ed. zaliha: " & OrgEdZal & " " & OrgZal.ImeOE & vbCrLf
      End If
    End If

    If ArtikalOd <> "" Or ArtikalDo <> "" Then
      Opis1 = Opis1 & "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbCrLf
    End If

    If Komintent <> "" Then
      Dim Komint As New BazaKomint
      If Komint.Podigni(Komintent, PodigniOpcii.Postoecki, w) Then
        Opis1 = Opis1 & "Komintent: " & Komintent & " " & Komint.ImeKup.Trim & vbCrLf
      End If
    End If
    If Grupa <> "" Then
      Dim Grupi As New BazaGrupi
      If Grupi.Podigni(Grupa, PodigniOpcii.Postoecki, w) Then
        Opis1 = Opis1 & "Grupa: " & Grupa & " " & Grupi.ImeGrupa
      End If
    End If
    If Podgrupa <> "" Then
      Dim PodGrupi As New BazaPodgrupi
      If PodGrupi.Podigni(Podgrupa, PodigniOpcii.Postoecki, w) Then
        Opis2 = Opis2 & "Podgrupa: " & Podgrupa & " " & PodGrupi.ImePodGr & vbCrLf
      End If
    End If

    If Lokacija <> "" Then
      Opis2 = Opis2 & "Lokacija: " & Lokacija & vbCrLf
    End If

    If Brand <> "" Then
      Dim BazBrand As New BazaBrand
      If BazBrand.Podigni(Brand, PodigniOpcii.Postoecki, w) Then
        Opis2 = Opis2 & "Brand: " & Brand & " " & BazBrand.ImeBrend & vbCrLf
      End If
    End If

    If ZbBrand <> "" Then
      Dim BazZbrand As New BazaBrand
      If BazZbrand.Podigni(ZbBrand, PodigniOpcii.Postoecki, w) Then
        Opis2 = Opis2 & "Brand: " & ZbBrand & " " & BazZbrand.ImeBrend
      End If
    End If

    If GrNar <> "" Then
      Dim BazGrNar As New BazaGrNar
      If BazGrNar.Podigni(GrNar, PodigniOpcii.Postoecki, w) Then
        ' The order-group description goes to CrTitRozen4, which reaches the report through
        ' DodOpis rather than the constructor's Opis1/Opis2.
        CrTitRozen4 = CrTitRozen4 & vbCrLf & "Gr. nara~ki: " & GrNar & " " & BazGrNar.ImeGrNar
      End If
    End If

    With SqlCmd
      .Connection = cn
      ' Uses the large timeout option.
      .CommandTimeout = TekOpc.TimeOutGolem()
      .CommandType = CommandType.StoredProcedure

      .CommandText = pcSProc21
      If SifOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        ' Convert.ToInt16 throws for non-numeric text or values above 32767, so the code must fit
        ' a 16-bit integer.
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
      End If
      If KoiOE = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      End If
      ' @Sifra_OEZal is added only for sp_SoNar_zaliha_oe. The other procedures receive a
      ' parameter set without it, so the parameter list must match the procedure chosen above.
      If NaDatum = DaNe.Ne And Razbij = DaNe.Ne Then
        If OrgEdZal = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_OEZal", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_OEZal", Convert.ToInt16(OrgEdZal)))
        End If
      End If
      ' @Datum and @RazbijSostav exist only for the dated procedure.
      If NaDatum = DaNe.Da Then
        .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
        .Parameters.Add(New SqlParameter("@RazbijSostav", qRazb))
      End If
      If qKoiArt = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Artikli", qKoiArt))
      End If

      If qSpored = "" Then
        .Parameters.Add(New SqlParameter("@Tip_Podr", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Tip_Podr", qSpored))
      End If

      If ArtikalOd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
      End If

      If ArtikalDo = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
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

      If Tarifa = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
      End If

      If Brand = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
      Else
        ' Brand, ZbBrand and GrNar are sent as 32-bit integers; non-numeric text throws here,
        ' after the name lookup has already run.
        .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
      End If

      If ZbBrand = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
      End If

      If qKFLok = "" Then
        .Parameters.Add(New SqlParameter("@KFLokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KFLokacija", qKFLok))
      End If
      If GrNar = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_GrNar", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_GrNar", Convert.ToInt32(GrNar)))
      End If
      ' @Iskluci is always "D" or "N", never DBNull.
      .Parameters.Add(New SqlParameter("@Iskluci", qIsk))
    End With

    ' The constructor gets pcSProc2, not pcSProc21, so the split-composition procedure is known to
    ' the report only through the command.
    Rep = New IzvPreglMater(Aplikacija, pcSProc2, CrTitRozen1, Opis1, Opis2)
    Rep.gSifraOe = SifOrgEd : Rep.Text = CrTitRozen1 : Rep.OutPutNa = EkranPrinter
    ' The fully built command is handed over before DodOpis adds the date and order-group lines.
    Rep.PostTekRep(SqlCmd) : Rep.DodOpis(CrTitRozen4, CrTitRozen2)
    ' The stock-unit display option applies only when neither the date mode nor composition
    ' splitting is used.
    If NaDatum = DaNe.Ne And Razbij = DaNe.Ne Then Rep.Prikazi(qKoiSos)
    ' Startuvaj always runs; the window is shown only for output targets "E" and "G".
    Rep.Startuvaj() : If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()
  End Sub

End Class
