Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Approvals and management reports (MeniDod88, MeniDod50, MeniDod8, MeniDod11,
''' MeniDod18) typed into their screens as a user does, against unit 49's data of 2024
''' (seed/98l-menodob.sql).
''' </summary>
<Collection("WTrgP")>
Public Class MenOdobTests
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

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Vrednost As Date)
        CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox).Value = Vrednost
    End Sub

    ''' <summary>The rows of the last report window in grid view (the named columns), then closes it.</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>A cell's value as shown, numbers without trailing zeros.</summary>
    Private Shared Function Broj(ByVal v As Object) As String
        Return If(TypeOf v Is Decimal, CDec(v).ToString("0.####", Globalization.CultureInfo.InvariantCulture), Convert.ToString(v))
    End Function

    Private Shared Function Poraka(ByVal Kluc As String) As String
        Return WTrgP.ResNasi.ResPorDaj().GetStrRob(Kluc)
    End Function

    <Fact>
    Public Sub PregledNaVneseniPlanovi()
        Dim Redovi As String() = Nothing
        ' a-pr_planovi: unit 49, year 2024, all months: the plans entered, one row an article.
        Sql.VoEkran(Of WTrgP.PodgPlan)(Poraki, SqlStandIn.Meni("a-pr_planovi"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "49")
                Datum(p, "txtGodina", New Date(2024, 1, 1))
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("ImePlan", "Sifra_Art", "Mes1", "Mes2", "Mes3", "Kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"PL49 001001 10 20 30 60", "PL49 002001 0 5 0 5"}, Redovi)
        Assert.Contains("EXEC sp_Plan @KoiOE='49', @Sifra_Art=NULL, @Godina=2024, @Mesec=NULL", Sql.Log())
    End Sub

    <Fact>
    Public Sub KorisnickaTabelaPoPeriod()
        Dim Redovi As String() = Nothing, Porakite As New List(Of String)
        ' a-pregl_per_fitab: table 49 for unit 49, 13.-31.3.2024 (the dates are read back day first;
        ' a day over 12 reads alike either way), with the year before and the cumulative: 500 in the
        ' period, 200 a year before, 600 from January. The program's own messages (MsgOpst) are read
        ' as they come up.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-pregl_per_fitab", "", "", "", Nothing, Nothing)
                Vnesi(p, "txtFiTabela", "49")
                Vnesi(p, "txtOrgEd", "49")
                Datum(p, "txtOd", New Date(2024, 3, 13))
                Datum(p, "txtDo", New Date(2024, 3, 31))
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("RbrFi", "Opis", "Iznos", "Minat", "Kumul", "KumulMinat")
                ' A period over two years is refused with the program's message.
                Datum(p, "txtOd", New Date(2023, 12, 13))
                Pritisni(p, "cmdPrikazi")
                p.Close()
            End Sub, Sub(m) Porakite.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({"1 Prihodi 500 200 600 200"}, Redovi)
        Assert.Equal({Poraka("IstaGodina")}, Porakite)
        Assert.Contains("EXEC sp_OdFiTabelaPoPer @FiID=49, @Za_GrOrgEd=NULL, @Datum_Od='2024-03-13", Sql.Log())
    End Sub
    <Fact>
    Public Sub AnalitikaNaOdobrenijaPoArtikli()
        Dim Redovi As String() = Nothing
        ' a-anal-odobr-art: unit 49, 13.4.-31.5.2024, summed by article: approval 49/49/1's lines.
        Sql.VoEkran(Of WTrgP.PodgAnalOdobrArt)(Poraki, SqlStandIn.Meni("a-anal-odobr-art"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "49")
                Datum(p, "txtOd", New Date(2024, 4, 13))
                Datum(p, "txtDo", New Date(2024, 5, 31))
                CType(SqlStandIn.Kontrola(p, "optZbA"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("Sifra_Art", "ImeArt", "Kolic", "OdobrNeto", "OdobrBruto")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001 Brasno T-400 1kg 100 100 105", "002001 Sok portokal 1l 10 30 35.4"}, Redovi)
        Assert.Contains("EXEC sp_Odobrenie_Analitika_Art @Sifra_Dok=NULL, @Sifra_OE=49", Sql.Log())
    End Sub

    <Fact>
    Public Sub PecatenjeNaOdobrenjePoArtikli()
        Dim Redovi As String() = Nothing, Porakite As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-pec_odobzadol_poart", "", "", "", Nothing, Nothing)
                ' Without the number the program asks for unit, type and number.
                Vnesi(p, "txtOrgEd", "49") : Vnesi(p, "txtSifraDok", "49")
                Pritisni(p, "cmdPrikazi")
                ' Approval 49/49/1 to client 000001, its lines by article.
                Vnesi(p, "txtBrDok", "1")
                Pritisni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().First().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join(" ", {"Sifra_Kup", "Sifra_Art", "Kolic", "ProcOz", "OdobrNeto", "OdobrBruto"}.Select(Function(k) Broj(r.Cells(k).Value)))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Porakite.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({Poraka("MoraOrgSifBrDok")}, Porakite)
        Assert.Equal({"000001 001001 100 2 100 105", "000001 002001 10 4 30 35.4"}, Redovi)
        Assert.Contains("EXEC sp_PodigniStaDokrOdobr_Zadolz @Sifra_OE=49, @Sifra_Dok=49, @Broj_Dok=1", Sql.Log())
    End Sub
    ''' <summary>The rows of a NasLstEd grid (the named columns, joined by |), empty rows left out.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ' As MenadzmentTests: logs in, opens the menu code and hands its screen of type T to Akcija. The
    ' program's own questions (MsgKraj) are answered "Vo red"; every window that comes up is written
    ' down in Poraki, and message boxes are closed.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                            Poraki.Add(If(TypeOf f Is WTrgP.MsgOpst, CType(f, WTrgP.MsgOpst).Poraka, If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f), String.Join(" ", Natpisi(f)))))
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
            End Sub)
        Assert.True(Glaven)
    End Sub

    ' What a screen keeps in its (private) fields, along the path of names.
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

    ' The texts of the labels and text boxes of a window (the program's own dialogs).
    Private Shared Function Natpisi(ByVal c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) If(TypeOf k Is Label OrElse TypeOf k Is TextBox, {k.Text}, Natpisi(k)))
    End Function

    <Fact>
    Public Sub OdobrenieNaDokumentSeZacuvuvaIOtvora()
        Dim Prvo As String() = Nothing, Novo As String() = Nothing
        Dim Kluc = Sub(m As Form, Broj As String)
                       Vnesi(m, "txtSifOe", "49") : Vnesi(m, "txtSifDok", "49") : Vnesi(m, "txtBrDok", Broj)
                   End Sub
        VoMaska(Of WTrgP.MaskDokrOdobr)("a-stadokrodobr",
            Sub(m)
                ' The stored approval 49/49/1 reopens with its lines (after "continue with changes?").
                Kluc(m, "1")
                Prvo = Redovi(m, "lstStavki", "sifart", "kolic", "baznac", "procoz", "odobrneto", "odobrbruto")
                Pritisni(m, "cmdPonisti")
                ' A new approval 49/49/2 to client 000001: 2 % on 40 kg of flour at 50, saved.
                Kluc(m, "2")
                Vnesi(m, "txtSifra_kup", "000001")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                For Each kp In {({"sifart", "txtSifArt", "001001"}), ({"kolic", "txtKolic", "40"}), ({"baznac", "txtBaznaCena", "50"}), ({"procoz", "txtProcOz", "2"})}
                    Lista.OdiNaRedicaKolona(1, kp(0))
                    Vnesi(m, kp(1), kp(2))
                Next
                Lista.OdiNaRedicaKolona(2, "sifart")
                Pritisni(m, "cmdPotv")
                Kluc(m, "2")
                Novo = Redovi(m, "lstStavki", "sifart", "kolic", "baznac", "procoz", "odobrneto", "odobrbruto")
                Pritisni(m, "cmdPonisti")
                ' A debit note takes only types 40 to 99: type 20 is refused with the program's message.
                Vnesi(m, "txtSifOe", "49")
                CType(SqlStandIn.Kontrola(m, "optZadolz"), RadioButton).Checked = True
                Vnesi(m, "txtSifDok", "20")
            End Sub)
        Assert.Equal({"001001|100.0000|50.0000|2.0000|100.0000|105.0000", "002001|10.0000|75.0000|4.0000|30.0000|35.4000"}, Prvo)
        ' The new one as the screen proposes it: the amount taken as gross (40), net 40 / 1.05.
        Assert.Equal({"001001|40.0000|50.0000|2.0000|38.0952|40.0000"}, Novo)
        ' Each reopening asks "continue with changes?"; the refused type's message comes again when
        ' the screen closes with the focus still in the field.
        Assert.Equal({"Prodolzi izm", "Prodolzi izm"}, Poraki.Take(2).Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({Poraka("SifDokOdobr")}, Poraki.Skip(2).Distinct().ToArray())
        Assert.Contains("EXEC sp_ZacuvajStaDokrOdobr @DokrId=", Sql.Log())
        Assert.Contains("@Broj_Dok='2', @Imadodatna='Z', @VlIzl='I', @Datum_Dok='" & Date.Today.ToString("yyyy-MM-dd") & " 00:00:00.000', @ZadolzDali='O', @NacinPresm='KBO', @DanNacinPresm='D', @ImaDanok='D', @Rbr=1, @Sifra_Art='001001', @ImeMat=NULL, @Kolic=40, @BaznaCena=50, @ProcOz=2", Sql.Log())
    End Sub
    <Fact>
    Public Sub EkvivalentniArtikliSeZacuvuvaatIOtvoraat()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskEkvivArt)(Poraki, SqlStandIn.Meni("a-ekvivart"),
            Sub(m)
                ' Group EKV49: flour counts 1, juice 2; saved, then the code again reopens it.
                Vnesi(m, "txtGrpArt", "EKV49")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                For Each r In {({"1", "001001", "1"}), ({"2", "002001", "2"})}
                    Lista.OdiNaRedicaKolona(CInt(r(0)), "sifart")
                    Vnesi(m, "txtSifra_Art", r(1))
                    Lista.OdiNaRedicaKolona(CInt(r(0)), "kolic")
                    Vnesi(m, "txtZa_kolku", r(2))
                Next
                Lista.OdiNaRedicaKolona(3, "sifart")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtGrpArt", "EKV49")
                Posle = Redovi(m, "lstStavki", "sifart", "imeart", "kolic")
                ' The same article twice is refused with the program's message.
                Lista.OdiNaRedicaKolona(3, "sifart")
                Vnesi(m, "txtSifra_Art", "001001")
                Lista.OdiNaRedicaKolona(4, "sifart")
                Pritisni(m, "cmdPotv")
                Pritisni(m, "cmdPonisti")
            End Sub)
        Assert.Equal({"001001|Brasno T-400 1kg|1.0000", "002001|Sok portokal 1l|2.0000"}, Posle)
        Assert.Equal({"Ima dva isti artikli 001001"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Contains("EXEC SP_ZacuvajEkvivArt @Idekviv='EKV49', @Sifra_art='002001', @Rbr=2, @Za_Kolku=2", Sql.Log())
    End Sub
    <Fact>
    Public Sub PecatenjeNaKonsignaciskiDokument()
        Dim Redovi As String() = Nothing, Naslov As String = "", Porakite As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-pec_konsdok", "", "", "", Nothing, Nothing)
                ' Consignment document 49/48/1 to client 000001: its items in EUR and in denars.
                Vnesi(p, "txtOrgEd", "49") : Vnesi(p, "txtSifraDok", "48") : Vnesi(p, "txtBrDok", "1")
                Pritisni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Naslov = Izv.Text
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().First().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join(" ", {"Sifra_Art", "Kolic", "DevCena", "DevIznos", "DenIznos"}.Select(Function(k) Broj(r.Cells(k).Value)))).ToArray()
                Izv.Close()
                ' A number with no stored document: the program says so.
                Vnesi(p, "txtBrDok", "9")
                Pritisni(p, "cmdPrikazi")
                p.Close()
            End Sub, Sub(m) Porakite.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal("KONSIGNACIJA", Naslov)
        Assert.Equal({"001001 20 0.8 16 984", "002001 5 1.2 6 369"}, Redovi)
        Assert.Equal({Poraka("NemaDok")}, Porakite)
        Assert.Contains("EXEC sp_StavkiPoDevKons @Sifra_OE=49, @Broj_Kons=1, @Sifra_Dok=48", Sql.Log())
    End Sub
    <Fact>
    Public Sub PecatenjeNaKontrolenList()
        Dim Redovi As String() = Nothing, Porakite As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-pec_klist", "", "", "", Nothing, Nothing)
                ' Without a number the program asks for unit, type and number.
                Vnesi(p, "txtOrgEd", "49") : Vnesi(p, "txtSifraDok", "20")
                Pritisni(p, "cmdPrikazi")
                ' Receipt 49/20/1: its warehouse items by article and lot.
                Vnesi(p, "txtBrDok", "1")
                Pritisni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().First().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join(" ", {"Sifra_Art", "LotBr", "Paketi", "Kolic"}.Select(Function(k) Broj(r.Cells(k).Value)))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Porakite.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({Poraka("MoraOrgSifBrDok")}, Porakite)
        Assert.Equal({"001001 L-49 3 30", "002001 L-49 2 12"}, Redovi)
        Assert.Contains("EXEC sp_KontrolenList_Priem @Sifra_OE=49, @Sifra_Dok=20, @Broj_Dok=1", Sql.Log())
    End Sub
    ''' <summary>The rows of the last report in the viewer (the named columns), then closes it.</summary>
    Private Shared Function RedoviVoViewer(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().SingleOrDefault()
        If Viewer Is Nothing Then Return RedoviNaPregled(Koloni)
        Dim Redovi As String() = Viewer.Controls.OfType(Of DataGridView)().First().Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Broj(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub CrrICfrOdZacuvaniteDokumenti()
        Dim Crr As String() = Nothing, Cfr As String() = Nothing
        ' One screen under both codes: unit 49, 13.6.-31.7.2024. CRR: the 5 kg of flour returned
        ' (25/1) against the 45 delivered; CFR: order 81/1 against invoice 24/1.
        For Each Kod As String In {"a-crr-rpt", "a-cfr-rpt"}
            Sql.VoEkran(Of WTrgP.Podg_CRR_CFR)(Poraki, SqlStandIn.Meni(Kod),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "49")
                    Datum(p, "txtOd", New Date(2024, 6, 13))
                    Datum(p, "txtDo", New Date(2024, 7, 31))
                    Pritisni(p, "cmdPrikazi")
                    If Kod = "a-crr-rpt" Then
                        Crr = RedoviVoViewer("Sifra_Kup", "Sifra_Art", "Kolic", "Iznos", "Isporacano", "ProcPovrat")
                    Else
                        Cfr = RedoviVoViewer("Sifra_Pat", "Sifra_Kup", "Sifra_Art", "Naracano", "Isporacano", "CFR")
                    End If
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"000001 001001 5 250 45 11.11"}, Crr)
        Assert.Equal({"71 000001 001001 50 45 90", "71 000001 002001 20 20 100"}, Cfr)
        Assert.Contains("EXEC sp_CRR_report @Sifra_Dok_Storno='13,33,106,25', @Sifra_OE_Storno=49, @Datum_Dok_Od='2024-06-13", Sql.Log())
        Assert.Contains("EXEC sp_Naracano_Isporacano_CFR @TipNaracList='81,82,83', @TipDokList='1,6,24', @Sifra_OE_Fri=49", Sql.Log())
    End Sub
    <Fact>
    Public Sub CrrKpiPoPatnici()
        Dim Redovi As String() = Nothing
        ' a-CRR_KPI: unit 49, 13.6.-31.7.2024: salesman 71's order 81/1 (70 ordered, 65 delivered)
        ' and the 5 kg returned.
        Sql.VoEkran(Of WTrgP.PodgCRRKPI)(Poraki, SqlStandIn.Meni("a-CRR_KPI"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "49")
                Datum(p, "txtOd", New Date(2024, 6, 13))
                Datum(p, "txtDo", New Date(2024, 7, 31))
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviVoViewer("Sifra_Pat", "BrNaracki", "Naracano", "Isporacano", "CFR", "Vrateno", "CRR")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"71 1 70 65 92.86 5 7.69"}, Redovi)
        Assert.Contains("EXEC sp_CRR_Level_KPI @Sifra_Dok_Storno=NULL, @Sifra_Nar=NULL, @Sifra_OE_Storno=49", Sql.Log())
    End Sub
    <Fact>
    Public Sub ProdazbaPoKomercijalistiIBrendovi()
        Dim Redovi As String() = Nothing
        ' a-stt_pokomerc: unit 49, 13.6.-31.7.2024: salesman 71's invoice 24/1 by brand (flour in
        ' brand 1, juice in brand 2).
        Sql.VoEkran(Of WTrgP.PodgSTTKomercReg)(Poraki, SqlStandIn.Meni("a-stt_pokomerc"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "49")
                Datum(p, "txtOd", New Date(2024, 6, 13))
                Datum(p, "txtDo", New Date(2024, 7, 31))
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviVoViewer("Sifra_Pat", "Sifra_Brand", "Kolic", "Vrednost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"71 1 45 2250", "71 2 20 1500"}, Redovi)
        Assert.Contains("EXEC sp_STT_Komercijalisti_Brendovi @PrikaziSto='K', @PoArtHier='N'", Sql.Log())
        Assert.Contains("@Sifra_OE=49, @KoiOE=NULL", Sql.Log())
    End Sub
End Class
