' Builds and opens one of three commercial sales reports, chosen by KojReport: sales by outlet by
' month (ObjPoMes), or one of two variants (AktKlienti, ProdPoMes) that share the crKDrugo1 layout
' and the sp_ProdPoPodelba procedure. The flow runs in one pass. KojReport picks the layout name,
' procedure names, title and orientation. The option enums are turned into single-character flag
' codes. Lookups of the brand and extra filter codes build caption texts. Then a stored-procedure
' command is filled, sending every empty filter as NULL. Finally the command, flags and filter
' descriptions go to an IzvPreglKomerc instance, which is started and shown only for two output
' codes.
Imports WTrgP.IzvIfc
Imports WTrgP.IzvIfcKom
Imports WTrgP.IzvKomercFre
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every filter arrives as text, and an empty string means no filter. Most non-empty values are
    ''' converted below to numbers or dates before being sent, so the conversion choice per
    ''' parameter decides what the procedure receives.
    ''' </summary>
    Public Shared Sub ProdObjMes(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal BrandOd As String, ByVal BrandDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal PodgCena As KojaCena, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal KojReport As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal TipKup As String, ByVal Podelba As String, ByVal Dijagram As String, ByVal KojaGOrgEd As String, ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal PoKojDatum As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Pat As String, ByVal KomercKako As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal PrikGrad As DaNe, ByVal PrikKolic As DaNe, ByVal KomStrana As DaNe, ByVal Podr As PodreduvanjeKomerc, ByVal Pod6 As String, ByVal Pod7 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal GrKup As String, ByVal GrArt As String, ByVal PrethBaza As DaNe, ByVal ParalelniBazi As String)
        Dim Prikaz As String = ""
        Dim Komanda As New SqlClient.SqlCommand
        Dim Rep As IzvPreglKomerc
        Dim IzvP As IzvPreglOpisi
        Dim KStrana As String
        Dim Ko As String
        Dim Orient As String
        Dim IzvIfc As IzvIfcKom
        Dim FlaOpisi() As String
        Dim g As Greski

        ' These defaults survive only when KojReport matches none of the three names. In that case
        ' the report keeps crProdObjMes and sp_ProdPoMesPoKObj with orientation code 80, and
        ' neither ProdObj nor KDrugo1 is called near the end.
        Dim nm As String = "crProdObjMes"
        Dim spp As String = "sp_ProdPoMesPoKObj"
        Dim sps As String = "sp_ProdPoMesPoKObj"
        Dim im As String = "PRODA@BA PO OBJEKTI PO MESECI"
        ' Orient, KStrana, Ko and the flags below are single-character codes built with Chr. Each
        ' keeps its default unless a branch or option check further down overwrites it.
        Orient = Chr(80)
        KStrana = Chr(49)
        Ko = Chr(86)
        Dim RazbijSostav As String = Chr(78)
        Prikaz = ""
        Dim Paralel As String = ""
        Dim Karticki As String = Chr(78)

        Dim PrikPoOE As String = Chr(68)
        Dim PodredluvanjeP As String = Chr(83)
        Dim PrethBazaNOVA As String = Chr(88)

        IzvIfc = New IzvIfcKom
        ' For ObjPoMes, PrikGrad=Da takes priority. It selects the card layout, sets Karticki and
        ' points sps at sp_ProdPoMesPoKObj1, while the command itself still runs spp. Otherwise
        ' KomStrana alone chooses between crProdObjMes and crProdObjMesVk.
        If KojReport = "ObjPoMes" Then


            If PrikGrad = DaNe.Da Then
                nm = "crProdObjMesKart"
                Karticki = Chr(68)
                sps = "sp_ProdPoMesPoKObj1"
            Else
                If KomStrana = DaNe.Da Then
                    nm = "crProdObjMes"
                Else
                    nm = "crProdObjMesVk"
                End If
            End If
            spp = "sp_ProdPoMesPoKObj"
            im = "PRODA@BA PO OBJEKTI PO MESECI"
            Orient = Chr(76)
        ElseIf KojReport = "AktKlienti" Then
            nm = "crKDrugo1"
            spp = "sp_ProdPoPodelba"
            sps = "sp_ProdPoPodelba"
            im = "PRODA@BA PO MESECI"
            Orient = Chr(76)
            Ko = Chr(86)   'ne go bara premetnato kako krajen korisnik
        ElseIf KojReport = "ProdPoMes" Then
            nm = "crKDrugo1"
            spp = "sp_ProdPoPodelba"
            sps = "sp_ProdPoPodelba"
            im = "AKTIVNI KLIENTI"
            Orient = Chr(76)
            Ko = Chr(75)
        End If

        ' KStrana records which price the report uses. A PodgCena value outside the four listed
        ' keeps the default code 49, so it behaves exactly like Krajna.
        If PodgCena = KojaCena.Krajna Then
            KStrana = Chr(49)
        ElseIf PodgCena = KojaCena.Osnovna Then
            KStrana = Chr(51)
        ElseIf PodgCena = KojaCena.SoRabat Then
            KStrana = Chr(50)
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            KStrana = Chr(52)
        End If

        ' Each of these flags moves off its default on a single enum value only: Razbij=Da,
        ' PrikKolic=Ne, Podr=PoIme and PrethBaza=Da. Any other value leaves the default code in
        ' place.
        If Razbij = DaNe.Da Then
            RazbijSostav = Chr(68)
        End If

        If PrikKolic = DaNe.Ne Then
            PrikPoOE = Chr(78)
        End If

        If Podr = PodreduvanjeKomerc.PoIme Then
            PodredluvanjeP = Chr(65)
        End If

        ' PrethBazaNOVA starts at code 88. @PrethBazaOd is added to the command only when this
        ' line has switched it to 75, so otherwise the procedure never sees that parameter.
        If PrethBaza = DaNe.Da Then PrethBazaNOVA = Chr(75)

        Dim PP As PolinjaReport

        ' The brand caption is built only for ObjPoMes, and each end of the range is looked up
        ' separately. A code that Podigni doesn't find adds nothing. So if only BrandDo is found,
        ' the caption begins directly with the "to" part. The label comes from the report field
        ' when NajdiPoleReportIma finds it, otherwise from the fixed wording.
        If KojReport = "ObjPoMes" Then
            If BrandOd <> "" Or BrandDo <> "" Then
                Dim Brand As New BazaBrand
                If Brand.Podigni(BrandOd, PodigniOpcii.Postoecki, g) Then
                    If IzvIfc.NajdiPoleReportIma("kkBrandOd", PP) Then
                        Prikaz = PP.Tekst & BrandOd & "  " & Brand.ImeBrend
                    Else
                        Prikaz = "Brendovi od " & BrandOd & "  " & Brand.ImeBrend
                    End If
                End If

                If Brand.Podigni(BrandDo, PodigniOpcii.Postoecki, g) Then
                    If IzvIfc.NajdiPoleReportIma("kkDo", PP) Then
                        Prikaz &= PP.Tekst & BrandDo & "  " & Brand.ImeBrend
                    Else
                        Prikaz &= " do " & BrandDo & "  " & Brand.ImeBrend
                    End If
                End If
            End If
        End If

        ' Paralel collects extra filter descriptions, each prefixed with vbCrLf. The line break in
        ' front of the first one is removed by Trim when the report object is created. A code is
        ' described only when its lookup succeeds.
        If Pod6 <> "" Then
            Dim kKDrugo6 As New BazaKDrugo6
            If kKDrugo6.Podigni(Pod6, PodigniOpcii.Postoecki, g) Then
                Paralel &= vbCrLf & Pod6 & "  " & kKDrugo6.Ime
            End If
        End If
        If Pod7 <> "" Then
            Dim kKDrugo7 As New BazaKDrugo7
            If kKDrugo7.Podigni(Pod7, PodigniOpcii.Postoecki, g) Then
                Paralel &= vbCrLf & Pod7 & "  " & kKDrugo7.Ime
            End If
        End If
        If Drugo6 <> "" Then
            ' Drugo6 and Drugo7 both use BazaDrugoX, and KoeDrugo is set on each fresh instance
            ' before Podigni is called on it. Reusing one instance without resetting KoeDrugo
            ' would look the second code up in the wrong set.
            Dim kDrugoX As New BazaDrugoX
            kDrugoX.KoeDrugo = "6"
            If kDrugoX.Podigni(Drugo6, PodigniOpcii.Postoecki, g) Then
                Paralel &= vbCrLf & Drugo6 & " " & kDrugoX.Ime
            End If
        End If
        If Drugo7 <> "" Then
            Dim kDrugoX As New BazaDrugoX
            kDrugoX.KoeDrugo = "7"
            If kDrugoX.Podigni(Drugo7, PodigniOpcii.Postoecki, g) Then
                Paralel &= vbCrLf & Drugo7 & " " & kDrugoX.Ime
            End If
        End If
        ' Group lists are shown as given. For ParalelniBazi the single quotes are stripped only in
        ' this caption, so 'A','B' displays as A,B, while @ParalenliBazi near the end sends the
        ' string unchanged.
        If GrKup <> "" Then Paralel &= vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        If GrArt <> "" Then Paralel &= vbCrLf & "Grupi na Artikli: " & GrArt
        If ParalelniBazi <> "" Then Paralel &= vbCrLf & "Paralaleni bazi: " & Replace(ParalelniBazi, "'", "", 1, -1, CompareMethod.Binary)


        ' The command uses the shared connection cn and the long timeout from TekOpc. Because the
        ' command type is StoredProcedure, SqlClient binds parameters by name. The order of the
        ' Add calls therefore doesn't matter, but every name must exist in the procedure named by
        ' spp.
        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = spp
            ' @Podelba and @Koi_Gradovi exist only for the sp_ProdPoPodelba variants. Podelba is
            ' sent as given, while an empty KoiGradovi becomes NULL.
            If KojReport = "AktKlienti" Or KojReport = "ProdPoMes" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podelba", Podelba))
                If KoiGradovi = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
                End If

            End If

            ' The unit code is tested through TxtVoInt but sent through ObjVoInt. Any text that
            ' converts to 0 means all units and goes as NULL; for example "0" gives NULL, while
            ' "12" sends the number ObjVoInt returns for it.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If

            ' KoiOE is passed as raw text, not converted, so any list format it carries reaches
            ' the procedure untouched.
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If
            ' Pod1 to Pod7 are converted with TxtVoInt16, while Drugo1 to Drugo7 and Pat go
            ' through ObjVoInt. Changing a parameter's converter changes the value type the
            ' procedure receives.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            ' Dates are parsed with Convert.ToDateTime under the current culture. Text that
            ' doesn't parse throws a FormatException here, before any report object exists.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' PoKojDatum is always sent. An empty string goes to the procedure as an empty string,
            ' not as NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))


            ' Brand filtering differs by procedure. The sp_ProdPoPodelba variants take a single
            ' @Sifra_Brand built from BrandOd and ignore BrandDo. ObjPoMes sends a From/To pair,
            ' with each end NULL when empty.
            If KojReport = "AktKlienti" Or KojReport = "ProdPoMes" Then
                If BrandOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(BrandOd)))
                End If
            Else
                If BrandOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Od", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Od", Konv.TxtVoInt16(BrandOd)))
                End If
                If BrandDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Do", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Do", Konv.TxtVoInt16(BrandDo)))
                End If
            End If


            ' The customer range, account, group, subgroup, location and customer type are sent as
            ' text without conversion. Only empty values are replaced by NULL.
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If


            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", TipKup))
            End If


            ' These four parameters exist only in the ObjPoMes procedure. In the article range,
            ' IIf turns an empty code into DBNull. IIf evaluates both branches, which is harmless
            ' here because both are plain values.
            If KojReport = "ObjPoMes" Then
                .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", RazbijSostav))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ArtOd", IIf(ArtOd = "", System.DBNull.Value, ArtOd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ArtDo", IIf(ArtDo = "", System.DBNull.Value, ArtDo)))
                .Parameters.Add(New SqlClient.SqlParameter("@ProdKarticki", Karticki))
            End If

            ' A non-empty Pat is converted through ObjVoInt like the Drugo codes, and an empty one
            ' becomes NULL.
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            ' KomercKako is sent as given, with no empty-to-NULL substitution, unlike the filters
            ' around it.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))

            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If
            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If
            If GrArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If
            If PrethBazaNOVA = Chr(75) Then
                .Parameters.Add(New SqlClient.SqlParameter("@PrethBazaOd", PrethBazaNOVA))
            End If

            ' The raw ParalelniBazi string, quotes included, is what the procedure receives.
            If ParalelniBazi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalelniBazi))
            End If

        End With
        ' Rep receives the layout nm and the procedure name sps, which differs from spp only in
        ' the PrikGrad card case. It also gets the title and both captions with surrounding
        ' whitespace and line breaks trimmed.
        Rep = New IzvPreglKomerc(nm, sps, im, Prikaz.Trim, Paralel.Trim)
        Rep.ImaFlaOpisi = True

        IzvP = New IzvPreglOpisi

        ' PopolniOpisi takes the same filters positionally to build the filter descriptions.
        ' ObjPoMes passes the article range and RazbijSostav in their slots. The other variants
        ' pass BrandOd and KoiGradovi in different slots and leave the article and split slots
        ' empty. The long list must line up with the signature slot for slot, or a value is
        ' described under the wrong heading.
        If KojReport = "ObjPoMes" Then
            IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, Konto, DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, _
                DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", _
                DaNe.Ne, "", Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, _
                DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", _
                RazbijSostav, PoKojDatum, KomercKako, "", "", KStrana, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")

        Else
            IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", "", "", Konto, DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, _
                DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", "", "", "", "", BrandOd, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", _
                DaNe.Ne, "", Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, _
                DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, KomercKako, "", "", KStrana, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        End If
        ' FlaOpisi holds no array before PopolniOpisi, so Rep gets whatever the variable holds
        ' after that call.
        Rep.FlaOpisi = FlaOpisi
        Rep.Text = im
        ' EkranPrinter is stored on the report as the output target and is checked again at the
        ' end to decide whether Show is called.
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Orient
        ' The command goes to the report first, then the variant-specific flags are applied.
        ' ProdObj receives the price, quantity and ordering codes, while KDrugo1 receives the
        ' price code, Ko and Dijagram. After that Startuvaj runs the report.
        Rep.PostTekRep(Komanda)
        If KojReport = "ObjPoMes" Then
            Rep.ProdObj(KStrana, PrikPoOE, PodredluvanjeP)
        ElseIf KojReport = "AktKlienti" Or KojReport = "ProdPoMes" Then
            Rep.KDrugo1(KStrana, Ko, Dijagram)
        End If

        Rep.Startuvaj()


        ' Show is called only for output codes 69 and 71. Any other EkranPrinter value gets no
        ' Show call from this method.
        If EkranPrinter = Chr(69) Or EkranPrinter = Chr(71) Then Rep.Show()
    End Sub
End Class
