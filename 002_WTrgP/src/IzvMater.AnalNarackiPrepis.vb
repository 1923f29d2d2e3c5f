' Builds and launches four material and order reports, turning screen filter strings into
' stored-procedure calls. Each shared method follows the same path. It picks a report and
' procedure name, then builds heading and condition text from Podigni lookups; a failed lookup
' simply leaves that line out. Next it fills a fresh SqlCommand on the shared connection cn, hands
' it to a new IzvPreglMater through PostTekRep, and calls Startuvaj. Show is called only when the
' output code is "E" or "G". Most empty filters become DBNull parameters. No state is kept between
' calls.
Imports System.Data.SqlClient
Imports WTrgP.Konstanti
Imports WTrgP.modPrv

Partial Public Class IzvMater

    ''' <summary>
    ''' Runs the crPrMesecIzvReal report, or crPrSporedbaPlanOst with sp_SporedbaPlanOst when KojIzv
    ''' is "S". The parameter list depends on KojIzv: "S" sends six parameters, "M" sends nine and
    ''' any other value eight. Each list has to match what its procedure accepts.
    ''' </summary>
    Public Shared Sub PreglMesecIzvReal(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal GrPat As String, ByVal KojIzv As String, ByVal GrpBy As String, ByVal Kurs_EUR As String, ByVal Dev As String, ByVal Pat As String, ByVal TipDokProd As String, _
    ByVal PrikStavki As DaNe, ByVal PrikVredn As DaNe, ByVal PoUpl As DaNe, ByVal wptrPodg As Form)
        Dim cmd As New SqlCommand
        Dim ReplDatum As String
        Dim wIzv As IzvPreglMater
        Dim OznUslov As String
        Dim wGreska As Greski
        Dim SoUpl, wNazivRep, StoreProc, wFlxg, pRedef As String

        wNazivRep = "crPrMesecIzvReal"
        StoreProc = "sp_MesecIzvReal"
        wFlxg = "MESE^EN IZVE[TAJ ZA REALIZACIJA"
        OznUslov = "" : pRedef = ""
        ' Both flags become "D" or "N" strings. pPrikStavki goes to Stavki for every KojIzv, while
        ' pPrikVredn reaches PrikCena only when KojIzv is "S".
        Dim pPrikStavki As String = Konv.ObjVoStr(IIf(PrikStavki = DaNe.Da, "D", "N"))
        Dim pPrikVredn As String = Konv.ObjVoStr(IIf(PrikVredn = DaNe.Da, "D", "N"))
        ReplDatum = ""

        ' SoUpl is sent as @PoUplati only when KojIzv is "M", so PoUpl has no effect on the other
        ' reports.
        If PoUpl = DaNe.Da Then SoUpl = "D" Else SoUpl = "N"
        If KojIzv = "S" Then
            wNazivRep = "crPrSporedbaPlanOst"
            StoreProc = "sp_SporedbaPlanOst"
            wFlxg = "SPOREDBA PLANIRANO/OSTVARENO"
        End If

        Dim wPat As BazaPatnici
        Dim wGrPat As BazaGrPat
        ' A single partner takes precedence over the partner group for the label, yet @Sif_GrPat
        ' is still sent below whatever Pat holds.
        If Pat.Trim <> "" Then
            wPat = New BazaPatnici
            If wPat.Podigni(Pat, PodigniOpcii.Postoecki, wGreska) Then
                OznUslov = Pat & " " & wPat.Ime
            End If
        ElseIf GrPat.Trim <> "" Then
            wGrPat = New BazaGrPat
            If wGrPat.Podigni(GrPat, PodigniOpcii.Postoecki, wGreska) Then
                OznUslov = GrPat & " " & wGrPat.ImeGrPat
            End If
        End If
        ' The suffix is chosen from the trimmed Dev, while @Dev gets the string as passed.
        ' Example: Dev = "" matches none of T, D or N, so the combined suffix is appended and @Dev
        ' is DBNull.
        If Dev.Trim = "T" Then OznUslov &= " TRANZIT"
        If Dev.Trim = "D" Then OznUslov &= " IZVOZ"
        If Dev.Trim = "N" Then OznUslov &= " DOMA[NA PRODA@BA"
        If Not (Dev.Trim = "N" Or Dev.Trim = "D" Or Dev.Trim = "T") Then OznUslov &= " IZVOZ + DOMA[NA PRODA@BA"

        ' The date-replacement text is built only when DatOd is given. It becomes the start of
        ' pRedef and is later handed to the window as FLXG_DatReplace.
        If DatOd <> "" Then
            ReplDatum = IzvPreglOpst.ReplaceDatum(Konv.ObjVoDate(DatOd), Konv.ObjVoDate(DatDo))
            pRedef = ReplDatum
        End If

        ' The document-type line is appended after a line break. When no date text exists, pRedef
        ' starts with that break, and the Trim at construction removes it.
        If TipDokProd <> "" Then
            pRedef &= vbCrLf & resOpisi.GetStrRob("p-tipdoki") & TipDokProd
        End If


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoreProc
            .Parameters.Clear()
            ' IIf evaluates both of its arguments, so the conversion calls run even when the
            ' string is empty; only the selected value becomes the parameter.
            .Parameters.Add(New SqlParameter("@DatOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@DatDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sif_GrPat", IIf(GrPat = "", DBNull.Value, GrPat)))
            'Dev
            .Parameters.Add(New SqlParameter("@Dev", IIf(Dev = "", DBNull.Value, Dev)))
            .Parameters.Add(New SqlParameter("@Kurs_EUR", IIf(Kurs_EUR = "", DBNull.Value, Konv.ObjVoDec(Kurs_EUR))))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))

            ' The comparison procedure gets neither the partner code nor the grouping. For the
            ' other reports, Pat is converted to an integer.
            If KojIzv <> "S" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
                .Parameters.Add(New SqlParameter("@PrikaziPo", IIf(GrpBy = "", DBNull.Value, GrpBy)))
            End If
            If KojIzv = "M" Then
                .Parameters.Add(New SqlParameter("@PoUplati", SoUpl))
            End If
        End With


        ' Trimming here drops leading spaces left by the Dev suffix when no partner or group label
        ' was added. For example, " IZVOZ" becomes "IZVOZ".
        wIzv = New IzvPreglMater(wNazivRep, StoreProc, wFlxg, OznUslov.Trim, pRedef.Trim)
        wIzv.ptrPodg = wptrPodg

        ' The FLXG_ properties pair each date with the parameter name it was sent under, so these
        ' names must stay in step with the Parameters.Add calls above.
        wIzv.FLXG_DatOd = Konv.ObjVoDate(DatOd)
        wIzv.FLXG_DatDo = Konv.ObjVoDate(DatDo)
        wIzv.FLXG_ImeDatOd = "@DatOd"
        wIzv.FLXG_ImeDatDo = "@DatDo"
        wIzv.FLXG_DatReplace = ReplDatum

        wIzv.Text = wFlxg

        If KojIzv = "S" Then wIzv.Orientacija = "L"
        wIzv.OutPutNa = EkranPrinter
        ' PostTekRep must receive the finished command before the report options and Startuvaj are
        ' applied.
        wIzv.PostTekRep(cmd)
        wIzv.MesecIzvReal(GrpBy)
        wIzv.Stavki(pPrikStavki)
        If KojIzv = "S" Then wIzv.PrikCena(pPrikVredn)
        ' MesecIzvReal has already received the original GrpBy. Only Startuvaj sees it cleared,
        ' and only when TekParam.FLXGAkt is on and the output is "G".
        If TekParam.FLXGAkt Then
            If EkranPrinter = "G" Then GrpBy = ""
        End If
        wIzv.Startuvaj(GrpBy)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then wIzv.Show()

    End Sub

    Public Shared Sub AnalNarackiPrepis(ByVal EkranPrinter As String, ByVal TipNar As String, ByVal OrgEd As String, _
    ByVal DatNarOd As String, ByVal DatNarDo As String, ByVal Komint As String, ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal Pat As String, _
    ByVal wSostojba As Sostojba, _
                 ByVal ArtOd As String, ByVal ArtDo As String, ByVal Gr As String, ByVal Podg As String, ByVal SifObj As String, ByVal GrPat As String, _
    ByVal SoDanok As DaNe, ByVal ZbPoArt As DaNe, ByVal NarID As Integer)


        Dim cmd As New SqlCommand
        Dim wIzv As IzvPreglMater
        ' The default "S" is sent as @Realiz when wSostojba matches none of the four states
        ' handled below.
        Dim StrNerealiz As String = "S"
        Dim PrikSoDDV As String
        Dim wNazivRep As String = "crAAnalNarPrepis"
        Dim wSP, wFlxg, StrOznNaslov, StrOznUslov, pPrikazi As String
        Dim wGreska As Greski

        wSP = "sp_Pregled_Narac_Art_Prepis"
        wFlxg = UCase(resOpisi.GetStrRob("rt-analnaracki"))
        StrOznNaslov = ""
        StrOznUslov = ""
        PrikSoDDV = Konv.ObjVoStr(IIf(SoDanok = DaNe.Da, "D", "N"))
        Dim wZbPoArt As String = Konv.ObjVoStr(IIf(ZbPoArt = DaNe.Da, "D", "N"))
        ' pPrikazi starts as "ZbArt" or "" and is overridden for delivered orders. Example:
        ' Isporacani with ZbPoArt = Da gives "PrepA", report crAAnalNarPrepisZbArt and @Realiz
        ' "P". Without the totals flag it gives "Prep" and crAAnalNarPrepis.
        pPrikazi = Konv.ObjVoStr(IIf(ZbPoArt = DaNe.Da, "ZbArt", ""))

        If wSostojba = Sostojba.Isporacani Then
            If ZbPoArt = DaNe.Da Then
                pPrikazi = "PrepA"
            Else
                pPrikazi = "Prep"
            End If
        End If


        If ZbPoArt = DaNe.Da Then
            'crAAnalNarPrepisZbArt
            wNazivRep = "crAAnalNarPrepisZbArt"
        End If


        If wSostojba = Sostojba.Realizirani Then
            StrNerealiz = "D"
            StrOznNaslov &= vbCrLf & resOpisi.GetStrRob("realiz_nar")
        ElseIf wSostojba = Sostojba.Nerealizirani Then
            StrNerealiz = "N"
            StrOznNaslov &= vbCrLf & resOpisi.GetStrRob("nerealiz_nar")
        ElseIf wSostojba = Sostojba.CelosnoNerealizirani Then
            StrNerealiz = "X"
            StrOznNaslov &= vbCrLf & resOpisi.GetStrRob("celo_nerealiz_nar")
        ElseIf wSostojba = Sostojba.Isporacani Then
            StrNerealiz = "P"
            StrOznNaslov &= vbCrLf & resOpisi.GetStrRob("prepis")
        End If

        ' This lookup only affects the label; @Sifra_OE is still sent even if the lookup fails.
        If OrgEd <> "" Then
            Dim wOrgEd As New BazaOrgEd
            If wOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, wGreska) Then
                StrOznNaslov &= vbCrLf & OrgEd & " " & wOrgEd.ImeOE
            End If
        End If

        ' Whenever the start date is given, both dates are formatted, so DatNarDo must then hold a
        ' value Convert.ToDateTime can parse. StrOznNaslov is never trimmed, so its leading and
        ' trailing line breaks reach the window.
        If DatNarOd <> "" Then
            StrOznNaslov &= vbCrLf & resOpisi.GetStrRob("p-od") & _
            Convert.ToString(Format(Convert.ToDateTime(DatNarOd), "dd/MM/yyyy")) & _
            resOpisi.GetStrRob("p-do") & Convert.ToString(Format(Convert.ToDateTime(DatNarDo), "dd/MM/yyyy")) & vbCrLf
        End If


        ' The tax label always opens StrOznUslov, so each later line is appended after a break.
        If SoDanok = DaNe.Da Then
            StrOznUslov = resOpisi.GetStrRob("p-ceni_soddv")
        Else
            StrOznUslov = resOpisi.GetStrRob("p-ceni_bezddv")
        End If

        Dim wPat As BazaPatnici
        Dim wGrPat As BazaGrPat
        ' As in PreglMesecIzvReal, the partner wins over the group for the label. Here, though,
        ' both @Sifra_Pat and @GrPat are sent.
        If Pat.Trim <> "" Then
            wPat = New BazaPatnici
            If wPat.Podigni(Pat, PodigniOpcii.Postoecki, wGreska) Then
                StrOznUslov &= vbCrLf & Pat & " " & wPat.Ime
            End If
        ElseIf GrPat.Trim <> "" Then
            wGrPat = New BazaGrPat
            If wGrPat.Podigni(GrPat, PodigniOpcii.Postoecki, wGreska) Then
                StrOznUslov &= vbCrLf & GrPat & " " & wGrPat.ImeGrPat
            End If
        End If

        If Komint <> "" Then
            Dim wKomint As New BazaKomint
            Dim wKObj As BazaKObj
            If wKomint.Podigni(Komint, PodigniOpcii.Postoecki, wGreska) Then
                StrOznUslov &= vbCrLf & Komint & " " & wKomint.ImeKup
            End If
            ' The object is looked up by customer and object code together, so its label appears
            ' only inside a customer filter. @Sifra_Obj is still sent without one.
            If SifObj <> "" Then
                wKObj = New BazaKObj
                If wKObj.Podigni(Komint, SifObj, PodigniOpcii.Postoecki, wGreska) Then
                    StrOznUslov &= vbCrLf & SifObj & " " & wKObj.ImeObj
                End If
            End If
        End If




        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSP
            If TipNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nar", TipNar))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' OrgEd must be numeric here; Convert.ToInt32 throws on any other text before the
                ' command runs.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            If DatNarOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Convert.ToDateTime(DatNarOd)))
            End If

            If DatNarDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Convert.ToDateTime(DatNarDo)))
            End If

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If

            If SifObj <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            If GrPat = "" Then
                .Parameters.Add(New SqlParameter("@GrPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@GrPat", GrPat))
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


            If Gr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If

            ' These three parameters are always sent, even when their flags are "N".
            .Parameters.Add(New SqlParameter("@Realiz", StrNerealiz))
            .Parameters.Add(New SqlParameter("@SoDDV", PrikSoDDV))

            .Parameters.Add(New SqlParameter("@ZbirnoPoArt", wZbPoArt))

            ' A zero or negative NarID leaves @NarID out of the list altogether.
            If NarID > 0 Then .Parameters.Add(New SqlParameter("@NarID", NarID))

        End With

        wIzv = New IzvPreglMater(wNazivRep, wSP, wFlxg, StrOznNaslov, StrOznUslov)
        wIzv.Text = wFlxg
        wIzv.OutPutNa = EkranPrinter
        wIzv.PostTekRep(cmd)
        wIzv.Startuvaj(pPrikazi)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wIzv.Show()

    End Sub

    ''' <summary>
    ''' Runs the production volume report from sp_ObemNaProizvodstvo. Each successful lookup adds a
    ''' labelled heading line, and the period and article range go into the condition text.
    ''' </summary>
    Public Shared Sub ObemProizvodstvo(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Grupa As String, ByVal Podg As String, ByVal Brand As String, _
    ByVal ArtOd As String, ByVal ArtDo As String, _
    ByVal DatOd As String, ByVal DatDo As String)

        Dim cmd As New SqlCommand
        Dim wIzv As IzvPreglMater
        Dim wNazivRep As String = "crNemaTakov"
        Dim wGreska As Greski
        Dim StoreProc, wFlxg, StrOznNaslov, StrOznUslov As String

        StoreProc = "sp_ObemNaProizvodstvo"
        wFlxg = "OBEM NA PROIZVODSTVO"
        StrOznNaslov = ""
        StrOznUslov = ""

        If OrgEd <> "" Then
            Dim wOE As New BazaOrgEd
            If wOE.Podigni(OrgEd, PodigniOpcii.Postoecki, wGreska) Then
                StrOznNaslov &= vbCrLf & "Organizaciona edinica: " & wOE.ImeOE
            End If
        End If

        If Grupa <> "" Then
            Dim wGr As New BazaGrupi
            If wGr.Podigni(Grupa, PodigniOpcii.Postoecki, wGreska) Then
                StrOznNaslov &= vbCrLf & "Grupa: " & wGr.ImeGrupa
            End If
        End If

        If Podg <> "" Then
            Dim wPodg As New BazaPodgrupi
            If wPodg.Podigni(Podg, PodigniOpcii.Postoecki, wGreska) Then
                StrOznNaslov &= vbCrLf & "Podgrupa: " & wPodg.ImePodGr
            End If
        End If

        If Brand <> "" Then
            Dim wBrand As New BazaBrand
            If wBrand.Podigni(Brand, PodigniOpcii.Postoecki, wGreska) Then
                StrOznNaslov &= vbCrLf & "Brend: " & wBrand.ImeBrend
            End If
        End If

        ' The period line needs both dates, while each date is still sent on its own below.
        If DatOd <> "" AndAlso DatDo <> "" Then
            StrOznUslov &= vbCrLf & "Za period: " & Konv.TxtVoDate(DatOd).ToString("dd.MM.yyyy") & " - " & Konv.TxtVoDate(DatDo).ToString("dd.MM.yyyy")
        End If

        ' Example: ArtOd equal to ArtDo gives a single-article line, and different codes give a
        ' range. A missing ArtDo shows only the start code. ArtDo alone adds no line but is still
        ' sent.
        If ArtOd <> "" Then
            If ArtDo <> "" Then
                If ArtOd = ArtDo Then
                    StrOznUslov &= vbCrLf & "Za artikl: " & ArtOd
                Else
                    StrOznUslov &= vbCrLf & "Za artikli od: " & ArtOd & " - " & ArtDo
                End If
            Else
                StrOznUslov &= vbCrLf & "Za artikli od: " & ArtOd
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoreProc
            .Parameters.Clear()

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' OrgEd is sent as text here, not converted to Int32 as in AnalNarackiPrepis.
                .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If

            If Brand = "" Then
                ' The brand code goes to the procedure under @Sifra_Drg.
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg", Brand))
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

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Konv.TxtVoDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Konv.TxtVoDate(DatDo)))
            End If
        End With

        ' Trim removes the leading break that each label line starts with. Startuvaj is called
        ' without a display mode.
        wIzv = New IzvPreglMater(wNazivRep, StoreProc, wFlxg, StrOznNaslov.Trim, StrOznUslov.Trim)
        wIzv.Text = wFlxg
        wIzv.OutPutNa = EkranPrinter
        wIzv.PostTekRep(cmd)
        wIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wIzv.Show()
    End Sub


    'Напис дали со ДДВ или без 
    Public Shared Sub DevKalkGrid(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String)

        ' Prints one calculation document. The procedure reads its lines by unit, number and
        ' document type. The title comes from the document type, and price captions and two
        ' percentages from TekParam go to DevKalk before Prikazi and Startuvaj.
        Dim cmd As New SqlCommand
        Dim wNazivRep As String = "crNemaTakov"
        Dim wIzv As IzvPreglMater
        Dim wSP, OznNaslov, OznabaUslov, StrKPar As String
        ' These "N" initial values are always overwritten from TekParam below, before DevKalk
        ' reads them.
        Dim NazSoDanok As String = "N"
        Dim NazBezDDVCeni As String = "N"
        Dim NazSoDanok2 As String = "N"
        Dim NazBezDDVCeni2 As String = "N"
        Dim wOsn1, wOsn2 As Double
        Dim NazDokBreg As String

        wOsn1 = TekParam.ZemiDouble("OsnProc1")
        wOsn2 = TekParam.ZemiDouble("OsnProc2")
        StrKPar = ""
        ' A stored 0 falls back to 18 and 5, so zero never reaches DevKalk.
        If wOsn1 = 0 Then wOsn1 = 18
        If wOsn2 = 0 Then wOsn2 = 5

        NazSoDanok = TekParam.CenaNaslov1.ToString.Trim
        NazBezDDVCeni = TekParam.Cena1SoDanok.ToString.Trim
        NazSoDanok2 = TekParam.CenaNaslov2.ToString.Trim
        NazBezDDVCeni2 = TekParam.Cena2SoDanok.ToString.Trim

        Dim wTipDok As New BazaTipDok
        Dim wGreska As Greski

        NazDokBreg = ""
        ' An unknown document type leaves NazDokBreg empty, so both the report title and the
        ' window text are blank.
        If wTipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, wGreska) Then
            NazDokBreg = UCase(wTipDok.NaslovDok)
        End If

        wSP = "sp_MatStavkiOdDevKalk"
        OznNaslov = ""
        OznabaUslov = ""

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSP
            .Parameters.Clear()
            ' The unit and document number are converted without checks: an empty or non-numeric
            ' value throws, and a unit code above 32767 overflows Int16.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(SifTipDok = "", DBNull.Value, Konv.ObjVoInt(SifTipDok))))
        End With

        wIzv = New IzvPreglMater(wNazivRep, wSP, NazDokBreg, OznNaslov.Trim, OznabaUslov.Trim)
        wIzv.Text = NazDokBreg
        wIzv.OutPutNa = EkranPrinter
        wIzv.PostTekRep(cmd)
        ' The two empty strings and the always-empty StrKPar fill DevKalk and Prikazi arguments
        ' that this report leaves blank.
        wIzv.DevKalk(NazSoDanok, NazBezDDVCeni, NazSoDanok2, NazBezDDVCeni2, "", "", wOsn1, wOsn2)
        wIzv.Prikazi(StrKPar)
        wIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wIzv.Show()

    End Sub

End Class
