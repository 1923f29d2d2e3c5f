' Stand-in for FiscProj, the fiscal-printer driver (a COM component, FiscProj.Fisc with the coclass
' FiscProj.FiscClass) that 001_wFiscP (ModPoc.vb) and 002_WTrgP (IzvFiscPrn.vb) drive over a COM
' port. No printer is attached here: this class plays the printer. It keeps the open receipt, the
' daily totals, the receipt and Z-report counters, the fiscal memory (one record per Z report), the
' header lines and the printer clock, and answers each call in the form the callers parse:
'  - status: 6 characters, one per status byte. Byte 1 bit 3 = a storno receipt is open; byte 2
'    bit 3 = a receipt is open, bit 0 = no paper; byte 1 bit 1 = the command is not allowed now;
'    byte 0 bit 0 = syntax error (bad argument), bit 1 = unknown command. Unlike the device, bit 7
'    is left clear, because Mono's Asc() gives 63 for characters 0x80-0x9F.
'  - payment replies "D,<still owed>" or "R,<change>", amounts with a dot, e.g. "D,40.00".
'  - "LT" (command 76, option T) replies "o,nnnn,aaaaaaaaaa,pppppppppp": open flag, item count,
'    total and paid amount in hundredths.
'  - the clock as "dd-MM-yy HH:mm:ss"; Namesti_DatumCas takes "dd-MM-yy" and "HH:mm[:ss]", the
'    period reports take "ddMMyy".
' Each call is appended with its arguments and answer to a log file, followed by the lines the
' printer would have printed (marked "|"). Settings, read from environment variables:
'  - FISCPROJ_LOG: the log file; default FiscProj.log in the folder of FiscProj.dll. The printer's
'    memory is kept between runs in a file beside it with the extension .stanje.
'  - FISCPROJ_PORT: the COM port number the printer is attached to (default 2). InicirajPort on
'    any other port fails and returns 0.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace FiscProj

    Public Class Fisc

        ' Status bits: (byte, bit).
        Private Const B0_SINTAKSA As Integer = 1, B0_NEPOZNATA As Integer = 2
        Private Const B1_NEDOZVOLENA As Integer = 2, B1_STORNO As Integer = 8
        Private Const B2_OTVORENA As Integer = 8

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Private OtvorenaPorta As Byte
        Private Greska0, Greska1 As Integer
        Private Stanje As New Dictionary(Of String, String)
        Private FiskMem As New List(Of String)

        ' ---------------------------------------------------------------- port

        Public Function InicirajPort(ByVal Port As Byte) As Integer
            Dim PortPrinter As Byte = 2
            Dim Env As String = Environment.GetEnvironmentVariable("FISCPROJ_PORT")
            If Env <> "" Then PortPrinter = Byte.Parse(Env, Inv)
            If Port <> PortPrinter Then
                Zapis("InicirajPort(" & Port & ") = 0 (na COM" & Port & " nema fiskalen printer)")
                Return 0
            End If
            OtvorenaPorta = Port
            Procitaj()
            Zapis("InicirajPort(" & Port & ") = " & Port)
            Return Port
        End Function

        Public Sub ZatvoriPort()
            Zapis("ZatvoriPort()")
            OtvorenaPorta = 0
        End Sub

        ' ---------------------------------------------------------------- receipt

        Public Function PocniSmetka(ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return Pocni(False, "PocniSmetka()", Rezultat, Status)
        End Function

        Public Function PocniStornoSmetka(ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return Pocni(True, "PocniStornoSmetka()", Rezultat, Status)
        End Function

        Private Function Pocni(ByVal Storno As Boolean, ByVal Povik As String, ByRef Rezultat As String, ByRef Status As String) As Boolean
            If Not Dozvoli(Povik, Rezultat, Status, Not Otvorena(), "veke ima otvorena smetka") Then Return False
            For Each Kl As String In New String() {"SkaVkupno", "SkaPlateno", "SkaGotovina", "SkaA", "SkaB"}
                Stanje(Kl) = "0"
            Next
            Stanje("SkaStavki") = "0"
            Stanje("SkaOtvorena") = If(Storno, "S", "D")
            Rezultat = (Broj("BrSmetka") + 1).ToString(Inv)
            Dim Pec As New List(Of String)
            For i As Integer = 0 To 7
                If Stanje.ContainsKey("Naslov" & i) Then Pec.Add(Stanje("Naslov" & i))
            Next
            Pec.Add(If(Storno, "STORNO SMETKA", "FISKALNA SMETKA") & " br. " & Rezultat)
            Return Odgovori(Povik, Rezultat, Status, Pec.ToArray())
        End Function

        Public Function PecatiRed(ByVal ImeArt As String, ByVal Kolic As Single, ByVal Cena As Single, ByVal DDV As Single, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return Red("PecatiRed", ImeArt, Kolic, Cena, DDV, "", 0, Rezultat, Status)
        End Function

        Public Function PecatiRedMK(ByVal ImeArt As String, ByVal Kolic As Single, ByVal Cena As Single, ByVal DDV As Single, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return Red("PecatiRedMK", ImeArt, Kolic, Cena, DDV, " MK", 0, Rezultat, Status)
        End Function

        ''' <summary>
        ''' Procent is a signed percentage after a comma, as IzvFiscPrn builds it: ",-7.50".
        ''' </summary>
        Public Function PecatiRedPopust(ByVal ImeArt As String, ByVal Kolic As Single, ByVal Cena As Single, ByVal DDV As Single, ByRef Rezultat As String, ByRef Status As String, ByVal Procent As String) As Boolean
            Return Red("PecatiRedPopust", ImeArt, Kolic, Cena, DDV, "", ProcentOd(Procent), Rezultat, Status)
        End Function

        Public Function PecatiRedPopustMK(ByVal ImeArt As String, ByVal Kolic As Single, ByVal Cena As Single, ByVal DDV As Single, ByRef Rezultat As String, ByRef Status As String, ByVal Procent As String) As Boolean
            Return Red("PecatiRedPopustMK", ImeArt, Kolic, Cena, DDV, " MK", ProcentOd(Procent), Rezultat, Status)
        End Function

        Private Shared Function ProcentOd(ByVal Procent As String) As Decimal
            Dim Vr As Decimal
            If Decimal.TryParse(Procent.TrimStart(","c), NumberStyles.Number, Inv, Vr) Then Return Vr
            Return Decimal.MinValue
        End Function

        Private Function Red(ByVal Ime As String, ByVal ImeArt As String, ByVal Kolic As Single, ByVal Cena As Single, ByVal DDV As Single, _
                             ByVal MK As String, ByVal Procent As Decimal, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = Ime & "(" & Nav(ImeArt) & ", " & Br(Kolic) & ", " & Br(Cena) & ", " & Br(DDV) & _
                If(Ime.Contains("Popust"), ", " & Br(Procent), "") & ")"
            If Not Dozvoli(Povik, Rezultat, Status, Otvorena() AndAlso Dec("SkaPlateno") = 0, "nema otvorena smetka ili plakanjeto e zapocnato") Then Return False
            Dim Grupa As String = DDVGrupa(CDec(DDV))
            If Grupa = "" OrElse Kolic <= 0 OrElse Cena < 0 OrElse Procent < -100 OrElse Procent > 100 Then
                Return Odbij(Povik, Rezultat, Status, B0_SINTAKSA, 0, "neispravna kolicina, cena, popust ili DDV stapka")
            End If
            Dim Iznos As Decimal = Math.Round(CDec(Kolic) * CDec(Cena) * (1 + Procent / 100), 2)
            Stanje("SkaStavki") = (Broj("SkaStavki") + 1).ToString(Inv)
            Dodaj("SkaVkupno", Iznos)
            If Grupa <> "V" Then Dodaj("Ska" & Grupa, Iznos)
            Rezultat = Iznos.ToString("0.00", Inv)
            Dim Pec As New List(Of String)
            Pec.Add(ImeArt & MK)
            Pec.Add("   " & Br(Kolic) & " x " & CDec(Cena).ToString("0.00", Inv) & If(Procent <> 0, " " & Br(Procent) & "%", "") & " = " & Rezultat & " " & Grupa)
            Return Odgovori(Povik, Rezultat, Status, Pec.ToArray())
        End Function

        ''' <summary>
        ''' Programmed tax groups: A 18 %, B 5 %, V 0 %. Any other rate is refused.
        ''' </summary>
        Private Shared Function DDVGrupa(ByVal DDV As Decimal) As String
            If DDV = 18 Then Return "A"
            If DDV = 5 Then Return "B"
            If DDV = 0 Then Return "V"
            Return ""
        End Function

        ''' <summary>
        ''' Nacin: P cash, N credit, C cheque, D debit card. Iznos 0 pays nothing; the reply tells what
        ''' is still owed ("D,40.00") or the change ("R,5.00").
        ''' </summary>
        Public Function PlakanjeNaSmetkaSoNacin(ByVal Por1 As String, ByVal Por2 As String, ByVal Nacin As String, ByVal Iznos As Single, ByRef Odgovor As String, ByRef Status As String) As Boolean
            Dim Povik As String = "PlakanjeNaSmetkaSoNacin(" & Nav(Por1) & ", " & Nav(Por2) & ", " & Nav(Nacin) & ", " & Br(Iznos) & ")"
            If Not Dozvoli(Povik, Odgovor, Status, Otvorena() AndAlso Broj("SkaStavki") > 0 AndAlso Dec("SkaPlateno") < Dec("SkaVkupno"), _
                           "nema otvorena smetka so stavki ili e veke platena") Then Return False
            If Iznos < 0 OrElse Array.IndexOf(New String() {"P", "N", "C", "D"}, Nacin) < 0 Then
                Return Odbij(Povik, Odgovor, Status, B0_SINTAKSA, 0, "neispraven nacin ili iznos na plakanje")
            End If
            Return Plati(Povik, Por1, Por2, Nacin, Math.Round(CDec(Iznos), 2), Odgovor, Status)
        End Function

        ''' <summary>
        ''' Pays everything still owed in cash.
        ''' </summary>
        Public Function PlakanjeNaSmetka(ByVal Por1 As String, ByVal Por2 As String, ByRef Odgovor As String, ByRef Status As String) As Boolean
            Dim Povik As String = "PlakanjeNaSmetka(" & Nav(Por1) & ", " & Nav(Por2) & ")"
            If Not Dozvoli(Povik, Odgovor, Status, Otvorena() AndAlso Broj("SkaStavki") > 0 AndAlso Dec("SkaPlateno") < Dec("SkaVkupno"), _
                           "nema otvorena smetka so stavki ili e veke platena") Then Return False
            Return Plati(Povik, Por1, Por2, "P", Dec("SkaVkupno") - Dec("SkaPlateno"), Odgovor, Status)
        End Function

        Private Function Plati(ByVal Povik As String, ByVal Por1 As String, ByVal Por2 As String, ByVal Nacin As String, ByVal Iznos As Decimal, ByRef Odgovor As String, ByRef Status As String) As Boolean
            Dim Pec As New List(Of String)
            If Por1 <> "" Then Pec.Add(Por1)
            If Por2 <> "" Then Pec.Add(Por2)
            Dodaj("SkaPlateno", Iznos)
            If Nacin = "P" Then Dodaj("SkaGotovina", Iznos)
            Dim Ostanuva As Decimal = Dec("SkaVkupno") - Dec("SkaPlateno")
            Odgovor = If(Ostanuva > 0, "D,", "R,") & Math.Abs(Ostanuva).ToString("0.00", Inv)
            Pec.Add(ImeNacin(Nacin) & " " & Iznos.ToString("0.00", Inv))
            If Ostanuva > 0 Then Pec.Add("ZA PLAKANJE " & Ostanuva.ToString("0.00", Inv))
            If Ostanuva < 0 Then Pec.Add("KUSUR " & (-Ostanuva).ToString("0.00", Inv))
            Return Odgovori(Povik, Odgovor, Status, Pec.ToArray())
        End Function

        Private Shared Function ImeNacin(ByVal Nacin As String) As String
            If Nacin = "N" Then Return "KREDIT"
            If Nacin = "C" Then Return "CEK"
            If Nacin = "D" Then Return "DEBITNA KARTICKA"
            Return "GOTOVINA"
        End Function

        Public Function ZatvaranjeNaSmetka(ByRef BrojSka As String, ByRef Status As String) As Boolean
            Return Zatvori(False, "ZatvaranjeNaSmetka()", BrojSka, Status)
        End Function

        Public Function ZatvaranjeNaStornoSmetka(ByRef BrojSka As String, ByRef Status As String) As Boolean
            Return Zatvori(True, "ZatvaranjeNaStornoSmetka()", BrojSka, Status)
        End Function

        ''' <summary>
        ''' A receipt that is not fully paid is paid in cash first, as the device does. The receipt's
        ''' amounts then go to the daily totals, sales or storno.
        ''' </summary>
        Private Function Zatvori(ByVal Storno As Boolean, ByVal Povik As String, ByRef BrojSka As String, ByRef Status As String) As Boolean
            If Not Dozvoli(Povik, BrojSka, Status, Otvorena() AndAlso (Stanje("SkaOtvorena") = "S") = Storno, _
                           If(Storno, "nema otvorena storno smetka", "nema otvorena smetka (ili e storno)")) Then Return False
            Dim Pec As New List(Of String)
            Dim Ostanuva As Decimal = Dec("SkaVkupno") - Dec("SkaPlateno")
            If Ostanuva > 0 Then
                Dodaj("SkaPlateno", Ostanuva)
                Dodaj("SkaGotovina", Ostanuva)
                Pec.Add("GOTOVINA " & Ostanuva.ToString("0.00", Inv))
            End If
            Dim Vid As String = If(Storno, "Storno", "Prod")
            Dodaj(Vid & "Vk", Dec("SkaVkupno"))
            Dodaj(Vid & "A", Dec("SkaA"))
            Dodaj(Vid & "B", Dec("SkaB"))
            ' Cash taken in (less change) goes into the drawer; a storno pays it back out.
            Dim Gotovina As Decimal = Math.Min(Dec("SkaGotovina"), Dec("SkaVkupno") - (Dec("SkaPlateno") - Dec("SkaGotovina")))
            Dodaj("Kasa", If(Storno, -Gotovina, Gotovina))
            Stanje("BrSmetka") = (Broj("BrSmetka") + 1).ToString(Inv)
            If Dec("SkaVkupno") > 0 Then Stanje("BrSmetkiDen") = (Broj("BrSmetkiDen") + 1).ToString(Inv)
            Stanje("SkaOtvorena") = ""
            BrojSka = Stanje("BrSmetka")
            Pec.Add("VKUPNO " & Dec("SkaVkupno").ToString("0.00", Inv) & "   A " & Dec("SkaA").ToString("0.00", Inv) & "   B " & Dec("SkaB").ToString("0.00", Inv))
            Pec.Add("Smetka br. " & BrojSka & "   " & Casovnik().ToString("dd-MM-yy HH:mm:ss", Inv))
            Return Odgovori(Povik, BrojSka, Status, Pec.ToArray())
        End Function

        ' ---------------------------------------------------------------- reports

        ''' <summary>
        ''' X report: the daily totals, nothing is zeroed.
        ''' </summary>
        Public Function PecatiBezNuliranje(ByRef Rezultat As String, ByRef Status As String) As Boolean
            If Not Dozvoli("PecatiBezNuliranje()", Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            Rezultat = Dec("ProdVk").ToString("0.00", Inv)
            Return Odgovori("PecatiBezNuliranje()", Rezultat, Status, DnevniRedovi("KONTROLEN IZVESTAJ (X)"))
        End Function

        ''' <summary>
        ''' Z report: the daily totals go to the fiscal memory as a new record and are zeroed.
        ''' </summary>
        Public Function PecatiSoNuliranje(ByRef Rezultat As String, ByRef Status As String) As Boolean
            If Not Dozvoli("PecatiSoNuliranje()", Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            Dim BrZ As Integer = Broj("BrZ") + 1
            Dim Pec() As String = DnevniRedovi("DNEVEN IZVESTAJ SO NULIRANJE (Z) br. " & BrZ)
            FiskMem.Add(String.Join(";", New String() {BrZ.ToString(Inv), Casovnik().ToString("yyyyMMdd", Inv), _
                Br(Dec("ProdVk")), Br(Dec("ProdA")), Br(Dec("ProdB")), Br(Dec("StornoVk")), Br(Dec("StornoA")), Br(Dec("StornoB")), Broj("BrSmetkiDen").ToString(Inv)}))
            Stanje("BrZ") = BrZ.ToString(Inv)
            For Each Kl As String In New String() {"ProdVk", "ProdA", "ProdB", "StornoVk", "StornoA", "StornoB", "BrSmetkiDen", "Kasa", "Vneseno", "Izvadeno"}
                Stanje(Kl) = "0"
            Next
            Rezultat = BrZ.ToString(Inv)
            Return Odgovori("PecatiSoNuliranje()", Rezultat, Status, Pec)
        End Function

        Private Function DnevniRedovi(ByVal Naslov As String) As String()
            Return New String() {Naslov, Casovnik().ToString("dd-MM-yy HH:mm:ss", Inv), _
                "PROMET   " & Dec("ProdVk").ToString("0.00", Inv) & "   A " & Dec("ProdA").ToString("0.00", Inv) & "   B " & Dec("ProdB").ToString("0.00", Inv), _
                "STORNO   " & Dec("StornoVk").ToString("0.00", Inv) & "   A " & Dec("StornoA").ToString("0.00", Inv) & "   B " & Dec("StornoB").ToString("0.00", Inv), _
                "SMETKI   " & Broj("BrSmetkiDen"), _
                "VO KASA  " & Dec("Kasa").ToString("0.00", Inv) & "   vneseno " & Dec("Vneseno").ToString("0.00", Inv) & "   izvadeno " & Dec("Izvadeno").ToString("0.00", Inv)}
        End Function

        ''' <summary>
        ''' Today's net turnover (sales less storno), total and tax groups A and B, in hundredths:
        ''' 123.45 comes back as 12345.
        ''' </summary>
        Public Function DnevenEkran(ByRef VkupenIznos As Single, ByRef IznosA As Single, ByRef IznosB As Single, ByRef Rezultat As String, ByRef Status As String) As Boolean
            If Not Dozvoli("DnevenEkran()", Rezultat, Status, True, "") Then Return False
            VkupenIznos = CSng((Dec("ProdVk") - Dec("StornoVk")) * 100)
            IznosA = CSng((Dec("ProdA") - Dec("StornoA")) * 100)
            IznosB = CSng((Dec("ProdB") - Dec("StornoB")) * 100)
            Rezultat = VkupenIznos.ToString(Inv) & "," & IznosA.ToString(Inv) & "," & IznosB.ToString(Inv)
            Return Odgovori("DnevenEkran()", Rezultat, Status, New String() {})
        End Function

        ''' <summary>
        ''' Short report of the fiscal memory for Z records dated PocDat..KrDat ("ddMMyy").
        ''' </summary>
        Public Function FinIzvPrnSkraten(ByVal PocDat As String, ByVal KrDat As String, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return IzvPoDatum("FinIzvPrnSkraten", False, PocDat, KrDat, Rezultat, Status)
        End Function

        Public Function FinIzvPrnDetalen(ByVal PocDat As String, ByVal KrDat As String, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return IzvPoDatum("FinIzvPrnDetalen", True, PocDat, KrDat, Rezultat, Status)
        End Function

        ''' <summary>
        ''' Short report of the fiscal memory for Z records numbered PocBlok..KrBlok.
        ''' </summary>
        Public Function FinIzvPrnSkrSm(ByVal PocBlok As Integer, ByVal KrBlok As Integer, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return IzvPoBroj("FinIzvPrnSkrSm", False, PocBlok, KrBlok, Rezultat, Status)
        End Function

        Public Function FinIzvPrnDetSm(ByVal PocBlok As Integer, ByVal KrBlok As Integer, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Return IzvPoBroj("FinIzvPrnDetSm", True, PocBlok, KrBlok, Rezultat, Status)
        End Function

        ''' <summary>
        ''' The fiscal-memory totals for PocDat..KrDat ("ddMMyy") in denars, shown on screen only.
        ''' </summary>
        Public Function FinIzvEkran(ByVal PocDat As String, ByVal KrDat As String, ByRef VkProdA As Single, ByRef VkProdB As Single, _
                                    ByRef VkStornoA As Single, ByRef VkStornoB As Single, ByRef VkSmetki As Single, _
                                    ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = "FinIzvEkran(" & Nav(PocDat) & ", " & Nav(KrDat) & ")"
            Dim Od, Do_ As Date
            If Not Dozvoli(Povik, Rezultat, Status, True, "") Then Return False
            If Not DatumOd(PocDat, Od) OrElse Not DatumOd(KrDat, Do_) Then Return Odbij(Povik, Rezultat, Status, B0_SINTAKSA, 0, "datumite se vo oblik ddMMyy")
            Dim Zbir() As Decimal = Zbiraj(Izberi(Function(Z) Z(1) >= Od.ToString("yyyyMMdd", Inv) AndAlso Z(1) <= Do_.ToString("yyyyMMdd", Inv)))
            VkProdA = CSng(Zbir(1)) : VkProdB = CSng(Zbir(2)) : VkStornoA = CSng(Zbir(4)) : VkStornoB = CSng(Zbir(5)) : VkSmetki = CSng(Zbir(6))
            Rezultat = String.Join(",", Array.ConvertAll(Zbir, Function(X) X.ToString("0.00", Inv)))
            Return Odgovori(Povik, Rezultat, Status, New String() {})
        End Function

        Private Function IzvPoDatum(ByVal Ime As String, ByVal Detalen As Boolean, ByVal PocDat As String, ByVal KrDat As String, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = Ime & "(" & Nav(PocDat) & ", " & Nav(KrDat) & ")"
            Dim Od, Do_ As Date
            If Not Dozvoli(Povik, Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            If Not DatumOd(PocDat, Od) OrElse Not DatumOd(KrDat, Do_) OrElse Od > Do_ Then
                Return Odbij(Povik, Rezultat, Status, B0_SINTAKSA, 0, "datumite se vo oblik ddMMyy, pocetniot ne po krajniot")
            End If
            Return Izvestaj(Povik, Detalen, "od " & Od.ToString("dd-MM-yy", Inv) & " do " & Do_.ToString("dd-MM-yy", Inv), _
                            Izberi(Function(Z) Z(1) >= Od.ToString("yyyyMMdd", Inv) AndAlso Z(1) <= Do_.ToString("yyyyMMdd", Inv)), Rezultat, Status)
        End Function

        Private Function IzvPoBroj(ByVal Ime As String, ByVal Detalen As Boolean, ByVal PocBlok As Integer, ByVal KrBlok As Integer, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = Ime & "(" & PocBlok & ", " & KrBlok & ")"
            If Not Dozvoli(Povik, Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            If PocBlok < 1 OrElse KrBlok < PocBlok Then Return Odbij(Povik, Rezultat, Status, B0_SINTAKSA, 0, "neispraven opseg na Z izvestai")
            Return Izvestaj(Povik, Detalen, "Z br. " & PocBlok & " do " & KrBlok, _
                            Izberi(Function(Z) CInt(Z(0)) >= PocBlok AndAlso CInt(Z(0)) <= KrBlok), Rezultat, Status)
        End Function

        Private Function Izvestaj(ByVal Povik As String, ByVal Detalen As Boolean, ByVal Opseg As String, ByVal Zapisi As List(Of String()), ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Pec As New List(Of String)
            Pec.Add(If(Detalen, "DETALEN", "SKRATEN") & " IZVESTAJ OD FISKALNATA MEMORIJA " & Opseg)
            If Detalen Then
                For Each Z As String() In Zapisi
                    Pec.Add("Z " & Z(0) & "  " & Z(1).Substring(6, 2) & "-" & Z(1).Substring(4, 2) & "-" & Z(1).Substring(2, 2) & _
                            "  promet " & Decimal.Parse(Z(2), Inv).ToString("0.00", Inv) & "  storno " & Decimal.Parse(Z(5), Inv).ToString("0.00", Inv) & "  smetki " & Z(8))
                Next
            End If
            Dim Zbir() As Decimal = Zbiraj(Zapisi)
            Pec.Add("Z izvestai " & Zapisi.Count & "   PROMET " & Zbir(0).ToString("0.00", Inv) & "   A " & Zbir(1).ToString("0.00", Inv) & "   B " & Zbir(2).ToString("0.00", Inv))
            Pec.Add("STORNO " & Zbir(3).ToString("0.00", Inv) & "   A " & Zbir(4).ToString("0.00", Inv) & "   B " & Zbir(5).ToString("0.00", Inv) & "   SMETKI " & Zbir(6))
            Rezultat = Zapisi.Count.ToString(Inv)
            Return Odgovori(Povik, Rezultat, Status, Pec.ToArray())
        End Function

        ' A fiscal-memory record: number; yyyyMMdd; sales total, A, B; storno total, A, B; receipts.
        Private Function Izberi(ByVal Uslov As Func(Of String(), Boolean)) As List(Of String())
            Dim Rez As New List(Of String())
            For Each Red As String In FiskMem
                If Uslov(Red.Split(";"c)) Then Rez.Add(Red.Split(";"c))
            Next
            Return Rez
        End Function

        Private Shared Function Zbiraj(ByVal Zapisi As List(Of String())) As Decimal()
            Dim Zbir(6) As Decimal
            For Each Z As String() In Zapisi
                For i As Integer = 0 To 6
                    Zbir(i) += Decimal.Parse(Z(i + 2), Inv)
                Next
            Next
            Return Zbir
        End Function

        ' ---------------------------------------------------------------- other commands

        ''' <summary>
        ''' Cash put into (positive) or taken out of (negative) the drawer. The reply is the cash in
        ''' the drawer, then what was put in and taken out today.
        ''' </summary>
        Public Function VnesPari(ByVal Iznos As Single, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = "VnesPari(" & Br(Iznos) & ")"
            Dim Vr As Decimal = Math.Round(CDec(Iznos), 2)
            If Not Dozvoli(Povik, Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            If Dec("Kasa") + Vr < 0 Then Return Odbij(Povik, Rezultat, Status, 0, B1_NEDOZVOLENA, "vo kasata nema tolku gotovina")
            Dodaj("Kasa", Vr)
            If Vr > 0 Then Dodaj("Vneseno", Vr) Else Dodaj("Izvadeno", -Vr)
            Rezultat = Dec("Kasa").ToString("0.00", Inv) & "," & Dec("Vneseno").ToString("0.00", Inv) & "," & Dec("Izvadeno").ToString("0.00", Inv)
            Return Odgovori(Povik, Rezultat, Status, New String() {If(Vr >= 0, "SLUZBENO VNESENI ", "SLUZBENO IZVADENI ") & Math.Abs(Vr).ToString("0.00", Inv), _
                                                                  "VO KASA " & Dec("Kasa").ToString("0.00", Inv)})
        End Function

        ''' <summary>
        ''' The printer clock as "dd-MM-yy HH:mm:ss", or a "GRESKA" text when the port is closed.
        ''' </summary>
        Public Function Procitaj_DatumCas(ByRef Rezultat As String, ByRef Status As String) As String
            If Not Dozvoli("Procitaj_DatumCas()", Rezultat, Status, True, "") Then Return Rezultat
            Rezultat = Casovnik().ToString("dd-MM-yy HH:mm:ss", Inv)
            Odgovori("Procitaj_DatumCas()", Rezultat, Status, New String() {})
            Return Rezultat
        End Function

        ''' <summary>
        ''' Sets the printer clock from Datum "dd-MM-yy" and Vreme "HH:mm" or "HH:mm:ss".
        ''' </summary>
        Public Function Namesti_DatumCas(ByVal Datum As String, ByVal Vreme As String, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = "Namesti_DatumCas(" & Nav(Datum) & ", " & Nav(Vreme) & ")"
            Dim Nov As Date
            If Not Dozvoli(Povik, Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            If Not Date.TryParseExact(Datum & " " & Vreme, New String() {"dd-MM-yy HH:mm", "dd-MM-yy HH:mm:ss"}, Inv, DateTimeStyles.None, Nov) Then
                Return Odbij(Povik, Rezultat, Status, B0_SINTAKSA, 0, "datumot e vo oblik dd-MM-yy, vremeto HH:mm")
            End If
            Stanje("Casovnik") = (Nov - Date.Now).Ticks.ToString(Inv)
            Rezultat = Nov.ToString("dd-MM-yy HH:mm:ss", Inv)
            Return Odgovori(Povik, Rezultat, Status, New String() {})
        End Function

        ''' <summary>
        ''' Sets header line Linija (0 to 7), printed at the top of every receipt.
        ''' </summary>
        Public Function PostNaslovSka(ByVal Tekst As String, ByVal Linija As Short, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = "PostNaslovSka(" & Nav(Tekst) & ", " & Linija & ")"
            If Not Dozvoli(Povik, Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            If Linija < 0 OrElse Linija > 7 Then Return Odbij(Povik, Rezultat, Status, B0_SINTAKSA, 0, "linijata e od 0 do 7")
            Stanje("Naslov" & Linija) = Tekst
            Rezultat = Linija.ToString(Inv)
            Return Odgovori(Povik, Rezultat, Status, New String() {})
        End Function

        ''' <summary>
        ''' A raw device command: the first character is the command code, the rest its data. The
        ''' callers send "LT" (command 76, state of the open receipt) and "j" with the pulse length in
        ''' ms (command 106, open the drawer).
        ''' </summary>
        Public Function PratiKomandaSoRezultatFlex(ByVal Komanda As String, ByRef Rezultat As String, ByRef Status As String) As Boolean
            Dim Povik As String = "PratiKomandaSoRezultatFlex(" & Nav(Komanda) & ")"
            Dim Ms As Integer
            If Not Dozvoli(Povik, Rezultat, Status, True, "") Then Return False
            If Komanda = "LT" Then
                Rezultat = If(Otvorena(), "1", "0") & "," & Broj("SkaStavki").ToString("0000", Inv) & "," & _
                           (Dec("SkaVkupno") * 100).ToString("0000000000", Inv) & "," & (Dec("SkaPlateno") * 100).ToString("0000000000", Inv)
                Return Odgovori(Povik, Rezultat, Status, New String() {})
            ElseIf Komanda.StartsWith("j") AndAlso (Komanda.Length = 1 OrElse Integer.TryParse(Komanda.Substring(1), NumberStyles.None, Inv, Ms)) Then
                Rezultat = ""
                Return Odgovori(Povik, Rezultat, Status, New String() {"(fiokata e otvorena" & If(Ms > 0, ", impuls " & Ms & " ms", "") & ")"})
            End If
            Return Odbij(Povik, Rezultat, Status, B0_NEPOZNATA, 0, "nepoznata komanda")
        End Function

        ' ---------------------------------------------------------------- diagnostics

        ''' <summary>
        ''' The status and the printer's counters as text for the screen.
        ''' </summary>
        Public Function DijagnostikaEkran(ByRef Rezultat As String, ByRef Status As String) As String
            If Not Dozvoli("DijagnostikaEkran()", Rezultat, Status, True, "") Then Return Rezultat
            Rezultat = "COM" & OtvorenaPorta & vbCrLf & Casovnik().ToString("dd-MM-yy HH:mm:ss", Inv) & vbCrLf & _
                       "Posledna smetka: " & Broj("BrSmetka") & vbCrLf & "Posleden Z izvestaj: " & Broj("BrZ")
            Odgovori("DijagnostikaEkran()", Rezultat, Status, New String() {})
            Return DijagnostikaPrevedi(Status) & vbCrLf & Rezultat
        End Function

        Public Function DijagnostikaPrinter(ByRef Rezultat As String, ByRef Status As String) As Boolean
            If Not Dozvoli("DijagnostikaPrinter()", Rezultat, Status, Not Otvorena(), "ima otvorena smetka") Then Return False
            Rezultat = ""
            Return Odgovori("DijagnostikaPrinter()", Rezultat, Status, New String() {"DIJAGNOSTIKA", Casovnik().ToString("dd-MM-yy HH:mm:ss", Inv), _
                "DDV A 18.00%  B 5.00%  V 0.00%", "Posledna smetka " & Broj("BrSmetka"), "Posleden Z izvestaj " & Broj("BrZ"), _
                "Zapisi vo fiskalnata memorija " & FiskMem.Count})
        End Function

        ''' <summary>
        ''' The set bits of a 6-character status as text; "Printerot e vo red" when none is set.
        ''' </summary>
        Public Function DijagnostikaPrevedi(ByVal Status As String) As String
            Dim Poraki As New List(Of String)
            Dim Opisi(,) As String = {{"0", "0", "Sintaksna greska"}, {"0", "1", "Nevalidna komanda"}, _
                                      {"1", "1", "Komandata ne e dozvolena vo ovaa sostojba"}, {"1", "3", "Otvorena storno smetka"}, _
                                      {"2", "0", "Nema hartija"}, {"2", "2", "Nema hartija vo kontrolnata lenta"}, {"2", "3", "Otvorena fiskalna smetka"}}
            If Status Is Nothing OrElse Status.Length < 6 Then Return "Nepoznat status"
            For i As Integer = 0 To Opisi.GetUpperBound(0)
                If (AscW(Status(CInt(Opisi(i, 0)))) And (1 << CInt(Opisi(i, 1)))) <> 0 Then Poraki.Add(Opisi(i, 2))
            Next
            If Poraki.Count = 0 Then Return "Printerot e vo red"
            Return String.Join("; ", Poraki.ToArray())
        End Function

        ' ---------------------------------------------------------------- state, answers, log

        Private Function Otvorena() As Boolean
            Return Stanje.ContainsKey("SkaOtvorena") AndAlso Stanje("SkaOtvorena") <> ""
        End Function

        Private Function Broj(ByVal Kluc As String) As Integer
            If Stanje.ContainsKey(Kluc) Then Return Integer.Parse(Stanje(Kluc), Inv)
            Return 0
        End Function

        Private Function Dec(ByVal Kluc As String) As Decimal
            If Stanje.ContainsKey(Kluc) Then Return Decimal.Parse(Stanje(Kluc), Inv)
            Return 0
        End Function

        Private Sub Dodaj(ByVal Kluc As String, ByVal Iznos As Decimal)
            Stanje(Kluc) = (Dec(Kluc) + Iznos).ToString(Inv)
        End Sub

        Private Function Casovnik() As Date
            If Stanje.ContainsKey("Casovnik") Then Return Date.Now.AddTicks(Long.Parse(Stanje("Casovnik"), Inv))
            Return Date.Now
        End Function

        ''' <summary>
        ''' Checks that the port is open and that Uslov holds; otherwise answers a refusal.
        ''' </summary>
        Private Function Dozvoli(ByVal Povik As String, ByRef Rezultat As String, ByRef Status As String, ByVal Uslov As Boolean, ByVal Pricina As String) As Boolean
            Greska0 = 0 : Greska1 = 0
            If OtvorenaPorta = 0 Then
                Rezultat = "GRESKA: portata ne e otvorena"
                Status = Rezultat
                Zapis(Povik & " = False  " & Rezultat)
                Return False
            End If
            If Not Uslov Then Return Odbij(Povik, Rezultat, Status, 0, B1_NEDOZVOLENA, Pricina)
            Return True
        End Function

        Private Function Odbij(ByVal Povik As String, ByRef Rezultat As String, ByRef Status As String, ByVal Bitovi0 As Integer, ByVal Bitovi1 As Integer, ByVal Pricina As String) As Boolean
            Greska0 = Bitovi0 : Greska1 = Bitovi1
            Rezultat = "GRESKA: " & Pricina
            Status = TekStatus()
            Zapis(Povik & " = False  Rezultat=" & Nav(Rezultat) & " Status=" & Hex6(Status))
            Return False
        End Function

        Private Function Odgovori(ByVal Povik As String, ByVal Rezultat As String, ByRef Status As String, ByVal Pecati() As String) As Boolean
            Status = TekStatus()
            Zapisi()
            Dim Sb As New StringBuilder(Povik & " = True  Rezultat=" & Nav(Rezultat) & " Status=" & Hex6(Status))
            For Each Linija As String In Pecati
                Sb.Append(Environment.NewLine & "    | " & Linija)
            Next
            Zapis(Sb.ToString())
            Return True
        End Function

        Private Function TekStatus() As String
            Dim B1 As Integer = Greska1, B2 As Integer = 0
            If Otvorena() Then B2 = B2 Or B2_OTVORENA
            If Otvorena() AndAlso Stanje("SkaOtvorena") = "S" Then B1 = B1 Or B1_STORNO
            Return ChrW(Greska0) & ChrW(B1) & ChrW(B2) & ChrW(0) & ChrW(0) & ChrW(0)
        End Function

        Private Shared Function Hex6(ByVal Status As String) As String
            Return "[" & String.Join(" ", Array.ConvertAll(Status.ToCharArray(), Function(C) AscW(C).ToString("X2"))) & "]"
        End Function

        Private Shared Function Nav(ByVal Tekst As String) As String
            Return """" & Replace(Tekst, vbCrLf, " / ") & """"
        End Function

        Private Shared Function Br(ByVal Vr As Decimal) As String
            Return Vr.ToString(Inv)
        End Function

        Private Shared Function Br(ByVal Vr As Single) As String
            Return Vr.ToString(Inv)
        End Function

        Private Shared Function DatumOd(ByVal Tekst As String, ByRef Datum As Date) As Boolean
            Return Date.TryParseExact(Tekst, "ddMMyy", Inv, DateTimeStyles.None, Datum)
        End Function

        Private Shared Function PatekaLog() As String
            Dim Pateka As String = Environment.GetEnvironmentVariable("FISCPROJ_LOG")
            If Pateka <> "" Then Return Pateka
            Return Path.Combine(Path.GetDirectoryName(GetType(Fisc).Assembly.Location), "FiscProj.log")
        End Function

        Private Shared Sub Zapis(ByVal Tekst As String)
            File.AppendAllText(PatekaLog(), Date.Now.ToString("yyyy-MM-dd HH:mm:ss", Inv) & " " & Tekst & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Reads the printer's memory: "Kluc=Vrednost" lines, and "Z=" lines for the fiscal memory.
        ''' </summary>
        Private Sub Procitaj()
            Stanje.Clear()
            FiskMem.Clear()
            Dim Pateka As String = Path.ChangeExtension(PatekaLog(), ".stanje")
            If Not File.Exists(Pateka) Then Return
            For Each Linija As String In File.ReadAllLines(Pateka)
                Dim i As Integer = Linija.IndexOf("="c)
                If i <= 0 Then Continue For
                If Linija.Substring(0, i) = "Z" Then FiskMem.Add(Linija.Substring(i + 1)) Else Stanje(Linija.Substring(0, i)) = Linija.Substring(i + 1)
            Next
        End Sub

        Private Sub Zapisi()
            Dim Linii As New List(Of String)
            For Each Par As KeyValuePair(Of String, String) In Stanje
                Linii.Add(Par.Key & "=" & Par.Value)
            Next
            For Each Z As String In FiskMem
                Linii.Add("Z=" & Z)
            Next
            File.WriteAllLines(Path.ChangeExtension(PatekaLog(), ".stanje"), Linii.ToArray())
        End Sub

    End Class

    ''' <summary>
    ''' The COM coclass name that 002_WTrgP creates (New FiscProj.FiscClass).
    ''' </summary>
    Public Class FiscClass
        Inherits Fisc
    End Class

End Namespace
