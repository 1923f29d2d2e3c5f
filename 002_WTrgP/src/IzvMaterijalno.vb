' Two shared report launchers build a stored-procedure SqlCommand on the shared connection cn and
' pass it to a new IzvPreglMater form, which runs it and shows the result. Each filter argument
' that is an empty string goes to the procedure as NULL, and each non-empty one goes as text, a
' date or a converted number. Both methods then call the form in the same order: set Text,
' OutPutNa and Orientacija, call PostTekRep with the command, call a method-specific setup call,
' call Startuvaj, and call Show only for screen output. KontPreg also builds the header
' description text itself, while OdjavaSerBr gets its description lines from
' IzvPreglOpisi.PopolniOpisi.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports WTrgP.Dizajn
Imports System.Drawing.Drawing2D
Imports WTrgP.MaticniPrv

Partial Public Class IzvMater

#Region "Второ Менувачко из Материјално"

    ''' <summary>
    ''' Does no validation of its own. ExportTxt picks between two procedure and report pairs, and
    ''' Stavki and Podr are reduced to one-letter flags for the form's OdjavaSerBr call.
    ''' </summary>
    Public Shared Sub OdjavaSerBr(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
                    ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, ByVal Stavki As DaNe, _
                    ByVal Grupa As String, ByVal Podgrupa As String, ByVal GOrgEd As String, ByVal SerBrOd As String, ByVal SerBrDo As String, _
                    ByVal ExportTxt As DaNe, ByVal Podr As Podreduvanje, Optional ByVal Drugo1 As String = "", Optional ByVal Drugo2 As String = "", _
                    Optional ByVal Drugo3 As String = "", Optional ByVal Drugo4 As String = "", Optional ByVal Drugo5 As String = "", _
                    Optional ByVal Drugo6 As String = "", Optional ByVal Drugo7 As String = "", Optional ByVal Div As String = "")

        Dim OpisParam2 As String
        Dim cmd As New SqlCommand
        Dim SpName As String = "sp_OdjavaNaKarticki"
        Dim ImeRpt As String = "ODJAVA"
        Dim CapRpt As String = "crOdjavaSerBr"
        Dim Orientacija As String = "P"
        Dim SoStavki As String = "D"
        Dim OpisParam As String
        Dim PodrKomint As String = "D"

        ' SoStavki stays "D" unless Stavki is exactly DaNe.Ne.
        If Stavki = DaNe.Ne Then SoStavki = "N"
        ' PodrKomint is "K" only for PoKomintent; every other ordering sends "D".
        If Podr = Podreduvanje.PoKomintent Then PodrKomint = "K"
        ' Swaps both the procedure and the report name together, while ImeRpt stays "ODJAVA" in
        ' either case.
        If ExportTxt = DaNe.Da Then
            CapRpt = "crOdjavaVoTxt"
            SpName = "sp_OdjavaSerBrZaTxt"
        End If

        With cmd
            .Connection = cn
            ' Uses TimeOutOgromen, whereas KontPreg uses TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName

            'Влез се задава за КОЛКУ Org Единици има во прашањето
            'Тие се ;   SifOrgEd   +   ДваДатума   +   Артикал   +   Клиент

            If SifOrgEd = "" Then
                ' With CommandType.StoredProcedure, SqlClient binds these parameters by name, so
                ' the order they are added in does not matter, but each name must match the
                ' procedure's declaration.
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Here the org code goes through ObjVoInt, whereas KontPreg uses Convert.ToInt16
                ' for its @Sifra_OE.
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(SifOrgEd)))
            End If

            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", GOrgEd))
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
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException on
                ' unparsable text; nothing here catches it, so the caller gets the exception
                ' before any query runs.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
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

            If SerBrOd = "" Then
                .Parameters.Add(New SqlParameter("@SeriskiBrOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SeriskiBrOd", SerBrOd))
            End If

            If SerBrDo = "" Then
                .Parameters.Add(New SqlParameter("@SeriskiBrDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SeriskiBrDo", SerBrDo))
            End If

            ' Drugo1 to Drugo7 and Div default to "", so a caller that leaves them out sends NULL
            ' for all eight.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", ObjVoInt(Drugo6)))
            End If

            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", ObjVoInt(Drugo7)))
            End If

            If Div = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", ObjVoInt(Div)))
            End If

            ' The report name goes in the first slot and the title in the third, matching what
            ' KontPreg passes in those slots. OpisParam and OpisParam2 are never assigned in this
            ' method, and ImaFlaOpisi is set so the form uses FlaOpisi for its description.
            Dim Pom As New IzvPreglMater(CapRpt, SpName, ImeRpt, OpisParam, OpisParam2) With _
                                        {.ImaFlaOpisi = True}

            'За сега нема да се вршат никакви проверки
            Dim Pom1 As New IzvPreglOpisi
            Dim FlaOpis() As String
            ' Only the org, group, date, article, customer, group and subgroup filters are passed;
            ' every other slot is "" or DaNe.Ne. The SerBrOd/SerBrDo range, Drugo1 to Drugo7 and
            ' Div are not passed.
            IzvPreglOpisi.PopolniOpisi(SifOrgEd, "", GOrgEd, DatDokOd, DatDokDo, "", "", "", "", "", "", ArtikalOd, ArtikalDo, Komintent, _
                              DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, _
                              "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                              "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, _
                              "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                              DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpis, "", "")
            ' Whatever PopolniOpisi left in FlaOpis is handed to the form.
            Pom.FlaOpisi = FlaOpis
            ' The window text is the short name "ODJAVA", unlike KontPreg, which uses its long
            ' caption.
            Pom.Text = ImeRpt
            Pom.OutPutNa = EkranPrinter
            Pom.Orientacija = Orientacija
            ' The fully built command is handed over before the setup call and Startuvaj.
            Pom.PostTekRep(cmd)
            Pom.OdjavaSerBr(SoStavki, PodrKomint)
            Pom.Startuvaj()
            ' "E" and "G" open the window; any other output target runs without calling Show.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then Pom.Show()
        End With
    End Sub

    ''' <summary>
    ''' Needs SifOrgEd or GOrgEd. OpisParam collects org, date, article and customer text.
    ''' OpisParam2 collects price mode, tax, group, subgroup, brand and TipDok text.
    ''' </summary>
    Public Shared Sub KontPreg(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Podred As Podreduvanje, _
                    ByVal Danok As DaNe, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, _
                    ByVal Komintent As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Vredn As DaNe, _
                    ByVal GOrgEd As String, ByVal SoStavki As DaNe, ByVal SoPodzbirovi As DaNe, ByVal SoNabCeni As DaNe, ByVal SamoRazl As DaNe, _
                    ByVal SamoKolic As DaNe, ByVal SporTekKatC As DaNe, ByVal CenaNaDat As DaNe, ByVal Brend As String, ByVal TipDok As String)

        Dim OpisParam2 As String
        Dim cmd As New SqlCommand
        Dim SpName As String = "sp_kontrolen_vr"
        Dim ImeRpt As String = "crKontPreg"
        Dim CapRpt As String = "KONTROLEN PREGLED NA MAGACIN"
        Dim OpisParam, Temp As String
        Dim CkGreska As Greski
        Dim SoDanok As String = "D"
        Dim Orientacija As String = "L"
        Dim PodsKol As String = "N"
        Dim PodColKol As String = "N"
        Dim Razliki As String = "D"
        Dim SoCena As String = "D"

        ' Both empty shows the message and returns before any parameter is added or anything is
        ' queried.
        If SifOrgEd = "" And GOrgEd = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If

        ' SoCena starts at "D". SporTekKatC = Ne makes it "N", and CenaNaDat = Da then overrides
        ' it to "S". For example, Ne and Da together give "S".
        If SporTekKatC = DaNe.Ne Then SoCena = "N"
        If CenaNaDat = DaNe.Da Then
            SoCena = "S"
            ' This is the first text put into OpisParam2. When CenaNaDat is not Da the variable is
            ' still Nothing, and VB string concatenation treats Nothing as "", so the later
            ' appends still work.
            OpisParam2 = "SOSTOJBA NA DATUM" & vbNewLine
        End If

        ' Switches to the quantity-only procedure and report. This flag also decides whether
        ' @SoDDV and @CenaOdLanvenex are added further down.
        If SamoKolic = DaNe.Da Then
            SpName = "sp_kontrolen_kol"
            ImeRpt = "crKontPregKol"
        End If

        ' Temp becomes the first argument to PromArtTez: "I" for PoIme and "S" for any other
        ' Podreduvanje value.
        If Podred = Podreduvanje.PoIme Then
            Temp = "I"
        Else
            Temp = "S"
        End If

        ' Da gives "D" and Ne gives "N", each with its own text line; any other value keeps the
        ' default "D" and adds no text.
        If Danok = DaNe.Da Then
            SoDanok = "D"
            OpisParam2 = OpisParam2 + UCase(resOpisi.GetStrRob("p-sodanok")) + vbNewLine
        ElseIf Danok = DaNe.Ne Then
            SoDanok = "N"
            OpisParam2 = OpisParam2 + UCase(resOpisi.GetStrRob("p-bezdanok")) + vbNewLine
        End If

        If SoStavki = DaNe.Da Then
            PodsKol = "D"
        Else
            PodsKol = "N"
        End If

        If SoPodzbirovi = DaNe.Da Then
            PodColKol = "D"
        Else
            PodColKol = "N"
        End If

        If SamoRazl = DaNe.Ne Then Razliki = "N"

        ' Each lookup adds text only when Podigni with PodigniOpcii.Postoecki returns True. An
        ' unknown code is left out of the header but is still sent to the procedure, and CkGreska
        ' is not read afterwards.
        If SifOrgEd <> "" Then
            Dim Pom As New BazaOrgEd
            If Pom.Podigni(SifOrgEd, PodigniOpcii.Postoecki, CkGreska) Then
                OpisParam = OpisParam + SifOrgEd + " " + Pom.ImeOE + vbNewLine
            End If
        End If

        ' The document date line is added when DatDokOd is non-empty and prints DatDokOd and
        ' DatDokDo together.
        If DatDokOd <> "" Then OpisParam = OpisParam + "dok. od " + DateTimeVoDat(DatDokOd) + " do " + DateTimeVoDat(DatDokDo) + vbNewLine
        If DatNalOd <> "" Then OpisParam = OpisParam + "nalozi od " + DateTimeVoDat(DatNalOd) + " do " + DateTimeVoDat(DatNalDo) + vbNewLine
        ' Added when either bound is set; for example, ArtikalOd "100" with ArtikalDo "" gives "od
        ' 100 do ".
        If ArtikalOd <> "" Or ArtikalDo <> "" Then OpisParam = OpisParam + "od " + ArtikalOd + " do " + ArtikalDo + vbNewLine

        If Komintent <> "" Then
            Dim Pom As New BazaKomint
            If Pom.Podigni(Komintent, PodigniOpcii.Postoecki, CkGreska) Then
                ' The customer is the last piece appended to OpisParam, so no line break follows
                ' it.
                OpisParam = OpisParam + Komintent + " " + Pom.ImeKup.Trim
            End If
        End If

        If Grupa <> "" Then
            Dim Pom As New BazaGrupi
            If Pom.Podigni(Grupa, PodigniOpcii.Postoecki, CkGreska) Then
                OpisParam2 = OpisParam2 + Grupa + " " + Pom.ImeGrupa + vbNewLine
            End If
        End If

        If Podgrupa <> "" Then
            Dim Pom As New BazaPodgrupi
            If Pom.Podigni(Podgrupa, PodigniOpcii.Postoecki, CkGreska) Then
                OpisParam2 = OpisParam2 + Podgrupa + " " + Pom.ImePodGr + vbNewLine
            End If
        End If

        If Brend <> "" Then
            Dim Pom As New BazaBrand
            If Pom.Podigni(Brend, PodigniOpcii.Postoecki, CkGreska) Then
                OpisParam2 = OpisParam2 + Brend + " " + Pom.ImeBrend + vbNewLine
            End If
        End If

        ' TipDok is appended as given, with no line break, as the last entry of OpisParam2.
        If TipDok <> "" Then OpisParam2 = OpisParam2 + "Tipovi na dok.: " + TipDok

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName

            'Влез се задава за КОЛКУ Org Единици има во прашањето
            'Тие се ;   SifOrgEd   +   ДваДатума   +   Артикал   +   Клиент

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 throws for non-numeric text or values outside -32768..32767.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If GOrgEd = "" Then
                ' This procedure's parameter is named @KoiOE, while sp_OdjavaNaKarticki uses
                ' @Koi_OE.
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
            ' The quantity procedure receives neither @SoDDV nor @CenaOdLanvenex. Both are added
            ' only when SamoKolic is not Da.
            If SamoKolic = DaNe.Ne Then
                If SoDanok = "" Then
                    .Parameters.Add(New SqlParameter("@SoDDV", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@SoDDV", SoDanok))
                End If
                .Parameters.Add(New SqlParameter("@CenaOdLanvenex", SoCena))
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

            ' Always sent as "D" or "N", never NULL.
            .Parameters.Add(New SqlParameter("@SamoRazliki", Razliki))

            If Brend = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                ' The brand code is sent through ObjVoInt, while the description lookup above used
                ' the raw string.
                .Parameters.Add(New SqlParameter("@Sifra_Drg", ObjVoInt(Brend)))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@TipDok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDok", TipDok))
            End If

            ' ImeRpt, the report name, goes first and CapRpt, the caption, third, the same slots
            ' OdjavaSerBr fills with its report name and title.
            Dim Pom As New IzvPreglMater(ImeRpt, SpName, CapRpt, OpisParam, OpisParam2)
            Pom.Text = CapRpt
            Pom.OutPutNa = EkranPrinter
            Pom.Orientacija = Orientacija
            Pom.PostTekRep(cmd)
            ' Passes Temp, PodsKol and PodColKol, then two fixed "N" flags and DaNe.Da.
            Pom.PromArtTez(Temp, PodsKol, PodColKol, "N", "N", DaNe.Da)
            Pom.Startuvaj()
            ' Same display rule as OdjavaSerBr: only "E" or "G" calls Show.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then Pom.Show()
        End With
    End Sub

#End Region

End Class
