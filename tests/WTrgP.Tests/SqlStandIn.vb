Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Every test class that runs WTrgP joins this collection: the classes then run one after
''' another and share one SqlStandIn.
''' </summary>
<CollectionDefinition("WTrgP")>
Public Class WTrgPKolekcija
    Implements ICollectionFixture(Of SqlStandIn)
End Class

''' <summary>
''' Shared fixture of the WTrgP tests: the SQL Server stand-in (stubs/SqlServer) on a free port of
''' 127.0.0.1, its log, and the one thread on which the program's forms run. Zapocni runs
''' modPrv.ZapocniSe as Main does after AnalizaArgumenti, answering the program's dialogs.
''' </summary>
Public Class SqlStandIn
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly LogPateka As String
    ''' <summary>The folder of the tests, WTrgP.exe and its icons.</summary>
    Public ReadOnly Papka As String = Path.GetDirectoryName(GetType(SqlStandIn).Assembly.Location)
    Private ReadOnly Server As Process
    Private ReadOnly Raboti As New BlockingCollection(Of Action)
    Private ReadOnly UiNitka As Thread

    Public Sub New()
        Dim Slusa As New TcpListener(IPAddress.Loopback, 0)
        Slusa.Start()
        Port = CType(Slusa.LocalEndpoint, IPEndPoint).Port
        Slusa.Stop()
        LogPateka = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-sql-" & Port & ".log")
        File.Delete(LogPateka)
        Dim Mono As String = Process.GetCurrentProcess().MainModule.FileName
        If Not Path.GetFileName(Mono).StartsWith("mono") Then Mono = "mono"
        Dim Info As New ProcessStartInfo(Mono, """" & Path.Combine(Papka, "SqlServer.exe") & """ " & Port & " """ & LogPateka & """ """ & Path.Combine(Path.GetTempPath(), "WTrgP.Tests-" & Port & ".sqlite") & """")
        Info.UseShellExecute = False
        ' Its output goes to this process, not to the runner's: a server left behind by a test
        ' process that ended abruptly then holds no pipe of the runner open.
        Info.RedirectStandardOutput = True
        Info.RedirectStandardError = True
        Server = Process.Start(Info)
        Server.BeginOutputReadLine()
        Server.BeginErrorReadLine()
        ' Ready once it accepts a connection.
        Dim Kraj As Date = Date.Now.AddSeconds(120)
        Do
            Try
                Using k As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Do
            Catch ex As SocketException
                If Server.HasExited OrElse Date.Now > Kraj Then Throw New InvalidOperationException("SqlServer.exe did not start on port " & Port)
                Thread.Sleep(200)
            End Try
        Loop

        ' No test may reach the addresses written in the code: the program's web services must
        ' point at this machine through its settings.
        For Each Ime As String In {"WTrgP.WebRefSrv.wTrgSrv", "WTrgP.WebNarac.WebShopNaracSrv", "WTrgP.WebImportZL.Service"}
            Dim Url As String = CStr(CallByName(Activator.CreateInstance(GetType(WTrgP.mdiPrv).Assembly.GetType(Ime, True)), "Url", CallType.Get))
            If New Uri(Url).Host <> "127.0.0.1" Then Throw New InvalidOperationException(Ime & " points at " & Url & ", not at this machine")
        Next

        UiNitka = New Thread(Sub()
                                 For Each a As Action In Raboti.GetConsumingEnumerable()
                                     a()
                                 Next
                             End Sub)
        UiNitka.SetApartmentState(ApartmentState.STA)
        UiNitka.IsBackground = True
        UiNitka.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Raboti.CompleteAdding()
        If Not Server.HasExited Then Server.Kill()
        Server.WaitForExit(5000)
    End Sub

    ''' <summary>"127.0.0.1,port", the S= argument.</summary>
    Public ReadOnly Property ImeServer() As String
        Get
            Return "127.0.0.1," & Port
        End Get
    End Property

    ''' <summary>What the stand-in has logged so far: logins, SQL texts, procedure calls.</summary>
    Public Function Log() As String
        Using r As New StreamReader(New FileStream(LogPateka, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return r.ReadToEnd()
        End Using
    End Function

    ''' <summary>The module with Main (Friend in WTrgP, so reached through reflection).</summary>
    Public Shared ReadOnly ModPrv As Type = GetType(WTrgP.mdiPrv).Assembly.GetType("WTrgP.modPrv", True)

    Public Shared Sub Postavi(ByVal Ime As String, ByVal Vrednost As Object)
        ModPrv.GetField(Ime, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(Nothing, Vrednost)
    End Sub

    ''' <summary>
    ''' Runs Akcija on the forms thread and waits for it (at most Sekundi); its exception comes
    ''' back here.
    ''' </summary>
    Public Sub VoUi(ByVal Akcija As Action, Optional ByVal Sekundi As Integer = 120)
        Dim Greska As Exception = Nothing
        Using Gotovo As New ManualResetEventSlim
            Raboti.Add(Sub()
                           Try
                               Akcija()
                           Catch ex As Exception
                               Greska = ex
                           Finally
                               Gotovo.Set()
                           End Try
                       End Sub)
            If Not Gotovo.Wait(Sekundi * 1000) Then Throw New TimeoutException("the forms thread did not finish in " & Sekundi & " s")
        End Using
        If Greska IsNot Nothing Then Throw New TargetInvocationException(Greska)
    End Sub

    ''' <summary>
    ''' Points modPrv at the stand-in (S=, B=, U=, L= and A= as the README's command gives them),
    ''' then runs modPrv.ZapocniSe on the forms thread. Each window the program opens outside the
    ''' main window (KorNajavi, message boxes) is passed once to Odgovor, which answers it. Once
    ''' the main window is up, VoGlaven runs on it and the main window is closed, which ends
    ''' ZapocniSe. After Sekundi every open window is closed. Returns whether the main window came.
    ''' Odgovor and VoGlaven run inside the timer's Tick, and Mono fires no Tick while one runs: a
    ''' window that VoGlaven opens modally needs a timer of its own to answer it.
    ''' </summary>
    Public Function Zapocni(ByVal Korisnik As String, ByVal Lozinka As String, ByVal Odgovor As Action(Of Form),
                            Optional ByVal VoGlaven As Action(Of WTrgP.mdiPrv) = Nothing, Optional ByVal Sekundi As Integer = 90) As Boolean
        Dim Glaven As Boolean = False
        Dim GreskaVoGlaven As Exception = Nothing
        VoUi(Sub()
                 Postavi("ImeNaSQLServerot", ImeServer)
                 Postavi("ImeNaBazata", "wtrg")
                 Postavi("ImeNaUserot", Korisnik)
                 Postavi("Passwordot", Lozinka)
                 Postavi("PatekaExe", Papka & Path.DirectorySeparatorChar)
                 Postavi("PatekaKonfig", Papka & Path.DirectorySeparatorChar)
                 ' Each start logs in anew, as a new process of the program would.
                 System.Data.SqlClient.SqlConnection.ClearAllPools()
                 Dim Videni As New List(Of Form)
                 Dim Kraj As Date = Date.Now.AddSeconds(Sekundi)
                 Dim Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
                 AddHandler Tajmer.Tick,
                     Sub()
                         For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                             If Date.Now > Kraj Then
                                 f.Close()
                             ElseIf f.Visible AndAlso Not f.IsMdiChild AndAlso Not Videni.Contains(f) Then
                                 Videni.Add(f)
                                 If TypeOf f Is WTrgP.mdiPrv Then
                                     Glaven = True
                                     Try
                                         If VoGlaven IsNot Nothing Then VoGlaven(CType(f, WTrgP.mdiPrv))
                                     Catch ex As Exception
                                         GreskaVoGlaven = ex
                                     End Try
                                     f.Close()
                                 Else
                                     Odgovor(f)
                                 End If
                             End If
                         Next
                     End Sub
                 Tajmer.Start()
                 Try
                     ModPrv.GetMethod("ZapocniSe", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
                 Finally
                     Tajmer.Dispose()
                 End Try
                 If Date.Now > Kraj Then Throw New TimeoutException("WTrgP still had windows open after " & Sekundi & " s")
             End Sub, Sekundi + 30)
        If GreskaVoGlaven IsNot Nothing Then Throw New TargetInvocationException(GreskaVoGlaven)
        Return Glaven
    End Function

    ''' <summary>
    ''' Answers KorNajavi as a user does: types the name and the password into its fields, moving
    ''' the focus on (so their Validated handlers take them), and presses its OK button.
    ''' </summary>
    Public Shared Sub VnesiNajava(ByVal Najava As Form, ByVal Korisnik As String, ByVal Lozinka As String)
        Dim Kontrola = Function(Ime As String) CType(Najava.GetType().GetProperty(Ime, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Najava, Nothing), Control)
        Kontrola("txtIzbor1").Focus()
        Kontrola("txtIzbor1").Text = Korisnik
        Kontrola("txtIzbor2").Focus()
        Kontrola("txtIzbor2").Text = Lozinka
        Kontrola("KopceDA").Focus()
        CType(Kontrola("KopceDA"), Button).PerformClick()
    End Sub

    ''' <summary>The text of a message box (Mono's MessageBoxForm keeps it in a private field).</summary>
    Public Shared Function TekstNaPoraka(ByVal Poraka As Form) As String
        Return String.Join(vbLf, Poraka.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly).
                           Where(Function(p) p.FieldType Is GetType(String)).Select(Function(p) CStr(p.GetValue(Poraka))))
    End Function

    ''' <summary>
    ''' Starts the program and runs Otvori in its main window. The screen of type T it opens (in
    ''' the main window or as a dialog) is handed to Akcija; any other window that comes up
    ''' meanwhile (message boxes) is written down in Poraki and closed; report windows stay open.
    ''' Each has its own timer, so that one keeps working while the other waits in a dialog.
    ''' </summary>
    Public Sub VoEkran(Of T As Form)(ByVal Poraki As List(Of String), ByVal Otvori As Action, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                ' The price lists' choice window (frmSelektCena) is left to the test's own answer.
                Dim Videni As New List(Of Form)
                Dim Nadvor = Function(Ekran As Boolean) Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not f.IsMdiChild AndAlso f IsNot g AndAlso Not Videni.Contains(f) AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst AndAlso Not TypeOf f Is WTrgP.frmSelektCena AndAlso TypeOf f Is T = Ekran).ToList()
                Using ZaEkran As New System.Windows.Forms.Timer With {.Interval = 200}, ZaPoraki As New System.Windows.Forms.Timer With {.Interval = 200}
                    AddHandler ZaEkran.Tick, Sub() Nadvor(True).ForEach(Sub(f)
                                                                           Videni.Add(f)
                                                                           Akcija(CType(f, T))
                                                                           f.Close()
                                                                       End Sub)
                    AddHandler ZaPoraki.Tick, Sub() Nadvor(False).ForEach(Sub(f)
                                                                             Videni.Add(f)
                                                                             Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                                                             f.Close()
                                                                         End Sub)
                    ZaEkran.Start() : ZaPoraki.Start()
                    Otvori()
                    Dim Vnatre As T = g.MdiChildren.OfType(Of T)().SingleOrDefault()
                    If Vnatre IsNot Nothing Then Akcija(Vnatre)
                End Using
            End Sub)
        Assert.True(Glaven)
    End Sub

    ''' <summary>Opens a menu code as the menu does.</summary>
    Public Shared Function Meni(ByVal Kod As String) As Action
        Return Sub() WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
    End Function

    ''' <summary>A control of the screen by its name (the fields are not public).</summary>
    Public Shared Function Kontrola(ByVal Ekran As Form, ByVal Ime As String) As Control
        Dim Tip As Type = Ekran.GetType()
        Do
            Dim p As PropertyInfo = Tip.GetProperty(Ime, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(Ekran, Nothing), Control)
            Dim f As FieldInfo = Tip.GetField(Ime, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(Ekran), Control)
            Tip = Tip.BaseType
        Loop
    End Function

End Class
