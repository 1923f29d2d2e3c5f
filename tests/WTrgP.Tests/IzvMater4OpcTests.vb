Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The stock and card report screens whose option, Konfig setting or parallel company called a
''' procedure the stand-in lacked: each screen opened from its menu code as a
''' user opens it, the filters typed, the option chosen (a Konfig column or a parallel company set
''' first as a-konfigizm would, and set back), Prikazi pressed and the report window's rows read.
''' Rows from seed/99u-izv4.sql (unit 3) and, for the ledger, seed/99a-izvfin.sql (unit 86).
''' </summary>
<Collection("WTrgP")>
Public Class IzvMater4OpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        ' The pointer goes to the screen's corner, away from the main menu's entries (see UnvOpcTests).
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Sets a Konfig column (Nothing clears it) as a-konfigizm would.</summary>
    Private Sub Konfig(ByVal Pole As String, ByVal Vrednost As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pole & "] = @v", v)
            k.Parameters.AddWithValue("@v", If(CObj(Vrednost), DBNull.Value))
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv))
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Dim Zatvora As Boolean = False
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
                                ' The print's "how many copies" (Izbor) is confirmed as it stands; it is no message.
                                If TypeOf f Is WTrgP.Izbor Then f.DialogResult = DialogResult.Yes : Continue For
                                ' A screen closed at the end with an entry begun: the entry is left (Yes), as a user leaves it.
                                If Zatvora AndAlso Kontroli(f).Any(Function(c) c.Text = "Ponisti vns") Then f.DialogResult = DialogResult.Yes : Continue For
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text)))
                                f.DialogResult = DialogResult.No
                            Next
                        End Sub
                    Odgovor.Start()
                    Akcija(g)
                    Zatvora = True
                    For Each f As Form In g.MdiChildren
                        f.Close()
                        Application.DoEvents()
                    Next
                End Using
            End Sub))
    End Sub

    Private Shared Function Kontroli(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Kontroli(x)))
    End Function

    ''' <summary>Sets Konfig columns (name, value pairs) as a-konfigizm would.</summary>
    Private Sub Konfig(ParamArray Pola() As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            For i As Integer = 0 To Pola.Length - 1 Step 2
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pola(i) & "] = @v", v)
                    k.Parameters.AddWithValue("@v", Pola(i + 1))
                    k.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Opens a menu code as the menu does; returns its screen.</summary>
    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

    ''' <summary>Types Vrednost into the field and leaves it with Tab.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        c.Text = Vrednost
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks a check box or chooses a radio button.</summary>
    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Da As Boolean = True)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
        Application.DoEvents()
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The rows the newest report window shows (viewer or "Ekran" grid), cells joined by "|"; the window is closed.</summary>
    Private Shared Function Izvestaj() As List(Of String)
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Redovi As List(Of String)
        Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().SingleOrDefault()
        If Pregled IsNot Nothing Then
            Dim Tabela As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            Redovi = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToList()
        Else
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Select(Function(r) String.Join("|", r.Row.ItemArray.Select(Function(v) Convert.ToString(v)))).ToList()
        End If
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Sets a date field as the user picks it.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As Date)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        If TypeOf c Is DateTimePicker Then CType(c, DateTimePicker).Value = Vrednost Else CType(c, WTrgP.DatumTextBox).Value = Vrednost
        Application.DoEvents()
    End Sub

    ''' <summary>Runs Test with the Konfig columns (name, value pairs) set, and clears them after it.</summary>
    ''' <summary>Ticks the entry of the parallel companies' list (lstFirParal) that shows Ime.</summary>
    Private Shared Sub Firma(ByVal Ekran As Form, ByVal Ime As String)
        Dim l As CheckedListBox = CType(SqlStandIn.Kontrola(Ekran, "lstFirParal"), CheckedListBox)
        For i As Integer = 0 To l.Items.Count - 1
            If l.GetItemText(l.Items(i)) = Ime Then l.SetItemChecked(i, True)
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' With a parallel company kept (FirParal: the database wtrg, the stand-in's own, as "Paralelna
    ''' izv4") and ticked: a-kartanal for account 1200 of unit 86 in November (sp_AnalKart_PovekeBazi),
    ''' with "So subanalitika" (sp_SubAnalKart_PovekeBazi), a-brutobilans (sp_BrutoBilans_PovekeBazi)
    ''' and a-tekzal for unit 3 on the screen (sp_Zaliha_DveBazi):
    ''' each line comes from both databases, so twice, and the trial balance sums both.
    ''' </summary>
    <Fact>
    Public Sub KarticaIBilansSoParalelnaFirma()
        Dim Kartica, SubAnal, Bilans, Zaliha As List(Of String)
        Izvrsi("INSERT INTO FirParal (Rbr, ImeBaza, ImeFirma, DaliKup, DaliArt) VALUES (1, 'wtrg', 'Paralelna izv4', 'N', 'D')")
        Try
            VoProgram(Sub(g)
                          Dim p = Otvori(Of WTrgP.PodgKartAnal)(g, "a-kartanal")
                          Vnesi(p, "txtKto", "1200") : Vnesi(p, "txtOrgEd", "86")
                          Datum(p, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(p, "txtDatNalDo", New Date(2026, 11, 30))
                          Firma(p, "Paralelna izv4")
                          Kopce(p, "cmdPrikazi") : Kartica = Izvestaj()
                          Izberi(p, "chSoSubAnal") : Kopce(p, "cmdPrikazi") : SubAnal = Izvestaj()
                          Dim b = Otvori(Of WTrgP.PodgBrutoBilans)(g, "a-brutobilans")
                          Vnesi(b, "txtOrgEd", "86")
                          Datum(b, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(b, "txtDatNalDo", New Date(2026, 11, 30))
                          Firma(b, "Paralelna izv4")
                          Kopce(b, "cmdPrikazi") : Bilans = Izvestaj()
                          Dim z = Otvori(Of WTrgP.PodgOpst)(g, "a-tekzal")
                          Vnesi(z, "txtOrgEd", "3")
                          Firma(z, "Paralelna izv4")
                          Izberi(z, "btnEkran") : Kopce(z, "cmdPrikazi") : Zaliha = Izvestaj()
                      End Sub)
        Finally
            Izvrsi("DELETE FROM FirParal WHERE ImeFirma = 'Paralelna izv4'")
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("@ParalenliBazi='wtrg,'", Sql.Log())
        Assert.Equal(2, Kartica.Where(Function(r) r.StartsWith("wtrg|10|86|") AndAlso r.Contains("|F-8602|")).Count())
        Assert.Equal(2, SubAnal.Where(Function(r) r.Contains("|Uplata po F-8601||008601|Kupuvac 86|803|8601|86|0|615|")).Count())
        Assert.Contains("1200|Pobaruvanja od kupuvaci|120|Pobaruvanja od kupuvaci|1|86|0|0|3690|1230|3690|1230|2460|0", Bilans)
        ' Unit 3: 300001 30 in, 5 out; 300002 10 in; in each database.
        Assert.Contains(Zaliha, Function(r) r.StartsWith("300001|Artikl 3|") AndAlso r.Contains("|25|25|0|50|100|5000"))
        Assert.Contains(Zaliha, Function(r) r.StartsWith("300002|Artikl 3 B|") AndAlso r.Contains("|10|10|0|20|20|400"))
    End Sub
    ''' <summary>
    ''' a-kartart "So nabavna" on the screen with Konfig DaliAvic D for operator without the
    ''' purchase-price right (PrivKoncept NabavniCeni N): article 300001 in unit 3, March 2030, in
    ''' quantities only (sp_stavr_kartart_kup_kol): the receipt's 30 in and the invoice's 5 out to 000301.
    ''' </summary>
    <Fact>
    Public Sub KarticaBezNabavniCeni()
        Dim Kartica As List(Of String) = Nothing
        Izvrsi("INSERT INTO PrivKoncept (Sifra_Kor, NabavniCeni, DozvoliDokCenaIzlez, DozvoliOtvZatvRabN) VALUES (1, 'N', 'D', 'D')")
        Konfig("daliavic", "D")
        Try
            VoProgram(Sub(g)
                          Dim p = Otvori(Of WTrgP.PodgOpst)(g, "a-kartart")
                          Vnesi(p, "txtArt", "300001") : Vnesi(p, "txtOrgEd", "3")
                          Datum(p, "txtOd", New Date(2030, 3, 1)) : Datum(p, "txtDo", New Date(2030, 3, 31))
                          Izberi(p, "optNabVProdI") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Kartica = Izvestaj()
                      End Sub)
        Finally
            Konfig("daliavic", Nothing)
            Izvrsi("DELETE FROM PrivKoncept WHERE Sifra_Kor = 1 AND NabavniCeni = 'N'")
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_stavr_kartart_kup_kol ", Sql.Log())
        Assert.Contains(Kartica, Function(r) r.Contains("|3|20|30001|||V|30|0|300001|Artikl 3|kom"))
        Assert.Contains(Kartica, Function(r) r.Contains("|3|10|30002|000301|Kupuvac 3|I|0|5|300001|Artikl 3|kom"))
    End Sub
    ''' <summary>
    ''' a-cenovnik for unit 3 with Konfig DaliStil and CenovnikDomasen D: "Po stilovi" ticked, in the
    ''' viewer (sp_lanvenex_zaliha_oe_stil), the price list by style, 300001 under style 00301 "Stil 3"
    ''' (added here and taken away: SifrarniciTests lists every style); then in English on the screen
    ''' (the grid's layout sp_lanvenex_zaliha_oe_EN.xml).
    ''' </summary>
    <Fact>
    Public Sub CenovnikPoStilovi()
        Dim Cenovnik As List(Of String) = Nothing, Angliski As List(Of String) = Nothing
        Konfig("dalistil", "D")
        Konfig("cenovnikdomasen", "D")
        Izvrsi("INSERT INTO Stil (Sifra_Stil, ImeStil) VALUES ('00301', 'Stil 3')")
        Try
            VoProgram(Sub(g)
                          Dim p = Otvori(Of WTrgP.PodgOpst)(g, "a-cenovnik")
                          Vnesi(p, "txtOrgEd", "3")
                          Izberi(p, "chPoStilovi") : Izberi(p, "btnPreview") : Kopce(p, "cmdPrikazi") : Cenovnik = Izvestaj()
                          Izberi(p, "chPoStilovi", False) : Izberi(p, "optEng") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Angliski = Izvestaj()
                      End Sub)
        Finally
            Konfig("dalistil", Nothing)
            Konfig("cenovnikdomasen", Nothing)
            Izvrsi("DELETE FROM Stil WHERE Sifra_Stil = '00301'")
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_lanvenex_zaliha_oe_stil ", Sql.Log())
        Assert.Contains(Cenovnik, Function(r) r.StartsWith("300001|Artikl 3|") AndAlso r.EndsWith("|00301|Stil 3"))
        Assert.Contains(Cenovnik, Function(r) r.StartsWith("300002|Artikl 3 B|") AndAlso r.EndsWith("||"))
        Assert.Contains(Angliski, Function(r) r.StartsWith("300001|Artikl 3|"))
    End Sub
    ''' <summary>
    ''' a-kartart-pelvelin (the card by colour and size) for 300001 in unit 3 from 3 to 31 March 2030,
    ''' on the screen (sp_Kartica_Artikal_BoiGolemini): the invoice's 5 out to 000301 under no colour or
    ''' size; the receipt of 2 March is before the period.
    ''' </summary>
    <Fact>
    Public Sub KarticaPoBoiIGolemini()
        Dim Kartica As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgOpst)(g, "a-kartart-pelvelin")
                      Vnesi(p, "txtArt", "300001") : Vnesi(p, "txtOrgEd", "3")
                      Datum(p, "txtOd", New Date(2030, 3, 3)) : Datum(p, "txtDo", New Date(2030, 3, 31))
                      Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Kartica = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Kartica_Artikal_BoiGolemini @Sifra_Art='300001', @Sifra_OE=3", Sql.Log())
        Assert.Equal(1, Kartica.Where(Function(r) r.Contains("|300001|")).Count())
        Assert.Contains(Kartica, Function(r) r.Contains("|3|10|30002|000301|Kupuvac 3|I|||||0|5|100|300001|Artikl 3|kom"))
    End Sub
    ''' <summary>What a screen keeps in its (private) fields, along the path of names (as MaterijalTests).</summary>
    Private Shared Function Objekt(ByVal Od As Object, ByVal ParamArray Pat() As String) As Object
        For Each Ime As String In Pat
            Dim Tip As Type = Od.GetType()
            Dim Najdeno As Object = Nothing
            Do While Najdeno Is Nothing AndAlso Tip IsNot Nothing
                Dim f = Tip.GetField(Ime, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                Dim p = Tip.GetProperty(Ime, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                Najdeno = If(p IsNot Nothing, p.GetValue(Od, Nothing), If(f IsNot Nothing, f.GetValue(Od), Nothing))
                Tip = Tip.BaseType
            Loop
            Od = Najdeno
        Next
        Return Od
    End Function

    ''' <summary>
    ''' a-matdok with Konfig CijaFakt JLK: in a new receipt of unit 3 the item's article 300003 typed and
    ''' its menu's "Kartica" chosen (the dialog's unit and start date, 3 and 2003, as they come): the
    ''' article's card up to today (sp_KartArt_Dalrenia), the receipt's 12 in and the invoice's 4 out
    ''' to 000301, the stock running 12, 8.
    ''' </summary>
    <Fact>
    Public Sub KarticaOdStavkaNaDokument()
        Dim Kartica As List(Of String) = Nothing
        Konfig("cijafakt", "JLK")
        Try
            VoProgram(Sub(g)
                          Dim e = Otvori(Of WTrgP.MaskDokr)(g, "a-matdok")
                          Vnesi(e, "txtSifra_oe", "3") : Vnesi(e, "txtSifra_dok", "20")
                          Dim Sifra As Control = CType(Objekt(e, "MatStavki", "txtSifraArt"), Control)
                          Sifra.Focus()
                          Sifra.Text = "300003"
                          Sifra.ContextMenu.MenuItems(0).PerformClick()
                          Application.DoEvents()
                          Kartica = Izvestaj()
                      End Sub)
        Finally
            Konfig("cijafakt", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_KartArt_Dalrenia @Sifra_oe='3', @KoiOe=NULL, @Sifra_Art='300003'", Sql.Log())
        Assert.Contains(Kartica, Function(r) r.StartsWith("06/10/2025 00:00:00|3|20|30003|||V|12|0|15|300003|Artikl 3 C|kom|12"))
        Assert.Contains(Kartica, Function(r) r.StartsWith("06/15/2025 00:00:00|3|10|30004|000301|Kupuvac 3|I|0|4|30|300003|Artikl 3 C|kom|8"))
    End Sub
End Class
