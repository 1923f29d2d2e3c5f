' Runs one stock-management report. Each text filter becomes a parameter of the stored procedure
' sp_Art_TopLista, where an empty string is sent as DBNull, and each DaNe flag becomes either "D"
' or DBNull. Before the command is built, the codes in Pod6, Pod7, Drugo6, Drugo7 and Dobav are
' looked up through their Baza classes so their names can appear in the report's description text,
' while most other filters are described through PopolniOpisi. The finished command is then handed
' to an IzvPreglKomerc report, which is started and, for some EkranPrinter values, shown.
Imports WTrgP.IzvPreglOpisi

Partial Public Class IzvKomerc


    ''' <summary>
    ''' Every filter arrives as text, and an empty string means the filter is not applied.
    ''' KontraPod1 to KontraPod7 pair with Pod1 to Pod7 by number, and EkranPrinter decides whether
    ''' the report form is shown at the end.
    ''' </summary>
    Public Shared Sub UpravSoZaliha(ByVal EkranPrinter As String, _
                                   ByVal OrgEd As String, _
                                   ByVal KoiOE As String, _
                                   ByVal DatOd As String, _
                                   ByVal DatDo As String, _
                                   ByVal ArtOd As String, _
                                   ByVal ArtDo As String, _
                                   ByVal ImeArtDel As String, _
                                   ByVal KupOd As String, _
                                   ByVal KupDo As String, _
                                   ByVal Dobav As String, _
                                   ByVal Grupa As String, _
                                   ByVal Podgr As String, _
                                   ByVal Lokac As String, _
                                   ByVal Brand As String, _
                                   ByVal ZBrand As String, _
                                   ByVal Pod1 As String, _
                                   ByVal Pod2 As String, _
                                   ByVal Pod3 As String, _
                                   ByVal Pod4 As String, _
                                   ByVal Pod5 As String, _
                                   ByVal Pod6 As String, _
                                   ByVal Pod7 As String, _
                                   ByVal KontraPod1 As DaNe, _
                                   ByVal KontraPod2 As DaNe, _
                                   ByVal KontraPod3 As DaNe, _
                                   ByVal KontraPod4 As DaNe, _
                                   ByVal KontraPod5 As DaNe, _
                                   ByVal KontraPod6 As DaNe, _
                                   ByVal KontraPod7 As DaNe, _
                                   ByVal TipKup As String, _
                                   ByVal Gradovi As String, _
                                   ByVal Regioni As String, _
                                   ByVal Pat As String, _
                                   ByVal Objekti As String, _
                                   ByVal KomercKako As String, _
                                   ByVal TipDokProd As String, _
                                   ByVal Drugo1 As String, _
                                   ByVal Drugo2 As String, _
                                   ByVal Drugo3 As String, _
                                   ByVal Drugo4 As String, _
                                   ByVal Drugo5 As String, _
                                   ByVal Drugo6 As String, _
                                   ByVal Drugo7 As String, _
                                   ByVal Nivo As String, _
                                   ByVal OrgEdZaliha As String, _
                                   ByVal Cena As KojaCena)

        Dim PomOpis As String
        Dim cmd As New SqlClient.SqlCommand
        Dim pReport As IzvPreglKomerc
        Dim Opisi As IzvPreglOpisi
        Dim NazivRep As String
        Dim sqlt As String
        Dim ImeRep As String
        Dim pom1, pom2, pom3, pom4, pom5 As String
        Dim pom6, pom7 As String
        Dim OpisTabela, RepNasl As String
        Dim Drugo61, Drugo72 As BazaDrugoX
        Dim PodDrugo6 As BazaKDrugo6
        Dim PodDrugo7 As BazaKDrugo7
        Dim KomintDobav As BazaKomint
        ' Left unassigned here; it is handed to PopolniOpisi, and the report receives whatever the
        ' variable holds after that call.
        Dim FlaOpisi() As String
        ' The same Greska variable is passed to every Podigni lookup below and is not read
        ' afterwards. A failed lookup therefore only drops its description line; it does not stop
        ' the report.
        Dim Greska As Greski

        ' NazivRep and ImeRep go to the IzvPreglKomerc constructor together with RepNasl, which is
        ' also used as the form's Text.
        NazivRep = "crUpavsoZaliha"
        sqlt = "sp_Art_TopLista"
        ImeRep = "UpravSoZaliha"
        RepNasl = "UPRAVUVAWE SO ZALIHA"
        ' OpisTabela and PomOpis collect description lines. Each line is prefixed with vbCrLf, and
        ' the leading break is removed by Trim when the report is constructed.
        OpisTabela = ""
        PomOpis = ""
        pom1 = ""
        pom2 = ""
        pom3 = ""
        pom4 = ""
        pom5 = ""
        pom6 = ""
        pom7 = ""
        Dim CenaBr As String = "1"


        ' A flag becomes "D" only when it equals DaNe.Da. Any other value leaves the empty string,
        ' which the command later sends as DBNull for the matching @KFPod parameter.
        If KontraPod1 = DaNe.Da Then
            pom1 = "D"
        End If

        If KontraPod2 = DaNe.Da Then
            pom2 = "D"
        End If

        If KontraPod3 = DaNe.Da Then
            pom3 = "D"
        End If

        If KontraPod4 = DaNe.Da Then
            pom4 = "D"
        End If

        If KontraPod5 = DaNe.Da Then
            pom5 = "D"
        End If

        If KontraPod6 = DaNe.Da Then
            pom6 = "D"
        End If

        If KontraPod7 = DaNe.Da Then
            pom7 = "D"
        End If

        If Cena = KojaCena.Osnovna Then
            CenaBr = "3"
        ElseIf Cena = KojaCena.SoRabat Then
            CenaBr = "2"
        End If

        ' Looks up the Pod6 code only when one is given. Example: Pod6 "12" with KontraPod6 =
        ' DaNe.Da and a found record named N adds the line "bez 12  N"; without the flag the line
        ' is "12  N". If Podigni does not return True, no line is added, but the code is still
        ' sent as @Pod6.
        If Pod6 <> "" Then
            PodDrugo6 = New BazaKDrugo6
            If PodDrugo6.Podigni(Pod6, WTrgP.PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod6 = DaNe.Da Then
                    OpisTabela = OpisTabela & vbCrLf & "bez " & Pod6 & "  " & PodDrugo6.Ime
                Else
                    OpisTabela = OpisTabela & vbCrLf & Pod6 & "  " & PodDrugo6.Ime
                End If
            End If
        End If

        ' Same lookup and "bez " prefix rule as for Pod6, applied to Pod7 through BazaKDrugo7.
        If Pod7 <> "" Then
            PodDrugo7 = New BazaKDrugo7
            If PodDrugo7.Podigni(Pod7, WTrgP.PodigniOpcii.Postoecki, Greska) = True Then
                If KontraPod7 = DaNe.Da Then
                    OpisTabela = OpisTabela & vbCrLf & "bez " & Pod7 & "  " & PodDrugo7.Ime
                Else
                    OpisTabela = OpisTabela & vbCrLf & Pod7 & "  " & PodDrugo7.Ime
                End If
            End If
        End If

        ' BazaDrugoX is used for more than one Drugo value, so KoeDrugo is set to "6" before
        ' Podigni. No "bez " prefix is added here, because the Drugo filters have no KontraPod
        ' flag.
        If Drugo6 <> "" Then
            Drugo61 = New BazaDrugoX
            Drugo61.KoeDrugo = "6"
            If Drugo61.Podigni(Drugo6, WTrgP.PodigniOpcii.Postoecki, Greska) = True Then
                OpisTabela = OpisTabela & vbCrLf & Drugo6 & " " & Drugo61.Ime
            End If
        End If

        ' Same as for Drugo6, with KoeDrugo set to "7". Drugo1 to Drugo5 are not looked up here
        ' and reach the description only through PopolniOpisi.
        If Drugo7 <> "" Then
            Drugo72 = New BazaDrugoX
            Drugo72.KoeDrugo = "7"
            If Drugo72.Podigni(Drugo7, WTrgP.PodigniOpcii.Postoecki, Greska) = True Then
                OpisTabela = OpisTabela & vbCrLf & Drugo7 & " " & Drugo72.Ime
            End If
        End If


        ' The supplier name goes into PomOpis, the second description passed to the report, rather
        ' than into OpisTabela. The same Dobav code is also sent to the procedure as @Kto.
        If Dobav <> "" Then
            KomintDobav = New BazaKomint
            If KomintDobav.Podigni(Dobav, WTrgP.PodigniOpcii.Postoecki, Greska) = True Then
                PomOpis = PomOpis & vbCrLf & "Dobavuva~: " & Dobav & " " & KomintDobav.ImeKup
            End If
        End If



        ' Uses the shared connection cn with TekOpc.TimeOutGolem as its timeout. With
        ' CommandType.StoredProcedure, SqlClient binds parameters by name, so each name below must
        ' match a parameter of sp_Art_TopLista, while the order of the Add calls does not matter.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sqlt

            ' Each IIf maps an empty filter to DBNull. IIf evaluates both branches, so ObjVoInt or
            ' ObjVoDate runs on the text even when it is empty, and that result is then discarded.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))

            ' Article, customer, group, subgroup and location codes are sent as text without
            ' conversion; brand, Pod and Drugo codes go through ObjVoInt.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", IIf(ImeArtDel = "", DBNull.Value, ImeArtDel)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            ' The supplier filter Dobav is sent under the parameter name @Kto.
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", IIf(ZBrand = "", DBNull.Value, ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod1", IIf(Pod1 = "", DBNull.Value, ObjVoInt(Pod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod2", IIf(Pod2 = "", DBNull.Value, ObjVoInt(Pod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod3", IIf(Pod3 = "", DBNull.Value, ObjVoInt(Pod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod4", IIf(Pod4 = "", DBNull.Value, ObjVoInt(Pod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod5", IIf(Pod5 = "", DBNull.Value, ObjVoInt(Pod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod6", IIf(Pod6 = "", DBNull.Value, ObjVoInt(Pod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod7", IIf(Pod7 = "", DBNull.Value, ObjVoInt(Pod7))))


            ' Example: with KontraPod1 = DaNe.Da, pom1 is "D" and @KFPod1 gets "D"; otherwise
            ' @KFPod1 is DBNull. The same pattern repeats for @KFPod2 to @KFPod7.
            If pom1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", pom1))
            End If

            If pom2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", pom2))
            End If

            If pom3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", pom3))
            End If

            If pom4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", pom4))
            End If

            If pom5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", pom5))
            End If

            If pom6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", pom6))
            End If

            If pom7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", pom7))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Pat)))
            ' KomercKako is the only value sent without the empty-to-DBNull mapping, so an empty
            ' value reaches the procedure as an empty string, not as NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(Objekti = "", DBNull.Value, ObjVoInt(Objekti))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(Drugo5 = "", DBNull.Value, ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(Drugo6 = "", DBNull.Value, ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(Drugo7 = "", DBNull.Value, ObjVoInt(Drugo7))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            ' OrgEdZaliha is sent as @ZalihaOdOE, separately from the @Sifra_OE value built from
            ' OrgEd.
            .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOdOE", IIf(OrgEdZaliha = "", DBNull.Value, OrgEdZaliha)))

        End With

        ' Trim strips the leading vbCrLf that every appended description line starts with, so the
        ' first line is not blank. If no lookup succeeded, both descriptions are empty strings.
        pReport = New IzvPreglKomerc(NazivRep, ImeRep, RepNasl, OpisTabela.Trim, PomOpis.Trim)

        ' The flag is set on the report before PopolniOpisi runs; the array itself is assigned
        ' afterwards.
        pReport.ImaFlaOpisi = True
        Opisi = New IzvPreglOpisi
        ' The arguments are positional, so each value, empty string and DaNe.Ne placeholder must
        ' stay in the order PopolniOpisi expects. Pod1 to Pod5 travel with their own KontraPod
        ' flags, while Brand, ZBrand, Lokac, Nivo and Drugo1 to Drugo5 are each paired with
        ' DaNe.Ne. ImeArtDel, Dobav, Pod6, Pod7, Drugo6, Drugo7 and OrgEdZaliha are not passed;
        ' Dobav, Pod6, Pod7, Drugo6 and Drugo7 are described through OpisTabela and PomOpis
        ' instead.
        PopolniOpisi(OrgEd, _
                     KoiOE, _
                     "", _
                     DatOd, _
                     DatDo, _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     ArtOd, _
                     ArtDo, _
                     "", _
                     WTrgP.DaNe.Ne, _
                     KupOd, _
                     WTrgP.DaNe.Ne, _
                     KupDo, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     WTrgP.DaNe.Ne, _
                     "", _
                     "", _
                     WTrgP.DaNe.Ne, _
                     Grupa, _
                     "", _
                     WTrgP.DaNe.Ne, _
                     Podgr, _
                     "", _
                     WTrgP.DaNe.Ne, _
                     TipKup, _
                     "", _
                     "", _
                     TipDokProd, _
                     "", _
                     "", _
                     "", _
                     Brand, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     Pod1, _
                     KontraPod1, _
                     "", _
                     Pod2, _
                     KontraPod2, _
                     "", _
                     Pod3, _
                     KontraPod3, _
                     "", _
                     Pod4, _
                     KontraPod4, _
                     "", _
                     Pod5, _
                     KontraPod5, _
                     "", _
                     ZBrand, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     "", _
                     WTrgP.DaNe.Ne, _
                     Pat, _
                     Lokac, _
                     WTrgP.DaNe.Ne, _
                     Nivo, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     WTrgP.DaNe.Ne, _
                     Gradovi, _
                     "", _
                     WTrgP.DaNe.Ne, _
                     Regioni, _
                     Drugo1, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     Drugo2, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     Drugo3, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     Drugo4, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     Drugo5, _
                     WTrgP.DaNe.Ne, _
                     "", _
                     "", _
                     WTrgP.DaNe.Ne, _
                     "", _
                     "", _
                     WTrgP.DaNe.Ne, _
                             "", _
                             "", _
                             "", _
                             "", _
                             "", _
                             "", _
                             KomercKako, _
                             "", _
                             "", _
                             "", _
                             Objekti, _
                             "", _
                             "", _
                     WTrgP.DaNe.Ne, _
                     "", _
                     FlaOpisi, _
                     "", _
                     "")

        ' Assigned after PopolniOpisi, so the report gets FlaOpisi as that call leaves it.
        pReport.FlaOpisi = FlaOpisi
        pReport.Text = RepNasl
        pReport.OutPutNa = EkranPrinter
        ' The complete command is handed to the report before Startuvaj, which is called only
        ' after FlaOpisi, Text and OutPutNa have been set.
        pReport.PostTekRep(cmd)
        pReport.Startuvaj()

        ' Show is called only when EkranPrinter is "E" or "G". For any other value the report is
        ' started, but no form is shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            pReport.Show()
        End If
    End Sub

End Class
