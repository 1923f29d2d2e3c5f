''' <summary>
''' Reads a weight from a scale over a serial port, using the port, baud rate, divisor, field
''' position and frame characters loaded from VagaKonfig.xml in the constructor. ZemiTezinaOdVaga
''' opens the port through Otvori, takes one frame from ZemiOdSer, cuts out the numeric field,
''' scales it and closes the port, so every reading is a full open-read-close cycle. Open, close and
''' read errors are raised through SeriskiGreska, and open and read errors are also kept in Greska.
''' </summary>
Public Class SeriskiOdVagaZV
    Public Event PrimenString(ByVal pProcitano As String)
    Public Event Stabilno()
    Public Event SeriskiGreska(ByVal pGreska As String)
    Private Seriski As Rs232OdVagaZV
    Private sGreska As String

    Private Com1 As Integer = 1
    Private BaudRate As Integer = 9600
    Private DeliSo As Decimal = 1
    Private StrPoc1 As Integer = 1
    Private StrDolz1 As Integer = 6

    Private ChrPocetok As Integer = 13
    Private ChrKraj As Integer = 3

    Public Sub New()

        Dim iVal As Integer

        Seriski = New Rs232OdVagaZV

        iVal = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "Vaga1ComPort"))
        ' A missing or zero setting converts to 0, which equals Nothing for Integer, so the
        ' default port is kept.
        If iVal <> Nothing Then Com1 = iVal

        iVal = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "Vaga1StrPoc"))
        ' Unlike the other settings, the start index is taken as read, so a missing value gives 0.
        StrPoc1 = iVal

        iVal = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "Vaga1StrDolz"))
        If iVal <> Nothing Then StrDolz1 = iVal

        iVal = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "VagaBaudRate"))
        If iVal <> Nothing Then BaudRate = iVal

        Dim dVal As Decimal = Konv.ObjVoDec(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "DeliSo"))
        ' The divisor may be fractional, and 0 keeps 1.
        If dVal <> 0 Then DeliSo = dVal

        iVal = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "ChrPocetok"))
        If iVal <> Nothing Then ChrPocetok = Konv.ObjVoInt(iVal)

        iVal = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaKonfig, "VagaKonfig.xml", "ChrKraj"))
        If iVal <> Nothing Then ChrKraj = Konv.ObjVoInt(iVal)

    End Sub

    Public Sub Otvori()
        Try
            ' Closing first means a call on an already open port still goes through a fresh Open,
            ' with 8 data bits, no parity and one stop bit.
            Seriski.Close()
            Seriski.Open(Com1, BaudRate, 8, Rs232OdVagaZV.DataParity.Parity_None, Rs232OdVagaZV.DataStopBit.StopBit_1, 10)
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub

    Public Sub Zatvori()
        Try
            Seriski.Close()
        Catch ex As Exception
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Greska() As String
        Get
            Return sGreska
        End Get
    End Property

    Public Function DaliOtvCom() As Boolean
        Return Seriski.IsOpen
    End Function

    Private Function ZemiOdSer() As String

        Dim b As Boolean = True, str As String = ""
        Dim c As Char
        Dim samoZedno As Boolean = False

        Try
            ' Bytes are read one at a time. Collecting starts at ChrPocetok, and a frame ends at
            ' ChrKraj. Carriage returns are never kept, so with the default start of 13 the start
            ' byte is dropped, while the end byte is appended. If Read returns -1 first, the
            ' function returns Nothing.
            While Seriski.Read(1) <> -1
                c = Chr(Seriski.InputStream(0))

                If c = Chr(ChrPocetok) Then
                    samoZedno = True
                End If

                If (samoZedno = b) AndAlso (c <> ControlChars.Cr) Then
                    str = str & c
                End If

                If c = Chr(ChrKraj) Then
                    samoZedno = False
                    If str <> "" Then
                        Application.DoEvents()
                        Return str
                    End If
                End If

            End While
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try

    End Function

    Public Function ZemiTezinaOdVaga() As Decimal
        Dim str As String = ""
        Me.Otvori()
        Dim rez As Decimal
        Try
            str = ZemiOdSer()

            ' For example, a field of 001250 with DeliSo 100 gives 12.5. A Nothing or too short
            ' frame throws here, and the result stays 0.
            rez = Konv.ObjVoDec(str.Substring(StrPoc1, StrDolz1)) / DeliSo

            Application.DoEvents()

            If rez < 0 Then rez = 0
        Catch ex As Exception
            Me.Zatvori()
            Application.DoEvents()

        End Try
        Me.Zatvori()
        Application.DoEvents()
        Return rez
    End Function


End Class
