' A Windows form edits one BazaStaProd record. It lays out its fields, copies the object's values
' into the controls through the DodeliOdObj handler, and writes each control back to MojStaProd in
' that control's Validated handler. The one-letter code in txtVlIzlPros decides which fields are
' enabled or visible, and which checks DrugoProveriAkc runs before the action is accepted.
' Validating a code in txtSifra_Mest loads its BazaProdMest record to fill the customer code, and
' ZemiListaObj then fills lstObj from the stored procedure SP_PregledKObjekti. The bBese fields
' hold values captured when a control gains focus, so the matching Validated handler can compare
' against them or restore them.
Imports System.Data.SqlClient
Public Class MaskStaProd
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' These two sizes are passed to OpstiPodatociForma in NacrtajEkran: the height as the second
    ''' argument and the width as the last.
    ''' </summary>
    Private Const SirinaForma As Integer = 750
    Private Const VisinaForma As Integer = 610

    ''' <summary>
    ''' Holds the document number generated in txtBrojDok_Enter, which txtBrojDok_Validated writes
    ''' back into the field.
    ''' </summary>
    Private bBeseBroj As String
    ''' <summary>
    ''' Trimmed customer code seen when txtSifra_Kup gained focus. txtSifra_Mest_Validated clears it
    ''' so that its direct call to txtSifra_Kup_Validated counts any non-empty customer as changed.
    ''' </summary>
    Private bBeseSifraKup As String
    Private bBeseSifraObj As String

    ''' <summary>
    ''' MojStaProd is assigned after InitializeComponent, and that assignment to the WithEvents
    ''' field is what hooks MojStaProd_DodeliOdObj to the object's DodeliOdObj event.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaStaProd, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojStaProd = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim Tip As ToolTip = New ToolTip()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        Me.DodPole("p-promena", 2, Me.lblVlIzlPros, txtVlIzlPros, Me.lblDodVlIzlPros, "p-viskd")
        Me.DodPole("m-interen", 6, lblBrojDok, txtBrojDok, Me.lblDodVlIzlProsVtor, "p-viskd-vtor")
        Me.NadoluTekMe(0.1)
        ' Unlike the other fields, the label text for the code field comes from
        ' AltIm.NajdiOpcImeMaska rather than a fixed key.
        Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("p-prodmst"), 6, Me.lblSifra_Mest, txtSifra_Mest, Me.lblImeMest, 30)
        Me.DodPole("p-prodmst-novo", 6, Me.lblNovoMest, txtNovoMest)
        Me.DodPole("m-brdok", 6, Me.lblIdentifBr, txtIdentifBr)
        Me.DodPoleOpis("mp-Sifra_komint", 6, Me.lblSifra_Kup, txtSifra_Kup, Me.lblImeKup, 30)
        Me.DodPole("m-obj", 30, Me.lblSifra_Obj, lstObj)
        Me.DodPole("mp-Datum_dok", 8, Me.lblDatumDok, txtDatumDok)
        Me.NadoluTekMe(0.1)
        Me.ZavrsiGroup(600)
        NovGroup(grboxDrugo)
        Me.DodPole("m-opis", 30, Me.lblOpis, txtOpis)
        Me.DodPole("m-iznos", 10, Me.lblIznos, txtIznos)
        Me.DodPoleOpis("m-serviser", 6, lblSifra_Ser, txtSifra_Ser, lblImeSer, 30)
        Me.DodPoleOpis("m-trgovski_patnik", 4, Me.lblSifra_Pat, txtSifra_Pat, Me.lblImePat, 30)
        Me.DodPoleOpis("komerc-zadolz", 4, Me.lblSifra_PatZal, txtSifra_PatZal, Me.lblImePatZal, 30)
        ' The three fields for Sifra_Pat_Zaliha start hidden and are shown only after txtVlIzlPros
        ' is validated with Z or V.
        VidlivKomercZal(False)
        ZavrsiGroup(600)

        txtVlIzlPros.DelOdKluc = True
        txtBrojDok.DelOdKluc = True
        ' The list is made tall here, but ZemiListaObj hides it when the customer has no objects.
        lstObj.Height = 400

        ' The field for a new code stays hidden unless DodeliOdObj sees option N, where it takes
        ' the place of txtSifra_Mest.
        lblNovoMest.Visible = False
        txtNovoMest.Visible = False

    End Sub

    ''' <summary>
    ''' Shows or hides the label, code box and name label for Sifra_Pat_Zaliha together, so they
    ''' never get out of step.
    ''' </summary>
    Private Sub VidlivKomercZal(ByVal DaliVidl As Boolean)
        lblSifra_PatZal.Visible = DaliVidl
        txtSifra_PatZal.Visible = DaliVidl
        lblImePatZal.Visible = DaliVidl
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Sub DrugoLoad()
        With Me
            .ActiveControl = Me.txtVlIzlPros
            .grboxOsn.Width = .grboxOsn.Width + 100
        End With
    End Sub

    ''' <summary>
    ''' Resets the object, then calls the DodeliOdObj handler directly to refill the controls. The
    ''' four name labels are cleared here because that handler sets codes only, never names.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojStaProd.Odnovo()
        MojStaProd_DodeliOdObj()
        Me.lblImeKup.Text = ""
        Me.lblImeMest.Text = ""
        Me.lblImeSer.Text = ""
        Me.lblImePat.Text = ""

        If Me.txtVlIzlPros.Visible And Me.txtVlIzlPros.Enabled Then Me.ActiveControl = Me.txtVlIzlPros
    End Sub

    Public WithEvents MojStaProd As BazaStaProd


    ''' <summary>
    ''' Copies the object into the controls, then applies the rules that depend on the option code.
    ''' It returns early for option N, so the focus and visibility steps at the end run only for
    ''' other codes.
    ''' </summary>
    Private Sub MojStaProd_DodeliOdObj() Handles MojStaProd.DodeliOdObj
        With MojStaProd
            txtSifra_Mest.Text = .Sifra_Mest
            txtDatumDok.Value = .DatumDok
            Me.txtOpis.Text = .Opis
            txtSifra_Kup.Text = .Sifra_Kup
            txtSifra_Ser.Text = .Sifra_Ser
            txtIdentifBr.Text = .Identif_Br
            txtIznos.Text = .Iznos.ToString
            txtSifra_Pat.Text = .Sifra_Pat
            txtSifra_PatZal.Text = .Sifra_Pat_Zaliha
            ' This copies in the opposite direction: the option shown on screen is written into
            ' the object, so a reset keeps the chosen option and the checks below use it.
            .VlIzlPros = txtVlIzlPros.Text

            Me.lstObj.BrisiCelaLista()
            ' Passes False for DrugKomint because this is a reload of the stored customer, not a
            ' customer change.
            If .Sifra_Kup.Trim() <> "" Then Me.ZemiListaObj(.Sifra_Kup, .Sifra_Obj, False)

            ' A record loaded from the database is not editable: the message is shown and the
            ' action is cancelled through Ponisti_Akc(True).
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                MsgBox("Dokumentot ne moze da se menuva")
                Me.Ponisti_Akc(True)
            End If

            If .VlIzlPros = "V" OrElse .VlIzlPros = "N" OrElse .VlIzlPros = "I" Then
                txtSifra_Kup.Enabled = True
                lstObj.Enabled = True
            Else
                txtSifra_Kup.Enabled = False
                lstObj.Enabled = False
            End If

            ' The service code field is enabled only for options S and K.
            If .VlIzlPros = "S" Or .VlIzlPros = "K" Then
                txtSifra_Ser.Enabled = True
            Else
                txtSifra_Ser.Enabled = False
            End If

            txtNovoMest.Text = ""
            ' For option N the existing code field is hidden and the new-code field is shown and
            ' focused, and the method exits before the lines that would undo this.
            If .VlIzlPros = "N" Then
                lblSifra_Mest.Visible = False
                txtSifra_Mest.Visible = False
                lblNovoMest.Visible = True
                txtNovoMest.Visible = True
                ActiveControl = txtNovoMest
                Exit Sub
            End If

            lblSifra_Mest.Visible = True
            txtSifra_Mest.Visible = True
            ActiveControl = txtSifra_Mest
            lblNovoMest.Visible = False
            txtNovoMest.Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Entering the customer field always shows the object list and label, and records the current
    ''' code for comparison in txtSifra_Kup_Validated.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Enter
        Me.lblSifra_Obj.Visible = True
        Me.lstObj.Visible = True
        bBeseSifraKup = Me.txtSifra_Kup.Text.Trim()
    End Sub

    ''' <summary>
    ''' An empty customer code skips the reload and leaves the list as it was. Otherwise
    ''' PromenetaKup goes to ZemiListaObj: typing "100" over "100" gives False, and replacing it
    ''' with "200" gives True.
    ''' </summary>
    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        With MojStaProd
            .Sifra_Kup = Me.txtSifra_Kup.Text
            Dim SifraKup As String = .Sifra_Kup.Trim()
            If SifraKup <> "" Then
                Dim PromenetaKup As Boolean = True
                If SifraKup = bBeseSifraKup Then PromenetaKup = False

                ZemiListaObj(.Sifra_Kup, .Sifra_Obj, PromenetaKup)
            End If
        End With
    End Sub

    Private Sub txtSifra_Ser_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Ser.Validated
        MojStaProd.Sifra_Ser = Me.txtSifra_Ser.Text
    End Sub

    ''' <summary>
    ''' The text is passed through Konv.TxtVoInt and back to a string, so the object and the field
    ''' both end up holding that converted form instead of the raw input.
    ''' </summary>
    Private Sub txtNovoMest_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNovoMest.Validated
        MojStaProd.NovoMest = Konv.TxtVoInt(txtNovoMest.Text).ToString()
        txtNovoMest.Text = MojStaProd.NovoMest
    End Sub

    Private Sub txtDatumDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDok.Validated
        MojStaProd.DatumDok = Me.txtDatumDok.Value
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojStaProd.Opis = Me.txtOpis.Text
    End Sub

    ''' <summary>
    ''' Loads the record for the typed code and copies its customer code, customer name and object
    ''' code onto the screen and into MojStaProd. If no record is found, the customer and object are
    ''' cleared.
    ''' </summary>
    Private Sub txtSifra_Mest_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Mest.Validated
        MojStaProd.Sifra_Mest = Me.txtSifra_Mest.Text

        Dim ProdMest As New BazaProdMest()
        bBeseSifraKup = ""
        Dim Greska As Greski

        If ProdMest.Podigni(MojStaProd.Sifra_Mest, PodigniOpcii.Postoecki, Greska) Then
            Dim SifraKomint As String = ProdMest.Sifra_Kup
            txtSifra_Kup.Text = SifraKomint

            Dim Komintent As New BazaKomint()
            If Komintent.Podigni(SifraKomint, PodigniOpcii.Postoecki, Greska) Then
                lblImeKup.Text = Komintent.ImeKup
            Else
                lblImeKup.Text = ""
            End If

            MojStaProd.Sifra_Obj = ProdMest.Sifra_Obj

            ' The list can be filled here and then again by the txtSifra_Kup_Validated call below,
            ' which reloads it with the same customer.
            If SifraKomint <> "" Then Me.ZemiListaObj(SifraKomint, ProdMest.Sifra_Obj, False)

        Else
            Me.txtSifra_Kup.Text = ""
            Me.lblImeKup.Text = ""
            MojStaProd.Sifra_Obj = ""
        End If

        ' Setting txtSifra_Kup.Text in code does not raise Validated, so the handler is called
        ' directly to copy the customer into MojStaProd and refresh the object list.
        Call Me.txtSifra_Kup_Validated(Nothing, Nothing)

    End Sub

    Private Sub txtVlIzlPros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIzlPros.Validated
        MojStaProd.VlIzlPros = Me.txtVlIzlPros.Text
        ' Only options Z and V show the Sifra_Pat_Zaliha fields. Every other code hides them
        ' again.
        If txtVlIzlPros.Text = "Z" OrElse txtVlIzlPros.Text = "V" Then VidlivKomercZal(True) Else VidlivKomercZal(False)
    End Sub

    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        MojStaProd.Iznos = Konv.TxtVoDec(txtIznos.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' New String(3) has upper bound 3, so it holds exactly the four menu keys listed.
        DefMeniLevo = New String(3) {"a-vnes_prodmest", "a-kart_prodmest", "a-pecdok_prodmest", "a-preg_prodmest"}
    End Function

    ''' <summary>
    ''' Whatever the user typed is replaced by the number generated on Enter, so the stored BrojDok
    ''' is always that generated value, trimmed.
    ''' </summary>
    Private Sub txtBrojDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojDok.Validated
        Me.txtBrojDok.Text = bBeseBroj
        MojStaProd.BrojDok = Me.txtBrojDok.Text.Trim()
    End Sub

    Private Sub txtIdentifBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentifBr.Validated
        MojStaProd.Identif_Br = Me.txtIdentifBr.Text.Trim()
    End Sub

    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
        bBeseSifraObj = MojStaProd.Sifra_Obj
    End Sub

    ''' <summary>
    ''' Each time the field gains focus, a fresh number is fetched through MojStaProd.SledenBroj on
    ''' the connection Cn and remembered for txtBrojDok_Validated.
    ''' </summary>
    Private Sub txtBrojDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojDok.Enter
        txtBrojDok.Text = MojStaProd.SledenBroj(Cn)
        bBeseBroj = txtBrojDok.Text
    End Sub

    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        MojStaProd.Sifra_Pat = txtSifra_Pat.Text
    End Sub

    Private Sub txtSifra_Pat_Zaliha_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_PatZal.Validated
        MojStaProd.Sifra_Pat_Zaliha = txtSifra_PatZal.Text
    End Sub

    Protected Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        MojStaProd.Sifra_Obj = lstObj.SelektiranaSifra()
    End Sub

    ''' <summary>
    ''' Clears the list and queries objects only when the customer record exists and its ImaObj is
    ''' "D". It adds each returned row and counts every code except "0". For example, rows with
    ''' codes "0", "12" and "15" give BrojObj = 2. A count above zero shows the list and stores its
    ''' selection in MojStaProd; zero hides it and clears Sifra_Obj.
    ''' </summary>
    Protected Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String, ByVal DrugKomint As Boolean)
        Dim ImaObj As String
        Dim Komint As New BazaKomint
        Dim Greska As Greski
        Dim BrojObj As Integer = 0

        Me.lstObj.BrisiCelaLista()

        If Komint.Podigni(SifKup, PodigniOpcii.Postoecki, Greska) Then
            With Komint
                ImaObj = .ImaObj
            End With
        Else
            ImaObj = "N"
        End If

        If ImaObj = "D" Then

            Dim pcmd2 As New SqlCommand
            Dim NazivNaSP As String
            Dim dr As SqlDataReader
            Dim ImeObj As String
            Dim Sifra_Obj As String
            Dim OK As Boolean

            NazivNaSP = "SP_PregledKObjekti"
            Try
                With pcmd2
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = NazivNaSP
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlParameter("@Greska", Data.SqlDbType.Int))
                    ' The stored procedure's return value is read into @Greska; zero means
                    ' success.
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                    dr = .ExecuteReader

                    While dr.Read
                        Sifra_Obj = dr.Item("Sifra_Obj").ToString
                        ImeObj = dr.Item("ImeObj").ToString
                        Me.lstObj.Dodaj(Sifra_Obj, ImeObj)
                        If Sifra_Obj <> "0" Then BrojObj = BrojObj + 1
                    End While
                    dr.Close()

                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then OK = True Else OK = False

                    If OK Then
                        ' On success the list selects SifObj, the caller's stored object code, so
                        ' an existing choice survives the reload.
                        Me.lstObj.OdberiZapis(SifObj, False)
                    Else
                        Me.lstObj.BrisiCelaLista()
                        ' On a non-zero return code the rows already added are removed and the
                        ' count reset, so the list is hidden below.
                        BrojObj = 0
                    End If

                End With
            Catch ex As Exception
                OK = False
                MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
                ' A query error shows the exception text and closes the reader if it is still
                ' open. BrojObj keeps the number of rows counted before the error.
                If dr IsNot Nothing AndAlso dr.IsClosed = False Then dr.Close()
            End Try
        End If
        If BrojObj > 0 Then
            MojStaProd.Sifra_Obj = Me.lstObj.SelektiranaSifra
            Me.lstObj.Visible = True
            Me.lblSifra_Obj.Visible = True
        Else
            MojStaProd.Sifra_Obj = ""
            ' If the list has focus when it is about to be hidden, a Tab keystroke moves focus to
            ' the next control first.
            If Me.ActiveControl Is Me.lstObj Then SendKeys.Send(Chr(9))
            Me.lstObj.Visible = False
            Me.lblSifra_Obj.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Prints only after Izbor.Opcii confirms the print dialog. DoEvents lets the form process
    ''' pending messages before the report starts. An ArithmeticException triggers one more attempt
    ''' with the same arguments, and any other error is shown in a message box.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim KolkuDokum As Integer = 1
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDokum) Then
            System.Windows.Forms.Application.DoEvents()
            Try
                IzvFin.PecDokProdMest("P", MojStaProd.BrojDok)
            Catch ex As ArithmeticException
                IzvFin.PecDokProdMest("P", MojStaProd.BrojDok)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
            End Try
        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim ProdMest As New BazaProdMest()
        Dim Greska As Greski
        Dim Poraka As String
        Select Case MojStaProd.VlIzlPros
            Case "I"
                If txtSifra_Pat.Text.Trim() = "" Then Msg.Por("vnesete_patnik") : Return False
            Case "N"
                ' For N the new code must pass DobraSifraProdMesto. An existing record must be
                ' active, have no customer and have no earlier changes. A missing record is
                ' created and saved with the document's Opis. Either way the new code becomes
                ' Sifra_Mest.
                If Not BazaProdMest.DobraSifraProdMesto(MojStaProd.NovoMest, Poraka) Then
                    MsgBox(Poraka)
                    Return False
                Else
                    If ProdMest.Podigni(MojStaProd.NovoMest, PodigniOpcii.Postoecki, Greska) Then
                        If ProdMest.DaliAktiven = "N" Then
                            MsgBox("Prod.mesto e otpisano")
                            Return False
                        Else
                            If ProdMest.Sifra_Kup.Trim <> "" Then
                                MsgBox("Prod.mesto e veke zadolzeno")
                                Return False
                            Else
                                If BazaStaProd.ImaPromeniMest(MojStaProd.NovoMest) Then
                                    MsgBox("Veke ima promeni za prodaznoto mesto")
                                    Return False
                                End If
                            End If
                        End If
                    Else
                        ProdMest.PostaviSifraMestAkoVekeMoras(MojStaProd.NovoMest)
                        ProdMest.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        ProdMest.Opis = MojStaProd.Opis
                        If Not ProdMest.Zacuvaj(Greska) Then
                            MsgBox("Greska pri vnes na novoto prod.mesto")
                            Return False
                        End If
                    End If
                    MojStaProd.Sifra_Mest = MojStaProd.NovoMest
                End If
                Return True
        End Select

        ' Every option except N requires that Sifra_Mest names an existing record.
        If Not ProdMest.Podigni(MojStaProd.Sifra_Mest, PodigniOpcii.Postoecki, Greska) Then
            MsgBox("Prod.mesto ne postoi")
            Return False
        End If

        With ProdMest
            ' Option A applies only to inactive records, and every other option only to active
            ' ones.
            If .DaliAktiven = "N" AndAlso MojStaProd.VlIzlPros <> "A" Then
                MsgBox("Prod.mesto e otpisano")
                Return False
            End If
            If .DaliAktiven = "D" AndAlso MojStaProd.VlIzlPros = "A" Then
                MsgBox("Prod.mesto e aktivno")
                Return False
            End If

            ' P is refused when DaliSporen is already "D", and E is refused unless it is "D".
            If .DaliSporen = "D" AndAlso MojStaProd.VlIzlPros = "P" Then
                MsgBox("Prod.mesto e veke sporno")
                Return False
            End If

            If .DaliSporen <> "D" AndAlso MojStaProd.VlIzlPros = "E" Then
                MsgBox("Prod.mesto ne e sporno")
                Return False
            End If

            ' For V the record may be unassigned or already assigned to this same customer; a
            ' different customer is refused.
            If MojStaProd.VlIzlPros = "V" Then
                If .Podigni(MojStaProd.Sifra_Mest, PodigniOpcii.Postoecki, Greska) Then
                    If .Sifra_Kup.Trim <> "" AndAlso .Sifra_Kup <> MojStaProd.Sifra_Kup Then
                        MsgBox("Prod.mesto e zadolzeno na drug komintent")
                        Return False
                    End If
                End If
            Else
                If .Podigni(MojStaProd.Sifra_Mest, PodigniOpcii.Postoecki, Greska) Then
                    ' I, O and A need a record with no customer, and the message names the
                    ' customer it already has.
                    If MojStaProd.VlIzlPros = "I" OrElse
               MojStaProd.VlIzlPros = "O" OrElse
               MojStaProd.VlIzlPros = "A" Then
                        If .Sifra_Kup.Trim <> "" Then
                            Msg.Por("ProdMestZadolzVeke", .Sifra_Kup)
                            Return False
                        End If
                    End If

                    ' Z needs no customer on the record, a typed Sifra_Pat_Zaliha, and an empty
                    ' Sifra_Pat_Zaliha on the record itself.
                    If MojStaProd.VlIzlPros = "Z" Then
                        If .Sifra_Kup <> "" Then
                            Msg.Por("ProdMestZadolzVeke", .Sifra_Kup)
                            Return False
                        End If

                        If txtSifra_PatZal.Text = "" Then
                            Msg.Por("nevnkom")
                            Return False
                        End If

                        If .Sifra_Pat_Zaliha <> "" Then
                            Msg.Por("PatnikZadolzen")
                            Return False
                        End If
                    ElseIf MojStaProd.VlIzlPros = "R" Then
                        ' R is refused when the record has a Sifra_Pat_Zaliha or a customer.
                        If .Sifra_Pat_Zaliha <> "" Then
                            Msg.Por("ProdMestNeZadolz")
                            Return False
                        End If

                        If .Sifra_Kup <> "" Then
                            Msg.Por("ProdMestZadolzVeke", .Sifra_Kup)
                            Return False
                        End If
                    ElseIf MojStaProd.VlIzlPros = "I" Then
                        If MojStaProd.Sifra_Kup.Trim = "" Then
                            MsgBox("Ne e vnesen komintent")
                            Return False
                        End If
                    End If
                End If
            End If
        End With
        Return True
    End Function

End Class
