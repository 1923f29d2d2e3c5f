Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Options of report screens that the stand-in's procedures accepted and dropped, chosen
''' as a user does: the fields, then Ekran (the rows in a grid). Rows in seed/99zz-param8.sql (unit 24).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc8Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types Tekst into a visible field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Assert.True(Pole.Visible, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks (or clears) the code Kod in a checked list, as a user clicks its box.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String, Optional ByVal Vklucen As Boolean = True)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Assert.True(l.Visible, Lista)
        For i As Integer = 0 To l.Items.Count - 1
            l.SelectedIndex = i
            Dim Stavka = TryCast(l.Items(i), WTrgP.ArrListBox)
            If If(Stavka IsNot Nothing, Convert.ToString(Stavka.getKod), Convert.ToString(l.SelectedValue)).Trim() = Kod Then l.SetItemChecked(i, Vklucen) : Application.DoEvents() : Return
        Next
        Assert.Fail(Kod & " not in " & Lista)
    End Sub

    ''' <summary>
    ''' Chooses Ekran (where the screen shows the choice), presses Prikazi and reads the grid it opened
    ''' as the given columns joined by blanks (rows whose first column is empty left out); closes it.
    ''' </summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Dim Izbor = CType(SqlStandIn.Kontrola(Forma, "btnEkran"), RadioButton)
        If Izbor.Visible Then Izbor.Checked = True
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Application.DoEvents()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Convert.ToString(r(Koloni(0))).Trim() <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Trim()))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-pregl-abarpak, articles 240001 to 240002: both cartons; the article mark Drugo1 945 keeps
    ' 240001, the division 72 keeps 240002.
    <Fact>
    Public Sub BarkodoviPoDivizijaIOznakaNaArtikal()
        Dim Site As String() = Nothing, SoOznaka As String() = Nothing, SoDivizija As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgABarPak)(Poraki, SqlStandIn.Meni("a-pregl-abarpak"),
            Sub(p)
                Vnesi(p, "txtArtOd", "240001")
                Vnesi(p, "txtArtDo", "240002")
                Site = Ekran(p, "Sifra_Art", "Nom")
                Vnesi(p, "txtDrugo1", "945")
                SoOznaka = Ekran(p, "Sifra_Art", "Nom")
                Vnesi(p, "txtDrugo1", "")
                Vnesi(p, "txtDivizija", "72")
                SoDivizija = Ekran(p, "Sifra_Art", "Nom")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"240001 15310000000241", "240002 15310000000242"}, Site)
        Assert.Equal({"240001 15310000000241"}, SoOznaka)
        Assert.Equal({"240002 15310000000242"}, SoDivizija)
    End Sub

    ' a-zbpr_ambkup, unit 24 on 31.12.2026: crates out to clients 240001 (3) and 240002 (5); the client
    ' type G97 keeps 240001, the mark KDrugo2 945 keeps 240002.
    <Fact>
    Public Sub AmbalazaKajKupuvaciPoTipIPodelba()
        Dim Site As String() = Nothing, SoTip As String() = Nothing, SoPodelba As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPreglAmb)(Poraki, SqlStandIn.Meni("a-zbpr_ambkup"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "24")
                Vnesi(p, "txtOd", "2026-12-31")
                Site = Ekran(p, "Sifra_Kup", "SostAmb")
                Cekiraj(p, "lstTipKup", "G97")
                SoTip = Ekran(p, "Sifra_Kup", "SostAmb")
                Cekiraj(p, "lstTipKup", "G97", False)
                Vnesi(p, "txtPod2", "945")
                SoPodelba = Ekran(p, "Sifra_Kup", "SostAmb")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"240001 3", "240002 5"}, Site)
        Assert.Equal({"240001 3"}, SoTip)
        Assert.Equal({"240002 5"}, SoPodelba)
    End Sub

    ' a-zbpr_amboe, unit 24 on 31.12.2026: 8 crates out on their own; "polna ambalaza" adds the 2 crates
    ' the 20 cartons 240001 went out in.
    <Fact>
    Public Sub AmbalazaPoOeSoPolnaAmbalaza()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPreglAmb)(Poraki, SqlStandIn.Meni("a-zbpr_amboe"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "24")
                Vnesi(p, "txtOd", "2026-12-31")
                Bez = Ekran(p, "Sifra_Amb", "SostAmb")
                CType(SqlStandIn.Kontrola(p, "chVklAmbOdDok"), CheckBox).Checked = True
                Application.DoEvents()
                So = Ekran(p, "Sifra_Amb", "SostAmb")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"950009 8"}, Bez)
        Assert.Equal({"950009 10"}, So)
    End Sub

    ' a-zb-mark-prev in a site that enters payments with the delivery notes (Konfig VnesiUplPriTovListi
    ' D): unit 24's invoices of December 2026 with a carrier; "without payment" leaves out 24/10/24001,
    ' paid in cash.
    <Fact>
    Public Sub SoPrevoznikBezUplata()
        Dim Site As String() = Nothing, BezUplata As String() = Nothing
        Izvrsi("UPDATE Konfig SET VnesiUplPriTovListi = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrZbMarkPrev)(Poraki, SqlStandIn.Meni("a-zb-mark-prev"),
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifOe").Text = "24"
                    Vnesi(e, "txtSifDok", "10")
                    Vnesi(e, "txtDatumPrev", "2026-12-01")
                    Vnesi(e, "txtDatPrevDo", "2026-12-31")
                    CType(SqlStandIn.Kontrola(e, "cmdSiteMarkirani"), Button).PerformClick()
                    Site = Redovi(e, "MojList", "oedokbroj")
                    Assert.True(SqlStandIn.Kontrola(e, "cmdBezUplSoPrev").Visible)
                    CType(SqlStandIn.Kontrola(e, "cmdBezUplSoPrev"), Button).PerformClick()
                    BezUplata = Redovi(e, "MojList", "oedokbroj")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET VnesiUplPriTovListi = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal(2, Site.Length)
        Assert.Equal(1, BezUplata.Length)
        Assert.Contains("24002", BezUplata(0))
    End Sub

    ' a-sumpregl_podok, unit 24, 5.12.2026: two invoices (type 10); the operator "ana" keeps the one she
    ' prepared, "by entry date" the one entered that day (24002 was entered on 7.12).
    <Fact>
    Public Sub SumarenPoOperatorIDatumNaVnes()
        Dim Site As String() = Nothing, SoOperator As String() = Nothing, PoVnes As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSumPrTipDok)(Poraki, SqlStandIn.Meni("a-sumpregl_podok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "24")
                Vnesi(p, "txtOd", "2026-12-05")
                Vnesi(p, "txtDo", "2026-12-05")
                Site = Ekran(p, "Sifra_Dok", "BrojDok")
                Vnesi(p, "txtOperator", "ana")
                SoOperator = Ekran(p, "Sifra_Dok", "BrojDok")
                Vnesi(p, "txtOperator", "")
                CType(SqlStandIn.Kontrola(p, "chDatVnes"), CheckBox).Checked = True
                Application.DoEvents()
                PoVnes = Ekran(p, "Sifra_Dok", "BrojDok")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"10 2"}, Site)
        Assert.Equal({"10 1"}, SoOperator)
        Assert.Equal({"10 1"}, PoVnes)
    End Sub

    ' a-ocek_realiz "Po skala" on 1.12.2026, buyers of unit 24, sales rep 71: invoice 24002 was made by 71,
    ' but its client's rep is 81 now; "T" (the client's present rep, as the screen opens) leaves it out,
    ' "I" (the document's) keeps it.
    <Fact>
    Public Sub OcekuvanaRealizacijaPoSkalaPoPatnikTekovenIliIstoriski()
        Dim Tekoven As String() = Nothing, Istoriski As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOcekRealiz)(Poraki, SqlStandIn.Meni("a-ocek_realiz"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "24")
                Vnesi(p, "txtKniga", "1")
                CType(SqlStandIn.Kontrola(p, "chPoSkala"), CheckBox).Checked = True
                Vnesi(p, "txtOd", "2026-12-01")
                Cekiraj(p, "lstPat", "71")
                Tekoven = Ekran(p, "sifra_kup", "vkupno")
                Vnesi(p, "txtIstTek", "I")
                Istoriski = Ekran(p, "sifra_kup", "vkupno")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Tekoven)
        Assert.Equal({"240002 50"}, Istoriski)
    End Sub

    ''' <summary>The list's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(x) x.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as ParamOpc2Tests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub
End Class
