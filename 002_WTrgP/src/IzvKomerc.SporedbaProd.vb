' Builds and runs a sales or purchase comparison report across years. It first picks a Crystal
' report, a stored procedure and a title from KojIzv and SifZa. It then assembles two blocks of
' header text from looked-up names and filter values. Next it fills a SqlCommand with every
' filter, sending empty strings as DBNull. Finally it hands the command, texts and options to an
' IzvPreglKomerc viewer in a fixed order (PostTekRep, then SporedbaGod, then Startuvaj), and shows
' the viewer only for screen-type output codes.
Imports WTrgP.modPrv
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Partial Public Class IzvKomerc

    ''' <summary>
    ''' Almost every filter arrives as a string where "" means the filter is not set. KlkGodNazad,
    ''' GrpBy, PrikaziPodatok and SifZa are always passed through to the procedure as given.
    ''' </summary>
    Public Shared Sub Sporedba_Prod(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
                                ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kup As String, ByVal Grupa As String, _
                                ByVal Podgr As String, ByVal Lokac As String, ByVal TipDokProd As String, ByVal Brand As String, _
                                ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, _
                                ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, _
                                ByVal APod6 As String, ByVal APod7 As String, _
                                ByVal KPod1 As String, ByVal KPod2 As String, _
                                ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, _
                                ByVal KPod6 As String, ByVal KPod7 As String, _
                                ByVal Gradovi As String, ByVal Regioni As String, ByVal SifTip As String, ByVal Tipkup As String, _
                                ByVal SifPat As String, ByVal KomercKako As String, ByVal Nivo As String, ByVal KlkGodNazad As Integer, ByVal GrpBy As String, ByVal PrikaziPodatok As String, ByVal BrDec As Integer, ByVal Dijagram As DaNe, ByVal SifZa As String, ByVal KojIzv As String, ByVal Dob As String, ByVal KFKomint As DaNe, ByVal GrKup As String, ByVal GrArt As String, ByVal KoiPat As String, ByVal Top150 As String)
        ' The command is filled in the With block below and only reaches the viewer through
        ' PostTekRep, so every parameter must be added before that call.
        Dim cmd As New SqlCommand
        Dim IspPrv As IzvPreglKomerc
        Dim IO As IzvPreglOpisi
        Dim Opisi As String = ""
        Dim DodOpisi As String = ""
        Dim OsKolOpis As String()
        ' These three defaults stay in force when KojIzv matches none of the branches below.
        Dim nazivRep As String = "crSporedbaPoGod"
        Dim NazSP As String = "sp_Prod_Sporedba_Po_Godini"
        Dim naslov As String = "PRODA@BA I SPOREDBA NA PRODA@BATA PO GODINI"
        Dim lansTop15 As String = "S"
        Dim OpisPOS As String = ""
        Dim Orent As String = "P"
        Dim Dij As String = "N"
        ' KomSif holds "D" or "N" from KFKomint and is always sent as @KFSifra_Kup, never as
        ' DBNull.
        Dim KomSif As String = "N"
        Dim KVk As Greski
        If KFKomint = DaNe.Da Then
            KomSif = "D"
        End If
        ' For example, KojIzv "GR" with SifZa "1" gives crSporedbaPoGod_Grad, the Nabavka
        ' procedure and the city sales title. SifZa "2" on its own changes only the title; the
        ' report and procedure keep their defaults.
        If KojIzv = "M" Then
            nazivRep = "crSporedbaPoGod_MesNed"
            NazSP = "sp_Prod_Nabavka_Sporedba_Po_Godini"
            naslov = "MONTHLY VOLUME TARGET"
        ElseIf KojIzv = "P5" Then
            nazivRep = "crSporedbaPoGod_Pod5"
            NazSP = "sp_Prod_Nabavka_Sporedba_Po_Godini"
            If SifZa = "1" Then
                naslov = "PRODA@BA"
            Else
                naslov = "NABAVKA"
            End If
        ElseIf KojIzv = "GR" Then
            nazivRep = "crSporedbaPoGod_Grad"
            NazSP = "sp_Prod_Nabavka_Sporedba_Po_Godini"
            If SifZa = "1" Then
                naslov = "PRODA@BA PO GRADOVI"
            Else
                naslov = "NABAVKA PO GRADOVI"
            End If
        ElseIf KojIzv = "GRUPI" Then
            nazivRep = "crSporedbaPoGrupi"
            NazSP = "sp_Prod_Sporedba_Po_Godini"
            naslov = "PRODA@BA I SPOREDBA NA PRODA@BATA"
        ElseIf SifZa = "2" Then
            naslov = "NABAVKA I SPOREDBA NA PRODA@BATA PO GODINI"
        End If
        ' Dij is not sent to the procedure; it only reaches the viewer through SporedbaGod.
        If Dijagram = DaNe.Da Then Dij = "D"


        ' The supplier line is added only when Podigni finds the code. An unknown supplier code
        ' adds no text, yet it is still sent below as @Kto.
        If Dob <> "" Then
            Dim KDob As New BazaKomint
            If KDob.Podigni(Dob, PodigniOpcii.Postoecki, KVk) Then
                Opisi &= "Dobavuva~: " & Dob & " " & KDob.ImeKup
            End If
        End If

        ' Each later line starts with vbCrLf. When no supplier line came first, the leading break
        ' is removed by the Trim at the viewer's construction.
        If PrikaziPodatok = "K" Then
            Opisi &= vbCrLf & "KOLI^INA"
        ElseIf PrikaziPodatok = "B" Then
            Opisi &= vbCrLf & "BREND KOL."
        ElseIf PrikaziPodatok = "P" Then
            Opisi &= vbCrLf & "PAKUVAWA"
        ElseIf PrikaziPodatok = "T" Then
            Opisi &= vbCrLf & "TE@INA"
        ElseIf PrikaziPodatok = "H" Then
            Opisi &= vbCrLf & "HEKTOLITRI"
        ElseIf PrikaziPodatok = "V" Then
            Opisi &= vbCrLf & "VREDNOST"
        End If

        ' KPod6 assigns rather than appends because it is the first possible line of DodOpisi.
        ' Every following line is prefixed with vbCrLf and relies on the same Trim.
        If KPod6 <> "" Then
            Dim KDrg6 As New BazaKDrugo6
            If KDrg6.Podigni(KPod6, PodigniOpcii.Postoecki, KVk) Then
                DodOpisi = KPod6 & "  " & KDrg6.Ime
            End If
        End If
        If KPod7 <> "" Then
            Dim KDrg7 As New BazaKDrugo7
            If KDrg7.Podigni(KPod7, PodigniOpcii.Postoecki, KVk) Then
                DodOpisi &= vbCrLf & KPod7 & "  " & KDrg7.Ime
            End If
        End If
        If APod6 <> "" Then
            Dim ADrg6 As New BazaDrugoX
            ' KoeDrugo is set before Podigni, so one BazaDrugoX class serves both APod6 and APod7
            ' with different KoeDrugo values.
            ADrg6.KoeDrugo = "6"
            If ADrg6.Podigni(APod6, PodigniOpcii.Postoecki, KVk) Then
                DodOpisi &= vbCrLf & APod6 & " " & ADrg6.Ime
            End If
        End If
        If APod7 <> "" Then
            Dim ADrg7 As New BazaDrugoX
            ADrg7.KoeDrugo = "7"
            If ADrg7.Podigni(APod7, PodigniOpcii.Postoecki, KVk) Then
                DodOpisi &= vbCrLf & APod7 & " " & ADrg7.Ime
            End If
        End If
        ' Group, article-group and patnik lists are shown as typed, with no lookup. KoiPat is
        ' followed by KomercKako in brackets.
        If GrKup <> "" Then
            DodOpisi &= vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        End If
        If GrArt <> "" Then
            DodOpisi &= vbCrLf & "Grupi na Artikli: " & GrArt
        End If
        If KoiPat <> "" Then
            DodOpisi &= vbCrLf & "Patnici: " & KoiPat & "(" & KomercKako & ")"
        End If

        ' OpisPOS is only a label handed to SporedbaGod. An unlisted GrpBy leaves it empty, while
        ' GrpBy itself still goes to the procedure as @VratiSto.
        If GrpBy = "A" Then
            OpisPOS &= "Artikal"
        ElseIf GrpBy = "P" Then
            OpisPOS &= "Podgrupa"
        ElseIf GrpBy = "B" Then
            OpisPOS &= "Brend"
        ElseIf GrpBy = "G" Then
            OpisPOS &= "Podelba na artikal 1"
        ElseIf GrpBy = "M" Then
            OpisPOS &= "Mesec"
        ElseIf GrpBy = "D" Then
            OpisPOS &= "Datum"
        ElseIf GrpBy = "O" Then
            OpisPOS &= "Org. edinica"
        ElseIf GrpBy = "4" Then
            OpisPOS &= "Pod. na artikal 4 i 5"
        ElseIf GrpBy = "K" Then
            OpisPOS &= "Kupuva~"
        ElseIf GrpBy = "J" Then
            OpisPOS &= "Objekt"
        ElseIf GrpBy = "R" Then
            OpisPOS &= "Region"
        ElseIf GrpBy = "C" Then
            OpisPOS &= "Dobavuva~"
        ElseIf GrpBy = "3" Then
            OpisPOS &= "Pod. na artikal 3"
        ElseIf GrpBy = "T" Then
            OpisPOS &= "Patnik"
        ElseIf GrpBy = "Q" Then
            OpisPOS &= "Objekti po patnik"
        ElseIf GrpBy = "1" Then
            OpisPOS &= "Pod. na kupuva~i 1"
        End If


        ' The command runs as a stored procedure on the shared connection cn, using the long
        ' timeout from TekOpc.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP
            ' Each optional filter follows one pattern: "" becomes DBNull.Value, otherwise the
            ' value is sent. Numeric codes go through Konv.ObjVoInt and the rest stay as text.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' The dates are never optional. A string that Convert.ToDateTime cannot parse throws
            ' here, before any report object is created.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            ' @KFSifra_Kup is always "D" or "N", whatever the value of Kup.
            .Parameters.Add(New SqlParameter("@KFSifra_Kup", KomSif))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))

            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", DBNull.Value, Konv.ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", DBNull.Value, Konv.ObjVoInt(KPod7))))

            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, SifPat)))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))
            ' These four are sent unconverted. An empty GrpBy, PrikaziPodatok or SifZa goes as an
            ' empty string, not as DBNull.
            .Parameters.Add(New SqlParameter("@KolkuGodNazad", KlkGodNazad))
            .Parameters.Add(New SqlParameter("@VratiSto", GrpBy))
            .Parameters.Add(New SqlParameter("@Prikazi", PrikaziPodatok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))

            ' This is the same empty-to-DBNull rule as the IIf lines, written out as If blocks.
            If GrKup = "" Then
                .Parameters.Add(New SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            End If
            If GrArt = "" Then
                .Parameters.Add(New SqlParameter("@GrArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@GrArt", GrArt))
            End If
            .Parameters.Add(New SqlParameter("@KoiPat", IIf(KoiPat = "", DBNull.Value, KoiPat)))

            ' Any non-empty Top150 value, whatever its content, sends the fixed limit 150. An
            ' empty one sends DBNull.
            If Top150 = "" Then
                .Parameters.Add(New SqlParameter("@Kolku", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kolku", 150))
            End If
        End With

        ' Trim strips the leading or trailing line breaks left by the append pattern above.
        IspPrv = New IzvPreglKomerc(nazivRep, NazSP, naslov, Opisi.Trim, DodOpisi.Trim)
        IspPrv.ImaFlaOpisi = True
        ' OsKolOpis is read right after this call into FlaOpisi, so PopolniOpisi must run first.
        ' Most arguments are fixed "" or DaNe.Ne, and only the filters that this report takes are
        ' passed.
        IO = New IzvPreglOpisi
        IO.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", "", "", _
            ArtOd, ArtDo, Kup, KFKomint, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", Tipkup, DaNe.Ne, "", "", "", _
            TipDokProd, "", "", "", Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", _
            KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, _
            Gradovi, Regioni, DaNe.Ne, "", APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", OsKolOpis, "", "")
        IspPrv.FlaOpisi = OsKolOpis
        IspPrv.Text = naslov
        IspPrv.OutPutNa = EkranPrinter
        IspPrv.Orientacija = Orent
        ' The filled command is handed over here. SporedbaGod and Startuvaj come after it, so they
        ' work with the command already set.
        IspPrv.PostTekRep(cmd)

        ' The base year is the calendar year of DatDo. Together with KlkGodNazad sent to the
        ' procedure, it frames the compared years.
        IspPrv.SporedbaGod(Convert.ToDateTime(DatDo).Year, OpisPOS, BrDec, Dij)

        ' Only the P5 variant passes its code to Startuvaj; all others use the parameterless
        ' overload.
        If KojIzv = "P5" Then
            IspPrv.Startuvaj(KojIzv)
        Else
            IspPrv.Startuvaj()
        End If

        ' The viewer window opens only for "E" or "G". Any other EkranPrinter value ends the
        ' method without Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IspPrv.Show()

    End Sub


End Class
