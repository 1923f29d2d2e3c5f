' Two shared report launchers on IzvKomerc follow the same path. Each fills a SqlCommand for a
' stored procedure on the shared connection cn, builds an IzvPreglKomerc form and hands it the
' command with PostTekRep. It then calls Startuvaj, and shows the form only for output "E" or "G".
' IsporPoNar sends a few filters. ProdImpZalNedMes first calls DajKoment and PolniKoment to fill
' the shared sInfo array with header texts, then adds names looked up for extra codes before it
' sends about forty parameters. In both methods the command and the form properties must be set
' before Startuvaj.
Imports System.Data.SqlClient


Partial Public Class IzvKomerc


    ''' <summary>
    ''' Sends Nar, DatOd, DatDo and GrOrg only when they are non-empty, and leaves them out of the
    ''' command otherwise. Pat, GrPat and Lok are always sent, as DBNull when empty. This keeps the
    ''' parameter set different depending on which filters the caller filled.
    ''' </summary>
    Public Shared Sub IsporPoNar(ByVal EkranPrinter As String, ByVal Nar As String, ByVal DatOd As String, ByVal DatDo As String, ByVal GrOrg As String, ByVal GrPat As String, ByVal Pat As String, ByVal Lok As String)
        ' OVOJ DOJDE POKRAEN KOD A DEKE VIKA SAMO IPORA^AVA
        Dim Acmd As New SqlCommand
        Dim frmReportaGrad As IzvPreglKomerc
        Dim ImeTabelaza_Report$ = "crProdPoGrad"
        Dim ImeSP$ = "sp_DajNarackiZaIsporaka"
        Dim strNaslov$ = "PREGLED NA ISPORA^ANO PO NARA^KI"
        Dim strArguList$ = ""
        Dim strSelFormula$ = ""
        Dim Orientacija$ = "L"
        Dim strPoTekst$ = ""
        Dim strPodTekst$ = ""

        ' Built unconditionally, so with both dates empty the text still reads "Od: Do:". It
        ' reaches the form as the fourth constructor argument.
        strArguList = "Od:" & DatOd & " Do:" & DatDo

        With Acmd
            .Connection = cn
            .CommandTimeout = 500

            ' The value 4 is CommandType.StoredProcedure in System.Data, the same setting
            ' ProdImpZalNedMes writes with the enum name.
            .CommandType = 4
            .Parameters.Clear()
            .CommandText = ImeSP
            ' Dodavam parametri
            'STORED PROCEDURE PARAMETRI-------------------------------------------
            If Nar <> "" Then
                ' An empty filter is omitted rather than sent as DBNull, so the call depends on
                ' how the procedure treats a parameter it does not receive.
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Nar))
            End If
            If DatOd <> "" Then
                ' Each non-empty date is sent twice: once as a bound of the preceding range here,
                ' and again as an order-date bound below, with the same converted value.
                .Parameters.Add(New SqlParameter("@Datum_Od_Preth", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do_Preth", Konv.ObjVoDate(DatDo)))
            End If

            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Konv.ObjVoDate(DatDo)))
            End If
            If GrOrg <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg_Zal", GrOrg))
            End If

            If Pat <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Pat))
            Else
                ' Unlike the filters above, these three always appear in the parameter list and
                ' carry DBNull when the caller gave nothing.
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            End If

            If GrPat <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrPat", GrPat))
            Else
                .Parameters.Add(New SqlParameter("@Sif_GrPat", DBNull.Value))
            End If

            If Lok <> "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            End If

            ' Always "D" for this report, whatever the caller passes.
            .Parameters.Add(New SqlParameter("@SamoPregled", "D"))
            '--------------------------------------------------------------------------
        End With

        ' strSelFormula is still empty here, so the form gets no selection formula.
        frmReportaGrad = New IzvPreglKomerc(ImeTabelaza_Report, ImeSP, strNaslov, strArguList, strSelFormula)
        frmReportaGrad.Text = strNaslov
        frmReportaGrad.OutPutNa = EkranPrinter
        frmReportaGrad.Orientacija = Orientacija
        ' The command is only configured in this method; the form receives it before Startuvaj,
        ' and nothing here executes it.
        frmReportaGrad.PostTekRep(Acmd)


        frmReportaGrad.Startuvaj()
        ' Any EkranPrinter value other than "E" or "G" gets only Startuvaj, with no visible form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmReportaGrad.Show()

    End Sub

    ''' <summary>
    ''' Each text filter maps one-to-one onto a procedure parameter, as DBNull when empty. Pod6,
    ''' Pod7, Drugo6, Drugo7 and Kto are not given to DajKoment, so their names are looked up here
    ''' and appended to the header texts. KupOd and KupDo reach DajKoment and are also looked up
    ''' here.
    ''' </summary>
    Public Shared Sub ProdImpZalNedMes(ByVal EkranPrinter As String, _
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
                                       ByVal Prikazi As PrikaziSto, _
                                       ByVal Kateg As String, _
                                       ByVal Pod6 As String, _
                                       ByVal Pod7 As String, _
                                       ByVal Drugo6 As String, _
                                       ByVal Drugo7 As String, _
                                       ByVal Kto As String)

        Dim Acmd As New SqlCommand
        Dim FrmGolem As IzvPreglKomerc
        Dim ImeTabelaza_Report$, ImeSP$, strNaslov$, strArguList$, strSelFormula$, Orientacija$

        Dim grek As Greski

        ImeTabelaza_Report = "crProdImpZalNedMes"
        ImeSP = "sp_ProdZalPoMeseciNedeli"
        strNaslov = "PRODA@BA, UVOZ I ZALIHA PO NEDELI I MESECI"
        ' Orientacija is not used for the form's layout (OrietacijaPred is). It is sent to the
        ' procedure as @Podred, so the procedure always gets "S".
        Orientacija = "S"
        strArguList = ""
        strSelFormula = ""

        Dim strRedici$ = " "
        Dim strKoleni$ = " "
        Dim strFilteri$ = " "

        Dim Opis3 As String = ""
        Dim Opis4 As String = ""
        Dim Opis5 As String = ""
        Dim Opis6 As String = ""
        Dim Opis7 As String = ""
        Dim Opis8 As String = ""
        Dim Opis9 As String = ""

        ' The page orientation actually given to the form.
        Dim OrietacijaPred As String = "L"
        ' Default "T", kept for any PrikaziSto member other than Kolicina, Paketi and Litri. For
        ' example, Paketi becomes "P". The same letter goes to @PrikaziSto and to
        ' FrmGolem.Prikazi, so the query and the layout agree.
        Dim StrPrikazi As String = "T"

        If Prikazi = PrikaziSto.Kolicina Then StrPrikazi = "K"
        If Prikazi = PrikaziSto.Paketi Then StrPrikazi = "P"
        If Prikazi = PrikaziSto.Litri Then StrPrikazi = "L"


        ' Arguments are positional, with "" or " " filling the slots this report does not use.
        ' DajKoment and then PolniKoment(Koment) must run before sInfo is read below, because the
        ' descriptive texts are taken from sInfo right after.
        DajKoment(SifOrgEd, KoiOrgEd, "", _
                 DatOd, DatDo, _
                 ArtOd, ArtDo, _
                 KupOd, KupDo, "", _
                 Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, "", " ", Pat, "", Lokac, KoiGradovi, Regioni, _
                  Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", _
                 TipDokProd, "", "", "", KomercKako, "", "")

        PolniKoment(Koment)

        ' sInfo needs at least ten elements. Index 0 holds the row texts and index 1 the column
        ' texts, both passed to the constructor. Indexes 2 to 8 become Opis3 to Opis9, and index 9
        ' becomes the filter text.
        strRedici = sInfo(0)
        strKoleni = sInfo(1)


        Opis3 = sInfo(2)
        Opis4 = sInfo(3)
        Opis5 = sInfo(4)
        Opis6 = sInfo(5)

        Opis7 = sInfo(6)
        Opis8 = sInfo(7)
        Opis9 = sInfo(8)
        strFilteri = sInfo(9)

        ' A Pod6 lookup replaces Opis9 outright, discarding what sInfo(8) supplied. The Pod7 and
        ' customer lookups after it append instead.
        If Pod6 <> "" Then
            Dim BazaSif As New BazaKDrugo6
            ' Podigni with Postoecki returning False leaves the text unchanged, so an unknown code
            ' adds nothing to the header and does not stop the report.
            If BazaSif.Podigni(Pod6, PodigniOpcii.Postoecki, grek) = True Then _
                    Opis9 = Pod6 & "  " & BazaSif.Ime
        End If


        If Pod7 <> "" Then
            Dim BazaSif As New BazaKDrugo7
            If BazaSif.Podigni(Pod7, PodigniOpcii.Postoecki, grek) = True Then _
                    Opis9 = (Opis9 & vbCrLf & Pod7 & "  " & BazaSif.Ime).Trim
        End If

        If KupOd <> "" Then
            Dim BazaSif As New BazaKomint
            If BazaSif.Podigni(KupOd, PodigniOpcii.Postoecki, grek) = True Then _
                    Opis9 = (Opis9 & vbCrLf & KupOd & "  " & BazaSif.ImeKup).Trim
        End If
        If KupDo <> "" Then
            Dim BazaSif As New BazaKomint
            If BazaSif.Podigni(KupDo, PodigniOpcii.Postoecki, grek) = True Then _
                    Opis9 = (Opis9 & vbCrLf & "do :" & KupDo & "  " & BazaSif.ImeKup).Trim
        End If

        If Drugo6 <> "" Then
            Dim BazaSif As New BazaDrugoX
            ' KoeDrugo is set before Podigni so that one BazaDrugoX class serves both Drugo6 and
            ' Drugo7.
            BazaSif.KoeDrugo = "6"
            If BazaSif.Podigni(Drugo6, PodigniOpcii.Postoecki, grek) = True Then _
                    strFilteri = (strFilteri & vbCrLf & Drugo6 & " " & BazaSif.Ime).Trim
        End If

        If Drugo7 <> "" Then
            Dim BazaSif As New BazaDrugoX
            BazaSif.KoeDrugo = "7"
            If BazaSif.Podigni(Drugo7, PodigniOpcii.Postoecki, grek) = True Then _
                    strFilteri = (strFilteri & vbCrLf & Drugo7 & " " & BazaSif.Ime).Trim
        End If

        If Kto <> "" Then
            Dim BazaSif As New BazaKomint
            If BazaSif.Podigni(Kto, PodigniOpcii.Postoecki, grek) = True Then _
                    strFilteri = (strFilteri & vbCrLf & Kto & "  " & BazaSif.ImeKup).Trim
        End If

        With Acmd
            .Connection = cn
            ' Taken from TekOpc, unlike the fixed 500 seconds in IsporPoNar.
            .CommandTimeout = TekOpc.TimeOutGolem()

            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSP

            ' Dodavam parametri

            .Parameters.Add(New SqlParameter("@PrikaziSto", StrPrikazi))
            'STORED PROCEDURE PARAMETRI-------------------------------------------
            If Kateg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", Kateg))
            End If
            ' Tested numerically, not as text, so a code that converts to 0, such as "0", also
            ' means "no organisational unit filter".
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
            ' Pod1 to Pod5, Pod6, Pod7, Brand and Zbiren go as Int16 via TxtVoInt16. Drugo1 to
            ' Drugo7 and Pat go through ObjVoInt.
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

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException on
                ' text it cannot read. IsporPoNar uses Konv.ObjVoDate instead.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' Sent as given even when empty, so the procedure can receive "" here but never
            ' DBNull.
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

            ' KupOd and KupDo serve both as query bounds and as lookup keys for the Opis9 text
            ' above.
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


            If Orientacija = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                ' Always "S" in this method, since Orientacija is fixed at the top.
                .Parameters.Add(New SqlParameter("@Podred", Orientacija))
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

            ' Zbiren appears only in this parameter and is not described in any header text.
            If Zbiren = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(Zbiren)))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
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
            '-------------------------------------------------------------------
        End With

        ' The row and column texts from sInfo occupy the two constructor slots that IsporPoNar
        ' fills with its argument list and selection formula.
        FrmGolem = New IzvPreglKomerc(ImeTabelaza_Report, ImeSP, strNaslov, strRedici, strKoleni)
        FrmGolem.Text = strNaslov
        FrmGolem.OutPutNa = EkranPrinter
        FrmGolem.Orientacija = OrietacijaPred

        FrmGolem.PostTekRep(Acmd)
        ' All four description setters and Prikazi run before Startuvaj, so the texts and the
        ' display mode are in place when the report starts.
        FrmGolem.Opis3456(Opis3, Opis4, Opis5, Opis6)
        FrmGolem.Opis78910(Opis7, Opis8, Opis9, strFilteri)
        FrmGolem.Prikazi(StrPrikazi)
        FrmGolem.Startuvaj()
        ' As in IsporPoNar, the form is shown only for "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then FrmGolem.Show()

    End Sub

End Class
