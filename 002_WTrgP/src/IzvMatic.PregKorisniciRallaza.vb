' Builds and runs overview reports. Each method follows the same sequence. It fills a SqlCommand
' for a stored procedure on the shared connection cn, and optionally adds filter parameters and
' header text (RepInfo for the selection, RepUslov for extra conditions). It then creates a report
' form (IzvPreglMatic or IzvPreglOpst) and hands it the command with PostTekRep. Any ordering is
' applied before Startuvaj, and the form is shown only for output codes "E" or "G". Empty string
' arguments mean "no filter" and are sent to the procedure as DBNull.
Imports System.Data.SqlClient

Partial Public Class IzvMatic

#Region "Deklaracii"
#End Region

    ''' <summary>
    ''' Entry-count report. The organisational unit and Kapija are optional filters, and the date
    ''' range is always sent. It uses the large timeout TimeOutGolem rather than TimeOutStd, and
    ''' always groups with the fixed code "X".
    ''' </summary>
    Public Shared Sub PregBrojacVlezDen(ByVal EkranPrinter As String, _
                                ByVal OrgEd As String, ByVal Kapija As String, _
                                ByVal DatumOD As Date, ByVal DatumDo As Date)

        Dim cm As New SqlCommand
        Dim Rep1 As IzvPreglMatic
        Dim RepName As String = "crPreglOperatori"
        Dim SPName As String = "sp_PreglBrojacVlezDen"
        Dim RepTitle As String = "PREGLED NA BR. NA VLEZOVI"
        Dim RepInfo As String = ""
        Dim RepUslov As String = ""
        Dim PodredBy As String = "X"
        Dim Oe As BazaOrgEd
        Dim f As Boolean
        Dim g As Greski

        ' The unit's name goes into the header only when Podigni returns True. If the lookup
        ' fails, the header stays empty but the @Sifra_Oe filter is still sent. For example, OrgEd
        ' "5" with a found unit gives RepInfo "5 " followed by ImeOE.
        If OrgEd <> "" Then
            Oe = New BazaOrgEd
            If Oe.Podigni(OrgEd, PodigniOpcii.Postoecki, g) Then
                RepInfo = RepInfo & OrgEd & " " & Oe.ImeOE
            End If
        End If

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName

            ' An empty OrgEd sends DBNull so the procedure receives no unit filter. Any other
            ' value is converted to an integer before sending.
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            End If
            If Kapija <> "" Then
                .Parameters.Add(New SqlParameter("@Kapija", Kapija))
            Else
                .Parameters.Add(New SqlParameter("@Kapija", DBNull.Value))
            End If
            ' For a StoredProcedure command, SqlClient binds parameters by name, so adding
            ' @DatumDo before @DatumOd does not swap them.
            .Parameters.Add(New SqlParameter("@DatumDo", DatumDo))
            .Parameters.Add(New SqlParameter("@DatumOd", DatumOD))
        End With
#End Region

        ' The command must be passed with PostTekRep before GrpBy and Startuvaj, since those run
        ' against the report that already holds it.
        Rep1 = New IzvPreglMatic(RepName, SPName, RepTitle, RepInfo, RepUslov)
        Rep1.Text = RepTitle
        Rep1.OutPutNa = EkranPrinter
        Rep1.PostTekRep(cm)

        'Podredbi ******************************************************************
        Rep1.GrpBy(PodredBy)
        'End Podredbi **************************************************************

        Rep1.Startuvaj()
        ' For any other EkranPrinter value the form is not shown after Startuvaj. Because Or is
        ' not short-circuiting, both comparisons are always evaluated.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep1.Show()


    End Sub
    ''' <summary>
    ''' Customer report with many optional filters. Empty strings disable a filter, and "S" means
    ''' "all" for Aktiven and Tuzen. The same values drive both the header text and the procedure
    ''' parameters, so a new filter needs changes in both regions.
    ''' </summary>
    Public Shared Sub PregKorisniciRallaza(ByVal EkranPrinter As String, _
                        ByVal OrgEd As String, ByVal GOrgEd As String, _
                        ByVal Kom As String, ByVal Aktiven As String, _
                        ByVal Podred As Podreduvanje, _
                        ByVal TipKartKor As String, _
                        ByVal KorOd As String, ByVal KorDo As String, _
                        ByVal DatZacOd As String, ByVal DatZacDo As String, _
                        ByVal KorSoProm As DaNe, _
                        ByVal DatPromOd As String, ByVal DatPromDo As String, _
                        ByVal DenOd As String, ByVal DenDo As String, _
                        ByVal MesOd As String, ByVal MesDo As String, _
                        ByVal PromOd As String, ByVal PromDo As String, _
                        ByVal KakovRep As KakovReport, _
                        ByVal OePodigni As String, _
                        ByVal SiteDatAkt As Boolean, ByVal DatAktOd As Date, ByVal DatAktDo As Date, _
                        ByVal Tuzen As String)

        Dim cm As New SqlCommand
        Dim cmDataOvaa As New SqlCommand
        Dim Rep1 As IzvPreglMatic
        Dim RepName As String = "crPregledKorisnici"
        Dim SPName As String = "sp_PreglKorRallazaStand"
        Dim RepTitle As String = "PREGLED NA KORISNICI"
        Dim RepInfo As String = ""
        Dim RepUslov As String = ""
        Dim PodredBy As String = ""
        ' The KorSoOE setting decides which unit code is used to look up a customer's name in the
        ' From/To blocks below.
        Dim SoddelOE As String = TekParam.ZemiStr("KorSoOE")
        ' Both ordering codes default to "S", and the later branches may overwrite them. The final
        ' values are sent to the procedure and passed again to PregKor.
        Dim PodredByKor As String = "S" 'Po sifra
        Dim PodredByProm As String = "S" 'Po sifra

        ' The short variant only swaps the procedure name. Both variants receive the identical
        ' parameter list built below.
        If KakovRep = KakovReport.Skraten Then _
            SPName = "sp_PreglKorRallazaSkr"

        ' PoIme maps to "A" and PoKomintent to "K". Any other Podreduvanje value keeps the default
        ' "S".
        If Podred = Podreduvanje.PoIme Then
            PodredByKor = "A"
        ElseIf Podred = Podreduvanje.PoKomintent Then
            PodredByKor = "K"
        End If

        ' DaNe.Da maps to "P" and DaNe.Ne to "N". Any other value keeps "S", which is sent as
        ' @KorSoPromet.
        If KorSoProm = DaNe.Da Then
            PodredByProm = "P"
        ElseIf KorSoProm = DaNe.Ne Then
            PodredByProm = "N"
        End If

#Region "Kriteriumi"
        ' DajKoment and PolniKoment must run before sInfo is read. Only the unit, group unit and
        ' Kom arguments are passed non-empty. sInfo(0) seeds RepInfo and sInfo(1) seeds PodredBy,
        ' each only when it is not Nothing.
        DajKoment(OrgEd, "", GOrgEd, "", "", "", "", Kom, "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)
        If Not sInfo(0) Is Nothing Then RepInfo = sInfo(0).Trim
        If Not sInfo(1) Is Nothing Then PodredBy = sInfo(1).Trim

        ' When KorSoOE is not "D" and no unit was chosen, the customer is looked up under the
        ' fixed unit code "1". Otherwise it is looked up under OrgEd, which may be empty when
        ' KorSoOE is "D". The unit line is added here only when OrgEd is given.
        If KorOd <> "" Then 'Od korisnik
            Dim KK As New BazaKartKor
            Dim Op As BazaOrgEd
            Dim f As Boolean
            Dim g As Greski
            If SoddelOE <> "D" AndAlso OrgEd = "" Then
                If KK.Podigni("1", KorOd, PodigniOpcii.Postoecki, g) Then _
                    RepInfo = RepInfo & vbNewLine & "od " & KorOd & " " & KK.ImeKor
            Else
                If KK.Podigni(OrgEd, KorOd, PodigniOpcii.Postoecki, g) Then _
                    RepInfo = RepInfo & vbNewLine & "od " & KorOd & " " & KK.ImeKor
                If OrgEd <> "" Then
                    Op = New BazaOrgEd
                    If Op.Podigni(OrgEd, PodigniOpcii.Postoecki, g) Then _
                        RepInfo = RepInfo & vbNewLine & "Org. ed.: " & OrgEd & " " & Op.ImeOE
                End If
            End If
        End If

        ' The To customer is appended on the same header line with " do ". The unit line is added
        ' here only when KorOd was empty, so it never appears twice.
        If KorDo <> "" Then 'Do korisnik
            Dim KK As New BazaKartKor
            Dim Op As BazaOrgEd
            Dim f As Boolean
            Dim g As Greski
            If SoddelOE <> "D" AndAlso OrgEd = "" Then
                If KK.Podigni("1", KorDo, PodigniOpcii.Postoecki, g) Then _
                    RepInfo = RepInfo & " do " & KorDo & " " & KK.ImeKor
            Else
                If KK.Podigni(OrgEd, KorDo, PodigniOpcii.Postoecki, g) Then _
                    RepInfo = RepInfo & " do " & KorDo & " " & KK.ImeKor
                If OrgEd <> "" Then
                    Op = New BazaOrgEd
                    If KorOd = "" AndAlso Op.Podigni(OrgEd, PodigniOpcii.Postoecki, g) Then _
                        RepInfo = RepInfo & vbNewLine & "Org. ed.: " & OrgEd & " " & Op.ImeOE
                End If
            End If
        End If

        ' "D" and "N" add a header line. "S" or any other value adds nothing, and only "S" becomes
        ' DBNull in @Aktiven.
        If Aktiven = "D" Then 'Aktiven
            RepInfo = RepInfo & vbNewLine & "AKTIVNI"
        ElseIf Aktiven = "N" Then
            RepInfo = RepInfo & vbNewLine & "NEAKTIVNI"
        End If

        ' The line is added when either bound is given, and both bounds are printed through
        ' DateTimeVoDat even if one of them is empty.
        If DatPromOd <> "" OrElse DatPromDo <> "" Then 'Promet vo periodot
            RepInfo = RepInfo & vbNewLine & "promet od " & Konv.DateTimeVoDat(DatPromOd) & " do " & Konv.DateTimeVoDat(DatPromDo)
        End If

        ' Amounts are printed exactly as typed. They use the same "promet od" label as the
        ' date-range line, so both lines can appear together.
        If PromOd <> "" OrElse PromDo <> "" Then 'Promet od/do
            RepInfo = RepInfo & vbNewLine & "promet od " & PromOd & " do " & PromDo
        End If

        ' The card type's name goes into RepUslov, not RepInfo, and only when the lookup succeeds.
        If TipKartKor <> "" Then 'Tip kartica korisnik
            Dim TK As New BazaTipKartKor
            Dim Op As BazaOrgEd
            Dim f As Boolean
            Dim g As Greski
            If TK.Podigni(TipKartKor, PodigniOpcii.Postoecki, g) Then _
                RepUslov = RepUslov & vbNewLine & TipKartKor & " " & TK.Ime
        End If

        If DatZacOd <> "" OrElse DatZacDo <> "" Then 'Dat. zacl.
            RepUslov = RepUslov & vbNewLine & "za~leneti od " & Konv.DateTimeVoDat(DatZacOd) & " do " & Konv.DateTimeVoDat(DatZacDo)
        End If

        ' The birthday day and month text is added only for the bounds that were given.
        If DenOD <> "" OrElse DenDo <> "" Then 'Den i mesec raganje
            RepUslov = RepUslov & vbNewLine & "(den) rodeni od " & DenOD & " do " & DenDo
        End If
        If MesOd <> "" OrElse MesDo <> "" Then
            RepUslov = RepUslov & vbNewLine & "(mesec) rodeni od " & MesOd & " do " & MesDo
        End If

        ' Adds the unit chosen for Podigni to the header, but only if that unit is found.
        If OePodigni <> "" Then 'Org Ed. pod Podigni
            Dim Op As BazaOrgEd
            Dim f As Boolean
            Dim g As Greski
            Op = New BazaOrgEd
            If Op.Podigni(OePodigni, PodigniOpcii.Postoecki, g) Then _
                RepInfo = RepInfo & vbNewLine & "Podigni vo: " & OePodigni & " " & Op.ImeOE
        End If

        ' The label text comes from the resOpisi resources "akt-od" and "p-do". The dates are
        ' concatenated using the default Date-to-string conversion.
        If SiteDatAkt = False Then _
            RepUslov = RepUslov & vbNewLine & resOpisi.GetStrRob("akt-od") & CDate(Konv.ObjVoDate(DatAktOd)) & resOpisi.GetStrRob("p-do") & CDate(Konv.ObjVoDate(DatAktDo))

        ' Same convention as Aktiven: "D" and "N" add text, and "S" becomes DBNull in @Tuzen.
        If Tuzen = "D" Then 'Tuzen
            RepUslov = RepUslov & vbNewLine & "TU@ENI"
        ElseIf Tuzen = "N" Then
            RepUslov = RepUslov & vbNewLine & "NETU@ENI"
        End If
#End Region

#Region "SQL Komanda"
        ' This report uses the standard timeout, unlike the entry-count and production-process
        ' reports, which use TimeOutGolem.
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", Konv.ObjVoInt(GOrgEd)))
            End If
            If Kom = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            End If
            ' IIf returns Object, so DBNull and a string can share one expression. Only the exact
            ' value "S" is turned into DBNull.
            .Parameters.Add(New SqlParameter("@Aktiven", IIf(Aktiven = "S", DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlParameter("@Podred", PodredByKor))
            If TipKartKor = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", Konv.ObjVoInt(TipKartKor)))
            End If
            ' IIf evaluates both branches every time. The Konv conversions below therefore also
            ' run on empty strings, and their result is discarded, so those converters must accept
            ' "" without failing.
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", IIf(KorOd = "", DBNull.Value, KorOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", IIf(KorDo = "", DBNull.Value, KorDo)))
            .Parameters.Add(New SqlParameter("@Dat_Zacl_Od", IIf(DatZacOd = "", DBNull.Value, Konv.ObjVoDate(DatZacOd))))
            .Parameters.Add(New SqlParameter("@Dat_Zacl_Do", IIf(DatZacDo = "", DBNull.Value, Konv.ObjVoDate(DatZacDo))))
            .Parameters.Add(New SqlParameter("@KorSoPromet", PodredByProm))
            .Parameters.Add(New SqlParameter("@Dat_Promet_Od", IIf(DatPromOd = "", DBNull.Value, Konv.ObjVoDate(DatPromOd))))
            .Parameters.Add(New SqlParameter("@Dat_Promet_Do", IIf(DatPromDo = "", DBNull.Value, Konv.ObjVoDate(DatPromDo))))
            .Parameters.Add(New SqlParameter("@Den_Raganje_Od", IIf(DenOD = "", DBNull.Value, Konv.ObjVoInt(DenOD))))
            .Parameters.Add(New SqlParameter("@Den_Raganje_Do", IIf(DenDo = "", DBNull.Value, Konv.ObjVoInt(DenDo))))
            .Parameters.Add(New SqlParameter("@Mesec_Raganje_Od", IIf(MesOd = "", DBNull.Value, Konv.ObjVoInt(MesOd))))
            .Parameters.Add(New SqlParameter("@Mesec_Raganje_Do", IIf(MesDo = "", DBNull.Value, Konv.ObjVoInt(MesDo))))
            ' Turnover bounds are sent as decimals, while birth day and month bounds are sent as
            ' integers.
            .Parameters.Add(New SqlParameter("@Promet_Od", IIf(PromOd = "", DBNull.Value, Konv.ObjVoDec(PromOd))))
            .Parameters.Add(New SqlParameter("@Promet_Do", IIf(PromDo = "", DBNull.Value, Konv.ObjVoDec(PromDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Podigni", IIf(OePodigni = "", DBNull.Value, Konv.ObjVoInt(OePodigni))))
            ' When every activity date is wanted, both parameters are left out entirely rather
            ' than sent as DBNull.
            If SiteDatAkt = False Then
                .Parameters.Add(New SqlParameter("@Datum_Akt_Od", DatAktOd))
                .Parameters.Add(New SqlParameter("@Datum_Akt_Do", DatAktDo))
            End If
            .Parameters.Add(New SqlParameter("@Tuzen", IIf(Tuzen = "S", DBNull.Value, Tuzen)))
        End With
#End Region

        ' Trim strips the leading vbNewLine left when the first entry was appended to an empty
        ' string. For example, "" followed by a newline and "AKTIVNI" becomes "AKTIVNI".
        Rep1 = New IzvPreglMatic(RepName, SPName, RepTitle, RepInfo.Trim, RepUslov.Trim)
        Rep1.Text = RepTitle
        Rep1.OutPutNa = EkranPrinter
        ' PregKor receives the same ordering and turnover codes that were sent to the procedure,
        ' so the report groups the rows the same way they were selected.
        Rep1.PostTekRep(cm)

        'Podredbi ******************************************************************
        Rep1.PregKor(PodredByKor, PodredByProm)
        'End Podredbi **************************************************************

        Rep1.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep1.Show()

    End Sub

    ''' <summary>
    ''' A parameterless listing on IzvPreglOpst with empty header texts. RepName "crNemaTakov" is
    ''' shared by most of the simple reports here, which differ only in procedure name and title.
    ''' </summary>
    Public Shared Sub PregDefNormi(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniDefNormi"
        Dim RepTitle As String = "PREGLED NA DEFINICII ZA NORMI"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Same parameterless pattern as PregDefNormi, changing only the procedure name and title.
    ''' </summary>
    Public Shared Sub PregRabNalPPFazi(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniRabNalPPFazi"
        Dim RepTitle As String = "PREGLED PROIZ. FAZI PO RABOTEN NALOG"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Unlike its neighbours, this report uses IzvPreglMatic, and its title comes from the resource
    ''' "rt-preglopermas" converted to upper case.
    ''' </summary>
    Public Shared Sub PregOperaciiNaMasini(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglMatic
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniOperaciiNaMasini"
        Dim RepTitle As String = resOpisi.GetStrRob("rt-preglopermas").ToUpper

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglMatic(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Same parameterless IzvPreglOpst pattern, differing only in procedure and title.
    ''' </summary>
    Public Shared Sub PregPriciniZastoj(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniPriciniZaZastoj"
        Dim RepTitle As String = "PREGLED NA PRI~INI ZA ZASTOJ"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Same parameterless IzvPreglOpst pattern, differing only in procedure and title.
    ''' </summary>
    Public Shared Sub PregMasini(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniMasina"
        Dim RepTitle As String = "PREGLED NA MA{INI"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Same parameterless IzvPreglOpst pattern, differing only in procedure and title.
    ''' </summary>
    Public Shared Sub PregLinii(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniLinii"
        Dim RepTitle As String = "PREGLED NA LINII"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Same parameterless IzvPreglOpst pattern, differing only in procedure and title.
    ''' </summary>
    Public Shared Sub PregZastoi(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniZastoi"
        Dim RepTitle As String = "PREGLED NA ZASTOI"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub
    ''' <summary>
    ''' Same parameterless IzvPreglOpst pattern, differing only in procedure and title.
    ''' </summary>
    Public Shared Sub PreglArtTros(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepName As String = "crNemaTakov"
        Dim SPName As String = "sp_PodigniArtTros"
        Dim RepTitle As String = "PREGLED NA TRO[OSCI PO ARTIKLI"

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region
        Rep = New IzvPreglOpst(RepName, SPName, RepTitle, "", "")
        Rep.Text = RepTitle
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cm)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub
    ''' <summary>
    ''' Parameterless like the listings above, but it uses IzvPreglMatic with its own report name
    ''' and the large TimeOutGolem timeout. No ordering is applied before Startuvaj.
    ''' </summary>
    Public Shared Sub PreglProizProces(ByVal EkranPrinter As String)

        Dim cm As New SqlCommand
        Dim Rep1 As IzvPreglMatic
        Dim RepName As String = "crPrProizProces"
        Dim SPName As String = "sp_PregledProizProces"
        Dim RepTitle As String = "PREGLED NA PROIZVODNI PROCESI"
        Dim RepInfo As String = ""
        Dim RepUslov As String = ""

#Region "SQL Komanda"
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
        End With
#End Region

        Rep1 = New IzvPreglMatic(RepName, SPName, RepTitle, RepInfo, RepUslov)
        Rep1.Text = RepTitle
        Rep1.OutPutNa = EkranPrinter
        Rep1.PostTekRep(cm)

        Rep1.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep1.Show()

    End Sub


End Class
