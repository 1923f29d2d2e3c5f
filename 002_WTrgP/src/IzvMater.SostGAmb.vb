' Both SostGAmb overloads turn a set of report options into a stored-procedure SqlCommand and some
' heading texts, then hand them to a new IzvPreglMater form that runs the report and may show it.
' Each follows the same path. First it picks the procedure, the layout key (Oblast), the title and
' the orientation from PoKomint, Sostojba, GAmb, Zaedno and Izvest. Then it looks up display names
' for the given codes to build two heading strings, adds the parameters, and configures the form
' in a fixed order. The longer overload also sends seven @KDrugo parameters and @Sifra_Pat;
' otherwise the bodies match. Both rely on cn and TekOpc, which these methods neither create nor
' close.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class IzvMater

    Public Shared Sub SostGAmb(ByVal EkranPrinter As String, ByVal Komint As String, ByVal DatDokOd As String, ByVal SifAmb As String, ByVal KupDob As KupuvacDobavuvac, ByVal GAmb As DaNe, ByVal Sostojba As DaNe, ByVal OrgEd As String, ByVal PoKomint As DaNe, ByVal KoiOE As String, ByVal Izvest As DaNe, ByVal Zaedno As DaNe, ByVal TipKup As String, ByVal KakovIzv As KakovReport, ByVal VklAmbDok As DaNe, ByVal KPodel1 As String, ByVal KPodel2 As String, ByVal KPodel3 As String, ByVal KPodel4 As String, ByVal KPodel5 As String, ByVal KPodel6 As String, ByVal KPodel7 As String, ByVal Sifra_Pat As String)
        Dim sqlKomanda As New SqlCommand
        Dim frmIzvPrMater As IzvPreglMater
        ' Greska is passed to each Podigni lookup but never read here, so a failed lookup just
        ' leaves that name out of the headings.
        Dim Greska As Greski
        ' These defaults match the case PoKomint = Da, Sostojba = Da, Izvest = Ne. The If blocks
        ' below overwrite them, so the final values depend on the order of those blocks.
        Dim OpisParam As String = "SOSTOJBA NA AMBALA@A ZA "
        Dim POpisDop As String = " "
        ' KupOE1 is the second heading block. It starts with a caption line, which GAmb replaces
        ' and Zaedno clears, and the date line is always appended later.
        Dim KupOE1 As String = "KOLI^INA" + vbCrLf
        Dim KupDobOzn As String = "K"
        Dim KojaAmb As String = "A"
        Dim Zemi As String = "P"
        ' ProcPak is the single value later passed to SostGAmbalaza. It ends as "K", "P" (GAmb),
        ' the raw DatDokOd text (Izvest) or "Z", with later assignments winning.
        Dim ProcPak As String = "K"
        ' KakPod and VkluciAmbOdD are sent only when PoKomint = Ne and Izvest = Ne.
        Dim KakPod As String = "C"
        Dim VkluciAmbOdD As String = "N"

        Dim imetab As String = "sp_Pregl_Ambalaza_KupDob"
        Dim Oblast As String = "crSostGAmb"


        ' PoKomint chooses between the two procedures and their layouts. Sostojba = Ne picks the
        ' summary layout, and "L" orientation survives only in that case when Izvest = Ne.
        If PoKomint = DaNe.Da Then
            If Sostojba = DaNe.Ne Then
                Oblast = "crZbGAmb"
                OpisParam = "ZBIRNA SOSTOJBA NA AMBALA@A ZA "
                Zemi = "L"
            End If
        Else
            imetab = "sp_Pregl_Ambalaza_OE"
            If Sostojba = DaNe.Ne Then
                Oblast = "crZbGAmbOE"
                OpisParam = "ZBIREN PREGLED NA AMBALA@A PO ORGANIZACIONI EDINICI"
                Zemi = "L"
            Else
                Oblast = "crSostGAmbOE"
                OpisParam = "SOSTOJBA NA AMBALA@A"
            End If
            ' If KakovIzv is neither PoFakturi nor PoKomintent, KakPod stays "C" and POpisDop
            ' keeps its single space. Otherwise POpisDop is replaced, not appended to.
            If KakovIzv = KakovReport.PoFakturi Then
                KakPod = "D"
                POpisDop = "Vo odnos na dobavuva~i" + vbCrLf
            ElseIf KakovIzv = KakovReport.PoKomintent Then
                KakPod = "K"
                POpisDop = "Vo odnos na kupuva~i" + vbCrLf
            End If
            ' This is appended after the KakovIzv text, so PoFakturi with VklAmbDok = Da gives a
            ' two-line POpisDop.
            If VklAmbDok = DaNe.Da Then
                VkluciAmbOdD = "D"
                POpisDop = POpisDop + "Vklu~ena polna ambala`a" + vbCrLf
            End If
        End If

        ' GAmb switches @Amb_GAmb from "A" to "G", sets the ProcPak default to "P" and replaces
        ' the KupOE1 caption.
        If GAmb = DaNe.Da Then
            KojaAmb = "G"
            ProcPak = "P"
            KupOE1 = "PAKUVAWA" + vbCrLf
        End If

        ' Zaedno runs after GAmb, so with Zaedno = Da no caption line appears whatever GAmb is;
        ' unit, date and code lines are still appended.
        If Zaedno = DaNe.Da Then
            KupOE1 = ""
        End If

        ' In this branch the partner name goes into POpisDop while the unit and group names go
        ' into KupOE1, the reverse of the Else branch.
        If PoKomint = DaNe.Da Then
            If KupDob = KupuvacDobavuvac.Dobavuvac Then
                KupDobOzn = "D"
                OpisParam = OpisParam & "DOBAVUVA^I"
            Else
                OpisParam = OpisParam & "KUPUVA^I"
            End If
            Dim grKomint2 As BazaKomint
            ' Each lookup runs only for a non-empty code and adds text only when Podigni returns
            ' True, so an unknown code silently drops that name.
            If Komint <> "" Then
                grKomint2 = New BazaKomint
                If grKomint2.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then

                    ' No line break follows the partner name, which is why the TipKup text below
                    ' starts with its own vbCrLf.
                    POpisDop = POpisDop & Komint & " " & grKomint2.ImeKup.Trim
                End If
            End If
            Dim grOE2 As BazaOrgEd
            If OrgEd <> "" Then
                grOE2 = New BazaOrgEd
                If grOE2.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                    KupOE1 = KupOE1 & OrgEd & " " & grOE2.ImeOE.Trim & vbCrLf
                End If
            End If
            Dim grgrOrg2 As BazaGrOrg
            If KoiOE <> "" Then
                grgrOrg2 = New BazaGrOrg
                If grgrOrg2.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                    KupOE1 = KupOE1 & KoiOE & " " & grgrOrg2.ImeGrOrg.Trim & vbCrLf
                End If
            End If
            If TipKup <> "" Then
                POpisDop = POpisDop & vbCrLf & "Tip na kupuva~i: " & TipKup
            End If
        Else
            ' Here the unit and group names join POpisDop, after any KakovIzv and VklAmbDok lines.
            If OrgEd <> "" Then
                Dim grOE1 As BazaOrgEd
                grOE1 = New BazaOrgEd
                If grOE1.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                    POpisDop = POpisDop & OrgEd & " " & grOE1.ImeOE.Trim & vbCrLf
                End If
            End If
            If KoiOE <> "" Then
                Dim grgrOrg1 As BazaGrOrg
                grgrOrg1 = New BazaGrOrg
                If grgrOrg1.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                    POpisDop = POpisDop & KoiOE & " " & grgrOrg1.ImeGrOrg.Trim & vbCrLf
                End If
            End If
        End If

        ' Appended in every path, after the caption and any unit lines. DatDokOd is passed to
        ' Konv.DateTimeVoDat even when empty.
        KupOE1 = KupOE1 & "sostojba na " & Konv.DateTimeVoDat(DatDokOd) & vbCrLf

        If SifAmb <> "" Then
            Dim grgrOrg3 As BazaAmbal
            grgrOrg3 = New BazaAmbal
            If grgrOrg3.Podigni(SifAmb, PodigniOpcii.Postoecki, Greska) Then
                KupOE1 = KupOE1 & SifAmb & " " & grgrOrg3.ImeAmb & vbCrLf
            End If
        End If
        ' Izvest overrides choices made above: it forces sp_Pregl_Ambalaza_KupDob, crIzvestAmb,
        ' the IZVESTUVAWE title and "P", and passes the DatDokOd text itself as ProcPak. Heading
        ' text already built is kept, including unit-path lines when PoKomint = Ne.
        If Izvest = DaNe.Da Then
            imetab = "sp_Pregl_Ambalaza_KupDob"
            Oblast = "crIzvestAmb"
            OpisParam = "IZVESTUVAWE"
            Zemi = "P"
            ProcPak = DatDokOd
        End If
        ' This runs after the Izvest block. So with PoKomint = Da, Sostojba = Ne and Zaedno = Da,
        ' ProcPak becomes "Z" even when Izvest = Da had set it to the date.
        If PoKomint = DaNe.Da Then
            If Sostojba = DaNe.Ne Then
                If Zaedno = DaNe.Da Then
                    ProcPak = "Z"
                End If
            End If
        End If
        With sqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = imetab

            ' The Or test keeps the parameter set in step with imetab. PoKomint = Ne, Izvest = Ne
            ' sends sp_Pregl_Ambalaza_OE with @VkluciAmbOdDok and @KojIzv. PoKomint = Ne, Izvest =
            ' Da sends sp_Pregl_Ambalaza_KupDob with @Sifra_Kup, @KupDob and @TipKup instead.
            If PoKomint = DaNe.Da Or Izvest = DaNe.Da Then
                If Komint = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
                End If

                .Parameters.Add(New SqlParameter("@KupDob", KupDobOzn))
                If TipKup = "" Then
                    .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipKup", TipKup))
                End If
            Else
                .Parameters.Add(New SqlParameter("@VkluciAmbOdDok", VkluciAmbOdD))
                .Parameters.Add(New SqlParameter("@KojIzv", KakPod))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' OrgEd is converted with Konv.ObjVoInt, while KoiOE and SifAmb are sent as text.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            End If
            .Parameters.Add(New SqlParameter("@Amb_GAmb", KojaAmb))
            If SifAmb = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Amb", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Amb", SifAmb))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum", DBNull.Value))
            Else
                ' Convert.ToDateTime throws for non-empty text it cannot parse, before any form is
                ' created.
                .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(DatDokOd)))
            End If


            ' IIf evaluates both arguments, so Konv.ObjVoInt runs even for an empty code; the
            ' empty case still sends DBNull.
            .Parameters.Add(New SqlParameter("@KDrugo1", IIf(KPodel1 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel1))))
            .Parameters.Add(New SqlParameter("@KDrugo2", IIf(KPodel2 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel2))))
            .Parameters.Add(New SqlParameter("@KDrugo3", IIf(KPodel3 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel3))))
            .Parameters.Add(New SqlParameter("@KDrugo4", IIf(KPodel4 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel4))))
            .Parameters.Add(New SqlParameter("@KDrugo5", IIf(KPodel5 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel5))))
            .Parameters.Add(New SqlParameter("@KDrugo6", IIf(KPodel6 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel6))))
            .Parameters.Add(New SqlParameter("@KDrugo7", IIf(KPodel7 = String.Empty, DBNull.Value, Konv.ObjVoInt(KPodel7))))
            ' Sifra_Pat is sent as text without conversion.
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Sifra_Pat = String.Empty, DBNull.Value, Sifra_Pat)))

        End With
        ' The constructor takes the layout key, procedure name and the three heading strings.
        ' Caption, output target and orientation are set next, then the command and ProcPak, and
        ' Startuvaj is called last.
        frmIzvPrMater = New IzvPreglMater(Oblast, imetab, OpisParam, POpisDop, KupOE1)
        frmIzvPrMater.Text = OpisParam
        frmIzvPrMater.OutPutNa = EkranPrinter
        frmIzvPrMater.Orientacija = Zemi
        frmIzvPrMater.PostTekRep(sqlKomanda)
        frmIzvPrMater.SostGAmbalaza(ProcPak)
        frmIzvPrMater.Startuvaj()
        ' For any EkranPrinter other than "E" or "G" the form is started but Show is never called
        ' here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzvPrMater.Show()
        End If
    End Sub

    Public Shared Sub SostGAmb(ByVal EkranPrinter As String, ByVal Komint As String, ByVal DatDokOd As String, ByVal SifAmb As String, ByVal KupDob As KupuvacDobavuvac, ByVal GAmb As DaNe, ByVal Sostojba As DaNe, ByVal OrgEd As String, ByVal PoKomint As DaNe, ByVal KoiOE As String, ByVal Izvest As DaNe, ByVal Zaedno As DaNe, ByVal TipKup As String, ByVal KakovIzv As KakovReport, ByVal VklAmbDok As DaNe)
        Dim sqlKomanda As New SqlCommand
        Dim frmIzvPrMater As IzvPreglMater
        Dim Greska As Greski
        Dim OpisParam As String = "SOSTOJBA NA AMBALA@A ZA "
        Dim POpisDop As String = " "
        Dim KupOE1 As String = "KOLI^INA" + vbCrLf
        Dim KupDobOzn As String = "K"
        Dim KojaAmb As String = "A"
        Dim Zemi As String = "P"
        Dim ProcPak As String = "K"
        Dim KakPod As String = "C"
        Dim VkluciAmbOdD As String = "N"

        Dim imetab As String = "sp_Pregl_Ambalaza_KupDob"
        Dim Oblast As String = "crSostGAmb"

        If PoKomint = DaNe.Da Then
            If Sostojba = DaNe.Ne Then
                Oblast = "crZbGAmb"
                OpisParam = "ZBIRNA SOSTOJBA NA AMBALA@A ZA "
                Zemi = "L"
            End If
        Else
            imetab = "sp_Pregl_Ambalaza_OE"
            If Sostojba = DaNe.Ne Then
                Oblast = "crZbGAmbOE"
                OpisParam = "ZBIREN PREGLED NA AMBALA@A PO ORGANIZACIONI EDINICI"
                Zemi = "L"
            Else
                Oblast = "crSostGAmbOE"
                OpisParam = "SOSTOJBA NA AMBALA@A"
            End If
            If KakovIzv = KakovReport.PoFakturi Then
                KakPod = "D"
                POpisDop = "Vo odnos na dobavuva~i" + vbCrLf
            ElseIf KakovIzv = KakovReport.PoKomintent Then
                KakPod = "K"
                POpisDop = "Vo odnos na kupuva~i" + vbCrLf
            End If
            If VklAmbDok = DaNe.Da Then
                VkluciAmbOdD = "D"
                POpisDop = POpisDop + "Vklu~ena polna ambala`a" + vbCrLf
            End If
        End If

        If GAmb = DaNe.Da Then
            KojaAmb = "G"
            ProcPak = "P"
            KupOE1 = "PAKUVAWA" + vbCrLf
        End If

        If Zaedno = DaNe.Da Then
            KupOE1 = ""
        End If

        If PoKomint = DaNe.Da Then
            If KupDob = KupuvacDobavuvac.Dobavuvac Then
                KupDobOzn = "D"
                OpisParam = OpisParam & "DOBAVUVA^I"
            Else
                OpisParam = OpisParam & "KUPUVA^I"
            End If
            Dim grKomint2 As BazaKomint
            If Komint <> "" Then
                grKomint2 = New BazaKomint
                If grKomint2.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then

                    POpisDop = POpisDop & Komint & " " & grKomint2.ImeKup.Trim
                End If
            End If
            Dim grOE2 As BazaOrgEd
            If OrgEd <> "" Then
                grOE2 = New BazaOrgEd
                If grOE2.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                    KupOE1 = KupOE1 & OrgEd & " " & grOE2.ImeOE.Trim & vbCrLf
                End If
            End If
            Dim grgrOrg2 As BazaGrOrg
            If KoiOE <> "" Then
                grgrOrg2 = New BazaGrOrg
                If grgrOrg2.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                    KupOE1 = KupOE1 & KoiOE & " " & grgrOrg2.ImeGrOrg.Trim & vbCrLf
                End If
            End If
            If TipKup <> "" Then
                POpisDop = POpisDop & vbCrLf & "Tip na kupuva~i: " & TipKup
            End If
        Else
            If OrgEd <> "" Then
                Dim grOE1 As BazaOrgEd
                grOE1 = New BazaOrgEd
                If grOE1.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                    POpisDop = POpisDop & OrgEd & " " & grOE1.ImeOE.Trim & vbCrLf
                End If
            End If
            If KoiOE <> "" Then
                Dim grgrOrg1 As BazaGrOrg
                grgrOrg1 = New BazaGrOrg
                If grgrOrg1.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                    POpisDop = POpisDop & KoiOE & " " & grgrOrg1.ImeGrOrg.Trim & vbCrLf
                End If
            End If
        End If

        KupOE1 = KupOE1 & "sostojba na " & Konv.DateTimeVoDat(DatDokOd) & vbCrLf

        If SifAmb <> "" Then
            Dim grgrOrg3 As BazaAmbal
            grgrOrg3 = New BazaAmbal
            If grgrOrg3.Podigni(SifAmb, PodigniOpcii.Postoecki, Greska) Then
                KupOE1 = KupOE1 & SifAmb & " " & grgrOrg3.ImeAmb & vbCrLf
            End If
        End If
        ' Izvest again replaces procedure, layout, title and orientation, and hands the raw date
        ' text on as ProcPak.
        If Izvest = DaNe.Da Then
            imetab = "sp_Pregl_Ambalaza_KupDob"
            Oblast = "crIzvestAmb"
            OpisParam = "IZVESTUVAWE"
            Zemi = "P"
            ProcPak = DatDokOd
        End If
        ' Because this follows the Izvest block, "Z" takes precedence over the date for summary
        ' requests with Zaedno = Da.
        If PoKomint = DaNe.Da Then
            If Sostojba = DaNe.Ne Then
                If Zaedno = DaNe.Da Then
                    ProcPak = "Z"
                End If
            End If
        End If
        With sqlKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = imetab

            ' The Or test routes Izvest requests to the @Sifra_Kup parameter set that matches
            ' sp_Pregl_Ambalaza_KupDob.
            If PoKomint = DaNe.Da Or Izvest = DaNe.Da Then
                If Komint = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
                End If

                .Parameters.Add(New SqlParameter("@KupDob", KupDobOzn))
                If TipKup = "" Then
                    .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipKup", TipKup))
                End If
            Else
                .Parameters.Add(New SqlParameter("@VkluciAmbOdDok", VkluciAmbOdD))
                .Parameters.Add(New SqlParameter("@KojIzv", KakPod))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            End If
            .Parameters.Add(New SqlParameter("@Amb_GAmb", KojaAmb))
            If SifAmb = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Amb", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Amb", SifAmb))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum", DBNull.Value))
            Else
                ' A non-empty DatDokOd that Convert.ToDateTime cannot parse throws here, so no
                ' form is created.
                .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(DatDokOd)))
            End If
        End With
        frmIzvPrMater = New IzvPreglMater(Oblast, imetab, OpisParam, POpisDop, KupOE1)
        frmIzvPrMater.Text = OpisParam
        frmIzvPrMater.OutPutNa = EkranPrinter
        frmIzvPrMater.Orientacija = Zemi
        frmIzvPrMater.PostTekRep(sqlKomanda)
        frmIzvPrMater.SostGAmbalaza(ProcPak)
        frmIzvPrMater.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzvPrMater.Show()
        End If
    End Sub


End Class
