' Produces the synthetic layout participation report, optionally in its previous-year comparison
' variant, through an IzvPreglDM5 report object. It collects header lines for the date range,
' organisational unit or group, document types and stock article type. The stock article type name
' is read from BazaTipArtZal only when that code exists. It then fills the stored procedure
' parameters, adding the aFLT article filter before the stock article type code. Finally it passes
' the command to the report and starts it with an optional "ctab" alias.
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
#Region "Sintetski pregled na LayOuti vo DM5 sobrano"
    ''' <summary>
    ''' ArtOd, ArtDo, Dob and LayoutE are accepted but not used in the header or the command.
    ''' </summary>
    Public Shared Sub UcesDobLayoutSint(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                                        ByVal ArtOd As String, ByVal ArtDo As String, ByVal Dob As String, ByVal OrgEd As String, ByVal TipDokProd As String, _
                                         ByVal LayoutE As String, ByVal TipArtZal As String, ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, _
                                         ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByVal OrgKoloniDali As Boolean, ByVal wSporPrethGod As Boolean)

        Dim SelCmd As New SqlCommand
        Dim crRpt As IzvPreglDM5
        Dim StrSql As String = "SP_SMD_Prod_LayOut_Ucestvo"
        Dim NazivReport As String = resOpisi.GetStrRob("rt-ucdob-polayout-sint-dm5").ToUpper
        Dim iErr As Greski

        ' wSporPrethGod switches the procedure and replaces the resource-based title with a fixed
        ' literal, so that variant's title does not come from resOpisi.
        If wSporPrethGod Then
            StrSql = "SP_SMD_Prod_LayOut_Ucestvo_PrethGod"
            NazivReport = "Layouti u ukupnom prometu"
        End If

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""
        Dim ImeRptKojStoGoNema As String = "crNemaTakov"

        If SiteDat = False Then
            Opis2 = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If

        If OrgEd <> "" Then Opis2 += vbNewLine & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)

        If SifGrOrg <> "" Then Opis2 += vbNewLine & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)


        ' Opis1 starts empty, so this line always begins with a line break that the later Trim
        ' strips off.
        If TipDokProd <> "" Then Opis1 += vbNewLine & resOpisi.GetStrRob("p-tipdoki") & TipDokProd

        ' Podigni is called with PodigniOpcii.Postoecki; the name is appended only when it returns
        ' True, so an unknown code adds nothing to the header but is still sent as a parameter.
        If TipArtZal <> "" Then
            Dim btawz As New BazaTipArtZal
            If btawz.Podigni(TipArtZal, PodigniOpcii.Postoecki, iErr) Then Opis1 += vbNewLine & TipArtZal & " " & btawz.Ime_TipArtZal
        End If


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

            ' The document type list is always sent, as NULL when empty, while the unit and group
            ' codes are omitted when blank.
            .Parameters.Add(New SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))


            If PrikPoObj = False Then
                .Parameters.Add(New SqlParameter("@Zbirno", "D"))
            End If

            aFLT_Param(aFLT, SelCmd)

            ' The stock article type is converted to an integer with ObjVoInt and sent as NULL
            ' when empty; it is added after aFLT_Param, so it is the last parameter on the
            ' command.
            .Parameters.Add(New SqlParameter("@Sifra_TipArtZal", IIf(TipArtZal = "", DBNull.Value, ObjVoInt(TipArtZal))))

        End With

        crRpt = New IzvPreglDM5(ImeRptKojStoGoNema, StrSql, NazivReport, Opis2.Trim, Opis1.Trim)
        crRpt.Text = NazivReport
        crRpt.OutPutNa = EkranPrinter
        crRpt.PostTekRep(SelCmd)

        Dim AliasStartup As String = ""
        ' Only the "ctab" alias is possible here; with OrgKoloniDali False, Startuvaj receives an
        ' empty string.
        If OrgKoloniDali Then AliasStartup = "ctab"

        crRpt.Startuvaj(AliasStartup)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then crRpt.Show()
    End Sub
#End Region
End Class
