' Each public routine builds a stored-procedure SqlCommand on the shared connection cn and hands
' it to a new IzvPreglMatic together with a report template name, the procedure name and a title.
' Every routine then goes through the same steps: set Text and OutPutNa, PostTekRep, Startuvaj,
' and Show only when the output target is "E" or "G". Optional filters become SqlParameters, and
' an empty string is usually sent as DBNull.Value so that the procedure receives NULL.
' ExportZaVaga can also reuse its command in ExportPLU, which writes a tab-separated file and
' copies it to each folder listed in the configuration.
Option Explicit On
Imports System.Data.SqlClient
Imports libWTrg
Imports WTrgP.OfficeExcel
Partial Public Class IzvMatic

    ''' <summary>
    ''' Reports customers in an optional code range with the unassigned-customers title. The two
    ''' codes are looked up only to build the header text wPat. If a lookup fails (Podigni returns
    ''' False), the code is left out of the header but is still sent as a parameter.
    ''' </summary>
    Public Shared Sub KomintBezKomintPat(ByVal EkranPrinter As String, ByVal KupOd As String, ByVal KupDo As String)
        Dim wPatnik As String
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wPat As String
        Dim wFaktor As String
        Dim Greska As Greski
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crNemaTakov"
        wSPName = "sp_KomintBezKomintPat"
        wFaktor = "PREGLED NA NERASPREDELENI KOMINTENTI PO KOMERCIJALISTI"
        wPat = ""
        wPatnik = ""

        ' The From part is written as "code name" and the To part is appended directly after it.
        ' For KupOd "100" named A and KupDo "200" named B, wPat becomes "100 A" & "do 200 B".
        If KupOd <> "" Then
            Dim mKomint As New BazaKomint
            If mKomint.Podigni(KupOd, PodigniOpcii.Postoecki, Greska) Then
                wPat = wPat & KupOd & " " & mKomint.ImeKup
            End If
        End If
        If KupDo <> "" Then
            Dim mKomint As New BazaKomint
            If mKomint.Podigni(KupDo, PodigniOpcii.Postoecki, Greska) Then
                wPat = wPat & "do " & KupDo & " " & mKomint.ImeKup
            End If
        End If
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
            ' IIf evaluates both branches and returns Object, so the parameter value is either the
            ' string code or DBNull.Value, which the procedure receives as NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
        End With
        ' The customer-range text goes in as the fourth argument. The fifth, the salesperson text,
        ' stays empty in this routine.
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, wPat, wPatnik)
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        ' For any other output value the form is not shown; Startuvaj has already run by this
        ' point.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same flow as KomintBezKomintPat, but with a different procedure and an extra salesperson
    ''' filter. The salesperson header text is "code name" and is built only when the salesperson
    ''' lookup succeeds.
    ''' </summary>
    Public Shared Sub PreglKomintPat(ByVal EkranPrinter As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Pat As String)
        Dim wPatnik As String
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wPat As String
        Dim wFaktor As String
        Dim Greska As Greski
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crNemaTakov"
        wSPName = "sp_PregledKomintPat"
        wFaktor = "PREGLED NA KOMINTENTI PO KOMERCIJALISTI"
        wPat = ""
        wPatnik = ""

        If KupOd <> "" Then
            Dim mKomint As New BazaKomint
            If mKomint.Podigni(KupOd, PodigniOpcii.Postoecki, Greska) Then
                wPat = wPat & KupOd & " " & mKomint.ImeKup
            End If
        End If
        If KupDo <> "" Then
            Dim mKomint As New BazaKomint
            If mKomint.Podigni(KupDo, PodigniOpcii.Postoecki, Greska) Then
                wPat = wPat & "do " & KupDo & " " & mKomint.ImeKup
            End If
        End If
        If Pat <> "" Then
            Dim mPat As New BazaPatnici
            If mPat.Podigni(Pat, PodigniOpcii.Postoecki, Greska) Then
                wPatnik = Pat & " " & mPat.Ime
            End If
        End If

        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
            ' The parameter names here (@Komint_Od/@Komint_Do) differ from those used for
            ' sp_KomintBezKomintPat, so each must match its own procedure.
            .Parameters.Add(New SqlParameter("@Komint_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Komint_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            ' Customer codes are sent as strings, but the salesperson code is converted with
            ' ObjVoInt first.
            .Parameters.Add(New SqlParameter("@Patnik", IIf(Pat = "", DBNull.Value, ObjVoInt(Pat))))

        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, wPat, wPatnik)
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    Public Shared Sub PregTransfArka(ByVal EkranPrinter As String, ByVal wSifOe As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crNemaTakov"
        wSPName = "sp_PregledTransfArka"
        wFaktor = "PREGLED NA IZVR[ENI PODGOTOVKI NA PODATOCI ZA KASI"
        With komanda
            .Connection = cn
            ' The customer reports above use TimeOutGolem; this report and the lookup-list reports
            ' below use TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
            If wSifOe <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", ObjVoInt(wSifOe)))
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub

    ''' <summary>
    ''' Parameterless listing: the procedure returns all rows. The title comes from the resource key
    ''' and is upper-cased.
    ''' </summary>
    Public Shared Sub PregAsortimani(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrAsortimani_SR"
        wSPName = "sp_PodigniAsortiman"
        ' The title is used both as the report caption passed to IzvPreglMatic and as the form
        ' Text.
        wFaktor = modPrv.resOpisi.GetStrRob("rt-preglasort").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same parameterless pattern as PregAsortimani, with its own template, procedure and resource
    ''' key.
    ''' </summary>
    Public Shared Sub PregOblasti(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrOblasti_SR"
        wSPName = "sp_PodigniOblast"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-preglobl").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub

    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniPodOblast listing.
    ''' </summary>
    Public Shared Sub PregPodOblasti(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrPodOblasti_SR"
        wSPName = "sp_PodigniPodOblast"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-preglpodobl").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub

    ''' <summary>
    ''' Runs the sp_ArtikliZaPLU report with Excel options attached. When Zemi.PrinceVaga is "D", it
    ''' then writes the same rows to the scale file through ExportPLU.
    ''' </summary>
    Public Shared Sub ExportZaVaga(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Lok As String, ByVal SamoPregl As Boolean)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrPodgrupi"
        wSPName = "sp_ArtikliZaPLU"
        wFaktor = "EXPORT"
        ' An organisational unit is required unless SamoPregl is True. Without one, the user gets
        ' the "VnOrgEd" message and nothing is queried. With SamoPregl and no unit, @Sifra_Oe is
        ' sent as NULL.
        If OrgEd = "" AndAlso Not SamoPregl Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            ' Unlike PregTransfArka, @Lokacija is always added, with DBNull.Value standing in when
            ' Lok is empty.
            If Lok <> "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            End If
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        ' The Excel options are assigned after PostTekRep but before Startuvaj, so they are in
        ' place when the report starts.
        wpp.ExcelParamOpc = wExcelParam
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
        ' ExportPLU gets the same komanda with its parameters still attached, so it executes the
        ' procedure a second time with identical filters.
        If Zemi.PrinceVaga = "D" Then ExportPLU(komanda)
    End Sub
    ''' <summary>
    ''' Streams the command's rows into C:\Vaga\vaga.txu, one tab-separated line per row. It then
    ''' copies the file to every folder in the "PatekaTrgovaga" setting. wFileOtvoren records
    ''' whether GotovoFile still has to be called if an exception occurs.
    ''' </summary>
    Private Shared Sub ExportPLU(ByVal komanda As SqlCommand)
        Dim reader As SqlDataReader
        Dim wFileImp As DatExportTXTSW
        Dim wRedica As String
        Dim wPat As String
        Dim wCena As String, wIme As String, wEAN As String
        Dim sepw As String
        Dim FileList As String
        Dim wFileOtvoren As Boolean = False
        wFileImp = New DatExportTXTSW
        Try
            ' The folder, name and extension given here must stay in step with the literal source
            ' path "C:\Vaga\vaga.txu" used in the copy step below.
            wFileImp.PocniFile("c:\Vaga\", "vaga", "txu")
            wFileOtvoren = True
            ' The connection cn must already be open, because ExecuteReader is called without
            ' opening it.
            reader = komanda.ExecuteReader
            wRedica = String.Empty
            Do While reader.Read
                wEAN = ObjVoStr(reader("sifra_art"))
                wIme = ObjVoStr(reader("imeart"))
                ' "0.##" drops trailing zeros and rounds to at most two decimals. For example, 12
                ' becomes "12", 12.5 becomes "12.5" and 3.456 becomes "3.46". The decimal
                ' separator follows the current culture.
                wCena = ObjVoDec(reader("cena")).ToString("0.##")

                sepw = Chr(9)
                ' Each line has 19 fields separated by 18 tabs. Field 2 is the article name,
                ' fields 3 and 4 both hold the article code, and field 6 holds the price. All
                ' other fields are the same fixed literals for every row.
                wRedica = "0" & sepw & wIme & sepw & wEAN & sepw & wEAN & sepw & "27" & sepw & wCena & sepw & "4" & sepw & "2" & sepw & "0" & sepw & "15" & sepw & "0" & sepw & "0" & sepw & "5" & sepw & "0" & sepw & "0" & sepw & "0" & sepw & "64" & sepw & "0" & sepw & "0"
                wFileImp.ZapisiRedica(wRedica)
                wRedica = String.Empty
            Loop
            ' The file is finished before the copy step, because the copy reads the file from
            ' disk. The flag is cleared here so the Catch block does not finish it a second time.
            wFileImp.GotovoFile()
            wFileOtvoren = False
            reader.Close()
            ' wPat is reused here to hold the configured target list. A blank setting skips the
            ' copy step but leaves the local file in place.
            wPat = Zemi.ZemiKonfig("PatekaTrgovaga")
            If wPat <> "" Then
                Try
                    ' The setting is split on ';'. For example, "D:\A;E:\B" produces two copies of
                    ' the file.
                    Dim ArrServ() As String = Zemi.ZemiKonfig("PatekaTrgovaga").Split(";"c)
                    For Each FileList In ArrServ
                        Try
                            ' A failure to create the folder is ignored here. The File.Copy that
                            ' follows then throws, the Catch below reports it, and any remaining
                            ' folders are skipped.
                            If Not System.IO.Directory.Exists(FileList) Then System.IO.Directory.CreateDirectory(FileList)
                        Catch
                        End Try
                        ' The True argument overwrites an existing vaga.txu in the target folder.
                        IO.File.Copy("C:\Vaga\vaga.txu", FileList & "\vaga.txu", True)
                    Next
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End If
        Catch ex As Exception
            ' reader is still Nothing if PocniFile or ExecuteReader threw, hence the null check
            ' before closing it.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            If wFileOtvoren Then wFileImp.GotovoFile()
            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniTipArtZal listing.
    ''' </summary>
    Public Shared Sub PreglTipArtZal(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrTipArtZal_SR"
        wSPName = "sp_PodigniTipArtZal"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-pregltipart").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniLayOutUnit listing.
    ''' </summary>
    Public Shared Sub PreglLayOutUnit(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrLayOutUnit_SR"
        wSPName = "sp_PodigniLayOutUnit"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-pregllayouted").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniLayOut listing.
    ''' </summary>
    Public Shared Sub PreglLayOut(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrLayOut_SR"
        wSPName = "sp_PodigniLayOut"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-pregllayout").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniLayOutElem listing.
    ''' </summary>
    Public Shared Sub PreglLayOutElem(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrLayOutElem_SR"
        wSPName = "sp_PodigniLayOutElem"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-pregllayoutelem").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniLokOrg listing. Its title comes from the
    ''' "rt-preglrabed" key.
    ''' </summary>
    Public Shared Sub PreglLokOrg(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrLokOrg_SR"
        wSPName = "sp_PodigniLokOrg"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-preglrabed").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Same parameterless pattern, for the sp_PodigniPresmGrupa listing.
    ''' </summary>
    Public Shared Sub PreglPresmGrupi(ByVal EkranPrinter As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrPresmGrupi"
        wSPName = "sp_PodigniPresmGrupa"
        wFaktor = modPrv.resOpisi.GetStrRob("rt-preglkompgrp").ToUpper
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub
    ''' <summary>
    ''' Lists account groups, optionally filtered by Sifra. Sifra is sent as a string, or as NULL
    ''' when it is empty.
    ''' </summary>
    Public Shared Sub PregGrupiKOnta(ByVal EkranPrinter As String, ByVal Sifra As String)
        Dim komanda As New SqlCommand
        Dim wpp As IzvPreglMatic
        Dim wFaktor As String
        Dim wSPName As String
        Dim wImeRepTem As String
        wImeRepTem = "crPrGrKup"
        wSPName = "sp_Pregled_GrKonta"
        ' The title is a fixed literal here rather than coming from resOpisi, so it does not
        ' follow the resource-based captions.
        wFaktor = "PREGLED NA GRUPI KONTA"
        With komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSPName
            .Parameters.Add(New SqlParameter("@Sif_GrAnalPLan", IIf(Sifra = "", DBNull.Value, Sifra)))
        End With
        wpp = New IzvPreglMatic(wImeRepTem, wSPName, wFaktor, "", "")
        wpp.Text = wFaktor
        wpp.OutPutNa = EkranPrinter
        wpp.PostTekRep(komanda)
        wpp.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then wpp.Show()
    End Sub

End Class
