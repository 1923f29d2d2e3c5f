' Two shared report routines each fill a SqlCommand for a stored procedure and hand it to a new
' IzvPreglKomerc window. Each routine first sets the command's parameters, then the window's
' settings, then calls PostTekRep(cmd) and Startuvaj, and calls Show only when EkranPrinter is "E"
' or "G". ProdPoAkc turns each empty filter into DBNull and also builds filter descriptions
' through IzvPreglOpisi.PopolniOpisi. ZV_PerFinIzv checks its inputs first and exits with a
' message when a check fails. It then looks up unit names through BazaGrOrg to build the report
' title and header lines.
Imports System.Data.SqlClient
Imports WTrgP.FunkcijaInv


Partial Public Class IzvKomerc



    ''' <summary>
    ''' Every string filter follows one rule: an empty string goes to the procedure as DBNull.Value,
    ''' and any other value is sent as text or converted first. SoDDV and PoArt_PoDok are the only
    ''' inputs that are always sent as values.
    ''' </summary>
    Public Shared Sub ProdPoAkc(ByVal EkranPrinter As String, _
                                             ByVal SifOrgEd As String, _
                                             ByVal KoiOE As String, _
                                             ByVal DatOd As String, _
                                             ByVal DatDo As String, _
                                             ByVal ArtOd As String, _
                                             ByVal Artdo As String, _
                                             ByVal Brand As String, _
                                             ByVal Kup As String, _
                                             ByVal Kup1 As String, _
                                             ByVal Grupa As String, _
                                             ByVal Podgr As String, _
                                             ByVal Lokac As String, _
                                             ByVal KoiGradovi As String, _
                                             ByVal PoKojDatum As String, _
                                             ByVal Drugo1 As String, _
                                             ByVal Drugo2 As String, _
                                             ByVal Drugo3 As String, _
                                             ByVal Drugo4 As String, _
                                             ByVal Drugo5 As String, _
                                             ByVal KDrugo1 As String, _
                                             ByVal KDrugo2 As String, _
                                             ByVal KDrugo3 As String, _
                                             ByVal KDrugo4 As String, _
                                             ByVal KDrugo5 As String, _
                                             ByVal SoDDV As DaNe, _
                                             ByVal PoArt_PoDok As String)


        ' The command is configured here but not executed. It is passed whole to the report
        ' through PostTekRep, so all parameters must be added before that call.
        Dim cmd As New SqlClient.SqlCommand
        Dim Naz As String = ""
        Dim SqlUpit As String
        Dim ImeRep As String
        Dim mes1 As String
        Dim mes2 As String
        Dim izv As IzvPreglKomerc
        Dim iz As IzvPreglOpisi
        Dim Opisi As String()
        Dim DDV As String


        ' SqlUpit is used as the command text and is also passed to the IzvPreglKomerc
        ' constructor.
        SqlUpit = "sp_Izv_AkciskiRabati"
        ImeRep = "IZVE[TAJ ZA AKCISKI RABATI"

        ' This value is applied later through izv.Orientacija. ZV_PerFinIzv sets no orientation at
        ' all.
        Dim Orient As String = "L"

        ' Both header messages stay empty in this report. They are trimmed and passed to the
        ' constructor as its last two arguments.
        mes1 = ""
        mes2 = ""


        ' Any SoDDV value other than DaNe.Ne yields "D". For example, DaNe.Ne gives "N". The same
        ' letter is sent as @SoDDv and passed to PopolniOpisi, so the data and the descriptions
        ' agree.
        DDV = "D"
        If SoDDV = DaNe.Ne Then DDV = "N"

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlUpit

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The unit code is converted with Konv.TxtVoInt16. The KoiOE text below is passed
                ' unchanged.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If


            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture. Text it cannot parse throws
                ' here, before the report object is created.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' PoKojDatum has no empty check, so an empty value is sent as an empty string, not as
            ' DBNull.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            ' The two customer bounds are nulled independently, so either end of the range can be
            ' sent alone.
            If Kup = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", Kup))
            End If

            If Kup1 = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", Kup1))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If Artdo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artdo))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            ' The five Drugo and five KDrugo filters share one pattern. Each is converted with
            ' Konv.ObjVoInt when it is not empty.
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

            ' Both values go in unconditionally. DDV is always "D" or "N" at this point.
            .Parameters.Add(New SqlParameter("@SoDDv", DDV))
            .Parameters.Add(New SqlParameter("@PoArt_PoDok", PoArt_PoDok))

        End With

        ' Naz is still empty here, and the trimmed mes1 and mes2 give empty header lines.
        izv = New IzvPreglKomerc(Naz, SqlUpit, ImeRep, mes1.Trim, mes2.Trim)
        ' This flag goes with FlaOpisi, which is assigned below from the Opisi array.
        izv.ImaFlaOpisi = True


        iz = New IzvPreglOpisi
        ' The filters are passed by position, so each value must stay in its slot; a shifted
        ' argument would describe the wrong filter. Opisi is passed in and then, as it stands
        ' afterwards, assigned to the report.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, Artdo, Kup, DaNe.Ne, "", DaNe.Ne, Kup1, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", "", DDV, "", DaNe.Ne, "", Opisi, "", "")


        izv.FlaOpisi = Opisi
        izv.Text = ImeRep
        izv.OutPutNa = EkranPrinter
        izv.Orientacija = Orient
        ' Title, output target and orientation are set before the command is posted. The Excel
        ' column settings below are set after posting but still before Startuvaj.
        izv.PostTekRep(cmd)
        izv.FixniColVoExcel = True
        ' The value 1500 applies together with FixniColVoExcel = True, just above.
        izv.FixSirKolExcel = 1500
        izv.Startuvaj()

        ' For any other EkranPrinter value the routine relies on Startuvaj alone and never calls
        ' Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izv.Show()

    End Sub

    ''' <summary>
    ''' All checks run before the command is built. Each failed check shows a message through
    ''' Msg.Por and leaves without creating a report.
    ''' </summary>
    Public Shared Sub ZV_PerFinIzv(ByVal EkranPrinter As String, _
                                          ByVal KoiOE As String, _
                                          ByVal KoiOeMen As String, _
                                            ByVal KoiOeTrans As String, _
                                           ByVal KoiOeOdr As String, _
                                         ByVal DatOd As String, _
                                         ByVal DatDo As String, _
                                            ByVal TipDokEkst As String, _
                                           ByVal TipDokInt As String, _
                                        ByVal BrVrab As Integer, _
                                        ByVal PotrSurMes As String, _
                                        ByVal PotrSurKum As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim Naz As String = ""
        Dim SqlUpit As String
        Dim ImeRep As String
        Dim mes1 As String
        Dim izv As IzvPreglKomerc
        Dim NazOrg As String


        SqlUpit = "sp_ZV_FinansiskiIzvestaj"
        ImeRep = "MESE^EN IZVE[TAJ ZA RABOTEWETO NA "
        NazOrg = ""
        mes1 = ""

        ' Both dates are converted with Konv.ObjVoDate and compared by DaliIstaGodina. A range
        ' spanning two years is rejected before any lookup.
        If Not UnvFunkcii.DaliIstaGodina(Konv.ObjVoDate(DatOd), Konv.ObjVoDate(DatDo)) Then
            Msg.Por("IstaGodina")
            Exit Sub
        End If

        ' The main unit is required. The canteen, transport and maintenance units are optional.
        If KoiOE = "" Then
            Msg.Por("VnGOrgEd")
            Exit Sub
        End If

        Dim GrOrg As New BazaGrOrg
        ' PoOrg is reused as the error output for all four Podigni lookups.
        Dim PoOrg As Greski

        ' If the lookup fails, the title keeps its base text. For example, KoiOE "12" with a found
        ' name gives the base text, then " 12 ", then that name.
        If GrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, PoOrg) Then
            ImeRep = ImeRep & " " & KoiOE & " " & GrOrg.ImeGrOrg
        End If

        If KoiOeMen <> "" Then
            Dim GrOrgM As New BazaGrOrg
            If GrOrgM.Podigni(KoiOeMen, PodigniOpcii.Postoecki, PoOrg) Then
                ' NazOrg collects one line per optional unit found.
                NazOrg = "Org.ed. MENZA: " & KoiOeMen & " " & GrOrgM.ImeGrOrg
            End If
        End If

        If KoiOeTrans <> "" Then
            Dim GrOrgT As New BazaGrOrg
            If GrOrgT.Podigni(KoiOeTrans, PodigniOpcii.Postoecki, PoOrg) Then
                ' If the canteen unit is missing, NazOrg starts with vbCrLf. The later NazOrg.Trim
                ' removes that leading line break.
                NazOrg = NazOrg & vbCrLf & "Org.ed. TRANSPORT: " & KoiOeTrans & " " & GrOrgT.ImeGrOrg
            End If
        End If

        If KoiOeOdr <> "" Then
            Dim GrOrgO As New BazaGrOrg
            If GrOrgO.Podigni(KoiOeOdr, PodigniOpcii.Postoecki, PoOrg) Then
                NazOrg = NazOrg & vbCrLf & "Org.ed. ODR@UVAWE: " & KoiOeOdr & " " & GrOrgO.ImeGrOrg
            End If
        End If

        ' Both document types are required. This check runs after the name lookups, so those
        ' lookups happen even when the routine exits here.
        If TipDokEkst = "" OrElse TipDokInt = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        ' Each part of mes1 is its own line, joined with vbCrLf. The dates are shown as
        ' Konv.ObjVoDate returns them.
        mes1 = "Tip na dok. eksterno: " & TipDokEkst
        mes1 = mes1 & vbCrLf & "Tip na dok. interno: " & TipDokInt
        mes1 = mes1 & vbCrLf & "od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)
        ' The staff count line appears only for a positive BrVrab. "#0" prints whole digits, so 25
        ' shows as "25".
        If BrVrab > 0 Then mes1 = mes1 & vbCrLf & "Broj na vraboteni: " & Format(BrVrab, "#0")

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlUpit
            .Parameters.Clear()

            ' KoiOE is sent without a null branch because the check above guarantees it is not
            ' empty.
            .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))

            If KoiOeMen = "" Then
                .Parameters.Add(New SqlParameter("@KoiOEMenza", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOEMenza", KoiOeMen))
            End If
            If KoiOeTrans = "" Then
                .Parameters.Add(New SqlParameter("@KoiOETrans", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOETrans", KoiOeTrans))
            End If
            If KoiOeOdr = "" Then
                .Parameters.Add(New SqlParameter("@KoiOEOdrzuv", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOEOdrzuv", KoiOeOdr))
            End If

            .Parameters.Add(New SqlParameter("@TipDokProdExt", TipDokEkst))
            .Parameters.Add(New SqlParameter("@TipDokProdInt", TipDokInt))
            ' These dates have no empty branch. They are parsed with Convert.ToDateTime,
            ' separately from the Konv.ObjVoDate values used in the checks.
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            ' BrVrab is sent even when it is 0, unlike the header line, which is only added for a
            ' positive count.
            .Parameters.Add(New SqlParameter("@BrVrab", BrVrab))

            ' The two consumption amounts are converted with Konv.ObjVoDec. An empty value goes to
            ' the procedure as DBNull.
            If PotrSurMes = "" Then
                .Parameters.Add(New SqlParameter("@PotrosSurMes", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@PotrosSurMes", Konv.ObjVoDec(PotrSurMes)))
            End If
            If PotrSurKum = "" Then
                .Parameters.Add(New SqlParameter("@PotrosSurKumul", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@PotrosSurKumul", Konv.ObjVoDec(PotrSurKum)))
            End If


        End With


        ' NazOrg and mes1 become the two header lines. Unlike ProdPoAkc, this report sets no
        ' descriptions, orientation or Excel column settings.
        izv = New IzvPreglKomerc(Naz, SqlUpit, ImeRep, NazOrg.Trim, mes1.Trim)
        izv.Text = ImeRep
        izv.OutPutNa = EkranPrinter
        izv.PostTekRep(cmd)
        izv.Startuvaj()
        ' The same rule as in ProdPoAkc applies: Show is called only for "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izv.Show()

    End Sub

End Class
