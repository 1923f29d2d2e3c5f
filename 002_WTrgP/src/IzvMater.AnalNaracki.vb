' Builds and launches the orders analysis report, turning the screen's filter arguments into a
' stored-procedure call, single-letter flag codes and several blocks of header text for an
' IzvPreglMater report window. The report and procedure names are picked first from KojAnal,
' KojRep, PrikTekZal, EkranPrinter and settings. Each given filter code is then looked up to add
' its name to the header blocks PodaOpc, PodaRep, KoiReg, Drugo11 and Drugo22. Next cmdr is filled
' with named parameters, where an empty string becomes DBNull. Finally the report object gets the
' command, the flags and the text in a fixed sequence of calls, and Startuvaj runs it.
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports WTrgP.Publikuvanja


Partial Public Class IzvMater

#Region " Anal.Naracki "

  ''' <summary>
  ''' Every filter arrives as a string and an empty string means no filter. Non-empty numeric and
  ''' date strings go through Convert.ToInt32 or Convert.ToDateTime, so a value that does not parse
  ''' throws before any report object is created.
  ''' </summary>
  Public Shared Sub AnalNaracki(ByVal EkranPrinter As String, ByVal TipNar As String, ByVal OrgEd As String, _
      ByVal BrNarOd As String, ByVal BrNarDo As String, _
      ByVal DatNarOd As String, ByVal DatNarDo As String, _
      ByVal Komint As String, ByVal VI As VlezIzlez, ByVal KoiOE As String, _
      ByVal KojaGOrgEd As String, _
      ByVal KojAnal As KakovReport, ByVal Danok As DaNe, ByVal Pat As String, _
      ByVal Lokacija As String, ByVal wSostojba As Sostojba, _
      ByVal ArtOd As String, ByVal ArtDo As String, ByVal Gr As String, ByVal Podg As String, _
      ByVal MU As MaterUsl, ByVal KojRep As KakovReport, ByVal KoiRegioni As String, ByVal KoiGradovi As String, _
      ByVal PodrPoReg As DaNe, ByVal SifObj As String, ByVal PrikPoEdMera As DaNe, _
      ByVal Podr As Podreduvanje, ByVal DatDospOd As String, ByVal DatDospDo As String, _
      ByVal GrPat As String, _
      ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
      ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal Kto As String, _
      ByVal DatVreVnesOd As String, ByVal DatVreVnesDo As String, ByVal PoLok As DaNe, _
      ByVal LimitPoDiv As DaNe, ByVal KojLimit As String, _
      ByVal wSostIspor As Sostojba, ByVal DatIspOd As String, ByVal DatIspDo As String, _
      ByVal PrikTekZal As DaNe, ByVal GrOrgTekZal As String, ByVal GrpBy As GrupirajPo)

    ' The command is built here but gets its connection, the shared cn, only inside the With block
    ' below.
    Dim cmdr As New SqlClient.SqlCommand()
    Dim repName As String = "crAnalNaracki"
    Dim spName As String = "sp_Pregled_Narac"
    ' repBaranje serves as both the report title and the window's Text; the article branch
    ' replaces it with its own resource text.
    Dim repBaranje As String = Microsoft.VisualBasic.UCase(resOpisi.GetStrRob("rt-analnaracki"))

    ' The orientation stays portrait "P" except for the current-stock article report, which
    ' switches it to "L".
    Dim rOrientacija As String = "P"
    Dim PodaRep As String = ""
    Dim DodPodaRep As String = ""
    Dim KoiReg As String = ""
    Dim PodaOpc As String = ""
    Dim Danocno As String = "D"
    Dim PrikDanok As String = "D"


    ' Defaults that the branches below may change. PoPat "S" means no @Ispor parameter is added,
    ' and MatUsl "X" is sent as DBNull.
    Dim PoDatum As String = "D"
    Dim PoPat As String = "S"
    Dim OdbrDatum As String = "V"
    Dim MatUsl As String = "X"
    Dim Vratenost As String = "N"
    Dim PrikMatUsl As String = "N"
    Dim Podred As String = "A"

    Dim Drugo11 As String = ""
    Dim Drugo22 As String = ""

    ' Read once from the settings but applied only to the article analysis, near the end.
    Dim PrikImeMat = TekParam.ZemiStr("ANAR_PrikImeMat")
    ' PoLokacija is "D" or "N" and is sent as @PoLokacii only on the non-article path when the
    ' limit mode is off.
    Dim PoLokacija As String = Konv.ObjVoStr(IIf(PoLok = DaNe.Da, "D", "N"))

    Dim SamoRealNar As String = "S"
    Dim ParamName As String

    ' ParamName becomes the argument to Startuvaj; the branches below overwrite or clear this
    ' setting value.
    ParamName = TekParam.ZemiStr("AAnalNar_XML_sufiks").Trim()

    Dim PoGradovi As String = ""

    ' VI maps to @VlIzl: Vlez gives "V", Izlez gives "I", and Site gives "", which is sent as
    ' DBNull. Any other value keeps the default "V".
    If VI = VlezIzlez.Vlez Then
      OdbrDatum = "V"
    ElseIf VI = VlezIzlez.Izlez Then
      OdbrDatum = "I"
    ElseIf VI = VlezIzlez.Site Then
      OdbrDatum = ""
    End If

    ' PoGradovi is "G" only for grouping by cities, otherwise "", and it reaches the report only
    ' through AnalNaracki.
    If GrpBy = GrupirajPo.PoGradovi Then PoGradovi = "G"

    ' The article analysis uses its own report and procedure and a larger parameter set, chosen at
    ' the KojAnal test inside the With block.
    If KojAnal = KakovReport.PoArtikl Then
      repName = "crAAnalNaracki"

      If PrikTekZal = DaNe.Da Then
        repName = "crAAnalNarackiTekZal"
        rOrientacija = "L"
      End If
      spName = "sp_Pregled_Narac_Art"

      ' The matrix procedure is used only for output "G" with BO_Dob set to "D". The LANRAVAN check
      ' after the parameters are built can still replace it.
      If EkranPrinter = "G" AndAlso TekParam.ZemiStr("BO_Dob").Trim() = "D" Then
        spName = "sp_Pregled_Narac_Art_MTRX"
      End If
      repBaranje = Microsoft.VisualBasic.UCase(resOpisi.GetStrRob("rt-analnaracki_poart"))
      ' A KojRep of neither PoArtikl nor Detalen selects crAAnalNarackiDok, which replaces the
      ' current-stock report name set above, although the "L" orientation stays.
      If KojRep = KakovReport.PoArtikl Then
        PoDatum = "A"
      ElseIf KojRep = KakovReport.Detalen Then
        PoDatum = "X"
      Else
        repName = "crAAnalNarackiDok"
      End If

      ' Current stock forces ParamName to "zal". Otherwise a non-empty setting becomes the PoDatum
      ' letter, so with KojRep Detalen it becomes "X", and an empty setting stays empty.
      If PrikTekZal = DaNe.Da Then
        ParamName = "zal"
      Else
        If ParamName <> "" Then
          ParamName = PoDatum
        End If
      End If

      If Podr = Podreduvanje.PoPodgr Then
        Podred = "P"
      End If
    Else
      ' The non-article path always clears ParamName. Podred can become "D" only here and "P" only
      ' in the article branch; otherwise it stays "A".
      ParamName = ""
      If Podr = Podreduvanje.PoDatum Then
        Podred = "D"
      End If
    End If


    ' The MatUsl letter is sent only on the article path, where "X" becomes DBNull.
    If MU = MaterUsl.Materijali Then
      MatUsl = "M"
    ElseIf MU = MaterUsl.Uslugi Then
      MatUsl = "U"
    Else
      MatUsl = "X"
    End If

    ' PodaOpc is assigned here, not appended, so the tax line opens that block. A Danok of neither
    ' Da nor Ne leaves Danocno at "D" and PodaOpc empty.
    If Danok = DaNe.Da Then
      Danocno = "D"
      PodaOpc = Microsoft.VisualBasic.UCase(resOpisi.GetStrRob("p-sodanok")) & vbCrLf
    ElseIf Danok = DaNe.Ne Then
      Danocno = "N"
      PodaOpc = Microsoft.VisualBasic.UCase(resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
    End If

    If PrikPoEdMera = DaNe.Da Then PrikMatUsl = "D"

    ' SamoRealNar is always sent as @Realiz, so the default "S" reaches the procedure when no
    ' state is chosen.
    If wSostojba = Sostojba.Realizirani Then
      SamoRealNar = "D"
      PodaOpc &= vbCrLf & resOpisi.GetStrRob("realiz_nar")
    ElseIf wSostojba = Sostojba.Nerealizirani Then
      SamoRealNar = "N"
      PodaOpc &= vbCrLf & resOpisi.GetStrRob("nerealiz_nar")
    ElseIf wSostojba = Sostojba.CelosnoNerealizirani Then
      SamoRealNar = "X"
      PodaOpc &= vbCrLf & resOpisi.GetStrRob("celo_nerealiz_nar")
    End If

    ' The unit's name is added only if the lookup succeeds; an unknown code adds no header line
    ' but is still sent as @Sifra_OE.
    If OrgEd <> "" Then
      Dim dOE As New BazaOrgEd
      Dim StF As Boolean
      StF = dOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Nothing)
      If StF = True Then
        PodaOpc &= vbCrLf & OrgEd & " " & dOE.ImeOE
      End If
    End If
    ' TipNar is a comma-separated list of order-type codes. Vratenost takes NacinZatv from each
    ' type found, codes not found are skipped, and the loop stops at the first "N". For types with
    ' "E", "N" and "C" the loop stops at the second with "N"; with "E" and "C" it ends on "C",
    ' which is then turned into "D".
    If TipNar <> "" Then
      PodaOpc &= vbCrLf & resOpisi.GetStrRob("p-nari") & TipNar

      Dim aTN() As String
      aTN = Split(TipNar, ",")
      Dim nU As Integer
      Dim ni As Integer

      If IsNothing(aTN) = False Then nU = UBound(aTN)
      If nU >= 0 Then
        Dim dTN As BazaTipNar
        For ni = 0 To nU
          dTN = New BazaTipNar
          If dTN.Podigni((aTN(ni)), PodigniOpcii.Postoecki, Nothing) Then
            Vratenost = dTN.NacinZatv
          Else
            Continue For
          End If
          If Vratenost = "N" Then Exit For
        Next
      End If
    End If
    ' E, C and D collapse to "D"; any other value, including the default "N", passes through
    ' unchanged.
    If Vratenost = "E" OrElse Vratenost = "C" OrElse Vratenost = "D" Then
      Vratenost = "D"
    End If

    If BrNarOd <> "" Then
      PodaRep = resOpisi.GetStrRob("brnar_od") & BrNarOd & resOpisi.GetStrRob("p-do") & BrNarDo
    End If
    ' When BrNarOd is empty PodaRep starts with a line break. DatNarDo must hold a valid date
    ' whenever DatNarOd is given, because Convert.ToDateTime throws on an empty string.
    If DatNarOd <> "" Then
      PodaRep = PodaRep & vbCrLf & resOpisi.GetStrRob("p-od") & Convert.ToString(Format(Convert.ToDateTime(DatNarOd), "dd/MM/yyyy")) & resOpisi.GetStrRob("p-do") & _
               Convert.ToString(Format(Convert.ToDateTime(DatNarDo), "dd/MM/yyyy")) & vbCrLf
    End If
    ' For the header the customer wins over the group when both are given, but both values are
    ' still sent as @Sifra_Pat and @GrPat.
    If Pat.Trim <> "" Then
      Dim dPat As New BazaPatnici
      Dim StF As Boolean
      StF = dPat.Podigni(Pat, PodigniOpcii.Postoecki, Nothing)
      If StF = True Then
        PodaRep &= vbCrLf & Pat & " " & dPat.Ime
      End If
    ElseIf GrPat.Trim <> "" Then
      Dim dGrPat As New BazaGrPat
      Dim StF As Boolean
      StF = dGrPat.Podigni(GrPat, PodigniOpcii.Postoecki, Nothing)
      If StF = True Then
        PodaRep &= vbCrLf & GrPat & " " & dGrPat.ImeGrPat
      End If
    End If
    If KoiGradovi <> "" Then
      PodaRep &= vbCrLf & resOpisi.GetStrRob("p-gradi") & KoiGradovi
    End If

    ' Regions, customer, object and due dates collect in KoiReg, which goes to AnalNaracki rather
    ' than into the constructor's header text.
    If KoiRegioni <> "" Then
      KoiReg = resOpisi.GetStrRob("p-regi") & KoiRegioni
    End If
    If Komint <> "" Then
      Dim dKup As New BazaKomint
      Dim StF As Boolean
      StF = dKup.Podigni(Komint, PodigniOpcii.Postoecki, Nothing)
      If StF = True Then
        KoiReg &= vbCrLf & Komint & " " & dKup.ImeKup
      End If
      ' The object is looked up only together with a customer because its key needs both codes;
      ' @Sifra_Obj is sent whether or not Komint is set.
      If SifObj <> "" Then
        Dim dObj As New BazaKObj
        If dObj.Podigni(Komint, SifObj, PodigniOpcii.Postoecki, Nothing) Then
          KoiReg &= vbCrLf & SifObj & " " & dObj.ImeObj
        End If
      End If
    End If
    If DatDospOd <> "" Then
      KoiReg = KoiReg & vbCrLf & resOpisi.GetStrRob("dosp_od") & Format(Convert.ToDateTime(DatDospOd), "dd/MM/yyyy") & resOpisi.GetStrRob("p-do") & _
        Format(Convert.ToDateTime(DatDospDo), "dd/MM/yyyy")
    End If
    ' Setting KoeDrugo before Podigni picks which of the seven lists is searched. Entries 1 to 4
    ' go to Drugo11, while 5 to 7, Kto, the entry dates and the limit go to Drugo22. Leading line
    ' breaks left by skipped entries are removed by Trim when DodOpis is called.
    If Drugo1 <> "" Then
      Dim dDr1 As New BazaDrugoX
      dDr1.KoeDrugo = "1"
      If dDr1.Podigni(Drugo1, PodigniOpcii.Postoecki, Nothing) Then
        Drugo11 = Drugo1 & "  " & dDr1.Ime
      End If
    End If
    If Drugo2 <> "" Then
      Dim dDr2 As New BazaDrugoX
      dDr2.KoeDrugo = "2"
      If dDr2.Podigni(Drugo2, PodigniOpcii.Postoecki, Nothing) Then
        Drugo11 &= vbCrLf & Drugo2 & "  " & dDr2.Ime
      End If
    End If

    If Drugo3 <> "" Then
      Dim dDr3 As New BazaDrugoX
      dDr3.KoeDrugo = "3"
      If dDr3.Podigni(Drugo3, PodigniOpcii.Postoecki, Nothing) Then
        Drugo11 &= vbCrLf & Drugo3 & "  " & dDr3.Ime
      End If
    End If
    If Drugo4 <> "" Then
      Dim dDr4 As New BazaDrugoX
      dDr4.KoeDrugo = "4"
      If dDr4.Podigni(Drugo4, PodigniOpcii.Postoecki, Nothing) Then
        Drugo11 &= vbCrLf & Drugo4 & "  " & dDr4.Ime
      End If
    End If
    If Drugo5 <> "" Then
      Dim dDr5 As New BazaDrugoX
      dDr5.KoeDrugo = "5"
      If dDr5.Podigni(Drugo5, PodigniOpcii.Postoecki, Nothing) Then
        ' Drugo22 starts without a line break, unlike the later entries appended to it.
        Drugo22 &= Drugo5 & "  " & dDr5.Ime
      End If
    End If
    If Drugo6 <> "" Then
      Dim dDr6 As New BazaDrugoX
      dDr6.KoeDrugo = "6"
      If dDr6.Podigni(Drugo6, PodigniOpcii.Postoecki, Nothing) Then
        Drugo22 &= vbCrLf & Drugo6 & "  " & dDr6.Ime
      End If
    End If
    If Drugo7 <> "" Then
      Dim dDr7 As New BazaDrugoX
      dDr7.KoeDrugo = "7"
      If dDr7.Podigni(Drugo7, PodigniOpcii.Postoecki, Nothing) Then
        Drugo22 &= vbCrLf & Drugo7 & "  " & dDr7.Ime
      End If
    End If

    If Kto <> "" Then
      Dim dKto As New BazaKomint
      Dim StF As Boolean
      StF = dKto.Podigni(Kto, PodigniOpcii.Postoecki, Nothing)
      If StF = True Then
        Drugo22 &= vbCrLf & Kto & "  " & dKto.ImeKup
      End If
    End If

    ' Entry dates keep hours and minutes, both in the header and as @Datum_Vnes_Od and
    ' @Datum_Vnes_Do.
    If DatVreVnesOd <> "" Then
      Drugo22 &= vbCrLf & resOpisi.GetStrRob("vneseni") & resOpisi.GetStrRob("p-od") & Format(Convert.ToDateTime(DatVreVnesOd), "dd/MM/yyyy HH:mm") & resOpisi.GetStrRob("p-do") & _
          Format(Convert.ToDateTime(DatVreVnesDo), "dd/MM/yyyy HH:mm") & vbCrLf
    End If

    'Limit
    If LimitPoDiv = DaNe.Da Then
      ' A KojLimit of neither "D" nor "N" adds no header line. The limit mode switches to the
      ' SaldoDiv procedure for either KojAnal, replacing any article or matrix procedure chosen
      ' above.
      If KojLimit = "D" Then
        Drugo22 &= vbCrLf & "So limit"
      ElseIf KojLimit = "N" Then
        Drugo22 &= vbCrLf & "Nadminat limit"
      End If

      spName = "sp_Pregled_Narac_SaldoDiv"
    End If

    ' PoPat leaves "S" only for the two delivery states, and only then is @Ispor added.
    If wSostIspor = Sostojba.Isporacani Then
      PoPat = "D"
      PodaOpc &= vbCrLf & resOpisi.GetStrRob("ispor_nar")
    ElseIf wSostIspor = Sostojba.NeIsporacani Then
      PoPat = "N"
      PodaOpc &= vbCrLf & resOpisi.GetStrRob("neispor_nar")
    End If

    If DatIspOd <> "" Then
      PodaOpc = PodaOpc & vbCrLf & resOpisi.GetStrRob("dat-ispor") & Convert.ToString(Format(Convert.ToDateTime(DatIspOd), "dd/MM/yyyy")) & resOpisi.GetStrRob("p-do") & _
                    Convert.ToString(Format(Convert.ToDateTime(DatIspDo), "dd/MM/yyyy"))
    End If

    ' This group goes into PodaRep for every report, but it is sent as a parameter only on the
    ' article path.
    If GrOrgTekZal <> "" Then
      Dim dGrOrg As New BazaGrOrg
      Dim StF As Boolean
      StF = dGrOrg.Podigni(GrOrgTekZal, PodigniOpcii.Postoecki, Nothing)
      If StF = True Then
        PodaRep &= vbCrLf & "Gr.org.ed.za tek.zaliha " & GrOrgTekZal & " " & dGrOrg.ImeGrOrg
      End If
    End If

    With cmdr
      .Connection = cn
      ' Uses the larger timeout from TekOpc because the analysis procedures may run long.
      .CommandTimeout = TekOpc.TimeOutGolem()
      .CommandType = CommandType.StoredProcedure
      .CommandText = spName

      If TipNar = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Nar", TipNar))
      End If
      If OrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        ' The unit code must be numeric here, since Convert.ToInt32 throws on anything else.
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
      End If
      If KoiOE = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      End If
      If BrNarOd = "" Then
        .Parameters.Add(New SqlParameter("@Broj_Nar_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Broj_Nar_Od", Convert.ToInt32(BrNarOd)))
      End If
      If BrNarDo = "" Then
        .Parameters.Add(New SqlParameter("@Broj_Nar_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Broj_Nar_Do", Convert.ToInt32(BrNarDo)))
      End If
      If DatNarOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Convert.ToDateTime(DatNarOd)))
      End If
      If DatNarDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Convert.ToDateTime(DatNarDo)))
      End If
      If Komint = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
      End If
      If SifObj <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
      End If
      If OdbrDatum = "" Then
        .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@VlIzl", OdbrDatum))
      End If
      If Pat = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
      End If
      If GrPat = "" Then
        .Parameters.Add(New SqlParameter("@GrPat", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@GrPat", GrPat))
      End If
      ' The parameter set depends on KojAnal. The article path adds location, article range,
      ' group, subgroup, MatUsl, the seven Drugo codes, Kto and the stock group. The other path
      ' adds the entry dates and then either @KoiNarLimit or @PoLokacii, so Lokacija and the
      ' article filters are ignored there.
      If KojAnal = KakovReport.PoArtikl Then
        'lokacija
        If Lokacija = "" Then
          .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
        End If
        If ArtOd = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
        End If
        If ArtDo = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
        End If
        If Gr = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
        End If
        If Podg = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
        End If
        If MatUsl = "X" Then
          .Parameters.Add(New SqlParameter("@MatUsl", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@MatUsl", MatUsl))
        End If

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
        If Drugo6 = "" Then
          .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
        End If
        If Drugo7 = "" Then
          .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
        End If
        If Kto = "" Then
          .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Kto", Kto))
        End If
        If GrOrgTekZal = "" Then
          .Parameters.Add(New SqlParameter("@Sif_GrOrg_TekZal", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sif_GrOrg_TekZal", GrOrgTekZal))
        End If

      Else
        If DatVreVnesOd = "" Then
          .Parameters.Add(New SqlParameter("@Datum_Vnes_Od", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Datum_Vnes_Od", Konv.ObjVoDate(DatVreVnesOd)))
        End If
        If DatVreVnesDo = "" Then
          .Parameters.Add(New SqlParameter("@Datum_Vnes_Do", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Datum_Vnes_Do", Konv.ObjVoDate(DatVreVnesDo)))
        End If
        If LimitPoDiv = DaNe.Da Then
          ' IIf yields an Object holding either DBNull or the KojLimit string, which SqlParameter
          ' accepts as the value.
          .Parameters.Add(New SqlParameter("@KoiNarLimit", IIf(KojLimit = "", DBNull.Value, KojLimit)))
        Else
          .Parameters.Add(New SqlParameter("@PoLokacii", PoLokacija))
        End If
      End If

      If KoiRegioni = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))
      End If
      If KoiGradovi = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
      End If
      .Parameters.Add(New SqlParameter("@Realiz", SamoRealNar))
      If DatDospOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
      End If
      If DatDospDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
      End If

      ' @Ispor is left out entirely unless a delivery state was chosen.
      If PoPat <> "S" Then .Parameters.Add(New SqlParameter("@Ispor", PoPat))

      If DatIspOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Ispor_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Ispor_Od", Convert.ToDateTime(DatIspOd)))
      End If
      If DatIspDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Ispor_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Ispor_Do", Convert.ToDateTime(DatIspDo)))
      End If
    End With

    ' This override runs after the parameters are built, so for output "G" and this FirmaRPT value
    ' it replaces even the limit or non-article procedure. Both spName and CommandText change, so
    ' the name passed to the report matches the command.
    If TekParam.FirmaRPT.Trim() = "LANRAVAN" AndAlso EkranPrinter = "G" Then
      spName = "sp_Pregled_Narac_Art_LANRAVAN"
      cmdr.CommandText = "sp_Pregled_Narac_Art_LANRAVAN"
    End If

    ' The constructor receives the report and procedure names, the title and the PodaOpc and
    ' PodaRep header blocks.
    Dim oRep As New IzvPreglMater(repName, spName, repBaranje, PodaOpc, PodaRep)
    oRep.Text = repBaranje

    oRep.OutPutNa = EkranPrinter
    oRep.Orientacija = rOrientacija

    ' The command goes to the report first; AnalNaracki then passes the flag letters and KoiReg,
    ' and DodOpis the two trimmed extra-description blocks.
    oRep.PostTekRep(cmdr)
    oRep.AnalNaracki(Danocno, PrikDanok, KoiReg, DodPodaRep, SamoRealNar, Vratenost, PoDatum, KojAnal, PodrPoReg, _
      PrikMatUsl, Podred, PoGradovi)
    oRep.DodOpis(Drugo11.Trim(), Drugo22.Trim())

    ' The material-name setting applies only to the article analysis, matching the article-only
    ' parameters above.
    If KojAnal = KakovReport.PoArtikl Then
      oRep.PrikImeMat(PrikImeMat)
    End If
    ' Startuvaj gets the ParamName worked out above: "zal", the PoDatum letter or an empty string.
    oRep.Startuvaj(ParamName)
    ' Only the "E" and "G" outputs open the window; for other EkranPrinter values the report is
    ' started without being shown.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then oRep.Show()

  End Sub             '      AnalNaracki

#End Region ' Anal.Naracki

End Class
