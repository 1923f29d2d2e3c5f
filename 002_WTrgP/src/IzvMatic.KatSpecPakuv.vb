' Builds and launches report forms from stored procedures, with one shared Sub per report.
' KatSpecPakuv and PregKomintEtikPec turn filter strings into procedure parameters, sending DBNull
' for each empty filter. KatSpecPakuv also looks up codes to build readable header text. The
' parameterless Subs only set the procedure name and a title. Each Sub follows the same order:
' build the SqlCommand on the shared connection cn, construct the form, set Text and OutPutNa,
' pass the command with PostTekRep, call Startuvaj, and call Show only when EkranPrinter is "E" or
' "G".
Imports System.Data.SqlClient
Partial Public Class IzvMatic

    ''' <summary>
    ''' Every filter is a string, and an empty string means no filter; none of them is checked for
    ''' Nothing before the comparisons with "". The lookups below fill the header texts, and the
    ''' command gets one parameter per filter, so a new filter needs a lookup branch, a parameter
    ''' and possibly a form call.
    ''' </summary>
    Public Shared Sub KatSpecPakuv(ByVal EkranPrinter As String, _
                           ByVal ArtOd As String, ByVal ArtDo As String, _
                           ByVal Dob As String, ByVal Gr As String, ByVal Podg As String, _
                           ByVal Brand As String, ByVal ZBrand As String, ByVal Div As String, _
                           ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, _
                           ByVal APod4 As String, ByVal APod5 As String, ByVal APod6 As String, _
                           ByVal APod7 As String, ByVal TipMat As String, ByVal Lok As String)

        ' The command is configured here and handed unexecuted to the form through PostTekRep;
        ' this method never executes it.
        Dim CmdPreglKomint As New SqlCommand
        Dim [In] As IzvPreglMatic
        ' The report title is used both as a constructor argument and as the form's Text.
        Dim SelectBaza As String
        Dim GrOpis As String
        ' One error holder is reused by every Podigni lookup, so after the lookups it reflects
        ' only the last one made. Nothing here reads it, and a failed lookup only leaves its
        ' header text out.
        Dim GreskaVoPodignuvanje As Greski
        ' Opis12 collects the lookups for APod1 to APod4, and Opis1 collects those for APod5 to
        ' APod7. Both go to the form's Opis12 method as two separate texts.
        Dim Opis12 As String
        Dim Opis1 As String
        Dim SoNaslov As String

        Dim CrReport As String
        Dim DataReportSel As String
        Dim DataReportDet As String

        ' DataReportSel runs through the command, while DataReportDet is passed to the form
        ' constructor. The two procedure names have distinct roles and should not be swapped.
        CrReport = "crKatSpecPakuv"
        DataReportSel = "sp_KatSpecPakuv_Pregled"
        DataReportDet = "sp_PreglKatSpecPakuv"

        SelectBaza = "PROIZVODSTVENA SPECIFIKACIJA"

        GrOpis = ""
        SoNaslov = ""
        Opis12 = ""
        Opis1 = ""

        ' A global parameter string read once per call and handed unchanged to PrikPoSo; this
        ' method does not interpret it.
        Dim PrikPodZaSo As String = TekParam.ZemiStr("SpecPakuv_NaEdProizv")


        ' GrOpis gets the article range, then group and subgroup on new lines, each as code plus
        ' name when the lookup succeeds. For example, ArtOd "100" named A and ArtDo "200" named B
        ' give "100 A do 200 B".
        If ArtOd <> "" Then
            Dim BazaArtOd As New BazaArtikl
            If BazaArtOd.Podigni(ArtOd, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                GrOpis = ArtOd & " " & BazaArtOd.ImeArt
            End If
        End If

        ' If only ArtDo is given, or the ArtOd lookup fails, GrOpis starts with " do …". The Trim
        ' at construction removes that leading space.
        If ArtDo <> "" Then
            Dim BazaArtDo As New BazaArtikl
            If BazaArtDo.Podigni(ArtDo, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                GrOpis = GrOpis & " do " & ArtDo & " " & BazaArtDo.ImeArt
            End If
        End If


        ' Group and subgroup lines are prefixed with vbCrLf even when GrOpis is still empty.
        ' String.Trim later strips that leading line break, because CR and LF count as whitespace.
        If Gr <> "" Then
            Dim BazaGrp As New BazaGrupi
            If BazaGrp.Podigni(Gr, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                GrOpis = GrOpis & vbCrLf & Gr & " " & BazaGrp.ImeGrupa
            End If
        End If

        If Podg <> "" Then
            Dim BazaPodgp As New BazaPodgrupi
            If BazaPodgp.Podigni(Podg, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                GrOpis = GrOpis & vbCrLf & Podg & " " & BazaPodgp.ImePodGr
            End If
        End If


        ' The Dob lookup adds only the trimmed name, without the code, unlike the other lookups.
        ' The brand lines are then appended after vbCrLf.
        If Dob <> "" Then
            Dim BazaDob As New BazaKomint
            If BazaDob.Podigni(Dob, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                SoNaslov = SoNaslov & BazaDob.ImeKup.Trim
            End If
        End If

        If Brand <> "" Then
            Dim BazaBr As New BazaBrand
            If BazaBr.Podigni(Brand, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                SoNaslov = SoNaslov & vbCrLf & Brand & " " & BazaBr.ImeBrend
            End If
        End If

        ' ZBrand is looked up through the same BazaBrand type as Brand. Only its parameter name
        ' differs below.
        If ZBrand <> "" Then
            Dim BazaBr As New BazaBrand
            If BazaBr.Podigni(ZBrand, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                SoNaslov = SoNaslov & vbCrLf & ZBrand & " " & BazaBr.ImeBrend
            End If
        End If

        ' Each BazaDrugoX instance gets KoeDrugo set before Podigni is called, selecting which of
        ' the seven lists is searched. APod1 starts Opis12 without a line break, and APod2 to
        ' APod4 follow on new lines.
        If APod1 <> "" Then
            Dim BazaD1 As New BazaDrugoX
            BazaD1.KoeDrugo = "1"
            If BazaD1.Podigni(APod1, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis12 = Opis12 & APod1 & " " & BazaD1.Ime
            End If
        End If
        If APod2 <> "" Then
            Dim BazaD2 As New BazaDrugoX
            BazaD2.KoeDrugo = "2"
            If BazaD2.Podigni(APod2, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis12 = Opis12 & vbCrLf & APod2 & " " & BazaD2.Ime
            End If
        End If
        If APod3 <> "" Then
            Dim BazaD3 As New BazaDrugoX
            BazaD3.KoeDrugo = "3"
            If BazaD3.Podigni(APod3, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis12 = Opis12 & vbCrLf & APod3 & " " & BazaD3.Ime
            End If
        End If
        If APod4 <> "" Then
            Dim BazaD4 As New BazaDrugoX
            BazaD4.KoeDrugo = "4"
            If BazaD4.Podigni(APod4, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis12 = Opis12 & vbCrLf & APod4 & " " & BazaD4.Ime
            End If
        End If

        ' APod5 starts the second text, Opis1, in the same way APod1 starts Opis12. APod6 and
        ' APod7 follow after vbCrLf, and any leading break is trimmed when passed on.
        If APod5 <> "" Then
            Dim BazaD5 As New BazaDrugoX
            BazaD5.KoeDrugo = "5"
            If BazaD5.Podigni(APod5, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis1 = Opis1 & APod5 & " " & BazaD5.Ime
            End If
        End If
        If APod6 <> "" Then
            Dim BazaD6 As New BazaDrugoX
            BazaD6.KoeDrugo = "6"
            If BazaD6.Podigni(APod6, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis1 = Opis1 & vbCrLf & APod6 & " " & BazaD6.Ime
            End If
        End If
        If APod7 <> "" Then
            Dim BazaD7 As New BazaDrugoX
            BazaD7.KoeDrugo = "7"
            If BazaD7.Podigni(APod7, PodigniOpcii.Postoecki, GreskaVoPodignuvanje) Then
                Opis1 = Opis1 & vbCrLf & APod7 & " " & BazaD7.Ime
            End If
        End If


        ' This command uses the longer timeout setting, TekOpc.TimeOutGolem, as PregKomintEtikPec
        ' does; the parameterless reports use TimeOutStd.
        With CmdPreglKomint
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReportSel

            ' Every filter is always added, either with its value or as DBNull.Value, so the
            ' procedure receives the same parameter list whatever the user filled in.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("Sifra_Art_Od", DBNull.Value))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlParameter("Sifra_Art_Do", ArtDo))
            Else
                .Parameters.Add(New SqlParameter("Sifra_Art_Do", DBNull.Value))
            End If

            ' Division and the APod codes go through Konv.ObjVoInt, brands through
            ' Konv.TxtVoInt16, and article, group and subgroup codes stay as strings. A changed
            ' column type in the procedure must match these conversions.
            If Div <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            End If
            If Podg <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            End If
            If Gr <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            End If
            If Brand <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            End If
            If ZBrand <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(ZBrand)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            End If

            ' IIf is an ordinary function, so both branches are evaluated. Konv.ObjVoInt therefore
            ' also runs when the text is empty, and its result is then discarded in favour of
            ' DBNull.Value.
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@Drugo5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@Drugo6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
            ' APod7 is sent under the name "@Drugo", without a digit.
            .Parameters.Add(New SqlParameter("@Drugo", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
            ' Location and supplier code are passed as raw strings, or as DBNull when empty.
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlParameter("@Sifra_TipMat", IIf(TipMat = "", DBNull.Value, Konv.ObjVoInt(TipMat))))
        End With

        ' The trimmed header texts go in at construction, and the command follows through
        ' PostTekRep. Opis12 and PrikPoSo are then applied before Startuvaj, which runs last among
        ' the setup calls.
        [In] = New IzvPreglMatic(CrReport, DataReportDet, SelectBaza, GrOpis.Trim, SoNaslov.Trim)
        [In].Text = SelectBaza
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPreglKomint)
        [In].Opis12(Opis12.Trim, Opis1.Trim)

        [In].PrikPoSo(PrikPodZaSo)


        ' This report calls Startuvaj with an empty-string argument; the other Subs call it
        ' without arguments.
        [In].Startuvaj("")
        ' For any EkranPrinter value other than "E" or "G", the form is started but Show is never
        ' called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If


    End Sub

    ''' <summary>
    ''' A report with no filters: the command carries only the procedure name, and the header texts
    ''' passed to the form are empty.
    ''' </summary>
    Public Shared Sub PreglPlanPatnik(ByVal EkranPrinter As String)

        Dim CmdPrPlanPat As New SqlCommand
        Dim [In] As IzvPreglMatic


        Dim CrReport As String
        Dim DataReportSel As String
        Dim Naslov As String

        ' The same procedure name is used as the command text and as the data-report argument of
        ' the constructor.
        CrReport = "crPrNemaTakov"
        DataReportSel = "sp_PodigniPlanMesPodelPatnik"

        Naslov = "PLAN NA PATNIK ZA GRUPA PROIZVODI"


        With CmdPrPlanPat
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReportSel
        End With

        [In] = New IzvPreglMatic(CrReport, DataReportSel, Naslov, "", "")
        [In].Text = Naslov
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPrPlanPat)
        [In].Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If


    End Sub


    ''' <summary>
    ''' Builds exactly the same command, report name and title as PreglPlanPatnik, using
    ''' sp_PodigniPlanMesPodelPatnik and crPrNemaTakov. Changing either method does not affect the
    ''' other.
    ''' </summary>
    Public Shared Sub PreglCenNabPoArt(ByVal EkranPrinter As String)

        Dim CmdPrPlanPat As New SqlCommand
        Dim [In] As IzvPreglMatic


        Dim CrReport As String
        Dim DataReportSel As String
        Dim Naslov As String

        CrReport = "crPrNemaTakov"
        DataReportSel = "sp_PodigniPlanMesPodelPatnik"

        Naslov = "PLAN NA PATNIK ZA GRUPA PROIZVODI"


        With CmdPrPlanPat
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReportSel
        End With

        [In] = New IzvPreglMatic(CrReport, DataReportSel, Naslov, "", "")
        [In].Text = Naslov
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPrPlanPat)
        [In].Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If
    End Sub


    ''' <summary>
    ''' Builds the client list command from up to twenty filters. GrOpis and KomOpis are never
    ''' filled here, so the form always receives empty header texts.
    ''' </summary>
    Public Shared Sub PregKomintEtikPec(ByVal EkranPrinter As String, _
                                        ByVal KomintOd As String, ByVal KomintDo As String, _
                                        ByVal Pod1 As String, ByVal Pod2 As String, ByVal Grad As String, _
                                        ByVal Patnik As String, ByVal TipKup As String, _
                                        ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                        ByVal SifTip As String, ByVal KojaCena As String, ByVal SifReg As String, _
                                        ByVal SifNivo As String, ByVal AktKom As String, ByVal MozeIspor As String, _
                                        ByVal SamoAkt As String, ByVal DatumAkt As String, ByVal AktObj As String, _
                                        ByVal PatOdObj As DaNe)

        Dim CmdPreglKomint As New SqlCommand
        Dim [In] As IzvPreglMatic
        Dim Naslov As String
        Dim GrOpis As String
        Dim KomOpis As String


        Dim CrReport As String
        Dim DataReport As String

        ' This report uses the layout name crNemaTakov, not crPrNemaTakov as the parameterless
        ' reports before it do.
        CrReport = "crNemaTakov"
        DataReport = "sp_PregledKomintObj"


        Naslov = "PREGLED NA KOMINTENTI"

        GrOpis = ""
        KomOpis = ""

        With CmdPreglKomint
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReport

            ' As in KatSpecPakuv, each filter is added with its value or as DBNull.Value.
            If KomintOd <> "" Then
                .Parameters.Add(New SqlParameter("@Komint_Od", KomintOd))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Od", DBNull.Value))
            End If
            If KomintDo <> "" Then
                .Parameters.Add(New SqlParameter("@Komint_Do", KomintDo))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Do", DBNull.Value))
            End If

            ' Pod1 and Pod2 go through Konv.ObjVoInt, while Pod3 to Pod5 go through
            ' Konv.TxtVoInt16. The parameter types differ even though the inputs look alike.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba1", Konv.ObjVoInt(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba2", Konv.ObjVoInt(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Podelba5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba5", Konv.TxtVoInt16(Pod5)))
            End If

            If Grad = "" Then
                .Parameters.Add(New SqlParameter("@Grad", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Grad", Konv.ObjVoInt(Grad)))
            End If
            If Patnik = "" Then
                .Parameters.Add(New SqlParameter("@Patnik", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Patnik", Konv.ObjVoInt(Patnik)))
            End If
            ' TipKup, KojaCena, SifNivo and the active and delivery flags are passed as the raw
            ' strings received, with no conversion.
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If


            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If KojaCena = "" Then
                .Parameters.Add(New SqlParameter("@KojaCena", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojaCena", KojaCena))
            End If
            ' The null branch names the parameter "@Sifra_reg" and the value branch names it
            ' "@Sifra_Reg".
            If SifReg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_reg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Reg", Konv.ObjVoInt(SifReg)))
            End If
            If SifNivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", SifNivo))
            End If
            If AktKom = "" Then
                .Parameters.Add(New SqlParameter("@Aktiven", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Aktiven", AktKom))
            End If
            If MozeIspor = "" Then
                .Parameters.Add(New SqlParameter("@MozeIsporaka", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@MozeIsporaka", MozeIspor))
            End If
            ' @Podred is fixed at "S" on every call and cannot be set by the caller.
            .Parameters.Add(New SqlParameter("@Podred", "S"))
            If SamoAkt = "" Then
                .Parameters.Add(New SqlParameter("@SoPromet", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SoPromet", SamoAkt))
            End If
            ' A non-empty DatumAkt is converted with Konv.TxtVoDate before being sent. An empty
            ' DatumAkt sends DBNull instead.
            If DatumAkt = "" Then
                .Parameters.Add(New SqlParameter("@Promet_Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Promet_Datum_Od", Konv.TxtVoDate(DatumAkt)))
            End If
            If AktObj = "" Then
                .Parameters.Add(New SqlParameter("@AktivenObj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@AktivenObj", AktObj))
            End If

            ' Unlike every other filter, @PatSamoOdObj is not sent as DBNull when unset. For any
            ' PatOdObj other than DaNe.Da, the parameter is omitted from the command entirely.
            If PatOdObj = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@PatSamoOdObj", "D"))
            End If

        End With

        ' The title is passed both to the constructor and to Text. The empty GrOpis and KomOpis
        ' are still trimmed before use.
        [In] = New IzvPreglMatic(CrReport, DataReport, Naslov, GrOpis.Trim, KomOpis.Trim)
        [In].Text = Naslov
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPreglKomint)
        [In].Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If
    End Sub


    ''' <summary>
    ''' Another parameterless report, built the same way as PreglPlanPatnik but with the stock data
    ''' procedure sp_PodigniPodZStoka.
    ''' </summary>
    Public Shared Sub PreglPodZStoka(ByVal EkranPrinter As String)

        Dim CmdPreglPodZSt As New SqlCommand
        Dim [In] As IzvPreglMatic


        Dim CrReport As String
        Dim DataReportSel As String
        Dim Naslov As String

        CrReport = "crPrNemaTakov"
        DataReportSel = "sp_PodigniPodZStoka"

        Naslov = "PREGLED NA PODATOCI ZA STOKATA"


        With CmdPreglPodZSt
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReportSel
        End With

        [In] = New IzvPreglMatic(CrReport, DataReportSel, Naslov, "", "")
        [In].Text = Naslov
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPreglPodZSt)
        [In].Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If


    End Sub

    ''' <summary>
    ''' A parameterless report on sp_PodigniLPopisAmb, built and shown in the same order as the
    ''' other parameterless reports.
    ''' </summary>
    Public Shared Sub PreglLPopisAmb(ByVal EkranPrinter As String)

        Dim CmdPrLisPopAmb As New SqlCommand
        Dim [In] As IzvPreglMatic


        Dim CrReport As String
        Dim DataReportSel As String
        Dim Naslov As String

        CrReport = "crPrNemaTakov"
        DataReportSel = "sp_PodigniLPopisAmb"

        Naslov = "PREGLED NA POPIS ZA AMBALA@A"


        With CmdPrLisPopAmb
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReportSel
        End With

        [In] = New IzvPreglMatic(CrReport, DataReportSel, Naslov, "", "")
        [In].Text = Naslov
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPrLisPopAmb)
        [In].Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If


    End Sub


    ''' <summary>
    ''' Builds its form as IzvPreglOpst instead of IzvPreglMatic. It makes the same calls in the
    ''' same order: Text, OutPutNa, PostTekRep, Startuvaj, then Show for "E" or "G".
    ''' </summary>
    Public Shared Sub PregGrpGrpOrg(ByVal EkranPrinter As String)

        Dim CmdPreglPodZSt As New SqlCommand
        Dim [In] As IzvPreglOpst


        Dim CrReport As String
        Dim DataReportSel As String
        Dim Naslov As String

        CrReport = "crNemaTakov"
        DataReportSel = "sp_Pregled_GrpGrpOrg"

        Naslov = "LISTA NA GRUPI ORGANIZACIONI EDINICI"


        With CmdPreglPodZSt
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = DataReportSel
        End With

        [In] = New IzvPreglOpst(CrReport, DataReportSel, Naslov, "", "")
        [In].Text = Naslov
        [In].OutPutNa = EkranPrinter
        [In].PostTekRep(CmdPreglPodZSt)
        [In].Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            [In].Show()
        End If


    End Sub

End Class
