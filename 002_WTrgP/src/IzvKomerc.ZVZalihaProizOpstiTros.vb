' Launches three reports, each run through a stored procedure: stock or production by month,
' general costs for an org unit and month, and sales and collections by subgroup. Each method
' turns its filter arguments into parameters on a `SqlCommand` over `cn`, sending `DBNull` for
' empty filters. It then builds an `IzvPreglKomerc` form, hands it the command through
' `PostTekRep` and runs it with `Startuvaj`. A missing required input shows a message through
' `Msg.Por` and returns before any command is built. The form is shown only when the output target
' is "E" or "G".
Imports WTrgP.modPrv

Partial Public Class IzvKomerc

    Public Shared Sub ZV_Zaliha_Proiz_PoMes(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, _
        ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal KFLok As DaNe, ByVal Brand As String, ByVal ZbBrand As String, ByVal PrikIskl As DaNe, ByVal Drugo1 As String, _
        ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal SifTar As String, ByVal God As String, ByVal Danok As DaNe, ByVal GrpBy As GrupirajPo, _
        ByVal Zaliha As DaNe)
        Dim cmdIzvestaj As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglKomerc
        Dim FrmOp As IzvPreglOpisi
        Dim ImeRep, StrFil, StrTab, StrKup, NazivRep As String
        Dim FlaOpisi() As String
        Dim gRez As Greski
        Dim StrIskl, StrKFLok As String
        Dim StrDanok, StrVratiSto As String
        ' These defaults describe the stock report; they are overwritten below when `Zaliha` is
        ' Ne, so production mode needs no separate branch for the rest of setup.
        ImeRep = "crInternaRealiz_ZV"
        StrTab = "sp_ZV_ZalihaPoMeseci"
        NazivRep = "Zaliha po meseci"
        StrFil = ""
        StrKup = ""
        StrKFLok = ""
        ' Flags use "D"/"N" strings. `StrIskl` is the inverse of `PrikIskl`: not showing excluded
        ' items sends "D" to `@Iskluci`.
        StrIskl = "N"
        StrDanok = "N"
        ' "P" unless grouping is by article, which gives "A". The same value goes to `@VratiSto`
        ' and to the form's `Prikazi` and `Startuvaj` calls, so the procedure and the form agree
        ' on the row shape.
        StrVratiSto = "P"
        If Zaliha = DaNe.Ne Then
            ImeRep = "crProizPoMes_ZV"
            StrTab = "sp_ZV_ProizvodstvoPoMeseci"
            NazivRep = "Proizvodstvo po meseci"
        Else
            ' Only stock mode needs an org unit or an org group, and at least one is enough.
            ' Trimming makes an all-blank entry count as missing.
            If OrgEd.Trim() = "" AndAlso GOrgEd.Trim() = "" Then
                Msg.Por("VnOrgEd")
                Exit Sub
            End If
        End If
        If PrikIskl = DaNe.Ne Then
            StrIskl = "D"
        End If
        If KFLok = DaNe.Da Then
            StrKFLok = "D"
        End If
        ' The tax flag is honoured only in stock mode. In production mode `StrDanok` stays "N",
        ' which is also what reaches `PopolniOpisi`.
        If Zaliha = DaNe.Da Then
            If Danok = DaNe.Da Then
                StrDanok = "D"
            End If
        End If
        If GrpBy = GrupirajPo.PoArtkl Then
            StrVratiSto = "A"
        End If
        ' A supplier filter adds a header line only when the partner record loads. If loading
        ' fails, `@Kto` is still sent but the header stays empty.
        If Konto <> "" Then
            Dim BazaK As New BazaKomint
            If BazaK.Podigni(Konto, PodigniOpcii.Postoecki, gRez) Then
                ' The trailing newline does not reach the header, because `StrKup` is trimmed when
                ' the form is built.
                StrKup = "Dobavuva~: " & Konto & " " & BazaK.ImeKup & vbNewLine
            End If
        End If
        With cmdIzvestaj
            .Connection = cn
            ' Uses the large timeout from the current options, since these procedures aggregate a
            ' whole year.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrTab
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", God))
            ' From here each optional filter follows one rule: an empty string becomes `DBNull`,
            ' otherwise the value is sent. The org unit is converted with `Konv.ObjVoInt`, while
            ' the org group is sent as text.
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", GOrgEd))
            End If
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
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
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
            If SifTar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", SifTar))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            ' This parameter is sent as "D" or `DBNull`, never as "N".
            If StrKFLok = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", StrKFLok))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", DBNull.Value))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' `Convert.ToInt32` throws `FormatException` on non-numeric text, so brand codes
                ' must be numeric. For example, "12" is sent as 12.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
            ' Always sent. Unlike the filters, it is never null and is either "D" or "N".
            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", StrIskl))
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@VratiSto", StrVratiSto))
            ' Only the stock procedure receives `@SoDDV`; the production procedure is called
            ' without it.
            If Zaliha = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", StrDanok))
            End If
        End With
        ' `StrFil` is always empty here. `StrKup` is trimmed, so "Dobavuva~: 100 Name" plus CRLF
        ' loses its CRLF.
        FrmPreg = New IzvPreglKomerc(ImeRep, StrTab, NazivRep, StrFil.Trim, StrKup.Trim)
        ' Flags the form to expect the description lines that `PopolniOpisi` produces below.
        FrmPreg.ImaFlaOpisi = True
        FrmOp = New IzvPreglOpisi()
        ' Builds the human-readable filter descriptions from the same inputs sent to the
        ' procedure. `FlaOpisi` goes in as the last argument, and the resulting array is then
        ' given to the form.
        IzvPreglOpisi.PopolniOpisi(OrgEd, , GOrgEd, , , , , , , , , ArtOd, ArtDo, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , Grupa, DaNe.Ne, , , DaNe.Ne, Podgrupa, , _
            DaNe.Ne, , , , , , , , Brand, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , ZbBrand, DaNe.Ne, , , DaNe.Ne, , Lokacija, KFLok, , _
            DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , Drugo1, DaNe.Ne, , Drugo2, DaNe.Ne, , Drugo3, DaNe.Ne, , Drugo4, DaNe.Ne, , Drugo5, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , , , , , , , , , , StrDanok, _
            SifTar, DaNe.Ne, , FlaOpisi)
        FrmPreg.FlaOpisi = FlaOpisi
        FrmPreg.Text = NazivRep
        FrmPreg.OutPutNa = EkranPrinter
        ' The production layout is printed in landscape; the stock layout keeps the form's
        ' default.
        If Zaliha = DaNe.Ne Then
            FrmPreg.Orientacija = "L"
        End If
        ' The command must be attached before `Prikazi` and `Startuvaj`, which use it to fetch the
        ' data.
        FrmPreg.PostTekRep(cmdIzvestaj)
        ' Only production mode calls `Prikazi` before starting.
        If Zaliha = DaNe.Ne Then
            FrmPreg.Prikazi(StrVratiSto)
        End If
        FrmPreg.Startuvaj(StrVratiSto)
        ' For any other output target the form is run but not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub
    ''' <summary>
    ''' Builds the general-costs report for one org group and month. Optional org groups for the
    ''' canteen, transport and maintenance, plus a staff count, are sent to the procedure and listed
    ''' in the report header.
    ''' </summary>
    Public Shared Sub ZV_OpstiTros(ByVal EkranPrinter As String, ByVal KoiOE As String, KoiOeMen As String, KoiOeTrans As String, KoiOeOdr As String, ByVal God As Integer, ByVal Mes As Integer, ByVal BrVrab As Integer)
        Dim cmdIzvestaj As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglKomerc
        Dim StrFil, StrTab, NazivRep As String
        Dim BazaGR As BazaGrOrg
        Dim gRez As Greski
        Dim StrKOENaziv, StrKOENaziv2 As String

        StrFil = ""
        StrTab = "sp_ZV_OpstiTrosoci"
        NazivRep = "OP[TI TRO[OCI ZA "
        StrKOENaziv = ""
        StrKOENaziv2 = ""
        ' The main org group is required, so `@KoiOE` below is never null.
        If KoiOE = "" Then
            Msg.Por("VnGOrgEd")
            Exit Sub
        End If
        BazaGR = New BazaGrOrg()
        If BazaGR.Podigni(KoiOE, PodigniOpcii.Postoecki, gRez) Then
            ' The title is extended only when the org group loads. The base text already ends in a
            ' space, so a second space is added. "#0" gives no padding: month 3 prints as "3", not
            ' "03".
            NazivRep = NazivRep & " " & KoiOE & " " & BazaGR.ImeGrOrg & " za " & Format(Mes, "#0") & "/" & Format(God, "#0")
        End If

        ' Each optional org group that loads adds one header line prefixed with CRLF. If the
        ' canteen group is absent, the text starts with CRLF, and the `Trim` when the form is
        ' built removes it.
        If KoiOeMen <> "" Then
            Dim BazaGR2 As New BazaGrOrg()
            If BazaGR2.Podigni(KoiOeMen, PodigniOpcii.Postoecki, gRez) Then
                StrKOENaziv = "Org.ed. MENZA: " & KoiOeMen & " " & BazaGR2.ImeGrOrg
            End If
        End If

        If KoiOeTrans <> "" Then
            Dim BazaGR2 As New BazaGrOrg()
            If BazaGR2.Podigni(KoiOeTrans, PodigniOpcii.Postoecki, gRez) Then
                StrKOENaziv = StrKOENaziv & Chr(13) & Chr(10) & "Org.ed. TRANSPORT: " & KoiOeTrans & " " & BazaGR2.ImeGrOrg
            End If
        End If

        If KoiOeOdr <> "" Then
            Dim BazaGR2 As New BazaGrOrg()
            If BazaGR2.Podigni(KoiOeOdr, PodigniOpcii.Postoecki, gRez) Then
                StrKOENaziv = StrKOENaziv & Chr(13) & Chr(10) & "Org.ed. ODR@UVAWE: " & KoiOeOdr & " " & BazaGR2.ImeGrOrg
            End If
        End If

        ' A count of 0 or less leaves the staff line out of the header. `@BrVrab` is still sent
        ' with that value.
        If BrVrab > 0 Then
            StrKOENaziv2 = StrKOENaziv2 & Chr(13) & Chr(10) & "Broj na vraboteni: " & Format(BrVrab, "#0")
        End If

        With cmdIzvestaj
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrTab
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            .Parameters.Add(New SqlClient.SqlParameter("@BrVrab", BrVrab))
            .Parameters.Add(New SqlClient.SqlParameter("@Mesec", Mes))
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", God))

            ' Optional groups follow the empty-to-`DBNull` rule, independent of whether their
            ' header lookup succeeded.
            If KoiOeMen = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEMenza", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEMenza", KoiOeMen))
            End If

            If KoiOeTrans = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOETrans", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOETrans", KoiOeTrans))
            End If

            If KoiOeOdr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEOdrzuv", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOEOdrzuv", KoiOeOdr))
            End If
        End With
        ' The empty `StrFil` sits in the position where the other methods pass a report name. Both
        ' header texts are trimmed, which drops the leading CRLF added above.
        FrmPreg = New IzvPreglKomerc(StrFil, StrTab, NazivRep, StrKOENaziv.Trim, StrKOENaziv2.Trim)
        FrmPreg.Text = NazivRep
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.PostTekRep(cmdIzvestaj)
        ' Started without a grouping argument, unlike the month report.
        FrmPreg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sales and collections by subgroup. Every filter is optional, so there is no early exit.
    ''' </summary>
    Public Shared Sub ProdNaplPodgrupi(ByVal EkranPrinter As String, ByVal Komint As String, ByVal GOrgEd As String, ByVal OrgEd As String, ByVal Podgrupa As String, ByVal Grupa As String, ByVal DatOd As String, ByVal DatDo As String, ByVal chKom As Boolean)
        Dim cmdIzvestaj As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglKomerc
        Dim ImeRep, StrTab, NazivRep As String
        Dim Opisi As String
        ImeRep = "crProdNaplPodgrupi"
        StrTab = "sp_ProdNapl_Podgrupi"
        ' The title comes from the resource text and is upper-cased for the header.
        NazivRep = UCase(resOpisi.GetStrRob("rt_preglnaplpodg"))
        Opisi = ""

        With cmdIzvestaj
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrTab
            .Parameters.Clear()

            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrOrgEd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrOrgEd", GOrgEd))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grupa", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grupa", Grupa))
            End If
            ' Dates arrive as strings and are converted with `Konv.ObjVoDate`; an empty string
            ' means no bound on that side.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DAtumOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatumOD", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", Konv.ObjVoDate(DatDo)))
            End If
            ' `@ChKom` is added only when `chKom` is True, so otherwise the procedure runs without
            ' that parameter at all.
            If chKom Then
                .Parameters.Add(New SqlClient.SqlParameter("@ChKom", "D"))
            End If
        End With
        ' Both header texts are empty here; only the title describes the report.
        FrmPreg = New IzvPreglKomerc(ImeRep, StrTab, NazivRep, "", Opisi)
        FrmPreg.Text = NazivRep
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.PostTekRep(cmdIzvestaj)
        FrmPreg.Startuvaj()
        ' Same display rule as the other methods: the form is shown only for "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If

    End Sub
End Class
