' Builds two stock reports that break articles down by colour and size: a stock listing,
' optionally on a given date, and a movement card for one article. Each shared method turns the
' chosen filters into two subtitle strings by looking up display names. It then fills a
' stored-procedure SqlCommand on the shared connection cn, sending DBNull for every empty filter,
' and passes that command to an IzvPreglMater window before starting it. The card method runs its
' procedure once first to read two decimal output values, which it hands to the report before
' starting it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing.Color

Partial Public Class IzvMater
    Public Shared Sub ZalArtPelveLin(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOe As String, ByVal Datum As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Podgrupa As String, ByVal KojaZaliha As KojaZaliha, ByVal SifBoja As String, ByVal SifVel As String)
        ' cParam2 starts as "D" and is passed to GrpBy. mErrors is shared by all lookups and is
        ' never inspected here.
        Dim Cmd As New SqlCommand, Rpt As IzvPreglMater, cRepName As String, cProcName As String, cNaslov As String, cPodNas1 As String = "", cPodNas2 As String = "", cParam1 As String = "S", cParam2 As String = "D", IfcKom As New IzvIfcKom, mErrors As Greski

        cRepName = "crZalArtPelveLin" : cProcName = "sp_Zaliha_Datum_BoiGolemini" : cNaslov = "TEKOVNA ZALIHA NA ARTIKLI PO BOI I GOLEMINI"

        ' The AL title is overwritten by the next line whenever a date is given, so a dated report
        ' always gets the dated title.
        If JazikIzv = "AL" Then cNaslov = "STOKU MOMENTAL"

        If Datum <> "" Then cNaslov = "ZALIHA NA ARTIKLI PO BOI I GOLEMINI NA " & Format(Konv.ObjVoDate(Datum), "dd.MM.yyyy")

        ' When a single org unit is chosen, GrpBy receives an empty string instead of "D".
        If OrgEd <> "" Then cParam2 = ""
        If OrgEd <> "" Then
            With New BazaOrgEd
                If .Podigni(OrgEd, PodigniOpcii.Postoecki, mErrors) Then
                    cPodNas1 = "Org. ed.: " & OrgEd & " " & .ImeOE & vbCrLf
                End If
            End With
        End If

        ' This assigns rather than appends, so when both OrgEd and KoiOe are given, the group line
        ' replaces the org-unit line in the subtitle.
        If KoiOe <> "" Then
            With New BazaGrOrg
                If .Podigni(KoiOe, PodigniOpcii.Postoecki, mErrors) Then
                    cPodNas1 = "Grupa Org. ed.: " & KoiOe & " " & .ImeGrOrg & vbCrLf
                End If
            End With
        End If

        ' The stock-filter wording is appended after the org line's vbCrLf. For example, OrgEd "5"
        ' with Negativni gives "Org. ed.: 5 <name>" followed by "Negativna zaliha" on the next
        ' line.
        If KojaZaliha = KojaZaliha.NeNula Then
            cParam1 = "R"
            cPodNas1 &= "Zaliha razli~na od 0"
        ElseIf KojaZaliha = KojaZaliha.Negativni Then
            cParam1 = "N"
            cPodNas1 &= "Negativna zaliha"
        ElseIf KojaZaliha = KojaZaliha.Pozitivni Then
            cParam1 = "P"
            cPodNas1 &= "Pozitivna zaliha"
        ElseIf KojaZaliha = KojaZaliha.Nula Then
            cParam1 = "E"
            cPodNas1 &= "Zaliha = 0"
        End If


        ' The "from" part assigns and the "to" part appends. With only ArtikalDo set, the subtitle
        ' starts with the "p-do" label.
        If ArtikalOd <> "" Then cPodNas2 = resOpisi.GetStrRob("p-art_od") & ArtikalOd
        If ArtikalDo <> "" Then cPodNas2 &= resOpisi.GetStrRob("p-do") & ArtikalDo


        ' Each lookup adds a line only when the record is found. An unknown code leaves the
        ' subtitle unchanged but is still sent to the procedure below.
        If Podgrupa <> "" Then
            With New BazaPodgrupi
                If .Podigni(Podgrupa, PodigniOpcii.Postoecki, mErrors) Then cPodNas2 &= vbCrLf & Podgrupa & " " & .ImePodGr
            End With
        End If
        If SifBoja <> "" Then
            With New BazaBoja
                If .Podigni(SifBoja, PodigniOpcii.Postoecki, mErrors) Then cPodNas2 &= vbCrLf & SifBoja & " " & .Ime
            End With
        End If
        If SifVel <> "" Then
            With New BazaVelicina
                If .Podigni(SifVel, PodigniOpcii.Postoecki, mErrors) Then cPodNas2 &= vbCrLf & SifVel & " " & .Ime
            End With
        End If

        With Cmd
            ' The listing uses TimeOutGolem, whereas the card method uses TimeOutStd.
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem : .CommandType = CommandType.StoredProcedure : .CommandText = cProcName
            If Datum = "" Then
                .Parameters.Add(New SqlParameter("@Datum", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture, so the date text must match
                ' the machine's format.
                .Parameters.Add(New SqlParameter("@Datum", System.Convert.ToDateTime(Datum)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' OrgEd goes through Convert.ToInt16, which throws on non-numeric text or values
                ' above 32767. The card method converts the same parameter with Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.Convert.ToInt16(OrgEd)))
            End If
            If KoiOe = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOe))
            End If
            If cParam1 = "" Then
                .Parameters.Add(New SqlParameter("@KoiArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiArt", cParam1))
            End If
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
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If SifBoja = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Boja", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Boja", Konv.ObjVoInt(SifBoja)))
            End If
            If SifVel = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Velic", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Velic", Konv.ObjVoInt(SifVel)))
            End If

        End With

        ' Trim removes the trailing vbCrLf left when the org line is the only content of the first
        ' subtitle.
        Rpt = New IzvPreglMater(cRepName, cProcName, cNaslov, cPodNas1.Trim, cPodNas2.Trim)
        With Rpt
            .Text = cNaslov
            .OutPutNa = EkranPrinter
            ' The command is handed over unexecuted, and the report receives it before GrpBy and
            ' Startuvaj are called. Any output code other than E or G skips Show.
            .PostTekRep(Cmd)
            .GrpBy(cParam2)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With
    End Sub

    ''' <summary>
    ''' An article code is mandatory. Without one, the VnArtikl message is shown and the method
    ''' returns before any lookup or query.
    ''' </summary>
    Public Shared Sub KartArtPelveLin(ByVal EkranPrinter As String, ByVal SifArtikal As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Komint As String, ByVal SifBoja As String, ByVal SifVel As String)
        Dim Cmd As New SqlCommand, cmd1 As New SqlCommand, Rpt As IzvPreglMater, dPrVlez As Decimal, dPrIzl As Decimal, cRepName As String, cProcName As String, cNaslov As String, cPodnas1 As String = "", cPodNas2 As String = "", Art As BazaArtikl, mErrors As Greski

        cRepName = "crKartArtPelveLin" : cProcName = "sp_Kartica_Artikal_BoiGolemini" : cNaslov = UCase(resOpisi.GetStrRob("rt-kartart"))

        ' The two totals stay zero until the procedure's output parameters are read below.
        dPrVlez = 0 : dPrIzl = 0

        If SifArtikal = "" Then Msg.Por("VnArtikl") : Exit Sub

        Art = New BazaArtikl
        If Art.Podigni(SifArtikal, PodigniOpcii.Postoecki, mErrors) Then cPodnas1 = SifArtikal & " " & Art.ImeArt
        If SifBoja <> "" Then
            With New BazaBoja
                If .Podigni(SifBoja, PodigniOpcii.Postoecki, mErrors) Then cPodnas1 &= vbCrLf & SifBoja & " " & .Ime
            End With
        End If
        If SifVel <> "" Then
            With New BazaVelicina
                If .Podigni(SifVel, PodigniOpcii.Postoecki, mErrors) Then cPodnas1 &= vbCrLf & SifVel & " " & .Ime
            End With
        End If
        ' For the subtitle, OrgEd takes precedence over KoiOE, but both are still sent as separate
        ' parameters.
        If OrgEd <> "" Then
            With New BazaOrgEd
                If .Podigni(OrgEd, PodigniOpcii.Postoecki, mErrors) Then cPodNas2 = OrgEd & " " & .ImeOE & vbCrLf
            End With
        ElseIf KoiOE <> "" Then
            With New BazaGrOrg
                If .Podigni(KoiOE, PodigniOpcii.Postoecki, mErrors) Then cPodNas2 = KoiOE & " " & .ImeGrOrg & vbCrLf
            End With
        End If
        ' The range line is written only when a start date exists, and it prints both the start
        ' and the end date.
        If DatDokOd <> "" Then cPodNas2 &= "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
        If Komint <> "" Then
            With New BazaKomint
                If .Podigni(Komint, PodigniOpcii.Postoecki, mErrors) Then cPodNas2 &= vbCrLf & Komint & " " & .ImeKup
            End With
        End If

        With Cmd
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutStd : .CommandType = CommandType.StoredProcedure : .CommandText = cProcName
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If DatDokOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDokDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If
            If SifBoja = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Boja", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Boja", Konv.ObjVoInt(SifBoja)))
            End If
            If SifVel = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Velic", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Velic", Konv.ObjVoInt(SifVel)))
            End If
            ' These two output parameters are declared as Decimal with scale 4. They start as
            ' DBNull, and the procedure fills them during the run below.
            .Parameters.Add(New SqlParameter("@PrethVlez", SqlDbType.Decimal))
            .Parameters("@PrethVlez").Value = DBNull.Value : .Parameters("@PrethVlez").Scale = 4 : .Parameters("@PrethVlez").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PrethIzlez", SqlDbType.Decimal))
            .Parameters("@PrethIzlez").Value = DBNull.Value : .Parameters("@PrethIzlez").Scale = 4 : .Parameters("@PrethIzlez").Direction = ParameterDirection.Output

            ' The procedure is executed here only to fill the output values. The same command,
            ' parameters included, is then passed to the report.
            .ExecuteNonQuery()
            ' Both output values pass through Konv.ObjVoDec before being stored as the two totals.
            dPrVlez = Konv.ObjVoDec(.Parameters("@PrethVlez").Value) : dPrIzl = Konv.ObjVoDec(.Parameters("@PrethIzlez").Value)
        End With

        Rpt = New IzvPreglMater(cRepName, cProcName, cNaslov, cPodnas1.Trim, cPodNas2.Trim)
        With Rpt
            .Text = cNaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(Cmd)
            ' KarticaArtLot receives the two totals and an empty third argument. It must come
            ' after PostTekRep and before Startuvaj, matching the order used by the listing.
            .KarticaArtLot(dPrVlez, dPrIzl, "")
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With


    End Sub

End Class
