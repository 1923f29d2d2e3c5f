' Builds two brand reports on the IzvPreglKomerc form. Each turns text filters into stored
' procedure parameters, most of which are sent as NULL when empty, and gives the built command to
' the form through PostTekRep. BrandRoute runs sp_Brand_Route itself first on the shared
' connection modPrv.cn to read four decimal output totals, then passes them to the form. BrandProm
' only builds the sp_Brand_Prom command, after taking its heading texts from the shared sInfo
' array filled around DajKoment and PolniKoment. On the form, both set Text, OutPutNa and
' Orientacija, then call PostTekRep, their own setup call and Startuvaj, and show it only for
' screen output.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Partial Public Class IzvKomerc

  ''' <summary>
  ''' Builds the brand sales report. The stored procedure runs once here to fill the four totals,
  ''' then the same command is handed to the report form.
  ''' </summary>
  Public Shared Sub BrandRoute(ByVal EkranPrinter As String, _
                               ByVal BrandOd As String, _
                               ByVal BrandDo As String, _
                               ByVal DatOd As String, ByVal DatDo As String)
    Dim cmdTmp As New SqlClient.SqlCommand
    ' DP and DK get values only inside the DatOd branch, and they are read only there.
    Dim SqlTxt, DP, DK, Parametri As String
    ' These receive the outputs in declaration order: Sto gets @Vk_NPS, SoRab @Vk_Osnov, VkKol
    ' @Vk_Krajna and SqlVkKol @Vk_SoRabat. The names do not describe the values.
    Dim Sto, SoRab, SqlVkKol, VkKol As Decimal
    ' Izvestaj is the report file name passed to the form constructor. The form itself is
    ' frmReport.
    Dim Izvestaj, ImeProc, Zaglavie, Oriental As String

    Izvestaj = "crBrandRoute"
    ImeProc = "sp_Brand_Route"
    Zaglavie = "OBLACINJA"
    ' SqlTxt stays empty in this report and becomes the constructor's fifth argument.
    SqlTxt = ""
    Parametri = ""
    ' "L" goes to Orientacija. BrandProm passes "P" instead.
    Oriental = "L"
    Sto = 0 : SoRab = 0 : VkKol = 0 : SqlVkKol = 0

    ' Adds the brand range to the printed heading only when a starting brand is given.
    If BrandOd <> "" Then
      ' Example: BrandOd "3" with BrandDo "" gives "brendovi od: 3 do " and a line break. The
      ' missing end brand leaves nothing after "do".
      Parametri = Parametri & "brendovi od: " & BrandOd & " do " & BrandDo & vbNewLine
    End If

    ' The end date appears in the heading only when a start date is given. DatDo alone is still
    ' sent to the procedure.
    If DatOd <> "" Then
      ' The dates are copied as typed, so the heading shows the user's text rather than a
      ' reformatted date.
      DP = DatOd : DK = DatDo
      ' No line break follows the date part, so it is the last line of Parametri.
      Parametri = Parametri & "datum od: " & DP & " do " & DK
    End If

    With cmdTmp
      ' ExecuteNonQuery needs this shared connection to be open already, otherwise it throws.
      .Connection = modPrv.cn
      .CommandTimeout = TekOpc.TimeOutGolem()
      .CommandType = CommandType.StoredProcedure

      ' With CommandType.StoredProcedure, SqlClient binds parameters by name. The order of the Add
      ' calls below does not matter to the server, but each name must match the procedure.
      .Parameters.Clear()
      .CommandText = ImeProc
      ' In VB a Nothing string equals "", so a Nothing argument also becomes NULL here.
      If BrandOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Od", DBNull.Value))
      Else
        ' Brand codes are sent as the integer from Konv.TxtVoInt16, not as text.
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Od", Konv.TxtVoInt16(BrandOd)))
      End If

      ' Each bound is checked on its own, so one can be NULL while the other has a value.
      If BrandDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Do", Konv.TxtVoInt16(BrandDo)))
      End If

      If DatOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
      Else
        ' Convert.ToDateTime parses with the current culture. Text that does not parse throws
        ' FormatException before the command runs.
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
      End If
      If DatDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
      End If

      ' Output totals start at 0 and come back with two decimal places.
      .Parameters.Add(New SqlClient.SqlParameter("@Vk_NPS", SqlDbType.Decimal))
      .Parameters("@Vk_NPS").Value = 0
      .Parameters("@Vk_NPS").Scale = 2
      ' Output direction makes the value readable from the collection after the call returns.
      .Parameters("@Vk_NPS").Direction = Data.ParameterDirection.Output

      .Parameters.Add(New SqlClient.SqlParameter("@Vk_Osnov", SqlDbType.Decimal))
      .Parameters("@Vk_Osnov").Value = 0
      .Parameters("@Vk_Osnov").Scale = 2
      .Parameters("@Vk_Osnov").Direction = Data.ParameterDirection.Output

      .Parameters.Add(New SqlClient.SqlParameter("@Vk_Krajna", SqlDbType.Decimal))
      .Parameters("@Vk_Krajna").Value = 0
      .Parameters("@Vk_Krajna").Scale = 2
      .Parameters("@Vk_Krajna").Direction = Data.ParameterDirection.Output

      .Parameters.Add(New SqlClient.SqlParameter("@Vk_SoRabat", SqlDbType.Decimal))
      .Parameters("@Vk_SoRabat").Value = 0
      .Parameters("@Vk_SoRabat").Scale = 2
      .Parameters("@Vk_SoRabat").Direction = Data.ParameterDirection.Output

      ' Any result rows are discarded here, and only the four output values are used. The
      ' procedure must set all four.
      .ExecuteNonQuery()

      ' If the procedure leaves an output NULL, Convert.ToDecimal throws on DBNull.
      Sto = Convert.ToDecimal(.Parameters("@Vk_NPS").Value)
      SoRab = Convert.ToDecimal(.Parameters("@Vk_Osnov").Value)
      VkKol = Convert.ToDecimal(.Parameters("@Vk_Krajna").Value)
      SqlVkKol = Convert.ToDecimal(.Parameters("@Vk_SoRabat").Value)
    End With

    Dim frmReport As IzvPreglKomerc

    ' Constructor arguments are, in order: report file, procedure name, heading, parameter text
    ' and SQL text. BrandProm uses the same shape.
    frmReport = New IzvPreglKomerc(Izvestaj, ImeProc, Zaglavie, Parametri, SqlTxt)
    frmReport.Text = Zaglavie
    frmReport.OutPutNa = EkranPrinter
    frmReport.Orientacija = Oriental

    ' The command passed here has already run, and its output parameters still hold the returned
    ' totals.
    frmReport.PostTekRep(cmdTmp)
    ' Totals are passed in this order: @Vk_NPS, @Vk_Osnov, @Vk_Krajna, @Vk_SoRabat.
    frmReport.BrandRoute(Sto, SoRab, VkKol, SqlVkKol)
    ' Startuvaj is called only after the command and the totals have been given to the form.
    frmReport.Startuvaj()
    ' The form is shown only for "E" or "G". Any other value leaves it unshown after Startuvaj.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then frmReport.Show()

  End Sub

  ''' <summary>
  ''' Builds the brand in/out report. Podred, Dijagram, Razbij and KomintKObj become one-letter
  ''' codes. DajKoment and PolniKoment supply the heading and description texts through sInfo. Every
  ''' filter goes to sp_Brand_Prom, with most empty ones sent as NULL. The command is not executed
  ''' here: the form receives it along with the diagram flag and four descriptions.
  ''' </summary>
  Public Shared Sub BrandProm(ByVal EkranPrinter As String, _
                                    ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                    ByVal BrandOd As String, ByVal BrandDo As String, _
                                    ByVal ZbBrand As DaNe, _
                                    ByVal DatOd As String, ByVal DatDo As String, _
                                    ByVal KomintKObj As KomintObjekt, ByVal Podred As PodreduvanjeKomerc, _
                                    ByVal Kolku As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                                    ByVal TipKup As String, _
                                    ByVal Konto As String, _
                                    ByVal Grupa As String, ByVal Podgr As String, _
                                    ByVal Lokac As String, ByVal KupOd As String, ByVal KupDo As String, _
                                    ByVal Dijagram As DaNe, ByVal KojaGOrgEd As String, ByVal Razbij As DaNe, _
                                    ByVal KoiGradovi As String, _
                                    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                    ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, _
                                    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                                    ByVal Drugo4 As String, ByVal Drugo5 As String)
    Dim cmdTmp As New SqlClient.SqlCommand
    Dim pDijagram, pRazbij, pOpis, ZbirenBrand As String
    Dim Izvestaj, ImeProc, Zaglavie, Oriental As String
    Dim SqlTxt, Parametri, Pr1, Pr2 As String
    Dim Sto, SoRab, SqlVkKol, VkKol As Decimal
    Dim pOpis3456, pOpis4563, pOpis5634, pOpis6345 As String

    Izvestaj = "crBrandProm"
    ImeProc = "sp_Brand_Prom"
    Zaglavie = "VLEZ/IZLEZ SOSTOJBA PO BRENDOVI"
    Oriental = "P"
    Sto = 0 : SoRab = 0 : VkKol = 0 : SqlVkKol = 0
    ZbirenBrand = ""

    ' Stays "S" when Podred matches none of the cases below.
    pOpis = "S"
    ' Pr1 becomes "O" only for KomintObjekt.Objekt and is sent as @Komint_Kobj.
    Pr1 = "K"
    ' These defaults are overwritten below on every path, since both If blocks have an Else.
    pDijagram = "D"
    pRazbij = "D"
    SqlTxt = "" : Parametri = "" : pOpis3456 = "" : pOpis4563 = "" : pOpis5634 = "" : pOpis6345 = ""

    ' Sort codes sent as @Podred: PoSifra "S", PoIme "A", PoBrIzlezi "1", PoKolic "2", PoVrednost
    ' "3".
    If Podred = PodreduvanjeKomerc.PoSifra Then
      pOpis = "S"
    ElseIf Podred = PodreduvanjeKomerc.PoIme Then
      pOpis = "A"
    ElseIf Podred = PodreduvanjeKomerc.PoBrIzlezi Then
      pOpis = "1"
    ElseIf Podred = PodreduvanjeKomerc.PoKolic Then
      pOpis = "2"
    ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
      pOpis = "3"
    End If

    ' The diagram flag goes to the form through frmReport.BrandProm and not to the procedure. The
    ' Razbij flag goes to the procedure as @RazbijSostav.
    If Dijagram = DaNe.Da Then
      pDijagram = "D"
    Else
      pDijagram = "N"
    End If
    If Razbij = DaNe.Da Then
      pRazbij = "D"
    Else
      pRazbij = "N"
    End If
    If KomintKObj = KomintObjekt.Objekt Then Pr1 = "O"

    ' DajKoment takes its arguments by position. The empty strings hold places for filters this
    ' report does not use, so keep their count and order.
    DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, "", "", KupOd, KupDo, Konto, Grupa, Podgr, TipKup, BrandOd, Pod1, Pod2, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
    ' Koment and sInfo are not declared in this sub, so they are shared state. They are used in
    ' this order: DajKoment, then PolniKoment, then sInfo is read.
    PolniKoment(Koment)
    ' sInfo must hold at least six entries. Index 0 is the SQL text, 1 the heading parameters, and
    ' 2 to 5 the four descriptions for Opis3456.
    SqlTxt = sInfo(0)
    Parametri = sInfo(1)
    pOpis3456 = sInfo(2)
    pOpis4563 = sInfo(3)
    pOpis5634 = sInfo(4)
    pOpis6345 = sInfo(5)

    With cmdTmp
      .Connection = modPrv.cn
      ' This report uses TimeOutOgromen, while BrandRoute uses TimeOutGolem.
      .CommandTimeout = TekOpc.TimeOutOgromen()
      .CommandType = CommandType.StoredProcedure

      .Parameters.Clear()
      .CommandText = ImeProc
      If SifOrgEd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        ' The unit code is sent as a 16-bit integer from Konv.TxtVoInt16.
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
      End If
      ' An empty KoiOrgEd sends NULL.
      If KoiOrgEd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
      End If
      If BrandOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Od", Konv.TxtVoInt16(BrandOd)))
      End If

      If BrandDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Brand_Do", Konv.TxtVoInt16(BrandDo)))
      End If

      If KupOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
      End If
      If KupDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
      End If

      If Pod1 = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
      Else
        ' Pod1 to Pod5 go through TxtVoInt16, while Drugo1 to Drugo5 below go through ObjVoInt. A
        ' new filter of either kind should use the matching conversion.
        .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
      End If
      If Pod2 = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
      End If
      If Pod3 = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
      End If
      If Pod4 = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
      End If
      If Pod5 = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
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

      If SifTip = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
      Else
        ' The type code is converted with TxtVoInt16, like the brand and Pod codes.
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
      End If

      If DatOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
      Else
        ' The same culture-dependent parse as in BrandRoute applies. A date that does not parse
        ' throws before the form is created.
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
      End If
      If DatDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
      End If

      ' Sent even when Nothing. A parameter whose Value is Nothing is treated as not supplied, so
      ' the procedure's default applies, or it fails if there is none.
      .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
      If pOpis = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
      Else
        ' Example: Podred PoKolic sends "2", and PoIme sends "A".
        .Parameters.Add(New SqlClient.SqlParameter("@Podred", pOpis))
      End If
      ' A Kolku of 0 sends NULL, so 0 never reaches the procedure as a count.
      If Konv.TxtVoInt(Kolku) = 0 Then
        .Parameters.Add(New SqlClient.SqlParameter("@Kolku", DBNull.Value))
      Else
        ' Example: Kolku "20" sends the integer 20.
        .Parameters.Add(New SqlClient.SqlParameter("@Kolku", Konv.TxtVoInt(Kolku)))
      End If

      If Grupa = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
      Else
        ' Group and subgroup codes are sent as text, unlike the numeric brand and Pod codes.
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
      End If
      If Podgr = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
      End If
      If Lokac = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
      End If

      If Konto = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
      Else
        ' Konto is sent as @Kto, the name BrandRoute's sibling reports also use for the supplier
        ' account.
        .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
      End If
      If TipKup = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
      End If
      If Pr1 = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", Pr1))
      End If

      If ZbirenBrand = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@PoZbirenBrand", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@PoZbirenBrand", ZbirenBrand))
      End If

      ' @RazbijSostav always gets "D" or "N" here, never NULL.
      .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", pRazbij))

      If KoiGradovi = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
      Else
        ' The city and region lists are sent unchanged as text. Their format is left to the
        ' procedure.
        .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
      End If
      If Regioni = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
      End If

    End With

    Dim frmReport As IzvPreglKomerc

    ' Parametri and SqlTxt here are the first two entries of sInfo rather than texts built in this
    ' sub.
    frmReport = New IzvPreglKomerc(Izvestaj, ImeProc, Zaglavie, Parametri, SqlTxt)
    frmReport.Text = Zaglavie
    frmReport.OutPutNa = EkranPrinter
    frmReport.Orientacija = Oriental

    ' The command is fully built but not executed here. Unlike BrandRoute, no totals are read.
    frmReport.PostTekRep(cmdTmp)
    ' The "D" or "N" diagram flag is set on the form after PostTekRep and before Startuvaj.
    frmReport.BrandProm(pDijagram)

    ' The descriptions go in sInfo order 2, 3, 4 and 5.
    frmReport.Opis3456(pOpis3456, pOpis4563, pOpis5634, pOpis6345)
    frmReport.Startuvaj()
    ' As in BrandRoute, only "E" or "G" shows the form after Startuvaj.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then frmReport.Show()

  End Sub

End Class
