' Three shared IzvMater routines, each turning a caller's filter strings into a stored-procedure
' SqlCommand plus an IzvPreglMater window. Each first builds header text: Podnaslov and VoSelekt2
' collect codes and the names looked up through the Baza* classes, with lines joined by CR LF, and
' a failed lookup just leaves that piece out. It then fills the command on the shared connection
' cn with one named parameter per filter, sending DBNull for an empty string. Finally it gives the
' texts and command to a new form, calls PostTekRep before Startuvaj, and shows the form only when
' the output target is "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Builds the sp_IzvZaFiksniTrosoci report with no mandatory filter, since every empty filter
    ''' string is sent as DBNull. PoArtikl and Stavki never reach the query; they only feed the form
    ''' through PFTros.
    ''' </summary>
    Public Shared Sub PregFixTros(ByVal EkranPrinter As String, ByVal ArtOd As String, ByVal ArtDo As String, _
                                  ByVal OrgEd As String, ByVal GrOrgEd As String, ByVal SifSema As String, _
                                  ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal BrDokOd As String, _
                                  ByVal BrDokDo As String, ByVal PoArtikl As DaNe, ByVal Stavki As DaNe)
        Dim Komanda As New SqlCommand
        Dim frmIzvPreglMater As IzvPreglMater
        Dim Naslov As String
        Dim Podnaslov As String
        Dim Caption As String
        Dim Cmd As String

        Dim VoSelekt2 As String = ""

        ' Layout flags for PFTros. Each is "D" by default and becomes "N" only when its DaNe
        ' argument is Ne.
        Dim PrikaziArt As String = "D"
        Dim PrikaziSt As String = "D"

        Caption = "crPrFixTrosPer"
        Cmd = "sp_IzvZaFiksniTrosoci"
        Naslov = "PREGLED NA FIKSNI TRO[OCI ZA PERIOD"
        Podnaslov = ""
        VoSelekt2 = ""

        Dim Greska As Greski

        If PoArtikl = DaNe.Ne Then
            PrikaziArt = "N"
        End If

        If Stavki = DaNe.Ne Then
            PrikaziSt = "N"
        End If

        ' A subtitle line is added only when Podigni with PodigniOpcii.Postoecki returns True. An
        ' unknown code leaves the header without that line, but the code is still sent to the
        ' query below.
        If OrgEd <> "" Then
            Dim clsBazaOrgEd As New BazaOrgEd
            If clsBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                ' The CR LF ends each subtitle line, so the next piece starts on its own line.
                Podnaslov = OrgEd & " " & clsBazaOrgEd.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        ' When both a unit and a unit group are given, this line follows the unit line.
        If GrOrgEd <> "" Then
            Dim clsBazaGrOrg As New BazaGrOrg
            If clsBazaGrOrg.Podigni(GrOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Podnaslov = Podnaslov & GrOrgEd & " " & clsBazaGrOrg.ImeGrOrg & Chr(13) & Chr(10)
            End If
        End If

        ' Either bound alone adds the range text, with the missing side left blank. For example,
        ' BrDokOd "10" and BrDokDo "" give "dokument od 10 do ".
        If BrDokOd <> "" OrElse BrDokDo <> "" Then
            Podnaslov = Podnaslov & "dokument od " & BrDokOd & " do " & BrDokDo
        End If

        ' The two bounds are looked up separately. If only ArtDo resolves, VoSelekt2 starts with
        ' the " do" part. If neither resolves, the text stays empty while both codes still filter
        ' the query.
        If ArtOd <> "" OrElse ArtDo <> "" Then
            Dim clsBazaArtikl As New BazaArtikl
            If clsBazaArtikl.Podigni(ArtOd, PodigniOpcii.Postoecki, Greska) Then
                VoSelekt2 = "od " & ArtOd & " " & clsBazaArtikl.ImeArt
            End If
            Dim clsBazaArtikl2 As New BazaArtikl
            If clsBazaArtikl2.Podigni(ArtDo, PodigniOpcii.Postoecki, Greska) Then
                VoSelekt2 = VoSelekt2 & " do " & ArtDo & " " & clsBazaArtikl2.ImeArt
            End If

        End If

        ' The scheme line gets a leading CR LF, so it starts a new line after any article text.
        ' When no article text exists, VoSelekt2 begins with a line break.
        If SifSema <> "" Then
            VoSelekt2 = VoSelekt2 & Chr(13) & Chr(10) & "{ema br. " & SifSema
        End If

        ' Parameters are matched by name. Dates go through Convert.ToDateTime, which uses the
        ' current culture and throws a FormatException on text it cannot parse, so callers must
        ' pass parseable date strings.
        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Cmd

            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            End If

            If GrOrgEd <> "" Then
                ' The group and article codes are sent as raw strings, while the unit, document
                ' numbers and scheme pass through Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Grupa_Oe", GrOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Grupa_Oe", DBNull.Value))
            End If

            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("@Artikal_Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("@Artikal_Od", DBNull.Value))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlParameter("@Artikal_Do", ArtDo))
            Else
                .Parameters.Add(New SqlParameter("@Artikal_Do", DBNull.Value))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Konv.ObjVoInt(BrDokOd)))
            End If

            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Konv.ObjVoInt(BrDokDo)))
            End If

            If SifSema <> "" Then
                .Parameters.Add(New SqlParameter("@Proiz_Sema", Konv.ObjVoInt(SifSema)))
            Else
                .Parameters.Add(New SqlParameter("@Proiz_Sema", DBNull.Value))
            End If

        End With

        ' The form gets the same report name, procedure name and header texts. PostTekRep hands it
        ' the finished command, and PFTros passes the layout flags before Startuvaj runs.
        frmIzvPreglMater = New IzvPreglMater(Caption, Cmd, Naslov, Podnaslov, VoSelekt2)
        frmIzvPreglMater.Text = Naslov
        frmIzvPreglMater.OutPutNa = EkranPrinter
        frmIzvPreglMater.PostTekRep(Komanda)

        frmIzvPreglMater.PFTros(PrikaziArt, PrikaziSt)

        frmIzvPreglMater.Startuvaj()

        ' Only "E" and "G" call Show. For any other EkranPrinter value, the form does its work
        ' through Startuvaj alone and is never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzvPreglMater.Show()
        End If

    End Sub


    'nivo 02
    Public Shared Sub PregPotrReproMat(ByVal EkranPrinter As String, ByVal TipDok As String, ByVal OrgEd As String, _
    ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal VI As VlezIzlez)

        Dim Komanda As New SqlCommand
        Dim frmIzvPreglMater As IzvPreglMater
        Dim Naslov As String
        Dim Podnaslov As String
        Dim Caption As String
        Dim Cmd As String

        Dim VoSelekt2 As String = ""

        ' VlIzl is "V" unless VI is VlezIzlez.Izlez, which gives "I". It is sent as @VlIzl.
        Dim VlIzl As String = "V"

        Caption = "crPotrReproMat"
        Cmd = "sp_TrosociVoProizvodstvo"
        Naslov = "PREGLED NA POTRO[OK NA REPROMATERIJALI"
        Podnaslov = ""
        VoSelekt2 = ""

        Dim Greska As Greski

        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        If VI = VlezIzlez.Izlez Then
            VlIzl = "I"
        End If

        If OrgEd <> "" Then
            Dim clsBazaOrgEd As New BazaOrgEd
            If clsBazaOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Podnaslov = OrgEd & " " & clsBazaOrgEd.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        ' The start date is parsed here whenever it is given. The end date is parsed only when it
        ' is not empty.
        If DatDokOd <> "" Then
            ' The header shows dates as dd/MM/yyyy, whatever format they were entered in. If the
            ' end date is empty, the line ends with "do " and nothing after it.
            Podnaslov = Podnaslov & "od " _
            & Convert.ToString(Format(Convert.ToDateTime(DatDokOd), "dd/MM/yyyy")) & " do "
            If DatDokDo <> "" Then
                Podnaslov = Podnaslov & Convert.ToString(Format(Convert.ToDateTime(DatDokDo), "dd/MM/yyyy"))
            End If
            Podnaslov = Podnaslov & Chr(13) & Chr(10)
        End If

        ' The document type name opens VoSelekt2, so it comes before the number range text.
        If TipDok <> "" Then
            Dim clsBazaTipDok As New BazaTipDok
            If clsBazaTipDok.Podigni(TipDok, PodigniOpcii.Postoecki, Greska) Then
                VoSelekt2 = TipDok & " " & clsBazaTipDok.ImeDok & Chr(13) & Chr(10)
            End If
        End If


        ' Only a start number adds the range text here. A lone BrDokDo still filters the query
        ' through @Broj_Dok_Do but does not appear in the header.
        If BrDokOd <> "" Then
            VoSelekt2 = VoSelekt2 & "br. dokument od " & BrDokOd & " do" & BrDokDo
        End If

        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Cmd

            ' Codes here go through Convert.ToInt32, which throws a FormatException on non-numeric
            ' text and an OverflowException beyond the Int32 range. Every numeric filter must
            ' therefore be a plain whole number.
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

            If VlIzl = "" Then
                .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
            End If
        End With

        ' No layout call comes between PostTekRep and Startuvaj here; the form relies on its own
        ' defaults for this report.
        frmIzvPreglMater = New IzvPreglMater(Caption, Cmd, Naslov, Podnaslov, VoSelekt2)
        frmIzvPreglMater.Text = Naslov
        frmIzvPreglMater.OutPutNa = EkranPrinter
        frmIzvPreglMater.PostTekRep(Komanda)

        frmIzvPreglMater.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzvPreglMater.Show()
        End If

    End Sub



    'nivo 02
    Public Shared Sub PregPvoPoRabNal(ByVal EkranPrinter As String, ByVal TipDokPvo As String, _
        ByVal TipDokPvo2 As String, ByVal TipDokTros As String, _
        ByVal OrgEdPvo As String, ByVal OrgEdTros As String, _
    ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, _
    ByVal DatDokDo As String, ByVal StandIzv As DaNe)

        Dim Komanda As New SqlCommand
        Dim frmIzvPreglMater As IzvPreglMater
        Dim Naslov As String
        Dim Podnaslov As String
        Dim Caption As String
        Dim Cmd As String

        Dim VoSelekt2 As String = ""

        ' VertHoriz is always "L" and goes to the form as Orientacija. PrikOpis starts as "N" and
        ' becomes "D" when StandIzv is Ne.
        Dim VertHoriz As String = "L"
        Dim PrikOpis As String = "N"

        Caption = "crPvoPoRabNal"
        Cmd = "sp_ProizvodstvoPoRabNal"
        Naslov = "PROIZVODSTVO PO RABOTEN NALOG"
        Podnaslov = ""
        VoSelekt2 = ""

        Dim Greska As Greski

        If OrgEdPvo = "" OrElse OrgEdTros = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        If StandIzv = DaNe.Ne Then
            PrikOpis = "D"
        End If

        ' Both unit codes are known to be non-empty here, so both lookups run unguarded. Each
        ' labelled subtitle line appears only when its lookup succeeds.
        Dim clsBazaOrgEd As New BazaOrgEd
        If clsBazaOrgEd.Podigni(OrgEdPvo, PodigniOpcii.Postoecki, Greska) Then
            Podnaslov = "Org.ed. pvo. " & OrgEdPvo & " " & clsBazaOrgEd.ImeOE & Chr(13) & Chr(10)
        End If

        Dim clsBazaOrgEd2 As New BazaOrgEd
        If clsBazaOrgEd2.Podigni(OrgEdTros, PodigniOpcii.Postoecki, Greska) Then
            Podnaslov = Podnaslov & "Org.ed. tros. " & OrgEdTros & " " & clsBazaOrgEd2.ImeOE & Chr(13) & Chr(10)
        End If


        If DatDokOd <> "" Then
            Podnaslov = Podnaslov & "od " _
            & Convert.ToString(Format(Convert.ToDateTime(DatDokOd), "dd/MM/yyyy")) & " do "
            If DatDokDo <> "" Then
                Podnaslov = Podnaslov & Convert.ToString(Format(Convert.ToDateTime(DatDokDo), "dd/MM/yyyy"))
            End If
            Podnaslov = Podnaslov & Chr(13) & Chr(10)
        End If

        ' The three document types are looked up one at a time, and each adds its own labelled
        ' line to VoSelekt2 in this fixed order.
        If TipDokPvo <> "" Then
            Dim clsBazaTipDok As New BazaTipDok
            If clsBazaTipDok.Podigni(TipDokPvo, PodigniOpcii.Postoecki, Greska) Then
                VoSelekt2 = "Tip dok. pvo. " & TipDokPvo & " " & clsBazaTipDok.ImeDok & Chr(13) & Chr(10)
            End If
        End If

        If TipDokPvo2 <> "" Then
            Dim clsBazaTipDok2 As New BazaTipDok
            If clsBazaTipDok2.Podigni(TipDokPvo2, PodigniOpcii.Postoecki, Greska) Then
                VoSelekt2 = VoSelekt2 & "Tip dok. pvo. 2 " & TipDokPvo2 & " " & clsBazaTipDok2.ImeDok & Chr(13) & Chr(10)
            End If
        End If

        If TipDokTros <> "" Then
            Dim clsBazaTipDok3 As New BazaTipDok
            If clsBazaTipDok3.Podigni(TipDokTros, PodigniOpcii.Postoecki, Greska) Then
                VoSelekt2 = VoSelekt2 & "Tip dok. tros. " & TipDokTros & " " & clsBazaTipDok3.ImeDok & Chr(13) & Chr(10)
            End If
        End If

        If BrDokOd <> "" Then
            VoSelekt2 = VoSelekt2 & "br. dokument od " & BrDokOd & " do" & BrDokDo
        End If

        ' The second type is merged only after the lookups above, because each lookup needs a
        ' single code. For example, "3" and "7" become "3,7", which is not a valid Int32, so
        ' @Sifra_Dok_Prenos is sent as a string while @Sifra_Dok_Trosok is converted.
        If TipDokPvo2 <> "" Then
            TipDokPvo = TipDokPvo & "," & TipDokPvo2
        End If

        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Cmd

            ' The same "D"/"N" flag goes to the procedure as @PrikOpisi and to the form through
            ' PrikOpis before Startuvaj.
            .Parameters.Add(New SqlParameter("@PrikOpisi", PrikOpis))

            If TipDokPvo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Prenos", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Prenos", TipDokPvo))
            End If

            If OrgEdPvo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_Proizv", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE_Proizv", Convert.ToInt32(OrgEdPvo)))
            End If

            If TipDokTros = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Trosok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Trosok", Convert.ToInt32(TipDokTros)))
            End If

            If OrgEdTros = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_Repro", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE_Repro", Convert.ToInt32(OrgEdTros)))
            End If

            ' The document number bounds are sent as @Broj_RabN_Od and @Broj_RabN_Do, with an
            ' empty bound becoming DBNull as elsewhere.
            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_RabN_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_RabN_Od", Convert.ToInt32(BrDokOd)))
            End If

            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_RabN_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_RabN_Do", Convert.ToInt32(BrDokDo)))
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

        End With

        ' Orientacija, the command and the description flag are all set before Startuvaj runs.
        frmIzvPreglMater = New IzvPreglMater(Caption, Cmd, Naslov, Podnaslov, VoSelekt2)
        frmIzvPreglMater.Text = Naslov
        frmIzvPreglMater.OutPutNa = EkranPrinter
        frmIzvPreglMater.Orientacija = VertHoriz
        frmIzvPreglMater.PostTekRep(Komanda)
        frmIzvPreglMater.PrikOpis(PrikOpis)


        frmIzvPreglMater.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzvPreglMater.Show()
        End If

    End Sub

End Class
