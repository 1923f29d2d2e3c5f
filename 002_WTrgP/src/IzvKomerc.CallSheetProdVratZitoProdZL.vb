' Builds two commercial reports for the IzvKomerc class. Each one fills a stored-procedure
' SqlCommand on the shared connection modPrv.cn from string filter arguments and hands it to an
' IzvPreglKomerc viewer. An empty filter string becomes a DBNull parameter, so the procedure gets
' NULL for each unused filter. CallSheet executes its procedure once to read two output values
' into the header text, then builds a filter-description array through IzvPreglOpisi.PopolniOpisi.
' ProdVratZitoProdZL never executes its command and only composes header text from lookups and
' filter values; both call PostTekRep before Startuvaj and show a window only for output codes E
' or G.
Imports System.Data.SqlClient
Partial Public Class IzvKomerc
    ''' <summary>
    ''' Produces the call sheet from crCallSheet and sp_ProdPo_Komint_Obj. Kup and wKomerc feed both
    ''' the header and the procedure, while the many other filters go to the procedure and to the
    ''' description block.
    ''' </summary>
    Public Shared Sub CallSheet(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Brand As String, ByVal Dob As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lok As String, ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal TipKup As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal Pat As String, ByVal KomercKako As String, ByVal TipDokProd As String, ByVal Danok As DaNe, ByVal SifTip As String, ByVal Kup As String, ByVal wKomerc As String)
        Dim cmdMas As New SqlClient.SqlCommand
        Dim rptDokum As IzvPreglKomerc
        Dim rptOpisi As IzvPreglOpisi
        Dim OpisiF As String
        Dim Rekl As String
        Dim vPat As String
        Dim Opis() As String
        Dim gl As Greski
        Dim SoDanok As String
        Dim NazSP As String

        Dim NazRpt As String = "crCallSheet"
        NazSP = "sp_ProdPo_Komint_Obj"
        Rekl = "CALL SHEET"
        Dim Oriental As String = "L"
        OpisiF = ""
        vPat = ""
        ' The flag sent as @SoDanok is always "D" or "N". For example, Danok = DaNe.Ne gives "N",
        ' and any other DaNe value keeps "D".
        SoDanok = "D"
        If Danok = DaNe.Ne Then
            SoDanok = "N"
        End If
        ' Header text is built only from lookups that succeed. When Podigni returns False, OpisiF
        ' stays unchanged, and the gl value it receives is not inspected here.
        If Kup <> "" Then
            Dim oBazaKom As New BazaKomint
            If oBazaKom.Podigni(Kup, PodigniOpcii.Postoecki, gl) Then
                OpisiF = Kup + " " + oBazaKom.ImeKup
            End If
        End If
        If wKomerc <> "" Then
            Dim oBazaK As New BazaKObj
            If oBazaK.Podigni(Kup, wKomerc, PodigniOpcii.Postoecki, gl) Then
                ' This line prefixes a CR LF even when the customer line above was not added, so
                ' with only wKomerc found the header starts with a blank line.
                OpisiF = OpisiF & vbCrLf & wKomerc & " " & oBazaK.ImeObj
            End If
        End If
        With cmdMas
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP
            ' IIf evaluates both branches, so the Konv conversion is also called when the string
            ' is empty, and its result is simply not used then. Every filter line below follows
            ' the same pattern.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(wKomerc = "", DBNull.Value, Konv.ObjVoInt(wKomerc))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod1", IIf(KDrugo1 = "", DBNull.Value, Konv.ObjVoInt(KDrugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod2", IIf(KDrugo2 = "", DBNull.Value, Konv.ObjVoInt(KDrugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod3", IIf(KDrugo3 = "", DBNull.Value, Konv.ObjVoInt(KDrugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod4", IIf(KDrugo4 = "", DBNull.Value, Konv.ObjVoInt(KDrugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod5", IIf(KDrugo5 = "", DBNull.Value, Konv.ObjVoInt(KDrugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(KoiGradovi = "", DBNull.Value, KoiGradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(KoiRegioni = "", DBNull.Value, KoiRegioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            ' Unlike the other filters, KomercKako is passed as given, so an empty string reaches
            ' the procedure as an empty string rather than NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", SoDanok))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            ' These two output parameters are declared as VarChar with Size 40, so the procedure
            ' can return at most 40 characters in each.
            .Parameters.Add(New SqlClient.SqlParameter("@Patnik", SqlDbType.VarChar))
            .Parameters("@Patnik").Size = 40
            .Parameters("@Patnik").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@AdresaKup", SqlDbType.VarChar))
            .Parameters("@AdresaKup").Size = 40
            .Parameters("@AdresaKup").Direction = ParameterDirection.Output
            ' The procedure must run here, before the report is created, because the two output
            ' values it sets become the second header block passed to the IzvPreglKomerc
            ' constructor.
            .ExecuteNonQuery()
            vPat = Konv.ObjVoStr(.Parameters("@Patnik").Value)
            ' vPat ends up as the @Patnik value, then a CR LF, then the @AdresaKup value. Both are
            ' converted through Konv.ObjVoStr.
            vPat = vPat & vbCrLf & Konv.ObjVoStr(.Parameters("@AdresaKup").Value)
        End With
        rptDokum = New IzvPreglKomerc(NazRpt, NazSP, Rekl, OpisiF, vPat)
        rptDokum.ImaFlaOpisi = True
        rptOpisi = New IzvPreglOpisi

        ' PopolniOpisi takes its filters by position, and most slots are filled with "" or
        ' DaNe.Ne. Moving an argument changes which description it produces. Opis is not sized
        ' here, so the array assigned to FlaOpisi next is whatever this call leaves in it.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", GOrgEd, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", Lok, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, "", "", "", "", SoDanok, "", DaNe.Ne, "", Opis, "", "")
        rptDokum.FlaOpisi = Opis
        rptDokum.Text = Rekl
        rptDokum.OutPutNa = EkranPrinter
        rptDokum.Orientacija = Oriental
        ' The same command object, with its parameters already set by the earlier execution, is
        ' handed to the report before Startuvaj runs.
        rptDokum.PostTekRep(cmdMas)
        rptDokum.FixniColVoExcel = True
        rptDokum.FixSirKolExcel = 1500
        rptDokum.Startuvaj()
        ' For output codes other than "E" or "G", the report is started but no window is shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rptDokum.Show()
        End If
    End Sub

    ''' <summary>
    ''' Produces the sold/returned report from crNemaTakov. KojIzv chooses between two procedures
    ''' and the title suffix, and the header text is composed locally from the filter values.
    ''' </summary>
    Public Shared Sub ProdVratZitoProdZL(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Brand As String, ByVal KojIzv As String)
        Dim cmdMas As New SqlClient.SqlCommand
        Dim rptDokum As IzvPreglKomerc
        Dim OpisiF As String
        Dim Rekl As String
        Dim vPat As String
        Dim Oriental As String = "L"
        Dim gl As Greski
        Dim NazRpt As String = "crNemaTakov"
        Dim NazSP As String
        Dim NazSP1 As String
        NazSP = "sp_Prod_Vrat_Prod_ZL"
        ' NazSP1 keeps the default procedure name in both branches and is what the report
        ' constructor receives. Only NazSP, which is used as CommandText, switches for KojIzv =
        ' "O".
        NazSP1 = "sp_Prod_Vrat_Prod_ZL"
        Rekl = "PRODADENO/VRATENO PO MLE^NI RESTORANI"
        OpisiF = ""
        vPat = ""
        ' Only the exact value "O" selects the Ohrid procedure and the " OHRID" suffix. Any other
        ' value, including an empty string, gives the default procedure and " SKOPJE".
        If KojIzv = "O" Then
            Rekl = Rekl & " OHRID"
            NazSP = "sp_Prod_Vrat_Prod_ZL_ohrid"
        Else
            Rekl = Rekl & " SKOPJE"
        End If

        If OrgEd <> "" Then
            Dim OrgE As New BazaOrgEd
            If OrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, gl) Then
                ' OpisiF starts empty, so each header line, including this one, begins with CR LF.
                ' For example, if only Grupa resolves, the text is CR LF followed by "Grupa: " and
                ' the group name.
                OpisiF = OpisiF & Chr(13) & Chr(10) & "Organizaciona edinica: " & OrgE.ImeOE
            End If
        End If
        If Grupa <> "" Then
            Dim oGrupa As New BazaGrupi
            If oGrupa.Podigni(Grupa, PodigniOpcii.Postoecki, gl) Then
                OpisiF = OpisiF & vbCrLf & "Grupa: " & oGrupa.ImeGrupa
            End If
        End If
        If Podgr <> "" Then
            Dim oPod As New BazaPodgrupi
            If oPod.Podigni(Podgr, PodigniOpcii.Postoecki, gl) Then
                OpisiF = OpisiF & vbCrLf & "Podgrupa: " & oPod.ImePodGr
            End If
        End If
        If Brand <> "" Then
            Dim oBrand As New BazaBrand
            If oBrand.Podigni(Brand, PodigniOpcii.Postoecki, gl) Then
                OpisiF = OpisiF & vbCrLf & "Brend: " & oBrand.ImeBrend
            End If
        End If
        ' The period line appears only when both dates are given, formatted as dd.MM.yyyy. A
        ' single date still goes to the procedure but is left out of the header.
        If DatOd <> "" AndAlso DatDo <> "" Then
            vPat = vPat & vbCrLf & "Za period: " & Konv.TxtVoDate(DatOd).ToString("dd.MM.yyyy") & " - " & Konv.TxtVoDate(DatDo).ToString("dd.MM.yyyy")
        End If
        ' Examples: ArtOd=ArtDo=100 gives "Za artikl: 100". ArtOd=100 with ArtDo=200 gives "Za
        ' artikli od: 100 - 200". ArtDo given alone adds no header line but is still sent as
        ' @Sifra_Art_Do.
        If ArtOd <> "" Then
            If ArtDo <> "" Then
                If ArtOd = ArtDo Then
                    vPat = vPat & vbCrLf & "Za artikl: " & ArtOd
                Else
                    vPat = vPat & vbCrLf & "Za artikli od: " & ArtOd & " - " & ArtDo
                End If
            Else
                vPat = vPat & vbCrLf & "Za artikli od: " & ArtOd
            End If

        End If

        With cmdMas
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP

            ' Here the filter strings are passed unconverted except the dates, which go through
            ' Konv.TxtVoDate. The command is only prepared here; nothing in this method executes
            ' it.
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", OrgEd))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", GOrgEd))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.TxtVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.TxtVoDate(DatDo)))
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

            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Brand = "" Then
                ' The Brand argument is sent under the parameter name @Sifra_Drg, while CallSheet
                ' uses @Sifra_Brand for its Brand filter.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Brand))
            End If
        End With
        rptDokum = New IzvPreglKomerc(NazRpt, NazSP1, Rekl, OpisiF, vPat)
        rptDokum.Text = Rekl
        rptDokum.OutPutNa = EkranPrinter
        rptDokum.Orientacija = Oriental
        ' The report receives the prepared command before Startuvaj, matching the order used in
        ' CallSheet.
        rptDokum.PostTekRep(cmdMas)
        rptDokum.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rptDokum.Show()
        End If
    End Sub

End Class
