Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The distribution branch of automatic accounting against the SQL Server stand-in (seed
''' 98zf-avtraspr.sql, unit 70): with Konfig zemjod D and TipDRaspr 700 a document of type 700 typed
''' in a-matdok takes its distribution rows in the program's dialog on saving, keeps them when
''' reopened, a-azurdok splits its postings on an account kept by division by those rows, and a-kalk
''' prints it as a receipt with the distribution's subreport.
''' </summary>
<Collection("WTrgP")>
Public Class AvtRasprTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Starts the program and runs Akcija in its main window. The distribution dialog is handed to
    ''' Raspredeli (on a timer of its own, so that the program's messages it brings up are answered);
    ''' every other dialog is written down in Poraki and answered with its Vo red (KopceDA), a message box with No.
    ''' </summary>
    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv), Optional ByVal Raspredeli As Action(Of Form) = Nothing)
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Dim Modalni = Function(Raspr As Boolean) Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso
                                                                                                         Not Odgovoreni.Contains(x) AndAlso TypeOf x Is WTrgP.NorrelorDokRasprGrid = Raspr).ToList()
                Using Odgovor As New Timer With {.Interval = 100}, ZaRaspr As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Modalni(False)
                                Odgovoreni.Add(f)
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text)))
                                Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                                If Da IsNot Nothing Then Da.PerformClick() Else f.DialogResult = DialogResult.No
                            Next
                        End Sub
                    AddHandler ZaRaspr.Tick,
                        Sub()
                            For Each f As Form In Modalni(True)
                                Odgovoreni.Add(f)
                                Raspredeli(f)
                            Next
                        End Sub
                    Odgovor.Start() : ZaRaspr.Start()
                    Akcija(g)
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

    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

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

    ' The field that has the focus (inside the screen's containers).
    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ' Keys as a user presses them: Tab moves on, Enter reaches the field's KeyDown.
    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Taster As Keys)
        If Taster = Keys.Tab Then
            Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Else
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Taster)})
        End If
        Application.DoEvents()
    End Sub

    ' Types each value (Nothing: leaves the text) into the field that has the focus and presses Taster after it.
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Taster As Keys, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Aktivna(Ekran).Text = v
            Pritisni(Ekran, Taster)
        Next
    End Sub

    ''' <summary>Types Vrednost into the named field and leaves it with Tab.</summary>
    Private Shared Sub VnesiVo(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        c.Text = Vrednost
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>One value read from the stand-in's database over the program's own connection.</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As Object
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Sets the Konfig fields (name, value pairs) through a-konfigizm; the next login reads them.</summary>
    Private Sub Konfig(ParamArray PoleVrednost() As String)
        VoProgram(Sub(g)
                      Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                      For i As Integer = 0 To PoleVrednost.Length - 1 Step 2
                          VnesiVo(e, "txtPole", PoleVrednost(i)) : VnesiVo(e, "txtGolemina", Math.Max(1, PoleVrednost(i + 1).Length).ToString())
                          VnesiVo(e, "txtVrednost", PoleVrednost(i + 1)) : VnesiVo(e, "txtAkcija", "D")
                          Kopce(e, "cmdObrabotka")
                      Next
                  End Sub)
    End Sub

    ''' <summary>Runs Test with Konfig zemjod D, TipDRaspr 700, divizspec T and daliavtkont D, and sets them back after it.</summary>
    Private Sub SoRaspredelba(ByVal Test As Action)
        Konfig("zemjod", "D", "TipDRaspr", "700", "divizspec", "T", "daliavtkont", "D")
        Try
            Test()
        Finally
            Konfig("zemjod", "", "TipDRaspr", "", "divizspec", "", "daliavtkont", "N")
        End Try
    End Sub

    ''' <summary>Fills the distribution dialog's grid (division, quantity pairs) as typed, and presses Konfirm (cmdPrikazi).</summary>
    Private Shared Sub Raspredeli(ByVal f As Form, ParamArray Redovi() As String)
        Dim Lista = CType(Objekt(f, "lstStavki"), WTrgP.NasLstEd)
        For i As Integer = 0 To Redovi.Length - 1 Step 2
            Lista.OdiNaRedicaKolona(i \ 2 + 1, "sifdiv", True)
            Vnesi(f, Keys.Enter, Redovi(i), Nothing, Nothing, Redovi(i + 1), Nothing)
        Next
        Kopce(f, "cmdPrikazi")
    End Sub

    ''' <summary>The rows of the distribution dialog's grid as division:quantity.</summary>
    Private Shared Function RedoviVoDijalog(ByVal f As Form) As String
        Dim Lista = CType(Objekt(f, "lstStavki"), WTrgP.NasLstEd)
        Return String.Join(" ", Enumerable.Range(1, Lista.BrojNaRedici).Where(Function(r) Lista.Pole("sifdiv", r) <> "").Select(Function(r) Lista.Pole("sifdiv", r) & ":" & Lista.Pole("kolic", r)))
    End Function

    ''' <summary>Types a new receipt of type 700 in unit 70 (supplier 700001, 3 kg of 700001 at 100, dated 2024-10-10) and saves it; returns its number.</summary>
    Private Function NovaPriemnica(ByVal Raspredeli As Action(Of Form)) As String
        Dim Broj As String = ""
        VoProgram(Sub(g)
                      Dim e As WTrgP.MaskDokr = Otvori(Of WTrgP.MaskDokr)(g, "a-matdok")
                      SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                      Vnesi(e, Keys.Tab, "70", "700", Nothing)
                      Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                      Vnesi(e, Keys.Tab, "700001")
                      Dim Datum As Object = SqlStandIn.Kontrola(e, "txtDatum_dok")
                      CType(Datum, Control).Focus()
                      Datum.Value = New Date(2024, 10, 10)
                      Pritisni(e, Keys.Tab)
                      Dim Sifra As Control = CType(Objekt(e, "MatStavki", "txtSifraArt"), Control)
                      Sifra.Focus()
                      Vnesi(e, Keys.Enter, "700001", "3", "100")
                      For k As Integer = 1 To 10
                          If Aktivna(e) Is Sifra Then Exit For
                          Pritisni(e, Keys.Enter)
                      Next
                      Kopce(e, "cmdPotv")
                  End Sub, Raspredeli)
        Return Broj
    End Function

    <Fact>
    Public Sub DokumentSoRaspredelbaSeZacuvuvaOtvoraIKnizi()
        Dim Broj As String = "", Zacuvani As String = "", Otvoreni As String = "", Rezultat As String = "", Delovi As String = "", Zapisi As String = ""
        SoRaspredelba(
            Sub()
                ' Saving asks for the distribution of the 3 kg: 1 on division 701, 2 on 702.
                Broj = NovaPriemnica(Sub(f) Raspredeli(f, "701", "1", "702", "2"))
                VoProgram(Sub(g) Zacuvani = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(Sifra_Div || ':' || CAST(Kolicina AS INTEGER), ' ') FROM DokRaspr " &
                                                                       "WHERE DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 70 AND Sifra_dok = 700 AND Broj_dok = " & Broj & ")")))
                ' Reopened and saved again: the dialog comes with the stored rows.
                VoProgram(Sub(g)
                              Dim e As WTrgP.MaskDokr = Otvori(Of WTrgP.MaskDokr)(g, "a-matdok")
                              SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                              Vnesi(e, Keys.Tab, "70", "700", Broj)
                              Kopce(e, "cmdPotv")
                          End Sub, Sub(f)
                                       Otvoreni = RedoviVoDijalog(f)
                                       Kopce(f, "cmdPrikazi")
                                   End Sub)
                ' Posted by a-azurdok.
                VoProgram(Sub(g)
                              Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                              VnesiVo(e, "txtOrgEd", "70") : VnesiVo(e, "txtSifDok", "700") : VnesiVo(e, "txtBrDokOd", Broj)
                              Dim Od As Object = SqlStandIn.Kontrola(e, "txtDatOd")
                              CType(Od, Control).Focus()
                              Od.Value = New Date(2024, 1, 1)
                              Pritisni(e, Keys.Tab)
                              Kopce(e, "cmdObrabotka")
                              Rezultat = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                          End Sub)
                VoProgram(Sub(g)
                              Dim Dokument As String = "(SELECT DokrID FROM Dokr WHERE Sifra_oe = 70 AND Sifra_dok = 700 AND Broj_dok = " & Broj & ")"
                              Zapisi = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || v.Dolzi || '/' || v.Pobaruva AS r FROM AvtVrski v " &
                                                                 "JOIN GStav g ON g.GStID = v.GStID WHERE v.DokrID = " & Dokument & " ORDER BY v.RbrNalog)"))
                              Delovi = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || d.Dolzi || '/' || d.Pobaruva || ':' || d.Sifra_Div AS r " &
                                                                 "FROM GstAnDiv d JOIN GStav g ON g.GStID = d.GStID JOIN AvtVrski v ON v.GStID = g.GStID WHERE v.DokrID = " & Dokument & " ORDER BY d.Sifra_Div)"))
                          End Sub)
            End Sub)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ZacivajDokRaspr @DokrId=", Log)
        Assert.Equal("701:1 702:2", Zacuvani)
        Assert.Equal("701:1.0000 702:2.0000", Otvoreni)
        Assert.Contains("EXEC sp_BrisiDokRaspr @DokrId=", Log)
        Assert.StartsWith("A`urirano za dokument 70/700 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC SP_PodigniDokRaspr @DokrID=", Log)
        ' The goods (300), the VAT and the supplier's total; the goods split 1:2 by the rows.
        Assert.Equal("70600:300/0 1300:54/0 2200:0/354", Zapisi)
        Assert.Equal("70600:100/0:701 70600:200/0:702", Delovi)
    End Sub

    <Fact>
    Public Sub IstaDivizijaDvapatiVoRaspredelbata()
        Dim Pred As Integer = 0, Potoa As Integer = 0
        Dim Povici = Function() Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("EXEC SP_ZacuvajDokr @Sifra_oe=70,"))
        SoRaspredelba(
            Sub()
                Pred = Povici()
                ' The mistake: division 701 on two rows. The dialog says so and stays; left by Kraj,
                ' the document is not saved.
                NovaPriemnica(Sub(f)
                                  Raspredeli(f, "701", "1", "701", "2")
                                  Kopce(f, "cmdKraj")
                              End Sub)
                Potoa = Povici()
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Ima2istist 1 i 2"))
        Assert.Equal(Pred, Potoa)
    End Sub

    <Fact>
    Public Sub PriemnicataSePecatiSoRaspredelbata()
        Dim Broj As String = "", Izvestaj As String = "", Redovi As String = ""
        SoRaspredelba(
            Sub()
                Broj = NovaPriemnica(Sub(f) Raspredeli(f, "701", "1", "702", "2"))
                ' a-kalk prints it as a receipt (Priemnica).
                VoProgram(Sub(g)
                              Dim p As WTrgP.PodgFraKalk = Otvori(Of WTrgP.PodgFraKalk)(g, "a-kalk")
                              VnesiVo(p, "txtOrgEd", "70") : VnesiVo(p, "txtSifraDok", "700") : VnesiVo(p, "txtBrDok", Broj)
                              CType(SqlStandIn.Kontrola(p, "chPriemnica"), RadioButton).Checked = True
                              Kopce(p, "cmdPrikazi")
                              Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                              Izvestaj = CStr(Objekt(Izv, "sImeRep"))
                              Dim Tabela As Data.DataTable = CType(Objekt(Izv, "dsTek"), Data.DataSet).Tables("sp_PodigniDokRaspr")
                              Redovi = String.Join(" ", Tabela.Rows.Cast(Of Data.DataRow)().Select(Function(r) r("Sifra_Div") & " " & r("ImeDiv") & " " & CDec(r("Kolicina")).ToString("0")))
                              Izv.Close()
                          End Sub)
            End Sub)
        Assert.EndsWith("crPriemTrebZem", Izvestaj)
        ' The distribution's subreport: each division with its quantity.
        Assert.Equal("701 Nasad 701 1 702 Nasad 702 2", Redovi)
    End Sub

End Class
