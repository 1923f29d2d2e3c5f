' Builds a daily distributor sales report and hands it to a report form. The filter arguments are
' used three ways. They become header text lines. They fill a stored-procedure command for the
' main report (sp_ProdPoDok). They fill a second command for a subreport (sp_NeuspesnaProdazba).
' Almost every text filter follows one rule: an empty string means "no filter" and is sent as
' DBNull, otherwise the value is sent, converted to a number or date where the parameter needs
' one. The form gets its title lines, main command, extra header lines and subreport command
' before Startuvaj runs, and only then is it shown.
Option Strict Off
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Nothing is read from the database here; both commands are only configured and passed to the
    ''' form. EkranPrinter selects output: "E" or "G" also shows the form, while any other value
    ''' only calls Startuvaj. KomObj and Podred are enums that are reduced to one-letter codes
    ''' before reaching the procedure.
    ''' </summary>
    Public Shared Sub DnIzvDistr(ByVal EkranPrinter As String, _
    ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
    ByVal DatOd As String, ByVal DatDo As String, _
    ByVal ArtOd As String, ByVal ArtDo As String, _
    ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As WTrgP.PodreduvanjeKomerc, _
    ByVal Grupa As String, _
    ByVal Podgr As String, _
    ByVal Lokac As String, _
    ByVal TipKup As String, ByVal KomObj As KomintObjekt, ByVal Brand As String, _
    ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal KoiGradovi As String, ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, _
    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal SifDok As String)

        ' The main report command. It is never opened or executed in this method; PostTekRep
        ' receives it fully parameterised.
        Dim cmd As SqlCommand = New SqlCommand
        Dim gl_Komint_Kobj As String
        Dim gl_Podred As String
        ' The header lines l1 and l3 to l7 take the six sInfo entries in order. l1 and l3 go to
        ' the form constructor, and l4 to l7 go to Opis3456.
        Dim l1 As String = ""
        Dim l3 As String = ""
        Dim l4 As String = ""
        Dim l5 As String = ""
        Dim l6 As String = ""
        Dim l7 As String = ""

        Dim Orientacija As String = "L"
        Dim cmdSub As System.Data.SqlClient.SqlCommand

        Dim NazivRep As String = "crDnIzvDistr"
        Dim StoredProcPrim As String = "sp_ProdPoDok"
        Dim Forma As IzvPreglKomerc

        ' Sort code: "A" when Podred is PoIme, otherwise it stays "S". For example, any other
        ' PodreduvanjeKomerc value sends @Podred = "S".
        gl_Podred = "S"
        ' Only KomintObjekt.Objekt gives "O"; every other value gives "K".
        If KomObj = KomintObjekt.Objekt Then
            gl_Komint_Kobj = "O"
        Else
            gl_Komint_Kobj = "K"
        End If
        If Podred = PodreduvanjeKomerc.PoIme Then
            gl_Podred = "A"
        End If
        ' Header text is built from the filters passed here. Pod3 to Pod5, SifTip, Regioni, the
        ' Drugo values and SifDok are passed as empty strings or left out, so they add nothing
        ' through this call. Koment and sInfo are not declared in this method, and sInfo is read
        ' only after DajKoment and PolniKoment have run.
        DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, "", Grupa, _
        Podgr, TipKup, Brand, Pod1, Pod2, "", "", "", "", "", "", "", Lokac, KoiGradovi, "", _
        "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)
        l1 = sInfo(0)
        l3 = sInfo(1)
        l4 = sInfo(2)
        l5 = sInfo(3)
        l6 = sInfo(4)
        l7 = sInfo(5)

        'tip dok

        If SifDok <> "" Then
            l6 = l6 & vbNewLine & "Tipovi dokumenti - proda`ba: " & SifDok
        End If

        ' With CommandType.StoredProcedure, SqlClient matches parameters by name, not by the order
        ' they are added. Each name must exist in sp_ProdPoDok.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            .CommandText = StoredProcPrim

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The organisational unit code is converted with Konv.ObjVoInt. Pod1 to Pod5,
                ' SifTip and Brand use Konv.TxtVoInt16 in this command. The subreport command
                ' below uses Konv.ObjVoInt for the same inputs, so a change to one conversion
                ' should be checked against the other.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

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

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException
                ' for text it cannot read. The subreport uses Konv.ObjVoDate for the same dates
                ' instead.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If


            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' PoKojDatum is the one filter passed unchanged, even when empty, rather than being
            ' turned into DBNull.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))


            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                ' Article and customer bounds are sent as text, so any range comparison is done on
                ' strings inside the procedure.
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If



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

            If gl_Podred = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", gl_Podred))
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

            If gl_Komint_Kobj = "" Then
                .Parameters.Add(New SqlParameter("@Komint_Kobj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Kobj", gl_Komint_Kobj))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If


            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand goes to @Sifra_Brand as a 16-bit value here, but as ObjVoInt in the
                ' subreport.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            ' Document types are sent as the raw string; SifDok also feeds the extra header line
            ' added above.
            If SifDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok))
            End If
        End With

        ' The constructor receives the report name, the procedure name, the title and the first
        ' two header lines. The remaining four lines are supplied through Opis3456 after the main
        ' command is attached.
        Forma = New IzvPreglKomerc(NazivRep, StoredProcPrim, "DNEVEN IZVE[TAJ ZA DISTRIBUTER", l1, l3)
        Forma.Text = "DNEVEN IZVE[TAJ ZA DISTRIBUTER"
        ' EkranPrinter is also stored on the form as OutPutNa, and the fixed Orientacija value "L"
        ' is assigned with it.
        Forma.OutPutNa = EkranPrinter
        Forma.Orientacija = Orientacija
        Forma.PostTekRep(cmd)
        Forma.Opis3456(l4, l5, l6, l7)

        ' The subreport command uses the same connection and timeout as the main one. It has no
        ' @Podred or @Komint_Kobj parameters. Its names differ from the main command's for the
        ' same inputs: @KPod1 to @KPod5, @ADrugo1 to @ADrugo5, and @TipKup instead of @Tipkup.
        cmdSub = New System.Data.SqlClient.SqlCommand
        With cmdSub
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            .CommandText = "sp_NeuspesnaProdazba"

            ' IIf returns Object, so the chosen value, either DBNull or the converted filter, goes
            ' into the SqlParameter(String, Object) overload. For example, SifOrgEd = "12" sends
            ' the ObjVoInt result, and "" sends DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(SifOrgEd = "", DBNull.Value, Konv.ObjVoInt(SifOrgEd))))

            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOrgEd = "", DBNull.Value, KoiOrgEd)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))

            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))

            .Parameters.Add(New SqlParameter("@KPod1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(Pod2 = "", DBNull.Value, Konv.ObjVoInt(Pod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(Pod3 = "", DBNull.Value, Konv.ObjVoInt(Pod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(Pod4 = "", DBNull.Value, Konv.ObjVoInt(Pod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(Pod5 = "", DBNull.Value, Konv.ObjVoInt(Pod5))))
            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))

            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(KoiGradovi = "", DBNull.Value, KoiGradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))

            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            ' As in the main command, PoKojDatum is passed through without an empty-string check.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(SifDok = "", DBNull.Value, SifDok)))
            ' The subreport is attached only after every parameter has been added, and it is
            ' registered under the procedure name used for its CommandText.
            Forma.PostSubReport(cmdSub, "sp_NeuspesnaProdazba")
        End With
        ' Startuvaj runs after both the main command and the subreport command are attached, and
        ' for every EkranPrinter value.
        Forma.Startuvaj()
        ' Only "E" and "G" display the form. For any other value the form is started but Show is
        ' not called here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Forma.Show()
        End If

    End Sub

End Class
