' Builds and launches the turnover analysis report. The filter arguments of AnalObrt are mapped to
' short code strings and passed to DajKoment and PolniKoment. They are also bound as named
' parameters of a stored-procedure SqlCommand on the shared connection cn. That command, the codes
' and the ten descriptions read back from sInfo then go to an IzvPreglKomerc instance, which is
' configured and started. Order matters: sInfo is read only after DajKoment and PolniKoment run,
' and the report gets its command and options before Startuvaj is called.
Imports System.Data.SqlClient
Partial Public Class IzvKomerc

#Region " Analitika "

    ''' <summary>
    ''' Every filter arrives as a string or a small enum and ends up as a parameter of
    ''' sp_Analiza_TopLista. For most text filters an empty string means no restriction and becomes
    ''' DBNull. Date strings must be parseable by Convert.ToDateTime, and numeric codes go through
    ''' the Konv helpers before binding.
    ''' </summary>
    Public Shared Sub AnalObrt(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
                                ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, ByVal KolkuZapisi As String, _
                                ByVal Konto As String, ByVal Grupa As String, _
                                ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, _
                                ByVal PodgCena As KojaCena, ByVal Pakuvanje As DaNe, ByVal Podvleci As Podvleci, _
                                ByVal Dijagram As DaNe, ByVal KojReport As String, ByVal StandKol As DaNe, _
                                ByVal Brand As String, ByVal SifZbiren As String, ByVal KojaGOrgEd As String, _
                                ByVal Pod1 As String, ByVal Pod2 As String, ByVal PrikTezina As DaNe, ByVal KoiGradovi As String, _
                                ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                ByVal SifTip As String, ByVal SifMst As String, ByVal PoProdMest As DaNe, ByVal Regioni As String, _
                                ByVal PoKojDatum As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String)
        ' The same name is used as the command text and is also passed to the IzvPreglKomerc
        ' constructor, so the report and the command both depend on it.
        Const SpName As String = "sp_Analiza_TopLista"
        Const KojReportZaNab As String = "crTopListaAnal"
        Const ReportNaslov As String = "ANALIZA NA OBRT"

        'parametri
        Const PP_PodlKrajna As String = "1"
        Const PP_PodlSoRabat As String = "2"
        Const PP_PodlOsnovna As String = "3"

        ' The numbers do not follow declaration order. KojaCena.Osnovna maps to PP_CenaNPS "3" and
        ' KojaCena.SoRabat maps to "2", so choosing SoRabat sends RedCena "2".
        Const PP_CenaKrajna As String = "1"
        Const PP_CenaNPS As String = "3"
        Const PP_CenaSoRabat As String = "2"
        Const PP_CenaDeviznaNPS As String = "4"

        Dim Tabela As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim PrR As IzvPreglKomerc

        ' These defaults apply when Podred or KomObj match none of the handled values: sort code
        ' "S" and komintent code "K".
        Dim PodrKod As String = "S"
        Dim PodrKup As String = "K"

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""
        Dim Opis3 As String = ""
        Dim Opis4 As String = ""
        Dim Opis5 As String = ""
        Dim Opis6 As String = ""
        Dim Opis7 As String = ""
        Dim Opis8 As String = ""
        Dim Opis9 As String = ""
        Dim Opis10 As String = ""

        ' Example: PodreduvanjeKomerc.PoKolic gives PodrKod "2", and PoIme gives "A". A value
        ' outside the five cases keeps the default "S".
        Select Case Podred
            Case Is = PodreduvanjeKomerc.PoSifra
                PodrKod = "S"
            Case Is = PodreduvanjeKomerc.PoIme
                PodrKod = "A"
            Case Is = PodreduvanjeKomerc.PoBrIzlezi
                PodrKod = "1"
            Case Is = PodreduvanjeKomerc.PoKolic
                PodrKod = "2"
            Case Is = PodreduvanjeKomerc.PoVrednost
                PodrKod = "3"
        End Select

        If KomObj = KomintObjekt.Objekt Then PodrKup = "O"

        ' Flags are passed on as "D" or "N" letters. StandKolic and Grafikon start as "D" but are
        ' always overwritten by the If/Else blocks below. Tezina and PoProdMesta stay "N" unless
        ' their argument is DaNe.Da.
        Dim StandKolic As String = "D"
        Dim Grafikon As String = "D"
        Dim Tezina As String = "N"
        Dim PoProdMesta As String = "N"

        Dim PodPak As String
        If Pakuvanje = DaNe.Da Then
            PodPak = "D"
        Else
            PodPak = "N"
        End If

        If Dijagram = DaNe.Da Then
            Grafikon = "D"
        Else
            Grafikon = "N"
        End If

        If StandKol = DaNe.Da Then
            StandKolic = "D"
        Else
            StandKolic = "N"
        End If

        If PrikTezina = DaNe.Da Then
            Tezina = "D"
        End If

        Dim PodlCena As String
        ' Example: Podvleci.PodvlSoRabat gives PodlCena "2", and PodvlOsnovna gives "3".
        Select Case Podvleci
            Case Is = WTrgP.Podvleci.PodvlKrajna
                PodlCena = PP_PodlKrajna
            Case Is = WTrgP.Podvleci.PodvlSoRabat
                PodlCena = PP_PodlSoRabat
            Case Is = WTrgP.Podvleci.PodvlOsnovna
                PodlCena = PP_PodlOsnovna
        End Select

        Dim RedCena As String
        Select Case PodgCena
            Case Is = KojaCena.Krajna
                RedCena = PP_CenaKrajna
            Case Is = KojaCena.Osnovna
                RedCena = PP_CenaNPS
            Case Is = KojaCena.SoRabat
                RedCena = PP_CenaSoRabat
            Case Is = KojaCena.DeviznaNPS
                RedCena = PP_CenaDeviznaNPS
        End Select

        If PoProdMest = DaNe.Da Then
            PoProdMesta = "D"
        End If

        ' DajKoment receives the raw filters plus the derived RedCena and PodrKup, with empty
        ' strings in the slots this report does not use. Arguments are positional, so adding a
        ' filter here has to follow DajKoment's parameter order exactly.
        DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, Konto, _
                  Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, RedCena, SifZbiren, "", _
                  "", Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, PodrKup, _
                  "", "", "", "", "", "", "")

        ' Koment is passed here after DajKoment has run; the descriptions are then taken from
        ' sInfo.
        PolniKoment(Koment)

        ' Only sInfo indices 0 to 9 are read, and only after the two calls above, so they reflect
        ' those calls rather than earlier contents. Opis1 and Opis2 go to the report constructor,
        ' and the rest go to Opis3456 and Opis78910.
        Opis1 = sInfo(0)
        Opis2 = sInfo(1)
        Opis3 = sInfo(2)
        Opis4 = sInfo(3)
        Opis5 = sInfo(4)
        Opis6 = sInfo(5)
        Opis7 = sInfo(6)
        Opis8 = sInfo(7)
        Opis9 = sInfo(8)
        Opis10 = sInfo(9)

        ' The command uses the shared connection cn and the longer timeout from TekOpc. With
        ' CommandType.StoredProcedure, SqlClient binds parameters by name, so the order of the Add
        ' calls below does not matter. Each name does have to be one the procedure declares.
        With Tabela
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()

            .CommandText = SpName

            ' The unit code counts as absent whenever Konv.TxtVoInt yields 0, not only when the
            ' text is empty. Otherwise it is bound as the result of TxtVoInt16. Example: "0" sends
            ' DBNull, "12" sends 12.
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

            ' Pod1 to Pod5 are converted with TxtVoInt16 only when non-empty, and so are Brand,
            ' SifZbiren and SifTip further down. The check is on the raw string, so "0" is still
            ' sent as a number rather than DBNull.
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
            ' Drugo1 to Drugo5 go through Konv.ObjVoInt instead of TxtVoInt16, again with an empty
            ' string meaning DBNull.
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

            ' Convert.ToDateTime parses with the current culture and throws FormatException on
            ' text it cannot read. Date strings therefore must arrive in a form the running
            ' culture accepts. An empty string skips parsing and sends DBNull.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            'KOJ DATUM U PITANJE
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))

            ' Article and customer bounds are sent as text without conversion. Each bound is
            ' independent, so giving only ArtOd leaves the upper bound as DBNull.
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

            ' PodrKod is the sort letter or digit chosen from Podred at the top of the method.
            If PodrKod = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", PodrKod))
            End If
            ' KolkuZapisi works like the unit code: 0 from TxtVoInt means DBNull, otherwise the
            ' number is sent. For example, "25" sends 25.
            If Konv.TxtVoInt(KolkuZapisi) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku", Konv.TxtVoInt(KolkuZapisi)))
            End If

            ' Account, group, subgroup, location and customer type are passed through as plain
            ' text, and as DBNull when empty.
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

            ' PodrKup carries "K", or "O" when KomObj is KomintObjekt.Objekt.
            If PodrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", PodrKup))
            End If


            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If SifZbiren = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Zbiren", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Zbiren", Konv.TxtVoInt16(SifZbiren)))
            End If

            ' City, place and region filters are sent as text. PoProdMesta is always sent as "D"
            ' or "N", never as DBNull.
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If SifMst = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Mest", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Mest", SifMst))
            End If

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PoProdMesta", PoProdMesta))

            If Regioni = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

        End With

        ' The report gets the procedure name here and the filled command through PostTekRep below.
        ' The option and description calls follow, and Startuvaj runs only after all of them.
        PrR = New IzvPreglKomerc(KojReportZaNab, SpName, ReportNaslov, Opis1, Opis2)
        PrR.Text = ReportNaslov
        PrR.OutPutNa = EkranPrinter


        PrR.PostTekRep(Tabela)

        ' These are the derived codes, not the raw enums. For example, KojaCena.Krajna with
        ' Pakuvanje Da passes "1" and "D" as the first two arguments.
        PrR.TopListaProd(RedCena, PodPak, PodlCena, Grafikon, StandKolic, Tezina)
        PrR.Opis3456(Opis3, Opis4, Opis5, Opis6)
        PrR.Opis78910(Opis7, Opis8, Opis9, Opis10)

        PrR.Startuvaj()

        ' Show is called only for output targets "E" and "G". For any other EkranPrinter value the
        ' report is started but not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            PrR.Show()
        End If

    End Sub


#End Region

End Class
