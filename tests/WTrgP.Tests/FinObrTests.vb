Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The finance processing from its menu codes against the SQL Server stand-in (seed
''' 98w-finobr.sql, unit 61): the screen's fields typed as a user does, its own buttons pressed, the
''' result read back from the reopened record and the stand-in's log, and one harmless mistake per
''' job answered by the program's own message.
''' </summary>
<Collection("WTrgP")>
Public Class FinObrTests
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Text of every dialog the timer answered; xUnit builds a new instance for each fact, so each
    ''' test starts with an empty list.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Starts the program and runs Akcija in its main window; each dialog is written down in Poraki and answered No (Yes where its text holds one of Da).</summary>
    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv), ParamArray Da() As String)
        ' The login callback fills only the KorNajavi form; the second lambda runs with the main
        ' window g, and a failed start fails the test through Assert.True.
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                ' Each dialog is answered only once: the timer fires every 100 ms, and a dialog
                ' still closing after its DialogResult was set would otherwise be recorded and
                ' answered again.
                Dim Odgovoreni As New HashSet(Of Form)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            ' ToList takes a snapshot, because setting DialogResult closes forms
                            ' and would change OpenForms while the loop walks it.
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
                                ' The message text and every nested control's text are joined, so
                                ' both Da and later asserts on Poraki can match label text or
                                ' button captions.
                                Dim Tekst As String = SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text))
                                Poraki.Add(Tekst)
                                ' Yes only when the text contains one of the Da substrings; for
                                ' example, VoProgram(..., "Dali moze") confirms a dialog holding
                                ' "Dali moze", and anything else gets No.
                                f.DialogResult = If(Da.Any(Function(d) Tekst.Contains(d)), DialogResult.Yes, DialogResult.No)
                            Next
                        End Sub
                    ' A WinForms timer fires on the UI thread, and only while messages are pumped,
                    ' either by the helpers' DoEvents calls or by a modal dialog's own loop.
                    Odgovor.Start()
                    Akcija(g)
                    ' The tick lambda captures the variable Da, not its array, so the extended
                    ' list takes effect for the questions raised while the screens close below.
                    Da = Da.Concat({"Ponisti vns"}).ToArray()
                    ' DoEvents after each close lets any question the close raises be answered
                    ' before the next screen closes.
                    For Each f As Form In g.MdiChildren
                        f.Close()
                        Application.DoEvents()
                    Next
                End Using
            End Sub))
    End Sub

    ''' <summary>
    ''' Depth first: each control is followed by all of its descendants, and a control with no
    ''' children ends that branch.
    ''' </summary>
    Private Shared Function Kontroli(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Kontroli(x)))
    End Function

    ''' <summary>
    ''' Runs the menu code's action as the menu would, and pumps once so the screen loads. Last
    ''' returns the newest screen of type T, so opening the same code twice returns the second; it
    ''' throws if no such screen opened.
    ''' </summary>
    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

    ''' <summary>Types Vrednost (Nothing: leaves the text) into the field and leaves it with Tab.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As String)
        ' Focus comes first so that moving on with SelectNextControl raises the field's leave and
        ' validation events, the way a user's Tab would.
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        If Vrednost IsNot Nothing Then c.Text = Vrednost
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pole is an Object, so Value is set late-bound; this works for any control with a Value
    ''' property, not only DateTimePicker.
    ''' </summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns the raw Text; callers trim it where the screen pads its messages.
    ''' </summary>
    Private Shared Function Tekst(ByVal Ekran As Form, ByVal Ime As String) As String
        Return SqlStandIn.Kontrola(Ekran, Ime).Text
    End Function

    ''' <summary>The grid's filled rows, the named cells joined by "|", amounts without trailing decimal zeros.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        ' Rows run from 1 to BrojNaRedici. The regex drops a trailing separator followed only by
        ' zeros, so "6150.0000" becomes "6150" and "0.00" becomes "0", while "61.50" stays as it
        ' is. Rows whose cells are all empty leave only pipes and are dropped.
        Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Text.RegularExpressions.Regex.Replace(l.Pole(k, r), "[.,]0+$", "")))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Types the journal's number of the exchange-difference screen.</summary>
    Private Shared Sub BrojNal(ByVal o As Form, ByVal Vrednost As String)
        ' The number is only focused and set; the field is not left, so the value stays in place
        ' for the following button press.
        SqlStandIn.Kontrola(o, "txtBrNal").Focus()
        SqlStandIn.Kontrola(o, "txtBrNal").Text = Vrednost
        Application.DoEvents()
    End Sub

    ''' <summary>Lets the screen's own timers run for a while.</summary>
    Private Shared Sub Pocekaj(ByVal Ms As Integer)
        ' Pumps messages about every 20 ms until Ms have passed, so timers on the UI thread can
        ' fire; a single Sleep would block them.
        Dim Kraj As Date = Date.Now.AddMilliseconds(Ms)
        Do While Date.Now < Kraj
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub ProsecnaCenaNaGrupaDavaFinRazlika()
        ' The lambda fills these, and they are asserted only after VoProgram returns and the
        ' program's screens are closed.
        Dim Poraka As String = "", Broj As String = "", Predadeni As String() = Nothing, Otvoreni As String() = Nothing, Otvoren As Boolean
        VoProgram(Sub(g)
                      Dim o As WTrgP.ObrFinRazl = Otvori(Of WTrgP.ObrFinRazl)(g, "a-upr-grupa")
                      ' The group mode's check (Konfig moze_grp_pros) runs 200 ms after opening.
                      Pocekaj(500)
                      ' Records that the screen was still shown once its delayed group check had
                      ' run.
                      Otvoren = o.Visible
                      Vnesi(o, "txtOrgEd", "61")
                      ' The mistake: the group of units left empty.
                      Vnesi(o, "txtGrOrgEd", "") : Kopce(o, "cmdObrabotka")
                      ' The error appears in the screen's TekstPoraki, not in a dialog, so it is
                      ' read here and not from Poraki.
                      Poraka = Tekst(o, "TekstPoraki")
                      ' Group PROS61 in March 2024: the differences handed to a new financial difference.
                      Vnesi(o, "txtGrOrgEd", "PROS61")
                      Datum(o, "txtPocDat", New Date(2024, 3, 1)) : Datum(o, "txtKrDat", New Date(2024, 3, 31))
                      Kopce(o, "cmdObrabotka")
                      ' The processing opens a MaskFinRazl screen holding the differences; Last
                      ' takes the newest one.
                      Dim m As WTrgP.MaskFinRazl = g.MdiChildren.OfType(Of WTrgP.MaskFinRazl)().Last()
                      Vnesi(m, "txtSifOE", "61")
                      ' The proposed number is read and typed back, so the field's leave handling
                      ' runs with it, as when a user confirms it; the same number is used to
                      ' reopen the record and to check the log.
                      Broj = Tekst(m, "txtBrDok")
                      Vnesi(m, "txtBrDok", Broj)
                      ' Read before saving and again after reopening, so equal arrays show that
                      ' the items were saved as they were handed over.
                      Predadeni = Redovi(m, "lstStavki", "sifart", "vlez", "izlez")
                      Kopce(m, "cmdPotv")
                      ' The difference reopened.
                      Vnesi(m, "txtSifOE", "61") : Vnesi(m, "txtBrDok", Broj)
                      Otvoreni = Redovi(m, "lstStavki", "sifart", "vlez", "izlez")
                  End Sub)
        Assert.True(Otvoren)
        Assert.Equal("Vnesi Grupa.Org.edinici", Poraka)
        ' 10 kg in at 40 and 10 at 60: the 10 sent out at 40 cost 100 more at the average of 50.
        Assert.Equal({"001002|0|100"}, Predadeni)
        Assert.Equal({"001002|0|100"}, Otvoreni)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_NajdiFinRazl_Grupa @Sifra_Oe_Baza='61', @KoiOe='PROS61'", Log)
        ' The save must carry the number the screen proposed at opening.
        Assert.Contains("EXEC sp_ZacuvajRazlFin @Sifra_oe=61, @Broj_RazlFin=" & Broj, Log)
    End Sub

    <Fact>
    Public Sub KursniRazlikiOdGlavnaKnigaSeKniziraat()
        Dim Pred As String() = Nothing, Nalog As String() = Nothing
        Dim Poraka As String = "", Rezultat As String = ""
        VoProgram(Sub(g)
                      Dim o As WTrgP.ObrKursniRazl = Otvori(Of WTrgP.ObrKursniRazl)(g, "a-kursnirazl")
                      ' Unit 61's ledger balances in EUR up to 31.1.2027 ("samo sint").
                      Vnesi(o, "txtSifVal", "978") : Datum(o, "txtDatDo", New Date(2027, 1, 31)) : Vnesi(o, "txtOrgEd", "61")
                      ' Checked is set directly rather than by clicking; the preview below uses
                      ' the synthetic-only option.
                      CType(SqlStandIn.Kontrola(o, "chSamoSint"), CheckBox).Checked = True
                      ' cmdPrik fills lstStavki with the computed differences before anything is
                      ' posted; Pred keeps that preview.
                      Kopce(o, "cmdPrik") : Pred = Redovi(o, "lstStavki", "sifkup", "imekup", "kd", "kto", "sden", "sdenkurs", "krsrazl")
                      ' The mistake: a journal that does not exist to check against.
                      ' (The number is typed and the button clicked: a Tab would step into the list.)
                      Vnesi(o, "txtSifNal", "10") : BrojNal(o, "99") : Kopce(o, "cmdObrabotka")
                      Poraka = Tekst(o, "TekstPoraki")
                      ' Second run against the existing journal 10/61, after the mistake's message
                      ' was read.
                      BrojNal(o, "61") : Kopce(o, "cmdObrabotka")
                      Rezultat = Tekst(o, "TekstPoraki")
                      ' Journal 10/61 in the journals' review (a-pregl_nalozi).
                      Dim p As WTrgP.PodgPreglNalozi = Otvori(Of WTrgP.PodgPreglNalozi)(g, "a-pregl_nalozi")
                      Kopce(p, "cmdPrikazi")
                      Dim Izv As WTrgP.IzvPreglNal = Application.OpenForms.OfType(Of WTrgP.IzvPreglNal)().Last()
                      ' The report window's table is read through the non-public gTabelata
                      ' property declared on IzvPreglOpst, which the IzvPreglNal window is passed
                      ' to.
                      Dim Tabela As DataTable = CType(GetType(WTrgP.IzvPreglOpst).GetProperty("gTabelata", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Izv, Nothing), DataTable)
                      ' Only journal 61's summary row is kept.
                      Nalog = Tabela.Rows.Cast(Of DataRow)().Where(Function(r) Convert.ToString(r("Broj_Nal")) = "61").
                          Select(Function(r) String.Join("|", {"Sifra_Nal", "Broj_Nal", "BrStavki", "Dolzi", "Pobaruva"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                      Izv.Close()
                  End Sub)
        Assert.Equal("NE POSTOI NALOGOT 10/99", Poraka)
        ' 100 EUR owed, booked at 61.3 (6130), worth 6150 at 61.5: 20 more on the credit side.
        Assert.Equal({"10|61|61|61200|978|0|20", "|Total ||||0|20"}, Pred)
        Assert.Contains("VNESENI SE 1 STAVKI", Rezultat)
        ' The assert compares the exact statement text, so any change to its parameters or their
        ' order breaks the test.
        Assert.Contains("DELETE FROM GStav WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal AND Kto_Anal=@Kto_Anal AND KojaVal=@KojaVal AND Sifra_OE=@Sifra_OE AND OdKade='S'", Sql.Log())
        ' One summary row for journal 10/61, with its item count and totals.
        Assert.Equal({"10|61|2|0|6150"}, Nalog)
    End Sub

    ''' <summary>One value read from the stand-in's database over the program's own connection.</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As Object
        ' Uses the program's shared connection from ModPrv's static field cn, so queries see the
        ' data the screens just wrote. Only the command is disposed; the connection stays open for
        ' the program. The method also runs INSERT and DELETE, whose scalar result is ignored.
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Sets Konfig daliavtkont (or Pole) through a-konfigizm; the next login reads it.</summary>
    Private Sub AvtKontiranje(ByVal Vrednost As String, Optional ByVal Pole As String = "daliavtkont")
        ' Runs in its own session, because the value only takes effect at the next login; the
        ' fields give the Konfig field name, a size of 1, the value and action "D".
        VoProgram(Sub(g)
                      Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                      Vnesi(e, "txtPole", Pole) : Vnesi(e, "txtGolemina", "1") : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                      Kopce(e, "cmdObrabotka")
                  End Sub)
    End Sub

    <Fact>
    Public Sub AvtKontiranjePoKontaNaArtikli()
        Dim Rezultat As String = "", Stavki As Object = Nothing, Tekoven As Integer
        ' Switched on before Try; the Finally switches it back to "N" so later tests in the
        ' collection see it off even when this one fails.
        AvtKontiranje("D")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          ' Unit 61's receipt 20/3 by the rules of group KNIZ61.
                          Tekoven = Convert.ToInt32(Procitaj("SELECT Broj_Nal FROM BrNal WHERE Sifra_Nal = 10"))
                          Vnesi(e, "txtOrgEd", "61") : Vnesi(e, "txtSifDok", "20") : Vnesi(e, "txtBrDokOd", "3")
                          Datum(e, "txtDatOd", New Date(2024, 1, 1))
                          Kopce(e, "cmdObrabotka")
                          Rezultat = Tekst(e, "TekstPoraki").Trim()
                          ' Each posting linked to the document through AvtVrski, as
                          ' account:debit/credit in RbrNalog order and joined by spaces. For
                          ' example, the supplier's credit of 826 is 500 + 200 + 126 on the debit
                          ' side.
                          Stavki = Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || v.Dolzi || '/' || v.Pobaruva AS r FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID " &
                                            "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 3) ORDER BY v.RbrNalog)")
                      End Sub)
        Finally
            AvtKontiranje("N")
        End Try
        Assert.Equal("A`urirano za dokument 61/20 - 1 dokumenti vo nalog 10/" & Tekoven, Rezultat)
        Assert.Contains("EXEC sp_IznPoTarPoDokPoArt @DokrID=", Sql.Log())
        ' The goods on the accounts their articles' accounts map to, the VAT, the supplier's total.
        Assert.Equal("61661:500/0 61671:200/0 1300:126/0 2200:0/826", Convert.ToString(Stavki))
    End Sub

    <Fact>
    Public Sub AvtKontiranjeNaUvoznaKalkulacijaSoAkciza()
        Dim Rezultat As String = "", Stavki As Object = Nothing, Kalkulacija As Object = Nothing
        AvtKontiranje("D")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          ' Unit 61's import calculation 132/1 by the rules of group KNIZ61.
                          Vnesi(e, "txtOrgEd", "61") : Vnesi(e, "txtSifDok", "132") : Vnesi(e, "txtBrDokOd", "1")
                          Datum(e, "txtDatOd", New Date(2024, 1, 1))
                          Kopce(e, "cmdObrabotka")
                          Rezultat = Tekst(e, "TekstPoraki").Trim()
                          Stavki = Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || v.Dolzi || '/' || v.Pobaruva AS r FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID " &
                                            "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 132 AND Broj_dok = 1) ORDER BY v.RbrNalog)")
                          ' After posting, the import calculation's VoGlk flag is expected to be
                          ' "D".
                          Kalkulacija = Procitaj("SELECT VoGlk FROM DevKalk WHERE Sifra_oe = 61 AND Sifra_Dok = 132 AND Broj_kalk = 1")
                      End Sub)
        Finally
            AvtKontiranje("N")
        End Try
        Assert.StartsWith("A`urirano za dokument 61/132 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_IznPoTarZaDevKalk @Sifra_OE='61', @Sifra_DokDK=132, @Broj_Dok='1'", Sql.Log())
        ' The goods at purchase price against the supplier's invoice, the transport and the excise.
        Assert.Equal("6600:13600/0 61210:0/12300 61220:0/1000 61470:0/300", Convert.ToString(Stavki))
        Assert.Equal("D", Convert.ToString(Kalkulacija))
    End Sub

    <Fact>
    Public Sub AvtKontiranjePoDivizii()
        Dim Rezultat As String = "", Stavki As Object = Nothing, Neazuriran As Object = Nothing
        ' Division keeping needs both values; the Finally switches them off in reverse order.
        AvtKontiranje("D") : AvtKontiranje("D", "dalidivizii")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          ' The mistake: receipt 20/6 names no division. Then unit 61's receipt 20/4 of division 61.
                          Vnesi(e, "txtOrgEd", "61") : Vnesi(e, "txtSifDok", "20") : Vnesi(e, "txtBrDokOd", "6")
                          Datum(e, "txtDatOd", New Date(2024, 1, 1))
                          ' The first run on 20/6 raises the division question, which is recorded
                          ' and answered No; the second run narrows the range to 4 through 4.
                          Kopce(e, "cmdObrabotka")
                          Vnesi(e, "txtBrDokOd", "4") : Vnesi(e, "txtBrDokDo", "4") : Kopce(e, "cmdObrabotka")
                          Rezultat = Tekst(e, "TekstPoraki").Trim()
                          ' IFNULL turns a missing journal number into 0, so 0 means 20/6 was
                          ' never posted.
                          Neazuriran = Procitaj("SELECT IFNULL(Broj_nal, 0) FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 6")
                          ' The same posting list as above, with each posting's division appended.
                          Stavki = Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || v.Dolzi || '/' || v.Pobaruva || ':' || IFNULL(g.Sifra_Div, '') AS r FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID " &
                                            "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 4) ORDER BY v.RbrNalog)")
                      End Sub)
        Finally
            AvtKontiranje("N", "dalidivizii") : AvtKontiranje("N")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("edefdivizija"))
        Assert.Contains("A`urirano za dokument 61/20 - 1 dokumenti vo nalog 10/", Rezultat)
        ' Each posting of the receipt carries its division; 20/6 is left unposted.
        Assert.Equal("61661:200/0:61 1300:36/0:61 2200:0/236:61", Convert.ToString(Stavki))
        Assert.Equal(0L, Convert.ToInt64(Neazuriran))
    End Sub

    <Fact>
    Public Sub AvtKontiranjePoMestaNaTrosok()
        Dim Rezultat As String = "", Delovi As Object = Nothing
        ' divizspec "T" is cleared to an empty value in the Finally, not set to "N".
        AvtKontiranje("D") : AvtKontiranje("T", "divizspec")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          ' Unit 61's receipt 20/5 of division 61 and cost centre 61.
                          Vnesi(e, "txtOrgEd", "61") : Vnesi(e, "txtSifDok", "20") : Vnesi(e, "txtBrDokOd", "5")
                          Datum(e, "txtDatOd", New Date(2024, 1, 1))
                          Kopce(e, "cmdObrabotka")
                          Rezultat = Tekst(e, "TekstPoraki").Trim()
                          ' The parts stored in GstAnDiv for postings of receipt 20/5, each as
                          ' account:debit/credit:division:cost centre.
                          Delovi = Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || d.Dolzi || '/' || d.Pobaruva || ':' || d.Sifra_Div || ':' || d.Sifra_TrosM AS r " &
                                            "FROM GstAnDiv d JOIN GStav g ON g.GStID = d.GStID JOIN AvtVrski v ON v.GStID = g.GStID " &
                                            "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 5))")
                      End Sub)
        Finally
            AvtKontiranje("", "divizspec") : AvtKontiranje("N")
        End Try
        Assert.StartsWith("A`urirano za dokument 61/20 - 1 dokumenti vo nalog 10/", Rezultat)
        ' Only the goods' posting, its rule account kept by cost centre, gets its part on division and cost centre 61.
        Assert.Equal("61661:300/0:61:61", Convert.ToString(Delovi))
    End Sub

    <Fact>
    Public Sub AvtKontiranjeSoMestoNaTrosokOdKonfiguracija()
        Dim Delovi As Object = Nothing
        AvtKontiranje("D") : AvtKontiranje("T", "divizspec")
        Try
            VoProgram(Sub(g)
                          ' The a-konfazurtros rule: unit 61's receipts go to cost centre 61; receipt 20/7 names none.
                          Procitaj("INSERT INTO KonfAzurTros (Sifra_Pat, Sifra_Oe, Sifra_Dok, Sifra_TrosM) VALUES (NULL, 61, 20, 61)")
                          Try
                              Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                              Vnesi(e, "txtOrgEd", "61") : Vnesi(e, "txtSifDok", "20") : Vnesi(e, "txtBrDokOd", "7")
                              Datum(e, "txtDatOd", New Date(2024, 1, 1))
                              Kopce(e, "cmdObrabotka")
                          Finally
                              Procitaj("DELETE FROM KonfAzurTros WHERE Sifra_Oe = 61")
                          End Try
                          ' The 200 gets cost centre 61 even though the receipt names none, so it
                          ' comes from the inserted rule.
                          Delovi = Procitaj("SELECT GROUP_CONCAT(d.Dolzi || ':' || d.Sifra_Div || ':' || d.Sifra_TrosM, ' ') FROM GstAnDiv d JOIN AvtVrski v ON v.GStID = d.GStID " &
                                            "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 7)")
                      End Sub)
        Finally
            AvtKontiranje("", "divizspec") : AvtKontiranje("N")
        End Try
        Assert.Contains("EXEC sp_NajdiKonfAzurTros @Sifra_Dok='20', @Sifra_OE='61'", Sql.Log())
        Assert.Equal("200:61:61", Convert.ToString(Delovi))
    End Sub

    <Fact>
    Public Sub NalogotGiPokazuvaDelovitePoDivizii()
        ' Konfig divizspec D: receipt 20/1 of unit 66 booked, its journal opened in a-gknal: on the
        ' goods' posting (account 66600, kept by division) the parts per division come back.
        Dim Delovi As New List(Of String)
        Dim Rezultat As String = ""
        ' divizspec "D" here, unlike the "T" of the two tests above; both are cleared in the
        ' Finally.
        AvtKontiranje("D") : AvtKontiranje("D", "divizspec")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          Vnesi(e, "txtOrgEd", "66") : Vnesi(e, "txtSifDok", "20") : Vnesi(e, "txtBrDokOd", "1")
                          Datum(e, "txtDatOd", New Date(2024, 1, 1))
                          Kopce(e, "cmdObrabotka")
                          Rezultat = Tekst(e, "TekstPoraki").Trim()
                      End Sub)
            Dim Nalog As String = ""
            ' A second session: the journal number is read from the document posted in the first
            ' session.
            VoProgram(Sub(g)
                          Nalog = Convert.ToString(Procitaj("SELECT Broj_nal FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 20 AND Broj_dok = 1"))
                          Dim e As WTrgP.MaskGKNal = Otvori(Of WTrgP.MaskGKNal)(g, "a-gknal")
                          Vnesi(e, "txtSifNal", "10") : Vnesi(e, "txtBrNal", Nalog)
                          Dim l = CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd)
                          For r As Integer = 1 To l.BrojNaRedici
                              ' Moving the current cell to row r's kto column, then pumping, lets
                              ' the screen fill txtDivB for that row; only rows on account 66600
                              ' are recorded.
                              l.OdiNaRedicaKolona(r, "kto")
                              Application.DoEvents()
                              If l.Pole("kto", r).Trim() = "66600" Then Delovi.Add(SqlStandIn.Kontrola(e, "txtDivB").Text)
                          Next
                      End Sub)
        Finally
            AvtKontiranje("", "divizspec") : AvtKontiranje("N")
        End Try
        Assert.StartsWith("A`urirano za dokument 66/20 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Equal({"b661:200.00a662:100.00b"}, Delovi.ToArray())
        Assert.Contains("EXEC sp_PodigniGstAnDiv @GStID=", Sql.Log())
    End Sub

End Class
