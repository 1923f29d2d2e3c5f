' Builds and launches two report forms, a purchase analysis by month (AnalNab) and a monthly
' report with average margin (MPPMarza), and both follow the same path. Each routine keeps a
' single filter code (no comma after the first character) for DajKoment and writes comma lists
' into two criteria strings. It then calls DajKoment and PolniKoment and reads the two header
' texts from sInfo. Next it reuses the filter locals as D/N flags and fills a stored-procedure
' SqlCommand on the shared cn connection, sending empty strings as DBNull. Finally it hands the
' command to a new IzvPreglKomerc, configures it, starts it with Startuvaj and shows it only for
' output E or G.
Partial Public Class IzvKomerc
  'analiza na nabavka po artikal
  '(prometot vo nabavna pocetna i krajna vrednost)
  ''' <summary>
  ''' Purchase analysis by month. Takes single or comma-separated filter codes, each with a DaNe
  ''' flag marking it as excluded, then builds header texts and runs sp_ProdPoMesSoNarac.
  ''' </summary>
  Public Shared Sub AnalNab(ByVal EkranPrinter As String, _
                            ByVal KoiOE As String, ByVal KFOE As DaNe, _
                            ByVal KoiOEZal As String, _
                            ByVal DatOd As String, ByVal DatDo As String, _
                            ByVal Podg As String, ByVal KFPodg As DaNe, _
                            ByVal Gr As String, ByVal KFGr As DaNe, _
                            ByVal Kto As String, ByVal KFKto As DaNe, _
                            ByVal Brand As String, ByVal KFBrand As DaNe, _
                            ByVal Lok As String, ByVal KFLok As DaNe, _
                            ByVal Danok As DaNe, ByVal RazbijSostav As DaNe, _
                            ByVal TipDokProd As String, _
                            ByVal ArtOd As String, ByVal ArtDo As String, _
                            ByVal KupOd As String, _
                            ByVal Obj As String, _
                            ByVal KoiNaracki As Sostojba)


    ' koj, KoiGr, KoiPodg, KoiBrand and KtoOd first hold single codes for DajKoment and are later
    ' overwritten with D/N flags; Str1 and Str2 collect the multi-code criteria lines and start as
    ' Nothing, which VB concatenation treats as an empty string.
    Dim koj, KoiZal, KoiPodg, KoiGr, KoiBrand, StrKrit, StrKit2, Str1, Str2 As String
    Dim RezonKF As String
    Dim KtoOd As String
    Dim sqlkom As New SqlClient.SqlCommand
    Dim pecat As IzvPreglKomerc
    Dim TekstIzv, NazivIzv, Naslov, LaniIstiot As String
    Dim God, OdMesec, DoMesec, OdRok, DoRok As Integer

    Dim lGodCnt, lMesCnt As String
    Dim lRazState, lSoDanok, lNaracki As String

    Dim iKVCnt, iKvLani As Integer
    Dim iPrMesS, iPrMesSR, iPrMesM, iPrMesMR As Integer
    Dim lBrKvBezR As Integer
    Dim iDenBrojka, iDenBrojkaR As Integer

    ' lMesCnt becomes the stored procedure's CommandText, and both names go to the IzvPreglKomerc
    ' constructor.
    lGodCnt = "crAnalNabPoMes"
    lMesCnt = "sp_ProdPoMesSoNarac"

    Naslov = "ANALIZA NA NABAVKA"
    ' LaniIstiot is used only as the page orientation given to the form.
    LaniIstiot = "L"
    TekstIzv = ""
    NazivIzv = ""
    StrKrit = ""
    StrKit2 = ""
    ' lNaracki stays S unless KoiNaracki is Pozitivni (P) or Negativni (N).
    lNaracki = "S"

    ' IndexOf returns -1 when there is no comma and 0 when the comma is first, so both count as
    ' one code. For "01,05" the index is 2, and the list goes into Str1 as "Org.ed. - promet:
    ' 01,05". No BEZ prefix is added for org units, even when KFOE is Da.
    If Trim(KoiOE) <> "" Then
      If KoiOE.IndexOf(",") < 1 Then
        koj = KoiOE
      Else
        Str1 = "Org.ed. - promet: " & KoiOE & Chr(13) & Chr(10)
      End If
    End If
    If Trim(KoiOEZal) <> "" Then
      Str1 = Str1 & "Org.ed. - zaliha: " & KoiOEZal & Chr(13) & Chr(10)
    End If

    If Trim(Gr) <> "" Then
      If Gr.IndexOf(",") < 1 Then
        KoiGr = Gr
      Else
        ' The BEZ prefix is written only for comma lists; a single excluded code reaches the
        ' header only through DajKoment.
        If KFGr = DaNe.Da Then Str1 = Str1 & "BEZ "
        Str1 = Str1 & "Grupi " & Gr & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Podg) <> "" Then
      If Podg.IndexOf(",") < 1 Then
        KoiPodg = Podg
      Else
        If KFPodg = DaNe.Da Then Str1 = Str1 & "BEZ "
        Str1 = Str1 & "Podgrupi " & Podg & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Brand) <> "" Then
      If Brand.IndexOf(",") < 1 Then
        KoiBrand = Brand
      Else
        If KFBrand = DaNe.Da Then Str2 = Str2 & "BEZ "
        Str2 = Str2 & "Brendovi " & Brand & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Kto) <> "" Then
      If Kto.IndexOf(",") < 1 Then
        KtoOd = Kto
      Else
        If KFKto = DaNe.Da Then Str2 = Str2 & "BEZ "
        Str2 = Str2 & "Konto " & Kto & Chr(13) & Chr(10)
      End If
    End If

    ' Str2 always ends with SO DDV or BEZ DDV, so the StrKrit passed to the form is never empty.
    If Danok = DaNe.Da Then
      Str2 = Str2 & "SO DDV"
    Else
      Str2 = Str2 & "BEZ DDV"
    End If

    'Voved vo komentar
    DajKoment(koj, KoiZal, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KtoOd, "", KoiGr, KoiPodg, "", KoiBrand, "", "", "", "", "", "", "", "", Obj, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")

    ' The code reads sInfo only after DajKoment and PolniKoment have both run, so those reads must
    ' stay below these calls.
    PolniKoment(Koment)

    TekstIzv = sInfo(0)
    NazivIzv = sInfo(1)
    ' The pairing is crossed: StrKrit gets Str2 (brands, konto, DDV) and StrKit2 gets Str1 (org
    ' units, groups, subgroups).
    StrKrit = Str2
    StrKit2 = Str1

    ' DajKoment has already consumed the code values, so these locals can now be reused as D/N
    ' flags for the procedure parameters. Moving this block above DajKoment would send N in place
    ' of the codes.
    RezonKF = "N"
    KoiPodg = "N"
    KoiGr = "N"
    KtoOd = "N"
    KoiBrand = "N"
    KoiZal = "N"
    lSoDanok = "N"
    lRazState = "N"

    God = 0

    ' The year, month and day values below are replaced from DatOd and DatDo before they are used.
    OdRok = 2003
    DoRok = 2003
    DoMesec = 1
    OdMesec = 1

    iPrMesS = 1
    iPrMesSR = 1
    iPrMesM = 1
    iPrMesMR = 1
    lBrKvBezR = 1

    iDenBrojka = 1
    iDenBrojkaR = 1

    ' iKVCnt is recomputed from the end date; iKvLani keeps 31.
    iKVCnt = 31
    iKvLani = 31


    Dim l_Sporedba As Double
    l_Sporedba = 0

    If KFOE = DaNe.Da Then RezonKF = "D"
    If KFPodg = DaNe.Da Then KoiPodg = "D"
    If KFGr = DaNe.Da Then KoiGr = "D"
    If KFKto = DaNe.Da Then KtoOd = "D"
    If KFBrand = DaNe.Da Then KoiBrand = "D"
    If KFLok = DaNe.Da Then KoiZal = "D"
    If Danok = DaNe.Da Then lSoDanok = "D"
    If RazbijSostav = DaNe.Da Then lRazState = "D"

    ' OdRok takes the year of DatDo, and DoRok takes the year of DatOd. An empty or unparsable
    ' date string makes Convert.ToDateTime throw here, before any command is built.
    OdRok = Convert.ToDateTime(DatDo).Year
    DoRok = Convert.ToDateTime(DatOd).Year
    DoMesec = Convert.ToDateTime(DatDo).Month
    OdMesec = Convert.ToDateTime(DatOd).Month

    iDenBrojka = Convert.ToDateTime(DatDo).Day
    iDenBrojkaR = Convert.ToDateTime(DatOd).Day

    ' The four previous months and a fifth value are derived from the end month, wrapping past
    ' January to 12. For month 4 this gives 3,2,1,12 and lBrKvBezR 11. For month 1 it gives
    ' 12,11,10,9 and 8. For month 5 it gives 4,3,2,1 and 12. For month 8 the Else branch gives
    ' 7,6,5,4 and 3.
    If DoMesec = 5 Then
      iPrMesS = DoMesec - 1
      iPrMesSR = DoMesec - 2
      iPrMesM = DoMesec - 3
      iPrMesMR = DoMesec - 4
      lBrKvBezR = 12
    ElseIf DoMesec = 4 Then
      iPrMesS = DoMesec - 1
      iPrMesSR = DoMesec - 2
      iPrMesM = DoMesec - 3
      iPrMesMR = 12
      lBrKvBezR = iPrMesMR - 1
    ElseIf DoMesec = 3 Then
      iPrMesS = DoMesec - 1
      iPrMesSR = DoMesec - 2
      iPrMesM = 12
      iPrMesMR = iPrMesM - 1
      lBrKvBezR = iPrMesMR - 1
    ElseIf DoMesec = 2 Then
      iPrMesS = DoMesec - 1
      iPrMesSR = 12
      iPrMesM = iPrMesSR - 1
      iPrMesMR = iPrMesM - 1
      lBrKvBezR = iPrMesMR - 1
    ElseIf DoMesec = 1 Then
      iPrMesS = 12
      iPrMesSR = iPrMesS - 1
      iPrMesM = iPrMesSR - 1
      iPrMesMR = iPrMesM - 1
      lBrKvBezR = iPrMesMR - 1

    Else
      iPrMesS = DoMesec - 1
      iPrMesSR = DoMesec - 2
      iPrMesM = DoMesec - 3
      iPrMesMR = DoMesec - 4
      lBrKvBezR = DoMesec - 5

    End If


    ' DateDiff by month counts calendar-month boundaries, so 31 Jan to 1 Feb gives 1 and 1 Jan to
    ' 31 Jan gives 0.
    God = Konv.ObjVoInt(DateDiff(DateInterval.Month, Convert.ToDateTime(DatOd), _
                   Convert.ToDateTime(DatDo)))
    ' This is the day count of DatDo's month in DatDo's year, because OdRok holds DatDo's year;
    ' February 2024 gives 29.
    iKVCnt = Date.DaysInMonth(OdRok, DoMesec)


    l_Sporedba = 6

    If KoiNaracki = Sostojba.Pozitivni Then
      lNaracki = "P"
    ElseIf KoiNaracki = Sostojba.Negativni Then
      lNaracki = "N"
    End If

    ' A fresh command is used, so Clear only guards the parameter order that the procedure
    ' receives; the timeout comes from TekOpc.TimeOutGolem.
    With sqlkom
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .CommandText = lMesCnt
      .Parameters.Clear()

      .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
      .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))

      ' In VB, Nothing = "" is True, so a Nothing argument also becomes DBNull. A string of spaces
      ' is not trimmed here and is sent as it is, even though the header checks used Trim.
      If KoiOE = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", KoiOE))
      End If
      ' The D/N flag goes beside each code parameter, so an exclude flag reaches the procedure
      ' even when the code itself is DBNull.
      .Parameters.Add(New SqlClient.SqlParameter("@KF_OE", RezonKF))


      ' The stock org unit has no flag of its own; @KF_Lokacija below carries the KFLok flag held
      ' in KoiZal.
      If KoiOEZal = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEZal", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEZal", KoiOEZal))
      End If

      If Podg = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Podg", KoiPodg))

      If Gr = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Gr", KoiGr))

      If Kto = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Kto", KtoOd))

      If Brand = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Brand))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Brand", KoiBrand))

      If Lok = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", KoiZal))

      .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", lSoDanok))
      .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", lRazState))

      If TipDokProd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
      End If

      If ArtOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
      End If
      If ArtDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
      End If

      If KupOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", KupOd))
      End If

      If Obj = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Obj))
      End If

    End With
    ' The form gets the procedure name, the title and the two header texts from sInfo, while the
    ' criteria strings are passed later through AnalNab.
    pecat = New IzvPreglKomerc(lGodCnt, lMesCnt, Naslov, TekstIzv, NazivIzv)
    pecat.Text = Naslov
    pecat.OutPutNa = EkranPrinter
    pecat.Orientacija = LaniIstiot

    ' The command must be handed over before the call that passes the month values and before
    ' Startuvaj runs the report.
    pecat.PostTekRep(sqlkom)

    ' The fixed comparison value 6, the end month, the four derived months, lBrKvBezR, both
    ' criteria strings and the order flag go to the form in this order.
    pecat.AnalNab(l_Sporedba, DoMesec, iPrMesS, iPrMesSR, iPrMesM, iPrMesMR, lBrKvBezR, StrKrit, StrKit2, lNaracki)


    pecat.Startuvaj()

    ' Or evaluates both sides in VB, which does no harm here; any other output code runs Startuvaj
    ' without showing the form.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      pecat.Show()
    End If

  End Sub

  Public Shared Sub MPPMarza(ByVal EkranPrinter As String, _
                            ByVal KoiOE As String, ByVal KFOE As DaNe, _
                            ByVal DatOd As String, _
                            ByVal DatDo As String, _
                            ByVal Podg As String, ByVal KFPodg As DaNe, _
                            ByVal Gr As String, ByVal KFGr As DaNe, _
                            ByVal Kto As String, ByVal KFKto As DaNe, _
                            ByVal Brand As String, ByVal KFBrand As DaNe, _
                            ByVal Lok As String, ByVal KFLok As DaNe, _
                            ByVal Danok As DaNe, ByVal RazbijSostav As DaNe, _
                            ByVal TipDokProd As String, _
                            ByVal ArtOd As String, ByVal ArtDo As String, _
                            ByVal KupOd As String, _
                            ByVal Obj As String, _
                            ByVal ZalPal As DaNe, _
                            ByVal SamoPodg As DaNe, _
                            ByVal MarzaPoNabavna As DaNe)

    Dim koj, KoiZal, KoiPodg, KoiGr, KoiBrand, StrKrit, StrKit2, Str1, Str2 As String
    Dim KtoOd As String
    Dim sqlkom As New SqlClient.SqlCommand
    Dim pecat As IzvPreglKomerc
    Dim TekstIzv, NazivIzv, Naslov As String
    Dim StrKitv3, StrKrt3 As String
    Dim lGodCnt, lMesCnt As String
    Dim Orient As String

    Dim RonKF As String
    Dim P3456 As String
    Dim MProdaj As String
    Dim PrProsMar As String
    Dim lRazState As String

    lGodCnt = "crPMPMarza"
    lMesCnt = "sp_ProdPoMesSoMarza1"
    Naslov = "MESE^NA PRODA@BA SO PROSE^NA MAR@A"
    ' PageOrientation = L

    Orient = "L"
    ' MProdaj becomes D only when SamoPodg is Da and is handed to the form through MProdProsM.
    MProdaj = "N"
    If SamoPodg = DaNe.Da Then
      MProdaj = "D"
    End If
    TekstIzv = ""
    NazivIzv = ""
    ' The margin basis defaults to D with the nabavna text, and only DaNe.Ne switches it to N with
    ' the proda`na text, so any other DaNe value keeps D.
    PrProsMar = "D"
    StrKrt3 = ""
    StrKitv3 = "% na mar`a po nabavna vrednost"
    StrKrit = ""
    StrKit2 = ""
    If MarzaPoNabavna = DaNe.Ne Then
      PrProsMar = "N"
      StrKitv3 = "% na mar`a po proda`na vrednost"
    End If
    ' As in AnalNab, a value whose first comma is not past index 0 is kept as one code for
    ' DajKoment; a list goes into Str1 or Str2, and org units get no BEZ prefix.
    If Trim(KoiOE) <> "" Then
      If KoiOE.IndexOf(",") < 1 Then
        koj = KoiOE
      Else
        Str1 = "Org.ed. - promet: " & KoiOE & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Gr) <> "" Then
      If Gr.IndexOf(",") < 1 Then
        KoiGr = Gr
      Else
        If KFGr = DaNe.Da Then Str1 = Str1 & "BEZ "
        Str1 = Str1 & "Grupi " & Gr & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Podg) <> "" Then
      If Podg.IndexOf(",") < 1 Then
        KoiPodg = Podg
      Else
        If KFPodg = DaNe.Da Then Str1 = Str1 & "BEZ "
        Str1 = Str1 & "Podgrupi " & Podg & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Brand) <> "" Then
      If Brand.IndexOf(",") < 1 Then
        KoiBrand = Brand
      Else
        If KFBrand = DaNe.Da Then Str2 = Str2 & "BEZ "
        Str2 = Str2 & "Brendovi " & Brand & Chr(13) & Chr(10)
      End If
    End If

    If Trim(Kto) <> "" Then
      If Kto.IndexOf(",") < 1 Then
        KtoOd = Kto
      Else
        If KFKto = DaNe.Da Then Str2 = Str2 & "BEZ "
        Str2 = Str2 & "Konto " & Kto & Chr(13) & Chr(10)
      End If
    End If

    If Danok = DaNe.Da Then
      Str2 = Str2 & "SO DDV"
    Else
      Str2 = Str2 & "BEZ DDV"
    End If


    ' KoiZal is passed here before it is assigned, so it goes in as Nothing. The header texts are
    ' again read from sInfo only after PolniKoment.
    DajKoment(koj, KoiZal, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KtoOd, "", KoiGr, KoiPodg, "", KoiBrand, "", "", "", "", "", "", "", "", Obj, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")

    PolniKoment(Koment)

    TekstIzv = sInfo(0)
    NazivIzv = sInfo(1)
    StrKrit = Str2
    StrKit2 = Str1

    ' These locals are reused as D/N flags after DajKoment has consumed their code values; P3456
    ' carries the Danok flag and is sent as @SoDanok.
    RonKF = "N"
    KoiPodg = "N"
    KoiGr = "N"
    KtoOd = "N"
    KoiBrand = "N"
    KoiZal = "N"
    P3456 = "N"
    lRazState = "N"
    If KFOE = DaNe.Da Then RonKF = "D"
    If KFPodg = DaNe.Da Then KoiPodg = "D"
    If KFGr = DaNe.Da Then KoiGr = "D"
    If KFKto = DaNe.Da Then KtoOd = "D"
    If KFBrand = DaNe.Da Then KoiBrand = "D"
    If KFLok = DaNe.Da Then KoiZal = "D"
    If Danok = DaNe.Da Then P3456 = "D"
    If RazbijSostav = DaNe.Da Then lRazState = "D"

    With sqlkom
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .CommandText = lMesCnt
      .Parameters.Clear()

      ' Unlike AnalNab, an empty or Nothing date is sent as DBNull rather than converted, so an
      ' empty date does not throw here.
      If DatOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
      End If

      If DatDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))
      End If


      If KoiOE = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", KoiOE))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_OE", RonKF))

      If Podg = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Podg", KoiPodg))

      If Gr = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Gr", KoiGr))

      If Kto = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Kto", KtoOd))

      If Brand = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Brand))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Brand", KoiBrand))

      If Lok = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
      End If
      .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", KoiZal))

      .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", P3456))
      .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", lRazState))
      ' PrProsMar tells the procedure which margin basis to use, and it matches the StrKitv3 text
      ' that the form prints.
      .Parameters.Add(New SqlClient.SqlParameter("@MarzaPoNabavna", PrProsMar))

      If TipDokProd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
      End If

      If ArtOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
      End If
      If ArtDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
      End If

      If KupOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", KupOd))
      End If

      If Obj = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Obj))
      End If

    End With
    ' The form gets the procedure name, the title and the sInfo header texts, and the page
    ' orientation is set to L.
    pecat = New IzvPreglKomerc(lGodCnt, lMesCnt, Naslov, TekstIzv, NazivIzv)
    pecat.Text = Naslov
    pecat.OutPutNa = EkranPrinter
    pecat.Orientacija = Orient


    ' The command is handed over before the header texts and the MProdaj flag are set and before
    ' Startuvaj runs.
    pecat.PostTekRep(sqlkom)
    ' The two criteria texts are passed first, followed by the margin-basis header texts.
    pecat.Opis3456(StrKrit, StrKit2, StrKitv3, StrKrt3)
    ' MProdaj is D only when SamoPodg was Da.
    pecat.MProdProsM(MProdaj)

    pecat.Startuvaj()

    ' Only output codes E and G show the form; other codes just run Startuvaj.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      pecat.Show()
    End If

  End Sub

End Class
