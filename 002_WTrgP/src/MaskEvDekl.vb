' Windows form for editing a BazaEvDekl record: header fields (year, sequence number, dates,
' document and vehicle numbers, customer) plus a grid of lines keyed by tariff number with net and
' gross weight and two values. Data goes from the object to the screen through the DodeliOdObj
' handler, which the object can raise and OdPocetok also calls after Odnovo. It goes back header
' field by header field in the Validated handlers, and for the lines all at once in ProveriStavki
' when the record is accepted. cmdPrezemi fills both header and lines from an existing document
' found through BazaDevFra and a stored procedure.
Imports System.Data.SqlClient

Public Class MaskEvDekl

    ''' <summary>
    ''' Assigning this WithEvents field in the constructor is what wires the Handles
    ''' MojEvDekl.DodeliOdObj handler below.
    ''' </summary>
    Private WithEvents MojEvDekl As BazaEvDekl

    ' objekti
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Reset to 0 on every new grid row; no other use appears in this form.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    ''' <summary>
    ''' Its ContainerControl is set in NacrtajEkran, and ProveriStavki clears its message for the
    ''' grid before checking.
    ''' </summary>
    Private GreskaProv As New ErrorProvider


    Public Sub New(ByVal LokObj As BazaEvDekl, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost, True)


        InitializeComponent()

        MojEvDekl = LokObj
    End Sub


    Protected Overrides Sub NacrtajEkran()

        Dim fontVnes As New Font(TekProm.fontTekNum, 10)
        Dim fontVnes12 As Font = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Widens the form by 100 pixels beyond what the two setup calls give.
        Me.Width += 100

        txtCarBroj.Font = fontVnes
        txtNetoTez.Font = fontVnes
        txtBrutoTez.Font = fontVnes
        txtFaktVred.Font = fontVnes
        txtStatVred.Font = fontVnes


        NovGroup(grboxOsn)
        DodPole("m-godina", 4, lblGodina, txtGodina)
        DodPoleDesno("rbr", 4, lblRbr, txtRbr)
        NadoluTekMe(0.5F)
        DodPole("m-datdok", 8, lblDatum_dok, txtDatum_dok)
        DodPoleDesno("m-cas", 4, lblCas, txtCas)
        DodPole("m-brpak", 4, lblBr_Paketi, txtBr_Paketi)
        DodPoleDesno("m-brdok", 10, lblBrojDok, txtBrojDok)
        DodPole("regist", 9, lblReg_Vozilo, txtReg_Vozilo)
        DodPoleDesno("m-rbroj", 10, lblR_Broj, txtR_Broj)
        DodPole("m-abr", 10, lblA_Broj, txtA_Broj)
        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)
        DodPole("m-grpr", 10, lblGran_Premin, txtGran_Premin)
        DodPoleDesno("m-wbr", 10, lblW_Broj, txtW_Broj)
        DodPole("m-rbrdop", 10, lblR_Broj_Dop, txtR_Broj_Dop)
        ZavrsiGroup(600)

        DodButtonMe("cmd-prevz-dok", 10, cmdPrezemi)

        NovBezGroup()
        lstStavki = New NasLstEd("sostav", 10, 260, 580, 240, Nothing, True, fontVnes, fontVnes12)
        ' Lets the user delete grid rows.
        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' The tariff-number column gets txtCarBroj_Izlez as its exit callback; the other
            ' columns have none.
            .DodajKolona("carbroj", resTek.GetStrRob("m-car_broj"), txtCarBroj, 90, False, AddressOf txtCarBroj_Izlez)
            .DodajKolona("ime", resTek.GetStrRob("m-ime"), txtIme, 100, True, Nothing)
            .DodajKolona("netotez", resTek.GetStrRob("mp-neto"), txtNetoTez, 100, False, Nothing)
            .DodajKolona("brutotez", resTek.GetStrRob("mp-bruto"), txtBrutoTez, 100, False, Nothing)
            .DodajKolona("faktvred", resTek.GetStrRob("m-faktvred"), txtFaktVred, 120, False, Nothing)
            .DodajKolona("statvred", resTek.GetStrRob("m-statvred"), txtStatVred, 120, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' On each row change the grid calls OdiVoNovRed.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            ' mora da bide ovde a ne pri definiranje' 
            .Pocni()
        End With

        ' The column editors are added to the form alongside the grid so they can be shown over
        ' its cells.
        Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtCarBroj, txtIme, txtNetoTez, txtBrutoTez, txtFaktVred, txtStatVred})


        txtGodina.DelOdKluc = True
        txtRbr.DelOdKluc = True

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler txtRbr.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_dok.Enter, AddressOf Pole_Enter
        AddHandler txtCas.Enter, AddressOf Pole_Enter
        AddHandler txtBr_Paketi.Enter, AddressOf Pole_Enter
        AddHandler txtBrojDok.Enter, AddressOf Pole_Enter
        AddHandler txtReg_Vozilo.Enter, AddressOf Pole_Enter
        AddHandler txtR_Broj.Enter, AddressOf Pole_Enter
        AddHandler txtA_Broj.Enter, AddressOf Pole_Enter
        AddHandler txtKom.Enter, AddressOf Pole_Enter
        AddHandler txtGran_Premin.Enter, AddressOf Pole_Enter
        AddHandler txtW_Broj.Enter, AddressOf Pole_Enter
        AddHandler txtR_Broj_Dop.Enter, AddressOf Pole_Enter

        ' Only the grid's numeric editors set the flag; txtIme has no Enter handler, so entering
        ' it leaves bGridAktiven unchanged.
        AddHandler txtCarBroj.Enter, AddressOf Pole_Enter1
        AddHandler txtNetoTez.Enter, AddressOf Pole_Enter1
        AddHandler txtBrutoTez.Enter, AddressOf Pole_Enter1
        AddHandler txtFaktVred.Enter, AddressOf Pole_Enter1
        AddHandler txtStatVred.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Row-change callback: asks the object to run ForsCepnat and always returns True, so the move
    ''' to the new row is allowed.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojEvDekl.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGodina
        ' Year defaults to the current year; txtRbr_Enter needs this text to compute the next
        ' sequence number, so the year is filled and focused first.
        txtGodina.Text = Konv.ObjVoStr(Date.Today.Year)
        ' Places the copy button to the right of the header group, 10 pixels below its top;
        ' TabStop False keeps keyboard navigation from landing on it.
        cmdPrezemi.Top = grboxOsn.Top + 10
        cmdPrezemi.Left = grboxOsn.Width + 20
        cmdPrezemi.Height += 15 : cmdPrezemi.TabStop = False
    End Sub

    Protected Overrides Sub OdPocetok()

        MojEvDekl.Odnovo()
        MojEvDekl_DodeliOdObj()

        ' Focus is moved only when the year box can take it.
        If txtGodina.Visible And txtGodina.Enabled Then
            Me.ActiveControl = txtGodina
        End If

    End Sub

    Private Sub MojEvDekl_DodeliOdObj() Handles MojEvDekl.DodeliOdObj
        txtGodina.Text = Konv.ObjVoStr(MojEvDekl.Godina)
        txtRbr.Text = Konv.ObjVoStr(MojEvDekl.Rbr)
        txtDatum_dok.Value = MojEvDekl.Datum_Dok
        txtCas.Text = MojEvDekl.Cas
        txtBr_Paketi.Text = Konv.ObjVoStr(MojEvDekl.Br_Paketi)
        txtBrojDok.Text = MojEvDekl.BrojDok
        txtReg_Vozilo.Text = MojEvDekl.Reg_Vozilo
        txtR_Broj.Text = MojEvDekl.R_Broj
        txtA_Broj.Text = MojEvDekl.A_Broj
        txtKom.Text = MojEvDekl.Sifra_Kup
        txtR_Broj.Text = MojEvDekl.R_Broj
        txtGran_Premin.Text = MojEvDekl.Gran_premin
        txtW_Broj.Text = MojEvDekl.W_Broj
        txtR_Broj_Dop.Text = MojEvDekl.R_Broj_Dop

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        ' With no lines on the object, the grid ends up holding just the empty entry row added
        ' below.
        If Not (MojEvDekl.Stavki Is Nothing) Then
            Dim vVr As String()
            Dim Iter As Integer
            Dim iMax As Integer = UBound(MojEvDekl.Stavki)
            For Iter = 0 To iMax
                ' The array is viewed as an IList to index its elements; only the tariff number is
                ' trimmed, the other values are shown as their ToString output.
                With CType(MojEvDekl.Stavki, IList(Of BazaEvDekl.EvDeklStav))
                    vVr = New String() {.Item(Iter).CarBroj.ToString.Trim, .Item(Iter).Ime.ToString, .Item(Iter).NetoTez.ToString, .Item(Iter).BrutoTez.ToString, .Item(Iter).FaktVred.ToString, .Item(Iter).StatVred.ToString}
                End With
                lstStavki.DodajRedica(vVr)
            Next
        End If

        ' A row with no values is left for new input, and the BezFokus calls keep focus out of the
        ' grid so OdPocetok can put it on the year.
        lstStavki.DodajRedica() : lstStavki.ZavrsiCrtanjeBezFokus() : lstStavki.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function
    Private Function ProveriStavki() As Boolean
        Dim iBRed As Integer = lstStavki.BrojNaRedici
        Dim Iter As Integer, iSt As Integer
        Dim sCBroj As String

        Dim niza_StEvDekl As BazaEvDekl.EvDeklStav()
        Dim brojKodStav As Decimal = 0

        ' Clears the grid error and the status panel text before any check runs.
        GreskaProv.SetError(lstStavki, "") : oForm.staPrv.Panels(0).Text = ""

        'za da proveri dali ima duplikat kodovi' 
        For iSt = 1 To iBRed
            sCBroj = lstStavki.Pole("carbroj", iSt).ToString.Trim
            If sCBroj <> "" Then
                For Iter = iSt + 1 To iBRed
                    If sCBroj = lstStavki.Pole("carbroj", Iter).ToString.Trim Then
                        MsgBox("Ima dva isti tarifni broja " + sCBroj)
                        Return False
                    End If
                Next
            End If
        Next


        ' If the grid has no rows, this empty array is never stored and Stavki keeps its previous
        ' value.
        niza_StEvDekl = New BazaEvDekl.EvDeklStav() {}

        If iBRed > 0 Then
            ' ReDim with iBRed gives iBRed + 1 slots, more than needed, and iSt counts only rows
            ' with a code. Example: 3 rows with codes in rows 1 and 3 fill slots 0 and 1, and the
            ' ReDim Preserve to 1 leaves 2 elements.
            ReDim niza_StEvDekl(iBRed)
            iSt = -1

            For Iter = 0 To iBRed - 1
                If lstStavki.Pole("carbroj", Iter + 1).Trim <> "" Then
                    iSt = iSt + 1
                    With niza_StEvDekl(iSt)
                        .CarBroj = lstStavki.Pole("carbroj", Iter + 1).Trim
                        .NetoTez = Konv.TxtVoDec(lstStavki.Pole("netotez", Iter + 1))
                        .BrutoTez = Konv.TxtVoDec(lstStavki.Pole("brutotez", Iter + 1))
                        .FaktVred = Konv.TxtVoDec(lstStavki.Pole("faktvred", Iter + 1))
                        .StatVred = Konv.TxtVoDec(lstStavki.Pole("statvred", Iter + 1))
                    End With
                End If
            Next

            ' When no row has a code, iSt is still -1 and this yields an empty array.
            ReDim Preserve niza_StEvDekl(iSt)
            MojEvDekl.Stavki = niza_StEvDekl
        End If

        Return True
    End Function

    ''' <summary>
    ''' The record-navigation and browse buttons are turned off for this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Prints the report with "E" and today as both ends of the date range, not only the record on
    ''' screen.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        IzvMater.PreglEvDekl("E", Date.Today, Date.Today)
    End Sub

#Region " Property Validated "
    ''' <summary>
    ''' When the customer code is emptied, the name label is cleared too, so no stale name stays
    ''' shown.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        MojEvDekl.Sifra_Kup = txtKom.Text
        If MojEvDekl.Sifra_Kup = "" Then lblImeKom.Text = ""
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        MojEvDekl.Godina = Konv.ObjVoInt(txtGodina.Text)
    End Sub

    Private Sub txtRbr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbr.Validated
        MojEvDekl.Rbr = Konv.ObjVoInt(txtRbr.Text)
    End Sub

    Private Sub txtDatum_dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
        MojEvDekl.Datum_Dok = txtDatum_dok.Value
    End Sub


    Private Sub txtcas_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCas.Validated
        MojEvDekl.Cas = txtCas.Text
    End Sub

    Private Sub txtBr_Paketi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Paketi.Validated
        MojEvDekl.Br_Paketi = Konv.ObjVoInt(txtBr_Paketi.Text)
    End Sub

    Private Sub txtBrojdok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojDok.Validated
        MojEvDekl.BrojDok = txtBrojDok.Text
    End Sub

    Private Sub txtreg_vozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReg_Vozilo.Validated
        MojEvDekl.Reg_Vozilo = txtReg_Vozilo.Text
    End Sub

    Private Sub txtR_Broj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR_Broj.Validated
        ' The R_Broj, A_Broj, Gran_premin, R_Broj_Dop and W_Broj values are trimmed before
        ' storing, while Cas, BrojDok and Reg_Vozilo are stored as typed.
        MojEvDekl.R_Broj = txtR_Broj.Text.Trim
    End Sub

    Private Sub txta_Broj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtA_Broj.Validated
        MojEvDekl.A_Broj = txtA_Broj.Text.Trim
    End Sub

    Private Sub txtGran_premin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGran_Premin.Validated
        MojEvDekl.Gran_premin = txtGran_Premin.Text.Trim
    End Sub


    Private Sub txtR_Broj_dop_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR_Broj_Dop.Validated
        MojEvDekl.R_Broj_Dop = txtR_Broj_Dop.Text.Trim
    End Sub

    Private Sub txtW_Broj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtW_Broj.Validated
        MojEvDekl.W_Broj = txtW_Broj.Text.Trim
    End Sub


#End Region

    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub


    ''' <summary>
    ''' Exit callback for the tariff-number column; it accepts every value.
    ''' </summary>
    Private Function txtCarBroj_Izlez() As Boolean
        Return True
    End Function

    Private Sub cmdPrezemi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrezemi.Click
        ' Copying is allowed only into a record that has been started but not loaded from the
        ' database; each refused case shows its own message.
        If MojEvDekl.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok") : Exit Sub
        End If
        If MojEvDekl.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok") : Exit Sub
        End If

        Dim sOE As String
        Dim sDok As String
        Dim sBroj As String

        Dim MojDevFra As New BazaDevFra
        Dim Grski As Greski

        Dim cmd As New SqlCommand
        Dim myReader As SqlDataReader
        Dim iBroj As Integer = 0
        Dim vVr As String()

        ' ShowDialog blocks until the user closes the document chooser.
        Dim forPod As New NorrelorKojDok("a-qwe")
        forPod.ShowDialog()

        sOE = forPod.txtOE.Text
        sDok = forPod.txtDok.Text
        sBroj = forPod.txtBroj.Text

        ' OrElse means Podigni runs only when the user chose a document; a missed choice or a
        ' failed load disposes the dialog and stops with the same message.
        If Not forPod.Izbra OrElse Not MojDevFra.Podigni(sOE, sDok, sBroj, PodigniOpcii.Postoecki, Grski) Then forPod.Dispose() : Msg.Por("neizbra") : Exit Sub

        ' The three keys are read from the dialog again after the load and before Dispose;
        ' everything below uses these copies.
        sOE = forPod.txtOE.Text
        sDok = forPod.txtDok.Text
        sBroj = forPod.txtBroj.Text
        forPod.Dispose()


        ' zemi ge od objektot' 
        MojEvDekl.Sifra_Oe = sOE : MojEvDekl.Sifra_Dok = sDok : MojEvDekl.Broj_Dok = sBroj
        ' Setting Text in code does not raise Validated, so each handler is called directly to
        ' push the new value into MojEvDekl.
        txtBrojDok.Text = UnvFormat.OeDokBroj(sOE, sDok, sBroj) : txtBrojdok_Validated(Nothing, Nothing)
        txtDatum_dok.Value = MojDevFra.Datum_dok : txtDatum_dok_Validated(Nothing, Nothing)
        txtBr_Paketi.Text = Konv.ObjVoStr(MojDevFra.Koleti) : txtBr_Paketi_Validated(Nothing, Nothing)
        txtReg_Vozilo.Text = MojDevFra.Vozilo : txtreg_vozilo_Validated(Nothing, Nothing)
        txtKom.Text = MojDevFra.Sifra_Kup : txtKom_Validated(Nothing, Nothing)

        ' najdi gi sostojbite' 
        With cmd
            ' Uses the shared connection cn as it is; ExecuteReader throws if that connection is
            ' not open.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IznPoCarBrZaDevFra"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", sOE))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", sDok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", sBroj))
            myReader = .ExecuteReader
        End With

        ' prezemi stavki prethodeen dokument
        lstStavki.PocniCrtanje()
        ' Lines already in the grid are replaced, not merged.
        lstStavki.BrisiLista()
        While myReader.Read
            vVr = New String() {Konv.ObjVoStr(myReader.Item("CarBroj")), Konv.ObjVoStr(myReader.Item("Ime")).Trim, Konv.ObjVoStr(myReader.Item("NTezina")), Konv.ObjVoStr(myReader.Item("BTezina")), Konv.ObjVoStr(myReader.Item("FaktVred")), Konv.ObjVoStr(myReader.Item("FaktVred"))}
            lstStavki.DodajRedica(vVr)
        End While
        myReader.Close()
        ' An empty entry row is added and, unlike DodeliOdObj, the grid is started with focus.
        lstStavki.DodajRedica() : lstStavki.ZavrsiCrtanje() : lstStavki.Pocni()

    End Sub

    Private Sub txtRbr_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbr.Enter
        ' When the sequence box has no number of 1 or more, entering it fills in
        ' BazaEvDekl.SledenBroj for the year shown in txtGodina.
        If Konv.TxtVoInt(Me.txtRbr.Text) < 1 Then txtRbr.Text = BazaEvDekl.SledenBroj(Me.txtGodina.Text, cn)
    End Sub


End Class
