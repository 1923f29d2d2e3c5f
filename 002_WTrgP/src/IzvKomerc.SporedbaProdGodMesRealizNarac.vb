' Holds two shared report launchers of IzvKomerc. Each turns filter values into parameters of a
' stored-procedure SqlCommand on the shared connection cn, using TekOpc.TimeOutGolem as the
' timeout. Each then builds an IzvPreglKomerc viewer with a title and description text and hands
' it the command through PostTekRep. It then configures the viewer and calls Startuvaj, in that
' order. The viewer is shown only when EkranPrinter is "E" or "G". Most empty filter strings are
' sent to the procedure as DBNull rather than as empty text.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Builds two description blocks for the viewer: strOpis from the Dob lookup and the
    ''' PrikaziPodatok label, and StrOpis1 from the KPod6, KPod7, APod6, APod7 and Divizija lookups.
    ''' It then maps every filter to a parameter of sp_Prod_Sporedba_Po_Godini_i_Meseci. The command
    ''' is not executed here; the viewer receives it and starts the report.
    ''' </summary>
    Public Shared Sub Sporedba_Prod_GodMes(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kup As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipDokProd As String, ByVal Brand As String, ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, ByVal APod6 As String, ByVal APod7 As String, ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, ByVal KPod6 As String, ByVal KPod7 As String, ByVal Gradovi As String, ByVal Regioni As String, ByVal SifTip As String, ByVal Tipkup As String, ByVal SifPat As String, ByVal KomercKako As String, ByVal Nivo As String, ByVal KlkGodNazad As Integer, ByVal GrpBy As String, ByVal PrikaziPodatok As String, ByVal BrDec As Integer, ByVal Dijagram As DaNe, ByVal SifZa As String, ByVal KojIzv As String, ByVal Dob As String, ByVal KFKomint As DaNe, ByVal Divizija As String)
        Dim cm As New SqlCommand, strOpis As String, StrOpis1 As String
        Dim ImeKomInt As String
        Dim IzvPreglKom As IzvPreglKomerc, IzvP As IzvPreglOpisi, FlaOpisi() As String
        Dim repfile As String, repName As String, spName As String, nazpecatenje As String, PromenetoVoTabelarenIzvestaj As String, PromenetoVoTabelarenIzvestaj1 As String
        Dim OpisPeriod As String, OpisPeriod1 As String, VrstaIzvestaj As String, VrtiSpored As String
        Dim FKupac As String
        Dim GreskaEnt As Greski, Naziv As String, Naziv1 As String, NivoNaCen As String
        'SO NOV SP 20.03.2006
        spName = "sp_Prod_Sporedba_Po_Godini_i_Meseci"
        repfile = "crSporedbaPoGod"
        ' strOpis and StrOpis1 start empty because the blocks below append to them with +=.
        ' VrstaIzvestaj "P" is later passed to the viewer as Orientacija.
        nazpecatenje = "PRODA@BA I SPOREDBA NA PRODA@BATA PO GODINI" : OpisPeriod = "S" : strOpis = "" : StrOpis1 = "" : VrstaIzvestaj = "P" : VrtiSpored = "" : FKupac = "N"

        ' KFKomint becomes a "D"/"N" text flag that is always sent as @KFSifra_Kup and is never
        ' DBNull.
        FKupac = "N" : If KFKomint = DaNe.Da Then FKupac = "D"
        ' The supplier line is added only when Podigni returns True. A code that is not found adds
        ' no text, but Dob is still sent as @Kto.
        If Dob <> "" Then
            Dim IzbKom As New BazaKomint
            If IzbKom.Podigni(Dob, PodigniOpcii.Postoecki, GreskaEnt) Then strOpis += "Dobavuva~: " + Dob + " " + IzbKom.ImeKup
        End If

        ' Only "K" and "B" add a label line. Any other PrikaziPodatok value adds nothing but is
        ' still passed unchanged as @Prikazi.
        If PrikaziPodatok = "K" Then
            strOpis += vbNewLine + "KOMINTENT"
        ElseIf PrikaziPodatok = "B" Then
            strOpis += vbNewLine + "BREND KOL."
        End If

        ' KPod6 is assigned with = and starts StrOpis1, while every later lookup appends a line
        ' that begins with vbNewLine. If KPod6 is empty or not found, StrOpis1 begins with a
        ' newline, which the Trim at the viewer constructor removes.
        If KPod6 <> "" Then
            Dim kd6 As New BazaKDrugo6
            If kd6.Podigni(KPod6, PodigniOpcii.Postoecki, GreskaEnt) Then StrOpis1 = KPod6 + "  " + kd6.Ime
        End If
        If KPod7 <> "" Then
            Dim kd7 As New BazaKDrugo7
            If kd7.Podigni(KPod7, PodigniOpcii.Postoecki, GreskaEnt) Then StrOpis1 += vbNewLine + (KPod7 + "  " + kd7.Ime).Trim
        End If
        If APod6 <> "" Then
            ' KoeDrugo must be set before Podigni; it is how the same BazaDrugoX class serves both
            ' the APod6 lookup ("6") and the APod7 lookup ("7").
            Dim ts As New BazaDrugoX
            ts.KoeDrugo = "6"
            If ts.Podigni(APod6, PodigniOpcii.Postoecki, GreskaEnt) Then StrOpis1 += vbNewLine + (APod6 + " " + ts.Ime).Trim
        End If
        If APod7 <> "" Then
            Dim ps As New BazaDrugoX
            ps.KoeDrugo = "7"
            If ps.Podigni(APod7, PodigniOpcii.Postoecki, GreskaEnt) Then StrOpis1 += vbNewLine + (APod7 + " " + ps.Ime).Trim
        End If
        If Divizija <> "" Then
            Dim vv1 As New BazaDivizii
            If vv1.Podigni(Divizija, PodigniOpcii.Postoecki, GreskaEnt) Then StrOpis1 += vbNewLine + ("Divizija: " + Divizija + " " + vv1.Ime).Trim
        End If
        ' GrpBy only picks the caption passed to SporedbaGod. An unlisted code leaves VrtiSpored
        ' empty, while GrpBy itself is still sent raw as @VratiSto.
        If GrpBy = "A" Then
            VrtiSpored = "Artikal"
        ElseIf GrpBy = "P" Then
            VrtiSpored = "Podgrupa"
        ElseIf GrpBy = "B" Then
            VrtiSpored = "Brend"
        ElseIf GrpBy = "G" Then
            VrtiSpored = "Podelba na artikal 1"
        ElseIf GrpBy = "M" Then
            VrtiSpored = "Mesec"
        ElseIf GrpBy = "D" Then
            VrtiSpored = "Datum"
        ElseIf GrpBy = "O" Then
            VrtiSpored = "Org. edinica"
        ElseIf GrpBy = "4" Then
            VrtiSpored = "Pod. na artikal 4 i 5"
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = spName
            ' IIf is an ordinary function, so both branches are evaluated. Konv.ObjVoInt runs even
            ' when the string is empty, and its result is then discarded in favour of DBNull. The
            ' same holds for every numeric filter below.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' Both dates are required here. Convert.ToDateTime throws a FormatException for an
            ' empty or unparsable string before the viewer is created.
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
            .Parameters.Add(New SqlParameter("@KFSifra_Kup", FKupac))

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
            ' KlkGodNazad, GrpBy, PrikaziPodatok and SifZa are passed as they are, with no
            ' empty-to-DBNull mapping.
            .Parameters.Add(New SqlParameter("@KolkuGodNazad", KlkGodNazad))
            .Parameters.Add(New SqlParameter("@VratiSto", GrpBy))
            .Parameters.Add(New SqlParameter("@Prikazi", PrikaziPodatok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, Divizija)))

        End With

        ' ImaFlaOpisi is set right after construction. The FlaOpisi array is read back after
        ' PopolniOpisi and assigned to the viewer.
        IzvPreglKom = New IzvPreglKomerc(repfile, spName, nazpecatenje, strOpis.Trim, StrOpis1.Trim)
        IzvPreglKom.ImaFlaOpisi = True
        IzvP = New IzvPreglOpisi
        ' The long positional list must match the PopolniOpisi signature exactly. The unused slots
        ' are filled with "" or DaNe.Ne, so shifting any argument would feed values into the wrong
        ' description slot.
        IzvP.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, Kup, KFKomint, "", _
                DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", Tipkup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, _
                DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, Regioni, DaNe.Ne, "", _
                APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        IzvPreglKom.FlaOpisi = FlaOpisi
        IzvPreglKom.Text = nazpecatenje : IzvPreglKom.OutPutNa = EkranPrinter
        IzvPreglKom.Orientacija = VrstaIzvestaj
        ' The command must reach the viewer through PostTekRep before SporedbaGod and Startuvaj
        ' are called.
        IzvPreglKom.PostTekRep(cm)
        ' Only the year part of DatDo is passed as the base year, together with the VrtiSpored
        ' caption, BrDec and the "N" flag.
        IzvPreglKom.SporedbaGod(Convert.ToDateTime(DatDo).Year, VrtiSpored, BrDec, "N")
        ' Only KojIzv "P5" is forwarded to Startuvaj. Every other value uses the parameterless
        ' overload.
        If KojIzv = "P5" Then
            IzvPreglKom.Startuvaj(KojIzv)
        Else
            IzvPreglKom.Startuvaj()
        End If
        ' For any other EkranPrinter value the viewer is started but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPreglKom.Show()
    End Sub

    ''' <summary>
    ''' Converts three DaNe switches into text flags for sp_Realiz_Naracki and the viewer. Here the
    ''' dates are optional, unlike in Sporedba_Prod_GodMes.
    ''' </summary>
    Public Shared Sub RealizNaracPoDen(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal SifNar As String, ByVal Realizirani As DaNe, ByVal PoDok As DaNe, ByVal Stavki As DaNe)
        Dim cm As New SqlCommand, StrOpis As String
        Dim IzvPreglKom As IzvPreglKomerc
        Dim repfile As String, repName As String, spName As String, nazpecatenje As String, OpisPeriod As String
        Dim Stav As String, PoDokS As String, Real As String
        Dim PodvDod As String

        repfile = "crRealizNaracDni" : spName = "sp_Realiz_Naracki" : nazpecatenje = "REALIZACIJA NA NARA^KI"
        ' The defaults mean: items shown (Stav "D"), @StavkiArt "D", no realization filter, and an
        ' empty argument for Startuvaj.
        StrOpis = "" : OpisPeriod = "" : Stav = "D" : PoDokS = "D" : Real = "" : PodvDod = ""

        If Stavki = DaNe.Ne Then Stav = "N"
        ' In a single-line If, every statement after Then is conditional. PoDok = Da therefore
        ' both flips PoDokS to "N" and sets PodvDod to "D", so one switch drives two outputs with
        ' opposite letters.
        If PoDok = DaNe.Da Then PoDokS = "N" : PodvDod = "D"

        ' Only Da or Ne sets Real. Any other value leaves Real empty, so @Realizirani is sent as
        ' DBNull and no status line is written.
        If Realizirani = DaNe.Da Then
            Real = "D" : StrOpis = "Realizirani"
        ElseIf Realizirani = DaNe.Ne Then
            Real = "N" : StrOpis = "Nerealizirani"
        End If

        ' When no status line exists, StrOpis starts with vbNewLine; the Trim at the constructor
        ' drops it.
        If SifNar <> "" Then StrOpis += vbNewLine + "Nara~ki: " + SifNar

        ' The period text is built only when DatOd is set, although it also formats DatDo. Its
        ' trailing newline is removed by the Trim at the constructor.
        If DatOd <> "" Then OpisPeriod = " od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo) + vbNewLine

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = spName
            ' Empty dates go out as DBNull, so Convert.ToDateTime is never called on an empty
            ' string here.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Convert.ToDateTime(DatDo)))
            End If

            If SifNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nar", SifNar))
            End If

            If Real = "" Then
                .Parameters.Add(New SqlParameter("@Realizirani", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Realizirani", Real))
            End If

            ' @StavkiArt receives PoDokS, which is driven by PoDok, and not Stav, which is driven
            ' by Stavki. Stav only reaches the viewer through Prikazi.
            .Parameters.Add(New SqlParameter("@StavkiArt", PoDokS))

        End With

        IzvPreglKom = New IzvPreglKomerc(repfile, spName, nazpecatenje, StrOpis.Trim, OpisPeriod.Trim)
        IzvPreglKom.Text = nazpecatenje : IzvPreglKom.OutPutNa = EkranPrinter
        IzvPreglKom.PostTekRep(cm)
        ' Prikazi must receive the item flag before Startuvaj is called with PodvDod, which is "D"
        ' only in per-document mode.
        IzvPreglKom.Prikazi(Stav)
        IzvPreglKom.Startuvaj(PodvDod)
        ' Display follows the same rule as the other launcher: only "E" or "G" opens the viewer
        ' window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPreglKom.Show()

    End Sub

End Class
