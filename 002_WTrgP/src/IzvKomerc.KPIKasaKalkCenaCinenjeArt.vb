' Builds two commercial reports, a KPI report for the till and a finished-product price
' calculation, from filter values the caller passes mostly as strings. Each procedure first turns
' the filter codes into readable header text by loading the matching records through Podigni with
' PodigniOpcii.Postoecki. It then builds a stored procedure command on the shared connection cn,
' where an empty filter string is sent as DBNull. The command and header text go to a new
' IzvPreglKomerc, which gets the command through PostTekRep before Startuvaj runs. The window is
' then shown only when the output target is "E" or "G".
Imports WTrgP.Baza
Imports WTrgP.WMatBaza

Partial Public Class IzvKomerc
    ' Izvestaj KPI za KASA
    Public Shared Sub KPIKasa(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, _
                              ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Grupa As String, _
                              ByVal Podgr As String, ByVal Lokac As String, ByVal Brand As String, _
                              ByVal TipDokProd As String, ByVal KoiBrandovi As String, ByVal Drugo1 As String, _
                              ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, _
                              ByVal KoiPodg As String, ByVal KoiGrupi As String, ByVal ImeArtDel As String, ByVal KontraAPod1 As DaNe, ByVal KontraAPod2 As DaNe, ByVal KontraAPod3 As DaNe, _
                              ByVal KontraAPod4 As DaNe, ByVal KontraAPod5 As DaNe, ByVal KontraAPod6 As DaNe, ByVal KontraAPod7 As DaNe, ByVal Div As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim i As IzvPreglKomerc
        ' The KFAPod flags are sent as the @KFAPod parameters; KFMPod1, KFVPod1 and KFOPod1 are
        ' set to empty strings but are not read later in this method.
        Dim KFAPod1, KFAPod2, KFAPod3, KFAPod4, KFAPod5, KFAPod6, KFAPod7, Ime, ImeArt, KFMPod1, KFVPod1, KFOPod1 As String
        Dim x As Greski
        Dim ImeRep = "crKPI_Kasa"
        Dim ImeSP = "sp_KPI_Kasa"
        Dim Tl = "KPI za KASA"
        Ime = ""
        ImeArt = ""
        Dim Opis4 As String = ""
        Dim Opis5 As String = ""
        Dim Opis6 As String = ""
        Dim Opis7 As String = ""
        Dim Opis8 As String = ""
        Dim Opis9 As String = ""
        Dim Opis10 As String = ""
        Dim KomentIzv As String = ""
        Dim OrientacijaRep As String = "P" ' Default e P za Portret, se slu~i i pejsaz na A4 =L
        KFMPod1 = ""
        KFVPod1 = ""
        KFOPod1 = ""
        KFAPod1 = ""
        KFAPod2 = ""
        KFAPod3 = ""
        KFAPod4 = ""
        KFAPod5 = ""
        KFAPod6 = ""
        KFAPod7 = ""
        ' Each KontraAPod flag that is DaNe.Da becomes "D"; any other value leaves the string
        ' empty, and the empty string is sent as NULL below, so the stored procedure only ever
        ' receives 'D' or NULL.
        If KontraAPod1 = DaNe.Da Then
            KFAPod1 = "D"
        End If
        If KontraAPod2 = DaNe.Da Then
            KFAPod2 = "D"
        End If
        If KontraAPod3 = DaNe.Da Then
            KFAPod3 = "D"
        End If
        If KontraAPod4 = DaNe.Da Then
            KFAPod4 = "D"
        End If
        If KontraAPod5 = DaNe.Da Then
            KFAPod5 = "D"
        End If
        If KontraAPod6 = DaNe.Da Then
            KFAPod6 = "D"
        End If
        If KontraAPod7 = DaNe.Da Then
            KFAPod7 = "D"
        End If
        ' DajKoment gets the filters by position and is not given Drugo6, Drugo7, Div,
        ' KoiBrandovi, ImeArtDel or the KontraAPod flags, which is why Drugo6, Drugo7 and Div are
        ' described separately below.
        DajKoment(SifOrgEd, "", "", DatOd, DatDo, ArtOd, ArtDo, "", "", "", Grupa, Podgr, "", Brand, "", "", "", "", "", "", "", "", "", _
                  Lokac, "", "", Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", "", "", "", "", "")
        PolniKoment(Koment)
        ' These reads from sInfo come after DajKoment and PolniKoment, so the two calls must stay
        ' in front of them; indexes 0 to 8 feed the header name, the article text and Opis4 to
        ' Opis10.
        Ime = sInfo(0)
        ImeArt = sInfo(1)
        Opis4 = sInfo(2)
        Opis5 = sInfo(3)
        Opis6 = sInfo(4)
        Opis7 = sInfo(5)
        Opis8 = sInfo(6)
        Opis9 = sInfo(7)
        Opis10 = sInfo(8)

        ' Drugo6 is added as a new line of Opis8, prefixed with "bez " when KontraAPod6 is Da; for
        ' example code 12 with name X gives "bez 12 X". If the record does not load, no text is
        ' added, but the code is still sent as @APod6.
        If Drugo6 <> "" Then
            Dim oBD As New BazaDrugoX
            oBD.KoeDrugo = "6"
            If oBD.Podigni(Drugo6, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
                If KontraAPod6 = DaNe.Da Then
                    Opis8 = Opis8 & vbCrLf & "bez " & Drugo6 & " " & oBD.Ime
                Else
                    Opis8 = Opis8 & vbCrLf & Drugo6 & " " & oBD.Ime
                End If

            End If
        End If

        ' Same as Drugo6 but for the seventh group; its line comes after the Drugo6 line in Opis8.
        If Drugo7 <> "" Then
            Dim oBD As New BazaDrugoX
            oBD.KoeDrugo = "7"
            If oBD.Podigni(Drugo7, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
                If KontraAPod7 = DaNe.Da Then
                    Opis8 = Opis8 & vbCrLf & "bez " & Drugo7 & " " & oBD.Ime
                Else
                    Opis8 = Opis8 & vbCrLf & Drugo7 & " " & oBD.Ime
                End If

            End If
        End If


        ' The division description goes into KomentIzv, not Opis8. A failed lookup adds nothing,
        ' but Div is still sent as @Sifra_Div.
        If Div <> "" Then
            Dim oBD As New BazaDivizii
            If oBD.Podigni(Div, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
                KomentIzv = KomentIzv & vbCrLf & Div & " " & oBD.Ime
            End If
        End If

        ' KoiPodg replaces Podgr only after DajKoment has already used the single Podgr, so the
        ' header from sInfo shows Podgr while the stored procedure gets the KoiPodg list. The
        ' leading vbCrLf in KomentIzv is removed by Trim when it is passed on.
        If KoiPodg <> "" Then
            Podgr = KoiPodg
            KomentIzv = KomentIzv & vbCrLf & "Podgrupi: " & KoiPodg
        End If

        ' Same replacement for groups: the KoiGrupi text overrides Grupa for @Sifra_Gr and is
        ' listed in KomentIzv.
        If KoiGrupi <> "" Then
            Grupa = KoiGrupi
            KomentIzv = KomentIzv & vbCrLf & "Grupi: " & KoiGrupi
        End If

        With cmd
            .Connection = cn
            ' This report uses the TimeOutOgromen option, while KalkCenaCinenjeArt uses
            ' TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSP

            ' Each filter that is an empty string is sent as DBNull.Value; non-empty organisation,
            ' group-code and brand values are converted with Konv.ObjVoInt, and dates with
            ' Convert.ToDateTime.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(SifOrgEd = "", DBNull.Value, Konv.ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Convert.ToDateTime(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Convert.ToDateTime(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))
            ' Sent as either 'D' or NULL, following the flag conversion at the top of the method.
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod1", IIf(KFAPod1 = "", DBNull.Value, KFAPod1)))
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod2", IIf(KFAPod2 = "", DBNull.Value, KFAPod2)))
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod3", IIf(KFAPod3 = "", DBNull.Value, KFAPod3)))
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod4", IIf(KFAPod4 = "", DBNull.Value, KFAPod4)))
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod5", IIf(KFAPod5 = "", DBNull.Value, KFAPod5)))
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod6", IIf(KFAPod6 = "", DBNull.Value, KFAPod6)))
            .Parameters.Add(New SqlClient.SqlParameter("@KFAPod7", IIf(KFAPod7 = "", DBNull.Value, KFAPod7)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            ' Group, subgroup and location are passed as text, not converted to integers, so a
            ' KoiGrupi or KoiPodg list can reach the stored procedure unchanged.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))

            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", IIf(ImeArtDel = "", DBNull.Value, ImeArtDel)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
        End With

        ' The constructor gets the title in upper case through UCase, while the window Text below
        ' keeps the original casing.
        i = New IzvPreglKomerc(ImeRep, ImeSP, UCase(Tl), Ime.Trim, ImeArt.Trim)
        i.gSifraOe = SifOrgEd
        i.gDatDokOd = DatOd
        i.gDatDokDo = DatDo
        i.Text = Tl
        i.OutPutNa = EkranPrinter
        i.Orientacija = OrientacijaRep
        ' Startuvaj is called only after the command and all four Opis/KomentIzv header values
        ' have been set.
        i.PostTekRep(cmd)
        i.Opis3456(Opis4.Trim, Opis5.Trim, Opis6.Trim, Opis7.Trim)
        i.Opis78910(Opis8.Trim, Opis9.Trim, Opis10.Trim, KomentIzv.Trim)

        i.Startuvaj()
        ' Only the "E" and "G" targets open the window; any other EkranPrinter value runs
        ' Startuvaj without calling Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            i.Show()
        End If

    End Sub

    '*** Izvestaj  kalkulacija cena cinenje PROIZVOD ***
    Public Shared Sub KalkCenaCinenjeArt(ByVal EkranPrinter As String, ByVal OrgEdPriem As String, _
         ByVal GrOrgPriem As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal OrgEdTros As String, _
         ByVal GrOrgTros As String, ByVal Godina As String, ByVal Mesec As String, _
        ByVal DatOd As Date, ByVal DatDo As Date, ByVal BrVrabOe As String, ByVal BrVrabOst As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim i As IzvPreglKomerc
        Dim x As Greski
        Dim ImeRep = "crKalkCenaCinenjeArt"
        Dim ImeSP = "sp_KalkCenaCinenjeArt"
        ' The title appends Mesec and Godina joined with a slash, exactly as passed; these values
        ' are used only in the text and are not sent to the stored procedure.
        Dim Tl = "KALKULACIJA NA GOTOV PROIZVOD ZA " & Mesec & "/" & Godina
        Dim ImeOE As String
        ImeOE = ""
        Dim ImeArt As String
        ImeArt = ""
        Dim bOpisOE As New BazaOrgEd
        ' Header lines are built in a fixed order: receiving unit, receiving group, cost unit,
        ' cost group. A lookup that fails leaves its line out, and a leading vbCrLf is trimmed at
        ' the constructor call.
        If bOpisOE.Podigni(OrgEdPriem, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
            ImeOE = "Priem " & OrgEdPriem & " " & bOpisOE.ImeOE
        End If
        '-Grupa org ed
        Dim bGr As New BazaGrOrg
        If bGr.Podigni(GrOrgPriem, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
            ImeOE = ImeOE & vbCrLf & "Priem " & GrOrgPriem & " " & bGr.ImeGrOrg
        End If

        '-Osnovna org edinica 
        Dim bOE As New BazaOrgEd
        If bOE.Podigni(OrgEdTros, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
            ImeOE = ImeOE & vbCrLf & "Tro{ok " & OrgEdTros & " " & bOE.ImeOE
        End If
        '-Grupa org ed
        If bGr.Podigni(GrOrgTros, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
            ImeOE = ImeOE & vbCrLf & "Tro{ok " & GrOrgTros & " " & bGr.ImeGrOrg
        End If

        ' When only ArtDo loads, ImeArt starts with " do …"; the leading space is removed by Trim
        ' when passed to IzvPreglKomerc.
        If ArtOd <> "" OrElse ArtDo <> "" Then
            Dim bArtOd As New BazaArtikl
            If bArtOd.Podigni(ArtOd, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
                ImeArt = "od " & ArtOd & " " & bArtOd.ImeArt
            End If
            Dim bArtDo As New BazaArtikl
            If bArtDo.Podigni(ArtDo, modGlobConst.PodigniOpcii.Postoecki, x) = True Then
                ImeArt = ImeArt & " do " & ArtDo & " " & bArtDo.ImeArt
            End If
        End If

        ' Employee counts are appended as given, each on its own line after the article range.
        If BrVrabOe <> "" Then
            ImeArt = ImeArt & vbCrLf & "br.vrab. org.ed. " & BrVrabOe
        End If
        If BrVrabOst <> "" Then
            ImeArt = ImeArt & vbCrLf & "br.vrab. ost. " & BrVrabOst
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSP
            ' This method uses explicit If/Else instead of IIf, but keeps the same rule: an empty
            ' string is sent as NULL, otherwise the value is sent.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If

            If ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If

            ' Organisation unit codes are converted to integers, while the group codes for cost
            ' and receiving are sent as text.
            If OrgEdTros <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_Tros", Konv.ObjVoInt(OrgEdTros)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_Tros", DBNull.Value))
            End If
            If GrOrgTros <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg_Tros", GrOrgTros))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg_Tros", DBNull.Value))
            End If

            If OrgEdPriem <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_Priem", Konv.ObjVoInt(OrgEdPriem)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_Priem", DBNull.Value))
            End If

            If GrOrgPriem <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg_Priem", GrOrgPriem))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg_Priem", DBNull.Value))
            End If
            ' Both dates come in as Date values and are always sent, so this report has no NULL
            ' option for the period.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))


            ' Employee counts go to the stored procedure as integers through Konv.ObjVoInt, or as
            ' NULL when empty.
            If BrVrabOe <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Br_Vrab_Oe", Konv.ObjVoInt(BrVrabOe)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Br_Vrab_Oe", DBNull.Value))
            End If

            If BrVrabOst <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Br_Vrab_Ost", Konv.ObjVoInt(BrVrabOst)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Br_Vrab_Ost", DBNull.Value))
            End If

        End With

        ' Unlike KPIKasa, the title is not upper-cased here. gSifraOe, the date fields and
        ' Orientacija are not set, and there are no Opis calls, so only the two header texts
        ' describe the filters.
        i = New IzvPreglKomerc(ImeRep, ImeSP, Tl, ImeOE.Trim, ImeArt.Trim)
        i.Text = Tl
        i.OutPutNa = EkranPrinter
        i.PostTekRep(cmd)
        i.Startuvaj()
        ' As in KPIKasa, the window is shown only for the "E" and "G" output targets.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            i.Show()
        End If

    End Sub

End Class
