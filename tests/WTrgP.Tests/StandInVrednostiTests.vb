Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Through the screens on the stand-in's seed (seed/99zz-stand.sql, unit 13): money values
''' below zero and above a small money's range, one current price of an article in a unit, the packing
''' code of a-etik-rok-lot, and dates of the examples typed ahead of today.
''' </summary>
<Collection("WTrgP")>
Public Class StandInVrednostiTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Labeli As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Labeli = Printer
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Opens the menu code's screen (in the main window) and runs Akcija on it; the program's questions are answered "Da".</summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Tip As Type = f.GetType()
                            While Tip IsNot Nothing AndAlso Tip.GetProperty("KopceDA", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly) Is Nothing
                                Tip = Tip.BaseType
                            End While
                            Dim Da As Button = If(Tip Is Nothing, Nothing, TryCast(SqlStandIn.Kontrola(f, "KopceDA"), Button))
                            Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    Odgovor.Start()
                    SqlStandIn.Meni(Kod)()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        Ekran.Close()
                        Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList().ForEach(Sub(f) f.Close())
                        Application.DoEvents()
                    End Try
                End Using
            End Sub)
        Assert.True(Glaven)
    End Sub

    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ''' <summary>Types each value into the field that has the focus and presses Tab after it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ParamArray Vrednosti() As String)
        Dim Tekovno As Control = SqlStandIn.Kontrola(Ekran, Pole)
        Application.DoEvents()
        Tekovno.Focus()
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Tekovno.Text = v
            Ekran.SelectNextControl(Tekovno, True, True, True, True)
            Application.DoEvents()
            Tekovno = Aktivna(Ekran)
        Next
    End Sub

    ''' <summary>A date typed into the date field (a key pressed in it, so the program checks it) and left with Tab; the date the field keeps.</summary>
    Private Shared Function OtipkajDatum(ByVal Ekran As Form, ByVal Pole As String, ByVal Datum As Date) As Date
        Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker)
        k.Focus()
        Application.DoEvents()
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(k, New Object() {New KeyPressEventArgs("1"c)})
        k.Value = Datum
        Ekran.SelectNextControl(k, True, True, True, True)
        Application.DoEvents()
        Return k.Value.Date
    End Function

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        Dim b As Button = CType(SqlStandIn.Kontrola(Ekran, Kopce), Button)
        b.Focus()
        Application.DoEvents()
        b.PerformClick()
        Application.DoEvents()
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' a-matdok with the client's balance beside it (Konfig prik_saldo_vednas D, sp_SaldoKom's money
    ''' outputs), unit 13, type 10: client 001301 paid 1578 more than it owes, client 001302 owes
    ''' 250000.50.
    ''' </summary>
    <Fact>
    Public Sub SaldoVoMinusIGolemSaldoSePokazuvaat()
        Dim Minus As String = "", Golem As String = ""
        Izvrsi("UPDATE Konfig SET prik_saldo_vednas = 'D'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    Vnesi(e, "txtSifra_oe", "13", "10", Nothing, "001301")
                    Minus = SqlStandIn.Kontrola(e, "lbltxtSaldo").Text
                    Klikni(e, "cmdPonisti")
                    Vnesi(e, "txtSifra_oe", "13", "10", Nothing, "001302")
                    Golem = SqlStandIn.Kontrola(e, "lbltxtSaldo").Text
                    Klikni(e, "cmdPonisti")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET prik_saldo_vednas = NULL")
        End Try
        Assert.DoesNotContain(Poraki, Function(p) p.Contains("overflow"))
        Assert.Equal({"-1578.0000 (-1578.0000)", "250000.5000 (250000.5000)"}, {Minus, Golem})
    End Sub

    ''' <summary>
    ''' a-promcen in the workstation's unit 1: flour 001001 from 55 to 58.50; a-tekzal for unit 1 (Preview)
    ''' then shows it at 58.50, the price a-promcen set, not its retail list price 65.
    ''' </summary>
    <Fact>
    Public Sub PromenetataCenaJaPokazuvaTekovnataZaliha()
        Dim Pred As String = "", Redovi As String() = Nothing
        VoMaska(Of WTrgP.ObrPromCena)("a-promcen",
            Sub(e)
                CType(SqlStandIn.Kontrola(e, "chKasa"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(e, "chKasaAPT5"), CheckBox).Checked = False
                Vnesi(e, "txtSifArt", "001001")
                Pred = SqlStandIn.Kontrola(e, "lblCena").Text
                Vnesi(e, "txtNovaCena", "58.50")
                Klikni(e, "cmdObrabotka")
            End Sub)
        VoMaska(Of WTrgP.PodgZalPoOE)("a-tekzal",
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) CStr(r.Cells("Sifra_Art").Value) & " " & Val(Convert.ToString(r.Cells("Cena").Value, Globalization.CultureInfo.InvariantCulture))).ToArray()
            End Sub)
        Assert.Equal("55.0000", Pred)
        Assert.Contains("EXEC sp_902 @Sifra_oe=1, @Sifra_art='001001', @KrCena=58.5", Sql.Log())
        Assert.Contains("001001 58.5", Redovi)
    End Sub

    ''' <summary>
    ''' a-etik-rok-lot: article 002001, packing 1 typed is taken (its name shown, the cursor moves on),
    ''' 2 boxes, expiry 271231, lot 5901: the label carries the box's GS1 code.
    ''' </summary>
    <Fact>
    Public Sub PakuvanjetoSePrifakjaIKutijataSePecati()
        Dim Ime As String = "", Dalje As Boolean
        Dim Pred As String() = Directory.GetFiles(Labeli.Spool, "d*")
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim p As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-etik-rok-lot", "", "", "", Nothing, Nothing), Form)
                Vnesi(p, "txtArtOd", "002001")
                Vnesi(p, "txtKatPak", "1")
                Ime = SqlStandIn.Kontrola(p, "lblImeKatPak").Text
                Dalje = Aktivna(p) IsNot SqlStandIn.Kontrola(p, "txtKatPak")
                Vnesi(p, "txtKolic", "2")
                Vnesi(p, "txtRok", "271231")
                Vnesi(p, "txtLot", "5901")
                CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                Klikni(p, "cmdPrikazi")
                Klikni(p, "cmdKraj")
                If Not p.IsDisposed Then p.Close()
            End Sub,
            Sub(d) Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d)))
        Dim Novi As String() = Directory.GetFiles(Labeli.Spool, "d*").Except(Pred).ToArray()
        Assert.True(Novi.Length = 1, "Printed jobs: " & Novi.Length & "; " & String.Join(" | ", Poraki))
        Dim Gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & Novi(0)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Strana As String = Gs.StandardOutput.ReadToEnd()
        Gs.WaitForExit()
        Assert.Equal("Kutija", Ime)
        Assert.True(Dalje)
        Assert.Contains("(01)15310000000033(15)271231(10)5901", Strana)
    End Sub

    ''' <summary>
    ''' a-presmakcrabat "Poedinecno" as the README's example: unit 90, 01.09.2027 to 30.09.2027 typed
    ''' (more than five days ahead of today): both dates are kept and the promotion discounts are
    ''' worked out for that period.
    ''' </summary>
    <Fact>
    Public Sub DatumiteOdPrimeriteSeVnesuvaat()
        Dim DatOd, DatDo As Date, Poraka As String = ""
        VoMaska(Of WTrgP.ObrPresmAkcRabat)("a-presmakcrabat",
            Sub(e)
                Vnesi(e, "txtSifra_Oe", "90")
                DatOd = OtipkajDatum(e, "txtDatOd", New Date(2027, 9, 1))
                DatDo = OtipkajDatum(e, "txtDatDo", New Date(2027, 9, 30))
                CType(SqlStandIn.Kontrola(e, "optPoedinecno"), RadioButton).Checked = True
                Klikni(e, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        Assert.Equal({New Date(2027, 9, 1), New Date(2027, 9, 30)}, {DatOd, DatDo})
        Assert.Contains("zavr", Poraka)
    End Sub

End Class
