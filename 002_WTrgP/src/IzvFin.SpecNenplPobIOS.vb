' Builds and shows the report of unpaid receivables or payables, for customers or suppliers,
' analysed by ageing scale. One long routine turns its filter arguments into "D"/"N" flags, a
' report subtitle and a comment text. It then fills a stored-procedure SqlCommand with one
' parameter per filter, sending DBNull for each empty filter. Finally it hands the command, titles
' and description lines to an IzvPreglFin viewer. Before the viewer is shown, it must be given the
' command through PostTekRep, configured through NenplPob, and started with Startuvaj, in that
' order.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports WTrgP.Konv
Partial Public Class IzvFin

#Region "Specifikacija na intenzitet na obrtaj na pobaruvanja - Analiza IOS -"
 Public Shared Sub SpecNenplPobIOS(ByVal EkranPrinter As String, _
                                   ByVal KupDob As KupuvacDobavuvac, _
                                   ByVal KomOd As String, _
                                   ByVal KomDo As String, _
                                   ByVal DatDokDo As String, _
                                   ByVal DatPresm As String, _
                                   ByVal KojaSkala As String, _
                                   ByVal PoDatumDok As DaNe, _
                                   ByVal MaxSkala As String, _
                                   ByVal Konta As String, _
                                   ByVal Nivo As String, _
                                   ByVal SifOrgEd As String, _
                                   ByVal KoiGradovi As String, _
                                   ByVal KoiRegioni As String, _
                                   ByVal Pat As String, _
                                   ByVal KoiOE As String, _
                                   ByVal Div As String, _
                                   ByVal IstTek As String, _
                                   ByVal Podr As Podreduvanje, _
                                   ByVal Pod1 As String, _
                                   ByVal Pod2 As String, _
                                   ByVal Pod3 As String, _
                                   ByVal Pod4 As String, _
                                   ByVal Pod5 As String, _
                                   ByVal TipKup As String, _
                                   ByVal RokOdKomint As DaNe, _
                                   ByVal TipDok As String, _
                                   ByVal Pod6 As String, _
                                   ByVal Pod7 As String, _
                                   ByVal KKPod1 As DaNe, _
                                   ByVal KKPod2 As DaNe, _
                                   ByVal KKPod3 As DaNe, _
                                   ByVal KKPod4 As DaNe, _
                                   ByVal KKPod5 As DaNe, _
                                   ByVal KKPod6 As DaNe, _
                                   ByVal KKPod7 As DaNe, _
                                   ByVal GrKup As String, _
                                   ByVal DatNalDo As String, _
                                   ByVal DajStavki As String)

   ' SoBan and PrOtvDo hold settings read from TekParam; PoSt holds the document-date flag.
   Dim Naslov As String, Potnasl As String, PoSt As String, SoBan As String, PrOtvDo As String
   Dim cmdSpecNenplPob As New SqlCommand
   Dim KomentarTxt As String
   Dim izvPregl As IzvPreglFin
   Dim PregledOpisi As IzvPreglOpisi

   Dim KolonaSkala As String

   Dim SoIzvId As String
   Dim SoPravec As String
   Dim NazivRep As String
   Dim NazivProc As String
   Dim DaliRokOdKomint As String

   Dim SkalaSopst As Integer
   Dim orientacija As String

   Dim HasMerka As String

   Dim FlaOpisi() As String
   Dim loe As Greski

   NazivRep = "crSpecNenplPobIOS"
   NazivProc = "sp_SpecPob_IOS"
   KomentarTxt = ""
   Potnasl = ""
   ' The defaults here matter: SoPravec "S" is replaced by "A" only for name ordering, and
   ' DaliRokOdKomint stays "N" unless RokOdKomint is Da.
   SoIzvId = "1"
   PoSt = "D"
   orientacija = "P"
   SoPravec = "S"
   DaliRokOdKomint = "N"

   ' Each TekParamN becomes "D" when the matching KKPodN flag is Da and otherwise stays empty. An
   ' empty value is later sent as NULL, so the procedure receives either "D" or NULL, never "N".
   Dim TekParam1, TekParam2, TekParam3, TekParam4, TekParam5, TekParam6, TekParam7 As String

   TekParam1 = ""
   TekParam2 = ""
   TekParam3 = ""
   TekParam4 = ""
   TekParam5 = ""
   TekParam6 = ""
   TekParam7 = ""

   ' Any setting value other than "D", including an empty one, is normalised to "N".
   SoBan = ObjVoStr(IIf(TekParam.ZemiStr("SpecPobSoBanka") <> "D", "N", "D"))
   PrOtvDo = ObjVoStr(IIf(TekParam.ZemiStr("SpecPobPrvOtvDok") <> "D", "N", "D"))

   HasMerka = ""

   Dim iz As New IzvIfcKom

   If Podr = Podreduvanje.PoIme Then SoPravec = "A"
   If RokOdKomint = DaNe.Da Then DaliRokOdKomint = "D"
   If KKPod1 = DaNe.Da Then TekParam1 = "D"
   If KKPod2 = DaNe.Da Then TekParam2 = "D"
   If KKPod3 = DaNe.Da Then TekParam3 = "D"
   If KKPod4 = DaNe.Da Then TekParam4 = "D"
   If KKPod5 = DaNe.Da Then TekParam5 = "D"
   If KKPod6 = DaNe.Da Then TekParam6 = "D"
   If KKPod7 = DaNe.Da Then TekParam7 = "D"

   ' UBound of the split counts the commas. For example, "30,60,90,120,150,180" has six items, so
   ' UBound is 5, which is more than 4 and switches the report to landscape. A scale with five or
   ' fewer items stays portrait.
   SkalaSopst = UBound(Split(KojaSkala, ","))
   If SkalaSopst > 4 Then
     orientacija = "L"
   End If

   ' SoIzvId selects the customer ("1") or supplier ("2") side. It is sent as @Sifra_Za, stored in
   ' izvPregl.SifZa and passed to NenplPob, so all three always agree.
   If KupDob = KupuvacDobavuvac.Kupuvac Then
     SoIzvId = "1"
     Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-specnenplpob"))
   Else
     SoIzvId = "2"
     Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-specnenplpobdob"))
   End If
   If PoDatumDok = DaNe.Da Then PoSt = "D" Else PoSt = "N"

   ' Each subtitle line uses the report's own label text when NajdiPoleReportIma finds the field,
   ' and otherwise falls back to the literal caption. Every line ends with vbCrLf, and the
   ' trailing one is trimmed when the viewer is built.
   Dim pp As IzvIfc.PolinjaReport
   If iz.NajdiPoleReportIma("kkDatDok", pp) Then
     Potnasl = pp.Tekst & DateTimeVoDat(DatDokDo) & vbCrLf
   Else
     Potnasl = "datum na dokument " & DateTimeVoDat(DatDokDo) & vbCrLf
   End If

   ' The calculation-date line appears only when DatPresm was supplied.
   If DatPresm <> "" Then
     If iz.NajdiPoleReportIma("kkDatPresm", pp) Then
       Potnasl = Potnasl & pp.Tekst & DateTimeVoDat(DatPresm) & vbCrLf
     Else
       Potnasl = Potnasl & "presmetka na " & DateTimeVoDat(DatPresm) & vbCrLf
     End If
   End If

   If PoDatumDok = DaNe.Da Then
     If iz.NajdiPoleReportIma("kkPoDatFakt", pp) Then
       Potnasl = Potnasl & pp.Tekst & vbCrLf
     Else
       Potnasl = Potnasl & "po datum na faktura" & vbCrLf
     End If
   Else
     If iz.NajdiPoleReportIma("kkPoDatPresm", pp) Then
       Potnasl = Potnasl & pp.Tekst & vbCrLf
     Else
       Potnasl = Potnasl & "po datum na dospevawe" & vbCrLf
     End If
   End If

   ' The division name is added to the comment only when Podigni finds an existing record; an
   ' unknown code adds nothing and does not stop the report.
   If Div <> "" Then
     Dim BazaD As New BazaDivizii
     If BazaD.Podigni(Div, PodigniOpcii.Postoecki, loe) Then
       KomentarTxt = KomentarTxt & vbCrLf & Div & " " & BazaD.Ime
     End If
   End If

   ' Every comment entry starts with vbCrLf, so the text begins with a line break, which
   ' KomentarTxt.Trim removes later.
   If TipDok.Trim <> "" Then KomentarTxt = KomentarTxt & vbCrLf & "Tipovi na dokmenti: " & TipDok

   If Pod6 <> "" Then
     Dim BazaOe As New BazaKDrugo6
     If BazaOe.Podigni(Pod6, PodigniOpcii.Postoecki, loe) Then
       ' When the exclusion flag is set, the entry is prefixed with "bez " so the printout shows
       ' that the value is left out rather than selected.
       If KKPod6 = DaNe.Da Then
         KomentarTxt = KomentarTxt & vbCrLf & "bez " & Pod6 & "  " & BazaOe.Ime
       Else
         KomentarTxt = KomentarTxt & vbCrLf & Pod6 & "  " & BazaOe.Ime
       End If
     End If
   End If
   If Pod7 <> "" Then
     Dim BazaOe As New BazaKDrugo7
     If BazaOe.Podigni(Pod7, PodigniOpcii.Postoecki, loe) Then
       If KKPod7 = DaNe.Da Then
         KomentarTxt = KomentarTxt & vbCrLf & "bez " & Pod7 & "  " & BazaOe.Ime
       Else
         KomentarTxt = KomentarTxt & vbCrLf & Pod7 & "  " & BazaOe.Ime
       End If
     End If
   End If
   If GrKup <> "" Then KomentarTxt = KomentarTxt & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup

   ' This keeps the last four characters of KojaSkala, or the whole string if it is shorter, and
   ' passes them to NenplPob.
   KolonaSkala = Right(KojaSkala, 4)

   With cmdSpecNenplPob
     .Connection = cn
     ' The command uses the largest configured timeout.
     .CommandTimeout = TekOpc.TimeOutOgromen
     .CommandType = CommandType.StoredProcedure
     .Parameters.Clear()
     .CommandText = NazivProc
     .Parameters.Add(New SqlParameter("@Sifra_Za", SoIzvId))
     ' Convert.ToDateTime throws on a non-empty string that cannot be parsed as a date, so date
     ' arguments must be empty or valid.
     If DatDokDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
     If DatPresm = "" Then .Parameters.Add(New SqlParameter("@Datum_Presm", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Presm", Convert.ToDateTime(DatPresm)))
     If KomOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomOd))
     If KomDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomDo))
     .Parameters.Add(New SqlParameter("@Skala", KojaSkala))
     ' MaxSkala has no empty-string guard: an empty or non-numeric value makes Convert.ToInt16
     ' throw before the report is built.
     .Parameters.Add(New SqlParameter("@MaxSkala", Convert.ToInt16(MaxSkala)))
     .Parameters.Add(New SqlParameter("@PoDatumDok", PoSt))
     If Konta = "" Then
       .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value))
     Else
       .Parameters.Add(New SqlParameter("@KoiKta", Konta))
     End If
     If Nivo <> "" Then
       .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
     Else
       .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
     End If
     ' SifOrgEd is converted with Convert.ToInt16, so a value outside the Int16 range throws.
     If SifOrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
     If KoiOE = "" Then .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
     .Parameters.Add(New SqlParameter("@KomercKako", IstTek))
     .Parameters.Add(New SqlParameter("@RokOdKomint", DaliRokOdKomint))

     ' IIf evaluates both of its branches and returns Object. The SqlParameter therefore receives
     ' either DBNull or the string.
     .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDok = "", DBNull.Value, TipDok)))
     If DatNalDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
     If KoiGradovi = "" Then .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
     If KoiRegioni = "" Then .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))
     If Pat = "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Pat", ObjVoInt(Pat)))
     ' Division and the seven sub-filter codes are converted with ObjVoInt only when they are
     ' non-empty; empty codes go as NULL.
     .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, ObjVoInt(Div))))
     .Parameters.Add(New SqlParameter("@KPod1", IIf(Pod1 = "", DBNull.Value, ObjVoInt(Pod1))))
     .Parameters.Add(New SqlParameter("@KPod2", IIf(Pod2 = "", DBNull.Value, ObjVoInt(Pod2))))
     .Parameters.Add(New SqlParameter("@KPod3", IIf(Pod3 = "", DBNull.Value, ObjVoInt(Pod3))))
     .Parameters.Add(New SqlParameter("@KPod4", IIf(Pod4 = "", DBNull.Value, ObjVoInt(Pod4))))
     .Parameters.Add(New SqlParameter("@KPod5", IIf(Pod5 = "", DBNull.Value, ObjVoInt(Pod5))))
     .Parameters.Add(New SqlParameter("@KPod6", IIf(Pod6 = "", DBNull.Value, ObjVoInt(Pod6))))
     .Parameters.Add(New SqlParameter("@KPod7", IIf(Pod7 = "", DBNull.Value, ObjVoInt(Pod7))))

     ' These flags tell the procedure which of the seven sub-filters are exclusions rather than
     ' selections.
     If TekParam1 = "" Then .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod1", TekParam1))
     If TekParam2 = "" Then .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod2", TekParam2))
     If TekParam3 = "" Then .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod3", TekParam3))
     If TekParam4 = "" Then .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod4", TekParam4))
     If TekParam5 = "" Then .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod5", TekParam5))

     If TekParam6 = "" Then .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod6", TekParam6))
     If TekParam7 = "" Then .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod7", TekParam7))

     .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
     If GrKup = "" Then .Parameters.Add(New SqlParameter("@GrKup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@GrKup", GrKup))

     ' DajStavki is sent to the procedure and also chooses the report and procedure names below:
     ' "X" selects the Gr pair, "D" selects the St pair, and any other value keeps the defaults.
     .Parameters.Add(New SqlParameter("@DajStavki", IIf(DajStavki = "", DBNull.Value, DajStavki)))

   End With
   ' This choice happens after CommandText has already been set to the default procedure, so the
   ' new names reach the viewer only through the IzvPreglFin constructor.
   If DajStavki = "X" Then
     NazivRep = "crSpecNenplPobIOSGr"
     NazivProc = "sp_SpecPob_IOS_Gr"
   End If

   If DajStavki = "D" Then
     NazivRep = "crSpecNenplPobIOSSt"
     NazivProc = "sp_SpecPob_IOS_St"
   End If

   ' With HasMerka left empty, this leaves Naslov as it is.
   Naslov &= HasMerka
   ' Trim removes the trailing vbCrLf of the subtitle and the leading vbCrLf of the comment text.
   izvPregl = New IzvPreglFin(NazivRep, NazivProc, Naslov, Potnasl.Trim, KomentarTxt.Trim)
   izvPregl.SifZa = SoIzvId
   izvPregl.ImaFlaOpisi = True

   PregledOpisi = New IzvPreglOpisi
   ' Only the filters that this report uses are passed to PopolniOpisi, and every other slot is
   ' empty or DaNe.Ne. FlaOpisi is declared without a value, passed here, and then assigned to the
   ' viewer.
   IzvPreglOpisi.PopolniOpisi(SifOrgEd, "", KoiOE, "", "", "", _
                              "", "", "", "", "", "", "", _
                              "", DaNe.Ne, KomOd, DaNe.Ne, KomDo, DaNe.Ne, _
                              "", DaNe.Ne, Konta, "", DaNe.Ne, "", _
                              "", DaNe.Ne, "", TipKup, DaNe.Ne, _
                              "", "", "", "", "", _
                              "", "", "", DaNe.Ne, "", _
                              Pod1, KKPod1, "", Pod2, KKPod2, _
                              "", Pod3, KKPod3, "", Pod4, KKPod4, _
                              "", Pod5, KKPod5, "", _
                              "", DaNe.Ne, "", Pat, DaNe.Ne, "", _
                              "", DaNe.Ne, Nivo, DaNe.Ne, _
                              "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, _
                              "", DaNe.Ne, "", "", DaNe.Ne, _
                              "", "", DaNe.Ne, "", "", DaNe.Ne, _
                              "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                              "", "", "", "", "", "", _
                              IstTek, "", "", "", "", "", _
                              "", DaNe.Ne, _
                              "", FlaOpisi, "", "")
   izvPregl.FlaOpisi = FlaOpisi
   izvPregl.Text = Naslov
   izvPregl.OutPutNa = EkranPrinter
   izvPregl.Orientacija = orientacija
   izvPregl.PostTekRep(cmdSpecNenplPob)
   ' The literal "D", "N", "N" arguments are fixed for this report, while the side, scale columns,
   ' ordering and due-date source come from the values computed above.
   izvPregl.NenplPob(SoIzvId, KolonaSkala, "D", "N", "N", SoPravec, DaliRokOdKomint)
   izvPregl.Startuvaj()
   ' The form is displayed only for outputs "E" and "G"; any other EkranPrinter value ends after
   ' Startuvaj.
   If EkranPrinter = "E" Or EkranPrinter = "G" Then izvPregl.Show()
 End Sub
#End Region

End Class
