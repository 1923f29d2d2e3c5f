' Builds the KPI report by turning the caller's filter arguments into a call to the stored
' procedure sp_KPI and passing it to an IzvPreglKomerc report window. The exclusion flags become
' "D" strings, and DajKoment and PolniKoment run before the caption text is read back from sInfo.
' Caption lines for Drugo6, Drugo7, the division and the subgroup and group lists are then
' appended, and the command parameters are built with empty strings sent as NULL. Finally the
' report object gets the command and captions, is started, and is shown only for screen-type
' output.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

#Region "KPI"
    ''' <summary>
    ''' An empty string in any filter argument means no filter: it reaches the procedure as DBNull.
    ''' KoiPodg and KoiGrupi, when given, replace Podgr and Grupa in the query.
    ''' </summary>
    Public Shared Sub KPI(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, _
                          ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Grupa As String, _
                          ByVal Podgr As String, ByVal Lokac As String, ByVal Brand As String, ByVal TipDokProd As String, ByVal KoiBrandovi As String, _
                          ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                          ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal KoiPodg As String, ByVal KoiGrupi As String, ByVal ImeArtDel As String, _
                          ByVal KontraAPod1 As DaNe, ByVal KontraAPod2 As DaNe, ByVal KontraAPod3 As DaNe, _
                          ByVal KontraAPod4 As DaNe, ByVal KontraAPod5 As DaNe, ByVal KontraAPod6 As DaNe, _
                          ByVal KontraAPod7 As DaNe, ByVal Div As String)

        Dim cmdIzvestaj As New SqlCommand
        Dim VrtiRepKPI As IzvPreglKomerc
        Dim Frm As String = "crKPI"
        Dim ImeSp$ = "sp_KPI"
        Dim ImeNaFormReport As String = "KPI"
        Dim Tite As String = ""
        Dim Tec As String = ""
        Dim Excel As String = ""
        Dim O345_1 As String = ""
        Dim O345_2 As String = ""
        Dim O345_3 As String = ""
        Dim O345_4 As String = ""
        Dim O78_1 As String = ""
        Dim O78_2 As String = ""
        Dim O78_3 As String = ""
        Dim O910 As String = ""
        Dim Greska As Greski
        Dim Orientacija As String = "P"
        Dim Dokum As String = ""
        Dim KomFpApod1 As String = ""
        Dim KomFpApod2 As String = ""
        Dim KomFpApod3 As String = ""
        Dim KomFpApod4 As String = ""
        Dim KomFpApod5 As String = ""
        Dim KomFpApod6 As String = ""
        Dim KomFpApod7 As String = ""
        Dim SoKomBrandS As String = ""
        ' Each KontraAPod flag is sent as "D" only when it is Da. Otherwise it stays empty and
        ' becomes NULL, so KontraAPod3 = Da with Drugo3 = "4" sends @APod3 = 4 and @KFAPod3 = "D".
        If KontraAPod1 = DaNe.Da Then
            KomFpApod1 = "D"
        End If
        If KontraAPod2 = DaNe.Da Then
            KomFpApod2 = "D"
        End If
        If KontraAPod3 = DaNe.Da Then
            KomFpApod3 = "D"
        End If
        If KontraAPod4 = DaNe.Da Then
            KomFpApod4 = "D"
        End If
        If KontraAPod5 = DaNe.Da Then
            KomFpApod5 = "D"
        End If
        If KontraAPod6 = DaNe.Da Then
            KomFpApod6 = "D"
        End If
        If KontraAPod7 = DaNe.Da Then
            KomFpApod7 = "D"
        End If
        ' Arguments are positional. Drugo6, Drugo7, Div, KoiPodg, KoiGrupi and ImeArtDel are not
        ' passed here; their caption lines are added below. Grupa and Podgr go in before KoiGrupi
        ' and KoiPodg can overwrite them, so this caption reflects the single values.
        DajKoment(SifOrgEd, "", "", DatOd, DatDo, _
                  ArtOd, ArtDo, "", "", "", Grupa, Podgr, "", Brand, "", "", "", "", "", "", "", "", "", Lokac, "", "", Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", "", "", "", "", "")
        PolniKoment(Koment)
        ' sInfo slots 0 to 8 map to the title, the second heading and the two description blocks,
        ' so this index order must match how sInfo is filled.
        Tite = sInfo(0)
        Tec = sInfo(1)
        O345_1 = sInfo(2)
        O345_2 = sInfo(3)
        O345_3 = sInfo(4)
        O345_4 = sInfo(5)
        O78_1 = sInfo(6)
        O78_2 = sInfo(7)
        O78_3 = sInfo(8)

        ' A caption line is appended only when the code is found. An unknown Drugo6 adds nothing
        ' to the caption but is still sent as @APod6. With KontraAPod6 = Da the line reads "bez
        ' <code> <name>".
        If Drugo6 <> "" Then
            Dim oDrugo As New BazaDrugoX
            oDrugo.KoeDrugo = "6"
            If oDrugo.Podigni(Drugo6, PodigniOpcii.Postoecki, Greska) Then
                If KontraAPod6 = DaNe.Da Then
                    O78_1 = O78_1 & ControlChars.CrLf & "bez " & Drugo6 & " " & oDrugo.Ime
                Else
                    O78_1 = O78_1 & ControlChars.CrLf & Drugo6 & " " & oDrugo.Ime
                End If
            End If
        End If

        ' Same as Drugo6, appended to the same O78_1 block after any Drugo6 line.
        If Drugo7 <> "" Then
            Dim oDrugo As New BazaDrugoX
            oDrugo.KoeDrugo = "7"
            If oDrugo.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) Then
                If KontraAPod7 = DaNe.Da Then
                    O78_1 = O78_1 & ControlChars.CrLf & "bez " & Drugo7 & " " & oDrugo.Ime
                Else
                    O78_1 = O78_1 & ControlChars.CrLf & Drugo7 & " " & oDrugo.Ime
                End If
            End If
        End If

        ' O910 starts empty, so its first line begins with CrLf. The Trim in the Opis78910 call
        ' removes that leading break.
        If Div <> "" Then
            Dim oDiv As New BazaDivizii
            If oDiv.Podigni(Div, PodigniOpcii.Postoecki, Greska) Then
                O910 = O910 & ControlChars.CrLf & Div & " " & oDiv.Ime
            End If
        End If
        ' With Podgr = "12" and KoiPodg = "12,15", @Sifra_Podg receives "12,15" and the caption
        ' shows "Podgrupi: 12,15".
        If KoiPodg <> "" Then
            Podgr = KoiPodg
            O910 = O910 & ControlChars.CrLf & "Podgrupi: " & KoiPodg
        End If

        If KoiGrupi <> "" Then
            Grupa = KoiGrupi
            O910 = O910 & ControlChars.CrLf & "Grupi: " & KoiGrupi
        End If

        With cmdIzvestaj
            .Connection = cn
            ' Uses the TimeOutOgromen setting rather than the default command timeout.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSp
            ' Codes and dates arrive as strings. Numeric ones are converted with Konv.ObjVoInt and
            ' dates with Convert.ToDateTime, which parses using the current culture.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(SifOrgEd = "", DBNull.Value, Konv.ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Convert.ToDateTime(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Convert.ToDateTime(DatDo))))
            .Parameters.Add(New SqlParameter("@APod1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))

            .Parameters.Add(New SqlParameter("@APod6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))

            ' These flags are either "D" or NULL, never any other value.
            .Parameters.Add(New SqlParameter("@KFAPod1", IIf(KomFpApod1 = "", DBNull.Value, KomFpApod1)))
            .Parameters.Add(New SqlParameter("@KFAPod2", IIf(KomFpApod2 = "", DBNull.Value, KomFpApod2)))
            .Parameters.Add(New SqlParameter("@KFAPod3", IIf(KomFpApod3 = "", DBNull.Value, KomFpApod3)))
            .Parameters.Add(New SqlParameter("@KFAPod4", IIf(KomFpApod4 = "", DBNull.Value, KomFpApod4)))
            .Parameters.Add(New SqlParameter("@KFAPod5", IIf(KomFpApod5 = "", DBNull.Value, KomFpApod5)))
            .Parameters.Add(New SqlParameter("@KFAPod6", IIf(KomFpApod6 = "", DBNull.Value, KomFpApod6)))
            .Parameters.Add(New SqlParameter("@KFAPod7", IIf(KomFpApod7 = "", DBNull.Value, KomFpApod7)))
            ' Article range, group, subgroup, location, document type and ImeArtDel are passed as
            ' text without conversion.
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@ImeArtDel", IIf(ImeArtDel = "", DBNull.Value, ImeArtDel)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))

        End With
        ' The title is upper-cased for the report header ("KPI" stays "KPI"), and the form caption
        ' below keeps the original case.
        VrtiRepKPI = New IzvPreglKomerc(Frm, ImeSp, UCase(ImeNaFormReport), Tite.Trim, Tec.Trim)

        VrtiRepKPI.gSifraOe = SifOrgEd
        VrtiRepKPI.gDatDokOd = DatOd
        VrtiRepKPI.gDatDokDo = DatDo
        VrtiRepKPI.Text = ImeNaFormReport
        VrtiRepKPI.OutPutNa = EkranPrinter
        VrtiRepKPI.Orientacija = Orientacija
        ' The command is handed over before Startuvaj, and the description blocks are set before
        ' the report starts running.
        VrtiRepKPI.PostTekRep(cmdIzvestaj)
        VrtiRepKPI.Opis3456(O345_1.Trim, O345_2.Trim, O345_3.Trim, O345_4.Trim)
        VrtiRepKPI.Opis78910(O78_1.Trim, O78_2.Trim, O78_3.Trim, O910.Trim)
        VrtiRepKPI.Startuvaj()
        ' Only "E" and "G" open the window with Show. For any other EkranPrinter value the report
        ' is only configured and started.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then VrtiRepKPI.Show()
    End Sub
#End Region


End Class
