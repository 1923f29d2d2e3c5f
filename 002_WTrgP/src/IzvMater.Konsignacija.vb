' Builds one of several warehouse reports from filter values and then shows or prints it. The
' value of KojIzv picks the stored procedure, the title text, the report layout name and the page
' orientation. Filter codes are looked up through the Podigni methods to build header text. Each
' filter is added as a SqlCommand parameter, and an empty string becomes DBNull. For "Kartica" the
' command is first run directly to read three opening decimals. The command then goes to
' IzvPreglMater, and its methods are called in a fixed order: PostTekRep, then SostKons or
' KonsIzl, then Prikazi, Startuvaj and Show.
Partial Public Class IzvMater

    Public Shared Sub Konsignacija(ByVal EkranPrinter As String, ByVal KoiOE As String, _
                                   ByVal DatOd As String, ByVal DatDo As String, _
                                   ByVal DatIzlOd As String, ByVal DatIzlDo As String, ByVal BrECD As String, _
                                   ByVal ArtOd As String, ByVal ArtDo As String, ByVal TipDok As String, _
                                   ByVal KupOd As String, ByVal KupDo As String, ByVal BrECDOd As String, _
                                   ByVal BrECDDo As String, ByVal Kto As String, _
                                   ByVal Brand As String, ByVal Grupa As String, ByVal Podg As String, _
                                   ByVal Lok As String, _
                                   ByVal KojaSost As KojaZaliha, ByVal GrupPo As GrupirajPo, _
                                   ByVal KojIzv As String, ByVal Stavki As DaNe, _
                                   ByVal CarBr As String, ByVal BTezina As DaNe, ByVal CarObvr As DaNe, _
                                   ByVal VoDenari As DaNe)
        ' Komanda collects every parameter below and is then handed to PTR.PostTekRep. For
        ' "Kartica" it is also executed directly first.
        Dim Komanda As New SqlClient.SqlCommand
        Dim PTR As IzvPreglMater
        ' These three defaults stay in force when KojIzv matches none of the branches below. Such
        ' a report is then handled like any non-"Izlez", non-"Kartica" report.
        Dim ImeStPr As String = "sp_ListaDeklaracii"
        Dim Natpis As String = "SOSTOJBA NA ARTIKLI"
        Dim crNaslov As String = "crKonsSost"
        Dim OEString As String = ""
        Dim TipArtString As String = ""
        Dim KonsDok As String = ""
        Dim Kupdob As String = ""
        ' Flags here are the strings "D" or "N" rather than Booleans, because they are passed on
        ' as text to the procedure or to PTR.
        Dim Orient As String = "P"
        Dim VlIzl As String = "V"
        Dim BrBezDDV As String = "N"
        Dim BrPoZemja As String = "N"
        ' A ProcKD_R parameter of 0 sets CarDanProc to "D". The value itself is also passed to
        ' KonsDokKart.
        Dim NovaPoTar As Integer = TekParam.ZemiInt("ProcKD_R")
        Dim CarDoz As String = ""
        Dim Denari As String = "N"
        Dim CarDanProc As String = "N"
        Dim ImeOE As BazaOrgEd
        Dim ImeT As BazaTipDok
        Dim ImeBr As BazaBrand
        Dim ImeGr As BazaGrupi
        Dim ImeP As BazaPodgrupi
        Dim DobSpisok As BazaKomint
        Dim Gres As Greski
        Dim PocSost As Decimal
        Dim PocVlez As Decimal
        Dim PocIzlez As Decimal

        If BTezina = DaNe.Da Then BrBezDDV = "D"
        If CarObvr = DaNe.Da Then BrPoZemja = "D"
        If VoDenari = DaNe.Da Then Denari = "D"
        If NovaPoTar = 0 Then CarDanProc = "D"

        If KojIzv = "Kartica" Then
            ImeStPr = "sp_PrometKons"
            Natpis = "KARTICA NA PROMET NA MAGACIN"
            If CarObvr = DaNe.Da Then ' Carinska za slandawe
                ' The name is looked up only for a single code. A comma-separated list of codes
                ' gets a plain header line further down, with no lookup.
                If KoiOE <> "" AndAlso InStr(KoiOE, ",") = 0 Then
                    ImeOE = New BazaOrgEd
                    ' If the lookup fails, CarDoz stays empty, so the title gets no " BROJ" suffix
                    ' and no org line is written.
                    If ImeOE.Podigni(KoiOE, PodigniOpcii.Postoecki, Gres) Then
                        CarDoz = " BROJ " & ImeOE.OrgEdKons
                        OEString = "Org.ed.: " & KoiOE & "  " & ImeOE.ImeOE.Trim & vbCrLf
                    End If
                End If
                Natpis = "KARTICA ZA SLEDEWE NA CARINSKA GARANCIJA ZA CARINSKI SKLAD TIP-S" & CarDoz
            Else
                If KoiOE <> "" AndAlso InStr(KoiOE, ",") = 0 Then
                    ImeOE = New BazaOrgEd
                    If ImeOE.Podigni(KoiOE, PodigniOpcii.Postoecki, Gres) Then OEString = "Org.ed.: " & KoiOE & "  " & ImeOE.ImeOE.Trim & vbCrLf
                End If
            End If
            crNaslov = "crKonsKart"
            Orient = "L"
        ElseIf KojIzv = "Nalog" Then
            ImeStPr = "sp_PrometKons"
            Natpis = "NALOG ZA CARINEWE"
            crNaslov = "crKonsNalog"
            Orient = "L"
        ElseIf KojIzv = "Izlez" Then
            ImeStPr = "sp_Konsignacija_Izlez"
            Natpis = "IZLEZ OD MAGACIN TIP S"
            crNaslov = "crIzlOdKons"
            Orient = "P"
        ElseIf KojIzv = "Pecati" Then
            ImeStPr = "sp_PrometKons"
            ImeT = New BazaTipDok
            ' VlIzl keeps "V" when the document type cannot be found, so the "SMESTUVAWE" title is
            ' used. The same VlIzl is later passed to SostKons.
            If ImeT.Podigni(TipDok, PodigniOpcii.Postoecki, Gres) Then VlIzl = ImeT.Vl_Izl
            If VlIzl = "V" Then
                Natpis = "SMESTUVAWE VO MAGACIN TIP S"
            Else
                Natpis = "IZLEZ OD MAGACIN TIP S"
            End If
            crNaslov = "crKonsDok"
        End If

        ' This header line for a list of codes applies to every report type. A single code only
        ' gets a header line inside the "Kartica" branch.
        If KoiOE <> "" AndAlso InStr(KoiOE, ",") <> 0 Then OEString = "Org.ed.: " & KoiOE & vbCrLf
        ' Both ends of the range are formatted as dd/MM/yyyy. Whether the line is written depends
        ' only on DatOd being filled.
        If DatOd <> "" Then OEString = OEString & "vlez od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        If DatIzlOd <> "" Then OEString = OEString & "izlez od " & Convert.ToString(Format(Convert.ToDateTime(DatIzlOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatIzlDo), "dd/MM/yyyy")) & vbCrLf
        ' The range for the other party has no line break after it. A following tariff line starts
        ' with its own vbCrLf instead.
        If KupOd <> "" Then OEString = OEString & "od " & KupOd
        If KupDo <> "" Then OEString = OEString & " do " & KupDo
        ' The header skips a CarBr made only of spaces. The @CarBroj parameter below checks for an
        ' exact empty string, so it still sends such a value as text.
        If CarBr.Trim <> "" Then OEString = OEString & vbCrLf & "Tarifen broj: " & CarBr

        If Brand <> "" Then
            ImeBr = New BazaBrand
            If ImeBr.Podigni(Brand, PodigniOpcii.Postoecki, Gres) Then TipArtString = "Brand: " & Brand & " " & ImeBr.ImeBrend & vbCrLf
        End If
        ' One bound is enough to write the line; for example, ArtOd "100" with an empty ArtDo
        ' gives "Artikli od 100 do ".
        If ArtOd <> "" Or ArtDo <> "" Then TipArtString = TipArtString & "Artikli od " & ArtOd & " do " & ArtDo & vbCrLf

        If Grupa <> "" Then
            ImeGr = New BazaGrupi
            If ImeGr.Podigni(Grupa, PodigniOpcii.Postoecki, Gres) Then TipArtString = TipArtString & "Grupa: " & Grupa & " " & ImeGr.ImeGrupa & vbCrLf
        End If
        If Podg <> "" Then
            ImeP = New BazaPodgrupi
            If ImeP.Podigni(Podg, PodigniOpcii.Postoecki, Gres) Then TipArtString = TipArtString & "Podgrupa: " & Podg & " " & ImeP.ImePodGr & vbCrLf
        End If

        ' For "Pecati" only the single document type is shown, and no number range. Elsewhere a
        ' line break follows only the " do" part, so BrECDOd without BrECDDo leaves "Lokacija:" on
        ' the same line.
        If KojIzv <> "Pecati" Then
            If TipDok <> "" Then KonsDok = "Tipovi na dok.: " & TipDok & vbCrLf
            If BrECDOd <> "" Then KonsDok = KonsDok & "Broj na dokument od: " & BrECDOd
            If BrECDDo <> "" Then KonsDok = KonsDok & " do " & BrECDDo & vbCrLf
        Else
            If TipDok <> "" Then KonsDok = "Tip na dokument: " & TipDok & vbCrLf
        End If

        If Lok <> "" Then KonsDok = KonsDok & "Lokacija: " & Lok

        ' Kupdob stays empty when the code is not found. The @Kto parameter is still sent with the
        ' raw code.
        If Kto <> "" Then
            DobSpisok = New BazaKomint
            If DobSpisok.Podigni(Kto, PodigniOpcii.Postoecki, Gres) Then Kupdob = Kupdob & "Dobavuva~: " & Kto & " " & DobSpisok.ImeKup
        End If

        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeStPr
            ' Each optional filter follows the same rule: an empty string is sent as DBNull,
            ' otherwise the value is sent. BrECDOd, BrECDDo and Brand are passed through
            ' Konv.ObjVoInt first.
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            End If
            ' The "Izlez" procedure is sent no @Dat_Od_Vlez or @Dat_Do_Vlez parameters, yet those
            ' dates still appear in the header text.
            If KojIzv <> "Izlez" Then
                If DatOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Od_Vlez", Convert.ToDateTime(DatOd)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Od_Vlez", DBNull.Value))
                End If
                If DatDo <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Do_Vlez", Convert.ToDateTime(DatDo)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Do_Vlez", DBNull.Value))
                End If
            End If
            If DatIzlOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Od_Izlez", Convert.ToDateTime(DatIzlOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Od_Izlez", DBNull.Value))
            End If
            If DatIzlDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Do_Izlez", Convert.ToDateTime(DatIzlDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Do_Izlez", DBNull.Value))
            End If
            If TipDok <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_TipDok", TipDok))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_TipDok", DBNull.Value))
            End If
            If BrECDOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_KonsOd", Konv.ObjVoInt(BrECDOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_KonsOd", DBNull.Value))
            End If
            If BrECDDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_KonsDo", Konv.ObjVoInt(BrECDDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_KonsDo", DBNull.Value))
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
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If
            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.ObjVoInt(Brand)))
            End If
            If CarBr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@CarBroj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@CarBroj", CarBr))
            End If
            ' @VoDenari is always sent, as "D" or "N".
            .Parameters.Add(New SqlClient.SqlParameter("@VoDenari", Denari))
            ' Only "Kartica" sends @CarDanProc and the three output decimals with scale 4. The
            ' command runs here so the opening values are known before the report rows are loaded.
            If KojIzv = "Kartica" Then
                .Parameters.Add(New SqlClient.SqlParameter("@CarDanProc", CarDanProc))
                .Parameters.Add(New SqlClient.SqlParameter("@PocSost", SqlDbType.Decimal))
                .Parameters("@PocSost").Value = DBNull.Value
                .Parameters("@PocSost").Scale = 4
                .Parameters("@PocSost").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@PocVlez", SqlDbType.Decimal))
                .Parameters("@PocVlez").Value = DBNull.Value
                .Parameters("@PocVlez").Scale = 4
                .Parameters("@PocVlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@PocIzlez", SqlDbType.Decimal))
                .Parameters("@PocIzlez").Value = DBNull.Value
                .Parameters("@PocIzlez").Scale = 4
                .Parameters("@PocIzlez").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' The output values are converted with Konv.ObjVoDec before being passed to
                ' KonsDokKart.
                PocSost = Konv.ObjVoDec(.Parameters("@PocSost").Value)
                PocVlez = Konv.ObjVoDec(.Parameters("@PocVlez").Value)
                PocIzlez = Konv.ObjVoDec(.Parameters("@PocIzlez").Value)
            End If
        End With

        ' The layout name, procedure name and both header strings fixed above are given to the
        ' report object here.
        PTR = New IzvPreglMater(crNaslov, ImeStPr, Natpis, OEString, TipArtString)
        PTR.Text = Natpis
        PTR.OutPutNa = EkranPrinter
        PTR.Orientacija = Orient
        ' PostTekRep receives the finished command, so every parameter must already be added by
        ' this point.
        PTR.PostTekRep(Komanda)

        ' "Izlez" reports use KonsIzl and get no grouping or balance options. Every other type
        ' uses SostKons, and "Kartica" also gets the opening values through KonsDokKart.
        If KojIzv <> "Izlez" Then
            PTR.SostKons(ImeStPr, GrupPo, KojaSost, Stavki, KonsDok, Kupdob, KojIzv, VlIzl, BrBezDDV)
            If KojIzv = "Kartica" Then PTR.KonsDokKart(BrPoZemja, NovaPoTar, PocSost, PocVlez, PocIzlez)
        Else
            PTR.KonsIzl(Stavki, KonsDok, Kupdob)
        End If

        ' Prikazi receives the Denari flag before Startuvaj is called.
        PTR.Prikazi(Denari)
        PTR.Startuvaj()

        ' The form is displayed only for the output values "E" or "G". For any other value Show is
        ' not called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then PTR.Show()
    End Sub

End Class
