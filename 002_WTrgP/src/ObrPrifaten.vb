''' <summary>
''' Lets the user mark recent documents of one organizational unit as accepted or not accepted, and
''' saves those marks to the database. Shortly after the screen is built, a one-shot timer fills the
''' grid through sp_Daj_Prifateni_Status; the Predlozi button reloads it. Each grid row shows
''' document data and also carries hidden key columns, and its first column holds "+" when the
''' document is accepted. IzvrsiObrabotka turns every row into a Fakturi record with status D or N,
''' DokZaSpremanje writes the records one by one through sp_Stavi_Prifateni_Status, and the grid is
''' then reloaded. The bGridAktiven flag, set by which field gets focus, decides whether F4 opens
''' the selected document and whether preview navigation is allowed.
''' </summary>
Public Class ObrPrifaten
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' True while focus is in one of the grid's edit boxes and False while it is in a header field;
    ''' it is set only by Pole_Enter1 and Pole_Enter.
    ''' </summary>
    Private bGridAktiven As Boolean
    ''' <summary>
    ''' Working buffer for IzvrsiObrabotka, with one record per grid row; it is rebuilt on every
    ''' run.
    ''' </summary>
    Private DokZaPopravka() As Fakturi

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returning False tells the base form that this screen offers no additional options.
    ''' </summary>
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    '================================================================================
    '                   NACRTAJ EKRAN
    '================================================================================
    Protected Overrides Sub NacrtajEkran()


        ' The grid uses this font for both the header and the cells.
        Dim FontLista As New System.Drawing.Font(TekProm.fontTekNum, 10)


        GreskaProv.ContainerControl = Me


        ' TocnaVisina supplies the form height of 630 used here.
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)


        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grBoxOsn)
        ' OE code field with its description label; DrugoLoad may prefill and lock it.
        DodPoleOpis("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOe, 30)

        DodPole("prazen", 10, lblPredlozi, cmdPredlozi)
        cmdPredlozi.Text = resTek.GetStrRob("cmd-predlozi")
        cmdPredlozi.TabStop = False

        ' Clickable hint label for F4; clicking it calls PrikFra directly.
        DodPoleDesnoBezLbl(14, lblPrikDok, lblPredlozi, 35)
        lblPrikDok.Text = resTek.GetStrRob("F4-prikdok")

        ZavrsiGroup(624)

        ' The grid. Columns given width 0 stay hidden, but they keep the OE, document type, number
        ' and extra flag that IzvrsiObrabotka and PrikFra read back by column name.
        lstFra = New NasLstEd("fra", 5, 60, 360, 280, Nothing, True, FontLista, FontLista)

        With lstFra
            .PocniCrtanje()

            ' Only this column is meant for input: txtOk takes one character, and txtOk_KeyPress
            ' turns it into "+" or a blank.
            .DodajKolona("oklst", "+", txtOk, 20, False, Nothing)
            .DodajKolona("celbrlst", resTek.GetStrRob("broj"), txtCelBr, 100, True, Nothing)
            .DodajKolona("datdoklst", resTek.GetStrRob("m-datdok"), txtDatDok, 80, True, Nothing)
            .DodajKolona("kuplst", resTek.GetStrRob("m-komint"), txtKomint, 60, True, Nothing)
            .DodajKolona("imekuplst", resTek.GetStrRob("Ime"), txtImeKup, 200, True, Nothing)
            .DodajKolona("mestolst", resTek.GetStrRob("m-mesto"), txtMesto, 80, True, Nothing)
            .DodajKolona("iznoslst", resTek.GetStrRob("m-iznos"), txtIznos, 90, True, Nothing)
            .DodajKolona("oelst", resTek.GetStrRob("m-oe"), txtSifOe, 0, True, Nothing)
            .DodajKolona("doklst", resTek.GetStrRob("m-TipDok"), txtSifDok, 0, True, Nothing)
            .DodajKolona("brdoklst", resTek.GetStrRob("m-brdok"), txtBrDok, 0, True, Nothing)
            ' Hidden flag that PrikFra checks ("P") when it picks the print form for document
            ' types whose Sifra_Za is "3".
            .DodajKolona("imadodatna", "", txtImaDodatna, 0, True, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRed accepts every row change.
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)
            .Pocni()
        End With

        ' The shared edit boxes must be form controls so that the grid can place them over the
        ' cell being edited.
        Me.Controls.AddRange(New Windows.Forms.Control() {Me.lstFra, txtOk, txtSifOe, txtSifDok, txtBrDok, txtDatDok, txtKomint, txtIznos})




        txtOk.MaxLength = 1


        ' Must run after the edit boxes exist, because it hooks their Enter events to track
        ' bGridAktiven.
        DodajHandleri()

        NovContainer(pnlDesen)


        DefContainer()

        '-------------------------------------------------------

        bTimer = New System.Windows.Forms.Timer

        ' Gives the form time to finish loading before the first load. bTimer_Tick turns the timer
        ' off at once, so the automatic load happens only once.
        bTimer.Interval = 200
        bTimer.Enabled = True


    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Makes room for the wide grid, on top of the 880 width set in NacrtajEkran.
        Me.Width = Me.Width + 330

        txtDatDo.Value = Date.Today

        chRaspredeleni.Text = " " & resTek.GetStrRob("raspredelen")
        chRaspredeleni.Checked = True

        chNeraspredeleni.Text = " " & resTek.GetStrRob("neraspredelen")
        chNeraspredeleni.Checked = True

        With grBoxOsn
            .Width = .Width + 140
        End With

        ' A user tied to one organizational unit always works on that unit, so the code is filled
        ' in and the field cannot be edited.
        If Zemi.MojaOrgEd.Trim <> "" Then
            txtSifra_Oe.Text = Zemi.MojaOrgEd.Trim

            txtSifra_Oe.Enabled = False

        End If

        lstFra.Top = lstFra.Top + 65
        lstFra.Left = lstFra.Left + 10

        With TekstPoraki
            .Top = .Top + 240
            .Height = .Height - 40
        End With
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)


        ' Focus ends on the OE field, because the last ActiveControl assignment is the one that
        ' takes effect.
        Me.ActiveControl = txtOk

        Me.ActiveControl = txtSifra_Oe

    End Sub

    ''' <summary>
    ''' Reloads the grid from the database. It runs on the first timer tick, on the Predlozi button
    ''' and after each save.
    ''' </summary>
    Private Sub PopolniGrid()
        Dim Tabela As System.Data.SqlClient.SqlDataReader
        Dim Komanda As New System.Data.SqlClient.SqlCommand
        Dim Toc200 As Decimal
        Dim Niza() As String
        Dim Sifra_Oe As String, Broj_Dok As String, Sifra_Dok As String
        Dim Oe_Dok_Broj As String, ImeKup As String
        Dim Datum_Do As Date
        Dim Datum_Od As Date
        Dim StatusPrifaten As String

        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Daj_Prifateni_Status"

            .Parameters.Clear()

            ' The window always covers today and the three days before it, whatever the date
            ' fields show.
            Datum_Od = Date.Today.AddDays(-3)
            Datum_Do = Date.Today

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtSifra_Oe.Text.Trim))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum_Do))

            ' The command has no explicit timeout, unlike the save in DokZaSpremanje.
            Tabela = .ExecuteReader
        End With

        lstFra.PocniCrtanje()
        lstFra.BrisiLista()
        With Tabela

            While Tabela.Read
                Sifra_Oe = Convert.ToString(Tabela("Sifra_Oe"))
                Sifra_Dok = Convert.ToString(Tabela("Sifra_Dok"))
                Broj_Dok = Convert.ToString(Tabela("Broj_Dok"))
                ' The visible "broj" column joins OE, type and number, while the three parts are
                ' also stored separately in hidden columns for later use.
                Oe_Dok_Broj = UnvFormat.OeDokBroj(Sifra_Oe, Sifra_Dok, Broj_Dok)
                ImeKup = Konv.ObjVoStr(Tabela("ImeKup")).Trim
                Toc200 = Konv.ObjVoDec(Tabela("Toc200"))
                StatusPrifaten = ""

                ' Only a stored "D" shows as accepted; any other value, including null, leaves the
                ' flag blank.
                If Konv.ObjVoStr(Tabela("Prifaten")) = "D" Then
                    StatusPrifaten = "+"
                End If

                ' The order of the values must match the column order in NacrtajEkran, because
                ' each value lands in the column with the same position.
                Niza = New String() {StatusPrifaten, _
                                    Oe_Dok_Broj, _
                                    Format(Convert.ToDateTime(Tabela("Datum_Dok")), "dd/MM/yyyy"), _
                                    Convert.ToString(Tabela("Sifra_Kup")), _
                                    ImeKup, _
                                    Konv.ObjVoStr(Tabela("ImeGrad")).Trim, _
                                    Format(Toc200, "###,###,###.00"), _
                                    Sifra_Oe, _
                                    Sifra_Dok, _
                                    Broj_Dok, _
                                    Konv.ObjVoStr(Tabela("ImaDodatna"))}
                lstFra.DodajRedica(Niza)
            End While
            .Close()
        End With

        ' Finishes the list the same way as NacrtajEkran and IzbrisiGrid, with a DodajRedica call
        ' that has no arguments, before the redraw that leaves focus alone.
        lstFra.DodajRedica()


        lstFra.ZavrsiCrtanjeBezFokus()
        lstFra.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven and grid edit boxes set it. F4 handling and
    ''' MozePreviewNavig depend on this split.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifra_Oe.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Dok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter
        AddHandler chRaspredeleni.Enter, AddressOf Pole_Enter
        AddHandler chNeraspredeleni.Enter, AddressOf Pole_Enter
        AddHandler txtOk.Enter, AddressOf Pole_Enter1
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter1
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter1
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter1
        AddHandler txtKomint.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while the user is editing in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function



    Protected Overrides Function TocnaVisina() As Int32
        Return 630
    End Function

    Private Sub cmdPredlozi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click
        PopolniGrid()
        Me.ActiveControl = txtOk
    End Sub
    ''' <summary>
    ''' One-shot event: the timer is switched off before the load, so a slow query cannot trigger a
    ''' second one.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        PopolniGrid()
        Me.ActiveControl = txtOk
    End Sub

    ''' <summary>
    ''' Saves the mark of every row, not only the rows marked "+". A "+" becomes D and anything else
    ''' becomes N.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim i As Int32
        Dim UciniSe As String
        Dim Maks As Int32
        Dim FakDok As Integer

        Maks = lstFra.BrojNaRedici
        ' Sized to Maks+1 slots, then trimmed to the filled count. For example, with Maks = 3 the
        ' loop fills slots 0 to 2, FakDok ends at 2, and ReDim Preserve keeps 3 records.
        ReDim DokZaPopravka(Maks)
        FakDok = -1
        For i = 1 To Maks
            If lstFra.Pole("oklst", i) = "+" Then
                UciniSe = "D"
            Else
                UciniSe = "N"
            End If

            FakDok = FakDok + 1
            DokZaPopravka(FakDok).Sifra_Oe = lstFra.Pole("oelst", i)
            DokZaPopravka(FakDok).Sifra_Dok = lstFra.Pole("doklst", i)
            DokZaPopravka(FakDok).Broj_Dok = lstFra.Pole("brdoklst", i)
            DokZaPopravka(FakDok).ImaDodatna = lstFra.Pole("imadodatna", i)
            DokZaPopravka(FakDok).SetStatus = UciniSe

        Next
        ' With no rows, FakDok stays -1, so the array becomes empty and the "no documents" branch
        ' below runs.
        ReDim Preserve DokZaPopravka(FakDok)
        If FakDok >= 0 Then

            Dim Posledno As String = ""

            ' Posledno starts empty and comes back holding either the saved message or the error
            ' text.
            If DokZaSpremanje(DokZaPopravka, Posledno) Then
                TekstPoraki.Text = Posledno & vbCrLf & resTek.GetStrRob("uspesno")
            Else
                TekstPoraki.Text = Posledno & vbCrLf & resTek.GetStrRob("neuspesno")

            End If
        Else

            TekstPoraki.Text = "NEMA DOKUMENTI ZA PRIFAKANJE"

        End If

        ' Reloads in every case, so the grid shows what the database now holds.
        PopolniGrid()

        Me.ActiveControl = txtOk
    End Sub

    ''' <summary>
    ''' Runs one stored procedure call per record. The first exception stops the loop, adds its
    ''' message to Poraki and returns False; calls made before it have already been executed. When
    ''' every call succeeds, it adds the "vneseno" text and returns True.
    ''' </summary>
    Private Shared Function DokZaSpremanje(ByVal DokZaPopravka() As Fakturi, ByRef Poraki As String) As Boolean

        Dim ktr As Int32

        Dim MaxDok As Int32 = UBound(DokZaPopravka)

        Dim Komand As New System.Data.SqlClient.SqlCommand

        Try
            ' MaxDok comes from UBound, so an empty array gives -1 and the loop body never runs.
            For ktr = 0 To MaxDok
                With Komand
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd

                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Stavi_Prifateni_Status"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DokZaPopravka(ktr).Sifra_Oe))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DokZaPopravka(ktr).Sifra_Dok))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", DokZaPopravka(ktr).Broj_Dok))
                    .Parameters.Add(New SqlClient.SqlParameter("@Prifaten", DokZaPopravka(ktr).SetStatus))
                    .ExecuteNonQuery()
                End With

            Next

        Catch ex As Exception
            Poraki = Poraki & " " & ex.Message
            Return (False)
        End Try


        If Poraki <> "" Then Poraki = Poraki & vbCrLf

        Poraki = Poraki & resTek.GetStrRob("vneseno")

        Return (True)


    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' "+" or "." marks the row as accepted and "-" clears the mark; each of them then moves to the
    ''' next row. Other keys reach the one-character box unchanged.
    ''' </summary>
    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOk.KeyPress

        Select Case e.KeyChar


            Case "+", "."
                txtOk.Text = "+"
                e.Handled = True
                lstFra.OdiVoNarednaRedica()
            Case "-"
                txtOk.Text = " "
                e.Handled = True
                lstFra.OdiVoNarednaRedica()


        End Select
    End Sub

    ''' <summary>
    ''' Clears the message left by the last save once the OE code is confirmed.
    ''' </summary>
    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        TekstPoraki.Text = ""
    End Sub


    ''' <summary>
    ''' Empties the grid and redraws it the way PopolniGrid finishes, without taking focus.
    ''' </summary>
    Private Sub IzbrisiGrid()
        With lstFra
            .PocniCrtanje()
            .BrisiLista()

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()

        End With
    End Sub

    Private Sub Forma_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' F4 without Alt is always consumed, but it opens the document only while focus is in the
        ' grid.
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven = True Then
                PrikFra()
            End If
            e.Handled = True
        End If

    End Sub

    Private Sub lblPrikDok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPrikDok.Click
        PrikFra()
    End Sub

    ''' <summary>
    ''' Needs a current row above 0 whose hidden OE code is not empty; otherwise it shows a message
    ''' and stops.
    ''' </summary>
    Private Sub PrikFra()

        If lstFra.TekovnaRedica <= 0 Then
            MsgBox("Nema selektiran dokument")
            Return
        End If

        Dim Greska As Greski
        Dim ImaDodatna As String
        Dim SifOe As String = lstFra.Pole("oelst").Trim
        Dim SifDok As String = lstFra.Pole("doklst").Trim
        Dim BrDok As String = lstFra.Pole("brdoklst").Trim
        ImaDodatna = lstFra.Pole("imadodatna").Trim

        If SifOe = "" Then
            MsgBox("Nema selektiran dokument")
            Return
        End If

        Dim TipDok As New BazaTipDok
        Dim Toznaka As TipObrazec = TipObrazec.Faktura
        ' The print form is Faktura by default. It becomes PLT when the type's Sifra_Za is "2", or
        ' when it is "3" and the row's extra flag is "P". If the type cannot be loaded, Faktura is
        ' kept.
        If TipDok.Podigni(SifDok, PodigniOpcii.Postoecki, Greska) Then
            If TipDok.Sifra_Za = "2" Then
                Toznaka = TipObrazec.PLT
            ElseIf TipDok.Sifra_Za = "3" AndAlso ImaDodatna = "P" Then
                Toznaka = TipObrazec.PLT
            End If
        End If

        Try
            IzvMater.FakturaKalkulacija("E", SifOe, SifDok, BrDok, "", _
                                Toznaka, False, DaNe.Ne, 1, KojaCena.Osnovna, _
                                KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)

        Catch ex As ArithmeticException

            ' An ArithmeticException triggers exactly one retry with the same arguments; a failure
            ' on the retry is only shown to the user.
            Try
                IzvMater.FakturaKalkulacija("E", SifOe, SifDok, BrDok, "", _
                                    Toznaka, False, DaNe.Ne, 1, KojaCena.Osnovna, _
                                    KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            Catch ex2 As Exception
                MsgBox(ex2.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
            End Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
        End Try


    End Sub

    ''' <summary>
    ''' One grid row as the save needs it. ImaDodatna is copied in, but DokZaSpremanje sends only
    ''' the three keys and SetStatus.
    ''' </summary>
    Private Structure Fakturi
        Dim Sifra_Oe As String, Sifra_Dok As String, Broj_Dok As String, ImaDodatna As String
        Dim SetStatus As String
    End Structure

End Class
