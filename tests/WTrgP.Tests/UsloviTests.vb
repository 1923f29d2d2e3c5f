Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Prices and conditions per client (issue 23): a client's price list typed into a-vnes_cenpokomint
''' is stored, found again on reopening and then gives a document's price for that client.
''' </summary>
<Collection("WTrgP")>
Public Class UsloviTests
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

    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub CenovnikNaKomintentSeZacuvuvaIJaDavaCenataVoDokument()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Dim Cena As Decimal, Rabat As Decimal
        Sql.VoEkran(Of WTrgP.MaskCenovnik)(Poraki, SqlStandIn.Meni("a-vnes_cenpokomint"),
            Sub(m)
                Vnesi(m, "txtKom", "000001")
                Pred = Redovi(m, "lstStavki", "art", "cena", "pop")
                VnesiRed(m, "lstStavki", 2, {"art", "cena", "pop"}, {"txtArt", "txtCena", "txtPopust"}, {"001001", "50", "3"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtKom", "000001")
                Posle = Redovi(m, "lstStavki", "art", "cena", "pop")
                ' The price a document's line gets for this client (MaskDokrStavki, MaskNarStavki).
                Cena = WTrgP.UnvMater.CenaTendNajdi("001001", "000001", Date.Today, Rabat, False, "", "")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001002|58|2"}, Pred.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        Assert.Equal({"001001|50|3", "001002|58|2"}, Posle.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        Assert.Equal(50D, Cena)
        Assert.Equal(3D, Rabat)
        Assert.Contains("EXEC SP_ZacuvajCenovnik @Sifra_Kup='000001', @Sifra_art='001001'", Sql.Log())
    End Sub
End Class
