' Prints or previews purchase-related reports by running stored procedures through report windows.
' Each routine fills a stored-procedure SqlCommand on the shared connection cn with the standard
' timeout from TekOpc. It maps empty filter strings to DBNull and builds a report name, a title
' and a description text. It then creates an IzvPreglMater, sets its output target and any layout
' options, hands over the command through PostTekRep and calls Startuvaj. The window is shown only
' when EkranPrinter is "E" or "G", so all parameters and properties must be in place before
' PostTekRep and Startuvaj run.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Public Class IzvOtkup

  ''' <summary>
  ''' The date range is always sent, while the customer bounds and Kdrugo1 are optional; when
  ''' TekParam.Drzava is "SR" only the report name and title change, and the procedure and
  ''' parameters stay the same.
  ''' </summary>
  Public Shared Sub PreglOtkup(ByVal EkranPrinter As String, ByVal SifraKup As String, ByVal SifraKupDo As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal Kdrugo1 As String)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wSQLuslovGrupa As String
    Dim wSQLuslovPreg As String = ""
    Dim wOpisPar As String = ""
    Dim wImeRep As String = "crPreglOtkupDetalni"
    wImeSPGrupa = "sp_DajDokZaDokrVoDetalni"
    wImeFormaGrupa = "EVIDENCIJA NA OTKUP ZA DADEN PERIOD"
    wSQLuslovGrupa = ""
    wOpisPar = ""

    If TekParam.Drzava = "SR" Then
      wImeRep = "crPreglOtkupDetalniSR"
      wImeFormaGrupa = "EVIDENCIJA OTKUPA ZA PERIOD"
    End If
    Dim i As SqlClient.SqlCommand
    ' In a .NET custom format the slash prints the current culture's date separator, so the
    ' description text follows the machine's regional settings.
    wOpisPar = "Od " & Format(DatOd, "dd/MM/yyyy") & " do " & Format(DatDo, "dd/MM/yyyy") & vbNewLine


    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()

    ' Each customer bound is mapped on its own: an empty string becomes a NULL parameter, so one
    ' side of the range can stay open while the other is set.
    If SifraKup = "" Then
      i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
    Else
      i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", SifraKup))
    End If

    If SifraKupDo = "" Then
      i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
    Else
      i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", SifraKupDo))
    End If

    i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
    i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
    ' @SamoPregl is fixed at "D" for this routine and is not taken from the caller.
    i.Parameters.Add(New SqlClient.SqlParameter("@SamoPregl", "D"))
    ' IIf returns Object, so SqlParameter infers the type from the runtime value, which is DBNull
    ' for an empty string and the string itself otherwise.
    i.Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(Kdrugo1 = "", System.DBNull.Value, Kdrugo1)))

    ' The fourth constructor argument is the empty condition text and the fifth is the date
    ' description built above.
    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wSQLuslovPreg, wOpisPar)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    ' The command is handed to the report fully parameterised, and nothing here runs it directly.
    rptKomint.PostTekRep(cmdPreg)

    rptKomint.Startuvaj()
    ' For any other EkranPrinter value Startuvaj still runs, but the form is not shown from here.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub

  ''' <summary>
  ''' Dates arrive as strings here, so each bound may be empty and is then sent as NULL.
  ''' </summary>
  Public Shared Sub PreglMaslenost(ByVal EkranPrinter As String, ByVal SifraKup As String, ByVal DatOd As String, ByVal DatDo As String)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wSQLuslovGrupa As String
    Dim wSQLuslovPreg As String = ""
    Dim wOpisPar As String = ""
    Dim wImeRep As String = "crPreglMaslenost"
    wImeSPGrupa = "sp_PreglMaslenost"
    wImeFormaGrupa = "PREGLED ZA VNESENA MASLENOST/PROTEINI"
    wSQLuslovGrupa = ""
    wOpisPar = ""


    ' The description is written only when both dates are given and differ. With equal strings, or
    ' with either one empty, wOpisPar stays empty.
    If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
      ' Convert.ToDateTime parses with the current culture and throws on unparsable text before
      ' any command is built, while the parameters below go through Konv.ObjVoDate instead.
      wOpisPar = "Od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbNewLine
    End If

    Dim i As SqlClient.SqlCommand
    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()

    If SifraKup = "" Then
      i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", System.DBNull.Value))
    Else
      i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifraKup))
    End If

    ' Each date bound is mapped to NULL independently of the other one.
    If DatOd = "" Then
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", System.DBNull.Value))
    Else
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
    End If

    If DatDo = "" Then
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", System.DBNull.Value))
    Else
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))
    End If

    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wSQLuslovPreg, wOpisPar)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    rptKomint.PostTekRep(cmdPreg)

    rptKomint.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub

  Public Shared Sub IsplatniListi(ByVal EkranPrinter As String, ByVal SifraOe As Integer, ByVal Sifra_Dok As Integer, ByVal Datum As String, ByVal DatumDo As String, ByVal KDrugo1 As String, ByVal Art As String, ByVal Priv_Lice As String, ByVal KTipDok As String)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wSQLuslovGrupa As String
    Dim wOpisPar As String = ""
    Dim wImeRep As String = "crIsplatnaLista"
    Dim wKDrugo1 As BazaKDrugo1
    Dim wTipDok As BazaTipDok
    Dim wGreska As Greski
    wImeSPGrupa = "sp_IsplListaOtkup"
    wImeFormaGrupa = ""
    wSQLuslovGrupa = ""
    wOpisPar = ""
    If Art = "D" Then
      wImeSPGrupa = "sp_IsplListaOtkup_PoArt"
      wImeRep = "crIsplatnaListaPoArt"
    End If

    ' The text is "Datum:", then Datum, a hyphen and DatumDo exactly as passed, so an empty Datum
    ' leaves the text starting with a hyphen.
    wOpisPar = wOpisPar & "Datum:" & Datum & "-" & DatumDo

    If KDrugo1 <> "" Then
      wKDrugo1 = New BazaKDrugo1
      ' The KDrugo1 name is added to the description only when Podigni with PodigniOpcii.Postoecki
      ' returns True; otherwise the description holds just the dates.
      If wKDrugo1.Podigni(KDrugo1, PodigniOpcii.Postoecki, wGreska) = True Then
        wOpisPar = wOpisPar & vbNewLine & KDrugo1 & "  " & wKDrugo1.Ime
      End If
    End If

    If KTipDok <> "" Then
      wTipDok = New BazaTipDok
      ' The excluded document type text goes into wSQLuslovGrupa, which the constructor below
      ' receives in fifth position.
      If wTipDok.Podigni(KTipDok, PodigniOpcii.Postoecki, wGreska) = True Then
        wSQLuslovGrupa = "isklu~en: " & KTipDok & "  " & wTipDok.ImeDok
      End If
    End If


    Dim i As SqlClient.SqlCommand
    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()

    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SifraOe))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_Dok))
    If Art = "D" Then
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_OD", Konv.ObjVoDate(Datum)))
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatumDo)))
    Else
      ' Without Art = "D" only DatumDo reaches the procedure, and Datum is used only in the
      ' description text.
      i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Presm", Konv.ObjVoDate(DatumDo)))
    End If
    i.Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(KDrugo1 = "", System.DBNull.Value, KDrugo1)))
    If Art = "D" Then
      ' When Priv_Lice is empty the parameter is left out entirely rather than sent as NULL.
      If Priv_Lice <> "" Then
        i.Parameters.Add(New SqlClient.SqlParameter("@Priv_Lice", Priv_Lice))
      End If
    End If
    ' A non-empty KTipDok is converted to an integer with Konv.ObjVoInt, and an empty one becomes
    ' NULL.
    i.Parameters.Add(New SqlClient.SqlParameter("@KSifra_Dok", IIf(KTipDok = "", System.DBNull.Value, Konv.ObjVoInt(KTipDok))))

    ' The title is empty here, so the form caption is empty, and the description is passed fourth
    ' with the excluded-type text fifth.
    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wOpisPar, wSQLuslovGrupa)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    rptKomint.PostTekRep(cmdPreg)

    rptKomint.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub


  ''' <summary>
  ''' The title encodes the document key. For example, Sifra_Oe 2, Sifra_Dok 11 and Broj_Dok 57 give
  ''' "... Br. 2-11/57", because + between strings concatenates.
  ''' </summary>
  Public Shared Sub OtkupnaBeleska(ByVal EkranPrinter As String, ByVal Sifra_Oe As Integer, ByVal Sifra_Dok As Integer, ByVal Broj_Dok As Integer)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wSQLuslovGrupa As String
    Dim wSQLuslovPreg As String = ""
    Dim wOpisPar As String = ""
    Dim wImeRep As String = "crOtkupnaBeleska"
    Dim wZemiCijaFakt As String
    wImeSPGrupa = "sp_OtkupnaBeleska"
    wImeFormaGrupa = "OTKUPNA - ISPLATNA BELE[KA Br. " + (Sifra_Oe.ToString + "-" + Sifra_Dok.ToString + "/" + Broj_Dok.ToString)
    wSQLuslovGrupa = ""
    wOpisPar = ""
    ' The CijaFakt setting is trimmed so that padded stored values still compare equal to "KAV".
    wZemiCijaFakt = TekParam.ZemiStr("CijaFakt").Trim


    Dim i As SqlClient.SqlCommand
    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()

    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_Oe))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_Dok))
    i.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Broj_Dok))

    ' Only the "KAV" setting together with Sifra_Dok 11 or 4 replaces the title and report. The
    ' swap must happen before the IzvPreglMater is constructed, because the names are passed to
    ' its constructor.
    If wZemiCijaFakt = "KAV" Then
      If Sifra_Dok = 11 OrElse Sifra_Dok = 4 Then 'IF normalni{n
        wImeFormaGrupa = "ISPRATNICA Br." + Sifra_Oe.ToString + "-" + Sifra_Dok.ToString + "/" + Broj_Dok.ToString
        wImeRep = "crOtkupnaBeleskaKAV"
      End If
    End If
    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wSQLuslovPreg, wOpisPar)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    rptKomint.PostTekRep(cmdPreg)

    rptKomint.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub

  Public Shared Sub IsplatniListiSR(ByVal EkranPrinter As String, ByVal Datum As String, ByVal KDrugo1 As String, ByVal Izv As Boolean, ByVal DatumDo As String)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wSQLuslovGrupa As String
    Dim wSQLuslovPreg As String = ""
    Dim wOpisPar As String = ""
    Dim wImeRep As String = "crIsplatnaListaSR"
    wImeSPGrupa = "sp_PreglDokZaOtkup"
    wImeFormaGrupa = "EVIDENCIJA OTKUPA ZA PERIOD"
    wSQLuslovGrupa = ""
    wOpisPar = ""
    If Izv = False Then
      wImeRep = "crIzvIsplataSR"
      wImeFormaGrupa = "Izve{taj o snimanju virmana u datoteku"
    End If


    Dim i As SqlClient.SqlCommand
    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()


    i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.ObjVoDate(Datum)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatumDo)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", 2))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", 8))
    i.Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(KDrugo1 = "", System.DBNull.Value, KDrugo1)))

    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wSQLuslovPreg, wOpisPar)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    ' Landscape orientation is set before PostTekRep and Startuvaj, so it is in place when the
    ' report starts.
    rptKomint.Orientacija = "L"
    rptKomint.PostTekRep(cmdPreg)

    rptKomint.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub
  ''' <summary>
  ''' Tip is sent to the procedure and also decides the Startuvaj overload: "V" calls Startuvaj("V")
  ''' and any other value calls the parameterless one.
  ''' </summary>
  Public Shared Sub PecCenovnikOtkup(ByVal EkranPrinter As String, ByVal Datum As String, ByVal Art As String, ByVal Tip As String)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wSQLuslovGrupa As String
    Dim wSQLuslovPreg As String = ""
    Dim wOpisPar As String = ""
    Dim wImeRep As String = "crIsplatnaListaSR"
    wImeSPGrupa = "sp_PreglCenovnikOtkup"
    wImeFormaGrupa = "PREGLED NA CENOVNICI ZA OTKUP"
    wSQLuslovGrupa = ""
    wOpisPar = ""

    Dim i As SqlClient.SqlCommand
    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()


    i.Parameters.Add(New SqlClient.SqlParameter("@Vazi_Od", Konv.ObjVoDate(Datum)))
    ' An empty Art becomes NULL, while Datum is always converted and sent as @Vazi_Od.
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", System.DBNull.Value, Art)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Tip", Tip))

    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wSQLuslovPreg, wOpisPar)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    rptKomint.Orientacija = "L"
    rptKomint.PostTekRep(cmdPreg)
    If Tip = "V" Then
      rptKomint.Startuvaj("V")
    Else
      rptKomint.Startuvaj()
    End If

    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub

  ''' <summary>
  ''' An article is required. Without one, a message box is shown and the routine returns before any
  ''' command or form is created.
  ''' </summary>
  Public Shared Sub OtkBeleska(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, ByVal Sifra_Dok As String, ByVal KupOd As String, ByVal KupDo As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal Art As String)
    Dim cmdPreg As New SqlClient.SqlCommand
    Dim cmdGrupa As New SqlClient.SqlCommand
    Dim rptKomint As IzvPreglMater
    Dim wImeReportGrupa As String
    Dim wImeSPGrupa As String
    Dim wImeFormaGrupa As String
    Dim wOpisPar As String = ""
    Dim wSQLuslovPreg As String = ""
    Dim wImeRep As String = "crPreglOtkBeleska"
    Dim wOrientacija As String
    Dim wFormat As String
    wImeSPGrupa = "sp_PreglOtkBeleska"
    wImeFormaGrupa = "OTKUPNA BELE[KA  "
    wOpisPar = ""
    ' Orientation and paper format come from the OtkBel_Orient and OtkBel_Format settings, and
    ' each one is applied below only when its trimmed value is non-empty, so otherwise the report
    ' keeps its own default.
    wOrientacija = TekParam.ZemiStr("OtkBel_Orient").Trim
    wFormat = TekParam.ZemiStr("OtkBel_Format").Trim

    If Art = "" Then
      MsgBox("Vnesete ARTIKAL!")
      Exit Sub
    End If

    wOpisPar = "Za period od  " & _
                Konv.ObjVoStr(DatumOd) & " do " & Konv.ObjVoStr(DatumDo)

    Dim i As SqlClient.SqlCommand
    i = cmdPreg
    i.Connection = cn
    i.CommandTimeout = TekOpc.TimeOutStd
    i.CommandType = CommandType.StoredProcedure
    i.CommandText = wImeSPGrupa
    i.Parameters.Clear()

    ' The unit and document codes arrive as strings and are converted with Konv.ObjVoInt. Only the
    ' customer bounds map empty strings to NULL, and the dates are always converted.
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(Sifra_Oe)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(Sifra_Dok)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupOd", IIf(KupOd = "", System.DBNull.Value, KupOd)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_KupDo", IIf(KupDo = "", System.DBNull.Value, KupDo)))
    i.Parameters.Add(New SqlClient.SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
    i.Parameters.Add(New SqlClient.SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
    i.Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", Art))


    rptKomint = New IzvPreglMater(wImeRep, wImeSPGrupa, wImeFormaGrupa, wOpisPar, wSQLuslovPreg)
    rptKomint.Text = wImeFormaGrupa
    rptKomint.OutPutNa = EkranPrinter
    If wOrientacija <> "" Then
      rptKomint.Orientacija = wOrientacija
    End If
    If wFormat <> "" Then
      rptKomint.PaperFormat = wFormat
    End If
    rptKomint.PostTekRep(cmdPreg)

    rptKomint.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      rptKomint.Show()
    End If

    Exit Sub

  End Sub

End Class
