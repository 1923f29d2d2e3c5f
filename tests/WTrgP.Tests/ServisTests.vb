Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Issue 23's second part: service work orders, vehicles and transport, loans and cheques, the code
''' tables of divisions. Each job is typed into its screen as a user does, saved and reopened from
''' the stand-in (seed/93-servis.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ServisTests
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

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The program's message "not entered, field, X" (resTek's strings).</summary>
    Private Shared Function Nevneseno(ByVal Pole As String) As String
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        Return String.Concat({"nevneseno", "pole", Pole}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
    End Function

    <Fact>
    Public Sub VidNaPrevozSeZacuvuvaIPovtornoOtvora()
        Dim Ime As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskvidVozila)(Poraki, SqlStandIn.Meni("a-vnes_vidvozila"),
            Sub(m)
                Vnesi(m, "txtSifra", "VAN")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Kombe")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "VAN")
                Ime = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        ' Saved without a name first: the program's own message, nothing stored.
        Assert.Equal({Nevneseno("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Kombe", Ime)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajVidVozila")))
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

    ''' <summary>The grid's filled rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub CekoviSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskCekovi)(Poraki, SqlStandIn.Meni("a-vnes_cekovi"),
            Sub(m)
                Dim Den As New Date(2026, 12, 2)
                Dim Otvori = Sub()
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum_Vnes"), DateTimePicker)
                                 Datum.Focus()
                                 Datum.Value = Den
                                 m.SelectNextControl(Datum, True, True, True, True)
                                 Vnesi(m, "txtKojaSmetka", "1")
                             End Sub
                Otvori()
                Dim Polinja As String() = {"txtBr_Cek", "txtBr_Tekovna", "txtIznos", "txtBanka", "txtOpis"}
                Dim Koloni As String() = {"br_cek", "br_tekovna", "iznos", "banka", "opis"}
                VnesiRed(m, "lstStavki", 1, Koloni, Polinja, {"2001", "300-111", "1500", "300", "Kupuvac 000001"})
                VnesiRed(m, "lstStavki", 2, Koloni, Polinja, {"2001", "210-222", "800", "210", "Kupuvac 000002"})
                Pritisni(m, "cmdPotv")
                VnesiRed(m, "lstStavki", 2, {"br_cek"}, {"txtBr_Cek"}, {"2002"})
                Pritisni(m, "cmdPotv")
                Otvori()
                Posle = Redovi(m, "lstStavki", "br_cek", "br_tekovna", "iznos", "banka", "imebanka")
            End Sub)
        ' Two cheques with one number: the program's own message, and the entry stays unsaved.
        Assert.Equal({"Ima dva isti broevi na cekovi 2001"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"2001|300-111|1500|300|Komercijalna banka", "2002|210-222|800|210|NLB banka"}, Posle.Select(Function(r) r.Replace(".00", "")).ToArray())
        Assert.Equal(2, Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("EXEC sp_ZacuvajCekovi")))
    End Sub

    <Fact>
    Public Sub PodelbaNaArtikliSeZacuvuvaIPovtornoOtvora()
        Dim Vrednosti As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskDrugoX)(Poraki, SqlStandIn.Meni("a-podel_art1"),
            Sub(m)
                Vnesi(m, "txtSifra", "5")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Akciski")
                Vnesi(m, "txtKompr", "D")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "5")
                Vrednosti = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtKompr").Text
            End Sub)
        ' The first layer of the articles' marks; every layer goes through the same screen.
        Assert.Equal({Nevneseno("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Akciski|D", Vrednosti)
        Assert.Contains("EXEC SP_ZacuvajDrugo1 @Sifra=5, @Ime='Akciski', @CenaParam=0, @CenaParam2=0, @Kompr='D'", Sql.Log())
    End Sub
End Class
