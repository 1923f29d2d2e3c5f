' Builds and launches two material-document analysis reports from screen filter values. Each
' shared method converts its string filters into parameters of a stored-procedure SqlCommand, with
' empty strings sent as DBNull. It also builds heading and condition texts, looking up the names
' behind entered codes. The command and the texts then go to an IzvPreglMater form in a fixed
' order: configure, PostTekRep(cm), Startuvaj, and Show only for the "E" and "G" outputs.
Imports WTrgP.Konstanti
Imports WTrgP.Fin
Imports WTrgP.Proizvodstvo
Imports WTrgP.Komercijala
Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class IzvMater
    ''' <summary>
    ''' Runs sp_Anal_MatDok_SoVreme into the crAMDVreme report. The incoming-or-outgoing choice adds
    ''' a title suffix, and the fiscal flags add a subtitle line. Grouping picks a one-letter code
    ''' for the form. Filter descriptions come from IzvPreglOpisi, and the customer and object names
    ''' go into sUslov.
    ''' </summary>
    Public Shared Sub AMDVreme(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komint As String, ByVal wKomerc As String, ByVal VI As VlezIzlez, ByVal SifMest As String, ByVal PecFisc As DaNe, ByVal Nivo As String, ByVal Pat As String, ByVal Oper As String, ByVal PoKojDatum As String, ByVal GrpBy As GrupirajPo, ByVal SamoNeFisc As DaNe)
        Dim sNaslovR As String
        Dim cm As SqlCommand = New SqlCommand
        Dim fm As IzvPreglMater
        Dim fmO As IzvPreglOpisi
        Dim sNaslov, sUslov As String
        Dim FlaOpisi() As String
        Dim G As Greski
        Dim sGrupBy As String
        Dim st1 As String = "crAMDVreme"
        Dim st2 As String = "sp_Anal_MatDok_SoVreme"
        sNaslov = "ANALITIKA NA MAT. DOK. SO VREME NA IZRABOTKA"
        sUslov = ""
        sNaslovR = ""
        sGrupBy = "T"
        ' lPecFisc and sVI have no initial value and stay Nothing when no branch sets them. In VB,
        ' Nothing = "" is True, so the IIf calls below send DBNull for them.
        Dim lPecFisc As String
        Dim sVI As String
        If VI = VlezIzlez.Vlez Then
            sVI = "V"
            sNaslov += " - VLEZNI"
        ElseIf VI = VlezIzlez.Izlez Then
            sVI = "I"
            sNaslov += " - IZLEZNI"
        End If
        ' Only the first flag is checked here; the block below resolves the two flags together.
        If PecFisc = DaNe.Da Then
            lPecFisc = "D"
            sNaslovR = "pe~ateni na fiskalen"
        End If
        ' Worked cases: Da/Ne gives "D". Ne/Da gives "N" with the "neispe~ateni" subtitle. Da/Da
        ' keeps "D" from the line above. Ne/Ne leaves lPecFisc as Nothing, so no fiscal filter is
        ' sent.
        If PecFisc = DaNe.Da And SamoNeFisc = DaNe.Ne Then
            lPecFisc = "D"
            sNaslovR = "pe~ateni na fiskalen"
        ElseIf PecFisc = DaNe.Ne And SamoNeFisc = DaNe.Da Then
            lPecFisc = "N"
            sNaslovR = "neispe~ateni na fiskalen"
        End If

        ' "T" is the default group code. Only PoDatum changes it to "D", which is passed to
        ' fm.GrpBy before Startuvaj.
        If GrpBy = GrupirajPo.PoDatum Then
            sGrupBy = "D"
        End If
        ' The name is added only if Podigni finds the customer. The code itself is still sent as
        ' @Sifra_Kup even when the lookup fails.
        If Komint <> "" Then
            Dim KoI As New BazaKomint
            If KoI.Podigni(Komint, PodigniOpcii.Postoecki, G) Then
                sUslov = Komint + " " + KoI.ImeKup + vbCrLf
            End If
        End If

        If wKomerc <> "" Then
            Dim KoI As New BazaKObj
            ' The object lookup is keyed by both the customer and object codes. Its text is
            ' appended to sUslov without a trailing line break.
            If KoI.Podigni(Komint, wKomerc, PodigniOpcii.Postoecki, G) Then
                sUslov = sUslov + wKomerc + " " + KoI.ImeObj
            End If
        End If

        ' Oper must not be Nothing, because Trim is called on it here and again for @Sifra_Oper.
        If Oper.Trim() <> "" Then
            sNaslovR = sNaslovR + vbCrLf + Oper
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = st2
            ' IIf evaluates both branches, so ObjVoInt and ObjVoDate run even when the input is
            ' "". Their result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(TipNal = "", DBNull.Value, ObjVoInt(TipNal))))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(TipDok = "", DBNull.Value, ObjVoInt(TipDok))))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(BrDokOd = "", DBNull.Value, ObjVoInt(BrDokOd))))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(BrDokDo = "", DBNull.Value, ObjVoInt(BrDokDo))))
            .Parameters.Add(New SqlParameter("@Broj_Nal_Od", IIf(BrNalOd = "", DBNull.Value, ObjVoInt(BrNalOd))))
            .Parameters.Add(New SqlParameter("@Broj_Nal_Do", IIf(BrNalDo = "", DBNull.Value, ObjVoInt(BrNalDo))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatDokOd = "", DBNull.Value, ObjVoDate(DatDokOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDokDo = "", DBNull.Value, ObjVoDate(DatDokDo))))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", IIf(DatNalOd = "", DBNull.Value, ObjVoDate(DatNalOd))))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", IIf(DatNalDo = "", DBNull.Value, ObjVoDate(DatNalDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Komint = "", DBNull.Value, Komint)))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(wKomerc = "", DBNull.Value, ObjVoInt(wKomerc))))
            .Parameters.Add(New SqlParameter("@Sifra_Mest", IIf(SifMest = "", DBNull.Value, ObjVoInt(SifMest))))
            .Parameters.Add(New SqlParameter("@VlIzl", IIf(sVI = "", DBNull.Value, sVI)))
            .Parameters.Add(New SqlParameter("@PecFisc", IIf(lPecFisc = "", DBNull.Value, lPecFisc)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Oper.Trim())))
            ' Unlike the other filters, PoKojDatum is always sent as given and never replaced with
            ' DBNull.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
        End With
        ' The form receives both the report name and the procedure name, plus the title, the
        ' condition text and the subtitle.
        fm = New IzvPreglMater(st1, st2, sNaslov, sUslov, sNaslovR)
        fm.ImaFlaOpisi = True
        fmO = New IzvPreglOpisi
        ' Only the organisational, date, number, type, Pat, Nivo and PoKojDatum filters are
        ' described here. FlaOpisi goes in undeclared-size and is read back into fm.FlaOpisi on
        ' the next line.
        fmO.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDo, BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, "", "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipDok, "", "", "", TipNal, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        fm.FlaOpisi = FlaOpisi
        fm.Text = sNaslov
        fm.OutPutNa = EkranPrinter
        ' The command must be handed over before GrpBy and Startuvaj, since the form runs the
        ' report from it.
        fm.PostTekRep(cm)
        fm.GrpBy(sGrupBy)
        fm.Startuvaj()
        ' Any other output code never calls Show, so the form is not displayed.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then fm.Show()
    End Sub
    ''' <summary>
    ''' Runs one of three stored procedures for currency calculations. Without PoArt it uses the
    ''' summary procedure, crAnalDevKalk and orientation "L". PoArt switches to the per-article
    ''' report and orientation "P". Detalno is checked only inside the PoArt branch, and it switches
    ''' to the detailed per-article procedure.
    ''' </summary>
    Public Shared Sub AnalDevKalk(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal PoKojDatum As String, ByVal Komint As String, ByVal PoArt As DaNe, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kto As String, ByVal Detalno As DaNe)
        Dim cm As SqlCommand = New SqlCommand
        Dim fm As IzvPreglMater
        Dim sUslov, sNaslov As String
        Dim G As Greski
        Dim sNaslovR, sNaslovRI As String
        Dim st1, st2 As String
        st1 = "crAnalDevKalk"
        st2 = "sp_MatStavkiOdDevKalkSum"
        ' sNaslovRI is the procedure name given to the form. st2 is the one actually executed.
        sNaslovRI = "sp_MatStavkiOdDevKalkSum"
        sNaslov = "ANALITIKA NA DEVIZNI KALKULACII"
        Dim sOri As String = "L"
        sUslov = ""
        sNaslovR = ""
        If PoArt = DaNe.Da Then
            st1 = "crAAnalDevKalk"
            st2 = "sp_MatStavkiOdDevKalkPoArt"
            sNaslovRI = "sp_MatStavkiOdDevKalkPoArt"
            sOri = "P"
            ' When Detalno is set, st2 changes but sNaslovRI stays "sp_MatStavkiOdDevKalkPoArt".
            ' The form is therefore told a different name from the procedure the command runs.
            If Detalno = DaNe.Da Then
                st2 = "sp_MatStavkiOdDevKalkPoArtDet"
            End If
        End If

        ' A single org unit wins the condition text, and the KoiOE list is described only when
        ' OrgEd is empty. Both are still sent as parameters.
        If OrgEd <> "" Then
            Dim OE As New BazaOrgEd
            If OE.Podigni(OrgEd, PodigniOpcii.Postoecki, G) Then
                sUslov = OrgEd + " " + OE.ImeOE + vbCrLf
            End If
        Else
            If KoiOE <> "" Then
                sUslov = "Org.edinici: " + KoiOE + vbCrLf
            End If
        End If

        ' Only DatDokOd gates this text, but DatDokDo is converted too. If DatDokDo is "",
        ' Convert.ToDateTime fails, so a start date needs an end date. Both dates are printed as
        ' dd/MM/yyyy.
        If DatDokOd <> "" Then
            sUslov = sUslov & "od " & System.Convert.ToString(Format(Convert.ToDateTime(DatDokOd), "dd/MM/yyyy")) & " do " & System.Convert.ToString(Format(Convert.ToDateTime(DatDokDo), "dd/MM/yyyy")) & vbCrLf
        End If
        If TipDok <> "" Then
            Dim TD As New BazaTipDok
            If TD.Podigni(TipDok, PodigniOpcii.Postoecki, G) Then
                sUslov = sUslov & TipDok & " " & TD.ImeDok & vbCrLf
            End If
        End If
        ' Nalog type, number ranges and customer go into the subtitle sNaslovR. Org unit, dates,
        ' document type and articles go into sUslov.
        If TipNal <> "" Then
            Dim TN As New BazaTipNal
            If TN.Podigni(TipNal, PodigniOpcii.Postoecki, G) Then
                sNaslovR = sNaslovR & TipNal & " " & TN.ImeNal & vbCrLf
            End If
        End If
        ' OrElse lets one bound alone trigger the line, and the missing bound is printed as empty
        ' text.
        If BrNalOd <> "" OrElse BrNalDo <> "" Then
            sNaslovR = sNaslovR + "br. nalog od " + BrNalOd + " do" + BrNalDo + vbCrLf
        End If
        If BrDokOd <> "" OrElse BrDokDo <> "" Then
            sNaslovR = sNaslovR + "br. dokumnet od " + BrDokOd + " do" + BrDokDo + vbCrLf
        End If
        If Komint <> "" Then
            Dim KoI As New BazaKomint
            If KoI.Podigni(Komint, PodigniOpcii.Postoecki, G) Then
                sNaslovR = sNaslovR + Komint + " " + KoI.ImeKup
            End If
        End If

        ' Article-range text is added only in per-article mode, matching the parameters added
        ' below.
        If PoArt = DaNe.Da Then
            If ArtOd <> "" Then
                Dim ArtO As New BazaArtikl
                If ArtO.Podigni(ArtOd, PodigniOpcii.Postoecki, G) Then
                    sUslov = sUslov + ArtOd + " " + ArtO.ImeArt
                End If
            End If
            If ArtDo <> "" Then
                Dim ArtD As New BazaArtikl
                If ArtD.Podigni(ArtDo, PodigniOpcii.Postoecki, G) Then
                    sUslov = sUslov + " do " + ArtDo + " " + ArtD.ImeArt
                End If
            End If
        End If
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = st2
            ' These numeric codes use Convert.ToInt32, which throws a FormatException for
            ' non-numeric text. Every non-empty code must therefore be a plain integer.
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If BrNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If
            If BrNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If
            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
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
            ' PoKojDatum is sent as given, never DBNull, in every mode.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If
            ' Only the per-article procedures receive @Sifra_Art_Od and @Sifra_Art_Do. The summary
            ' command carries no article parameters.
            If PoArt = DaNe.Da Then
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
            End If

            ' @Kto is sent in every mode, even though no heading text describes it.
            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If
        End With
        ' The second argument is sNaslovRI rather than st2, which matters only in the Detalno
        ' case.
        fm = New IzvPreglMater(st1, sNaslovRI, sNaslov, sUslov, sNaslovR)
        fm.Text = sNaslov
        fm.OutPutNa = EkranPrinter
        ' The orientation is set before PostTekRep and Startuvaj, so the form has it when the
        ' report starts.
        fm.Orientacija = sOri
        fm.PostTekRep(cm)
        fm.Startuvaj()
        ' Only the screen outputs "E" and "G" display the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then fm.Show()

    End Sub

End Class
