Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ClosedXML.Excel
Imports Xunit

''' <summary>
''' A report screen through IzvPreglOpst's own code: the item card (menu a-kartart, PodgKartArt)
''' runs sp_stavr_kart_art on the SQL Server stand-in into the report, which the viewer shows and
''' IzvPreglOpst's export routines write to PDF and Excel.
''' </summary>
<Collection("WTrgP")>
Public Class IzvestajTests
    Private ReadOnly Sql As SqlStandIn

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ' Calls a private routine of the report window (ZacuvajPDF, ZacuvajExcel).
    Private Shared Sub Povikaj(ByVal Izv As WTrgP.IzvPreglOpst, ByVal Ime As String, ByVal Arg As Object)
        GetType(WTrgP.IzvPreglOpst).GetMethod(Ime, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Izv, New Object() {Arg})
    End Sub

    <Fact>
    Public Sub KarticaArtiklPokazuvaIIzvezuvaStavki()
        Dim Pdf As String = Path.Combine(Path.GetTempPath(), "KartArt-" & Sql.Port & ".pdf")
        Dim Xls As String = Path.Combine(Path.GetTempPath(), "KartArt-" & Sql.Port & ".xls")
        Dim Redovi As Integer = -1
        Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                ' As PodgKartArt runs it for article 1001 (kept as 001001), all dates, preview on screen ("E").
                WTrgP.IzvMater.KarticaArtikal("E", "1001", "", WTrgP.DaNe.Da, WTrgP.DaNe.Ne, Nothing, Nothing, Nothing, Nothing,
                    WTrgP.DaNe.Da, WTrgP.RastiOpagja.Opagjacki, "", "", WTrgP.DaNe.Ne, "", WTrgP.DaNe.Ne, "", WTrgP.DaNe.Da,
                    WTrgP.DaNe.Ne, WTrgP.DaNe.Ne, WTrgP.DaNe.Da)
                Dim Izv As WTrgP.IzvPreglMater = Application.OpenForms.OfType(Of WTrgP.IzvPreglMater)().Single()
                Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().RowCount
                Povikaj(Izv, "ZacuvajPDF", Pdf)
                Povikaj(Izv, "ZacuvajExcel", Xls)
                Izv.Close()
            End Sub)

        ' Unit 1's invoice and two receipts, unit 2's receipt and invoice in a currency, unit 2's
        ' receipt 20/3 of 2025 that a-azurdok posts (seed/60-postavki.sql), unit 47's receipt and two
        ' invoices (seed/98j-prodizv.sql), unit 49's delivery and return (seed/98l-menodob.sql) and
        ' unit 52's invoice to a card holder (seed/98o-pregledi.sql) and unit 51's receipt and
        ' five sales (seed/98m-stt.sql), unit 17's receipt 20/1701 (seed/99zz-proizwhm.sql), unit 20's four
        ' invoices (seed/99zz-param4.sql) and unit 31's invoice 10/3101 (seed/99zz-param14.sql).
        Assert.Equal(23, Redovi)
        Assert.Contains("EXEC sp_stavr_kart_art", Sql.Log())
        Assert.StartsWith("%PDF", File.ReadAllText(Pdf).Substring(0, 8))
        ' The export writes .xlsx content also under the .xls name the program gives.
        Using Kniga As New XLWorkbook(New MemoryStream(File.ReadAllBytes(Xls)))
            Dim List As IXLWorksheet = Kniga.Worksheet("sp_stavr_kart_art")
            Assert.Equal({"Datum_Dok", "Sifra_Dok", "Broj_Dok"}, List.Row(1).CellsUsed().Take(3).Select(Function(c) c.GetString()).ToArray())
            ' The newest first: unit 31's invoice 10/3101 of March 2031, then unit 20's 10/4 and 10/3 of November 2027.
            Assert.Equal({"10 3101", "10 4", "10 3"}, List.Rows(2, 4).Select(Function(r) r.Cell(2).GetString() & " " & r.Cell(3).GetString()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub NaslovSoDveTockiDavaImeNaListVoExcel()
        ' A grid report's title names the sheet of its Excel export (ExcelGenerator); Excel allows
        ' no colon in a sheet name, so a title such as "Promet: 2027" made the export fail.
        Using Kniga As New XLWorkbook()
            Dim List As IXLWorksheet = Kniga.Worksheets.Add(WTrgP.IzvPreglOpst.IscistiCharExcelStoNeGiSaka("Promet: 2027"))
            Assert.Equal("Promet  2027", List.Name)
        End Using
    End Sub
End Class
