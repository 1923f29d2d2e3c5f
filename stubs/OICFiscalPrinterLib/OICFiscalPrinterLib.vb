' Stand-in for OICFiscalPrinterLib, the fiscal-printer driver (a COM component, OICFiscalPrinter)
' that 002_WTrgP (IzvFiscDuna.vb) drives for the "Duna" printers. No printer is attached here: this
' class plays the printer. It keeps the open receipt (sale or storno), the day's totals per tax
' group, the receipt and daily-report counters, and answers each call True or False as the driver
' does. Tax groups are the letters A to F. A receipt closes when the payment covers its total
' (plus the increment); the daily report (Z) prints and clears the day's totals.
' Each call is appended with its arguments and answer to a log file, followed by the lines the
' printer would have printed (marked "|"). Settings, read from environment variables:
'  - OICFISCAL_LOG: the log file; default OICFiscalPrinterLib.log in the folder of
'    OICFiscalPrinterLib.dll. The printer's memory is kept between runs in a file beside it with
'    the extension .stanje.
'  - OICFISCAL_PORT: the port the printer is attached to (default COM1). Activating the driver
'    on another port fails.
Imports System.Globalization
Imports System.IO

Namespace OICFiscalPrinterLib

    Public Enum OICFPReceiptType
        fprtFiscalStorno = 1
    End Enum

    Public Enum OICFPReceiptMode
        fprmNormal = 0
    End Enum

    Public Enum OICFPDiscountType
        fptIncrement = 0
    End Enum

    Public Class OICFiscalPrinter

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Const Grupi As String = "ABCDEF"

        Private wAktiven As Boolean
        Private Stanje As New Dictionary(Of String, String)
        Private Otvorena As String = ""             ' "", "S" sale or "R" storno (return)
        Private Stavki As New List(Of String)
        Private Zbir As New Dictionary(Of Char, Decimal)

        Public Property PortName As String = ""
        Public Property PrinterDriver As String = ""

        ''' <summary>Connects to the printer on PortName (True) or lets it go (False).</summary>
        Public Property Active As Boolean
            Get
                Return wAktiven
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    Dim Porta As String = Environment.GetEnvironmentVariable("OICFISCAL_PORT")
                    If Porta = "" Then Porta = "COM1"
                    If Not String.Equals(PortName, Porta, StringComparison.OrdinalIgnoreCase) Then
                        Zapis("Active = True na " & PortName & " (" & PrinterDriver & "): nema printer")
                        Throw New IOException("Fiskalniot printer ne odgovara na " & PortName)
                    End If
                    Procitaj()
                    Zapis("Active = True na " & PortName & " (" & PrinterDriver & ")")
                Else
                    Zapis("Active = False")
                End If
                wAktiven = value
            End Set
        End Property

        Public Function OpenReceipt() As Boolean
            Return Otvori("S", "OpenReceipt()")
        End Function

        Public Function OpenReceiptEx(ByVal ReceiptType As OICFPReceiptType, ByVal Mode As OICFPReceiptMode, ByVal Operator_ As Integer) As Boolean
            Return Otvori(If(ReceiptType = OICFPReceiptType.fprtFiscalStorno, "R", "S"), "OpenReceiptEx(" & ReceiptType.ToString & ", " & Mode.ToString & ", " & Operator_ & ")")
        End Function

        Private Function Otvori(ByVal Vid As String, ByVal Povik As String) As Boolean
            If Not wAktiven OrElse Otvorena <> "" Then Return Odgovor(Povik, False, If(wAktiven, "veke ima otvorena smetka", "drajverot ne e aktiven"))
            Otvorena = Vid
            Stavki.Clear()
            Zbir.Clear()
            Return Odgovor(Povik, True, "", If(Vid = "R", "STORNO SMETKA", "FISKALNA SMETKA") & " BR. " & (Broj("BrSmetka") + 1))
        End Function

        ''' <summary>Cancels the open receipt, if there is one.</summary>
        Public Function AbortReceipt() As Boolean
            If Otvorena = "" Then Return Odgovor("AbortReceipt()", False, "nema otvorena smetka")
            Otvorena = ""
            Return Odgovor("AbortReceipt()", True, "", "SMETKATA E PONISTENA")
        End Function

        ''' <summary>
        ''' Adds an item: the amount must be price times quantity (to the cent). A sale takes a
        ''' positive quantity; a storno takes either sign and counts it as returned.
        ''' </summary>
        Public Function ReceiptItem(ByVal Name As String, ByVal TaxGroup As String, ByVal Price As Decimal, ByVal Quantity As Decimal, ByVal Unit As String, ByVal Amount As Decimal) As Boolean
            Dim Povik As String = "ReceiptItem(""" & Name & """, " & TaxGroup & ", " & Br(Price) & ", " & Br(Quantity) & ", " & Unit & ", " & Br(Amount) & ")"
            If Otvorena = "" Then Return Odgovor(Povik, False, "nema otvorena smetka")
            If TaxGroup.Length <> 1 OrElse Grupi.IndexOf(TaxGroup.ToUpperInvariant) < 0 Then Return Odgovor(Povik, False, "nepoznata danocna grupa")
            If Price <= 0 OrElse Quantity = 0 OrElse (Otvorena = "S" AndAlso Quantity < 0) Then Return Odgovor(Povik, False, "pogresna cena ili kolicina")
            If Math.Abs(Math.Abs(Amount) - Math.Round(Price * Math.Abs(Quantity), 2)) > 0.01D Then Return Odgovor(Povik, False, "iznosot ne e cena x kolicina")
            Dim G As Char = Char.ToUpperInvariant(TaxGroup(0))
            Dim Iznos As Decimal = Math.Round(Price * Math.Abs(Quantity), 2)
            If Not Zbir.ContainsKey(G) Then Zbir(G) = 0
            Zbir(G) += Iznos
            Dim Red As String = Name & " " & Br(Math.Abs(Quantity)) & " " & Unit & " x " & Br(Price) & " = " & Br(Iznos) & " " & G
            Stavki.Add(Red)
            Return Odgovor(Povik, True, "", Red)
        End Function

        ''' <summary>Pays and closes the receipt; False (receipt stays open) while the payment is short.</summary>
        Public Function CloseReceipt(ByVal Payment As Decimal, ByVal Total As Decimal, ByVal Discount As Decimal, ByVal DiscountType As OICFPDiscountType) As Boolean
            Dim Povik As String = "CloseReceipt(" & Br(Payment) & ", " & Br(Total) & ", " & Br(Discount) & ", " & DiscountType.ToString & ")"
            If Otvorena = "" Then Return Odgovor(Povik, False, "nema otvorena smetka")
            If Stavki.Count = 0 Then Return Odgovor(Povik, False, "smetkata nema stavki")
            Dim Vkupno As Decimal = 0
            For Each Par As KeyValuePair(Of Char, Decimal) In Zbir
                Vkupno += Par.Value
            Next
            Vkupno += Discount
            If Payment < Vkupno Then Return Odgovor(Povik, False, "platenoto " & Br(Payment) & " e pomalku od " & Br(Vkupno))
            Dim Pec As New List(Of String)
            For Each Par As KeyValuePair(Of Char, Decimal) In Zbir
                Dim Kl As String = If(Otvorena = "R", "Storno", "Promet") & Par.Key
                Stanje(Kl) = (Dec(Kl) + Par.Value).ToString(Inv)
                Pec.Add("DDV " & Par.Key & ": " & Br(Par.Value))
            Next
            If Discount <> 0 Then Pec.Add("ZGOLEMUVANJE: " & Br(Discount))
            Pec.Add("VKUPNO: " & Br(Vkupno))
            Pec.Add("PLATENO: " & Br(Payment) & "  KUSUR: " & Br(Payment - Vkupno))
            Stanje("BrSmetka") = (Broj("BrSmetka") + 1).ToString(Inv)
            Stanje("SmetkiDenes") = (Broj("SmetkiDenes") + 1).ToString(Inv)
            Otvorena = ""
            Zapisi()
            Return Odgovor(Povik, True, "", Pec.ToArray)
        End Function

        ''' <summary>The daily (Z) report: prints the day's totals per tax group, then clears them.</summary>
        Public Function DailyReport() As Boolean
            If Not wAktiven OrElse Otvorena <> "" Then Return Odgovor("DailyReport()", False, If(wAktiven, "ima otvorena smetka", "drajverot ne e aktiven"))
            Dim Pec As New List(Of String)
            Pec.Add("DNEVEN IZVESTAJ Z BR. " & (Broj("BrZ") + 1) & "  " & Date.Now.ToString("dd.MM.yyyy HH:mm", Inv))
            Dim Promet As Decimal = 0, Storno As Decimal = 0
            For Each G As Char In Grupi
                Pec.Add("PROMET " & G & ": " & Br(Dec("Promet" & G)) & "  STORNO " & G & ": " & Br(Dec("Storno" & G)))
                Promet += Dec("Promet" & G)
                Storno += Dec("Storno" & G)
                Stanje.Remove("Promet" & G)
                Stanje.Remove("Storno" & G)
            Next
            Pec.Add("VKUPNO PROMET: " & Br(Promet) & "  VKUPNO STORNO: " & Br(Storno) & "  SMETKI: " & Broj("SmetkiDenes"))
            Stanje("SmetkiDenes") = "0"
            Stanje("BrZ") = (Broj("BrZ") + 1).ToString(Inv)
            Zapisi()
            Return Odgovor("DailyReport()", True, "", Pec.ToArray)
        End Function

        ' ---------------------------------------------------------------- helpers

        Private Function Odgovor(ByVal Povik As String, ByVal Rez As Boolean, ByVal Pricina As String, ByVal ParamArray Pecati() As String) As Boolean
            Zapis(Povik & " = " & Rez.ToString & If(Pricina <> "", " (" & Pricina & ")", ""))
            For Each Linija As String In Pecati
                Zapis("| " & Linija)
            Next
            Return Rez
        End Function

        Private Function Broj(ByVal Kluc As String) As Integer
            If Not Stanje.ContainsKey(Kluc) Then Return 0
            Return Integer.Parse(Stanje(Kluc), Inv)
        End Function

        Private Function Dec(ByVal Kluc As String) As Decimal
            If Not Stanje.ContainsKey(Kluc) Then Return 0
            Return Decimal.Parse(Stanje(Kluc), Inv)
        End Function

        Private Shared Function Br(ByVal Vr As Decimal) As String
            Return Vr.ToString("0.00", Inv)
        End Function

        Private Shared Function PatekaLog() As String
            Dim Pateka As String = Environment.GetEnvironmentVariable("OICFISCAL_LOG")
            If Pateka <> "" Then Return Pateka
            Return Path.Combine(Path.GetDirectoryName(GetType(OICFiscalPrinter).Assembly.Location), "OICFiscalPrinterLib.log")
        End Function

        Private Shared Sub Zapis(ByVal Tekst As String)
            File.AppendAllText(PatekaLog(), Date.Now.ToString("yyyy-MM-dd HH:mm:ss", Inv) & " " & Tekst & Environment.NewLine)
        End Sub

        ''' <summary>The printer's memory: "Kluc=Vrednost" lines.</summary>
        Private Sub Procitaj()
            Stanje.Clear()
            Dim Pateka As String = Path.ChangeExtension(PatekaLog(), ".stanje")
            If Not File.Exists(Pateka) Then Return
            For Each Linija As String In File.ReadAllLines(Pateka)
                Dim i As Integer = Linija.IndexOf("="c)
                If i > 0 Then Stanje(Linija.Substring(0, i)) = Linija.Substring(i + 1)
            Next
        End Sub

        Private Sub Zapisi()
            Dim Linii As New List(Of String)
            For Each Par As KeyValuePair(Of String, String) In Stanje
                Linii.Add(Par.Key & "=" & Par.Value)
            Next
            File.WriteAllLines(Path.ChangeExtension(PatekaLog(), ".stanje"), Linii.ToArray())
        End Sub

    End Class

End Namespace
