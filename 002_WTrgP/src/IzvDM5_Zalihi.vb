' Builds the stock and coverage report, or its EK5 variant, through an IzvPreglDM5 report object.
' It chooses the procedure and title from wDaliEK5 and converts the zero-stock choice into a
' "D"/"N" flag. It assembles header lines, dropping the date line for EK5. It then fills the
' stored procedure parameters and adds the aFLT article filter last. The report runs with an
' optional "ctab" alias and is shown only for the "E" and "G" targets.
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

#Region "Zalihi i domet"
    ''' <summary>
    ''' ArtOd, ArtDo, Dob, PatMan and PatRef are accepted but not used in the header or the command.
    ''' </summary>
    Public Shared Sub ZalihiDomet(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, _
                                       ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, _
                                       ByVal TipDokProd As String, ByVal PatMan As String, ByVal PatRef As String, _
                                       ByVal SamoNulaZal As DaNe, ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, _
                                       ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByVal OrgKoloniDali As Boolean, _
                                       ByVal wDaliEK5 As Boolean)

        Dim SelCmd As New SqlCommand
        Dim crRpt As IzvPreglDM5
        Dim StrSql As String = "SP_SMD_Zalihi_Domet"

        ' wDaliEK5 switches both the procedure and the title, and the EK5 title is a fixed literal
        ' rather than a resOpisi text.
        If wDaliEK5 Then
            StrSql = "SP_SMD_Zalihi_Domet_EK5"
        End If

        Dim NazivReport As String = resOpisi.GetStrRob("rt-zaliha-domet-dm5").ToUpper
        If wDaliEK5 Then
            NazivReport = "Zaliha artikala (EK5)"
        End If

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""
        Dim ImeRptKojStoGoNema As String = "crNemaTakov"

        ' Maps the DaNe value to "D" for Da and "N" for anything else; IIf returns Object, so
        ' ObjVoStr turns it back into a string.
        Dim wSamoNulaZal As String = ObjVoStr(IIf(SamoNulaZal = ModRepBro.DaNe.Da, "D", "N"))

        Opis2 = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString

        ' The EK5 variant clears the date line from the header, yet both dates are still sent as
        ' parameters below.
        If wDaliEK5 Then
            Opis2 = ""
        End If

        If OrgEd <> "" Then Opis2 += vbNewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then Opis2 += vbNewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        ' This assignment replaces Opis1, and the document type line is then appended after it
        ' with a line break.
        If SamoNulaZal = ModRepBro.DaNe.Da Then Opis1 = resOpisi.GetStrRob("n-zal_edn_nula")
        If TipDokProd <> "" Then Opis1 += vbNewLine & resOpisi.GetStrRob("p-tipdoki") & TipDokProd

        aFLT_Opisi(aFLT, Opis1, Opis2)

        With SelCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSql
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            End If

            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))

            If PrikPoObj = False Then
                .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            End If
            ' Example: SamoNulaZal Da sends "D", while Ne gives "N", which is sent as NULL, so the
            ' procedure only ever receives "D" or NULL.
            .Parameters.Add(New SqlParameter("@SamoNulaZal", IIf(wSamoNulaZal = "N", DBNull.Value, wSamoNulaZal)))

            ' Article filter parameters from aFLT are added after all of the method's own
            ' parameters.
            aFLT_Param(aFLT, SelCmd)

        End With
        crRpt = New IzvPreglDM5(ImeRptKojStoGoNema, StrSql, NazivReport, Opis2.Trim, Opis1.Trim)
        crRpt.Text = NazivReport
        crRpt.OutPutNa = EkranPrinter
        crRpt.PostTekRep(SelCmd)

        Dim AliasStartup As String = ""
        ' Only the "ctab" alias is possible here, and it depends on OrgKoloniDali alone.
        If OrgKoloniDali Then AliasStartup = "ctab"

        crRpt.Startuvaj(AliasStartup)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then crRpt.Show()
    End Sub
#End Region
End Class
