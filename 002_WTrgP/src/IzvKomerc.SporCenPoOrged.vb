' Builds and launches a price-comparison report. SporCenPoOrged first requires KoiOE or at least
' one of Kup1–Kup5. It then picks one of three stored procedures from which of OrgEdCeni, KoiOE
' and the Kup fields are filled, and fills a SqlCommand whose parameter set depends on that
' choice, sending empty filter strings as DBNull. Drugo6, Drugo7 and Div are looked up to build
' the criteria and description texts. The finished command goes to an IzvPreglKomerc report, which
' is started and, for output "E" or "G", shown. The procedure name chosen early is compared again
' further down, so it alone decides which parameters are added later.
Partial Public Class IzvKomerc
    Public Shared Sub SporCenPoOrged(ByVal EkranPrinter As String,
                                     ByVal OrgEdCeni As String, ByVal KoiOE As String, _
                                     ByVal ArtOd As String, ByVal Artdo As String, ByVal Brand As String, ByVal Kto As String, _
                                     ByVal Grupa As String, ByVal Podgr As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal Div As String, ByVal SamoRazl As DaNe,
                                     ByVal Kup1 As String, _
                                     ByVal Kup2 As String, ByVal Kup3 As String, ByVal Kup4 As String, ByVal Kup5 As String)

        Dim IgProcedura As String
        Dim cm As New SqlClient.SqlCommand, Rprt As IzvPreglKomerc, OpisRpt As IzvPreglOpisi
        Dim GlTxt As String, TxtOpis As String, KriterTxt As String, Kup1_5 As String
        Dim NazivTabela As String = "crNemaTakov"

        IgProcedura = "sp_SporedbaCeniPoOrgEd"
        GlTxt = "SPOREDBA NA CENI PO ORGANIZACIONI EDINICI"
        KriterTxt = "" : TxtOpis = ""
        Dim Div_Txt1 As String = ""
        Kup1_5 = ""

        ' The report runs only when KoiOE or at least one of Kup1–Kup5 is given. Otherwise Msg.Por
        ' is called with the key and the sub returns before any command or report is built.
        If KoiOE = "" AndAlso Kup1 = "" AndAlso Kup2 = "" AndAlso Kup3 = "" AndAlso Kup4 = "" AndAlso Kup5 = "" Then
            Msg.Por("VnesOrgEdKomint") : Exit Sub
        End If
        If OrgEdCeni = "" AndAlso KoiOE = "" AndAlso Kup1 = "" AndAlso Kup2 = "" AndAlso Kup3 = "" AndAlso Kup4 = "" AndAlso Kup5 = "" Then
            Msg.Por("VnesKomintSpor") : Exit Sub
        End If

        ' The order of the tests decides the procedure. OrgEdCeni="", KoiOE="X" gives PoOrgEd with
        ' Div_Txt1="KOE". OrgEdCeni="", KoiOE="", Kup2="A" gives Komint. OrgEdCeni="01", KoiOE=""
        ' with any Kup gives OrgEdKomint. Every other combination, such as both OrgEdCeni and
        ' KoiOE set, falls to PoOrgEd with Div_Txt1 left empty.
        If OrgEdCeni = "" AndAlso KoiOE <> "" Then
            IgProcedura = "sp_SporedbaCeniPoOrgEd"
            Div_Txt1 = "KOE"
        ElseIf OrgEdCeni = "" AndAlso KoiOE = "" AndAlso (Kup1 <> "" OrElse Kup2 <> "" OrElse Kup3 <> "" OrElse Kup4 <> "" OrElse Kup5 <> "") Then
            IgProcedura = "sp_SporedbaCeniKomint"
        ElseIf OrgEdCeni <> "" AndAlso KoiOE = "" AndAlso (Kup1 <> "" OrElse Kup2 <> "" OrElse Kup3 <> "" OrElse Kup4 <> "" OrElse Kup5 <> "") Then
            IgProcedura = "sp_SporedbaCeniOrgEdKomint"
        Else
            IgProcedura = "sp_SporedbaCeniPoOrgEd"
        End If

        ' For both procedures other than Komint, the non-empty Kup values are joined in order with
        ' commas and blanks are skipped, so Kup1="", Kup2="A", Kup4="B" gives "A,B". Komint
        ' instead takes Kup1 alone here and receives Kup2–Kup5 as separate parameters below.
        If IgProcedura <> "sp_SporedbaCeniKomint" Then
            If Kup1 <> "" Then Kup1_5 = Kup1
            If Kup2 <> "" Then
                If Kup1_5 <> "" Then
                    Kup1_5 = Kup1_5 & "," & Kup2
                Else
                    Kup1_5 = Kup2
                End If
            End If
            If Kup3 <> "" Then
                If Kup1_5 <> "" Then
                    Kup1_5 = Kup1_5 & "," & Kup3
                Else
                    Kup1_5 = Kup3
                End If
            End If
            If Kup4 <> "" Then
                If Kup1_5 <> "" Then
                    Kup1_5 = Kup1_5 & "," & Kup4
                Else
                    Kup1_5 = Kup4
                End If
            End If
            If Kup5 <> "" Then
                If Kup1_5 <> "" Then
                    Kup1_5 = Kup1_5 & "," & Kup5
                Else
                    Kup1_5 = Kup5
                End If
            End If
        Else
            Kup1_5 = Kup1
        End If

        Dim MsgGreska As Greski

        ' KriterTxt collects the code and Ime of Drugo6 and Drugo7, each only when Podigni with
        ' PodigniOpcii.Postoecki returns True. A code that is not found adds nothing.
        If Drugo6 <> "" Then
            Dim Bdrugo As New BazaDrugoX
            Bdrugo.KoeDrugo = "6"
            If Bdrugo.Podigni(Drugo6, PodigniOpcii.Postoecki, MsgGreska) Then
                KriterTxt = KriterTxt & Drugo6 & " " & Bdrugo.Ime
            End If
        End If

        If Drugo7 <> "" Then
            Dim Bdrugo As New BazaDrugoX
            Bdrugo.KoeDrugo = "7"
            If Bdrugo.Podigni(Drugo7, PodigniOpcii.Postoecki, MsgGreska) Then
                ' Drugo7 is prefixed with a newline even when KriterTxt is still empty. The Trim
                ' applied when the report is built removes that leading break.
                KriterTxt = KriterTxt & vbNewLine & Drugo7 & " " & Bdrugo.Ime
            End If
        End If

        ' TxtOpis holds the Div code and name only when the lookup succeeds; otherwise it stays
        ' empty.
        If Div <> "" Then
            Dim Bdiv As New BazaDivizii
            If Bdiv.Podigni(Div, PodigniOpcii.Postoecki, MsgGreska) Then TxtOpis = Div & " " & Bdiv.Ime
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = IgProcedura
            ' @SamoRazliki is sent as the one-letter text "D" or "N" rather than as a boolean.
            If SamoRazl = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SamoRazliki", "D"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@SamoRazliki", "N"))
            End If

            ' The parameter set differs by procedure. @Sifra_OE goes to PoOrgEd and OrgEdKomint,
            ' @KoiOE goes only to PoOrgEd, and Komint gets neither. An empty OrgEdCeni or KoiOE is
            ' sent as DBNull.
            If Not IgProcedura = "sp_SporedbaCeniKomint" Then
                If OrgEdCeni = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", OrgEdCeni))
                End If
                If Not IgProcedura = "sp_SporedbaCeniOrgEdKomint" Then
                    If KoiOE = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
                    End If
                End If

            End If

            ' Every remaining filter follows one rule: an empty string becomes DBNull, otherwise
            ' the value is sent. Brand is converted with Konv.TxtVoInt16, and Drugo1–Drugo7 and
            ' Div with Konv.ObjVoInt. Kto, the article range, Grupa and Podgr pass as text.
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            End If
            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If Artdo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", Artdo))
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
            If Div = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            ' Customer parameters go only to Komint and OrgEdKomint, so PoOrgEd receives none.
            ' @Sifra_Kup1 carries Kup1_5, which is the comma list for OrgEdKomint and plain Kup1
            ' for Komint.
            If Not IgProcedura = "sp_SporedbaCeniPoOrgEd" Then
                If Kup1_5 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup1", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup1", Kup1_5))
                End If

                ' Only Komint takes Kup2–Kup5 one by one, each as DBNull when empty.
                If IgProcedura = "sp_SporedbaCeniKomint" Then

                    If Kup2 = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup2", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup2", Kup2))
                    End If
                    If Kup3 = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup3", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup3", Kup3))
                    End If
                    If Kup4 = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup4", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup4", Kup4))
                    End If
                    If Kup5 = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup5", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup5", Kup5))
                    End If

                End If

            End If

        End With
        ' The report receives the fixed table name, the chosen procedure name, GlTxt, and the
        ' trimmed criteria and description texts.
        Rprt = New IzvPreglKomerc(NazivTabela, IgProcedura, GlTxt, KriterTxt.Trim, TxtOpis.Trim)
        Rprt.ImaFlaOpisi = True
        OpisRpt = New IzvPreglOpisi
        Dim FlaOpisi() As String
        ' FlaOpisi is passed to PopolniOpisi together with the filter values, with every DaNe flag
        ' set to Ne. It is then assigned to the report.
        IzvPreglOpisi.PopolniOpisi(OrgEdCeni, KoiOE, "", "", "", "", "", "", "", "", "", ArtOd, Artdo, Kto, DaNe.Ne, Kup1, DaNe.Ne, Kup2, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        Rprt.FlaOpisi = FlaOpisi : Rprt.Text = GlTxt : Rprt.OutPutNa = EkranPrinter
        ' The command is handed over only after every parameter is in place. Startuvaj receives
        ' "KOE" only in the KoiOE-only case and an empty string otherwise.
        Rprt.PostTekRep(cm) : Rprt.Startuvaj(Div_Txt1)
        ' The report form is displayed only for "E" or "G". Other EkranPrinter values still go
        ' through Startuvaj but without Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rprt.Show()
    End Sub


End Class
