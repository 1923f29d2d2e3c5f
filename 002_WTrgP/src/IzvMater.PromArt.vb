' Builds and launches two material-movement reports. PromArt turns many filter and display options
' into single-letter flags, a header text and a report layout name. It fills a stored-procedure
' command with those filters, with empty strings sent as DBNull, and hands it to an IzvPreglMater
' report object. It can then attach a supplier-balance subreport and read balances through output
' parameters, and finally passes the flags to the report and starts it. ZalPocKraj follows the
' same sequence with a smaller filter set; both use the shared connection cn, pass the command
' with PostTekRep before calling Startuvaj, and show a window only for the "E" and "G" output
' targets.
Imports System.Data.SqlClient
Imports WTrgP.modPrv
Imports WTrgP.Konv

Partial Public Class IzvMater

''' <summary>
''' DaNe arguments are converted to "D"/"N" strings before they reach the procedure or the report.
''' At least one of SifOrgEd or GOrgEd must be non-empty, otherwise a message is shown and nothing
''' runs. Non-empty date strings must be parseable by Convert.ToDateTime, and a non-empty SifOrgEd
''' must fit Convert.ToInt16.
''' </summary>
Public Shared Sub PromArt(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Podred As Podreduvanje, _
 ByVal Danok As DaNe, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komintent As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Vredn As DaNe, ByVal GOrgEd As String, ByVal SoStavki As DaNe, _
 ByVal SoPodzbirovi As DaNe, ByVal SoNabCeni As DaNe, ByVal KakovRep As KakovReport, ByVal SamoDecPromet As DaNe, ByVal PrikCena As DaNe, ByVal PrikKontrSer As DaNe, ByVal KontrSer As String, ByVal SoRazlCeni As DaNe, _
 ByVal PrikVoIzv As String, ByVal PrikGrPodg As DaNe, ByVal PrikAltKolic As DaNe, ByVal EdnoZal As Integer, ByVal Brend As String, ByVal TipDok As String, ByVal wKojaCena As KojaCena, ByVal AktNeakt As String, ByVal KoiArtProm As String, ByVal SifDiv As String, ByVal VklStPren As DaNe)

    ' ProcCur carries the main report query; ProcCur2 is reused in turn, first for the subreport
    ' query and then for the balance query.
    Dim ProcCur As New SqlCommand
    Dim ProcCur2 As New SqlCommand
    Dim Kolic As IzvPreglMater
    Dim ZglInt As String
    ' Default procedure and layout; the procedure changes to the "_nab" variant only when values
    ' are shown with purchase prices.
    Dim ImeProc As String = "sp_stavr_prom_art_n"
    Dim ImeIzv As String = "PROMET NA ARTIKLI ZA PERIOD"
    ' Each g-prefixed flag starts at a default that later options may switch; gTipIzv becomes "I"
    ' when sorting by name.
    Dim gTipIzv As String = "S"
    Dim gSoDDV As String = "D", gImeRpt As String = "crPromArt"
    Dim gOrient As String = "L", gDanocen As String = "N"
    Dim gPodzbirovi As String = "N"
    Dim gSamoDecPromet As String = "N", gPrikCena As String = "N"
    Dim gPrikRazlCeni As String
    Dim gPrikKonto As String = "N"
    Dim gPrikGrPodg As String = "N"
    Dim gKto As String, gKonto As String
    Dim gImeKlas As String, gImeNat As String = "", gImeKlas2 As String = ""
    ' "M" remains when no specific price kind is chosen, because the final Else branches below
    ' leave gKojaCena unchanged.
    Dim gKojaCena As String = "M"
    Dim ImeTab As String, gSaldoDobPred As String

    gKonto = TekParam.KontoVoKata.Trim

    ' ImeTab and ImeTab2 act as "D"/"N" switches for the two balance sections; both are forced to
    ' "N" further down when no Komintent is given.
    ImeTab = TekParam.ZemiStr("SaldoDobVoPromArt")
    gSaldoDobPred = TekParam.ZemiStr("KontaDobVoPromArt")

    gKto = "N"
    Dim ImeTab2 As String, gSaldo2DobPred As String
    ImeTab2 = TekParam.ZemiStr("Saldo2VoPromArt")
    gSaldo2DobPred = TekParam.ZemiStr("Konta2VoPromArt").Trim

    Dim Saldo As Decimal = 0D
    Dim SaldoDosp As Decimal = 0D
    Dim gPrenStornoVlez As String
    Dim gVkDolzi As Decimal = Decimal.Zero
    ' VklStPren = Ne gives "N"; any other value gives "D".
    gPrenStornoVlez = Konv.ObjVoStr(IIf(VklStPren = DaNe.Ne, "N", "D"))

    If SifOrgEd = "" AndAlso GOrgEd = "" Then
        Msg.Por("VnOrgEdGOrgEd") : Return
    End If

    ' Layout selection happens only when values are shown: with PrikNabCIzl = "D" and SoNabCeni =
    ' Da, the purchase-price procedure and layouts are used; otherwise the layout depends on
    ' KakovRep and the price kind on wKojaCena.
    If Vredn = DaNe.Da Then
        If TekParam.PrikNabCIzl = "D" Then
            If SoNabCeni = DaNe.Da Then
                ImeProc = "sp_stavr_prom_art_n_nab"
                If KakovRep = KakovReport.Standarden Then
                    gImeRpt = "crPromArtNabCeniSt"
                Else
                    gImeRpt = "crPromArtNabCeni"
                End If
                gImeKlas = "NABAVNA CENA" & vbCrLf
            Else
                If KakovRep = KakovReport.Standarden Then
                    gImeRpt = "crPromArtSt"
                Else
                    gImeRpt = "crPromArt"
                End If
                ' KojaCena mapping: NabCena gives "N", NNabCena gives "P", Osnovna gives "D"; any
                ' other value keeps "M" and only sets the heading text.
                If wKojaCena = KojaCena.NabCena Then
                    gKojaCena = "N"
                    gImeKlas = "POSLEDNA NABAVNA CENA" & vbCrLf
                ElseIf wKojaCena = KojaCena.NNabCena Then
                    gKojaCena = "P"
                    gImeKlas = "PROSE^NA NABAVNA CENA" & vbCrLf
                ElseIf wKojaCena = KojaCena.Osnovna Then
                    gKojaCena = "D"
                    gImeKlas = "NABAVNA NA VLEZ, PRODA@NA NA IZLEZ" & vbCrLf
                Else
                    gImeKlas = "PRODA@NA CENA" & vbCrLf
                End If

            End If
        Else
            ' Same choice as the inner Else above, used when PrikNabCIzl is not "D"; SoNabCeni has
            ' no effect on the layout in this branch.
            If KakovRep = KakovReport.Standarden Then
                gImeRpt = "crPromArtSt"
            Else
                gImeRpt = "crPromArt"
            End If
            If wKojaCena = KojaCena.NabCena Then
                gKojaCena = "N"
                gImeKlas = "POSLEDNA NABAVNA CENA" & vbCrLf
            ElseIf wKojaCena = KojaCena.NNabCena Then
                gKojaCena = "P"
                gImeKlas = "PROSE^NA NABAVNA CENA" & vbCrLf
            ElseIf wKojaCena = KojaCena.Osnovna Then
                gKojaCena = "D"
                gImeKlas = "NABAVNA NA VLEZ, PRODA@NA NA IZLEZ" & vbCrLf
            Else
                gImeKlas = "PRODA@NA CENA" & vbCrLf
            End If

        End If
    Else
        ' Quantity-only layout; orientation switches to portrait unless alternate quantities are
        ' shown.
        gImeRpt = "crPromArtKol"
        If PrikAltKolic = DaNe.Ne Then gOrient = "P"
    End If
    If PrikKontrSer = DaNe.Da Then gPrikKonto = "D"
    If Podred = Podreduvanje.PoIme Then gTipIzv = "I"


    If SoRazlCeni = DaNe.Ne Then
        gPrikRazlCeni = "N"
    Else
        gPrikRazlCeni = "D"
    End If

    ' Only Da and Ne change the heading; Ne also sets gSoDDV to "N". Any other value leaves gSoDDV
    ' at "D" and adds no tax line.
    If Danok = DaNe.Da Then
        gImeKlas = gImeKlas & UCase(resOpisi.GetStrRob("p-sodanok")) & vbCrLf
    ElseIf Danok = DaNe.Ne Then
        gSoDDV = "N"
        gImeKlas = gImeKlas & UCase(resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
    End If

    ' With items, gDanocen becomes "D" and gKto becomes an empty string instead of "N"; gKto is
    ' the value later given to Startuvaj.
    If SoStavki = DaNe.Da Then
        gDanocen = "D"
        gKto = ""
    End If
    If SoPodzbirovi = DaNe.Da Then gPodzbirovi = "D"


    If SamoDecPromet = DaNe.Da Then
        gSamoDecPromet = "D"
    End If

    If PrikCena = DaNe.Da Then
        gPrikCena = "D"
    End If

    If PrikGrPodg = DaNe.Da Then
        gPrikGrPodg = "D"
    End If

    ' Both balance sections need a customer, so without Komintent they are disabled whatever the
    ' parameters say.
    If Komintent = "" Then
        ImeTab = "N"
        ImeTab2 = "N"
    End If

    Dim KomponentaOE As BazaOrgEd
    Dim KomponentaKomint As BazaKomint
    Dim KomponentaGrupi As BazaGrupi
    Dim KomponentaPodgrupi As BazaPodgrupi
    Dim KomponentaBrand As BazaBrand
    Dim KomponentaDiv As BazaDivizii
    Dim Greski As Greski

    ' Header texts are split across four strings: ZglInt gets org unit, dates, article range and
    ' customer; gImeKlas gets group and subgroup; gImeNat the brand; gImeKlas2 document types,
    ' active filter, division and the storno note. Each lookup adds text only when Podigni returns
    ' True, so an unknown code is left out of the header but is still sent as a filter.
    If SifOrgEd <> "" Then
        KomponentaOE = New BazaOrgEd
        If KomponentaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greski) = True Then
            ZglInt &= SifOrgEd & " " & KomponentaOE.ImeOE & vbCrLf
        End If
    End If
    If DatDokOd <> "" Then
        ZglInt &= "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
    End If
    If DatNalOd <> "" Then
        ZglInt &= "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
    End If
    If ArtikalOd <> "" Or ArtikalDo <> "" Then
        ZglInt &= "od " & ArtikalOd & " do " & ArtikalDo & vbCrLf
    End If
    If Komintent <> "" Then
        KomponentaKomint = New BazaKomint
        If KomponentaKomint.Podigni(Komintent, PodigniOpcii.Postoecki, Greski) = True Then
            ' Unlike the other header lines, the customer line gets no trailing vbCrLf.
            ZglInt &= Komintent & " " & KomponentaKomint.ImeKup.Trim
        End If
    End If
    If Grupa <> "" Then
        KomponentaGrupi = New BazaGrupi
        If KomponentaGrupi.Podigni(Grupa, PodigniOpcii.Postoecki, Greski) = True Then
            gImeKlas &= Grupa & " " & KomponentaGrupi.ImeGrupa & vbCrLf
        End If
    End If
    If Podgrupa <> "" Then
        KomponentaPodgrupi = New BazaPodgrupi
        If KomponentaPodgrupi.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greski) = True Then
            gImeKlas &= Podgrupa & " " & KomponentaPodgrupi.ImePodGr & vbCrLf
        End If
    End If
    If Brend <> "" Then
        KomponentaBrand = New BazaBrand
        If KomponentaBrand.Podigni(Brend, PodigniOpcii.Postoecki, Greski) = True Then
            gImeNat = Brend & " " & KomponentaBrand.ImeBrend
        End If
    End If
    If TipDok <> "" Then
        gImeKlas2 = "Tipovi na dok.: " & TipDok
    End If
    ' Only "D" and "N" add a line; an empty AktNeakt is later sent to the procedure as DBNull.
    If AktNeakt = "D" Then
        gImeKlas2 &= vbCrLf & "Samo aktivni artikli"
    ElseIf AktNeakt = "N" Then
        gImeKlas2 &= vbCrLf & "Samo neaktivni artikli"
    End If
    If SifDiv <> "" Then
        KomponentaDiv = New BazaDivizii
        If KomponentaDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, Greski) = True Then
            gImeKlas2 &= vbCrLf & SifDiv & " " & KomponentaDiv.Ime
        End If
    End If

    If VklStPren = DaNe.Da Then
        gImeKlas2 &= vbCrLf & "vklu~eni storno prenosnici"
    End If


    'parametri za dataset
    With ProcCur
        ' The main query uses TimeOutOgromen; the balance queries below use TimeOutGolem.
        .Connection = cn
        .CommandTimeout = TekOpc.TimeOutOgromen
        .CommandType = CommandType.StoredProcedure
        .CommandText = ImeProc
        ' Every optional filter follows the same pattern: an empty string becomes DBNull.Value,
        ' otherwise the value is sent, converted to Int16, DateTime or Integer where noted.
        ' Convert.ToInt16 throws on non-numeric or out-of-range text such as "40000".
        If SifOrgEd = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
        End If
        If GOrgEd = "" Then
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@KoiOE", GOrgEd))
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
        If DatNalOd = "" Then
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
        End If
        If DatNalDo = "" Then
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
        End If
        If DatDokOd = "" Then
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
        End If
        If DatDokDo = "" Then
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
        End If
        If gSoDDV = "" Then
            .Parameters.Add(New SqlParameter("@SoDDV", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@SoDDV", gSoDDV))
        End If
        If Komintent = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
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
        ' These two flags are always sent as "D" or "N", never as DBNull.
        .Parameters.Add(New SqlParameter("@PrikKontrSer", gPrikKonto))
        .Parameters.Add(New SqlParameter("@SoRazlCeni", gPrikRazlCeni))
        If KontrSer = "" Then
            .Parameters.Add(New SqlParameter("@KontrSer", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@KontrSer", KontrSer))
        End If

        If Brend = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Sifra_Drg", Konv.ObjVoInt(Brend)))
        End If

        If TipDok = "" Then
            .Parameters.Add(New SqlParameter("@TipDok", DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@TipDok", TipDok))
        End If
        ' The "_nab" procedure receives no @KojaCena, @Aktiven or @KoiArt, so the price-kind,
        ' active-article and KoiArtProm filters apply only to the other procedure.
        If ImeProc <> "sp_stavr_prom_art_n_nab" Then
            .Parameters.Add(New SqlParameter("@KojaCena", gKojaCena))
            .Parameters.Add(New SqlParameter("@Aktiven", IIf(AktNeakt = "", DBNull.Value, AktNeakt)))
            .Parameters.Add(New SqlParameter("@KoiArt", IIf(KoiArtProm = "", DBNull.Value, KoiArtProm)))
        End If

        ' IIf evaluates both branches, so Konv.ObjVoInt(SifDiv) runs even when SifDiv is empty;
        ' only the chosen result is used.
        .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
        .Parameters.Add(New SqlParameter("@PrenStornoVlez", gPrenStornoVlez))

    End With

    ' The report object receives the layout, procedure name, title and both header texts; the main
    ' command must be posted with PostTekRep before any subreport is attached.
    Kolic = New IzvPreglMater(gImeRpt, ImeProc, ImeIzv, ZglInt, gImeKlas)
    Kolic.gSifraOE = SifOrgEd
    Kolic.gGrupaOE = GOrgEd
    Kolic.Text = ImeIzv
    Kolic.OutPutNa = EkranPrinter
    Kolic.Orientacija = gOrient

    Kolic.PostTekRep(ProcCur)

    ' The supplier-balance subreport is used only when ImeTab is "D", values are shown and
    ' purchase prices are not used. Komintent is non-empty here because ImeTab was forced to "N"
    ' otherwise. All four date filters are DBNull, so this balance is not limited to the report
    ' period.
    If ImeTab = "D" AndAlso Vredn = DaNe.Da AndAlso SoNabCeni = DaNe.Ne Then
        With ProcCur2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_SaldoDob_KtoPobar"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            .Parameters.Add(New SqlParameter("@KoiKta", IIf(gSaldoDobPred = "", DBNull.Value, gSaldoDobPred)))
            ' If is used instead of IIf so Convert.ToInt16 runs only for a non-empty SifOrgEd;
            ' CObj gives both branches the type Object.
            .Parameters.Add(New SqlParameter("@Sifra_OE", If(SifOrgEd = "", DBNull.Value, CObj(Convert.ToInt16(SifOrgEd)))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))

            Kolic.PostSubReport(ProcCur2, "sp_SaldoDob_KtoPobar")
        End With
    End If

    ' The second balance is executed at once with ExecuteNonQuery, and its three Money output
    ' parameters (scale 4) are read back with ObjVoDec. When this block is skipped, Saldo,
    ' SaldoDosp and gVkDolzi stay zero but are still passed to SaldoSaldo2 below.
    If ImeTab2 = "D" AndAlso Vredn = DaNe.Da AndAlso SoNabCeni = DaNe.Ne Then
        With ProcCur2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_SaldoKom_PovekeKonta"
            ' Clear is required because ProcCur2 may still hold the subreport parameters from the
            ' previous block.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            .Parameters.Add(New SqlParameter("@Kto", IIf(gSaldo2DobPred = "", DBNull.Value, gSaldo2DobPred)))
            .Parameters.Add(New SqlParameter("@Saldo", SqlDbType.Money))
            .Parameters("@Saldo").Value = DBNull.Value
            .Parameters("@Saldo").Scale = 4
            .Parameters("@Saldo").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SaldoDosp", SqlDbType.Money))
            .Parameters("@SaldoDosp").Value = DBNull.Value
            .Parameters("@SaldoDosp").Scale = 4
            .Parameters("@SaldoDosp").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VkDolzi", SqlDbType.Money))
            .Parameters("@VkDolzi").Value = DBNull.Value
            .Parameters("@VkDolzi").Scale = 4
            .Parameters("@VkDolzi").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            Saldo = ObjVoDec(.Parameters("@Saldo").Value)
            SaldoDosp = ObjVoDec(.Parameters("@SaldoDosp").Value)
            gVkDolzi = Konv.ObjVoDec(.Parameters("@VkDolzi").Value)
        End With
    End If

    ' Flags are handed over in this sequence before Startuvaj, which receives gKto ("N", or ""
    ' when SoStavki is Da).
    Kolic.PromArt(gTipIzv, gDanocen, gPodzbirovi, gSamoDecPromet, gPrikCena)
    Kolic.PromArt2(PrikVoIzv, gPrikGrPodg, gTipIzv, gImeNat, gImeKlas2)
    ' PromArt3 is called only for the same combination that selected the "_nab" procedure.
    If Vredn = DaNe.Da AndAlso TekParam.PrikNabCIzl = "D" AndAlso SoNabCeni = DaNe.Da Then
        Kolic.PromArt3(gKonto)
    End If
    ' When no customer was given, Prikazi receives "N" because ImeTab was reset above.
    If Vredn = DaNe.Da AndAlso SoNabCeni = DaNe.Ne Then
        Kolic.Prikazi(ImeTab) 'Ja prosledvuvame vrednosta od stavkata
        Kolic.PrikVredn(gKojaCena) 'Sega ja prosleduvame koja cena ke bide prikazana vo zagorie
        Kolic.SaldoSaldo2(Saldo, SaldoDosp, gVkDolzi)
    End If
    Kolic.PromArt4(EdnoZal)
    Kolic.Startuvaj(gKto)

    ' Only "E" and "G" open the window; for other targets, Startuvaj is the last step.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
        Kolic.Show()
    End If
End Sub

    ''' <summary>
    ''' Stock report with transfer documents. Its header text is built from the org unit or org
    ''' group, dates and article range, and the same empty-to-DBNull rule is applied to its six
    ''' filters.
    ''' </summary>
    Public Shared Sub ZalPocKraj(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String)

        Dim ProcCur As New SqlCommand
        Dim Kartici As IzvPreglMater
        Dim ImeProc As String = "sp_Zalihi_SoPrenosnici"
        Dim ImeIzv As String = "ZALIHA SO PRENOSNICI"

        Dim ImeRpt As String = "crZalPocKraj"

        Dim gOrient As String = "L"

        Dim gImeKlas As String, gImeNat As String
        Dim Greski As Greski


        Dim KomponentaOE As BazaOrgEd
        If SifOrgEd <> "" Then
            KomponentaOE = New BazaOrgEd
            If KomponentaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greski) = True Then
                gImeKlas = SifOrgEd & " " & KomponentaOE.ImeOE & vbCrLf
            End If
        End If

        Dim KomponentaGrOrg As BazaGrOrg
        If KoiOE <> "" Then
            KomponentaGrOrg = New BazaGrOrg
            If KomponentaGrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, Greski) = True Then
                ' This is an assignment, not an append, so when both SifOrgEd and KoiOE resolve,
                ' the group line replaces the org-unit line.
                gImeKlas = KoiOE & " " & KomponentaGrOrg.ImeGrOrg & vbCrLf

            End If
        End If

        If DatDokOd <> "" Then
            gImeKlas = gImeKlas & "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        End If

        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            ' The article range is the last header line and gets no trailing vbCrLf.
            gImeKlas = gImeKlas & "od " & ArtikalOd & " do " & ArtikalDo
        End If

        'parametri za dataset
        With ProcCur
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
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
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
        End With

        ' gImeKlas is passed in the header position that PromArt fills with ZglInt.
        Kartici = New IzvPreglMater(ImeRpt, ImeProc, ImeIzv, gImeKlas, gImeNat)
        Kartici.gSifraOE = SifOrgEd
        Kartici.Text = ImeIzv
        Kartici.OutPutNa = EkranPrinter
        Kartici.Orientacija = gOrient
        ' The command is posted before Startuvaj, which here is called without arguments.
        Kartici.PostTekRep(ProcCur)
        Kartici.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Kartici.Show()
        End If
    End Sub


End Class
