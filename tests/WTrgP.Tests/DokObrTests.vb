Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Document operations and record screens on unit 60 (seed/98v-dokobr.sql): the
''' reversal of a stored receipt (a-storno), a shop layout's units (a-layoutelem), the cost centres
''' of the cost updates (a-konfazurtros), the groups of brands (a-drgpodel1), the trade book's list
''' (a-matpreg_trg_kniga) and the shortened order entry (a-nar-skr, a-nar-skrM).
''' </summary>
<Collection("WTrgP")>
Public Class DokObrTests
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

    ''' <summary>Clicks a button: it takes the focus first, so the field being typed is left (a grid keeps its row).</summary>
    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        Ekran.ActiveControl = SqlStandIn.Kontrola(Ekran, Kopce)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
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
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>
    ''' Runs Rabota on the screen of the menu code and closes it. The program's questions (MsgKraj) are
    ''' answered yes; every other window is written down in Poraki (a message by its text) and closed.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of Form)(Poraki, Sub()
                                         Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                         Rabota(Maska)
                                         Maska.Close()
                                     End Sub, Sub(m)
                                                  If m.IsMdiChild Then Return
                                                  If TypeOf m Is WTrgP.MsgKraj Then Pritisni(m, "KopceDA") : Return
                                                  Poraki.Add(If(TypeOf m Is WTrgP.MsgOpst, SqlStandIn.Kontrola(m, "txtPoraka").Text, If(TypeOf m Is WTrgP.MsgKopce, SqlStandIn.Kontrola(m, "lblPoraka").Text, SqlStandIn.TekstNaPoraka(m))))
                                                  m.Close()
                                              End Sub)
    End Sub

    <Fact>
    Public Sub ZbirenBrendSeZacuvuvaIOtvora()
        Dim Ime As String = Nothing
        VoMaska("a-drgpodel1", Sub(m)
                                   Vnesi(m, "txtSifra", "60")
                                   Vnesi(m, "txtIme", "Brendovi 60")
                                   Pritisni(m, "cmdPotv")
                                   Vnesi(m, "txtSifra", "")
                                   Vnesi(m, "txtSifra", "60")
                                   Ime = SqlStandIn.Kontrola(m, "txtIme").Text.Trim()
                               End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_ZacuvajZbirenBrand @Sifra_ZBrand=60, @Ime_Brand='Brendovi 60'", Sql.Log())
        Assert.Equal("Brendovi 60", Ime)
    End Sub

    <Fact>
    Public Sub ZbirenBrendBezImeNeSeZacuvuva()
        VoMaska("a-drgpodel1", Sub(m)
                                   Vnesi(m, "txtSifra", "61")
                                   Pritisni(m, "cmdPotv")
                               End Sub)
        ' The program names the empty field and saves nothing.
        Assert.Equal({"NevnesenoPoleIme" & vbLf & vbLf}, Poraki.ToArray())
        Assert.DoesNotContain("@Sifra_ZBrand=61", Sql.Log())
    End Sub

    <Fact>
    Public Sub ElementiNaRasporedSeZacuvuvaatIOtvoraat()
        Dim Najdeni As String() = Nothing
        VoMaska("a-layoutelem", Sub(m)
                                    Vnesi(m, "txtSifra_LayOut", "60")
                                    VnesiRed(m, "lstLayOutElem", 1, {"sifra"}, {"txtSifra_LayOutUnit"}, {"61"})
                                    VnesiRed(m, "lstLayOutElem", 2, {"sifra"}, {"txtSifra_LayOutUnit"}, {"60"})
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifra_LayOut", "")
                                    Vnesi(m, "txtSifra_LayOut", "60")
                                    Najdeni = Redovi(m, "lstLayOutElem", "sifra", "ime")
                                End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_ZacuvajLayOutElem @Sifra_LayOut=60, @Sifra_LayOutUnit=61, @rbr_LayOutUnit=1", Sql.Log())
        Assert.Equal({"61|Kasa", "60|Vlez"}, Najdeni)
    End Sub

    <Fact>
    Public Sub ElementVoRasporedDvapatiSeOdbiva()
        Dim Najdeni As String() = Nothing
        VoMaska("a-layoutelem", Sub(m)
                                    Vnesi(m, "txtSifra_LayOut", "61")
                                    VnesiRed(m, "lstLayOutElem", 1, {"sifra"}, {"txtSifra_LayOutUnit"}, {"60"})
                                    VnesiRed(m, "lstLayOutElem", 2, {"sifra"}, {"txtSifra_LayOutUnit"}, {"60"})
                                    Najdeni = Redovi(m, "lstLayOutElem", "sifra")
                                End Sub)
        ' The program's message (podatok-poveke-stv: the row that holds the unit already) and the second row cleared.
        Assert.Equal({"Podatok poveke stv."}, Poraki.ToArray())
        Assert.Equal({"60"}, Najdeni)
    End Sub

    <Fact>
    Public Sub KonfiguracijaNaTroskoviSeZacuvuvaIOtvora()
        Dim Najdeni As String() = Nothing
        VoMaska("a-konfazurtros", Sub(m)
                                      VnesiRed(m, "lstSostav", 1, {"Sifra_TrosM", "Sifra_Oe", "Sifra_Dok"}, {"txtSifra_TrosM", "txtSifra_Oe", "txtSifra_Dok"}, {"1", "60", "601"})
                                      Pritisni(m, "cmdPotv")
                                  End Sub)
        ' Reopened: the grid's row callback marks the loaded set changed (ForsCepnat), so closing it
        ' asks whether to drop the changes (MsgKraj, answered here).
        VoMaska("a-konfazurtros", Sub(m) Najdeni = Redovi(m, "lstSostav", "Sifra_TrosM", "ImeTrosM", "Sifra_Pat", "Sifra_Oe", "ImeOrg", "Sifra_Dok", "ImeDok"))
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_ZacuvajKonfAzurTros @Sifra_Pat='', @Sifra_Oe='60', @Sifra_Dok='601', @Sifra_TrosM='1'", Sql.Log())
        Assert.Equal({"1|Farma Sever||60|Edinica 60|601|Priem 60"}, Najdeni)
    End Sub

    ''' <summary>Types unit, type and number of a document into the reversal screen.</summary>
    Private Shared Sub Dokument(ByVal e As Form, ByVal Broj As String, ByVal Tip As String)
        Vnesi(e, "txtSifOe", "60")
        Vnesi(e, "txtSifDok", Tip)
        Vnesi(e, "txtBrDok", Broj)
    End Sub

    <Fact>
    Public Sub StornoNaPriemSeZacuvuvaIOtvora()
        Dim Poraka As String = Nothing, Storno As String = Nothing
        VoMaska("a-storno", Sub(e)
                                Dokument(e, "1", "601")
                                Dim Datum = CType(SqlStandIn.Kontrola(e, "txtNovDatum"), DateTimePicker)
                                Datum.Value = New Date(2024, 3, 20)
                                Pritisni(e, "cmdObrabotka")
                                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                                Dokument(e, "1", "602")
                                Storno = SqlStandIn.Kontrola(e, "lblOpisKomint").Text & "|" & SqlStandIn.Kontrola(e, "lblOpisIznos").Text & "|" &
                                    CType(SqlStandIn.Kontrola(e, "txtOpisDatum"), DateTimePicker).Value.ToString("yyyy-MM-dd")
                            End Sub)
        ' The receipt 601/1 is reversed by 602/1 on the day typed: the sugar's 10 kg go out again.
        Assert.Equal("Vnesendok 60-602/1", Poraka)
        Assert.Contains("EXEC sp_ZacuvajStavr @Sifra_oe=60, @Sifra_dok=602, @Broj_Dok=1, @Sifra_Prim=NULL, @Imadodatna=NULL, @RBr=1, @VlIzl='V', @Sifra_art='001002', @Kolic=-10.0000,", Sql.Log())
        Assert.Matches("EXEC SP_ZacuvajDokrStorno @Dokr_ID_Orig=[0-9]+, @Dokr_ID_Storno=[0-9]+", Sql.Log())
        ' Typed again, the stored reversal shows the supplier, the negative total and its date.
        Assert.Equal("000002 Dobavuvac|-1050.0000|2024-03-20", Storno)
        ' The receipt asks how many copies to print (closed: none).
        Assert.Equal(1, Poraki.Count)
        ' Opened in the document screen, the reversed receipt may no longer be changed: the program
        ' says so (dok-e-storniran) and does not take the document up.
        Dim Otvoren As String = Nothing
        VoMaska("a-matdok", Sub(e)
                                For Each p As String() In {({"txtSifra_oe", "60"}), ({"txtSifra_dok", "601"}), ({"txtBroj_dok", "1"})}
                                    Vnesi(e, p(0), p(1))
                                Next
                                Otvoren = CType(Del(e, "MojDokr"), WTrgP.BazaDokr).SostObj.ToString()
                            End Sub)
        Assert.Contains("EXEC SP_Proveri_DokrStorno @DokrID=", Sql.Log())
        Assert.Equal(2, Poraki.Count)
        Assert.Equal("Dok e storniran (Ne moze promena)", Poraki(1))
        Assert.Equal("Nedefiniran", Otvoren)
    End Sub

    <Fact>
    Public Sub StornoNaNepostoeckiDokumentNeSeZacuvuva()
        Dim Poraka As String = Nothing, Pred As Integer = Sql.Log().Length
        VoMaska("a-storno", Sub(e)
                                ' Unit 60 has no receipt 601/9.
                                Dokument(e, "9", "601")
                                Pritisni(e, "cmdObrabotka")
                                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                            End Sub)
        Assert.Equal("Vnesidok", Poraka)
        Assert.DoesNotContain("EXEC SP_ZacuvajDokr ", Sql.Log().Substring(Pred))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PregledNaTrgovskaKnigaGiPokazuvaStavkite()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgBezParam)(Poraki, SqlStandIn.Meni("a-matpreg_trg_kniga"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Select(Function(r) String.Join(" ", r.Row.ItemArray.Select(Function(v) Convert.ToString(v).Trim()).Where(Function(v) v <> "").Take(2))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Each entry of the trade book by its internal number and description: unit 60's entry 60.
        Assert.Contains("60 Kniga 60", Redovi)
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='KnigaTrg", Sql.Log())
    End Sub

    ''' <summary>A field or property of an object the program keeps private.</summary>
    Private Shared Function Del(ByVal Obj As Object, ByVal Ime As String) As Object
        Dim Tip As Type = Obj.GetType()
        Do
            Dim p As Reflection.PropertyInfo = Tip.GetProperty(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(Obj, Nothing)
            Dim f As Reflection.FieldInfo = Tip.GetField(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(Obj)
            Tip = Tip.BaseType
        Loop
    End Function

    ''' <summary>A key pressed in a field, as the keyboard raises it.</summary>
    Private Shared Sub Kopce(ByVal Pole As Control, ByVal Koe As Keys, Optional ByVal Nastan As String = "OnKeyDown")
        GetType(Control).GetMethod(Nastan, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Koe)})
    End Sub

    ''' <summary>Text typed into a field key by key (a grid marks its cell edited), then Enter.</summary>
    Private Shared Sub Tipkaj(ByVal Pole As Control, ByVal Tekst As String)
        Pole.Text = Tekst
        For Each c As Char In Tekst
            Kopce(Pole, CType(AscW(Char.ToUpperInvariant(c)), Keys))
        Next
        Kopce(Pole, Keys.Enter)
    End Sub

    ' The shortened order entry: the unit and the order type come set and locked (a-nar-skr: Konfig
    ' nar_brz_oe 1, nar_brz_dok 55; a-nar-skrM: unit 506 and type 10 fixed by the menu), the
    ' client and the item are typed, F8 saves; the order is found again by its number alone.
    <Theory>
    <InlineData("a-nar-skr", "1/55", "@Sifra_oe=1, @Sifra_nar=55, @Broj_nar=2 OUTPUT,")>
    <InlineData("a-nar-skrM", "506/10", "@Sifra_oe=506, @Sifra_nar=10, @Broj_nar=1 OUTPUT,")>
    Public Sub SkratenaNarackaSeZacuvuvaIOtvora(ByVal Kod As String, ByVal OeNar As String, ByVal Param As String)
        Dim Zadadeno As String = "", Broj As String = "", Stavka As String = ""
        VoMaska(Kod, Sub(n)
                         Zadadeno = SqlStandIn.Kontrola(n, "txtSifra_oe").Text.Trim() & "/" & SqlStandIn.Kontrola(n, "txtSifra_nar").Text.Trim() & " " &
                             CType(SqlStandIn.Kontrola(n, "txtSifra_oe"), TextBox).ReadOnly & " " & SqlStandIn.Kontrola(n, "txtDatum_dok").Enabled
                         Dim Stavki As Object = Del(n, "MatStavki")
                         ' The screen starts in the number, which draws the next one; the client follows.
                         SqlStandIn.Kontrola(n, "txtBroj_nar").Focus()
                         Vnesi(n, "txtSifra_kup", "000001")
                         Dim Lista As WTrgP.NasLstEd = CType(Del(Stavki, "MojList"), WTrgP.NasLstEd)
                         Lista.OdiNaRedicaKolona(1, "sifra_art")
                         Broj = SqlStandIn.Kontrola(n, "txtBroj_nar").Text.Trim()
                         Tipkaj(CType(Del(Stavki, "txtSifraArt"), Control), "001001")
                         Lista.OdiNaKolonaTekRedica("kolic", True)
                         Tipkaj(CType(Del(Stavki, "txtKolic"), Control), "3")
                         Kopce(n, Keys.F8, "OnKeyUp")
                         Vnesi(n, "txtBroj_nar", Broj)
                         Stavka = Lista.Pole("sifra_art", 1) & " " & Lista.Pole("kolic", 1)
                     End Sub)
        Assert.Equal(OeNar & " True False", Zadadeno)
        Assert.Contains("EXEC SP_ZacuvajNaracki " & Param, Sql.Log())
        Assert.Equal("001001 3.0000", Stavka)
        Assert.Empty(Poraki)
    End Sub
End Class
