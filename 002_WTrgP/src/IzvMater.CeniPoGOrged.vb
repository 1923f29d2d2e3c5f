' Builds and launches two price reports. Each method turns the filter values from the caller into
' parameters of a stored-procedure SqlCommand on the shared connection cn, without running the
' command itself. It also composes header text from the filters, using database lookups for
' display names. It then hands the command and settings to a new IzvPreglMater window and calls
' Startuvaj last. CeniPoGOrged chooses among three report variants by the KojIzv report name.
' PrCenArtPer reports article prices for a date or, with Istorijat, a price history between two
' dates.
Partial Public Class IzvMater

    Public Shared Sub CeniPoGOrged(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
                     ByVal ArtikalOd As String, ByVal ArtikalDo As String, _
                     ByVal Grupa As String, ByVal Podgrupa As String, _
                     ByVal Lokacija As String, ByVal Komintent As String, _
                     ByVal Podreduv As Podreduvanje, ByVal Tarifa As String, _
                     ByVal Brand As String, ByVal ZbBrand As String, _
                     ByVal KojIzv As String, _
                     ByVal ProdCeni As DaNe, _
                     ByVal FiksnaCena As DaNe, _
                     ByVal Datum As String, _
                     ByVal PoslNabCena As DaNe, _
                     ByVal sMarzaOd As String, _
                     ByVal sMarzaDo As String, _
                     ByVal PrikRazlCeni As DaNe, _
                     ByVal DajPoslDob As DaNe, _
                     ByVal nMarzaOd As String, ByVal nMarzaDo As String)


        Dim cmdCeniGrOe As New SqlClient.SqlCommand

        ' KojIzv picks the variant: "crCeniPoGOE" and "crCeniPoGOeS" keep sp_Pregl_CenGrOrg and
        ' need an organisational-unit group, "crCeniPoGOeNab" switches to the purchase-price
        ' procedure, and any other name uses sp_Pregl_cenGrOrgTT.
        Dim KojIzvestaj As String = KojIzv
        Dim Repname As String = "sp_Pregl_CenGrOrg"
        Dim Nazen As String = "PREGLED NA CENI PO GRUPI NA ORGANIZACIONI EDINICI"
        Dim OpisGOrged, OpisVoIzv As String
        ' vPor is shared by every Podigni lookup below and never read here; a failed lookup only
        ' leaves its line out of the header.
        Dim vPor As Greski
        Dim Podr, Drugo1, Drugo2 As String
        OpisGOrged = ""
        OpisVoIzv = ""

        ' Drugo1 is always "P" and only reaches T.Orientacija, while Drugo2 is "D" unless the
        ' purchase-price variant sets it from ProdCeni.
        Drugo1 = "P"
        Drugo2 = "D"
        Dim FiksnaPar, PosledNabPar As String
        Dim DajPDob As String
        Dim RazlCeni As String = "N"


        FiksnaPar = "N" : PosledNabPar = "N"
        DajPDob = "N"
        If PrikRazlCeni = DaNe.Da Then RazlCeni = "D"
        If DajPoslDob = DaNe.Da Then DajPDob = "D"

        If KojIzv = "crCeniPoGOE" OrElse KojIzv = "crCeniPoGOeS" Then
            ' Only these two variants stop early on an empty group code; the other variants send
            ' DBNull and report over all groups.
            If SifOrgEd = "" Then
                Msg.Por("MoraGOrgEd")
                Exit Sub
            End If
        Else
            If KojIzv = "crCeniPoGOeNab" Then
                Repname = "sp_Pregl_NabCeni"
                Nazen = "PREGLED NA NABAVNI CENI"
                If ProdCeni = DaNe.Da Then
                    Drugo2 = "D"
                Else
                    Drugo2 = "N"
                End If

            Else
                Nazen = "CENOVNIK ZA SITE GRUPI NA ORGANIZACIONI EDINICI"
                Repname = "sp_Pregl_cenGrOrgTT"
            End If
        End If

        If FiksnaCena = DaNe.Da Then
            FiksnaPar = "D"
        Else
            FiksnaPar = "N"
        End If


        If PoslNabCena = DaNe.Da Then
            PosledNabPar = "D"
        Else
            PosledNabPar = "N"
        End If

        ' If Podreduv matches none of these values, Podr stays Nothing, and VB's string "=" treats
        ' Nothing as equal to "", so @Tip_Podr later gets DBNull.
        If Podreduv = Podreduvanje.PoGrupa Then
            Podr = "G"
        ElseIf Podreduv = Podreduvanje.PoIme Then
            Podr = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            Podr = "S"
        ElseIf Podreduv = Podreduvanje.PoPodgr Then
            Podr = "P"
        ElseIf Podreduv = Podreduvanje.PoLokacija Then
            Podr = "L"
        ElseIf Podreduv = Podreduvanje.PoKomintent Then
            Podr = "K"
        ElseIf Podreduv = Podreduvanje.PoKonto Then
            Podr = "M"

        End If

        ' The header text is built in two blocks: OpisGOrged for group, article range, partner and
        ' product group, and OpisVoIzv for subgroup, brands and margins; both go to the
        ' IzvPreglMater constructor.
        If SifOrgEd <> "" Then
            Dim ParGr As New BazaGrOrg
            If ParGr.Podigni(SifOrgEd, PodigniOpcii.Postoecki, vPor) Then
                OpisGOrged = OpisGOrged & SifOrgEd & " " & _
                             ParGr.ImeGrOrg & vbCrLf
            End If
        End If
        ' A range line appears when at least one bound is set, so ArtikalOd "100" with an empty
        ' ArtikalDo gives "Artikli od 100 do " followed by a line break.
        If Not (ArtikalOd = "" And ArtikalDo = "") Then
            OpisGOrged = OpisGOrged & "Artikli od " & ArtikalOd & " do " _
                         & ArtikalDo & vbCrLf
        End If

        If Komintent <> "" Then
            Dim VKomintent As New BazaKomint
            If VKomintent.Podigni(Komintent, PodigniOpcii.Postoecki, vPor) Then
                OpisGOrged = OpisGOrged & "Komintent: " & Komintent & " " & _
                            VKomintent.ImeKup.Trim & vbCrLf
            End If
        End If
        If Grupa <> "" Then
            Dim VGrupa As New BazaGrupi
            If VGrupa.Podigni(Grupa, PodigniOpcii.Postoecki, vPor) Then

                ' Unlike the lines before it, this line adds no vbCrLf.
                OpisGOrged = OpisGOrged & "Grupa: " & Grupa & " " & _
                            VGrupa.ImeGrupa
            End If
        End If

        If Podgrupa <> "" Then
            Dim VPodgr As New BazaPodgrupi
            If VPodgr.Podigni(Podgrupa, PodigniOpcii.Postoecki, vPor) Then
                ' A plain assignment is enough here because OpisVoIzv is still empty at this
                ' point; the later lines append to it.
                OpisVoIzv = "Podgrupa: " & Podgrupa & " " & _
                            VPodgr.ImePodGr & vbCrLf
            End If
        End If

        If Brand <> "" Then
            Dim VBrand As New BazaBrand
            If VBrand.Podigni(Brand, PodigniOpcii.Postoecki, vPor) Then
                OpisVoIzv = OpisVoIzv & "Brand: " & Brand _
                              & " " & VBrand.ImeBrend & vbCrLf
            End If
        End If

        If ZbBrand <> "" Then
            ' The group brand is looked up in the same brand table and is labelled "Brand:" just
            ' like the single brand.
            Dim VZbBrand As New BazaBrand
            If VZbBrand.Podigni(ZbBrand, PodigniOpcii.Postoecki, vPor) Then
                OpisVoIzv = OpisVoIzv & "Brand: " & ZbBrand _
                              & " " & VZbBrand.ImeBrend & vbCrLf
            End If
        End If

        ' Purchase-price margin bounds go on one line, and the selling-price bounds start a new
        ' line; the header shows them as typed, even though they are converted to decimals for the
        ' query.
        If Not (sMarzaOd = "" And sMarzaDo = "") Then
            OpisVoIzv = OpisVoIzv & "Mar`a od: " & sMarzaOd & " do " & sMarzaDo
        End If

        If Not (nMarzaOd = "" And nMarzaDo = "") Then
            OpisVoIzv = OpisVoIzv & vbCrLf & "Mar`a po prod. cena od: " & nMarzaOd & " do " & nMarzaDo
        End If

        With cmdCeniGrOe
            .Connection = cn
            ' The long timeout TekOpc.TimeOutGolem is used here; PrCenArtPer uses
            ' TekOpc.TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Repname
            ' Parameters are added by name, so their order does not matter to SqlClient, but each
            ' variant must send exactly the set its procedure declares.
            If KojIzv = "crCeniPoGOE" OrElse KojIzv = "crCeniPoGOeS" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", SifOrgEd))
                .Parameters.Add(New SqlClient.SqlParameter("@DajPoslDob", DajPDob))
            Else
                ' The purchase-price procedure takes the group under @GrOrgEdZaNabCeni, with
                ' DBNull when no group is chosen.
                If KojIzv = "crCeniPoGOeNab" Then
                    If SifOrgEd = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@GrOrgEdZaNabCeni", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@GrOrgEdZaNabCeni", SifOrgEd))
                    End If

                End If
            End If

            ' In the else branch, @Sif_GrOrg and later @Datum_Do are added only when KojIzv is
            ' "crCeniSiteGOE".
            If KojIzv = "crCeniSiteGOE" Then
                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", SifOrgEd))
                End If

            End If

            If Podr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", Podr))
            End If


            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komintent))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If

            If Tarifa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand codes must be integer text: Convert.ToInt32 throws a FormatException on
                ' input such as "A1", and that aborts the report before any window is created.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            ' Both margin ranges go to every variant except the purchase-price one.
            ' Convert.ToDecimal parses with the current culture, so the decimal separator must
            ' match the user's locale.
            If KojIzv <> "crCeniPoGOeNab" Then
                If sMarzaOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Marza_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Marza_Od", Convert.ToDecimal(sMarzaOd)))
                End If

                If sMarzaDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Marza_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Marza_Do", Convert.ToDecimal(sMarzaDo)))
                End If

                If nMarzaOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@MarzaN_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@MarzaN_Od", Convert.ToDecimal(nMarzaOd)))
                End If

                If nMarzaDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@MarzaN_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@MarzaN_Do", Convert.ToDecimal(nMarzaDo)))
                End If
            End If

            If KojIzv = "crCeniPoGOeNab" Then
                ' The purchase-price report always runs as of today and ignores the Datum
                ' argument.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Date.Today))

            End If

            If KojIzv = "crCeniSiteGOE" Then
                ' Convert.ToDateTime throws on an empty or unparseable Datum, so this variant
                ' needs a valid date from the caller.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(Datum)))

            End If
        End With

        ' The report object gets the variant name, the procedure name, the title and both header
        ' texts. The settings below are applied before Startuvaj, which comes last.
        Dim T As New IzvPreglMater(KojIzvestaj, Repname, Nazen, OpisGOrged, OpisVoIzv)
        T.Text = Nazen
        T.OutPutNa = EkranPrinter
        T.Orientacija = Drugo1

        ' The command is passed over fully built; this method never executes it or disposes it.
        T.PostTekRep(cmdCeniGrOe)
        T.CeniPoOe(Drugo2, FiksnaPar, PosledNabPar, RazlCeni)
        If KojIzv = "crCeniPoGOE" OrElse KojIzv = "crCeniPoGOeS" Then
            ' The last-supplier flag is passed to the report only for the two variants that also
            ' sent @DajPoslDob to the procedure.
            T.PrikDob(DajPDob)
        End If
        T.Startuvaj()

        ' The window is shown only for output targets "E" and "G"; for any other target, Startuvaj
        ' runs without a Show call here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            T.Show()
        End If
    End Sub

    ''' <summary>
    ''' Reports article prices for the date Datum, or with Istorijat the price history up to
    ''' DatumDo. Optional filters cover article range, group, subgroup, brand, supplier and five
    ''' extra attributes Drugo1..Drugo5, each paired with a KFDrugo D/N flag.
    ''' </summary>
    Public Shared Sub PrCenArtPer(ByVal EkranPrinter As String, _
                                 ByVal Datum As String, ByVal DatumDo As String, _
                                 ByVal VlIzl As VlezIzlez, _
                                 ByVal ArtOd As String, ByVal ArtDo As String, _
                                 ByVal Grupa As String, ByVal Podgrupa As String, _
                                 ByVal Brand As String, ByVal Dobav As String, _
                                 ByVal Sifra_Kup As String, _
                                 ByVal Podr As PodreduvanjeArtikli, _
                                 ByVal Istorijat As DaNe, _
                                 ByVal Drugo1 As String, ByVal Drugo2 As String, _
                                 ByVal Drugo3 As String, ByVal Drugo4 As String, _
                                 ByVal Drugo5 As String, _
                                 ByVal KFDrugo1 As DaNe, ByVal KFDrugo2 As DaNe, _
                                 ByVal KFDrugo3 As DaNe, ByVal KFDrugo4 As DaNe, _
                                 ByVal KFDrugo5 As DaNe)


        Dim cmdCenaAPer As New SqlClient.SqlCommand
        Dim KojIzvestaj As String = "crCenPoArtPer"
        ' Repname is the procedure that actually runs and changes to sp_Cenovnici_Istorija for
        ' history, but Repname1 keeps sp_Cenovnik_NaDatum and is the name given to IzvPreglMater
        ' in both cases.
        Dim Repname, Repname1 As String
        Repname = "sp_Cenovnik_NaDatum"
        Repname1 = "sp_Cenovnik_NaDatum"

        Dim Nazen As String = "PREGLED NA CENOVNIK NA ARTIKLI ZA PERIOD"
        Dim OpisVoIzv As String = ""
        ' CenaDobav, "IZLEZ" or "VLEZ", goes to the report constructor, and VlIzl1, "I" or "V",
        ' goes to the procedure; both come from VlIzl.
        Dim CenaDobav As String = "IZLEZ"


        Dim VlIzl1 As String = "I"

        ' TipCen is split by position: its first character becomes TipSifDob and its second
        ' becomes TipSifArt, so "XY" gives "X" and "Y", while a one-character value leaves
        ' TipSifArt as " ".
        Dim TProdCena As String = TekParam.ZemiStr("TipCen")
        Dim TipSifDob As String = ""
        Dim TipSifArt As String = " "
        Dim Podr1 As String = "S"
        ' Podreduvanje1 goes to the procedure and leaves "S" only for PoIme, while Podr1 goes to
        ' the report and also separates PoGrupa "G" and PoPodgrupa "P", so grouped orders are
        ' still sent to the procedure as "S".
        Dim Podreduvanje1 As String = "S"

        Dim pDr1 As String = "N" : Dim pDr2 As String = "N" : Dim pDr3 As String = "N" : Dim pDr4 As String = "N" : Dim pDr5 As String = "N"

        If KFDrugo1 = DaNe.Da Then pDr1 = "D"
        If KFDrugo2 = DaNe.Da Then pDr2 = "D"
        If KFDrugo3 = DaNe.Da Then pDr3 = "D"
        If KFDrugo4 = DaNe.Da Then pDr4 = "D"
        If KFDrugo5 = DaNe.Da Then pDr5 = "D"

        If Istorijat = DaNe.Da Then
            Repname = "sp_Cenovnici_Istorija"
            Nazen = "PREGLED NA CENOVNICI (istorijat)"
        End If

        If Podr = PodreduvanjeArtikli.PoIme Then
            Podr1 = "I"
            Podreduvanje1 = "I"
        ElseIf Podr = PodreduvanjeArtikli.PoGrupa Then
            Podr1 = "G"
        ElseIf Podr = PodreduvanjeArtikli.PoPodgrupa Then
            Podr1 = "P"
        End If

        If VlIzl = VlezIzlez.Vlez Then
            VlIzl1 = "V"
            CenaDobav = "VLEZ"
        End If

        ' The blank test uses the trimmed value, but Substring reads the raw one, so " Y" gives
        ' TipSifDob " ", which the next check then turns into "A".
        If TProdCena.Trim <> "" Then
            If TProdCena.Length >= 2 Then
                TipSifArt = TProdCena.Substring(1, 1)
            End If
            TipSifDob = TProdCena.Substring(0, 1)
        End If

        If TipSifDob.Trim = "" Then TipSifDob = "A"

        ' This header shows only the start date, even in history mode.
        OpisVoIzv = "Za datum: " & Konv.ObjVoDate(Datum)

        With cmdCenaAPer
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Repname
            ' TipSifArt is sent as @Tip_Sif_Kup and TipSifDob as @Tip_Sif_Art. Sifra_Kup is sent
            ' as it is, even when empty, not as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Sif_Kup", TipSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Kup_Gen", Sifra_Kup))
            ' The history procedure takes an end date instead of the supplier filter, so Dobav is
            ' ignored when Istorijat is set.
            If Istorijat = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatumDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dobav.Trim = "", DBNull.Value, Dobav)))
            End If


            ' Each Drugo value is either DBNull or converted with Konv.ObjVoInt; its KFADrugo flag
            ' is always sent as "D" or "N" below, even when the value is empty.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", Konv.ObjVoInt(Drugo5)))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@KFADrugo1", pDr1))
            .Parameters.Add(New SqlClient.SqlParameter("@KFADrugo2", pDr2))
            .Parameters.Add(New SqlClient.SqlParameter("@KFADrugo3", pDr3))
            .Parameters.Add(New SqlClient.SqlParameter("@KFADrugo4", pDr4))
            .Parameters.Add(New SqlClient.SqlParameter("@KFADrugo5", pDr5))


            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.ObjVoDate(Datum)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Sif_Art", TipSifDob))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzl1))
            .Parameters.Add(New SqlClient.SqlParameter("@Podr", Podreduvanje1))

            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If


            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                ' Here the brand is sent as @Sifra_Drg through Konv.ObjVoInt, not Convert.ToInt32
                ' as in CeniPoGOrged.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.ObjVoInt(Brand)))
            End If

        End With

        Dim T As New IzvPreglMater(KojIzvestaj, Repname1, Nazen, OpisVoIzv, CenaDobav)
        ' ImaFlaOpisi is set before FlaOpisi is filled, and both are set before PostTekRep and
        ' Startuvaj.
        T.ImaFlaOpisi = True
        Dim OZ As New IzvPreglOpisi

        Dim FlaOpisi() As String

        ' PopolniOpisi takes a long positional list in which only the article range, customer
        ' code, group, subgroup, brand and the five Drugo/KFDrugo pairs are filled. FlaOpisi
        ' starts unassigned, and whatever it holds after the call is given to T.FlaOpisi.
        IzvPreglOpisi.PopolniOpisi("", "", "", "", "", "", "", "", "", "", "", _
                                   ArtOd, ArtDo, Sifra_Kup, DaNe.Ne, "", DaNe.Ne, "", _
                                   DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", _
                                   Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", _
                                   "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", _
                                    DaNe.Ne, "", Drugo1, KFDrugo1, "", Drugo2, KFDrugo2, _
                                    "", Drugo3, KFDrugo3, "", Drugo4, KFDrugo4, "", _
                                    Drugo5, KFDrugo5, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                                    "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", _
                                    FlaOpisi, "", "")

        T.FlaOpisi = FlaOpisi

        T.Text = Nazen
        T.OutPutNa = EkranPrinter
        T.PostTekRep(cmdCenaAPer)
        ' The report gets the detailed order Podr1 ("S", "I", "G" or "P"), so it can group rows
        ' that the procedure only ordered by "S" or "I".
        T.Podreduvanje(Podr1)
        T.Startuvaj()

        ' As in CeniPoGOrged, the window is shown only for output targets "E" and "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            T.Show()
        End If
    End Sub

End Class
