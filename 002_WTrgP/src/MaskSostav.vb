''' <summary>
''' Edits the composition of one article: header fields for the article code and the quantity the
''' composition is defined for, plus a grid of component rows with quantity, price, two one-letter
''' flags and a formula code. Data comes in when MojSostav raises DodeliOdObj, whose handler copies
''' StavkiSur into the grid. Data goes back out on accept, where ProveriStavki validates the rows
''' and writes StavkiSur and VkCena back to MojSostav. Enter handlers keep bGridAktiven up to date,
''' and the base form reads it through MozePreviewNavig. The shared ProvVidArt* functions check an
''' article's kind against a set of allowed kind letters, and other code can call them without a
''' form instance.
''' </summary>
Public Class MaskSostav
    Inherits MaskOpst

    ''' <summary>
    ''' The same object that is passed to the base constructor. It is declared WithEvents so that
    ''' its DodeliOdObj event can refill the screen.
    ''' </summary>
    Private WithEvents MojSostav As BazaSostav
    ''' <summary>
    ''' True after focus enters a grid cell editor and False after it enters a header field.
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Read once, when the form is created. Only the value "D" turns on the kind checks in
    ''' ProvVidArt; any other value lets every code through.
    ''' </summary>
    Dim RestoranPaziVidArt As String = TekParam.ZemiStr("restoranpazividart")

    Private lblSifArt As New Label	 'labela
    Private lblImeArt As New Label	 'labela
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private grboxOsn As New GroupBox
    Private lblZa_Kolku As New Label        'labela
    Private WithEvents txtZa_Kolku As New NumTextBox(    )
    Dim lblZa_Kolku_Dod As New Label        'labela
    ''' <summary>
    ''' Working copy of the component rows. It is filled from MojSostav.StavkiSur on load and
    ''' rebuilt from the grid in ProveriStavki.
    ''' </summary>
    Dim Stavki() As Sostav

    ''' <summary>
    ''' The controls from here to txtSifra_Formula are cell editors. Each one is hosted by a
    ''' lstSostav column set up in NacrtajEkran.
    ''' </summary>
    Private txtImeSur As New OpstTextBox
    Private WithEvents txtSifSur As New TugaSifra("KatArt", 6, txtImeSur, Nothing)
    Private txtEdMeraSur As New OpstTextBox
    Private txtKolicina As New NumTextBox
    Private txtCena As New NumTextBox
    Private txtVodeckiArtikl As New StrTextBox(1, "DN", False, Nothing)
    Private txtKolicZbir As New StrTextBox(1, "DN", False, Nothing)
    Private txtImeFormula As New OpstTextBox
    Private WithEvents txtSifra_Formula As New TugaSifra("FormulaDef", 20, txtImeFormula, True, Nothing, True)
    Private sPoraka As String = ""
    Private lblOdArt As New System.Windows.Forms.Label
    Private WithEvents cmdOdArt As New System.Windows.Forms.Button

    Private WithEvents lstSostav As WTrgP.NasLstEd

    Public Sub New(ByVal LokObj As BazaSostav, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojSostav = LokObj
    End Sub

    'napravi kontroli so podatoci

	Protected Overrides Sub NacrtajEkran()
        ' Builds the header fields and the component grid. The order of the DodajKolona calls must
        ' match the index order of the row array built in MojSostav_DodeliOdObj (0 = code through
        ' 7 = formula), because rows are added positionally.
        Dim DolzFontTekst As Integer = 12

        'podesuvanje na fontovi
        Dim fontTekNum10 As New System.Drawing.Font(TekProm.fontTekNum, DolzFontTekst)
        Dim fontTekst10B As System.Drawing.Font
        Dim fontTekst10 As New System.Drawing.Font(TekProm.fontTek, DolzFontTekst)
        fontTekst10B = New System.Drawing.Font(TekProm.fontTekNum, DolzFontTekst)
        txtSifSur.Font = fontTekst10B
        txtSifra_Formula.Font = fontTekst10B
        txtKolicina.Font = fontTekst10B
        txtImeSur.Font = fontTekst10
        txtEdMeraSur.Font = fontTekst10
        txtCena.Font = fontTekst10B
        txtVodeckiArtikl.Font = fontTekst10
        txtKolicZbir.Font = fontTekst10

        ' Binds the error provider to this form so that the error icons set in ProveriStavki
        ' appear on it.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovGroup(grboxOsn)
		DodPoleOpis("m-sifart", 6, lblSifArt, txtSifArt, lblImeArt, 30)
		ZavrsiGroup(624)
		DodPoleOpisMe("m-zakolku", 5, lblZa_Kolku, txtZa_Kolku, lblZa_Kolku_Dod, 6)

		DodPoleMeDesno("prazen", 10, lblOdArt, cmdOdArt)

		NovBezGroup()

        lstSostav = New NasLstEd("sostav", 30, 120, 650, 370, Nothing, True, fontTekNum10, fontTekst10)
        With lstSostav
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sur", resTek.GetStrRob("p-art"), txtSifSur, 80, False, AddressOf txtSifSur_Izlez)
            .DodajKolona("imesur", resTek.GetStrRob("Ime"), txtImeSur, 280, True, Nothing)
            .DodajKolona("edmerasur", resTek.GetStrRob("edm"), txtEdMeraSur, 50, True, Nothing)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 90, False, Nothing)
            ' Under the special-masks setting, price and sum get width 0 and read-only, and
            ' formula becomes visible and editable. Otherwise the formula column is the hidden
            ' one.
            If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 0, True, Nothing)
                .DodajKolona("nosecki", resTek.GetStrRob("po-dezeni"), txtVodeckiArtikl, 100, False, Nothing)
                .DodajKolona("kolic-zbir", resTek.GetStrRob("tez-zbir"), txtKolicZbir, 0, True, Nothing)
                .DodajKolona("formula", resTek.GetStrRob("m-form"), txtSifra_Formula, 130, False, Nothing)
            Else
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 90, False, Nothing)
                .DodajKolona("nosecki", resTek.GetStrRob("nosecki"), txtVodeckiArtikl, 80, False, Nothing)
                .DodajKolona("kolic-zbir", resTek.GetStrRob("tez-zbir"), txtKolicZbir, 80, False, Nothing)
                .DodajKolona("formula", resTek.GetStrRob("m-form"), txtSifra_Formula, 0, True, Nothing)
            End If
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Registers OdiVoNovRed as the row-change callback.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()

            .MozeBrisenjeRed = True
            .Pocni()
        End With

        ' The cell editors must also be children of the form for the grid to show them.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstSostav, _
                txtSifSur, txtImeSur, txtEdMeraSur, txtKolicina, _
                txtCena, txtVodeckiArtikl, txtKolicZbir, txtSifra_Formula _
                })

        txtSifArt.DelOdKluc = True
    End Sub
    ''' <summary>
    ''' Header fields clear the grid flag and grid editors set it, so the flag follows wherever
    ''' focus last went.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtZa_Kolku.Enter, AddressOf Pole_Enter

        AddHandler txtSifSur.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtVodeckiArtikl.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicZbir.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Formula.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Forces MojSostav.ForsCepnat on each row change and always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojSostav.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifArt
        ' Shifts label, box and unit label by the same 15 pixels so the three stay aligned.
        lblZa_Kolku.Left += 15
        txtZa_Kolku.Left += 15
        lblZa_Kolku_Dod.Left += 15

        With cmdOdArt
            .Size = New Size(100, 40)
            .Text = resTek.GetStrRob("prevz_od_art")
            .TabStop = False
            .BackColor = Color.FromArgb(CInt([Byte].Parse("189")), _
                                        CInt([Byte].Parse("189")), _
                                        CInt([Byte].Parse("214")))
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With

    End Sub
	Protected Overrides Sub OdPocetok()
        ' Resets the object and then calls the refill handler directly with an empty name, which
        ' clears the grid to the object's reset rows.
        MojSostav.Odnovo()
        MojSostav_DodeliOdObj("")
        lblZa_Kolku_Dod.Text = ""

        If txtSifArt.Visible And txtSifArt.Enabled Then Me.ActiveControl = txtSifArt
    End Sub
    Private Sub MojSostav_DodeliOdObj(ByVal ImeArt As String) Handles MojSostav.DodeliOdObj
        ' Fills the grid from MojSostav. The array is copied rather than shared, so the grid and
        ' Stavki do not alias StavkiSur. Worked example: with 3 items UBound gives 2, so three
        ' filled rows and one trailing empty row are added. An empty array gives UBound -1, and
        ' only the blank row appears.
        txtZa_Kolku.Text = Konv.ObjVoStr(MojSostav.Za_Kolku)

        Dim Sostav() As String
        Dim OdStav As Integer
        Dim MaxStav As Integer

        MaxStav = UBound(MojSostav.StavkiSur)
        ReDim Stavki(MaxStav)
        Array.Copy(MojSostav.StavkiSur, Stavki, MaxStav + 1)

        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()
        For OdStav = 0 To MaxStav
            ' Slot order must match the column order defined in NacrtajEkran.
            ReDim Sostav(7)
            Sostav(0) = Stavki(OdStav).Sifra_Sur
            Sostav(1) = Stavki(OdStav).ImeSur
            Sostav(2) = Stavki(OdStav).EdMeraSur
            Sostav(3) = Convert.ToString(Stavki(OdStav).Kolicina)
            Sostav(4) = Convert.ToString(Stavki(OdStav).Cena)
            Sostav(5) = Stavki(OdStav).VodeckiArtikl
            Sostav(6) = Stavki(OdStav).KolicZbir
            Sostav(7) = Stavki(OdStav).Sifra_Formula
            lstSostav.DodajRedica(Sostav)

        Next
        ' A trailing blank row is always left for new entries.
        lstSostav.DodajRedica()
        lstSostav.ZavrsiCrtanjeBezFokus()
        lstSostav.PocniBezFokus()


    End Sub

    ''' <summary>
    ''' Accept-time hook. Saving depends entirely on the row validation below.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Proverka As Boolean

        Proverka = ProveriStavki()


        Return Proverka
    End Function

    ''' <summary>
    ''' Works in two passes over the 1-based grid rows. The first pass stops at the first bad row;
    ''' the second builds the compacted array and the total price. A row with an empty code and zero
    ''' quantity passes both passes and is silently dropped.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrStavki As Integer
        BrStavki = lstSostav.BrojNaRedici
        Dim MatSifra As String
        Dim Kolic As Decimal
        Dim VkCena As Decimal = 0D
        ' Clears any error left from an earlier attempt before checking again.
        GreskaProv.SetError(lstSostav, "")

        oForm.staPrv.Panels(0).Text = ""
        Dim MatSif2 As String = txtSifArt.Text.Trim()
        If BrStavki > 0 Then
            For BrS As Integer = 1 To BrStavki
                MatSifra = lstSostav.Pole("sur", BrS).Trim()
                Kolic = Konv.TxtVoDec(lstSostav.Pole("kol", BrS))

                ' A component may not be the article itself.
                If MatSifra <> "" AndAlso MatSifra = MatSif2 Then
                    Msg.Kazi("ne-moze-art-ist-sur") : Return False
                End If
                If MatSifra = "" And Kolic <> 0 Then
                    ' The message carries the row number, for example "3: <code label> ?!". It is
                    ' shown both on the error icon and in the status panel.
                    ActiveControl = lstSostav : sPoraka = Convert.ToString(BrS) & ": " & resTek.GetStrRob("m-sifart") & " ?!"
                    GreskaProv.SetError(lstSostav, sPoraka) : oForm.staPrv.Panels(0).Text = sPoraka : Return False
                End If

                If Kolic < 0 Then
                    ActiveControl = lstSostav : sPoraka = Convert.ToString(BrS) & ": " & resTek.GetStrRob("p-kolicina") & " ?!"
                    GreskaProv.SetError(lstSostav, sPoraka) : oForm.staPrv.Panels(0).Text = sPoraka : Return False
                End If
            Next
        End If

        ' Starts empty, so a grid with no rows stores an empty StavkiSur rather than old rows.
        ReDim Stavki(-1)
        If BrStavki > 0 Then
            ' Sized for every grid row and trimmed later. Worked example: 5 rows, 3 of them with a
            ' code, give MaxRed 2 and three elements after ReDim Preserve. If no row has a code,
            ' MaxRed stays -1 and the array ends up empty.
            ReDim Stavki(BrStavki)
            Dim MaxRed As Integer
            Dim OdRed As Integer
            MaxRed = -1
            For OdRed = 1 To BrStavki
                If lstSostav.Pole("sur", OdRed).Trim() <> "" Then
                    MaxRed = MaxRed + 1
                    With Stavki(MaxRed)
                        .Sifra_Sur = lstSostav.Pole("sur", OdRed).Trim()
                        .Kolicina = Konv.TxtVoDec(lstSostav.Pole("kol", OdRed))
                        .Cena = Konv.TxtVoDec(lstSostav.Pole("cena", OdRed))
                        ' A zero or negative price is stored as 0.01. The total therefore uses the
                        ' adjusted price: a quantity of 2 at price 0 adds 0.02.
                        If .Cena <= 0D Then .Cena = 0.01D
                        .VodeckiArtikl = lstSostav.Pole("nosecki", OdRed).Trim()
                        .KolicZbir = lstSostav.Pole("kolic-zbir", OdRed).Trim()
                        .Sifra_Formula = lstSostav.Pole("formula", OdRed).Trim()
                        VkCena = VkCena + .Kolicina * .Cena
                    End With
                End If
            Next

            ReDim Preserve Stavki(MaxRed)
            ' The total is assigned only when the grid has rows; otherwise MojSostav keeps its
            ' previous VkCena.
            MojSostav.VkCena = VkCena
        End If
        MojSostav.StavkiSur = Stavki
        Return True
    End Function
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Navigation preview is refused while focus is in the grid.
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
	End Function

	Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
		' Stores the code and shows its unit before the kind check. If the check fails, the code
		' is cleared in both the box and the object, and focus returns to the box.
		MojSostav.Sifra_Art = txtSifArt.Text.Trim
		lblZa_Kolku_Dod.Text = UnvMater.EdMeraDaj(MojSostav.Sifra_Art)

        If ProvVidArtGotov(txtSifArt.Text.Trim, RestoranPaziVidArt) = False Then
            txtSifArt.Text = ""
            MojSostav.Sifra_Art = ""
            Me.ActiveControl = txtSifArt
        End If

    End Sub
    Private Sub txtZa_Kolku_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZa_Kolku.Validated
        Dim Vrednost As Decimal
        Vrednost = Konv.ObjVoDec(txtZa_Kolku.Text.Trim)
        ' A warning appears only when an article code is present. The value is stored even when it
        ' is zero or negative.
        If Vrednost <= 0D Then
            If txtSifArt.Text.Trim <> "" Then
                MsgBox(resTek.GetStrRob("m-zakolku") & " mora da bide pogolemo od 0")
            End If
        End If
        MojSostav.Za_Kolku = Vrednost
    End Sub
    Protected Overrides Sub PecatiTekObjekt()
        Dim Pot As String = "P" 'na kasa-domasen
        ' The print route is "P" by default and "G" under the special-masks setting. The current
        ' article code is passed in both code arguments.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then Pot = "G"

        IzvMatic.Sostav(Pot, txtSifArt.Text, txtSifArt.Text, "", KojaCena.Osnovna, "", DaNe.Ne, DaNe.Ne, "", "")
    End Sub

        Protected Overrides Function DefMeniLevo() As String()
                ' Eight menu keys, with empty entries at positions 2 and 5.
                Dim rez() As String = New String(7) {"a-katart", _
                                                "a-pregart", _
                                                "", _
                                                "a-sostav", "a-pr_sostav", _
                                                "", _
                                                "a-gsostav", "a-pregl_norm_gorged"}
                Return rez
        End Function

	''' <summary>
	''' Exit callback of the code column. It fills the unit first, then returns False when the code
	''' is not an allowed component kind.
	''' </summary>
	Private Function txtSifSur_Izlez() As Boolean
		PrikDodPolinja()


		If ProvVidArtSurov(txtSifSur.Text.Trim, RestoranPaziVidArt) = False Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Also refreshes the unit while a lookup value is still provisional.
	''' </summary>
	Private Sub txtSifSur_ImamVrednost() Handles txtSifSur.ImamPrivrVrednost
		PrikDodPolinja()
	End Sub
	Private Sub PrikDodPolinja()
		Dim Sifra As String
		Sifra = txtSifSur.Text.Trim
		If Sifra <> "" Then
			txtEdMeraSur.Text = UnvMater.EdMeraDaj(Sifra).Trim
		End If
	End Sub

	Private Sub txtSifArt_ImamPrivrVrednost() Handles txtSifArt.ImamPrivrVrednost
		lblZa_Kolku_Dod.Text = UnvMater.EdMeraDaj(txtSifArt.Text)
	End Sub

	''' <summary>
	''' Finished goods only ("G"). The message is shown whenever the check fails.
	''' </summary>
	Public Shared Function ProvVidArtGotov(ByVal wSifArt As String, ByVal wPaziVidArt As String) As Boolean
		Dim ima As Boolean
		ima = ProvVidArt(wSifArt, wPaziVidArt, "G") 'dozvoleni gotovi proizvodi
		If ima = False Then Msg.Kazi("mora-gotov-pro")
		Return ima
	End Function
    Public Shared Function ProvVidArtSurov(ByVal wSifArt As String, ByVal wPaziVidArt As String) As Boolean
        Dim ima As Boolean
        ima = ProvVidArt(wSifArt, wPaziVidArt, "STN")  'dozvoleni surovini, trgovija i nematerijalni
        If ima = False Then Msg.Kazi("mora-sur-trg")
        Return ima
	End Function
    Public Shared Function ProvVidArtCenovnik(ByVal wSifArt As String, ByVal wPaziVidArt As String) As Boolean
        Dim ima As Boolean
        ima = ProvVidArt(wSifArt, wPaziVidArt, "GTN")  'dozvoleni gotovi, trgovija i nematerijalni
        If ima = False Then Msg.Kazi("mora-art-cen")
        Return ima
    End Function

    Public Shared Function ProvVidArtPriem(ByVal wSifArt As String, ByVal wPaziVidArt As String) As Boolean
        Dim ima As Boolean
        ima = ProvVidArt(wSifArt, wPaziVidArt, "TSN")  'dozvoleni trgovija, surovini i nematerijalni
        If ima = False Then Msg.Kazi("mora-art-priem")
        Return ima
    End Function

	''' <summary>
	''' An empty code passes, and any setting other than "D" passes. A code with no stored kind
	''' fails. Otherwise the kind passes if it occurs in StoMoze: for kind "S" and "STN", IndexOf
	''' gives 0, so True; for kind "G" it gives -1, so False.
	''' </summary>
	Private Shared Function ProvVidArt(ByVal wSifArt As String, ByVal wPaziVidArt As String, ByVal StoMoze As String) As Boolean
		Dim VidArt As String
		If wSifArt = "" Then Return True							'ako ne go vneseme brojot na material ne vrakja gre'ka
        If wPaziVidArt <> "D" Then Return True  'proverka se vrsi samo ako vo parametrite stoji deka se bara takva proverka
        VidArt = UnvMater.DaliSurovDaj(wSifArt).Trim	                'go zema vidot za konkretniot artikal, ako postoi
        If VidArt = "" Then Return False
        If StoMoze.IndexOf(VidArt) >= 0 Then Return True
        Return False
	End Function

	Private Sub cmdOdArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdArt.Click
		' Copying is allowed only when an article code is entered and the object is in the
		' DefiniranNov state.
		If txtSifArt.Text = "" Then Exit Sub
		If MojSostav.SostObj <> SostDataObj.DefiniranNov Then Exit Sub

        Dim Kopija As New NorrelorKojArt("a-qwe")
        Kopija.ShowDialog()
        Dim rGreski As Greski
        ' Loads the composition of the article chosen in the dialog. On success the state is set
        ' back to DefiniranNov; the dialog is disposed in both cases.
        Dim PostVr As Boolean = MojSostav.DrugPodigni(Kopija.txtArt.Text, PodigniOpcii.Postoecki, rGreski)
        If PostVr = False Then
            MsgBox("Ne postoi sostavnica za artikal " & Kopija.txtArt.Text)
        Else
            MojSostav.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
        End If
        Kopija.Dispose()

    End Sub

End Class
