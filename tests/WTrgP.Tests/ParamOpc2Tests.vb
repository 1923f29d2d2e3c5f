Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the stand-in's procedures accepted and dropped (procedures M–Z),
''' chosen as a user does: the option, then Ekran (the rows in a grid).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc2Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vklucen As Boolean = True)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        OtvoriTab(l)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Opens the tab that holds the control, as a user clicks it.</summary>
    Private Shared Sub OtvoriTab(ByVal Pole As Control)
        Dim Strana As Control = Pole.Parent
        Do Until Strana Is Nothing OrElse TypeOf Strana Is TabPage
            Strana = Strana.Parent
        Loop
        If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage) : Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Chooses Preview, presses Prikazi and reads the viewer's rows as Red gives them; closes it.</summary>
    Private Shared Function Preview(ByVal Forma As Form, ByVal Red As Func(Of DataGridViewRow, String)) As String()
        Izberi(Forma, "btnPreview")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>
    ''' Chooses Ekran, presses Prikazi and reads the grid it opened as the given columns joined by blanks
    ''' (rows whose first column is empty, the grid's totals, left out); closes it.
    ''' </summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnEkran")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Tekst(r(Koloni(0))) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as IzvCDOpcTests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-prod_po_dob, unit 1, 1 to 10 December 2026: flour, sugar and juice of supplier 000002 went out for
    ' 2655 at purchase prices; "Vkl finrazl" counts the juice's financial difference 1/3 (written down
    ' by 40 on 1.12) in the purchase value and the difference; a location no article has leaves nothing.
    <Fact>
    Public Sub ProdazbaPoDobavuvaciSoFinansiskiteRazliki()
        Dim Bez As String() = Nothing, So As String() = Nothing, NaLokacija As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProd)(Poraki, SqlStandIn.Meni("a-prod_po_dob"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "1")
                CType(SqlStandIn.Kontrola(p, "txtDatOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDatDo"), DateTimePicker).Value = New Date(2026, 12, 10)
                Bez = Ekran(p, "Sifra_Dob", "Kolic", "VrNabavna", "Razlika")
                Izberi(p, "chVklFinRazl")
                So = Ekran(p, "Sifra_Dob", "Kolic", "VrNabavna", "Razlika")
                SqlStandIn.Kontrola(p, "txtLok").Text = "R18"
                NaLokacija = Ekran(p, "Sifra_Dob", "Kolic", "VrNabavna", "Razlika")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000002 62 2655 1005"}, Bez)
        Assert.Equal({"000002 62 2615 1045"}, So)
        Assert.Contains("@SoFinRazl='D'", Sql.Log())
        Assert.Empty(NaLokacija)
    End Sub

    ' The same with "Prethodna baza" and "Prikazi razlika" (sp_ProdPoDob_Sporedba), in a site whose
    ' Konfig PrethBaza names last year's database.
    <Fact>
    Public Sub ProdazbaPoDobavuvaciSporedenaSoFinansiskiteRazliki()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Izvrsi("UPDATE Konfig SET PrethBaza = 'wtrg2025'")
        Try
            Sql.VoEkran(Of WTrgP.PodgProd)(Poraki, SqlStandIn.Meni("a-prod_po_dob"),
                Sub(p)
                    Cekiraj(p, "lstOrgEd", "1")
                    CType(SqlStandIn.Kontrola(p, "txtDatOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDatDo"), DateTimePicker).Value = New Date(2026, 12, 10)
                    Izberi(p, "chPrethBaza")
                    Izberi(p, "chPrikRazl")
                    Bez = Ekran(p, "Sifra_Dob", "Kolic", "VrNabavna", "Razlika")
                    Izberi(p, "chVklFinRazl")
                    So = Ekran(p, "Sifra_Dob", "Kolic", "VrNabavna", "Razlika")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET PrethBaza = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"000002 62 2655 1005"}, Bez)
        Assert.Equal({"000002 62 2615 1045"}, So)
        Assert.Contains("EXEC sp_ProdPoDob_Sporedba", Sql.Log())
    End Sub

    Private Shared Function Ruta(ByVal r As DataGridViewRow) As String
        Return r.Cells("Sifra_Pat").Value & " " & CDate(r.Cells("Datum").Value).ToString("dd.MM") & " " & r.Cells("Sifra_Kup").Value
    End Function

    ' a-preglruti with the group of salesmen G87 (87 and 88), all dates: their routes of September 2027,
    ' not salesman 71's of July.
    <Fact>
    Public Sub PregledNaRutitePoGrupaPatnici()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-preglruti"),
            Sub(p)
                Vnesi(p, "txtGrPat", "G87")
                Rez = Preview(p, AddressOf Ruta)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87 06.09 008701", "87 06.09 008702", "87 07.09 008701", "88 06.09 008703"}, Rez)
    End Sub

    ' a-detalruti, 1.7 to 30.9.2027, group G87 and the client division 87 (client 008701), then the
    ' same division ticked "kontra": the group's other clients.
    <Fact>
    Public Sub DetalenPregledNaRutitePoGrupaIPodelba()
        Dim Podelba As String() = Nothing, Kontra As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-detalruti"),
            Sub(p)
                Vnesi(p, "txtDatOd", "2027-07-01")
                Vnesi(p, "txtDatDo", "2027-09-30")
                Vnesi(p, "txtGrPat", "G87")
                Vnesi(p, "txtPod1", "87")
                Podelba = Preview(p, AddressOf Ruta)
                Izberi(p, "chKPod1")
                Kontra = Preview(p, AddressOf Ruta)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87 06.09 008701", "87 07.09 008701"}, Podelba)
        Assert.Equal({"87 06.09 008702", "88 06.09 008703"}, Kontra)
    End Sub

    ' a-preglrutiplan on 15.9.2027 for the group G87: salesman 87's Wednesday plan, not salesman 18's.
    <Fact>
    Public Sub PlanNaRutitePoGrupaPatnici()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-preglrutiplan"),
            Sub(p)
                Vnesi(p, "txtDatOd", "2027-09-15")
                Vnesi(p, "txtGrPat", "G87")
                Rez = Preview(p, Function(r) r.Cells("Sifra_Pat").Value & " " & r.Cells("DenOdNedela").Value & " " & r.Cells("Sifra_Kup").Value)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87 3 008701"}, Rez)
    End Sub

    ' a-mcsostdat on 12.12.2026 for a group of salesmen: salesman 71's record at client 000001 is in his
    ' group G77's state, not in group G87's.
    <Fact>
    Public Sub SostojbaKajKlientitePoGrupaPatnici()
        Dim Grupi As New List(Of String())
        Sql.VoEkran(Of WTrgP.PodgPregTrans)(Poraki, SqlStandIn.Meni("a-mcsostdat"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 12, 12)
                For Each Grupa As String In {"G77", "G87"}
                    Vnesi(p, "txtGrPat", Grupa)
                    Grupi.Add(Preview(p, Function(r) r.Cells("Sifra_Pat").Value & " " & r.Cells("Sifra_Kup").Value))
                Next
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"71 000001"}, Grupi(0))
        Assert.Empty(Grupi(1))
    End Sub

    ' a-plan_pvo for Thursday 20.5.2027: the bread 009502 is of group 001, so group 002's order has none.
    <Fact>
    Public Sub NalogZaProizvodstvoPoGrupa()
        Dim Grupi As New List(Of String())
        Sql.VoEkran(Of WTrgP.PodgPlanPvoIsporaka)(Poraki, SqlStandIn.Meni("a-plan_pvo"),
            Sub(p)
                Vnesi(p, "txtOd", "2027-05-20")
                For Each Grupa As String In {"001", "002"}
                    Vnesi(p, "txtGr", Grupa)
                    Grupi.Add(Preview(p, Function(r) CStr(r.Cells("Sifra_Art").Value)))
                Next
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("009502", Grupi(0))
        Assert.DoesNotContain("009502", Grupi(1))
    End Sub

    ' a-plan_isp, unit 95, 20.5.2027: order 95/55/1's 25 loaves; the bread has no supplier, so the order
    ' for supplier 000002 holds nothing.
    <Fact>
    Public Sub NalogZaIsporakaPoDobavuvac()
        Dim Site As String() = Nothing, Dobavuvac As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPlanPvoIsporaka)(Poraki, SqlStandIn.Meni("a-plan_isp"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95")
                Vnesi(p, "txtOd", "2027-05-20")
                Site = Preview(p, Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value)
                Vnesi(p, "txtDob", "000002")
                Dobavuvac = Preview(p, Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000095 009502"}, Site)
        Assert.Empty(Dobavuvac)
    End Sub

    ' a-toplistaopt, 1 to 20 December 2026, units 2 and 7 ticked: unit 1's sales of sugar 001002 are not
    ' theirs; "articles without sales" lists it with none sold; the article mark 94 keeps 940001, the
    ' location R91 keeps 910002.
    <Fact>
    Public Sub OptimalnaZalihaNaIzbraniteEdinici()
        Dim Bez As String() = Nothing, SoArtBezProd As String() = Nothing, Oznaka As String() = Nothing, Lokacija As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistaopt"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "2")
                Cekiraj(p, "lstOrgEd", "7")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 20)
                Bez = Ekran(p, "Sifra_Art", "Prodadeno")
                Izberi(p, "chArtBezProd")
                SoArtBezProd = Ekran(p, "Sifra_Art", "Prodadeno")
                Vnesi(p, "txtDrugo1", "94")
                Oznaka = Ekran(p, "Sifra_Art", "Prodadeno")
                Vnesi(p, "txtDrugo1", "")
                Vnesi(p, "txtLok", "R91")
                Lokacija = Ekran(p, "Sifra_Art", "Prodadeno")
            End Sub)
        Assert.Empty(Poraki)
        Assert.DoesNotContain(Bez, Function(r) r.StartsWith("001002 "))
        Assert.Contains("001002 0", SoArtBezProd)
        Assert.Equal({"940001 0"}, Oznaka)
        Assert.Equal({"910002 0"}, Lokacija)
    End Sub

    ' a-spor_pvo_narac, units of group IS, May 2027, the bread 009502: it has no brand, so brand 1 leaves
    ' nothing to compare.
    <Fact>
    Public Sub SporedbaNaNarackitePoBrand()
        Dim Site As String() = Nothing, Brand As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdVratZito)(Poraki, SqlStandIn.Meni("a-spor_pvo_narac"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "IS")
                Vnesi(p, "txtArtOd", "009502")
                Vnesi(p, "txtArtDo", "009502")
                Vnesi(p, "txtOd", "2027-05-01")
                Vnesi(p, "txtDo", "2027-05-31")
                Site = Preview(p, Function(r) CStr(r.Cells("Sifra_Art").Value))
                Vnesi(p, "txtBrandOd", "1")
                Brand = Preview(p, Function(r) CStr(r.Cells("Sifra_Art").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"009502"}, Site)
        Assert.Empty(Brand)
    End Sub

    ' a-cen_so_zal, unit 47 on 20.3.2024: flour and sugar of brand 1 and supplier 000002, with no article
    ' mark; brand 2, supplier 000001 and the mark 94 each leave none.
    <Fact>
    Public Sub CenovnikSoZalihaPoPodelbi()
        Dim Rez As New List(Of String())
        Sql.VoEkran(Of WTrgP.PodgCenSoZal)(Poraki, SqlStandIn.Meni("a-cen_so_zal"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "47"
                Izberi(p, "chNaDatum")
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 20)
                Dim Artikli As Func(Of DataGridViewRow, String) = Function(r) CStr(r.Cells("Sifra_Art").Value)
                For Each Izbor As String() In {({"txtBrandOd", "1"}), ({"txtBrandOd", "2"}), ({"txtBrandOd", ""}), ({"txtKom", "000001"}), ({"txtKom", ""}),
                                               ({"txtDrugo1", "94"})}
                    OtvoriTab(SqlStandIn.Kontrola(p, Izbor(0)))
                    Vnesi(p, Izbor(0), Izbor(1))
                    If Izbor(1) <> "" Then Rez.Add(Preview(p, Artikli))
                Next
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001", "001002"}, Rez(0))
        Assert.Empty(Rez(1))
        Assert.Empty(Rez(2))
        Assert.Empty(Rez(3))
    End Sub
End Class
