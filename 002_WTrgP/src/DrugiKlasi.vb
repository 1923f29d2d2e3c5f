' Holds several small helpers used by the forms. One reads a weight from one of two serial-port
' scales: it waits until a weight has repeated enough times or a three-second timer runs out. One
' loads commercial discount conditions from a stored procedure, splits them into article-group
' rows and default rows, and looks up default and maximum discounts by customer, channel and
' article group. The rest are a checked list box that expands and collapses as it is used, and two
' wrappers that open balance pop-up panels.
Imports System.Data.SqlClient
Imports WMultiKomPrv
Imports WBazaPrv
Imports WUslugi
Imports WKomint

Public Class Galsavia
    ''' <summary>
    ''' Passes straight through to the shared routine in modPrv, so callers can reach it through
    ''' this class.
    ''' </summary>
    Public Shared Sub ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran_Galsavia()
        modPrv.ObezbediDekaE_SoodvetnaVerzija_ModPrv_Za_NajavaMetodIntegriran()
    End Sub
End Class

''' <summary>
''' All state lives on one instance, and the single VagaZV object serves both scales. Only one of
''' ZemiTezinaOdVagaPort1 and ZemiTezinaOdVagaPort2 should run at a time.
''' </summary>
Public Class CitajVaga

    Private WithEvents bTimer1 As Timer
    Private WithEvents mVaga As VagaZV
    Private WithEvents bTimer2 As Timer

    ''' <summary>
    ''' StrPoc and StrDolz are the working zero-based start index and length of the weight inside a
    ''' frame. Each OtvoriVaga call copies them from the per-scale pair for the chosen scale.
    ''' </summary>
    Private StrPoc As Integer = 5
    Private StrDolz As Integer = 8
    Private Vaga1Com As Integer = 1
    Private Vaga2Com As Integer = 2
    Private StrPoc1 As Integer = 5
    Private StrDolz1 As Integer = 8
    Private StrPoc2 As Integer = 5
    Private StrDolz2 As Integer = 8
    Private Vaga1BaudRate As Integer = 9600
    Private Vaga2BaudRate As Integer = 9600
    ''' <summary>
    ''' Number of further frames, after the first new one, that must arrive before the weight counts
    ''' as stable.
    ''' </summary>
    Private KolkuStabilno As Integer = 20

    Private PrimenString As String = ""
    Private StarStr As String = ""
    Private BrojacVaga As Integer = 0
    Private Procitano As Boolean = False

    Private wProcitano As Decimal


    Public Sub New()
        ' Configuration is read before the port object and timers exist, so the defaults above are
        ' replaced first.
        ZemiKonfig()
        mVaga = New VagaZV()
        bTimer1 = New Timer()
        bTimer2 = New Timer()
    End Sub

    ''' <summary>
    ''' Reads each setting from VagaKonfig.xml in modPrv.PatekaVagaKonfig. A value that converts to
    ''' zero or less keeps the default declared above. For example, a missing KolkuStabilno leaves
    ''' 20.
    ''' </summary>
    Private Sub ZemiKonfig()
        Dim res As Integer = 0

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1ComPort"))
        If res > 0 Then Vaga1Com = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "Vaga2ComPort"))
        If res > 0 Then Vaga2Com = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc1"))
        If res > 0 Then StrPoc1 = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz1"))
        If res > 0 Then StrDolz1 = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc2"))
        If res > 0 Then StrPoc2 = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz2"))
        If res > 0 Then StrDolz2 = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1BaudRate"))
        If res > 0 Then Vaga1BaudRate = res

        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "Vaga2BaudRate"))
        If res > 0 Then Vaga2BaudRate = res


        res = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "KolkuStabilno"))
        If res > 0 Then KolkuStabilno = res
    End Sub

    ''' <summary>
    ''' Before opening, switches the shared state to scale 1 and resets the stability tracking. It
    ''' then opens the port at the configured baud rate. If the port opened, it starts a 3000 ms
    ''' timer whose tick ends the wait in ZemiTezinaOdVagaPort1.
    ''' </summary>
    Private Function OtvoriVaga1() As Boolean
        OtvoriVaga1 = False
        StrPoc = StrPoc1
        StrDolz = StrDolz1
        Procitano = False
        StarStr = ""
        PrimenString = ""
        BrojacVaga = 0

        mVaga.Port = Vaga1Com
        mVaga.BaudRate = Vaga1BaudRate
        OtvoriVaga1 = mVaga.OtvoriPort()
        Application.DoEvents()

        If OtvoriVaga1 Then
            bTimer1.Interval = 3000
            bTimer1.Enabled = True
            bTimer1.Start()
        End If
    End Function

    ''' <summary>
    ''' Same as OtvoriVaga1 but for scale 2. It uses the second port, substring settings and baud
    ''' rate, and timer bTimer2.
    ''' </summary>
    Private Function OtvoriVaga2() As Boolean
        OtvoriVaga2 = False
        StrPoc = StrPoc2
        StrDolz = StrDolz2
        ' This state is cleared before the port opens.
        Procitano = False
        StarStr = ""
        PrimenString = ""
        BrojacVaga = 0

        mVaga.Port = Vaga2Com
        mVaga.BaudRate = Vaga2BaudRate
        OtvoriVaga2 = mVaga.OtvoriPort()
        Application.DoEvents()

        If OtvoriVaga2 Then
            bTimer2.Interval = 3000
            bTimer2.Enabled = True
            bTimer2.Start()
        End If
    End Function


    ''' <summary>
    ''' Runs for each frame received from the scale. A frame that differs from the last remembered
    ''' one and holds a positive weight becomes the new reference and resets the counter. Any other
    ''' frame, a repeat or a zero weight, raises the counter. With KolkuStabilno 20, one new frame
    ''' followed by 20 repeats sets Procitano and stores the weight.
    ''' </summary>
    Private Sub Vaga_ProcitanaVrednost(ByVal Vrednost As String) Handles mVaga.PrimenaVrednost
        PrimenString = Vrednost
        ' With StrPoc 5 and StrDolz 8 this takes characters 5 to 12. A frame shorter than 13
        ' characters is skipped.
        If PrimenString.Length < StrPoc + StrDolz Then Exit Sub
        Dim WTezina As Decimal = Konv.ObjVoDec(PrimenString.Substring(StrPoc, StrDolz))
        If PrimenString <> StarStr AndAlso WTezina > 0 Then
            StarStr = PrimenString
            BrojacVaga = 0
        Else
            BrojacVaga = BrojacVaga + 1
        End If

        If BrojacVaga >= KolkuStabilno Then
            Procitano = True
            wProcitano = WTezina
        End If
        ' Lets queued messages run while frames keep arriving.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Closes the port in case it was left open, opens scale 1, then spins on DoEvents. The loop
    ''' ends when a stable weight is read or the timer tick disables bTimer1. Without the DoEvents
    ''' pumping, neither the timer tick nor the frame handler could run. It returns 0 when no stable
    ''' weight arrived within three seconds or an error occurred.
    ''' </summary>
    Public Function ZemiTezinaOdVagaPort1() As Decimal
        Dim Sekoj As Boolean = True
        wProcitano = 0
        Try
            mVaga.ZatvoriPort()
            If OtvoriVaga1() Then
                While (Procitano = False) AndAlso (bTimer1.Enabled = Sekoj)
                    Application.DoEvents()
                End While
            End If
            ' Cleared so the next call does not see this read as already finished.
            Procitano = False
            mVaga.ZatvoriPort()
        Catch exc As Exception
            Try
                mVaga.ZatvoriPort()
            Catch exc1 As Exception
            End Try
            MessageBox.Show(exc.Message)

        End Try

        Return wProcitano
    End Function
    ''' <summary>
    ''' Mirror of ZemiTezinaOdVagaPort1 for scale 2. It ends on bTimer2 instead of bTimer1.
    ''' </summary>
    Public Function ZemiTezinaOdVagaPort2() As Decimal
        Dim Sekoj As Boolean = True
        wProcitano = 0
        Try
            mVaga.ZatvoriPort()
            If OtvoriVaga2() Then
                While (Procitano = False) AndAlso (bTimer2.Enabled = Sekoj)
                    Application.DoEvents()
                End While
            End If
            Procitano = False
            mVaga.ZatvoriPort()
        Catch exc As Exception
            Try
                mVaga.ZatvoriPort()
            Catch exc1 As Exception
            End Try
            MessageBox.Show(exc.Message)


        End Try

        Return wProcitano
    End Function

    ''' <summary>
    ''' Disabling the timer is the signal the wait loop in ZemiTezinaOdVagaPort1 checks to give up.
    ''' </summary>
    Private Sub bTimer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer1.Tick
        bTimer1.Stop()
        bTimer1.Enabled = (False)
    End Sub

    Private Sub bTimer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer2.Tick
        bTimer2.Stop()
        bTimer2.Enabled = (False)
    End Sub
End Class


Public Class BzPodelArtKomUsl
    ''' <summary>
    ''' One condition row. Sifra_Kanal 0 acts as a wildcard channel in the lookups below. An empty
    ''' PodelbiArtKomerc marks a default row.
    ''' </summary>
    Public Structure PodelArtKomUslPolinja
        Public Sifra_Kanal As Integer
        Public Sifra_Kup As String
        Public PodelbiKupKomerc As String
        Public Sifra_Art As String
        Public PodelbiArtKomerc As String
        Public UcesDef As Decimal
        Public UcesMax As Decimal
        Public Cena As Decimal
        Public Pakuv As Decimal
    End Structure

    Public Enum PodrPodelArtKomUsl
        Nema = 0
        PodelbiArtKomerc_SifraKanal = 1
    End Enum

    Public Enum TipPodelArtKomUsl
        Nema = 0
        PodelbiArt_Kanal = 1
    End Enum

    Public bKomercUslTip As TipPodelArtKomUsl
    ''' <summary>
    ''' Rows with an article group, searched by customer or by channel and group. The matching
    ''' counts below hold the highest used index, where -1 means empty.
    ''' </summary>
    Public bacKomercUslPrior() As PodelArtKomUslPolinja
    Public bacKomercUslDef() As PodelArtKomUslPolinja
    Private bKolkuUslPrior As Integer = -1
    Private bKolkuUslDef As Integer = -1
    Private EdnasProcitano As Boolean = False
    ''' <summary>
    ''' Fallback discounts set by NajdiRabat_Def and reused by NajdiRabat_Seopf_Kanal_Podel when no
    ''' row matches or a matched row holds a negative value.
    ''' </summary>
    Private bDefUces As Decimal = -1
    Private bMaxUces As Decimal = -1

    ''' <summary>
    ''' Copies one reader row into the structure, trimming the text columns. The decimal columns go
    ''' through a string conversion first.
    ''' </summary>
    Private Shared Sub DodeliPolinja(ByRef PodelArtKomUslSite As PodelArtKomUslPolinja, ByVal SqlRead As SqlDataReader)
        PodelArtKomUslSite.Sifra_Kanal = Konv.ObjVoInt(SqlRead("Sifra_Kanal"))
        PodelArtKomUslSite.Sifra_Kup = Konv.ObjVoStr(SqlRead("Sifra_Kup")).Trim()
        PodelArtKomUslSite.PodelbiKupKomerc = Konv.ObjVoStr(SqlRead("PodelKupKomerc")).Trim()
        PodelArtKomUslSite.Sifra_Art = Konv.ObjVoStr(SqlRead("Sifra_Art")).Trim()
        PodelArtKomUslSite.PodelbiArtKomerc = Konv.ObjVoStr(SqlRead("PodelArtKomerc")).Trim()
        PodelArtKomUslSite.UcesDef = Konv.ObjVoDec(Konv.ObjVoStr(SqlRead("UcesDef")))
        PodelArtKomUslSite.UcesMax = Konv.ObjVoDec(Konv.ObjVoStr(SqlRead("UcesMax")))
        PodelArtKomUslSite.Cena = Konv.ObjVoDec(Konv.ObjVoStr(SqlRead("Cena")))
    End Sub

    ''' <summary>
    ''' This returns the index of the last row read, which is -1 when there are no rows and -2 on an
    ''' error. The array grows by one element per row.
    ''' </summary>
    Private Shared Function ZemiSiteSite(ByRef PodelArtKomUslSite() As PodelArtKomUslPolinja, ByVal KoePodr As PodrPodelArtKomUsl) As Integer
        Dim Vkupno As Integer = -1
        Dim Cmd As New SqlCommand()
        With Cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "SP_PodigniPodelArtKomUsl"
        End With

        Try
            Dim rRead As SqlDataReader = Cmd.ExecuteReader()
            Vkupno = -1
            While rRead.Read()
                Vkupno = Vkupno + 1
                ReDim Preserve PodelArtKomUslSite(Vkupno)
                DodeliPolinja(PodelArtKomUslSite(Vkupno), rRead)
            End While

            rRead.Close()
        Catch Ex As Exception
            PodelArtKomUslSite = Nothing
            Vkupno = -2
            MessageBox.Show(Ex.Message)
        End Try


        Return Vkupno
    End Function

    Public Sub ProcitajKomercUsl()
        ' The flag is set before loading, so an empty load is not retried for this
        ' instance. A failed load clears the flag again.
        If EdnasProcitano Then Exit Sub
        EdnasProcitano = True
        ' The type comes from a program parameter and is compared trimmed and upper-cased. Only
        ' PODELART_KANAL loads rows. An empty or unknown value leaves the type at Nema, which
        ' makes every lookup return False.
        Dim sTip As String = TekParam.ZemiStr("Komerc_Usl_Tip").Trim().ToUpper()
        bKomercUslTip = TipPodelArtKomUsl.Nema
        If sTip = "" Then Exit Sub

        Dim PodelArtKomUslSite() As PodelArtKomUslPolinja = Nothing
        If sTip = "PODELART_KANAL" Then
            bKomercUslTip = TipPodelArtKomUsl.PodelbiArt_Kanal
            If ZemiSiteSite(PodelArtKomUslSite, PodrPodelArtKomUsl.PodelbiArtKomerc_SifraKanal) = -2 Then EdnasProcitano = False
            bKolkuUslPrior = -1
            bKolkuUslDef = -1
            ' Redimming to 0 To -1 produces empty arrays. The lookup loops running from 0 to -1
            ' then do nothing when no rows fall into a group.
            ReDim bacKomercUslPrior(0 To bKolkuUslPrior)
            ReDim bacKomercUslDef(0 To bKolkuUslDef)
            Dim i As Integer
            Dim j As Integer
            If Not (PodelArtKomUslSite Is Nothing) Then
                ' Rows are split by whether they carry an article group, and they keep the order
                ' the stored procedure returned. That order decides which row wins in the
                ' first-match lookups.
                For i = 0 To PodelArtKomUslSite.Length - 1
                    j = i
                    If PodelArtKomUslSite(j).PodelbiArtKomerc <> "" Then
                        bKolkuUslPrior = bKolkuUslPrior + 1
                        ReDim Preserve bacKomercUslPrior(0 To bKolkuUslPrior)
                        bacKomercUslPrior(bKolkuUslPrior) = PodelArtKomUslSite(i)
                    Else
                        bKolkuUslDef = bKolkuUslDef + 1
                        ReDim Preserve bacKomercUslDef(0 To bKolkuUslDef)
                        bacKomercUslDef(bKolkuUslDef) = PodelArtKomUslSite(i)
                    End If
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' True once a recognised condition type was set, even if the load produced no rows.
    ''' </summary>
    Public ReadOnly Property ImaUslovi() As Boolean
        Get
            If bKomercUslTip = BzPodelArtKomUsl.TipPodelArtKomUsl.Nema Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Resets the fallbacks to -1, then takes the first default row whose channel equals the
    ''' integer parsed from wKojaCena or is 0. That row's values become both the result and the
    ''' fallbacks for NajdiRabat_Seopf_Kanal_Podel. The fallbacks stay -1 when nothing matches.
    ''' </summary>
    Public Function NajdiRabat_Def(ByVal wKojaCena As String, ByRef wUces As Decimal) As Boolean
        bMaxUces = -1
        bDefUces = -1
        wUces = bDefUces
        If bKomercUslTip = BzPodelArtKomUsl.TipPodelArtKomUsl.Nema Then Return False
        wKojaCena = wKojaCena.Trim()
        If wKojaCena = "" Then Return False
        Dim i, w As Integer
        Dim wKanal As Integer = Konv.TxtVoInt(wKojaCena)
        Dim j As Integer
        For i = 0 To bKolkuUslDef
            j = i
            w = bacKomercUslDef(j).Sifra_Kanal
            If w = wKanal OrElse w = 0 Then
                bMaxUces = bacKomercUslDef(j).UcesMax
                bDefUces = bacKomercUslDef(j).UcesDef
                wUces = bDefUces
                Return True
            End If
        Next i

        Return False
    End Function
    ''' <summary>
    ''' Searches the article-group rows for the first one whose channel matches or is 0 and whose
    ''' group matches wPodelArt.
    ''' </summary>
    Private Function NajdiRabat_Kanal_Podel(ByVal wKojaCena As String, ByVal wPodelArt As String, ByVal wPodelArtPocnuvaSo As Boolean, ByRef wDefUces As Decimal, ByRef wMaxUces As Decimal) As Boolean
        wMaxUces = -1
        wDefUces = -1
        If bKomercUslTip = BzPodelArtKomUsl.TipPodelArtKomUsl.Nema Then Return False
        wKojaCena = wKojaCena.Trim()
        If wKojaCena = "" Then Return False
        Dim i, w As Integer
        Dim wKanal As Integer = Konv.TxtVoInt(wKojaCena)

        Dim j As Integer
        For i = 0 To bKolkuUslPrior
            j = i
            w = bacKomercUslPrior(j).Sifra_Kanal
            If w = wKanal OrElse w = 0 Then
                ' AndAlso binds tighter than OrElse, so a row matches by prefix only when
                ' wPodelArtPocnuvaSo is set, and always by exact equality. For example, group 4012
                ' matches a row for 40 only in prefix mode.
                If wPodelArtPocnuvaSo AndAlso wPodelArt.StartsWith(bacKomercUslPrior(j).PodelbiArtKomerc) OrElse wPodelArt = bacKomercUslPrior(j).PodelbiArtKomerc Then
                    wMaxUces = bacKomercUslPrior(j).UcesMax
                    wDefUces = bacKomercUslPrior(j).UcesDef
                    Return True
                End If

            End If
        Next i

        Return False
    End Function

    ''' <summary>
    ''' Like NajdiRabat_Kanal_Podel, but it matches the customer code exactly and ignores the
    ''' channel. The code is only trimmed for the blank check, not for the comparison.
    ''' </summary>
    Private Function NajdiRabat_ZaKupuv(ByVal wSifKup As String, ByVal wPodelArt As String, ByVal wPodelArtPocnuvaSo As Boolean, ByRef wDefUces As Decimal, ByRef wMaxUces As Decimal) As Boolean
        wMaxUces = -1
        wDefUces = -1
        If bKomercUslTip = BzPodelArtKomUsl.TipPodelArtKomUsl.Nema Then Return False
        If wSifKup.Trim() = "" Then Return False
        Dim i, j As Integer
        For i = 0 To bKolkuUslPrior
            j = i
            If wSifKup = bacKomercUslPrior(j).Sifra_Kup Then
                If wPodelArtPocnuvaSo AndAlso wPodelArt.StartsWith(bacKomercUslPrior(j).PodelbiArtKomerc) OrElse wPodelArt = bacKomercUslPrior(j).PodelbiArtKomerc Then
                    wMaxUces = bacKomercUslPrior(j).UcesMax
                    wDefUces = bacKomercUslPrior(j).UcesDef
                    Return True
                End If
            End If
        Next i

        Return False
    End Function
    ''' <summary>
    ''' Tries in order: customer-specific rows, then channel rows, then the fallbacks left by the
    ''' last NajdiRabat_Def call. Once a condition type is set, it returns True in every branch, so
    ''' callers must check the returned values for -1. An empty wPodelArt goes straight to the
    ''' fallbacks.
    ''' </summary>
    Public Function NajdiRabat_Seopf_Kanal_Podel(ByVal wKojaCena As String, ByVal wPodelArt As String, ByVal wPodelArtPocnuvaSo As Boolean, ByRef wDefUces As Decimal, ByRef wMaxUces As Decimal, ByVal wSifKup As String) As Boolean
        wDefUces = -1
        wMaxUces = -1
        If bKomercUslTip = BzPodelArtKomUsl.TipPodelArtKomUsl.Nema Then Return False
        If wPodelArt <> "" AndAlso NajdiRabat_ZaKupuv(wSifKup, wPodelArt, wPodelArtPocnuvaSo, wDefUces, wMaxUces) Then
            If wDefUces < 0 Then
                wDefUces = bDefUces
            End If
            If wMaxUces < 0 Then
                wMaxUces = bMaxUces
            End If

            Return True

        ElseIf wPodelArt <> "" AndAlso NajdiRabat_Kanal_Podel(wKojaCena, wPodelArt, wPodelArtPocnuvaSo, wDefUces, wMaxUces) Then
            If wDefUces < 0 Then wDefUces = bDefUces
            If wMaxUces < 0 Then wMaxUces = bMaxUces

            'privilegina divizija
            If wDefUces > 0 AndAlso TekParam.KojaFirma = "CALNOREL" AndAlso wPodelArt.StartsWith("40") AndAlso PrivilRegion(wSifKup) AndAlso TekParam.SladSkDali = "D" Then
                wDefUces = 25
                wMaxUces = 25
            End If

            Return True
        Else
            wDefUces = bDefUces
            wMaxUces = bMaxUces
            Return True
        End If
    End Function

    ''' <summary>
    ''' Loads the existing customer record and reads its region code. If the load fails, the region
    ''' stays 0 and the result is False.
    ''' </summary>
    Private Function PrivilRegion(ByVal wSifKup As String) As Boolean
        Dim bkom As New BazaKomint
        Dim Reg As Integer = 0
        Dim Greski1 As Greski = Nothing
        If bkom.Podigni(wSifKup, PodigniOpcii.Postoecki, Greski1) Then
            Reg = Konv.TxtVoInt(bkom.Sifra_Reg)
        End If

        If Reg = 1 OrElse Reg = 2 OrElse Reg = 3 OrElse Reg = 4 Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Fetches a single condition by channel and article group. It fills the structure and returns
    ''' True only when a row comes back. When nothing is found, or an error is reported in a message
    ''' box, it returns False and leaves the structure unchanged.
    ''' </summary>
    Public Shared Function ZemiStrEdenPoPodelArt(ByVal Sifra_Kanal As Integer, ByVal PodelbiArtKomerc As String, ByRef PodelArtKomUslEden As PodelArtKomUslPolinja) As Boolean
        ZemiStrEdenPoPodelArt = False
        Dim Cmd As New SqlCommand()
        With Cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_EdnaPodelArtKomUsl"

            .Parameters.Add(New SqlParameter("@Sifra_Kanal", Sifra_Kanal))
            .Parameters.Add(New SqlParameter("@PodelArtKomerc", PodelbiArtKomerc))
        End With

        Try
            Dim rRead As SqlDataReader = Cmd.ExecuteReader(CommandBehavior.SingleRow)
            If rRead.Read() = False Then
                ZemiStrEdenPoPodelArt = False
            Else
                DodeliPolinja(PodelArtKomUslEden, rRead)
                ZemiStrEdenPoPodelArt = True
            End If
            rRead.Close()

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as ZemiStrEdenPoPodelArt, but the row is looked up by channel and customer code.
    ''' </summary>
    Public Shared Function ZemiStrEdenPoKup(ByVal Sifra_Kanal As Integer, ByVal Sifra_Kup As String, ByRef PodelArtKomUslEden As PodelArtKomUslPolinja) As Boolean
        ZemiStrEdenPoKup = False

        Dim Cmd As New SqlCommand()
        With Cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_EdnaPodelArtKomUslKup"

            .Parameters.Add(New SqlParameter("@Sifra_Kanal", Sifra_Kanal))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", Sifra_Kup))
        End With

        Try
            Dim rRead As SqlDataReader = Cmd.ExecuteReader(CommandBehavior.SingleRow)
            If rRead.Read() = False Then
                ZemiStrEdenPoKup = False
            Else
                DodeliPolinja(PodelArtKomUslEden, rRead)
                ZemiStrEdenPoKup = True
            End If
            rRead.Close()

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        End Try

    End Function

End Class

''' <summary>
''' The list expands when entered or clicked and collapses to one line on double-click, Enter,
''' validation or focus. The overrides do not call the base methods, so the matching events are not
''' raised to handlers on this control.
''' </summary>
Public Class CheckListBox
    Inherits System.Windows.Forms.CheckedListBox

    Private bDelOdKluc As Boolean = False

    Public Sub New()
        BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Chr(13) is the Enter key, which collapses the list like a double-click.
        If e.KeyChar = Chr(13) Then
            OnDoubleClick(e)
        End If
    End Sub

    Private Function ListBoxVoRed() As Boolean
        Return True
    End Function

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        ' Uses 15 pixels per item, capped at 10 items. For example, 4 items give 60, an empty list
        ' still gets 15, and 12 items give 150 with the scroll bar.
        If Me.Items.Count <= 10 Then
            Height = Math.Max(Me.Items.Count, 1) * 15
        Else
            Height = 150
        End If

        ScrollAlwaysVisible = True
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        OnEnter(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        ' Collapses to 20 pixels and scrolls so the selected item is the one still visible.
        Me.Height = 20
        TopIndex = SelectedIndex
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        OnDoubleClick(e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        OnDoubleClick(e)
    End Sub

    Public Property DelOdKluc() As Boolean
        Get
            Return bDelOdKluc
        End Get

        Set(ByVal data As Boolean)
            bDelOdKluc = data
        End Set

    End Property

End Class

Public Class BrzProdMest
    ''' <summary>
    ''' Opens the sales-point balance pop-up over the given form.
    ''' </summary>
    Public Shared Sub PrikaziSaldo(ByVal VoForma As System.Windows.Forms.Form)
        Dim NovaPopUp As New NasPanelPopUpProdMest(VoForma, 5, 100, Nothing, Nothing, True)
        NovaPopUp.Aktiviraj()
    End Sub
End Class

Public Class BrzKomint
    ''' <summary>
    ''' Opens the customer balance pop-up over the given form. The arguments are the same as in
    ''' BrzProdMest.PrikaziSaldo.
    ''' </summary>
    Public Shared Sub PrikaziSaldo(ByVal VoForma As System.Windows.Forms.Form)
        Dim NovaPopUp As New NasPanelPopUpKomint(VoForma, 5, 100, Nothing, Nothing, True)
        NovaPopUp.Aktiviraj()
    End Sub
End Class
