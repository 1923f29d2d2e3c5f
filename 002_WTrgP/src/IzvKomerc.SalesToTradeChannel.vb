' Builds the sales-to-trade-channel report. The caller's filter arguments become parameters of the
' stored procedure sp_ProdPoMesArtHier, its result is loaded into a DataSet, and an ExcelGenerator
' turns that data into a workbook. Before the query runs, heading texts are gathered through
' DajKoment, PolniKoment and the shared sInfo array, then extended with names looked up for the
' Pod6, Pod7, Drugo6 and Drugo7 codes. The display choice Prikazi drives both the @PrikaziSto
' parameter and the unit suffix given to the sheet builder, so the two stay in step. The query
' runs on the shared connection cn.
Imports System.Data.SqlClient
Imports WTrgP.ProcedFinans
Partial Public Class IzvKomerc
#Region ":: F O R M I T E   ::"

    ' pokrenuvanje i proveki
    Public Overloads Shared Sub SalesToTradeChannel( _
    ByVal EkranPrinter As String, _
    ByVal SifOrgEd As String, _
    ByVal KoiOrgEd As String, _
    ByVal DatOd As String, _
    ByVal DatDo As String, _
    ByVal ArtOd As String, _
    ByVal ArtDo As String, _
    ByVal KupOd As String, _
    ByVal KupDo As String, _
    ByVal Grupa As String, _
    ByVal Podgr As String, _
    ByVal Lokac As String, _
    ByVal TipKup As String, _
    ByVal Brand As String, _
    ByVal Zbiren As String, _
    ByVal Pod1 As String, _
    ByVal Pod2 As String, _
    ByVal KoiGradovi As String, _
    ByVal Pat As String, _
    ByVal TipDokProd As String, _
    ByVal Pod3 As String, _
    ByVal Pod4 As String, _
    ByVal Pod5 As String, _
    ByVal Regioni As String, _
    ByVal Drugo1 As String, _
    ByVal Drugo2 As String, _
    ByVal Drugo3 As String, _
    ByVal Drugo4 As String, _
    ByVal Drugo5 As String, _
    ByVal KomercKako As String, _
    ByVal Nivo As String, _
    ByVal Podred As PodreduvanjeKomerc, _
    ByVal Prikazi As PrikaziSto, _
    ByVal AltIme As DaNe, _
    ByVal ZalihaOdOE As String, _
    ByVal Kateg As String, _
    ByVal OENadzor As String, _
    ByVal RabDen As Integer, _
    ByVal PomRabDen As Integer, _
    ByVal Pod6 As String, _
    ByVal Pod7 As String, _
    ByVal Drugo6 As String, _
    ByVal Drugo7 As String, _
    ByVal Kto As String)

        ' procedurata komercijalna analiza 

        Dim cmd As New SqlCommand
        Dim ArrayReportData As ArrayList
        Dim ds As DataSet
        Dim ImeRepKHier As String
        Dim da As SqlDataAdapter

        Dim WhereF As String
        Dim Order As String
        Dim WhereC As String
        Dim ProcedAzur As String
        Dim ProcedReporting As String
        Dim ImeRep As String
        Dim ImeProc As String
        Dim Ekk As String
        Dim exCel As WTrgP.OfficeExcel.ExcelGenerator
        Dim PoKomerc As String
        Dim ImeReportTotKHier As String
        Dim Nasl11 As String
        Dim Statuta1 As String
        ProcedReporting = "crProdPoMesArtHier"
        ProcedAzur = "sp_ProdPoMesArtHier"
        PoKomerc = "SalesToTrade"
        ' The sort code starts as S and becomes A only for PodreduvanjeKomerc.PoIme. This is the
        ' value the procedure receives as @Podred.
        Order = "S"
        WhereF = ""
        WhereC = ""

        Dim Nabl1 As String = ""
        Dim Nabl2 As String = ""
        Dim Nabl3 As String = ""
        Dim Nabl4 As String = ""
        Dim Nabl5 As String = ""
        Dim Nabl6 As String = ""
        Dim Nabl7 As String = ""
        Dim Komentar As String = ""
        Dim Lang As String = "L"
        Dim PoPodTip As String = "D"
        Dim sRabb As String = "A"
        Dim tString As String
        Dim Proc As String

        Dim ImaLiTiStariUlogi As String = "N"
        Dim ImaLiTiStarinv As String = "N"
        Dim PrikaziS As String = "T"
        Dim PrikaziSAzur As String = "N"

        If Podred = PodreduvanjeKomerc.PoIme Then Order = "A"
        If AltIme = DaNe.Da Then PrikaziSAzur = "A"


        ' Maps the display choice to a one-letter code that is sent as @PrikaziSto. Any value
        ' outside these four keeps the default T, which later yields the Kg suffix. Example:
        ' Prikazi = PrikaziSto.Paketi gives P here and Cart further down.
        If Prikazi = PrikaziSto.Kolicina Then
            PrikaziS = "K"
        ElseIf Prikazi = PrikaziSto.Paketi Then
            PrikaziS = "P"
        ElseIf Prikazi = PrikaziSto.Vrednost Then
            PrikaziS = "V"
        ElseIf Prikazi = PrikaziSto.Litri Then
            PrikaziS = "L"
        End If

        ' The filters go to DajKoment by position, and the empty strings fill slots this report
        ' has no value for. Any new argument must land in the matching position.
        DajKoment( _
        SifOrgEd, _
        KoiOrgEd, _
        "", _
        DatOd, _
        DatDo, _
        ArtOd, _
        ArtDo, _
        KupOd, _
        KupDo, _
        "", _
        Grupa, _
        Podgr, _
        TipKup, _
        Brand, _
        Pod1, _
        Pod2, _
        Pod3, _
        Pod4, _
        Pod5, _
        "", _
        "", _
        Pat, _
        Lokac, _
        KoiGradovi, _
        Regioni, _
        Drugo1, _
        Drugo2, _
        Drugo3, _
        Drugo4, _
        Drugo5, _
        "", _
        TipDokProd, _
        "", _
        "", _
        "", _
        "", _
        "", _
        "", _
        "")

        PolniKoment(Koment)

        ' The header strings are read from sInfo only after DajKoment and PolniKoment have run.
        ' sInfo must hold at least ten entries at this point, or the indexing throws.
        Nabl1 = sInfo(0)
        Nabl2 = sInfo(1)
        Nabl3 = sInfo(2)
        Nabl4 = sInfo(3)
        Nabl5 = sInfo(4)
        Nabl6 = sInfo(5)
        Nabl7 = sInfo(6)
        Statuta1 = sInfo(7)
        Nasl11 = sInfo(8)
        Komentar = sInfo(9)

        ' Each optional code is looked up with Podigni using PodigniOpcii.Postoecki. The code and
        ' its name are added only when the lookup returns True, so an unknown code leaves the text
        ' unchanged. Pod6 replaces Nasl11 outright, while Pod7 is appended to it.
        If Not Pod6 = "" Then
            Dim oP6 As New BazaKDrugo6
            Dim g As Greski
            If oP6.Podigni(Pod6, PodigniOpcii.Postoecki, g) Then Nasl11 = Pod6 & "  " & oP6.Ime
        End If
        If Not Pod7 = "" Then
            Dim oP7 As New BazaKDrugo7
            Dim g As Greski
            ' Trim applies to the whole parenthesised text, so its leading line break is removed
            ' as well. Example: Nasl11 "12  North" with Pod7 "3" named "East" becomes "12  North3
            ' East".
            If oP7.Podigni(Pod7, PodigniOpcii.Postoecki, g) Then Nasl11 &= (ControlChars.NewLine & Pod7 & "  " & oP7.Ime).Trim
        End If
        If Not Drugo6 = "" Then
            Dim ooD6 As New BazaDrugoX
            Dim g As Greski
            ' Drugo6 and Drugo7 share the BazaDrugoX type and differ only in KoeDrugo ("6" versus
            ' "7"). KoeDrugo is set before Podigni so the lookup uses the intended value.
            ooD6.KoeDrugo = "6"
            If ooD6.Podigni(Drugo6, PodigniOpcii.Postoecki, g) Then Komentar &= (ControlChars.NewLine & Drugo6 & " " & ooD6.Ime).Trim
        End If
        If Not Drugo7 = "" Then
            Dim ooD7 As New BazaDrugoX
            Dim g As Greski
            ooD7.KoeDrugo = "7"
            If ooD7.Podigni(Drugo7, PodigniOpcii.Postoecki, g) Then Komentar &= (ControlChars.NewLine & Drugo7 & " " & ooD7.Ime).Trim
        End If

        ' Because CommandType is StoredProcedure, SqlClient binds the parameters by name. Their
        ' order here does not matter, but each name must match one declared by
        ' sp_ProdPoMesArtHier.
        With cmd
            .[Connection] = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcedAzur
            .Parameters.Add(New SqlParameter("@PrikaziSto", PrikaziS)) 'K->P->V
            If Kateg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", DBNull.Value))  ' stanje stavka 1032 samo posled nivo
            Else
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", Kateg))  ' stanje stavka 1032 samo posled nivo
            End If
            ' An organisational unit code that converts to zero is sent as NULL rather than 0. Any
            ' other value is passed through Konv.TxtVoInt16.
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
            If ZalihaOdOE = "" Then
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", ZalihaOdOE))
            End If
            If OENadzor = "" Then
                .Parameters.Add(New SqlParameter("@ZalOdOENadzor", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalOdOENadzor", OENadzor))
            End If
            ' The remaining filters follow one pattern: an empty string becomes DBNull.Value, so
            ' the procedure receives NULL. A non-empty value is converted with TxtVoInt16 for the
            ' Pod and brand codes and with ObjVoInt for the Drugo codes and Pat. All other filters
            ' are passed as the raw string.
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
            ' Dates are parsed with Convert.ToDateTime, which uses the current culture and throws
            ' FormatException on text it cannot parse. The caller must therefore pass either a
            ' valid date or an empty string.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))  'ok59.9
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))  'ok59.9
            End If
            ' KomercKako has no empty check, so an empty string is sent as is rather than as NULL.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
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
            If Order = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", Order))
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
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If Zbiren = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(Zbiren)))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                'kako pat da ima koi_Pat - dolzina 1
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
                'kako pat da ima koi_Pat - dolzina 1
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If
            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If
            ' @PoVidProdObj is always D for this report, whatever the caller passes.
            .Parameters.Add(New SqlParameter("@PoVidProdObj", "D"))
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If
            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If
        End With

        ' SqlDataAdapter.Fill opens cn if it is closed and closes it again afterwards. The result
        ' table in ds is named after the procedure, sp_ProdPoMesArtHier, because CommandText is
        ' used as the table name.
        ds = New DataSet
        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds, cmd.CommandText)

        ' The name passed to the sheet builder depends on AltIme: Alt_ImeKHier when it is Da,
        ' otherwise Ime_KHier.
        If AltIme = DaNe.Da Then
            ImeRepKHier = "Alt_ImeKHier"
        Else
            ImeRepKHier = "Ime_KHier"
        End If
        Dim suff As String
        ' The unit suffix follows PrikaziS: K gives Pcs, P gives Cart, V gives Den and L gives L.
        ' The default T falls through to Kg.
        If PrikaziS = "K" Then
            suff = "Pcs"
        ElseIf PrikaziS = "P" Then
            suff = "Cart"
        ElseIf PrikaziS = "V" Then
            suff = "Den"
        ElseIf PrikaziS = "L" Then
            suff = "L"
        Else
            suff = "Kg"
        End If

        exCel = New WTrgP.OfficeExcel.ExcelGenerator
        ' The same ArrayReportData instance is passed to SmestiVoTabelaSTT and then to
        ' CreateExceSTT. Because arguments are evaluated before the outer call, SmestiVoTabelaSTT
        ' always runs before the workbook is created. DatOd and DatDo go through Konv.ObjVoDate,
        ' while RabDen and PomRabDen are passed as text.
        ArrayReportData = New ArrayList
        ' smesti gi vo arraylist potoa kreiraj Excel
        exCel.CreateExceSTT(exCel.SmestiVoTabelaSTT(ds, Konv.ObjVoDate(DatDo), suff, ImeRepKHier, ArrayReportData), AltIme, Konv.ObjVoDate(DatOd), Konv.ObjVoDate(DatDo), RabDen.ToString, PomRabDen.ToString, ArrayReportData, "C7")

    End Sub


#End Region
End Class
