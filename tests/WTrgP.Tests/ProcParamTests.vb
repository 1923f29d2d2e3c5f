' Each test drives screens of the program through the shared SqlStandIn fixture: it sets fields
' and options as a user would, presses Prikazi, and compares the report rows with the rows
' expected from the seed data. Vnesi, Stikliraj, Datum and SamoTip set controls whatever their
' concrete type. Prikazi picks the output, opens the report, reads its rows either from the grid's
' binding list or from the viewer's DataGridView, and closes it. Windows collected in Poraki must
' stay empty for a test to pass. Izvrsi changes Konfig directly on the server, and the test
' restores it in Finally.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The stand-in's procedures take what the screens send: each option below, set as
''' a user sets it, narrows or changes the rows of seed/98zn-procparam.sql (unit 77, unit group and
''' group of sales reps G77, June 2019).
''' </summary>
<Collection("WTrgP")>
Public Class ProcParamTests
    ''' <summary>
    ''' The fixture shared by the "WTrgP" collection; it also gives the server name (ImeServer), the
    ''' program folder (Papka) and the SQL log.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this list starts empty in every test.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' The field must hold focus first; SelectNextControl then moves focus away, which raises
        ' its Validating and Validated events so the screen takes the typed value.
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Ime As String, ByVal Vrednost As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Any control that is not a RadioButton is cast to CheckBox, so another control type fails
        ' with InvalidCastException.
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Vrednost Else CType(c, CheckBox).Checked = Vrednost
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal d As Date)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Date fields are either DateTimePicker or the program's DatumTextBox; anything else fails
        ' the cast.
        If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = d Else CType(Pole, WTrgP.DatumTextBox).Value = d
    End Sub

    ''' <summary>Only the document type Kod checked in a list of document types.</summary>
    Private Shared Sub SamoTip(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        ' Every item is set, so types checked by default are cleared. If no item's trimmed getKod
        ' equals Kod, none stays checked. Items must be ArrListBox.
        For i As Integer = 0 To l.Items.Count - 1
            l.SetItemChecked(i, CType(l.Items(i), WTrgP.ArrListBox).getKod.Trim() = Kod)
        Next
    End Sub

    ''' <summary>
    ''' Presses Prikazi (on screen in the grid when VoTabela, otherwise in the viewer) and gives the
    ''' report's rows, the named columns joined by "|", total rows left out; closes the report.
    ''' </summary>
    Private Shared Function Prikazi(ByVal p As Form, ByVal VoTabela As Boolean, ParamArray Koloni() As String) As String()
        ' The output choice must be set before the press, since it decides which window shows the
        ' rows: the grid in "Ekran" or the Crystal viewer.
        Stikliraj(p, If(VoTabela, "btnEkran", "btnPreview"), True)
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
        ' Last() takes the newest report window. Each earlier report was closed by Prikazi, so
        ' this is the one just opened; if none opened, it throws.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Rez As String()
        ' Only the text ".0000" is removed: a decimal 55.0000 becomes "55", while 55.5000 stays as
        ' it is.
        Dim Vrednost = Function(v As Object) Convert.ToString(v).Replace(".0000", "")
        If VoTabela Then
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            ' Rows come through the CurrencyManager's list, that is, as the grid binds them. Rows
            ' whose first named column is DBNull or empty are the total rows and are dropped; for
            ' example, a total row with no Sifra_OE is skipped.
            Rez = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Where(Function(r) Not IsDBNull(r(Koloni(0))) AndAlso Convert.ToString(r(Koloni(0))) <> "").
                Select(Function(r) String.Join("|", Koloni.Select(Function(k) Vrednost(r(k))))).ToArray()
        Else
            ' In the viewer no rows are dropped, and each name in Koloni must be a column of its
            ' single DataGridView.
            Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
            Rez = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                Select(Function(r) String.Join("|", Koloni.Select(Function(k) Vrednost(r.Cells(k).Value)))).ToArray()
        End If
        ' Closing matters: a second Prikazi on the same screen relies on Last() finding only its
        ' own window.
        Izv.Close()
        Return Rez
    End Function

    <Fact>
    Public Sub GrupaNaEdiniciGiDavaSamoNejziniteClenovi()
        Dim Nivoa As String() = Nothing, Wms As String() = Nothing
        ' The stock levels of the group's units and warehouse 77's items of the group's documents.
        Sql.VoEkran(Of WTrgP.PodgPrSostav)(Poraki, SqlStandIn.Meni("a-pregoptzal_oe"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtGOrgEd").Text = "G77"
                ' The group G77 alone selects the units; the expected row is the one unit 77
                ' article of the group.
                Nivoa = Prikazi(p, True, "Sifra_OE", "Sifra_Art", "OptZal")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgAnalWHM)(Poraki, SqlStandIn.Meni("a-anal_WMSdok"),
            Sub(p)
                Vnesi(p, "txtOrgEdWHM", "77")
                ' chSite is ticked before the group is typed, and the group then narrows the
                ' documents of warehouse 77.
                Stikliraj(p, "chSite", True)
                Vnesi(p, "txtGOrgEd", "G77")
                Wms = Prikazi(p, True, "Sifra_OE", "Sifra_Dok", "Broj_Dok", "Sifra_Art")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"77|770001|5"}, Nivoa)
        ' Unit 53's invoice in the same warehouse is not the group's.
        Assert.Equal({"77|110|1|770001"}, Wms)
    End Sub

    <Fact>
    Public Sub ObjektiteNaKomintentotSePokazuvaat()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPrObjekti)(Poraki, SqlStandIn.Meni("a-pregobj"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtKomintOd").Text = "770002"
                SqlStandIn.Kontrola(p, "txtKomintDo").Text = "770002"
                Redovi = Prikazi(p, False, "Sifra_Kup", "Sifra_Obj", "ImeObj", "Adresa")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"770002|1|Prodavnica Centar 77|Ulica 77/1", "770002|2|Prodavnica Aerodrom 77|Ulica 77/2"}, Redovi)
    End Sub

    <Fact>
    Public Sub ArtikliDodadeniIliIzmenetiVoPeriod()
        Dim Dodadeni As String() = Nothing, Izmeneti As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgArt)(Poraki, SqlStandIn.Meni("a-pregart"),
            Sub(p)
                ' Two reports from one screen: first the articles added in March, then (after
                ' chSite and the change period) those changed in June.
                Datum(p, "txtDatDodOd", #3/1/2019#)
                Datum(p, "txtDatDodDo", #3/31/2019#)
                Stikliraj(p, "chSite1", True)
                Dodadeni = Prikazi(p, False, "Sifra_Art")
                Stikliraj(p, "chSite", True)
                Datum(p, "txtDatIzmOd", #6/1/2019#)
                Datum(p, "txtDatIzmDo", #6/30/2019#)
                Izmeneti = Prikazi(p, False, "Sifra_Art")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"770001"}, Dodadeni)
        Assert.Equal({"770002"}, Izmeneti)
    End Sub

    <Fact>
    Public Sub RabotniNaloziZaRazlozuvanje()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalRabNal)(Poraki, SqlStandIn.Meni("a-anal_rabnal"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "77"
                Stikliraj(p, "chSite", True)
                ' Standard orders are excluded and break-down orders included, leaving only order
                ' 77/1.
                Stikliraj(p, "chStandard", False)
                Stikliraj(p, "chRazloz", True)
                Redovi = Prikazi(p, True, "Sifra_oeRab", "Broj_RabN")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"77|1"}, Redovi)
    End Sub

    <Fact>
    Public Sub SuroviniPoRecepturaSoZalihaVoGrupata()
        Dim Redovi As String() = Nothing
        ' Order 1/1's 100 loaves by recipe R1 (60 kg of flour a 100), with the stock of group PL (unit 1).
        Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                Stikliraj(p, "optPotrebniSur", True)
                Vnesi(p, "txtBrNalog", "1")
                Vnesi(p, "txtKontrSer", "R1")
                Vnesi(p, "txtGrOrgEd", "PL")
                Redovi = Prikazi(p, False, "Sifra_Art", "Kolic", "Zaliha")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001|60|120", "001002|2|130"}, Redovi)
    End Sub

    <Fact>
    Public Sub PlanPoPeriodiRazbienSostavIBrendKolicina()
        Dim Razbien As String() = Nothing, Brend As String() = Nothing
        ' The screen is opened inside the action, so it is closed there too. Each MsgOpst window
        ' adds its Poraka to Poraki, and any message fails the Assert.Empty.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-plan_real_period", "", "", "", Nothing, Nothing)
                ' The year fields take a whole date; Datum sets either control type.
                Datum(p, "txtGodina", #6/1/2019#)
                Datum(p, "txtGodina2", #6/1/2019#)
                Vnesi(p, "txtPOrgEd", "77")
                Vnesi(p, "txtOrgEd", "77")
                SqlStandIn.Kontrola(p, "txtImePlan").Text = "PLAN77"
                ' The 10 loaves 770003 sold count as 5 of 770001, their half piece each.
                Stikliraj(p, "chRazbij", True)
                ' Real quantity of 770001 broken down: its own 4 pieces plus 10 loaves of 770003
                ' at half a piece each, 4 + 5 = 9 against a plan of 10.
                Razbien = Prikazi(p, True, "Sifra_Art", "PlanKolic", "RealKolic")
                ' In brand units: 770001 is 2 a piece.
                Stikliraj(p, "chRazbij", False)
                Stikliraj(p, "optBrandKolic", True)
                ' Not broken down and in brand units at 2 a piece: plan 10 × 2 = 20 and real 4 × 2
                ' = 8; 770003 counts 0 here.
                Brend = Prikazi(p, True, "Sifra_Art", "PlanKolic", "RealKolic")
                p.Close()
            End Sub, Sub(m) Poraki.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({"770001|10|9", "770002|0|3"}, Razbien)
        Assert.Equal({"770001|20|8", "770002|0|0", "770003|0|0"}, Brend)
    End Sub

    <Fact>
    Public Sub ProdazbaNaPatniciteOdGrupataIPatnikot()
        Dim Sporedba As String() = Nothing, Vkrst As String() = Nothing
        ' Planned against achieved sales by the reps of group G77 (rep 71): invoices 1 and 3.
        Sql.VoEkran(Of WTrgP.PodgMesecIzvReal)(Poraki, SqlStandIn.Meni("a-spor_plan_ost"),
            Sub(p)
                Datum(p, "txtOd", #6/1/2019#)
                Datum(p, "txtDo", #6/30/2019#)
                SamoTip(p, "lstTipDokProd", "110")
                Vnesi(p, "txtGrPat", "G77")
                Sporedba = Prikazi(p, True, "Sifra", "OstKolic")
            End Sub)
        ' The crossed sales of unit 77 by buyer, rep 71 only: buyer 770001's 4 + 10 pieces.
        Sql.VoEkran(Of WTrgP.PodgVkrstProdKom)(Poraki, SqlStandIn.Meni("a-vkrs_pokom"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "77"
                Datum(p, "txtOd", #6/1/2019#)
                Datum(p, "txtDo", #6/30/2019#)
                Dim Lista As CheckedListBox = CType(SqlStandIn.Kontrola(p, "lstPrikazi"), CheckedListBox)
                ' Only the first item of the report list is checked.
                Lista.SetItemChecked(0, True)
                Stikliraj(p, "optLevoKomint", True)
                Stikliraj(p, "optDesnoMes", True)
                ' Rep 71 limits the rows to that rep's sales.
                SqlStandIn.Kontrola(p, "txtPat").Text = "71"
                Vkrst = Prikazi(p, False, "Tip", "Kolicina")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"770001|4", "770003|10"}, Sporedba)
        ' The crossed report sums by buyer: 770001 got 4 of 770001 and 10 of 770003, 4 + 10 = 14.
        Assert.Equal({"770001|14"}, Vkrst)
    End Sub

    <Fact>
    Public Sub FinansiskiIzvestajGoOdzemaPotrosenataSurovina()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-zv_perfinizv", "", "", "", Nothing, Nothing)
                Datum(p, "txtOd", #6/1/2019#)
                Datum(p, "txtDo", #6/30/2019#)
                SamoTip(p, "lstTipDokEkst", "110")
                SamoTip(p, "lstTipDokInt", "100")
                Vnesi(p, "txtGOrgEd", "G77")
                ' The month's and the cumulative raw material use are typed by hand and come back
                ' in the row as they were given.
                SqlStandIn.Kontrola(p, "txtPotrSurMes").Text = "100"
                SqlStandIn.Kontrola(p, "txtPotrSurKumul").Text = "300"
                Redovi = Prikazi(p, True, "Uloga", "Prihod", "NabVred", "PotrosSurMes", "PotrosSurKumul", "Razlika")
                p.Close()
            End Sub, Sub(m) Poraki.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' Sales 490 costing 370, less the month's 100 of raw material.
        Assert.Equal({"ORG|490|370|100|300|20"}, Redovi)
    End Sub

    <Fact>
    Public Sub KriticnaZalihaNaDobavuvacot()
        Dim Drug As String() = Nothing, Negov As String() = Nothing
        ' Warehouse 41's picking location holds flour 001001 and juice 002001, both of supplier 000002.
        For Each Kom In {"000001", "000002"}
            Sql.VoEkran(Of WTrgP.PodgWHM)(Poraki, SqlStandIn.Meni("a-wms-kritzal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "41")
                    Vnesi(p, "txtKom", Kom)
                    Dim Redovi = Prikazi(p, True, "Lokac_ID", "Sifra_Art")
                    If Kom = "000001" Then Drug = Redovi Else Negov = Redovi
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Empty(Drug)
        Assert.Equal({"M-02|001001", "M-02|002001"}, Negov)
    End Sub

    <Fact>
    Public Sub KorisniciSoPromet()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKorisnici)(Poraki, SqlStandIn.Meni("a-pregl_kor"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "77"
                Stikliraj(p, "optKorSoProm", True)
                Redovi = Prikazi(p, False, "Sifra_Kor")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"77000001"}, Redovi)
    End Sub

    <Fact>
    Public Sub CeniNaGrupataSamoZaDozvoleniteArtikli()
        Dim Dozv As String() = Nothing
        ' The setting goes straight to the database. The Finally clears it even if the test fails,
        ' so later tests in the collection never see 'GR'.
        Izvrsi("UPDATE Konfig SET tip_dozvorgart = 'GR'")
        Try
            Sql.VoEkran(Of WTrgP.MaskCenGrOrg1)(Poraki, SqlStandIn.Meni("a-cengrorg1"),
                Sub(m)
                    Vnesi(m, "txtSifGrOrg", "G77")
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstCenGrOrg"), WTrgP.NasLstEd)
                    ' Rows 1 and 2 of the list: the one allowed price, then the empty row the list
                    ' keeps for a new entry.
                    Dozv = {1, 2}.Select(Function(r) Lista.Pole("art", r).Trim() & "|" & Lista.Pole("cena", r).Trim()).ToArray()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET tip_dozvorgart = NULL")
        End Try
        Assert.Empty(Poraki)
        ' G77 may work with group 001 (770001), not with 002 (770002): only 770001's price, then the
        ' empty row for a new one.
        Assert.Equal({"770001|55.0000", "|"}, Dozv)
    End Sub

    <Fact>
    Public Sub PrenosNePrakaVekePrateniKomintentiIObjekti()
        Dim Url As New Uri(CStr(Activator.CreateInstance(GetType(WTrgP.mdiPrv).Assembly.GetType("WTrgP.WebRefSrv.wTrgSrv")).Url))
        Dim WsLog As String = Path.Combine(Sql.Papka, "ws-procparam.log")
        ' The folder read for KObjekti files at the end is removed first, so only files written
        ' during this run are read.
        If Directory.Exists(Path.Combine(Sql.Papka, "ws-procparam_podatoci")) Then Directory.Delete(Path.Combine(Sql.Papka, "ws-procparam_podatoci"), True)
        Dim Server As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Sql.Papka, "WebServices.exe") & """ " & Url.Port & " """ & WsLog & """") With {.UseShellExecute = False})
        Try
            ' A fixed wait lets the server begin listening; nothing checks that it is ready.
            Threading.Thread.Sleep(1500)
            ' The launcher is a non-public static method of MeniAktSite, called by reflection with
            ' one empty string argument.
            Sql.VoEkran(Of WTrgP.PrefDokVoDrFirma)(Poraki, Sub() GetType(WTrgP.MeniAktSite).GetMethod("PrefDokVoDrFirma", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {""}),
                Sub(f)
                    For Each Ch As String In {"chPratiDok", "chPratiNar", "chFinDok", "chPratiArt", "chPratiPodSifr"}
                        Stikliraj(f, Ch, False)
                    Next
                    Stikliraj(f, "chPratiKom", True)
                    CType(SqlStandIn.Kontrola(f, "cmdPocni"), Button).PerformClick()
                End Sub)
        Finally
            ' Killing the server in Finally keeps it from outliving the test, whatever the
            ' outcome.
            Server.Kill()
        End Try
        Assert.Empty(Poraki)
        ' 770001 was sent before; of 770002's objects only the first (the second is marked sent).
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_OznPrateniKomint @Sifra='770002'", Log)
        Assert.DoesNotContain("EXEC sp_OznPrateniKomint @Sifra='770001'", Log)
        ' The contents of every file whose name starts with KObjekti are joined into one text for
        ' the checks below.
        Dim Objekti As String = String.Join(vbLf, Directory.GetFiles(Path.Combine(Sql.Papka, "ws-procparam_podatoci")).Where(Function(f) Path.GetFileName(f).StartsWith("KObjekti")).Select(Function(f) File.ReadAllText(f)))
        Assert.Contains("Prodavnica Centar 77", Objekti)
        Assert.DoesNotContain("Prodavnica Aerodrom 77", Objekti)
    End Sub

    <Fact>
    Public Sub OtvoreniStavkiSamoNaKontotoNaDokumentot()
        Dim Redovi As String() = Nothing
        ' Buyer 770001's open items of unit 77 on account 1200.
        Sql.VoEkran(Of WTrgP.PodgSpecOtvSta)(Poraki, SqlStandIn.Meni("a-kup"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "77")
                Vnesi(p, "txtSifraOd", "770001")
                Vnesi(p, "txtSifraDo", "770001")
                Vnesi(p, "txtKto", "1200")
                Redovi = Prikazi(p, False, "sifra_dok", "broj_dok", "kto", "otvoreno")
            End Sub)
        Assert.Empty(Poraki)
        ' Invoice 10/2 is booked on 1210, and type 110's documents go to its account 1210.
        Assert.Equal({"10|1|1200|100"}, Redovi)
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        ' Pooling=false closes the connection fully when it is disposed; Using disposes the
        ' command and the connection even when the statement throws.
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub
End Class
