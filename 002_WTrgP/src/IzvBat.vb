' Turns report-screen choices into stored-procedure calls and opens preview forms for two sales
' reports. Each routine first derives one-letter codes from the option arguments and looks up
' names for the selected codes to build header text. It then fills a SqlCommand on the shared
' connection cn, sending empty filter strings as DBNull, and hands the command to the preview form
' through PostTekRep. IzvPreglOpisi.PopolniOpisi fills the filter description lines, and
' OpisPodatok is merged into the first of them. Startuvaj then gets a layout key, and the form is
' shown only for the "E" and "G" outputs.
Option Explicit On 
Option Strict Off

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Holds only Shared routines and no instance state, so the constructor below does nothing beyond
''' the base call.
''' </summary>
Public Class IzvBat
    Public Sub New()
        MyBase.New()
    End Sub

    Public Shared Sub VkrstProdBat(ByVal SpecImeIzv As String, ByVal OpisPodatok As String, ByVal EkranPrinter As String, _
                                            ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                            ByVal SiteDatumi As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, _
                                            ByVal ArtOd As String, ByVal ArtDo As String, _
                                            ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
                                            ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, _
                                            ByVal Brand As String, ByVal Nivo As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                                            ByVal Razbij As DaNe, _
                                            ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Pod6 As String, ByVal Pod7 As String, _
                                            ByVal SifTip As String, _
                                            ByVal Regioni As String, ByVal Gradovi As String, _
                                            ByVal PoRedovi As String, ByVal PoKoloni As String, _
                                            ByVal PodgCena As KojaCena, _
                                            ByVal sKojIzv As KakovReport, _
                                            ByVal DaliNeraspr As DaNe, ByVal Neraspr As String, ByVal ImeNeraspr As String, _
                                            ByVal TipDokProd As String, _
                                            ByVal BrAktKom As DaNe, _
                                            ByVal KoiPat As String, _
                                            ByVal Skraten As DaNe, ByVal PrikNeKom As DaNe, ByVal PrikNeArt As DaNe, _
                                            ByVal KlucniDobav As String, ByVal SvrtiGi As DaNe, _
                                            ByVal KolkuPrik As Integer, ByVal KoiPrik As String, _
                                            ByVal ADrugo1 As String, _
                                            ByVal ADrugo2 As String, _
                                            ByVal ADrugo3 As String, _
                                            ByVal ADrugo4 As String, _
                                            ByVal ADrugo5 As String, _
                                            ByVal ADrugo6 As String, _
                                            ByVal ADrugo7 As String, _
                                            ByVal VidProdObj As String, _
                                            ByVal PrikAltIme As DaNe, _
                                            ByVal KomercKako As String, _
                                            ByVal KontraPod1 As DaNe, ByVal KontraPod2 As DaNe, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal KontraPod6 As DaNe, ByVal KontraPod7 As DaNe, _
                                            ByVal PocnuvaSo As DaNe, _
                                            ByVal KolkuMesta As String, _
                                            ByVal PoKojDatum As String, _
                                            ByVal GrpPoBrendVoArt As DaNe, _
                                            ByVal Divizija As String)

        '************************* Prebaruvanje od tabela *********************
        Dim cmdIzvestaj As New SqlClient.SqlCommand
        Dim frmPrebIzv As IzvPreglBat
        Dim frmOpisi As IzvPreglOpisi

        ' OpisPodred becomes the second header line of the form, built from the sales-object kind
        ' and the Pod6/Pod7 lookups, one entry per line.
        Dim OpisPodred As String
        Dim OpisRamka As String = ""
        ' OpisOrgED becomes the third header line, built from the ADrugo6/ADrugo7 lookups and the
        ' division lookup.
        Dim OpisOrgED As String
        Dim Avtomatski As String
        Dim KfPod1 As String
        Dim KfPod2 As String
        Dim KfPod3 As String
        Dim KfPod4 As String
        Dim KfPod5 As String
        Dim KfPod6 As String
        Dim KfPod7 As String
        Dim ImeSP As String
        Dim FlaOpisi() As String
        Dim VrskaGreska As Greski

        ' Set from PodgCena further down, but cleared to "" before PopolniOpisi, so the
        ' description call never receives the price-kind code.
        Dim KontraNa As String = "1"
        Dim NomMeri As String
        Dim TipVkrst As String
        Dim KojoPodred As String
        ' Fixed at "D" and never reassigned, so the ElseIf that tests it for "N" does not add
        ' @PoRegGrPat.
        Dim Avtom1 As String = "D"
        Dim GrPoBr As String
        Dim SoSekoj As String
        Dim AltIme As String

        ' Filled from the @BrKoloni output of the early execution. It stays 0 in the unassigned
        ' mode, and orientation there comes from KakoKol instead.
        Dim BrKoloni As Int32
        ' Orientation used only in the unassigned mode. The default is "L", and the unassigned
        ' branch below switches it to "P".
        Dim KakoKol As String = "L"
        Dim PocuvStep As String = "S"
        ' Both "fill empty" flags start as "D" and drop to "N" when the matching PrikNe option is
        ' Ne. They are sent as @NeraspredKom/@NeraspredArt only for assigned data with BrAktKom =
        ' Ne.
        Dim NapolniPrazniKol As String
        Dim NapolniPrazniRed As String

        OpisPodred = ""
        OpisOrgED = ""
        KfPod1 = ""
        KfPod2 = ""
        KfPod3 = ""
        KfPod4 = ""
        KfPod5 = ""
        KfPod6 = ""
        KfPod7 = ""

        Dim frmZ As New Zemi
        ' A value of "D" for the XML_REP setting sends the assigned-data layout through
        ' IzvLocalXML further down. Any other value uses a named layout.
        Dim StaroXml As String = Zemi.ZemiKonfig("XML_REP")

        NapolniPrazniKol = "D"
        NapolniPrazniRed = "D"

        ' The mode decides three things together: the form key (KojoPodred), the stored procedure
        ' (ImeSP) and the title (TipVkrst). Changing one without the others would mismatch the
        ' procedure's columns and the layout.
        If DaliNeraspr = DaNe.Ne Then
            KojoPodred = "crVkrsPoArt"
            ImeSP = "sp_ProdazbaPoPodelbi"
            TipVkrst = UCase(resOpisi.GetStrRob("rt-prodvkrst_artkom"))
        Else
            KojoPodred = "crVkrsNeraspr"
            ImeSP = "sp_ProdazbaPoPodelbi_BezPodel"
            TipVkrst = UCase(resOpisi.GetStrRob("nersapredeleni"))
            ' The unassigned report is always printed in portrait. Orientacija takes this value
            ' later instead of the column-count rule.
            KakoKol = "P"
        End If

        If PrikNeKom = DaNe.Ne Then
            NapolniPrazniRed = "N"
        End If
        If PrikNeArt = DaNe.Ne Then
            NapolniPrazniKol = "N"
        End If


        SoSekoj = "N" 'PrikSekoj
        GrPoBr = "N" 'PrikBrand
        AltIme = "N"

        ' A rotated report adds "rot" to the layout key used by Startuvaj. It also swaps the
        ' Tip/kolona/Naziv roles in the XML branch.
        If SvrtiGi = DaNe.Da Then
            SoSekoj = "D"
            OpisRamka = "rot"
        End If

        If PrikAltIme = DaNe.Da Then 'Opcija za overall objekt
            AltIme = "D"
        End If


        ' Each KfPod flag stays "" unless its KontraPod option is Da. The parameter block turns ""
        ' into NULL, so an unset KontraPod3 sends @KFPod3 = NULL and a set one sends "D".
        If KontraPod1 = DaNe.Da Then
            KfPod1 = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            KfPod2 = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            KfPod3 = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            KfPod4 = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            KfPod5 = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            KfPod6 = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            KfPod7 = "D"
        End If

        If GrpPoBrendVoArt = DaNe.Da Then
            GrPoBr = "D"
        End If


        If PodgCena = KojaCena.Krajna Then
            KontraNa = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            KontraNa = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            KontraNa = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            KontraNa = "4"
        End If

        ' NomMeri is only passed to PopolniOpisi here. "O" marks objects, and every other KomObj
        ' value gives "K".
        If KomObj = KomintObjekt.Objekt Then
            NomMeri = "O"
        Else
            NomMeri = "K"
        End If

        If Podred = PodreduvanjeKomerc.PoIme Then
            PocuvStep = "A" 'Sortire;nje po ime
        End If

        ' Sent as @RazbijSostav: "D" when Razbij is Da, "N" when it is Ne. It is also passed to
        ' PopolniOpisi.
        If Razbij = DaNe.Ne Then
            Avtomatski = "N"
        Else
            Avtomatski = "D"
        End If

        ' The sales-object kind is looked up by its code. Only when Podigni finds it does the code
        ' plus its name become the start of OpisPodred, so an unknown code leaves the line empty.
        If VidProdObj <> "" Then
            Dim rsVidProdObj As New BazaVidProdObj
            If rsVidProdObj.Podigni(VidProdObj, PodigniOpcii.Postoecki, VrskaGreska) Then
                OpisPodred = VidProdObj & " " & rsVidProdObj.Ime_VPJ
            End If
        End If


        ' Each found Pod6 code adds a new line to OpisPodred. With KontraPod6 = Da, the resource
        ' text "p-bez" goes in front of the code. A code that is not found adds nothing.
        If Pod6 <> "" Then
            Dim rsKDrugo6 As New BazaKDrugo6
            If rsKDrugo6.Podigni(Pod6, PodigniOpcii.Postoecki, VrskaGreska) Then
                If KontraPod6 = DaNe.Da Then
                    OpisPodred = OpisPodred + ControlChars.NewLine & resOpisi.GetStrRob("p-bez") & Pod6 & "  " & rsKDrugo6.Ime
                Else
                    OpisPodred = OpisPodred + ControlChars.NewLine & Pod6 & "  " & rsKDrugo6.Ime
                End If
            End If
        End If

        If Pod7 <> "" Then
            Dim rsKDrugo7 As New BazaKDrugo7
            If rsKDrugo7.Podigni(Pod7, PodigniOpcii.Postoecki, VrskaGreska) Then
                If KontraPod7 = DaNe.Da Then
                    OpisPodred = OpisPodred + ControlChars.NewLine & resOpisi.GetStrRob("p-bez") & Pod7 & "  " & rsKDrugo7.Ime
                Else
                    OpisPodred = OpisPodred + ControlChars.NewLine & Pod7 & "  " & rsKDrugo7.Ime
                End If
            End If
        End If

        ' The ADrugo6/ADrugo7 header lines are built only when BrAktKom is not Da. The division
        ' line after this block is added in either case.
        If BrAktKom <> DaNe.Da Then
            If ADrugo6 <> "" Then
                Dim rsDrugo6 As New BazaDrugoX
                rsDrugo6.KoeDrugo = "6"
                If rsDrugo6.Podigni(ADrugo6, PodigniOpcii.Postoecki, VrskaGreska) Then
                    OpisOrgED = ADrugo6 & " " & rsDrugo6.Ime
                End If
            End If
            If ADrugo7 <> "" Then
                Dim rsDrugo7 As New BazaDrugoX
                rsDrugo7.KoeDrugo = "7"
                If rsDrugo7.Podigni(ADrugo7, PodigniOpcii.Postoecki, VrskaGreska) Then
                    ' If ADrugo6 was empty or not found, OpisOrgED now starts with a line break.
                    ' The Trim at form construction removes it.
                    OpisOrgED = OpisOrgED & ControlChars.NewLine & ADrugo7 & " " & rsDrugo7.Ime
                End If
            End If
        End If

        If Divizija <> "" Then
            Dim rsDiv As New BazaDivizii
            If rsDiv.Podigni(Divizija, PodigniOpcii.Postoecki, VrskaGreska) Then
                OpisOrgED = OpisOrgED & ControlChars.NewLine & Divizija & " " & rsDiv.Ime
            End If
        End If


        '$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$ Izvestaj $$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$
        With cmdIzvestaj
            ' TekOpc.TimeOutGolem gives the command timeout. The command is both executed here for
            ' the column count and handed to the form, so all its settings must be in place first.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeSP
            ' Sent in every mode. The procedure name chosen above decides how the two grouping
            ' codes are used.
            .Parameters.Add(New SqlParameter("@Podelba", PoKoloni))
            .Parameters.Add(New SqlParameter("@PodelArt", PoRedovi))
            ' The unassigned procedure gets only the @BezPodelArtKup code. The assigned one gets
            ' the @IzvBat = "D" marker, the alternate-name flag and the supplier filter.
            If DaliNeraspr = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@BezPodelArtKup", Neraspr))
            Else
                .Parameters.Add(New SqlParameter("@IzvBat", "D"))
                .Parameters.Add(New SqlParameter("@Alt_ImeArt", AltIme))
                If KlucniDobav = "" Then
                    .Parameters.Add(New SqlParameter("@KlucniDobav", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KlucniDobav", KlucniDobav))
                End If

            End If

            ' The main filter block (dates, codes and ranges, organisation unit, division) is sent
            ' only when BrAktKom is not Da. In BrAktKom mode these filters are not sent to the
            ' server at all.
            If BrAktKom <> DaNe.Da Then
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
                End If

                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    ' The organisation unit, brand and Pod codes go through Konv.TxtVoInt16 as
                    ' numbers. The ranges, group and account codes go through as text.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
                End If
                If KoiOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
                End If

                If Lokac = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
                End If

                ' SiteDatumi = True sends NULL for both date bounds and ignores DatOd/DatDo.
                If SiteDatumi = True Then
                    .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                    .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
                End If

                If ArtOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
                End If
                If ArtDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
                End If


                If Konto = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Konto))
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

                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
                End If

                .Parameters.Add(New SqlParameter("@RazbijSostav", Avtomatski))
                ' IIf evaluates both of its arms, so Konv.ObjVoInt also runs on an empty code; its
                ' result is then discarded in favour of DBNull.
                .Parameters.Add(New SqlParameter("@APod1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
                .Parameters.Add(New SqlParameter("@APod2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
                .Parameters.Add(New SqlParameter("@APod3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
                .Parameters.Add(New SqlParameter("@APod4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
                .Parameters.Add(New SqlParameter("@APod5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
                .Parameters.Add(New SqlParameter("@APod6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
                .Parameters.Add(New SqlParameter("@APod7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))
                .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
                .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, Konv.ObjVoInt(Divizija))))
            ElseIf Avtom1 = "N" Then
                .Parameters.Add(New SqlParameter("@PoRegGrPat", "D"))
            End If

            ' The Pod1–Pod7, KFPod, type, sales-object, customer, city, region and KoiPat
            ' parameters are added in every mode, including BrAktKom and unassigned.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If

            If KfPod1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", KfPod1))
            End If
            If KfPod2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", KfPod2))
            End If
            If KfPod3 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", KfPod3))
            End If
            If KfPod4 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", KfPod4))
            End If
            If KfPod5 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", KfPod5))
            End If
            If KfPod6 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod6", KfPod6))
            End If
            If KfPod7 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod7", KfPod7))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            ' VidProdObj goes through Konv.ObjVoInt. The same code was already used for the header
            ' lookup above.
            If VidProdObj = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", Konv.ObjVoInt(VidProdObj)))
            End If


            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If


            If Gradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", Gradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            If KoiPat = "" Then
                .Parameters.Add(New SqlParameter("@KoiPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiPat", KoiPat))
            End If

            ' For assigned data only, the procedure is executed right here, before the form gets
            ' the command. This run is used only to read @BrKoloni, which decides page
            ' orientation.
            If DaliNeraspr = DaNe.Ne Then
                If BrAktKom = DaNe.Ne Then
                    .Parameters.Add(New SqlParameter("@NeraspredKom", NapolniPrazniRed))
                    .Parameters.Add(New SqlParameter("@NeraspredArt", NapolniPrazniKol))
                End If
                ' An Int output parameter preset to DBNull. If the procedure leaves it unset,
                ' BrKoloni falls back to 0.
                .Parameters.Add(New SqlParameter("@BrKoloni", SqlDbType.Int))
                .Parameters("@BrKoloni").Value = DBNull.Value
                .Parameters("@BrKoloni").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                If .Parameters("@BrKoloni").Value Is DBNull.Value Then
                    BrKoloni = 0
                Else
                    BrKoloni = Konv.ObjVoInt(.Parameters("@BrKoloni").Value)
                End If
            End If


            ' These two parameters are added after the execution above. The column-count run never
            ' sees them, but they are on the command handed to PostTekRep.
            If PocnuvaSo = DaNe.Da AndAlso BrAktKom = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
                ' @KolkuMesta is sent only when PocnuvaSo is Da, BrAktKom is Ne and the report
                ' kind is not Dinamicki.
                If sKojIzv <> KakovReport.Dinamicki Then
                    .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))
                End If
            End If

        End With

        ' Three special report keys add a fixed suffix to the title. Any other SpecImeIzv keeps
        ' the plain title.
        If SpecImeIzv = "kup_grp_1" Then
            TipVkrst = TipVkrst & " (U~estvo vo vkupniot promet)"
        ElseIf SpecImeIzv = "kup_grp_2" Then
            TipVkrst = TipVkrst & " (U~estvo vo vkupniot promet na komintentite)"
        ElseIf SpecImeIzv = "kup_grp_3" Then
            TipVkrst = TipVkrst & " (U~estvo vo vkupniot promet na grupite)"
        End If

        ' Trim removes the leading line breaks left when the first lookup of a header line found
        ' nothing. Example: Pod6 found with VidProdObj empty gives OpisPodred "\r\n12  Name",
        ' which is passed as "12  Name".
        frmPrebIzv = New IzvPreglBat(KojoPodred, ImeSP, TipVkrst, OpisPodred.Trim, OpisOrgED.Trim)
        frmPrebIzv.ImaFlaOpisi = True

        frmOpisi = New IzvPreglOpisi

        KontraNa = ""

        ' A dynamic assigned report in BrAktKom mode gets descriptions without dates or
        ' TipDokProd, since those filters were not sent either. Every other case passes the short
        ' dates, TipDokProd and KomercKako.
        If DaliNeraspr = DaNe.Ne AndAlso sKojIzv = KakovReport.Dinamicki AndAlso BrAktKom = DaNe.Da Then
            IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, _
"", "", "", "", "", "", "", "", "", _
ArtOd, ArtDo, "", DaNe.Ne, _
KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", _
Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", _
"", DaNe.Ne, TipKup, _
"", "", "", "", _
"", "", Brand, DaNe.Ne, "", _
Pod1, KontraPod1, "", _
Pod2, KontraPod2, "", _
Pod3, KontraPod3, "", _
Pod4, KontraPod4, "", _
Pod5, KontraPod5, "", "", DaNe.Ne, _
"", "", DaNe.Ne, KoiPat, Lokac, DaNe.Ne, Nivo, DaNe.Ne, _
"", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, ADrugo1, DaNe.Ne, _
"", ADrugo2, DaNe.Ne, "", ADrugo3, DaNe.Ne, "", ADrugo4, DaNe.Ne, _
"", ADrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
"", NomMeri, Avtomatski, PoKojDatum, "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        Else
            IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, _
"", DatOd.ToShortDateString, DatDo.ToShortDateString, _
"", "", "", "", "", "", _
ArtOd, ArtDo, "", DaNe.Ne, _
KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", _
Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", _
"", DaNe.Ne, TipKup, _
"", "", TipDokProd, "", _
"", "", Brand, DaNe.Ne, "", _
Pod1, KontraPod1, "", _
Pod2, KontraPod2, "", _
Pod3, KontraPod3, "", _
Pod4, KontraPod4, "", _
Pod5, KontraPod5, "", "", DaNe.Ne, _
"", "", DaNe.Ne, KoiPat, Lokac, DaNe.Ne, Nivo, DaNe.Ne, _
"", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, ADrugo1, DaNe.Ne, _
"", ADrugo2, DaNe.Ne, "", ADrugo3, DaNe.Ne, "", ADrugo4, DaNe.Ne, _
"", ADrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
"", NomMeri, Avtomatski, PoKojDatum, KomercKako, "", "", KontraNa, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        End If

        ' If FlaOpisi is still Nothing or empty after PopolniOpisi, it becomes a one-line array
        ' holding OpisPodatok. Otherwise OpisPodatok is added in parentheses to the first line.
        ' Example: first line "Filters" and OpisPodatok "Qty" give "Filters  (Qty)".
        If FlaOpisi Is Nothing OrElse FlaOpisi.Length = 0 Then
            ReDim FlaOpisi(0)
            FlaOpisi(0) = OpisPodatok
        Else
            FlaOpisi(0) = FlaOpisi(0) & "  (" & OpisPodatok & ")"
        End If

        frmPrebIzv.FlaOpisi = FlaOpisi
        frmPrebIzv.Text = TipVkrst
        frmPrebIzv.OutPutNa = EkranPrinter

        ' Orientation rule: unassigned data uses KakoKol ("P"). Otherwise fewer than 5 result
        ' columns give portrait, so BrKoloni 4 gives "P" and 5 gives "L".
        If DaliNeraspr = DaNe.Da Then
            frmPrebIzv.Orientacija = KakoKol
        ElseIf BrKoloni < 5 Then
            frmPrebIzv.Orientacija = "P"
        Else
            frmPrebIzv.Orientacija = "L"
        End If

        ' The form receives the fully built command before Startuvaj picks the layout.
        frmPrebIzv.PostTekRep(cmdIzvestaj)

        'ovie za raspredelenite kolku prikazuvam
        If DaliNeraspr = DaNe.Ne Then

            ' In the XML mode, KoiPrik decides which value fields go into the local XML cross-tab.
            ' Otherwise only its first letter goes into the layout key.
            If StaroXml = "D" Then
                Dim kolona As String
                Dim Naziv As String
                Dim Tip As String
                Dim PolinjaArt As String
                Dim StoPrikaz As String
                Tip = "SifraPodel"
                kolona = "Ime Tip"
                Naziv = "ImePodel"
                PolinjaArt = ""
                StoPrikaz = ""
                ' Rotation swaps which source columns act as the grouping key, the column headings
                ' and the name field given to IzvLocalXML.VkrstArtKom.
                If SvrtiGi = DaNe.Da Then
                    Tip = "Tip"
                    kolona = "ImePodel SifraPodel"
                    Naziv = "Ime"
                End If


                ' Each letter found anywhere in KoiPrik adds one field name and one "N" to two
                ' parallel space-separated lists. Example: KoiPrik "TV" with the Krajna price
                ' gives " BrutoTezina Vr_Krajna" and " N N", which Trim turns into "BrutoTezina
                ' Vr_Krajna" and "N N".
                If KoiPrik.IndexOf("K") > -1 Then
                    PolinjaArt = PolinjaArt & "Kolicina"
                    StoPrikaz = StoPrikaz & "N"
                End If

                If KoiPrik.IndexOf("B") > -1 Then
                    PolinjaArt = PolinjaArt & " BrandKolic"
                    StoPrikaz = StoPrikaz & " N"
                End If
                If KoiPrik.IndexOf("T") > -1 Then
                    PolinjaArt = PolinjaArt & " BrutoTezina"
                    StoPrikaz = StoPrikaz & " N"
                End If
                If KoiPrik.IndexOf("N") > -1 Then
                    PolinjaArt = PolinjaArt & " NetoTezina"
                    StoPrikaz = StoPrikaz & " N"
                End If
                If KoiPrik.IndexOf("R") > -1 Then
                    PolinjaArt = PolinjaArt & " Vr_RazlCena"
                    StoPrikaz = StoPrikaz & " N"
                End If
                If KoiPrik.IndexOf("H") > -1 Then
                    PolinjaArt = PolinjaArt & " Hektolitri"
                    StoPrikaz = StoPrikaz & " N"
                End If
                If KoiPrik.IndexOf("F") > -1 Then
                    PolinjaArt = PolinjaArt & " BrFakturi"
                    StoPrikaz = StoPrikaz & " N"
                End If
                If KoiPrik.IndexOf("A") > -1 Then
                    PolinjaArt = PolinjaArt & " Brojnost"
                    StoPrikaz = StoPrikaz & " N"
                End If
                ' "V" adds the value field that matches the chosen price kind, so the displayed
                ' value follows the same price choice as the rest of the report.
                If KoiPrik.IndexOf("V") > -1 Then
                    If PodgCena = KojaCena.Krajna Then
                        PolinjaArt = PolinjaArt & " Vr_Krajna"
                    ElseIf PodgCena = KojaCena.Osnovna Then
                        PolinjaArt = PolinjaArt & " Vr_Osnov"
                    ElseIf PodgCena = KojaCena.SoRabat Then
                        PolinjaArt = PolinjaArt & " Vr_SoRabat"
                    ElseIf PodgCena = KojaCena.DeviznaNPS Then
                        PolinjaArt = PolinjaArt & " Vr_NPS"
                    End If
                    StoPrikaz = StoPrikaz & " N"
                End If

                ' The field list is passed twice, once as the displayed fields and once as the
                ' last argument. Startuvaj is then called with the fixed key "XX".
                IzvLocalXML.VkrstArtKom("sp_ProdazbaPoPodelbi_XX", Tip, "S", kolona, _
                     "S S", PolinjaArt.Trim, StoPrikaz.Trim, Naziv, "S", PolinjaArt.Trim)
                frmPrebIzv.Startuvaj("XX")
            Else
                ' The layout key is the first letter of KoiPrik, "rot" when rotated, "_" and
                ' SpecImeIzv. Example: KoiPrik "KV", SvrtiGi Da and SpecImeIzv "kup_grp_1" give
                ' "Krot_kup_grp_1". An empty KoiPrik gives "_kup_grp_1".
                frmPrebIzv.Startuvaj(Mid(KoiPrik, 1, 1) & OpisRamka & "_" & SpecImeIzv)
            End If

        Else
            ' The unassigned report starts with no layout key.
            frmPrebIzv.Startuvaj()
        End If

        ' Only the "E" and "G" outputs open the form window. Any other EkranPrinter value relies
        ' on Startuvaj alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmPrebIzv.Show()
        End If

    End Sub

    ''' <summary>
    ''' Builds a sales-by-customer report, or a purchases-by-supplier report when Nabavki is Da. The
    ''' grouping comes from PoOrgEd, and PoMeseci adds a per-month split. The stored procedure
    ''' always gets the same parameter names, with NULL for each empty filter. Display codes go to
    ''' the form through TopListaProdKup, and the layout key is KoiPrik &amp; "_" &amp; SpecImeIzv.
    ''' </summary>
    Public Shared Sub ProdPoKupBat(ByVal SpecImeIzv As String, ByVal OpisPodatok As String, ByVal KoiPrik As String, ByVal EkranPrinter As String, _
                  ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                   ByVal DatOd As String, ByVal DatDo As String, _
                   ByVal ArtOd As String, ByVal ArtDo As String, _
                   ByVal KupOd As String, ByVal KupDo As String, _
                   ByVal Podred As PodreduvanjeKomerc, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
                   ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, _
                   ByVal PodgCena As KojaCena, _
                   ByVal Pakuvanje As DaNe, _
                   ByVal Podvleci As Podvleci, _
                   ByVal Dijagram As DaNe, _
                   ByVal StandKol As DaNe, _
                   ByVal NovaStrana As DaNe, _
                   ByVal KOjaGOrgEd As String, _
                   ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                   ByVal Razbij As DaNe, _
                   ByVal KoiGradovi As String, _
                   ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                   ByVal SifTip As String, _
                   ByVal Regioni As String, ByVal PoKojDatum As String, _
                   ByVal Drugo1 As String, _
                   ByVal Drugo2 As String, _
                   ByVal Drugo3 As String, _
                   ByVal Drugo4 As String, _
                   ByVal Drugo5 As String, _
                   ByVal PoMeseci As DaNe, ByVal Stavki As DaNe, _
                   ByVal Nabavki As DaNe, ByVal TipDokProd As String, ByVal SamoDevDok As DaNe, ByVal PoOrgEd As String, ByVal PrikKolic As String, ByVal Pat As String, _
                   ByVal IstTek As String, _
                   ByVal TipDokNab As String, _
                   ByVal Pod6 As String, ByVal Pod7 As String, _
                   ByVal Drugo6 As String, ByVal Drugo7 As String)


        Dim cmdIzvestaj As New SqlClient.SqlCommand

        Dim frmPrebIzv As IzvPreglKomerc
        Dim frmOpisi As IzvPreglOpisi

        Dim KontraNa As String
        Dim ImeSP As String
        Dim KojoPodred As String
        Dim NomMeri As String
        Dim Avtomatski As String
        Dim Dodatok1 As String
        Dim NivoPredmeti As String
        Dim FlaOpisi() As String
        Dim VrskaGreska As Greski

        Dim PodvlNa As String
        Dim Orientac As String
        Dim SoPakuv As String
        Dim SoDijagram As String
        Dim NovaStr As String

        Dim SamoDevOpis As String
        Dim OpisKoiFak As String

        ' The command runs the procedure named in KojoPodred. ImeSP is the first argument of the
        ' form constructor, and PoMeseci = Ne replaces it with the single-period name.
        ImeSP = "crProdPoKupPoMes"
        KojoPodred = "sp_ProdPoKup"
        ' The window title and heading text. The PoOrgEd, PoMeseci and Nabavki branches below
        ' overwrite it in that order, so the last matching branch wins.
        NivoPredmeti = "PRODA@BA PO KUPUVA^I, MESECI I ARTIKLI"

        ' PokNa is the sort code sent as @Podred. "S" is the default; the name order gives "A" and
        ' the value order gives "3".
        Dim PokNa As String = "S"
        Orientac = "L"
        NomMeri = "K"
        Dodatok1 = ""
        SamoDevOpis = "D"
        ' Pokazuvac is sent as @Sifra_Za: "1" for sales, and "2" when Nabavki is Da.
        Dim Pokazuvac As String = "1"
        Dim DevCena As String = "N"
        Dim KolicBr As String = "K"

        ' Without the monthly split, the report prints in portrait and uses the single-period form
        ' name.
        If PoMeseci = DaNe.Ne Then
            Orientac = "P"
            ImeSP = "crProdPoKup"
        End If
        If Stavki = DaNe.Ne Then
            SamoDevOpis = "N"
        End If
        ' DevCena = "D" is sent as @DevCena and also sets the header note below. A supplier lookup
        ' can then replace that note.
        If SamoDevDok = DaNe.Da Then
            DevCena = "D"
        End If
        ' KolicBr is sent as @PoOeKup. "O", "Z", "R" and "A" pass through unchanged, and any other
        ' PoOrgEd keeps "K". Only "O" and "Z" change the title.
        If PoOrgEd = "O" Then
            KolicBr = "O"
            NivoPredmeti = "PRODA@BA PO ORG. EDINICI, MESECI I ARTIKLI"
        ElseIf PoOrgEd = "Z" Then
            KolicBr = "Z"
            NivoPredmeti = "PRODA@BA PO OBJEKTI I MESECI"
        ElseIf PoOrgEd = "R" OrElse PoOrgEd = "A" Then
            KolicBr = PoOrgEd
        End If
        ' The PoMeseci = Ne titles replace any title set from PoOrgEd just above. Example: PoOrgEd
        ' "Z" with PoMeseci Ne gets the customer-analysis title, not the objects one.
        If PoMeseci = DaNe.Ne Then
            If PoOrgEd = "A" Then
                NivoPredmeti = "FINANSISKA ANALIZA PO GRUPI"
            Else
                NivoPredmeti = "FINANSISKA ANALIZA NA KUPUVA^I"
            End If

        End If

        If Podred = PodreduvanjeKomerc.PoIme Then
            PokNa = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            PokNa = "3"
        End If

        If KomObj = KomintObjekt.Objekt Then
            NomMeri = "O"
        End If

        SoPakuv = "N"
        SoDijagram = "D"
        NovaStr = "N"
        Avtomatski = "D"

        ' KontraNa becomes "1", "2", "3" or "4" for the four price kinds. It stays Nothing for any
        ' other PodgCena and is passed to PopolniOpisi and TopListaProdKup.
        If PodgCena = KojaCena.Krajna Then
            KontraNa = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            KontraNa = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            KontraNa = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            KontraNa = "4"
        End If

        ' The underline code is "1" or "2" for the two named choices, and "3" for every other
        ' Podvleci value.
        If Podvleci = WTrgP.Podvleci.PodvlKrajna Then
            PodvlNa = "1"
        ElseIf Podvleci = WTrgP.Podvleci.PodvlSoRabat Then
            PodvlNa = "2"
        Else
            PodvlNa = "3"
        End If

        If Pakuvanje = DaNe.Da Then
            SoPakuv = "D"
        End If
        If Dijagram = DaNe.Ne Then
            SoDijagram = "N"
        End If
        If NovaStrana = DaNe.Da Then
            NovaStr = "D"
        End If
        If Razbij = DaNe.Ne Then
            Avtomatski = "N"
        End If

        ' Purchases mode clears TipDokProd, so neither the parameters nor the descriptions carry a
        ' sales document type. Sales mode clears TipDokNab in the same way.
        If Nabavki = DaNe.Da Then
            Pokazuvac = "2"
            NivoPredmeti = "NABAVKA PO DOBAVUVA^I, MESECI I ARTIKLI"
            TipDokProd = ""
        Else
            TipDokNab = ""
        End If

        If DevCena = "D" Then
            OpisKoiFak = "Devizni ceni(samo devizni dokumenti)"
        Else
            OpisKoiFak = ""
        End If


        ' When the account code is found, the supplier line replaces OpisKoiFak, including a
        ' foreign-currency note set above. When it is not found, the earlier text stays.
        If Konto <> "" Then
            Dim rsKupDobav As New BazaKomint
            If rsKupDobav.Podigni(Konto, PodigniOpcii.Postoecki, VrskaGreska) Then
                OpisKoiFak = "Dobavuva~: " & Konto & " " & rsKupDobav.ImeKup
            End If
        End If

        ' Each found extra code adds a new line to Dodatok1. The text therefore starts with a line
        ' break; unlike the other report, it is passed to the form without Trim.
        If Pod6 <> "" Then
            Dim rsKDrugo6 As New BazaKDrugo6
            If rsKDrugo6.Podigni(Pod6, PodigniOpcii.Postoecki, VrskaGreska) Then
                Dodatok1 = Dodatok1 + ControlChars.NewLine & Pod6 & "  " & rsKDrugo6.Ime
            End If
        End If

        If Pod7 <> "" Then
            Dim rsKDrugo7 As New BazaKDrugo7
            If rsKDrugo7.Podigni(Pod7, PodigniOpcii.Postoecki, VrskaGreska) Then
                Dodatok1 = Dodatok1 + ControlChars.NewLine & Pod7 & "  " & rsKDrugo7.Ime
            End If
        End If

        If Drugo6 <> "" Then
            Dim rsDrugo6 As New BazaDrugoX
            rsDrugo6.KoeDrugo = "6"
            If rsDrugo6.Podigni(Drugo6, PodigniOpcii.Postoecki, VrskaGreska) Then
                Dodatok1 = Dodatok1 + ControlChars.NewLine & Drugo6 & " " & rsDrugo6.Ime
            End If
        End If
        If Drugo7 <> "" Then
            Dim rsDrugo7 As New BazaDrugoX
            rsDrugo7.KoeDrugo = "7"
            If rsDrugo7.Podigni(Drugo7, PodigniOpcii.Postoecki, VrskaGreska) Then
                Dodatok1 = Dodatok1 + ControlChars.NewLine & Drugo7 & " " & rsDrugo7.Ime
            End If
        End If

        '$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$ Izvestaj $$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$$
        With cmdIzvestaj
            ' This command is not executed here. It is only built and handed to the form, so the
            ' order of Add calls matters only for readability.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = KojoPodred
            .Parameters.Add(New SqlParameter("@Sifra_Za", Pokazuvac))
            .Parameters.Add(New SqlParameter("@PoOeKup", KolicBr))
            ' Here the organisation unit goes through Konv.TxtVoInt rather than an empty-string
            ' test. Any code that converts to 0 is sent as NULL.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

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

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If


            ' Dates arrive as text and go through Convert.ToDateTime with the current culture.
            ' Non-empty text that is not a date throws here, before any form is created.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            ' PokNa always holds "S", "A" or "3" at this point, so @Podred always gets a value.
            If PokNa = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", PokNa))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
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

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            ' NomMeri is always "K" or "O" here, so @Komint_Kobj always gets a value.
            If NomMeri = "" Then
                .Parameters.Add(New SqlParameter("@Komint_Kobj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Kobj", NomMeri))
            End If
            .Parameters.Add(New SqlParameter("@RazbijSostav", Avtomatski))

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            ' Both document-type parameters are always present. The one for the other mode is sent
            ' as NULL, so the procedure can tell sales from purchases together with @Sifra_Za.
            If Nabavki = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
                If TipDokNab = "" Then
                    .Parameters.Add(New SqlParameter("@TipDokNab", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipDoknab", TipDokNab))
                End If
            Else
                .Parameters.Add(New SqlParameter("@TipDokNab", DBNull.Value))
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
                End If
            End If
            .Parameters.Add(New SqlParameter("@DevCena", DevCena))

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If


            ' This report fills @KomercKako from IstTek. The same value also goes to PopolniOpisi.
            .Parameters.Add(New SqlParameter("@KomercKako", IstTek))
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If

            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If

        End With

        ' The form gets the two names, the title, the supplier or currency note, and the
        ' extra-code lines when it is constructed.
        frmPrebIzv = New IzvPreglKomerc(ImeSP, KojoPodred, NivoPredmeti, OpisKoiFak, Dodatok1)

        frmPrebIzv.ImaFlaOpisi = True
        frmOpisi = New IzvPreglOpisi

        ' Unlike the cross-tab report, the Pod codes go to PopolniOpisi with DaNe.Ne, because this
        ' report has no exclusion flags.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, KOjaGOrgEd, _
DatOd, DatDo, "", "", "", "", "", "", _
ArtOd, ArtDo, "", DaNe.Ne, _
KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", _
Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", _
TipKup, DaNe.Ne, "", _
"", "", TipDokProd, TipDokNab, "", "", _
Brand, DaNe.Ne, "", _
Pod1, DaNe.Ne, "", _
Pod2, DaNe.Ne, "", _
Pod3, DaNe.Ne, "", _
Pod4, DaNe.Ne, "", _
Pod5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, _
"", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, _
"", DaNe.Ne, Regioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, _
"", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, _
"", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
"", NomMeri, Avtomatski, PoKojDatum, IstTek, "", "", KontraNa, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")

        ' Same merge as in the cross-tab report: a missing or empty array becomes one line with
        ' OpisPodatok; otherwise OpisPodatok is added in parentheses to the first line.
        If FlaOpisi Is Nothing OrElse FlaOpisi.Length = 0 Then
            ReDim FlaOpisi(0)
            FlaOpisi(0) = OpisPodatok
        Else
            FlaOpisi(0) = FlaOpisi(0) & "  (" & OpisPodatok & ")"
        End If

        frmPrebIzv.FlaOpisi = FlaOpisi
        frmPrebIzv.Text = NivoPredmeti
        frmPrebIzv.OutPutNa = EkranPrinter
        frmPrebIzv.Orientacija = Orientac
        frmPrebIzv.PostTekRep(cmdIzvestaj)

        ' Passes the price, packaging, underline, chart, quantity, new-page, sort and
        ' document-line codes after the command. Startuvaj runs only after all of them are set.
        frmPrebIzv.TopListaProdKup(KontraNa, SoPakuv, PodvlNa, SoDijagram, PrikKolic, NovaStr, PokNa, SamoDevOpis)

        ' Example layout key: KoiPrik "K" with SpecImeIzv "abc" gives "K_abc".
        frmPrebIzv.Startuvaj(KoiPrik & "_" & SpecImeIzv)

        ' The window is shown only for the "E" and "G" outputs, as in the cross-tab report.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmPrebIzv.Show()
        End If

    End Sub

End Class
