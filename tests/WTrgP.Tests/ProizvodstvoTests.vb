Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Production from its menu entries against the SQL Server stand-in (seed/90-proizvodstvo.sql):
''' the bill of material of a finished article (a-sostav) typed, saved and reopened.
''' </summary>
<Collection("WTrgP")>
Public Class ProizvodstvoTests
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

    ''' <summary>The rows of an item grid as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Types one grid row cell by cell as a user does, then moves back to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    <Fact>
    Public Sub SostavSeDopolnuvaZacuvuvaIPovtornoOtvora()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String)
        Dim Polinja As String() = {"txtSifSur", "txtKolicina", "txtCena"}
        Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-sostav", "", "", "", Nothing, Nothing)
                ' The bread's stored bill: flour and sugar.
                Vnesi(m, "txtSifArt", "003001")
                Pred = Redovi(m, "lstSostav", "sur", "imesur", "kol")
                ' The bread as its own material: the program's message, nothing saved.
                VnesiRed(m, "lstSostav", 3, {"sur", "kol", "cena"}, Polinja, {"003001", "1", "20"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                VnesiRed(m, "lstSostav", 3, {"sur", "kol", "cena"}, Polinja, {"002001", "0.05", "50"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifArt", "003001")
                Posle = Redovi(m, "lstSostav", "sur", "imesur", "kol", "cena")
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka & " " & p.Poraka2))
        Assert.Empty(Poraki)
        Assert.Equal({"001001|Brasno T-400 1kg|0.4000", "001002|Secer kristal 1kg|0.0200"}, Pred)
        Assert.Equal({"Ne moze art ist sur "}, Poraka)
        Assert.Equal({"001001|Brasno T-400 1kg|0.4000|38.5000", "001002|Secer kristal 1kg|0.0200|45.0000", "002001|Sok portokal 1l|0.0500|50.0000"}, Posle)
        Assert.DoesNotContain("@Sifra_sur='003001'", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajSostav @Sifra_art='003001', @Sifra_sur='002001', @Ima_Kolic=0.05, @Cena=50", Sql.Log())
    End Sub
    <Fact>
    Public Sub RabotenNalogSeOtvoraZacuvuvaIPovtornoOtvora()
        Dim Broj As String = "", Posle As String() = Nothing, Opis As String = ""
        Dim Polinja As String() = {"txtSifArt", "txtKolic", "txtCena"}
        Sql.VoEkran(Of WTrgP.MaskRabN)(Poraki, SqlStandIn.Meni("a-otv-rabnal"),
            Sub(m)
                ' Unit 1; entering the number field proposes the next one (order 1/1 is seeded).
                Vnesi(m, "txtSifOETros", "1")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                Vnesi(m, "txtOpis", "Leb za praznici")
                VnesiRed(m, "lstStavki", 1, {"sifart", "kolic", "cena"}, Polinja, {"003001", "50", "20"})
                ' The same bread again in row 2: the program's warning, the row stays.
                VnesiRed(m, "lstStavki", 2, {"sifart", "kolic", "cena"}, Polinja, {"003001", "10", "20"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtBrRabNal", Broj)
                Opis = SqlStandIn.Kontrola(m, "txtOpis").Text
                Posle = Redovi(m, "lstStavki", "sifart", "imeart", "kolic")
            End Sub)
        Assert.Equal("2", Broj)
        Assert.Contains("Artiklot go ima na poveke stavki: 003001: Linija 1", Assert.Single(Poraki))
        Assert.Equal("Leb za praznici", Opis)
        Assert.Equal({"003001|Leb bel 0.5kg|50.0000", "003001|Leb bel 0.5kg|10.0000"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajRabNal @Sifra_oeRab=1, @Broj_RabN=2 OUTPUT", Sql.Log())
    End Sub
End Class
