' Runs a stored procedure that produces a daily or monthly cumulative sales report, then builds
' and starts the report window over the same command. The many text filters arrive from the
' caller, and each is turned into a typed SQL parameter, with an empty string sent as database
' null. The procedure also returns two money totals through output parameters. Those totals, the
' grouping choice and the description texts built by DajKoment and PolniKoment are handed to an
' IzvPreglKomerc instance before Startuvaj runs. The report is shown only for screen-type output
' codes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

#Region " === SEKOJ REPORT sp_ IMA SVOJ GO: "
#End Region

#Region " === DEN/KUMUL PROIZVODSTVO ==="

    ''' <summary>
    ''' Parameters are strings or the DaNe/Podreduvanje enums; an empty string means "no filter" for
    ''' almost every one, so callers pass "" rather than Nothing for unused criteria.
    ''' </summary>
    Public Shared Sub KumulProd(ByVal EkranPrinter As String,
            ByVal SifOrgEd As String, ByVal KoiOrgEd As String,
            ByVal DatOd As String, ByVal DatDo As String,
            ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String,
            ByVal Podred As PodreduvanjeKomerc, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String,
            ByVal TipKup As String, ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String,
            ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal Pat As String, ByVal Objekti As String,
            ByVal TipDokProd As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String,
            ByVal SifTip As String, ByVal SifMst As String, ByVal Regioni As String, ByVal PoKojDatum As String,
            ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String,
            ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal MesDnevno As String, ByVal KomercKako As String,
            ByVal GroupBy As Podreduvanje, ByVal PrikArt As DaNe, ByVal PrikPodg As DaNe,
            ByVal TipDok_KnOdobr As String)
        ' Created once and kept after execution, because the same command object, with every
        ' parameter still bound, is passed to the report at PostTekRep.
        Dim cm As New SqlClient.SqlCommand
        ' Filled only from the two output parameters after ExecuteNonQuery and passed on unchanged
        ' to KumProd.
        Dim KomerVred As Decimal
        Dim KomerKumVred As Decimal
        Dim RepIzv As IzvPreglKomerc
        ' Sort code sent as @Podred: stays "S" unless PoIme is chosen, which gives "A".
        Dim RedosPodred As String = "S"
        Dim sp_Name As String
        Dim sp_ParamName As String
        Dim sp_NameRep As String
        ' Daily report title, replaced by the monthly title when MesDnevno is "M"; the chosen text
        ' becomes both the report caption and its window text.
        Dim KumulNaz As String = "DNEVEN KUMULATIVEN IZVE[TAJ ZA PRODA@BA"
        ' Ten description texts copied from sInfo after PolniKoment; the first two go to the
        ' report constructor, the rest to Opis3456 and Opis78910.
        Dim ParamTxt1 As String = ""
        Dim ParamTxt2 As String = ""
        Dim ParamTxt3 As String = ""
        Dim ParamTxt4 As String = ""
        Dim ParamTxt5 As String = ""
        Dim ParamTxt6 As String = ""
        Dim ParamTxt7 As String = ""
        Dim ParamTxt8 As String = ""
        Dim ParamTxt9 As String = ""
        Dim ParamTxt10 As String = ""
        ' Enum flags reduced to "D"/"N" text because KumProd takes them as strings.
        Dim PrikArtD As String = "N"
        Dim PrikPodgD As String = "N"

        ' Fixed orientation code; no input changes it.
        Dim Orientira As String = "L"
        Dim RazbijSost As String = "D"
        ' Grouping code for KumProd: "A" unless GroupBy is PoPodgr ("PG"), PoPatnik ("PA") or
        ' PoKomintent ("KO").
        Dim GroupByIzv As String = "A"
        ' Stays Nothing when TipDok_KnOdobr is empty or the document type cannot be loaded, and in
        ' that case Nothing is what KumProd receives.
        Dim TipDokKnOdob As String

        ' Example: Podred = PoIme, Razbij = Ne, PrikArt = Da gives RedosPodred "A", RazbijSost
        ' "N", PrikArtD "D"; unchanged inputs keep the defaults above.
        If Podred = PodreduvanjeKomerc.PoIme Then RedosPodred = "A"
        If Razbij = DaNe.Ne Then RazbijSost = "N"
        If PrikArt = DaNe.Da Then PrikArtD = "D"
        If PrikPodg = DaNe.Da Then PrikPodgD = "D"
        If MesDnevno = "M" Then KumulNaz = "MESE^EN KUMULATIVEN IZVE[TAJ ZA PRODA@BA"

        ' Any other Podreduvanje value leaves GroupByIzv at its default "A".
        If GroupBy = Podreduvanje.PoPodgr Then
            GroupByIzv = "PG"
        ElseIf GroupBy = Podreduvanje.PoPatnik Then
            GroupByIzv = "PA"
        ElseIf GroupBy = Podreduvanje.PoKomintent Then
            GroupByIzv = "KO"
        End If

        '=====================================   E PODGOTVENO ZA KNOW ODOBRUVANJE
        If TipDok_KnOdobr <> "" Then
            ' The document type is looked up only to build a readable label; the raw code is still
            ' what goes to the procedure as @TipDok_KnOdobr.
            Dim TipDokument As New BazaTipDok
            Dim Greski As Greski = Nothing
            ' PodigniOpcii.Postoecki loads an existing record; on success the label is the code, a
            ' space and ImeDok, so code "12" becomes "12 " followed by the type name.
            If TipDokument.Podigni(TipDok_KnOdobr, PodigniOpcii.Postoecki, Greski) Then
                TipDokKnOdob = TipDok_KnOdobr & " " & TipDokument.ImeDok
            End If
        End If
        '=====================================
        DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, "", Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, "", "", Pat, Objekti, Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", RazbijSost, PoKojDatum, KomercKako, "", "")
        ' sInfo is read only after DajKoment and PolniKoment have both run, so the ten texts
        ' reflect the filters passed in; indices 0 to 9 must exist.
        PolniKoment(Koment)
        ParamTxt1 = sInfo(0)
        ParamTxt2 = sInfo(1)
        ParamTxt3 = sInfo(2)
        ParamTxt4 = sInfo(3)
        ParamTxt5 = sInfo(4)
        ParamTxt6 = sInfo(5)
        ParamTxt7 = sInfo(6)
        ParamTxt8 = sInfo(7)
        ParamTxt9 = sInfo(8)
        ParamTxt10 = sInfo(9)

        ' sp_Name is what executes here, while sp_NameRep and sp_ParamName go to the report; the
        ' firm check below changes only sp_Name.
        sp_Name = "sp_Kumul_IzvZaProd"
        sp_ParamName = "crKumulProd"
        sp_NameRep = "sp_Kumul_IzvZaProd"

        ' For one firm value in TekParam.FirmaXML a different procedure runs, but the report still
        ' gets the default procedure name.
        If TekParam.FirmaXML = "RALLAZA" Then
            sp_Name = "sp_Kumul_IzvZaProd_POdmetnat"
        End If

        With cm
            .Connection = cn
            ' Uses the long timeout setting, since cumulative totals can scan a wide date range.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' Guarantees the parameter list holds only what is added below, in this order.
            .Parameters.Clear()
            .CommandText = sp_Name
            ' A company unit code that converts to 0 is sent as null, not as unit 0.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If
            ' Pod1 to Pod5 follow one pattern: empty gives null, anything else is converted to a
            ' 16-bit integer with TxtVoInt16.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            ' Drugo1 to Drugo5 use ObjVoInt, so they are sent as 32-bit integers rather than Int16
            ' like the Pod values.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException on
                ' text it cannot read, which aborts before any report is built.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' Sent unconditionally, even when empty, unlike the nullable filters around it.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                ' Article and customer ranges are passed as text, so their comparison is whatever
                ' the procedure does with strings.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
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
            'Potoa Podred as string
            If RedosPodred = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", RedosPodred))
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
            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand is converted to Int16, while group and subgroup codes stay text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                ' Route code converted with ObjVoInt to a 32-bit integer.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            If SifMst = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", SifMst))
            End If
            ' Always "D" or "N", never null, since RazbijSost starts as "D" and only Razbij = Ne
            ' changes it.
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", RazbijSost))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If Objekti = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Objekti))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
            End If

            '========================  E PODGOTVENO ZA KNOW ODOBRUVANJE
            If TipDok_KnOdobr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok_KnOdobr", DBNull.Value))
            Else
                ' The raw document-type code is sent, not the label built from ImeDok above.
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok_KnOdobr", TipDok_KnOdobr))
            End If
            '========================

            If PocnuvaSo = DaNe.Da Then
                ' When PocnuvaSo is not Da the parameter is left off the call entirely rather than
                ' sent as "N" or null.
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
            End If

            ' KolkuMesta, MesDnevno and KomercKako are always sent, with no empty-to-null mapping.
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", Konv.ObjVoInt(KolkuMesta)))
            .Parameters.Add(New SqlClient.SqlParameter("@Mesecno_Dnevno", MesDnevno))
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))

            ' Two money output parameters with scale 2 receive the totals; their Value of 0 is
            ' only an initial value before execution.
            .Parameters.Add(New SqlClient.SqlParameter("@DenKrVrednost", SqlDbType.Money))
            .Parameters("@DenKrVrednost").Value = 0
            .Parameters("@DenKrVrednost").Scale = 2
            .Parameters("@DenKrVrednost").Direction = ParameterDirection.Output


            .Parameters.Add(New SqlClient.SqlParameter("@KumKrVrednost", SqlDbType.Money))
            .Parameters("@KumKrVrednost").Value = 0
            .Parameters("@KumKrVrednost").Scale = 2
            .Parameters("@KumKrVrednost").Direction = ParameterDirection.Output
            ' ExecuteNonQuery is used because only the output parameters are read here.
            .ExecuteNonQuery()
            ' Output values are read only after execution; ObjVoDec turns the returned object,
            ' which may be DBNull, into Decimal.
            KomerVred = Konv.ObjVoDec(.Parameters("@DenKrVrednost").Value)
            KomerKumVred = Konv.ObjVoDec(.Parameters("@KumKrVrednost").Value)
        End With

        '=================================
        '           IZRAZUVANJE : MORA DA GRUPIRA
        '=================================
        RepIzv = New IzvPreglKomerc(sp_ParamName, sp_NameRep, KumulNaz, ParamTxt1, ParamTxt2)
        ' Caption and output target must be set before PostTekRep and Startuvaj so the report
        ' knows where to render.
        RepIzv.Text = KumulNaz
        RepIzv.OutPutNa = EkranPrinter
        RepIzv.Orientacija = Orientira
        ' Hands over the already-executed command with all parameters, so the report works from
        ' exactly the same filters.
        RepIzv.PostTekRep(cm)
        ' Passes period type, grouping code, display flags, document-type label and both totals
        ' computed above.
        RepIzv.KumProd(MesDnevno, GroupByIzv, PrikArtD, PrikPodgD, TipDokKnOdob, KomerVred, KomerKumVred)

        ' The remaining eight description texts are attached before Startuvaj so they appear in
        ' the generated report.
        RepIzv.Opis3456(ParamTxt3, ParamTxt4, ParamTxt5, ParamTxt6)
        RepIzv.Opis78910(ParamTxt7, ParamTxt8, ParamTxt9, ParamTxt10)
        ' Startuvaj comes last, after every property and text has been supplied.
        RepIzv.Startuvaj()

        ' Only "E" and "G" open the window here; for any other EkranPrinter value nothing after
        ' Startuvaj is called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then RepIzv.Show()
    End Sub
#End Region

End Class
