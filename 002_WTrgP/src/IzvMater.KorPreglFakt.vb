' Two shared routines each turn a set of filter arguments into a report run. Each routine maps its
' flag and code arguments to short "D"/"N"/letter codes. It builds header text from lookups of the
' given codes and fills a stored-procedure SqlCommand on the shared connection cn. Then it creates
' an IzvPreglMater instance and hands it the header text and the command. The report calls always
' run in the same order: construct, set properties, PostTekRep(Cmd), the configuration calls,
' Startuvaj, and Show only when EkranPrinter is "E" or "G".
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports WTrgP.StrTran
Partial Public Class IzvMater

    ''' <summary>
    ''' Each DaNe flag becomes a one- or two-character code, and each empty string argument becomes
    ''' DBNull in the command. Header text is built only from lookups that succeed. The command and
    ''' those codes are then passed to the report, whose analysis settings come from AnalMatDok,
    ''' AMDBezOdbRabat and PrikTezina.
    ''' </summary>
    Public Shared Sub KorPreglFakt( _
                        ByVal EkranPrinter As String, _
                        ByVal TipNal As String, _
                        ByVal TipDok As String, _
                        ByVal OrgEd As String, _
                        ByVal PrOrgEd As String, _
                        ByVal BrNalOd As String, _
                        ByVal BrNalDo As String, _
                        ByVal BrDokOd As String, _
                        ByVal BrDokDo As String, _
                        ByVal DatDokOd As String, _
                        ByVal DatDokDO As String, _
                        ByVal DatNalOd As String, _
                        ByVal DatNalDo As String, _
                        ByVal Komint As String, _
                        ByVal VI As VlezIzlez, _
                        ByVal sKakovRep As KakovReport, _
                        ByVal Stavki As DaNe, _
                        ByVal Danok As DaNe, _
                        ByVal Za As String, _
                        ByVal KoiOE As String, _
                        ByVal KojaGOrgEd As String, _
                        ByVal SamoFisc As DaNe, _
                        ByVal SamoNeFisc As DaNe, _
                        ByVal Nivo As String, _
                        ByVal KFNivo As DaNe, _
                        ByVal KFPrima As DaNe, _
                        ByVal Pat As String, _
                        ByVal PrikPoPodg As DaNe, _
                        ByVal SifMest As String, _
                        ByVal IznosOd As String, _
                        ByVal IznosDo As String, _
                        ByVal PoToc200 As DaNe, _
                        ByVal Drugo1 As String, _
                        ByVal Drugo2 As String, _
                        ByVal Drugo3 As String, _
                        ByVal Drugo4 As String, _
                        ByVal Drugo5 As String, _
                        ByVal NemaKomint As DaNe, _
                        ByVal NemaPatnik As DaNe, _
                        ByVal [Operator] As String, _
                        ByVal PoKojDatum As String, _
                        ByVal wKomerc As String, _
                        ByVal KoiGradovi As String, _
                        ByVal Podr As String, _
                        ByVal FinRazl As DaNe, _
                        ByVal BezOdbRabat As DaNe, _
                        ByVal SifDiv As String, _
                        ByVal NemaDiv As DaNe, _
                        ByVal Spremil As String, _
                        ByVal Prevoznik As String, _
                        ByVal PrikTez As DaNe, _
                        ByVal KomintDo As String, _
                        ByVal BezKomint As String _
                        )
        ' The SqlCommand runs c_ImeProc, while the report constructor receives c_ImeProcA, so the
        ' two procedure names are deliberately different here.
        Const c_ImeRep As String = "crKorPreglFakt"
        Const c_ImeProc As String = "sp_PreglFakturi_Korisnici"
        Const c_ImeProcA As String = "sp_Anal_MatDok"
        Const c_NazivRep As String = "PREGLED NA FAKTURI"
        Dim Pomozna As String = ""
        Dim Pomozna1 As String = ""
        Dim Cmd As New SqlClient.SqlCommand
        Dim myReport As IzvPreglMater
        Dim Grupa As String
        Dim poleRep As IzvIfc.PolinjaReport
        Dim Greska As Greski

        ' These are defaults. The ElseIf chains below only change them for the exact DaNe values
        ' tested, so any other enum value keeps the default.
        Dim MatDok_DaNe As String = "D"
        Dim sKoiPole As String
        Dim sStavki As String = "D"
        Dim Sel As String = "V"
        Dim sDaNePecPoFisc As String = ""
        Dim sBezPodgr As String = "N"
        ' Read once from the TekParam store under the key "AMD_PrikDatDosp" and passed unchanged
        ' to AnalMatDok.
        Dim sPrikDatDosp As String = TekParam.ZemiStr("AMD_PrikDatDosp")
        Dim stPom As String = ""
        Dim sBezKomint As String = "N"
        Dim sBezPatnik As String = "N"
        Dim sBezDiv As String = "N"
        Dim sBezFin As String = "N"
        ' Two characters: the first is D when BezOdbRabat is Da, the second copies Danok, but only
        ' in that case. For example, BezOdbRabat Da with Danok Ne gives "DN"; BezOdbRabat Ne
        ' always leaves "NN" whatever Danok is.
        Dim sBezOdbRabat As String = "NN"
        ' Nothing in this routine changes sPoGradovi, so @PoGradovi is always sent as "N".
        Dim sPoGradovi As String = "N"
        Dim sSoTez As String = "N"
        Dim ObjIzv As New IzvIfcKom

        ' Each Da flag switches its matching code from "N" to "D"; Ne or any other value leaves
        ' "N".
        If PrikPoPodg = DaNe.Da Then sBezPodgr = "D"
        If NemaKomint = DaNe.Da Then sBezKomint = "D"
        If NemaPatnik = DaNe.Da Then sBezPatnik = "D"
        If NemaDiv = DaNe.Da Then sBezDiv = "D"
        If FinRazl = DaNe.Da Then sBezFin = "D"

        If PrikTez = DaNe.Da Then sSoTez = "D"

        If BezOdbRabat = DaNe.Da Then
            If Danok = DaNe.Da Then
                sBezOdbRabat = "DD"
            Else
                sBezOdbRabat = "DN"
            End If
        End If

        If Danok = DaNe.Da Then
            MatDok_DaNe = "D"
        ElseIf Danok = DaNe.Ne Then
            MatDok_DaNe = "N"
        End If

        If Stavki = DaNe.Da Then
            sStavki = "D"
        ElseIf Stavki = DaNe.Ne Then
            sStavki = "N"
        End If


        ' Vlez gives "V", Izlez gives "I" and Site gives an empty string, which the command turns
        ' into DBNull for @VlIzl so no direction filter is sent.
        If VI = VlezIzlez.Vlez Then
            Sel = "V"
        ElseIf VI = VlezIzlez.Izlez Then
            Sel = "I"
        ElseIf VI = VlezIzlez.Site Then
            Sel = ""
        End If

        ' A code is set only when exactly one of the two flags is Da. With both Da or both Ne the
        ' code stays empty, @PecFisc is sent as DBNull and no fiscal line is added to the header.
        If SamoFisc = DaNe.Da AndAlso SamoNeFisc = DaNe.Ne Then
            sDaNePecPoFisc = "D"
        ElseIf SamoFisc = DaNe.Ne AndAlso SamoNeFisc = DaNe.Da Then
            sDaNePecPoFisc = "N"
        End If

        ' Pomozna collects header lines, each ending in vbCrLf. A failed Podigni lookup adds
        ' nothing. Greska receives the lookup result but is not read afterwards.
        If OrgEd <> "" Then
            Dim OrgEd1 As New BazaOrgEd
            If OrgEd1.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Pomozna = Pomozna & OrgEd & " " & OrgEd1.ImeOE & vbCrLf
            End If
        End If

        ' Uses the label text from report field kkDatDokOd when that field exists, otherwise fixed
        ' "od ... do" wording with dd/MM/yyyy dates. Both branches also read DatDokDO, so callers
        ' must supply a valid end date whenever a start date is given.
        If DatDokOd <> "" Then
            If ObjIzv.NajdiPoleReportIma("kkDatDokOd", poleRep) Then
                Pomozna = Pomozna & poleRep.Tekst & Konv.DateTimeVoDat(DatDokOd) & " to " & Konv.DateTimeVoDat(DatDokDO) & vbCrLf
            Else
                Pomozna = Pomozna & "od " & Convert.ToString(Format(Convert.ToDateTime(DatDokOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDokDO), "dd/MM/yyyy")) & vbCrLf
            End If
        End If

        If TipDok <> "" Then
            Dim TipDok1 As New BazaTipDok
            If TipDok1.Podigni(TipDok, PodigniOpcii.Postoecki, Greska) Then
                Pomozna = Pomozna & TipDok & " " & TipDok1.ImeDok & vbCrLf
            End If
        End If


        ' No line break follows this text, and nothing else is appended to Pomozna after it.
        If sDaNePecPoFisc = "D" Then
            Pomozna = Pomozna & "samo pe~ateni na fiskalen"
        ElseIf sDaNePecPoFisc = "N" Then
            Pomozna = Pomozna & "samo neispe~ateni na fiskalen"
        End If

        ' Pomozna1 is the second header block, holding the customer range and the excluded
        ' customer. If the Komint lookup fails but KomintDo succeeds, the text starts with " do ",
        ' and the Trim at the report constructor removes only the surrounding spaces.
        If Komint <> "" Then
            Dim Kup1 As New BazaKomint
            If Kup1.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                Pomozna1 = Komint & " " & Kup1.ImeKup
            End If
        End If

        If KomintDo <> "" Then
            Dim Kup2 As New BazaKomint
            If Kup2.Podigni(KomintDo, PodigniOpcii.Postoecki, Greska) Then
                Pomozna1 = Pomozna1 & " do " & KomintDo & "  " & Kup2.ImeKup
            End If
        End If

        If BezKomint <> "" Then
            Dim Kup3 As New BazaKomint
            If Kup3.Podigni(BezKomint, PodigniOpcii.Postoecki, Greska) Then
                Pomozna1 = Pomozna1 & vbCrLf & "bez komintent " & BezKomint & " " & Kup3.ImeKup
            End If
        End If

        ' PrikTez takes precedence over the tax choice. Otherwise the caption comes from report
        ' field kkCeniSoDanok or kkCeniBezDanok, depending on MatDok_DaNe, with fixed fallback
        ' text when the field is missing.
        If PrikTez = DaNe.Da Then
            Grupa = "TE@INI"
        Else
            If MatDok_DaNe = "D" Then
                If ObjIzv.NajdiPoleReportIma("kkCeniSoDanok", poleRep) Then
                    Grupa = poleRep.Tekst
                Else
                    Grupa = "SO DANOK"
                End If
            Else
                If ObjIzv.NajdiPoleReportIma("kkCeniBezDanok", poleRep) Then
                    Grupa = poleRep.Tekst
                Else
                    Grupa = "BEZ DANOK"
                End If
            End If
        End If

        ' Parameters are added by name to a stored-procedure command, so their order does not
        ' matter. Numeric codes go through Convert.ToInt32, which throws FormatException on
        ' non-numeric text, and dates go through Convert.ToDateTime under the same condition.
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = c_ImeProc
            .Parameters.Add(New SqlClient.SqlParameter("@BezOdbRabat", sBezOdbRabat))
            .Parameters.Add(New SqlClient.SqlParameter("@PoGradovi", sPoGradovi))

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If
            If PrOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
            End If
            If BrNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If
            If BrNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If BrDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If
            If BrDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDO = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDO)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            ' Customer codes are sent as strings without conversion, so leading zeros or letters
            ' reach the procedure unchanged.
            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", Komint))
            End If
            If KomintDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If

            If BezKomint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Bez_Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Bez_Sifra_Kup", BezKomint))
            End If

            If wKomerc <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            End If

            ' Unlike most filters, @PoKojDatum is always sent as given, even when it is an empty
            ' string.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))

            If Za = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", Za))
            End If
            If Sel = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", Sel))
            End If
            If Nivo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            End If
            ' Both KF flags send "D" for any value other than Ne, and DBNull for Ne.
            If KFNivo = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nivo", "D"))
            End If

            If KFPrima = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_prim", "D"))
            End If
            If sDaNePecPoFisc = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@PecFisc", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@PecFisc", sDaNePecPoFisc))
            End If

            ' For any other report kind the @SoDDV parameter is not added to the command at all.
            If sKakovRep = KakovReport.Zbiren Then

                .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", MatDok_DaNe))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If


            If SifMest = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
            End If


            If [Operator] = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", [Operator]))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@NemaKomint", sBezKomint))
            .Parameters.Add(New SqlClient.SqlParameter("@NemaPatnik", sBezPatnik))
            .Parameters.Add(New SqlClient.SqlParameter("@SoTezini", sSoTez))
            .Parameters.Add(New SqlClient.SqlParameter("@NemaDivizija", sBezDiv))


            ' IIf evaluates both of its arguments, so Konv.ObjVoInt(SifDiv) is called even when
            ' SifDiv is empty; only the chosen value is stored.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))

            If Prevoznik = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", Prevoznik))
            End If
            ' Whitespace-only Spremil counts as empty and becomes DBNull. Spremil must not be
            ' Nothing, because Trim is called on it.
            If Spremil.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Spremil", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Spremil", Spremil.Trim))
            End If
        End With

        ' Both header blocks are trimmed before they are handed to the report. gSifraOe and
        ' gGrupaOe receive the raw OrgEd and KoiOE codes, not the looked-up names.
        myReport = New IzvPreglMater(c_ImeRep, c_ImeProcA, c_NazivRep, Pomozna.Trim, Pomozna1.Trim)
        myReport.gSifraOe = OrgEd
        myReport.gGrupaOe = KoiOE
        myReport.Text = c_NazivRep
        myReport.OutPutNa = EkranPrinter
        ' The command is handed over before the analysis settings, and Startuvaj comes only after
        ' all of them.
        myReport.PostTekRep(Cmd)
        ' Passes the derived codes rather than the DaNe arguments, plus a literal "N". stPom is
        ' still the empty string set at its declaration.
        myReport.AnalMatDok(MatDok_DaNe, sStavki, sKoiPole, Grupa, sBezPodgr, sPrikDatDosp, "N", stPom, sKakovRep, IznosOd, IznosDo, PoToc200, sDaNePecPoFisc, Podr, sBezFin)
        myReport.AMDBezOdbRabat(sBezOdbRabat)
        myReport.PrikTezina(sSoTez)
        myReport.Startuvaj()

        ' For any other EkranPrinter value the report is started but its form is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            myReport.Show()
        End If

    End Sub

    ''' <summary>
    ''' Chooses between two report/procedure pairs based on bPodelArt, works out a one-letter
    ''' grouping code and builds two header blocks from code lookups. It then sends a parameter set
    ''' that differs by variant, and runs the report with the same call order as KorPreglFakt.
    ''' </summary>
    Public Shared Sub PreglCenPoPodgrKup( _
                        ByVal EkranPrinter As String, _
                        ByVal Grupa As String, _
                        ByVal Podgrupa As String, _
                        ByVal Komint As String, _
                        ByVal Drugo7 As String, _
                        ByVal GrpBy As GrupirajPo, _
                        ByVal bPodelArt As String, _
                        ByVal TipKup As String, _
                        ByVal Drugo1 As String, _
                        ByVal SvrtiGi As DaNe _
                        )

        ' Declared with Dim rather than Const because the bPodelArt branch below replaces both
        ' names.
        Dim c_ImeRep As String = "crCenPoPodgrKup"
        Dim c_ImeProc As String = "sp_PreglCenPoPodgr_Kup"
        Const c_NazivRep As String = "PREGLED NA KOMERCIJALNI USLOVI PO KOMINTENTI"
        Dim Pomozna As String = ""
        Dim Pomozna1 As String = ""
        Dim Cmd As New SqlClient.SqlCommand
        Dim myReport As IzvPreglMater
        Dim stPom As String
        Dim Sel As String
        Dim Greska As Greski
        ' The default is "K". PoPodgrupa gives "P", PoGrupa gives "G" and PoNisto gives "7". When
        ' bPodelArt is "1" and SvrtiGi is Da, the result is overridden with "D" whatever GrpBy
        ' was.
        Dim sGroup As String = "K"
        Dim BezDanok As String = "N"
        If GrpBy = GrupirajPo.PoPodgrupa Then
            sGroup = "P"
        ElseIf GrpBy = GrupirajPo.PoGrupa Then
            sGroup = "G"
        ElseIf GrpBy = GrupirajPo.PoNisto Then
            sGroup = "7"
        End If


        ' Only the exact string "1" selects the second report and procedure; any other value,
        ' including an empty one, keeps the first pair.
        If bPodelArt = "1" Then
            c_ImeRep = "crCenPoPodgrTipKup"
            c_ImeProc = "sp_PreglCenPoPodgr_TipKup"
            If SvrtiGi = DaNe.Da Then
                sGroup = "D"
            End If
        End If

        ' Only the customer line ends in vbCrLf. The Drugo7 and Drugo1 texts are appended with no
        ' separator, so when both are found they run together on one line, for example "5 Name3
        ' Name".
        If Komint <> "" Then
            Dim Kup1 As New BazaKomint
            If Kup1.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                Pomozna = Komint & " " & Kup1.ImeKup.Trim & vbCrLf
            End If
        End If

        If Drugo7 <> "" Then
            ' A fresh BazaDrugoX is used for each code, and KoeDrugo is set to "7" (or "1" below)
            ' before Podigni is called.
            Dim Drugoo7 As New BazaDrugoX
            Drugoo7.KoeDrugo = "7"
            If Drugoo7.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) Then
                Pomozna = Pomozna & Drugo7 & " " & Drugoo7.Ime
            End If
        End If

        If Drugo1 <> "" Then
            Dim Drugoo1 As New BazaDrugoX
            Drugoo1.KoeDrugo = "1"
            If Drugoo1.Podigni(Drugo1, PodigniOpcii.Postoecki, Greska) Then
                Pomozna = Pomozna & Drugo1 & " " & Drugoo1.Ime
            End If
        End If

        ' Pomozna1 holds the group, then the subgroup after a line break. If only the subgroup is
        ' found, the leading vbCrLf is removed by the Trim at the report constructor.
        If Grupa <> "" Then
            Dim Gr1 As New BazaGrupi
            If Gr1.Podigni(Grupa, PodigniOpcii.Postoecki, Greska) Then
                Pomozna1 = Grupa & " " & Gr1.ImeGrupa
            End If
        End If

        If Podgrupa <> "" Then
            Dim PodGr As New BazaPodgrupi
            If PodGr.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greska) Then
                Pomozna1 = Pomozna1 & vbCrLf & Podgrupa & " " & PodGr.ImePodGr & vbCrLf
            End If
        End If

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = c_ImeProc

            ' The second variant sends only @Drugo1 and @TipKup. Grupa, Podgrupa, Drugo7 and
            ' Komint may still appear in the header text but are not sent to that procedure.
            If bPodelArt = "1" Then
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If
                If TipKup = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipKup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipKup", TipKup))
                End If
            Else
                If Grupa = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podgrupa = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
                End If
                If Drugo7 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
                End If
                If Komint = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
                End If
            End If
        End With

        ' Here the same procedure name goes to both the command and the report constructor, unlike
        ' KorPreglFakt.
        myReport = New IzvPreglMater(c_ImeRep, c_ImeProc, c_NazivRep, Pomozna.Trim, Pomozna1.Trim)
        myReport.Text = c_NazivRep
        myReport.OutPutNa = EkranPrinter
        myReport.PostTekRep(Cmd)
        ' The grouping code is applied after the command is handed over and before Startuvaj.
        myReport.GrpBy(sGroup)
        myReport.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            myReport.Show()
        End If

    End Sub


End Class
