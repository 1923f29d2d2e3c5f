' Builds stored-procedure report requests and opens report forms for them. Each public shared
' method turns its filter arguments into a SqlCommand on the shared connection cn, mostly adding a
' parameter only when its argument is non-empty. Some methods instead always send the parameter,
' with DBNull standing for "no filter". The method then constructs a report form, sets its
' captions and description lines, and hands the command to PostTekRep before calling Startuvaj;
' NarackaVoTek hands over a ready DataSet instead. Every method except NarackaVoTek shows the form
' afterwards only when the output target is "E" or "G". Several methods share OpstiParamKons for
' the common filters and then merge a date or period note into the first element of the
' description array.
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports ADODB
''' <summary>
''' Holds only shared report-launch methods and one private helper, with no instance state. The
''' methods share no mutable fields, so calls need no particular order; each builds a fresh
''' SqlCommand and form per call.
''' </summary>
Public Class IzvCD
    
    
    ''' <summary>
    ''' Runs sp_KartKons into an IzvPreglCD form in landscape orientation. The output target "E" or
    ''' "G" is the only case in which the form is shown here.
    ''' </summary>
    Public Shared Sub AnalKons(ByVal EkranPrinter As String, ByVal KoiOrgEd As String, ByVal SiteDatumi As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String)
        ' A new command per call, so no parameters from an earlier report can leak in; the Clear
        ' call below is therefore redundant but harmless.
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi

        Dim sOpis1 As String
        Dim sOpis2 As String
        Dim aFlaOpisi() As String
        Dim Orient As String

        Dim sImeProc As String

        ' The template name "cr" is passed to the form; most other methods here pass "crNemaTakov"
        ' instead.
        Dim sRptIme As String = "cr"
        sImeProc = "sp_KartKons"

        sOpis1 = "ANALITIKA NA KONSIGNACIJA"
        Orient = "L"
        sOpis2 = ""

        Dim sMaska As String = ""

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sImeProc

            ' Empty strings mean "no filter": the parameter is left off entirely rather than sent
            ' as an empty value.
            If KoiOrgEd <> "" Then .Parameters.Add(New SqlParameter("@Koi_OE", KoiOrgEd))
            ' When SiteDatumi is True no date parameters are sent at all, so the procedure
            ' receives neither bound.
            If SiteDatumi = False Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If
            If ArtOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            If Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgr <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            If Konto <> "" Then .Parameters.Add(New SqlParameter("@Kto", Konto))
        End With

        ' Argument order for IzvPreglCD here is template, procedure, first caption, second
        ' caption, mask.
        frmIzv = New IzvPreglCD(sRptIme, sImeProc, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        ' PopolniOpisi takes a long positional list; the dates are passed as short date strings
        ' even when SiteDatumi is True, while aFlaOpisi is passed near the end, before the two
        ' final empty strings.
        frmTabOpisi.PopolniOpisi("", KoiOrgEd, "", DatOd.ToShortDateString, DatDo.ToShortDateString, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "N", "D", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")
        ' aFlaOpisi is handed to the form as PopolniOpisi left it; unlike the later methods, no
        ' date note is merged in here.
        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.Orientacija = Orient
        ' The command must be given to PostTekRep before Startuvaj runs, the same order used by
        ' every method in this class.
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        ' Printer or other output targets still run Startuvaj but never display the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs a grouped report over stored procedures with an optional cross-tab layout, adding the
    ''' serial-number switch as an explicit D or N.
    ''' </summary>
    Public Shared Sub ZalKonsGr(ByVal EkranPrinter As String, ByVal DaliNaDat As Boolean, ByVal NaDat As Date, ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal wDaliCrossTab As Boolean,
            ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String,
            ByVal Lokacija As String, ByVal wSamoSoSerBr As Boolean)
        ' The incoming DaliNaDat is overwritten with True, so the "_dat" procedure is always
        ' chosen and @Datum_Zaliha is always sent with NaDat, whatever the caller passed.
        DaliNaDat = True
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        Dim sImeProc As String

        sImeProc = "sp_zal_kons_gr"
        ' The first caption comes from the resource key "rt-gtekzal", upper-cased with UCase.
        Dim sOpis1 As String = UCase(resOpisi.GetStrRob("rt-gtekzal"))
        ' With DaliNaDat forced to True above, this branch always replaces sp_zal_kons_gr with
        ' sp_zal_kons_gr_dat.
        If DaliNaDat Then
            sImeProc = "sp_zal_kons_gr_dat"
        End If
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom
        Dim opt As String

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            If SifOe <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", SifOe))
            ' A list of units and a single unit can both be sent; neither excludes the other here.
            If ListaOrgEd <> "" Then .Parameters.Add(New SqlParameter("@Lista_OE", ListaOrgEd))
            If DaliNaDat = True Then .Parameters.Add(New SqlParameter("@Datum_Zaliha", NaDat))
            If ArtikalOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            If ArtikalDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            If Konto <> "" Then .Parameters.Add(New SqlParameter("@Kto", Konto))
            If Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgrupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            If Lokacija <> "" Then .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            ' @SamoSoSerBr is always present, so the procedure sees an explicit "D" or "N" rather
            ' than a missing argument.
            If wSamoSoSerBr Then
                .Parameters.Add(New SqlParameter("@SamoSoSerBr", "D"))
            Else
                .Parameters.Add(New SqlParameter("@SamoSoSerBr", "N"))
            End If
        End With

        ' The template name "crNemaTakov" is passed for the cross-tab template slot; the layout
        ' itself is picked by the option given to Startuvaj.
        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        ' SifOe goes in the second position here, whereas the single-unit methods below pass it
        ' first.
        frmTabOpisi.PopolniOpisi("", SifOe, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")
        ' Builds the note "na datum " plus the short date of NaDat and merges it into the
        ' description array.
        If DaliNaDat Then
            Dim opis As String = "na datum " & NaDat.ToShortDateString
            ' If PopolniOpisi left no descriptions, the array is created with the note as its only
            ' element; otherwise the note is appended to the first element in parentheses, for
            ' example "X" becomes "X  (na datum d)" with two spaces before the bracket.
            If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
                ReDim aFlaOpisi(0)
                aFlaOpisi(0) = opis
            Else
                aFlaOpisi(0) += "  (" & opis & ")"
            End If
        End If
        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        ' "ctab" selects the cross-tab layout in Startuvaj; an empty string leaves the default
        ' layout.
        If wDaliCrossTab = True Then
            opt = "ctab"
        Else
            opt = ""
        End If
        frmIzv.Startuvaj(opt)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If

    End Sub

    ''' <summary>
    ''' Single-unit stock report over sp_zal_kons or sp_zal_kons_dat; it refuses to run without a
    ''' unit code.
    ''' </summary>
    Public Shared Sub ZalKonsOrg____________X(ByVal EkranPrinter As String, ByVal DaliNaDat As Boolean, ByVal NaDat As Date, ByVal SifOe As String,
    ByVal KoiArt As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        ' Here DaliNaDat is not overridden, so the "_dat" procedure and @Datum_Zaliha are used
        ' only when the caller asks for a date.
        Dim sImeProc As String = "sp_zal_kons"

        Dim sOpis1 As String = "ZALIHA NA KONSIGNATOR"
        If DaliNaDat Then
            sImeProc = "sp_zal_kons_dat"
        End If
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom


        ' Without a unit code the user gets the "VnOrgEd" message and the method returns before
        ' any command or form is built.
        If SifOe = "" Then
            Msg.Por("VnOrgEd")
            Return
        End If

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' Because of the guard above, @Sifra_OE is always sent.
            .Parameters.Add(New SqlParameter("@Sifra_OE", SifOe))
            ' @KoiArt is optional here, unlike in SostKonsDok where it is always sent.
            If KoiArt <> "" Then .Parameters.Add(New SqlParameter("@KoiArt", KoiArt))
            If DaliNaDat = True Then .Parameters.Add(New SqlParameter("@Datum_Zaliha", NaDat))
            If ArtikalOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            If ArtikalDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            If Konto <> "" Then .Parameters.Add(New SqlParameter("@Kto", Konto))
            If Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgrupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            If Lokacija <> "" Then .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi

        ' The unit code goes in the first position of PopolniOpisi, matching the other single-unit
        ' methods.
        frmTabOpisi.PopolniOpisi(SifOe, "", "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")
        ' Same merge as in ZalKonsGr: a new single element, or the date appended in parentheses to
        ' the first element.
        If DaliNaDat Then
            Dim opis As String = "na datum " & NaDat.ToShortDateString
            If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
                ReDim aFlaOpisi(0)
                aFlaOpisi(0) = opis
            Else
                aFlaOpisi(0) += "  (" & opis & ")"
            End If
        End If
        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        ' Startuvaj is called without a layout option, so no cross-tab variant is available from
        ' this method.
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Reports the state at a closing date through sp_sost_kons_dok, switching to a separate
    ''' procedure for the "ON" selection.
    ''' </summary>
    Public Shared Sub SostKonsDok(ByVal EkranPrinter As String, ByVal NaDat As Date, ByVal SifOe As String, ByVal KoiArt As String,
    ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        ' Despite its name, sRptIme holds the stored procedure name; it is used as CommandText and
        ' passed as the procedure argument of IzvPreglCD.
        Dim sRptIme As String = "sp_sost_kons_dok"
        ' Only the exact value "ON" selects the "_nepl" procedure; any other KoiArt, including
        ' "OD", keeps the base one.
        If KoiArt = "ON" Then sRptIme = "sp_sost_kons_dok_nepl"

        Dim sOpis1 As String = "SOSTOJBA NA KONSIGNATOR"
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom

        ' A unit code is required, as in the method above; the same message is shown and nothing
        ' runs.
        If SifOe = "" Then
            Msg.Por("VnOrgEd")
            Return
        End If

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sRptIme

            .Parameters.Add(New SqlParameter("@Sifra_OE", SifOe))
            ' @KoiArt and @Datum_Sost are always sent, so an empty KoiArt reaches the procedure as
            ' an empty string rather than being omitted.
            .Parameters.Add(New SqlParameter("@KoiArt", KoiArt))
            .Parameters.Add(New SqlParameter("@Datum_Sost", NaDat))

            If ArtikalOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            If ArtikalDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            If Konto <> "" Then .Parameters.Add(New SqlParameter("@Kto", Konto))
            If Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgrupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            If Lokacija <> "" Then .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sRptIme, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi

        frmTabOpisi.PopolniOpisi(SifOe, "", "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")

        ' The note starts with a space so that a prefix can be joined directly to it.
        Dim opis As String = " zaklu~no so " & NaDat.ToShortDateString
        ' For "OD" the note becomes "odjaveni zaklu~no so " plus the date; for "ON" the prefix is
        ' "nenaplateni"; any other value keeps the bare note with its leading space.
        If KoiArt = "OD" Then
            opis = "odjaveni" + opis
        ElseIf KoiArt = "ON" Then
            opis = "nenaplateni" + opis
        End If
        ' Unlike the methods above, this merge runs unconditionally, since a closing date is
        ' always part of this report.
        If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
            ReDim aFlaOpisi(0)
            aFlaOpisi(0) = opis
        Else
            aFlaOpisi(0) += "  (" & opis & ")"
        End If
        frmIzv.FlaOpisi = aFlaOpisi

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Summary report over sp_sum_kons, using the shared helper for its parameters and picking a
    ''' layout from the cross-tab flag or the unit list.
    ''' </summary>
    Public Shared Sub SumarenKonsOrg(ByVal EkranPrinter As String, ByVal NaDat As Date, ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal wDaliCrossTab As Boolean, _
                  ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        Dim sRptIme As String = "sp_sum_kons"

        Dim sOpis1 As String = "SUMARNA SOSTOJBA NA KONSIGNATOR"
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""
        Dim opis As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom

        ' DaliNaDat True sends @Datum_Sost; KoiArt is an empty string, so the helper's flag
        ' parsing adds nothing; DaliFilterPoDat False keeps @Datum_Od and @Datum_Do off, and the
        ' Nothing dates are just unused defaults.
        Call OpstiParamKons(prm, sRptIme, True, NaDat, _
             SifOe, ListaOrgEd, "", ArtikalOd, ArtikalDo, Konto, Grupa, Podgrupa, _
             Lokacija, False, False, Nothing, Nothing)

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sRptIme, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        ' Both the single unit and the unit list are given to PopolniOpisi here.
        frmTabOpisi.PopolniOpisi(SifOe, ListaOrgEd, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")

        ' The date note is always merged, the same way as in SostKonsDok.
        opis = "na datum " & NaDat.ToShortDateString
        If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
            ReDim aFlaOpisi(0)
            aFlaOpisi(0) = opis
        Else
            aFlaOpisi(0) += "  (" & opis & ")"
        End If

        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        Dim strRep As String = ""
        ' Cross-tab wins: "ctab" is chosen even when a unit list is present; "grp" is used only
        ' without cross-tab and with a non-empty ListaOrgEd, otherwise the option stays empty.
        If wDaliCrossTab Then
            strRep = "ctab"
        Else
            If ListaOrgEd <> "" Then
                strRep = "grp"
            End If
        End If
        frmIzv.Startuvaj(strRep)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Fills a caller-supplied command with the connection, timeout, procedure name and the filter
    ''' parameters that the consignment-style reports have in common. It does not clear existing
    ''' parameters, so callers pass a fresh command and may add their own parameters afterwards.
    ''' KoiArt must not be Nothing, since its Length is read.
    ''' </summary>
    Private Shared Sub OpstiParamKons(ByVal cmdOvde As SqlCommand, ByVal sImeProc As String,
   ByVal DaliNaDat As Boolean, ByVal NaDat As Date, _
                  ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal KoiArt As String, _
                  ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String,
                  ByVal Podgrupa As String, ByVal Lokacija As String, ByVal DaliFilterPoDat As Boolean, ByVal DaliSiteDat As Boolean, _
             ByVal DatumOd As Date, ByVal DatumDo As Date)

        ' The command is changed in place; nothing is returned, and the caller keeps using the
        ' same SqlCommand.
        With cmdOvde
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' The single unit and the unit list are independent: either, both or neither may be
            ' sent.
            If SifOe <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", SifOe))
            If ListaOrgEd <> "" Then .Parameters.Add(New SqlParameter("@Lista_OE", ListaOrgEd))
            ' KoiArt is read as a flag string: positions 0 to 2 each add a parameter with "D" when
            ' they hold "D"; strings shorter than three characters add no flags at all. For
            ' example "DND" adds @DaliNovi and @DaliOdjNeFakt but not @DaliOdjFakt.
            If KoiArt.Length >= 3 Then
                If KoiArt.Substring(0, 1) = "D" Then .Parameters.Add(New SqlParameter("@DaliNovi", "D"))
                If KoiArt.Substring(1, 1) = "D" Then .Parameters.Add(New SqlParameter("@DaliOdjFakt", "D"))
                If KoiArt.Substring(2, 1) = "D" Then .Parameters.Add(New SqlParameter("@DaliOdjNeFakt", "D"))
                ' A fourth character is looked at only when present, and only "N" there adds
                ' @DaliStornirani with "N"; for "DNDN" the result is @DaliNovi, @DaliOdjNeFakt and
                ' @DaliStornirani.
                If KoiArt.Length >= 4 Then
                    If KoiArt.Substring(3, 1) = "N" Then .Parameters.Add(New SqlParameter("@DaliStornirani", "N"))
                End If
            End If
            ' @Datum_Sost is sent only for callers passing DaliNaDat True; the card reports pass
            ' False with a Nothing date so no closing date is sent.
            If DaliNaDat = True Then .Parameters.Add(New SqlParameter("@Datum_Sost", NaDat))
            ' The period is sent only when the caller both wants date filtering and has not chosen
            ' all dates; both bounds always go together.
            If DaliFilterPoDat AndAlso DaliSiteDat = False Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
            End If

            ' Remaining filters follow the same rule as elsewhere: an empty string leaves the
            ' parameter off.
            If ArtikalOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            If ArtikalDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            If Konto <> "" Then .Parameters.Add(New SqlParameter("@Kto", Konto))
            If Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgrupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            If Lokacija <> "" Then .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
        End With
    End Sub

    ''' <summary>
    ''' Serial-number stock report over sp_zal_serbr_dat at a date, with optional year and
    ''' third-code filters added after the shared parameters.
    ''' </summary>
    Public Shared Sub ZalihaKonsOrg_SoSerBr(ByVal EkranPrinter As String, ByVal NaDat As Date, ByVal SifOe As String,
    ByVal ListaOrgEd As String, ByVal wDaliCrossTab As Boolean, _
        ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, _
        ByVal Podgrupa As String, ByVal Lokacija As String,
        ByVal DaliGod As Boolean, ByVal God As Integer, ByVal Drugo3 As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        Dim sRptIme As String = "sp_zal_serbr_dat"

        Dim sOpis1 As String = "SOSTOJBA NA KONSIGNATOR PO SERISKI BROEVI"
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""
        Dim opis As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom

        ' Same helper call shape as SumarenKonsOrg: the closing date is sent, the period and
        ' KoiArt flags are not.
        Call OpstiParamKons(prm, sRptIme, True, NaDat, _
             SifOe, ListaOrgEd, "", ArtikalOd, ArtikalDo, Konto, Grupa, Podgrupa, _
             Lokacija, False, False, Nothing, Nothing)

        With prm
            ' These parameters are appended after the helper's, which works because the helper
            ' leaves the command open for more; @GodProiz is sent only when DaliGod is True, so
            ' God is otherwise ignored.
            If DaliGod Then .Parameters.Add(New SqlParameter("@GodProiz", Konv.ObjVoInt(God)))
            ' Drugo3 is converted with Konv.ObjVoInt before being sent as @Sifra_3.
            If Drugo3 <> "" Then .Parameters.Add(New SqlParameter("@Sifra_3", Konv.ObjVoInt(Drugo3)))
        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sRptIme, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        frmTabOpisi.PopolniOpisi(SifOe, ListaOrgEd, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")

        ' The date note is always merged into the first description element, or becomes the only
        ' one.
        opis = "na datum " & NaDat.ToShortDateString
        If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
            ReDim aFlaOpisi(0)
            aFlaOpisi(0) = opis
        Else
            aFlaOpisi(0) += "  (" & opis & ")"
        End If

        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        Dim strRep As String = ""
        ' An empty layout option is always passed, so wDaliCrossTab has no effect on this report.
        frmIzv.Startuvaj(strRep)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Card report over a date period; the cross-tab choice switches the stored procedure instead
    ''' of the Startuvaj layout option.
    ''' </summary>
    Public Shared Sub KartKonsOrg(ByVal EkranPrinter As String, ByVal SiteDatumiDali As Boolean, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal wDaliCrossTab As Boolean, _
       ByVal KoiArt As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        Dim sRptIme As String = "sp_kart_kons_org"
        ' With cross-tab the "_ctab" procedure is used; Startuvaj below still receives no option.
        If wDaliCrossTab Then sRptIme = "sp_kart_kons_org_ctab"


        Dim sOpis1 As String = "KARTICA NA KONSIGNATORI"
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""
        Dim opis As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom

        ' No closing date here; DaliFilterPoDat True makes the helper send @Datum_Od and @Datum_Do
        ' unless SiteDatumiDali is True, and KoiArt is parsed for its flag positions.
        Call OpstiParamKons(prm, sRptIme, False, Nothing, _
             SifOe, ListaOrgEd, KoiArt, ArtikalOd, ArtikalDo, Konto, Grupa, Podgrupa, _
          Lokacija, True, SiteDatumiDali, DatumOd, DatumDo)

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sRptIme, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        frmTabOpisi.PopolniOpisi(SifOe, ListaOrgEd, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")

        ' The period text is built only when a range was chosen; with all dates opis stays empty.
        opis = ""
        If SiteDatumiDali = False Then
            opis = opis & " za period " & DatumOd.ToShortDateString & " - " & DatumDo.ToShortDateString
        End If

        ' Merge into the description array follows the same new-element-or-append rule as the
        ' methods above.
        If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
            ReDim aFlaOpisi(0)
            aFlaOpisi(0) = opis
        Else
            aFlaOpisi(0) += "  (" & opis & ")"
        End If

        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Serial-number variant of the card report: same helper call, plus the optional year and
    ''' third-code parameters.
    ''' </summary>
    Public Shared Sub KartKonsOrg_SoSerBr(ByVal EkranPrinter As String, ByVal SiteDatumiDali As Boolean, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal wDaliCrossTab As Boolean, _
        ByVal KoiArt As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, _
        ByVal Lokacija As String, ByVal DaliGod As Boolean, ByVal God As Integer, ByVal Drugo3 As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        Dim sRptIme As String = "sp_kart_serbr_kons_org"

        Dim sOpis1 As String = "KARTICA NA KONSIGNATORI PO SERISKI BROEVI"
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""
        Dim opis As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom

        ' Shares the parameter rules of KartKonsOrg, including the period and KoiArt flags;
        ' wDaliCrossTab is not used to pick a procedure or layout here.
        Call OpstiParamKons(prm, sRptIme, False, Nothing, _
             SifOe, ListaOrgEd, KoiArt, ArtikalOd, ArtikalDo, Konto, Grupa, Podgrupa, _
          Lokacija, True, SiteDatumiDali, DatumOd, DatumDo)

        ' Extra filters are added after the helper's parameters, as in ZalihaKonsOrg_SoSerBr.
        With prm
            If DaliGod Then .Parameters.Add(New SqlParameter("@GodProiz", Konv.ObjVoInt(God)))
            If Drugo3 <> "" Then .Parameters.Add(New SqlParameter("@Sifra_3", Konv.ObjVoInt(Drugo3)))
        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sRptIme, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        frmTabOpisi.PopolniOpisi(SifOe, ListaOrgEd, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")

        opis = ""
        ' Single-line form of the period note used in KartKonsOrg; empty when all dates are
        ' selected.
        If SiteDatumiDali = False Then opis = opis & " za period " & DatumOd.ToShortDateString & " - " & DatumDo.ToShortDateString

        If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
            ReDim aFlaOpisi(0)
            aFlaOpisi(0) = opis
        Else
            aFlaOpisi(0) += "  (" & opis & ")"
        End If

        frmIzv.FlaOpisi = aFlaOpisi
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj() 

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_RealProekt with an optional project number and period; the captions are built from
    ''' these before the command.
    ''' </summary>
    Public Shared Sub RealProekt(ByVal EkranPrinter As String, ByVal wBrProekt As String, ByVal SiteDatumi As Boolean, ByVal DatOd As Date,
        ByVal DatDo As Date)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim sOpis1, sOpis2, sMaska, sImeProc As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        sImeProc = "sp_RealProekt"

        sOpis1 = "REALIZACIJA PO PROEKT"

        sMaska = ""
        sOpis2 = ""
        ' The second caption combines the project number with the name returned by
        ' BazaProekt.ImeDaj; with no project it stays empty.
        If wBrProekt <> "" Then sOpis2 = "Proekt:" & wBrProekt.ToString & " - " & BazaProekt.ImeDaj(wBrProekt)
        ' The period text goes into sMaska, which only happens when a range is chosen.
        If SiteDatumi = False Then sMaska = "Za period: " & DatOd.ToShortDateString & " - " & DatDo.ToShortDateString

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sImeProc

            If SiteDatumi = False Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If

            If wBrProekt <> "" Then .Parameters.Add(New SqlParameter("@Broj_Proekt", wBrProekt))
        End With

        ' The last two constructor arguments are passed as sMaska then sOpis2, the reverse of most
        ' methods here, so the period text lands in the fourth slot and the project text in the
        ' fifth.
        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sMaska, sOpis2)
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        ' Landscape orientation is set explicitly; no description array is used for this report.
        frmIzv.Orientacija = "L"
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Document report over sp_AnalDokVozila with many filters, most always sent and set to DBNull
    ''' when empty. KojaKart both renames the report for "ARS" and is passed to Startuvaj as the
    ''' layout option.
    ''' </summary>
    Public Shared Sub AnalDokVozila(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDokList As String, _
        ByVal OrgEd As String, ByVal KoiOE As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, _
        ByVal BrDokDo As String, ByVal DatDokOd As Date, ByVal DatDokDo As Date, ByVal SiteDatDok As Boolean, ByVal DatNalOd As Date, ByVal DatNalDo As Date, _
        ByVal SiteDatNal As Boolean, ByVal Komint As String, ByVal wKomerc As String, ByVal SifMest As String, ByVal Nivo As String, _
        ByVal wVlezIzlezKoi As VlezIzlezKoi, ByVal Pat As String, ByVal Oper As String, ByVal PoKojDatum As String, ByVal wSifArt As String, ByVal wKontrSer As String, _
        ByVal wKontrSerExt As String, ByVal wAltKontrSer As String, ByVal KojaKart As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String
        Dim Greska As Greski
        Dim sOpis1 As String, sOpis2 As String, sMaska As String, sImeProc As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        sImeProc = "sp_AnalDokVozila"

        sOpis1 = "ANALITIKA NA DOKUMENTI ZA VOZILA"

        sMaska = ""
        sOpis2 = ""
        ' Only "ARS" changes the first caption; any KojaKart value still goes to Startuvaj
        ' unchanged.
        If KojaKart = "ARS" Then sOpis1 = "KARTICA NA ARTIKAL"

        Dim wBaza As BazaKomint
        ' The customer's name is added to the second caption only when Podigni finds an existing
        ' record; otherwise the caption stays empty.
        If Komint <> "" Then
            wBaza = New BazaKomint
            If wBaza.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then sOpis2 = Komint & " " & wBaza.ImeKup & vbCrLf
        End If
        Dim wBazKObj As BazaKObj
        ' The object lookup uses both the customer code and wKomerc, and its name is appended to
        ' any customer line already there.
        If wKomerc <> "" Then
            wBazKObj = New BazaKObj
            If wBazKObj.Podigni(Komint, wKomerc, PodigniOpcii.Postoecki, Greska) Then sOpis2 += wKomerc & " " & wBazKObj.ImeObj
        End If
        ' The operator code is appended after a line break; the untrimmed Oper is written here,
        ' while the parameter below sends the trimmed value.
        If Oper.Trim <> "" Then sMaska += vbCrLf & Oper

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' These parameters are always present; an empty argument becomes DBNull so the
            ' procedure receives an explicit null rather than a missing argument.
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' IIf evaluates both branches, so Konv.ObjVoInt runs on the argument even when it is
            ' empty, before IIf picks DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' SiteDali takes priority: when set only @SiteVlIzlDali is sent and the four
            ' individual direction flags are ignored.
            If wVlezIzlezKoi.SiteDali Then
                .Parameters.Add(New SqlParameter("@SiteVlIzlDali", "D"))
            Else
                If wVlezIzlezKoi.VlezDali Then .Parameters.Add(New SqlParameter("@VlezDali", "D"))
                If wVlezIzlezKoi.IzlezDali Then .Parameters.Add(New SqlParameter("@IzlezDali", "D"))
                If wVlezIzlezKoi.VlezPrenDali Then .Parameters.Add(New SqlParameter("@VlezPrenDali", "D"))
                If wVlezIzlezKoi.IzlezPrenDali Then .Parameters.Add(New SqlParameter("@IzlezPrenDali", "D"))
            End If

            If wSifArt <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
            If wKontrSer <> "" Then .Parameters.Add(New SqlParameter("@KontrSer", wKontrSer))
            If wKontrSerExt <> "" Then .Parameters.Add(New SqlParameter("@KontrSerExt", wKontrSerExt))
            If wAltKontrSer <> "" Then .Parameters.Add(New SqlParameter("@AltKontrSer", wAltKontrSer))

            ' Numeric codes are converted with Konv.ObjVoInt; text codes such as TipDokList are
            ' sent as given.
            .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(TipNal = "", DBNull.Value, Konv.ObjVoInt(TipNal))))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_List", IIf(TipDokList = "", DBNull.Value, TipDokList)))
            ' Each date pair is nulled as a whole when its "all dates" switch is True, so a bound
            ' is never sent alone.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(SiteDatDok = True, DBNull.Value, DatDokOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(SiteDatDok = True, DBNull.Value, DatDokDo)))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", IIf(SiteDatNal = True, DBNull.Value, DatNalOd)))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", IIf(SiteDatNal = True, DBNull.Value, DatNalDo)))

            ' @PoKojDatum is always sent as passed, even when empty.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))

            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Komint = "", DBNull.Value, Komint)))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(wKomerc = "", DBNull.Value, Konv.ObjVoInt(wKomerc))))
            .Parameters.Add(New SqlParameter("@Sifra_Mest", IIf(SifMest = "", DBNull.Value, Konv.ObjVoInt(SifMest))))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Oper.Trim)))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(BrDokOd = "", DBNull.Value, Konv.ObjVoInt(BrDokOd))))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(BrDokDo = "", DBNull.Value, Konv.ObjVoInt(BrDokDo))))
            .Parameters.Add(New SqlParameter("@Broj_Nal_Od", IIf(BrNalOd = "", DBNull.Value, Konv.ObjVoInt(BrNalOd))))
            .Parameters.Add(New SqlParameter("@Broj_Nal_Do", IIf(BrNalDo = "", DBNull.Value, Konv.ObjVoInt(BrNalDo))))

        End With

        ' Captions from the lookups above go into the second and mask slots; the form also
        ' receives the description array.
        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        ' The document and order date ranges and number ranges fill the first positions of
        ' PopolniOpisi; document type list, order type, path, level and PoKojDatum fill their own
        ' later slots.
        frmTabOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd.ToShortDateString, DatDokDo.ToShortDateString, BrDokOd, BrDokDo, _
                DatNalOd.ToShortDateString, DatNalDo.ToShortDateString, BrNalOd, BrNalDo, "", "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", _
                "", DaNe.Ne, "", "", DaNe.Ne, "", "", TipDokList, "", "", TipNal, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", "", "", "", _
                DaNe.Ne, "", aFlaOpisi, "", "")
        frmIzv.FlaOpisi = aFlaOpisi

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)

        ' KojaKart acts as the layout option, so an empty value gives the default layout.
        frmIzv.Startuvaj(KojaKart)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub


    ''' <summary>
    ''' Report over sp_prod_vozila_cd for a period, with a summary switch that both adds a parameter
    ''' and picks a layout.
    ''' </summary>
    Public Shared Sub ProdVozila(ByVal EkranPrinter As String, ByVal SiteDatumiDali As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SifOe As String, ByVal ListaOrgEd As String, ByVal wDaliCrossTab As Boolean, ByVal wDaliZbiren As Boolean, _
       ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, _
       ByVal wPoGradovi As Boolean) 

        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim aFlaOpisi() As String

        Dim sRptIme As String = "sp_prod_vozila_cd"

        Dim sOpis1 As String = "PRODA@BA NA VOZILA"
        Dim sOpis2 As String = ""
        Dim sMaska As String = ""
        Dim opis As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        Dim objIfc As IzvIfcKom = New IzvIfcKom

        ' Period filtering is requested from the helper; no closing date and no KoiArt flags are
        ' sent.
        Call OpstiParamKons(prm, sRptIme, False, Nothing, _
             SifOe, ListaOrgEd, "", ArtikalOd, ArtikalDo, Konto, Grupa, Podgrupa, _
          Lokacija, True, SiteDatumiDali, DatOd, DatDo)

        With prm
            ' @Zbiren is only ever sent as "D"; without the switch it is omitted.
            If wDaliZbiren Then .Parameters.Add(New SqlParameter("@Zbiren", "D"))
        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sRptIme, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        ' Unlike the other helper-based methods, the period dates are also passed to PopolniOpisi.
        frmTabOpisi.PopolniOpisi(SifOe, ListaOrgEd, "", DatOd.ToShortDateString, DatDo.ToShortDateString, "", "", "", "", "", "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")

        opis = ""
        If SiteDatumiDali = False Then
            opis = opis & " za period " & DatOd.ToShortDateString & " - " & DatDo.ToShortDateString
        End If

        If aFlaOpisi Is Nothing OrElse aFlaOpisi.Length = 0 Then
            ReDim aFlaOpisi(0)
            aFlaOpisi(0) = opis
        Else
            aFlaOpisi(0) += "  (" & opis & ")"
        End If
        frmIzv.FlaOpisi = aFlaOpisi

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        ' Layout priority is "ctab", then "zbiren", then "grad"; with none of the three switches
        ' the option stays empty.
        Dim strR As String = ""
        If wDaliCrossTab Then
            strR = "ctab"
        Else
            If wDaliZbiren Then
                strR = "zbiren"
            ElseIf wPoGradovi Then
                strR = "grad"
            End If
        End If
        frmIzv.Startuvaj(strR)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Report over sp_PregledPoBrojNaPotvrda by confirmation number range, date range, article and
    ''' guarantee number.
    ''' </summary>
    Public Shared Sub PreglPoBrPotvrda(ByVal EkranPrinter As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As Date, _
        ByVal DatDokDo As Date, ByVal SiteDatDok As Boolean, ByVal wSifArt As String, ByVal wGarancBr As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim frmTabOpisi As IzvPreglOpisi
        Dim sOpis1, sOpis2, sMaska, sImeProc As String
        Dim aFlaOpisi() As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        sImeProc = "sp_PregledPoBrojNaPotvrda"

        sOpis1 = "PREGLED PO BROJ NA POTVRDA"

        sMaska = ""
        sOpis2 = ""

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' Only the article is optional by omission; the other five parameters are always sent,
            ' with DBNull for an empty value or for all dates.
            If wSifArt <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
            ' Both dates become DBNull together when SiteDatDok is True.
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(SiteDatDok = True, DBNull.Value, DatDokOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(SiteDatDok = True, DBNull.Value, DatDokDo)))
            ' The number range is sent as text, not converted to integers as in AnalDokVozila.
            .Parameters.Add(New SqlParameter("@PotvrdaBr_Od", IIf(BrDokOd = "", DBNull.Value, BrDokOd)))
            .Parameters.Add(New SqlParameter("@PotvrdaBr_Do", IIf(BrDokDo = "", DBNull.Value, BrDokDo)))
            .Parameters.Add(New SqlParameter("@GarancBr", IIf(wGarancBr = "", DBNull.Value, wGarancBr)))

        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)
        frmIzv.ImaFlaOpisi = True
        frmTabOpisi = New IzvPreglOpisi
        frmTabOpisi.PopolniOpisi("", "", "", DatDokOd.ToShortDateString, DatDokDo.ToShortDateString, BrDokOd, BrDokDo, "", "", "", "", wSifArt, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", aFlaOpisi, "", "")
        frmIzv.FlaOpisi = aFlaOpisi

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_Pregled_NAvto with a supplier, period, month count and order number, and stores the
    ''' supplier and order number on the form.
    ''' </summary>
    Public Shared Sub NAvto(ByVal EkranPrinter As String, _
     ByVal DatDokOd As Date, ByVal DatDokDo As Date, ByVal wSifDob As String, ByVal wBrMeseci As Integer, ByVal wBrojNasaNar As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim sOpis1, sOpis2, sMaska, sImeProc As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        sImeProc = "sp_Pregled_NAvto"

        sOpis1 = "PODGOTOVKA NA NARA^KA"

        sMaska = ""
        sOpis2 = ""

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' The supplier is nulled when empty, but the dates, month count and order number are
            ' always sent as given.
            .Parameters.Add(New SqlParameter("@Sifra_Dob", IIf(wSifDob = "", DBNull.Value, wSifDob)))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatDokOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDokDo))
            .Parameters.Add(New SqlParameter("@BrMeseci", wBrMeseci))
            .Parameters.Add(New SqlParameter("@Broj_Nasa_Nar", wBrojNasaNar))

        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)
        ' gSifraKup and NasaNarBroj are set on the form before Startuvaj; ND_Gen sets the same two
        ' properties.
        frmIzv.gSifraKup = wSifDob
        frmIzv.NasaNarBroj = wBrojNasaNar

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_Pregled_RevSpec for a period, with optional customer and path filters left off when
    ''' empty.
    ''' </summary>
    Public Shared Sub IzvReversi(ByVal EkranPrinter As String, _
     ByVal DatDokOd As Date, ByVal DatDokDo As Date, ByVal wSifKup As String, ByVal wSifPat As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim sOpis1, sOpis2, sMaska, sImeProc As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        sImeProc = "sp_Pregled_RevSpec"

        sOpis1 = "PREGLED NA REVERSI"

        sMaska = ""
        sOpis2 = ""

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            If wSifKup <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))

            ' The period is always sent; there is no "all dates" switch in this method.
            .Parameters.Add(New SqlParameter("@Datum_Od", DatDokOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDokDo))
            If wSifPat <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", wSifPat))
        End With

        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Same parameter shape as NAvto, but over sp_Pregled_ND_Gen with its own caption.
    ''' </summary>
    Public Shared Sub ND_Gen(ByVal EkranPrinter As String, _
     ByVal DatDokOd As Date, ByVal DatDokDo As Date, ByVal wSifDob As String, ByVal wBrMeseci As Integer, ByVal wBrojNasaNar As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim sOpis1, sOpis2, sMaska, sImeProc As String

        Dim sRptImePredloskaCrossT As String = "crNemaTakov"
        sImeProc = "sp_Pregled_ND_Gen"

        sOpis1 = "NARACKA - ANALIZA"

        sMaska = ""
        sOpis2 = ""

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' An empty supplier becomes DBNull; the other four parameters are always sent.
            .Parameters.Add(New SqlParameter("@Sifra_Dob", IIf(wSifDob = "", DBNull.Value, wSifDob)))

            .Parameters.Add(New SqlParameter("@Datum_Od", DatDokOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDokDo))
            .Parameters.Add(New SqlParameter("@BrMeseci", wBrMeseci))
            .Parameters.Add(New SqlParameter("@Broj_Nasa_Nar", wBrojNasaNar))

        End With

        ' As in NAvto, the supplier and order number are also given to the form directly.
        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sOpis2, sMaska)
        frmIzv.gSifraKup = wSifDob
        frmIzv.NasaNarBroj = wBrojNasaNar

        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Document report over sp_Pregled_ND_Mark shown in an IzvPreglFin form, with captions built
    ''' from name lookups of each filter that is set. prmPreglPodred is declared but not passed on.
    ''' </summary>
    Public Shared Sub ND_Mark(ByVal EkranPrinter As String, _
    ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDatumi As Boolean, ByVal Tipdok As String, ByVal GrOrg As String, _
    ByVal SifKup As String)
        Dim prm As New SqlCommand, prmPreglPodred As New SqlCommand
        Dim frmIzv As IzvPreglFin
        Dim sOpis1, sOpis2, sMaska, sImeProc, sImeRpt As String

        ' The report name comes from IzvPreglOpst.ImeRptKojStoGoNema rather than a fixed template
        ' string.
        sImeRpt = IzvPreglOpst.ImeRptKojStoGoNema()
        sImeProc = "sp_Pregled_ND_Mark"
        sOpis1 = "MARKIRANJE NA DOKUMENTI"

        sMaska = ""
        sOpis2 = ""

        ' Each filter that is set adds one line, code plus looked-up name, to either the mask or
        ' the second caption; the unit, unit group and period go to sMaska, the customer and
        ' document type to sOpis2.
        If OrgEd <> "" Then sMaska = "Org. ed.: " & OrgEd & "-" & BazaOrgEd.ImeDaj(OrgEd) & vbCrLf
        If GrOrg <> "" Then sMaska &= "Grupa org. ed.: " & GrOrg & "-" & BazaGrOrg.ImeDaj(GrOrg) & vbCrLf
        If SifKup <> "" Then sOpis2 = SifKup & "-" & BazaKomint.ImeDaj(SifKup) & vbCrLf
        If Tipdok <> "" Then sOpis2 &= "Tip na dok.: " & Tipdok & "-" & BazaTipDok.DajIme(Tipdok) & vbCrLf
        If SiteDatumi = False Then sMaska &= "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString & vbCrLf

        With prm
            .Connection = cn
            ' This report uses the standard timeout, not TimeOutGolem as the methods above do.
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            If OrgEd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd))
            If GrOrg <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", GrOrg))
            If Tipdok <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Dok", Tipdok))
            If SifKup <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))

            ' In a single-line If, statements joined by a colon all belong to the If, so both
            ' dates are added only when SiteDatumi is False.
            If SiteDatumi = False Then .Parameters.Add(New SqlParameter("@Datum_Od", DatOd)) : .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
        End With

        ' IzvPreglFin gets the mask before the second caption, the same order as RealProekt.
        frmIzv = New IzvPreglFin(sImeRpt, sImeProc, sOpis1, sMaska, sOpis2)
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Shows a report for a DataSet the caller has already filled, with no database command; the
    ''' form is always shown modally.
    ''' </summary>
    Public Shared Sub NarackaVoTek(ByVal dsSpremen As System.Data.DataSet, ByVal wDodOpis As String)
        Dim frmIzv As IzvPreglCD
        Dim sOpis1, sOpis2, sMaska, sImeProc, sImeRpt As String

        ' Uses the same report-name source as ND_Mark; sImeProc here only names the data table and
        ' is passed to the constructor.
        sImeRpt = IzvPreglOpst.ImeRptKojStoGoNema()
        sImeProc = "spsp_Stavki_Nar_Vo_Tek"

        sMaska = ""
        sOpis2 = ""
        ' wDodOpis is appended to the fixed title text.
        sOpis1 = "Nara~ka vo tek - " & wDodOpis

        ' The mask is passed before the second caption here too.
        frmIzv = New IzvPreglCD(sImeRpt, sImeProc, sOpis1, sMaska, sOpis2)
        frmIzv.Text = sOpis1
        ' The output target is fixed to "G", whatever the caller wants.
        frmIzv.OutPutNa = "G"
        ' Renames the caller's first table in place to the procedure name before handing the
        ' DataSet over; the DataSet must have at least one table, or Tables(0) throws.
        dsSpremen.Tables(0).TableName = sImeProc
        frmIzv.PostTekRep(dsSpremen)
        frmIzv.Startuvaj()
        ' ShowDialog blocks until the form is closed, unlike the other methods, which call Show
        ' only for "E" or "G".
        frmIzv.ShowDialog()

    End Sub

    ''' <summary>
    ''' Picks one of four stored procedures and titles from wKojIzv, then filters by unit and
    ''' optional period.
    ''' </summary>
    Public Shared Sub AnalizaKonsignacija(ByVal EkranPrinter As String, ByVal wKojIzv As String, ByVal OrgEd As String, ByVal KoiOrgEd As String, _
            ByVal SiteDatumi As Boolean, ByVal DatOd As Date, ByVal DatDo As Date)

        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglCD
        Dim sOpis1, sOpis2, sMaska, sImeProc As String

        Dim sRptImePredloskaCrossT As String = "cr"
        sImeProc = "sp_analiza_konsignacija"

        sOpis1 = "ANALIZA NA KONSIGNACIJA"
        ' "A", "Z" and "E" select their own procedure and title; any other value keeps
        ' sp_analiza_konsignacija with its base title.
        If wKojIzv = "A" Then
            sImeProc = "sp_analiza_konsignacija_anal"
            sOpis1 = "ANALITIKA NA KONSIGNACIJA"
        ElseIf wKojIzv = "Z" Then
            sImeProc = "sp_analiza_konsignacija_zal"
            sOpis1 = "ZALIHA NA KONSIGNACIJA"
        ElseIf wKojIzv = "E" Then
            sImeProc = "sp_analiza_konsignacija_zalex"
            sOpis1 = "ZALIHA NA KONSIGNACIJA - ARTIKLI BEZ ZALIHA VO REDOVEN MAGACIN"
        End If
        sOpis2 = ""
        sMaska = ""

        ' For the caption the unit code wins and is shown by its looked-up name; the unit list is
        ' shown as given only when no unit code is set.
        If OrgEd <> "" Then
            sMaska = "Org.:" + BazaOrgEd.ImeDaj(OrgEd)
        ElseIf KoiOrgEd <> "" Then
            sMaska = "Org:" + KoiOrgEd
        End If
        If SiteDatumi = False Then sOpis2 = " za period " & DatOd.ToShortDateString & " - " & DatDo.ToShortDateString

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sImeProc

            ' For the parameter the order is reversed: the unit list wins over the unit code, and
            ' both fill the same @Koi_OE.
            If KoiOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOrgEd))
            ElseIf OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", OrgEd))
            End If

            If SiteDatumi = False Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If
        End With

        ' The mask is passed before the period text, matching RealProekt's argument order.
        frmIzv = New IzvPreglCD(sRptImePredloskaCrossT, sImeProc, sOpis1, sMaska, sOpis2)
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        ' Portrait orientation, in contrast to the landscape reports above.
        frmIzv.Orientacija = "P"
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj() 

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Builds a list report over sp_spec_pop_lista for one unit, with ordering, stock-sign and many
    ''' optional filters, shown in an IzvPreglMater form with three captions.
    ''' </summary>
    Public Shared Sub BlnPopListaProPer(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal ListaIme As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, _
        ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Dobav As String, _
            ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, ByVal Danok As DaNe, ByVal Tarifa As String, _
            ByVal Brand As String, ByVal ZbBrand As String, ByVal PocDatum As Date, ByVal KrDatum As Date, _
            ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal SoCeni As DaNe)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglMater
        Dim sOpis1 As String, sOpis2 As String, sOpis3 As String, sMaska As String, sImeProc As String, _
            PodredPopis As String
        Dim sRptImePrebarKopCrit As String = "crNemaTakov"


        sImeProc = "sp_spec_pop_lista"

        sOpis1 = "POPISNA LISTA"
        sOpis2 = ""
        sOpis3 = ""
        sMaska = ""
        Dim DaliDPopdanok As String = "D"
        Dim DaliCenaSoDDV As String = "D"
        ' A unit code is required; without it the "VnOrgEd" message is shown and nothing else
        ' runs.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Return
        End If

        ' Maps the ordering choice to one letter for @Podred: PoIme "A", PoSifra "S", PoKasa "K",
        ' PoLokacija "L"; any other value leaves PodredPopis unassigned.
        If Podreduv = Podreduvanje.PoIme Then
            PodredPopis = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            PodredPopis = "S"
        ElseIf Podreduv = Podreduvanje.PoKasa Then
            PodredPopis = "K"
        ElseIf Podreduv = Podreduvanje.PoLokacija Then
            PodredPopis = "L"
        End If
        ' Danok becomes "D" or "N" for @SoDDV; the default "D" holds for every value except
        ' DaNe.Ne.
        If Danok = DaNe.Ne Then DaliDPopdanok = "N"
        If SoCeni = DaNe.Ne Then DaliCenaSoDDV = "N"

        ' The stock-sign choice sets a code in sMaska and a caption line; for example Negativni
        ' gives "N" and "Negativna zaliha". Any other choice leaves sMaska empty, so @Koi_Artikli
        ' is not sent.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            sMaska = "R"
            sOpis2 = "Zaliha razli~na od 0" & vbCrLf
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            sMaska = "N"
            sOpis2 = "Negativna zaliha" & vbCrLf
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            sMaska = "P"
            sOpis2 = "Pozitivna zaliha" & vbCrLf
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            sMaska = "0"
            sOpis2 = "Zaliha = 0" & vbCrLf
        End If
        ' The turnover period line is always added, since both dates are always sent.
        sOpis2 = sOpis2 & "Promet za " & PocDatum.ToShortDateString & " - " & KrDatum.ToShortDateString & vbCrLf
        If Grupa <> "" Then sOpis2 = sOpis2 & "Grupa: " & Grupa & " " & BazaGrupi.ImeDaj(Grupa) & vbCrLf
        If Podgrupa <> "" Then sOpis2 = sOpis2 & "Podgrupa: " & Podgrupa & " " & BazaPodgrupi.ImeDaj(Podgrupa) & vbCrLf

        ' sOpis3 collects the unit, article range, supplier and location lines; the location line
        ' has no trailing line break.
        If SifOrgEd <> "" Then sOpis3 = SifOrgEd & " " & BazaOrgEd.ImeDaj(SifOrgEd) & vbCrLf
        ' For example, ArtikalOd "100" with an empty ArtikalDo gives "Artikli od 100 do " and a line
        ' break.
        If ArtikalOd <> "" OrElse ArtikalDo <> "" Then
            sOpis3 = sOpis3 & "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbCrLf
        End If
        If Dobav <> "" Then sOpis3 = sOpis3 & "Dobav: " & Dobav & " " & BazaKomint.ImeDaj(Dobav) & vbCrLf
        If Lokacija <> "" Then sOpis3 = sOpis3 & "Lokacija: " & Lokacija
        With prm
            .Connection = cn
            ' Three times TimeOutOgromen, the longest timeout in this class.
            .CommandTimeout = 3 * TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' The unit code is converted with Konv.ObjVoInt; the two dates and @SoDDV are always
            ' sent.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@PocDatum", PocDatum))
            .Parameters.Add(New SqlParameter("@KrDatum", KrDatum))
            .Parameters.Add(New SqlParameter("@SoDDV", DaliDPopdanok))
            If ListaIme <> "" Then .Parameters.Add(New SqlParameter("@Lista_Ime", ListaIme))
            ' sMaska is reused as the stock-sign code, not as a caption in this method.
            If sMaska <> "" Then .Parameters.Add(New SqlParameter("@Koi_Artikli", sMaska))
            ' @Podred is always added, holding whatever PodredPopis got from the mapping above.
            .Parameters.Add(New SqlParameter("@Podred", PodredPopis))

            If ArtikalOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            If ArtikalDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            ' The supplier code is sent under @Kto.
            If Dobav <> "" Then .Parameters.Add(New SqlParameter("@Kto", Dobav))
            If Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgrupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            If Lokacija <> "" Then .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            If Tarifa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            ' Convert.ToInt32 throws a FormatException for non-numeric text, so a brand code must
            ' be numeric when non-empty.
            If Brand <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            If ZbBrand <> "" Then .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            If Drugo1 <> "" Then .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            If Drugo2 <> "" Then .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            If Drugo3 <> "" Then .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            If Drugo4 <> "" Then .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            If Drugo5 <> "" Then .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))

        End With


        ' The three captions are the title, the stock and group lines, and the unit and range
        ' lines.
        frmIzv = New IzvPreglMater(sRptImePrebarKopCrit, sImeProc, sOpis1, sOpis2, sOpis3)
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Prints one document through a stored procedure whose name is built from a setting and a
    ''' variant, with captions from the document's customer and object.
    ''' </summary>
    Public Shared Sub PecSpecDok(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Dok As String, ByVal Broj As String, ByVal Varijanta As String)
        Dim prm As New SqlCommand
        Dim frmIzv As IzvPreglMatic
        ' The procedure name joins "sp_PecSpecDok_", the trimmed setting "SufiksPecSpecDok" and
        ' Varijanta; for example setting "X" and variant "1" give "sp_PecSpecDok_X1".
        Dim sOpis1 As String, sOpis2 As String, sOpis3 As String,
         sRptImePrebarKopCrit As String = "crNemaTakov", sSufPecSpecDok As String = TekParam.ZemiStr("SufiksPecSpecDok").Trim, _
          sImeProc As String = "sp_PecSpecDok_" & sSufPecSpecDok & Varijanta
        Dim Baza As BazaDokr
        Dim Greska As Greski
        Dim wKomint As BazaKomint
        Dim wKObj As BazaKObj

        sOpis1 = ""
        sOpis2 = ""
        sOpis3 = ""

        Baza = New BazaDokr
        wKomint = New BazaKomint
        wKObj = New BazaKObj

        ' When the document is found, the customer name goes into the second caption, followed on
        ' a new line by the object name if the document has an object code.
        If Baza.Podigni(OrgEd, Dok, Broj, "", "", PodigniOpcii.Postoecki, Greska) Then
            sOpis2 = sOpis2 & BazaKomint.ImeDaj(Baza.Sifra_Kup)
            If Baza.Sifra_Obj <> "" Then
                sOpis2 = sOpis2 & vbCrLf & " " & BazaKObj.ImeDaj(Baza.Sifra_Kup, Baza.Sifra_Obj)
            End If
        End If

        ' The number line is built as unit-document/number followed by two spaces and the document
        ' date read from Baza.
        sOpis3 = sOpis3 & "Nr." & OrgEd & "-" & Dok & "/" & Broj & "  " & Baza.Datum_dok.ToShortDateString

        With prm
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sImeProc

            ' The three keys are converted with Konv.ObjVoInt; no other filter exists for this
            ' report.
            .Parameters.Add(New SqlParameter("@SifrA_oe", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(Dok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(Broj)))

        End With


        ' sOpis1 is empty, so the form title set just below is empty too.
        frmIzv = New IzvPreglMatic(sRptImePrebarKopCrit, sImeProc, sOpis1, sOpis2, sOpis3)
        frmIzv.Text = sOpis1
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(prm)
        frmIzv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

End Class
