''' <summary>
''' Edits one BazaRutiPlan object through three header fields (Sifra_Pat, Datum_Od, DenOdNedela) and
''' a grid of rows, each holding a Sifra_Kup and a Sifra_Obj with their names and address.
''' MojrutiPlan_DodeliOdObj copies the object into the controls, and it runs both from the object's
''' DodeliOdObj event and from OdPocetok. Going the other way, each header field's Validated handler
''' writes its value back at once, while ProveriStavki rebuilds Stavki from the grid when
''' DrugoProveriAkc runs. NacrtajEkran must run first, because it creates lstRutiPlan and its column
''' editors. PrevzOdDok replaces the grid rows with the rows of another stored plan.
''' </summary>
Public Class MaskRutiPlan
    Inherits MaskOpst

    Private WithEvents MojRutiPlan As BazaRutiPlan
    Private WithEvents lstRutiPlan As NasLstEd

    ''' <summary>
    ''' Set to True when focus enters one of the grid editors and to False when it enters a header
    ''' field; MozePreviewNavig refuses preview navigation while it is True.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bImaDaOdisNaLin As Int32 = 0
    Private GreskaProv As New ErrorProvider

    Private lblSifra_Pat As New Label
    Private lblIme_Pat As New Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", lblIme_Pat, GreskaProv, False)
    Private lblDenOdNedela As New Label
    Private lblDodDenOdNedela As New Label
    Private WithEvents txtDenOdNedela As New StrTextBox(1, "1234567", False, GreskaProv)
    Private lblDatum_Od As New Label
    Private WithEvents txtDatum_Od As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    ''' <summary>
    ''' These controls are the in-place editors of the lstRutiPlan columns, and NacrtajEkran adds
    ''' them to the form's Controls next to the grid.
    ''' </summary>
    Private txtImeKup As New OpstTextBox
    Private txtSifra_Kup As New TugaSifra("Komint", 6, txtImeKup, GreskaProv, False)
    Private txtImeObj As New OpstTextBox
    Private WithEvents txtSifra_Obj As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private txtAdresa As New OpstTextBox
    Private txtRbr As New NumTextBox(False)

    Private grboxOsn As New GroupBox
    Private grboxDrug As New GroupBox

    ''' <summary>
    ''' Private copy of the rows: MojrutiPlan_DodeliOdObj fills it from MojRutiPlan.Stavki, and
    ''' ProveriStavki rebuilds it from the grid and assigns it back to MojRutiPlan.Stavki.
    ''' </summary>
    Private Stavki() As RutiPlan
    Private sPoraka As String = ""
    Private WithEvents cmdPrevzDrRuta As New Button

    Public Sub New(ByVal LokObj As BazaRutiPlan, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Assigning the WithEvents field connects MojrutiPlan_DodeliOdObj to this object's
        ' DodeliOdObj event; the base class receives the same object through MyBase.New.
        MojRutiPlan = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim iFontSize As Int32 = 10
        Dim fontNum As New Drawing.Font(TekProm.fontTekNum, iFontSize)
        Dim fontStr As New Drawing.Font(TekProm.fontTek, iFontSize)

        ' Error icons set through GreskaProv, including the one ProveriStavki clears on the grid,
        ' are shown on this form.
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("meni-", 550, "Tahoma", 9, 840)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("m-patnik", 8, lblSifra_Pat, txtSifra_Pat, lblIme_Pat, 30)
        DodPole("m-datumod", 8, lblDatum_Od, txtDatum_Od)
        DodPole("m-denodnedela", 3, lblDenOdNedela, txtDenOdNedela, lblDodDenOdNedela, "m-doddennedela")

        lstRutiPlan = New NasLstEd("RutiPlan", 15, 125, 800, 270, Nothing, True, fontNum, fontStr)
        With lstRutiPlan
            .PocniCrtanje()

            ' Column order must match the order of values in the row arrays built in
            ' MojrutiPlan_DodeliOdObj and PrevzOdDok: rbr, sifkup, imekup, sifobj, imeobj, adresa.
            .DodajKolona("rbr", resTek.GetString("m-rbr"), txtRbr, 0, True, Nothing)
            ' The sifkup and sifobj columns get exit callbacks that look up the typed code and
            ' fill the neighbouring columns.
            .DodajKolona("sifkup", resTek.GetString("m-komint"), txtSifra_Kup, 70, False, AddressOf txtSifra_Kup_Izlez)
            .DodajKolona("imekup", resTek.GetString("m-ime"), txtImeKup, 200, True, Nothing)
            .DodajKolona("sifobj", resTek.GetString("m-obj"), txtSifra_Obj, 70, False, AddressOf txtSifra_Obj_Izlez)
            .DodajKolona("imeobj", resTek.GetString("m-ime"), txtImeObj, 150, True, Nothing)
            .DodajKolona("adresa", resTek.GetString("m-adresa"), txtAdresa, 200, True, Nothing)

            ' A row with no values is appended after the data rows, both here and in every routine
            ' below that refills the grid.
            .DodajRedica()
            .ZavrsiCrtanje()

            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Called only after the editors exist, because it attaches the Enter handlers that
            ' drive bGridAktiven.
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With

        ZavrsiGroup(624)

        Me.Controls.AddRange(New Control() {lstRutiPlan, txtRbr, txtSifra_Kup, txtImeKup, txtSifra_Obj, _
                            txtImeObj, txtAdresa})
        txtSifra_Pat.DelOdKluc = True
        txtDatum_Od.DelOdKluc = True
        txtDenOdNedela.DelOdKluc = True

        cmdPrevzDrRuta.Location = New Point(650, 50)
        cmdPrevzDrRuta.Size = New Size(120, 35)
        cmdPrevzDrRuta.Text = resTek.GetStrRob("cmd-prevzdrrutazaplan")
        cmdPrevzDrRuta.TabStop = False
        cmdPrevzDrRuta.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
        cmdPrevzDrRuta.FlatStyle = FlatStyle.Popup
        cmdPrevzDrRuta.TextAlign = ContentAlignment.MiddleCenter

        Me.Controls.Add(Me.cmdPrevzDrRuta)
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_Od.Enter, AddressOf Pole_Enter
        AddHandler txtDenOdNedela.Enter, AddressOf Pole_Enter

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
    ''' Registered with the grid through PostaviCallBackRutini; it calls ForsCepnat and always
    ''' returns True, whatever the value of OdRed.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean
        MojRutiPlan.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Pat
    End Sub

    ''' <summary>
    ''' Resets the object with Odnovo and then calls the DodeliOdObj handler directly, so the
    ''' controls show the reset values before focus returns to the first field.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojRutiPlan.Odnovo()
        MojrutiPlan_DodeliOdObj()

        If txtSifra_Pat.Visible And txtSifra_Pat.Enabled Then
            Me.ActiveControl = txtSifra_Pat
        End If

    End Sub

    ''' <summary>
    ''' UBound gives the last index, so an object with three rows gives iPoz = 2, Stavki sized 0..2,
    ''' and Array.Copy copies 3 elements; an empty array gives iPoz = -1, nothing is copied, and the
    ''' grid gets only the blank row.
    ''' </summary>
    Private Sub MojrutiPlan_DodeliOdObj() Handles MojRutiPlan.DodeliOdObj
        Dim red() As String
        Dim iPoz As Int32
        With MojRutiPlan
            txtSifra_Pat.Text = .Sifra_Pat
            txtDatum_Od.Value = .Datum_Od
            txtDenOdNedela.Text = .DenOdNedela
            iPoz = UBound(.Stavki)
            ReDim Stavki(iPoz)
            Array.Copy(.Stavki, Stavki, iPoz + 1)
        End With

        With lstRutiPlan
            .PocniCrtanje()
            .BrisiLista()
            Dim i As Int32
            For i = 0 To iPoz
                red = New String() {Stavki(i).Rbr, Stavki(i).Sifra_Kup, _
                      Stavki(i).ImeKup, Stavki(i).Sifra_Obj, Stavki(i).ImeObj, _
                   Stavki(i).Adresa}
                .DodajRedica(red)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Keeps only the grid rows whose sifkup is non-blank and renumbers Rbr from 1 in grid order,
    ''' reading each row with the 1-based index i + 1. For example, rows with codes A, blank, B give
    ''' Stavki(0) = A with Rbr "1" and Stavki(1) = B with Rbr "2". Always returns True, so this
    ''' check never blocks acceptance.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        With lstRutiPlan
            Dim iBrRedici As Int32 = .BrojNaRedici
            Dim dVredPromet As Decimal = 0
            ' Clears any earlier error mark on the grid and the first status panel before the rows
            ' are collected.
            GreskaProv.SetError(lstRutiPlan, "")
            oForm.staPrv.Panels(0).Text = ""

            'ne se vnesuvaat stavki
            ReDim Stavki(-1) 'preklopi gi stavkite

            ' When the grid reports no rows, MojRutiPlan.Stavki is left as it was.
            If iBrRedici > 0 Then

                'gi proveri stavkite
                ReDim Stavki(iBrRedici)
                ' Starts at -1 so that after the loop it holds the index of the last row kept.
                Dim iStvk As Int32 = -1
                Dim sSifra_Kup As String
                Dim i As Int32
                For i = 0 To iBrRedici - 1
                    sSifra_Kup = .Pole("sifkup", i + 1).Trim
                    If sSifra_Kup <> "" Then
                        iStvk += 1
                        Stavki(iStvk).Rbr = (iStvk + 1).ToString
                        Stavki(iStvk).Sifra_Kup = sSifra_Kup
                        Stavki(iStvk).ImeKup = .Pole("imekup", i + 1).Trim
                        Stavki(iStvk).Sifra_Obj = .Pole("sifobj", i + 1)
                        Stavki(iStvk).ImeObj = .Pole("imeobj", i + 1)
                        Stavki(iStvk).Adresa = .Pole("adresa", i + 1)
                    End If
                Next
                ' Trims the array to the rows actually kept; if every code was blank, iStvk stays
                ' -1 and the object receives an empty array.
                ReDim Preserve Stavki(iStvk)
                MojRutiPlan.Stavki = Stavki
            End If
        End With
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False   'nema navigacija
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False   'nema preglednost
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while focus was last in a header field, not in a grid
    ''' editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Each header field is written to the object as soon as it validates, rather than waiting for
    ''' ProveriStavki.
    ''' </summary>
    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        MojRutiPlan.Sifra_Pat = txtSifra_Pat.Text
    End Sub

    Private Sub txtDatum_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Od.Validated
        MojRutiPlan.Datum_Od = txtDatum_Od.Value
    End Sub

    Private Sub txtDenOdNedela_Validated(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles txtDenOdNedela.Validated
        MojRutiPlan.DenOdNedela = txtDenOdNedela.Text
    End Sub

    ''' <summary>
    ''' F12 opens the frmMatic list filtered by the current customer code. If the chosen text has a
    ''' space after its first character, only the part after the first space is kept, so "5 17"
    ''' becomes "17"; otherwise the whole text is trimmed and used.
    ''' </summary>
    Private Sub txtSifra_Obj_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifra_Obj.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim frmLok As New frmMatic("KOBJEKTI", txtSifra_Kup.Text, "S")
            frmLok.ShowDialog()
            Dim sOdb As String = frmLok.Odbrano
            If sOdb <> "" Then
                Dim sOstatok As Int32 = sOdb.IndexOf(" ")
                If sOstatok > 0 Then
                    sOdb = sOdb.Substring(sOstatok + 1)
                End If
                txtSifra_Obj.Text = sOdb.Trim
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the code is non-empty and Konv.ObjVoInt of it is below 32768. On a successful
    ''' lookup it copies the name and address, but only when they are non-empty. On a failed lookup
    ''' it clears the code and name and returns False; when the code is empty or out of range, it
    ''' clears just the name and returns True.
    ''' </summary>
    Private Function txtSifra_Obj_Izlez() As Boolean
        Dim LokObjekti As New BazaKObj

        Dim gg As Greski
        If txtSifra_Obj.Text <> "" And Konv.ObjVoInt(txtSifra_Obj.Text) < 32768 Then

            If LokObjekti.Podigni(txtSifra_Kup.Text, txtSifra_Obj.Text, PodigniOpcii.Postoecki, gg) Then
                If LokObjekti.ImeObj <> "" Then txtImeObj.Text = LokObjekti.ImeObj
                If LokObjekti.Adresa <> "" Then txtAdresa.Text = LokObjekti.Adresa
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
    ''' A found customer overwrites the address, even with an empty one; a failed lookup clears the
    ''' address and returns False; an empty code returns True and leaves the address as it is.
    ''' </summary>
    Private Function txtSifra_Kup_Izlez() As Boolean
        Dim LokKomint As New BazaKomint
        Dim gg As Greski

        If txtSifra_Kup.Text <> "" Then
            If LokKomint.Podigni(txtSifra_Kup.Text, PodigniOpcii.Postoecki, gg) Then
                txtAdresa.Text = LokKomint.Adresa
                Return True
            Else
                txtAdresa.Clear()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns three menu entries, the first of them empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sAkcii() As String
        ReDim sAkcii(2)
        sAkcii(0) = ""
        sAkcii(1) = "a-katart"
        sAkcii(2) = "a-pregart"

        Return sAkcii

    End Function

    Private Sub cmdPrevzDrRuta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzDrRuta.Click
        PrevzOdDok()
    End Sub

    ''' <summary>
    ''' Refuses to run when the object is DefiniranOdBaza or Nedefiniran. Otherwise it asks for the
    ''' three key values of another plan, loads that plan with Podigni, and replaces the grid rows
    ''' with its rows. Only the grid changes here; the rows reach MojRutiPlan.Stavki later, through
    ''' ProveriStavki.
    ''' </summary>
    Public Sub PrevzOdDok()
        If MojRutiPlan.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        End If

        If MojRutiPlan.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If

        Dim Sifra_Pat As String = ""
        Dim Datum As Date = Date.Today
        Dim DenOdNedela As String = ""
        If Not Izbor.Opcii("prevz-dok", "patnik", Sifra_Pat, "Patnici", 4, "datum", Datum, 8, "prevz-ruta-den", DenOdNedela, 4) Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If
        Dim LokRutaPlan As New BazaRutiPlan
        LokRutaPlan.Sifra_Pat = Sifra_Pat
        LokRutaPlan.Datum_Od = Datum
        LokRutaPlan.DenOdNedela = DenOdNedela

        Dim gg As Greski
        If Not LokRutaPlan.Podigni(PodigniOpcii.Postoecki, gg) Then
            MsgBox("Rutata ne postoi")
            Exit Sub
        End If

        With lstRutiPlan
            .PocniCrtanje()
            .BrisiLista()
            Dim i As Int32
            Dim red() As String
            With LokRutaPlan
                ' Values go in the same order as the grid columns defined in NacrtajEkran.
                For i = 0 To UBound(LokRutaPlan.Stavki)
                    red = New String() {.Stavki(i).Rbr, .Stavki(i).Sifra_Kup, _
                          .Stavki(i).ImeKup, .Stavki(i).Sifra_Obj, .Stavki(i).ImeObj, _
                       .Stavki(i).Adresa}
                    lstRutiPlan.DodajRedica(red)
                Next
            End With

            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With


    End Sub

End Class
