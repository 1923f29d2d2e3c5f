' Prepares and launches the optimal stock report titled "OPTIMALNA ZALIHA". Control runs in one
' pass. First the UI choices are turned into one-letter flags and a decimal coefficient. Next,
' descriptive header text is built from the filters. Then a stored-procedure command for
' sp_Optim_Zaliha is filled with one parameter per filter, where an empty filter becomes DBNull.
' The command is never executed here; it is handed to an IzvPreglKomerc form, which is set up in a
' fixed order (output target, orientation, command, layout flags, header lines) before Startuvaj
' is called. The method reads cn, TekOpc, sInfo and Koment, none of which is declared in it.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Most string filters follow one rule: an empty string means "no filter" and is sent to the
    ''' procedure as DBNull, while a non-empty value is sent as is or converted to a number first.
    ''' </summary>
    Public Shared Sub TopZaliha( _
    ByVal EkranPrinter As String, _
    ByVal SifOrgEd As String, _
    ByVal KoiOrgEd As String, _
    ByVal DatOd As String, _
    ByVal DatDo As String, _
    ByVal ArtOd As String, _
    ByVal ArtDo As String, _
    ByVal KupOd As String, _
    ByVal KupDo As String, _
    ByVal Podred As PodreduvanjeKomerc, _
    ByVal KolkuZapisi As String, _
    ByVal Konto As String, _
    ByVal Grupa As String, _
    ByVal Podgr As String, _
    ByVal Lokac As String, _
    ByVal TipKup As String, _
    ByVal KomObj As KomintObjekt, _
    ByVal Denovi As String, _
    ByVal Pakuvanje As DaNe, _
    ByVal Podvleci As Podvleci, _
    ByVal Dijagram As DaNe, _
    ByVal StandKol As DaNe, _
    ByVal KojaGOrgEd As String, _
    ByVal Pod1 As String, _
    ByVal Pod2 As String, _
    ByVal Brand As String, _
    ByVal PrikTezina As DaNe, _
    ByVal KoiGradovi As String, _
    ByVal Pod3 As String, _
    ByVal Pod4 As String, _
    ByVal Pod5 As String, _
    ByVal SifTip As String, _
    ByVal Regioni As String, _
    ByVal PoKojDatum As String, _
    ByVal Drugo1 As String, _
    ByVal Drugo2 As String, _
    ByVal Drugo3 As String, _
    ByVal Drugo4 As String, _
    ByVal Drugo5 As String, _
    ByVal Koef As String, _
    ByVal TipDokProd As String, _
    ByVal PrikVoOptimZal As String, _
    ByVal PrikGrPodg As DaNe, _
    ByVal ZalDat As Boolean, _
    ByVal ArtBezProd As DaNe, _
    ByVal SamoAkt As DaNe, _
    ByVal Sifra_KatStatus As String)

        ' Despite its name, conn is a SqlCommand; the connection itself is assigned from cn
        ' further down.
        Dim conn As New SqlCommand
        Dim frmRep As IzvPreglKomerc
        Dim dKoef As Decimal

        Dim PodredTop As String
        Dim Orient As String
        Dim sPriprem As String
        Dim PrikGrPodgSek As String
        Dim PrikGrPodgPoDat As String
        Dim TandS As String
        Dim KoiArt As String
        Dim NazBazen As String

        '---komercijalen Top, spravka za optimalna zaliha
        Dim Naslov As String
        Dim TextForma As String

        Dim Opis3, Opis4, Opis5, Opis6, Opis7 As String
        Dim Opis8, Opis9, Opis10, Opis11 As String
        Dim BezProdaba As String
        Dim Aktivni As String = "N"

        ' These values identify the report: the layout name, the stored procedure (used both for
        ' the command and by the form), and the title used for the form caption.
        TextForma = "crTopListaOpt"
        sPriprem = "sp_Optim_Zaliha"
        Naslov = "OPTIMALNA ZALIHA"
        PodredTop = "S"
        Orient = "L"
        KoiArt = "K"

        ' Maps the ordering choice to the letter sent as @Podred: PoSifra gives "S", PoIme gives
        ' "A", and any other enum value gives "K".
        If Podred = PodreduvanjeKomerc.PoSifra Then
            PodredTop = "S"
        ElseIf Podred = PodreduvanjeKomerc.PoIme Then
            PodredTop = "A"
        Else
            PodredTop = "K"
        End If
        ' Sent to TopOptZal as a "D"/"N" flag; it is "D" only when PrikGrPodg is DaNe.Da.
        PrikGrPodgSek = "N"
        If PrikGrPodg = DaNe.Da Then
            PrikGrPodgSek = "D"
        End If

        NazBazen = PrikVoOptimZal

        ' Unlike PodredTop, this flag has only two outcomes: "A" for PoIme and "S" otherwise, so a
        ' "K" ordering still yields "S" here.
        PrikGrPodgPoDat = "S"
        If Podred = PodreduvanjeKomerc.PoIme Then
            PrikGrPodgPoDat = "A"
        End If

        TandS = "N"

        ' The coefficient text becomes a decimal that reaches the form only as the last argument
        ' of TopOptZal.
        dKoef = Konv.ObjVoDec(Koef)

        ' TandS becomes "D" when a diagram is requested and is also passed to TopOptZal.
        If Dijagram = DaNe.Da Then TandS = "D"
        If SamoAkt = DaNe.Da Then
            Aktivni = "D"
        End If

        '---utvrdi go vo niza kojzi eden parametar sto go dupira podatokot
        DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, ArtOd, ArtDo, _
          KupOd, KupDo, Konto, Grupa, Podgr, TipKup, Brand, _
          Pod1, Pod2, Pod3, Pod4, Pod5, "", "", "", "", "", KoiGradovi, Regioni, _
          Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", "", PoKojDatum, _
          "", "", "")

        '---od tie parametri sto go dupiraa podatokot izvadi podatok koj ke e vo komentar
        PolniKoment(Koment)
        ' sInfo is read only after DajKoment and PolniKoment have run with this report's filters;
        ' indexes 0 to 8 become Opis3 to Opis11 and index 9 starts the BezProdaba text, so sInfo
        ' needs at least ten elements or an IndexOutOfRangeException is thrown.
        Opis3 = sInfo(0)
        Opis4 = sInfo(1)
        Opis5 = sInfo(2)
        Opis6 = sInfo(3)
        Opis7 = sInfo(4)
        Opis8 = sInfo(5)
        Opis9 = sInfo(6)
        Opis10 = sInfo(7)
        Opis11 = sInfo(8)
        BezProdaba = sInfo(9)

        ' The interval text is appended with no separator. For example, if sInfo(9) is "X" and
        ' Denovi is "30", the result is "XInterval od 30 dena". Each optional line added after it
        ' starts with vbNewLine.
        BezProdaba = BezProdaba & "Interval od " & Denovi & " dena"
        If ArtBezProd = DaNe.Da Then
            BezProdaba = BezProdaba & vbNewLine & "Opfateni artikli bez proda~ba"
        End If
        If SamoAkt = DaNe.Da Then
            BezProdaba = BezProdaba & vbNewLine & "Aktivni artikli"
        End If
        If Sifra_KatStatus <> "" Then
            BezProdaba = BezProdaba & vbNewLine & "Status na artikli " & Sifra_KatStatus
        End If

        With conn
            ' TekOpc.TimeOutGolem sets the command timeout, because the procedure may run longer
            ' than the default allows.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sPriprem

            ' Any organisational-unit code that converts to 0 is sent as NULL, so 0 cannot select
            ' a real unit.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

            ' Pod1 to Pod5 are converted with TxtVoInt16, while Drugo1 to Drugo5 below use
            ' ObjVoInt; only an empty string yields NULL.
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

            ' Convert.ToDateTime parses with the current culture. Text that is not a date throws a
            ' FormatException while the parameters are being built, before any form is created.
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
            ' PoKojDatum is the only date-related value sent without a NULL check, so an empty
            ' string reaches the procedure as an empty string.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            ' Article and customer range bounds are sent as text with no conversion, so the
            ' procedure decides how they compare.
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

            ' PodredTop is always "S", "A" or "K" by this point, so the NULL branch is not
            ' reached.
            If PodredTop = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", PodredTop))
            End If

            ' A record count that converts to 0 is sent as NULL instead of 0.
            If Konv.TxtVoInt(KolkuZapisi) = 0 Then
                .Parameters.Add(New SqlParameter("@Kolku", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kolku", Konv.TxtVoInt(KolkuZapisi)))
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

            '---informacija za komint partner ili objekt
            If KoiArt = "" Then
                .Parameters.Add(New SqlParameter("@Komint_Kobj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Kobj", KoiArt))
            End If

            ' @Denovi has no NULL branch; the day count is always converted with TxtVoInt16 and
            ' sent.
            .Parameters.Add(New SqlParameter("@Denovi", Konv.TxtVoInt16(Denovi)))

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

            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If

            ' The Boolean ZalDat is translated into the "D"/"N" letters the procedure receives.
            If ZalDat Then
                .Parameters.Add(New SqlParameter("@ZalihaNaDat", "D"))
            Else
                .Parameters.Add(New SqlParameter("@ZalihaNaDat", "N"))
            End If


            ' Including articles without sales is signalled with the letter "Z"; otherwise the
            ' parameter is NULL.
            If ArtBezProd = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@PrikArtBezProd", "Z"))
            Else
                .Parameters.Add(New SqlParameter("@PrikArtBezProd", DBNull.Value))
            End If

            ' Unlike the other filters, @Aktiven is added only when active-only is chosen.
            ' Otherwise it is left out of the collection entirely instead of being sent as NULL.
            If Aktivni = "D" Then
                .Parameters.Add(New SqlParameter("@Aktiven", Aktivni))
            End If

            If Sifra_KatStatus = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_KatStatus", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_KatStatus", Sifra_KatStatus))
            End If


        End With

        ' Only Opis3 and Opis4 go to the constructor. The remaining description lines are passed
        ' later through Opis3456 and Opis78910.
        frmRep = New IzvPreglKomerc(TextForma, sPriprem, Naslov, Opis3, Opis4)
        frmRep.Text = Naslov

        '---prva natposna linija
        frmRep.OutPutNa = EkranPrinter

        ' Orient is fixed at "L" above, so every run uses the same orientation value.
        frmRep.Orientacija = Orient

        '---vo forma napolni go potpisot
        frmRep.PostTekRep(conn)

        '---matricen Fin Tabel
        frmRep.TopOptZal(PrikGrPodgSek, NazBazen, PrikGrPodgPoDat, TandS, "", "", dKoef)

        '---redovi ispod natposot
        frmRep.Opis3456(Opis5, Opis6, Opis7, Opis8)
        ' BezProdaba, which holds the interval and the optional article lines, goes in the last
        ' slot of the second header group.
        frmRep.Opis78910(Opis9, Opis10, Opis11, BezProdaba)

        '---start na izvestajot
        frmRep.Startuvaj()

        '---vo sluchaj izveshtajot da odi kon Excel ili Printer,
        '---avtomatski se startuva Preview forma
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ' For any EkranPrinter value other than "E" or "G", the form is not shown by this
            ' method, and output depends only on Startuvaj.
            frmRep.Show()
        End If
    End Sub

End Class
