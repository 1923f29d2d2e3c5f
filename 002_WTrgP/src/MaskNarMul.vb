' Builds and drives an order-entry form bound to a BazaNaracki object. NacrtajEkran lays out the
' field groups, and which groups appear depends on PodTipNar; DrugoLoad then creates the
' MaskNarStavMul line-item grid and wires handlers. Data moves from the object to the controls in
' MojNar_DodeliOdObj (raised by MojNar.DodeliOdObj and also called from OdPocetok), and back field
' by field in the Validated handlers. DrugoProveriAkc checks required fields, has MatStavki copy
' its lines into MojNar, and then asks MojNar for totals. MatStavki is Nothing until DrugoLoad
' runs, so every handler that touches it relies on that order.
Imports WTrgP.VarGlob
Public Class MaskNarMul

    ''' <summary>
    ''' Read from TekParam under "pakuv_maska" when each instance is created, before the constructor
    ''' body runs.
    ''' </summary>
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_maska")

    ''' <summary>
    ''' Line-item grid created in DrugoLoad. MozePreviewNavig, OdPocetok, the focus jumps and the
    ''' validation handlers dereference it.
    ''' </summary>
    Protected MatStavki As MaskNarStavMul
    ''' <summary>
    ''' Form height and width passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Const SirinaForma As Integer = 860
    Const VisinaForma As Integer = 610

    ''' <summary>
    ''' Customer code captured when txtSifra_kup is entered, so txtSifra_kup_Validated can tell
    ''' whether the customer actually changed.
    ''' </summary>
    Dim bBeseSifraKup As String
    Dim bBeseMagSoDanok As Boolean

    ''' <summary>
    ''' Subtype code set by the constructor. "K", "P", "C" and "D" each select different fields,
    ''' print routines and focus jumps; any other value gets the default branches.
    ''' </summary>
    Public PodTipNar As String = ""
    ''' <summary>
    ''' Copied into MojNar.Sifra_Nar each time txtSifra_oe validates, so the document type comes
    ''' from the caller and not from user input.
    ''' </summary>
    Dim ZadadenTipNar As String = ""
    ''' <summary>
    ''' Set from the loaded BazaKomint.TipKup whenever customer defaults are applied in
    ''' txtSifra_kup_Validated.
    ''' </summary>
    Public KomintTipKup As String = ""
    ''' <summary>
    ''' Filled in NacrtajEkran only when TekParam.FakturnaSifrovnik is "D"; otherwise it stays
    ''' empty.
    ''' </summary>
    Public ImeCenaFakturna As String = ""

    ''' <summary>
    ''' Declared WithEvents so that MojNar's DodeliOdObj and SmenetBroj events reach the handlers
    ''' below.
    ''' </summary>
    Friend WithEvents MojNar As BazaNaracki

    ''' <summary>
    ''' The base constructor receives the same BazaNaracki. MojNar is assigned after
    ''' InitializeComponent, and its event handlers are active only from that assignment on.
    ''' </summary>
    Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String, ByVal wZadadenTipNar As String)

        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()

        MojNar = LokObj
        PodTipNar = wPodTipNar
        ZadadenTipNar = wZadadenTipNar
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while the item grid reports itself active.
        If MatStavki.bAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Each NovGroup is closed by ZavrsiGroup(624). For "P", grboxEkst is closed early and a third
    ''' group, grboxTros, holds the cost fields; the final ZavrsiGroup then closes whichever group
    ''' is open.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-naracki", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifra_oe, txtSifra_oe, lblImeOrg, 30)
        DodPole("m-brdok", 6, lblBroj_nar, txtBroj_nar)
        ' Only the resource key of the customer field label differs between "K" and the other
        ' subtypes.
        If PodTipNar = "K" Then
            DodPoleOpis("mp-Sifra_kup", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        Else
            DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        End If
        DodPole("m-obj", 30, lblSifra_Obj, lstObj)
        ZavrsiGroup(624)

        NovGroup(grboxEkst)
        ' Identification number and document date appear only for "P" and "C".
        If PodTipNar = "P" Or PodTipNar = "C" Then
            DodPole("mp-Identif_br", 13, lblIdentif_br, txtIdentif_br)
            DodPole("mp-Datum_dok", 8, lblDatum_dok, txtDatum_dok)
        End If
        DodPole("mp-Rok", 4, lblRok, txtRok)
        DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)

        If PodTipNar = "K" Then
            DodPole("mp-Kasa", 5, lblKasa, txtKasa)
            DodPoleOpis("mp-Sifra_pat", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 30)
        ElseIf PodTipNar = "P" Then
            ZavrsiGroup(624)
            NovGroup(grboxTros)
            DodPole("m-kurs", 6, lblKurs, txtKurs)
            DodPole("m-prevoz", 6, lblPrevoz, txtPrevoz)
            DodPoleDesno("m-osiguruv", 6, lblOsiguruv, txtOsiguruv)
            DodPole("m-carina", 6, lblCarina, txtCarina)
            DodPole("m-spedicija", 6, lblSpedicija, txtSpedicija)
            DodPoleDesno("m-drugo", 6, lblDrugiTros, txtDrugiTros)
        End If
        ZavrsiGroup(624)

        NovBezGroup()
        txtSifra_oe.DelOdKluc = True
        txtSifra_nar.DelOdKluc = True
        txtBroj_nar.DelOdKluc = True

        cmdPrevz.Location = New System.Drawing.Point(650, 150)
        cmdPrevz.Size = New System.Drawing.Size(120, 35)

        cmdPrevz.Text = resTek.GetStrRob("cmd-prevz-anlza")
        cmdPrevz.TabStop = False
        cmdPrevz.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
        cmdPrevz.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        cmdPrevz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        ' cmdPrevz is sized and styled for every subtype but added to the form only for "D", so
        ' only then can its Click handler run.
        If PodTipNar = "D" Then
            Me.Controls.Add(Me.cmdPrevz)
        End If
        lstObj.Height = 400

        ' The header text for the invoice price is read from parameters only when
        ' FakturnaSifrovnik is "D".
        If TekParam.FakturnaSifrovnik = "D" Then
            ImeCenaFakturna = TekParam.ZemiStr("cena_naslov_fakt").Trim
        End If

    End Sub

    ''' <summary>
    ''' MatStavki must exist before DodajHandleri, because the Pole_Enter handlers it wires call
    ''' into MatStavki.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        MatStavki = New MaskNarStavMul(Me)

        DodajHandleri()
        ForsirajNajlevo()
        Me.ActiveControl = txtSifra_oe
        SrediDesnoMeniKomint()
        PatReadOnly()
    End Sub

    ''' <summary>
    ''' Makes txtSifra_Pat read-only unless RelaxAuto is set; it never clears ReadOnly. It is
    ''' reapplied after load, after a refresh and after the object list is rebuilt.
    ''' </summary>
    Private Sub PatReadOnly()
        If Not TekParam.RelaxAuto Then txtSifra_Pat.ReadOnly = True
    End Sub
    ''' <summary>
    ''' Adds three context-menu actions to the customer code field; each reads the trimmed
    ''' txtSifra_kup text when it is clicked.
    ''' </summary>
    Protected Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-kupuvac"), New System.EventHandler(AddressOf KartKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-dobavuvac"), New System.EventHandler(AddressOf KartDob)))
            .Add(New MenuItem(resTek.GetStrRob("p-saldo") & " " & resTek.GetStrRob("m-kupuvac"), New System.EventHandler(AddressOf SaldoKup)))
        End With
        txtSifra_kup.ContextMenu = MeniKomint
    End Sub
    ''' <summary>
    ''' Passes the trimmed customer code to UnvFin.SaldoKup with True and 0 as the remaining
    ''' arguments.
    ''' </summary>
    Public Sub SaldoKup(ByVal sender As Object, ByVal e As EventArgs)

        Dim r As Decimal
        Dim SifKup As String = txtSifra_kup.Text.Trim
        UnvFin.SaldoKup(SifKup, True, 0, r)
    End Sub
    ''' <summary>
    ''' KartKup and KartDob make the same KartIOS call and differ only in the KupuvacDobavuvac
    ''' value.
    ''' </summary>
    Private Sub KartKup(ByVal sender As Object, ByVal e As EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    Private Sub KartDob(ByVal sender As Object, ByVal e As EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    ''' <summary>
    ''' Resets the object and clears the item lines before the controls are repainted from the
    ''' now-empty object. Focus goes to txtSifra_oe only if that field is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojNar.Odnovo()
        MatStavki.StavkiOdPocetok()
        MojNar_DodeliOdObj()
        If txtSifra_oe.Visible And txtSifra_oe.Enabled Then
            Me.ActiveControl = txtSifra_oe
        End If
    End Sub

    ''' <summary>
    ''' The DoEvents calls on either side of the focus change let pending Enter, Leave and Validated
    ''' events run before and after it.
    ''' </summary>
    Public Sub NeutralizirajPozicija()
        Application.DoEvents()
        Me.ActiveControl = txtSifra_kup
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Copies every header value from MojNar into the controls and then applies the defaults for a
    ''' new object. It can also cancel the action for a document that is realized, or one the user
    ''' chooses not to modify.
    ''' </summary>
    Private Sub MojNar_DodeliOdObj() Handles MojNar.DodeliOdObj
        With MojNar
            txtSifra_oe.Text = .Sifra_oe
            txtSifra_nar.Text = .Sifra_Nar
            txtBroj_nar.Text = .Broj_Nar
            txtSifra_kup.Text = .Sifra_Kup
            lstObj.BrisiCelaLista()
            txtSifra_Pat.Text = .Sifra_Pat

            txtIdentif_br.Text = .Identif_Br
            txtDatum_dok.Value = .Datum_dok
            txtRok.Text = .Rok.ToString
            ' Due date is the document date plus Rok days: document date of the 10th with Rok 15
            ' gives the 25th. PresmDospevanje(True) then recomputes it from the controls.
            txtDatum_dosp.Value = .Datum_dok.AddDays(.Rok)
            txtUces.Text = .Uces.ToString
            txtKasa.Text = .Kasa.ToString
            txtDrugiTros.Text = .SiteTros.ToString
            txtPrevoz.Text = .Prevoz.ToString
            txtOsiguruv.Text = .Osiguruv.ToString
            txtCarina.Text = .Carina.ToString
            txtSpedicija.Text = .Spedicija.ToString
            txtKurs.Text = Convert.ToString(.Kurs)
            PresmDospevanje(True)
            If .DanDokCena = "D" Then
                chkSoDanok.Checked = True
            Else : chkSoDanok.Checked = False
            End If
            If .DanMagCena = "D" Then
                chkMagSoDanok.Checked = True
            Else : chkMagSoDanok.Checked = False
            End If
            ' A Kod_Danok of "C" unchecks chkPlatenDDV; any other value checks it.
            If .Kod_Danok = "C" Then
                chkPlatenDDV.Checked = False
            Else
                chkPlatenDDV.Checked = True
            End If

            ' For a new object these defaults replace the stored flags. "K" checks both tax boxes,
            ' every other subtype checks only chkMagSoDanok, and chkPlatenDDV is always checked.
            If .SostObj = SostDataObj.DefiniranNov Then
                If PodTipNar = "K" Then
                    chkSoDanok.Checked = True
                    chkMagSoDanok.Checked = True
                Else
                    chkSoDanok.Checked = False
                    chkMagSoDanok.Checked = True
                End If
                chkPlatenDDV.Checked = True
            End If
            If txtSifra_nar.Text.Trim = "" Then lblImeDok.Text = ""
            If txtSifra_oe.Text.Trim = "" Then lblImeOrg.Text = ""

            Dim MozeIsporaka As String
            ' The object list is rebuilt only when a customer code is present; otherwise it stays
            ' empty after the earlier BrisiCelaLista.
            If .Sifra_Kup.Trim <> "" Then ZemiListaObj(.Sifra_Kup, .Sifra_Obj, MozeIsporaka)
            lblImeKup.Text = ""
            lblImePat.Text = ""
            ' Item lines are loaded from the object only when it came from the database, so a new
            ' object keeps the cleared grid.
            If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
                MatStavki.ZemiStavkiOdObj(MojNar)
            End If
            ' For a loaded document, the user may decline editing when IzmMatPredupredi is set; a
            ' realized document is always cancelled. Both paths leave through Exit Sub before
            ' PatReadOnly is reapplied.
            If MojNar.SostObj = SostDataObj.DefiniranOdBaza AndAlso TekParam.IzmMatPredupredi AndAlso Not DaliDaProdolziSoIzm() Then
                Ponisti_Akc()
                Exit Sub
            ElseIf .Realiziran = "D" Then
                Msg.Por("RealDokNeMoze")
                Ponisti_Akc()
                Exit Sub
            End If
            PatReadOnly()
        End With
    End Sub

    ''' <summary>
    ''' Loads the customer. When its ImaObj is "D", it lists the customer's objects from
    ''' SP_PregledKObjekti and selects SifObj. The list and its label are shown only if at least one
    ''' object other than "0" was returned. MojNar.Sifra_Obj is kept in step with the selection.
    ''' MozeIsporaka is assigned only when the customer loads.
    ''' </summary>
    Protected Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String, ByRef MozeIsporaka As String)
        Dim LokKup As New BazaKomint
        Dim Prechekor As String
        Dim Greski As Greski
        Dim BrojObjekti As Integer = 0
        lstObj.BrisiCelaLista()
        If LokKup.Podigni(SifKup, PodigniOpcii.Postoecki, Greski) Then
            Prechekor = LokKup.ImaObj
            MozeIsporaka = LokKup.MozeIsporaka
        Else
            ' An unknown customer is treated like one without objects, so the list ends empty and
            ' hidden.
            Prechekor = "N"
        End If
        Dim dr As System.Data.SqlClient.SqlDataReader
        If Prechekor = "D" Then
            Dim ImeObj, SifraObj As String
            Dim cmdp As New SqlClient.SqlCommand, ima As Boolean
            Try

                With cmdp
                    ' 4 is CommandType.StoredProcedure.
                    .CommandType = 4
                    .CommandText = "SP_PregledKObjekti"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
                    dr = .ExecuteReader(CommandBehavior.Default)
                    ' Rows are kept only when the procedure's return code is zero; otherwise the
                    ' list is cleared and hidden below.
                    While dr.Read
                        SifraObj = dr.Item("Sifra_Obj").ToString

                        ImeObj = dr.Item("ImeObj").ToString
                        lstObj.Dodaj(SifraObj, ImeObj)
                        ' A row whose code is "0" is listed but not counted. A result holding only
                        ' "0" therefore still hides the list.
                        If SifraObj <> "0" Then BrojObjekti += 1
                    End While
                    dr.Close()
                    ' The return value is read after dr.Close, because ADO.NET fills return and
                    ' output parameters only once the reader is closed.
                    ima = Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0

                    If ima Then
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        BrojObjekti = 0
                    End If
                End With
            Catch ex As Exception
                ima = False
                MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If Not (dr Is Nothing) Then
                    If Not dr.IsClosed Then dr.Close()
                End If
            End Try
        End If

        ' With two real objects, Sifra_Obj takes the selected entry. With none, it is cleared; if
        ' focus sits in lstObj, a Tab moves it on before the list is hidden.
        If BrojObjekti > 0 Then
            MojNar.Sifra_Obj = lstObj.SelektiranaSifra
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojNar.Sifra_Obj = ""
            If Me.ActiveControl Is lstObj Then SendKeys.Send(vbTab)
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
        PatReadOnly()
    End Sub
    Private Sub txtBroj_nar_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBroj_nar.Enter

        ' An empty number field is prefilled with MojNar.SledenBroj on entry; a number already
        ' typed is left alone.
        If txtBroj_nar.Text = "" Then
            txtBroj_nar.Text = MojNar.SledenBroj
        End If
    End Sub
    Private Sub MojNar_SmenetBroj() Handles MojNar.SmenetBroj
        txtBroj_nar.Text = MojNar.Broj_Nar
    End Sub

    Private Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe.Validated
        With MojNar
            .Sifra_oe = txtSifra_oe.Text
            .Sifra_Nar = ZadadenTipNar
            ' Setting bGledajStavki here asks MatStavki to look at its lines once the
            ' organisational unit is known.
            MatStavki.bGledajStavki = True
        End With

    End Sub
    Private Sub txtBroj_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Validated
        With MojNar
            ' Writing and then reading back shows in the control whatever form the Broj_Nar
            ' property stores.
            .Broj_Nar = txtBroj_nar.Text
            txtBroj_nar.Text = .Broj_Nar
        End With
    End Sub
    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        Dim boolKupisMenuvan As Boolean = True
        With MojNar

            .Sifra_Kup = txtSifra_kup.Text
            ' An empty customer code is stored, but no list is loaded and no defaults are pulled.
            If .Sifra_Kup.Trim <> "" Then
                Dim MozeIsporaka As String
                ZemiListaObj(.Sifra_Kup, .Sifra_Obj, MozeIsporaka)
                ' The delivery warning appears only when MozeIsporaka is "N" or "B" and VlIzl is
                ' "I".
                If MozeIsporaka = "N" OrElse MozeIsporaka = "B" Then
                    If MojNar.VlIzl = "I" Then MsgBox("Ne e dozvoleno da se isporacuva na komintentot (osven za na gotovo)")
                End If

                If .Sifra_Kup = bBeseSifraKup Then boolKupisMenuvan = False
                ' Term, Sifra_pat and price button are taken from the customer only for a new
                ' object or a changed customer. Revalidating the same code on a loaded document
                ' keeps its stored values.
                If MojNar.SostObj = SostDataObj.DefiniranNov OrElse boolKupisMenuvan Then
                    Dim MyKup As New BazaKomint
                    If MyKup.Podigni(.Sifra_Kup, PodigniOpcii.Postoecki, Nothing) Then
                        txtRok.Text = MyKup.Rok_Dosp.ToString
                        ' The Validated handlers are called directly, because setting Text does
                        ' not raise Validated and MojNar would otherwise keep the old term and
                        ' Sifra_Pat.
                        txtRok_Validated(Nothing, Nothing)
                        txtSifra_Pat.Text = MyKup.Sifra_pat
                        txtSifra_pat_Validated(Nothing, Nothing)
                        lblImePat.Text = ""
                        KomintTipKup = MyKup.TipKup
                        ' KDrugo1 "2" selects the second price button; any other value selects the
                        ' first.
                        If MyKup.KDrugo1 = "2" Then
                            MatStavki.btnCena2.Checked = True
                        Else
                            MatStavki.btnCena1.Checked = True
                        End If
                    End If
                End If
            End If

        End With
    End Sub
    Protected Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        MojNar.Sifra_Obj = lstObj.SelektiranaSifra
    End Sub
    Private Sub txtSifra_pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        MojNar.Sifra_Pat = txtSifra_Pat.Text
    End Sub
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        ' The due date is recomputed from the new term before the term is stored in MojNar.
        PresmDospevanje(True)
        MojNar.Rok = Konv.TxtVoInt(txtRok.Text)
    End Sub
    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        ' Reverse direction: the term is recomputed from the two dates and then stored. For "D",
        ' focus then jumps to the article field of the grid.
        PresmDospevanje(False)
        MojNar.Rok = Konv.TxtVoInt(txtRok.Text)
        If PodTipNar = "D" Then Me.ActiveControl = MatStavki.txtSifraArt
    End Sub
    ''' <summary>
    ''' Discount captured when txtUces is entered, so validation can tell whether it changed.
    ''' </summary>
    Dim bBeseUces As Decimal
    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MojNar.Uces = Konv.TxtVoDec(txtUces.Text)
        ' The new discount is pushed to every line only if it changed, at least one article
        ' exists, and the user confirms the "rabat-na-site" question, which defaults to yes.
        If MojNar.Uces <> bBeseUces AndAlso MatStavki.ImaBaremEdenArtikl AndAlso Msg.Norrelor("rabat-na-site", DaNe.Da) Then MatStavki.PostaviRabat(MojNar.Uces)
    End Sub
    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        MojNar.Kasa = Konv.TxtVoDec(txtKasa.Text)
    End Sub

    Private Sub txtUces_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Enter
        bBeseUces = Konv.TxtVoDec(txtUces.Text)
    End Sub

    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grboxEkst)
    End Sub
    ''' <summary>
    ''' Walks only the direct children of the block and hooks Enter on those that are OpstTextBox.
    ''' Nested controls and grboxTros are not covered.
    ''' </summary>
    Protected Sub DodajHandleriBlok(ByVal MojBlok As System.Windows.Forms.Control)
        Dim TekCnt As System.Windows.Forms.Control
        For Each TekCnt In MojBlok.Controls
            If TypeOf (TekCnt) Is OpstTextBox Then
                AddHandler TekCnt.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Entering any header text box lets MatStavki try to leave its line editing first.
        MatStavki.ProbajNazadStavki()
    End Sub

    ''' <summary>
    ''' Rejects a "K" document that lacks a customer, or lacks a Sifra_Pat when RelaxAuto is off.
    ''' Otherwise it converts the two tax boxes to "D"/"N" and hands lines and totals to MojNar.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If PodTipNar = "K" AndAlso MojNar.Sifra_Kup.Trim = "" Then
            MsgBox("Ne e vnesen Kupuvac")
            Return False
        End If
        If PodTipNar = "K" AndAlso MojNar.Sifra_Pat.Trim = "" AndAlso Not TekParam.RelaxAuto Then
            MsgBox("Ne e vnesen Komercijalist")
            Return False
        End If

        Dim SoDan2 As String, MagSoDan As String

        If chkSoDanok.Checked Then SoDan2 = "D" Else SoDan2 = "N"
        If chkMagSoDanok.Checked Then MagSoDan = "D" Else MagSoDan = "N"

        Dim PostaviNositel As String = ""

        ' The empty-location check is skipped when TekParam.AutoRelax is set.
        If Not TekParam.AutoRelax Then MatStavki.ProvPrazniLokac()

        ' AzurTip is "CENI" for "C" and empty for every other subtype.
        If PodTipNar = "C" Then MojNar.AzurTip = "CENI" Else MojNar.AzurTip = ""

        ' ZacuvajStavkiVoObj runs first, because it fills PostaviNositel, which NajdiSmestiZbirovi
        ' then needs along with the two flags.
        MatStavki.ZacuvajStavkiVoObj(MojNar, PostaviNositel)

        MojNar.NajdiSmestiZbirovi(SoDan2, MagSoDan, PostaviNositel)

        Return True
    End Function

    ''' <summary>
    ''' The copy count starts from TekParam.F3FriFri. Zero prints nothing; otherwise the user may
    ''' change the count or cancel. Each copy uses the routine chosen by PodTipNar.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim MyOE As String = txtSifra_oe.Text.Trim

        Dim KolkuDok As Integer = TekParam.F3FriFri
        If KolkuDok = 0 Then Exit Sub
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDok) = False Then Exit Sub
        Application.DoEvents()
        For I As Integer = 1 To KolkuDok
            If PodTipNar = "K" Then
                If TekParam.RelaxAuto Then
                    ' For "K", RelaxAuto decides between Naracka and PickingList.
                    IzvMater.Naracka("P", MyOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                Else
                    IzvMater.PickingList("P", MyOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, "X", DaNe.Ne, Nothing)
                End If
            ElseIf PodTipNar = "P" Then
                IzvMater.PickingList("P", MyOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, "P", DaNe.Ne, Nothing)
            ElseIf PodTipNar = "C" Then
                IzvMater.PickingList("P", MyOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, "C", DaNe.Ne, Nothing)
            ElseIf PodTipNar = "D" Then
                IzvMater.PickingList("P", MyOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, "X", DaNe.Da, Nothing)
            Else
                IzvMater.Naracka("P", MyOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
            End If
        Next
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Resource keys of the left-hand menu entries.
        Return New String() {"a-matdok", "a-katart", "a-komint", "a-kartart", "a-kartart", "a-tekzal", "a-kartkup", "a-kartdob", "a-analmatdok", "a-nalog"}
    End Function

    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum = True Then
            ' True derives the due date from the document date and the term; False derives the
            ' term from the two dates, e.g. the 1st to the 31st gives 30. txtRok is read with
            ' Konv.TxtVoInt when True is passed.
            txtDatum_dosp.Value = CType(DateAdd(DateInterval.Day, Konv.TxtVoInt(txtRok.Text), CType(txtDatum_dok.Value, Date)), Date)
        Else
            ' DateDiff counts day boundaries, so a due date before the document date yields a
            ' negative term.
            txtRok.Text = Convert.ToString(DateDiff(DateInterval.Day, CType(txtDatum_dok.Value, Date), CType(txtDatum_dosp.Value, Date)))
        End If
    End Sub

    ''' <summary>
    ''' Records the current customer and shows the object list, so the user can reach it while
    ''' editing. ZemiListaObj hides it again when there are no objects.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Enter
        bBeseSifraKup = MojNar.Sifra_Kup
        lblSifra_Obj.Visible = True
        lstObj.Visible = True
    End Sub


    Public Sub PrevzOdDokAct()

    End Sub

    Private Sub txtSifra_Pat_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Leave
        ' Leaving the Sifra_Pat field always moves focus to the article field of the item grid.
        Me.ActiveControl = MatStavki.txtSifraArt
    End Sub

    Private Sub txtDrugiTros_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugiTros.Leave
        ' "P" jumps to the grid after the last cost field, "C" after the due date.
        If PodTipNar = "P" Then Me.ActiveControl = MatStavki.txtSifraArt
    End Sub
    Private Sub txtDatum_Dosp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Leave
        If PodTipNar = "C" Then Me.ActiveControl = MatStavki.txtSifraArt
    End Sub
    Private Sub txtDatum_dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
        ' A new document date shifts the due date by the current term before the date is stored.
        PresmDospevanje(True)
        MojNar.Datum_dok = CType(txtDatum_dok.Value, Date)
    End Sub

    Private Sub txtIdentif_br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated

        MojNar.Identif_Br = txtIdentif_br.Text
    End Sub

    Private Sub txtDrugiTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugiTros.Validated
        ' The cost and rate fields are each parsed with Konv.TxtVoDec and stored in the matching
        ' MojNar property.
        MojNar.SiteTros = Konv.TxtVoDec(txtDrugiTros.Text)
    End Sub

    Private Sub txtPrevoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrevoz.Validated
        MojNar.Prevoz = Konv.TxtVoDec(txtPrevoz.Text)
    End Sub
    Private Sub txtOsigiruv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOsiguruv.Validated
        MojNar.Osiguruv = Konv.TxtVoDec(txtOsiguruv.Text)
    End Sub
    Private Sub txtCarina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCarina.Validated
        MojNar.Carina = Konv.TxtVoDec(txtCarina.Text)
    End Sub
    Private Sub txtSpedicija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpedicija.Validated
        MojNar.Spedicija = Konv.TxtVoDec(txtSpedicija.Text)
    End Sub
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojNar.Kurs = Konv.TxtVoDec(txtKurs.Text)
    End Sub
    Private Sub cmdPrevz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevz.Click
        Dim Pod As String = ""
        ' Asks for a subgroup, with cancel aborting; the choice is passed to
        ' MatStavki.PrevzOdSpecIzv.
        If Not Izbor.Opcii("prazen", "podgrupa", Pod, "Podgrupi", 6) Then Exit Sub
        MatStavki.PrevzOdSpecIzv(Pod)
    End Sub

End Class
