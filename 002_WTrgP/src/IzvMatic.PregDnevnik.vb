' Launches database reports as shared routines of IzvMatic, one routine per report. Each routine
' follows the same path. It builds a main title and two subtitle strings, looking up display names
' through the Baza* classes' Podigni where a code was given. It prepares a stored-procedure
' SqlCommand on the shared connection cn, mapping every empty filter string to DBNull. It then
' creates an IzvPreglMatic viewer with the report and procedure names and hands the command over
' with PostTekRep before calling Startuvaj. Any extra viewer settings, such as PrDnevnik or
' PrObjStrana, are applied between those two calls, and the viewer window is shown only for output
' codes "E" or "G".
Imports System.Data.SqlClient
Imports WTrgP.BrisiTabeli
Imports VB = Microsoft.VisualBasic

Partial Public Class IzvMatic



    Shared Sub SpecPerCenPoArt(ByVal EkranPrinter As String, ByVal TipPerCen As String, ByVal DatOd As String,
                               ByVal DatDo As String, ByVal TipCen As String, ByVal ArtOd As String, ByVal ArtDo As String,
                               ByVal Grupa As String, ByVal Podg As String, ByVal Dobav As String)
        Dim Cmd As New SqlCommand, Cmd1 As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String
        Dim NazRep As String = "crSpecPerCenPoArt"
        Dim NazSP As String = "sp_SpecPerCenCeniPoArt"
        sNaslov = "SPECIFIKACIJA NA CENOVNICI SO ARTIKLI"
        sNaslov2_1 = ""
        sNaslov2_2 = ""
        Dim dTipP As New BazaTipPerCenovnik, sk As Greski, TipPOp As PodigniOpcii = PodigniOpcii.Postoecki
        ' The first subtitle gets the price-list type code and name only when the lookup succeeds.
        ' Otherwise it starts directly with the line break and date range added next, so the date
        ' range is always present.
        If dTipP.Podigni(TipPerCen, TipPOp, sk) = True Then
            sNaslov2_1 = TipPerCen & " " & dTipP.ImeTipC
        End If
        sNaslov2_1 &= vbCrLf & "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        ' The article range text is built whenever ArtOd is filled, even if ArtDo is empty. The
        ' procedure still receives each bound separately, with DBNull for an empty one.
        If ArtOd <> "" Then
            sNaslov2_2 = resOpisi.GetStrRob("p-art_od") & ArtOd & resOpisi.GetStrRob("p-do") & ArtDo
        End If
        If Grupa <> "" Then
            Dim dGG As New BazaGrupi
            If dGG.Podigni(Grupa, PodigniOpcii.Postoecki, sk) = True Then
                sNaslov2_2 &= vbCrLf & Grupa & " " & dGG.ImeGrupa & vbCrLf
            End If
        End If
        If Podg <> "" Then
            Dim dPG As New BazaPodgrupi
            If dPG.Podigni(Podg, PodigniOpcii.Postoecki, sk) = True Then
                sNaslov2_2 &= vbCrLf & Podg & " " & dPG.ImePodGr
            End If
        End If
        If Dobav <> "" Then
            Dim dDob As New BazaKomint
            If dDob.Podigni(Dobav, PodigniOpcii.Postoecki, sk) = True Then
                ' The supplier text is appended directly, with no line break of its own, after
                ' whatever group or subgroup lines came before.
                sNaslov2_2 &= resOpisi.GetStrRob("fa-dob") & Dobav & " " & dDob.ImeKup
            End If
        End If
        '_______________________________Kraj na rezervirano mesto ovde gi vnesuvame site parametri
        With Cmd
            .Connection = cn
            ' This report uses the standard timeout. PregBankSmetki, PregKObjStrana and
            ' PregCenKartKor use TimeOutGolem instead.
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
            ' An empty price-list type sends DBNull. Any other value is converted to an integer
            ' with Konv.TxtVoInt before being sent.
            If TipPerCen = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipC", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_TipC", Konv.TxtVoInt(TipPerCen)))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.TxtVoDate(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Konv.TxtVoDate(DatDo)))
            ' An empty price type falls back to "1", so @TipCen is never sent as DBNull, unlike
            ' the other filters.
            .Parameters.Add(New SqlParameter("@TipCen", IIf(TipCen = "", "1", TipCen)))
            If Dobav = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Dobav))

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
        End With
        ' The constructor receives the report name, the procedure name and all three title parts,
        ' and Text repeats the main title for the viewer's caption.
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1, sNaslov2_2)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        ' The prepared command must be handed to the viewer before Startuvaj runs the report.
        Preg.PostTekRep(Cmd)
        Preg.Startuvaj()
        ' For any output code other than "E" or "G", the viewer is started but Show is never
        ' called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub

    Shared Sub PregBankSmetki(ByVal EkranPrinter As String)
        Dim Cmd As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String

        Dim NazRep As String = "crPrBankSmetki"
        Dim NazSP As String = "sp_PreglBankSmetki"
        sNaslov = "PREGLED NA SMETKI"
        sNaslov2_1 = ""
        sNaslov2_2 = ""

        ' No parameters are added, so the procedure runs with none.
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
        End With
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1, sNaslov2_2)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        Preg.PostTekRep(Cmd)
        Preg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub

    Shared Sub PregDnevnik(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal DatSAktOd As String,
                           ByVal DatSAktDo As String, ByVal SifKup As String, ByVal TipAkt As String, ByVal TipSAkt As String,
                           ByVal PrikOpis As DaNe, ByVal IdOd As String, ByVal IdDo As String, ByVal Pat As String,
                           ByVal ImeParBaza As String, ByVal Zaedno2Bazi As DaNe)
        Dim Cmd As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String
        Dim NazRep As String = "crPreglDnevnik"
        Dim NazSP As String = "sp_PreglDnevnik"
        sNaslov = "PREGLED NA DNEVNIK NA AKTIVNOSTI"
        sNaslov2_1 = ""
        sNaslov2_2 = ""
        ' "D" shows descriptions unless PrikOpis is Ne. "X" marks that no parallel database was
        ' named, and it is replaced by "D" or "N" below only when ImeParBaza is non-blank.
        Dim PrOpis As String = "D", ParalelniBazi As String = "X"

        ' The check trims first, so a name of only spaces counts as absent. For example,
        ' ImeParBaza = "  " keeps ParalelniBazi = "X", and @ParalelniBazi later receives DBNull.
        If ImeParBaza.Trim <> "" Then
            ' vo ovoj slucaj imame prikaz i od drugi bazi
            If Zaedno2Bazi = DaNe.Da Then
                ParalelniBazi = "D"
            Else
                ParalelniBazi = "N"
            End If
        End If
        If PrikOpis = DaNe.Ne Then
            PrOpis = "N"
        End If
        Dim dKup As BazaKomint, sk As Greski, TipPOp As PodigniOpcii = PodigniOpcii.Postoecki
        If SifKup <> "" Then
            dKup = New BazaKomint()
            If dKup.Podigni(SifKup, TipPOp, sk) = True Then
                ' The customer line ends with vbCrLf. If no date lines follow, that trailing break
                ' is removed by the Trim applied when the viewer is created.
                sNaslov2_1 = SifKup & " " & dKup.ImeKup & vbCrLf
            End If
        End If
        ' A line is added when either bound is filled, so the same line can show one bound and an
        ' empty value for the other.
        If DatOd <> "" OrElse DatDo <> "" Then
            sNaslov2_1 &= "tek.aktivnosti od " & Konv.TxtVoDate(DatOd) & " do " & Konv.TxtVoDate(DatDo) & vbCrLf
        End If
        If DatSAktOd <> "" OrElse DatSAktDo <> "" Then
            sNaslov2_1 &= "sled.aktivnosti od " & Konv.TxtVoDate(DatSAktOd) & " do " & Konv.TxtVoDate(DatSAktDo)
        End If

        ' Only the codes "O", "T" and "I" produce subtitle text. Any other non-empty code adds
        ' nothing here but is still sent to the procedure as @Tip_Akt.
        If TipAkt <> "" Then
            If TipAkt = "O" Then
                sNaslov2_2 = "Tekovni aktivnosti - Opomeni" & vbCrLf
            ElseIf TipAkt = "T" Then
                sNaslov2_2 = "Tekovni aktivnosti - Opomeni pred tu~ba" & vbCrLf
            ElseIf TipAkt = "I" Then
                sNaslov2_2 = "Tekovni aktivnosti - Izvodi" & vbCrLf
            End If
        End If
        ' The next-activity text is appended to the current-activity line. If TipAkt gave no text,
        ' this becomes the first line of the second subtitle.
        If TipSAkt <> "" Then
            If TipSAkt = "O" Then
                sNaslov2_2 &= "Sledni aktivnosti - Opomeni"
            ElseIf TipSAkt = "T" Then
                sNaslov2_2 &= "Sledni aktivnosti - Opomeni pred tu~ba"
            ElseIf TipSAkt = "I" Then
                sNaslov2_2 &= "Sledni aktivnosti - Izvodi"
            End If
        End If

        ' The person line starts with a line break. When nothing precedes it, that break is
        ' removed by the Trim at construction.
        If Pat <> "" Then
            Dim DPat As New BazaPatnici
            If DPat.Podigni(Pat, TipPOp, sk) = True Then
                sNaslov2_2 &= vbCrLf & Pat & " " & DPat.Ime
            End If
        End If
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
            If SifKup <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            End If
            If DatOd <> "" Then
                ' The title uses Konv.TxtVoDate, but the parameters use Konv.ObjVoDate on the same
                ' strings.
                .Parameters.Add(New SqlParameter("@Datum_AktOd", Konv.ObjVoDate(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_AktOd", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_AktDo", Konv.ObjVoDate(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_AktDo", DBNull.Value))
            End If
            If DatSAktOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_SlAktOd", Konv.ObjVoDate(DatSAktOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_SlAktOd", DBNull.Value))
            End If
            If DatSAktDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_SlAktDo", Konv.ObjVoDate(DatSAktDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_SlAktDo", DBNull.Value))
            End If

            If TipAkt <> "" Then
                .Parameters.Add(New SqlParameter("@Tip_Akt", TipAkt))
            Else
                .Parameters.Add(New SqlParameter("@Tip_Akt", DBNull.Value))
            End If
            If TipSAkt <> "" Then
                .Parameters.Add(New SqlParameter("@Tip_SlAkt", TipSAkt))
            Else
                .Parameters.Add(New SqlParameter("@Tip_SlAkt", DBNull.Value))
            End If
            ' The procedure receives the parallel database name itself. The D/N/X flag computed
            ' above goes only to the viewer through PrDnevnik.
            If ImeParBaza.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@ParalelniBazi", ImeParBaza))
            Else
                .Parameters.Add(New SqlParameter("@ParalelniBazi", DBNull.Value))
            End If

            ' IIf evaluates both of its arguments, so Konv.ObjVoInt is called even when the string
            ' is empty. Its result is used only for a non-empty string. The same applies to @Id_Od
            ' and @Id_Do.
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@Id_Od", IIf(IdOd = "", DBNull.Value, Konv.ObjVoInt(IdOd))))
            .Parameters.Add(New SqlParameter("@Id_Do", IIf(IdDo = "", DBNull.Value, Konv.ObjVoInt(IdDo))))
        End With
        ' Trim removes leading and trailing whitespace, including the CR/LF pairs built above. For
        ' example, a customer line alone gives "code name" with no trailing break.
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1.Trim, sNaslov2_2.Trim)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        Preg.PostTekRep(Cmd)
        ' The description and parallel-database flags are set after the command is handed over and
        ' before Startuvaj runs the report.
        Preg.PrDnevnik(PrOpis, ParalelniBazi)

        Preg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub

    Shared Sub PreglSemaFixTros(ByVal EkranPrinter As String, ByVal SifFixTros As String)
        Dim Cmd As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String
        Dim NazRep As String = "crPreglSemaFixTros"
        Dim NazSP As String = "sp_PodigniProizvTrosFix"
        sNaslov = "PREGLED NA [EMA NA FIKSNI TRO[OCI"
        sNaslov2_1 = ""
        sNaslov2_2 = ""

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
            ' The scheme code is always converted and sent. There is no empty-string branch here,
            ' unlike the other routines.
            .Parameters.Add(New SqlParameter("@Proiz_Sema", Konv.ObjVoInt(SifFixTros)))
        End With
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1, sNaslov2_2)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        Preg.PostTekRep(Cmd)
        Preg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub

    Shared Sub PreglArtBezBrivalin(ByVal EkranPrinter As String, ByVal GrOrg As String)
        Dim Cmd As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String
        Dim NazRep As String = "crArtBezNorm"
        Dim NazSP As String = "sp_Art_GrupaOrgCen_BezNorm"
        sNaslov = "PREGLED NA ARTIKLI BEZ NORMATIV"
        sNaslov2_1 = ""
        sNaslov2_2 = ""
        ' A blank organisational group stops the routine after the Msg.Por message, so no command
        ' or viewer is created.
        If GrOrg.Trim = "" Then
            Msg.Por("VnGOrgEd") : Exit Sub
        End If
        Dim bg As New BazaGrOrg, sk As Greski, TipPOp As PodigniOpcii = PodigniOpcii.Postoecki
        If bg.Podigni(GrOrg, TipPOp, sk) = True Then
            ' The subtitle shows the group code and name only when the lookup succeeds. Otherwise
            ' it stays empty, but the report still runs.
            sNaslov2_1 = GrOrg & " " & bg.ImeGrOrg
        End If
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
            ' GrOrg is sent as given, untrimmed. Only the emptiness check above trims it.
            .Parameters.Add(New SqlParameter("@Gr_Org", GrOrg))
        End With
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1, sNaslov2_2)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        Preg.PostTekRep(Cmd)
        Preg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub

    Shared Sub PregKObjStrana(ByVal EkranPrinter As String, ByVal Komint As String, ByVal Obj As String)
        Dim Cmd As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String
        Dim NazRep As String = "crPrKObjA4"
        Dim NazSP As String = "sp_Pregl_Objekti"
        sNaslov = "PREGLED NA OBJEKTI"
        sNaslov2_1 = ""
        sNaslov2_2 = ""
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
            ' Empty customer or object codes become DBNull, so each filter can be left out
            ' independently.
            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            End If
            If Obj <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Obj))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
        End With
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1, sNaslov2_2)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        Preg.PostTekRep(Cmd)
        ' PrObjStrana is called with two empty strings, between handing over the command and
        ' starting the report.
        Preg.PrObjStrana("", "")
        Preg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub

    Shared Sub PregCenKartKor(ByVal EkranPrinter As String)
        Dim Cmd As New SqlCommand
        Dim Preg As IzvPreglMatic, sNaslov As String, sNaslov1 As String, sNaslov2_1 As String, sNaslov2_2 As String
        Dim NazRep As String = "crPrCenKartKor"
        Dim NazSP As String = "sp_PregledCenKartKor"
        sNaslov = "PREGLED NA CENOVNIK PO NIVOI NA CENI"
        sNaslov2_1 = ""
        sNaslov2_2 = ""

        With Cmd
            .Connection = cn
            ' Like PregBankSmetki, this report takes no parameters and uses the larger
            ' TimeOutGolem timeout.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSP
        End With
        Preg = New IzvPreglMatic(NazRep, NazSP, sNaslov, sNaslov2_1, sNaslov2_2)
        Preg.Text = sNaslov
        Preg.OutPutNa = EkranPrinter
        Preg.PostTekRep(Cmd)
        Preg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Preg.Show()
    End Sub


End Class
