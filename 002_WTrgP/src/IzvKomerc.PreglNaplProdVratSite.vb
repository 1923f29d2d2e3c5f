' Two shared report launchers each turn filter strings into a stored-procedure SqlCommand and
' caption text, then pass both to a new IzvPreglKomerc form. Each command uses the shared
' connection cn and the timeout from TekOpc.TimeOutGolem. Empty filters are mostly sent as
' DBNull.Value, so the procedure receives SQL NULL rather than an empty string. The fixed order
' is: build the command, construct the form with the captions, set OutPutNa, call PostTekRep, then
' call Startuvaj. Show is called only for the output codes "E" and "G".
Imports System.Data.SqlClient
Imports WTrgP.Utils

Partial Public Class IzvKomerc

#Region "Pregled na Naplata"
    ''' <summary>
    ''' Builds two caption lines: info1 holds the payment type plus optional document types, and
    ''' info2 holds the date range plus optional salespeople.
    ''' </summary>
    Public Shared Sub PreglNapl(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, _
                                  ByVal TipUpl As String, ByVal TipDok As String, ByVal KoiPat As String)
        Dim Report As String
        Dim NazStore As String
        Dim TitlIzv As String
        Dim cmd As New SqlCommand
        Dim FrmIzvPreg As IzvPreglKomerc
        Dim info1 As String
        Dim info2 As String

        Report = "crPreglNapl"
        NazStore = "sp_Pregled_Naplata"
        TitlIzv = "PREGLED NA NAPLATA"
        info1 = "" : info2 = ""
        ' The payment-type line is always written, even when TipUpl is empty.
        info1 = "Tip na uplati: " & TipUpl
        If TipDok <> "" Then
            info1 = info1 & vbCrLf & "Tipovi na dokmenti: " & TipDok
        End If

        ' Because the test uses Or, a single bound is enough to build the range text, and the
        ' missing bound is still passed to Konv.DateTimeVoDat as an empty string.
        If DatOd <> "" Or DatDo <> "" Then
            info2 = resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        End If
        ' When no dates were given, info2 starts with a line break; for example, KoiPat "X" alone
        ' gives vbCrLf followed by "Komercijalisti: X".
        If KoiPat <> "" Then
            info2 = info2 & vbCrLf & "Komercijalisti: " & KoiPat
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazStore

            ' Unlike the other filters, TipUpl is passed as-is, so an empty value reaches the
            ' procedure as an empty string, not NULL.
            .Parameters.Add(New SqlParameter("@Sifra_DokUpl", TipUpl))
            ' IIf evaluates both branches, so Konv.ObjVoDate still runs on an empty date string,
            ' and its result is then discarded.
            .Parameters.Add(New SqlParameter("@DatumUplOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@DatumUplDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_DokFra", IIf(TipDok = "", DBNull.Value, TipDok)))
            .Parameters.Add(New SqlParameter("@Komercijalist", IIf(KoiPat = "", DBNull.Value, KoiPat)))
        End With

        FrmIzvPreg = New IzvPreglKomerc(Report, NazStore, TitlIzv, info1, info2)

        FrmIzvPreg.Text = TitlIzv
        FrmIzvPreg.OutPutNa = EkranPrinter
        ' The command must be handed over before Startuvaj runs.
        FrmIzvPreg.PostTekRep(cmd)

        FrmIzvPreg.Startuvaj()

        ' Any other EkranPrinter value still runs Startuvaj but skips Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmIzvPreg.Show()
        End If

    End Sub

#End Region

#Region "Pregled na Prodadeno i Vrateno"
    ''' <summary>
    ''' Runs the sold-and-returned report. Enum flags become one-letter codes, captions come from
    ''' DajKoment and PolniKoment through sInfo, and a group of optional filters is added to the
    ''' command only when non-empty.
    ''' </summary>
    Public Shared Sub ProdVratSite(ByVal EkranPrinter As String, ByVal Sifra_OE As String, ByVal KoiOE As String, _
                                ByVal DatOd As String, ByVal DatDo As String, ByVal Sifra_Art_Od As String, _
                                ByVal Sifra_Art_Do As String, ByVal Sifra_Kup_Od As String, ByVal Sifra_Kup_Do As String, _
                                ByVal Podred As PodreduvanjeKomerc, _
                                ByVal Kolku As Integer, _
                                ByVal Kto As String, ByVal Sifra_Gr As String, _
                                ByVal Sifra_Podg As String, ByVal Lokacija As String, ByVal Sif_Brand As String, _
                                ByVal Sif_ZbBrand As String, ByVal TipDokProd As String, _
                                ByVal SoDanok As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, _
                                ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
                                ByVal PoObjekti As DaNe, ByVal Pat As String, _
                                ByVal PatnikOdDokr As DaNe, ByVal PoArt As DaNe, _
                                ByVal PrikPat As String, ByVal GrPat As String, ByVal grupi As String, _
                                ByVal podgr As String, ByVal tipkomint As String, _
                                ByVal grpo As String, ByVal nadkg As String, ByVal pnadkg As String, ByVal grad As String, _
                                ByVal objekt As String, ByVal patnici As String)
        Dim Report As String
        Dim NazStore As String
        Dim TitlIzv As String
        Dim cmd As New SqlCommand
        Dim FrmIzvPreg As IzvPreglKomerc
        Dim info1 As String
        Dim info2 As String
        Dim Grupiran As String
        Dim op3in1 As String = ""
        Dim op3in2 As String = ""
        Dim op3in3 As String = ""
        Dim op3in4 As String = ""
        Dim op7in1 As String = ""
        Dim op7in2 As String = ""
        Dim op7in3 As String = ""
        Dim op7in4 As String = ""
        Dim patOd As String = "K"
        Dim poar As String = "D"

        Report = "crProdVratSite"
        NazStore = "sp_Prodadeno_Vrateno"
        TitlIzv = "PREGLED NA PRODADENO I VRATENO"
        info1 = "" : info2 = ""
        ' "S" is the fallback for any Podred other than the three listed values; for example,
        ' PoIme maps to "A" and PoVrednost maps to "V".
        Grupiran = "S"
        If Podred = PodreduvanjeKomerc.PoKolic Then
            Grupiran = "K"
        ElseIf Podred = PodreduvanjeKomerc.PoIme Then
            Grupiran = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            Grupiran = "V"
        End If
        ' patOd stays "K" unless PatnikOdDokr is Da, which gives "D".
        If PatnikOdDokr = DaNe.Da Then
            patOd = "D"
        End If
        ' poar is "N" only when PoArt is explicitly Ne, so any other enum value keeps "D".
        If PoArt = DaNe.Ne Then
            poar = "N"
        End If
        ' Arguments are positional, so the empty placeholders and the literal "D" must keep their
        ' places. This call and PolniKoment must run before sInfo is read.
        DajKoment(Sifra_OE, KoiOE, "", DatOd, DatDo, Sifra_Art_Od, Sifra_Art_Do, Sifra_Kup_Od, Sifra_Kup_Do, _
                    Kto, Sifra_Gr, Sifra_Podg, "", Sif_Brand, "", "", "", "", "", "", Sif_ZbBrand, _
                    "", "", Lokacija, "", "", Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, _
                    "", "", "D", "", "", "")

        PolniKoment(Koment)

        ' Ten caption strings are read from sInfo at indexes 0 through 9: two header lines, then
        ' two groups of four for Opis3456 and Opis78910.
        info1 = sInfo(0)
        info2 = sInfo(1)
        op3in1 = sInfo(2)
        op3in2 = sInfo(3)
        op3in3 = sInfo(4)
        op3in4 = sInfo(5)
        op7in1 = sInfo(6)
        op7in2 = sInfo(7)
        op7in3 = sInfo(8)
        op7in4 = sInfo(9)

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazStore

            ' These ten filters are left out of the call entirely when empty, instead of being
            ' sent as NULL.
            If PrikPat <> String.Empty Then
                .Parameters.Add(New SqlParameter("@PrikaziPatnik", PrikPat))
            End If
            If GrPat <> String.Empty Then
                .Parameters.Add(New SqlParameter("@GrPat", GrPat))
            End If
            If grupi <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Grupi", grupi))
            End If
            If podgr <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Podgrupi", podgr))
            End If
            If tipkomint <> String.Empty Then
                .Parameters.Add(New SqlParameter("@TipKomint", tipkomint))
            End If
            If grpo <> String.Empty Then
                .Parameters.Add(New SqlParameter("@GrupirajPo", grpo))
            End If
            If nadkg <> String.Empty Then
                .Parameters.Add(New SqlParameter("@VratiNadKg", nadkg))
            End If
            If pnadkg <> String.Empty Then
                .Parameters.Add(New SqlParameter("@VratiNadKgProc", pnadkg))
            End If
            If grad <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Sifra_Grad", grad))
            End If
            If objekt <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", objekt))
            End If
            ' The remaining filters are always sent, with empty strings mapped to DBNull.Value.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(Sifra_Art_Od = "", DBNull.Value, Sifra_Art_Od)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(Sifra_Art_Do = "", DBNull.Value, Sifra_Art_Do)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(Sifra_Kup_Od = "", DBNull.Value, Sifra_Kup_Od)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(Sifra_Kup_Do = "", DBNull.Value, Sifra_Kup_Do)))
            ' Grupiran carries the ordering code chosen from Podred.
            .Parameters.Add(New SqlParameter("@Podred", Grupiran))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Sifra_Gr = "", DBNull.Value, Sifra_Gr)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Sifra_Podg = "", DBNull.Value, Sifra_Podg)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokacija = "", DBNull.Value, Lokacija)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Sif_Brand = "", DBNull.Value, Sif_Brand)))
            .Parameters.Add(New SqlParameter("@Sifra_ZBrand", IIf(Sif_ZbBrand = "", DBNull.Value, Sif_ZbBrand)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, Drugo1)))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Drugo2)))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, Drugo3)))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, Drugo4)))
            .Parameters.Add(New SqlParameter("@Drugo5", IIf(Drugo5 = "", DBNull.Value, Drugo5)))
            ' Any SoDanok value other than Da is sent as "N"; the same rule applies to PoObjekti
            ' on the next line.
            .Parameters.Add(New SqlParameter("@Sodanok", IIf(SoDanok = DaNe.Da, "D", "N")))
            .Parameters.Add(New SqlParameter("@PoObjekti", IIf(PoObjekti = DaNe.Da, "D", "N")))
            .Parameters.Add(New SqlParameter("@GroupPoArt", poar))
            ' Pat takes precedence, then patnici, then NULL. For example, Pat "" with patnici
            ' "A,B" sends "A,B", while Pat "7" sends "7" whatever patnici holds.
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", IIf(patnici = "", DBNull.Value, patnici), Pat)))
            .Parameters.Add(New SqlParameter("@PatnikOd", patOd))
        End With

        FrmIzvPreg = New IzvPreglKomerc(Report, NazStore, TitlIzv, info1, info2)

        FrmIzvPreg.Text = TitlIzv
        FrmIzvPreg.OutPutNa = EkranPrinter
        FrmIzvPreg.PostTekRep(cmd)
        ' Both caption groups are set before Startuvaj runs.
        FrmIzvPreg.Opis3456(op3in1, op3in2, op3in3, op3in4)
        FrmIzvPreg.Opis78910(op7in1, op7in2, op7in3, op7in4)

        ' The branches are checked in priority order. PoObjekti Da wins over PrikPat "D", which
        ' wins over PoArt Da, so PoObjekti Da together with PoArt Da starts with "obj".
        If PoObjekti = DaNe.Da Then
            FrmIzvPreg.Startuvaj("obj")
        ElseIf PrikPat = "D" Then
            FrmIzvPreg.Startuvaj("pat")
        ElseIf PoArt = DaNe.Da Then
            FrmIzvPreg.Startuvaj("art")
        Else
            FrmIzvPreg.Startuvaj()
        End If

        ' As in PreglNapl, only "E" or "G" shows the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmIzvPreg.Show()
        End If

    End Sub

#End Region

End Class
