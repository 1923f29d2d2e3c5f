Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The clients' groups for calculation (MeniDod81/86). Each job opens from its menu code,
''' works on the stand-in's stored rows (seed/98n-cenart.sql) and is checked against what reached
''' the stand-in.
''' </summary>
<Collection("WTrgP")>
Public Class CenArtTests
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

    ''' <summary>Types a grid row's cells, then moves back to row 1 so the cells are taken.</summary>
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

    ''' <summary>The rows of the last grid report shown, as the given columns joined by spaces.</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub GrupiZaPresmetkaSeZacuvuvaatIPecatat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Pecateni As String() = Nothing
        ' a-presm_grupi: client 000051 shows its stored group 1; a second number 1 is refused with
        ' the program's own message; group 2 is added and saved, and reopening shows both.
        Sql.VoEkran(Of WTrgP.MaskPresmGrupi)(Poraki, SqlStandIn.Meni("a-presm_grupi"),
            Sub(m)
                Vnesi(m, "txtSifra_Kup", "000051")
                Pred = Redovi(m, "lstPresmGrupi", "broj", "ime")
                VnesiRed(m, "lstPresmGrupi", 2, {"broj", "ime"}, {"txtBroj_PresmGrupa", "txtIme_PresmGrupa"}, {"1", "Dupla"})
                VnesiRed(m, "lstPresmGrupi", 2, {"broj", "ime"}, {"txtBroj_PresmGrupa", "txtIme_PresmGrupa"}, {"2", "Maloprodazba"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
            End Sub)
        Sql.VoEkran(Of WTrgP.MaskPresmGrupi)(Poraki, SqlStandIn.Meni("a-presm_grupi"),
            Sub(m)
                Vnesi(m, "txtSifra_Kup", "000051")
                Posle = Redovi(m, "lstPresmGrupi", "broj", "ime")
            End Sub)
        ' a-pregl_presm_grupi: every client's groups in the grid.
        Sql.VoEkran(Of WTrgP.PodgPresmGrupi)(Poraki, SqlStandIn.Meni("a-pregl_presm_grupi"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Pecateni = RedoviNaPregled("Sifra_Kup", "Broj_PresmGrupa", "Ime_PresmGrupa")
            End Sub)
        Assert.Equal({"1|Golemoprodazba"}, Pred)
        Assert.Single(Poraki)
        Assert.Equal({"1|Golemoprodazba", "2|Maloprodazba"}, Posle)
        Assert.Contains("000051 2 Maloprodazba", Pecateni)
        Assert.Contains("EXEC sp_ZacuvajPresmGrupa @Sifra_Kup='000051', @Broj_PresmGrupa=2, @Ime_PresmGrupa='Maloprodazba'", Sql.Log())
    End Sub

    ''' <summary>Sets a date field's value.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal d As Date)
        CType(SqlStandIn.Kontrola(Ekran, Ime), DateTimePicker).Value = d
    End Sub

    ''' <summary>Prints from the screen: option Opcija (from 1) of the print choice is ticked and confirmed; the report's rows as the given columns.</summary>
    Private Shared Function PecatiIzbor(ByVal Ekran As Form, ByVal Opcija As Integer, ParamArray Koloni As String()) As String()
        ' The choice is answered as soon as the dialog's own loop runs (a message posted to the
        ' screen, posted again until the dialog is up), before the messages' timer could take it.
        Dim Kraj As Date = Date.Now.AddSeconds(30)
        Dim Odgovori As Action = Nothing
        Odgovori = Sub()
                       Dim Izbor = Application.OpenForms.OfType(Of WTrgP.IzborOpstGrp)().Where(Function(f) f.Visible).ToList()
                       If Izbor.Count = 0 Then
                           If Date.Now < Kraj Then Ekran.BeginInvoke(Odgovori)
                           Return
                       End If
                       Izbor.ForEach(Sub(f)
                                         f.Controls.OfType(Of WTrgP.OpstRadioButton)().Where(Function(r) r.KojPoRed = Opcija - 1).ToList().ForEach(Sub(r) r.Checked = True)
                                         f.DialogResult = DialogResult.Yes
                                     End Sub)
                   End Sub
        Ekran.BeginInvoke(Odgovori)
        CType(SqlStandIn.Kontrola(Ekran, "cmdPecati"), Button).PerformClick()
        Return RedoviNaPregled(Koloni).Select(Function(r) r.Replace(".0000", "").Replace(".00", "")).ToArray()
    End Function

    <Fact>
    Public Sub CenovnikNaDobavuvacotSeZacuvuvaIOtvora()
        Dim Listi As String() = Nothing, Grupi As String() = Nothing, Pecateni As String() = Nothing
        Dim Denes As Date = Date.Today
        ' a-sm-cendob: a new regular list of supplier 000051 from today for 30 days, 5 % on the
        ' supplier's own level (group 0) and 3 % on its group 1; reopening shows the list and its
        ' discounts; a new list ending before it starts gives the program's own message.
        Sql.VoEkran(Of WTrgP.ObrSMCenDob)(Poraki, SqlStandIn.Meni("a-sm-cendob"),
            Sub(o)
                Vnesi(o, "txtKom", "000051")
                CType(SqlStandIn.Kontrola(o, "cmdNovCen"), Button).PerformClick()
                SqlStandIn.Kontrola(o, "txtImeCen").Text = "Osnoven"
                Datum(o, "txtVaziOd", Denes) : Datum(o, "txtVaziDo", Denes.AddDays(30))
                SqlStandIn.Kontrola(o, "txtRokPlak").Text = "15"
                VnesiRed(o, "lstCenGrOrg", 1, {"rabat11"}, {"txtRabat11"}, {"5"})
                VnesiRed(o, "lstCenGrOrg", 2, {"rabat11"}, {"txtRabat11"}, {"3"})
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Sql.VoEkran(Of WTrgP.ObrSMCenDob)(Poraki, SqlStandIn.Meni("a-sm-cendob"),
            Sub(o)
                Vnesi(o, "txtKom", "000051")
                Listi = Redovi(o, "lstCenDob", "ime", "redakc", "sifraplak", "aktiven")
                Grupi = Redovi(o, "lstCenGrOrg", "presm", "rabat11")
                Pecateni = PecatiIzbor(o, 1, "Sifra_Kup", "SmCenDob_Ime", "Broj_PresmGrupa", "RabatProc1")
                CType(SqlStandIn.Kontrola(o, "cmdNovCen"), Button).PerformClick()
                Datum(o, "txtVaziOd", Denes.AddDays(40)) : Datum(o, "txtVaziDo", Denes.AddDays(35))
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        Assert.Equal({"Osnoven|R|15|D"}, Listi)
        Assert.Contains("0|5", Grupi)
        Assert.Contains("1|3", Grupi)
        Assert.Contains("000051 Osnoven 0 5", Pecateni)
        Assert.Contains("000051 Osnoven 1 3", Pecateni)
        Assert.Contains("EXEC sp_Sm_Pregl_CenDob @Sifra_Kup='000051', @SmCenDobID=1", Sql.Log())
        Assert.Single(Poraki)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_SM_ZacuvajSMCenDob @")))
        Assert.Contains("EXEC sp_SM_ZacuvajSMCenDob_Sta @SMCenDobID=1, @Sifra_Kup='000051', @Broj_PresmGrupa=1, @Sifra_Plak=0, @RabatProc1=3", Sql.Log())
    End Sub

    <Fact>
    Public Sub NabavnaCenaNaArtiklotSeZacuvuvaIOtvora()
        Dim Listi As String() = Nothing, Dobav As String = "", Pecateni As String() = Nothing
        Dim Denes As Date = Date.Today
        ' a-sm-cenartnab: article 051001 shows its supplier 000051 and group 1; a new regular list
        ' at 120 less 10 % from today for 30 days is saved and reopens; a new list at price 0 gives
        ' the program's own message and is not saved.
        Sql.VoEkran(Of WTrgP.ObrSMCenArtNab)(Poraki, SqlStandIn.Meni("a-sm-cenartnab"),
            Sub(o)
                Vnesi(o, "txtArt", "051001")
                Dobav = SqlStandIn.Kontrola(o, "lbltxtImeKup").Text
                CType(SqlStandIn.Kontrola(o, "cmdNovCen"), Button).PerformClick()
                SqlStandIn.Kontrola(o, "txtImeCen").Text = "Redovna"
                Datum(o, "txtVaziOd", Denes) : Datum(o, "txtVaziDo", Denes.AddDays(30))
                SqlStandIn.Kontrola(o, "txtCenaNab").Text = "120"
                SqlStandIn.Kontrola(o, "txtRabat11").Text = "10"
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Sql.VoEkran(Of WTrgP.ObrSMCenArtNab)(Poraki, SqlStandIn.Meni("a-sm-cenartnab"),
            Sub(o)
                Vnesi(o, "txtArt", "051001")
                Listi = Redovi(o, "lstCenDob", "ime", "cenanab", "rabat1", "redakc", "aktiven")
                Pecateni = PecatiIzbor(o, 2, "Sifra_Art", "SmCenArtNab_Ime", "CenaNab", "RabatProc1", "NetoNabavna")
                CType(SqlStandIn.Kontrola(o, "cmdNovCen"), Button).PerformClick()
                Datum(o, "txtVaziOd", Denes.AddDays(40)) : Datum(o, "txtVaziDo", Denes.AddDays(50))
                SqlStandIn.Kontrola(o, "txtCenaNab").Text = "0"
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        Assert.Equal("Kupuvac 51 (obr.grupa:1)", Dobav)
        Assert.Equal({"Redovna|120.00|10|R|D"}, Listi)
        Assert.Equal({"051001 Redovna 120 10 108"}, Pecateni)
        Assert.Contains("EXEC sp_Sm_Pregl_CenArtNab @Sifra_Art='051001', @SmCenArtNabID=", Sql.Log())
        Assert.Single(Poraki)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_SM_ZacuvajSMCenArtNab @")))
        Assert.Contains("EXEC sp_SM_PostaviNabCena_Katart_1Art @Sifra_Art='051001'", Sql.Log())
    End Sub
End Class
