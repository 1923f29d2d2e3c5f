' Builds a stored-procedure call from a large set of text filters, composes a heading and a
' sub-heading from looked-up names, and hands both to an IzvPreglKomerc viewer that runs and shows
' the result. Data flows one way: the ByVal arguments become SqlParameters on a local SqlCommand,
' lines of the Naslov and PodOpis strings, and positional arguments of IzvPreglOpisi.PopolniOpisi,
' whose array is attached to the viewer. The required order is to finish every parameter before
' PostTekRep receives the command, then call Startuvaj, and only then Show, which runs only for
' the output codes "E" and "G".
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Almost every String argument follows one rule: an empty string means no filter and is sent
    ''' as DBNull, and any other value is sent as text or converted to an integer through Konv. The
    ''' DaNe flags are not sent themselves. KontraPod1 to KontraPod7 become "D" or null, and
    ''' PocnuvaSo decides whether two parameters exist at all. DatDo is the one value with no
    ''' empty-string fallback.
    ''' </summary>
    Public Shared Sub ProdPoArtPatKumul(ByVal EkranPrinter As String, _
                                        ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                        ByVal DatDo As String, _
                                        ByVal ArtOd As String, ByVal ArtDo As String, _
                                        ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
                                        ByVal Lokac As String, ByVal TipKup As String, _
                                        ByVal Brand As String, _
                                        ByVal Nivo As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Pod6 As String, ByVal Pod7 As String, _
                                        ByVal Regioni As String, ByVal Gradovi As String, _
                                        ByVal sKojIzv As String, ByVal TipDokProd As String, ByVal KoiPat As String, _
                                        ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal ADrugo6 As String, ByVal ADrugo7 As String, ByVal VidProdObj As String, _
                                        ByVal KomercKako As String, _
                                        ByVal KontraPod1 As DaNe, ByVal KontraPod2 As DaNe, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal KontraPod6 As DaNe, ByVal KontraPod7 As DaNe, _
                                        ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal Divizija As String, _
                                        ByVal GrKup As String, ByVal GrArt As String, ByVal PatOdKomintPat As String, ByVal SifTip As String)

        '1-ba
        'Prodaza po art, pat   {kumulat nivo pater} 2020
        Dim cm As New System.Data.SqlClient.SqlCommand

        Dim IzvPreg As IzvPreglKomerc
        Dim IzvPregOp As IzvPreglOpisi

        Dim S As String
        ' The same name serves as CommandText and, through S, as the second argument of the
        ' IzvPreglKomerc constructor, so both uses change together when this constant changes.
        Const TockaS6 As String = "sp_ProdazbaPoArtPatniciKumul"
        ' Default title text, used both in the viewer constructor and for its Text property;
        ' sKojIzv = "G" swaps in the alternative string below.
        Dim EdGolProc As String = "MESE^EN IZVE[TAJ ZA PRODA@BA"
        ' i prozorece za lokacki promet---dolni
        Const crNemaTakov As String = "crNemaTakov"
        ' greska is passed to every Podigni lookup below but never inspected here, so a failed
        ' lookup only shows as a missing line in the heading.
        Dim greska As Greski

        ' One flag per Pod level: "D" when the matching KontraPod is Da, otherwise empty, which
        ' later becomes a null @KFPod parameter.
        Dim PatPodSEl1 As String = ""
        Dim PatPodSEl2 As String = ""
        Dim PatPodSEl3 As String = ""
        Dim PatPodSEl4 As String = ""
        Dim PatPodSEl5 As String = ""
        Dim PatPodSEl6 As String = ""
        Dim PatPodSEl7 As String = ""

        S = TockaS6
        ' Only the exact value "G" changes the title; sKojIzv is still sent unchanged to the
        ' procedure as @KojIzv.
        If sKojIzv = "G" Then
            EdGolProc = "GODI[EN IZVE[TAJ ZA PRODA@BA"
        End If

        If KontraPod1 = DaNe.Da Then
            PatPodSEl1 = "D"
        End If

        If KontraPod2 = DaNe.Da Then
            PatPodSEl2 = "D"
        End If

        If KontraPod3 = DaNe.Da Then
            PatPodSEl3 = "D"
        End If

        If KontraPod4 = DaNe.Da Then
            PatPodSEl4 = "D"
        End If

        If KontraPod5 = DaNe.Da Then
            PatPodSEl5 = "D"
        End If

        If KontraPod6 = DaNe.Da Then
            PatPodSEl6 = "D"
        End If

        If KontraPod7 = DaNe.Da Then
            PatPodSEl7 = "D"
        End If

        ' Naslov collects the heading: the VidProdObj name first, then one line each for Pod6 and
        ' Pod7.
        Dim Naslov As String = ""

        ' PodOpis collects sub-heading lines for ADrugo6, ADrugo7, Divizija, GrKup and GrArt, in
        ' that order.
        Dim PodOpis As String = ""

        If VidProdObj <> "" Then
            ' zema  opis vid proc objekt
            Dim o2 As New BazaVidProdObj
            ' On a True result the code and Ime_VPJ form the first heading line; on False Naslov
            ' stays empty, yet the code is still sent below as @Sifra_VPJ.
            If o2.Podigni(VidProdObj, PodigniOpcii.Postoecki, greska) Then
                Naslov = VidProdObj + " " + o2.Ime_VPJ
            End If
        End If

        If Pod6 <> "" Then

            Dim oP6 As New BazaKDrugo6

            If oP6.Podigni(Pod6, PodigniOpcii.Postoecki, greska) Then
                ' When KontraPod6 is Da the line is prefixed with the resource text for key
                ' "p-bez", so the heading distinguishes this case, matching the "D" sent as
                ' @KFPod6.
                If KontraPod6 = DaNe.Da Then
                    ' Lines are joined with vbNewLine, so if the VidProdObj lookup produced
                    ' nothing Naslov begins with a line break, which Naslov.Trim removes at viewer
                    ' creation. Example: VidProdObj empty, Pod6 = "12" found with Ime "X" gives
                    ' vbNewLine + "12  X", trimmed to "12  X".
                    Naslov += vbNewLine + resOpisi.GetStrRob("p-bez") + Pod6 + "  " + oP6.Ime
                Else
                    Naslov += vbNewLine + Pod6 + "  " + oP6.Ime
                End If
            End If
        End If

        ' Same handling as Pod6, appended after it, using BazaKDrugo7 and KontraPod7.
        If Pod7 <> "" Then

            Dim oP7 As New BazaKDrugo7

            If oP7.Podigni(Pod7, PodigniOpcii.Postoecki, greska) Then
                If KontraPod7 = DaNe.Da Then
                    Naslov += vbNewLine + resOpisi.GetStrRob("p-bez") + Pod7 + "  " + oP7.Ime
                Else
                    Naslov += vbNewLine + Pod7 + "  " + oP7.Ime
                End If
            End If
        End If

        If ADrugo6 <> "" Then

            ' KoeDrugo is set before Podigni, and each block uses a fresh instance, so the "6"
            ' setting cannot carry over to the ADrugo7 lookup.
            Dim BDrX As New BazaDrugoX
            BDrX.KoeDrugo = "6"
            If BDrX.Podigni(ADrugo6, PodigniOpcii.Postoecki, greska) Then
                ' Assigned rather than appended because this is the first possible PodOpis line;
                ' ADrugo6 is also sent separately as the integer @APod6.
                PodOpis = ADrugo6 + " " + BDrX.Ime
            End If
        End If

        If ADrugo7 <> "" Then

            Dim BDrX As New BazaDrugoX
            BDrX.KoeDrugo = "7"
            If BDrX.Podigni(ADrugo7, PodigniOpcii.Postoecki, greska) Then
                PodOpis += vbNewLine + ADrugo7 + " " + BDrX.Ime
            End If
        End If

        ' Divizija appears twice: here as text with its looked-up name, and below as the integer
        ' @Sifra_Div.
        If Divizija <> "" Then

            Dim OD_BD As New BazaDivizii
            If OD_BD.Podigni(Divizija, PodigniOpcii.Postoecki, greska) Then
                PodOpis += vbNewLine + Divizija + " " + OD_BD.Ime
            End If
        End If

        ' GrKup and GrArt are shown as given, with no lookup, and are sent as parameters only when
        ' non-empty.
        If Not GrKup = "" Then
            PodOpis += vbNewLine + "Gr. komint-obj:" + GrKup
        End If

        If Not GrArt = "" Then
            PodOpis += vbNewLine + "Gr.art:" + GrArt
        End If


        ' The command uses the connection cn from the enclosing scope and the timeout from
        ' TekOpc.TimeOutGolem; it is not executed here but handed to the viewer through
        ' PostTekRep.
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so the order
            ' of the Add calls below does not matter, but each name must match a parameter of the
            ' procedure.
            .CommandText = TockaS6
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KojIzv", sKojIzv))
            ' @KojIzv, @PatOdKomintPat and later @KomercKako are sent as given even when empty, so
            ' an empty string reaches the procedure as '' rather than NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PatOdKomintPat", PatOdKomintPat))

            If TipDokProd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipDokProd", TipDokProd))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' SifOrgEd is converted to Int16 by Konv.TxtVoInt16, while KoiOrgEd below stays
                ' text.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If

            If Lokac = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lokacija", Lokac))
            End If

            ' Convert.ToDateTime parses with the current culture and throws a FormatException for
            ' an empty or unparseable DatDo, before any query runs, so DatDo must read as a date
            ' in the machine's date format.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum", System.Convert.ToDateTime(DatDo)))

            ' ArtOd and ArtDo are independent bounds: either may be null while the other is set,
            ' and both are sent as text.
            If ArtOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If Konto = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto", Konto))
            End If

            If Grupa = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgr = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Brand = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            ' IIf evaluates both branches, so Konv.ObjVoInt runs on ADrugo1 to ADrugo7 even when
            ' the value is empty; only the chosen value, DBNull or the converted integer, becomes
            ' the parameter.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@APod7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KomercKako", KomercKako))

            ' Same IIf form for Divizija, which goes through ObjVoInt rather than the TxtVoInt16
            ' used for the Pod levels.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, Konv.ObjVoInt(Divizija))))

            ' Pod1 to Pod7 are sent as Int16 values and pair by number with the @KFPod flags
            ' further down.
            If Pod1 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            If Pod6 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If

            If Pod7 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If


            ' Each @KFPod carries "D" only for a level whose KontraPod was Da; otherwise it is
            ' NULL, even when the matching Pod code is set.
            If PatPodSEl1 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod1", PatPodSEl1))
            End If

            If PatPodSEl2 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod2", PatPodSEl2))
            End If

            If PatPodSEl3 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod3", PatPodSEl3))
            End If

            If PatPodSEl4 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod4", PatPodSEl4))
            End If


            If PatPodSEl5 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod5", PatPodSEl5))
            End If


            If PatPodSEl6 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod6", PatPodSEl6))
            End If


            If PatPodSEl7 = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KFPod7", PatPodSEl7))

            End If

            ' VidProdObj goes to the procedure as an integer; its text form was used above only
            ' for the heading lookup.
            If VidProdObj = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_VPJ", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_VPJ", Konv.ObjVoInt(VidProdObj)))
            End If

            ' KupOd and KupDo, like the article bounds, are sent as text and can be set
            ' independently.
            If KupOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If TipKup = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipKup", TipKup))
            End If

            ' Gradovi and Regioni are each passed as one string; any list format inside them is
            ' left to the procedure.
            If Gradovi = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Gradovi", Gradovi))
            End If

            If Regioni = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If


            ' KoiPat is also passed to PopolniOpisi, so the same value both filters the data and
            ' appears in the descriptions.
            If KoiPat = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiPat", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiPat", KoiPat))
            End If

            'mesta unazad
            If PocnuvaSo = DaNe.Da Then
                ' Unlike the other filters, these two parameters are omitted entirely when
                ' PocnuvaSo is Ne; KolkuMesta is sent as text without an empty-string check.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
            End If


            ' Omitted rather than sent as NULL when empty, matching the conditional heading lines
            ' built for GrKup and GrArt above.
            If Not GrKup = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrKup", GrKup))
            End If

            If Not GrArt = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrArt", GrArt))
            End If

            ' Nivo is sent as text, whereas the Pod codes are converted to Int16.
            If Nivo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' SifTip goes through ObjVoInt and appears neither in the heading nor in the
            ' PopolniOpisi call.
            If SifTip = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Tip", Konv.ObjVoInt(SifTip)))
            End If


        End With

        ' Naslov and PodOpis are trimmed here so a leading vbNewLine left by a failed first lookup
        ' disappears; crNemaTakov and S, the procedure name, go in unchanged.
        IzvPreg = New IzvPreglKomerc(crNemaTakov, S, EdGolProc, Naslov.Trim, PodOpis.Trim)
        ' ImaFlaOpisi is set before the description array exists; FlaOpisi is assigned only after
        ' PopolniOpisi returns.
        IzvPreg.ImaFlaOpisi = True
        IzvPregOp = New IzvPreglOpisi

        Dim FlaOpisana() As String

        ' The call is positional, so each argument must stay in its slot, and many slots receive
        ' "" or DaNe.Ne. Pod6, Pod7, ADrugo6, ADrugo7, Divizija, VidProdObj, GrKup and GrArt do
        ' not appear in it; their text reaches the viewer only through Naslov and PodOpis.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", "", DatDo, "", "", "", "", "", "", _
                                   ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", _
                                   Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, TipKup, "", "", _
                                   TipDokProd, "", "", "", Brand, DaNe.Ne, "", _
                                   Pod1, KontraPod1, "", Pod2, KontraPod2, "", Pod3, KontraPod3, "", _
                                   Pod4, KontraPod4, "", Pod5, KontraPod5, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                   KoiPat, Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, _
                                   ADrugo1, DaNe.Ne, "", ADrugo2, DaNe.Ne, "", ADrugo3, DaNe.Ne, "", _
                                   ADrugo4, DaNe.Ne, "", ADrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                   "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", _
                                   FlaOpisana, "", "")

        ' FlaOpisana starts as Nothing; whatever PopolniOpisi left in it is what the viewer
        ' receives.
        IzvPreg.FlaOpisi = FlaOpisana

        ' Text repeats the title already given to the constructor, and OutPutNa receives the raw
        ' EkranPrinter code.
        IzvPreg.Text = EdGolProc
        IzvPreg.OutPutNa = EkranPrinter

        ' The command is complete at this point; PostTekRep receives it, and Startuvaj follows, in
        ' that order.
        IzvPreg.PostTekRep(cm)

        IzvPreg.Startuvaj()


        ' Show is called only for "E" or "G"; for any other EkranPrinter value the viewer is
        ' started, but no window is opened here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPreg.Show()
        End If

    End Sub



End Class
