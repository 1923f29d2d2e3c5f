' Lets the user list exchange-rate differences and post them to the books, in one of two modes
' picked by the "only synthetic" checkbox at display time. cmdPrik_Click fills the shared grid
' lstStavki from one of two stored procedures and records the mode in SamoGLK. IzvrsiObrabotka
' then reads that flag rather than the checkbox. In the per-partner mode it validates the two
' document types through ProvTipDok and saves one financial document per row in
' VnesiKursniRazliki. In the ledger mode it resolves the order and rewrites ledger lines in
' VnesiKursniRazlikiGLK. OdPocetok clears the filters and grid after each run.
Option Strict Off
Option Explicit On

Public Class ObrKursniRazl
    Inherits WTrgP.ObrOpst
    Dim bGridAktiven As Boolean = False ' Mora da se iskoristi, zatoa sto e povekekopciski grid
    Dim GreskaProv As New ErrorProvider
    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim WithEvents cmdPrik As New System.Windows.Forms.Button
    Dim lblDatDo As New Label, txtDatDo As New DatumTextBox
    Dim lblSifVal As New Label, lblImeVal As New Label
    Dim WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv, True)
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Dim lblSifKto As New Label, lblImeKto As New Label
    Dim WithEvents txtSifKto As New TugaSifra("Anal", 10, lblImeKto, GreskaProv, True)
    Dim lblSifZa As New Label
    Dim WithEvents txtSifZa As New StrTextBox(1, "KD ", True, GreskaProv)
    Dim lblSifKom As New Label, lblSifKomDo As New Label, lblImeKomOd As New Label, lblImeKomDo As New Label
    Dim txtSifKomOd As New TugaSifra("Komint", 6, lblImeKomOd, Nothing)
    Dim txtSifKomDo As New TugaSifra("Komint", 6, lblImeKomDo, Nothing)
    Dim txtImeKom As New OpstTextBox
    Dim WithEvents txtSifraKom As New TugaSifra("Komint", 6, txtImeKom, Nothing)
    Dim WithEvents txtKupDob As New StrTextBox(1, "KD", False, Nothing)
    Dim txtImeKto1 As New OpstTextBox
    Dim WithEvents txtKto As New TugaSifra("Anal", 10, txtImeKto1, Nothing)
    Dim WithEvents SaldoDev As New NumTextBox(HorizontalAlignment.Right)
    Dim WithEvents SaldoDen As New NumTextBox(HorizontalAlignment.Right)
    Dim WithEvents SaldoDenKurs As New NumTextBox(HorizontalAlignment.Right)
    Dim KrsRazl As New NumTextBox(HorizontalAlignment.Right)
    ''' <summary>
    ''' Default document-type codes for the buyer and supplier sides, copied into txtTipDokKup and
    ''' txtTipDokDob by DrugoLoad; the user can overwrite them there before posting.
    ''' </summary>
    Dim TipDokKup As String = "809"
    Dim TipDokDob As String = "810"
    ''' <summary>
    ''' Read once when the form is built; VnesiKursniRazliki uses it as the organisational unit
    ''' whenever txtOrgEd is left blank.
    ''' </summary>
    Dim MojDefOe As String = TekParam.ZemiStr("glk_def_oe_anf")
    Dim lblSifNal As New Label, lblImeNal As New Label, lblBrNal As New Label
    Dim WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Dim WithEvents txtBrNal As New NumTextBox("0+")
    Dim lblTipDokKup As New Label, lblTipDokDob As New Label, lblImeTDKup As New Label, lblImeTDDob As New Label
    Dim txtTipDokKup As New TugaSifra("TipDok", 3, lblImeTDKup, Nothing), txtTipDokDob As New TugaSifra("TipDok", 3, lblImeTDDob, Nothing)
    Dim lblSamoSint As New Label, chSamoSint As New OpstCheckBox
    ''' <summary>
    ''' Mode flag, "N" for per-partner balances and "D" for ledger balances. Only cmdPrik_Click sets
    ''' it to "D", and OdPocetok resets it, so posting follows the mode of the last display even if
    ''' the checkbox was changed afterwards.
    ''' </summary>
    Dim SamoGLK As String = "N"
    ''' <summary>
    ''' Shared grid: cmdPrik_Click fills it, both posting routines read it row by row through the
    ''' column keys, and in ledger mode the same keys hold different data (order code, number, unit,
    ''' date, currency, debit, credit).
    ''' </summary>
    Dim WithEvents lstStavki As NasLstEd

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Builds the header fields inside grboxOsn, the document-type and order fields below it, and
    ''' the eight-column grid whose editor controls are also added to the form, then wires the Enter
    ''' handlers that drive bGridAktiven.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim MojFont As New Font(TekProm.fontTekNum, 10)
        Dim MojFontNorm As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        DodPoleOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)
        DodPoleDesno("m-datdo", 8, lblDatDo, txtDatDo)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleDesnoOpis("m-kto", 8, lblSifKto, txtSifKto, lblImeKto, 10)
        DodPoleOpis("komint", 6, lblSifKom, txtSifKomOd, lblImeKomOd, 8)
        DodPoleDesnoOpis("do", 6, lblSifKomDo, txtSifKomDo, lblImeKomDo, 8)
        DodPole("p-kup_dob", 2, lblSifZa, txtSifZa)
        DodPoleDesno("p-samo_sint", 8, lblSamoSint, chSamoSint)
        DodPoleDesnoBezLbl(8, cmdPrik, lblSifZa, 10)
        cmdPrik.Text = resTek.GetStrRob("p-prik")
        ZavrsiGroup(624)
        DodPoleOpisMe("m-tipdokkup", 3, lblTipDokKup, txtTipDokKup, lblImeTDKup, 10)
        DodPoleMeDesno("m-tipdokdob", 3, lblTipDokDob, txtTipDokDob)
        DodPoleOpisMe("m-knizivonal", 3, lblSifNal, txtSifNal, lblImeNal, 8)
        DodPoleMeDesno("prazen", 6, lblBrNal, txtBrNal)

        ' Grid is placed 30 pixels under the order-code field, so it moves with that field; its
        ' column keys ("sifkup", "kd", "sden", "sdenkurs" and so on) are the names every other
        ' method uses with Pole and NaslovKolona.
        lstStavki = New WTrgP.NasLstEd("kr", 5, txtSifNal.Top + 30, 770, 200, Nothing, True, MojFont, MojFontNorm)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("sifkup", resTek.GetStrRob("komint"), txtSifraKom, 70, False, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("Ime"), txtImeKom, 140, True, Nothing)
            .DodajKolona("kd", "K/D", txtKupDob, 40, False, Nothing)
            .DodajKolona("kto", resTek.GetStrRob("m-kto"), txtKto, 70, False, Nothing)
            .DodajKolona("sdev", resTek.GetStrRob("m-saldodev"), SaldoDev, 90, True, Nothing)
            .DodajKolona("sden", resTek.GetStrRob("m-saldoden"), SaldoDen, 100, True, Nothing)
            .DodajKolona("sdenkurs", resTek.GetStrRob("m-saltekkurs"), SaldoDenKurs, 100, False, Nothing)
            .DodajKolona("krsrazl", resTek.GetStrRob("m-kursnarazl"), KrsRazl, 100, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        ' Editor controls must belong to the form as well as be bound to grid columns, otherwise
        ' DodajHandleri would wire Enter events on controls that never get focus.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifraKom, txtImeKom, txtKupDob, txtKto, SaldoDev, SaldoDen, SaldoDenKurs, KrsRazl})

        NovContainer(pnlDesen)
        DefContainer()

        DodajHandleri()

    End Sub
    ''' <summary>
    ''' Sizes the form to the header group, shortens the message box, sets the default document
    ''' types, and preloads the order code and current order number from the buyer document type.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = grboxOsn.Width + 170
        Dim Greska2 As Greski
        Dim Lbaz As BazaTipDok, BrNal As String, DatNal As Date
        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height = .Height - 90
        End With

        lstStavki.MozeBrisenjeRed = True

        txtTipDokKup.Text = TipDokKup
        txtTipDokDob.Text = TipDokDob
        cmdPrik.Left = lblSifKomDo.Left
        txtSifKomDo.BringToFront()
        ' Overrides the position set two lines earlier, so the display button ends up 25 pixels
        ' right of the checkbox.
        cmdPrik.Left = chSamoSint.Left + 25
        cmdPrik.BringToFront()
        lblBrNal.Text = "/"

        If txtTipDokKup.Text <> "" Then ' Da go najde brojot na nalog.
            Lbaz = New BazaTipDok()
            TekstPoraki.BackColor = System.Drawing.Color.White
            If Lbaz.Podigni(txtTipDokKup.Text, PodigniOpcii.Postoecki, Greska2) Then
                txtSifNal.Text = Lbaz.Sifra_Nal.ToString
                ' BrNal has not been assigned yet, and VB treats Nothing as equal to "", so
                ' DajPodZaNalog looks up the order number for this order code instead of using a
                ' given one.
                DajPodZaNalog(Lbaz.Sifra_Nal.ToString, BrNal, DatNal)
                txtBrNal.Text = BrNal
            End If
        End If

        Me.ActiveControl = txtSifVal

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Tells the base form that preview navigation is not allowed while the last focused field was
    ''' a grid editor, so keys meant for moving inside the grid stay in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Header fields set bGridAktiven to False on Enter and every grid editor sets it to True, so
    ''' the flag tracks which area last had focus.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        AddHandler txtSifraKom.Enter, AddressOf Pole_Enter1
        AddHandler txtImeKom.Enter, AddressOf Pole_Enter1
        AddHandler txtKupDob.Enter, AddressOf Pole_Enter1
        AddHandler txtKto.Enter, AddressOf Pole_Enter1
        AddHandler SaldoDev.Enter, AddressOf Pole_Enter1
        AddHandler SaldoDen.Enter, AddressOf Pole_Enter1
        AddHandler SaldoDenKurs.Enter, AddressOf Pole_Enter1
        AddHandler KrsRazl.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Only direct children of the block that are OpstTextBox get the handler; nested or other
    ''' control types are not reached by the loop.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As System.Windows.Forms.Control)
        Dim ctl As Control
        For Each ctl In MojBlok.Controls
            If TypeOf ctl Is OpstTextBox Then
                AddHandler ctl.Enter, AddressOf Pole_Enter
            End If
        Next
        ' These four fields are wired by name in addition to whatever the loop finds, so entering
        ' them also clears bGridAktiven.
        AddHandler txtTipDokKup.Enter, AddressOf Pole_Enter
        AddHandler txtTipDokDob.Enter, AddressOf Pole_Enter
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
    End Sub

    ''' <summary>
    ''' Posting entry point; the button stays disabled for the whole run so a second click cannot
    ''' post the same rows twice while the first run is still working.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Greska As Boolean
        Dim BrNalDob As String, BrNalKup As String, DatNalKup As Date, DatNalDob As Date

        cmdObrabotka.Enabled = False

        If txtSifVal.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesi") + " " + resTek.GetStrRob("m-val")
        Else
            ' Both sides start from the typed order number; DajPodZaNalog only looks a number up
            ' when it receives "", so a typed number is used for buyer and supplier alike.
            BrNalDob = txtBrNal.Text
            BrNalKup = txtBrNal.Text

            If SamoGLK = "N" Then
                ' Arguments bind by position: the local BrNalDob fills ProvTipDok's BrNalKup and
                ' is passed again as VnesiKursniRazliki's BrNalKup, so each resolved order number
                ' and date stays paired with the same document side in both calls.
                Greska = Not ProvTipDok(BrNalDob, BrNalKup, DatNalDob, DatNalKup)
                If Not Greska Then
                    TekstPoraki.Text = ""
                    VnesiKursniRazliki(BrNalDob, BrNalKup, DatNalDob, DatNalKup)
                    OdPocetok()
                Else
                    TekstPoraki.BackColor = System.Drawing.Color.Red
                End If
            Else
                ' Ledger mode needs only an existing order; if DajPodZaNalog cannot find it, it
                ' leaves its own "does not exist" message and nothing is posted or cleared.
                DajPodZaNalog(txtSifNal.Text, BrNalDob, DatNalDob)
                If BrNalDob <> "" Then
                    TekstPoraki.Text = ""
                    VnesiKursniRazlikiGLK(BrNalDob, DatNalDob)
                    OdPocetok()
                End If
            End If
        End If

        cmdObrabotka.Enabled = True
        Me.ActiveControl = txtSifVal

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Saves one financial document for every grid row whose rate difference is non-zero; rows that
    ''' fail to save are counted and named in the message box, and the loop carries on with the next
    ''' row.
    ''' </summary>
    Private Sub VnesiKursniRazliki(ByVal BrNalKup As String, ByVal BrNalDob As String, ByVal DatNalKup As Date, ByVal DatNalDob As Date)
        Dim i As Integer, j As Integer, Zabeleski As Integer = 0, VnesNal As Integer = 0, Rez As Decimal
        Dim Kursna As New BazaFinDok(), Greska As Greski, OEd As String = txtOrgEd.Text, Str As String

        ' A blank organisational unit falls back to the default read at construction.
        If OEd = "" Then OEd = MojDefOe

        Try
            j = lstStavki.BrojNaRedici
            For i = 1 To j
                ' Difference is recomputed from the two balance columns rather than taken from the
                ' "krsrazl" column. The total rows added by cmdPrik_Click leave both columns
                ' blank.
                Rez = TxtVoDec(lstStavki.Pole("sdenkurs", i)) - TxtVoDec(lstStavki.Pole("sden", i))
                If Rez <> 0 Then
                    Str = lstStavki.Pole("kd", i)
                    With Kursna
                        .Odnovo()
                        .Sifra_OE = OEd
                        ' "K" rows use the buyer document type and keep the sign; any other value
                        ' uses the supplier type and flips it. With sden 1000 and sdenkurs 1050, a
                        ' "K" row posts 50 and a "D" row posts -50.
                        If Str = "K" Then
                            .Sifra_Dok = txtTipDokKup.Text
                        Else
                            .Sifra_Dok = txtTipDokDob.Text
                            Rez = TxtVoDec(lstStavki.Pole("sden", i)) - TxtVoDec(lstStavki.Pole("sdenkurs", i))
                        End If
                        ' Odnovo clears the object for each row, and the unit and document type
                        ' are set before the next document number is read.
                        .Broj_dok = .SledenBroj
                        .Sifra_Nal = txtSifNal.Text
                        If Str = "K" Then
                            .Broj_Nal = TxtVoInt(BrNalKup)
                            .Datum_Nal = DatNalKup
                        Else
                            .Broj_Nal = TxtVoInt(BrNalDob)
                            .Datum_Nal = DatNalDob
                        End If
                        .KojaVal = txtSifVal.Text
                        .Kto = lstStavki.Pole("kto", i)
                        .Datum_Dok = txtDatDo.Value
                        .Sifra_Kup = lstStavki.Pole("sifkup", i)
                        .DenIznosOdDev = Rez
                        .ProveriGLK = False
                        ' Failure here does not stop the loop; Zabeleski only decides whether the
                        ' closing message reports problems.
                        If Not .Zacuvaj(Greska) Then
                            Zabeleski = Zabeleski + 1
                            TekstPoraki.BackColor = Color.LightPink
                            TekstPoraki.Text &= "NE E VNESEN DOK. ZA " + lstStavki.Pole("imekup", i) + vbCrLf
                        Else
                            VnesNal = VnesNal + 1
                        End If
                    End With
                End If
            Next
            TekstPoraki.Text &= "VNESENI SE " + VnesNal.ToString + " DOKUMENTI " + vbCrLf
            If Zabeleski > 0 Then
                TekstPoraki.Text &= "POSTAPKATA ZAVRSI SO PROBLEMI"
            Else
                TekstPoraki.Text &= resTek.GetStrRob("uspesno")
            End If
        Catch ex As Exception
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = System.Drawing.Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites ledger lines for every grid row that carries an order code. Order code, number and
    ''' date come from each row, not from the parameters. For each row it finds the highest line
    ''' number, deletes the earlier lines this routine wrote for that account, currency and unit,
    ''' and adds one new line.
    ''' </summary>
    Private Sub VnesiKursniRazlikiGLK(ByVal BrNal As String, ByVal DatNal As Date)
        Dim i As Integer, j As Integer, Zabeleski As Integer = 0, VnesNal As Integer = 0, Rez As Decimal, KrsRaz As Decimal
        Dim Kursna As New BazaFinDok()
        Dim Cmd As New SqlClient.SqlCommand, cmdMaxRbr As SqlClient.SqlCommand
        Dim SifraNal As String, BrojNal As String, Kto As String, MaxRbr As Integer = 0, SifOe As String, ValutaS As String

        ' The stored-procedure command is built once and reused per row; only its parameters are
        ' rebuilt inside the loop.
        cmdMaxRbr = New SqlClient.SqlCommand
        With cmdMaxRbr
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_MaxRbrZaNalog"
        End With

        Try
            j = lstStavki.BrojNaRedici
            For i = 1 To j
                SifraNal = lstStavki.Pole("sifkup", i)
                BrojNal = lstStavki.Pole("imekup", i)
                ' Rows with a blank order code are skipped, which covers the total row that
                ' cmdPrik_Click writes with an empty first column.
                If SifraNal.Trim <> "" Then
                    ' In ledger mode the "sdev" column holds the order date; when it does not
                    ' convert to a date and comes back as DefDatum, the "date to" field is used
                    ' instead.
                    DatNal = TxtVoDate(lstStavki.Pole("sdev", i))
                    If DatNal = DefDatum Then DatNal = txtDatDo.Value
                    With cmdMaxRbr
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SifraNal))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", BrojNal))
                        .Parameters.Add(New SqlClient.SqlParameter("@Max1", SqlDbType.Int))
                        .Parameters("@Max1").Direction = ParameterDirection.Output
                        .Parameters("@Max1").Value = 0
                        .Parameters.Add(New SqlClient.SqlParameter("@Max2", SqlDbType.Int))
                        .Parameters("@Max2").Direction = ParameterDirection.Output
                        .Parameters("@Max2").Value = 0
                        .ExecuteNonQuery()
                        ' Takes the larger of the two output values as the current last line
                        ' number. With outputs 12 and 15 the next line gets number 16.
                        MaxRbr = ObjVoInt(.Parameters("@Max1").Value)
                        If ObjVoInt(.Parameters("@Max2").Value) > MaxRbr Then MaxRbr = ObjVoInt(.Parameters("@Max2").Value)
                    End With

                    Rez = TxtVoDec(lstStavki.Pole("sdenkurs", i))
                    KrsRaz = TxtVoDec(lstStavki.Pole("krsrazl", i))
                    Kto = lstStavki.Pole("kto", i)
                    SifOe = lstStavki.Pole("kd", i)
                    ValutaS = lstStavki.Pole("sden", i)

                    ' Prvo da trgne bek go naloga
                    Try
                        With Cmd
                            .Connection = cn
                            .CommandType = CommandType.Text
                            ' Removes only lines with OdKade 'S' matching this order, account,
                            ' currency and unit, so running the routine again replaces its earlier
                            ' lines instead of doubling them. A failed delete is only reported,
                            ' and the insert below still runs.
                            .CommandText = "DELETE FROM GStav WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal AND Kto_Anal=@Kto_Anal AND KojaVal=@KojaVal AND Sifra_OE=@Sifra_OE AND OdKade='S'"
                            .Parameters.Clear()
                            .Parameters.AddWithValue("@Sifra_Nal", SifraNal)
                            .Parameters.AddWithValue("@Broj_Nal", BrojNal)
                            .Parameters.AddWithValue("@Kto_Anal", Kto)
                            .Parameters.AddWithValue("@KojaVal", ValutaS)
                            .Parameters.AddWithValue("@Sifra_OE", SifOe)
                            .ExecuteNonQuery()
                        End With
                    Catch ex As Exception
                        TekstPoraki.Text = TekstPoraki.Text & "Gr.pri brisenje na stavki od nalogot " + SifraNal + "/" + BrojNal + "-" + Kto + " " + ex.Message + vbCrLf
                    End Try

                    ' A new line is added only when the row has an account and at least one of the
                    ' debit ("sdenkurs") or credit ("krsrazl") amounts is non-zero; zero rows
                    ' still have their old lines deleted above.
                    If CBool(Kto <> "") And (CBool(Rez <> 0) Or CBool(KrsRaz <> 0)) Then
                        MaxRbr = MaxRbr + 1
                        ' Debit and credit are passed as text in their own positions, with the
                        ' row's unit and currency; any result other than Zacuvano counts as a
                        ' problem for this account.
                        If SrvGlk.AzStavka(SifraNal, BrojNal, DatNal, MaxRbr, Kto, DatNal, "0", "", SifOe, "", Rez.ToString, KrsRaz.ToString, "kursni razl.", "P", "N", 0, 0, "", "", ValutaS, "0", "", "", Nothing, "", "", "", "") = SrvGlk.RezAzStavkaGlk.Zacuvano Then
                            VnesNal = VnesNal + 1
                        Else
                            Zabeleski = Zabeleski + 1
                            TekstPoraki.BackColor = System.Drawing.Color.LightPink
                            TekstPoraki.Text &= "NE E VNESEN STAV ZA KONTO " + lstStavki.Pole("kto", i) + vbCrLf
                        End If
                    End If
                End If
            Next
            TekstPoraki.Text &= "VNESENI SE " + VnesNal.ToString + " STAVKI " + vbCrLf
            If Zabeleski > 0 Then
                TekstPoraki.Text &= "POSTAPKATA ZAVRSI SO PROBLEMI"
            Else
                TekstPoraki.Text &= resTek.GetStrRob("uspesno")
            End If
        Catch ex As Exception
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = System.Drawing.Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves an order for the given order code. On success Broj_Nal becomes the stored number
    ''' and Datum_Nal its date. On failure Broj_Nal is set to "", which every caller checks, and
    ''' Datum_Nal keeps its old value.
    ''' </summary>
    Private Sub DajPodZaNalog(ByVal Sifra_nal As String, ByRef Broj_Nal As String, ByRef Datum_Nal As Date)
        Dim Greska As Greski
        Dim LBazaNalozi As New BazaNalozi
        Dim LBazaBrNal As New BazaBrNal

        ' Only an empty number triggers the lookup of the current number for this order code; a
        ' number the caller supplies is checked as it is.
        If Broj_Nal = "" Then
            If LBazaBrNal.Podigni(Sifra_nal, "", PodigniOpcii.Postoecki, Greska) Then
                Broj_Nal = LBazaBrNal.Broj_nal
            End If
        End If

        With LBazaNalozi
            .Sifra_Nal = Sifra_nal
            .Broj_Nal = TxtVoInt(Broj_Nal)
            ' Order must already exist; the message written here is what the user sees when a
            ' caller stops on the empty number.
            If Not .Podigni(True, PodigniOpcii.Postoecki, Greska) Then
                TekstPoraki.Text = "NE POSTOI NALOGOT " + Sifra_nal + "/" + Broj_Nal
                Broj_Nal = ""
            Else
                Broj_Nal = .Broj_Nal.ToString
                Datum_Nal = .Datum_Nal
            End If
        End With

    End Sub
    ''' <summary>
    ''' Clears the partner filters, grid and editors and resets the mode to per-partner. Currency,
    ''' date, account, document types and order fields stay, so the next run can reuse them.
    ''' </summary>
    Private Sub OdPocetok()
        txtOrgEd.Text = ""
        txtSifKomOd.Text = ""
        txtSifKomDo.Text = ""
        txtSifZa.Text = ""
        SamoGLK = "N"
        lstStavki.BrisiLista()
        txtSifraKom.Text = ""
        txtImeKom.Text = ""
        txtKupDob.Text = ""
        txtKto.Text = ""
        SaldoDev.Text = ""
        SaldoDen.Text = ""
        SaldoDenKurs.Text = ""
        KrsRazl.Text = ""
    End Sub

    ''' <summary>
    ''' Reloads the grid for the current filters. The checkbox chooses the stored procedure and
    ''' column headings, and each reader row is mapped into the same eight columns. Total rows and
    ''' one empty row are added at the end.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim Rez As System.Data.SqlClient.SqlDataReader = Nothing
        Dim Razlika As Decimal, NovaLinija() As String, MwsMzs As Decimal, Str As String, MwsMzsGLK As Decimal, TotalDol As Decimal = 0, TotalPob As Decimal = 0

        ' Only the headings change here; the column keys stay the same, so the posting routines
        ' must read the keys by mode.
        If chSamoSint.Checked Then ' Samo salda od GLK.
            SamoGLK = "D"
            lstStavki.NaslovKolona("sifkup", resTek.GetStrRob("m-tipnal-skr"))
            lstStavki.NaslovKolona("imekup", resTek.GetStrRob("m-brnal-skr"))
            lstStavki.NaslovKolona("kd", resTek.GetStrRob("m-oe"))
            lstStavki.NaslovKolona("sdev", resTek.GetStrRob("datum"))
            lstStavki.NaslovKolona("sden", resTek.GetStrRob("m-val")) ' D.Val.
            lstStavki.NaslovKolona("sdenkurs", resTek.GetStrRob("m-dolzi"))
            lstStavki.NaslovKolona("krsrazl", resTek.GetStrRob("m-pobar"))
        Else
            SamoGLK = "N"
            lstStavki.NaslovKolona("sifkup", resTek.GetStrRob("komint"))
            lstStavki.NaslovKolona("imekup", resTek.GetStrRob("Ime"))
            lstStavki.NaslovKolona("kd", "K/D")
            lstStavki.NaslovKolona("sdev", resTek.GetStrRob("m-saldodev"))
            lstStavki.NaslovKolona("sden", resTek.GetStrRob("m-saldoden"))
            lstStavki.NaslovKolona("sdenkurs", resTek.GetStrRob("m-saltekkurs"))
            lstStavki.NaslovKolona("krsrazl", resTek.GetStrRob("m-kursnarazl"))
        End If
        ' Drawing is started before the list is cleared and is closed after the last row,
        ' including when it ends without focus.
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                If SamoGLK = "N" Then
                    .CommandText = "sp_KursniRazliki"
                    .Parameters.Clear()
                    ' Blank filter fields are sent as DBNull so the stored procedure receives no
                    ' value for that filter instead of an empty string.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(txtSifKomOd.Text = "", System.DBNull.Value, txtSifKomOd.Text)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(txtSifKomDo.Text = "", System.DBNull.Value, txtSifKomDo.Text)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", IIf(txtSifZa.Text = "", System.DBNull.Value, txtSifZa.Text)))
                Else
                    .CommandText = "sp_KursniRazlikiGLK"
                    .Parameters.Clear()
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@valuta", txtSifVal.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", System.DBNull.Value, txtOrgEd.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(txtSifKto.Text = "", System.DBNull.Value, txtSifKto.Text)))

                Rez = .ExecuteReader
            End With

            While Rez.Read
                If SamoGLK = "N" Then
                    ' Buyer rows (Sifra_Za "1") keep SaldoDenKurs minus SaldoDen, and every other
                    ' row is shown as supplier with the sign flipped. The supplier total is added
                    ' before the flip. With SaldoDen 1000 and SaldoDenKurs 1030, a supplier row
                    ' shows -30 while TotalPob grows by 30.
                    Razlika = ObjVoDec(Rez("SaldoDenKurs")) - ObjVoDec(Rez("SaldoDen"))
                    Str = Convert.ToString(Rez("Sifra_Za"))
                    If CBool(Str = "1") Then
                        TotalDol = TotalDol + Razlika
                        Str = "K"
                    Else
                        TotalPob = TotalPob + Razlika
                        Str = "D"
                        Razlika = ObjVoDec(Rez("SaldoDen")) - ObjVoDec(Rez("SaldoDenKurs"))
                    End If
                    NovaLinija = New String() {Convert.ToString(Rez("Sifra_Kup")), Convert.ToString(Rez("ImeKup")), Str, Convert.ToString(Rez("Kto")), ObjVoStr(Rez("SaldoDev")), ObjVoStr(Rez("SaldoDen")), ObjVoStr(Rez("SaldoDenKurs")), Razlika.ToString}
                Else
                    ' Ledger mode fills the columns with order code, number, unit, account, date,
                    ' currency, debit and credit; the debit sum is kept in TotalPob and the credit
                    ' sum in TotalDol.
                    MwsMzsGLK = ObjVoDec(Rez("Dolzi"))
                    MwsMzs = ObjVoDec(Rez("Pobaruva"))
                    TotalPob = TotalPob + MwsMzsGLK : TotalDol = TotalDol + MwsMzs
                    NovaLinija = New String() {Convert.ToString(Rez("Sifra_Nal")), Convert.ToString(Rez("Broj_Nal")), Convert.ToString(Rez("Sifra_OE")), Convert.ToString(Rez("Kto_Anal")), Convert.ToString(Rez("Datum_Nal")), Convert.ToString(Rez("KojaVal")), MwsMzsGLK.ToString, MwsMzs.ToString}
                End If
                lstStavki.DodajRedica(NovaLinija)
            End While
            Rez.Close()
            If SamoGLK = "N" Then
                ' Total rows carry text only in the name column and the sum in the last column,
                ' with a blank first column, so VnesiKursniRazlikiGLK skips them.
                NovaLinija = New String() {"", "Total dol.", "", "", "", "", "", TotalDol.ToString} : lstStavki.DodajRedica(NovaLinija)
                NovaLinija = New String() {"", "Total pob.", "", "", "", "", "", TotalPob.ToString} : lstStavki.DodajRedica(NovaLinija)
            Else
                NovaLinija = New String() {"", "Total ", "", "", "", "", TotalPob.ToString, TotalDol.ToString} : lstStavki.DodajRedica(NovaLinija)
            End If
            ' Trailing empty row for entry after the loaded data.
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
        Catch ex As Exception
            ' The reader is closed here only if it was opened and is still open, so the connection
            ' can be used again after an error.
            If Rez IsNot Nothing AndAlso Not Rez.IsClosed Then Rez.Close()
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the document type for each side the "K/D" filter selects and resolves the order for
    ''' that side. It returns False with a message at the first failed check, and True if every
    ''' selected side passes.
    ''' </summary>
    Private Function ProvTipDok(ByRef BrNalKup As String, ByRef BrNalDob As String, ByRef DatNalKup As Date, ByRef DatNalDob As Date) As Boolean
        Dim lBazaTipDok As New BazaTipDok, Greska As Greski
        TekstPoraki.BackColor = System.Drawing.Color.White
        ' "K" or blank checks the buyer side, and "D" or blank the supplier side, so a blank
        ' filter checks both. Any other value checks neither and the function returns True.
        If txtSifZa.Text = "K" OrElse txtSifZa.Text.Trim = "" Then
            If lBazaTipDok.Podigni(txtTipDokKup.Text, PodigniOpcii.Postoecki, Greska) Then
                ' A document type qualifies only if it is not a material type ("N"), is
                ' foreign-currency ("D"), and belongs to the right side: "1" for buyers, "2" for
                ' suppliers.
                If lBazaTipDok.DaliMater <> "N" Then
                    TekstPoraki.Text = txtTipDokKup.Text + " - " + resTek.GetStrRob("m-DMat") : Return False
                End If
                If lBazaTipDok.Dev <> "D" Then
                    TekstPoraki.Text = txtTipDokKup.Text + " - " + "NE E DEVIZEN" : Return False
                End If
                If lBazaTipDok.Sifra_Za <> "1" Then
                    TekstPoraki.Text = txtTipDokKup.Text + " - " + "NE E ZA KUPUVAC" : Return False
                End If
                DajPodZaNalog(txtSifNal.Text, BrNalKup, DatNalKup)
                If BrNalKup = "" Then Return False
            Else
                TekstPoraki.Text = resTek.GetStrRob("nepostoi") + " " + txtTipDokKup.Text : Return False
            End If
        End If
        ' The same BazaTipDok object is loaded again for the supplier type, replacing the buyer
        ' type's values.
        If txtSifZa.Text = "D" OrElse txtSifZa.Text.Trim = "" Then
            If lBazaTipDok.Podigni(txtTipDokDob.Text, PodigniOpcii.Postoecki, Greska) Then
                If lBazaTipDok.DaliMater <> "N" Then
                    TekstPoraki.Text = txtTipDokDob.Text + " - " + resTek.GetStrRob("m-DMat") : Return False
                End If
                If lBazaTipDok.Dev <> "D" Then
                    TekstPoraki.Text = txtTipDokDob.Text + " - " + "NE E DEVIZEN" : Return False
                End If
                If lBazaTipDok.Sifra_Za <> "2" Then
                    TekstPoraki.Text = txtTipDokDob.Text + " - " + "NE E ZA DOBAVUVAC" : Return False
                End If
                DajPodZaNalog(txtSifNal.Text, BrNalDob, DatNalDob)
                If BrNalDob = "" Then Return False
            Else
                TekstPoraki.Text = resTek.GetStrRob("nepostoi") + " " + txtTipDokDob.Text : Return False
            End If
        End If
        ' Reached only when every selected side passed, with its order number and date filled in
        ' through the ByRef arguments.
        Return True
    End Function

End Class
