Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' What the production and finance procedures of the stand-in give on the screens' paths: the
''' realised work per operation (a-rab-oper-real2) with the crop planned on a parcel and the
''' quantity already done (seed/98c-planreal.sql, 98b-troskovi.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ProizFinProcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, "lstStavReal"), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(Red + 1, Koloni(0))
    End Sub

    ''' <summary>What focus leaving a grid cell's editor raises (under Xvfb the moves between editors raise no Leave).</summary>
    Private Shared Sub Napusti(ByVal Pole As Control)
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Opens a screen from the menu as VoEkran does, but answers the program's questions Yes (its
    ''' KopceDA: reopening a stored document asks whether to go on changing it).
    ''' </summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(f.GetType().GetProperty("KopceDA", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(f, Nothing), Button)
                            Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    Odgovor.Start()
                    SqlStandIn.Meni(Kod)()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        Ekran.Close()
                        Application.DoEvents()
                    End Try
                End Using
            End Sub))
    End Sub

    <Fact>
    Public Sub RealiziranaRabotaDavaKulturaNaParcelataIVekeIzvrseno()
        Dim Izvrseno As String = Nothing, Kultura As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskRabPoOperReal)(Poraki, SqlStandIn.Meni("a-rab-oper-real2"),
            Sub(m)
                ' Document 1/91: its row (parcel 1, calves 81, ploughing) shows the 40 done so far.
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBrDok", "91")
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavReal"), WTrgP.NasLstEd)
                l.OdiNaRedicaKolona(1, "kolicina")
                Izvrseno = SqlStandIn.Kontrola(m, "lblSrabKolic").Text
                ' A new document of 2026: leaving parcel 38 takes the crop planned on it that year (wheat,
                ' 80 ha) into the row.
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBrDok", "97")
                Vnesi(m, "txtDelovGod", "2026")
                l.OdiNaRedicaKolona(1, "trosokmesto")
                SqlStandIn.Kontrola(m, "txtTrosokMesto").Text = "38"
                Napusti(SqlStandIn.Kontrola(m, "txtTrosokMesto"))
                Kultura = SqlStandIn.Kontrola(m, "txtDivizii").Text & "|" & SqlStandIn.Kontrola(m, "txtIzvrsenaKolicina").Text
            End Sub)
        Assert.Equal("40", Izvrseno.Replace(".0000", ""))
        Assert.Equal("38|80", Kultura.Replace(".0000", ""))
        Assert.Contains("EXEC sp_DajKolicRabPoOperStav @Delov_God=2026, @Sifra_Div=81, @Sifra_TrosM=1, @Sif_Oper=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub DeviznaKalkulacijaSeOtvoraSoFinansiskiotDokument()
        Dim Fin As String() = Nothing
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                ' Calculation 75/132/1 comes back with its supplier's invoice 75/802/1, stored with
                ' the calculation's number and type (the program first asks to go on changing it).
                Vnesi(e, "txtSifOE", "75")
                Vnesi(e, "txtSifDok", "132")
                Vnesi(e, "txtBrKalk", "1")
                Fin = e.MojDevKalk.SiteFinDok.Where(Function(f) f.Sifra_Kup <> "").Select(Function(f) f.Sifra_OE & "/" & f.Sifra_Dok & "/" & f.Broj_dok & " " & f.Sifra_Kup & " " & f.Pobaruva.ToString("0")).ToArray()
            End Sub)
        Assert.Equal({"75/802/1 750001 6150"}, Fin)
        Assert.Contains("EXEC sp_PodigniAnFinDokDevKalk @Sifra_oe=75, @Sifra_Dok='132', @Broj_Kalk=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub RealiziranaRabotaSeCeniPoNormata()
        Sql.VoEkran(Of WTrgP.MaskRabPoOperReal)(Poraki, SqlStandIn.Meni("a-rab-oper-real2"),
            Sub(m)
                ' Tractor 75M1 (kind 1) with its driver 751 (workplace 1) sowing (38/1) in conditions
                ' 1 on parcel 38: the norm's 900 a hectare, so no question about a zero price.
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBrDok", "98")
                Vnesi(m, "txtDelovGod", "2026")
                Vnesi(m, "txtRabotnik", "751")
                Vnesi(m, "txtMasina", "75M1")
                CType(SqlStandIn.Kontrola(m, "lstStavReal"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "trosokmesto")
                SqlStandIn.Kontrola(m, "txtTrosokMesto").Text = "38"
                Napusti(SqlStandIn.Kontrola(m, "txtTrosokMesto"))
                VnesiRed(m, 1, {"operac", "podoperac", "uslovi", "rabcasovi", "kolicina"}, {"txtOperac", "txtPodOperac", "txtUslovi", "txtRabCasovi", "txtIzvrsenaKolicina"}, {"38", "1", "1", "2", "50"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_DajCenaNormPresmTros @Sif_Oper=38, @Sif_PodOper=1, @Sifra_Mas='75M1', @Sifra_MasPrikl='', @Sifra_Rab=751, @Uslovi='1'", Sql.Log())
        Assert.Matches("EXEC sp_ZacuvajRabPoOperStavReal @Sifra_OE=1, @Broj_Dok=98, .*@EdCena=900", Sql.Log())
    End Sub

    <Fact>
    Public Sub ServisenNalogSoKniziraniDokumentiNeSeMenuva()
        Dim Klient As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskRabNServis)(Poraki, SqlStandIn.Meni("a-servis_rn_priem"),
            Sub(m)
                ' Order 75/1's parts requisition 75-50/1 is posted: the program says so and drops it.
                Vnesi(m, "txtSifOETros", "75")
                Vnesi(m, "txtBrRabNal", "1")
                Klient = SqlStandIn.Kontrola(m, "txtSifKup").Text
            End Sub)
        Assert.Equal("Dokumentite od rabotniot nalog se veke azurirani 75-50/1", Assert.Single(Poraki).Trim())
        Assert.Equal("", Klient)
        Assert.Contains("EXEC SP_Daj_List_AzDok_RabNal @RabNalId=", Sql.Log())
    End Sub
End Class
