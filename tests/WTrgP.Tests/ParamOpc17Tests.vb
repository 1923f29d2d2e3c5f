Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does: the option, then Prikazi. The rows are seed/99zz-param17.sql's:
''' unit 34's documents of August and September 2029 and its buyers 003401..003403.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc17Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        ElseIf TypeOf Pole Is WTrgP.DatumTextBox Then
            CType(Pole, WTrgP.DatumTextBox).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vklucen As Boolean = True)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks (or clears) the item of code Kod in a checked list.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String, Optional ByVal Vklucen As Boolean = True)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, Vklucen)
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Presses Prikazi and reads the viewer it opened: the given columns of each row joined by
    ''' blanks (rows whose first column is empty left out); closes it.
    ''' </summary>
    Private Shared Function Prikazi(ByVal Ekran As Form, ByVal ParamArray Koloni As String()) As String()
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Where(Function(r) Tekst(r.Cells(Koloni(0)).Value) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value))).Trim()).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Presses Prikazi and reads one table of the report window's data (a subreport's too): the column Kolona of its rows (total rows, empty there, left out); closes the window.</summary>
    Private Shared Function Tabela(ByVal Ekran As Form, ByVal Ime As String, ByVal Kolona As String) As String()
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Rezultat As String() = Izv.dsTek.Tables(Ime).Rows.Cast(Of DataRow)().Select(Function(r) Tekst(r(Kolona))).Where(Function(v) v <> "").ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-spis_fakt for unit 34 in September 2029: invoices 34/10/1 (003401, salesman 34) and 34/10/2
    ' (003402, salesman 340). Buyer division 1 34, article division 1 34, town G34, type T34, kind 834
    ' and level 34 keep 34/10/1; region R341 keeps 34/10/2; salesman 340 with "Ist tek" T (the
    ' buyer's present salesman, the screen's default) both; "Prik pren" adds the transfer 34/341/1.
    <Fact>
    Public Sub SpisokNaFakturiPoPodelbiGradRegionTipPatnikIPrenosnici()
        Dim Site, Pod, Drugo, Grad, Region, TipKup, Vid, Nivo, Tekoven, Prenos As String()
        Dim Koloni As String() = {"Sifra_Dok", "Broj_Dok", "Sifra_Kup"}
        Sql.VoEkran(Of WTrgP.PodgProdArt)(Poraki, SqlStandIn.Meni("a-spis_fakt"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "34")
                Vnesi(p, "txtOd", "2029-09-01")
                Vnesi(p, "txtDo", "2029-09-30")
                Site = Prikazi(p, Koloni)
                Vnesi(p, "txtPod1", "34")
                Pod = Prikazi(p, Koloni)
                Vnesi(p, "txtPod1", "")
                Vnesi(p, "txtDrugo1", "34")
                Drugo = Prikazi(p, Koloni)
                Vnesi(p, "txtDrugo1", "")
                Cekiraj(p, "lstGradovi", "G34")
                Grad = Prikazi(p, Koloni)
                Cekiraj(p, "lstGradovi", "G34", False)
                Cekiraj(p, "lstReg", "R341")
                Region = Prikazi(p, Koloni)
                Cekiraj(p, "lstReg", "R341", False)
                Vnesi(p, "txtTipKup", "T34")
                TipKup = Prikazi(p, Koloni)
                Vnesi(p, "txtTipKup", "")
                Vnesi(p, "txtSifraTip", "834")
                Vid = Prikazi(p, Koloni)
                Vnesi(p, "txtSifraTip", "")
                Vnesi(p, "txtNivo", "34")
                Nivo = Prikazi(p, Koloni)
                Vnesi(p, "txtNivo", "")
                Vnesi(p, "txtPat", "340")
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, Koloni)
                Vnesi(p, "txtPat", "")
                Izberi(p, "chPrikPren")
                Prenos = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Dim Prva As String() = {"10 1 003401"}
        Assert.Equal({"10 1 003401", "10 2 003402"}, Site)
        Assert.Equal(Prva, Pod)
        Assert.Equal(Prva, Drugo)
        Assert.Equal(Prva, Grad)
        Assert.Equal({"10 2 003402"}, Region)
        Assert.Equal(Prva, TipKup)
        Assert.Equal(Prva, Vid)
        Assert.Equal(Prva, Nivo)
        Assert.Equal({"10 1 003401", "10 2 003402"}, Tekoven)
        Assert.Equal({"10 1 003401", "10 2 003402", "341 1"}, Prenos)
    End Sub

    ' a-stasani_fakt for September 2029, "Aktiven" and "Moze ispor" (D D on opening) cleared:
    ' F-3401 (003401, salesman 34), F-3402 (003402, 340, not active), F-3403 (003403, 340, may not
    ' be supplied). Division 1 34, town G34, kind 834 and level 34 keep 003401; region R341 the
    ' other two; "Aktiven" N 003402; "Moze ispor" N 003403; salesman 340 with "Ist tek" T (the
    ' buyer's present one: 340 for 003401 and 003402).
    <Fact>
    Public Sub StasaniFakturiPoPodelbaGradRegionAktivniIPatnik()
        Dim Site, Pod, Grad, Region, Vid, Nivo, Aktivni, Ispor, Tekoven As String()
        Sql.VoEkran(Of WTrgP.PodgStasaniFakt)(Poraki, SqlStandIn.Meni("a-stasani_fakt"),
            Sub(p)
                Vnesi(p, "txtOd", "2029-09-01")
                Vnesi(p, "txtDo", "2029-09-30")
                Vnesi(p, "txtAktKom", "")
                Vnesi(p, "txtMozeIspor", "")
                Site = Prikazi(p, "Sifra_Kup")
                Vnesi(p, "txtPod1", "34")
                Pod = Prikazi(p, "Sifra_Kup")
                Vnesi(p, "txtPod1", "")
                Cekiraj(p, "lstGradovi", "G34")
                Grad = Prikazi(p, "Sifra_Kup")
                Cekiraj(p, "lstGradovi", "G34", False)
                Cekiraj(p, "lstReg", "R341")
                Region = Prikazi(p, "Sifra_Kup")
                Cekiraj(p, "lstReg", "R341", False)
                Vnesi(p, "txtSifraTip", "834")
                Vid = Prikazi(p, "Sifra_Kup")
                Vnesi(p, "txtSifraTip", "")
                Vnesi(p, "txtNivo", "34")
                Nivo = Prikazi(p, "Sifra_Kup")
                Vnesi(p, "txtNivo", "")
                Vnesi(p, "txtAktKom", "N")
                Aktivni = Prikazi(p, "Sifra_Kup")
                Vnesi(p, "txtAktKom", "")
                Vnesi(p, "txtMozeIspor", "N")
                Ispor = Prikazi(p, "Sifra_Kup")
                Vnesi(p, "txtMozeIspor", "")
                Vnesi(p, "txtPat", "340")
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, "Sifra_Kup")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"003401", "003402", "003403"}, Site)
        Assert.Equal({"003401"}, Pod)
        Assert.Equal({"003401"}, Grad)
        Assert.Equal({"003402", "003403"}, Region)
        Assert.Equal({"003401"}, Vid)
        Assert.Equal({"003401"}, Nivo)
        Assert.Equal({"003402"}, Aktivni)
        Assert.Equal({"003403"}, Ispor)
        Assert.Equal({"003401", "003402"}, Tekoven)
    End Sub

    ' a-zal_ponar for unit 34: the open orders hold 4 of 034001 (type 341, order group 34) and 6 of
    ' 034002 (type 342, group 341); order group 34 keeps 034001 only, brand 34 034002 only.
    <Fact>
    Public Sub ZalihaPoNarackiPoGrupaNaNarackiIBrand()
        Dim Site As String() = Nothing, Grupa As String() = Nothing, Brand As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-zal_ponar"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "34")
                Izberi(p, "btnPreview")
                Site = Prikazi(p, "Sifra_Art", "Naracano")
                Vnesi(p, "txtGrNar", "34")
                Grupa = Prikazi(p, "Sifra_Art", "Naracano")
                Vnesi(p, "txtGrNar", "")
                Vnesi(p, "txtBrandOd", "34")
                Brand = Prikazi(p, "Sifra_Art", "Naracano")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"034001 4", "034002 6"}, Site)
        Assert.Equal({"034001 4"}, Grupa)
        Assert.Equal({"034002 6"}, Brand)
    End Sub

    ' a-sost_kons for buyer 003401 in August 2029: 10 of 034001 went in under division 34, 4 of
    ' 034002 under division 341; division 34 keeps the first.
    <Fact>
    Public Sub KonsignacijaPoDivizija()
        Dim Site As String() = Nothing, Divizija As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSostKons)(Poraki, SqlStandIn.Meni("a-sost_kons"),
            Sub(p)
                Vnesi(p, "txtSifraOd", "003401")
                Vnesi(p, "txtOrgEd", "34")
                Vnesi(p, "txtOd", "2029-08-01")
                Vnesi(p, "txtDo", "2029-08-31")
                Izberi(p, "btnPreview")
                Site = Prikazi(p, "Sifra_Art", "Sostojba")
                Vnesi(p, "txtDivizija", "34")
                Divizija = Prikazi(p, "Sifra_Art", "Sostojba")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"034001 10", "034002 4"}, Site)
        Assert.Equal({"034001 10"}, Divizija)
    End Sub

    ' a-specifkup for buyers 003401..003403: "Prik. so pocetno saldo" (the list's fourth entry) with
    ' town G34, or division 1 34, keeps 003401 in the opening balances; with Konfig KojaFirma VELLAZO,
    ' "Nefakturirani ispratnici" with salesmen's group P34 keeps 003401 (F-3401 and 34/10/1 are
    ' salesman 34's), with region R341 the other two.
    <Fact>
    Public Sub SpecifikacijaNaKupuvaciPoGradPodelbaIGrupaNaPatnici()
        Dim PocGrad, PocPod, NefPat, NefReg As String()
        Izvrsi("UPDATE Konfig SET KojaFirma = 'VELLAZO'")
        Try
            Sql.VoEkran(Of WTrgP.PodgSpecKom)(Poraki, SqlStandIn.Meni("a-specifkup"),
                Sub(p)
                    Vnesi(p, "txtSifraOd", "003401")
                    Vnesi(p, "txtSifraDo", "003403")
                    CType(SqlStandIn.Kontrola(p, "lstKojaSpec"), ListBox).TopIndex = 3
                    Cekiraj(p, "lstGradovi", "G34")
                    PocGrad = Tabela(p, "sp_Specif_Komint_Sum", "sifra_kup")
                    Cekiraj(p, "lstGradovi", "G34", False)
                    Vnesi(p, "txtPod1", "34")
                    PocPod = Tabela(p, "sp_Specif_Komint_Sum", "sifra_kup")
                    Vnesi(p, "txtPod1", "")
                    CType(SqlStandIn.Kontrola(p, "lstKojaSpec"), ListBox).TopIndex = 0
                    Izberi(p, "chNefaktIspr")
                    Vnesi(p, "txtGPat", "P34")
                    NefPat = Tabela(p, "sp_Specif_Komint_NefaktIspr", "sifra_kup")
                    Vnesi(p, "txtGPat", "")
                    Cekiraj(p, "lstReg", "R341")
                    NefReg = Tabela(p, "sp_Specif_Komint_NefaktIspr", "sifra_kup")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET KojaFirma = ''")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"003401"}, PocGrad)
        Assert.Equal({"003401"}, PocPod)
        Assert.Equal({"003401"}, NefPat)
        Assert.Equal({"003402", "003403"}, NefReg)
    End Sub

    ' a-speckom_zanaplata for buyers 003401..003403: division 1 34 ticked in its list keeps 003401
    ' (330: F-3401, 34/10/1 and the consignments 34/148/1 and 2); division 34 typed keeps the
    ' consignment 34/148/1 (100).
    <Fact>
    Public Sub SpecifikacijaZaNaplataPoPodelbaIDivizija()
        Dim Pod As String() = Nothing, Div As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSpecKomNaplata)(Poraki, SqlStandIn.Meni("a-speckom_zanaplata"),
            Sub(p)
                Vnesi(p, "txtSifraOd", "003401")
                Vnesi(p, "txtSifraDo", "003403")
                Izberi(p, "btnPreview")
                Cekiraj(p, "lstPod1", "34")
                Pod = Prikazi(p, "Sifra_Kup", "ZaNaplata")
                Cekiraj(p, "lstPod1", "34", False)
                Vnesi(p, "txtDivizija", "34")
                Div = Prikazi(p, "Sifra_Kup", "ZaNaplata")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"003401 330"}, Pod)
        Assert.Equal({"003401 100"}, Div)
    End Sub

    ''' <summary>Presses Prikazi and reads the interest list the viewer shows: each row's cells joined by "|"; closes it.</summary>
    Private Shared Function KamatnaLista(ByVal Ekran As Form) As String()
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().First()
        Dim Redovi As String() = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Tekst(c.Value)))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ' a-klpokart for buyer 003404's partly paid invoices of October 2029, reckoned to 30.11.2029 at the
    ' rates kept under 4299: in denars F-3404 with 2460 paid on 25.10. and 3690 open; in foreign
    ' currency ("Devizno", 978) the same invoice with 40 and 60 EUR (the rates 12 % and the screen's
    ' 10 points).
    <Fact>
    Public Sub KamatnaListaVoDevizi()
        Dim Denari As String() = Nothing, Devizi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPresmQualerexKart)(Poraki, SqlStandIn.Meni("a-klpokart"),
            Sub(p)
                Izberi(p, "btnPreview")
                Vnesi(p, "txtOd", "2029-10-01")
                Vnesi(p, "txtDo", "2029-10-31")
                Vnesi(p, "txtDatQualerex", "2029-11-30")
                Vnesi(p, "txtKomint", "003404")
                Vnesi(p, "txtKomintDo", "003404")
                Vnesi(p, "txtBrQualerexLista", "4299")
                Denari = KamatnaLista(p)
                Izberi(p, "chkDaliDevizno")
                Vnesi(p, "txtValuta", "978")
                Devizi = KamatnaLista(p)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"34-801/3404|2029-10-05|10|2029-10-15|2029-10-25|2460|10|22|14.83", "34-801/3404|2029-10-05|10|2029-10-15|2029-11-30|3690|46|22|102.31"}, Denari)
        Assert.Equal({"34-801/3404|2029-10-05|10|2029-10-15|2029-10-25|40|10|22|0.24", "34-801/3404|2029-10-05|10|2029-10-15|2029-11-30|60|46|22|1.66"}, Devizi)
    End Sub
End Class
