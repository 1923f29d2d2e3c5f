' Builds and runs the monthly sales comparison report. It first assembles two subtitle blocks from
' the names of the supplier and of the KPod6, KPod7, APod6 and APod7 codes that are found. It then
' maps the grouping code to a column caption and fills a stored-procedure command with every
' filter, sending an empty string as DBNull. Finally it creates an IzvPreglKomerc, attaches the
' filter descriptions from IzvPreglOpisi.PopolniOpisi, and calls PostTekRep, SporedbaGod and
' Startuvaj in that order before showing the report for screen output.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc


    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means no filter. DatOd and DatDo are
    ''' the exceptions and must hold parseable dates. Dijagram and OrVo are never read.
    ''' </summary>
    Public Shared Sub ProdPoMeseci(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
                                   ByVal DatOd As String, ByVal DatDo As String, _
                                   ByVal ArtOd As String, ByVal ArtDo As String, _
                                   ByVal Kup As String, ByVal Grupa As String, _
                                   ByVal Podgr As String, ByVal Lokac As String, _
                                   ByVal TipDokProd As String, ByVal Brand As String, _
                                   ByVal ZBrand As String, _
                                   ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, _
                                   ByVal APod4 As String, ByVal APod5 As String, _
                                   ByVal APod6 As String, ByVal APod7 As String, ByVal KPod1 As String, _
                                   ByVal KPod2 As String, ByVal KPod3 As String, _
                                   ByVal KPod4 As String, ByVal KPod5 As String, _
                                   ByVal KPod6 As String, ByVal KPod7 As String, _
                                   ByVal Gradovi As String, ByVal Regioni As String, ByVal SifTip As String, _
                                   ByVal Tipkup As String, ByVal SifPat As String, _
                                   ByVal KomercKako As String, ByVal Nivo As String, ByVal KlkGodNazad As Integer, _
                                   ByVal GrpBy As String, ByVal PrikaziPodatok As String, ByVal BrDec As Integer, _
                                   ByVal Dijagram As DaNe, ByVal SifZa As String, ByVal KojIzv As String, _
                                   ByVal Dob As String, ByVal KFKomint As DaNe)

        Dim Sql As String
        Dim cmd As New SqlCommand()
        Dim Izvestaj As IzvPreglKomerc
        Dim OpisIz As IzvPreglOpisi
        Dim Naslov, Potnaslov, Potnaslov1 As String
        Dim FlaOpisi() As String
        Dim BNGreska As Greski
        Dim OrVo, HlItem, HlGr As String
        Dim StoreImeRep As String

        ' The report template name and the procedure name are fixed here, and the procedure name
        ' is reused both as CommandText and as a constructor argument for the report.
        StoreImeRep = "crSporedbaPoGod"
        Sql = "sp_ProdPoMeseci"
        Naslov = "PRODA@BA PO MESECI"
        OrVo = "S"
        Potnaslov = ""
        Potnaslov1 = ""
        ' HlItem becomes the report's Orientacija, and KolColDec is passed unchanged to
        ' SporedbaGod.
        HlItem = "P"
        HlGr = ""
        Dim KolColDec As String
        KolColDec = "N"

        ' The customer flag always goes to the procedure as "D" or "N", never as NULL, unlike most
        ' other filters.
        Dim KFKOd As String = "N"
        If KFKomint = DaNe.Da Then
            KFKOd = "D"
        End If

        ' The supplier name joins the subtitle only when Podigni returns True, so an unknown
        ' supplier code adds no subtitle text yet is still sent as @Kto. For example, supplier
        ' "123" found as "ABC" gives the line "Dobavuva~: 123 ABC".
        If Not Dob = "" Then
            Dim Dobav As New BazaKomint
            If Dobav.Podigni(Dob, PodigniOpcii.Postoecki, BNGreska) = True Then
                Potnaslov &= "Dobavuva~: " & Dob & " " & Dobav.ImeKup
            End If
        End If

        ' Only "K" and "B" add a label line, and any other value adds nothing. Without a supplier
        ' line, Potnaslov starts with a line break, which the Trim at report creation removes.
        If PrikaziPodatok = "K" Then
            Potnaslov &= vbNewLine & "KOMINTENT"
        ElseIf PrikaziPodatok = "B" Then
            Potnaslov &= vbNewLine & "BREND KOL."
        End If

        ' KPod6 assigns Potnaslov1 rather than appending to it, so when it is found it is always
        ' the first subtitle line.
        If Not KPod6 = "" Then
            Dim KDrug6Baza As New BazaKDrugo6()
            If KDrug6Baza.Podigni(KPod6, PodigniOpcii.Postoecki, BNGreska) = True Then
                Potnaslov1 = KPod6 & "  " & KDrug6Baza.Ime
            End If
        End If

        If Not KPod7 = "" Then
            Dim KDrug7Baza As New BazaKDrugo7()
            If KDrug7Baza.Podigni(KPod7, PodigniOpcii.Postoecki, BNGreska) = True Then
                ' The later Trim of Potnaslov1 strips the leading line break when this is the first
                ' subtitle line, so a lone KPod7 gives "KPod7  name" with no blank line above it.
                Potnaslov1 &= vbNewLine & (KPod7 & "  " & KDrug7Baza.Ime).Trim
            End If
        End If

        ' APod6 and APod7 are looked up through the same BazaDrugoX class, differing only in the
        ' KoeDrugo value set before Podigni.
        If Not APod6 = "" Then
            Dim ADrugo6Baza As New BazaDrugoX()
            ADrugo6Baza.KoeDrugo = "6"
            If ADrugo6Baza.Podigni(APod6, PodigniOpcii.Postoecki, BNGreska) = True Then
                Potnaslov1 &= vbNewLine & (APod6 & " " & ADrugo6Baza.Ime).Trim
            End If
        End If

        If Not APod7 = "" Then
            Dim ADrugo7Baza As New BazaDrugoX()
            ADrugo7Baza.KoeDrugo = "7"
            If ADrugo7Baza.Podigni(APod7, PodigniOpcii.Postoecki, BNGreska) = True Then
                Potnaslov1 &= vbNewLine & (APod7 & " " & ADrugo7Baza.Ime).Trim
            End If
        End If
        
        ' An unlisted GrpBy leaves the column caption empty, but the same code is still sent to
        ' the procedure as @VratiSto.
        If GrpBy = "A" Then
            HlGr = "Artikal"
        ElseIf GrpBy = "P" Then
            HlGr = "Podgrupa"
        ElseIf GrpBy = "B" Then
            HlGr = "Brend"
        ElseIf GrpBy = "G" Then
            HlGr = "Podelba na artikal 1"
        ElseIf GrpBy = "M" Then
            HlGr = "Mesec"
        ElseIf GrpBy = "D" Then
            HlGr = "Datum"
        ElseIf GrpBy = "O" Then
            HlGr = "Org. edinica"
        ElseIf GrpBy = "4" Then
            HlGr = "Pod. na artikal 4 i 5"
        End If

        ' The command uses the shared connection cn and the long timeout from TekOpc. Parameters
        ' are cleared before being added, so a reused command would not carry over old values.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Sql

            ' IIf evaluates both branches, so ObjVoInt runs on the string even when it is empty,
            ' and only its result is discarded.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' Unlike the other filters, the dates are not null-mapped, so text that
            ' Convert.ToDateTime cannot parse throws here, before any report object exists.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, ObjVoInt(APod6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, ObjVoInt(APod7))))

            ' Brand and ZBrand are converted with ObjVoInt and sent as @Sifra_Drg and @Sifra_Drg1.
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", DBNull.Value, ObjVoInt(ZBrand))))
            
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New SqlParameter("@KFSifra_Kup", KFKOd))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", DBNull.Value, ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", DBNull.Value, ObjVoInt(KPod7))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, SifPat)))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))
            ' These four values are passed as they come, so an empty GrpBy, PrikaziPodatok or
            ' SifZa reaches the procedure as an empty string, not NULL.
            .Parameters.Add(New SqlParameter("@KolkuGodNazad", KlkGodNazad))
            .Parameters.Add(New SqlParameter("@VratiSto", GrpBy))
            .Parameters.Add(New SqlParameter("@Prikazi", PrikaziPodatok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))
        End With

        ' Trim removes the leading line breaks left when the first subtitle source was absent or
        ' not found.
        Izvestaj = New IzvPreglKomerc(StoreImeRep, Sql, Naslov, Potnaslov.Trim, Potnaslov1.Trim)
        Izvestaj.ImaFlaOpisi = True

        OpisIz = New IzvPreglOpisi()
        ' The arguments are purely positional, so a moved placeholder would attach a code to the
        ' wrong description. FlaOpisi starts unassigned here, and whatever PopolniOpisi leaves in
        ' it is what the report receives.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", _
            "", "", "", ArtOd, ArtDo, Kup, KFKomint, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", _
            Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", Tipkup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", _
            Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", _
            KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", _
            Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, _
            Gradovi, Regioni, DaNe.Ne, "", APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", _
            APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
            "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        Izvestaj.FlaOpisi = FlaOpisi
        Izvestaj.Text = Naslov
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = HlItem
        ' The prepared command is handed to the report before the year comparison is configured
        ' and the report is started.
        Izvestaj.PostTekRep(cmd)

        ' The comparison is anchored on the year part of DatDo. It uses the grouping caption, the
        ' decimal count and the "N" column flag chosen above.
        Izvestaj.SporedbaGod(Convert.ToDateTime(DatDo).Year, HlGr, BrDec, KolColDec)

        ' Only "P5" is forwarded to Startuvaj, and every other KojIzv value starts the report with
        ' no argument.
        If KojIzv = "P5" Then
            Izvestaj.Startuvaj(KojIzv)
        Else
            Izvestaj.Startuvaj()
        End If


        ' Only screen outputs "E" and "G" open the form, and any other output relies on Startuvaj
        ' alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub

End Class
