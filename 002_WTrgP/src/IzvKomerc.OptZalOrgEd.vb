' Three shared report launchers on IzvKomerc each turn filter arguments into a stored-procedure
' SqlCommand and hand it to a new IzvPreglKomerc form. Each one follows the same order. It calls
' DajKoment and then PolniKoment(Koment) to fill the shared sInfo array, and reads its header
' lines from there. It then builds the parameters on the shared connection cn, sending DBNull for
' empty filters. Finally it creates the form, gives it the command through PostTekRep, calls a
' report-specific setup method and then Startuvaj. RealizGrupArt also runs its procedure itself
' first so that four output totals can be passed to the form.
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Text
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Web.Security.FormsAuthentication
Imports System.Windows.Forms
Imports System.Diagnostics.Process
Imports WTrgP.Varijabli
Imports WTrgP.TextFile
Imports WTrgP.KonverzijaString
Imports WTrgP.Utility
Imports WTrgP.KorisniFunkcii
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvKomerc


#Region " Regionalni Zalihi "

  'OEdinici----------------------------
  Public Shared Sub OptZalOrgEd(ByVal EkranPrinter As String, ByVal KoiOE As String, _
        ByVal KFOE As DaNe, ByVal DatOd As String, _
        ByVal DatDo As String, ByVal Podg As String, _
        ByVal KFPodg As DaNe, ByVal Gr As String, _
        ByVal KFGr As DaNe, ByVal Kto As String, _
        ByVal KFKto As DaNe, ByVal Brand As String, _
        ByVal KFBrand As DaNe, ByVal Lok As String, _
        ByVal KFLok As DaNe, ByVal Danok As DaNe, _
        ByVal TipDokProd As String)

    Dim cmdOptZalOE As New SqlCommand
    Dim sGr, mBrand As String
    Dim mNaslov1, mNaslov2, mKG, sKG As String
    Dim frmOptZalOE As IzvPreglKomerc
    ' ImeRep and ImeSP are passed to the IzvPreglKomerc constructor, and ImeSP also becomes the
    ' command text, so the report and the procedure it reads from are chosen together here.
    Dim ImeRep As String = "crOptZalOrgEd"
    Dim ImeSP As String = "sp_OptZaliha"

    Dim Naslov As String = "OPTIMALNA ZALIHA PO ORGANIZACIONI EDINICI"
    Dim Orient As String = "L"

    Dim sIskluciKup, mPodg As String
    ' The IskluciKupProdazba setting is passed through unchanged as @IskluciKup; an empty setting
    ' sends DBNull instead.
    sIskluciKup = TekParam.ZemiStr("IskluciKupProdazba")
    mNaslov1 = "" : sKG = ""
    Dim mOE As String = "", mMera As String = ""
    Dim mOrgEd, mSer As String

    ' A whitespace-only KoiOE skips this split but is still sent to @Sifra_OE as text below,
    ' because that check compares with "" without trimming.
    If Trim$(KoiOE) <> "" Then
      ' IndexOf(",") < 1 treats both "no comma" and "comma in first position" as one unit code.
      ' "12" goes to mOrgEd, "3,5" (IndexOf = 1) goes to mSer, and ",5" (IndexOf = 0) also goes to
      ' mOrgEd. Only these header values differ; @Sifra_OE receives the full KoiOE either way.
      If KoiOE.IndexOf(",") < 1 Then mOrgEd = KoiOE Else mSer = KoiOE
    End If

    ' mKG collects text only for filters given as comma lists; single codes instead go to
    ' DajKoment through sGr, mPodg and mBrand. For example, Gr = "2,7" with KFGr = Da gives "BEZ
    ' Grupi 2,7 ".
    mKG = ""
    If Trim$(Gr) <> "" Then
      If Gr.IndexOf(",") < 1 Then
        sGr = Gr
      Else
        If KFGr = DaNe.Da Then mKG += "BEZ "
        mKG = mKG & "Grupi " & Gr & " "
      End If
    End If
    If Trim$(Podg) <> "" Then
      If Podg.IndexOf(",") < 1 Then
        mPodg = Podg
      Else
        If KFPodg = DaNe.Da Then mKG += "BEZ "
        mKG = mKG & "Podgrupi " & Podg & " "
      End If
    End If
    If Trim$(Brand) <> "" Then
      If Brand.IndexOf(",") < 1 Then
        mBrand = Brand
      Else
        If KFBrand = DaNe.Da Then mKG += "BEZ "
        mKG = mKG & "Brendovi " & Brand & " "
      End If
    End If

    ' mNaslov2 starts as Nothing, which += treats as empty, so it ends up as exactly "SO DDV" or
    ' "BEZ DDV".
    If Danok = DaNe.Da Then mNaslov2 += "SO DDV" Else mNaslov2 += "BEZ DDV"
    ' DajKoment takes positional slots, so each value must stay in its slot. PolniKoment(Koment)
    ' must run after it, because sInfo(0) and sInfo(1) are read straight afterwards to build the
    ' two header lines.
    DajKoment(mOrgEd, mSer, "", DatOd, DatDo, "", "", Kto, "", "", sGr, mPodg, "", mBrand, _
        "", "", "", "", "", "", "", "", "", "", _
        "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
    PolniKoment(Koment)
    mNaslov1 = sInfo(0) & "    " & mNaslov2
    sKG = sInfo(1) & "    " & mKG

    ' The procedure receives each flag as a "D"/"N" character rather than the DaNe enum. Unlike
    ' the code filters, these flags are never sent as DBNull.
    Dim sKFOE, sKFPodg, sKFGr, sKFKto, sKFBrand, sKFLok, sSoDanok As String
    sKFOE = "N" : sKFPodg = "N" : sKFGr = "N"
    sKFKto = "N" : sKFBrand = "N" : sKFLok = "N" : sSoDanok = "N"

    If KFOE = DaNe.Da Then sKFOE = "D"
    If KFPodg = DaNe.Da Then sKFPodg = "D"
    If KFGr = DaNe.Da Then sKFGr = "D"
    If KFKto = DaNe.Da Then sKFKto = "D"
    If KFBrand = DaNe.Da Then sKFBrand = "D"
    If KFLok = DaNe.Da Then sKFLok = "D"
    If Danok = DaNe.Da Then sSoDanok = "D"

    With cmdOptZalOE
      ' The shared connection cn and the long TekOpc.TimeOutGolem timeout are used; this method
      ' does not open the connection itself.
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .CommandText = ImeSP
      .Parameters.Clear()

      ' Convert.ToDateTime parses with the current culture, so a date string that does not parse
      ' throws a FormatException before the form is created. An empty string sends DBNull so the
      ' date bound is left open.
      If DatOd = "" Then .Parameters.Add(New SqlParameter("@Datum_od", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Datum_od", System.Convert.ToDateTime(DatOd)))
      If DatDo = "" Then .Parameters.Add(New SqlParameter("@Datum_do", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Datum_do", System.Convert.ToDateTime(DatDo)))
      ' KoiOE is sent as raw text, so a comma list such as "3,5" reaches the procedure unchanged.
      If KoiOE = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_OE", KoiOE))
      .Parameters.Add(New SqlParameter("@KF_OE", sKFOE))
      If Podg = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
      .Parameters.Add(New SqlParameter("@KF_Podg", sKFPodg))
      If Gr = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
      .Parameters.Add(New SqlParameter("@KF_Gr", sKFGr))
      If Kto = "" Then .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Kto", Kto))
      .Parameters.Add(New SqlParameter("@KF_Kto", sKFKto))
      If Brand = "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Brand", Brand))
      .Parameters.Add(New SqlParameter("@KF_Brand", sKFBrand))
      If Lok = "" Then .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Lokacija", Lok))
      .Parameters.Add(New SqlParameter("@KF_Lokacija", sKFLok))
      .Parameters.Add(New SqlParameter("@SoDanok", sSoDanok))
      If sIskluciKup = "" Then .Parameters.Add(New SqlParameter("@IskluciKup", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@IskluciKup", sIskluciKup))
      If TipDokProd = "" Then .Parameters.Add(New SqlParameter("@TipDokProd", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))

    End With
    ' The form receives the fixed title plus the two header lines built from sInfo and mKG.
    frmOptZalOE = New IzvPreglKomerc(ImeRep, ImeSP, Naslov, mNaslov1, sKG)
    frmOptZalOE.Text = Naslov : frmOptZalOE.OutPutNa = EkranPrinter : frmOptZalOE.Orientacija = Orient
    ' The form gets the fully parameterised command here, before OptZalOE and Startuvaj are
    ' called.
    frmOptZalOE.PostTekRep(cmdOptZalOE)                        'ova e bitno !
    frmOptZalOE.OptZalOE(DatOd, DatDo, "")
    frmOptZalOE.Startuvaj()
    ' Show is called only when EkranPrinter is "E" or "G"; for any other value the form is started
    ' but not shown.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then frmOptZalOE.Show()
  End Sub

  '-----------------------------------------------------
  Public Shared Sub RealizGrupArt(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Podred As Podreduvanje, _
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, _
    ByVal Lokacija As String, ByVal KFLok As DaNe, ByVal Brand As String, ByVal ZbBrand As String, ByVal PrikIskl As DaNe, _
    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
    ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal SifTar As String, ByVal DatOd As String, ByVal DatDo As String, ByVal KoiOE As String)

    Dim ImeRep, ImeSP As String
    Dim cmdSamoRealiz As New SqlCommand
    Dim Naslov, Orient, mFisk, mNaslov1, mNaslov2, mIsk, mLok, mKG As String
    Dim frmSamoRealiz As IzvPreglKomerc
    Dim VlPreth, IzlPreth, Saldo, Razlika As Decimal
    ImeRep = "crPrometSoPren" : ImeSP = "sp_Promet_SoPrenosnici" : Naslov = "REALIZACIJA PO ARTIKLI"
    ' mIsk defaults to "N" and mLok to empty. These become the "D"/"N" flags below.
    mFisk = "" : mKG = "" : mLok = "" : mIsk = "N"
    Dim mPodr As String = "S"
    VlPreth = 0 : IzlPreth = 0 : Saldo = 0 : Razlika = 0
    Orient = "L"

    ' The flag is inverted: PrikIskl = Ne sends @Iskluci = "D".
    If PrikIskl = DaNe.Ne Then mIsk = "D"
    If KFLok = DaNe.Da Then mLok = "D"
    ' mPodr is "S" unless sorting by name, which gives "A". It is passed to RazlGrupaciiArt rather
    ' than to the procedure.
    If Podred = Podreduvanje.PoIme Then mPodr = "A"

    ' The argument slots differ from OptZalOrgEd: OrgEd goes first, KoiOE third, and the article
    ' range, Drugo1, Drugo2, ZbBrand and Lokacija fill their own slots. Here four header values
    ' are read back from sInfo.
    DajKoment(OrgEd, "", KoiOE, DatOd, DatDo, ArtOd, ArtDo, "", "", "", Grupa, Podgrupa, "", Brand, Drugo1, Drugo2, "", "", "", "", ZbBrand, "", "", Lokacija, _
        "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
    PolniKoment(Koment)
    mNaslov1 = sInfo(0) : mNaslov2 = sInfo(1) : mFisk = sInfo(2) : mKG = sInfo(3)

    With cmdSamoRealiz
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure : .Parameters.Clear()
      .CommandText = ImeSP

      If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd))

      ' @Sifra_OE and @KoiOE are separate parameters here, each DBNull when its string is empty.
      If KoiOE = "" Then .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))

      If DatOd = "" Then .Parameters.Add(New SqlParameter("@Datum_od", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Datum_od", System.Convert.ToDateTime(DatOd)))
      If DatDo = "" Then .Parameters.Add(New SqlParameter("@Datum_do", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Datum_do", System.Convert.ToDateTime(DatDo)))

      If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Od", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Od", ArtOd))
      If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Do", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Do", ArtDo))
      If Konto = "" Then .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Kto", Konto))
      If Grupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
      If Podgrupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
      If SifTar = "" Then .Parameters.Add(New SqlParameter("@Sifra_Tar", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Tar", SifTar))
      If Lokacija = "" Then .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
      ' @KFLokacija is sent either as "D" or as DBNull; it is never "N".
      If mLok = "D" Then .Parameters.Add(New SqlParameter("@KFLokacija", mLok)) _
      Else .Parameters.Add(New SqlParameter("@KFLokacija", System.DBNull.Value))

      ' Brand and ZbBrand go through Convert.ToInt32, so non-numeric text throws a
      ' FormatException. The Drugo values below go through ObjVoInt instead.
      If Brand = "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Brand", System.Convert.ToInt32(Brand)))
      If ZbBrand = "" Then .Parameters.Add(New SqlParameter("@Sifra_ZBrand", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_ZBrand", System.Convert.ToInt32(ZbBrand)))

      .Parameters.Add(New SqlParameter("@Iskluci", mIsk))

      If Drugo1 = "" Then .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
      If Drugo2 = "" Then .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
      If Drugo3 = "" Then .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
      If Drugo4 = "" Then .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
      If Drugo5 = "" Then .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Drugo5", ObjVoInt(Drugo5)))

      ' When PocnuvaSo is Ne, these three parameters are not added at all, so the procedure's own
      ' defaults for them apply.
      If PocnuvaSo = DaNe.Da Then
        .Parameters.Add(New SqlParameter("@SoPodgrupi", "D"))
        .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
        .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))
      End If

      ' Four Decimal output parameters with scale 4 are added, starting as DBNull, to receive
      ' totals computed by the procedure.
      .Parameters.Add(New SqlParameter("@VlezPreth", SqlDbType.Decimal)) : .Parameters("@VlezPreth").Value = DBNull.Value
      .Parameters("@VlezPreth").Scale = 4 : .Parameters("@VlezPreth").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlParameter("@IzlezPreth", SqlDbType.Decimal)) : .Parameters("@IzlezPreth").Value = DBNull.Value
      .Parameters("@IzlezPreth").Scale = 4 : .Parameters("@IzlezPreth").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlParameter("@SaldoPreth", SqlDbType.Decimal)) : .Parameters("@SaldoPreth").Value = DBNull.Value
      .Parameters("@SaldoPreth").Scale = 4 : .Parameters("@SaldoPreth").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlParameter("@RazlPreth", SqlDbType.Decimal)) : .Parameters("@RazlPreth").Value = DBNull.Value
      .Parameters("@RazlPreth").Scale = 4 : .Parameters("@RazlPreth").Direction = ParameterDirection.Output
      ' ExecuteNonQuery runs the procedure here so the output totals are filled before the form is
      ' built. The command, including these parameters, is then handed to the form.
      .ExecuteNonQuery()

      ' ObjVoDec converts each output value to Decimal. These four totals reach the report only
      ' through RazlGrupaciiArt.
      VlPreth = ObjVoDec(.Parameters("@VlezPreth").Value)
      IzlPreth = ObjVoDec(.Parameters("@IzlezPreth").Value)
      Saldo = ObjVoDec(.Parameters("@SaldoPreth").Value)
      Razlika = ObjVoDec(.Parameters("@RazlPreth").Value)
    End With

    frmSamoRealiz = New IzvPreglKomerc(ImeRep, ImeSP, Naslov, mNaslov1, mNaslov2)
    frmSamoRealiz.Text = Naslov : frmSamoRealiz.OutPutNa = EkranPrinter : frmSamoRealiz.Orientacija = Orient
    frmSamoRealiz.PostTekRep(cmdSamoRealiz)                        'ova e bitno !

    ' The totals, the sort code and sInfo(2) and sInfo(3) are given to the form after PostTekRep
    ' and before Startuvaj, in the same order the other launchers use.
    frmSamoRealiz.RazlGrupaciiArt(VlPreth, IzlPreth, Saldo, Razlika, mPodr, mFisk, mKG)
    frmSamoRealiz.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then frmSamoRealiz.Show()
  End Sub
  '########################################################

  Public Shared Sub MarzaDevKalk(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
  ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podred As PodreduvanjeKomerc, _
  ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal Brand As String, _
  ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
  ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal PrikPodg As DaNe, ByVal PrikStavki As DaNe)
    Dim ImeRep As String = "crMarzaDevKalk", NazSP As String = "sp_Prod_PoDevKalk"
    Dim Naslov As String = "VKALKULIRANA MAR@A PO DEVIZNI KALKULACII"
    Dim mNaslov1, mNaslov2 As String
    Dim cmdSpravka As New SqlCommand
    Dim mPodred As String = "S"
    Dim cena1SoDanok As String
    Dim frmSpravka As IzvPreglKomerc
    mNaslov1 = "" : mNaslov2 = ""
    Dim mKG1 As String = "", mKG2 As String = ""

    Dim mPOk As String = "N"  'prikaz/skrij podgrupi
    Dim mSS As String = "D"    ' so stavki   

    ' TekParam.Cena1SoDanok is turned into trimmed text and passed to MDevKalk, not to the
    ' procedure.
    cena1SoDanok = TekParam.Cena1SoDanok.ToString.Trim

    If Podred = PodreduvanjeKomerc.PoIme Then mPodred = "A"
    If PrikPodg = DaNe.Da Then mPOk = "D"
    If PrikStavki = DaNe.Ne Then mSS = "N"

    ' SifOrgEd and KoiOrgEd fill the first two slots here, while the third slot stays empty.
    ' sInfo(2) and sInfo(3) become mKG1 and mKG2.
    DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, "", "", "", Grupa, Podgr, "", Brand, Pod1, Pod2, "", "", "", "", "", "", "", Lokac, _
        "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
    PolniKoment(Koment)
    mNaslov1 = sInfo(0) : mNaslov2 = sInfo(1) : mKG1 = sInfo(2) : mKG2 = sInfo(3)

    With cmdSpravka
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .Parameters.Clear()
      .CommandText = NazSP

      ' The unit code is tested numerically with TxtVoInt rather than against "". An empty string
      ' or "0" sends DBNull, and any other value is sent as Int16 through TxtVoInt16.
      If TxtVoInt(SifOrgEd) = 0 Then .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
      If KoiOrgEd = "" Then .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))

      ' The Pod1–Pod5 values are converted with TxtVoInt16, unlike the ObjVoInt conversion
      ' RealizGrupArt uses for its Drugo values.
      If Pod1 = "" Then .Parameters.Add(New SqlParameter("@Pod1", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Pod1", TxtVoInt16(Pod1)))
      If Pod2 = "" Then .Parameters.Add(New SqlParameter("@Pod2", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Pod2", TxtVoInt16(Pod2)))
      If Pod3 = "" Then .Parameters.Add(New SqlParameter("@Pod3", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Pod3", TxtVoInt16(Pod3)))
      If Pod4 = "" Then .Parameters.Add(New SqlParameter("@Pod4", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Pod4", TxtVoInt16(Pod4)))
      If Pod5 = "" Then .Parameters.Add(New SqlParameter("@Pod5", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Pod5", TxtVoInt16(Pod5)))

      If DatOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Od", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatOd)))
      If DatDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Do", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDo)))

      If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
      If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))

      ' mPodred is always "S" or "A" at this point, so @Podred always gets a value and the DBNull
      ' branch is not reached.
      If mPodred = "" Then .Parameters.Add(New SqlParameter("@Podred", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Podred", mPodred))
      If Grupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
      If Podgr = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
      If Lokac = "" Then .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
      ' Brand is sent as Int16 here, whereas RealizGrupArt sends it as Int32.
      If Brand = "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value)) _
      Else .Parameters.Add(New SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))

      ' Only @PocnuvaSo is conditional here, with no @SoPodgrupi. @KolkuMesta is always sent,
      ' converted through ObjVoInt.
      If PocnuvaSo = DaNe.Da Then .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))

      .Parameters.Add(New SqlParameter("@KolkuMesta", ObjVoInt(KolkuMesta)))
    End With

    ' No Orientacija is set on this form, unlike the other two launchers, so the form's own
    ' default applies.
    frmSpravka = New IzvPreglKomerc(ImeRep, NazSP, Naslov, mNaslov1, mNaslov2)
    frmSpravka.Text = Naslov
    frmSpravka.OutPutNa = EkranPrinter
    frmSpravka.PostTekRep(cmdSpravka)                        'ova e bitno !

    ' The header lines, sort code, display flags and price setting all go to MDevKalk after
    ' PostTekRep and before Startuvaj.
    frmSpravka.MDevKalk(mKG1, mKG2, mPodred, mPOk, cena1SoDanok, mSS)
    frmSpravka.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then frmSpravka.Show()
  End Sub

#End Region

#Region " Regionalni Prodazbi "

#End Region

End Class
