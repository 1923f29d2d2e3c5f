' Starts the program. It reads command-line switches into module fields, loads configuration and
' resources, and logs the user in by opening the shared SqlConnection cn. It then shows the main
' MDI form modally until the session ends. PovrziSe builds cn from the server, database and login
' fields, optionally after bringing up a dial-up link. ImaKon checks cn and can offer to
' reconnect. LogOffOn closes the form and the connection and runs the startup sequence again,
' possibly against another database.
Imports System.Data.SqlClient


Module modPrv
    Public WithEvents oForm As mdiPrv
    Public cn As SqlConnection
    Public ImeNaSQLServerot As String = "dbserver.example"
    Public ImeNaBazata As String = "wtrg"
    Public ImeNaUserot As String = "operator"
    Public Passwordot As String = "<password>"
    ''' <summary>
    ''' PovrziSe switches this on when no user name is set, which selects Windows authentication.
    ''' </summary>
    Public NajavaMetodIntegriran As Boolean = False


    Public PatekaExe As String = Application.StartupPath & "\"
    ''' <summary>
    ''' Drops the last four characters of the startup path, so C:\App\bin becomes C:\App\.
    ''' AnalizaArgumenti replaces this unless R= is given or there are no switches.
    ''' </summary>
    Public PatekaRep As String = Mid(Application.StartupPath, 1, Len(Application.StartupPath) - 4) & "\"
    Public PatekaRaskn As String = "c:\izvestai\"
    Public PatekaIzv As String = "c:\izvestai\"
    Public PatekaKonfig As String = Application.StartupPath & "\"
    Public PatekaVagaKonfig As String = Application.StartupPath & "\"
    Public PatekaVirmani As String = Application.StartupPath & "\"
    Public PrikNabCena As String = "D"
    Private TekDialUp As New Biraj
    Public SpecTitle As String = ""
    Public SpecMeniMag As String = "N"
    Public SpecFixOrg As String = ""
    Public ImeNaDrugServer As String = "dbserver.example"
    Private KojBrandLok As String = ""
    Private PosebniMaskiLok As PosebniMaskiMozni = PosebniMaskiMozni.Nema
    Public resTek As ResN
    Public resOpisi As ResN
    ''' <summary>Nov red vo tekstovite na izvestaite (naslovi).</summary>
    Public Const CRLF As String = vbCrLf

    Public TekKorisnik As Korisnik
    Public MeniOznPCIkona As String = ""
    Public Koj_WHM_Magacin_Sum As String = ""

    ''' <summary>
    ''' The last connection string PovrziSe built. It is stored before Open, so it reflects the
    ''' latest attempt even when opening failed.
    ''' </summary>
    Private bKonekcijaString As String
    Public ReadOnly Property KonekcijaString() As String
        Get
            Return bKonekcijaString
        End Get
    End Property
    '===================================================================================
    <STAThread()> _
    Sub Main()
        ' Switches are parsed first, so server, database, login and paths from the command line
        ' are in place before configuration and login run.
        AnalizaArgumenti()
        ZapocniSe()
    End Sub
    '===================================================================================
    Private Sub ZapocniSe()
        Dim MoreOdnaprednavKonekcija As Boolean = False
        TekKorisnik = New Korisnik
        ' A configuration that cannot be read is ignored, and the current field values stay in
        ' use.
        Try
            Zemi.ZemiOsnPodOdKonfig()
        Catch
        End Try
        ResNasi.PostaviIminja(Zemi.JazikEkr)
        resTek = ResNasi.ResTekDaj()
        resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)

        Try
            Dim NateraUstePrijavi As Boolean = False
            Dim i As Integer = 0
            ' Allows up to five attempts. A False from PrijaviSe ends the loop at once, and a
            ' connection exception swallowed below just moves on to the next attempt.
            While Not NateraUstePrijavi And i < 5
                i += 1
                If Not TekKorisnik.PrijaviSe() Then
                    Exit While
                End If
                If Zemi.SoDialUp = "D" Then
                    TekDialUp.ImaEksternaKonekcija = TekKorisnik.ImaEksternaKonekcija
                End If
                Try
                    If PovrziSe(False) Then
                        ' Records that cn was opened, so the Finally block closes it.
                        MoreOdnaprednavKonekcija = True
                        TekKorisnik.NajdiUID()
                        NateraUstePrijavi = True
                    End If
                Catch ex As Exception
                End Try
            End While

            ' Parameters and menus load only after a connection exists. If every attempt fails,
            ' the program ends without showing the main form.
            If NateraUstePrijavi Then
                MeniParam.ZemiOdKonfig()
                MeniParam.ZemiOdKonfMeniUser()
                TekParam.DefaultOpciiSQL()
                TekParam.ZemiOdKonfigSQL()
                If TekParam.KojaFirma = "ALMA" Then
                    ' Runs before ProslediOpciiOdKomLinija, so a fixed brand from configuration
                    ' replaces a BR= switch before it reaches TekParam.DefSifBrand.
                    VidiFiksenBrend()
                End If
                UnvPosebniMaski.VidiPosebniMaski(PosebniMaskiLok)
                ProslediOpciiOdKomLinija()

                oForm = New mdiPrv
                oForm.SrediNaslov()
                ' Blocks until the main form closes. The Finally block then closes the connection
                ' and hangs up dial-up.
                oForm.ShowDialog()
            End If
        Catch ex As Exception
            MsgBox("Sub Main: " & ex.Message)
        Finally
            Try
                If MoreOdnaprednavKonekcija Then
                    cn.Close()
                End If
                If Zemi.SoDialUp = "D" Then
                    TekDialUp.Prekini()
                End If
            Catch
            End Try
        End Try
    End Sub

    Private Function PovrziSe(ByVal OdPrekin As Boolean) As Boolean
        ' An empty user name means integrated login. SetirajImeIntegriranKorisnik must fill
        ' ImeNaUserot, or no connection is tried.
        If ImeNaUserot.Trim = "" Then
            NajavaMetodIntegriran = True
            Korisnik.SetirajImeIntegriranKorisnik()
            If ImeNaUserot.Trim = "" Then
                Return False
            End If
        Else
            NajavaMetodIntegriran = False
        End If

        If Zemi.SoDialUp = "D" Then
            ' A reconnect always drops the dial-up link and dials again. Otherwise it dials only
            ' when neither its own link nor an external one is up.
            If OdPrekin OrElse (TekDialUp.ImaAktivnaKonekcija = False And TekDialUp.ImaEksternaKonekcija = False) Then
                If OdPrekin Then
                    TekDialUp.Prekini()
                    TekDialUp.ImaEksternaKonekcija = False
                End If
                Dim ApDialog As New frmBiraj(TekDialUp, Zemi.ImeNaDialUp)
                ' Success is read from TekDialUp after the dialog object has been created.
                Dim Rezultat As Boolean = TekDialUp.ImaAktivnaKonekcija
                ApDialog.Close()
                If Rezultat = False Then
                    Return False
                End If
            End If
        End If
        Try
            ' Each call replaces cn with a new object. Code holding the earlier reference keeps
            ' that instance.
            cn = New SqlClient.SqlConnection
            If NajavaMetodIntegriran Then
                cn.ConnectionString = "server=" & ImeNaSQLServerot & ";database=" & ImeNaBazata & ";Integrated Security=SSPI;"
            Else
                cn.ConnectionString = "server=" & ImeNaSQLServerot & ";database=" & ImeNaBazata & _
                      ";user ID=" & ImeNaUserot & ";password=" & Passwordot
            End If
            bKonekcijaString = cn.ConnectionString
            cn.Open()
            If NajavaMetodIntegriran = True Then
                ' An integrated login rejected by Korisnik.MozeNajavaMetodIntegriran is closed
                ' again and counts as a failure.
                If Korisnik.MozeNajavaMetodIntegriran = False Then
                    cn.Close()
                    Return False
                End If
            End If
        Catch ex As SqlException
            Dim es As SqlException = CType(ex, SqlException)
            MsgBox("Server:       " & es.Server & vbCr & _
                   "Greska Broj:  " & es.Number & vbCr & _
                   "Greska Tekst: " & es.Message)
            Return False
        End Try
        Return True

    End Function
    '===================================================================================
    Public Sub ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran()
    End Sub
    '===================================================================================
    Private Sub AnalizaArgumenti()
        Dim oArgs() As String = System.Environment.GetCommandLineArgs
        Dim Arg As String
        Dim ImaPateka As Boolean, ImaPatekaRas As Boolean
        For Each Arg In oArgs
            ' GetCommandLineArgs puts the program path at index 0, so UBound 0 means no switches.
            ' In that case the parent-folder PatekaRep is kept.
            If UBound(oArgs) = 0 And InStr(Arg, "=") = 0 Then
                ImaPateka = True
                ImaPatekaRas = True
            End If
            ' Arguments of two characters or fewer, such as a bare "S=", are skipped, so a switch
            ' cannot set an empty value.
            If Arg.Trim.Length > 2 Then

                ' Matching is case-sensitive. BR=, RK= and VK= do not clash with B=, R= and V=
                ' because their second character differs.
                If Arg.StartsWith("S=") Then
                    ImeNaSQLServerot = Arg.Substring(2)
                ElseIf Arg.StartsWith("B=") Then
                    ImeNaBazata = Arg.Substring(2)
                ElseIf Arg.StartsWith("U=") Then
                    ImeNaUserot = Arg.Substring(2)
                ElseIf Arg.StartsWith("L=") Then
                    Passwordot = Arg.Substring(2)
                ElseIf Arg.StartsWith("R=") Then
                    PatekaRep = Arg.Substring(2)
                    ImaPateka = True
                ElseIf Arg.StartsWith("A=") Then
                    PatekaExe = Arg.Substring(2)
                ElseIf Arg.StartsWith("K=") Then
                    PatekaKonfig = Arg.Substring(2)
                ElseIf Arg.StartsWith("I=") Then
                    PatekaIzv = Arg.Substring(2)


                ElseIf Arg.StartsWith("RK=") Then
                    PatekaRaskn = Arg.Substring(3)
                    ImaPatekaRas = True
                ElseIf Arg.StartsWith("NC=") Then
                    PrikNabCena = Arg.Substring(3)
                ElseIf Arg.StartsWith("T=") Then
                    SpecTitle = Arg.Substring(2)
                ElseIf Arg.StartsWith("MAG=") Then
                    SpecMeniMag = Arg.Substring(4)
                ElseIf Arg.StartsWith("ORG=") Then
                    SpecFixOrg = Arg.Substring(4)
                ElseIf Arg.StartsWith("DS=") Then
                    ImeNaDrugServer = Arg.Substring(3)
                ElseIf Arg.StartsWith("BR=") Then
                    KojBrandLok = Arg.Substring(3)

                ElseIf Arg.StartsWith("V=") Then
                    PatekaVirmani = Arg.Substring(2)

                ElseIf Arg.StartsWith("OZN=") Then
                    MeniOznPCIkona = Arg.Substring(4)
                ElseIf Arg.StartsWith("VK=") Then
                    PatekaVagaKonfig = Arg.Substring(3)
                ElseIf Arg.StartsWith("WHM=") Then
                    Koj_WHM_Magacin_Sum = Arg.Substring(4)
                End If
            End If
        Next
        ' When there are switches but none is R=, reports go to the startup folder rather than its
        ' parent.
        If Not ImaPateka Then
            PatekaRep = Application.StartupPath & "\"
        End If
    End Sub
    '================================================================================================================================================
    Public Function ImaKon() As Boolean
        Return ImaKon(True)
    End Function
    ''' <summary>
    ''' cn must already have been created by PovrziSe. With SoRekon True, a broken or closed
    ''' connection asks the user, and Yes redials through PovrziSe(True).
    ''' </summary>
    Public Function ImaKon(ByVal SoRekon As Boolean) As Boolean
        If SoRekon Then
            If cn.State = Data.ConnectionState.Broken Or cn.State = Data.ConnectionState.Closed Then
                Dim frmMnb As New MsgKraj
                Dim Naslov As String
                Dim Poraka As String
                Dim ResDialogMeni As ResN = ResNasi.ResMeniDaj()

                Poraka = ResDialogMeni.GetStrRob("RekonPor")
                Naslov = ResDialogMeni.GetStrRob("RekonNasl")

                Dim KodPorakaDA As String
                KodPorakaDA = ResDialogMeni.GetStrRob("KopceDA")

                Dim KodPorakaNE As String
                KodPorakaNE = ResDialogMeni.GetStrRob("KopceNE")

                With frmMnb
                    .Poraka = Poraka
                    .Naslov = Naslov
                    .DA = KodPorakaDA
                    .NE = KodPorakaNE
                End With
                Dim rez As DialogResult = frmMnb.ShowDialog()

                If rez = DialogResult.Yes Then
                    Return PovrziSe(True)
                End If

                Return False
            Else
                Return True
            End If
        End If

        ' Without SoRekon only the state is checked, and no dialog is shown.
        If cn.State = Data.ConnectionState.Broken Or cn.State = Data.ConnectionState.Closed Then
            Return False
        End If
        Return True
    End Function
    Private Sub TojBaraPromeniUser() Handles oForm.BaraPromenaUser
        LogOffOn()
    End Sub
    Public Sub LogOffOn()
        ' Read before the form and connection close. A non-empty value switches ImeNaBazata for
        ' this login and every later one.
        Dim ImeNovaBaza As String = TekParam.ZemiStr("Paralelna_Baza")
        oForm.Close()
        ' DoEvents lets the closing form process its pending messages before the connection is
        ' closed.
        Application.DoEvents()
        cn.Close()
        If ImeNovaBaza <> "" Then
            ImeNaBazata = ImeNovaBaza
        End If
        ZapocniSe()
    End Sub
    Private Sub ProslediOpciiOdKomLinija()
        ' An empty brand leaves TekParam.DefSifBrand as it is, while PosebniMaski is always
        ' copied.
        If KojBrandLok <> "" Then
            TekParam.DefSifBrand = KojBrandLok
        End If
        TekParam.PosebniMaski = PosebniMaskiLok
    End Sub
    Private Sub VidiFiksenBrend()
        Dim wFiksenbrend As String = Zemi.FiksenBrend
        If wFiksenbrend <> "" Then
            KojBrandLok = wFiksenbrend
        End If
    End Sub

End Module
