''' <summary>
''' Runs one device command per process run. PrevzemiXml adds fixed columns to two DataTables, and
''' DataGridIfc.NajdiGridParam fills those tables, a FiscParam and a KakoOtvoriFiok value, then
''' returns the FiscKomandi value that RabotiZadacata dispatches on. Each handler creates its own
''' FiscProj.Fisc, opens a COM port through OtvoriPort, issues its calls, and closes the port only
''' if OtvoriPort reported opening it. Several handlers wrap a call in a loop that asks the console
''' operator, through NorrelorPovtObid, whether to retry or stop. After the handler returns,
''' ZapisiXml writes the Boolean result and OrigKomanda to Rezultat.xml under PatekaKonfig.
''' </summary>
Public Module ModPoc
    ''' <summary>
    ''' Folder for Rezultat.xml. ZapisiXml concatenates the file name directly onto it, so the value
    ''' must end with a backslash. Because it is public, other code can change it before ZapisiXml
    ''' runs.
    ''' </summary>
    Public PatekaKonfig As String = "c:\afisc\"

''' <summary>
''' The value returned by PrevzemiXml selects one branch in RabotiZadacata. Every member has its own
''' branch, so the final Else is reached only by a numeric value outside these members.
''' </summary>
Enum FiscKomandi
    Nisto
    Smetka
    StornoSmetka
    DijEkran
    DijPrinter
    KontrIzv
    Nuliranje
    ZatvSka
    ZatvStornoSka
    Verzija
    VnesPari
    VremeProcitaj
    VremeZapisi
    SkratenPoDatum
    DetalenPoDatum
    SkratenPoZapis
    DetalenPoZapis
    NaslovRedica
    DnevenEkran
    OtvoriFioka
End Enum

''' <summary>
''' When PecatiSka finishes, Nikako skips the SerFiok step. Any other value is passed unchanged to
''' SerFiok.PratiSignal.
''' </summary>
Enum KakoOtvoriFiok
    Nikako
    DTR
    RTS
End Enum

Enum DaNe
    Da
    Ne
End Enum

''' <summary>
''' Filled ByRef by NajdiGridParam. Each handler reads only its own fields. A ComPort above zero
''' overrides TekParam.FiscComPort. Datum and Vreme go to VremeZapisi. Datum and Datum2, or Zapis
''' and Zapis2 converted to integers, go to the period reports. Prikazi and Zapis go to
''' PostaviNaslovRedica, MilliSec goes to OtvoriFiokaCisto, and OrigKomanda is echoed into
''' Rezultat.xml. Being a structure, it is copied when passed ByVal.
''' </summary>
Structure FiscParam
    Dim ComPort As Byte
    Dim OrigKomanda As String
    Dim Prikazi As String
    Dim IznosPari As Single
    Dim Datum As String
    Dim Vreme As String
    Dim Datum2 As String
    Dim Zapis As String
    Dim Zapis2 As String
    Dim MilliSec As String

End Structure

    Sub Main()
        RabotiZadacata()
    End Sub

    ''' <summary>
    ''' The two DataTables are read only by the Smetka and StornoSmetka branches. Every branch,
    ''' including Nisto, which counts as success, leaves a Boolean for ZapisiXml.
    ''' </summary>
    Private Sub RabotiZadacata()
        Dim Komanda As FiscKomandi
        Dim Param As FiscParam
        Dim KakoOtvoriFiok As KakoOtvoriFiok

        Dim wTable As New DataTable
        Dim wTablePlak As New DataTable

        ' Tables and Param start empty, and this call is their only source. PrevzemiXml must add
        ' the columns first so that the row readers further down find them by name.
        Komanda = PrevzemiXml(wTable, wTablePlak, Param, KakoOtvoriFiok)

        Dim Rezultat As Boolean

        If Komanda = FiscKomandi.Nisto Then
            NistoNePravi()
            Rezultat = True
        ElseIf Komanda = FiscKomandi.Smetka Then
            Rezultat = PecatiSka(Param, wTable, wTablePlak, False, KakoOtvoriFiok)
        ElseIf Komanda = FiscKomandi.StornoSmetka Then
            Rezultat = PecatiSka(Param, wTable, wTablePlak, True, KakoOtvoriFiok)
        ElseIf Komanda = FiscKomandi.KontrIzv Then
            Rezultat = KontrolenIzvestaj(Param)
        ElseIf Komanda = FiscKomandi.Nuliranje Then
            Rezultat = Nuliranje(Param)
        ElseIf Komanda = FiscKomandi.DijEkran Then
            Rezultat = DijagnostikaEkran(Param)
        ElseIf Komanda = FiscKomandi.DijPrinter Then
            Rezultat = DijagnostikaPrinter(Param)
        ElseIf Komanda = FiscKomandi.ZatvSka Then
            Rezultat = ZatvoriSmetka(Param, False)
        ElseIf Komanda = FiscKomandi.ZatvStornoSka Then
            Rezultat = ZatvoriSmetka(Param, True)
        ElseIf Komanda = FiscKomandi.Verzija Then
            Rezultat = frmAbout.Verzija(Param)
        ElseIf Komanda = FiscKomandi.VnesPari Then
            Rezultat = VnesVadenjePari(Param)
        ElseIf Komanda = FiscKomandi.VremeProcitaj Then
            Rezultat = VremeProcitaj(Param)
        ElseIf Komanda = FiscKomandi.VremeZapisi Then
            Rezultat = VremeZapisi(Param)
        ElseIf Komanda = FiscKomandi.SkratenPoDatum OrElse Komanda = FiscKomandi.DetalenPoDatum Then
            Rezultat = IzvestajPeriodPrinter(Param, Komanda)
        ElseIf Komanda = FiscKomandi.SkratenPoZapis OrElse Komanda = FiscKomandi.DetalenPoZapis Then
            Rezultat = IzvestajPeriodPrinter(Param, Komanda)
        ElseIf Komanda = FiscKomandi.NaslovRedica Then
            Rezultat = PostaviNaslovRedica(Param)
        ElseIf Komanda = FiscKomandi.DnevenEkran Then
            Rezultat = DnevenEkranIzvestaj(Param)
        ElseIf Komanda = FiscKomandi.OtvoriFioka Then
            Rezultat = OtvoriFiokaCisto(Param)
        Else
            Neimplementirana()
            Rezultat = False
        End If

        ' Reached after every branch, so a fresh Rezultat.xml is produced unless a handler throws
        ' first.
        ZapisiXml(Rezultat, Param)

    End Sub

    ''' <summary>
    ''' Builds the XML by hand instead of with an XML writer. FileMode.Create truncates any previous
    ''' file. For a successful command whose OrigKomanda is "X", the single element written is
    ''' &lt;Rez Rezultat="Uspeh" KojaKomanda="X" /&gt;. Exceptions are caught and only printed to
    ''' the console.
    ''' </summary>
    Private Sub ZapisiXml(ByVal wUspeh As Boolean, ByVal wFiscParam As FiscParam)
        Try

            Dim FilNaziv As String = PatekaKonfig + "Rezultat.xml"
            Dim fs As System.IO.FileStream = New IO.FileStream(FilNaziv, IO.FileMode.Create)
            Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs)

            Dim Znak As String = ControlChars.Quote
            Dim BafStr, SSt As String
            sw.WriteLine("<?xml version=" + Znak + "1.0" + Znak + " standalone=" + Znak + "yes" + Znak + " ?>")
            sw.WriteLine("<NewDataSet>")

            Dim Rezultat As String
            If wUspeh Then
                Rezultat = "Uspeh"
            Else
                Rezultat = "Neuspeh"
            End If

            BafStr = "<Rez" & " " & "Rezultat" & "=" & Znak & Rezultat & Znak & " "

            ' A missing OrigKomanda still yields the attribute, with an empty value.
            If wFiscParam.OrigKomanda Is Nothing Then
                SSt = ""
            Else
                SSt = wFiscParam.OrigKomanda
            End If

            BafStr = BafStr & "KojaKomanda" & "=" & Znak & SSt & Znak & " "
            BafStr = BafStr + "/>"

            sw.WriteLine(BafStr)
            sw.WriteLine("</NewDataSet>")

            sw.Flush()
            sw.Close()

        Catch exp As Exception
            System.Console.WriteLine(exp.Message)
        End Try

    End Sub


    ''' <summary>
    ''' The column names must match the ones PecatiArtSmetka and PecatiPlakSmetka read with Item.
    ''' Columns added by name alone are String-typed, which is why those readers convert values with
    ''' KonvDosBr. The tables are passed ByVal, but as reference types the added columns and rows
    ''' stay visible to the caller.
    ''' </summary>
    Private Function PrevzemiXml(ByVal wTable As DataTable, ByVal wTablePlak As DataTable, ByRef wFiscParam As FiscParam, ByRef wKakoOtvoriFiok As KakoOtvoriFiok) As FiscKomandi
        wTable.Columns.Add("ImeArt")
        wTable.Columns.Add("Kolic")
        wTable.Columns.Add("Cena")
        wTable.Columns.Add("DDV")
        wTable.Columns.Add("MK")

        wTablePlak.Columns.Add("IznosPlak")
        wTablePlak.Columns.Add("NacinPlak")
        wTablePlak.Columns.Add("Por1")
        wTablePlak.Columns.Add("Por2")
        Return DataGridIfc.NajdiGridParam(wTable, wTablePlak, "Smetka", wFiscParam, wKakoOtvoriFiok)
    End Function

    ''' <summary>
    ''' Runs four phases in order: opening, article rows, payment rows and closing. Each phase runs
    ''' only if the one before left uspeh True, so an operator stop at any point skips the rest. The
    ''' drawer signal is sent after the port is closed, whether or not the phases succeeded.
    ''' </summary>
    Private Function PecatiSka(ByVal wFiscParam As FiscParam, ByVal wTable As DataTable, ByVal wTablePlak As DataTable, ByVal wDaliStorno As Boolean, ByVal wKakoOtvoriFiok As KakoOtvoriFiok) As Boolean
        Dim FiscPrn As New FiscProj.Fisc
        Dim Str, BafBrojSka As String

        Dim uspeh As Boolean
        Dim RezultatOdFisk, Odgovor As String
        Dim BafPovrP As String

        Dim OtvorivPort As Boolean

        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        ' Opening loop. A failed call shows the translated status and asks whether to retry. A
        ' successful call still has its status checked for paper. If paper is missing, uspeh is
        ' forced back to False, so choosing P resends the opening call and choosing K stops.
        If uspeh Then
            uspeh = False
            While Not uspeh
                If wDaliStorno Then
                    uspeh = FiscPrn.PocniStornoSmetka(Str, Odgovor)
                Else
                    uspeh = FiscPrn.PocniSmetka(Str, Odgovor)
                End If

                If Not uspeh Then
                    PrikaziPovratenStatus(FiscPrn, Odgovor)
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else
                    If Not ProveriHartija(Odgovor, BafPovrP) Then
                        uspeh = False
                        KaziNemaHartija(BafPovrP)
                        If Not NorrelorPovtObid() Then
                            Exit While
                        End If

                    End If
                End If
            End While
        End If

        ' An empty article table returns True here, so the payment and closing phases still run.
        If uspeh Then uspeh = PecatiArtSmetka(wTable, FiscPrn)

        If uspeh Then uspeh = PecatiPlakSmetka(wTablePlak, FiscPrn)

        ' Closing loop. Unlike the opening loop, a failed close does not print the device status
        ' before prompting.
        If uspeh Then
            uspeh = False
            While Not uspeh
                If wDaliStorno Then
                    uspeh = FiscPrn.ZatvaranjeNaStornoSmetka(BafBrojSka, RezultatOdFisk)
                Else
                    uspeh = FiscPrn.ZatvaranjeNaSmetka(BafBrojSka, RezultatOdFisk)
                End If

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else
                    If Not ProveriHartija(RezultatOdFisk, BafPovrP) Then
                        uspeh = False
                        KaziNemaHartija(BafPovrP)
                        If Not NorrelorPovtObid() Then
                            Exit While
                        End If

                    End If

                End If
            End While
        End If

        ' Closing only when OtvoriPort opened the port avoids calling ZatvoriPort on a port that
        ' was never opened.
        If OtvorivPort Then FiscPrn.ZatvoriPort()

        ' SerFiok.PratiSignal is used only in this path. OtvoriFiokaCisto instead sends a command
        ' through the device.
        If wKakoOtvoriFiok <> KakoOtvoriFiok.Nikako Then
            Dim ObjSer As New WFiscP.SerFiok
            Call ObjSer.PratiSignal(wKakoOtvoriFiok)
        End If

        Return uspeh
    End Function

    ''' <summary>
    ''' Sends each row in table order and stops at the first row that ends in failure. An empty
    ''' table returns True. The quantity is sent as its absolute value, so -2 goes out as 2. An MK
    ''' value of exactly "D" selects PecatiRedMK. When paper is missing and the operator chooses P,
    ''' uspeh stays True, so the loop ends and the next row is sent without resending this one. This
    ''' differs from the opening loop in PecatiSka.
    ''' </summary>
    Private Function PecatiArtSmetka(ByVal wTable As DataTable, ByVal FiscPrn As FiscProj.Fisc) As Boolean
        Dim uspeh As Boolean
        uspeh = True

        Dim RedSif As DataRow
        Dim i As Integer

        Dim ImeArt, BafMk, RezultatOdFisk, Odgovor, BafPovrP As String
        Dim cena, Ddv, Kolic As Single

        For i = 1 To wTable.Rows.Count
            RedSif = wTable.Rows(i - 1)

            With RedSif
                ImeArt = .Item("ImeArt").ToString
                Kolic = WFiscP.KonvDosBr.ObjVoSingle(.Item("Kolic"))
                cena = WFiscP.KonvDosBr.ObjVoSingle(.Item("Cena"))
                Ddv = WFiscP.KonvDosBr.ObjVoSingle(.Item("DDV"))
                BafMk = WFiscP.KonvDosBr.ObjVoStr(.Item("MK"))


                uspeh = False
                While Not uspeh

                    If BafMk = "D" Then
                        uspeh = FiscPrn.PecatiRedMK(ImeArt, Math.Abs(Kolic), cena, Ddv, RezultatOdFisk, Odgovor)
                    Else
                        uspeh = FiscPrn.PecatiRed(ImeArt, Math.Abs(Kolic), cena, Ddv, RezultatOdFisk, Odgovor)
                    End If

                    If Not uspeh Then
                        If NorrelorPovtObid() Then
                            Continue While
                        Else
                            Exit While
                        End If
                    Else

                        If Not ProveriHartija(Odgovor, BafPovrP) Then
                            KaziNemaHartija(BafPovrP)
                            If Not NorrelorPovtObid() Then
                                uspeh = False
                                Exit While
                            End If

                        End If
                    End If
                End While
            End With

            ' A stopped row ends the table walk, and PecatiSka then skips payment and closing.
            If Not uspeh Then
                Exit For
            End If

        Next i

        Return uspeh
    End Function

    ''' <summary>
    ''' Sends one payment call per row. OdgFisk keeps the output of the last successful call, and
    ''' the step after the loop inspects it. An empty table leaves PlakTotal False and returns True
    ''' without any device call.
    ''' </summary>
    Private Function PecatiPlakSmetka(ByVal wTablePlak As DataTable, ByVal FiscPrn As FiscProj.Fisc) As Boolean
        Dim uspeh As Boolean
        uspeh = True

        Dim RedSif As DataRow
        Dim i As Integer

        Dim IznosPlak As Single
        Dim NacinPlak, RezultatOdFisk, BafPovrP As String
        Dim Por1, Por2 As String

        Dim OdgFisk As String

        Dim PlakTotal As Boolean
        PlakTotal = False

        For i = 1 To wTablePlak.Rows.Count
            RedSif = wTablePlak.Rows(i - 1)

            With RedSif
                IznosPlak = WFiscP.KonvDosBr.ObjVoSingle(.Item("IznosPlak"))
                NacinPlak = .Item("NacinPlak").ToString
                Por1 = .Item("Por1").ToString
                Por2 = .Item("Por2").ToString

                uspeh = False
                While Not uspeh

                    uspeh = FiscPrn.PlakanjeNaSmetkaSoNacin(Por1, Por2, NacinPlak, IznosPlak, OdgFisk, RezultatOdFisk)

                    If Not uspeh Then
                        If NorrelorPovtObid() Then
                            Continue While
                        Else
                            Exit While
                        End If
                    Else
                        If Not ProveriHartija(RezultatOdFisk, BafPovrP) Then
                            KaziNemaHartija(BafPovrP)
                            If Not NorrelorPovtObid() Then
                                uspeh = False
                                Exit While
                            End If
                        End If

                        ' This is reached only after the paper check passes or the operator chooses
                        ' to continue, so a row that ends with stop does not set PlakTotal.
                        PlakTotal = True
                    End If
                End While
            End With

            If Not uspeh Then
                Exit For
            End If

        Next i

        ' Extra settlement step. It runs only if OdgFisk starts with "D" and the text from its
        ' third character converts to a positive number. For instance, if that text converts to 5,
        ' one more PlakanjeNaSmetka call is made, with OdgFisk passed as its third argument. It
        ' uses the same retry and paper handling as the rows.
        If uspeh Then
            If PlakTotal Then
                If OdgFisk.Substring(0, 1) = "D" Then
                    Dim Iznos As Double = Konv.TxtVoDouble(OdgFisk.Substring(2))
                    If Iznos > 0 Then
                        uspeh = False
                        While Not uspeh

                            uspeh = FiscPrn.PlakanjeNaSmetka("", "", OdgFisk, RezultatOdFisk)

                            If Not uspeh Then
                                If NorrelorPovtObid() Then
                                    Continue While
                                Else
                                    Exit While
                                End If
                            Else
                                If Not ProveriHartija(RezultatOdFisk, BafPovrP) Then
                                    KaziNemaHartija(BafPovrP)
                                    If Not NorrelorPovtObid() Then
                                        uspeh = False
                                        Exit While
                                    End If
                                End If

                            End If
                        End While
                    End If
                End If
            End If
        End If

        Return uspeh

    End Function

    ''' <summary>
    ''' Blocks on the console until a line starts with P, p, K or k. Other first characters
    ''' redisplay the prompt, while empty lines are ignored without a new prompt. Only the first
    ''' character counts, so "Povtori" returns True and "kraj" returns False. Every retry loop in
    ''' this module depends on this answer to end.
    ''' </summary>
    Private Function NorrelorPovtObid() As Boolean
        Dim Odgovor, oneChar As String
        PrikPromptPovt()

        While True
            Odgovor = Console.ReadLine()
            If Odgovor <> "" Then
                oneChar = Odgovor.Substring(0, 1)
                If oneChar = "P" OrElse oneChar = "p" OrElse oneChar = "K" OrElse oneChar = "k" Then
                    Exit While
                Else
                    PrikPromptPovt()
                End If
            End If
        End While

        If oneChar = "P" OrElse oneChar = "p" Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub PrikPromptPovt()
        Console.WriteLine()
        Console.Write("P=povtoren obid, K=Kraj  + (Enter)  ")
    End Sub

    Private Sub PrikNorrelorNacin()
        Console.WriteLine()
        Console.Write("C=cek, N-kredit, D=debit, P=gotovina  + (Enter)  ")
    End Sub

    ''' <summary>
    ''' Same input pattern as NorrelorPovtObid, but with four accepted letters. The letter is
    ''' returned in upper case, so "c" yields "C". Any accepted letter other than P, N or C falls to
    ''' "D". Only ZatvoriSmetka uses it, and passes the letter as the payment method.
    ''' </summary>
    Private Function NorrelorNacin() As String
        Dim Odgovor, oneChar As String
        PrikNorrelorNacin()

        While True
            Odgovor = Console.ReadLine()
            If Odgovor <> "" Then
                oneChar = Odgovor.Substring(0, 1)
                If oneChar = "P" OrElse oneChar = "p" OrElse oneChar = "N" OrElse oneChar = "n" OrElse oneChar = "C" OrElse oneChar = "c" OrElse oneChar = "D" OrElse oneChar = "d" Then
                    Exit While
                Else
                    PrikNorrelorNacin()
                End If
            End If
        End While

        If oneChar = "P" OrElse oneChar = "p" Then
            Return "P"
        ElseIf oneChar = "N" OrElse oneChar = "n" Then
            Return "N"
        ElseIf oneChar = "C" OrElse oneChar = "c" Then
            Return "C"
        Else
            Return "D"
        End If

    End Function


    ''' <summary>
    ''' Pauses until Enter is pressed so console output stays readable before the process continues.
    ''' Whatever was typed is discarded.
    ''' </summary>
    Private Sub StisniNesto()
        Console.WriteLine()
        Console.Write("Pritisni (Enter)  ")
        Console.ReadLine()
    End Sub

    Private Sub NistoNePravi()
        Console.WriteLine("Komandata ne e prepoznaena")
        StisniNesto()
    End Sub


    Private Sub Neimplementirana()
        Console.WriteLine("Komandata seuste ne e implementirana")
        StisniNesto()
    End Sub

    ''' <summary>
    ''' The port from FiscParam wins whenever it is above zero, so 3 there overrides the TekParam
    ''' value, and 0 keeps it. The While runs at most once: success sets both flags and ends the
    ''' loop, and failure shows a message box and exits. On failure both outputs are False, so
    ''' callers skip their device calls and do not call ZatvoriPort.
    ''' </summary>
    Private Sub OtvoriPort(ByVal wFiscParam As FiscParam, ByVal FiscPrn As FiscProj.Fisc, ByRef wOtvorivPort As Boolean, ByRef wUspeh As Boolean)

        Dim WComPort As Byte

        WComPort = TekParam.FiscComPort
        If wFiscParam.ComPort > 0 Then WComPort = wFiscParam.ComPort

        wUspeh = False
        wOtvorivPort = False

        While Not wUspeh

            Dim Odgovor As Long
            Odgovor = FiscPrn.InicirajPort(WComPort)

            If Odgovor <= 0 Then
                MsgBox("Ne uspeav da otvoram PORTA COM" + WComPort.ToString, MsgBoxStyle.OKOnly)
                Exit While
            Else
                wUspeh = True
                wOtvorivPort = True
            End If
        End While

    End Sub

    ''' <summary>
    ''' Sends PecatiBezNuliranje until it succeeds or the operator stops. It returns False if the
    ''' port failed to open or the operator stopped.
    ''' </summary>
    Private Function KontrolenIzvestaj(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then
            uspeh = False
            While Not uspeh

                Dim RezultatOdFisk, Odgovor As String

                uspeh = FiscPrn.PecatiBezNuliranje(Odgovor, RezultatOdFisk)

                ' A failed report prompts for retry or stop.
                If uspeh Then
                    Komandata_e_Ispratena()
                ElseIf Not NorrelorPovtObid() Then
                    Exit While
                End If
            End While
        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function

    ''' <summary>
    ''' Same structure as KontrolenIzvestaj, but the call is PecatiSoNuliranje.
    ''' </summary>
    Private Function Nuliranje(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then
            uspeh = False
            While Not uspeh

                Dim RezultatOdFisk, Odgovor As String

                ' As with the control report, a failed zeroing call prompts for retry or stop.
                uspeh = FiscPrn.PecatiSoNuliranje(Odgovor, RezultatOdFisk)
                If uspeh Then
                    Komandata_e_Ispratena()
                ElseIf Not NorrelorPovtObid() Then
                    Exit While
                End If
            End While
        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh

    End Function

    ''' <summary>
    ''' Prints whatever DijagnostikaEkran returns, without checking it. It waits for Enter even when
    ''' the port failed, and returns True in every case, so Rezultat.xml always reports success for
    ''' this command.
    ''' </summary>
    Private Function DijagnostikaEkran(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            Console.WriteLine(FiscPrn.DijagnostikaEkran(Odgovor, RezultatOdFisk))

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        StisniNesto()

        Return True

    End Function

    ''' <summary>
    ''' The return value of DijagnostikaPrinter is ignored, so the sent message appears whenever the
    ''' port opened. Like DijagnostikaEkran, it always returns True.
    ''' </summary>
    Private Function DijagnostikaPrinter(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String
            FiscPrn.DijagnostikaPrinter(Odgovor, RezultatOdFisk)
            Komandata_e_Ispratena()

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        StisniNesto()

        Return True

    End Function
    Private Sub Komandata_e_Ispratena()
        Console.WriteLine("Komandata e ispratena kon printerot.")
    End Sub
    ''' <summary>
    ''' Text that already starts with "GRES" is printed as it is. Any other status goes through
    ''' DijagnostikaPrevedi first. A Nothing status would throw at StartsWith.
    ''' </summary>
    Private Sub PrikaziPovratenStatus(ByVal FiscPrn As FiscProj.Fisc, ByVal wPovratenStatus As String)
        Dim StSt As String

        If wPovratenStatus.StartsWith("GRES") Then
            StSt = wPovratenStatus
        Else
            StSt = FiscPrn.DijagnostikaPrevedi(wPovratenStatus)
        End If

        Console.WriteLine(StSt)

    End Sub

    ''' <summary>
    ''' Runs three stages in order: a status query sent as "LT", a payment with a method the
    ''' operator picks, and a close. A failed call in any stage prints a message and forces uspeh to
    ''' True, so each loop runs once and the method returns True whenever the port opened. The
    ''' payment and close are sent even when no open receipt was detected.
    ''' </summary>
    Private Function ZatvoriSmetka(ByVal wFiscParam As FiscParam, ByVal wDaliStorno As Boolean) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        Dim OdnosIznos As Decimal
        OdnosIznos = 0

        Dim BafNacin As String
        BafNacin = "D"

        Dim OtvorenaSmetka, StornoOtvorena As Boolean
        Dim IznPlat, IznosSank As Decimal
        Dim Odgovor, ReultatOdKom, ImeKom As String
        Dim BrojStav As Integer


        If uspeh Then
            uspeh = False
            While Not uspeh
                ' If this query fails, the parsing is skipped and OdnosIznos stays 0. The payment
                ' step then turns 0 into 100000.
                uspeh = FiscPrn.PratiKomandaSoRezultatFlex("LT", ReultatOdKom, Odgovor)

                If Not uspeh Then
                    uspeh = True
                    Console.WriteLine("Ne uspea komanda 76, sepak prodolzuvam ponatamu")
                    Exit While
                End If

                ImeKom = ReultatOdKom.Substring(0, 1)

                ' Fixed-position parsing that needs at least 28 characters in the result. BrojStav
                ' comes from characters 2 to 5, and two ten-character fields at positions 7 and 18
                ' are divided by 100. For example, "0000012345" in the first field gives IznosSank
                ' 123.45.
                BrojStav = WFiscP.Konv.TxtVoInt(ReultatOdKom.Substring(2, 4))
                IznosSank = WFiscP.Konv.ObjVoDec(ReultatOdKom.Substring(7, 10)) / 100
                IznPlat = WFiscP.Konv.ObjVoDec(ReultatOdKom.Substring(18, 10)) / 100


                ' Reads the open flags from Odgovor, not from ReultatOdKom, using the bit layout
                ' described in ProveriOtvorenaSmetka.
                Call ProveriOtvorenaSmetka(Odgovor, OtvorenaSmetka, StornoOtvorena)

                Dim PratiStDa As Boolean
                PratiStDa = True

                If StornoOtvorena AndAlso OtvorenaSmetka Then
                    Console.WriteLine("Ima otvorena storno smetka")
                ElseIf OtvorenaSmetka Then
                    Console.WriteLine("Ima otvorena pozitivna smetka")
                Else
                    Console.WriteLine("Nema otvorena smetka")
                    PratiStDa = False
                End If

                If PratiStDa Then
                    Console.WriteLine("Stavki: " + BrojStav.ToString)
                    Console.WriteLine("Iznos: " + IznosSank.ToString)
                    Console.WriteLine("Plateno: " + IznPlat.ToString)

                    ' The remaining amount is clamped at zero. With IznosSank 123.45 and IznPlat
                    ' 100.00 it is 23.45. With IznPlat 130.00 it becomes 0, which the payment step
                    ' replaces with 100000.
                    OdnosIznos = IznosSank - IznPlat

                    If OdnosIznos < 0 Then
                        OdnosIznos = 0
                    End If

                End If

                Call StisniNesto()

            End While
        End If

        Dim RezultatPlak, BafIznos, RezultatZatv, OdgovorZatv As String

        If uspeh Then
            uspeh = False
            While Not uspeh
                If OdnosIznos = 0 Then OdnosIznos = 100000


                BafNacin = NorrelorNacin()
                Console.WriteLine("Ke pratam zatvaranje " & BafNacin & " so iznos " & OdnosIznos.ToString)

                ' The Decimal amount is narrowed to Single for this call, so 23.45 is sent as the
                ' nearest Single value.
                uspeh = FiscPrn.PlakanjeNaSmetkaSoNacin("", "", BafNacin, CType(OdnosIznos, Single), BafIznos, RezultatPlak)

                If Not uspeh Then
                    uspeh = True
                    Console.WriteLine("Ne uspea komanda 53, sepak prodolzuvam ponatamu")
                End If
            End While
        End If
        If uspeh Then
            uspeh = False
            While Not uspeh
                If wDaliStorno Then
                    uspeh = FiscPrn.ZatvaranjeNaStornoSmetka(OdgovorZatv, RezultatZatv)
                Else
                    uspeh = FiscPrn.ZatvaranjeNaSmetka(OdgovorZatv, RezultatZatv)
                End If

                If Not uspeh Then
                    uspeh = True
                    Console.WriteLine("Ne uspea komanda za zatvaranje na smetka, sepak prodolzuvam ponatamu")
                End If
            End While
        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function

    Private Sub KaziNemaHartija(ByVal wKajNemaHartija As String)
        Console.WriteLine("Nema hartija (" & wKajNemaHartija & ")")
    End Sub

    ''' <summary>
    ''' Builds the mask as 2 raised to KojBit through Math.Pow, a Double that is implicitly
    ''' converted to Integer, and tests it against Ispitaj. For example, IsBit(13, 2) gives 13 And 4
    ''' = 4, so the result is True. KojBit must stay between 0 and 30, because 2^31 does not fit in
    ''' an Integer.
    ''' </summary>
    Private Function IsBit(ByVal Ispitaj As Integer, ByVal KojBit As Integer) As Boolean
        Dim BrojZa_Bit As Integer

        BrojZa_Bit = Math.Pow(2, KojBit)

        If (Ispitaj And BrojZa_Bit) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Looks at the character at index 2 of the status, so the status needs at least three
    ''' characters. Bit 0 means printing cannot continue, and bit 2 chooses which label is reported.
    ''' A character code of 5 returns False with "kontrolna lenta", and 1 returns False with "lenta
    ''' za smetki". When the result is True, wKajNemaHartija is left unchanged.
    ''' </summary>
    Private Function ProveriHartija(ByVal wPovratenStatus As String, ByRef wKajNemaHartija As String) As Boolean
        Dim Brojka As Integer

        Brojka = Asc(wPovratenStatus.Substring(2, 1))

        Dim PoPrint As Boolean
        PoPrint = True

        If IsBit(Brojka, 0) Then
            PoPrint = False
            If IsBit(Brojka, 2) Then
                wKajNemaHartija = "kontrolna lenta"
            Else
                wKajNemaHartija = "lenta za smetki"
            End If
        End If

        Return PoPrint

    End Function

    ''' <summary>
    ''' Bit 3 of the character at index 2 marks an open receipt. Only then is bit 3 of the character
    ''' at index 1 read as the storno mark, so the storno flag is never True alone. For example,
    ''' codes 8 at both positions set both flags, while code 8 at index 1 alone sets neither.
    ''' </summary>
    Private Sub ProveriOtvorenaSmetka(ByVal wPovratenStatus As String, ByRef wImaOtvorenaNekakva As Boolean, ByRef wImaStornoOtvorena As Boolean)
        Dim Brojka As Integer

        Brojka = Asc(wPovratenStatus.Substring(2, 1))

        wImaOtvorenaNekakva = False
        wImaStornoOtvorena = False

        If IsBit(Brojka, 3) Then
            wImaOtvorenaNekakva = True
            Brojka = Asc(wPovratenStatus.Substring(1, 1))
            If IsBit(Brojka, 3) Then
                wImaStornoOtvorena = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sends IznosPari until the call succeeds or the operator stops. Unlike the receipt calls, the
    ''' paper status is not checked.
    ''' </summary>
    Private Function VnesVadenjePari(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            uspeh = False
            While Not uspeh

                uspeh = FiscPrn.VnesPari(wFiscParam.IznosPari, RezultatOdFisk, Odgovor)

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else

                End If
            End While

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function

    ''' <summary>
    ''' The result reflects only whether the port opened. The text read from the device is printed,
    ''' but not checked.
    ''' </summary>
    Private Function VremeProcitaj(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        Dim ProcitanoVreme As String = ""

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            ProcitanoVreme = FiscPrn.Procitaj_DatumCas(RezultatOdFisk, Odgovor)
            Console.WriteLine("Procitano vreme od printerot: " + ProcitanoVreme)
        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        StisniNesto()

        Return uspeh
    End Function

    ''' <summary>
    ''' Datum and Vreme are passed exactly as NajdiGridParam supplied them, with no validation here.
    ''' </summary>
    Private Function VremeZapisi(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            uspeh = False
            While Not uspeh

                uspeh = FiscPrn.Namesti_DatumCas(wFiscParam.Datum, wFiscParam.Vreme, RezultatOdFisk, Odgovor)

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else

                End If
            End While

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function
    ''' <summary>
    ''' Datum and Datum2 bound the date variants. Zapis and Zapis2 are converted with Konv.TxtVoInt
    ''' for the record variants.
    ''' </summary>
    Private Function IzvestajPeriodPrinter(ByVal wFiscParam As FiscParam, ByVal FiscKomanda As FiscKomandi) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            uspeh = False
            While Not uspeh
                If FiscKomanda = FiscKomandi.SkratenPoDatum Then
                    uspeh = FiscPrn.FinIzvPrnSkraten(wFiscParam.Datum, wFiscParam.Datum2, RezultatOdFisk, Odgovor)
                ElseIf FiscKomanda = FiscKomandi.DetalenPoDatum Then
                    uspeh = FiscPrn.FinIzvPrnDetalen(wFiscParam.Datum, wFiscParam.Datum2, RezultatOdFisk, Odgovor)
                ElseIf FiscKomanda = FiscKomandi.SkratenPoZapis Then
                    uspeh = FiscPrn.FinIzvPrnSkrSm(WFiscP.Konv.TxtVoInt(wFiscParam.Zapis), WFiscP.Konv.TxtVoInt(wFiscParam.Zapis2), RezultatOdFisk, Odgovor)
                ElseIf FiscKomanda = FiscKomandi.DetalenPoZapis Then
                    uspeh = FiscPrn.FinIzvPrnDetSm(WFiscP.Konv.TxtVoInt(wFiscParam.Zapis), WFiscP.Konv.TxtVoInt(wFiscParam.Zapis2), RezultatOdFisk, Odgovor)
                Else
                    Exit While
                End If

                ' A failed report call reaches the retry prompt below. An unhandled command
                ' leaves uspeh False.

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else

                End If
            End While

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh

    End Function

    ''' <summary>
    ''' Convert.ToInt16 returns 0 for a Nothing Zapis, but throws on non-numeric text or values
    ''' outside -32768 to 32767. Because that exception is not caught here or in RabotiZadacata,
    ''' ZapisiXml is never reached in those cases.
    ''' </summary>
    Private Function PostaviNaslovRedica(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            uspeh = False
            While Not uspeh

                uspeh = FiscPrn.PostNaslovSka(wFiscParam.Prikazi, System.Convert.ToInt16(wFiscParam.Zapis), RezultatOdFisk, Odgovor)

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else

                End If
            End While

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function

    ''' <summary>
    ''' uspeh is set to True before the call and the call's own result is ignored, so the loop body
    ''' runs exactly once and the retry branch is never taken. The amounts are divided by 100 for
    ''' display, so 12345 prints as 123.45.
    ''' </summary>
    Private Function DnevenEkranIzvestaj(ByVal wFiscParam As FiscParam) As Boolean
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String
            Dim VkupenIznos, IznosA, IznosB As Single

            uspeh = False
            While Not uspeh

                uspeh = True

                Call FiscPrn.DnevenEkran(VkupenIznos, IznosA, IznosB, RezultatOdFisk, Odgovor)
                Console.WriteLine("DNEVEN IZVESTAJ: ")
                Console.WriteLine("VKUPEN PROMET:  " & (VkupenIznos / 100).ToString)
                Console.WriteLine("Promet A:  " & (IznosA / 100).ToString)
                Console.WriteLine("Promet B:  " & (IznosB / 100).ToString)

                Call StisniNesto()

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else

                End If
            End While

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function


    ''' <summary>
    ''' Sends "j" followed by MilliSec as a raw command, so a MilliSec of "50" sends "j50", and a
    ''' missing MilliSec sends only "j". uspeh is forced True before the call and the call's result
    ''' is ignored, so the method returns True whenever the port opened.
    ''' </summary>
    Private Function OtvoriFiokaCisto(ByVal wFiscParam As FiscParam) As Boolean
        Console.WriteLine("Otvaram Fioka so impuls od " + wFiscParam.MilliSec + " ms")
        Dim FiscPrn As New FiscProj.Fisc

        Dim uspeh, OtvorivPort As Boolean
        OtvoriPort(wFiscParam, FiscPrn, OtvorivPort, uspeh)

        If uspeh Then

            Dim RezultatOdFisk, Odgovor As String

            uspeh = False
            While Not uspeh

                uspeh = True

                Call FiscPrn.PratiKomandaSoRezultatFlex("j" + wFiscParam.MilliSec, RezultatOdFisk, Odgovor)

                If Not uspeh Then
                    If NorrelorPovtObid() Then
                        Continue While
                    Else
                        Exit While
                    End If
                Else

                End If
            End While

        End If

        If OtvorivPort Then FiscPrn.ZatvoriPort()

        Return uspeh
    End Function

End Module
