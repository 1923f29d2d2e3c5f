' Builds and launches the article sales list report, or its detailed variant, by running a stored
' procedure through an IzvPreglDM5 report object. The method first assembles two header
' description strings from the date range, organisational unit, organisational group, document
' types and article status. It then fills a stored procedure command with matching parameters. The
' command goes to the report through PostTekRep, and Startuvaj runs with a startup alias chosen
' from the column and accounts flags. The form is shown only for certain output targets.
Imports System.Data.SqlClient
Imports WTrgP.ModRMaster
Imports WTrgP.Konv
Imports WTrgP.CustomFmt
Imports WTrgP.LimitedStr
Imports WTrgP.StrUtil
Imports WTrgP.GlavnoMisc
Imports WTrgP.DataUtil
Imports WTrgP.ModTipDokReg
Imports WTrgP.ModMatReg
Imports WTrgP.TrgPrefix
Imports WTrgP.Tips
Imports WTrgP.Duri
Imports WTrgP.AppEvents
Imports WTrgP.WTrgMisEvents
Imports WTrgP.ModPaPr
Imports WTrgP.ModPrv
Imports WTrgP.ModRepBro
Imports WTrgP.ModC
Imports WTrgP.WTrg
Imports WTrgP.Opc
Imports WTrgP.ModMaster
Partial Public Class IzvDM5
#Region "Prodazba - detalen prikaz - dopolnitelo za DM5"
    ''' <summary>
    ''' ArtOd, ArtDo, Dob, PatMan and PatRef are accepted but play no part in the description or the
    ''' command; filtering by article comes through aFLT instead.
    ''' </summary>
    Public Shared Sub ProdArtLista(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                                   ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, ByVal TipDokProd As String, _
                                   ByVal PatMan As String, ByVal PatRef As String, ByVal StatusArt As String, ByVal KojRep As ModRepBro.KakovReport, _
                                   ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, _
                                   ByVal OrgKoloniDali As Boolean, ByVal wSmetki As String)

        Dim SelCmd As New SqlCommand
        Dim crRpt As IzvPreglDM5
        Dim StrSql As String = "SP_SMD_Prod_Art_Lista"
        Dim NazivReport As String = resOpisi.GetStrRob("rt-prodart-lista-dm5").ToUpper

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""
        Dim ImeRptKojStoGoNema As String = "crNemaTakov"

        ' Any KojRep other than Detalen keeps the list procedure and title; Detalen swaps both at
        ' once so the title always matches the procedure being run.
        If KojRep = ModRepBro.KakovReport.Detalen Then
            StrSql = "SP_SMD_Prod_Art_Det"
            NazivReport = resOpisi.GetStrRob("rt-prodart-det-dm5").ToUpper
        End If

        If SiteDat = False Then
            Opis2 = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If

        ' Each extra header line is prefixed with vbNewLine; when SiteDat is True Opis2 starts
        ' with that line break, which the Trim at the report constructor removes.
        If OrgEd <> "" Then Opis2 += vbNewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)

        If SifGrOrg <> "" Then Opis2 += vbNewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)

        If TipDokProd <> "" Then Opis1 = resOpisi.GetStrRob("p-tipdoki") & TipDokProd
        If StatusArt <> "" Then Opis1 += vbNewLine & resOpisi.GetStrRob("status") & StatusArt

        ' Runs after the local header text is built, so any filter text from aFLT is combined with
        ' the finished date, unit and status lines.
        aFLT_Opisi(aFLT, Opis1, Opis2)

        With SelCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSql


            If SiteDat = False Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If

            ' Empty strings are sent as explicit NULL through DBNull.Value, so these two
            ' parameters are always present on the command.
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@StatusArt", IIf(StatusArt = "", DBNull.Value, StatusArt)))

            ' Unlike the list and status filters, an empty unit or group code leaves the parameter
            ' off the command entirely.
            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))

            ' The flag is added only when PrikPoObj is False; per-object display sends nothing.
            If PrikPoObj = False Then
                .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            End If

            If wSmetki = "D" Then
                .Parameters.Add(New SqlParameter("@Smetki", "D"))
            End If

            ' Added after the method's own parameters, so the article filter values from aFLT are
            ' appended last.
            aFLT_Param(aFLT, SelCmd)

        End With
        crRpt = New IzvPreglDM5(ImeRptKojStoGoNema, StrSql, NazivReport, Opis2.Trim, Opis1.Trim)
        crRpt.Text = NazivReport
        crRpt.OutPutNa = EkranPrinter
        crRpt.PostTekRep(SelCmd)

        Dim AliasStartup As String = ""

        ' Example: OrgKoloniDali True with wSmetki "D" gives "ctab_smetki", OrgKoloniDali False
        ' with "D" gives "smetki", True alone gives "ctab", and neither gives an empty alias.
        If OrgKoloniDali Then
            AliasStartup = "ctab"
            If wSmetki = "D" Then
                AliasStartup += "_smetki"
            End If
        ElseIf wSmetki = "D" Then
            AliasStartup = "smetki"
        End If

        crRpt.Startuvaj(AliasStartup)

        ' Any other EkranPrinter value still runs Startuvaj but skips Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then crRpt.Show()
    End Sub
#End Region
End Class
