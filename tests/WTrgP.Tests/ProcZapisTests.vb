Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Write procedures that screens of the shipped menus call on their usual path, each
''' through its screen as a user does it, on seed/98zt-proczapis.sql (unit 83): a pro-forma is
''' deleted (sp_BrisiStaPozic), a card holder is changed (sp_BrisiKartKorDetali) and a chosen sales
''' price list is changed (sp_SM_IzmeniSMCenArtProd).
''' </summary>
<Collection("WTrgP")>
Public Class ProcZapisTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Opens the menu code and runs Rabota on its screen; the program's questions (MsgKraj) are
    ''' answered yes, every other window that comes up is written down in Poraki and closed.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                Rabota(Maska)
                Maska.Dispose()
            End Sub,
            Sub(d)
                If TypeOf d Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                    Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
                End If
            End Sub)
    End Sub

    ''' <summary>Types into a field and moves on, so that its Validated handler takes it.</summary>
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

    ''' <summary>
    ''' Runs Akcija on the price screen while the price list choice window (frmSelektCena) that comes
    ''' up is answered by clicking Kopce on it; the article is then cleared, so that closing the screen
    ''' does not ask the choice again.
    ''' </summary>
    Private Shared Sub SoIzbor(ByVal Ekran As Form, ByVal Kopce As String, ByVal Akcija As Action)
        Using Odgovor As New Timer With {.Interval = 20}
            AddHandler Odgovor.Tick, Sub() Application.OpenForms.OfType(Of WTrgP.frmSelektCena)().ToList().ForEach(
                Sub(f)
                    If f.Tag Is Nothing Then
                        f.Tag = Kopce
                        f.BeginInvoke(New Action(Sub() CType(SqlStandIn.Kontrola(f, Kopce), Button).PerformClick()))
                    End If
                End Sub)
            Application.DoEvents()
            Odgovor.Start()
            Akcija()
        End Using
        SqlStandIn.Kontrola(Ekran, "txtWArt").Text = ""
    End Sub

    ''' <summary>What a screen keeps in a (private) field or property, along the path of names.</summary>
    Private Shared Function Objekt(ByVal Od As Object, ByVal ParamArray Pat() As String) As Object
        For Each Ime As String In Pat
            Dim Tip As Type = Od.GetType()
            Dim Najdeno As Object = Nothing
            Do While Najdeno Is Nothing AndAlso Tip IsNot Nothing
                Dim p = Tip.GetProperty(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                Dim f = Tip.GetField(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                Najdeno = If(p IsNot Nothing, p.GetValue(Od, Nothing), If(f IsNot Nothing, f.GetValue(Od), Nothing))
                Tip = Tip.BaseType
            Loop
            Od = Najdeno
        Next
        Return Od
    End Function

    ''' <summary>Opens pro-forma 83/10/Broj (the proposed new one when Broj is Nothing) by its key fields.</summary>
    Private Shared Sub OtvoriProfaktura(ByVal e As Form, ByVal Broj As String)
        Vnesi(e, "txtSifra_oe", "83")
        Vnesi(e, "txtSifra_nar", "10")
        Vnesi(e, "txtBroj_nar", If(Broj, SqlStandIn.Kontrola(e, "txtBroj_nar").Text))
    End Sub

    <Fact>
    Public Sub ProfakturataSeBrise()
        Dim Stavki As Integer = -1, PoBrisenje As String = ""
        ' a-profak: pro-forma 83/10/1 opened with its item, deleted (the program asks first);
        ' opening its number again gives a new one.
        VoMaska("a-profak",
            Sub(e)
                OtvoriProfaktura(e, "1")
                Stavki = CType(Objekt(e, "MojNar"), WTrgP.BazaNaracki).Stavki.Length
                Pritisni(e, "cmdBrisi")
                OtvoriProfaktura(e, "1")
                PoBrisenje = CType(Objekt(e, "MojNar"), WTrgP.BazaNaracki).SostObj.ToString()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(1, Stavki)
        Assert.Contains("EXEC SP_BrisiNaracki @Sifra_oe=83, @Sifra_nar=10, @Broj_nar=1", Sql.Log())
        Assert.Equal("DefiniranNov", PoBrisenje)
    End Sub
    <Fact>
    Public Sub KorisnikotNaKarticataSeMenuva()
        Dim Ime As String = ""
        ' a-vnes_kor: holder 83000001 of unit 83 opened, the name changed and saved (Potvrdi);
        ' opened again, the holder has the new name.
        VoMaska("a-vnes_kor",
            Sub(m)
                Vnesi(m, "txtSifOe", "83")
                Vnesi(m, "txtSifKor", "83000001")
                Vnesi(m, "txtImeKor", "Ana Novakova")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifOe", "83")
                Vnesi(m, "txtSifKor", "83000001")
                Ime = SqlStandIn.Kontrola(m, "txtImeKor").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_BrisiKartKorDetali @Sifra_Kor='83000001'", Sql.Log())
        Assert.Equal("Ana Novakova", Ime)
    End Sub

    <Fact>
    Public Sub ProdaznataCenaSeMenuva()
        Dim Cena As String = ""
        ' a-sm-cenartprod: beans 830002 get a regular price of 120 for next year (2027 on 17.12.2026:
        ' the program refuses a new price that starts before today); chosen again in the price list
        ' choice it is changed to 130 and saved; chosen once more it shows 130.
        Dim Godina As Integer = Date.Today.Year + 1
        Dim Cenovnik = Sub(Kopce As String, Nova As String)
                           Sql.VoEkran(Of WTrgP.ObrSMCenArtProdGen)(Poraki, SqlStandIn.Meni("a-sm-cenartprod"),
                               Sub(o)
                                   SoIzbor(o, Kopce,
                                       Sub()
                                           Vnesi(o, "txtWArt", "830002")
                                           Cena = SqlStandIn.Kontrola(o, "txtWNovaCenaProd").Text
                                           If Nova Is Nothing Then Exit Sub
                                           CType(SqlStandIn.Kontrola(o, "txtWVaziOd"), DateTimePicker).Value = New Date(Godina, 1, 1)
                                           CType(SqlStandIn.Kontrola(o, "txtWVaziDo"), DateTimePicker).Value = New Date(Godina, 12, 31)
                                           SqlStandIn.Kontrola(o, "txtWNovaCenaProd").Text = Nova
                                           Pritisni(o, "cmdObrabotka")
                                       End Sub)
                               End Sub)
                       End Sub
        Cenovnik("btnNovRedoven", "120")
        Cenovnik("btnOdberi", "130")
        Cenovnik("btnOdberi", Nothing)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_SM_IzmeniSMCenArtProd @Sifra_Art='830002'", Sql.Log())
        Assert.Equal("130.00", Cena)
    End Sub

    <Fact>
    Public Sub KorisnikotOdDrugaEdinicaSeMenuva()
        Dim Limit As String = ""
        ' a-vnes_kor at unit 1's workstation: holder 83000001 of unit 83 typed, its limit 3000
        ' changed to 4500 and saved (Potvrdi); opened again, the holder shows 4500.
        VoMaska("a-vnes_kor",
            Sub(m)
                Vnesi(m, "txtSifKor", "83000001")
                Limit = SqlStandIn.Kontrola(m, "txtLimit").Text
                Vnesi(m, "txtLimit", "4500")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifKor", "83000001")
                Limit &= "|" & SqlStandIn.Kontrola(m, "txtLimit").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_IzmeniKartKor @Sifra_oe=1, @Sifra_Kor='83000001'", Sql.Log())
        Assert.Equal("3000.00|4500.00", Limit)
    End Sub
End Class
