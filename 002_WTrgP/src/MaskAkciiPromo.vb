''' <summary>
''' Edits one promotional action record: header fields at the top and a grid of article rows below.
''' Each row pairs a base article ("osn") with a package article ("pak") and carries quantity, price
''' and discount. MojAkc is the shared data object. Its DodeliOdObj event fills the controls and the
''' grid, and each Validated handler writes one header field back. DrugoProveriAkc then rebuilds the
''' Stavki array from the grid and stores it in MojAkc.AkciiStavki. The parameters AkciiPodelKup and
''' AkciiKolicOgr are read once per form instance. They add optional fields at layout time and turn
''' on extra checks during load, row editing and validation.
''' </summary>
Public Class MaskAkciiPromo

    ''' <summary>
    ''' True while focus is in one of the grid's editor controls, false while it is in a header
    ''' field; MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Dim GreskaProv As New ErrorProvider
    Private lblOpis As New Label, lblSifra As New Label
    Private lblAktivna As New Label, lblDaNe As New Label
    Private lblDatumPoc As New Label

    Private WithEvents txtOpis As New OpstTextMultBox("D")
    Private WithEvents txtAktivna As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtSifra As Kluc
    Private lblDatum As New Label

    Private WithEvents txtDatumPoc As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumKraj As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' Working copy of the rows: filled from MojAkc on load, then rebuilt from the grid during
    ''' validation before being handed back to MojAkc.
    ''' </summary>
    Private Stavki() As AkciiPromoStavki
    Private WithEvents lstStavki As NasLstEd

    Private txtImeArtOsn As New OpstTextBox, txtImeArtPak As New OpstTextBox
    Private WithEvents txtSifArtOsn As New TugaSifra("KatArt", 6, txtImeArtOsn, Nothing)
    Private WithEvents txtSifArtPak As New TugaSifra("KatArt", 6, txtImeArtPak, Nothing)

    Private txtKolicina As New NumTextBox
    Private txtCena As New NumTextBox
    Private txtRabat As New NumTextBox

    Private sPoraka As String = ""

    Private lblGPat As New System.Windows.Forms.Label
    Private lblSifra_Podelba As New System.Windows.Forms.Label
    Private lblImeGPat As New System.Windows.Forms.Label

    Private WithEvents txtGPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)

    Private WithEvents lstSifra_Podelba As New OpstTugaComboBox("KDrugo1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblKolAkcPak As New System.Windows.Forms.Label
    Private lblKolAkcIspor As New System.Windows.Forms.Label

    Private lblSifArtPakG As New System.Windows.Forms.Label
    Private lblImeArtPakG As New System.Windows.Forms.Label
    Private WithEvents txtKolAkcPaket As New NumTextBox("+0")
    Private WithEvents txtSifArtPakG As New TugaSifra("KatArt", 6, lblImeArtPakG, Nothing)

    ''' <summary>
    ''' Package code as it was when txtSifArtPakG gained focus, so the Validated handler can detect
    ''' a change and restore the old value.
    ''' </summary>
    Private bBeseSifArtPakG As String
    ''' <summary>
    ''' Set on entry to the base-article column: Da if the current row already had a base article,
    ''' Ne if it was empty; the exit check uses it to tell a new row from an edited one.
    ''' </summary>
    Dim VekjeImaArt As DaNe = DaNe.Ne
    ''' <summary>
    ''' "1" adds the division combo and the period/division overlap check; any non-empty value also
    ''' keeps rows with zero quantity.
    ''' </summary>
    Dim wAkciiPodelKup As String = TekParam.ZemiStr("AkciiPodelKup")
    ''' <summary>
    ''' "D" switches on the package-limit mode: the form-level package article and quantity fields,
    ''' the single-package rule and the package uniqueness check.
    ''' </summary>
    Dim wAkciiKolicOgr As String = TekParam.ZemiStr("AkciiKolicOgr")

    Private WithEvents MojAkc As BazaAkciiPromo

    Private lblOdAkc As New System.Windows.Forms.Label
    Private WithEvents cmdOdAkc As New System.Windows.Forms.Button

    Public Sub New(ByVal LokObj As BazaAkciiPromo, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojAkc = LokObj
        ' Built after MojAkc is assigned, since the key control receives that object together with
        ' the four navigation buttons.
        txtSifra = New Kluc("AkciiPromo", 8, MojAkc, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()
        ' Font size shared by the two grid fonts below.
        Dim k As Integer = 9
        Dim mojKor As Font, mojFontTxBOsnGol As Font
        ' mojFontTxBOsnGol gets a font only under these two conditions; in every other case it
        ' reaches the grid constructor unassigned.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            mojFontTxBOsnGol = New Font(TekProm.fontTekLatYU, k)
        Else
            If TekParam.P_KirLatImeArt = "L" Then
                mojFontTxBOsnGol = New Font(TekProm.fontTekNum, k)
            End If
        End If
        mojKor = New Font(TekProm.fontTekNum, k)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 620, TekProm.fontTekNum, 9, 860)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("p-akcija", 6, lblSifra, txtSifra)
        DodPole("m-aktiven", 2, lblAktivna, txtAktivna, lblDaNe, "m-dod-dane")
        DodPole("p-za_period", 8, lblDatumPoc, txtDatumPoc)
        DodPoleDesnoTxt(1, 8, lblDatumPoc, txtDatumKraj)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("g-patnici"), 6, Me.lblGPat, txtGPat, Me.lblImeGPat, 10)

        ' The division combo is laid out only when AkciiPodelKup is "1"; the width and position
        ' nudges make room for its label.
        If Me.wAkciiPodelKup = "1" Then
            DodPoleDesno(AltIm.NajdiOpcImeMaska("meni-kdr1"), 14, Me.lblSifra_Podelba, Me.lstSifra_Podelba)
            lstSifra_Podelba.Left += 8
            lblSifra_Podelba.Width += 8
        End If

        ' Package-limit fields: the form-level package article and the planned quantity, with the
        ' delivered quantity shown in a label beside them, all shifted 60 pixels right.
        If wAkciiKolicOgr = "D" Then
            DodPoleOpis("p-paket", 7, Me.lblSifArtPakG, Me.txtSifArtPakG, lblImeArtPakG, 14)
            DodPoleDesnoOpis("m-brpak", 5, Me.lblKolAkcPak, Me.txtKolAkcPaket, Me.lblKolAkcIspor, 9)
            lblKolAkcPak.TextAlign = ContentAlignment.MiddleRight
            lblKolAkcPak.Left += 60
            txtKolAkcPaket.Left += 60
            lblKolAkcIspor.Left += 60
            lblImeArtPakG.AutoSize = False
        End If


        DodPole("m-opis", 30, lblOpis, txtOpis)

        ' The button that loads rows from another action sits on the description line; DrugoLoad
        ' later sets its final size and position.
        DodPoleDesnoTxt(1, 10, lblOdAkc, cmdOdAkc)

        NadoluTekMe(1)
        ZavrsiGroup(624)

        ' In package-limit mode the grid's third argument grows by 20 and its fifth shrinks by 20
        ' (220 and 280 instead of 200 and 300), to make room for the extra header line.
        Dim iPomLevoKol As Integer = 0
        Dim bGledajKolIzmKr As Boolean = False
        If wAkciiKolicOgr = "D" Then
            bGledajKolIzmKr = True
            iPomLevoKol = 20
        End If

        NovBezGroup()
        Me.lstStavki = New NasLstEd("sostav", 15, 200 + iPomLevoKol, 790, 300 - iPomLevoKol, Nothing, True, mojKor, mojFontTxBOsnGol)


        With lstStavki
            .PocniCrtanje()

            .DodajKolona("osn", resTek.GetStrRob("p-art"), txtSifArtOsn, 70, False, AddressOf txtSifArtOsn_Izlez, AddressOf txtSifArtOsn_Vlez)
            .DodajKolona("imeosn", resTek.GetStrRob("prazen"), txtImeArtOsn, 285, True, Nothing)
            ' The package column gets the same fifth-argument flag as the name columns only in
            ' package-limit mode; there the package comes from txtSifArtPakG and the base-article
            ' exit copies it into each row.
            .DodajKolona("pak", resTek.GetStrRob("p-paket"), txtSifArtPak, 75, bGledajKolIzmKr, AddressOf txtSifArtPak_Izlez)
            .DodajKolona("imepak", resTek.GetStrRob("prazen"), txtImeArtPak, 170, True, Nothing)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 70, False, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 70, False, Nothing)
            .DodajKolona("rab", resTek.GetStrRob("mp-Uces"), txtRabat, 50, False, Nothing)

            ' Starts the grid with one blank row so entry can begin before any record is loaded.
            .DodajRedica()
            .ZavrsiCrtanje()

            ' The new-row callback always returns True, so moving to a new row is never blocked
            ' here.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()

            .MozeBrisenjeRed = True
            .Pocni()
        End With

        ' Adds the grid and its editor controls to the form's Controls collection.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtSifArtOsn, Me.txtImeArtOsn, Me.txtSifArtPak, Me.txtImeArtPak, Me.txtKolicina, Me.txtCena, Me.txtRabat})
    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven on Enter and the grid editors set it, so the flag follows
    ''' the focus between the two areas.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtAktivna.Enter, AddressOf Pole_Enter
        AddHandler txtDatumPoc.Enter, AddressOf Pole_Enter
        AddHandler txtDatumKraj.Enter, AddressOf Pole_Enter
        AddHandler txtGPat.Enter, AddressOf Pole_Enter
        AddHandler lstSifra_Podelba.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtPakG.Enter, AddressOf Pole_Enter
        AddHandler txtKolAkcPaket.Enter, AddressOf Pole_Enter

        AddHandler txtSifArtOsn.Enter, AddressOf Pole_Enter1
        AddHandler txtSifArtPak.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Always allows moving to a new row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra

        ' The description is made taller, uses a Latin font at size 10 and accepts at most 80
        ' characters.
        txtOpis.Height += 20
        txtOpis.Font = New Font(TekProm.fontTekLat, 10)
        txtOpis.MaxLength = 80

        Me.grboxOsn.Width += 20

        ' Sized and placed 10 pixels right of the description at the same top; TabStop False keeps
        ' tab order from landing on it.
        cmdOdAkc.Size = New Size(100, 40)
        cmdOdAkc.Text = resTek.GetStrRob("prevz_od_akc")

        cmdOdAkc.TabStop = False
        cmdOdAkc.BackColor = Color.FromArgb(189, 189, 214)
        cmdOdAkc.FlatStyle = FlatStyle.Popup
        cmdOdAkc.TextAlign = ContentAlignment.MiddleCenter

        cmdOdAkc.Location = New Point(txtOpis.Left + txtOpis.Width + 10, txtOpis.Top)
        cmdOdAkc.BringToFront()
    End Sub

    ''' <summary>
    ''' Resets the data object first and then refills every control from it, so the form shows the
    ''' blank state before focus returns to the key field.
    ''' </summary>
    Protected Overloads Overrides Sub OdPocetok()
        MojAkc.Odnovo()
        MojAkc_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever MojAkc raises DodeliOdObj: copies the header values, then the row array, then
    ''' redraws the grid.
    ''' </summary>
    Private Sub MojAkc_DodeliOdObj() Handles MojAkc.DodeliOdObj
        Dim i As Integer
        Dim redica() As String

        Dim iMaxRed As Integer

        With MojAkc
            Me.txtSifra.Text = .OznAkcija
            Me.txtOpis.Text = .OpisAkcija
            Me.txtAktivna.Text = .Aktivna
            Me.txtDatumPoc.Value = .Datum_Poc
            Me.txtDatumKraj.Value = .Datum_Kraj

            Me.txtGPat.Text = .GrPat

            Me.lstSifra_Podelba.NajdiPrikazi(.Sifra_Podelba, .Ime_1K)

            Me.txtKolAkcPaket.Text = .KolPlanAkc.ToString
            Me.lblKolAkcIspor.Text = .KolIsporAkc.ToString

            ' For an empty AkciiStavki UBound is -1, so Stavki becomes empty and the fill loop
            ' below adds no rows.
            iMaxRed = UBound(.AkciiStavki)
            ReDim Stavki(iMaxRed)
            Array.Copy(.AkciiStavki, Stavki, iMaxRed + 1)
        End With

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        ' Each stored row becomes a grid row. The first row's package code and name are copied
        ' into the form-level package field, since in package-limit mode all rows share one
        ' package.
        For i = 0 To iMaxRed
            redica = New String() {Stavki(i).Sifra_Art_Osn.Trim, Stavki(i).ImeArtOsn, Stavki(i).Sifra_Art_Pak.Trim, Stavki(i).ImeArtPak.Trim, Stavki(i).Kolicina, Stavki(i).Cena, Stavki(i).Rabat}
            Me.lstStavki.DodajRedica(redica)
            If i = 0 Then
                txtSifArtPakG.Text = Stavki(i).Sifra_Art_Pak.Trim
                lblImeArtPakG.Text = Stavki(i).ImeArtPak.Trim
            End If
        Next
        ' A trailing blank row is appended for new entries.
        Me.lstStavki.DodajRedica()

        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        ' After loading in package-limit mode, rows whose package codes differ trigger
        ' Ponisti_Akc(True).
        If wAkciiKolicOgr = "D" Then
            If Not Me.ProvRazlAkcPak Then
                Me.Ponisti_Akc(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The package uniqueness check runs first; if it fails, ProveriStavki is not reached and the
    ''' rows are not copied to MojAkc.
    ''' </summary>
    Protected Overloads Overrides Function DrugoProveriAkc() As Boolean
        If wAkciiKolicOgr = "D" Then
            If Not Me.ProvArtAkcPakVekeIma Then
                Return False
            End If
        End If

        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Returns False when another action already uses the same package article, or when the call
    ''' throws; in both cases the user sees a message.
    ''' </summary>
    Private Function ProvArtAkcPakVekeIma() As Boolean
        ' ovaa akcija lista dali postojat drugi akcii kade vo osnovnoto pakuvanje ima ist artikal
        Dim SpCommand1 As New SqlClient.SqlCommand
        Dim sOznAkcVekePo As String = ""

        Try
            With SpCommand1
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProvImaArtAkcPak"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Paket", txtSifArtPakG.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija", txtSifra.Text))
                ' Fixed Char(10) output that comes back space-padded, hence the Trim on read; an
                ' empty result means no other action was found.
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija_Post", SqlDbType.Char, 10))
                .Parameters("@Ozn_Akcija_Post").Direction = ParameterDirection.Output
                .Parameters("@Ozn_Akcija_Post").Value = ""

                .ExecuteNonQuery()

                sOznAkcVekePo = Konv.ObjVoStr(.Parameters("@Ozn_Akcija_Post").Value).Trim
            End With

            If sOznAkcVekePo <> "" Then
                Msg.Por("akcpak-postoi", sOznAkcVekePo)
                Return False
            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Walks the grid, takes the first non-empty package code as the reference and fails on the
    ''' first different non-empty code. Example: packages "A", "", "B" fail at row 3; "A", "", "A"
    ''' pass.
    ''' </summary>
    Private Function ProvRazlAkcPak() As Boolean
        ' во случај на изменета количина за акциско пакување ја проверува постоечката состојба  
        Dim i As Integer

        Dim sTekPak As String = ""

        For i = 1 To Me.lstStavki.BrojNaRedici
            If sTekPak = "" Then
                sTekPak = lstStavki.Pole("pak", i).Trim
            Else
                If Me.lstStavki.Pole("pak", i).Trim <> "" AndAlso sTekPak <> Me.lstStavki.Pole("pak", i).Trim Then
                    Msg.Por("stara-akcija")
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Runs the optional period/division check and the package-limit checks, then rebuilds Stavki
    ''' from the grid and assigns it to MojAkc.AkciiStavki.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iMaxStavki As Integer = Me.lstStavki.BrojNaRedici
        Dim i, j As Integer
        Dim sRbr As String = resTek.GetStrRob("m-rbr") & ": "

        ' Clears the grid's earlier error marker and the status bar text before the checks run.
        Me.GreskaProv.SetError(Me.lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        Dim sTeks As String = "", decKol As Decimal
        Dim cmdOb As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim sOznAkc As String

        ' The stored procedure returns base articles of actions that fall in the same period for
        ' the selected division. The first one that also appears in the grid's base column is
        ' reported and the read stops. This check only shows a message; it does not make the
        ' method return False.
        If wAkciiPodelKup = "1" Then
            Try
                cmdOb = New SqlClient.SqlCommand
                With cmdOb
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ProvImaAkcijaVoPeriodZaPodel"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Poc", Me.txtDatumPoc.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Kr", Me.txtDatumKraj.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podelba", Me.lstSifra_Podelba.SelektiranaSifra))
                    .Parameters.Add(New SqlClient.SqlParameter("@Ozn_akcija", Me.txtSifra.Text))

                    dr = .ExecuteReader()
                End With

                With dr
                    Do While .Read
                        sOznAkc = Konv.ObjVoStr(.Item("Sifra_Art_Osnoven")).Trim
                        For j = 1 To iMaxStavki
                            sTeks = Me.lstStavki.Pole("osn", j).Trim
                            If sTeks = sOznAkc Then
                                Msg.Por("posto-akc", "Akc:" & Konv.ObjVoStr(.Item("Ozn_Akcija")).Trim & " art: " & sOznAkc & " " & Konv.ObjVoStr(.Item("ImeArt")))
                                GoTo slednainvalidnaakcija
                            End If
                        Next
                    Loop
' Both the normal end of the loop and the early jump land here, so the reader is closed either
' way.
slednainvalidnaakcija:
                    .Close()
                End With
            Catch exc As Exception
                MessageBox.Show(exc.Message)
            End Try
        End If

        If wAkciiKolicOgr = "D" Then
            ' In package-limit mode a form-level package article and a planned quantity above zero
            ' are required. Example: a quantity of "0" shows "mora-kolic" and returns False.
            If Me.txtSifArtPakG.Text = "" Then
                Msg.Por("mora-artakcpak")
                Return False
            ElseIf Konv.TxtVoDec(Me.txtKolAkcPaket.Text) <= 0 Then
                Msg.Por("mora-kolic")
                Return False
            End If
        End If

        ' Starts as an empty array, so an empty grid hands MojAkc zero rows.
        ReDim Stavki(-1)

        If iMaxStavki > 0 Then

            ' One slot per grid row plus one spare. k counts the rows kept, and the ReDim Preserve
            ' below trims the array to k+1, or to empty when k stays -1.
            ReDim Stavki(iMaxStavki)
            Dim k As Integer = -1
            For i = 1 To iMaxStavki
                sTeks = lstStavki.Pole("osn", i).Trim
                decKol = Konv.TxtVoDec(lstStavki.Pole("kol", i))
                If sTeks <> "" Then
                    ' Rows without a base article are skipped. A zero-quantity row is kept only
                    ' when AkciiPodelKup is non-empty; with it empty, a row "A" with quantity 0 is
                    ' dropped.
                    If decKol <> 0 OrElse wAkciiPodelKup <> "" Then
                        k += 1
                        Stavki(k).Sifra_Art_Osn = lstStavki.Pole("osn", i).Trim
                        Stavki(k).Sifra_Art_Pak = lstStavki.Pole("pak", i).Trim
                        Stavki(k).Kolicina = Konv.TxtVoDec(lstStavki.Pole("kol", i))
                        Stavki(k).Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i))
                        Stavki(k).Rabat = Konv.TxtVoDec(lstStavki.Pole("rab", i))

                        ' A price of zero or less is stored as 0.01. Example: a price of 0 becomes
                        ' 0.01, while 5 stays 5.
                        If Stavki(k).Cena <= 0 Then
                            Stavki(k).Cena = 0.01D
                        End If
                    End If
                End If
            Next
            ReDim Preserve Stavki(k)
        End If

        MojAkc.AkciiStavki = Stavki
        Return True

    End Function

    ''' <summary>
    ''' Called on every entry into the base-article cell. VekjeImaArt is set only from row 2 on, so
    ''' on row 1 it keeps whatever value the last entry left.
    ''' </summary>
    Private Function txtSifArtOsn_Vlez() As Boolean
        ' se povikuva pri VLEZ vo osnoven artikal (prv vlez i site vlezovi)
        Dim iRed As Integer = Me.lstStavki.TekovnaRedica
        Dim sStr As String

        If iRed > 1 Then
            sStr = Me.lstStavki.Pole("osn", iRed).Trim
            If sStr <> "" Then
                VekjeImaArt = DaNe.Da
            Else
                VekjeImaArt = DaNe.Ne
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Called on every exit from the base-article cell. It rejects an article paired with itself,
    ''' an article already used as a package in any row, or a base/package combination repeated in
    ''' another row. Any rejection clears the cell.
    ''' </summary>
    Private Function txtSifArtOsn_Izlez() As Boolean
        ' se povikuva pri izlez od osnoven artikal (site izlezovi)
        Dim bProdolzi As Boolean = True
        Dim iRed As Integer = Me.lstStavki.TekovnaRedica
        Dim i As Integer, sPomOsn As String, sPomPak As String
        Dim sOsn As String, sPak As String
        Dim iMaxRed As Integer = Me.lstStavki.BrojNaRedici
        Dim sRbr As String = resTek.GetStrRob("m-rbr") & ": "
        Dim bPostoi As Boolean = True

        ' In package-limit mode a non-empty base article always takes the form-level package, so
        ' the duplicate checks below compare against that package.
        If Me.wAkciiKolicOgr = "D" AndAlso Me.txtSifArtOsn.Text <> "" Then
            Me.txtSifArtPak.Text = Me.txtSifArtPakG.Text
            Me.txtImeArtPak.Text = Me.lblImeArtPakG.Text
        End If

        sOsn = Me.txtSifArtOsn.Text
        sPak = Me.txtSifArtPak.Text

        ' 0 - prazen za sekoj slucaj ne treba da go bide
        If sOsn <> "" AndAlso sPak <> "" AndAlso sOsn = sPak Then
            Msg.Por("NemozeArtSet", sRbr & iRed.ToString)
            bPostoi = False
        End If

        ' bProdolzi is never changed from True, so this runs only when the self-pairing check
        ' passed.
        If sOsn <> "" AndAlso bPostoi = bProdolzi Then
            ' 1 - nov vnesen osnoven dali vekje postoi vo nekoj prethoden red vo drug pak
            For i = 1 To iMaxRed
                sPomOsn = Me.lstStavki.Pole("osn", i).Trim
                sPomPak = Me.lstStavki.Pole("pak", i).Trim
                If sPomPak = sOsn Then
                    Msg.Por("ArtEndSet", sRbr & i.ToString)
                    bPostoi = False
                    Exit For
                ElseIf sPomOsn <> "" AndAlso iRed <> i AndAlso Me.VekjeImaArt = DaNe.Da Then
                    If sOsn = sPomOsn AndAlso sPak = sPomPak Then
                        Msg.Por("ImaKombArtSet", sRbr & i.ToString)
                        bPostoi = False
                        Exit For
                    End If
                End If
            Next
        End If

        ' On rejection both the editors and the grid cells for the base code and name are emptied,
        ' so no invalid value stays in the row.
        If Not bPostoi Then
            Me.txtImeArtOsn.Text = ""
            Me.txtSifArtOsn.Text = ""
            Me.lstStavki.Stavi("osn", Me.txtSifArtOsn.Text)
            Me.lstStavki.Stavi("imeosn", Me.txtImeArtOsn.Text)
            Return bPostoi
        ElseIf sOsn <> "" AndAlso iRed > 1 Then
            sPomPak = Me.lstStavki.Pole("pak", iRed - 1).Trim
            If Me.VekjeImaArt = DaNe.Ne AndAlso sPomPak <> "" Then
                Me.txtSifArtPak.Text = sPomPak
                Me.lstStavki.Stavi("pak", Me.txtSifArtPak.Text)
            End If
        End If

        Return bPostoi
    End Function

    ''' <summary>
    ''' Called on exit from the package cell of the current row. It rejects a package equal to the
    ''' row's own base article, a package that is the base article of any row, or a base/package
    ''' combination repeated in another row.
    ''' </summary>
    Private Function txtSifArtPak_Izlez() As Boolean
        ' се извршува при излез од колона само во редицата
        Dim iRed As Integer = Me.lstStavki.TekovnaRedica
        Dim i As Integer, sPomOsn As String, sPomPak As String
        Dim sOsn As String, sPak As String
        Dim iMaxRed As Integer = Me.lstStavki.BrojNaRedici
        Dim sRbr As String = resTek.GetStrRob("m-rbr") & ": "
        Dim bPostoi As Boolean = True

        sOsn = Me.txtSifArtOsn.Text
        sPak = Me.txtSifArtPak.Text

        ' 0 - prazen za sekoj slucaj ne treba da go bide
        If sOsn <> "" AndAlso sPak <> "" AndAlso sOsn = sPak Then
            Msg.Por("NemozeArtSet", sRbr & iRed.ToString)
            bPostoi = False
        End If

        If sOsn <> "" AndAlso bPostoi = True Then
            ' 1 - nov vnesen osnoven dali vekje postoi vo nekoj prethoden red vo drug pak
            For i = 1 To iMaxRed
                sPomOsn = Me.lstStavki.Pole("osn", i).Trim
                sPomPak = Me.lstStavki.Pole("pak", i).Trim
                If sPak <> "" AndAlso sPak = sPomOsn Then
                    bPostoi = False
                    Msg.Por("SetEdnArt", sRbr & i.ToString)
                    Exit For
                End If

                If i <> iRed AndAlso sOsn = sPomOsn AndAlso sPak = sPomPak Then
                    Msg.Por("ImaKombArtSet", sRbr & i.ToString)
                    bPostoi = False
                    Exit For
                End If
            Next
        End If

        ' On rejection only the package code and name are cleared; the base article stays in
        ' place.
        If Not bPostoi Then
            Me.txtImeArtPak.Text = ""
            Me.txtSifArtPak.Text = ""
            Me.lstStavki.Stavi("pak", Me.txtSifArtPak.Text)
            Me.lstStavki.Stavi("imepak", Me.txtImeArtPak.Text)
        End If

        Return bPostoi
    End Function

    Protected Overloads Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overloads Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is refused while a grid editor has focus and allowed while focus is in
    ''' the header.
    ''' </summary>
    Protected Overloads Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Prints the action currently shown, identified by the key field's text.
    ''' </summary>
    Protected Overloads Overrides Sub PecatiTekObjekt()
        IzvMater.PregAkciiPromo("P", Me.txtSifra.Text, "")
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one header field into MojAkc as soon as the control validates.
    ''' The grid rows are not written this way; they reach MojAkc only through ProveriStavki.
    ''' </summary>
    Private Sub txtAktivna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktivna.Validated
        MojAkc.Aktivna = txtAktivna.Text
    End Sub

    Private Sub txtDatumPoc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumPoc.Validated
        MojAkc.Datum_Poc = txtDatumPoc.Value
    End Sub

    Private Sub txtDatumKraj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumKraj.Validated
        MojAkc.Datum_Kraj = txtDatumKraj.Value
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojAkc.OpisAkcija = txtOpis.Text.Trim
    End Sub

    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        MojAkc.GrPat = Me.txtGPat.Text
    End Sub

    Private Sub lstSifra_Podelba_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifra_Podelba.Validated
        MojAkc.Sifra_Podelba = Me.lstSifra_Podelba.SelektiranaSifra.Trim
    End Sub

    ''' <summary>
    ''' Works only for a new record with a code already entered. It asks for another action's code
    ''' and loads that action through DrugPodigni, then sets the state back to DefiniranNov if the
    ''' load succeeded.
    ''' </summary>
    Private Sub cmdOdAkc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdAkc.Click
        Dim frm As NorrelorKojaAkc, pdo As Greski
        Dim bPostoi As Boolean

        If Me.txtSifra.Text <> "" AndAlso MojAkc.SostObj = SostDataObj.DefiniranNov Then
            frm = New NorrelorKojaAkc("a-qwe")
            frm.ShowDialog()

            ' The dialog's result is not checked; whatever text is in its field is used as the
            ' code to look up.
            bPostoi = MojAkc.DrugPodigni(frm.txtAkc.Text, PodigniOpcii.Postoecki, pdo)
            If Not bPostoi Then
                MsgBox("Ne postoi akcija " & frm.txtAkc.Text)
            Else
                MojAkc.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            End If
            frm.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Fixed menu keys for the left side menu; the empty strings sit between groups of keys.
    ''' </summary>
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komercusltip", "a-komercuslkup", "", "a-opst_usl_kom", "a-preg_kol_rab", "", "a-katasortlista", "", "a-vnes_akciipromo", "a-pregl_akcii", "a-prod_akcii_promo"}
    End Function

    Private Sub txtKolAkcPaket_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolAkcPaket.Validated
        ' Stores the planned package quantity as a decimal parsed from the text.
        Me.MojAkc.KolPlanAkc = Konv.ObjVoDec(txtKolAkcPaket.Text)
    End Sub

    Private Sub txtSifArtPakG_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArtPakG.Enter
        bBeseSifArtPakG = txtSifArtPakG.Text
    End Sub

    ''' <summary>
    ''' Runs after the form-level package article is edited. A change is allowed only while the
    ''' delivered quantity is zero or less; otherwise the old code and name are restored.
    ''' </summary>
    Private Sub txtSifArtPakG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArtPakG.Validated
        Dim i As Integer
        If bBeseSifArtPakG <> txtSifArtPakG.Text AndAlso MojAkc.KolIsporAkc <= 0 Then
            MojAkc.MozeIzmArtAkcPak = True
        End If
        If bBeseSifArtPakG <> txtSifArtPakG.Text AndAlso MojAkc.KolIsporAkc > 0 Then
            Msg.Por("nemoze-artakcpak")
            txtSifArtPakG.Text = bBeseSifArtPakG
            lblImeArtPakG.Text = BazaArtikl.ImeDaj(bBeseSifArtPakG)
        End If
        ' Every grid row that already has a package gets the current code and name, and rows
        ' without one stay empty. Example: rows with "A", "" and "A" become "B", "" and "B" after
        ' a change to "B".
        With Me.lstStavki
            For i = 1 To .BrojNaRedici
                If .Pole("pak", i).Trim <> "" Then
                    .Stavi("pak", i, txtSifArtPakG.Text)
                    .Stavi("imepak", i, BazaArtikl.ImeDaj(txtSifArtPakG.Text))
                End If
            Next

            .OsveziOdLista()
        End With
    End Sub

End Class
