' Builds two reports on IzvPreglFin, and each report is backed by a stored procedure. Each shared
' method turns its string and enum filters into three things: a title, free-text header lines, and
' a stored-procedure SqlCommand on the class-level connection cn, with DBNull sent for every empty
' filter. It then creates IzvPreglFin from a template name, procedure name, title and header text,
' hands over the finished command through PostTekRep, applies its own setup call, and runs
' Startuvaj. Lookups through BazaKomint, BazaOrgEd and BazaDivizii only add names to the header
' text and never change the query.
Imports System.Data.SqlClient

Partial Public Class IzvFin


#Region "Kniga na faktura po naplata"

    Public Shared Sub SpecPoKonta(ByVal EkranPrinter As String, ByVal Podr As Podreduvanje, ByVal KomOd As String, ByVal KomDo As String, ByVal ImeOd As String, ByVal ImeDo As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal SifraZa As String)

        Dim cmd As New SqlCommand
        Dim rep As IzvPreglFin
        Dim Param_opisi As String
        Dim NazRep, NazSP, NazRepBaza, PoDatumi As String
        Dim LogickaGreska As Greski
        Dim PoIme As String
        Dim bk As BazaKomint

        NazRepBaza = "crPrSpecPoKonta"
        NazSP = "sp_Specif_Komint_Konta"
        NazRep = "SPECIFIKACIJA PO KONTA"
        ' PoIme is "S" by default and "A" when Podr is Podreduvanje.PoIme. It goes only to
        ' rep.SpecifKonta, not to the procedure.
        PoIme = "S"

        If SifraZa = "1" Then
            NazRep = NazRep + " (KUPUVA^I)"
        ElseIf SifraZa = "2" Then
            NazRep = NazRep + " (DOBAVUVA^I)"
        End If
        If Podr = Podreduvanje.PoIme Then PoIme = "A"

        ' Each lookup uses PodigniOpcii.Postoecki. When Podigni does not return True, the code is
        ' still sent as a filter but adds no header text. Example: KomOd "100" and KomDo "200",
        ' both found, give "od 100 <name> do 200 <name>" plus a newline.
        If KomOd <> "" Then
            bk = New BazaKomint
            If bk.Podigni(KomOd, PodigniOpcii.Postoecki, LogickaGreska) = True Then
                Param_opisi = "od " & KomOd & " " & bk.ImeKup
            End If
        End If

        ' The KomDo text is appended to whatever KomOd produced. With only KomDo set and found,
        ' the header starts with " do ".
        If KomDo <> "" Then
            bk = New BazaKomint
            If bk.Podigni(KomDo, PodigniOpcii.Postoecki, LogickaGreska) = True Then
                Param_opisi = Param_opisi & " do " & KomDo & " " & bk.ImeKup & vbNewLine
            End If
        End If

        If SifOrgEd <> "" Then
            Dim BOE As New BazaOrgEd
            If BOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, LogickaGreska) = True Then
                Param_opisi = Param_opisi & "Org.ed.: " & SifOrgEd & " " & BOE.ImeOE & vbNewLine
            End If
        End If

        ' Either bound of a pair triggers its line, and both bounds go through Konv.DateTimeVoDat
        ' even if one is empty. The DatDok line ends with a newline; the DatNal line is appended
        ' after it without one.
        If DatDokOd <> "" Or DatDokDo <> "" Then
            PoDatumi = "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
        End If
        If DatNalOd <> "" Or DatNalDo <> "" Then
            PoDatumi = PoDatumi & "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo)
        End If

        ' SqlClient binds stored-procedure parameters by name, so the order of the Add calls below
        ' does not matter, but every name added must be one the procedure accepts.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP

            ' SifraZa is sent as given, even when empty, unlike the filters below, which map an
            ' empty string to DBNull.
            .Parameters.Add(New SqlParameter("@SifraZa", SifraZa))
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
            ' Partner codes are sent as strings, while the org unit at 100 is converted to Int32.
            If KomOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomOd))
            End If
            If KomDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomDo))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
        End With

        ' The command is complete before PostTekRep receives it. After that, SpecifKonta applies
        ' the PoIme choice and Startuvaj runs the report.
        rep = New IzvPreglFin(NazRepBaza, NazSP, NazRep, Param_opisi, PoDatumi)
        rep.Text = NazRep
        rep.OutPutNa = EkranPrinter
        Call rep.PostTekRep(cmd)
        Call rep.SpecifKonta(PoIme)
        Call rep.Startuvaj()
        ' Any EkranPrinter value other than "E" or "G" runs Startuvaj without showing the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If
    End Sub


    ''' <summary>
    ''' Chooses a procedure, template, title, orientation and optional parameter set from the flags,
    ''' with a fixed precedence. KakovRep PoUplati wins over VrPodatoci "I". EOS = Da is applied
    ''' last and replaces the procedure and title whatever was chosen before, but keeps the
    ''' template. Empty filters become DBNull. TipNal and SifOrgEd use Convert.ToInt32, and dates
    ''' use Convert.ToDateTime, so bad text throws before the report is built.
    ''' </summary>
    Public Shared Sub KngFktNaplata(ByVal EkranPrinter As String, ByVal VlIz As VlezIzlez, ByVal PlNe As PlatNeplat, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal SifOrgEd As String, ByVal TipNal As String, ByVal KomOd As String, ByVal KontraKomOd As DaNe, ByVal KomDo As String, ByVal Kto As String, ByVal Komerc As String, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal KontraPod2 As DaNe, ByVal KakovRep As KakovReport, ByVal VrPodatoci As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal KomercKako As String, ByVal PoDatNal As DaNe, ByVal Stavki As DaNe, ByVal KoiGradovi As String, ByVal Podred As Podreduvanje, ByVal SifDok As String, ByVal SamoAneks1 As DaNe, ByVal Denari As String, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal KoiRegioni As String, ByVal FaktBezOdob As DaNe, ByVal PatnikOdFra As DaNe, ByVal SifDiv As String, ByVal EOS As DaNe)

        Dim cmd As New SqlCommand
        Dim rep As IzvPreglFin
        Dim Opisi As IzvPreglOpisi
        Dim KontraGrupa As String
        Dim Param_opisi, PoDatumi As String
        Dim NazRep, NazSP, NazRepBaza, KoiFri, Prazen, AneksUplata, Orient, SoStavki As String
        Dim KFPod1, KFPod2, KFTipKup, KomercPoUplata, EOSSifrVoP As String
        Dim OpisiFte() As String
        Dim LogickaGreska As Greski
        Dim ProcOdobr As Decimal

        NazRepBaza = "crPrKnigaFaktNaplV"
        NazSP = "sp_Kniga_Fakt_Naplata"
        NazRep = "KNIGA NA FAKTURI PO NAPLATA"
        Param_opisi = ""
        PoDatumi = ""
        ' ImaAneks1 is "V" by default, "2" for Vlez and "1" for Izlez. It is sent as @Sifra_Za,
        ' selects the closing header text at 219 and is passed to rep.KngFktNaplata.
        Dim ImaAneks1 As String = "V"
        KoiFri = "S"
        Prazen = "N"
        SoStavki = "D"
        AneksUplata = "N"
        Orient = "P"
        ProcOdobr = 0
        KomercPoUplata = "U"
        KontraGrupa = ""
        KFTipKup = ""
        KFPod1 = ""
        KFPod2 = ""
        EOSSifrVoP = "N"

        If VlIz = VlezIzlez.Vlez Then
            ImaAneks1 = "2"
        ElseIf VlIz = VlezIzlez.Izlez Then
            ImaAneks1 = "1"
            NazRep = "KNIGA NA FAKTURI"
        End If

        ' Each Kontra flag becomes "D", or stays "" and so reaches the command as DBNull. These
        ' flags travel as parameters separate from the filter values they pair with.
        If KontraKomOd = DaNe.Da Then KontraGrupa = "D"
        If KontraPod1 = DaNe.Da Then KFPod1 = "D"
        If KontraPod2 = DaNe.Da Then KFPod2 = "D"
        If KontraTipKup = DaNe.Da Then KFTipKup = "D"

        If PoDatNal = DaNe.Da Then Prazen = "D"
        ' SoStavki is "N" only when Stavki is Ne; it is consumed by rep.KngFktNaplata at 432.
        If Stavki = DaNe.Ne Then SoStavki = "N"
        If SamoAneks1 = DaNe.Da Then AneksUplata = "D"
        If PatnikOdFra = DaNe.Da Then KomercPoUplata = "F"
        ' ProcOdobr stays 0 unless FaktBezOdob is Da, in which case it is read from the "ProcOdob"
        ' setting through Konv.ObjVoDec. It is sent only in the VrPodatoci "I" branch at 412.
        If FaktBezOdob = DaNe.Da Then ProcOdobr = Konv.ObjVoDec(TekParam.ZemiStr("ProcOdob"))

        ' KoiFri maps PlNe to "S", "P", "N" or "D", and any other PlNe keeps the initial "S". The
        ' title changes here only for KakovReport.PoFakturi.
        If PlNe = PlatNeplat.Site Then
            KoiFri = "S"
            If KakovRep = KakovReport.PoFakturi Then
                NazRep = "KNIGA NA FAKTURI PO NAPLATA"
            End If
        ElseIf PlNe = PlatNeplat.Plateni Then
            KoiFri = "P"
            If KakovRep = KakovReport.PoFakturi Then
                NazRep = "KNIGA NA FAKTURI PO NAPLATA - PLATENI"
            End If
        ElseIf PlNe = PlatNeplat.Neplateni Then
            KoiFri = "N"
            If KakovRep = KakovReport.PoFakturi Then
                NazRep = "KNIGA NA FAKTURI PO NAPLATA - NEPLATENI"
            End If
        ElseIf PlNe = PlatNeplat.Delumno Then
            KoiFri = "D"
            If KakovRep = KakovReport.PoFakturi Then
                NazRep = "KNIGA NA FAKTURI PO NAPLATA - DELUMNO PLATENI"
            End If
        End If

        If KakovRep = KakovReport.PoUplati Then
            NazSP = "sp_IzvZaNaplata"
            NazRep = "IZVE[TAJ ZA NAPLATA"
            ' The template follows VrPodatoci: "U" selects crIzvNaplataU, "D" or "O" select
            ' crIzvNaplataD, and any other value, including empty, selects crIzvNaplataP.
            If VrPodatoci = "U" Then
                NazRepBaza = "crIzvNaplataU"
            ElseIf VrPodatoci = "D" OrElse VrPodatoci = "O" Then
                NazRepBaza = "crIzvNaplataD"
            Else
                NazRepBaza = "crIzvNaplataP"
            End If

        ElseIf VrPodatoci = "I" Then
            ' This branch is reached only when KakovRep is not PoUplati. It switches to
            ' sp_IzvZaNaplata, sets orientation "L", picks the template from Podred, and adds
            ' header lines for SamoAneks1 and a non-empty Denari.
            NazSP = "sp_IzvZaNaplata"
            If ImaAneks1 = "1" Then
                NazRep = "KNIGA NA IZLEZNI FAKTURI"
            End If

            If Podred = Podreduvanje.PoKomintent Then
                NazRepBaza = "crKnigaFaktPoKom"
            Else
                NazRepBaza = "crKnigaFakt"
            End If
            If SamoAneks1 = DaNe.Da Then
                PoDatumi = "Samo komintenti so aneks1" & vbNewLine
            End If
            If Denari <> "" Then
                PoDatumi = PoDatumi & "Tolerirana razlika od " & Denari & " den." & vbNewLine
            End If
            Orient = "L"
        End If

        ' Any ImaAneks1 other than "1", including the default "V", takes the second text.
        If ImaAneks1 = "1" Then
            PoDatumi = PoDatumi & "za kupuva~i"
        Else
            PoDatumi = PoDatumi & "za dobavuva~i"
        End If

        If DatDospOd <> "" OrElse DatDospDo <> "" Then
            Param_opisi = "dospeva od " & Konv.DateTimeVoDat(DatDospOd) & " do " & Konv.DateTimeVoDat(DatDospDo)
        End If

        ' The division name is appended after vbNewLine even when Param_opisi is still empty. The
        ' Trim at 422 then removes that leading newline.
        If SifDiv <> "" Then
            Dim B As New BazaDivizii
            If B.Podigni(SifDiv, PodigniOpcii.Postoecki, LogickaGreska) = True Then
                Param_opisi = Param_opisi & vbNewLine & SifDiv & " " & B.Ime
            End If
        End If

        ' EOSSifrVoP = "D" later suppresses @KoiFri, @VratiPod and @KomercOd, which are sent only
        ' when EOSSifrVoP is "N".
        If EOS = DaNe.Da Then
            EOSSifrVoP = "D"
            NazSP = "sp_IzvZaNaplata_EOS"
            NazRep = "IZVE[TAJ ZA NAPLATA- EOS"
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP

            If ImaAneks1 = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", ImaAneks1))
            End If

            ' @KoiFri is added only for PoFakturi with VrPodatoci "Z" and no EOS. In the other
            ' branches KoiFri reaches the procedure only as @KoiUpl. Because binding is by name,
            ' these conditions must match what each selected procedure declares.
            If EOSSifrVoP = "N" Then
                If KakovRep = KakovReport.PoFakturi AndAlso VrPodatoci = "Z" Then
                    If KoiFri = "" Then
                        .Parameters.Add(New SqlParameter("@KoiFri", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KoiFri", KoiFri))
                    End If
                End If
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
            If DatDospOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
            End If
            If DatDospDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
            End If
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                ' TipNal uses Convert.ToInt32, which throws on non-numeric text, while SifDok goes
                ' through Konv.ObjVoInt instead.
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If
            If SifDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifDok)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If
            If Komerc = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Komerc))
            End If
            If KomOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomOd))
            End If
            If KomDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomDo))
            End If

            ' Pod1 to Pod5 and SifTip are converted with Konv.TxtVoInt16 before being sent.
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
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If
            ' The KF flags and @KFSifra_Kup_Od carry the "D" or DBNull values set at 155–158;
            ' KontraGrupa pairs with KomOd.
            If KFPod1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", KFPod1))
            End If
            If KFPod2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", KFPod2))
            End If
            If KFTipKup = "" Then
                .Parameters.Add(New SqlParameter("@KFTipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFTipkup", KFTipKup))
            End If
            If KontraGrupa = "" Then
                .Parameters.Add(New SqlParameter("@KFSifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Kup_Od", KontraGrupa))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@KoiGradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiGradovi", KoiGradovi))
            End If
            If KoiRegioni = "" Then
                .Parameters.Add(New SqlParameter("@KoiRegioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiRegioni", KoiRegioni))
            End If

            ' For PoUplati, @VratiPod gets VrPodatoci as passed in, and @KomercOd gets "U" or,
            ' when PatnikOdFra is Da, "F". Both are left out for the EOS procedure, but @KoiUpl is
            ' always added.
            If KakovRep = KakovReport.PoUplati Then
                If EOSSifrVoP = "N" Then
                    .Parameters.Add(New SqlParameter("@VratiPod", VrPodatoci))
                End If
                .Parameters.Add(New SqlParameter("@KoiUpl", KoiFri))
                If EOSSifrVoP = "N" Then
                    .Parameters.Add(New SqlParameter("@KomercOd", KomercPoUplata))
                End If

            ElseIf VrPodatoci = "I" Then
                ' In the "I" branch, @Fra_Uplata is fixed at "1" and @VratiPod at "I". @Aneks1 is
                ' "D" only when SamoAneks1 is Da, and @TolerKusok comes from Denari through
                ' Konv.ObjVoDec.
                .Parameters.Add(New SqlParameter("@Fra_Uplata", "1"))
                If EOSSifrVoP = "N" Then
                    .Parameters.Add(New SqlParameter("@VratiPod", "I"))
                End If
                .Parameters.Add(New SqlParameter("@KoiUpl", KoiFri))
                .Parameters.Add(New SqlParameter("@ProcOdobr", ProcOdobr))
                .Parameters.Add(New SqlParameter("@Aneks1", AneksUplata))
                .Parameters.Add(New SqlParameter("@TolerKusok", Konv.ObjVoDec(Denari)))
            End If

            ' @KomercKako and @Sifra_Div are added in every branch, including EOS.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            ' IIf evaluates both arguments, so Konv.ObjVoInt(SifDiv) runs even when SifDiv is
            ' empty. In that case its result is discarded and DBNull is sent.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
        End With


        ' Here the constructor receives PoDatumi before Param_opisi, each trimmed of surrounding
        ' whitespace and newlines.
        rep = New IzvPreglFin(NazRepBaza, NazSP, NazRep, PoDatumi.Trim, Param_opisi.Trim)
        rep.ImaFlaOpisi = True
        Opisi = New IzvPreglOpisi
        ' PopolniOpisi takes its arguments by position, so each value must stay in its slot.
        ' OpisiFte is passed in and whatever it holds afterwards becomes rep.FlaOpisi.
        Opisi.PopolniOpisi(SifOrgEd, "", "", DatDokOd, DatDokDo, "", "", DatNalOd, DatNalDo, "", "", "", "", "", DaNe.Ne, KomOd, KontraKomOd, KomDo, DaNe.Ne, Kto, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipKup, KontraTipKup, "", SifDok, "", "", "", TipNal, "", "", DaNe.Ne, "", Pod1, KontraPod1, "", Pod2, KontraPod2, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, Komerc, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", OpisiFte, "", "")
        rep.FlaOpisi = OpisiFte
        rep.Text = NazRep
        rep.OutPutNa = EkranPrinter
        ' Orientation is "P" unless the VrPodatoci "I" branch set it to "L".
        rep.Orientacija = Orient
        Call rep.PostTekRep(cmd)

        ' The report-specific setup gets ImaAneks1, KakovRep, Podred, SoStavki and VrPodatoci
        ' after the command has been handed over, and only then does Startuvaj run.
        Call rep.KngFktNaplata(ImaAneks1, KakovRep, Podred, SoStavki, VrPodatoci)
        Call rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

#End Region

End Class
