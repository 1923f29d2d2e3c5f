' Runs a payment-method dialog for one bill. It shows the bill amount, fills a grid with one row
' per payment method passed in, and recomputes the paid total and change as amounts are entered.
' Once the paid total covers the bill, a confirm panel appears. Confirming turns the grid into an
' array of method/amount entries, adds a negative change entry, and closes the dialog unless a
' method coded "7" is mixed with others. The caller reads the result through SiteNacIznos, which
' is emptied on exit without confirming.
Imports NasOpsGrid
Imports gGeneralno
Imports Fbp
Imports System.Data.SqlClient

Public Class NorrelorNacKasaGrid

    ''' <summary>
    ''' Set to True when the method-code, amount or interest-percent cell editor gets focus, and
    ''' then never reset in this class. MozePreviewNavig returns its negation.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private bSelektiranaSifra As String = ""
    Private bSifKup As String = ""

    ''' <summary>
    ''' Bill total given to the constructor. Change, the full-amount shortcuts and both overpay
    ''' limit checks all measure against it.
    ''' </summary>
    Private bIznosSmetka As Decimal
    ''' <summary>
    ''' Paid total minus bill amount, as recomputed by PresmKusur. A value of zero or more means the
    ''' bill is covered.
    ''' </summary>
    Private bKusur As Decimal
    Private bBeseIznos As Decimal
    ''' <summary>
    ''' Payment methods supplied by the caller. The grid rows are filled in this order, and entry 0
    ''' is the default method used for the change entry.
    ''' </summary>
    Private bSiteNaciniPlak() As BazaNacPlak
    ''' <summary>
    ''' Result of a confirmation: one entry per nonzero grid row, then an optional change entry. It
    ''' is emptied by NapolniNacIznos before refilling and by DodatnoBezPotvrda.
    ''' </summary>
    Private bacNacIznos() As MaskProd.NacIznos

    ''' <summary>
    ''' True when at least one supplied method has a nonzero interest percent. It decides whether
    ''' the interest columns get a width and how much the form grows.
    ''' </summary>
    Private bImaNacSoKamata As Boolean = False
    ''' <summary>
    ''' Declared WithEvents, so each new instance assigned in ProbajPotvrda is wired to bTimer_Tick
    ''' automatically.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Counts entries into the code and amount editors. The first two entries are ignored by
    ''' SrediVlezVoPoleSifNac, which skips the focus events caused while the grid is being built.
    ''' </summary>
    Private PrvVlez As Integer = 0
    ''' <summary>
    ''' Method codes taken from the comma-separated NacPlakKusurIst setting. When the first method
    ''' paid is in this list, Dodaj1NacinVrak records the change under that method.
    ''' </summary>
    Private bacNacPlakKusurIst() As String


    Public Sub New(ByVal AktMoznost As String, ByVal wIznosSmetka As Decimal, ByVal wSiteNaciniPlak() As BazaNacPlak, _
                                ByVal wSifKup As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        bIznosSmetka = wIznosSmetka
        bSiteNaciniPlak = wSiteNaciniPlak
        bSifKup = wSifKup

        ' For a setting of "1,3" the array becomes {"1","3"}. An empty setting leaves the array
        ' Nothing, which turns off the override in Dodaj1NacinVrak.
        If TekParam.NacPlakKusurIst <> "" Then
            bacNacPlakKusurIst = TekParam.NacPlakKusurIst.Split(",")
            If Not bacNacPlakKusurIst Is Nothing AndAlso bacNacPlakKusurIst.Length <= 0 Then
                bacNacPlakKusurIst = Nothing
            End If

        Else
            bacNacPlakKusurIst = Nothing
        End If


        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Crtanje na ekran "

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    ''' <summary>
    ''' Builds the whole layout: the bill amount label, the payment grid with its cell editors, and
    ''' the hidden confirm panel. The grid rows stay empty here and are filled later by
    ''' PopolniSoSiteNacPlak in DrugoLoad.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim X As Integer = 0
        Dim xod As Integer
        Dim viss As Integer
        Dim FontOpt, FontAmt, FontNum As Font
        Dim i As Integer

        xod = 0
        viss = 12

        'Viewa nekoi promenlivi
        FontNum = New Font(TekProm.fontTek, CType(viss, Single))
        FontOpt = New Font(TekProm.fontTek, CType(viss, Single))
        FontAmt = New Font(TekProm.fontTekNum, CType(viss, Single))

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 350, TekProm.fontTekNum, 9, 880)


        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)


        Me.Text = ""

        ' Indexes bSiteNaciniPlak without a Nothing check, so this step expects a non-empty method
        ' array.
        For i = 0 To UBound(bSiteNaciniPlak)
            If bSiteNaciniPlak(i).Proc_Kamata <> 0 Then
                bImaNacSoKamata = True
                Exit For
            End If
        Next

        ' xod and X stay 0 unless interest exists, so the interest-percent and
        ' amount-with-interest columns are drawn with zero width.
        If bImaNacSoKamata Then
            xod = 70
            X = 110
        End If



        NovContainer(pnlLev)

        NovBezGroup()

        txtSifNac.Font = FontAmt
        txtImeNac.Font = FontOpt
        txtIznos.Font = FontAmt
        txtProcKamata.Font = FontAmt
        txtIznSoKamata.Font = FontAmt

        NacrtajIznosSmetka(bIznosSmetka)

        ' Only the amount column is created editable. Code, name and interest are marked True in
        ' DodajKolona, alongside their Nothing exit handlers.
        lstStavki = New NasLstEd(resTek.GetString("m-naplata"), 5, 80, 500, 360, _
                   Nothing, True, FontAmt, FontAmt)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sifnac", resTek.GetString("m-sifra"), txtSifNac, 60, True, Nothing, _
                  AddressOf txtSifNac_Vlez)
            .DodajKolona("imenac", resTek.GetString("m-fiscnac"), txtImeNac, 280, True, Nothing)
            .DodajKolona("iznos", resTek.GetString("m-iznos"), txtIznos, 90, False, AddressOf txtIznos_Izlez, AddressOf txtIznos_Vlez)
            .DodajKolona("prockam", resTek.GetString("m-prockamata"), txtProcKamata, xod, True, Nothing)
            .DodajKolona("iznsokam", resTek.GetString("m-iznsokam"), txtIznSoKamata, X, True, Nothing)
            ' Zero-width column holding each method's Fisc_Nacin flag. IzvrsiPrikaz reads this
            ' flag to decide whether a customer must be chosen.
            .DodajKolona("fiscnac", "", txtFiscNacin, 0, True, Nothing)


            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleriGlavni()
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstStavki, txtSifNac, txtImeNac, txtIznos, txtProcKamata, txtIznSoKamata, txtFiscNacin})

        NacrtajPanelOdluka()

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()
        ' Focus starts on the amount editor, so the user can type an amount into the first row
        ' right away.
        Me.ActiveControl = txtIznos
    End Sub

    Private Sub NacrtajIznosSmetka(ByVal wIznos As Decimal)
        With lblIznosSmetka
            .Location = New Point(10, 20)
            .AutoSize = True
            .Font = New Font(TekProm.fontTek, 20)
            Me.Controls.Add(lblIznosSmetka)
            .Text = "Smetkata iznesuva:"

        End With

        With lbltxtIznosSmetka
            .Location = New Point(300, 10)
            .AutoSize = True
            .Font = New Font(TekProm.fontTekNum, 30)
            Me.Controls.Add(lbltxtIznosSmetka)
            .Text = wIznos.ToString
        End With
    End Sub


    'Kako Pole_Enter, samo ja setira promenlivata kako bitno ili ne prasanje za preview
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifNac.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtProcKamata.Enter, AddressOf Me.Pole_Enter1

    End Sub


    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' Attached only to the three cell editors in DodajHandleriGlavni. The handler Pole_Enter,
    ''' which clears the flag, is not attached in this class.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    'Funkcija pri premin vo nov red
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' lbltxtNacVrak shows the change and carries the method used for the change entry. pnlOdluka
    ''' is docked at the bottom and hidden until ProbajPotvrda shows it.
    ''' </summary>
    Private Sub NacrtajPanelOdluka()
        With lblNacVrak
            .Location = New Point(30, 450)
            .Size = New Size(250, 40)
            .Text = resTek.GetString("m-zavrak")
            .Font = New Font(TekProm.fontTek, CType(16, Single), FontStyle.Regular)
        End With
        Me.Controls.Add(lblNacVrak)

        With lbltxtNacVrak
            .Location = New Point(300, 450)
            .Size = New Size(140, 40)
            .Text = "0"
            .Font = New Font(TekProm.fontTekNum, CType(16, Single), FontStyle.Regular)
            ' The change is recorded under the first supplied method unless Dodaj1NacinVrak finds
            ' an override.
            .NacPlakBaza = bSiteNaciniPlak(0)
        End With
        Me.Controls.Add(lbltxtNacVrak)

        If bImaNacSoKamata Then
            With lblIznSoQualerex
                .Location = New Point(580, 450)
                .Size = New Size(140, 40)
                .Text = ""
                .Font = New Font(TekProm.fontTekNum, CType(16, Single), FontStyle.Regular)
            End With
            Me.Controls.Add(lblIznSoQualerex)
        End If

        With lblOdluka
            .Location = New Point(100, 10)
            .AutoSize = True
            .Text = resTek.GetString("potvrda-smetka")
            .Font = New Font(TekProm.fontTekNum, CType(14, Single), FontStyle.Regular)
        End With
        pnlOdluka.Controls.Add(lblOdluka)


        With btnPnlPotvrdi
            .Location = New Point(100, 50)
            .Size = New Size(150, 50)
            .Text = "F3 " & resTek.GetString("potvrda")
            .Font = New Font(TekProm.fontTekNum, CType(14, Single), FontStyle.Regular)
        End With
        pnlOdluka.Controls.Add(btnPnlPotvrdi)

        With btnPnlIzmena
            .Location = New Point(350, 50)
            .Size = New Size(150, 50)
            .Text = resTek.GetString("priv-izmena")
            .Font = New Font(TekProm.fontTekNum, CType(14, Single), FontStyle.Regular)
        End With
        pnlOdluka.Controls.Add(btnPnlIzmena)

        ' Setting Dock to Bottom afterwards overrides this location and size for layout purposes.
        pnlOdluka.Location = New Point(lblNacVrak.Location.X, lblNacVrak.Location.Y + 10)
        pnlOdluka.Size = New Size(80, 110)
        pnlOdluka.Dock = DockStyle.Bottom
        Me.Controls.Add(pnlOdluka)
        pnlOdluka.BackColor = Color.Pink
        pnlOdluka.Visible = False

    End Sub

    ''' <summary>
    ''' Computes the change before the rows exist, so the change label starts at minus the bill
    ''' amount. It then loads one grid row per method and widens the form, by 300 when there are
    ''' interest columns and 150 otherwise.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        PresmKusur()


        PopolniSoSiteNacPlak()

        If bImaNacSoKamata Then
            Me.Width = Me.Width + 300
        Else
            Me.Width = Me.Width + 150
        End If

        DefPlakanje()

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch. Each row holds code, name, empty amount, interest percent
    ''' (blank when 0), empty amount-with-interest, and the fiscal flag. An empty row is added at
    ''' the end.
    ''' </summary>
    Private Sub PopolniSoSiteNacPlak()
        Dim i As Integer
        Dim wsQualerex As String
        Dim wProcKamata As Decimal
        Dim wRed() As String
        Dim E As Exception

        Try

            If bSiteNaciniPlak Is Nothing Then
                Exit Sub
            End If

            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            For i = 0 To UBound(bSiteNaciniPlak)
                wsQualerex = ""
                If bSiteNaciniPlak(i).Proc_Kamata <> 0 Then
                    wProcKamata = bSiteNaciniPlak(i).Proc_Kamata
                    wsQualerex = wProcKamata.ToString
                End If

                wRed = New String() {bSiteNaciniPlak(i).Sifra_Nac, bSiteNaciniPlak(i).ImeNac, "", _
                                        wsQualerex, "", bSiteNaciniPlak(i).Fisc_Nacin}
                lstStavki.DodajRedica(wRed)
            Next
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanje()
            lstStavki.Pocni()


        Catch E
            MessageBox.Show(E.Message)

        End Try

    End Sub

#End Region

    Protected Overrides Function TocnaVisina() As Integer

        Return 650

    End Function

#Region " Rabota so grid "

    ''' <summary>
    ''' Double-clicking a row throws away all entered amounts before IzvrsiPrikaz. This makes
    ''' SiteNacSeNula true there, so the clicked method receives the whole bill.
    ''' </summary>
    Private Sub lstStavki_JaviDblClick(ByVal KojaRedica As Integer) Handles lstStavki.JaviDblClick

        StaviSiteNacNaNula()

        lstStavki.OsveziOdLista()

        IzvrsiPrikaz()

    End Sub

    ''' <summary>
    ''' Acts on the current row. Rows whose fiscal flag is "F", and code "7" for one KojaFirma
    ''' value, first need a customer code from NorrelorKojKomint. Other rows get the full bill when
    ''' nothing is entered yet. Otherwise they only check whether the entered amounts cover the
    ''' bill.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim KA As Integer = lstStavki.TekRed
        Dim wSifNac As String = lstStavki.Pole("sifnac").Trim
        Dim wFiscNac As String

        wFiscNac = lstStavki.Pole("fiscnac")
        If wFiscNac = "F" OrElse (TekParam.KojaFirma = "SOLROZO" AndAlso wSifNac = "7") Then
            Dim FNorrelorKojKomint As New NorrelorKojKomint("a-qwe", bSifKup)

            FNorrelorKojKomint.ShowDialog()

            ' The dialog's text box is read before Dispose. An empty entry keeps any customer code
            ' already held in bSifKup.
            Dim StrKlip As String = FNorrelorKojKomint.txtKomint.Text.Trim
            FNorrelorKojKomint.Dispose()
            If StrKlip <> "" Then
                bSifKup = StrKlip
            End If


            ' Without a customer code the full-amount shortcut is not applied and focus returns to
            ' the amount editor.
            If bSifKup <> "" Then
                StaviPreciznoNac(bIznosSmetka, wSifNac)
                PresmKusur()
                ProbajPotvrda()
            Else
                PocFocus()
            End If

            Exit Sub

        Else

            If SiteNacSeNula() AndAlso wSifNac <> "" Then
                StaviPreciznoNac(bIznosSmetka, wSifNac)
                PresmKusur()
                ProbajPotvrda()
                Exit Sub
            Else

                ' Some amounts are already entered, so the method confirms only if they reach the
                ' bill. For a bill of 100 with 60 entered, bKusur is -40 and a message is shown
                ' instead.
                PresmKusur()
                If bKusur >= 0 Then
                    ProbajPotvrda()
                Else
                    Msg.Kazi("nedovolen-iznos-plak")
                    PocFocus()
                End If
            End If
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Stores the decimal value of whichever text box raised the event in bBeseIznos.
    ''' </summary>
    Private Sub txtNac_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PomTxt As TextBox

        PomTxt = sender
        bBeseIznos = TxtVoDec(PomTxt.Text)

    End Sub

    ''' <summary>
    ''' Exit handler of the amount cell. It recomputes the amount with interest for the row and
    ''' writes the edited amount and code back into the row. It then recomputes the change and shows
    ''' or hides the confirm panel, and always lets the cursor leave.
    ''' </summary>
    Private Function txtIznos_Izlez() As Boolean
        Dim wKamata, wBeseIznos As Decimal

        wKamata = TxtVoDec(lstStavki.Pole("prockam"))
        wBeseIznos = TxtVoDec(txtIznos.Text)

        If wKamata <> 0 Then
            ' For amount 200 at 5 percent this gives 200 * 1.05 = 210. Math.Round without digits
            ' rounds to a whole number, with ties going to the even value.
            txtIznSoKamata.Text = Math.Round(wBeseIznos * (1 + wKamata / 100)).ToString
            lstStavki.Stavi("iznsokam", txtIznSoKamata.Text)
        Else
            lstStavki.Stavi("iznsokam", "")

        End If


        lstStavki.Stavi("iznos", txtIznos.Text)
        lstStavki.Stavi("sifnac", txtSifNac.Text)


        ' When an edit makes the paid total fall below the bill, the confirm panel is hidden
        ' again.
        PresmKusur()
        If bKusur >= 0 Then
            ProbajPotvrda()
        Else
            pnlOdluka.Visible = False
        End If

        Return True

    End Function

    Private Function txtSifNac_Vlez() As Boolean
        SrediVlezVoPoleSifNac()
    End Function

    Private Function txtIznos_Vlez() As Boolean
        SrediVlezVoPoleSifNac()
    End Function


    ''' <summary>
    ''' After the first two entries, the code cell is editable only while it is empty. A row that
    ''' already has a method code cannot have it changed.
    ''' </summary>
    Private Sub SrediVlezVoPoleSifNac()
        If PrvVlez < 2 Then
            PrvVlez = PrvVlez + 1
            Exit Sub
        End If

        If txtSifNac.Text = "" Then
            lstStavki.PoleSetReadOnly("sifnac", False)
        Else
            lstStavki.PoleSetReadOnly("sifnac", True)
        End If

    End Sub

    ''' <summary>
    ''' Sums amounts and amounts-with-interest over grid rows 1 to BrojNaRedici that have a method
    ''' code. Bill 100 with rows 60 and 50 gives bKusur = -(100 - 110) = 10, and the label turns
    ''' green. A total of 90 gives -10, and the label turns rosy brown.
    ''' </summary>
    Private Sub PresmKusur()
        Dim i As Integer

        Dim wIznos, wIznos1 As Decimal
        Dim wIznos2, wIznos3 As Decimal

        For i = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("sifnac", i).Trim <> "" Then
                If True Then
                    wIznos1 = TxtVoDec(lstStavki.Pole("iznos", i))
                    wIznos = wIznos + wIznos1

                    wIznos2 = TxtVoDec(lstStavki.Pole("iznsokam", i))
                    wIznos3 = wIznos3 + wIznos2
                End If
            End If

        Next

        bKusur = -(bIznosSmetka - wIznos)
        lbltxtNacVrak.Text = bKusur.ToString

        'ako ima iznos so kamata
        If wIznos3 <> 0 Then
            lblIznSoQualerex.Text = wIznos3.ToString
        Else
            lblIznSoQualerex.Text = ""

        End If

        If bKusur >= 0 Then
            lbltxtNacVrak.BackColor = System.Drawing.Color.GreenYellow
        Else
            lbltxtNacVrak.BackColor = System.Drawing.Color.RosyBrown
        End If


    End Sub

    Private Sub DefPlakanje()

    End Sub

    ''' <summary>
    ''' Shows the confirm panel. Focus moves to the confirm button through a fresh 100 ms one-shot
    ''' timer instead of directly, so it happens after the current event finishes. Any earlier timer
    ''' is disposed first so that only one can fire.
    ''' </summary>
    Private Sub ProbajPotvrda()

        StaviReadonlyDrugo(True)
        pnlOdluka.Visible = True
        If bTimer IsNot Nothing Then
            bTimer.Dispose()
        End If
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 100

        bTimer.Enabled = True

    End Sub

    Private Sub StaviReadonlyDrugo(ByVal wReadOnly As Boolean)

    End Sub

    Private Sub btnPnlPotvrdi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPnlPotvrdi.Click
        ProceduraNaPotvrda()
    End Sub


    Private Sub btnPnlIzmena_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPnlIzmena.Click
        pnlOdluka.Visible = False
        StaviReadonlyDrugo(False)
        PocFocus()
    End Sub

    Private Sub PocFocus()
        txtIznos.Focus()
    End Sub

    ''' <summary>
    ''' Used by both the confirm button and F3. The dialog stays open when building the result
    ''' fails, or when IzmesanaFakturaSoDrugo reports a mix.
    ''' </summary>
    Private Sub ProceduraNaPotvrda()
        If Not NapolniNacIznos() Then
            Exit Sub
        End If

        If Not IzmesanaFakturaSoDrugo() Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Counts every result entry, the change entry included. It returns True, after a message, when
    ''' code "7" appears together with any other code. No result or an empty result returns False.
    ''' </summary>
    Private Function IzmesanaFakturaSoDrugo() As Boolean
        If bacNacIznos Is Nothing Then
            Return False
        End If
        Dim imaFi As Integer = 0
        Dim imaIZ As Integer = 0
        Dim i As Integer

        For i = 0 To bacNacIznos.Length - 1
            If bacNacIznos(i).Sifra_Nac = "7" Then
                imaFi = imaFi + 1
            Else
                imaIZ = imaIZ + 1
            End If
        Next

        If imaFi > 0 AndAlso imaIZ > 0 Then
            MsgBox("Ne moze da se kombinira FAKTURA so drugi nacini na plakanje")
            Return True
        Else

            Return False
        End If

    End Function


    ''' <summary>
    ''' Linear search by code. It returns the first supplied method whose Sifra_Nac matches, or
    ''' Nothing when there is no match or no method array.
    ''' </summary>
    Private Function NajdiOdSiteNac(ByVal wNac As String) As BazaNacPlak
        Dim i As Integer

        If bSiteNaciniPlak Is Nothing Then
            Return Nothing
        End If

        For i = 0 To UBound(bSiteNaciniPlak)
            If bSiteNaciniPlak(i).Sifra_Nac = wNac Then
                Return bSiteNaciniPlak(i)
            End If
        Next

        Return Nothing

    End Function

#End Region


    ''' <summary>
    ''' F2 closes the dialog through the base class's exit-without-confirm path. DodatnoBezPotvrda
    ''' then empties the result.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.F2 Then
            e.Handled = True
            IzleziBezPotvrda()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' ReDim to -1 leaves an empty array rather than Nothing, so callers of SiteNacIznos get zero
    ''' entries.
    ''' </summary>
    Protected Overrides Sub DodatnoBezPotvrda()
        ReDim bacNacIznos(-1)
    End Sub

#Region " Snimanje "

    ''' <summary>
    ''' Builds bacNacIznos from the grid. Rows with a code and a nonzero amount are added in grid
    ''' order, and the first such code is remembered. It fails when the total is more than 0.01
    ''' under the bill. Last, a negative change entry is added.
    ''' </summary>
    Private Function NapolniNacIznos() As Boolean
        Dim i As Integer
        Dim wIznos1 As Decimal
        Dim wSifNac As String
        Dim wPrvNac As String = ""
        Dim wKumulIznos As Decimal
        Dim wIznosSoKamata As Decimal
        Dim wBroiFiNa As Integer = 0
        Dim wBroiIZLA As Integer = 0

        Dim wVkLiceNaPlakanje As Integer = 0
        ReDim bacNacIznos(-1)


        ' Index of the last filled result entry. Starting at -1 lets Dodaj1Nacin's pre-increment
        ' put the first entry at index 0.
        Dim wIndKartica As Integer = -1

        For i = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("sifnac", i).Trim <> "" Then
                If True Then
                    wIznos1 = TxtVoDec(lstStavki.Pole("iznos", i))
                    wIznosSoKamata = TxtVoDec(lstStavki.Pole("iznsokam", i))

                    ' Only the interest part is kept. A row with amount 200 and 210 with interest
                    ' stores 10. A blank or zero amount-with-interest gives 0.
                    If wIznosSoKamata > 0 Then
                        wIznosSoKamata = wIznosSoKamata - wIznos1
                    Else
                        wIznosSoKamata = 0
                    End If

                    wSifNac = lstStavki.Pole("sifnac", i)
                    If wIznos1 = 0 Then
                        Continue For
                    End If


                    If wPrvNac = "" Then
                        wPrvNac = wSifNac
                    End If
                    If Not Dodaj1Nacin(wIznos1, lstStavki.Pole("sifnac", i), wIndKartica, bacNacIznos, 1, wKumulIznos, wIznosSoKamata) Then
                        Return False
                    End If

                End If
            End If
        Next

        ' The 0.01 tolerance lets a paid total of 99.995 against a bill of 100 pass.
        If wKumulIznos < bIznosSmetka - 0.01 Then
            MsgBox("Nedovolen iznos po nacini na plakanje")
            Return False
        End If

        ' The change shown in lbltxtNacVrak is added with sign -1. A change of 10 therefore
        ' becomes an entry of -10.
        If Not Dodaj1NacinVrak(lbltxtNacVrak, wIndKartica, bacNacIznos, -1, wPrvNac) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Loads the method by code from the database, rejects an amount above the bill plus 0.5 for
    ''' methods with Samo_Pomalo_Ska = "D", then appends one entry. For example, with wKolkuNacIznos
    ''' at -1 it becomes 0, and ReDim Preserve makes a one-element array.
    ''' </summary>
    Private Function Dodaj1Nacin(ByVal wIznos As Decimal, ByVal wSifNac As String, ByRef wKolkuNacIznos As Integer, _
                                        ByRef wacNacIznos() As MaskProd.NacIznos, ByVal wZnak As Decimal, _
                                        ByRef KumulIznos As Decimal, ByVal wKamata As Decimal) As Boolean
        Dim woBazaNacPlak As BazaNacPlak
        Dim woGreski As Greski

        woBazaNacPlak = New BazaNacPlak
        If Not woBazaNacPlak.Podigni(wSifNac, PodigniOpcii.Postoecki, woGreski) Then
            Return False
        End If


        If woBazaNacPlak.Samo_Pomalo_Ska = "D" AndAlso wIznos > bIznosSmetka + 0.5 Then
            MessageBox.Show("Nacin na plakanje (" & woBazaNacPlak.ImeNac.Trim & ") -- samo do iznos na smetka")
            Return False
        End If

        wKolkuNacIznos = wKolkuNacIznos + 1
        ReDim Preserve wacNacIznos(wKolkuNacIznos)

        With wacNacIznos(wKolkuNacIznos)
            .Sifra_Nac = woBazaNacPlak.Sifra_Nac
            ' The amount and interest are multiplied by wZnak, and the running total in KumulIznos
            ' grows by the signed amount.
            .IznosPlakanje = wIznos * wZnak
            .Kamata = wKamata * wZnak
            .KreditDali = woBazaNacPlak.KreditDali
        End With

        KumulIznos = KumulIznos + wIznos * wZnak

        Return True
    End Function

    ''' <summary>
    ''' Appends the change entry. It is skipped when the label has no method or the change is 0. Its
    ''' Kamata is set to 0, and KreditDali is left unset.
    ''' </summary>
    Private Function Dodaj1NacinVrak(ByVal txtIznos As LblTxtPlak, ByRef wKolkuNacIznos As Integer, _
                                    ByRef wacNacIznos() As MaskProd.NacIznos, ByVal wZnak As Decimal, _
                                    ByVal wPrvNacin As String) As Boolean
        Dim wIznos As Decimal
        Dim wBazaNacPlak As BazaNacPlak
        Dim wGreski As Greski


        wIznos = ObjVoDec(txtIznos.Text)

        If txtIznos.NacPlakBaza Is Nothing Then
            Return True
        End If

        If wIznos = 0 Then
            Return True
        End If

        wBazaNacPlak = txtIznos.NacPlakBaza

        ' When the first paid method's code is listed in the NacPlakKusurIst setting, the change
        ' is recorded under that method instead of the label's default one.
        If TekParam.NacPlakKusurIst <> "" AndAlso wPrvNacin <> "" AndAlso Not bacNacPlakKusurIst Is Nothing Then
            If Array.IndexOf(bacNacPlakKusurIst, wPrvNacin) >= 0 Then
                wBazaNacPlak = New BazaNacPlak
                If Not wBazaNacPlak.Podigni(wPrvNacin, PodigniOpcii.Postoecki, wGreski) Then
                    Return False
                End If
            End If

        End If

        ' The overpay limit is checked on the unsigned change amount, before wZnak makes it
        ' negative.
        If wBazaNacPlak.Samo_Pomalo_Ska = "D" AndAlso wIznos > bIznosSmetka + 0.5 Then
            MessageBox.Show("Nacin na plakanje (" & wBazaNacPlak.ImeNac.Trim & ") -- samo do iznos na smetka")
            Return False
        End If


        wKolkuNacIznos = wKolkuNacIznos + 1
        ReDim Preserve wacNacIznos(wKolkuNacIznos)

        With wacNacIznos(wKolkuNacIznos)
            .Sifra_Nac = wBazaNacPlak.Sifra_Nac
            .IznosPlakanje = wIznos * wZnak
            .Kamata = 0
        End With


        Return True
    End Function


#End Region

    Private Sub KlikKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.F3 Then
            ProceduraNaPotvrda()
        End If

    End Sub

    ''' <summary>
    ''' Holds Nothing before any confirmation or cancel, an empty array after cancel, and the built
    ''' entries after a successful confirm.
    ''' </summary>
    Public ReadOnly Property SiteNacIznos() As MaskProd.NacIznos()
        Get
            SiteNacIznos = bacNacIznos
        End Get
    End Property

    ''' <summary>
    ''' Copies the interest percent of the grid row whose code matches the typed code into the
    ''' current row. It assumes grid rows 1 onward follow the order of bSiteNaciniPlak, as filled by
    ''' PopolniSoSiteNacPlak.
    ''' </summary>
    Private Sub txtSifNac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNac.Validated
        If txtSifNac.Text.Trim = "" Then Exit Sub
        Dim i As Integer
        For i = 0 To UBound(bSiteNaciniPlak)
            If txtSifNac.Text = lstStavki.Pole("sifnac", i + 1) Then
                txtProcKamata.Text = lstStavki.Pole("prockam", i + 1)
                lstStavki.Stavi("prockam", txtProcKamata.Text)

                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Puts the whole amount on the row with the given code and 0 on every other coded row. The
    ''' grid is then refreshed so the cell editors show the new values.
    ''' </summary>
    Private Sub StaviPreciznoNac(ByVal wIznos As Decimal, ByVal wSifNac As String)
        Dim i As Integer
        Dim wStrSifNac As String

        For i = 1 To Me.lstStavki.BrojNaRedici

            wStrSifNac = lstStavki.Pole("sifnac", i).Trim

            If wStrSifNac = "" Then Continue For

            If wStrSifNac = wSifNac Then
                lstStavki.Stavi("iznos", i, wIznos.ToString)
            Else
                lstStavki.Stavi("iznos", i, "0")
            End If

        Next

        Me.lstStavki.OsveziOdLista()
    End Sub

    Private Sub StaviSiteNacNaNula()
        Dim i As Integer

        For i = 1 To Me.lstStavki.BrojNaRedici
            If lstStavki.Pole("sifnac", i).Trim <> "" Then
                lstStavki.Stavi("iznos", i, "0")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True when no coded row has a nonzero amount. Blank amounts count as zero through
    ''' TxtVoDec.
    ''' </summary>
    Private Function SiteNacSeNula() As Boolean
        Dim i As Integer

        For i = 1 To Me.lstStavki.BrojNaRedici
            If lstStavki.Pole("sifnac", i).Trim <> "" Then
                If TxtVoDec(lstStavki.Pole("iznos", i)) <> 0 Then
                    Return False
                End If

            End If
        Next

        Return True

    End Function


    ''' <summary>
    ''' Starts as the constructor's customer code. IzvrsiPrikaz may replace it with the code chosen
    ''' in NorrelorKojKomint.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifKup
        End Get
        Set(ByVal Value As String)
            bSifKup = Value
        End Set
    End Property

    ''' <summary>
    ''' Fires once, because the timer is disabled before the focus change.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        btnPnlPotvrdi.Focus()
    End Sub

    Protected Overrides Function DaliZvezdaZaPotvrda() As Boolean
        Return True
    End Function

End Class
