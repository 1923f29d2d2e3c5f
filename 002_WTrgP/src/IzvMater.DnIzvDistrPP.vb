' Each of the three shared subs turns string filter arguments into parameters for a
' stored-procedure SqlCommand on the shared connection cn. An empty string becomes DBNull.Value,
' and codes and dates go through Konv first. The command is then handed to an IzvPreglMater built
' with a report name, the procedure name, a title and a caption text. The order is fixed:
' construct the viewer, set its properties, post the command with PostTekRep, apply any extra
' options, call Startuvaj, and call Show only for output "E" or "G".
Imports System.Data.SqlClient
Partial Public Class IzvMater

    ''' <summary>
    ''' IzvPromet selects one of two modes. With Da it runs sp_Promet_Magacin with report
    ''' crIzvPrometPP. With Ne it runs sp_DnevenIzvZaDistr with crDnIzvDistrPP and posts a second
    ''' command, sp_DnevenIzvZaDistrAmbalaza, as a subreport. Both modes share the ZemiKol caption,
    ''' the PodIme code and the output setup.
    ''' </summary>
    Public Shared Sub DnIzvDistrPP(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podred As Podreduvanje, ByVal IzvPromet As DaNe, _
    ByVal AmbOd As String, ByVal AmbDo As String, _
            ByVal PrikKolic As DaNe, ByVal Podred1 As PodreduvanjeArtikli, ByVal GotPoDok As DaNe, ByVal SamoArtSoPriem As DaNe, _
            ByVal Prevoznik As String, ByVal Grupa As String, ByVal Podgr As String)

        Dim cmd As New SqlCommand
        Dim cmdBezAmbal As New SqlCommand
        Dim PregledI As IzvPreglMater
        Dim OpisiI As IzvPreglOpisi
        Dim cr, ParF As String
        Dim FlaOpisi() As String
        Dim Greska As Greski
        Dim PodIme, Prik, StrTipP, Podred2, GotPD, SamoArtSPrim As String
        Dim Naslov, VidIzv, ZemiKol, Filter, SqlStr As String
        ' These starting values belong to the non-IzvPromet mode; the IzvPromet branch below
        ' overwrites cr, SqlStr and VidIzv.
        cr = "crDnIzvDistrPP" : SqlStr = "sp_DnevenIzvZaDistr" : VidIzv = "DNEVEN IZVE[TAJ ZA [OFER"
        PodIme = "S" : ZemiKol = "KOLI^INA" : Filter = ""
        StrTipP = "P" : Prik = "D" : GotPD = "N" : SamoArtSPrim = "N"
        ' GotPD is the inverse of GotPoDok: Ne gives "D" and Da leaves "N". It is sent as
        ' @GotovinaPoPresm and passed to PPSofMag only outside IzvPromet mode.
        If GotPoDok = DaNe.Ne Then GotPD = "D"
        If SamoArtSoPriem = DaNe.Da Then SamoArtSPrim = "D"
        If IzvPromet = DaNe.Da Then
            ' In IzvPromet mode either OrgEd or KoiOE is enough; if both are empty, Msg.Por is
            ' called and the sub returns before any command is built.
            If OrgEd = "" AndAlso KoiOE = "" Then Msg.Por("VnOrgEd") : Return
            cr = "crIzvPrometPP" : SqlStr = "sp_Promet_Magacin" : VidIzv = "LAGER LISTA"
            StrTipP = "L"
            ' PodIme stays "S" unless Podred1 is PoIme ("A") or PoBrend ("B"). The Podred argument
            ' plays no part in this mode.
            If Podred1 = PodreduvanjeArtikli.PoIme Then
                PodIme = "A"
            ElseIf Podred1 = PodreduvanjeArtikli.PoBrend Then
                PodIme = "B"
            End If
            If SamoArtSoPriem = DaNe.Da Then
                Filter = "Samo artikli so priem"
            End If

        Else
            ' Outside IzvPromet mode only OrgEd is checked, and KoiOE is sent nowhere.
            If OrgEd = "" Then Msg.Por("VnOrgEd") : Return
            ' When AmbOd is found, the caption becomes "od <code> <name>". AmbDo then appends " do
            ' <code> <name>" to whatever text is already there, so with only AmbDo the default
            ' text is kept in front. A failed lookup skips only the caption text; the subreport
            ' below still filters on the raw code.
            If AmbOd <> "" Then
                Dim b1 As New BazaAmbal
                If b1.Podigni(AmbOd, PodigniOpcii.Postoecki, Greska) Then
                    ZemiKol = "od " & AmbOd & " " & b1.ImeAmb
                End If
            End If
            If AmbDo <> "" Then
                Dim b1 As New BazaAmbal
                If b1.Podigni(AmbDo, PodigniOpcii.Postoecki, Greska) Then
                    ZemiKol = ZemiKol & " do " & AmbDo & " " & b1.ImeAmb
                End If
            End If
            If Podred = Podreduvanje.PoIme Then
                PodIme = "A"
            End If
        End If

        ' Setting ZemiKol to "PAKUVAWA" discards any packaging-range text built above, but the
        ' carrier line below is still appended. Prik "N" is later passed to PPSofMag or PrikKolic.
        If PrikKolic = DaNe.Ne Then
            Prik = "N" : ZemiKol = "PAKUVAWA"
        End If
        If Prevoznik <> "" Then
            Dim bp As New BazaPrevoznik
            If bp.Podigni(Prevoznik, PodigniOpcii.Postoecki, Greska) Then
                ' vbCr puts the carrier on its own line of the caption.
                ZemiKol = ZemiKol & vbCr & "Prevoznik: " & Prevoznik & " " & bp.ImePrev
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlStr
            ' IIf evaluates both of its arguments, so Konv.ObjVoInt runs even when OrgEd is empty;
            ' only the selected value reaches the parameter.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' The parameter set depends on the mode. @Koi_OE, @SamoSoPriem, @Sifra_Gr and
            ' @Sifra_Podg are added only for sp_Promet_Magacin, and @GotovinaPoPresm only for
            ' sp_DnevenIzvZaDistr.
            If IzvPromet = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
                .Parameters.Add(New SqlParameter("@SamoSoPriem", SamoArtSPrim))
            Else
                .Parameters.Add(New SqlParameter("@GotovinaPoPresm", GotPD))
            End If
            .Parameters.Add(New SqlParameter("@Datum_DokOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_DokDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_ArtOd", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_ArtDo", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Podred", PodIme))
            .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(Prevoznik = "", DBNull.Value, Prevoznik)))
            If IzvPromet = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            End If

        End With
        ' ZemiKol and Filter are passed here as caption texts, so they must be complete before
        ' this line.
        PregledI = New IzvPreglMater(cr, SqlStr, VidIzv, ZemiKol, Filter)
        PregledI.ImaFlaOpisi = True
        OpisiI = New IzvPreglOpisi
        If IzvPromet = DaNe.Da Then

            ' The two PopolniOpisi calls differ only in the third argument: KoiOE here, an empty
            ' string below. The FlaOpisi array passed to them is what is then assigned to the
            ' viewer.
            IzvPreglOpisi.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        Else
            IzvPreglOpisi.PopolniOpisi(OrgEd, "", "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        End If
        PregledI.FlaOpisi = FlaOpisi
        PregledI.Text = VidIzv
        PregledI.OutPutNa = EkranPrinter
        ' Orientacija gets "L" in IzvPromet mode and "P" otherwise.
        PregledI.Orientacija = StrTipP
        ' The main command is posted first; the subreport and the mode-specific options follow,
        ' and Startuvaj must come after all of them.
        PregledI.PostTekRep(cmd)
        If IzvPromet = DaNe.Ne Then
            ' This command repeats the OrgEd, date, PodIme and carrier filters of the main one. It
            ' filters by the packaging range instead of the article range, and it is posted under
            ' its own procedure name.
            With cmdBezAmbal
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DnevenIzvZaDistrAmbalaza"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
                .Parameters.Add(New SqlParameter("@Datum_DokOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
                .Parameters.Add(New SqlParameter("@Datum_DokDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
                .Parameters.Add(New SqlParameter("@Sifra_AmbOd", IIf(AmbOd = "", DBNull.Value, AmbOd)))
                .Parameters.Add(New SqlParameter("@Sifra_AmbDo", IIf(AmbDo = "", DBNull.Value, AmbDo)))
                .Parameters.Add(New SqlParameter("@Podred", PodIme))
                .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(Prevoznik = "", DBNull.Value, Prevoznik)))
                PregledI.PostSubReport(cmdBezAmbal, "sp_DnevenIzvZaDistrAmbalaza")
            End With

            ' Here PPSofMag receives the quantity flag and GotPD. In IzvPromet mode only PrikKolic
            ' is called, with the same flag.
            PregledI.PPSofMag(Prik, GotPD)
        Else
            PregledI.PrikKolic(Prik)
        End If
        PregledI.Startuvaj()
        ' Output values other than "E" and "G" rely on Startuvaj alone; no form is shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then PregledI.Show()
    End Sub
    ''' <summary>
    ''' Runs the single procedure sp_ProdPoArt_Carsav into crProdArtPP with no subreport, filtered
    ''' by OE, warehouses, dates, article range and up to seven KPod codes.
    ''' </summary>
    Public Shared Sub SofMagPP(ByVal EkranPrinter As String, ByVal Oe As String, ByVal Magacini As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podred As Podreduvanje, ByVal PrikKolic As DaNe, ByVal ZBT As DaNe, ByVal KPod1 As String, ByVal KPod2 As String, _
    ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, ByVal KPod6 As String, ByVal KPod7 As String)
        Dim cmd As New SqlCommand
        Dim cmdZbirPoKP As New SqlCommand
        Dim PregledI As IzvPreglMater
        Dim OpisiI As IzvPreglOpisi
        Dim cr, ParF As String
        Dim FlaOpisi() As String
        Dim PodIme, Prik, StrTipP As String
        Dim Naslov, VidIzv, ZemiKol, Filter, SqlStr As String

        cr = "crProdArtPP" : SqlStr = "sp_ProdPoArt_Carsav" : VidIzv = "PRODA@BA [OFERI/DISTRIBUTERI/DRUGI"
        PodIme = "S" : ZemiKol = "KOLI^INA" : Filter = ""
        StrTipP = "D"
        ' Either Magacini or Oe is enough; with both empty, Msg.Por is called and the sub returns.
        If Magacini = "" And Oe = "" Then Msg.Por("VnGOrgEd") : Return
        If Podred = Podreduvanje.PoIme Then
            PodIme = "A"
        End If
        ' StrTipP is "D" by default and "N" when quantities are off. Here it is not used as
        ' Orientacija; it becomes the first argument of PPSofMag, with PodIme as the second.
        If PrikKolic = DaNe.Ne Then ZemiKol = "PAKUVAWA" : StrTipP = "N"
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlStr
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(Oe = "", DBNull.Value, Konv.ObjVoInt(Oe))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(Magacini = "", DBNull.Value, Magacini)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            ' Each KPod value is converted to an integer or sent as DBNull on its own, so any
            ' subset of the seven can be given.
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", DBNull.Value, Konv.ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", DBNull.Value, Konv.ObjVoInt(KPod7))))

        End With
        PregledI = New IzvPreglMater(cr, SqlStr, VidIzv, ZemiKol, Filter)
        PregledI.ImaFlaOpisi = True
        OpisiI = New IzvPreglOpisi
        ' The first argument is empty and Magacini fills the third, so the descriptions carry the
        ' warehouse list but not Oe.
        IzvPreglOpisi.PopolniOpisi("", "", Magacini, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        PregledI.FlaOpisi = FlaOpisi
        PregledI.Text = VidIzv
        PregledI.OutPutNa = EkranPrinter
        PregledI.PostTekRep(cmd)
        PregledI.PPSofMag(StrTipP, PodIme)
        ' The ZBT flag is handed to the viewer as received, after PPSofMag and before Startuvaj.
        PregledI.ZBT(ZBT)
        PregledI.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then PregledI.Show()
    End Sub

    ''' <summary>
    ''' Runs sp_DajNaracki into crPregNalozNarac. It builds a two-part title from the OE and
    ''' order-type lookups and a date-range filter text; no description array is set.
    ''' </summary>
    Public Shared Sub PrNalNarac(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal SifNar As String, ByVal StatDokNar As String, ByVal KoiSpecNar As String, ByVal SamoTekUser As DaNe)
        Dim cmd As New SqlCommand
        Dim PregledI As IzvPreglMater
        Dim cr As String
        Dim Naslov, VidIzv, ZemiKol, Filter, SqlStr, ImeNaUser As String
        Dim Greska As Greski
        cr = "crPregNalozNarac" : SqlStr = "sp_DajNaracki" : VidIzv = "NARA^KI VO FAZA NA SPREMAWE"
        Naslov = "" : Filter = "" : ImeNaUser = ""
        ' Only StatDokNar "N" changes the title; any other value keeps the default.
        If StatDokNar = "N" Then VidIzv = "NARA^KI NALO@ENI ZA PODGOTOVKA"
        ' ImeNaUser is filled from ImeNaUserot only when SamoTekUser is Da; otherwise it stays
        ' empty and is sent as DBNull.
        If SamoTekUser = DaNe.Da Then ImeNaUser = ImeNaUserot
        ' Naslov is built from two lookups. If both succeed, it reads "<OrgEd> <ImeOE>", a line
        ' break, then "<SifNar> <ImeNar>". A part whose code is empty or whose lookup fails is
        ' left out.
        If OrgEd <> "" Then
            Dim boe As New BazaOrgEd
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then Naslov = OrgEd & " " & boe.ImeOE & vbCrLf
        End If
        If SifNar <> "" Then
            Dim bn As New BazaTipNar
            If bn.Podigni(SifNar, PodigniOpcii.Postoecki, Greska) Then Naslov = Naslov & SifNar & " " & bn.ImeNar
        End If
        ' The filter text is always built from DatOd and DatDo through Konv.DateTimeVoDat, even
        ' when a date is empty, while the date parameters below send DBNull for empty dates.
        Filter = "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlStr
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(SifNar = "", DBNull.Value, Konv.ObjVoInt(SifNar))))
            .Parameters.Add(New SqlParameter("@Stat_Dok_Nar", IIf(StatDokNar = "", DBNull.Value, StatDokNar)))
            .Parameters.Add(New SqlParameter("@Koi_Spec_Narac_Stat", IIf(KoiSpecNar = "", DBNull.Value, KoiSpecNar)))
            .Parameters.Add(New SqlParameter("@ImeNaUser", IIf(ImeNaUser = "", DBNull.Value, ImeNaUser)))
        End With
        ' Naslov goes in the caption position where the other subs pass ZemiKol.
        PregledI = New IzvPreglMater(cr, SqlStr, VidIzv, Naslov, Filter)
        PregledI.Text = VidIzv
        PregledI.OutPutNa = EkranPrinter
        PregledI.PostTekRep(cmd)
        PregledI.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then PregledI.Show()

    End Sub
End Class
