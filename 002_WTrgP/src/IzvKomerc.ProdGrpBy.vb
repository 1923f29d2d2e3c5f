' Prepares a sales report for a period, grouped by customer divisions. It turns the filter
' arguments into parameters for a stored procedure and looks up display names for the two optional
' codes Pod6 and Pod7. It also fills an array of filter descriptions and passes all of this to an
' IzvPreglKomerc form. This method only sets up the command; the form gets it through PostTekRep
' and is then configured and started. The form is shown only when the output target is "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every string filter treats an empty string as "no filter", and the matching stored procedure
    ''' parameter then receives DBNull.
    ''' </summary>
    Public Shared Sub ProdGrpBy(ByVal EkranPrinter As String, _
                               ByVal OrgEd As String, _
                               ByVal KoiOE As String, _
                               ByVal DatOd As String, _
                               ByVal DatDo As String, _
                               ByVal ArtOd As String, _
                               ByVal ArtDo As String, _
                               ByVal KupOd As String, _
                               ByVal KupDo As String, _
                               ByVal Podred As PodreduvanjeKomerc, _
                               ByVal Konto As String, _
                               ByVal Grupa As String, _
                               ByVal Podgr As String, _
                               ByVal Lokac As String, _
                               ByVal TipKup As String, _
                               ByVal Brand As String, _
                               ByVal Nivo As String, _
                               ByVal Pod1 As String, _
                               ByVal Pod2 As String, _
                               ByVal Razbij As DaNe, _
                               ByVal Pod3 As String, _
                               ByVal Pod4 As String, _
                               ByVal Pod5 As String, _
                               ByVal SifTip As String, _
                               ByVal Regioni As String, _
                               ByVal Gradovi As String, _
                               ByVal PoRedovi As String, _
                               ByVal PodgCena As KojaCena, _
                               ByVal TipDokProd As String, _
                               ByVal KoiPrik As String, _
                               ByVal Pod6 As String, _
                               ByVal Pod7 As String)
        Dim RepIme As String
        Dim Funk As New System.Data.SqlClient.SqlCommand
        Dim frm As IzvPreglKomerc
        Dim cit, PripGrup1, PripGrup2, pogl, Apostr As String
        Dim FlaOpisi() As String
        Dim BK6 As BazaKDrugo6
        Dim BK7 As BazaKDrugo7
        Dim Gr As Greski
        Dim cenaProd As String
        Dim Podred1 As String
        ' The stored procedure name is used both as the command text and as a constructor argument
        ' of the report form.
        Podred1 = "sp_ProdPoKup_PoPodelbi"


        RepIme = "crProdGrpByFiltri"
        cit = "PRODA@BA VO PERIOD"

        pogl = "S"
        PripGrup1 = ""
        PripGrup2 = ""
        Apostr = "D"
        ' Price choice code: Osnovna gives "3", SoRabat gives "2", DeviznaNPS gives "4", and any
        ' other KojaCena keeps "1". It goes to the description filler and to the form, not to the
        ' stored procedure.
        cenaProd = "1"

        If PodgCena = KojaCena.Osnovna Then
            cenaProd = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            cenaProd = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            cenaProd = "4"
        End If

        ' pogl stays "S" unless ordering is by name, which gives "A".
        If Podred = PodreduvanjeKomerc.PoIme Then pogl = "A"
        ' Apostr is "D" unless Razbij is Ne. It is sent as @RazbijSostav and also passed to the
        ' description filler.
        If Razbij = DaNe.Ne Then Apostr = "N"

        ' PripGrup1 becomes header text. For example, Pod6 "12" whose record is found gives "12  "
        ' followed by its Ime. If the lookup fails, the name is left out but Pod6 still filters
        ' the query. PripGrup2 stays empty.
        If Pod6 <> "" Then
            BK6 = New BazaKDrugo6
            If BK6.Podigni(Pod6, PodigniOpcii.Postoecki, Gr) Then
                PripGrup1 = PripGrup1 & Pod6 & "  " & BK6.Ime
            End If
        End If

        ' Pod7 is added after a line break, so when Pod6 is empty the header text starts with a
        ' blank line.
        If Pod7 <> "" Then
            BK7 = New BazaKDrugo7
            If BK7.Podigni(Pod7, PodigniOpcii.Postoecki, Gr) Then
                PripGrup1 = PripGrup1 & vbNewLine & Pod7 & "  " & BK7.Ime
            End If
        End If

        With Funk
            .Connection = cn
            ' Grouped sales queries can run long, so the command uses the larger timeout from
            ' TekOpc instead of the default.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Podred1
            .Parameters.Add(New SqlParameter("@PodelKup", PoRedovi))
            .Parameters.Add(New SqlParameter("@RazbijSostav", Apostr))
            ' VB's IIf evaluates both branches. Konv.ObjVoInt and Konv.ObjVoDate therefore run
            ' even when the argument is empty; only the result is replaced with DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            ' The division codes Pod1 to Pod7, Brand, SifTip and OrgEd are converted to integers.
            ' The other filters are sent as their raw text.
            .Parameters.Add(New SqlParameter("@Pod1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1))))
            .Parameters.Add(New SqlParameter("@Pod2", IIf(Pod2 = "", DBNull.Value, Konv.ObjVoInt(Pod2))))
            .Parameters.Add(New SqlParameter("@Pod3", IIf(Pod3 = "", DBNull.Value, Konv.ObjVoInt(Pod3))))
            .Parameters.Add(New SqlParameter("@Pod4", IIf(Pod4 = "", DBNull.Value, Konv.ObjVoInt(Pod4))))
            .Parameters.Add(New SqlParameter("@Pod5", IIf(Pod5 = "", DBNull.Value, Konv.ObjVoInt(Pod5))))
            .Parameters.Add(New SqlParameter("@Pod6", IIf(Pod6 = "", DBNull.Value, Konv.ObjVoInt(Pod6))))
            .Parameters.Add(New SqlParameter("@Pod7", IIf(Pod7 = "", DBNull.Value, Konv.ObjVoInt(Pod7))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Konto = "", DBNull.Value, Konto)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))

        End With

        frm = New IzvPreglKomerc(RepIme, Podred1, cit, PripGrup1, PripGrup2)
        frm.ImaFlaOpisi = True

        Dim frmOpisi As New IzvPreglOpisi
        ' FlaOpisi is passed in without being initialised, and the next step gives it to the form.
        ' The form therefore gets whatever array this call leaves in it. Pod6 and Pod7 are not
        ' among the arguments, so the descriptions do not mention them.
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", Apostr, "", "", "", "", cenaProd, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")

        frm.FlaOpisi = FlaOpisi

        frm.Text = cit
        frm.OutPutNa = EkranPrinter
        ' The form must receive the prepared command before ProdGrpBy and Startuvaj run, because
        ' those later calls work with the report already set up.
        frm.PostTekRep(Funk)

        frm.ProdGrpBy(pogl, cenaProd, KoiPrik)
        frm.Startuvaj()

        ' For any other output target, the report is started but the form is never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If

    End Sub
End Class
