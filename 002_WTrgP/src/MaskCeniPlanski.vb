''' <summary>
''' A form for editing a BazaCeniPlanski record: three header fields (a GrOrg code, a Vazi_Od date
''' and a one-character DanCena) and an editable grid of article code, name and price rows.
''' NacrtajEkran builds the layout, and the DodeliOdObj event handler fills the controls from
''' MojCeniPlanski. Each header field writes back to the object in its own Validated handler. The
''' grid reaches the object only when the base class calls DrugoProveriAkc, which packs the
''' non-blank rows into StavkiCeni. Focus events keep bGridAktiven current, and MozePreviewNavig
''' reads it to decide how paging keys are handled.
''' </summary>
Public Class MaskCeniPlanski
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event runs MojCeniPlanski_DodeliOdObj once
    ''' the field is assigned in the constructor.
    ''' </summary>
    Private WithEvents MojCeniPlanski As BazaCeniPlanski

    ''' <summary>
    ''' True while the article or price editor has focus, false after any header field or the
    ''' go-to-row box gets focus; read only by MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblSifGrOrg As New System.Windows.Forms.Label
    Private lblImeGrOrg As New System.Windows.Forms.Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)

    Private lblVazi_Od As New System.Windows.Forms.Label
    Private WithEvents txtVazi_Od As New DatumTextBox

    Private lblDanCena As New System.Windows.Forms.Label
    Private lblOpisDanCena As New System.Windows.Forms.Label
    Private WithEvents txtDanCena As New StrTextBox(1, "DN", False, GreskaProv)

    Private lblImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private WithEvents txtCena As New NumTextBox(System.Windows.Forms.HorizontalAlignment.Right, "0+")
    Private WithEvents lstCenGrOrg As NasLstEd
    ''' <summary>
    ''' Working copy of the price rows: filled from the object when the form is loaded, rebuilt from
    ''' the grid when the data is checked.
    ''' </summary>
    Private Stavki() As StavkiCeni
    Private sPoraka As String = ""

    'upravuvacki razgranuvanja
    Private WithEvents cmdPocNalog As New System.Windows.Forms.Button
    Private WithEvents cmdKrNalog As New System.Windows.Forms.Button
    Private lblOdiNaRed As New System.Windows.Forms.Label
    Private WithEvents txtOdiNaRed As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+")

    Public Sub New(ByVal LokObj As BazaCeniPlanski, ByVal AktMoznost As String)
        ' The object is handed to the base class and also kept in the typed field below, which is
        ' what attaches the event handler.
        MyBase.New(LokObj, False, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojCeniPlanski = LokObj
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Const cn_VECUBR As Integer = 11
        Dim fntLab As New System.Drawing.Font(TekProm.fontTek, cn_VECUBR)
        Dim fntTxt As New System.Drawing.Font(TekProm.fontTekNum, cn_VECUBR)
        Dim fntGrid As New System.Drawing.Font(TekProm.fontTekNum, cn_VECUBR)

        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-datvaziod", 10, lblVazi_Od, txtVazi_Od)
        DodPoleOpis("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)
        DodPoleOpis("p-cena_so_danok", 2, lblDanCena, txtDanCena, lblOpisDanCena, 15)
        lblOpisDanCena.Text = modPrv.resTek.GetStrRob("m-dod-dane")

        ZavrsiGroup(624)

        txtSifArt.Font = fntTxt
        lblImeArt.Font = fntLab
        txtCena.Font = fntTxt
        ' When P_KirLatImeArt is "L", the name cell switches to the numeric font but keeps its
        ' size.
        If TekParam.P_KirLatImeArt = "L" Then
            lblImeArt.Font = New Font(TekProm.fontTekNum, lblImeArt.Font.Size)
        End If

        NovBezGroup()

        ' The article and price editors declared above become the grid's in-place editors, and the
        ' name cell is marked read-only.
        lstCenGrOrg = New NasLstEd("cenpl", 30, 120, 610, 350, Nothing, True, fntGrid, fntLab)
        With lstCenGrOrg
            .PocniCrtanje()
            .SpecFontKoloni = True
            .MozeBrisenjeRed = True

            ' txtSifArt_Izlez is passed to the grid as the exit check for the article column; the
            ' name and price columns get none.
            .DodajKolona("art", modPrv.resTek.GetStrRob("p-art"), txtSifArt, 90, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", modPrv.resTek.GetStrRob("Ime"), lblImeArt, 330, True, Nothing)
            .DodajKolona("cena", modPrv.resTek.GetStrRob("m-cena"), txtCena, 130, False, Nothing)
            ' One empty row is added so the grid opens ready for input.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is the grid's row-change callback and always allows the move.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()

        End With
        ' The editor controls are added to the form as well as the grid.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstCenGrOrg, txtSifArt, _
        lblImeArt, txtCena})
        ZavrsiNovBezGroup()

        NacrtajKopcinja()

        txtSifGrOrg.DelOdKluc = True
        txtVazi_Od.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtOdiNaRed.Enter, AddressOf Pole_Enter
        AddHandler txtVazi_Od.Enter, AddressOf Pole_Enter
        AddHandler txtDanCena.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Always returns True, so no row change is ever refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtVazi_Od
        ' The form is widened by 90 pixels after load, and paging keys are turned off on the
        ' article editor.
        Me.Width += 90
        txtSifArt.MozePageUpDown = False
    End Sub

    ''' <summary>
    ''' Resets the object with Odnovo, then redraws everything from its fresh values, so a new entry
    ''' starts from whatever state Odnovo leaves.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojCeniPlanski.Odnovo()
        MojCeniPlanski_DodeliOdObj()

        If txtVazi_Od.Visible And txtVazi_Od.Enabled Then
            Me.ActiveControl = txtVazi_Od
        End If
    End Sub

    Private Sub MojCeniPlanski_DodeliOdObj() Handles MojCeniPlanski.DodeliOdObj
        txtSifGrOrg.Text = MojCeniPlanski.Sif_GrOrg
        txtVazi_Od.Value = MojCeniPlanski.Vazi_Od
        txtDanCena.Text = MojCeniPlanski.DanCena

        ' Stays -1 when the object has no rows, so the loop below adds nothing and the grid gets
        ' only the blank entry row.
        Dim iGrIzlez As Integer = -1
        With MojCeniPlanski
            If .StavkiCeni Is Nothing Then
                Stavki = Nothing
            Else
                ' The elements are copied into a new array, so resizing Stavki later does not
                ' resize the object's array.
                iGrIzlez = .StavkiCeni.GetUpperBound(0)
                ReDim Stavki(iGrIzlez)
                System.Array.Copy(.StavkiCeni, Stavki, iGrIzlez + 1)
            End If
        End With

        Dim iSt As Integer
        Dim liStr() As String
        With lstCenGrOrg
            .PocniCrtanje()
            .BrisiLista()
            For iSt = 0 To iGrIzlez
                ReDim liStr(2)
                liStr(0) = Stavki(iSt).Sifra
                liStr(1) = Stavki(iSt).Ime
                liStr(2) = CStr(Stavki(iSt).Iznos)
                .DodajRedica(liStr)
            Next
            ' A trailing blank row is always added after the loaded rows so the user can type a
            ' new article.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Always accepts, because ProveriStavki never returns False.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bRez As Boolean
        bRez = ProveriStavki()
        Return bRez
    End Function

    Private Function ProveriStavki() As Boolean
        Dim broj_stavki As Integer = lstCenGrOrg.BrojNaRedici
        Dim iSt As Integer

        ' Clears any earlier grid error and the first status panel before rebuilding the rows.
        GreskaProv.SetError(Me.lstCenGrOrg, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Sized one larger than the row count. Grid rows are 1-based, so grid row iSt + 1 is read
        ' for array slot iSt.
        ReDim Stavki(broj_stavki)

        ' With no grid rows, StavkiCeni on the object is left unchanged.
        If broj_stavki > 0 Then
            Dim lokIzlez As Integer = -1
            For iSt = 0 To broj_stavki - 1
                ' Rows with a blank article code are skipped and the rest are packed together.
                ' Example: with three rows and row 2 blank, rows 1 and 3 land in Stavki(0) and
                ' Stavki(1), and the array is then cut to two elements. Only Sifra and Iznos are
                ' filled.
                If lstCenGrOrg.Pole("art", iSt + 1).Trim <> "" Then
                    lokIzlez = lokIzlez + 1
                    Stavki(lokIzlez).Sifra = lstCenGrOrg.Pole("art", iSt + 1).Trim
                    Stavki(lokIzlez).Iznos = Konv.TxtVoDec(lstCenGrOrg.Pole("cena", iSt + 1))
                End If
            Next
            ' If every row was blank, lokIzlez is still -1 and this produces an empty array, which
            ' replaces the object's rows.
            ReDim Preserve Stavki(lokIzlez)
            MojCeniPlanski.StavkiCeni = Stavki

        End If
        Return True
    End Function

    'kopceto "Nov" vo navig momentalno e disabled-ano
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    'kopceto Dupliciraj vo pregled momentalno e disabled-ano
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    'vo GRID-ot dozvoleno DODADEN PainUp i PageDown
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Returns False while the grid editors have focus and True otherwise; bGridAktiven is set
        ' by the Enter handlers wired in DodajHandleri.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Three entries, the first one empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeni(2) As String
        sMeni(0) = ""
        sMeni(1) = "a-ceniplanski"
        sMeni(2) = "a-pregceniplan"
        Return sMeni
    End Function

    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrg.Validated
        ' A refused group code is cleared and focus goes back to it, and the cleared text is still
        ' written to the object on the next line.
        If ProvEdinstvena() = False Then
            txtSifGrOrg.Text = ""
            Me.ActiveControl = txtSifGrOrg
        End If
        MojCeniPlanski.Sif_GrOrg = txtSifGrOrg.Text
    End Sub

    Private Function ProvEdinstvena() As Boolean
        Dim GrOrg As New BazaGrOrg
        Dim rasp As Greski
        ' A group code that is not found passes the check. Only a loaded group whose ZaedPlanCeni
        ' is not "D" shows the message and returns False.
        If GrOrg.Podigni(txtSifGrOrg.Text, PodigniOpcii.Postoecki, rasp) Then
            If GrOrg.ZaedPlanCeni <> "D" Then
                Msg.Por("GrOrgZaedCeni")
                Return False
            End If
        End If
        GrOrg = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Runs when the user leaves the article cell. It returns False when the same trimmed code is
    ''' already on another row and shows the row number of the first match.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        Dim tekstIzl As String
        Dim iDupla As Integer
        tekstIzl = txtSifArt.Text.Trim
        If ProvIstiArt(tekstIzl, lstCenGrOrg.TekovnaRedica, iDupla) Then
            MsgBox("Artiklot go ima na poveke stavki: " & tekstIzl & ": Linija " & iDupla.ToString)

            Return False
        End If
        Return True
    End Function

    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        ' An empty code is never treated as a duplicate, so blank rows never clash.
        If wSifArt = "" Then Return False
        Dim iRed As Integer
        With lstCenGrOrg
            Dim sNasok As String
            For iRed = 1 To lstCenGrOrg.BrojNaRedici
                sNasok = .Pole("art", iRed).Trim
                If sNasok = wSifArt Then
                    ' The row being edited is skipped, so re-entering a row's own code does not
                    ' count as a duplicate.
                    If iRed <> NaKojaRedica Then
                        KadeDupla = iRed
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    Private Sub NacrtajKopcinja()
        ' The two buttons, the label and the go-to-row box sit in one row 7 pixels below the grid,
        ' at 0, 120, 240 and 360 pixels from this margin.
        Dim iMargina As Integer = 36

        With lstCenGrOrg
            cmdPocNalog.Location = New Point(iMargina, .Top + .Height + 7)
            cmdPocNalog.Size = New System.Drawing.Size(120, 22)
            cmdPocNalog.Text = modPrv.resTek.GetStrRob("cmd-od-poc")
            ' TabStop is off, so Tab moves through the data fields and skips these buttons.
            cmdPocNalog.TabStop = False
            cmdPocNalog.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            cmdPocNalog.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            cmdPocNalog.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.Controls.Add(cmdPocNalog)

            cmdKrNalog.Location = New Point(iMargina + 120, .Top + .Height + 7)
            cmdKrNalog.Size = New System.Drawing.Size(120, 22)
            cmdKrNalog.Text = modPrv.resTek.GetStrRob("cmd-na-kraj")
            cmdKrNalog.TabStop = False
            cmdKrNalog.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            cmdKrNalog.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            cmdKrNalog.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.Controls.Add(cmdKrNalog)

            lblOdiNaRed.Location = New Point(iMargina + 240, .Top + .Height + 7)
            lblOdiNaRed.Size = New System.Drawing.Size(120, 22)
            lblOdiNaRed.Text = modPrv.resTek.GetStrRob("odi-na-stavka")
            lblOdiNaRed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            lblOdiNaRed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            lblOdiNaRed.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            lblOdiNaRed.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            Me.Controls.Add(lblOdiNaRed)

            txtOdiNaRed.Location = New Point(iMargina + 360, .Top + .Height + 7)
            txtOdiNaRed.Size = New System.Drawing.Size(60, 22)
            txtOdiNaRed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Controls.Add(txtOdiNaRed)

        End With

    End Sub

    ''' <summary>
    ''' Jumps to the article cell of grid row 1.
    ''' </summary>
    Private Sub cmdPocNalog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPocNalog.Click
        With lstCenGrOrg
            .OdiNaRedicaKolona(1, "art")
        End With
    End Sub

    Private Sub cmdKrNalog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKrNalog.Click
        OdiNaPrvaPraznaStavka()
    End Sub

    Private Sub OdiNaPrvaPraznaStavka()
        Dim iRed As Integer
        Dim iPosledna As Integer = lstCenGrOrg.BrojNaRedici
        Dim iPraznaRes As Integer = -1
        ' Despite its name, this finds the last row with an article code, not the first empty one.
        ' Example: with five rows and rows 1 to 3 filled, it goes to row 4; with all five filled,
        ' row 6 is added first.
        For iRed = 1 To iPosledna
            If lstCenGrOrg.Pole("art", iRed).Trim <> "" Then iPraznaRes = iRed
        Next

        ' When no row has an article code, iPraznaRes stays -1 and nothing happens.
        If iPraznaRes > 0 Then
            If iPraznaRes = lstCenGrOrg.BrojNaRedici Then
                lstCenGrOrg.DodajRedica()
            End If
            lstCenGrOrg.OdiNaRedicaKolona(iPraznaRes + 1, "art")
        End If
    End Sub

    Private Sub txtOdiNaRed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdiNaRed.Validated
        Dim iOdiNaRed As Integer = Konv.TxtVoInt(txtOdiNaRed.Text)
        ' Only rows 1 to BrojNaRedici are accepted. With 10 rows, 1 to 10 work and anything
        ' else is ignored.
        If iOdiNaRed > 0 AndAlso iOdiNaRed <= lstCenGrOrg.BrojNaRedici Then
            lstCenGrOrg.OdiNaRedicaKolona(iOdiNaRed, "art")
        End If
        ' The box is always cleared and focus goes to the article editor, even when the number was
        ' rejected.
        txtOdiNaRed.Text = ""
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' The date and DanCena values go to the object as soon as each field passes validation, not
    ''' when the form is checked.
    ''' </summary>
    Private Sub txtVazi_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVazi_Od.Validated
        MojCeniPlanski.Vazi_Od = txtVazi_Od.Value
    End Sub

    Private Sub txtDanCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanCena.Validated
        MojCeniPlanski.DanCena = txtDanCena.Text
    End Sub
End Class
