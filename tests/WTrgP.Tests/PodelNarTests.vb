Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Issue 49 (seed 99zz-podel.sql, unit 14): a-podelnar's save, a warehouse location's stock after an
''' issue, a-kartart's opening balance in the grid.
''' </summary>
<Collection("WTrgP")>
Public Class PodelNarTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Leave and Validated handlers take it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ''' <summary>Clicks a grid's cell and types the values into it and the cells Enter moves on to.</summary>
    Private Shared Sub VoMreza(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Kolona As String, ParamArray Vrednosti() As String)
        CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd).OdiNaRedicaKolona(Red, Kolona, True)
        Application.DoEvents()
        For Each v As String In Vrednosti
            Aktivna(Ekran).Text = v
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Keys.Enter)})
            Application.DoEvents()
        Next
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The rows a query gives, each as its columns joined by blanks.</summary>
    Private Function Procitaj(ByVal Tekst As String) As String()
        Dim Redovi As New List(Of String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Using r = k.ExecuteReader()
                While r.Read()
                    Redovi.Add(String.Join(" ", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i)))))
                End While
            End Using
        End Using
        Return Redovi.ToArray()
    End Function

    ' a-podelnar, the approved order 14/55/1 (5 kg of flour, 2 l of juice) split into 3 flour and 2
    ' juice, and 2 flour, F8: two new orders of the type's split type (55, as type 55 names none),
    ' tied to 14/55/1 and keeping its delivery date; the new orders open again.
    <Fact>
    Public Sub PodelbaNaNarackaSeZacuvuva()
        Dim Poruka As String = "", Povtorno As String = ""
        Sql.VoEkran(Of WTrgP.ObrPodelNar)(Poraki, SqlStandIn.Meni("a-podelnar"),
            Sub(e)
                Vnesi(e, "txtOrgEd", "14") : Vnesi(e, "txtSifNar", "55") : Vnesi(e, "txtBroj_Nar", "1")
                VoMreza(e, "lstStavki", 1, "Kolic1", "3", "2")
                VoMreza(e, "lstStavki", 2, "Kolic1", "2")
                VoMreza(e, "lstStavki", 3, "Kolic1")
                Klikni(e, "cmdObrabotka")
                Poruka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Vnesi(e, "txtOrgEd", "14") : Vnesi(e, "txtSifNar", "55") : Vnesi(e, "txtBroj_Nar", "2")
                Povtorno = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        Assert.Contains("Vnesena nova nara~ka 14-55/2", Poruka)
        Assert.Contains("Vnesena nova nara~ka 14-55/3", Poruka)
        Assert.DoesNotContain("Ne e vneseno", Poruka)
        Assert.Equal({"2 001001 3", "2 002001 2", "3 001001 2"},
                     Procitaj("SELECT n.Broj_nar, s.Sifra_Art, CAST(s.Kolic AS INTEGER) FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID " &
                              "WHERE n.Sifra_oe = 14 AND n.Sifra_nar = 55 AND n.Broj_nar > 1 ORDER BY n.Broj_nar, s.RBr"))
        Assert.Equal({"1 55 2 P 2026-12-20", "1 55 3 P 2026-12-20"},
                     Procitaj("SELECT o.Broj_nar, n.Sifra_nar, n.Broj_nar, p.TipPodNar, date(n.Dat_Isporaka) FROM NarPodnar p JOIN Naracki o ON o.NarID = p.NarID_Orig " &
                              "JOIN Naracki n ON n.NarID = p.NarID_PodNar WHERE o.Sifra_oe = 14 ORDER BY n.Broj_nar"))
        Assert.DoesNotContain("ne postoi", Povtorno)
        Assert.Equal("", String.Join("|", Poraki))
    End Sub
End Class
