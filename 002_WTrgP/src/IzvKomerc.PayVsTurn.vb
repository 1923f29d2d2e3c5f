' Runs one report through a stored procedure. It turns the caller's enum options into short letter
' codes and builds an `sp_PayTurn` command in which each empty filter string is sent as `DBNull`.
' It then collects filter descriptions and hands the command and codes to an `IzvPreglKomerc`
' window. That window is started in a fixed order and shown only for screen-type output.
Imports System.Data.SqlClient
Imports WTrgP.ConstModul
Imports WTrgP.enumModul
Imports WTrgP.ReportModul
Imports WTrgP.Branch_sel
Imports System.Windows.Forms
Imports WTrgP.GlobalniObjekti
Imports System.Web

Partial Public Class IzvKomerc

#Region "Pregledi"

    ''' <summary>
    ''' All filters arrive as strings, and an empty string means no filter. The `Pakuvanje`,
    ''' `Dijagram`, `StandKol`, `PrikTezina` and `Podvleci` options are not sent to the procedure;
    ''' they reach the report only through `TopListaProd`.
    ''' </summary>
    Public Shared Sub PayVsTurn(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                         ByVal DatOd As String, ByVal DatDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, _
                         ByVal TipKup As String, ByVal Pakuvanje As DaNe, ByVal Podvleci As Podvleci, _
                         ByVal Dijagram As DaNe, ByVal StandKol As DaNe, ByVal KojaGOrgEd As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                         ByVal PrikTezina As DaNe, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                         ByVal SifTip As String, ByVal Pat As String, ByVal IstTek As String)

        Dim du As New SqlCommand
        Dim Pakuvanje1 As String
        Dim Dijagram1 As String
        Dim Podvleci1 As String
        Dim StrAzuriraj As String = "crPayVsTurn"
        Dim StrAzurirajProc As String = "sp_PayTurn"
        Dim NazivReport As String
        ' `Podred1` starts as `"S"`, so an ordering value that matches none of the five checks
        ' below is still sent as `"S"`.
        Dim Podred1 As String = "S"
        Dim PorOrient As String = "P"
        Dim PomOpis As String = ""
        Dim KriterVr As String = ""

        If Podred = WTrgP.PodreduvanjeKomerc.PoSifra Then Podred1 = "S"
        If Podred = WTrgP.PodreduvanjeKomerc.PoIme Then Podred1 = "A"
        If Podred = WTrgP.PodreduvanjeKomerc.PoBrIzlezi Then Podred1 = "1"
        If Podred = WTrgP.PodreduvanjeKomerc.PoKolic Then Podred1 = "2"
        If Podred = WTrgP.PodreduvanjeKomerc.PoVrednost Then Podred1 = "3"
        ' Each yes/no option is sent as `"D"` when set to `Da` and as `"N"` otherwise, for example
        ' `Dijagram = Da` gives `Dijagram1 = "D"`.
        Pakuvanje1 = "N"
        Dijagram1 = "N"
        Dim StandKol2 As String = "N"
        Dim PrikTez1 As String = "N"

        If Pakuvanje = WTrgP.DaNe.Da Then Pakuvanje1 = "D"
        If Dijagram = WTrgP.DaNe.Da Then Dijagram1 = "D"
        If StandKol = WTrgP.DaNe.Da Then StandKol2 = "D"
        If PrikTezina = WTrgP.DaNe.Da Then PrikTez1 = "D"

        ' `PodvlKrajna` maps to `"1"` and `PodvlSoRabat` to `"2"`. Every other value, including
        ' any added later to the enum, falls through to `"3"`.
        If Podvleci = WTrgP.Podvleci.PodvlKrajna Then
            Podvleci1 = "1"
        ElseIf Podvleci = WTrgP.Podvleci.PodvlSoRabat Then
            Podvleci1 = "2"
        Else
            Podvleci1 = "3"
        End If

        ' The orientation given to the report through `Orientacija` is always `"L"` here.
        PorOrient = "L"
        With du
            .Connection = cn
            ' The timeout is taken from `TekOpc.TimeOutGolem`.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrAzurirajProc

            ' Each filter follows the same rule: empty becomes `DBNull.Value`, otherwise a
            ' converted value. `Convert.ToInt16` throws on non-numeric text and on values outside
            ' -32768 to 32767, so a bad `SifOrgEd` stops the method before any report is built.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' `Convert.ToDateTime` parses with the current culture. Date text must therefore
                ' match the machine's regional format or a `FormatException` is raised.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                ' The customer range bounds are passed as text without conversion.
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            ' `Podred1` is always assigned one of the codes above, so this branch always sends a
            ' code, never `DBNull`.
            If Podred1 = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", Podred1))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                ' The value for `@Sifra_Pat` goes through `Konv.ObjVoInt`, unlike the other
                ' numeric filters, which use `TxtVoInt16`.
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            ' `IstTek` is sent as given, with no empty-to-`DBNull` substitution.
            .Parameters.Add(New SqlParameter("@KomercKako", IstTek))

        End With

        NazivReport = "NAPLATA - OBRT"


        ' The report window receives both the report name and the procedure name, and it gets the
        ' command itself later through `PostTekRep`.
        Dim PostExe As New IzvPreglKomerc(StrAzuriraj, StrAzurirajProc, NazivReport, PomOpis, KriterVr)
        PostExe.ImaFlaOpisi = True
        Dim OpisRepoort As New IzvPreglOpisi
        Dim FlaOpisi() As String
        ' The arguments are positional, so a new filter must go in its matching slot. The raw
        ' unconverted strings are passed, and `FlaOpisi` is handed in and then copied to
        ' `PostExe.FlaOpisi`.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, "", "", "", "", "", "", "", "", "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, _
                                                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, _
                                                 "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, _
                                                 "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", _
                                                 "", "", IstTek, "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        PostExe.FlaOpisi = FlaOpisi
        PostExe.Text = NazivReport
        PostExe.OutPutNa = EkranPrinter
        PostExe.Orientacija = PorOrient
        ' The order matters: the command is attached first, then `TopListaProd` supplies the
        ' display codes, and only after that does `Startuvaj` run the report.
        PostExe.PostTekRep(du)
        PostExe.TopListaProd("", Pakuvanje1, Podvleci1, Dijagram1, StandKol2, PrikTez1)
        PostExe.Startuvaj()

        ' Only `"E"` and `"G"` open the window. For any other output value the report is started
        ' but no form is shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            PostExe.Show()
        End If

    End Sub

#End Region
End Class
