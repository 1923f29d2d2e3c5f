' Builds one configurable report from a large set of filter and layout arguments and then starts
' it. VkrstProd works in fixed stages. It chooses the report layout, stored procedure and title,
' then turns DaNe and enum options into the single-letter codes the procedure expects. It looks up
' names for two header texts, fills one SqlCommand, and, when DaliNeraspr is Ne, executes that
' command once to read the column count. Finally it hands the same command, header texts, filter
' descriptions and codes to an IzvPreglKomerc report object, picks a start mode and shows the
' result for screen outputs. Because the command is executed here and then passed to PostTekRep,
' its parameter list is state shared by both stages.
Partial Public Class IzvKomerc


    ''' <summary>
    ''' An empty string in any text argument means "no filter" and is usually sent as DBNull.
    ''' EkranPrinter picks the output, and only "E" and "G" end with Show. Code arguments such as
    ''' SifOrgEd, Brand, Pod1 to Pod7 and SifTip are converted with TxtVoInt16, VidProdObj, Divizija
    ''' and ADrugo1 to ADrugo7 with ObjVoInt, and DatOd/DatDo with Convert.ToDateTime, so non-empty
    ''' values must be in a form those conversions accept.
    ''' </summary>
    Public Shared Sub VkrstProd(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
          ByVal DatOd As String, ByVal DatDo As String, _
          ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, _
          ByVal Podred As PodreduvanjeKomerc, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
          ByVal Lokac As String, ByVal TipKup As String, _
          ByVal KomObj As KomintObjekt, _
          ByVal Brand As String, ByVal Nivo As String, _
          ByVal Pod1 As String, ByVal Pod2 As String, ByVal Razbij As DaNe, _
          Optional ByVal Pod3 As String = "", Optional ByVal Pod4 As String = "", Optional ByVal Pod5 As String = "", Optional ByVal Pod6 As String = "", _
          Optional ByVal Pod7 As String = "", Optional ByVal SifTip As String = "", Optional ByVal Regioni As String = "", Optional ByVal Gradovi As String = "", _
          Optional ByVal PoRedovi As String = "", Optional ByVal PoKoloni As String = "", _
          Optional ByVal PodgCena As KojaCena = KojaCena.Krajna, Optional ByVal sKojIzv As KakovReport = KakovReport.PoArtikl, _
          Optional ByVal DaliNeraspr As DaNe = DaNe.Ne, Optional ByVal Neraspr As String = "", Optional ByVal ImeNeraspr As String = "", _
          Optional ByVal TipDokProd As String = "", Optional ByVal BrAktKom As DaNe = DaNe.Ne, Optional ByVal KoiPat As String = "", _
          Optional ByVal Skraten As DaNe = DaNe.Ne, Optional ByVal PrikNeKom As DaNe = DaNe.Ne, Optional ByVal PrikNeArt As DaNe = DaNe.Ne, _
          Optional ByVal KlucniDobav As String = "", Optional ByVal SvrtiGi As DaNe = DaNe.Ne, _
          Optional ByVal KolkuPrik As Int32 = 1, Optional ByVal KoiPrik As String = "", _
          Optional ByVal ADrugo1 As String = "", Optional ByVal ADrugo2 As String = "", Optional ByVal ADrugo3 As String = "", Optional ByVal ADrugo4 As String = "", _
          Optional ByVal ADrugo5 As String = "", Optional ByVal ADrugo6 As String = "", Optional ByVal ADrugo7 As String = "", _
          Optional ByVal ZbBrand As String = "", Optional ByVal VidProdObj As String = "", _
          Optional ByVal PrikAltIme As DaNe = DaNe.Ne, Optional ByVal KomercKako As String = "", _
          Optional ByVal KontraPod1 As DaNe = DaNe.Ne, Optional ByVal KontraPod2 As DaNe = DaNe.Ne, Optional ByVal KontraPod3 As DaNe = DaNe.Ne, Optional ByVal KontraPod4 As DaNe = DaNe.Ne, _
          Optional ByVal KontraPod5 As DaNe = DaNe.Ne, Optional ByVal KontraPod6 As DaNe = DaNe.Ne, Optional ByVal KontraPod7 As DaNe = DaNe.Ne, _
          Optional ByVal PocnuvaSo As DaNe = DaNe.Ne, Optional ByVal KolkuMesta As String = "", Optional ByVal PoKojDatum As String = "", _
          Optional ByVal GrpPoBrendVoArt As DaNe = DaNe.Ne, Optional ByVal Divizija As String = "", Optional ByVal ParalelniBazi As String = "", Optional ByVal GrKup As String = "", Optional ByVal GrArt As String = "", _
          Optional ByVal DajFinOdobr As DaNe = DaNe.Ne, Optional ByVal SporProdOdobr As String = "")
        ' Column count read back from the @BrKoloni output parameter. It decides page orientation
        ' and stays 0 whenever the procedure is not executed in this method.
        Dim KomBroj As Int32
        Dim KomBrojRedici As Int32
        Dim sPoed As New SqlClient.SqlCommand
        Dim VkrstRepProc As IzvPreglKomerc
        Dim VkrstRepProcOpisi As IzvPreglOpisi
        Dim OpisiSlog() As String
        Dim Greska As Greski
        ' These defaults are the layout that remains when none of the branches below replaces
        ' them: crVkrsPoKomint with sp_ProdPoPodelbaNaKup and the rt-prodvkrst title.
        Dim VkrstProcNaziv As String = "crVkrsPoKomint"
        Dim VkrstProcNazivPost As String = "sp_ProdPoPodelbaNaKup"
        Dim VkrstNasl As String = UCase(resOpisi.GetStrRob("rt-prodvkrst"))

        ' Single-letter codes with their default values. Each one is overwritten from its matching
        ' argument further down, and the D/N ones follow DaNe.Da → "D".
        Dim VidPodred As String = "S"
        Dim VidProdObjImeE As String = ""
        Dim AltPodred As String = ""
        ' Sent as @RazbijSostav. It stays "D" unless Razbij is Ne.
        Dim KVZD As String = "D"
        ' "K" by default, "O" when KomObj is Objekt. It is sent as @Komint_Kobj and passed to
        ' PopolniOpisi.
        Dim KVObDat As String = "K"
        Dim PokVoStav As String = "1"
        Dim OrientacijaStr As String = "L"
        ' Becomes "N" only in the active-count layout when Skraten is Ne. It then adds @PoRegGrPat
        ' to the command and is passed on to VkrPoKomint.
        Dim StampKomBroj As String = "D"
        Dim StampKomVo As String = "D"
        Dim StampArtVo As String = "D"
        Dim ObvrniVrski As String = "N"
        Dim KomercPrikRaz As String = ""
        Dim StampKomPAImeStr As String = "N"
        Dim Pod1Pripadnost As String = ""
        Dim Pod2Pripadnost As String = ""
        Dim Pod3Pripadnost As String = ""
        Dim Pod4Pripadnost As String = ""
        Dim Pod5Pripadnost As String = ""
        Dim Pod6Pripadnost As String = ""
        Dim Pod7Pripadnost As String = ""
        Dim VkrsGrupPoBrend As String = "N"
        Dim Zemi1 As New Zemi
        ' Configuration value read once. Only "D" switches the per-article branch at the end to
        ' the XML export path.
        Dim XmlRep As String = Zemi1.ZemiKonfig("XML_REP")
        ' Set to "D" from DajFinOdobr. That adds the @DajFinOdobr parameter and an extra header
        ' line.
        Dim VkrsEvidPat As String = "N"


        ' DaliNeraspr takes precedence over sKojIzv. Within the distributed case, PoArtikl and
        ' PoArtArt each have their own procedure, and BrAktKom only matters for the remaining
        ' report kinds. Example: sKojIzv = PoArtArt with GrpPoBrendVoArt = Da gives
        ' crVkrsPoArtBrend with sp_ProdPoPodelbaNaArt.
        If DaliNeraspr = DaNe.Ne Then
            If sKojIzv = KakovReport.PoArtikl Then
                VkrstProcNaziv = "crVkrsPoArt"
                VkrstProcNazivPost = "sp_ProdazbaPoPodelbi"
                VkrstNasl = UCase(resOpisi.GetStrRob("rt-prodvkrst_artkom"))
            ElseIf sKojIzv = KakovReport.PoArtArt Then
                If GrpPoBrendVoArt = DaNe.Da Then
                    VkrstProcNaziv = "crVkrsPoArtBrend"
                Else
                    VkrstProcNaziv = "crVkrsPoArtArt"
                End If
                VkrstProcNazivPost = "sp_ProdPoPodelbaNaArt"
                VkrstNasl = UCase(resOpisi.GetStrRob("rt-prodvkrst"))
            Else
                ' Any other report kind, for example Dinamicki, keeps the customer defaults unless
                ' BrAktKom asks for the count procedure.
                If BrAktKom = DaNe.Da Then
                    VkrstProcNaziv = "crVkrsBrAktKom"
                    VkrstProcNazivPost = "sp_BrojnostPoPodelbaNaKup"
                    VkrstNasl = "BROJNOST NA AKTIVNI KOMINTENTI PO [IFROVNIK"

                    ' For the full (non-Skraten) count layout, StampKomBroj becomes "N". That
                    ' later adds @PoRegGrPat = "D" to the command.
                    If Skraten = DaNe.Ne Then
                        StampKomBroj = "N"
                    End If
                End If
            End If
        Else
            VkrstProcNaziv = "crVkrsNeraspr"
            VkrstProcNazivPost = "sp_ProdazbaPoPodelbi_BezPodel"
            VkrstNasl = UCase(resOpisi.GetStrRob("nersapredeleni"))
            ' OrientacijaStr is only read for this layout. Every other layout takes its
            ' orientation from KomBroj at the end.
            OrientacijaStr = "P"
        End If

        ' Applied after the layout choice, so it replaces only the procedure and title and keeps
        ' VkrstProcNaziv from above. Forcing EkranPrinter to "G" makes the method end with Show.
        If SporProdOdobr <> "" Then
            VkrstProcNazivPost = "sp_SporedbaProdazbaOdobrenija"
            VkrstNasl = "SPOREDBA NA PRODA@BA I ODOBRENIJA PO ARTIKLI"
            EkranPrinter = "G"
        End If

        ' The display flags are inverted: PrikNeKom or PrikNeArt equal to Ne gives "N". These
        ' codes go out as @NeraspredKom and @NeraspredArt.
        If PrikNeKom = DaNe.Ne Then
            StampKomVo = "N"
        End If
        If PrikNeArt = DaNe.Ne Then
            StampArtVo = "N"
        End If
        ' SvrtiGi sets two things: ObvrniVrski, which is passed to VkrPoKomint, and the "rot"
        ' suffix, which is appended to the Startuvaj mode. In the XML path it also swaps the key
        ' and name fields.
        If SvrtiGi = DaNe.Da Then
            ObvrniVrski = "D"
            KomercPrikRaz = "rot"
        End If
        If PrikAltIme = DaNe.Da Then
            StampKomPAImeStr = "D"
        End If
        ' Each KontraPodN = Da marks the matching PodN as excluded. "D" is sent as @KFPodN, and an
        ' empty value as DBNull.
        If KontraPod1 = DaNe.Da Then
            Pod1Pripadnost = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            Pod2Pripadnost = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            Pod3Pripadnost = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            Pod4Pripadnost = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            Pod5Pripadnost = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            Pod6Pripadnost = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            Pod7Pripadnost = "D"
        End If
        If GrpPoBrendVoArt = DaNe.Da Then
            VkrsGrupPoBrend = "D"
        End If

        ' The codes are not in enum order: Krajna 1, SoRabat 2, Osnovna 3, DeviznaNPS 4. The XML
        ' branch maps the same PodgCena to a Vr_ column, so the two mappings must stay consistent.
        If PodgCena = KojaCena.Krajna Then
            PokVoStav = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            PokVoStav = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            PokVoStav = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            PokVoStav = "4"
        End If

        If KomObj = KomintObjekt.Objekt Then
            KVObDat = "O"
        End If

        If Podred = PodreduvanjeKomerc.PoIme Then
            VidPodred = "A"
        End If

        If Razbij = DaNe.Ne Then
            KVZD = "N"
        End If

        If DajFinOdobr = DaNe.Da Then
            VkrsEvidPat = "D"
        End If


        ' Builds the first header text, with one line for each item whose lookup succeeds. If
        ' Podigni returns False, that line is left out and no message is given here.
        If VidProdObj <> "" Then
            Dim VPO As New BazaVidProdObj
            If VPO.Podigni(VidProdObj, PodigniOpcii.Postoecki, Greska) Then
                VidProdObjImeE = VidProdObj & " " & VPO.Ime_VPJ
            End If
        End If

        ' Pod6 and Pod7 lines always begin with vbNewLine. If VidProdObj is empty or not found,
        ' the text therefore starts with a newline, and the Trim at construction removes it. An
        ' excluded group gets the p-bez resource text in front of its code.
        If Pod6 <> "" Then
            Dim GrK6 As New BazaKDrugo6
            If GrK6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                If KontraPod6 = DaNe.Da Then
                    VidProdObjImeE = VidProdObjImeE & vbNewLine & resOpisi.GetStrRob("p-bez") & Pod6 & "  " & GrK6.Ime
                Else
                    VidProdObjImeE = VidProdObjImeE & vbNewLine & Pod6 & "  " & GrK6.Ime
                End If
            End If
        End If
        If Pod7 <> "" Then
            Dim GrK7 As New BazaKDrugo7
            If GrK7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                If KontraPod7 = DaNe.Da Then
                    VidProdObjImeE = VidProdObjImeE & vbNewLine & resOpisi.GetStrRob("p-bez") & Pod7 & "  " & GrK7.Ime
                Else
                    VidProdObjImeE = VidProdObjImeE & vbNewLine & Pod7 & "  " & GrK7.Ime
                End If
            End If
        End If


        ' Second header text. The ADrugo6/ADrugo7 names are looked up only outside the
        ' active-count layout. The lines below are added whenever their argument is set.
        If BrAktKom <> DaNe.Da Then
            If ADrugo6 <> "" Then
                Dim BazA6 As New BazaDrugoX
                BazA6.KoeDrugo = "6"
                If BazA6.Podigni(ADrugo6, PodigniOpcii.Postoecki, Greska) Then
                    AltPodred = ADrugo6 & " " & BazA6.Ime
                End If
            End If
            If ADrugo7 <> "" Then
                Dim BazA7 As New BazaDrugoX
                BazA7.KoeDrugo = "7"
                If BazA7.Podigni(ADrugo7, PodigniOpcii.Postoecki, Greska) Then
                    AltPodred = AltPodred & vbNewLine & ADrugo7 & " " & BazA7.Ime
                End If
            End If
        End If
        ' Each item is appended after a vbNewLine. When earlier items are missing, the resulting
        ' leading newline is removed later by Trim. For example, only GrArt = "5" yields
        ' "Gr.art:5".
        If Divizija <> "" Then
            Dim BDiv As New BazaDivizii
            If BDiv.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) Then
                AltPodred = AltPodred & vbNewLine & Divizija & " " & BDiv.Ime
            End If
        End If
        If ParalelniBazi <> "" Then
            AltPodred = AltPodred & vbNewLine & resOpisi.GetStrRob("paral-bazi") & ParalelniBazi
        End If
        If GrKup <> "" Then
            AltPodred = AltPodred & vbNewLine & "Gr. komint-obj:" & GrKup
        End If
        If GrArt <> "" Then
            AltPodred = AltPodred & vbNewLine & "Gr.art:" & GrArt
        End If
        If VkrsEvidPat = "D" Then
            AltPodred = AltPodred & vbNewLine & "So finansiski odobrenija"
        End If

        ' The parameter set depends on the report kind, DaliNeraspr and BrAktKom. Stored-procedure
        ' parameters are matched by name, so the order of Add calls is free, but each name added
        ' must be one the chosen procedure declares.
        With sPoed
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = VkrstProcNazivPost
            ' Non-article layouts send row and column selections under their own names. The
            ' article layout sends them crossed: PoKoloni as @Podelba and PoRedovi as @PodelArt.
            If sKojIzv <> KakovReport.PoArtikl Then
                .Parameters.Add(New SqlClient.SqlParameter("@PoRedovi", PoRedovi))
                .Parameters.Add(New SqlClient.SqlParameter("@PoKoloni", PoKoloni))
                If sKojIzv <> KakovReport.PoArtArt Then
                    ' KVObDat always holds "K" or "O" at this point, so a value is always sent.
                    ' The PoArtArt procedure does not receive this parameter.
                    If KVObDat = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", KVObDat))
                    End If
                End If
                If VidPodred = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", VidPodred))
                End If
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podelba", PoKoloni))
                .Parameters.Add(New SqlClient.SqlParameter("@PodelArt", PoRedovi))
                ' The undistributed variant sends @BezPodelArtKup in place of the alternative-name
                ' flag and the key-supplier filter.
                If DaliNeraspr = DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@BezPodelArtKup", Neraspr))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Alt_ImeArt", StampKomPAImeStr))
                    If KlucniDobav = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@KlucniDobav", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@KlucniDobav", KlucniDobav))
                    End If
                End If
            End If
            ' The date, range and classification filters go only to the sales procedures. The
            ' count procedure skips them and, for its full layout, receives @PoRegGrPat instead.
            If BrAktKom <> DaNe.Da Then
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                End If
                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
                End If
                If KoiOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
                End If
                If Lokac = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
                End If
                If DatOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                Else
                    ' Convert.ToDateTime parses with the current culture and throws
                    ' FormatException on text it cannot read. Callers must therefore pass a valid
                    ' date or an empty string.
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                End If
                If DatDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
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
                If Konto = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
                End If
                If Grupa = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podgr = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", KVZD))
                ' IIf evaluates both branches, so ObjVoInt is called even when the ADrugo value is
                ' empty. In that case only the DBNull result is used.
                .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(ADrugo1 = "", DBNull.Value, ObjVoInt(ADrugo1))))
                .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(ADrugo2 = "", DBNull.Value, ObjVoInt(ADrugo2))))
                .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(ADrugo3 = "", DBNull.Value, ObjVoInt(ADrugo3))))
                .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(ADrugo4 = "", DBNull.Value, ObjVoInt(ADrugo4))))
                .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(ADrugo5 = "", DBNull.Value, ObjVoInt(ADrugo5))))
                .Parameters.Add(New SqlClient.SqlParameter("@APod6", IIf(ADrugo6 = "", DBNull.Value, ObjVoInt(ADrugo6))))
                .Parameters.Add(New SqlClient.SqlParameter("@APod7", IIf(ADrugo7 = "", DBNull.Value, ObjVoInt(ADrugo7))))
                .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
                .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, ObjVoInt(Divizija))))
            ElseIf StampKomBroj = "N" Then
                .Parameters.Add(New SqlClient.SqlParameter("@PoRegGrPat", "D"))
            End If
            ' Pod1 to Pod7, their KFPod flags and the filters that follow are sent in every mode,
            ' including the count and undistributed procedures.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", TxtVoInt16(Pod7)))
            End If
            If Pod1Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", Pod1Pripadnost))
            End If
            If Pod2Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", Pod2Pripadnost))
            End If
            If Pod3Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", Pod3Pripadnost))
            End If
            If Pod4Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", Pod4Pripadnost))
            End If
            If Pod5Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", Pod5Pripadnost))
            End If
            If Pod6Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", Pod6Pripadnost))
            End If
            If Pod7Pripadnost = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", Pod7Pripadnost))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", TxtVoInt16(SifTip)))
            End If

            ' Unlike the Pod codes, this one goes through ObjVoInt rather than TxtVoInt16.
            If VidProdObj = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", ObjVoInt(VidProdObj)))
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
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", TipKup))
            End If
            If Gradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", Gradovi))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

            If KoiPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZbBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ZbBrand", ZbBrand))
            End If
            ' The undistributed procedure gets none of these flags, output parameters or the
            ' execution below, so KomBroj stays 0 for it.
            If DaliNeraspr = DaNe.Ne Then
                If BrAktKom = DaNe.Ne Then
                    If sKojIzv = KakovReport.PoArtikl Then
                        ' @NeraspredArt exists only for the per-article procedure. The other sales
                        ' layouts get only @NeraspredKom.
                        .Parameters.Add(New SqlClient.SqlParameter("@NeraspredKom", StampKomVo))
                        .Parameters.Add(New SqlClient.SqlParameter("@NeraspredArt", StampArtVo))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@NeraspredKom", StampKomVo))
                    End If
                End If
                If sKojIzv = KakovReport.PoArtArt Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DajBrand", VkrsGrupPoBrend))
                End If

                ' Output parameter for the number of columns, initialised to DBNull so an unset
                ' value can be detected after execution.
                .Parameters.Add(New SqlClient.SqlParameter("@BrKoloni", SqlDbType.Int))
                .Parameters("@BrKoloni").Value = DBNull.Value
                .Parameters("@BrKoloni").Direction = ParameterDirection.Output
                ' @BrRedici is added only for non-article sales layouts. Reading it below is
                ' guarded by the same two conditions, because indexing a parameter name that was
                ' not added throws.
                If sKojIzv <> KakovReport.PoArtikl Then
                    If BrAktKom = DaNe.Ne Then
                        .Parameters.Add(New SqlClient.SqlParameter("@BrRedici", SqlDbType.Int))
                        .Parameters("@BrRedici").Value = DBNull.Value
                        .Parameters("@BrRedici").Direction = ParameterDirection.Output
                    End If
                End If
                ' The procedure runs once here only to obtain the counts. Parameters added after
                ' this call are not part of this run. They reach only the command that PostTekRep
                ' receives later, together with the output parameters already added.
                .ExecuteNonQuery()
                ' A DBNull count becomes 0, which later selects portrait orientation.
                If .Parameters("@BrKoloni").Value Is DBNull.Value Then
                    KomBroj = 0
                Else
                    KomBroj = ObjVoInt(.Parameters("@BrKoloni").Value)
                End If
                If sKojIzv <> KakovReport.PoArtikl Then
                    If BrAktKom = DaNe.Ne Then
                        'za kontrola
                        If .Parameters("@BrRedici").Value Is DBNull.Value Then
                            KomBrojRedici = 0
                        Else
                            KomBrojRedici = ObjVoInt(.Parameters("@BrRedici").Value)
                        End If
                    End If
                End If
            End If
            ' @PocnuvaSo is added after the count run, and only outside the count layout.
            ' @KolkuMesta is omitted for Dinamicki reports.
            If PocnuvaSo = DaNe.Da Then
                If BrAktKom = DaNe.Ne Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                    If sKojIzv <> KakovReport.Dinamicki Then
                        .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
                    End If
                End If
            End If
            ' The parallel-database filter is sent only to the distributed sales procedures, as
            ' DBNull when ParalelniBazi is empty.
            If DaliNeraspr = DaNe.Ne Then
                If BrAktKom = DaNe.Ne Then
                    If ParalelniBazi = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalelniBazi))
                    End If
                End If
            End If
            If GrKup <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If
            ' GrArt is skipped by comparing the procedure name, so renaming
            ' sp_BrojnostPoPodelbaNaKup above also requires changing this text.
            If GrArt <> "" AndAlso VkrstProcNazivPost <> "sp_BrojnostPoPodelbaNaKup" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If
            If VkrsEvidPat = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DajFinOdobr", VkrsEvidPat))
            End If
        End With

        ' Trim removes the leading vbNewLine that remains when the first item of a header text was
        ' absent.
        VkrstRepProc = New IzvPreglKomerc(VkrstProcNaziv, VkrstProcNazivPost, VkrstNasl, VidProdObjImeE.Trim, AltPodred.Trim)
        ' This flag announces the description lines that are attached through FlaOpisi after
        ' PopolniOpisi has run.
        VkrstRepProc.ImaFlaOpisi = True
        VkrstRepProcOpisi = New IzvPreglOpisi

        ' There are two PopolniOpisi calls with positional argument slots. The active-count
        ' Dinamicki variant leaves the date, document-type, KomercKako and PokVoStav slots empty,
        ' because the count procedure never received those filters. Any new argument must be
        ' placed in the same slot in both calls.
        If DaliNeraspr = DaNe.Ne AndAlso sKojIzv = KakovReport.Dinamicki AndAlso BrAktKom = DaNe.Da Then
            VkrstRepProcOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, , , , _
                                   , , , , , , _
                                   ArtOd, ArtDo, , , KupOd, , KupDo, , , , , _
                                   Grupa, , , Podgr, , , , , _
                                   TipKup, , , , , , , Brand, , , _
                                   Pod1, KontraPod1, , Pod2, KontraPod2, , Pod3, KontraPod3, , _
                                   Pod4, KontraPod4, , Pod5, KontraPod5, , , , , , , _
                                   KoiPat, Lokac, , Nivo, , , , Gradovi, , , Regioni, _
                                   ADrugo1, , , ADrugo2, , , ADrugo3, , , ADrugo4, , , _
                                   ADrugo5, , , , , , , , , , , _
                                   KVObDat, KVZD, PoKojDatum, , , , , , , , , , OpisiSlog, , )
        Else
            ' The sales variant also describes DatOd/DatDo, TipDokProd, KomercKako and the price
            ' code PokVoStav.
            VkrstRepProcOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, , DatOd, DatDo, _
                                   , , , , , , _
                                   ArtOd, ArtDo, , , KupOd, , KupDo, , , , , _
                                   Grupa, , , Podgr, , , , , _
                                   TipKup, , , TipDokProd, , , , Brand, , , _
                                   Pod1, KontraPod1, , Pod2, KontraPod2, , Pod3, KontraPod3, , _
                                   Pod4, KontraPod4, , Pod5, KontraPod5, , , , , , , _
                                   KoiPat, Lokac, , Nivo, , , , Gradovi, , , Regioni, _
                                   ADrugo1, , , ADrugo2, , , ADrugo3, , , ADrugo4, , , _
                                   ADrugo5, , , , , , , , , , , _
                                   KVObDat, KVZD, PoKojDatum, KomercKako, , , PokVoStav, , , , , , OpisiSlog, , )
        End If


        ' OpisiSlog is passed to PopolniOpisi and then attached to the report as its description
        ' lines.
        VkrstRepProc.FlaOpisi = OpisiSlog
        VkrstRepProc.Text = VkrstNasl
        VkrstRepProc.OutPutNa = EkranPrinter
        ' The undistributed layout is always portrait. Otherwise fewer than 5 columns give
        ' portrait: a @BrKoloni of 3 gives "P", 7 gives "L", and DBNull (0) gives "P".
        If DaliNeraspr = DaNe.Da Then
            VkrstRepProc.Orientacija = OrientacijaStr
        Else
            If KomBroj < 5 Then
                VkrstRepProc.Orientacija = "P"
            Else
                VkrstRepProc.Orientacija = "L"
            End If
        End If
        ' PostTekRep receives the command only after all parameters are in place. VkrPoKomint then
        ' receives the layout codes. Both happen before any Startuvaj call.
        VkrstRepProc.PostTekRep(sPoed)
        VkrstRepProc.VkrPoKomint(VidPodred, PokVoStav, UCase(ImeNeraspr), StampKomBroj, ObvrniVrski, KolkuPrik, KoiPrik)

        ' Start mode selection: the comparison path first, then the distributed per-article path,
        ' then the generic mode made from KoiPrik.
        If SporProdOdobr <> "" Then
            Dim sTip As String = ""
            ' Only the exact value "V" is passed through. Any other non-empty SporProdOdobr starts
            ' with an empty mode.
            If SporProdOdobr = "V" Then
                sTip = "V"
            End If

            VkrstRepProc.Startuvaj(sTip)
        ElseIf DaliNeraspr = DaNe.Ne AndAlso sKojIzv = KakovReport.PoArtikl Then
            ' Applies the alternative-name flag before starting, and only in this per-article
            ' branch.
            VkrstRepProc.LatRed(StampKomPAImeStr)

            If XmlRep = "D" Then
                ' pr. ProdPoPod_XX
                Dim fldK, fldK2, fldA, fldN1, fldN2 As String
                fldK = "SifraPodel"
                fldK2 = "Ime Tip"
                fldA = "ImePodel"
                fldN1 = ""
                fldN2 = ""
                ' Rotation swaps the key and name fields so that the export follows the rotated
                ' layout.
                If SvrtiGi = DaNe.Da Then
                    fldK = "Tip"
                    fldK2 = "ImePodel SifraPodel"
                    fldA = "Ime"
                End If
                ' Measures are appended in the fixed order of these checks, not the order of the
                ' letters in KoiPrik. Each one adds an "N" so that the name and type lists keep
                ' equal counts. Example: KoiPrik "VK" with Krajna gives "Kolicina Vr_Krajna" and
                ' "N N". Without K the lists start with a space, which Trim removes.
                If KoiPrik.IndexOf("K") > -1 Then
                    fldN1 = fldN1 & "Kolicina"
                    fldN2 = fldN2 & "N"
                End If
                If KoiPrik.IndexOf("B") > -1 Then
                    fldN1 = fldN1 & " BrandKolic"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("T") > -1 Then
                    fldN1 = fldN1 & " BrutoTezina"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("N") > -1 Then
                    fldN1 = fldN1 & " NetoTezina"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("R") > -1 Then
                    fldN1 = fldN1 & " Vr_RazlCena"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("H") > -1 Then
                    fldN1 = fldN1 & " Hektolitri"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("F") > -1 Then
                    fldN1 = fldN1 & " BrFakturi"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("A") > -1 Then
                    fldN1 = fldN1 & " Brojnost"
                    fldN2 = fldN2 & " N"
                End If
                If KoiPrik.IndexOf("V") > -1 Then
                    ' The value column follows PodgCena, the same setting that produced PokVoStav
                    ' for the procedure.
                    If PodgCena = KojaCena.Krajna Then
                        fldN1 = fldN1 & " Vr_Krajna"
                    ElseIf PodgCena = KojaCena.Osnovna Then
                        fldN1 = fldN1 & " Vr_Osnov"
                    ElseIf PodgCena = KojaCena.SoRabat Then
                        fldN1 = fldN1 & " Vr_SoRabat"
                    ElseIf PodgCena = KojaCena.DeviznaNPS Then
                        fldN1 = fldN1 & " Vr_NPS"
                    End If
                    fldN2 = fldN2 & " N"
                End If
                ' fldN1 is passed twice, as the measure list and as the last argument. The report
                ' then starts in the "XX" mode.
                IzvLocalXML.VkrstArtKom("sp_ProdazbaPoPodelbi_XX", fldK, "S", fldK2, "S S", fldN1.Trim, fldN2.Trim, fldA, "S", fldN1.Trim)
                VkrstRepProc.Startuvaj("XX")
            Else : VkrstRepProc.Startuvaj(Mid(KoiPrik, 1, 1) & KomercPrikRaz)
            End If

        Else
            ' The mode is the first letter of KoiPrik plus the rotation suffix. For example, "KV"
            ' with SvrtiGi = Da gives "Krot". An empty KoiPrik gives "" or "rot".
            VkrstRepProc.Startuvaj(Mid(KoiPrik, 1, 1) & KomercPrikRaz)
        End If

        ' Only screen outputs are shown. "G" also covers the comparison report, which forced that
        ' value earlier.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            VkrstRepProc.Show()
        End If
    End Sub


End Class
