Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The helper procedures the processing, transfer and printing screens call (issue 40, second half),
''' each through its screen as a user runs it, on the rows of seed/99f-unv.sql (unit 91).
''' </summary>
<Collection("WTrgP")>
Public Class UnvOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal d As Date)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = d Else CType(Pole, WTrgP.DatumTextBox).Value = d
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The log lines the stand-in wrote from now on while Akcija runs.</summary>
    Private Function Povici(ByVal Akcija As Action) As String
        Dim Pred As Integer = Sql.Log().Length
        Akcija()
        Return Sql.Log().Substring(Pred)
    End Function

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Vrednost(ByVal Tekst As String) As String
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' a-kartanal and a-kartsint over a range of accounts: the screen asks the stand-in which accounts
    ''' of the range unit 91 posted to (sp_AnalKto_Od_Do, sp_SintKto_Od_Do) and prints one card each.
    ''' </summary>
    <Fact>
    Public Sub KarticaNaKontaPecatiKarticaZaSekoeKnizenoKonto()
        Dim Log As String = Povici(Sub()
                                       Sql.VoEkran(Of WTrgP.PodgKartAnal)(Poraki, SqlStandIn.Meni("a-kartanal"),
                                           Sub(p)
                                               Vnesi(p, "txtKto", "9110")
                                               Vnesi(p, "txtKtoDo", "9112")
                                               Vnesi(p, "txtOrgEd", "91")
                                               Datum(p, "txtDatNalOd", #1/1/2024#)
                                               Datum(p, "txtDatNalDo", #12/31/2024#)
                                               Pritisni(p, "cmdPrikazi")
                                           End Sub)
                                       Sql.VoEkran(Of WTrgP.PodgKartAnal)(Poraki, SqlStandIn.Meni("a-kartsint"),
                                           Sub(p)
                                               Vnesi(p, "txtSKto", "911")
                                               Vnesi(p, "txtSKtoDo", "911")
                                               Vnesi(p, "txtOrgEd", "91")
                                               Datum(p, "txtDatNalOd", #1/1/2024#)
                                               Datum(p, "txtDatNalDo", #12/31/2024#)
                                               Pritisni(p, "cmdPrikazi")
                                           End Sub)
                                   End Sub)
        Assert.Contains("EXEC sp_AnalKto_Od_Do @Kto_Od='9110', @Kto_Do='9112', @Sifra_OE=91", Log)
        ' The card of the first account posted to (the card's own procedure is another part's).
        Assert.Contains("@Sifra_OE=91, @KoiOE=NULL, @Kto_Anal='9110'", Log)
        Assert.DoesNotContain("@Kto_Anal='9112'", Log)
        Assert.Contains("EXEC sp_SintKto_Od_Do @Kto_Od='911', @Kto_Do='911', @Sifra_OE=91", Log)
        Assert.Contains("@Kto_Sint='911'", Log)
    End Sub

    ''' <summary>A key pressed in the field (its KeyDown handlers).</summary>
    Private Shared Sub Taster(ByVal Ekran As Form, ByVal Ime As String, ByVal Kopce As Keys)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Kopce)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' a-virman where the clients' bank accounts are kept by code (Konfig kom_banki_sifr D): the payer
    ''' 009101 lists its two accounts (SP_PregledKBanki); F10 in the payee's field puts what is due to
    ''' supplier 009102 as the amount (sp_SaldoDob: 500 due less 100 paid; 300 not yet due).
    ''' </summary>
    <Fact>
    Public Sub VirmanGiNudiSmetkiteIDospeanotoNaDobavuvacot()
        Dim Smetki As String = "", Iznos As String = ""
        Izvrsi("UPDATE Konfig SET kom_banki_sifr = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.PodgVirman)(Poraki, SqlStandIn.Meni("a-virman"),
                Sub(v)
                    Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(v, "MojTabCel"), TabControl)
                    Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabOsnoven"), TabPage)
                    Application.DoEvents()
                    Vnesi(v, "txtNalog", "9101")
                    Smetki = String.Join("|", CType(SqlStandIn.Kontrola(v, "lstBan"), ComboBox).Items.Cast(Of Object)().Select(Function(o) o.ToString().Trim()))
                    Vnesi(v, "txtPrimac", "9102")
                    Taster(v, "txtPrimac", Keys.F10)
                    Iznos = SqlStandIn.Kontrola(v, "txtIznos").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET kom_banki_sifr = NULL")
        End Try
        Assert.Contains("300000000091011 Komercijalna banka Glavna", Smetki)
        Assert.Contains("210000000091012 NLB banka", Smetki)
        Assert.Equal(400D, Decimal.Parse(Iznos.Replace(",", ""), Globalization.CultureInfo.InvariantCulture))
    End Sub

End Class
