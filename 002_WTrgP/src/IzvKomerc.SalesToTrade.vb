' Builds and launches a sales report. By default it is the sales-to-trade report (crSalesToTrade
' via sp_ProdPoPatnik); when KojIzv is "TCR" it is the top customers report (crTopCustRep via
' sp_ProdPo_Komint) in landscape. The shared SalesToTrade sub turns found filter codes into a
' readable Filteri text and binds every filter as a stored-procedure parameter, with an empty
' string becoming DBNull. It fills a description array through IzvPreglOpisi.PopolniOpisi, hands
' the command and texts to an IzvPreglKomerc form, then starts that form.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means the filter is not applied. Danok
    ''' and Prik are mapped to the one-letter flags SoDanok ("D"/"N") and Podr ("G"/"P") before use.
    ''' </summary>
    Public Shared Sub SalesToTrade _
        (ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, _
         ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
         ByVal Brand As String, ByVal Kup As String, _
         ByVal Grupa As String, ByVal Podgr As String, _
         ByVal Lok As String, _
         ByVal KoiGradovi As String, ByVal KoiRegioni As String, _
         ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
         ByVal Drugo4 As String, ByVal Drugo5 As String, _
         ByVal TipKup As String, _
         ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, _
         ByVal KDrugo4 As String, ByVal KDrugo5 As String, _
         ByVal KojIzv As String, ByVal Pat As String, ByVal KomercKako As String, _
         ByVal TipDokProd As String, ByVal Danok As DaNe, ByVal SifTip As String, _
         ByVal Prik As Podreduvanje, ByVal Drugo6 As String, ByVal Drugo7 As String, _
         ByVal KDrugo6 As String, ByVal KDrugo7 As String)

        Dim Kmd As New SqlClient.SqlCommand
        Dim frm As IzvPreglKomerc
        Dim frmOpisi As IzvPreglOpisi
        Dim strSqlI As String, Potsmetka As String
        Dim FlaOpisi() As String
        Dim grGreska As Greski
        Dim strSqlProc As String
        ' These four values are the sales-to-trade defaults; the TCR branch below replaces all of
        ' them together.
        Dim strNazRep As String = "crSalesToTrade"
        strSqlProc = "sp_ProdPoPatnik"
        Potsmetka = "SALES TO TRADE"
        Dim Orient As String = "P"
        Dim Kolicini As String = ""
        Dim Filteri As String = ""
        Dim SoDanok As String = "D"
        Dim Podr As String = "G"
        ' SoDanok is "D" for any Danok value other than DaNe.Ne. It goes both to @SoDanok and to
        ' the description list.
        If Danok = DaNe.Ne Then SoDanok = "N"

        ' Podr only has an effect in the TCR case, where it is passed to frm.Prikazi.
        If Prik = Podreduvanje.PoPodgr Then Podr = "P"

        ' The supplier line is added only when Podigni finds the code with PodigniOpcii.Postoecki.
        ' An unknown code adds no text but is still sent as @Kto. For example, Kup "123" with
        ' ImeKup "X" gives "Dobavuva~: 123 X".
        If Kup <> "" Then
            Dim BazaKup As New BazaKomint
            If BazaKup.Podigni(Kup, PodigniOpcii.Postoecki, grGreska) Then
                Filteri = "Dobavuva~: " & Kup & " " & BazaKup.ImeKup
            End If
        End If
        If KojIzv = "TCR" Then
            strNazRep = "crTopCustRep"
            strSqlProc = "sp_ProdPo_Komint"
            Potsmetka = "TOP CUSTOMERS REPORT"
            Orient = "L"
        End If

        ' Each code found here appends a line break followed by the code and name. If the supplier
        ' line was not added, Filteri therefore starts with vbNewLine. Groups 1 to 5 add nothing
        ' to Filteri; they reach the report only through the parameters and PopolniOpisi.
        If KDrugo6 <> "" Then
            Dim BazaKodDrugo6 As New BazaKDrugo6
            If BazaKodDrugo6.Podigni(KDrugo6, PodigniOpcii.Postoecki, grGreska) Then
                Filteri = Filteri & vbNewLine & KDrugo6 & "  " & BazaKodDrugo6.Ime
            End If
        End If
        If KDrugo7 <> "" Then
            Dim BazaKodDrugo7 As New BazaKDrugo7
            If BazaKodDrugo7.Podigni(KDrugo7, PodigniOpcii.Postoecki, grGreska) Then
                Filteri = Filteri & vbNewLine & KDrugo7 & "  " & BazaKodDrugo7.Ime
            End If
        End If
        ' Both Drugo6 and Drugo7 use the same BazaDrugoX type, told apart by KoeDrugo, which is
        ' set before Podigni is called.
        If Drugo6 <> "" Then
            Dim BazaDrugo As New BazaDrugoX
            BazaDrugo.KoeDrugo = "6"
            If BazaDrugo.Podigni(Drugo6, PodigniOpcii.Postoecki, grGreska) Then
                Filteri = Filteri & vbNewLine & Drugo6 & " " & BazaDrugo.Ime
            End If
        End If
        If Drugo7 <> "" Then
            Dim BazaDrugo As New BazaDrugoX
            BazaDrugo.KoeDrugo = "7"
            If BazaDrugo.Podigni(Drugo7, PodigniOpcii.Postoecki, grGreska) Then
                Filteri = Filteri & vbNewLine & Drugo7 & " " & BazaDrugo.Ime
            End If
        End If

        ' Both procedures receive the same parameter set, so choosing TCR changes only
        ' CommandText. The names must match the procedure's parameters. The command uses the
        ' shared connection cn and the TekOpc.TimeOutGolem timeout.
        With Kmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = strSqlProc

            ' IIf evaluates both of its branches, so Konv.ObjVoInt runs even when the string is
            ' empty; its result is simply not chosen then. Codes sent through Konv.ObjVoInt are
            ' sent as numbers, while GOrgEd, the article range, group, subgroup and location are
            ' sent as text.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))

            .Parameters.Add(New SqlParameter("@Pod1", IIf(KDrugo1 = "", DBNull.Value, Konv.ObjVoInt(KDrugo1))))
            .Parameters.Add(New SqlParameter("@Pod2", IIf(KDrugo2 = "", DBNull.Value, Konv.ObjVoInt(KDrugo2))))
            .Parameters.Add(New SqlParameter("@Pod3", IIf(KDrugo3 = "", DBNull.Value, Konv.ObjVoInt(KDrugo3))))
            .Parameters.Add(New SqlParameter("@Pod4", IIf(KDrugo4 = "", DBNull.Value, Konv.ObjVoInt(KDrugo4))))
            .Parameters.Add(New SqlParameter("@Pod5", IIf(KDrugo5 = "", DBNull.Value, Konv.ObjVoInt(KDrugo5))))
            .Parameters.Add(New SqlParameter("@Pod6", IIf(KDrugo6 = "", DBNull.Value, Konv.ObjVoInt(KDrugo6))))
            .Parameters.Add(New SqlParameter("@Pod7", IIf(KDrugo7 = "", DBNull.Value, Konv.ObjVoInt(KDrugo7))))

            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlParameter("@ADrugo6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlParameter("@ADrugo7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))

            ' The city and region lists are passed through as single strings, unchanged.
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(KoiGradovi = "", DBNull.Value, KoiGradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(KoiRegioni = "", DBNull.Value, KoiRegioni)))

            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            ' KomercKako and SoDanok are never converted to DBNull, so the procedure always
            ' receives a value for them.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
        End With
        ' Kolicini is always empty here, and Filteri carries only the lines built above.
        frm = New IzvPreglKomerc(strNazRep, strSqlProc, Potsmetka, Kolicini, Filteri)
        frm.ImaFlaOpisi = True

        frmOpisi = New IzvPreglOpisi
        ' PopolniOpisi takes a long positional list; each slot this report does not use gets "" or
        ' DaNe.Ne. Adding or moving an argument shifts every later slot. FlaOpisi is declared
        ' without a value, so what the form gets depends on what this call leaves in it.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", GOrgEd, DatOd, DatDo, "", "", _
                                   "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, _
                                   "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, _
                                   "", TipKup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, _
                                   DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, _
                                   "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, _
                                   "", Lok, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, _
                                   Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", _
                                   Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, _
                                   "", "", "", "", SoDanok, "", DaNe.Ne, "", FlaOpisi, "", "")

        frm.FlaOpisi = FlaOpisi
        frm.Text = Potsmetka

        ' Output target, orientation and the command are set on the form before Startuvaj runs the
        ' report.
        frm.OutPutNa = EkranPrinter
        frm.Orientacija = Orient
        frm.PostTekRep(Kmd)
        ' Fixed Excel columns are turned on, and the column width is set to 1500 for both reports.
        frm.FixniColVoExcel = True
        frm.FixSirKolExcel = 1500
        ' Only the top customers report applies the group/subgroup layout flag.
        If KojIzv = "TCR" Then
            frm.Prikazi(Podr)
        End If
        frm.Startuvaj()
        ' The form is shown only for output "E" or "G"; for any other value, Startuvaj alone
        ' handles the output.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub

End Class
