' Three shared routines launch article and supplier reports through the IzvPreglDM5 viewer. Each
' one upper-cases a resource title and turns the filter codes it receives into readable
' description text, naming a code only when Podigni finds the record. It then sets up a
' stored-procedure SqlCommand on the shared connection cn, sending each empty filter as
' DBNull.Value. Finally it passes the command to a new IzvPreglDM5 through PostTekRep, calls
' Startuvaj, and shows the window only when the output target is "E" or "G".
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class IzvDM5
    Public Shared Sub LayoutiPoDob(ByVal EkranPrinter As String, ByVal Kto As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim NazivRepDebug As String = "sp_Pregl_LayOut_PoDob"
        ' The same upper-cased title is used twice: as a constructor argument and as the window
        ' Text.
        Dim Naslov As String = resOpisi.GetStrRob("rt-layoutunit-podob").ToUpper
        Dim NazivReportSoDetali As String = "crNemaTakov"
        Dim OpisGrupa As String = ""
        Dim OpisParametri As String = ""
        If Kto <> "" Then
            Dim Km As New BazaKomint
            Dim poraka As Greski
            ' Podigni returns True only for an existing record; poraka is filled by reference but
            ' never read here, so a failed lookup only leaves the description out.
            If Km.Podigni(Kto, PodigniOpcii.Postoecki, poraka) Then
                OpisParametri = OpisParametri & resOpisi.GetStrRob("fa-dob") & Kto & " " & Km.ImeKup
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivRepDebug
            ' Empty input becomes DBNull.Value, so the procedure receives SQL NULL rather than an
            ' empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
        End With

        ' Unlike the other two routines, this one passes the descriptions untrimmed; OpisParametri
        ' here never begins with a line break, and OpisGrupa is always empty.
        Dim ln As IzvPreglDM5 = New IzvPreglDM5(NazivReportSoDetali, NazivRepDebug, Naslov, _
                                                OpisParametri, OpisGrupa)
        ln.Text = Naslov
        ln.OutPutNa = EkranPrinter
        ' Every routine attaches the prepared command with PostTekRep before calling Startuvaj,
        ' and only then decides whether to show the window.
        ln.PostTekRep(cmd)
        ln.Startuvaj()
        ' Any other output code still runs Startuvaj but never opens the window; Or evaluates both
        ' comparisons, which is harmless here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ln.Show()
        End If
    End Sub
    ''' <summary>
    ''' Lists articles filtered by two date ranges, status, group, subgroup, assortment and area;
    ''' dates and status go into OpisParametri, while the code-plus-name lines go into OpisGrupa.
    ''' </summary>
    Public Shared Sub NovolistArt(ByVal EkranPrinter As String, ByVal DatPocOd As String, ByVal DatPocDo As String, ByVal DatKrOd As String, ByVal DatKrDo As String, ByVal Podg As String, ByVal Gr As String, ByVal Asort As String, ByVal Obl As String, ByVal StatusArt As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim NazivRepDebug As String = "sp_Pregl_NoviList_Artikli"
        Dim Naslov As String = resOpisi.GetStrRob("rt-novolist-artikli").ToUpper
        Dim NazivReportSoDetali As String = "crNemaTakov"
        Dim OpisGrupa As String = ""
        Dim OpisParametri As String = ""
        ' The intro-date line is written only when its start bound is given, and the end bound is
        ' converted and shown next to it.
        If DatPocOd <> "" Then
            OpisParametri = resOpisi.GetStrRob("dat-art-vlst") & CType(Konv.ObjVoDate(DatPocOd), String) & resOpisi.GetStrRob("p-do") & CType(Konv.ObjVoDate(DatPocDo), String)
        End If
        ' This line and the status line each begin with vbNewLine. If DatPocOd is empty but
        ' DatKrOd is set, OpisParametri starts with a line break, which the Trim on the
        ' constructor argument removes.
        If DatKrOd <> "" Then OpisParametri = OpisParametri & vbNewLine & resOpisi.GetStrRob("dat-art-izlst") & CType(Konv.ObjVoDate(DatKrOd), String) & resOpisi.GetStrRob("p-do") & CType(Konv.ObjVoDate(DatKrDo), String)
        If StatusArt <> "" Then OpisParametri = OpisParametri & vbNewLine & resOpisi.GetStrRob("status") & StatusArt
        ' The group is assigned without a leading break, while subgroup, assortment and area are
        ' appended after one. With only Podg found, OpisGrupa starts with vbNewLine and relies on
        ' the later Trim.
        If Gr <> "" Then
            Dim Grp As New BazaGrupi
            Dim poraka As Greski
            If Grp.Podigni(Gr, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = Gr & " " & Grp.ImeGrupa
            End If
        End If
        If Podg <> "" Then
            Dim Podgr As New BazaPodgrupi
            Dim poraka As Greski
            If Podgr.Podigni(Podg, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = OpisGrupa & vbNewLine & Podg & " " & Podgr.ImePodGr
            End If
        End If
        If Asort <> "" Then
            Dim Asortiman As New BazaAsortiman
            Dim poraka As Greski
            If Asortiman.Podigni(Asort, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = OpisGrupa & vbNewLine & Asort & " " & Asortiman.Ime_Asort
            End If
        End If
        If Obl <> "" Then
            Dim Oblast As New BazaOblast
            Dim poraka As Greski
            If Oblast.Podigni(Obl, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = OpisGrupa & vbNewLine & Obl & " " & Oblast.Ime_Oblast
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivRepDebug
            ' Dates are converted with Konv.ObjVoDate and cast to Object so both IIf branches are
            ' Object. Because IIf is an ordinary function, the conversion runs even when the input
            ' is empty and its result is then discarded.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Poc_Od", IIf(DatPocOd = "", DBNull.Value, CType(Konv.ObjVoDate(DatPocOd), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Poc_Do", IIf(DatPocDo = "", DBNull.Value, CType(Konv.ObjVoDate(DatPocDo), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Kr_Od", IIf(DatKrOd = "", DBNull.Value, CType(Konv.ObjVoDate(DatKrOd), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Kr_Do", IIf(DatKrDo = "", DBNull.Value, CType(Konv.ObjVoDate(DatKrDo), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", IIf(Asort = "", DBNull.Value, Asort)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oblast", IIf(Obl = "", DBNull.Value, Obl)))
            .Parameters.Add(New SqlClient.SqlParameter("@StatusArt", IIf(StatusArt = "", DBNull.Value, StatusArt)))
        End With

        ' Trim removes only leading and trailing whitespace, so inner line breaks between
        ' description lines remain.
        Dim ln As IzvPreglDM5 = New IzvPreglDM5(NazivReportSoDetali, NazivRepDebug, Naslov, _
                                                OpisParametri.Trim, OpisGrupa.Trim)
        ln.Text = Naslov
        ln.OutPutNa = EkranPrinter
        ln.PostTekRep(cmd)
        ln.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ln.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs the article master report with the widest filter set; wKojIzv picks which stored
    ''' procedure runs, while every version receives the same parameter list.
    ''' </summary>
    Public Shared Sub MaticArtDM5(ByVal EkranPrinter As String, ByVal DatPocOd As String, ByVal DatPocDo As String, ByVal DatKrOd As String, ByVal DatKrDo As String, ByVal Podg As String, ByVal Gr As String, ByVal Asort As String, ByVal Obl As String, ByVal PodObl As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kto As String, ByVal Brand As String, ByVal ZBrand As String, ByVal Layout As String, ByVal Lok As String, ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal ADrugo6 As String, ByVal ADrugo7 As String, ByVal wKojIzv As String, ByVal LayOutUnit As String, ByVal ListaSifArt As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim NazivRepDebug As String = "sp_Matic_Artikli_DM5"
        ' "2" selects Logist, "3" selects Kompl, and "4" to "7" select Ver4 to Ver7. Any other
        ' value, including "" or "1", keeps sp_Matic_Artikli_DM5. The chosen name is also passed
        ' to IzvPreglDM5 as NazivRepDebug.
        If wKojIzv = "2" Then
            NazivRepDebug = "sp_Matic_Artikli_Logist"
        ElseIf wKojIzv = "3" Then
            NazivRepDebug = "sp_Matic_Artikli_Kompl"
        ElseIf wKojIzv = "4" Then
            NazivRepDebug = "sp_Matic_Artikli_Ver4"
        ElseIf wKojIzv = "5" Then
            NazivRepDebug = "sp_Matic_Artikli_Ver5"
        ElseIf wKojIzv = "6" Then
            NazivRepDebug = "sp_Matic_Artikli_Ver6"
        ElseIf wKojIzv = "7" Then
            NazivRepDebug = "sp_Matic_Artikli_Ver7"
        End If

        ' The title is the same for every wKojIzv choice; only the procedure differs.
        Dim Naslov As String = resOpisi.GetStrRob("rt-matic-art-dm5").ToUpper
        Dim NazivReportSoDetali As String = "crNemaTakov"
        Dim OpisGrupa As String = ""
        Dim OpisParametri As String = ""
        If DatPocOd <> "" Then
            OpisParametri = resOpisi.GetStrRob("dat-art-vlst") & CType(Konv.ObjVoDate(DatPocOd), String) & resOpisi.GetStrRob("p-do") & CType(Konv.ObjVoDate(DatPocDo), String)
        End If
        If DatKrOd <> "" Then OpisParametri = OpisParametri & vbNewLine & resOpisi.GetStrRob("dat-art-izlst") & CType(Konv.ObjVoDate(DatKrOd), String) & resOpisi.GetStrRob("p-do") & CType(Konv.ObjVoDate(DatKrDo), String)
        ' Here group, subgroup and assortment go into OpisParametri after the dates, unlike
        ' NovolistArt, where they go into OpisGrupa.
        If Gr <> "" Then
            Dim Grp As New BazaGrupi
            Dim poraka As Greski
            If Grp.Podigni(Gr, PodigniOpcii.Postoecki, poraka) Then
                OpisParametri = OpisParametri & vbNewLine & Gr & " " & Grp.ImeGrupa
            End If
        End If
        If Podg <> "" Then
            Dim Podgr As New BazaPodgrupi
            Dim poraka As Greski
            If Podgr.Podigni(Podg, PodigniOpcii.Postoecki, poraka) Then
                OpisParametri = OpisParametri & vbNewLine & Podg & " " & Podgr.ImePodGr
            End If
        End If
        If Asort <> "" Then
            Dim Asortiman As New BazaAsortiman
            Dim poraka As Greski
            If Asortiman.Podigni(Asort, PodigniOpcii.Postoecki, poraka) Then
                OpisParametri = OpisParametri & vbNewLine & Asort & " " & Asortiman.Ime_Asort
            End If
        End If
        If Obl <> "" Then
            Dim Oblast As New BazaOblast
            Dim poraka As Greski
            If Oblast.Podigni(Obl, PodigniOpcii.Postoecki, poraka) Then
                ' Area is the first entry of OpisGrupa, so it is assigned rather than appended;
                ' subarea and the later entries follow on new lines.
                OpisGrupa = Obl & " " & Oblast.Ime_Oblast
            End If
        End If
        If PodObl <> "" Then
            Dim Podoblast As New BazaPodOblast
            Dim poraka As Greski
            If Podoblast.Podigni(PodObl, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = OpisGrupa & vbNewLine & PodObl & " " & Podoblast.Ime_PodOblast
            End If
        End If
        ' vOZnArt joins the article range into one line. If ArtOd "100" and ArtDo "200" are both
        ' found, it becomes "100 name " followed by the p-do label and "200 name". If only ArtDo
        ' is found, the line begins with a space.
        Dim vOZnArt As String = ""
        If ArtOd <> "" Then
            Dim ArtO As New BazaArtikl
            Dim poraka As Greski
            If ArtO.Podigni(ArtOd, PodigniOpcii.Postoecki, poraka) Then
                vOZnArt = ArtOd & " " & ArtO.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim ArtD As New BazaArtikl
            Dim poraka As Greski
            If ArtD.Podigni(ArtDo, PodigniOpcii.Postoecki, poraka) Then
                vOZnArt = vOZnArt & " " & resOpisi.GetStrRob("p-do") & ArtDo & " " & ArtD.ImeArt
            End If
        End If
        If vOZnArt <> "" Then OpisGrupa = OpisGrupa & vbNewLine & vOZnArt
        If Kto <> "" Then
            Dim Km As New BazaKomint
            Dim poraka As Greski
            If Km.Podigni(Kto, PodigniOpcii.Postoecki, poraka) Then
                ' The supplier is appended on its own line of OpisGrupa.
                OpisGrupa = OpisGrupa & vbNewLine & resOpisi.GetStrRob("fa-dob") & Kto & " " & Km.ImeKup
            End If
        End If
        ' The layout code has its own lookup and description line, separate from the layout unit
        ' that follows.
        If Layout <> "" Then
            Dim Lay As New BazaLayOut
            Dim poraka As Greski
            If Lay.Podigni(Layout, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = OpisGrupa & vbNewLine & Layout & " " & Lay.Ime_Layout
            End If
        End If
        If LayOutUnit <> "" Then
            Dim Lay As New BazaLayOutUnit
            Dim poraka As Greski
            If Lay.Podigni(LayOutUnit, PodigniOpcii.Postoecki, poraka) Then
                OpisGrupa = OpisGrupa & vbNewLine & LayOutUnit & " " & Lay.Ime_LayoutUnit
            End If
        End If
        If ListaSifArt <> "" Then
            ' Only a shortened display form, made by UnvStr.DesnoPopolni with width 65 and a space
            ' character, goes into the header with " ..." appended; the full list still goes to
            ' the procedure as @ListaSifArt.
            OpisGrupa = OpisGrupa & vbNewLine & UnvStr.DesnoPopolni(ListaSifArt, 65, " "c) & " ..."
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivRepDebug
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Poc_Od", IIf(DatPocOd = "", DBNull.Value, CType(Konv.ObjVoDate(DatPocOd), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Poc_Do", IIf(DatPocDo = "", DBNull.Value, CType(Konv.ObjVoDate(DatPocDo), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Kr_Od", IIf(DatKrOd = "", DBNull.Value, CType(Konv.ObjVoDate(DatKrOd), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Kr_Do", IIf(DatKrDo = "", DBNull.Value, CType(Konv.ObjVoDate(DatKrDo), Object))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", IIf(Asort = "", DBNull.Value, Asort)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oblast", IIf(Obl = "", DBNull.Value, Obl)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PodOblast", IIf(PodObl = "", DBNull.Value, PodObl)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
            ' Brand, ZBrand, Drugo1 to Drugo7 and LayOutUnit are sent as integers through
            ' Konv.ObjVoInt, while the other codes stay strings. As with the dates, the conversion
            ' is evaluated even for empty input. Brand, ZBrand, Lok and the Drugo values filter
            ' the data but never appear in the header.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Zbiren", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Layout", IIf(Layout = "", DBNull.Value, Layout)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))
            ' LayOutUnit is looked up above as a string code, but it is sent here as an integer.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_LayoutUnit", IIf(LayOutUnit = "", DBNull.Value, Konv.ObjVoInt(LayOutUnit))))
            ' Unlike every other filter, an empty ListaSifArt is not sent as DBNull; the parameter
            ' is left out of the command entirely.
            If ListaSifArt <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ListaSifArt", ListaSifArt))
            End If
        End With

        ' Both descriptions are trimmed, so a leading vbNewLine left by a missing first entry is
        ' removed.
        Dim ln As IzvPreglDM5 = New IzvPreglDM5(NazivReportSoDetali, NazivRepDebug, Naslov, _
                                                OpisParametri.Trim, OpisGrupa.Trim)
        ln.Text = Naslov
        ln.OutPutNa = EkranPrinter
        ln.PostTekRep(cmd)
        ln.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ln.Show()
        End If
    End Sub

End Class
