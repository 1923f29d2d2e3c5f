' Each shared method opens one listing report by building a stored-procedure SqlCommand on cn,
' handing it to a new report form and starting that form; the command itself is never executed in
' this code. The command gets a procedure name, a timeout from TekOpc and, in two methods, one
' optional filter parameter. The form receives the subreport name, procedure name and title, then
' OutPutNa, PostTekRep and Startuvaj are set or called in that fixed order. The first four methods
' use IzvPreglMatic with TimeOutGolem, and all the rest use IzvPreglOpst with TimeOutStd.
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvMatic


    ''' <summary>
    ''' Sends no parameters, so sp_PregledProizFazi has to run when called with none; EkranPrinter
    ''' is only forwarded to OutPutNa and tested for "E" or "G".
    ''' </summary>
    Public Shared Sub PreglProizFazi(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = "crPrProizFazi"

        Dim ProcName As String = "sp_PregledProizFazi"
        Dim Podnaslov As String = "PREGLED NA PROIZVODNI FAZI"

        Dim strFormula As String = ""
        Dim strRange As String = ""

        With prm
            .Connection = cn
            ' TimeOutGolem is shared by this and the next three methods, and changing it affects
            ' only how long these commands may run.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        ' strFormula and strRange stay empty, so the form gets empty text in both of those
        ' arguments.
        Dim frmR As New IzvPreglMatic(SubRepName, ProcName, Podnaslov, strFormula, strRange)
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            ' The command is fully configured before it is handed over, and Startuvaj runs only
            ' after both OutPutNa and PostTekRep, the same order used by every method here.
            .PostTekRep(prm)
            .Startuvaj()
            ' Only "E" or "G" makes this method call Show. With EkranPrinter = "E" the form is
            ' shown, and with any other code the form is set up and started but never shown from
            ' here.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Follows the same steps as PreglProizFazi with its own procedure, subreport and title, so a
    ''' change to the shared pattern has to be repeated in each method.
    ''' </summary>
    Public Shared Sub PreglProizProcesFazi(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = "crPrProizProcesFazi"

        Dim ProcName As String = "sp_PregledProizProcesFazi"
        Dim Podnaslov As String = "PREGLED NA PROIZVODNI PROCESI PO FAZI"

        Dim strFormula As String = ""
        Dim strRange As String = ""

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        ' Same constructor arguments as above, and again the formula and range text are empty.
        Dim frmR As New IzvPreglMatic(SubRepName, ProcName, Podnaslov, strFormula, strRange)
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Another parameterless IzvPreglMatic report; only the subreport name, procedure name and
    ''' title differ from the two methods above.
    ''' </summary>
    Public Shared Sub PreglPlanProdProiz(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = "crPrPlanProdProiz"

        Dim ProcName As String = "sp_PreglPlanProdProiz"
        Dim Podnaslov As String = "PREGLED NA PLAN ZA PRODA@BA I PROIZVODSTVO"

        Dim strFormula As String = ""
        Dim strRange As String = ""

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglMatic(SubRepName, ProcName, Podnaslov, strFormula, strRange)
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' One of only two methods that send a filter, and unlike the three IzvPreglMatic methods above
    ''' it passes an empty SubRepName.
    ''' </summary>
    Public Shared Sub PreglMasinaVid(ByVal EkranPrinter As String, ByVal Sifra_MasVid As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = ""

        Dim ProcName As String = "sp_PregledMasinaVid"
        Dim Podnaslov As String = "PREGLED NA VIDOVI MASINI"

        Dim strFormula As String = ""
        Dim strRange As String = ""

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName

            ' IIf turns an empty code into DBNull so the procedure receives SQL NULL. VB treats
            ' Nothing as equal to "", so a Nothing argument is also sent as NULL, while "A1" is
            ' sent as the string "A1". IIf evaluates both branches, which has no effect here.
            .Parameters.Add(New SqlParameter("@Sifra_MasVid", IIf(Sifra_MasVid = "", DBNull.Value, Sifra_MasVid)))
        End With

        Dim frmR As New IzvPreglMatic(SubRepName, ProcName, Podnaslov, strFormula, strRange)
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Switches to IzvPreglOpst and TimeOutStd, and passes crPrGrKup, the subreport name that three
    ''' later methods also use.
    ''' </summary>
    Public Shared Sub PregGrDiviz(ByVal EkranPrinter As String, ByVal GrDiv As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = "crPrGrKup"

        Dim ProcName As String = "sp_Pregled_GrDiv"
        Dim Podnaslov As String = "PREGLED NA GRUPI DIVIZII"

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
            ' @Gr_Div follows the same rule as @Sifra_MasVid: an empty or Nothing GrDiv is sent as
            ' NULL, and any other text is sent as it is.
            .Parameters.Add(New SqlParameter("@Gr_Div", IIf(GrDiv = "", DBNull.Value, GrDiv)))
        End With

        ' The formula and range arguments are given as literal empty strings rather than locals,
        ' which has the same effect as the empty locals used above.
        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            ' The same show rule applies: only "E" or "G" calls Show.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Sends no parameters, so the report's rows depend only on what sp_Pregled_Normi_Mas_Oper
    ''' returns.
    ''' </summary>
    Public Shared Sub PreglNormVidOper(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = "crPrGrKup"

        Dim ProcName As String = "sp_Pregled_Normi_Mas_Oper"
        Dim Podnaslov As String = "PREGLED NA NORMI PO VID MA[. I OPERAC."

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Parameterless report that uses crPrGrKup and TimeOutStd like PregGrDiviz but sends no group
    ''' filter.
    ''' </summary>
    Public Shared Sub PreglPlanTrosM(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand
        Dim SubRepName As String = "crPrGrKup"

        Dim ProcName As String = "sp_Pregled_PlanTrosM"
        Dim Podnaslov As String = "PREGLED NA PLAN NA TRO[OCI"

        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' SubRepName is empty here and in PreglOperac and PreglStilovi, the same as in PreglMasinaVid.
    ''' </summary>
    Public Shared Sub PreglOperacGr(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = ""

        Dim ProcName As String = "sp_Pregled_OperacGr"
        Dim Podnaslov As String = "PREGLED NA GRUPI OPERACII"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            ' The command carries no parameters when it reaches PostTekRep.
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Same flow as PreglOperacGr with only the procedure and title changed.
    ''' </summary>
    Public Shared Sub PreglOperac(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = ""

        Dim ProcName As String = "sp_Pregled_Operac"
        Dim Podnaslov As String = "PREGLED NA OPERACII"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Passes crNemaTakov, the subreport name that the three later methods also pass.
    ''' </summary>
    Public Shared Sub PreglElekLabeli(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = "crNemaTakov"

        Dim ProcName As String = "sp_Pregled_ElekLabeli"
        Dim Podnaslov As String = "PREGLED NA ELEKTRONSKI LABELI"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' The procedure name sp_PodigniStil does not follow the sp_Pregled prefix, so searches by that
    ''' prefix will not find this report.
    ''' </summary>
    Public Shared Sub PreglStilovi(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = ""

        Dim ProcName As String = "sp_PodigniStil"
        Dim Podnaslov As String = "PREGLED NA STILOVI"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Another crPrGrKup report with no parameters, which makes four methods share that subreport
    ''' name.
    ''' </summary>
    Public Shared Sub PreglKlucRasp(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = "crPrGrKup"

        Dim ProcName As String = "sp_Pregled_FKluc"
        Dim Podnaslov As String = "PREGLED NA KLUCEVI ZA RASPREDELBA"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Uses crNemaTakov and a sp_Podigni procedure, the same pairing as the next two methods.
    ''' </summary>
    Public Shared Sub PreglTrosVCeni(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = "crNemaTakov"

        Dim ProcName As String = "sp_PodigniTrosVCeni"
        Dim Podnaslov As String = "PREGLED NA CENI ZA TRO[OK"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' The title starts with DEFINIRAWE rather than PREGLED, but the flow is the same parameterless
    ''' listing as the others.
    ''' </summary>
    Public Shared Sub PreglArtTrosVid(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = "crNemaTakov"

        Dim ProcName As String = "sp_PodigniArtTrosVid"
        Dim Podnaslov As String = "DEFINIRAWE NA VID. TRO[. PO ARTIKAL"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

    ''' <summary>
    ''' Last method, same pattern: a parameterless sp_PodigniRasa command, crNemaTakov, TimeOutStd,
    ''' and Show only for "E" or "G".
    ''' </summary>
    Public Shared Sub PregledRasa(ByVal EkranPrinter As String)

        Dim prm As New SqlCommand

        Dim SubRepName As String = "crNemaTakov"

        Dim ProcName As String = "sp_PodigniRasa"
        Dim Podnaslov As String = "PREGLED NA RASI"


        With prm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
        End With

        Dim frmR As New IzvPreglOpst(SubRepName, ProcName, Podnaslov, "", "")
        With frmR
            .Text = Podnaslov
            .OutPutNa = EkranPrinter
            .PostTekRep(prm)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With

    End Sub

End Class
