' Produces the stock-turnover report titled "OBRT NA ZALIHA". The one shared method first requires
' an organisational unit, then looks up names for the Drugo6, Drugo7 and division codes to build
' two heading strings. It fills a SqlCommand for the stored procedure sp_Obrt_Na_Zaliha from every
' filter, sending DBNull for each empty one. The command, the report name crObrtZalha and the
' headings go to IzvPreglKomerc, together with the filter descriptions from
' IzvPreglOpisi.PopolniOpisi, before the report is started.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means that filter is not applied;
    ''' EkranPrinter is the output code handed to the report.
    ''' </summary>
    Public Shared Sub ObrtZaliha(ByVal EkranPrinter As String, _
                                  ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                    ByVal DatOd As String, ByVal DatDo As String, _
                                  ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, _
                                  ByVal Grupa As String, ByVal Podgr As String, _
                                  ByVal Lokac As String, _
                                  ByVal Brand As String, ByVal ZBrand As String, _
                                  ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, _
                                  ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal ADrugo6 As String, _
                                  ByVal ADrugo7 As String, _
                                  ByVal Div As String)
        Dim cmd As New SqlCommand
        Dim izv As IzvPreglKomerc
        Dim opis As IzvPreglOpisi
        Dim bas As BazaDrugoX
        Dim divi As BazaDivizii

        Dim sIspr As String
        Dim sFla, sFla1 As String
        Dim aFlaOpisi() As String
        Dim gr As Greski
        Dim sKojArg As String
        Dim Naziv_SP As String
        Dim sNaslov As String

        Naziv_SP = "crObrtZalha"
        sKojArg = "sp_Obrt_Na_Zaliha"
        sNaslov = "OBRT NA ZALIHA"
        sIspr = "S"
        sFla = ""
        sFla1 = ""

        ' Only when both organisational-unit inputs are empty does it show the VnOrgEd message and
        ' leave before building anything; either one alone is enough.
        If SifOrgEd = "" AndAlso KoiOrgEd = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If

        ' sFla holds only the Drugo6 code and name, and only when Podigni finds an existing
        ' record; otherwise it stays empty and the heading omits it.
        If ADrugo6 <> "" Then
            bas = New BazaDrugoX
            bas.KoeDrugo = "6"
            If bas.Podigni(ADrugo6, PodigniOpcii.Postoecki, gr) Then
                sFla = ADrugo6 & " " & bas.Ime
            End If
        End If
        ' sFla1 gathers lines, each prefixed with vbCrLf; Drugo7 "12" named "A" plus Div "3" named
        ' "B" gives CrLf "12 A" CrLf "3 B", and the Trim at the report constructor drops the
        ' leading break.
        If ADrugo7 <> "" Then
            bas = New BazaDrugoX
            bas.KoeDrugo = "7"
            If bas.Podigni(ADrugo7, PodigniOpcii.Postoecki, gr) Then
                sFla1 &= vbCrLf & ADrugo7 & " " & bas.Ime
            End If
        End If
        If Div <> "" Then
            divi = New BazaDivizii
            If divi.Podigni(Div, PodigniOpcii.Postoecki, gr) Then
                sFla1 &= vbCrLf & Div & " " & divi.Ime
            End If
        End If

        ' Parameter names must match those of sp_Obrt_Na_Zaliha, and the command runs on the
        ' shared connection cn.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sKojArg

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Sifra_OE is sent as Int16 through Konv.TxtVoInt16, whereas KoiOE is passed as
                ' the raw text.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture, so text it cannot read
                ' throws before any report object is created.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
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

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and ZBrand codes are sent as Int16, unlike group, subgroup and account,
                ' which stay text.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If ZBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Zbiren", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Zbiren", Konv.TxtVoInt16(ZBrand)))
            End If

            ' IIf evaluates both branches, so Konv.ObjVoInt is called even for an empty string,
            ' and its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@Drugo5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlParameter("@Drugo6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlParameter("@Drugo7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))

            ' The division filter follows the same empty-to-DBNull rule as the Drugo codes.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))

        End With

        ' The two trimmed heading strings go straight to the report; an empty one adds no heading
        ' text.
        izv = New IzvPreglKomerc(Naziv_SP, sKojArg, sNaslov, sFla.Trim, sFla1.Trim)
        izv.ImaFlaOpisi = True
        opis = New IzvPreglOpisi
        ' The arguments are positional, so each filter must stay in its slot, with empty strings
        ' and DaNe.Ne filling the slots this report does not use; aFlaOpisi is handed over
        ' unassigned and carries descriptions only if the call fills it.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", _
                              DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, _
                              DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", _
                              "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                              "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", ZBrand, DaNe.Ne, "", "", DaNe.Ne, "", _
                              Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", ADrugo1, _
                              DaNe.Ne, "", ADrugo2, DaNe.Ne, "", ADrugo3, DaNe.Ne, "", ADrugo4, DaNe.Ne, "", _
                              ADrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                              "", "", "", "", "", "", "", "", "", "", _
                              "", DaNe.Ne, "", aFlaOpisi, "", "")

        izv.FlaOpisi = aFlaOpisi
        izv.Text = sNaslov
        izv.OutPutNa = EkranPrinter
        ' "L" sets landscape orientation.
        izv.Orientacija = "L"
        ' The prepared command is passed to the report before Startuvaj, so the report has its
        ' data source when it starts.
        izv.PostTekRep(cmd)
        izv.Startuvaj()
        ' A window is shown only for output codes E and G; any other code starts the report
        ' without calling Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izv.Show()

    End Sub


End Class
