Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Deletes and changes of tables whose save the SQL stand-in already had: each screen's
''' delete or change, done as a user does, is seen in what the screen finds when the code is typed
''' again (seed 98zr-procbrisi.sql, unit 81).
''' </summary>
<Collection("WTrgP")>
Public Class ProcBrisiTests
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
        Application.DoEvents()
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Sets a Konfig field through a-konfigizm (field, size, value, action D); the next start reads it.</summary>
    Private Sub Konfig(ByVal Pole As String, ByVal Vrednost As String)
        Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
            Sub(e)
                Vnesi(e, "txtPole", Pole) : Vnesi(e, "txtGolemina", Vrednost.Length.ToString()) : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                Pritisni(e, "cmdObrabotka")
            End Sub)
    End Sub

    ''' <summary>The grid's rows, the cells of Koloni joined by "|"; empty rows left out.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>
    ''' Runs Rabota on the screen of the menu code; the program's questions (MsgKraj: delete?) are
    ''' answered yes, every other window is written down in Poraki.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  Maska.Close()
                                              End Sub, Sub(m) Pritisni(m, "KopceDA"))
    End Sub

    ' A stored code of each code table (and journal 81/1), deleted in its screen: typed again, the
    ' screen finds nothing (the name field comes back empty; the journal's date is no longer its
    ' stored 2021). Kluc: the key fields and their values; Pole: the field that shows the stored value.
    <Theory>
    <InlineData("a-operac", "txtSifra=000082", "txtIme", "Operacija 82")>
    <InlineData("a-podoperac", "txtOperac=81;txtPodOperac=1", "txtIme", "Podoperacija 81")>
    <InlineData("a-proizproces", "txtSifra_PProces=81", "txtIme_PProces", "Proces 81")>
    <InlineData("a-layout", "txtSifra=81", "txtIme", "Raspored 81")>
    <InlineData("a-layoutunit", "txtSifra=81", "txtIme", "Edinica 81")>
    <InlineData("a-nalogotv", "txtSifNal=81;txtBrNal=1", "txtDatum", "2021")>
    Public Sub SifraSeBriseVoEkranot(ByVal Kod As String, ByVal Kluc As String, ByVal Pole As String, ByVal Ime As String)
        Dim Procitano As New List(Of String)
        Dim Polinja As String()() = Kluc.Split(";"c).Select(Function(p) p.Split("="c)).ToArray()
        VoMaska(Kod, Sub(m)
                         For Each p As String() In Polinja : Vnesi(m, p(0), p(1)) : Next
                         Procitano.Add(SqlStandIn.Kontrola(m, Pole).Text.Trim())
                         Pritisni(m, "cmdBrisi")
                         For Each p As String() In Polinja : Vnesi(m, p(0), p(1)) : Next
                         Procitano.Add(SqlStandIn.Kontrola(m, Pole).Text.Trim())
                     End Sub)
        Assert.Empty(Poraki)
        Assert.Contains(Ime, Procitano(0))
        Assert.DoesNotContain(Ime, Procitano(1))
    End Sub

    <Fact>
    Public Sub IzbrisanKomintentGoNemaKajPatnikot()
        ' With clients given to salesmen (Konfig komintpat D), a-komint deletes client 810002, given
        ' to salesman 81; a-komintpat then lists none for 81.
        Dim Ime As String = Nothing, Komintenti As String() = Nothing
        Konfig("komintpat", "D")
        Try
            VoMaska("a-komint", Sub(m)
                                    Vnesi(m, "txtSifra", "810002")
                                    Ime = SqlStandIn.Kontrola(m, "txtIme").Text
                                    Pritisni(m, "cmdBrisi")
                                End Sub)
        Finally
            Konfig("komintpat", "N")
        End Try
        VoMaska("a-komintpat", Sub(m)
                                   Vnesi(m, "txtSifPat", "81")
                                   Komintenti = Redovi(m, "lstKupObj", "komint")
                               End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Komintent 81", Ime)
        Assert.Empty(Komintenti)
    End Sub

    <Fact>
    Public Sub FinDokSoSopstvenIdSeZacuvuva()
        ' With the documents' ids given by the program's procedure (Konfig anidautoinc N), a-findok
        ' saves buyer 000001's invoice 81/801/1 of 1180; typed again it opens with its amount.
        Dim Procitano As String = Nothing
        Konfig("anidautoinc", "N")
        Try
            VoMaska("a-findok", Sub(m)
                                    For Each p As String() In {({"txtSifOE", "81"}), ({"txtSifDok", "801"}), ({"txtBrDok", "1"}), ({"txtSifKom", "1"}), ({"txtExtBrDok", "F-81"}),
                                                                ({"txtRok", "15"}), ({"txtIznos", "1180"}), ({"txtDDV1", "180"}), ({"txtOpis", "Faktura 81"})}
                                        Vnesi(m, p(0), p(1))
                                    Next
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifOE", "81") : Vnesi(m, "txtSifDok", "801") : Vnesi(m, "txtBrDok", "1")
                                    Procitano = SqlStandIn.Kontrola(m, "txtExtBrDok").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
                                End Sub)
        Finally
            Konfig("anidautoinc", "D")
        End Try
        Assert.Equal("F-81|1180.00", Procitano)
    End Sub

    <Fact>
    Public Sub AvtKontiranjeSeMenuvaIBrise()
        ' a-avtkont (from the left menus of the account screens): units' group GR81, document group
        ' PR81. The rules' journal type changed to 81 and saved; reopened; then the set deleted.
        ' Each look in a screen of its own: a screen keeps the rules it showed for a key with none.
        Dim Procitano As New List(Of String)
        Dim Otvori = Sub(m As Form)
                         Vnesi(m, "txtSifGrOrg", "GR81")
                         Vnesi(m, "txtSifGrDok", "PR81")
                         Procitano.Add(SqlStandIn.Kontrola(m, "txtSifNal").Text & ": " & String.Join(" ", Redovi(m, "lstAvtKont", "kto", "dp", "koji")))
                     End Sub
        VoMaska("a-avtkont", Sub(m)
                                 Otvori(m)
                                 Vnesi(m, "txtSifNal", "81")
                                 Pritisni(m, "cmdPotv")
                             End Sub)
        VoMaska("a-avtkont", Sub(m)
                                 Otvori(m)
                                 Pritisni(m, "cmdBrisi")
                             End Sub)
        VoMaska("a-avtkont", Sub(m) Otvori(m))
        Assert.Empty(Poraki)
        Assert.Equal({"10: 6600|D|0 2200|P|9", "81: 6600|D|0 2200|P|9", ": "}, Procitano.ToArray())
    End Sub

    <Fact>
    Public Sub OslobodenaOtkupnaBeleskaSeObrabotuvaPovtorno()
        ' a-obrzbpri: the collective note 81/2/1 freed ("Oslobodi"); supplier 810001's intake receipt
        ' 81/88/1 of 15.6.2027 it held is then taken into a new note by a run up to that day.
        Dim Tekst As String = ""
        Sql.VoEkran(Of WTrgP.ObrZbPri)(Poraki, SqlStandIn.Meni("a-obrzbpri"),
            Sub(o)
                Vnesi(o, "txtSifOE", "81") : Vnesi(o, "txtSifDok", "2") : Vnesi(o, "txtBrDok", "1")
                Pritisni(o, "btnOslobodi")
                Vnesi(o, "txtSifKupOd", "810001") : Vnesi(o, "txtSifKupDo", "810001")
                CType(SqlStandIn.Kontrola(o, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2027, 6, 15)
                Pritisni(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        ' The one question, print the documents?, answered no.
        Assert.Single(Poraki)
        Assert.DoesNotContain("NE SE NAPRAVI", Tekst)
    End Sub

End Class
