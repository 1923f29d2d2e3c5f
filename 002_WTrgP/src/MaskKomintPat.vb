''' <summary>
''' Edits a BazaKomintPat record: a header code in txtSifPat plus a list of customer and object
''' pairs in a four-column grid. Data goes from the object into the grid through
''' MojKomintPat_DodeliOdObj, which runs on the object's DodeliOdObj event and from OdPocetok after
''' Odnovo. It goes back through ProveriStavki, called by the save check DrugoProveriAkc, and
''' through txtSifPat's Validated handler for the header code. NacrtajEkran builds the grid before
''' NacrtajKopcinja places buttons under it, and bGridAktiven, set by Enter handlers, tracks whether
''' focus is in a grid editor.
''' </summary>
Public Class MaskKomintPat

    Private WithEvents MojKomintPat As BazaKomintPat
    ''' <summary>
    ''' True while focus is in one of the grid's cell editors and False in the header code or
    ''' row-jump box; MozePreviewNavig returns its opposite.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Working copy of the grid rows, kept apart from MojKomintPat.KomintPat until ProveriStavki
    ''' assigns it back.
    ''' </summary>
    Private Patnik() As BazaKomintPat.sKomintPat
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaKomintPat, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MojKomintPat = LokObj
    End Sub
    ''' <summary>
    ''' The order matters here: the grid must be created and sized before NacrtajKopcinja, which
    ''' positions its controls from the grid's Top and Height.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim nVelFont As Integer = 12
        Dim oFontic As New System.Drawing.Font(fontTek, nVelFont)
        Dim oFonticAlign As System.Drawing.Font
        Dim oFonticNum As New System.Drawing.Font(fontTekNum, nVelFont)
        oFonticAlign = New System.Drawing.Font(fontTekNum, CSng(nVelFont))
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-CenGrOrg", 570, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Gusta)
        DodPoleOpisMe("p-komerc", 6, lblSifPat, txtSifPat, lblImePat, 30)
        txtSifKup.Font = oFonticNum : lblImeKup.Font = oFontic : lblImeObj.Font = oFontic
        txtSifObj.Font = oFonticNum

        NovBezGroup()
        lstKupObj = New NasLstEd("cengr", 30, 75, 610, 350, Nothing, True, oFonticAlign, oFontic)
        With lstKupObj
            .PocniCrtanje() : .SpecFontKoloni = True : .MozeBrisenjeRed = True
            .DodajKolona("komint", resTek.GetStrRob("komint"), txtSifKup, 100, False, Nothing)
            .DodajKolona("imekomint", resTek.GetStrRob("Ime"), lblImeKup, 200, True, Nothing)
            ' Only the object column has an exit check (txtSifObj_Izlez); the two name columns are
            ' passed True where the code columns get False.
            .DodajKolona("obj", resTek.GetStrRob("m-obj"), txtSifObj, 100, False, AddressOf txtSifObj_Izlez)
            .DodajKolona("imeobj", resTek.GetStrRob("Ime"), lblImeObj, 200, True, Nothing)
            ' Starts the grid with one empty row so there is always a line to type into.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstKupObj, txtSifKup, lblImeKup, txtSifObj, lblImeObj})
        ZavrsiNovBezGroup()
        NacrtajKopcinja()
        txtSifPat.DelOdKluc = True
    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifPat.Enter, AddressOf Pole_Enter
        AddHandler txtOdiNaRed.Enter, AddressOf Pole_Enter
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter1
        AddHandler txtSifObj.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Registered as the grid's row-change callback; returning True means a move to another row is
    ''' never refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean ' Odime od Grida
        Return True
    End Function
    ''' <summary>
    ''' Runs when the form is first shown: focus goes to the header code, the form is widened by 90
    ''' pixels, and PageUp/PageDown are turned off in the customer code editor.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad() 'Prv load Shown 
        ActiveControl = txtSifPat
        Width += 90
        txtSifKup.MozePageUpDown = False
    End Sub
    ''' <summary>
    ''' Resets the object and then refills the screen from it directly, without waiting for its
    ''' DodeliOdObj event.
    ''' </summary>
    Protected Overrides Sub OdPocetok() ' Klik na Novo ili pri otvoranje maska
        MojKomintPat.Odnovo()
        MojKomintPat_DodeliOdObj()
        If txtSifPat.Visible And txtSifPat.Enabled Then ActiveControl = txtSifPat
    End Sub
    Private Sub MojKomintPat_DodeliOdObj() Handles MojKomintPat.DodeliOdObj
        ' UBndRed stays -1 when the object has no list, so the fill loop below runs zero times and
        ' only the blank row is added.
        Dim i As Integer, UBndRed As Integer = -1
        Dim sRedica() As String
        txtSifPat.Text = MojKomintPat.Sifra_Pat
        With MojKomintPat
            If .KomintPat Is Nothing Then
                Patnik = Nothing
            Else
                UBndRed = UBound(.KomintPat)
                ' Copies into a separate array so grid edits do not reach the object's array until
                ' ProveriStavki assigns it.
                ReDim Patnik(UBndRed) : Array.Copy(.KomintPat, Patnik, UBndRed + 1)
            End If
        End With

        With lstKupObj
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To UBndRed
                ReDim sRedica(3)
                sRedica(0) = Patnik(i).Sifra_Kup : sRedica(1) = Patnik(i).ImeKup
                ' The object code goes through CStr because the grid row holds only strings.
                sRedica(2) = CStr(Patnik(i).Sifra_Obj) : sRedica(3) = Patnik(i).ImeObj

                .DodajRedica(sRedica)
            Next
            ' A trailing blank row is added after the loaded ones for new entries; ProveriStavki
            ' skips it because its customer code is empty.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus() : .PocniBezFokus()
        End With

    End Sub
    ''' <summary>
    ''' Always succeeds, since ProveriStavki returns True in every case.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean 'Treba da se snimi vo bazata.
        Dim bOK As Boolean
        bOK = ProveriStavki()
        Return bOK
    End Function
    ''' <summary>
    ''' Collects every grid row with a non-blank customer code into Patnik, in grid order, and hands
    ''' the array to the object. For example, three rows with customer codes "A", "" and "B" give
    ''' Patnik(0) = A and Patnik(1) = B, and ReDim Preserve trims it to two entries. When no row has
    ''' a code, k stays -1 and the object gets an empty array.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim sSifKup As String
        Dim nUbndRedica = lstKupObj.BrojNaRedici
        ' Clears any earlier error mark on the grid and the status panel text before the rows are
        ' rebuilt.
        GreskaProv.SetError(lstKupObj, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Patnik(nUbndRedica)
        ' With zero rows the object's list is left as it was, since the assignment is inside this
        ' block.
        If nUbndRedica > 0 Then
            Dim k As Integer = -1
            For i = 0 To nUbndRedica - 1
                ' Grid rows are 1-based in Pole, hence i + 1 against the 0-based loop.
                sSifKup = lstKupObj.Pole("komint", i + 1).Trim
                If sSifKup <> "" Then
                    k += 1
                    Patnik(k).Sifra_Kup = lstKupObj.Pole("komint", i + 1).Trim
                    Patnik(k).ImeKup = lstKupObj.Pole("imekomint", i + 1).Trim
                    Patnik(k).Sifra_Obj = lstKupObj.Pole("obj", i + 1).Trim
                    Patnik(k).ImeObj = lstKupObj.Pole("imeobj", i + 1).Trim

                End If
            Next
            ReDim Preserve Patnik(k) : MojKomintPat.KomintPat = Patnik
        End If
        Return True
    End Function
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean

        ' Preview navigation is offered only while focus is outside the grid's cell editors.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If

    End Function
    Protected Overrides Function DefMeniLevo() As String()
        ' Eight entries, matching the array bound of 7.
        Dim sMeni() As String = New String(7) {"a-katart", "a-pregart", "", "a-sostav", "a-pr_sostav", "", "a-gsostav", "a-pregl_norm_gorged"}
        DefMeniLevo = sMeni
    End Function

    Private Sub txtSifPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPat.Validated
        ' The header code reaches the object only when the box is validated, not on each
        ' keystroke.
        MojKomintPat.Sifra_Pat = txtSifPat.Text
    End Sub
    ''' <summary>
    ''' Exit check for the object column: a non-blank code is looked up with the row's customer
    ''' code, and on success the object name is shown. Returning False when the lookup fails; an
    ''' empty code always passes.
    ''' </summary>
    Private Function txtSifObj_Izlez() As Boolean
        Dim OK As Boolean = True
        Dim sSif As String = txtSifObj.Text.Trim
        If sSif <> "" Then
            Dim oObj As New BazaKObj
            With oObj
                If .Podigni(txtSifKup.Text, sSif, PodigniOpcii.siObjekt) = OK Then
                    lblImeObj.Text = .ImeObj
                Else
                    Return False
                End If
            End With
        End If
        Return True
    End Function

    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim wSifArtKontrol As String
        If wSifArt = "" Then Return False
        With lstKupObj
            For i As Integer = 1 To lstKupObj.BrojNaRedici
                wSifArtKontrol = .Pole("art", i)
                If wSifArtKontrol = wSifArt AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If
            Next
        End With
        Return False
    End Function
    Private Sub NacrtajKopcinja()
        Dim ovaVistina As Boolean
        Dim nLeft As Integer = 36
        Dim ovaMala As New Size(120, 22)
        With lstKupObj
            cmdPocNalog.Location = New System.Drawing.Point(nLeft, .Top + .Height + 7)
            cmdPocNalog.Size = (ovaMala)
            cmdPocNalog.Text = resTek.GetStrRob("cmd-od-poc")
            cmdPocNalog.TabStop = ovaVistina
            cmdPocNalog.BackColor = Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            cmdPocNalog.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            cmdPocNalog.TextAlign = ContentAlignment.MiddleCenter
            Me.Controls.Add(cmdPocNalog)
            cmdKrNalog.Location = New System.Drawing.Point(nLeft + 120, .Top + .Height + 7)
            cmdKrNalog.Size = (ovaMala)
            cmdKrNalog.Text = resTek.GetStrRob("cmd-na-kraj")
            cmdKrNalog.TabStop = ovaVistina
            cmdKrNalog.BackColor = Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            cmdKrNalog.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            cmdKrNalog.TextAlign = ContentAlignment.MiddleCenter
            Me.Controls.Add(cmdKrNalog)

            lblOdiNaRed.Location = New System.Drawing.Point(nLeft + 240, .Top + .Height + 7)
            lblOdiNaRed.Size = (ovaMala)
            lblOdiNaRed.Text = resTek.GetStrRob("odi-na-stavka")
            lblOdiNaRed.BorderStyle = BorderStyle.FixedSingle : lblOdiNaRed.TextAlign = ContentAlignment.MiddleRight
            lblOdiNaRed.BackColor = Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte)) : lblOdiNaRed.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            Me.Controls.Add(lblOdiNaRed)

            txtOdiNaRed.Location = New System.Drawing.Point(nLeft + 360, .Top + .Height + 7)
            txtOdiNaRed.Size = New System.Drawing.Size(60, 22)
            txtOdiNaRed.BorderStyle = BorderStyle.FixedSingle
            Me.Controls.Add(txtOdiNaRed)
        End With
    End Sub
    ''' <summary>
    ''' Jumps to the customer code cell of row 1.
    ''' </summary>
    Private Sub cmdPocNalog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPocNalog.Click
        lstKupObj.OdiNaRedicaKolona(1, "komint")
    End Sub
    Private Sub cmdKrNalog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKrNalog.Click
        OdiNaPrvaPraznaStavka()
    End Sub
    ''' <summary>
    ''' Finds the last row whose customer code is filled and moves to the row after it, adding a row
    ''' if that was the final one. With four rows and codes in rows 1 and 3, it lands on row 4; if
    ''' no row has a code, focus does not move.
    ''' </summary>
    Private Sub OdiNaPrvaPraznaStavka()
        Dim i, nUBndRed, nOdNaPrazna As Integer
        nUBndRed = lstKupObj.BrojNaRedici
        nOdNaPrazna = -1

        For i = 1 To nUBndRed
            If lstKupObj.Pole("komint", i).Trim <> "" Then
                nOdNaPrazna = i
            End If
        Next

        If nOdNaPrazna > 0 Then
            If nOdNaPrazna = lstKupObj.BrojNaRedici Then
                lstKupObj.DodajRedica()
            End If
            lstKupObj.OdiNaRedicaKolona(nOdNaPrazna + 1, "komint")
        End If
    End Sub
    Private Sub txtOdiNaRed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdiNaRed.Validated
        Dim i As Integer = TxtVoInt(txtOdiNaRed.Text)
        ' Only rows 1 to BrojNaRedici are accepted. With 5 rows, 1 to 5 jump, and any other
        ' value only clears the box.
        If i > 0 AndAlso i <= lstKupObj.BrojNaRedici Then
            lstKupObj.OdiNaRedicaKolona(i, "komint")
        End If
        ' The box is always emptied afterwards and focus returns to the customer code editor,
        ' whether or not a jump happened.
        txtOdiNaRed.Text = ""
        ActiveControl = txtSifKup
    End Sub
    Private Sub TxtSifObj_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifObj.KeyDown
        If e.KeyCode = Keys.F12 Then
            ' F12 opens a picker dialog filtered by the current customer code.
            Dim oMatic As New frmMatic("KOBJEKTI", txtSifKup.Text, "S")
            oMatic.ShowDialog()
            Dim sRez As String = oMatic.Odbrano
            oMatic.Dispose()
            If sRez <> "" Then
                ' Keeps only the text after the first space when that space is not at the start;
                ' "ABC 12" becomes "12".
                Dim parv As Integer = sRez.IndexOf(" ")
                If parv > 0 Then
                    sRez = sRez.Substring(parv + 1)
                End If
                txtSifObj.Text = sRez.Trim
                ' Sends Enter to the focused control, as if the user had pressed it after typing
                ' the code.
                SendKeys.Send(Chr(13))
            End If
        End If
    End Sub
    Protected Overrides Sub CistPregled()
        ' Passes the header code on screen, not the one last written to the object.
        IzvEdnost.PregKomintPat("G", txtSifPat.Text)
    End Sub
End Class
