' Builds and runs an analytic report on packaging specifications by turning a long list of filter
' arguments into stored-procedure parameters and header text, then handing both to an
' IzvPreglMater report. The work is one straight pass through a shared method. It picks the report
' variant (form, procedure, title and orientation), maps enum flags to "D"/"N" strings, looks up
' names for the optional codes to build description blocks, fills a SqlCommand on the shared
' connection cn, and finally configures and starts the report. Option values come from TekParam
' and TekOpc, and the command is only executed through the report object.
Option Strict Off
Option Explicit On

Imports ADODB
Imports WTrgP.Konverzija
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Almost every String argument is an optional filter where "" means "not filtered". Empty
    ''' values are sent to the procedure as DBNull, and non-empty numeric or date codes are
    ''' converted first, so text that can't be converted makes the conversion throw before the
    ''' report is built.
    ''' </summary>
    Public Shared Sub AnalKatSpecPakuv( _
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
                                ByVal DatDokDo As String, _
                                ByVal DatNalOd As String, _
                                ByVal DatNalDo As String, _
                                ByVal Komint As String, _
                                ByVal VI As VlezIzlez, _
                                ByVal Za As String, _
                                ByVal ArtOd As String, _
                                ByVal ArtDo As String, _
                                ByVal Dobav As String, _
                                ByVal Grupa As String, _
                                ByVal Podg As String, _
                                ByVal Lokacija As String, _
                                ByVal MU As MaterUsl, _
                                ByVal KoiOE As String, _
                                ByVal SamoFisc As DaNe, _
                                ByVal Nivo As String, _
                                ByVal KFNivo As DaNe, _
                                ByVal Pat As String, _
                                ByVal SifMest As String, _
                                ByVal Drugo1 As String, _
                                ByVal Drugo2 As String, _
                                ByVal Drugo3 As String, _
                                ByVal Drugo4 As String, _
                                ByVal Drugo5 As String, _
                                ByVal Drugo6 As String, _
                                ByVal Drugo7 As String, _
                                ByVal NemaKomint As DaNe, _
                                ByVal NemaPatnik As DaNe, _
                                ByVal [Operator] As String, _
                                ByVal wKomerc As String, _
                                ByVal PoKojDatum As String, _
                                ByVal KoiGradovi As String, _
                                ByVal Spremil As String, _
                                ByVal Prevoznik As String, _
                                ByVal RabPlak As DaNe, _
                                ByVal RabKol As DaNe, _
                                ByVal RabAkc As DaNe, _
                                ByVal VkRab As Decimal, _
                                ByVal PlakRab As Decimal, _
                                ByVal KolRab As Decimal, _
                                ByVal AkcRab As Decimal, _
                                ByVal PlakRabDo As Decimal, _
                                ByVal KolRabDo As Decimal, _
                                ByVal AkcRabDo As Decimal, _
                                ByVal KtoAnal As String, _
                                ByVal KDrugo1 As String, _
                                ByVal KDrugo2 As String, _
                                ByVal KDrugo3 As String, _
                                ByVal KDrugo4 As String, _
                                ByVal KDrugo5 As String, _
                                ByVal KDrugo6 As String, _
                                ByVal KDrugo7 As String, _
                                ByVal Brend As String, _
                                ByVal DogBr As String, _
                                ByVal SifReg As String, _
                                ByVal GodisenIzv As DaNe, _
                                ByVal KojRep As KakovReport, _
                                ByVal SifDiv As String, _
                                ByVal PrikImeArt As Boolean, _
                                ByVal OrgEdDevVl As String)

        ' Reference value for PrikImeArt: a True argument yields "A" for PrikImeMat, anything else
        ' yields "X".
        Dim PrikPoz As Boolean = True
        Dim cmd As New SqlCommand
        ' Read once here and used only for annual reports, where it is passed to Rep.DDVBroj near
        ' the end.
        Dim SifraEDB As String = TekParam.ZemiStr("EDB")
        Dim Rep As IzvPreglMater
        Dim RepOpisi As IzvPreglOpisi
        Dim KupDob As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
        Dim Opis2 As String = ""
        Dim Opis3 As String = ""
        ' Default title for the monthly variant, replaced below for the annual, waste and control
        ' variants. The final value is passed to the report constructor and also set as Rep.Text.
        Dim Opis1 As String = "MESE^NA EVIDENCIJA"
        Dim stGolemaTab() As String
        Dim rsGolema As Greski
        Dim sSamoFisc As String = "N"
        ' Monthly defaults for form name, procedure and orientation; they stay in force when
        ' GodisenIzv is not Da and KojRep matches none of PoArtikl, Zbiren or Kontrolen.
        Dim FormNaziv As String = "crAnalKatSpecPakuv_M"
        Dim MatUsl As String = "M"
        Dim sVlezIzlez As String = "V"
        Dim SqlTekst As String = "sp_Anal_KatSpec"
        ' Orientation code passed to Rep.Orientacija; "L" is kept for every variant except the
        ' annual one, which switches it to "P".
        Dim VelicinaTab As String = "L"
        Dim sRabPlak As String = "N"
        Dim sRabKol As String = "N"
        Dim sRabAkc As String = "N"
        Dim sNemaKomint As String = "N"
        Dim sNemaPatnik As String = "N"
        Dim Dopoln As String = "D"
        Dim Vrednosti As String = ""
        Dim Vraboten As String = ""
        ' Display option read from parameters and passed unchanged to Rep.Prikazi once the report
        ' is configured.
        Dim Prikaz As String = TekParam.ZemiStr("SpecPakuv_NaEdProizv")
        ' IIf evaluates both branches and returns Object, hence the Konv.ObjVoStr wrap. Example:
        ' PrikImeArt = True gives "A", False gives "X".
        Dim sPrikImeArt As String = Konv.ObjVoStr(IIf(PrikImeArt = PrikPoz, "A", "X"))
        ' Packaging conversion option passed unchanged to Rep.PresmPakuvEko.
        Dim Presm As String = TekParam.ZemiStr("SpecPakuv_Presm")

        ' The annual flag is checked first, so it wins over KojRep for form, procedure and title.
        ' KojRep is still evaluated again later to add @ArtBezKatSpecPak or @Grupiran, even for
        ' annual runs.
        If GodisenIzv = DaNe.Da Then
            FormNaziv = "crAnalKatSpecPakuv_G"
            SqlTekst = "sp_Anal_KatSpec_Zb"
            Opis1 = "GODI[NA EVIDENCIJA"
            VelicinaTab = "P"
        ElseIf KojRep = KakovReport.PoArtikl Then
            FormNaziv = "crAnalKatSpecPakuv_A"
            Opis1 = "EVIDENCIJA ZA NAPRAVEN OTPAD"
        ElseIf KojRep = KakovReport.Zbiren Then
            FormNaziv = "crAnalKatSpecPakuv_ZB"
        ElseIf KojRep = KakovReport.Kontrolen Then
            FormNaziv = "crAnalKatSpecPakuv_KONTR"
            Opis1 = "PREGLED NA ARTIKLI SO PROMET BEZ VNESENA SPECIFIKACIJA"
        End If

        ' These flags become "D" or "N"; sNemaKomint and sNemaPatnik are always sent as
        ' parameters, never as DBNull.
        If RabPlak = DaNe.Da Then sRabPlak = "D" Else sRabPlak = "N"
        If RabKol = DaNe.Da Then sRabKol = "D" Else sRabKol = "N"
        If RabAkc = DaNe.Da Then sRabAkc = "D" Else sRabAkc = "N"
        If NemaKomint = DaNe.Da Then sNemaKomint = "D" Else sNemaKomint = "N"
        If NemaPatnik = DaNe.Da Then sNemaPatnik = "D" Else sNemaPatnik = "N"

        If VI = VlezIzlez.Izlez Then
            KupDob = KupuvacDobavuvac.Kupuvac
        ElseIf VI = VlezIzlez.Vlez Then
            KupDob = KupuvacDobavuvac.Dobavuvac
        Else
            KupDob = KupuvacDobavuvac.IKupIDob
        End If
        ' "X" marks "neither materials nor services" and is turned into DBNull for @MatUsl rather
        ' than being sent as a value.
        If MU = MaterUsl.Materijali Then
            MatUsl = "M"
        ElseIf MU = MaterUsl.Uslugi Then
            MatUsl = "U"
        Else : MatUsl = "X"
        End If

        If VI = VlezIzlez.Vlez Then sVlezIzlez = "V" _
          Else If VI = VlezIzlez.Izlez Then sVlezIzlez = "I" _
          Else If VI = VlezIzlez.Site Then sVlezIzlez = ""

        ' sSamoFisc feeds @PecFisc, and the same condition adds the matching resource text to the
        ' first description block Opis2.
        If SamoFisc = DaNe.Da Then sSamoFisc = "D" Else sSamoFisc = "N"
        If SamoFisc = DaNe.Da Then Opis2 = Opis2 + resOpisi.GetStrRob("rt-samo_pec_fisk")

        ' The expression parses as (PrOrgEd = "") = False, i.e. "not empty". Each lookup below
        ' calls Podigni with PodigniOpcii.Postoecki and appends text only when it returns True, so
        ' a code that isn't found still filters the query but adds nothing to the header.
        If PrOrgEd = "" = False Then
            Dim OE As New BazaOrgEd
            If OE.Podigni(PrOrgEd, PodigniOpcii.Postoecki, rsGolema) = True Then
                Opis2 = Opis2 + vbNewLine + resOpisi.GetStrRob("orged-pren") + PrOrgEd + " " + OE.ImeOE
            End If
        End If
        ' Appended after the org-unit line; every entry here begins with vbNewLine, and Opis2.Trim
        ' at construction removes the leading break when this is the first entry.
        If KtoAnal = "" = False Then
            Dim Anal As New BazaAnal
            If Anal.Podigni(KtoAnal, PodigniOpcii.Postoecki, rsGolema) = True Then
                Opis2 = Opis2 + vbNewLine + KtoAnal + " " + Anal.ImeAnal
            End If
        End If
        ' Opis3 gathers supplier, group and subgroup lines. The group line also ends with
        ' vbNewLine, so with group and subgroup both set there is a blank line between them. Trim
        ' only strips the outer breaks, e.g. only Grupa "12" gives vbNewLine & "12 Name" &
        ' vbNewLine, which trims to "12 Name".
        If Dobav = "" = False Then
            Dim Kom As New BazaKomint
            If Kom.Podigni(Dobav, PodigniOpcii.Postoecki, rsGolema) = True Then
                Opis3 = Opis3 + resOpisi.GetStrRob("fa-dob") + Dobav + " " + Kom.ImeKup
            End If
        End If
        If Grupa = "" = False Then
            Dim Grupi As New BazaGrupi
            If Grupi.Podigni(Grupa, PodigniOpcii.Postoecki, rsGolema) = True Then
                Opis3 = Opis3 + vbNewLine + Grupa + " " + Grupi.ImeGrupa + vbNewLine
            End If
        End If
        If Podg = "" = False Then
            Dim Podgr As New BazaPodgrupi
            If Podgr.Podigni(Podg, PodigniOpcii.Postoecki, rsGolema) = True Then
                Opis3 = Opis3 + vbNewLine + Podg + " " + Podgr.ImePodGr
            End If
        End If
        ' Vraboten collects carrier, "prepared by" and division lines and is passed trimmed as the
        ' second argument of Rep.DodOpis89.
        If Prevoznik = "" = False Then
            Dim Prev As New BazaPrevoznik
            If Prev.Podigni(Prevoznik, PodigniOpcii.Postoecki, rsGolema) = True Then
                Vraboten = Vraboten + vbNewLine + Prevoznik + " " + Prev.ImePrev
            End If
        End If
        ' Spremil is compared after Trim here and again for @Spremil, so a whitespace-only value
        ' neither shows in the header nor filters the query.
        If Spremil.Trim = "" = False Then
            Vraboten = Vraboten + vbNewLine + resOpisi.GetStrRob("fa-spremil") + Spremil
        End If
        If SifDiv = "" = False Then
            Dim Div As New BazaDivizii
            If Div.Podigni(SifDiv, PodigniOpcii.Postoecki, rsGolema) = True Then
                Vraboten = Vraboten + vbNewLine & SifDiv & " " & Div.Ime
            End If
        End If

        ' Plain assignment rather than append, because this is the first contributor to Vrednosti;
        ' entries that follow are prefixed with vbNewLine and the whole string is trimmed before
        ' Rep.DodOpis89.
        If KDrugo6 = "" = False Then
            Dim kd6 As New BazaKDrugo6
            If kd6.Podigni(KDrugo6, PodigniOpcii.Postoecki, rsGolema) = True Then
                Vrednosti = KDrugo6 & "  " & kd6.Ime
            End If
        End If
        If KDrugo7 = "" = False Then
            Dim kd7 As New BazaKDrugo7
            If kd7.Podigni(KDrugo7, PodigniOpcii.Postoecki, rsGolema) = True Then
                Vrednosti = Vrednosti + vbNewLine + KDrugo7 + "  " + kd7.Ime
            End If
        End If
        ' Only the header text uses the trimmed operator; @Sifra_Oper further down tests and sends
        ' the untrimmed argument.
        If [Operator].Trim = "" = False Then
            Vrednosti = Vrednosti + vbNewLine + [Operator].Trim
        End If

        If DogBr = "" = False Then
            Vrednosti = Vrednosti + vbNewLine + resOpisi.GetStrRob("fa-dogbr") + " " + DogBr
        End If

        If TipDok = "" = False Then
            Vrednosti = Vrednosti + vbNewLine + resOpisi.GetStrRob("p-tipdoki") + " " + TipDok
        End If

        ' The label here is a literal rather than a resource string, unlike the neighbouring
        ' entries that use resOpisi.GetStrRob.
        If OrgEdDevVl = "" = False Then
            Vrednosti = Vrednosti + vbNewLine + "Org.ed. dev. vlez " & OrgEdDevVl
        End If

        ' The command reuses the shared connection cn with the long timeout from TekOpc.
        ' Parameters are bound by name, so their order does not matter to SQL Server. The command
        ' is not executed here; it is handed to the report at Rep.PostTekRep.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlTekst
            ' Constant selector sent on every call, whichever variant is chosen.
            .Parameters.Add(New SqlParameter("@Sifra_Za", "3"))
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                ' Convert.ToInt32 on a string throws FormatException for non-numeric text and
                ' OverflowException beyond Int32, e.g. "12" becomes 12 while "12a" aborts before
                ' the report is created. The same holds for the org-unit and number-range codes
                ' below.
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@TipDok", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDok", TipDok))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If PrOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
            End If
            If BrNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If
            If BrNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If
            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
            Else
                ' Convert.ToDateTime parses using the current culture, so the same text can give
                ' different dates, or fail, on machines with different regional settings.
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            ' The supplier code Dobav filters through @Kto, the same value resolved to a name for
            ' the Opis3 header.
            If Dobav = "" Then
                .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Dobav))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If
            ' Condition is inverted compared with its neighbours (non-empty first) but has the
            ' same effect: an empty wKomerc sends DBNull.
            If wKomerc <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", System.DBNull.Value))
            End If
            ' Sent even when empty; unlike most filters there is no DBNull mapping for PoKojDatum.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            ' Tests the derived MatUsl rather than MU, so only the "neither" case from the mapping
            ' above sends DBNull.
            If MatUsl = "X" Then
                .Parameters.Add(New SqlParameter("@MatUsl", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@MatUsl", MatUsl))
            End If
            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If
            ' Only DaNe.Ne sends DBNull; any other KFNivo value sends "D".
            If KFNivo = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
            End If
            .Parameters.Add(New SqlParameter("@PecFisc", sSamoFisc))
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value))
            Else
                ' Numeric codes from here on go through Konv.ObjVoInt instead of Convert.ToInt32,
                ' so their handling of bad text follows that helper rather than throwing
                ' FormatException as above.
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            If SifMest = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Mest", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
            End If
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If
            If [Operator] = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oper", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            End If
            .Parameters.Add(New SqlParameter("@NemaKomint", sNemaKomint))
            .Parameters.Add(New SqlParameter("@NemaPatnik", sNemaPatnik))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Prevoznik = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prev", Prevoznik))
            End If
            ' Trimmed both in the test and in the value sent, matching the header check for
            ' Spremil.
            If Spremil.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Spremil", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Spremil", Spremil.Trim))
            End If
            If KtoAnal = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto_Anal", KtoAnal))
            End If
            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If
            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If
            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If
            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If
            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If
            If KDrugo6 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            End If
            If KDrugo7 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
            End If
            If Brend = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_drg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_drg", Brend))
            End If
            ' IIf evaluates both arguments, so for @Sifra_Reg the Konv.ObjVoInt(SifReg) call runs
            ' even when SifReg is empty; only the selected result (DBNull or the value) is bound.
            .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", System.DBNull.Value, DogBr)))
            .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", System.DBNull.Value, Konv.ObjVoInt(SifReg))))

            ' Variant-specific parameters are added only when they apply. For the monthly default
            ' neither @ArtBezKatSpecPak nor @Grupiran is present in the command at all, rather
            ' than being sent as DBNull.
            If KojRep = KakovReport.Kontrolen Then
                .Parameters.Add(New SqlParameter("@ArtBezKatSpecPak", "D"))
            ElseIf KojRep = KakovReport.PoArtikl OrElse KojRep = KakovReport.Zbiren Then
                .Parameters.Add(New SqlParameter("@Grupiran", "D"))
            End If

            If OrgEdDevVl = "" Then
                .Parameters.Add(New SqlParameter("@OrgEdEkolUvoz", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@OrgEdEkolUvoz", OrgEdDevVl))
            End If

        End With

        ' Opis2 and Opis3 are trimmed here, removing the leading vbNewLine left by the append
        ' pattern above.
        Rep = New IzvPreglMater(FormNaziv, SqlTekst, Opis1, Opis2.Trim, Opis3.Trim)
        Rep.ImaFlaOpisi = True
        RepOpisi = New IzvPreglOpisi
        ' Builds the generic filter description lines from the same arguments, with unused slots
        ' filled by "" and DaNe.Ne. The stGolemaTab array given as the third-to-last argument is
        ' what is assigned to Rep.FlaOpisi next, so this call must come before that assignment.
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDo, BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, ArtOd, ArtDo, _
                                     "", DaNe.Ne, Komint, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                     "", "", "", "", "", TipNal, "", "", DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", _
                                     KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, KFNivo, "", DaNe.Ne, _
                                     KoiGradovi, SifReg, DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", _
                                     Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", wKomerc, "", "", DaNe.Ne, "", _
                                     stGolemaTab, "", "")
        Rep.FlaOpisi = stGolemaTab
        Rep.Text = Opis1
        ' EkranPrinter is stored for output routing and checked again below to decide whether a
        ' window is shown.
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = VelicinaTab
        ' The prepared command is attached before the remaining options; Startuvaj at the end is
        ' what runs the report with everything set.
        Rep.PostTekRep(cmd)
        Rep.DodOpis89(Vrednosti.Trim, Vraboten.Trim)
        ' Only the annual variant receives the EDB code read from TekParam at the start of the
        ' method.
        If GodisenIzv = DaNe.Da Then Rep.DDVBroj(SifraEDB)
        Rep.Prikazi(Prikaz)
        Rep.PrikImeMat(sPrikImeArt)
        Rep.PresmPakuvEko(Presm)

        ' Runs after all options are set, so any new report setting must be applied before this
        ' line.
        Rep.Startuvaj()

        ' A form is shown only for "E" or "G"; any other EkranPrinter value leaves output to
        ' Startuvaj without calling Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

End Class
