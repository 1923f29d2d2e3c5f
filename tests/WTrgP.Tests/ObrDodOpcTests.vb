Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The extra options a-genpop opens with F11 (seed/99zz-obr.sql: unit 12's count 12 of
''' 31.12.2027), a-pec_lab_razl2 with no change code ticked (unit 59 of
''' seed/98u-etiketi.sql) and Tab in a-gknal's rows (journal type 10 of seed/30-finansii.sql),
''' each driven as a user does.
''' </summary>
<Collection("WTrgP")>
Public Class ObrDodOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>The field that has the focus (inside the screen's containers).</summary>
    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        If Tekst IsNot Nothing Then Pole.Text = Tekst
        Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Pole As String, ByVal Datum As Date)
        Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker)
        k.Focus()
        k.Value = Datum
        Ekran.SelectNextControl(k, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        Dim k As Button = CType(SqlStandIn.Kontrola(Ekran, Kopce), Button)
        k.Focus()
        Application.DoEvents()
        k.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>A function key pressed and let go on the screen (its KeyPreview takes both).</summary>
    Private Shared Sub Kluc(ByVal Ekran As Form, ByVal Taster As Keys)
        For Each Nastan As String In {"OnKeyDown", "OnKeyUp"}
            GetType(Control).GetMethod(Nastan, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Ekran, New Object() {New KeyEventArgs(Taster)})
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Tab as the keyboard gives it to the focused field: first its key pre-processing (the form's
    ''' dialog keys, which move to the next control), then, when that leaves the key to the field,
    ''' the field's KeyDown.
    ''' </summary>
    Private Shared Sub Tab(ByVal Ekran As Form)
        Dim Pole As Control = Aktivna(Ekran)
        Dim Poraka As Message = Message.Create(Pole.Handle, &H100, New IntPtr(CInt(Keys.Tab)), IntPtr.Zero)
        If Not Pole.PreProcessMessage(Poraka) Then
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Keys.Tab)})
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>Each value typed into the focused cell (Nothing: as it is), then Tab.</summary>
    Private Shared Sub KeliiSoTab(ByVal Ekran As Form, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Aktivna(Ekran).Text = v
            Tab(Ekran)
        Next
    End Sub

    ''' <summary>Reads one value from the stand-in over the program's own connection.</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As String
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub GenPopisSoIznosOdDatumNaF11()
        ' a-genpop: F11 opens the count value and the "from date"; 360 from 1.12.2027 takes only the
        ' tea received since (4 at 45 = 180) and doubles it onto the sheet; the honey, none since, drops.
        Dim Vidlivo As Boolean = False, Fokus As Boolean = False, Poraka As String = "", Lista As String = ""
        Sql.VoEkran(Of WTrgP.ObrGenPopis)(Poraki, SqlStandIn.Meni("a-genpop"),
            Sub(e)
                Vnesi(e, "txtSifOE", "12")
                VnesiDatum(e, "txtDatum", New Date(2027, 12, 31))
                Kluc(e, Keys.F11)
                Vidlivo = SqlStandIn.Kontrola(e, "txtSumaPopis").Visible AndAlso SqlStandIn.Kontrola(e, "txtPocDatVlez").Visible
                Fokus = Aktivna(e) Is SqlStandIn.Kontrola(e, "txtSumaPopis")
                Vnesi(e, "txtSumaPopis", "360")
                VnesiDatum(e, "txtPocDatVlez", New Date(2027, 12, 1))
                Klikni(e, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Lista = Procitaj("SELECT group_concat(Sifra_art || ' ' || CAST(Popis AS INT), ', ') FROM (SELECT Sifra_art, Popis FROM LPopis WHERE IDPopis = 12 ORDER BY Rbr)")
            End Sub)
        Assert.Empty(Poraki)
        Assert.True(Vidlivo)
        Assert.True(Fokus)
        Assert.Equal("Uspesno", Poraka.Trim())
        Assert.Equal("900001 8", Lista)
        Assert.Contains("EXEC sp_VlezKol @Sifra_OE='12', @Datum_Od='2027-12-01", Sql.Log())
    End Sub

    <Fact>
    Public Sub PecEtikRazlikaBezSifraNaRazlika()
        ' a-pec_lab_razl2, unit 59, 5.12.2024, change code 902 unticked, Pecati: the program's own message.
        Sql.VoEkran(Of WTrgP.PodgPecEtik2)(Poraki, SqlStandIn.Meni("a-pec_lab_razl2"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "59")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2024, 12, 5)
                CType(SqlStandIn.Kontrola(p, "opt902"), CheckBox).Checked = False
                Klikni(p, "cmdPrikazi")
            End Sub)
        Assert.Equal({"Odberete sifra na razlika!"}, Poraki.Select(Function(p) p.Trim()).Where(Function(p) p <> ""))
    End Sub

    <Fact>
    Public Sub GKNalTabNizRedot()
        ' a-gknal, journal type 10: the buyer's invoice on 1200 (date, unit 12, buyer 000001, term,
        ' number, debit, credit, text) and the income on 7600 (date, debit, credit, text), every cell
        ' left with Tab; the third row's Tab saves the second.
        Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv).ToList()
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                f.DialogResult = If(SqlStandIn.TekstNaPoraka(f).Contains("Ponisti vns"), DialogResult.Yes, DialogResult.No)
                            Next
                        End Sub
                    Odgovor.Start()
                    SqlStandIn.Meni("a-gknal")()
                    Application.DoEvents()
                    Dim e As WTrgP.MaskGKNal = g.MdiChildren.OfType(Of WTrgP.MaskGKNal)().Last()
                    Vnesi(e, "txtSifNal", "10") : Vnesi(e, "txtBrNal", Nothing)
                    CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "kto")
                    KeliiSoTab(e, "1200", Nothing, "12", "1", Nothing, "F-1201", "590", Nothing, "Tab s12 faktura")
                    KeliiSoTab(e, "7600", Nothing, Nothing, "590", "Tab s12 prihod")
                    e.Close()
                    Application.DoEvents()
                End Using
            End Sub)
        Assert.DoesNotContain(Poraki, Function(p) p.Contains("Vn komint"))
        ' The buyer's document of the 1200 row, with its buyer and text; the 7600 row with its text.
        Dim Redovi As String() = Sql.Log().Split({vbLf}, StringSplitOptions.None)
        Dim Faktura As String = Redovi.Single(Function(r) r.Contains("SP_ZacuvajANFINDOK @Sifra_oe=12, @Sifra_dok=801"))
        Assert.Contains("@BrojDok='F-1201'", Faktura)
        Assert.Contains("@Sifra_Kup='000001', @Dolzi=590.00", Faktura)
        Assert.Contains("@Opis='Tab s12 faktura'", Faktura)
        Dim Prihod As String = Redovi.Single(Function(r) r.Contains("@Kto_Anal='7600', @Dolzi=0, @Pobaruva=590.00"))
        Assert.Contains("@Opis='Tab s12 prihod'", Prihod)
    End Sub

End Class
