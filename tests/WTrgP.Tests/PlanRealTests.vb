Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Production plan against realisation (issue 22, seed/98c-planreal.sql): production phases and the
''' phases of a process, work orders by phase, plans of work per operation carried into their
''' realisation, and the reviews that compute from them.
''' </summary>
<Collection("WTrgP")>
Public Class PlanRealTests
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

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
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
    Public Sub FazaNaProizvodstvoSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskProizFazi)(Poraki, SqlStandIn.Meni("a-proizfazi"),
            Sub(m)
                Vnesi(m, "txtSifra_PFaza", "94")
                Vnesi(m, "txtIme_PFaza", "Pakuvanje")
                Vnesi(m, "txtVlIzlEv", "I")
                Vnesi(m, "txtDaliSifOE", "D")
                Vnesi(m, "txtDaliKolic", "D")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_PFaza", "94")
                Procitano = String.Join("|", {"txtIme_PFaza", "txtVlIzlEv", "txtDaliSifOE", "txtDaliKolic"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Pakuvanje|I|D|D", Procitano)
        Assert.Contains("EXEC sp_ZacuvajProizFazi @Sifra_PFaza=94, @Ime_PFaza='Pakuvanje', @VlIzlEv='I'", Sql.Log())
    End Sub

    <Fact>
    Public Sub FaziNaProcesotSeZacuvuvaatIPovtornoOtvoraat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni("a-proizprocesfazi"),
            Sub(m)
                Vnesi(m, "txtSifra_PProces", "91")
                Pred = Redovi(m, "lstProizProcesFazi", "RbrFaza", "Sifra_PFaza", "Ime_PFaza", "DodOpisFaza")
                VnesiRed(m, "lstProizProcesFazi", 3, {"RbrFaza", "Sifra_PFaza", "DodOpisFaza"}, {"txtRbrFaza", "txtSifra_PFaza", "txtDodOpisFaza"}, {"3", "93", "Vo pecka"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_PProces", "91")
                Posle = Redovi(m, "lstProizProcesFazi", "RbrFaza", "Sifra_PFaza", "Ime_PFaza", "DodOpisFaza")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|91|Priem surovina|Brasno od magacin", "2|92|Mesenje|Testo"}, Pred)
        Assert.Equal({"1|91|Priem surovina|Brasno od magacin", "2|92|Mesenje|Testo", "3|93|Pecenje|Vo pecka"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajProizProcesFazi @Sifra_PProces='91', @Sifra_PFaza='93', @RbrFaza='3'", Sql.Log())
    End Sub
End Class
