' Builds and starts the "POPISNA LISTA" inventory count report for one organizational unit as of a
' given date. It first requires a unit code, then turns the enum options into one-letter codes. It
' builds two caption texts: QuerySelKriterium from the stock filter, date, group and subgroup, and
' StrOrgEd from the unit, article range, partner and location. It then fills a stored-procedure
' command whose parameters mirror the arguments, with empty strings sent as DBNull. The command
' and captions go to an IzvPreglMater object, which is started and, for screen output, shown.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class IzvMater

    Public Shared Sub BlPopListaDatum(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, _
                                      ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, _
                                      ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, ByVal Danok As DaNe, _
                                      ByVal Tarifa As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal Datum As String, _
                                      ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal SoCeni As DaNe)

        Const RepName As String = "crBlPopListaDatum"
        Const ProcName As String = "sp_zaliha_datum"
        Const RepNaslov As String = "POPISNA LISTA"

        Dim sq As New SqlCommand
        Dim Rpt As IzvPreglMater
        Dim QuerySelKriterium As String = "", StrOrgEd As String = ""
        Dim Podred As String
        Dim Zaliha As String = ""
        Dim SoDDV As String = "D"
        Dim PrkKvit As String = "D"

        Dim objPole As IzvIfc.PolinjaReport

        Dim TekstLevo, TekstDesno As String
        ' Footer texts come from TekParam settings, and each "*ENT" marker becomes a CR LF pair,
        ' so a setting "A*ENTB" prints as two lines.
        TekstLevo = Replace(TekParam.ZemiStr("PopLTekstLevo"), "*ENT", Chr(13) & Chr(10))
        TekstDesno = Replace(TekParam.ZemiStr("PopLTekstDesno"), "*ENT", Chr(13) & Chr(10))

        Dim Prk As New IzvIfcKom

        Dim rRes As Boolean
        Dim Gr As BazaGrupi, Podgr As BazaPodgrupi, SifEd As BazaOrgEd, Kup As BazaKomint

        Dim PacMsg As Greski

        ' Without a unit code the "VnOrgEd" message is shown and no command or report is built, so
        ' the later SifOrgEd <> "" test always passes.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' The sort option becomes the single letter sent as @Podred: A for PoIme, S for PoSifra, C
        ' for PoKasa.
        If Podreduv = Podreduvanje.PoIme Then
            Podred = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            Podred = "S"
        ElseIf Podreduv = Podreduvanje.PoKasa Then
            Podred = "C"
        End If

        ' SoDDV and PrkKvit start as "D" and switch to "N" only when the matching option is
        ' DaNe.Ne.
        If Danok = DaNe.Ne Then SoDDV = "N"
        If SoCeni = DaNe.Ne Then PrkKvit = "N"


        ' Each stock filter sets the letter sent as @Koi_Artikli and starts the criteria caption
        ' with the text of a report field found by NajdiPoleReportIma. If the field is not found,
        ' a fixed text is used instead. For any other KojaZaliha value, Zaliha stays "" and the
        ' caption starts empty.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            Zaliha = "S"    'Ne e >0   (S)ite razliki od nula
            If Prk.NajdiPoleReportIma("kkZalRaz", objPole) Then
                QuerySelKriterium = objPole.Tekst & Chr(13) & Chr(10)
            Else
                QuerySelKriterium = "Zaliha razli~na od 0" & Chr(13) & Chr(10)
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            Zaliha = "N"  ' negativni
            If Prk.NajdiPoleReportIma("kkZalNeg", objPole) Then
                QuerySelKriterium = objPole.Tekst & Chr(13) & Chr(10)
            Else
                QuerySelKriterium = "Negativna zaliha" & Chr(13) & Chr(10)
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            Zaliha = "P"    ' pozitivni
            If Prk.NajdiPoleReportIma("kkZalPoz", objPole) Then
                QuerySelKriterium = objPole.Tekst & Chr(13) & Chr(10)
            Else
                QuerySelKriterium = "Pozitivna zaliha" & Chr(13) & Chr(10)
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            Zaliha = "0"  ' =0
            If Prk.NajdiPoleReportIma("kkZalNula", objPole) Then
                QuerySelKriterium = objPole.Tekst & Chr(13) & Chr(10)
            Else
                QuerySelKriterium = "Zaliha = 0" & Chr(13) & Chr(10)
            End If
        End If

        ' Convert.ToDateTime throws on text it cannot parse, which ends the call before the
        ' command is built; the date is shown as dd/MM/yyyy.
        QuerySelKriterium = QuerySelKriterium & Format(Convert.ToDateTime(Datum), "dd/MM/yyyy") & Chr(13) & Chr(10)

        ' Group and subgroup lines are added only when Podigni finds the record, so an unknown
        ' code is left out of the caption but is still passed to the procedure.
        If Grupa <> "" Then
            Gr = New BazaGrupi
            rRes = Gr.Podigni(Grupa, PodigniOpcii.Postoecki, PacMsg)
            If rRes Then
                QuerySelKriterium = QuerySelKriterium & "Grupa: " & Grupa & " " & Gr.ImeGrupa & Chr(13) & Chr(10)
            End If
        End If

        If Podgrupa <> "" Then
            Podgr = New BazaPodgrupi
            rRes = Podgr.Podigni(Podgrupa, PodigniOpcii.Postoecki, PacMsg)
            If rRes Then
                QuerySelKriterium = QuerySelKriterium & "Podgrupa: " & Podgrupa & " " & Podgr.ImePodGr & Chr(13) & Chr(10)
            End If
        End If

        ' The unit code and name start StrOrgEd, and later lines are appended after it; if the
        ' lookup fails, StrOrgEd starts empty.
        If SifOrgEd <> "" Then
            SifEd = New BazaOrgEd
            rRes = SifEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, PacMsg)
            If rRes Then
                StrOrgEd = SifOrgEd & " " & SifEd.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        ' The range line appears when either end is given, so ArtikalOd "100" with an empty
        ' ArtikalDo yields "Artikli od 100 do ".
        If (ArtikalOd <> "") Or (ArtikalDo <> "") Then
            StrOrgEd = StrOrgEd & "Artikli od " & ArtikalOd & " do " & ArtikalDo & Chr(13) & Chr(10)
        End If
        If Komintent <> "" Then
            Kup = New BazaKomint
            rRes = Kup.Podigni(Komintent, PodigniOpcii.Postoecki, PacMsg)
            If rRes Then
                StrOrgEd = StrOrgEd & "Komintent: " & Komintent & " " & Kup.ImeKup.Trim & Chr(13) & Chr(10)
            End If
        End If


        If Lokacija <> "" Then
            ' The location text is appended last, without a trailing line break.
            StrOrgEd = StrOrgEd & "Lokacija: " & Lokacija
        End If

        ' The command runs on the shared connection cn, with a timeout three times
        ' TekOpc.TimeOutOgromen.
        With sq
            .Connection = cn
            .CommandTimeout = 3 * TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName

            ' Parameter names must match the procedure's own. @KoiOE and @KFLokacija are always
            ' DBNull, while @Iskluci and @SiteArt are always "N".
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))

            ' An empty Zaliha means no stock filter was chosen, so DBNull is sent instead of an
            ' empty string.
            If Zaliha = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", Zaliha))
            End If

            .Parameters.Add(New SqlParameter("@Podred", Podred))

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            .Parameters.Add(New SqlParameter("@KFLokacija", DBNull.Value))

            If Tarifa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and ZbBrand go through Convert.ToInt32, which throws on non-numeric text
                ' such as "A1". Drugo1 to Drugo5 use Konv.ObjVoInt instead.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            .Parameters.Add(New SqlParameter("@SoDDV", SoDDV))

            ' The same Datum string is converted again, here as a DateTime value rather than the
            ' formatted caption text.
            .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))

            .Parameters.Add(New SqlParameter("@Iskluci", "N"))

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
            .Parameters.Add(New SqlParameter("@SiteArt", "N"))
        End With

        ' The report gets its name, the procedure name, the title and both captions. The command,
        ' the SamoStavki flag and the footer texts are all given before Startuvaj is called.
        Rpt = New IzvPreglMater(RepName, ProcName, RepNaslov, QuerySelKriterium, StrOrgEd)
        Rpt.Text = RepNaslov
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(sq)
        Rpt.SamoStavki(PrkKvit)

        Rpt.TekstLevoDesno(TekstLevo, TekstDesno)

        Rpt.Startuvaj()


        ' Only output codes "E" and "G" open the report window; for any other code, Startuvaj is
        ' the last step.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()

    End Sub


End Class
