''' <summary>
''' Runs a serial-port record transfer in a small dialog: it either receives records (operation
''' "ZEMI") or sends rows read from an XML file, and it starts on its own from a one-shot timer once
''' the form is shown. Sending walks the table rows, appends a two-character sum checksum and a
''' carriage return to each, and resends until the peer answers with text starting "ACK". Receiving
''' collects characters into CR-terminated frames, checks the "qyqy" marker and checksum, answers
''' ACK or NAK, and stops on an end marker built from Chr(200). The waiting loops poll PobaranKraj,
''' which Button2 sets to cancel, and PocnaPrenos tells Button2 whether it may close the form at
''' once. Received records are exposed through SiteZapisi only when the transfer ended with the end
''' marker.
''' </summary>
Public Class ScanRut

    Public Sub New(ByVal KojaOperacija As String, ByVal wKojPort As Int32)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        bKojaOperacija = KojaOperacija
        ' A zero or negative port number falls back to port 1, so the title and Open always use a
        ' positive port.
        If wKojPort > 0 Then
            m_ModemPort = wKojPort
        Else
            m_ModemPort = 1
        End If

        DrugoLoad()

    End Sub

    Private WithEvents bTimer As System.Windows.Forms.Timer

    Private Sub DrugoLoad()

        ' Any operation string other than exactly "ZEMI" is treated as sending, here and in every
        ' dispatch below.
        If bKojaOperacija = "ZEMI" Then
            Button1.Text = "Primi"
        Else
            Button1.Text = "Isprati"
        End If

        Me.Text = "SCANPAL/IFC *** COM" & m_ModemPort.ToString
        TextBox1.TabStop = False : TextBox2.TabStop = False
        TextBox1.Enabled = False : TextBox2.Enabled = False

        ' One-shot timer: the tick disables it and starts Primi or Prati once the form is processing
        ' messages, so the transfer begins without Button1, which stays disabled.
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

        Button1.Enabled = False
        Button2.Focus()

    End Sub

#Region " Prenosi "
    ''' <summary>
    ''' Runs the same dispatch as the timer tick and clears the record display before and after;
    ''' Button1 is disabled while the transfer runs.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        Button1.Enabled = False
        TextBox2.Text = ""
        Application.DoEvents()
        If bKojaOperacija = "ZEMI" Then
            Primi()
        Else
            Prati()
        End If

        TextBox2.Text = ""

        Button1.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the port at 19200 baud, 8 data bits, no parity and 1 stop bit, then sends every row.
    ''' The flag makes the Finally block close the port only if the normal path did not get to close
    ''' it. The form closes on both success and error.
    ''' </summary>
    Private Sub Prati()


        TextBox1.Text = ""
        Dim bOtvorena_Porta As Boolean = False
        Try
            m_CommPort.WorkingMode = Rs232.Mode.NonOverlapped
            m_CommPort.Open( _
                        m_ModemPort, _
                        19200, _
                        8, _
                        Rs232.DataParity.Parity_None, _
                        Rs232.DataStopBit.StopBit_1, _
                        4096 _
                        )
            bOtvorena_Porta = True
            ' Waits 200 ms after opening before the first write.
            System.Threading.Thread.Sleep(200)
            ProcitajXml()
            Application.DoEvents()
            m_CommPort.Close()
            bOtvorena_Porta = False
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try
                If bOtvorena_Porta Then
                    Application.DoEvents()
                    m_CommPort.Close()
                End If
            Catch
            End Try
        End Try
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the first table of the XML file and sends its "Podatok" column row by row, moving the
    ''' progress bar once per acknowledged row. A failed row jumps past the rest of the loop so that
    ''' PocnaPrenos is still cleared. An exception, such as a missing file or column, is shown in a
    ''' message box.
    ''' </summary>
    Private Function ProcitajXml() As Boolean
        Dim cKoj As String = "c:\scanpal\KonScan.xml"

        Dim MyDataSet As New DataSet()
        Dim bVratil As Boolean = False
        PocnaPrenos = True

        Try
            TextBox1.Text = "Citam podatoci"
            Application.DoEvents()
            MyDataSet.ReadXml(cKoj)
            Dim MyDataTable As DataTable
            MyDataTable = MyDataSet.Tables(0)

            Dim i, MKUPNO As Integer
            MKUPNO = MyDataTable.Rows.Count
            TextBox1.Text = "Prenesuvam zapisi: " + MKUPNO.ToString

            With stsPrenos
                .Maximum = MKUPNO : .Value = 0
            End With

            Dim cZapisZa As String
            For i = 0 To (MKUPNO - 1)
                ' Each "$" in the stored text is sent as "&". Only the displayed copy is trimmed;
                ' the sent text keeps its spaces.
                cZapisZa = Konv.ObjVoStr(MyDataTable.Rows(i).Item("Podatok")).Replace("$", "&")
                TextBox2.Text = cZapisZa.Trim
                If Not ProbajEdenZapisPoProtokol(cZapisZa) Then
                    GoTo HAVARIJA
                End If
                With stsPrenos
                    .Value += 1
                End With
                Application.DoEvents()
            Next

        Catch exP As Exception
            MsgBox(exP.Message)
        End Try

HAVARIJA:
        PocnaPrenos = False

        Return bVratil
    End Function
    ''' <summary>
    ''' Sends one record until it is acknowledged. Each attempt writes record, checksum and CR,
    ''' reads whatever has arrived, and if nothing came, waits another 500 ms and reads again.
    ''' Label4 gets a "$" prefix while a reply is missing. Any reply not starting with "ACK" counts
    ''' as a retry in Label3. There is no retry limit, so the only way out without an ACK is the
    ''' cancel flag, which returns False.
    ''' </summary>
    Private Function ProbajEdenZapisPoProtokol(ByVal wZapis As String) As Boolean
        Dim cPrIma As String
        Dim cMojCheck As String = MojCheck(wZapis)
        Dim aK As Int32 = 0
        Dim bPromenliva As Boolean : bPromenliva = False
        Me.Label1.Text = ""
        While True
            m_CommPort.Write(wZapis + cMojCheck + vbCr)
            System.Threading.Thread.Sleep(2) : Application.DoEvents()
            If PobaranKraj Then Exit While
            cPrIma = ReadDodekaIma()
            If cPrIma = "" Then     'ne gi dodejt site karakteri
                If Not Me.Label4.Text.StartsWith("$") Then
                    Me.Label4.Text = "$" & Me.Label4.Text
                End If
                System.Threading.Thread.Sleep(500) : Application.DoEvents()
                If PobaranKraj Then Exit While
                cPrIma = ReadDodekaIma()
                If cPrIma <> "" Then Me.Label4.Text = cPrIma
            Else
                Me.Label4.Text = cPrIma
            End If
            If cPrIma.StartsWith("ACK") Then Return True

            Me.Label1.Text = "Povtoruvam"
            Me.Label3.Text = (Konv.TxtVoInt(Me.Label3.Text) + 1).ToString
            ' Every tenth retry swaps Label2 between "-----" and "/////" as a visible activity
            ' sign.
            aK += 1 : If aK Mod 10 = 0 Then
                If bPromenliva Then Me.Label2.Text = "-----" Else Me.Label2.Text = "/////"
                bPromenliva = Not bPromenliva
            End If
            Application.DoEvents()
        End While
        Me.Label1.Text = ""
        Return False
    End Function
    ''' <summary>
    ''' Drains the input one byte at a time until Read(1) returns -1 and builds the reply from each
    ''' byte. An exception ends reading and keeps the characters gathered so far.
    ''' </summary>
    Private Function ReadDodekaIma() As String
        Dim cZapis As String = ""
        Try : While m_CommPort.Read(1) <> -1
                cZapis = cZapis + Chr(m_CommPort.InputStream(0))
            End While
        Catch ex As Exception
        End Try
        Return cZapis
    End Function
    ''' <summary>
    ''' Returns a single received character, or an empty string when none is available or the read
    ''' throws; the receive loops treat empty as "nothing yet".
    ''' </summary>
    Private Function ReadEdenChar() As String
        Dim cZapis As String = ""
        Try
            If m_CommPort.Read(1) <> -1 Then
                cZapis = Chr(m_CommPort.InputStream(0))
            End If
        Catch exc As Exception
        End Try
        Return cZapis
    End Function
    ''' <summary>
    ''' Sums the character codes and splits the sum into a high and a low part base 256. For
    ''' example, "AB" gives 65+66=131, so the parts are 0 and 131. A part equal to 13 becomes 14, so
    ''' the checksum can never contain the CR that ends a frame. For a sum of 3341 = 13*256+13, both
    ''' parts become 14.
    ''' </summary>
    Private Function MojCheck(ByVal wZapis As String) As String
        Dim i, vPomos, vKon256, vOst256 As Int32
        Dim vDolz As Int32 = wZapis.Length
        vPomos = 0
        For i = 0 To vDolz - 1
            vPomos = vPomos + Asc(wZapis.Substring(i, 1))
        Next
        vKon256 = vPomos \ 256
        vOst256 = vPomos - vKon256 * 256
        If vKon256 = 13 Then vKon256 = 14
        If vOst256 = 13 Then vOst256 = 14
        Return Chr(vKon256) & Chr(vOst256)
    End Function
#End Region
#Region " Primi "
    ''' <summary>
    ''' Requests cancellation. If no transfer loop is running, the form closes at once; otherwise
    ''' the running loop notices the flag and Primi or Prati closes the form afterwards.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        PobaranKraj = True
        If Not PocnaPrenos Then Me.Close()
    End Sub
    Private m_CommPort As New Rs232
    Private m_ModemPort As Int32 = 0
    ''' <summary>
    ''' Cancel flag. Nothing in this class resets it, so once it is set every later loop exits at
    ''' its next check.
    ''' </summary>
    Private PobaranKraj As Boolean = False
    ''' <summary>
    ''' True only while ProcitajXml or ZapisiXml is in its transfer loop.
    ''' </summary>
    Private PocnaPrenos As Boolean = False
    ''' <summary>
    ''' Same port handling as Prati. The port stays open 2.5 s after the last received record before
    ''' it is closed.
    ''' </summary>
    Private Sub Primi()

        TextBox1.Text = ""
        Dim bOtvorena_Porta As Boolean = False
        Try
            m_CommPort.WorkingMode = Rs232.Mode.NonOverlapped
            m_CommPort.Open( _
                        m_ModemPort, _
                        19200, _
                        8, _
                        Rs232.DataParity.Parity_None, _
                        Rs232.DataStopBit.StopBit_1, _
                        4096 _
                        )
            bOtvorena_Porta = True
            System.Threading.Thread.Sleep(200)
            ZapisiXml()
            System.Threading.Thread.Sleep(2500)
            Application.DoEvents()
            m_CommPort.Close()
            bOtvorena_Porta = False
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try
                If bOtvorena_Porta Then
                    Application.DoEvents()
                    m_CommPort.Close()
                End If
            Catch
            End Try
        End Try
        Me.Close()
    End Sub
    ''' <summary>
    ''' Collects received records into an array until ZemiEdenZapisPoProtokol returns False. The
    ''' first record is a header holding the expected count, which sizes the progress bar. Later
    ''' records only advance the bar when that count was positive.
    ''' </summary>
    Private Function ZapisiXml() As Boolean
        Dim IsVneseno As String
        Dim bacZapisi As String() = New String() {}
        Dim MKAPRAC_REDOVI As Int32 = -1
        Dim bziKoliku As Integer = 0
        Dim StatusZapis As String = ""
        Dim bVratil As Boolean = False
        PocnaPrenos = True

        Try
            TextBox1.Text = "Citam podatoci"
            Application.DoEvents()

            TextBox1.Text = "Prevzemam zapisi: "
            While 1
                If Not ZemiEdenZapisPoProtokol(IsVneseno, StatusZapis) Then GoTo HAVARIJA
                MKAPRAC_REDOVI += 1
                ' The array grows by one per record, and the header stays at index 0.
                ReDim Preserve bacZapisi(MKAPRAC_REDOVI)
                bacZapisi(MKAPRAC_REDOVI) = IsVneseno
                TextBox2.Text = IsVneseno.Trim
                Try
                    If MKAPRAC_REDOVI = 0 Then      'procitaj kolku da ocekuvam
                        bziKoliku = Kolku_Da_Ocekuvam_Zapisi(IsVneseno)
                        Me.lblOcek.Text = "Ocekuvani:" + bziKoliku.ToString
                        With stsPrenos
                            .Maximum = bziKoliku : .Value = 0
                        End With
                        GoTo SLEDNIOT_ZAPIS
                    End If
                    If bziKoliku > 0 Then
                        With stsPrenos
                            .Value += 1
                        End With
                        Application.DoEvents()
                    End If
                Catch excc As Exception
                    MsgBox(excc.Message)
                End Try
SLEDNIOT_ZAPIS:
            End While
        Catch exP As Exception
            MsgBox(exP.Message)
        End Try

HAVARIJA:
        PocnaPrenos = False
        ' Records are kept only when the last status is "K" (end marker). The count shown excludes
        ' the header. Cancel or timeout leaves SiteZapisi unchanged and returns False.
        If StatusZapis = "K" Then
            If Not bacZapisi Is Nothing Then
                If bacZapisi.Length > 0 Then
                    Me.lblDob.Text = "Dobieni:     " + (bacZapisi.Length - 1).ToString
                    Application.DoEvents()
                End If
            End If
            bVratil = True
            Me.bacZapisi = bacZapisi
            bVratil = True
        Else
            bVratil = False
        End If

        Return bVratil
    End Function

    Private Sub comm_NAK()
        m_CommPort.Write("NAK" + vbCr)
        System.Threading.Thread.Sleep(2)
    End Sub
    Private Sub comm_ACK()
        m_CommPort.Write("ACK" + vbCr)
        System.Threading.Thread.Sleep(2)
    End Sub
    ''' <summary>
    ''' Receives one validated frame. The inner loop polls for a first character every 200 ms and
    ''' sends NAK every tenth poll. The poll counter is not reset between frames, so after 150 empty
    ''' polls in total (about 30 s) it gives up and returns False. A frame that passes validation is
    ''' ACKed and returned with status "D". A bad frame ("X") gets a NAK and the loop waits for a
    ''' resend. An end marker ("K") exits with False and the status "K".
    ''' </summary>
    Private Function ZemiEdenZapisPoProtokol( _
            ByRef cVneseno As String, _
            ByRef wStatus As String _
            ) As Boolean
        Dim wProb As Int32 = 0
        Dim Onaj As Boolean = True
        wStatus = ""
        cVneseno = ""
        Me.Label1.Text = ""
        Dim cZapisVnesen As String
        Dim cNovoVnesen As String
        While True
            Dim bIma As Boolean = False
            While True
                cNovoVnesen = ReadEdenChar()
                If cNovoVnesen <> "" Then
                    bIma = True
                    Exit While
                End If
                System.Threading.Thread.Sleep(200)
                wProb += 1 : If wProb > 150 Then Exit While
                If wProb Mod 10 = 0 Then
                    comm_NAK()
                    If Onaj Then Me.Label2.Text = "-----" Else Me.Label2.Text = "/////"
                    Onaj = Not Onaj
                End If
                Application.DoEvents()
                If PobaranKraj Then Exit While
            End While
            Application.DoEvents()
            If PobaranKraj Then cVneseno = "" : Exit While
            If Not bIma Then cVneseno = "" : Return False
            Comm_Zapis(cNovoVnesen, cZapisVnesen, wStatus)
            Application.DoEvents()
            If PobaranKraj Then Exit While
            If wStatus = "D" Then
                ' Validation replaces the raw frame with its payload when it passes, and can
                ' change the status to "K" or "X".
                Dim cStatusOdCheck As String = Proveri_1Zapis_Iscisti(cZapisVnesen)
                If cStatusOdCheck = "K" Then
                    wStatus = "K"
                ElseIf cStatusOdCheck = "X" Then
                    wStatus = "X"
                End If
            End If
            If wStatus = "E" OrElse wStatus = "K" Then
                Exit While
            ElseIf wStatus = "X" Then
                comm_NAK()
            ElseIf wStatus = "D" Then
                comm_ACK() : cVneseno = cZapisVnesen : Return True
            End If
        End While
        Me.Label1.Text = ""
        Return False
    End Function
    ''' <summary>
    ''' Builds one frame in wProbajProcit. After the first character, it waits up to 2500 polls of
    ''' about 2 ms for a second one and reports "X" on timeout or "Y" on cancel. After that it reads
    ''' without waiting, so the first empty read ends the frame with whatever status it has.
    ''' </summary>
    Private Sub Comm_Zapis( _
            ByVal cVnesenChar As String, _
            ByRef wProbajProcit As String, _
            ByRef wStatus As String _
            )
        Dim vP As Int32 = 0
        Dim wK200 As Int32 = 0 : Dim wPrivr As String = ""
        Dim cNovoVnesen As String
        wProbajProcit = "" : wStatus = ""
        Obr1Char(cVnesenChar, wProbajProcit, wStatus, wK200, wPrivr)
        If wStatus = "K" Then GoTo LI_KRAJ
        If wStatus = "D" Then GoTo LI_KRAJ
        '& zatoa samo go preveruvam kolku i vo obr1char
        wStatus = ""
        While True
            cNovoVnesen = ReadEdenChar()
            If cNovoVnesen <> "" Then Exit While
            vP = vP + 1 : If vP > 2500 Then wStatus = "X" : GoTo LI_KRAJ
            Application.DoEvents() : If PobaranKraj Then Exit While
            System.Threading.Thread.Sleep(2)
        End While
        Application.DoEvents() : If PobaranKraj Then wStatus = "Y" : GoTo LI_KRAJ
        Obr1Char(cNovoVnesen, wProbajProcit, wStatus, wK200, wPrivr)
        If wStatus = "K" Then GoTo LI_KRAJ
        If wStatus = "D" Then GoTo LI_KRAJ
OVDE_GO_PATIME:
        cNovoVnesen = ReadEdenChar()
        If cNovoVnesen = "" Then GoTo LI_KRAJ
        Obr1Char(cNovoVnesen, wProbajProcit, wStatus, wK200, wPrivr)
        If wStatus = "K" Then GoTo LI_KRAJ
        If wStatus = "D" Then GoTo LI_KRAJ
        GoTo OVDE_GO_PATIME
LI_KRAJ:
    End Sub
    ''' <summary>
    ''' Three Chr(200) characters in a row mark the end of the whole transfer.
    ''' </summary>
    Private KRAJ_CELOSEN As String = Chr(200) : Private MKOLKU_200 As Int32 = 3
    ''' <summary>
    ''' Appends one character. A CR ends the frame with "D". Chr(200) characters are counted and
    ''' held back, and the third one sets "K". Any other character, or a CR, first puts the held
    ''' Chr(200) characters back into the text, so a shorter run is treated as ordinary data.
    ''' </summary>
    Private Sub Obr1Char( _
            ByVal cVneseno As String, _
            ByRef wProbajProcit As String, _
            ByRef wStatus As String, _
            ByRef wK200 As Int32, _
            ByRef wPrivr As String _
            ) 'wProbajProcit i wStatus se vrakjaat
        If cVneseno = vbCr Then
            wStatus = "D"
            If wK200 > 0 Then
                wProbajProcit = wProbajProcit + wPrivr
                wK200 = 0 : wPrivr = ""
            End If
            wProbajProcit = wProbajProcit + cVneseno
        ElseIf cVneseno = KRAJ_CELOSEN Then
            wK200 = wK200 + 1 : wPrivr = wPrivr + KRAJ_CELOSEN
            If wK200 = MKOLKU_200 Then
                wStatus = "K"
            End If
        Else
            If wK200 > 0 Then
                wProbajProcit = wProbajProcit + wPrivr
                wK200 = 0 : wPrivr = ""
            End If
            wProbajProcit = wProbajProcit + cVneseno
        End If
    End Sub
    ''' <summary>
    ''' A data frame needs "qyqy" before the first CR and a matching checksum, and then yields "D".
    ''' A frame that is exactly one Chr(200) plus CR also counts as the end marker "K". Everything
    ''' else is "X".
    ''' </summary>
    Private Function Proveri_1Zapis_Iscisti( _
            ByRef wProbajProcit As String _
            ) As String              'wProbajProcit se vrakja
        Dim wStat As String = "X"
        Dim wAt1, wAt2 As Int32
        wAt1 = wProbajProcit.IndexOf("qyqy")
        wAt2 = wProbajProcit.IndexOf(ChrW(13))
        If wAt1 >= 0 AndAlso wAt2 > wAt1 Then
            If Proveri_Check_Iscisti(wProbajProcit, wAt1, wAt2) Then
                wStat = "D"
            End If
        ElseIf wProbajProcit.Length = 2 AndAlso _
            wProbajProcit.Substring(0, 1) = KRAJ_CELOSEN AndAlso _
            wProbajProcit.Substring(1, 1) = vbCr _
            Then
            wStat = "K"
        End If
        Return wStat
    End Function
    ''' <summary>
    ''' Checks the two characters before the CR against the checksum of everything from the marker
    ''' up to them, "qyqy" included. On a match, it cuts cTek down to the text between the marker
    ''' and the checksum. For example, "qyqyAB"+c1+c2+CR with the marker at 0 and CR at 8 sums
    ''' "qyqyAB" and leaves "AB".
    ''' </summary>
    Private Function Proveri_Check_Iscisti( _
            ByRef cTek As String, _
            ByVal wAt1 As Int32, _
            ByVal wAt2 As Int32 _
            ) As Boolean
        If (wAt2 - wAt1) < 3 Then Return False
        Dim i, wPomos, wKon256, wOst256 As Int32
        Dim cBezCheck As String = cTek.Substring(wAt1, wAt2 - wAt1 - 2)
        Dim vDolz As Int32 = cBezCheck.Length
        wPomos = 0
        For i = 1 To vDolz
            wPomos = wPomos + Asc(cBezCheck.Substring(i - 1, 1))
        Next
        wKon256 = wPomos \ 256
        wOst256 = wPomos - wKon256 * 256
        If wKon256 = 13 Then wKon256 = 14
        If wOst256 = 13 Then wOst256 = 14
        If Chr(wKon256) = cTek.Substring(wAt2 - 2, 1) AndAlso _
            Chr(wOst256) = cTek.Substring(wAt2 - 1, 1) Then
            cTek = cTek.Substring(wAt1 + 4, wAt2 - 2 - wAt1 - 4)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads the expected record count from the text after "qkqk" to the end of the validated
    ''' header, using Konv.TxtVoInt. It returns 0 when the marker is absent or the text has 4
    ''' characters or fewer.
    ''' </summary>
    Private Function Kolku_Da_Ocekuvam_Zapisi(ByVal wProbajProcit As String) As Int32
        Dim wStat As String = "X"
        Dim wAt1, wAt2 As Int32
        Dim wVratena_Bro As Int32 = 0
        wAt1 = wProbajProcit.IndexOf("qkqk")
        wAt2 = wProbajProcit.Length
        If wAt1 >= 0 AndAlso wAt2 > 4 Then
            Dim cBroj As String = wProbajProcit.Substring(wAt1 + 4, wAt2 - wAt1 - 4)
            wVratena_Bro = Konv.TxtVoInt(cBroj)
        End If
        Return wVratena_Bro
    End Function

    ''' <summary>
    ''' Holds the received records only after a transfer that ended with the end marker; index 0 is
    ''' the count header.
    ''' </summary>
    Public ReadOnly Property SiteZapisi() As String()
        Get
            Return bacZapisi
        End Get
    End Property

    Private bKojaOperacija As String
    Private bacZapisi As String()
#End Region

    ''' <summary>
    ''' Disabling the timer first keeps the tick from firing again while the blocking transfer pumps
    ''' messages.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        If bKojaOperacija = "ZEMI" Then
            Primi()
        Else
            Prati()
        End If
    End Sub
End Class
