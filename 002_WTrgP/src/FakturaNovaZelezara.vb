' Reads a batch of records from a device on serial port 1 and provides shared helpers that convert
' between piece counts, kilograms and prices for articles. ScanpalRut starts a one-shot 300 ms
' timer when constructed, and its tick runs the whole read. Procitaj opens the port, collects
' characters until three code-200 characters arrive together, and closes the port. It then splits
' the text into checksummed records and shows the expected and received counts; a second timer
' closes the form three seconds later. rtnZelez loads per-article price, weight and factor data
' through stored procedures, and its functions convert quantities with those values, adding or
' removing the tax percentage as flags require.
Imports System.Data.SqlClient

Public Class ScanpalRut

    ''' <summary>
    ''' The end-of-transmission character; MKOLKU_200 of these in one burst end the read.
    ''' </summary>
    Private KRAJ_CELOSEN As String = Chr(200)
    ''' <summary>
    ''' How many KRAJ_CELOSEN characters in a row mark the end; fewer are kept as ordinary data.
    ''' </summary>
    Private MKOLKU_200 As Integer = 3

    ''' <summary>
    ''' NacrtajEkran places the labels before DrugoInic starts the read timer, so the first tick
    ''' always finds the labels on the form.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        NacrtajEkran()
        DrugoInic()
    End Sub

#Region "privateVar"

    Private m_CommPort As Rs232
    ''' <summary>
    ''' Port number handed to Rs232.Open; DrugoInic sets it to 1.
    ''' </summary>
    Private m_ModemPort As Int32 = 0
    Private WithEvents bTimerKolkuDaVidi As System.Windows.Forms.Timer
    Private WithEvents bTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Records parsed by the last successful PodeliPrik, without their "qyqy" prefix or checksum;
    ''' stays Nothing until a read gets that far.
    ''' </summary>
    Private bSiteZapisi() As String
#End Region

    Private Sub NacrtajEkran()

        lblPoraka.Location = New Point(20, 20)
        lblPoraka.AutoSize = True
        lblPoraka.Text = ""
        lblPoraka.Font = New Font(TekProm.fontTek, 12)

        lblOcekuvani.Location = New Point(20, 60)
        lblOcekuvani.AutoSize = True
        lblOcekuvani.Text = ""
        lblOcekuvani.Font = New Font(TekProm.fontTek, 12)

        lblPrimeni.Location = New Point(20, 100)
        lblPrimeni.AutoSize = True
        lblPrimeni.Text = ""
        lblPrimeni.Font = New Font(TekProm.fontTek, 12)

        Me.ControlBox = False

        Me.Controls.Add(lblPoraka)
        Me.Controls.Add(lblOcekuvani)
        Me.Controls.Add(lblPrimeni)

    End Sub

    Private Sub DrugoInic()

        ' bTimer fires once after 300 ms and starts the read; bTimerKolkuDaVidi stays off until
        ' Procitaj finishes, then closes the form 3 s later.
        m_CommPort = New Rs232
        m_ModemPort = 1

        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
        bTimerKolkuDaVidi = New System.Windows.Forms.Timer
        bTimerKolkuDaVidi.Interval = 3000
        bTimerKolkuDaVidi.Enabled = False

    End Sub

    Private lblPoraka As New System.Windows.Forms.Label
    Private lblPrimeni As New System.Windows.Forms.Label
    Private lblOcekuvani As New System.Windows.Forms.Label

    ''' <summary>
    ''' Returns False after showing a message if Open throws; Procitaj then skips reading and still
    ''' starts the close timer.
    ''' </summary>
    Private Function OtvoriPort() As Boolean
        Dim wOK As Boolean = False
        Try
            m_CommPort.WorkingMode = Rs232.Mode.NonOverlapped
            m_CommPort.Open(m_ModemPort, 19200, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 4096)

            ' Waits 200 ms after opening before the first read.
            System.Threading.Thread.Sleep(200)
            wOK = True

        Catch ex As Exception
            MessageBox.Show("Ne mozam da go otvoram portot")
        End Try
        Return wOK
    End Function


    Private Sub ZatvoriPort()
        m_CommPort.Close()
    End Sub

    ''' <summary>
    ''' Runs the whole transfer: open, raw read, close, then parse. Returns True only when the raw
    ''' read saw the terminator and every checksum passed. A count mismatch still returns True but
    ''' warns the user.
    ''' </summary>
    Private Function Procitaj() As Boolean
        Dim wProcitaj As String
        Dim wOK As Boolean
        Dim wKolku, wOcekuvam As Int32

        lblPoraka.Text = "Prevzemam (~ekam do 30 sek) ..."
        ' DoEvents lets the labels repaint, because the blocking read that follows keeps the UI
        ' thread busy.
        Application.DoEvents()
        wOK = False

        lblOcekuvani.Text = "O~ekuvani: "
        lblPrimeni.Text = "Primeni: "

        Application.DoEvents()

        If OtvoriPort() Then
            wProcitaj = CistoProcitaj(wOK)
            ' The port is closed before parsing, so it is released even if the read timed out.
            ZatvoriPort()
            If wOK Then
                wOK = PodeliPrik(wProcitaj, wKolku, wOcekuvam, bSiteZapisi)
            End If

            lblOcekuvani.Text &= wOcekuvam.ToString
            lblPrimeni.Text &= wKolku.ToString
            Application.DoEvents()

            If wOK = True AndAlso wKolku <> wOcekuvam Then
                MsgBox("PREDUPREDUVANJE -- Ocekuvani:" & wOcekuvam.ToString & "  Primeni:" & wKolku.ToString)
            End If
        End If
        ' Enabled on every path, including a failed open, so the form always closes itself.
        bTimerKolkuDaVidi.Enabled = True

        Return wOK

    End Function

    ''' <summary>
    ''' Sets wOK to True only when Obr1Char reports "K"; returns the text gathered so far either
    ''' way.
    ''' </summary>
    Private Function CistoProcitaj(ByRef wOK As Boolean) As String
        Dim wVneseno, wProcitaj As String
        Dim wK200, wI As Int32
        Dim wPoUobi As String
        Dim elem As String

        wProcitaj = ""
        wI = 0

        Do
            ' Waits for the first character of a burst. After 101 empty reads, each followed by a
            ' 200 ms sleep, it gives up and sets wOK to False.
            wI = 0
            Do
                wVneseno = ReadEdenChar()
                If wVneseno <> "" Then
                    Exit Do
                End If
                wI += 1
                If wI > 100 Then
                    wOK = False
                    Return wProcitaj
                End If
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)
            Loop

            ' The terminator count and held characters restart with each burst, so all MKOLKU_200
            ' terminators must arrive before a read comes back empty.
            wK200 = 0
            wPoUobi = ""
            elem = ""

            Call Obr1Char(wVneseno, wProcitaj, elem, wK200, wPoUobi)
            If elem = "K" Then 'codka zavrsila
                wOK = True
                Return wProcitaj
            End If

            ' Reads until the port returns nothing, then goes back to the outer wait loop.
            Do
                wVneseno = ReadEdenChar()
                If wVneseno = "" Then
                    Exit Do
                End If
                Call Obr1Char(wVneseno, wProcitaj, elem, wK200, wPoUobi)
                If elem = "K" Then 'codka zavrsila
                    wOK = True
                    Return wProcitaj
                End If
            Loop
        Loop

    End Function

    ''' <summary>
    ''' Terminator characters are held in wPrivr instead of being added to the text. If a CR or
    ''' an ordinary character comes before MKOLKU_200 of them have arrived in a row, the held
    ''' characters are flushed into the text as ordinary data, so a lone one inside a record or its
    ''' sum stays data.
    ''' </summary>
    Private Sub Obr1Char(ByVal cVneseno As String, ByRef wProbajProcit As String, ByRef wStatus As String, ByRef wK200 As Int32, ByRef wPrivr As String)
        ' A CR closes a record for PodeliPrik, so any held terminators are flushed ahead of it and
        ' the CR is kept in the text. Only "K" is acted on by the caller; the "D" status is not
        ' checked.
        If cVneseno = Chr(13) Then
            wStatus = "D"
            If wK200 > 0 Then    'vo normalni okolnosti ova ne sega  !!! 
                wProbajProcit &= wPrivr
                wK200 = 0
                wPrivr = ""
            End If

            wProbajProcit &= cVneseno

        ElseIf cVneseno = KRAJ_CELOSEN Then    '200
            wK200 += 1
            wPrivr &= KRAJ_CELOSEN
            ' Reaching exactly MKOLKU_200 sets "K"; the held terminators are never added to the
            ' text.
            If wK200 = MKOLKU_200 Then
                wStatus = "K"
            End If

        Else   'obicen karakter - steckajgo istite 
            If wK200 > 0 Then
                wProbajProcit &= wPrivr
                wK200 = 0
                wPrivr = ""
            End If

            wProbajProcit &= cVneseno


        End If

    End Sub

    ''' <summary>
    ''' Cuts the text into records, each "qyqy" + data + two checksum characters + CR. A "qkqk"
    ''' record sets the expected count and every other record is appended to wSiteZapisi. A checksum
    ''' failure stops the loop and returns False, but the records already stored stay in the array.
    ''' </summary>
    Private Function PodeliPrik(ByVal cTek As String, ByRef wKolku As Int32, ByRef wOcekuvam As Int32, ByRef wSiteZapisi() As String) As Boolean

        ' ja zema primlenata niza,
        ' podeluva na zapisi i
        ' ja polni 
        Dim wOK As Boolean = True
        wKolku = 0
        wOcekuvam = 0
        ' Starts from an empty array, so a call that finds no records returns zero elements rather
        ' than Nothing.
        ReDim wSiteZapisi(-1)
        Dim wI As Int32 = -1
        Dim wAt1, wAt2 As Int32
        Dim wElem As String

        Do
            wAt1 = cTek.IndexOf("qyqy")
            wAt2 = cTek.IndexOf(Chr(13))
            ' Stops when no "qyqy" remains or the first CR comes before it; any trailing text is
            ' ignored.
            If wAt1 >= 0 AndAlso wAt2 > wAt1 Then
                If Proveri_Check(cTek, wAt1, wAt2) = False Then
                    wOK = False
                    Exit Do
                End If
                ' Drops the 4-character prefix and the 2 checksum characters. For "qyqyABCxy"
                ' followed by CR, wAt1 = 0 and wAt2 = 9, giving Substring(4, 3) = "ABC".
                wElem = cTek.Substring(wAt1 + 4, wAt2 - wAt1 - 4 - 2)
                cTek = cTek.Substring(wAt2 + 1)

                If wElem.StartsWith("qkqk") Then
                    If wElem.Length > 4 Then
                        ' A bare "qkqk" leaves wOcekuvam at 0; otherwise the rest of the record is
                        ' converted with Konv.TxtVoInt.
                        wOcekuvam = Konv.TxtVoInt(wElem.Substring(4))
                    End If
                Else
                    wKolku += 1
                    wI += 1
                    ReDim Preserve wSiteZapisi(wI)
                    wSiteZapisi(wI) = wElem
                End If

            Else
                Exit Do
            End If
        Loop

        Return wOK
    End Function

    ''' <summary>
    ''' Recomputes the checksum over "qyqy" plus the data and compares it with the two characters
    ''' just before the CR. It fails when the span is too short to hold both characters.
    ''' </summary>
    Private Function Proveri_Check(ByVal cTek As String, ByVal wAt1 As Int32, ByVal wAt2 As Int32) As Boolean

        If wAt2 - wAt1 < 3 Then
            Return False
        Else
            Dim wKsum1, wKsum2, wAscKod, wI, wLen As Int32
            Dim wTel As String
            wTel = cTek.Substring(wAt1, wAt2 - wAt1 - 2)
            wLen = wTel.Length
            wAscKod = 0
            For wI = 1 To wLen
                ' Adds the character codes. The high byte (sum \ 256) and the low byte (sum mod
                ' 256) must match the two check characters. For a sum of 700 that gives Chr(2) and
                ' Chr(188).
                wAscKod += Asc(wTel.Substring(wI - 1, 1))
            Next wI
            wKsum1 = wAscKod \ 256
            wKsum2 = wAscKod - wKsum1 * 256
            ' A byte of 13 is sent as 14 so a check character can never be read as the record's
            ' closing CR.
            If wKsum1 = 13 Then
                wKsum1 = 14
            End If
            If wKsum2 = 13 Then
                wKsum2 = 14
            End If

            If Chr(wKsum1) = cTek.Substring(wAt2 - 2, 1) AndAlso Chr(wKsum2) = cTek.Substring(wAt2 - 1, 1) Then
                Return True
            End If


        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns one character, or "" when Read reports -1 or throws. A port error therefore looks
    ''' like silence and counts toward the timeout.
    ''' </summary>
    Private Function ReadEdenChar() As String
        Dim wStr As String
        Dim j As Int32

        wStr = ""

        Try
            j = m_CommPort.Read(1)
            If j <> -1 Then
                wStr = Chr(CInt(m_CommPort.InputStream(0)))
            End If

        Catch ex As Exception

        End Try

        Return wStr

    End Function

#Region "public"

    Public ReadOnly Property SiteZapisi() As String()
        Get
            Return bSiteZapisi
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Disabled first so the read runs only once per form.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Procitaj()
    End Sub

    ''' <summary>
    ''' Closes the form once Procitaj has finished; the caller then reads SiteZapisi.
    ''' </summary>
    Private Sub bTimerKolkuDaVidi_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerKolkuDaVidi.Tick
        bTimerKolkuDaVidi.Enabled = False
        Me.Close()
    End Sub

End Class

Public Class rtnZelez

    Public Structure ZelPellelorArt
        Public Sifra_Art As String
        Public CenaGol As Decimal
        Public CenaMal As Decimal
        Public KgrParc As Decimal
        Public KgrMet As Decimal
        Public KgrMetKatart As Decimal
        Public KgrMetToler As Decimal
        Public CmParc As Decimal
        Public CenaKgrFix As Decimal
        Public DogCenaFix As Decimal
    End Structure

    Public Structure KoefArt
        Public Sifra_Art As String
        Public FaktorKontrolen As Decimal
        Public FaktorEgzakten As Decimal
    End Structure

    ''' <summary>
    ''' Clears Sifra_Art first, so an empty Sifra_Art after the call means no row was found. In that
    ''' case the other fields keep whatever the caller passed in. On success, AdjSporedCeni may
    ''' replace KgrParc.
    ''' </summary>
    Public Shared Function CeniDaj(ByVal wSifArt As String, ByRef wZelPellelorArt As ZelPellelorArt, ByVal wProcOsn As Decimal) As Boolean

        Dim ceni As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim wOK As Boolean

        wZelPellelorArt.Sifra_Art = ""
        Try
            With ceni
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_DajCena_Pellelor"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                dr = .ExecuteReader
                If dr.Read = True Then

                    wZelPellelorArt.Sifra_Art = wSifArt
                    wZelPellelorArt.CenaGol = Konv.ObjVoDec(dr("GolCena"))
                    wZelPellelorArt.CenaMal = Konv.ObjVoDec(dr("MalCena"))
                    wZelPellelorArt.KgrParc = Konv.ObjVoDec(dr("KgrKomRealno"))
                    wZelPellelorArt.KgrMet = Konv.ObjVoDec(dr("KgrMet"))
                    wZelPellelorArt.KgrMetKatart = Konv.ObjVoDec(dr("KgrMetKatart"))
                    ' Column-to-field mapping as the procedure returns it: ProcAlk fills
                    ' KgrMetToler and KolkuDrg fills CmParc.
                    wZelPellelorArt.KgrMetToler = Konv.ObjVoDec(dr("ProcAlk"))
                    wZelPellelorArt.CmParc = Konv.ObjVoDec(dr("KolkuDrg"))
                    wZelPellelorArt.CenaKgrFix = Konv.ObjVoDec(dr("GotCena"))
                    wZelPellelorArt.DogCenaFix = Konv.ObjVoDec(dr("DogCenaFix"))

                    Call AdjSporedCeni(wZelPellelorArt, wProcOsn)
                    wOK = True
                End If
                dr.Close()
            End With
        Catch ex As System.Exception
            wOK = False
            ' dr may never have been assigned if ExecuteReader threw; the inner Try keeps a failed
            ' Close from hiding the original message.
            Try
                dr.Close()
            Catch exi As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wOK

    End Function

    ''' <summary>
    ''' When both the fixed per-kg price and the contract per-piece price are set, derives kg per
    ''' piece from them. Tax is added to whichever price the TekParam flags mark as stored without
    ''' it, so both prices are on the same footing. Example: CenaKgrFix 50 without tax, DogCenaFix
    ''' 590 with tax, wProcOsn 18: 50 * 1.18 = 59, so KgrParc becomes 590 / 59 = 10.
    ''' </summary>
    Private Shared Sub AdjSporedCeni(ByRef wZelPellelorArt As ZelPellelorArt, ByVal wProcOsn As Decimal)
        If wZelPellelorArt.CenaKgrFix <> 0 AndAlso wZelPellelorArt.DogCenaFix <> 0 Then
            Dim wReprCenaParce As Decimal
            Dim wReprCenaKgr As Decimal

            wReprCenaKgr = wZelPellelorArt.CenaKgrFix
            If TekParam.Cena3SoDanok = "N" Then
                wReprCenaKgr *= (1 + wProcOsn / 100)
            End If

            wReprCenaParce = wZelPellelorArt.DogCenaFix
            If TekParam.Cena1SoDanok = "N" Then
                wReprCenaParce *= (1 + wProcOsn / 100)
            End If

            Dim wPredKgrParc As Decimal = wReprCenaParce / wReprCenaKgr
            ' Only a positive result replaces the weight read from the database.
            If wPredKgrParc > 0 Then wZelPellelorArt.KgrParc = wPredKgrParc
        End If
    End Sub

    Private Sub ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran_Pellelor()
        Galsavia.ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran_Galsavia()
    End Sub

    ''' <summary>
    ''' Pieces = kg / kg per piece, rounded to 2 places. The weight falls back to the article record
    ''' when the struct has none. For example, 125 kg at 12.5 kg per piece gives 10.00. The result
    ''' is 0 when no weight is known.
    ''' </summary>
    Public Shared Function Predlozi_Parcinja( _
                                        ByVal wSifArt As String, _
                                        ByVal wKgr As Decimal, _
                                        ByVal ArtZelPellelor As ZelPellelorArt _
                                        ) As Decimal

        Dim wKgrPoParce As Decimal = ArtZelPellelor.KgrParc
        If wKgrPoParce <= 0 Then wKgrPoParce = NajdiElemArt(wSifArt)

        If wKgrPoParce > 0 Then
            Return Math.Round(wKgr / wKgrPoParce, 2)
        Else
            Return 0
        End If


    End Function


    ''' <summary>
    ''' Inverse of Predlozi_Parcinja, rounded to 3 places: 10 pieces at 12.5 kg gives 125.000 kg.
    ''' Uses the same fallback and the same 0 result.
    ''' </summary>
    Public Shared Function Predlozi_Kgr( _
                                        ByVal wSifArt As String, _
                                        ByVal wKolic As Decimal, _
                                        ByVal ArtZelPellelor As ZelPellelorArt _
                                        ) As Decimal

        Dim wKgrPoParce As Decimal = ArtZelPellelor.KgrParc
        If wKgrPoParce <= 0 Then wKgrPoParce = NajdiElemArt(wSifArt)


        If wKgrPoParce > 0 Then
            Return Math.Round(wKolic * wKgrPoParce, 3)
        Else
            Return 0
        End If


    End Function

    Private Shared Function NajdiElemArt(ByVal wSifArt As String) As Decimal
        Dim wTrgovecki As String = wSifArt
        Dim wTezPoMetar, wToler, wDolzina As Decimal
        wTezPoMetar = 0
        wToler = 0
        wDolzina = 0
        Return NajdiElemArt(wTrgovecki, wTezPoMetar, wToler, wDolzina)
    End Function
    ''' <summary>
    ''' Kg per piece = Koef * (KolkuDrg / 100). Koef 2.5 with KolkuDrg 600 gives 2.5 * 6 = 15. When
    ''' the article cannot be loaded, all outputs are set to 0.
    ''' </summary>
    Private Shared Function NajdiElemArt(ByVal wSifArt As String, _
                                         ByRef wTezPoMetar As Decimal, _
                                         ByRef wToler As Decimal, _
                                         ByRef wDolzina As Decimal) As Decimal

        Dim wBrzoMemorBazaArt As New BazaArtikl
        Dim wGr As Greski
        If wBrzoMemorBazaArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGr) Then
            wTezPoMetar = wBrzoMemorBazaArt.Koef
            wToler = wBrzoMemorBazaArt.ProcAlkoh
            wDolzina = CType(wBrzoMemorBazaArt.KolkuDrg / 100, Decimal)
            Return wTezPoMetar * wDolzina
        Else
            wTezPoMetar = 0
            wToler = 0
            wDolzina = 0
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Checks that the kilograms entered agree with the article's weight per length unit. When the
    ''' check can't run because a value is not positive, the result is True and wPresmKgrPoMetar is
    ''' left unchanged.
    ''' </summary>
    Public Shared Function ProvLogic(ByVal wSifArt As String, _
                                     ByVal wKolic As Decimal, _
                                     ByVal wKgr As Decimal, _
                                     ByRef wPresmKgrPoMetar As Decimal, _
                                     ByRef wRefKgrPoMetar As String, _
                                     ByVal ArtZelPellelor As ZelPellelorArt _
                                                    ) As Boolean

        Dim wTezPoMetar, wDolzina, wToler, wKgrPoParce As Decimal
        wKgrPoParce = NajdiElemArt(wSifArt, wTezPoMetar, wToler, wDolzina)

        If wToler > 0 AndAlso wTezPoMetar > 0 AndAlso wKolic > 0 AndAlso wDolzina > 0 Then
            ' Example: 150 kg over 10 pieces of length 6 gives 2.5. With Koef 2.3 and tolerance
            ' 0.1, the difference of 0.2 fails the check and the reference text becomes
            ' "2.3+-0.1". The tolerance is compared directly as a weight difference.
            wPresmKgrPoMetar = Math.Round(wKgr / wKolic / wDolzina, 4)
            If Math.Abs(wPresmKgrPoMetar - wTezPoMetar) > wToler Then
                wRefKgrPoMetar = wTezPoMetar.ToString("0.###") & "+-" & wToler.ToString("0.###")
                Return False
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Derives the price per kg from a piece price. When kg is known, the result is the net piece
    ''' price * quantity / kg. Example: 118 including 18% tax, 10 pieces, 50 kg gives 100 * 10 / 50
    ''' = 20.00. With no kg it uses CenaKgrFix if positive, otherwise the piece price divided by
    ''' KgrParc. The result is 0 for a non-positive piece price.
    ''' </summary>
    Public Shared Function PresmCenaKgr(ByVal wZelPellelorArt As ZelPellelorArt, _
                                        ByVal wSegaCenaParce As Decimal, _
                                        ByVal wSegaCenaParceSoDDV As Boolean, _
                                        ByVal wSegaProcOsn As Decimal, _
                                        ByVal wSegaKolic As Decimal, _
                                        ByVal wSegaKgr As Decimal _
                                        ) As Decimal

        If wSegaCenaParce <= 0 Then Return 0

        If wSegaKgr > 0 Then

            If wSegaCenaParceSoDDV = True Then
                Return Math.Round(wSegaCenaParce / (1 + wSegaProcOsn / 100) * wSegaKolic / wSegaKgr, 2)
            Else
                Return Math.Round(wSegaCenaParce * wSegaKolic / wSegaKgr, 2)
            End If

        Else

            If wZelPellelorArt.CenaKgrFix > 0 Then
                Return wZelPellelorArt.CenaKgrFix
            End If

            ' PREDEF GRAMAZA
            Dim wSegaKgrPoParce As Decimal = wZelPellelorArt.KgrParc
            If wSegaKolic > 0 AndAlso wSegaKgr > 0 Then wSegaKgrPoParce = wSegaKgr / wSegaKolic

            If wSegaKgrPoParce <= 0 Then Return 0

            If wSegaCenaParceSoDDV = True Then
                Return Math.Round(wSegaCenaParce / wSegaKgrPoParce / (1 + wSegaProcOsn / 100), 2)
            Else
                Return Math.Round(wSegaCenaParce / wSegaKgrPoParce, 2)
            End If

        End If


    End Function

    ''' <summary>
    ''' Piece price = per-kg price * kg per piece, with tax added when the piece price should
    ''' include it. Kg per piece comes from the entered kg / quantity when both are positive,
    ''' otherwise from KgrParc. Example: 20 * 5 * 1.18 = 118.00.
    ''' </summary>
    Public Shared Function PresmCenaProdSporedKgr(ByVal wZelPellelorArt As ZelPellelorArt, _
                                       ByVal wSegaCenaKgr As Decimal, _
                                       ByVal wSegaProcOsn As Decimal, _
                                       ByVal wSegaCenaParceSoDDV As Boolean, _
                                       ByVal wSegaKolic As Decimal, _
                                       ByVal wSegaKgr As Decimal _
                                       ) As Decimal

        If wSegaCenaKgr <= 0 Then Return 0

        Dim wSegaKgrPoParce As Decimal = wZelPellelorArt.KgrParc

        If wSegaKolic > 0 AndAlso wSegaKgr > 0 Then wSegaKgrPoParce = wSegaKgr / wSegaKolic
        If wSegaKgrPoParce <= 0 Then Return 0

        If wSegaCenaParceSoDDV = True Then
            Return Math.Round(wSegaCenaKgr * wSegaKgrPoParce * (1 + wSegaProcOsn / 100), 2)
        Else
            Return Math.Round(wSegaCenaKgr * wSegaKgrPoParce, 2)
        End If


    End Function

    ''' <summary>
    ''' Kg = quantity * net piece price / per-kg price, rounded to 2 places. Example: 10 * (118 /
    ''' 1.18) / 20 = 50.00. The result is 0 when the per-kg price is not positive.
    ''' </summary>
    Public Shared Function PresmKgrSporedCenaParce_i_CenaKg(ByVal wZelPellelorArt As ZelPellelorArt, _
                                                            ByVal wSegaCena As Decimal, _
                                                            ByVal wSegaCenaKgr As Decimal, _
                                                            ByVal wSegaProcOsn As Decimal, _
                                                            ByVal wSegaCenaParceSoDDV As Boolean, _
                                                            ByVal wSegaKolic As Decimal _
                                                                        ) As Decimal

        If wSegaCenaKgr <= 0 Then Return 0

        If wSegaCenaParceSoDDV = True Then
            Return Math.Round(wSegaKolic * wSegaCena / (1 + wSegaProcOsn / 100) / wSegaCenaKgr, 2)
        Else
            Return Math.Round(wSegaKolic * wSegaCena / wSegaCenaKgr, 2)
        End If

    End Function

    ''' <summary>
    ''' Follows the same pattern as CeniDaj: an empty Sifra_Art means no row was found, and errors
    ''' are shown and return False. FaktorEgzakten comes from KolkuDrg and FaktorKontrolen from
    ''' Koef.
    ''' </summary>
    Public Shared Function KoefDaj(ByVal wSifArt As String, _
                           ByRef wKoefArt As KoefArt) As Boolean

        Dim ceni As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim wOK As Boolean

        wKoefArt.Sifra_Art = ""
        Try
            With ceni
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_Koef_Art"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                dr = .ExecuteReader
                If dr.Read = True Then

                    wKoefArt.Sifra_Art = wSifArt
                    wKoefArt.FaktorKontrolen = Konv.ObjVoDec(dr("Koef"))
                    wKoefArt.FaktorEgzakten = Konv.ObjVoDec(dr("KolkuDrg"))
                    wOK = True
                End If
                dr.Close()
            End With
        Catch ex As System.Exception
            wOK = False
            Try
                dr.Close()
            Catch exi As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wOK

    End Function

    ''' <summary>
    ''' Quantity = alternate quantity * FaktorEgzakten, rounded to 2 places; 4 * 2.5 gives 10.00. A
    ''' non-positive factor passes the value through unchanged, and a non-positive input gives 0.
    ''' </summary>
    Public Shared Function Predlozi_Kolic(ByVal wSifArt As String, _
                                           ByVal wAltKolic As Decimal, _
                                           ByVal wKoefArt As KoefArt) As Decimal

        Dim wFaktor As Decimal = wKoefArt.FaktorEgzakten
        If wAltKolic <= 0 Then
            Return 0
        ElseIf wFaktor <= 0 Then
            Return wAltKolic
        Else
            Return Math.Round(wAltKolic * wFaktor, 2)
        End If

    End Function

    ''' <summary>
    ''' Inverse of Predlozi_Kolic: 10 / 2.5 gives 4.00. The pass-through and zero rules are the
    ''' same.
    ''' </summary>
    Public Shared Function Predlozi_AltKolic(ByVal wSifArt As String, _
                                                  ByVal wKolic As Decimal, _
                                                  ByVal wKoefArt As KoefArt) As Decimal

        Dim wFaktor As Decimal = wKoefArt.FaktorEgzakten
        If wKolic <= 0 Then
            Return 0
        ElseIf wFaktor <= 0 Then
            Return wKolic
        Else
            Return Math.Round(wKolic / wFaktor, 2)
        End If

    End Function

End Class
