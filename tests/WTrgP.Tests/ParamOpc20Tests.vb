Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does: the option, then Prikazi. The buyers 003401..003403 are
''' seed/99zz-param17.sql's, unit 39's invoices and buyers 003901, 003902 seed/99zz-param20.sql's.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc20Tests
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

    ' a-specifkup "Prikaz so pocetno saldo" for buyers 003401..003403: town G34 ticked, or division 1
    ' 34 typed, keeps only 003401 in the detail rows (sp_Specif_Komint), as in the opening balances.
    <Fact>
    Public Sub SpecifikacijaSoPocetnoSaldoRedoviPoGradIPodelba()
        Dim Grad, Pod As String()
        Izvrsi("UPDATE Konfig SET KojaFirma = 'VELLAZO'")
        Try
            Sql.VoEkran(Of WTrgP.PodgSpecKom)(Poraki, SqlStandIn.Meni("a-specifkup"),
                Sub(p)
                    Vnesi(p, "txtSifraOd", "003401")
                    Vnesi(p, "txtSifraDo", "003403")
                    CType(SqlStandIn.Kontrola(p, "lstKojaSpec"), ListBox).TopIndex = 3
                    Cekiraj(p, "lstGradovi", "G34")
                    Grad = Tabela(p, "sp_Specif_Komint", "sifra_kup")
                    Cekiraj(p, "lstGradovi", "G34", False)
                    Vnesi(p, "txtPod1", "34")
                    Pod = Tabela(p, "sp_Specif_Komint", "sifra_kup")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET KojaFirma = ''")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"003401"}, Grad)
        Assert.Equal({"003401"}, Pod)
    End Sub

    ' a-spis_fakt "Vredn plastamb" for unit 39 in March 2029: crates on 39/10/1 (003901) and 39/10/2
    ' (003902); the buyer's division 1 34 or level 34 keeps 39/10/1, region R341 39/10/2.
    <Fact>
    Public Sub VrednostNaAmbalazaPoPodelbaRegionINivo()
        Dim Site, Pod, Region, Nivo As String()
        Sql.VoEkran(Of WTrgP.PodgProdArt)(Poraki, SqlStandIn.Meni("a-spis_fakt"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "39")
                Vnesi(p, "txtOd", "2029-03-01")
                Vnesi(p, "txtDo", "2029-03-31")
                CType(SqlStandIn.Kontrola(p, "chDajTezAmb"), CheckBox).Checked = True
                Site = Tabela(p, "sp_VrednostNaAmbalazaPoDok", "Broj_Dok")
                Vnesi(p, "txtPod1", "34")
                Pod = Tabela(p, "sp_VrednostNaAmbalazaPoDok", "Broj_Dok")
                Vnesi(p, "txtPod1", "")
                Cekiraj(p, "lstReg", "R341")
                Region = Tabela(p, "sp_VrednostNaAmbalazaPoDok", "Broj_Dok")
                Cekiraj(p, "lstReg", "R341", False)
                Vnesi(p, "txtNivo", "34")
                Nivo = Tabela(p, "sp_VrednostNaAmbalazaPoDok", "Broj_Dok")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1", "2"}, Site)
        Assert.Equal({"1"}, Pod)
        Assert.Equal({"2"}, Region)
        Assert.Equal({"1"}, Nivo)
    End Sub
End Class
