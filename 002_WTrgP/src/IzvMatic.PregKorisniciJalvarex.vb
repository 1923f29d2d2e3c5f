' Builds three report runs that all follow the same pattern. Each method turns its filter
' arguments into two header texts and fills a stored-procedure SqlCommand with the same filters as
' parameters, sending DBNull where an argument is empty. It then hands the command and texts to a
' new IzvPreglMatic. The report calls keep a fixed order: construct with layout name, procedure
' name, title and the two texts; set Text and OutPutNa; PostTekRep with the command; Startuvaj;
' and Show only for output code "E" or "G". All commands share the connection cn and the timeout
' TekOpc.TimeOutStd.
Imports System.Data.SqlClient
Imports WTrgP.modPrv
Partial Public Class IzvMatic

    ''' <summary>
    ''' Every filter goes two ways: as readable lines in PredefUslovi or Uslovi for the report
    ''' header, and as a parameter of the chosen procedure. A header line is written only when its
    ''' lookup or condition succeeds, while the parameter is sent regardless.
    ''' </summary>
    Public Shared Sub PregKorisniciJalvarex(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal Kom As String, ByVal Aktiven As String, ByVal Podred As Podreduvanje, ByVal TipKartKor As String, ByVal KorOd As String, ByVal KorDo As String, ByVal DatZacOd As String, ByVal DatZacDo As String, ByVal KorSoProm As DaNe, ByVal DatPromOd As String, ByVal DatPromDo As String, ByVal DenOd As String, ByVal DenDo As String, ByVal MesOd As String, ByVal MesDo As String, ByVal PromOd As String, ByVal PromDo As String, ByVal KakovRep As KakovReport, ByVal OePodigni As String, ByVal SiteDatAkt As Boolean, ByVal DatAktOd As Date, ByVal DatAktDo As Date, ByVal Tuzen As String)

        Dim Cmd As New SqlCommand
        Dim CmdRazl As New SqlCommand
        Dim cr As IzvPreglMatic
        Dim StrMemo As String
        Dim KorSoOE As String
        Dim PodredKod As String
        Dim DaliPromet As String

        Dim PredefUslovi As String = ""
        Dim Uslovi As String = ""

        Dim gr As Greski

        Dim lista As String
        Dim ImeStoredProcedura As String

        ' The standard procedure is the default; a Skraten report switches to the short one below,
        ' and both names receive the same parameter list.
        lista = "crPregledKorisnici"
        ImeStoredProcedura = "sp_PreglKorJalvarexStand"

        StrMemo = "PREGLED NA KORISNICI"

        KorSoOE = TekParam.ZemiStr("KorSoOE")
        ' "S" stays when Podred is neither PoIme ("A") nor PoKomintent ("K"); the code goes both
        ' to @Podred and to cr.PregKor.
        PodredKod = "S"

        ' KorSoProm Da gives "P" and Ne gives "N"; any other DaNe value keeps "S". The value feeds
        ' @KorSoPromet and cr.PregKor.
        DaliPromet = "S"

        If KakovRep = KakovReport.Skraten Then
            ImeStoredProcedura = "sp_PreglKorJalvarexSkr"
        End If

        If Podred = Podreduvanje.PoIme Then
            PodredKod = "A"
        ElseIf Podred = Podreduvanje.PoKomintent Then
            PodredKod = "K"
        End If

        If KorSoProm = DaNe.Da Then
            DaliPromet = "P"
        ElseIf KorSoProm = DaNe.Ne Then
            DaliPromet = "N"
        End If


        ' After these two calls the method reads sInfo(0) and sInfo(1) as the starting header
        ' texts, trimmed, and leaves each empty when Nothing.
        DajKoment(OrgEd, "", GOrgEd, "", "", "", "", Kom, "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)

        If sInfo(0) IsNot Nothing Then
            PredefUslovi = sInfo(0).Trim
        End If
        If sInfo(1) IsNot Nothing Then
            Uslovi = sInfo(1).Trim
        End If


        ' The code looks up the lower bound under organisational unit "1" only when KorSoOE is not
        ' "D" and no OrgEd is given; otherwise it uses OrgEd as passed. A failed lookup adds no
        ' text, but @Sifra_Kor_Od is still sent.
        If KorOd <> "" Then
            Dim Kar As New BazaKartKor
            If KorSoOE <> "D" AndAlso OrgEd = "" Then
                If Kar.Podigni("1", KorOd, PodigniOpcii.Postoecki, gr) Then
                    PredefUslovi = PredefUslovi + vbNewLine + "od " & KorOd & " " & Kar.ImeKor
                End If
            Else
                If Kar.Podigni(OrgEd, KorOd, PodigniOpcii.Postoecki, gr) Then
                    PredefUslovi = PredefUslovi + vbNewLine + "od " & KorOd & " " & Kar.ImeKor
                End If
                ' The OrgEd name line is written here when a lower bound exists; the upper-bound
                ' branch repeats it only when KorOd is empty, so the line appears at most once.
                If OrgEd <> "" Then
                    Dim OE As New BazaOrgEd
                    If OE.Podigni(OrgEd, PodigniOpcii.Postoecki, gr) Then
                        PredefUslovi = PredefUslovi + vbNewLine + "Org. ed.: " & OrgEd & " " & OE.ImeOE
                    End If
                End If
            End If
        End If

        If KorDo <> "" Then
            Dim Kar As New BazaKartKor
            If KorSoOE <> "D" AndAlso OrgEd = "" Then
                If Kar.Podigni("1", KorDo, PodigniOpcii.Postoecki, gr) Then
                    ' " do" is appended to the current last line with no line break, so it follows
                    ' whatever line was written last.
                    PredefUslovi = PredefUslovi + " do " & KorDo & " " & Kar.ImeKor
                End If
            Else
                If Kar.Podigni(OrgEd, KorDo, PodigniOpcii.Postoecki, gr) Then
                    PredefUslovi = PredefUslovi + " do " & KorDo & " " & Kar.ImeKor
                End If
                If OrgEd <> "" Then
                    Dim OE As New BazaOrgEd
                    If KorOd = "" AndAlso OE.Podigni(OrgEd, PodigniOpcii.Postoecki, gr) Then
                        PredefUslovi = PredefUslovi + vbNewLine + "Org. ed.: " & OrgEd & " " & OE.ImeOE
                    End If
                End If
            End If
        End If

        ' Only "D" and "N" add a line; "S" adds nothing and is sent as DBNull at @Aktiven, while
        ' any other value is passed as it stands.
        If Aktiven = "D" Then
            PredefUslovi = PredefUslovi + vbNewLine + "AKTIVNI"
        ElseIf Aktiven = "N" Then
            PredefUslovi = PredefUslovi + vbNewLine + "NEAKTIVNI"
        End If

        ' The line is written when either bound is set; the missing side is formatted from an
        ' empty string.
        If DatPromOd <> "" OrElse DatPromDo <> "" Then
            PredefUslovi = PredefUslovi + vbNewLine + "promet od " & Konv.DateTimeVoDat(DatPromOd) & " do " & Konv.DateTimeVoDat(DatPromDo)
        End If
        If PromOd <> "" OrElse PromDo <> "" Then
            PredefUslovi = PredefUslovi + vbNewLine + "promet od " & PromOd & " do " & PromDo
        End If

        ' The card type goes into Uslovi, not PredefUslovi, so it appears in the second header
        ' text given to the report.
        If TipKartKor <> "" Then
            Dim TK As New BazaTipKartKor
            If TK.Podigni(TipKartKor, PodigniOpcii.Postoecki, gr) Then
                Uslovi = Uslovi + vbNewLine & TipKartKor & " " & TK.Ime
            End If
        End If

        If DatZacOd <> "" OrElse DatZacDo <> "" Then
            Uslovi = Uslovi + vbNewLine + "za~leneti od " & Konv.DateTimeVoDat(DatZacOd) & " do " & Konv.DateTimeVoDat(DatZacDo)
        End If

        ' The birthday day and month lines are written only for the bounds that were given.
        If DenOd <> "" OrElse DenDo <> "" Then
            Uslovi = Uslovi + vbNewLine + "(den) rodeni od " & DenOd & " do " & DenDo
        End If
        If MesOd <> "" OrElse MesDo <> "" Then
            Uslovi = Uslovi + vbNewLine + "(mesec) rodeni od " & MesOd & " do " & MesDo
        End If

        If OePodigni <> "" Then
            Dim OePod As New BazaOrgEd
            If OePod.Podigni(OePodigni, PodigniOpcii.Postoecki, gr) Then
                PredefUslovi = PredefUslovi & vbNewLine & "Podigni vo: " & OePodigni & " " & OePod.ImeOE
            End If
        End If
        ' With SiteDatAkt False the date range is described here and sent as
        ' @Datum_Akt_Od/@Datum_Akt_Do. With True both parameters are left out of the command
        ' rather than sent as DBNull.
        If Not SiteDatAkt Then
            Uslovi = Uslovi + vbNewLine & resOpisi.GetStrRob("akt-od") & Konv.ObjVoDate(DatAktOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatAktDo)
        End If

        ' Like Aktiven: "D" and "N" add a line, and "S" becomes DBNull in @Tuzen.
        If Tuzen = "D" Then
            Uslovi = Uslovi & vbNewLine & "TU@ENI"
        Else
            If Tuzen = "N" Then
                Uslovi = Uslovi & vbNewLine & "NETU@ENI"
            End If
        End If

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeStoredProcedura

            ' Numeric keys are converted with Konv.ObjVoInt only when non-empty; empty means
            ' DBNull so the procedure receives no value for that filter.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", Konv.ObjVoInt(GOrgEd)))
            End If

            If Kom = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
            Else
                ' Kom is passed as the string itself, without conversion.
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            End If

            .Parameters.Add(New SqlParameter("@Aktiven", IIf(Aktiven = "S", System.DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlParameter("@Podred", PodredKod))
            If TipKartKor = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", Konv.ObjVoInt(TipKartKor)))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", IIf(KorOd = "", System.DBNull.Value, KorOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", IIf(KorDo = "", System.DBNull.Value, KorDo)))
            ' IIf evaluates both branches, so Konv.ObjVoDate also runs on an empty string; in that
            ' case its result is discarded and DBNull is used.
            .Parameters.Add(New SqlParameter("@Dat_Zacl_Od", IIf(DatZacOd = "", System.DBNull.Value, Konv.ObjVoDate(DatZacOd))))
            .Parameters.Add(New SqlParameter("@Dat_Zacl_Do", IIf(DatZacDo = "", System.DBNull.Value, Konv.ObjVoDate(DatZacDo))))
            .Parameters.Add(New SqlParameter("@KorSoPromet", DaliPromet))
            .Parameters.Add(New SqlParameter("@Dat_Promet_Od", IIf(DatPromOd = "", System.DBNull.Value, Konv.ObjVoDate(DatPromOd))))
            .Parameters.Add(New SqlParameter("@Dat_Promet_Do", IIf(DatPromDo = "", System.DBNull.Value, Konv.ObjVoDate(DatPromDo))))
            .Parameters.Add(New SqlParameter("@Den_Raganje_Od", IIf(DenOd = "", System.DBNull.Value, Konv.ObjVoInt(DenOd))))
            .Parameters.Add(New SqlParameter("@Den_Raganje_Do", IIf(DenDo = "", System.DBNull.Value, Konv.ObjVoInt(DenDo))))
            .Parameters.Add(New SqlParameter("@Mesec_Raganje_Od", IIf(MesOd = "", System.DBNull.Value, Konv.ObjVoInt(MesOd))))
            .Parameters.Add(New SqlParameter("@Mesec_Raganje_Do", IIf(MesDo = "", System.DBNull.Value, Konv.ObjVoInt(MesDo))))
            .Parameters.Add(New SqlParameter("@Promet_Od", IIf(PromOd = "", System.DBNull.Value, Konv.ObjVoDec(PromOd))))
            .Parameters.Add(New SqlParameter("@Promet_Do", IIf(PromDo = "", System.DBNull.Value, Konv.ObjVoDec(PromDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Podigni", IIf(OePodigni = "", System.DBNull.Value, Konv.ObjVoInt(OePodigni))))
            If Not SiteDatAkt Then
                .Parameters.Add(New SqlParameter("@Datum_Akt_Od", DatAktOd))
                .Parameters.Add(New SqlParameter("@Datum_Akt_Do", DatAktDo))
            End If
            .Parameters.Add(New SqlParameter("@Tuzen", IIf(Tuzen = "S", System.DBNull.Value, Tuzen)))
        End With

        ' Trim strips the leading vbNewLine left when a text started empty; for example an empty
        ' PredefUslovi plus Aktiven "D" becomes just "AKTIVNI".
        cr = New IzvPreglMatic(lista, ImeStoredProcedura, StrMemo, PredefUslovi.Trim, Uslovi.Trim)
        cr.Text = StrMemo
        cr.OutPutNa = EkranPrinter

        cr.PostTekRep(Cmd)
        ' PregKor receives the same ordering and turnover codes that were put in @Podred and
        ' @KorSoPromet.
        cr.PregKor(PodredKod, DaliPromet)

        cr.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cr.Show()
        End If
    End Sub
    ''' <summary>
    ''' Builds the header from the price list type, the validity dates and optional article, group,
    ''' subgroup and supplier. It then runs the procedure with the same values, empty ones as
    ''' DBNull.
    ''' </summary>
    Public Shared Sub PregPerCen(ByVal EkranPrinter As String, ByVal TipPerCen As String, ByVal DatOd As String, ByVal DatDo As String, ByVal SifArt As String, ByVal Podg As String, ByVal Grupa As String, ByVal Dobav As String)

        Dim CmdRazl As New SqlCommand
        Dim Cmd As New SqlCommand
        Dim cr As IzvPreglMatic
        Dim Memo As String
        Dim lista As String
        Dim Proc As String
        Dim uslovi As String = ""

        Dim PredefUslovi As String = ""
        lista = "crPreglPerCen"
        Proc = "sp_PregledPerCenCeni"
        Memo = "PREGLED NA CENOVNIK"

        Dim BazTipCen As New BazaTipPerCenovnik
        Dim gr As Greski

        PredefUslovi = ""
        uslovi = ""

        ' If the type lookup fails, PredefUslovi stays empty and the next line starts with
        ' vbNewLine. The text is not trimmed before reaching the report here.
        If BazTipCen.Podigni(TipPerCen, PodigniOpcii.Postoecki, gr) Then
            PredefUslovi = TipPerCen & " " & BazTipCen.ImeTipC
        End If

        ' The start date line is always written, even when DatOd is empty; the end date is added
        ' only when given.
        PredefUslovi = PredefUslovi & vbNewLine & "Va`i od " & Konv.DateTimeVoDat(DatOd)
        If DatDo <> "" Then
            PredefUslovi = PredefUslovi & " do " & Konv.DateTimeVoDat(DatDo)
        End If

        If SifArt <> "" Then
            Dim Art As New BazaArtikl
            If Art.Podigni(SifArt, PodigniOpcii.Postoecki, gr) Then
                ' The article text is written without a leading line break, so it becomes the
                ' first line of uslovi.
                uslovi = uslovi & modPrv.resOpisi.GetStrRob("p-art") & " " & SifArt & " " & Art.ImeArt
            End If
        End If

        If Grupa <> "" Then
            Dim Gru As New BazaGrupi
            If Gru.Podigni(Grupa, PodigniOpcii.Postoecki, gr) Then
                ' The group line ends with vbNewLine and the subgroup line starts with one, so
                ' with both given a blank line separates them.
                uslovi = uslovi & vbNewLine & Grupa & " " & Gru.ImeGrupa & vbNewLine
            End If
        End If
        If Podg <> "" Then
            Dim Pg As New BazaPodgrupi
            If Pg.Podigni(Podg, PodigniOpcii.Postoecki, gr) Then
                uslovi = uslovi & vbNewLine & Podg & " " & Pg.ImePodGr
            End If
        End If

        If Dobav <> "" Then
            Dim Dob As New BazaKomint
            If Dob.Podigni(Dobav, PodigniOpcii.Postoecki, gr) Then
                uslovi = uslovi & vbNewLine & modPrv.resOpisi.GetStrRob("fa-dob") & Dobav & " " & Dob.ImeKup
            End If
        End If

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            ' This method converts with Konv.TxtVoInt and Konv.TxtVoDate; as in the first method,
            ' IIf evaluates the conversion even for empty inputs.
            .Parameters.Add(New SqlParameter("@Sifra_TipC", IIf(TipPerCen = "", System.DBNull.Value, Konv.TxtVoInt(TipPerCen))))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", System.DBNull.Value, Konv.TxtVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", System.DBNull.Value, Konv.TxtVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(SifArt = "", System.DBNull.Value, SifArt)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", System.DBNull.Value, Podg)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", System.DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dobav = "", System.DBNull.Value, Dobav)))
        End With


        cr = New IzvPreglMatic(lista, Proc, Memo, PredefUslovi, uslovi)
        cr.Text = Memo
        cr.OutPutNa = EkranPrinter
        cr.PostTekRep(Cmd)
        cr.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cr.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs the specification procedure for a price list type over a date range, with an optional
    ''' TipCen filter sent as a string or DBNull.
    ''' </summary>
    Public Shared Sub SpecPerCen(ByVal EkranPrinter As String, ByVal TipPerCen As String, ByVal DatOd As String, ByVal DatDo As String, ByVal TipCen As String)
        Dim uslovi As String = ""
        Dim CmdRazl As New SqlCommand
        Dim Cmd As New SqlCommand
        Dim cr As IzvPreglMatic
        Dim Memo As String
        Dim lista As String
        Dim Proc As String

        Dim PredefUslovi As String = ""
        lista = "crSpecPerCen"
        Proc = "sp_SpecPerCenCeni"
        Memo = "SPECIFIKACIJA NA CENOVNICI"

        Dim BazTipCen As New BazaTipPerCenovnik
        Dim gr As Greski

        PredefUslovi = ""
        uslovi = ""

        If BazTipCen.Podigni(TipPerCen, PodigniOpcii.Postoecki, gr) Then
            PredefUslovi = TipPerCen & " " & BazTipCen.ImeTipC
        End If

        ' Both dates are always shown and always sent; unlike the other methods, empty DatOd or
        ' DatDo is not replaced by DBNull.
        uslovi = "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)



        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            If TipPerCen = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipC", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_TipC", Konv.TxtVoInt(TipPerCen)))
            End If
            ' Konv.TxtVoDate is applied directly, so whatever it returns for an empty text is what
            ' the procedure receives.
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.TxtVoDate(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Konv.TxtVoDate(DatDo)))
            .Parameters.Add(New SqlParameter("@TipCen", IIf(TipCen = "", System.DBNull.Value, TipCen)))
        End With


        cr = New IzvPreglMatic(lista, Proc, Memo, PredefUslovi, uslovi)
        cr.Text = Memo
        cr.OutPutNa = EkranPrinter
        cr.PostTekRep(Cmd)
        cr.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cr.Show()
        End If
    End Sub
End Class
