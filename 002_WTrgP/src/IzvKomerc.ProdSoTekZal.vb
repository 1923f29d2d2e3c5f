' Builds and opens a report of sales alongside current stock. One shared routine turns the
' caller's enum choices into single-letter codes and a layout name. It packs every filter into the
' parameters of one stored-procedure command. It then gives that command to a report object, which
' receives the command, is set to a stock layout, is started and is optionally shown, in that
' order. The only state is local: the codes worked out at the top feed both the procedure
' parameters and the report-object calls below.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports WTrgP.modPrv


Partial Public Class IzvKomerc


#Region "Prod, Zal "

    ''' <summary>
    ''' Every filter arrives as a string in which "" means no filter, and each such empty string
    ''' reaches the procedure as DBNull. Non-empty codes are converted with ObjVoInt, dates with
    ''' ObjVoDate, and the rest are sent as text. EkranPrinter decides whether the form is shown at
    ''' the end.
    ''' </summary>
    Public Shared Sub ProdSoTekZal(ByVal EkranPrinter As String, _
                                   ByVal OrgEd As String, ByVal KoiOE As String, _
                                   ByVal DatOd As String, ByVal DatDo As String, _
                                   ByVal ArtOd As String, ByVal ArtDo As String, _
                                     ByVal KupOd As String, ByVal KupDo As String, _
                                     ByVal Podred As PodreduvanjeKomerc, _
                                     ByVal Dobav As String, ByVal Grupa As String, _
                                     ByVal Podgr As String, ByVal Lokac As String, _
                                    ByVal TipKup As String, _
                                   ByVal Brand As String, ByVal Pod1 As String, _
                                   ByVal Pod2 As String, ByVal ZBrand As String, _
                                   ByVal Gradovi As String, ByVal Pat As String, _
                                   ByVal Objekti As String, _
                                     ByVal TipDokProd As String, ByVal Pod3 As String, _
                                   ByVal Pod4 As String, _
                                   ByVal Pod5 As String, _
                                   ByVal SifTip As String, _
                                   ByVal Regioni As String, ByVal Drugo1 As String, _
                                   ByVal Drugo2 As String, ByVal Drugo3 As String, _
                                   ByVal Drugo4 As String, ByVal Drugo5 As String, _
                                     ByVal PocnuvaSo As DaNe, _
                                     ByVal Posr As String, ByVal PoKojDatum As String, _
                                     ByVal PodgCena As KojaCena, _
                                     ByVal KomercKako As String, ByVal GrpBy As GrupirajPo, _
                                     ByVal PrikArt As DaNe, _
                                     ByVal VklPren As DaNe, _
                                     ByVal TipDokPren As String, _
                                     ByVal Divizija As String)

        Dim Cmd As New SqlCommand
        Dim RepProdsoTekZal As IzvPreglKomerc
        Dim vP, TipKomerc As String

        Dim imeSp, imeIzv As String
        Dim Greska As Greski

        Dim izges As String
        Dim PrikVo As String
        Dim Opisi As IzvPreglOpisi
        Dim P_Town, Kriteriumi As String
        Dim IzvorReplace As String
        Dim PrikArtVoIA As String
        Dim VklPrenVoIA As String
        Dim FlaOp() As String

        ' These are defaults for when no option below applies: the base layout, sort letter "S",
        ' display letter "A", price code "1", and "N" for both the article-detail and transfer
        ' flags.
        imeSp = "sp_Prod_ArtBrendKto"
        imeIzv = "crProdSoTekZal"
        TipKomerc = UCase(modPrv.resOpisi.GetStrRob("rt-prod_sozal"))
        izges = "S"
        Kriteriumi = ""
        P_Town = ""
        PrikVo = "A"
        PrikArtVoIA = "N"
        vP = "1"
        VklPrenVoIA = "N"


        ' The grouping choice maps to one letter for @PrikaziPo. For example, PoBrand gives "B".
        ' Any grouping not listed keeps "A".
        If GrpBy = GrupirajPo.PoKomint Then
            PrikVo = "D"
        ElseIf GrpBy = GrupirajPo.PoBrand Then
            PrikVo = "B"
        ElseIf GrpBy = GrupirajPo.PoGrupa Then
            PrikVo = "G"
        ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            PrikVo = "P"
        End If

        If PrikArt = DaNe.Da Then
            PrikArtVoIA = "D"
        End If

        ' The sort choice sets the letter later passed to ProdIZaliha or ProdIZaliha2. With
        ' article details on, it also picks the grouped layout. PoIme and the fallback branch use
        ' crProdSoTekZalGrpA, while value and stock sorting use crProdSoTekZalGrp. The fallback
        ' keeps izges "S". For example, PoZaliha with PrikArt = Da gives izges "Z" and imeIzv
        ' "crProdSoTekZalGrp".
        If Podred = PodreduvanjeKomerc.PoIme Then
            izges = "A"
            If PrikArt = DaNe.Da Then
                imeIzv = "crProdSoTekZalGrpA"
            End If
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            izges = "V"
            If PrikArt = DaNe.Da Then
                imeIzv = "crProdSoTekZalGrp"
            End If
        ElseIf Podred = PodreduvanjeKomerc.PoZaliha Then
            izges = "Z"
            If PrikArt = DaNe.Da Then
                imeIzv = "crProdSoTekZalGrp"
            End If
        Else
            If PrikArt = DaNe.Da Then
                imeIzv = "crProdSoTekZalGrpA"
            End If
        End If


        ' 3=opt ; 2=sopust

        If PodgCena = KojaCena.Osnovna Then
            ' DeviznaNPS maps to "4". Any price choice not listed leaves vP at "1".
            vP = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            vP = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            vP = "4"
        End If

        ' Including transfers sets the flag sent as @VkluciPrenosnici. It also puts the chosen
        ' transfer document types into the criteria text printed on the report.
        If VklPren = DaNe.Da Then
            VklPrenVoIA = "D"
            Kriteriumi = "Tip dok. prenosnici: " & TipDokPren
        End If


        ' The division's name is added only when the lookup succeeds. A failed lookup leaves
        ' P_Town empty, while the code is still sent as @Sifra_Div. The leading line break added
        ' here is removed by the Trim call when the report object is built.
        If Divizija <> "" Then
            Dim bd As New BazaDivizii
            If bd.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) Then
                P_Town &= vbCrLf & Divizija & " " & bd.Ime
            End If

        End If

        With Cmd
            .Connection = cn
            ' A large timeout comes from TekOpc, because a single procedure call does all the
            ' aggregation.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSp

            ' IIf evaluates both branches, so ObjVoInt (and ObjVoDate below) runs even on an empty
            ' string. Its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))


            .Parameters.Add(New SqlParameter("@Pod1", IIf(Pod1 = "", DBNull.Value, ObjVoInt(Pod1))))
            .Parameters.Add(New SqlParameter("@Pod2", IIf(Pod2 = "", DBNull.Value, ObjVoInt(Pod2))))
            .Parameters.Add(New SqlParameter("@Pod3", IIf(Pod3 = "", DBNull.Value, ObjVoInt(Pod3))))
            .Parameters.Add(New SqlParameter("@Pod4", IIf(Pod4 = "", DBNull.Value, ObjVoInt(Pod4))))
            .Parameters.Add(New SqlParameter("@Pod5", IIf(Pod5 = "", DBNull.Value, ObjVoInt(Pod5))))

            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(Drugo1 = "", DBNull.Value, ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(Drugo2 = "", DBNull.Value, ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(Drugo3 = "", DBNull.Value, ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(Drugo4 = "", DBNull.Value, ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(Drugo5 = "", DBNull.Value, ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, ObjVoInt(SifTip))))

            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))


            ' PoKojDatum is the one filter sent unchanged. It never becomes DBNull, even when it
            ' is empty.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))


            ' Article, customer, intermediary, supplier, group and location codes are sent as raw
            ' text with no numeric conversion.
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlParameter("@Posrednik", IIf(Posr = "", DBNull.Value, Posr)))

            .Parameters.Add(New SqlParameter("@Kto", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))

            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_ZBrand", IIf(ZBrand = "", DBNull.Value, ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(Objekti = "", DBNull.Value, ObjVoInt(Objekti))))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            ' When PocnuvaSo is not Da, no @PocnuvaSo parameter is added to the command at all.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
            End If
            ' These four values are the codes derived at the top, so any change to those mappings
            ' changes what the procedure receives.
            .Parameters.Add(New SqlParameter("@KojaCena", vP))
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlParameter("@PrikaziPo", PrikVo))
            .Parameters.Add(New SqlParameter("@PrikaziArt", PrikArtVoIA))
            .Parameters.Add(New SqlParameter("@VkluciPrenosnici", VklPrenVoIA))
            .Parameters.Add(New SqlParameter("@TipDokPrenos", IIf(TipDokPren = "", DBNull.Value, TipDokPren)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, ObjVoInt(Divizija))))


        End With


        ' The report object receives the layout name, the procedure name, the title text and both
        ' trimmed descriptive strings.
        RepProdsoTekZal = New IzvPreglKomerc(imeIzv, imeSp, TipKomerc, Kriteriumi.Trim, P_Town.Trim)

        With RepProdsoTekZal
            .ImaFlaOpisi = True

            Opisi = New IzvPreglOpisi
            ' Most positions get "" or DaNe.Ne, and only the filters this report supports are
            ' passed on. FlaOp is declared without content before this call and is assigned to
            ' FlaOpisi right after it.
            Opisi.PopolniOpisi(OrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", _
                                   DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, _
                                   TipKup, "", "", TipDokProd, "", "", "", _
                                   Brand, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, _
                                  DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", _
                                   Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, _
                                   Regioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, _
                                   KomercKako, "", Posr, vP, "", "", "", DaNe.Ne, "", FlaOp, "", "")

            .FlaOpisi = FlaOp

            .Text = TipKomerc

            .OutPutNa = EkranPrinter


            ' The command is posted first, then the stock layout is chosen. ProdIZaliha2 also gets
            ' the article-detail flag, which is always "D" on that branch.
            .PostTekRep(Cmd)
            If PrikArt = DaNe.Da Then
                .ProdIZaliha2(izges, PrikArtVoIA)
            Else
                .ProdIZaliha(izges)
            End If


            ' Startuvaj gets "art" only when article details are shown, and "" otherwise.
            IzvorReplace = ""
            If PrikArtVoIA = "D" Then
                IzvorReplace = "art"
            End If

            .Startuvaj(IzvorReplace)


            ' The form is shown only for "E" or "G". Any other output value skips Show here.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                .Show()
            End If
        End With


    End Sub

#End Region

End Class
