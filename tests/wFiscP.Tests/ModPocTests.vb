Imports System.IO
Imports System.Xml
Imports Xunit

''' <summary>
''' Runs wFiscP's Main as the program does: Smetka.xml in PatekaKonfig, the operator's answers on
''' the console, then Rezultat.xml and the FiscProj stand-in's log are read. Each test has its own
''' folder, so the stand-in printer starts empty.
''' </summary>
Public Class ModPocTests
    Implements IDisposable

    Const STAVKI As String = "<Stavka ImeArt=""Leb"" Kolic=""2"" Cena=""30.00"" DDV=""5"" MK=""D"" />" & _
                             "<Stavka ImeArt=""Mleko"" Kolic=""1"" Cena=""65.50"" DDV=""18"" />" & _
                             "<Plakanje IznosPlak=""125.50"" NacinPlak=""P"" />"
    ' The printer refuses the second line (no 10 % tax group), so the receipt stays open.
    Const PREKINATA As String = "<Stavka ImeArt=""Leb"" Kolic=""2"" Cena=""30.00"" DDV=""5"" />" & _
                                "<Stavka ImeArt=""Sok"" Kolic=""1"" Cena=""80.00"" DDV=""10"" />"

    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "wFiscP.Tests", Guid.NewGuid().ToString("N"))
    Private Ekran As String

    Public Sub New()
        Directory.CreateDirectory(Papka)
        ModPoc.PatekaKonfig = Papka & Path.DirectorySeparatorChar
        Environment.SetEnvironmentVariable("FISCPROJ_LOG", Path.Combine(Papka, "fisc.log"))
        Environment.SetEnvironmentVariable("FISCPROJ_PORT", Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Papka, True)
    End Sub

    ''' <summary>
    ''' Writes Smetka.xml, runs Main with the console answers and returns the Rezultat attribute.
    ''' </summary>
    Private Function Izvrsi(ByVal Komanda As String, ByVal Odgovori As String, ByVal Redovi As String) As String
        File.WriteAllText(Path.Combine(Papka, "Smetka.xml"), "<NewDataSet><Komanda " & Komanda & " />" & Redovi & "</NewDataSet>")
        File.Delete(Path.Combine(Papka, "Rezultat.xml"))
        Dim Staro As TextWriter = Console.Out
        Dim Izlez As New StringWriter
        Console.SetIn(New StringReader(Odgovori.Replace("|", vbLf)))
        Console.SetOut(Izlez)
        Try
            ModPoc.Main()
        Finally
            Console.SetOut(Staro)
        End Try
        Ekran = Izlez.ToString()
        Dim Rez As New XmlDocument
        Rez.Load(Path.Combine(Papka, "Rezultat.xml"))
        Assert.Equal(Komanda.Split(""""c)(1), Rez.SelectSingleNode("//Rez/@KojaKomanda").Value)
        Return Rez.SelectSingleNode("//Rez/@Rezultat").Value
    End Function

    Private Function Log() As String
        Dim Pateka As String = Path.Combine(Papka, "fisc.log")
        Return If(File.Exists(Pateka), File.ReadAllText(Pateka), "")
    End Function

    ' Answers: "|" is Enter. Expected: text in the stand-in's log or on the console.
    <Theory>
    <InlineData("KojaKomanda=""Smetka""", "", STAVKI, "ZatvaranjeNaSmetka() = True")>
    <InlineData("KojaKomanda=""StornoSmetka""", "", STAVKI, "ZatvaranjeNaStornoSmetka() = True")>
    <InlineData("KojaKomanda=""DijEkran""", "|", "", "Printerot e vo red")>
    <InlineData("KojaKomanda=""DijPrinter""", "|", "", "DijagnostikaPrinter() = True")>
    <InlineData("KojaKomanda=""KontrIzv""", "", "", "PecatiBezNuliranje() = True")>
    <InlineData("KojaKomanda=""Nuliranje""", "", "", "PecatiSoNuliranje() = True")>
    <InlineData("KojaKomanda=""Verzija"" Prikazi=""D""", "|", "", "Verzija: 1.3")>
    <InlineData("KojaKomanda=""VnesPari"" IznosPari=""500.50""", "", "", "VnesPari(500.5) = True")>
    <InlineData("KojaKomanda=""VremeProcitaj""", "|", "", "Procitano vreme od printerot: ")>
    <InlineData("KojaKomanda=""VremeZapisi"" Datum=""01-05-24"" Vreme=""10:30""", "", "", "Namesti_DatumCas(""01-05-24"", ""10:30"") = True")>
    <InlineData("KojaKomanda=""SkratenPoDatum"" Datum=""010524"" Datum2=""310524""", "", "", "FinIzvPrnSkraten(""010524"", ""310524"") = True")>
    <InlineData("KojaKomanda=""DetalenPoDatum"" Datum=""010524"" Datum2=""310524""", "", "", "FinIzvPrnDetalen(""010524"", ""310524"") = True")>
    <InlineData("KojaKomanda=""SkratenPoZapis"" Zapis=""1"" Zapis2=""10""", "", "", "FinIzvPrnSkrSm(1, 10) = True")>
    <InlineData("KojaKomanda=""DetalenPoZapis"" Zapis=""1"" Zapis2=""10""", "", "", "FinIzvPrnDetSm(1, 10) = True")>
    <InlineData("KojaKomanda=""NaslovRedica"" Prikazi=""PRODAVNICA 1"" Zapis=""1""", "", "", "PostNaslovSka(""PRODAVNICA 1"", 1) = True")>
    <InlineData("KojaKomanda=""DnevenEkran""", "|", "", "DNEVEN IZVESTAJ")>
    <InlineData("KojaKomanda=""OtvoriFioka"" MilliSec=""200""", "", "", "PratiKomandaSoRezultatFlex(""j200"") = True")>
    <InlineData("KojaKomanda=""Nisto""", "|", "", "Komandata ne e prepoznaena")>
    Public Sub KomandataUspeva(ByVal Komanda As String, ByVal Odgovori As String, ByVal Redovi As String, ByVal Ocekuvano As String)
        Assert.Equal("Uspeh", Izvrsi(Komanda, Odgovori, Redovi))
        Assert.Contains(Ocekuvano, Log() & Ekran)
    End Sub

    ''' <summary>
    ''' A receipt cut short (operator answers K) stays open on the printer; the next run reads its
    ''' state with "LT", pays what is owed in the chosen way and closes it.
    ''' </summary>
    <Theory>
    <InlineData("Smetka", "ZatvSka", "Ima otvorena pozitivna smetka", "ZatvaranjeNaSmetka() = True")>
    <InlineData("StornoSmetka", "ZatvStornoSka", "Ima otvorena storno smetka", "ZatvaranjeNaStornoSmetka() = True")>
    Public Sub ZatvoraOtvorenaSmetka(ByVal Smetka As String, ByVal Zatvori As String, ByVal Poraka As String, ByVal Zatvoranje As String)
        Assert.Equal("Neuspeh", Izvrsi("KojaKomanda=""" & Smetka & """", "K|", PREKINATA))
        Assert.Equal("Uspeh", Izvrsi("KojaKomanda=""" & Zatvori & """", "|D|", ""))
        Assert.Contains(Poraka & vbLf & "Stavki: 1", Ekran.Replace(vbCr, ""))
        Assert.Contains("PlakanjeNaSmetkaSoNacin("""", """", ""D"", 60) = True", Log())
        Assert.Contains(Zatvoranje, Log())
    End Sub

    ''' <summary>
    ''' With a receipt cut short still open, the printer refuses the reports; the operator stops at
    ''' the retry prompt (K) and the result is a failure, so the day is not taken as closed.
    ''' </summary>
    <Theory>
    <InlineData("KojaKomanda=""KontrIzv""", "PecatiBezNuliranje() = False")>
    <InlineData("KojaKomanda=""Nuliranje""", "PecatiSoNuliranje() = False")>
    <InlineData("KojaKomanda=""SkratenPoDatum"" Datum=""010524"" Datum2=""310524""", "FinIzvPrnSkraten(""010524"", ""310524"") = False")>
    Public Sub OdbienIzvestajNeUspeva(ByVal Komanda As String, ByVal Ocekuvano As String)
        Assert.Equal("Neuspeh", Izvrsi("KojaKomanda=""Smetka""", "K|", PREKINATA))
        Assert.Equal("Neuspeh", Izvrsi(Komanda, "K|", ""))
        Assert.Contains(Ocekuvano, Log())
    End Sub

    <Fact>
    Public Sub DolgotPoPlakanjetoSePlakaVoGotovo()
        Dim Redovi As String = STAVKI.Replace("IznosPlak=""125.50""", "IznosPlak=""100.00""")
        Assert.Equal("Uspeh", Izvrsi("KojaKomanda=""Smetka""", "", Redovi))
        Dim Tekst As String = Log()
        Dim Plakanje As Integer = Tekst.IndexOf("PlakanjeNaSmetkaSoNacin("""", """", ""P"", 100) = True  Rezultat=""D,25.50""")
        Assert.True(Plakanje > 0, Tekst)
        Assert.True(Tekst.IndexOf("PlakanjeNaSmetka("""", """") = True", Plakanje) > Plakanje, Tekst)
        Assert.Contains("ZatvaranjeNaSmetka() = True", Tekst)
    End Sub

    ''' <summary>
    ''' The port's failure is shown in a message box (this test needs an X display, e.g. xvfb-run),
    ''' which is closed here as the operator would; nothing is sent to the printer.
    ''' </summary>
    <Fact>
    Public Sub NeuspesnaPorta()
        Dim Nitka As New Threading.Thread(
            Sub()
                For i As Integer = 1 To 100
                    Threading.Thread.Sleep(100)
                    If Windows.Forms.Application.OpenForms.Count > 0 Then
                        Dim Poraka As Windows.Forms.Form = Windows.Forms.Application.OpenForms(0)
                        Poraka.Invoke(Sub() Poraka.Close())
                        Exit For
                    End If
                Next
            End Sub)
        Nitka.IsBackground = True
        Nitka.Start()
        Assert.Equal("Neuspeh", Izvrsi("KojaKomanda=""Smetka"" ComPort=""5""", "", STAVKI))
        Assert.Contains("InicirajPort(5) = 0", Log())
        Assert.DoesNotContain("PocniSmetka", Log())
    End Sub

End Class
