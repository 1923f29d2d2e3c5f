''' <summary>
''' Edits one route-for-date document: a traveller code, a date and a grid of stops, each stop
''' holding a customer, an object and an address. Data enters the grid from the bound
''' BazaRutiZaDatum through its DodeliOdObj event. Data goes back to that object from the grid when
''' the base form calls DrugoProveriAkc. Focus handlers record whether the grid or a header field
''' was entered last, which decides whether preview navigation is offered. Two buttons replace the
''' grid rows with the stops of another saved date route or route plan, but only while the current
''' document is neither loaded from the database nor undefined.
''' </summary>
Public Class MaskRutiZaDatum

    ''' <summary>
    ''' True after a grid editor gets focus and False after a header field does; MozePreviewNavig
    ''' reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private bImaDaOdisNaLin As Integer = 0

    ''' <summary>
    ''' Working copy of the stops, filled from the bound object in MojrutiZaDatum_DodeliOdObj and
    ''' rebuilt from the grid in ProveriStavki.
    ''' </summary>
    Private Stavki() As RutiPlan
    Private sPoraka As String = ""

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on MojrutiZaDatum_DodeliOdObj is hooked when the
    ''' field is assigned.
    ''' </summary>
    Private WithEvents MojRutiZaDatum As BazaRutiZaDatum

    ''' <summary>
    ''' The same object goes to the base form and to MojRutiZaDatum; assigning the field after
    ''' InitializeComponent attaches the DodeliOdObj handler.
    ''' </summary>
    Sub New(ByVal LokObj As BazaRutiZaDatum, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojRutiZaDatum = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim MaskFont As Integer = 10
        Dim fontNum As New Font(TekProm.fontTekNum, MaskFont)
        Dim font As New Font(TekProm.fontTek, MaskFont)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-", 550, "Tahoma", 9, 840)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPole("datum", 8, lblDatum, txtDatum)
        DodPoleOpis("m-patnik", 8, lblSifra_Pat, txtSifra_Pat, lblIme_Pat, 30)

        ' Six columns; only the two code columns get exit routines, which look up names and
        ' addresses when the cell is left.
        lstRutiPlan = New NasLstEd("RutiPlan", 15, 125, 800, 270, Nothing, True, fontNum, font)
        With lstRutiPlan
            .PocniCrtanje()
            .DodajKolona("rbr", resTek.GetString("m-rbr"), txtRbr, 0, True, Nothing)
            .DodajKolona("sifkup", resTek.GetString("m-komint"), txtSifra_Kup, 70, False, AddressOf txtSifra_Kup_Izlez)
            .DodajKolona("imekup", resTek.GetString("m-ime"), txtImeKup, 200, True, Nothing)
            .DodajKolona("sifobj", resTek.GetString("m-obj"), txtSifra_Obj, 70, False, AddressOf txtSifra_Obj_Izlez)
            .DodajKolona("imeobj", resTek.GetString("m-ime"), txtImeObj, 150, True, Nothing)
            .DodajKolona("adresa", resTek.GetString("m-adresa"), txtAdresa, 200, True, Nothing)
            ' Adds an empty trailing row for new entries; every later rebuild of the grid also
            ' ends with one.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs each time the cursor moves to another grid row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Hooked after the columns are drawn, because the handlers attach to the column editor
            ' text boxes.
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With

        ZavrsiGroup(624)

        ' The column editor text boxes are also added to the form's Controls.
        Controls.AddRange(New Control() {lstRutiPlan, txtRbr, txtSifra_Kup, txtImeKup, _
            txtSifra_Obj, txtImeObj, txtAdresa})

        txtSifra_Pat.DelOdKluc = True
        txtDatum.DelOdKluc = True

        'Krajot na starite kontroli

        cmdPrevzDrRutaZaDatum.Location = New System.Drawing.Point(650, 25)
        cmdPrevzDrRutaZaDatum.Size = New System.Drawing.Size(120, 35)
        cmdPrevzDrRutaZaDatum.Text = resTek.GetStrRob("cmd-prevzdrrutazadatum")
        ' TabStop is off, so tabbing through the form skips both copy buttons.
        cmdPrevzDrRutaZaDatum.TabStop = False
        cmdPrevzDrRutaZaDatum.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmdPrevzDrRutaZaDatum.FlatStyle = System.Windows.Forms.FlatStyle.System
        cmdPrevzDrRutaZaDatum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Controls.Add(cmdPrevzDrRutaZaDatum)

        cmdPrevzDrRutaPlan.Location = New System.Drawing.Point(650, 70)
        cmdPrevzDrRutaPlan.Size = New System.Drawing.Size(120, 35)
        cmdPrevzDrRutaPlan.Text = resTek.GetStrRob("cmd-prevzdrrutazaplan")
        cmdPrevzDrRutaPlan.TabStop = False
        cmdPrevzDrRutaPlan.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmdPrevzDrRutaPlan.FlatStyle = System.Windows.Forms.FlatStyle.System
        cmdPrevzDrRutaPlan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Controls.Add(cmdPrevzDrRutaPlan)

    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven and grid code editors set it; the name and address editors
    ''' are not hooked, so focus there leaves the flag unchanged.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter
        AddHandler txtDatum.Enter, AddressOf Pole_Enter

        AddHandler txtRbr.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Obj.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Ignores the row index, makes the bound object run ForsCepnat, and always allows the move by
    ''' returning True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojRutiZaDatum.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatum
    End Sub

    ''' <summary>
    ''' Resets the bound object, then calls the fill routine directly to redraw the form, and
    ''' focuses the date only if it can take focus.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojRutiZaDatum.Odnovo()

        MojrutiZaDatum_DodeliOdObj()

        If txtDatum.Visible And txtDatum.Enabled Then Me.ActiveControl = txtDatum
    End Sub

    ''' <summary>
    ''' Copies the header fields, then copies the object's stops into the local array. When the
    ''' object holds no stops, UBound is -1, so ReDim gives an empty array and Array.Copy copies
    ''' zero elements.
    ''' </summary>
    Private Sub MojrutiZaDatum_DodeliOdObj() Handles MojRutiZaDatum.DodeliOdObj
        With MojRutiZaDatum
            txtSifra_Pat.Text = .Sifra_Pat
            txtDatum.Value = .Datum

            Dim UBStavki As Integer = UBound(.Stavki)

            ReDim Stavki(UBStavki)
            Array.Copy(.Stavki, Stavki, UBStavki + 1)
        End With

        With lstRutiPlan
            .PocniCrtanje()
            .BrisiLista()

            Dim i As Integer
            ' One grid row per stop, plus the empty trailing row; the no-focus variants keep the
            ' load from moving focus into the grid.
            For i = 0 To UBound(Stavki)
                Dim Niza(5) As String
                Niza(0) = Stavki(i).Rbr
                Niza(1) = Stavki(i).Sifra_Kup
                Niza(2) = Stavki(i).ImeKup
                Niza(3) = Stavki(i).Sifra_Obj
                Niza(4) = Stavki(i).ImeObj
                Niza(5) = Stavki(i).Adresa

                .DodajRedica(Niza)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim dRet As Boolean = ProveriStavki()

        Return dRet
    End Function

    ''' <summary>
    ''' Rebuilds Stavki from the grid. Rows are read with a 1-based index, so Pole uses i + 1. Rows
    ''' with a blank customer code are dropped, and Rbr is renumbered without gaps. For example,
    ''' codes "A", "", "B" give BrRed 3, an array of size 4 and a final iBr of 1. ReDim Preserve
    ''' then leaves two stops, numbered "1" and "2". If every row is blank, iBr stays -1 and the
    ''' array ends empty. Always returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrRed As Integer = lstRutiPlan.BrojNaRedici
        Dim i As Integer, iBr As Integer

        Dim DeklBanki As Decimal = 0

        ' Clears any error mark left on the grid and the status text before the rows are read.
        GreskaProv.SetError(lstRutiPlan, "")
        oForm.staPrv.Panels(0).Text = ""

        ReDim Stavki(-1)
        If BrRed > 0 Then
            ReDim Stavki(BrRed)
            iBr = -1
            For i = 0 To BrRed - 1
                Dim SifPlac As String = lstRutiPlan.Pole("sifkup", i + 1).Trim

                If SifPlac <> "" Then
                    iBr = iBr + 1

                    Stavki(iBr).Rbr = (iBr + 1).ToString
                    Stavki(iBr).Sifra_Kup = SifPlac
                    Stavki(iBr).ImeKup = lstRutiPlan.Pole("imekup", i + 1).Trim
                    Stavki(iBr).Sifra_Obj = lstRutiPlan.Pole("sifobj", i + 1)
                    Stavki(iBr).ImeObj = lstRutiPlan.Pole("imeobj", i + 1)
                    Stavki(iBr).Adresa = lstRutiPlan.Pole("adresa", i + 1)
                End If

            Next i
            ReDim Preserve Stavki(iBr)
        End If

        MojRutiZaDatum.Stavki = Stavki

        Return True
    End Function

    ''' <summary>
    ''' Turns off the navigation and preview buttons for this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is offered only when focus last entered a header field rather than a grid
    ''' code editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Header edits reach the bound object only when the field's validation succeeds.
    ''' </summary>
    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        MojRutiZaDatum.Sifra_Pat = txtSifra_Pat.Text
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojRutiZaDatum.Datum = txtDatum.Value
    End Sub

    ''' <summary>
    ''' F12 opens a picker over KOBJEKTI, filtered by the customer code in the current row. If the
    ''' returned code contains a space after its first character, only the text after the first
    ''' space is kept; for example, "12 5" becomes "5". The picker is disposed once both values have
    ''' been read.
    ''' </summary>
    Private Sub txtSifra_Obj_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifra_Obj.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim MaticOdb As New frmMatic("KOBJEKTI", txtSifra_Kup.Text, "S")
            MaticOdb.ShowDialog()

            Dim SifObj As String = MaticOdb.Odbrano
            Dim ImeObj As String = MaticOdb.Ime
            MaticOdb.Dispose()

            If SifObj <> "" Then
                Dim iind As Integer = SifObj.IndexOf(" ")
                If iind > 0 Then SifObj = SifObj.Substring(iind + 1)
                txtSifra_Obj.Text = SifObj.Trim
                txtImeObj.Text = ImeObj
            End If
        End If
    End Sub

    ''' <summary>
    ''' A non-empty object code whose Konv.ObjVoInt value is below 32768 is looked up together with
    ''' the customer code. If found, the name and address are overwritten only with non-empty
    ''' values. If not found, the code and name are cleared and the exit is refused. Any other code,
    ''' such as "40000", only clears the name and is accepted.
    ''' </summary>
    Private Function txtSifra_Obj_Izlez() As Boolean
        Dim Bo As New BazaKObj
        Dim Gr As Greski

        If txtSifra_Obj.Text <> "" And Konv.ObjVoInt(txtSifra_Obj.Text) < 32768 Then
            If Bo.Podigni(txtSifra_Kup.Text, txtSifra_Obj.Text, PodigniOpcii.Postoecki, Gr) Then
                If Bo.ImeObj <> "" Then
                    txtImeObj.Text = Bo.ImeObj
                End If
                If Bo.Adresa <> "" Then
                    txtAdresa.Text = Bo.Adresa
                End If
                Return True
            Else
                txtSifra_Obj.Clear()
                txtImeObj.Clear()
                Return False
            End If
        Else
            txtImeObj.Clear()
            Return True
        End If
    End Function

    ''' <summary>
    ''' An empty customer code is accepted without a lookup. A found customer always overwrites the
    ''' address, even with an empty one. A missing customer clears the address and refuses the exit.
    ''' The customer name cell is not filled here.
    ''' </summary>
    Private Function txtSifra_Kup_Izlez() As Boolean
        Dim Bo As New BazaKomint
        Dim Gr As Greski

        If txtSifra_Kup.Text <> "" Then
            If Bo.Podigni(txtSifra_Kup.Text, PodigniOpcii.Postoecki, Gr) Then
                txtAdresa.Text = Bo.Adresa
                Return True
            Else
                txtAdresa.Clear()
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Private Sub cmdPrevzDrRutaZaDatum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzDrRutaZaDatum.Click
        PrevzOdRutaZaDatum()
    End Sub

    ''' <summary>
    ''' Refused for documents loaded from the database or not yet defined. Otherwise it asks for a
    ''' traveller and a date and loads that saved route. It then replaces all grid rows with the
    ''' route's stops. The bound object's stops change only when ProveriStavki later runs.
    ''' </summary>
    Public Sub PrevzOdRutaZaDatum()
        If MojRutiZaDatum.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Return
        End If
        If MojRutiZaDatum.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Return
        End If

        Dim SifPat As String = ""
        ' The date prompt starts at today.
        Dim Datum As Date = Date.Today
        Dim DenOdn As String = ""

        If Not Izbor.OpciiDat("prevz-dok", "patnik", SifPat, "Patnici", 4, _
                        "datum", Datum, 8) Then
            MsgBox("Ne izbra nisto")
            Return
        End If

        Dim bzRutaZaDatum As New BazaRutiZaDatum
        bzRutaZaDatum.Sifra_Pat = SifPat
        bzRutaZaDatum.Datum = Datum

        Dim Gr As Greski
        If Not bzRutaZaDatum.Podigni(PodigniOpcii.Postoecki, Gr) Then
            MsgBox("Rutata ne postoi")
            Return
        End If

        With lstRutiPlan
            .PocniCrtanje()
            .BrisiLista()

            Dim i As Integer
            For i = 0 To UBound(bzRutaZaDatum.Stavki)
                Dim Niza(5) As String
                Niza(0) = bzRutaZaDatum.Stavki(i).Rbr
                Niza(1) = bzRutaZaDatum.Stavki(i).Sifra_Kup
                Niza(2) = bzRutaZaDatum.Stavki(i).ImeKup
                Niza(3) = bzRutaZaDatum.Stavki(i).Sifra_Obj
                Niza(4) = bzRutaZaDatum.Stavki(i).ImeObj
                Niza(5) = bzRutaZaDatum.Stavki(i).Adresa

                .DodajRedica(Niza)
            Next
            .DodajRedica()
            ' Unlike the load handler, the focusing variants are used here.
            .ZavrsiCrtanje()
            .Pocni()
        End With

    End Sub

    Private Sub cmdPrevzDrRuta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzDrRutaPlan.Click
        PrevzOdRutaPlan()
    End Sub

    ''' <summary>
    ''' Same guards and grid refill as PrevzOdRutaZaDatum. It also asks for a day of the week, and
    ''' the plan is loaded by traveller, start date and that day.
    ''' </summary>
    Public Sub PrevzOdRutaPlan()
        If MojRutiZaDatum.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Return
        End If
        If MojRutiZaDatum.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Return
        End If

        Dim SifPat As String = ""
        Dim Datum As Date = Date.Today
        Dim DenOdn As String = ""

        If Not Izbor.Opcii("prevz-dok", "patnik", SifPat, "Patnici", 4, _
                        "datum", Datum, 8, _
                        "prevz-ruta-den", DenOdn, 4) Then
            MsgBox("Ne izbra nisto")
            Return
        End If

        Dim bzRutaPlan As New BazaRutiPlan
        bzRutaPlan.Sifra_Pat = SifPat
        bzRutaPlan.Datum_Od = Datum
        bzRutaPlan.DenOdNedela = DenOdn

        Dim Gr As Greski
        If Not bzRutaPlan.Podigni(PodigniOpcii.Postoecki, Gr) Then
            MsgBox("Rutata ne postoi")
            Return
        End If

        With lstRutiPlan
            .PocniCrtanje()
            .BrisiLista()

            Dim i As Integer
            For i = 0 To UBound(bzRutaPlan.Stavki)
                Dim Niza(5) As String
                Niza(0) = bzRutaPlan.Stavki(i).Rbr
                Niza(1) = bzRutaPlan.Stavki(i).Sifra_Kup
                Niza(2) = bzRutaPlan.Stavki(i).ImeKup
                Niza(3) = bzRutaPlan.Stavki(i).Sifra_Obj
                Niza(4) = bzRutaPlan.Stavki(i).ImeObj
                Niza(5) = bzRutaPlan.Stavki(i).Adresa

                .DodajRedica(Niza)
            Next
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
    End Sub

    ''' <summary>
    ''' Three left-menu entries; the first is an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim SpecProcLevo(2) As String

        SpecProcLevo(0) = ""
        SpecProcLevo(1) = "a-katart"
        SpecProcLevo(2) = "a-pregart"

        Return SpecProcLevo
    End Function


End Class
