Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Production receipts and phases, the warehouse's expiry report, pallets and status,
''' driven from the menu on unit 17 (seed/99zz-proizwhm.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ProizWhmTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Button = CType(SqlStandIn.Kontrola(Ekran, Ime), Button)
        Kopce.Focus()
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>Types one grid row cell by cell as a user does, then moves on to the next row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(Red + 1, Koloni(0))
    End Sub

    Private Function Vrednost(ByVal Tekst As String) As String
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Opens a screen from its menu code and runs Akcija in it. The work-order list is answered
    ''' as a user does: its rows are written into Lista, and Enter on order 17/171 takes it (Escape
    ''' when it is not listed); "go on changing it?" is answered yes; other messages go to Poraki.
    ''' </summary>
    Private Sub VoEkranSoNalog(ByVal Kod As String, ByVal Lista As List(Of String), ByVal Akcija As Action(Of Form))
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                Akcija(m)
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf f Is WTrgP.frmSelektRabNalGen Then
                    Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                    Dim Redovi = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("Sifra_OERab", r).Trim() & "/" & l.Pole("Broj_RabN", r).Trim()).Where(Function(s) s <> "/").ToList()
                    Lista.AddRange(Redovi)
                    Dim Red As Integer = Redovi.IndexOf("17/171") + 1
                    If Red = 0 Then
                        f.Close()
                        Return
                    End If
                    l.OdiNaRedicaKolona(Red, "Sifra_OERab")
                    Application.DoEvents()
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.ActiveControl, New Object() {New KeyEventArgs(Keys.Enter)})
                    Application.DoEvents()
                ElseIf Not f.IsMdiChild Then
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
    End Sub

    <Fact>
    Public Sub PriemOdProizvodstvoGoNudiNalogotNaPrimackataEdinica()
        ' a-priem-proiz, receipt type 60 of unit 17: the empty order number opens the receiving
        ' unit's open orders (17/171 is received in unit 17); the order taken, 50 loaves, saved.
        Dim Lista As New List(Of String)
        VoEkranSoNalog("a-priem-proiz", Lista,
            Sub(m)
                Vnesi(m, "txtSifOETros", "17")
                Vnesi(m, "txtSifDok", "60")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"003001", "50"})
                Klikni(m, "cmdPotv")
            End Sub)
        Assert.Equal({"17/171"}, Lista)
        Assert.Matches("EXEC sp_ZacuvajDokRabNal @DokrID=\d+, @RabNalID=\d+, @Sifra_Oe='17'", Sql.Log())
        Assert.Contains("@Tip_RabStav='P'", Sql.Log())
    End Sub

    <Fact>
    Public Sub FazaSeZacuvuvaSoRedniotBrojNaOdbranataFaza()
        ' a-rabnal-pp-fazi, unit 17, order 17/171 from the list (process 91), its second phase 92
        ' (Rbr 2); the unit's field passed again (the record reloads), 40 kneaded, saved: the entry
        ' keeps phase number 2.
        Dim Lista As New List(Of String), Rbr As String = ""
        VoEkranSoNalog("a-rabnal-pp-fazi", Lista,
            Sub(m)
                Vnesi(m, "txtSifOETros", "17")
                Dim Faza = CType(SqlStandIn.Kontrola(m, "cmbFazi"), ComboBox)
                Faza.Focus()
                Faza.SelectedIndex = 1
                m.SelectNextControl(Faza, True, True, True, True)
                Rbr = SqlStandIn.Kontrola(m, "lblImeRbrFaza").Text
                Dim Oe As Control = SqlStandIn.Kontrola(m, "txtSifOETros")
                Oe.Focus()
                m.SelectNextControl(Oe, True, True, True, True)
                Vnesi(m, "txtKolic", "40")
                Klikni(m, "cmdPotv")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"17/171"}, Lista)
        Assert.Equal("2", Rbr)
        Assert.Equal("2", Vrednost("SELECT f.RbrFaza FROM RabNalPPFazi f JOIN RabNal r ON r.RabNalID = f.RabNalID WHERE r.Sifra_oeRab = 17 AND r.Broj_RabN = 171 AND f.Sifra_PFaza = 92"))
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' a-mag_sost for unit 17 with "Nov sistem" ticked and Izberi's options, shown in the grid; its
    ''' rows (the named columns joined by spaces).
    ''' </summary>
    Private Function Sostojba(ByVal Izberi As Action(Of Form), ParamArray Koloni As String()) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgWHM)(Poraki, SqlStandIn.Meni("a-mag_sost"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "17")
                CType(SqlStandIn.Kontrola(p, "chWHM10"), CheckBox).Checked = True
                Izberi(p)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().LastOrDefault()
                If Izv Is Nothing Then Return
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = If(Mreza.DataSource Is Nothing, New String() {}, CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r(Koloni(0))).Trim() <> "").
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray())
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub IzvestajZaRokotGiBroiDeniteDoRokot()
        ' With Konfig poc_dat_whm10, a-mag_sost "Izv expiry date", 400 days, unit 17: the flour's lot
        ' L-1701 (expired 1.1.2020, yymmdd 200101) is listed with its days; the juice's L-1702
        ' (31.12.2099) is not.
        Dim Redovi As String() = Nothing
        Izvrsi("UPDATE Konfig SET poc_dat_whm10 = '2020-01-01'")
        Try
            Redovi = Sostojba(Sub(p)
                                  CType(SqlStandIn.Kontrola(p, "chIzvExpiryDate"), CheckBox).Checked = True
                                  Vnesi(p, "txtRzD", "400")
                              End Sub, "Sifra_Art", "LotBr", "DenaDoRok")
        Finally
            Izvrsi("UPDATE Konfig SET poc_dat_whm10 = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"001001 L-1701 " & (New Date(2020, 1, 1) - Date.UtcNow.Date).Days}, Redovi)
    End Sub

    <Fact>
    Public Sub PoleZaPaletaGoPrifakaZnakotNaPaletata()
        ' a-mag_sost, unit 17: pallet 017000000000000017 typed is taken (its lookup answers with
        ' the mark); F12 on the field lists the pallets (frmMatic "SSCC", as a-magstavr's picker).
        Dim Ime As String = Nothing, Lista As New List(Of String)
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-mag_sost", "", "", "", Nothing, Nothing)
                Vnesi(p, "txtOrgEd", "17")
                Vnesi(p, "txtSSCC", "017000000000000017")
                Ime = SqlStandIn.Kontrola(p, "lblImeSSCC").Text
                ' The field emptied again (so that a refused pallet does not hold the screen), F12 lists the pallets.
                Dim Pole As Control = SqlStandIn.Kontrola(p, "txtSSCC")
                Pole.Text = ""
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Keys.F12)})
                p.Close()
            End Sub,
            Sub(f)
                If f.IsMdiChild OrElse TypeOf f Is WTrgP.MeniKvadr Then Return
                If TypeOf f Is WTrgP.frmMatic Then
                    Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                    Lista.AddRange(l.Items.Cast(Of ListViewItem)().SelectMany(Function(r) r.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(c) c.Text.Trim())))
                Else
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
                f.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("017000000000000017", Ime)
        Assert.Contains("017000000000000017", Lista)
    End Sub

    <Fact>
    Public Sub StatusotGiOstavaStavkiteNaDokumentot()
        ' a-magstatus, receipt 17/20/1701 (material and warehouse items): the juice goes into
        ' quarantine (status 3) and is saved; the document keeps its material items and its
        ' warehouse items keep their numbers, lots, expiry and pallet.
        Dim Posle As String() = Nothing
        Dim Stavki As String = "SELECT group_concat(RBr || ':' || Sifra_Art || ':' || CAST(Kolic AS REAL) || ':' || CAST(Cena AS REAL), ' ') FROM " &
            "(SELECT s.* FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID WHERE d.Sifra_oe = 17 AND d.Sifra_dok = 20 AND d.Broj_dok = 1701 ORDER BY s.RBr)"
        Dim MagStavki As String = "SELECT group_concat(Rbr || ':' || Sifra_Art || ':' || CAST(Kolic AS REAL) || ':' || LotBr || ':' || RokRed || ':' || IFNULL(SSCC_Oznaka, '') || ':' || Sifra_KatStatus, ' ') FROM " &
            "(SELECT m.* FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID WHERE d.Sifra_oe = 17 AND d.Sifra_dok = 20 AND d.Broj_dok = 1701 ORDER BY m.Rbr)"
        Dim Pred As String = Vrednost(Stavki)
        ' Konfig dalisscc D (the pallets kept on the items), read as the program starts.
        Izvrsi("UPDATE Konfig SET dalisscc = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.MaskMagStatus)(Poraki, SqlStandIn.Meni("a-magstatus"),
                Sub(m)
                    Vnesi(m, "txtSifOE", "17")
                    Vnesi(m, "txtSifDok", "20")
                    Vnesi(m, "txtBrDok", "1701")
                    VnesiRed(m, "lstStavki", 2, {"status"}, {"txtKatStatus"}, {"3"})
                    Klikni(m, "cmdPotv")
                    Vnesi(m, "txtSifOE", "17")
                    Vnesi(m, "txtSifDok", "20")
                    Vnesi(m, "txtBrDok", "1701")
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    Posle = Enumerable.Range(1, Lista.Items.Count).Select(Function(r) Lista.Pole("sifart", r).Trim() & "|" & Lista.Pole("status", r).Trim()).Where(Function(s) s <> "|").ToArray()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET dalisscc = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"001001|1", "002001|3"}, Posle)
        Assert.Equal("1:001001:10.0:38.5 2:002001:6.0:60.0", Pred)
        Assert.Equal(Pred, Vrednost(Stavki))
        Assert.Equal("1:001001:10.0:L-1701:200101::1 2:002001:6.0:L-1702:991231:017000000000000017:3", Vrednost(MagStavki))
    End Sub
End Class
