' Four shared report routines turn string filter values from a caller into a stored-procedure
' SqlCommand and hand it to an IzvPreglMater report. Each routine follows the same path: build the
' header texts (OpisParam title, OpisFilter and OpisTrans), bind every filter as a parameter,
' construct the report, attach the command with PostTekRep and call Startuvaj. The form is then
' shown only for output codes "E" or "G". All commands use the shared connection cn and a timeout
' taken from TekOpc.
Option Strict Off
Option Explicit On

Imports WTrgP.Robno
Imports System.Data.SqlClient
Imports WTrgP.Konverzija
Imports WTrgP.Proc
Imports WTrgP.Branch
Imports WTrgP.BrwRoutines

Partial Public Class IzvMater
#Region "PRODAZBA"

    ''' <summary>
    ''' Runs sp_Prodazba_BrutoNetoOdobr with document type, org-unit list, document number, date and
    ''' customer ranges, and seven KDrugo codes, printed landscape ("L"). KDrugo6 and KDrugo7 are
    ''' also looked up so their names can appear in the filter header.
    ''' </summary>
    Shared Sub ProdBtNtOdobrPLI(ByVal EkranPrinter As String, ByVal TipDok As String, ByVal KoiOE As String, _
            ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
            ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, _
            ByVal KDrugo5 As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String, ByVal KupOd As String, ByVal KupDo As String)

        Dim cmd As New SqlCommand
        Dim Rpt As IzvPreglMater

        Dim OpisA As IzvPreglOpisi
        Dim OpisParam, OpisFilter As String
        Dim OpisFla() As String
        Dim Greska As Greski

        Dim StrSqlP As String
        Dim StrRpt As String = "crProdBtNtOdobr"
        StrSqlP = "sp_Prodazba_BrutoNetoOdobr"
        OpisParam = "PRODA@BA PO KUPUVA^I (bruto, neto, odobrenija)"
        Dim Orient As String = "L"

        OpisFilter = ""
        Dim OpisTrans As String = ""

        ' The name is added only when Podigni finds the code. If the lookup fails, the code is
        ' still sent to the procedure but gets no header line.
        If KDrugo6 <> "" Then
            Dim c As New BazaKDrugo6
            If c.Podigni(KDrugo6, PodigniOpcii.Postoecki, Greska) Then
                OpisFilter = KDrugo6 & "  " & c.Ime
            End If
        End If

        If KDrugo7 <> "" Then
            Dim c1 As New BazaKDrugo7
            If c1.Podigni(KDrugo7, PodigniOpcii.Postoecki, Greska) Then
                ' The text is appended after a line break. If KDrugo6 was blank, OpisFilter starts
                ' with vbCrLf, and the Trim at the report constructor strips it, because
                ' String.Trim removes CR and LF.
                OpisFilter &= vbCrLf & KDrugo7 & "  " & c1.Ime
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSqlP

            ' Every filter below uses the same pattern: an empty string is bound as DBNull.Value,
            ' so the procedure receives SQL NULL rather than "".
            If TipDok = "" Then : .Parameters.Add(New SqlParameter("@TipDok", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@TipDok", TipDok))
            End If

            If KoiOE = "" Then : .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            ' Convert.ToInt32 throws FormatException for non-numeric text such as "12a". Nothing
            ' here catches it, so the exception reaches the caller before any report is created.
            If BrDokOd = "" Then : .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If

            If BrDokDo = "" Then : .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If

            ' Convert.ToDateTime parses with the current culture, so the expected date format
            ' follows the machine's regional settings.
            If DatDokOd = "" Then : .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then : .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If KupOd = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            ' The KDrugo codes go through ObjVoInt rather than Convert.ToInt32, unlike the
            ' document numbers above.
            If KDrugo1 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo1", ObjVoInt(KDrugo1)))
            End If

            If KDrugo2 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo2", ObjVoInt(KDrugo2)))
            End If

            If KDrugo3 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo3", ObjVoInt(KDrugo3)))
            End If

            If KDrugo4 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo4", ObjVoInt(KDrugo4)))
            End If

            If KDrugo5 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo5", ObjVoInt(KDrugo5)))
            End If

            If KDrugo6 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo6", ObjVoInt(KDrugo6)))
            End If

            If KDrugo7 = "" Then : .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KDrugo7", ObjVoInt(KDrugo7)))
            End If
        End With

        ' The report receives the layout name, the procedure name, the title and the trimmed
        ' header texts.
        Rpt = New IzvPreglMater(StrRpt, StrSqlP, OpisParam, OpisFilter.Trim, OpisTrans.Trim)
        Rpt.ImaFlaOpisi = True
        OpisA = New IzvPreglOpisi
        ' Arguments are positional, so each value must stay in its slot. KDrugo1 to KDrugo5 are
        ' passed here, while the slots after them are blank because KDrugo6 and KDrugo7 are
        ' described through OpisFilter. OpisFla is declared without a size, and the array assigned
        ' to Rpt.FlaOpisi next is whatever this call leaves in it.
        OpisA.PopolniOpisi("", KoiOE, "", DatDokOd, DatDokDo, BrDokOd, BrDokDo, "", "", "", "", "", _
            "", "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", TipDok, "", "", "", "", _
            DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", DaNe.Ne, _
            "", DaNe.Ne, "", DaNe.Ne, _
            "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", "", "", "", "", _
            "", "", "", "", "", "", DaNe.Ne, "", OpisFla, "", "")
        Rpt.FlaOpisi = OpisFla
        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = Orient
        ' The command is passed only after all parameters are added, so the report receives the
        ' complete filter set before Startuvaj is called.
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()

        ' Any other EkranPrinter value skips Show; VB's Or evaluates both comparisons.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_ProdazbaDokrKPromet for a single org unit (converted to Int32) or an org-unit list,
    ''' a date range, an article range, group, subgroup, seven Drugo codes and a brand. No
    ''' orientation is set and OpisFilter stays empty, so only the OpisFla lines describe the
    ''' filters.
    ''' </summary>
    Shared Sub RazlC_PoNacPlak(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
            ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
            ByVal Grupa As String, ByVal Podg As String, _
            ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
            ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal Brend As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglMater

        Dim OpisA As IzvPreglOpisi
        Dim OpisParam, OpisFilter As String
        Dim OpisFla() As String

        Dim StrSqlP As String
        Dim StrRpt As String = "crRazC_PoNacPlak"

        StrSqlP = "sp_ProdazbaDokrKPromet"
        OpisParam = "RAZLIKA VO CENI PO NA^INI NA PLA}AWE"
        OpisFilter = ""
        Dim OpisTrans As String = ""

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSqlP

            ' OrgEd uses Convert.ToInt32, so a non-numeric value throws here, just as the document
            ' numbers do in the first routine.
            If OrgEd = "" Then : .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If

            If KoiOE = "" Then : .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            If DatDokOd = "" Then : .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then : .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If ArtOd = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If Grupa = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podg = "" Then : .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If

            If Drugo1 = "" Then : .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then : .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then : .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then : .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then : .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
            End If

            If Drugo6 = "" Then : .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo6", ObjVoInt(Drugo6)))
            End If

            If Drugo7 = "" Then : .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Drugo7", ObjVoInt(Drugo7)))
            End If


            ' The brand is bound under the name @Sifra_drg and passed as text without conversion.
            If Brend = "" Then : .Parameters.Add(New SqlParameter("@Sifra_drg", DBNull.Value))
            Else : .Parameters.Add(New SqlParameter("@Sifra_drg", (Brend)))
            End If

        End With

        Rpt = New IzvPreglMater(StrRpt, StrSqlP, OpisParam, OpisFilter.Trim, OpisTrans.Trim)
        Rpt.ImaFlaOpisi = True

        OpisA = New IzvPreglOpisi
        ' Drugo1 to Drugo5 fill their description slots. Drugo6 and Drugo7 are sent to the
        ' procedure but have no slot filled here, so they do not appear in the description lines.
        OpisA.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podg, DaNe.Ne, "", "", DaNe.Ne, _
              "", "", "", "", "", "", "", Brend, DaNe.Ne, _
              "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
              "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
              "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", OpisFla, "", "")

        Rpt.FlaOpisi = OpisFla

        ' The window caption is set to the report title.
        Rpt.Text = OpisParam
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()
    End Sub


    ''' <summary>
    ''' Runs sp_Zaliha_PoPerCenovnik for an optional org-unit list and date, and a required
    ''' price-list type code.
    ''' </summary>
    Shared Sub ZalPoPerC(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal Datum As String, _
            ByVal Sifra_TipC As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglMater

        Dim StrSqlP, StrRpt, OpisParam, OpisFilter, OpisTrans As String

        StrRpt = "crNemaTakov"
        StrSqlP = "sp_Zaliha_PoPerCenovnik"
        OpisParam = "ZALIHA NA ARTIKLI PO PERIODI^EN CENOVNIK"
        OpisTrans = ""

        OpisFilter = ""

        ' Without a price-list code the routine shows the "VnSifCen" message and returns before
        ' any command or report is built.
        If Sifra_TipC = "" Then : Msg.Por("VnSifCen") : Exit Sub
        Else
            ' The date is appended to the title on its own line. For example, Datum "15.03" yields
            ' the title plus a second line " na " followed by ObjVoDate's result.
            If Datum <> "" Then OpisParam = OpisParam & vbCrLf & " na " & ObjVoDate(Datum)
            OpisFilter = "[ifra na cenovnik: " & Sifra_TipC
            If KoiOE <> "" Then OpisFilter = OpisFilter & vbCrLf & "Org. edinici: " & KoiOE
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSqlP

            ' IIf always evaluates both branches, so ObjVoDate(Datum) on the next line runs even
            ' when Datum is blank; only the chosen result is bound.
            .Parameters.Add(New SqlParameter("@KoiOe", IIf(KoiOE = "", DBNull.Value, KoiOE)))

            .Parameters.Add(New SqlParameter("@Datum_Zal", IIf(Datum = "", DBNull.Value, ObjVoDate(Datum))))
            ' The DBNull branch cannot be chosen here, since a blank Sifra_TipC has already exited
            ' above.
            .Parameters.Add(New SqlParameter("@Sifra_TipC", IIf(Sifra_TipC = "", DBNull.Value, ObjVoInt(Sifra_TipC))))
        End With

        Rpt = New IzvPreglMater(StrRpt, StrSqlP, OpisParam, OpisFilter.Trim, OpisTrans.Trim)

        Rpt.Text = OpisParam

        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        ' When TekParam.Drzava is "BH", Startuvaj is called with "HR"; for every other value it is
        ' called with no argument.
        If TekParam.Drzava = "BH" Then : Rpt.Startuvaj("HR")
        Else : Rpt.Startuvaj()
        End If

        ' Only "E" and "G" open the window, as in the other routines.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_ZalOptMinMaks for a stock date, an optional org-unit group and an analysis period.
    ''' Unlike the other routines, it uses the standard timeout TekOpc.TimeOutStd.
    ''' </summary>
    Shared Sub ZalOptMinMaks(ByVal EkranPrinter As String, ByVal Datum As String, ByVal GrOrg As String, _
            ByVal DatOd As String, ByVal DatDo As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim cmd1 As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglMater

        Dim StrSqlP, StrRpt, OpisParam, OpisFilter, OpisTrans As String
        Dim GrOrgRec As BazaGrOrg
        Dim Greska As Greski

        StrRpt = "crNemaTakov"
        StrSqlP = "sp_ZalOptMinMaks"

        OpisParam = "PLANIRAWE NABAVKI SPORED OPT., MIN., MAKS. ZALIHA"

        OpisFilter = ""
        OpisTrans = ""


        ' OpisTrans begins and ends with vbCrLf, and the period line below is appended after it.
        If Datum <> "" Then OpisTrans = vbCrLf & "Datum na zaliha: " & Datum & vbCrLf
        If GrOrg <> "" Then
            GrOrgRec = New BazaGrOrg
            ' The group line is added only when Podigni finds the group, so an unknown code leaves
            ' OpisFilter empty while still filtering the procedure.
            If GrOrgRec.Podigni(GrOrg, PodigniOpcii.Postoecki, Greska) Then _
                OpisFilter = "Za grupa org.ed.: " & GrOrg & " " & GrOrgRec.ImeGrOrg & vbCrLf
        End If

        If DatOd <> "" Or DatDo <> "" Then
            ' Both ends are formatted even when only one is given, so one side of the " - " may be
            ' whatever DateTimeVoDat returns for "".
            OpisTrans = OpisTrans & "Period za analiza: " & DateTimeVoDat(DatOd) & " - " & DateTimeVoDat(DatDo) & vbCrLf
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSqlP
            .Parameters.Clear()

            ' Datum, DatOd and DatDo get no blank check, unlike GrOrg. Whatever ObjVoDate returns
            ' for "" is what the procedure receives.
            .Parameters.Add(New SqlParameter("@Datum", ObjVoDate(Datum)))
            .Parameters.Add(New SqlParameter("@Sifra_GrOrg", IIf(GrOrg = "", DBNull.Value, GrOrg)))
            .Parameters.Add(New SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", ObjVoDate(DatDo)))

        End With

        ' Unlike the other routines, the header texts are not trimmed, so the leading and trailing
        ' line breaks built above reach the report.
        Rpt = New IzvPreglMater(StrRpt, StrSqlP, OpisParam, OpisFilter, OpisTrans)
        Rpt.Text = OpisParam
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)

        Rpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()

    End Sub
#End Region
End Class
