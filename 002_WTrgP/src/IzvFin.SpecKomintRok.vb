' Runs a financial specification report through the stored procedure "sp_Specif_Komint_RokDosp"
' and hands the result to an IzvPreglFin report form. The flow runs one way. The DaNe inversion
' flags become string markers first, then an optional division code becomes a header label, then
' every filter string becomes a stored procedure parameter. After that, the filter descriptions
' are collected for the report header, and the form is given its command before Startuvaj runs it.
' Any filter passed as an empty string is sent to the procedure as NULL, so the procedure decides
' what an absent filter means.
Imports System.Data.SqlClient

Imports System.Drawing.Printing

Imports WTrgP.modPrv
Imports WellaRa.Konverzii.Konv
Imports WellaRa.Konverzii.Pecati
Imports WellaRa.Konverzii.Nizi
Imports WellaRa.Konverzii.DataTableManip
Imports WellaRa.UserOpcii
Imports WTrgP.modJazic
Imports WTrgP.Lookup
Imports WTrgP.TipOtvorenaStavka
Imports WTrgP.Prasanja
Imports WTrgP.Barkod
Imports WTrgP.Scroll
Imports WTrgP.EPPlus
Imports WTrgP.CMJVb6

Partial Public Class IzvFin

    ''' <summary>
    ''' Every filter arrives as a string, with "" meaning no filter, and each DaNe argument asks the
    ''' procedure to invert the matching filter. EkranPrinter selects the output target, and only
    ''' "E" or "G" leads to the form being shown at the end.
    ''' </summary>
    Public Shared Sub SpecKomintRok( _
                                    ByVal EkranPrinter As String, _
                                    ByVal KomintOd As String, ByVal KomintDo As String, _
                                    ByVal SifOrgEd As String, ByVal Konta As String, _
                                    ByVal DatDokOd As String, ByVal DatDokDo As String, _
                                    ByVal DatNalOd As String, ByVal DatNalDo As String, _
                                    ByVal TipKup As String, ByVal KontraTipKup As DaNe, _
                                    ByVal Pod1 As String, ByVal KontraPod1 As DaNe, _
                                    ByVal Pod2 As String, ByVal KontraPod2 As DaNe, _
                                    ByVal Nivo As String, _
                                    ByVal KoiOE As String, ByVal Pat As String, _
                                    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                                    ByVal SifTip As String, _
                                    ByVal KomercKako As String, _
                                    ByVal KoiGradovi As String, ByVal KoiRegioni As String, _
                                    ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, _
                                    ByVal Div As String)

        Dim RepName As String
        Dim cmd As New SqlCommand
        Dim rpt As IzvPreglFin
        Dim rptOpisi As IzvPreglOpisi
        Dim KFPodznaka As String
        Dim KFPodznaka1 As String
        Dim KFPodznaka2 As String
        Dim KFPodznaka3 As String
        Dim KFPodznaka4 As String
        Dim KFPodznaka5 As String
        Dim ImaMesta As String
        Dim Desno As String
        Dim titl As String
        Dim temp As String
        Dim Opisi() As String
        Dim Msg As Greski

        ' RepName selects the report layout, while titl is used twice: as the stored procedure
        ' name and as the title argument of IzvPreglFin.
        RepName = "crPrSpecKomRok"
        ' These start as empty strings so that IzvPreglFin receives "" rather than Nothing for the
        ' header texts when no division is given.
        ImaMesta = ""
        Desno = ""
        KFPodznaka = ""
        KFPodznaka1 = ""
        KFPodznaka2 = ""
        KFPodznaka3 = ""
        KFPodznaka4 = ""
        KFPodznaka5 = ""

        temp = "SPECIFIKACIJA NA KUPUVA^I"
        titl = "sp_Specif_Komint_RokDosp"


        ' A flag becomes "D" only for DaNe.Da. Otherwise it stays "", which is sent as DBNull
        ' below, so the procedure receives either "D" or NULL and never any other value.
        If KontraPod1 = DaNe.Da Then
            KFPodznaka1 = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            KFPodznaka2 = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            KFPodznaka3 = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            KFPodznaka4 = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            KFPodznaka5 = "D"
        End If
        If KontraTipKup = DaNe.Da Then
            KFPodznaka = "D"
        End If

        ' The division label is built only when Div is non-empty and Podigni returns True. For
        ' example, Div "3" with a found record gives "3 " followed by its Ime. If the lookup
        ' fails, the label stays empty, Msg is not inspected and the report still runs.
        If Div <> "" Then
            Dim OrgED As New BazaDivizii
            If OrgED.Podigni(Div, PodigniOpcii.Postoecki, Msg) = True Then
                ImaMesta = Div & " " & OrgED.Ime
            End If
        End If

        With cmd
            .Connection = cn
            ' The timeout is three times the largest configured timeout, TekOpc.TimeOutOgromen.
            .CommandTimeout = 3 * TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = titl
            ' @Sifra_Za is always "1", whatever filters the caller passes.
            .Parameters.Add(New SqlParameter("@Sifra_Za", "1"))
            ' IIf evaluates both branches, so ObjVoDate is still called on an empty string and its
            ' result is then discarded. Filled values pass through ObjVoDate or ObjVoInt, while
            ' code ranges such as @Sifra_Kup_Od go through unconverted as strings.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatDokOd = "", System.DBNull.Value, ObjVoDate(DatDokOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDokDo = "", System.DBNull.Value, ObjVoDate(DatDokDo))))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", IIf(DatNalOd = "", System.DBNull.Value, ObjVoDate(DatNalOd))))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", IIf(DatNalDo = "", System.DBNull.Value, ObjVoDate(DatNalDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KomintOd = "", System.DBNull.Value, KomintOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KomintDo = "", System.DBNull.Value, KomintDo)))
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(SifOrgEd = "", System.DBNull.Value, ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", System.DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(KoiGradovi = "", System.DBNull.Value, KoiGradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(KoiRegioni = "", System.DBNull.Value, KoiRegioni)))

            .Parameters.Add(New SqlParameter("@Pod1", IIf(Pod1 = "", System.DBNull.Value, ObjVoInt(Pod1))))
            .Parameters.Add(New SqlParameter("@Pod2", IIf(Pod2 = "", System.DBNull.Value, ObjVoInt(Pod2))))
            .Parameters.Add(New SqlParameter("@Pod3", IIf(Pod3 = "", System.DBNull.Value, ObjVoInt(Pod3))))
            .Parameters.Add(New SqlParameter("@Pod4", IIf(Pod4 = "", System.DBNull.Value, ObjVoInt(Pod4))))
            .Parameters.Add(New SqlParameter("@Pod5", IIf(Pod5 = "", System.DBNull.Value, ObjVoInt(Pod5))))

            ' These carry the "D" or NULL markers computed above, one per Pod filter, and are
            ' paired with @Pod1 to @Pod5.
            .Parameters.Add(New SqlParameter("@KFPod1", IIf(KFPodznaka1 = "", System.DBNull.Value, KFPodznaka1)))
            .Parameters.Add(New SqlParameter("@KFPod2", IIf(KFPodznaka2 = "", System.DBNull.Value, KFPodznaka2)))
            .Parameters.Add(New SqlParameter("@KFPod3", IIf(KFPodznaka3 = "", System.DBNull.Value, KFPodznaka3)))
            .Parameters.Add(New SqlParameter("@KFPod4", IIf(KFPodznaka4 = "", System.DBNull.Value, KFPodznaka4)))
            .Parameters.Add(New SqlParameter("@KFPod5", IIf(KFPodznaka5 = "", System.DBNull.Value, KFPodznaka5)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", System.DBNull.Value, ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(KomercKako = "", System.DBNull.Value, KomercKako)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", System.DBNull.Value, Nivo)))

            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", System.DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@KFTipKup", IIf(KFPodznaka = "", System.DBNull.Value, KFPodznaka)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", System.DBNull.Value, ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@KoiKta", IIf(Konta = "", System.DBNull.Value, Konta)))

            ' Div serves both as the header label above and as an integer filter on the procedure.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", System.DBNull.Value, ObjVoInt(Div))))

        End With
        rpt = New IzvPreglFin(RepName, titl, temp, ImaMesta, Desno)
        ' This flag, together with FlaOpisi set after PopolniOpisi, makes the report print the
        ' filter descriptions.
        rpt.ImaFlaOpisi = True
        rptOpisi = New IzvPreglOpisi
        ' The arguments are positional, so each value must sit in its own slot. Shifting one would
        ' attach a filter to the wrong description. Opisi goes in unassigned and is read back into
        ' rpt.FlaOpisi, which relies on PopolniOpisi filling it.
        IzvPreglOpisi.PopolniOpisi( _
                                    SifOrgEd, KoiOE, "", DatDokOd, DatDokDo, "", "", DatNalOd, DatNalDo, "", "", "", "", "", DaNe.Ne, _
                                    KomintOd, DaNe.Ne, KomintDo, DaNe.Ne, "", DaNe.Ne, Konta, "", DaNe.Ne, "", "", DaNe.Ne, "", "", KontraTipKup, TipKup, _
                                    "", "", "", "", "", "", "", DaNe.Ne, "", _
                                    Pod1, KontraPod1, "", Pod2, KontraPod2, "", Pod3, KontraPod3, "", Pod4, KontraPod4, "", Pod5, KontraPod5, "", _
                                    "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, "", DaNe.Ne, _
                                    "", "", DaNe.Ne, _
                                    "", "", DaNe.Ne, _
                                    "", "", DaNe.Ne, _
                                    "", "", DaNe.Ne, _
                                    "", "", DaNe.Ne, _
                                    "", "", DaNe.Ne, _
                                    "", "", "", "", "", "", KomercKako, _
                                    "", "", "", "", "", "", _
                                    DaNe.Ne, "", Opisi, "", "")
        rpt.FlaOpisi = Opisi
        rpt.Text = temp
        rpt.OutPutNa = EkranPrinter
        ' The command is handed over before Startuvaj, and the report form only executes it at
        ' that point.
        rpt.PostTekRep(cmd)
        rpt.Startuvaj()
        ' For any other EkranPrinter value, Startuvaj handles the output and no form is shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rpt.Show()

    End Sub
End Class
