' Edits one record held in a BazaPodZStoka object through a form whose key box, txtSifra, is a
' Kluc bound to that object and to the base form's navigation buttons. Data moves both ways. The
' object's DodeliOdObj event refills the input controls from its properties, and each control's
' Validated handler writes its value back to the matching property. The key is checked against the
' database when it is validated, and F11 lets the user pick it from a lot dialog. The cmdPrevzLot
' button copies most fields from another lot's record. ZemiListaObj fills, shows or hides the
' object list for the customer in txtSifraKupO and keeps SifObjOdg in step with what the list
' holds.
Partial Public Class MaskPodZStoka

    Private Const OrgEdZstoka As String = "2"
    ''' <summary>
    ''' Given only to txtPol; NacrtajEkran points it at this form before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblSifra As New Label
    Private grboxOsn As New GroupBox
    Private grboxDrug As New GroupBox
    Private lblImeZS, lblOpisZS As New Label
    Private lblLotovi As New Label
    Private lblDatumIzd As New Label
    Private WithEvents txtDatumIzd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatumRag As New Label
    Private WithEvents txtDatumRag As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatumSert As New Label
    Private WithEvents txtDatumSert As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatumKol As New Label
    Private WithEvents txtDatumKol As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPol, lblDodPol As New Label
    Private WithEvents txtPol As New StrTextBox(1, "21", True, GreskaProv)
    Private lblRasa As New Label
    Private WithEvents txtRasa As New StrTextBox(20, "", True, Nothing)
    Private lblBrMarkMajka As New Label
    Private WithEvents txtBrMarkMajka As New StrTextBox(20, "", True, Nothing)
    Private lblBrSertif As New Label
    Private WithEvents txtBrSertif As New StrTextBox(20, "", True, Nothing)
    Private lblSifraKupO, lblImeKupO As New Label
    ''' <summary>
    ''' The customer code that drives the object list; lblImeKupO is handed to it and is cleared
    ''' again by OdPocetok.
    ''' </summary>
    Private WithEvents txtSifraKupO As New TugaSifra("Komint", 6, lblImeKupO, Nothing)
    ''' <summary>
    ''' Filled only by ZemiListaObj, and left visible only when it holds at least one code other
    ''' than "0".
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    Private bBeseKom As String
    Private lblSifraKupS, lblImeKupS As New Label
    Private WithEvents txtSifraKupS As New TugaSifra("Komint", 6, lblImeKupS, Nothing)
    ''' <summary>
    ''' Not created at declaration, because its constructor needs MoiPodZStoka and the navigation
    ''' buttons.
    ''' </summary>
    Private WithEvents txtSifra As Kluc
    Private lblRodenoVo As New Label
    Private WithEvents txtRodenoVo As New StrTextBox(3, "", True, Nothing)
    Private lblOdgledanoVo As New Label
    Private WithEvents txtOdgledanoVo As New StrTextBox(3, "", True, Nothing)
    Private lblZaklanoVo As New Label
    Private WithEvents txtZaklanoVo As New StrTextBox(20, "", True, Nothing)
    Private lblRasecenoVo As New Label
    Private WithEvents txtRasecenoVo As New StrTextBox(20, "", True, Nothing)
    Private lblDat_Rasekuv As New Label
    Private WithEvents txtDat_Rasekuv As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblUvoznik As New Label
    Private WithEvents txtUvoznik As New StrTextBox(20, "", True, Nothing)
    Private sPoraka As String = ""
    ''' <summary>
    ''' bBeseSifraKup holds the trimmed customer code as it was when txtSifraKupO got focus, for
    ''' comparison when that box is validated.
    ''' </summary>
    Private bBeseSifraKup, bBeseSifraObj As String
    ''' <summary>
    ''' Key passed to the constructor; DrugoLoad puts it into txtSifra when it is not empty.
    ''' </summary>
    Private BrMarkicaNadv As String = ""
    Private WithEvents cmdPrevzLot As New System.Windows.Forms.Button

    ''' <summary>
    ''' Declared WithEvents so that MoiPodZStoka_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj.
    ''' </summary>
    Private WithEvents MoiPodZStoka As BazaPodZStoka

    ''' <summary>
    ''' The Kluc key box is built last, once MoiPodZStoka is assigned, and is bound to that object
    ''' and to the four navigation buttons.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPodZStoka, ByVal AktMoznost As String, ByVal BrMarkica As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        BrMarkicaNadv = BrMarkica
        MoiPodZStoka = LokObj
        txtSifra = New Kluc("PodZStoka", 20, MoiPodZStoka, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    ''' <summary>
    ''' Lays out two group boxes. The first holds the key, the lot description and the copy button;
    ''' the second holds the remaining fields in the order of the calls.
    ''' </summary>
    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kdr1", 600, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("brmark", 15, lblSifra, txtSifra)
        DodLabelaDesno(1, 20, lblLotovi, resTek.GetStrRob("m-lotovi_poart"), 30)
        DodLabela("", lblOpisZS)
        NadoluTekMe(0.5)
        ' The button is placed by hand 5 pixels below lblLotovi and reads that label's position,
        ' so this block has to come after the call that adds the label.
        With cmdPrevzLot
            .Location = New System.Drawing.Point(lblLotovi.Left, lblLotovi.Top + lblLotovi.Height + 5)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("prevz")
            ' Tabbing skips the button, so keyboard entry moves straight from field to field.
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            grboxOsn.Controls.Add(cmdPrevzLot)
        End With
        ZavrsiGroup(650)

        NovGroup(grboxDrug)
        DodPole("rasa", 15, lblRasa, txtRasa)
        DodPole("datizd", 8, lblDatumIzd, txtDatumIzd)
        DodPole("datragj", 8, lblDatumRag, txtDatumRag)
        DodPoleDesno("m-rodenovo", 5, lblRodenoVo, txtRodenoVo)
        DodPole("m-odgledanovo", 5, lblOdgledanoVo, txtOdgledanoVo)
        DodPole("m-pol", 2, lblPol, txtPol, lblDodPol, "dod-mz")
        DodPole("brmark-majka", 15, lblBrMarkMajka, txtBrMarkMajka)
        DodPoleOpis("kup-odg", 6, lblSifraKupO, txtSifraKupO, lblImeKupO, 20)
        DodPole("obj-odg", 20, lblSifra_Obj, lstObj)
        DodPole("brzdr-sert", 15, lblBrSertif, txtBrSertif)
        DodPoleOpis("kup-sert", 6, lblSifraKupS, txtSifraKupS, lblImeKupS, 20)
        DodPole("dat-sert", 8, lblDatumSert, txtDatumSert)
        DodPole("dat-kol", 8, lblDatumKol, txtDatumKol)
        DodPoleDesno("m-zaklanovo", 15, lblZaklanoVo, txtZaklanoVo)
        DodPole("m-datum_rasek", 8, lblDat_Rasekuv, txtDat_Rasekuv)
        DodPoleDesno("m-rasecenovo", 15, lblRasecenoVo, txtRasecenoVo)
        DodPole("m-uvoznik", 15, lblUvoznik, txtUvoznik)
        ZavrsiGroup(650)
    End Sub

    ''' <summary>
    ''' Presets the key passed to the constructor, then focuses the key box and widens the form by
    ''' 50 pixels.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()
        If BrMarkicaNadv <> "" Then
            txtSifra.Text = BrMarkicaNadv
        End If
        Me.ActiveControl = txtSifra
        Me.Width = Me.Width + 50
    End Sub

    ''' <summary>
    ''' Resets the object, then refills the controls directly from the reset values. The two name
    ''' labels are cleared afterwards because DodeliOdObj does not touch them.
    ''' </summary>
    Protected Overloads Overrides Sub OdPocetok()
        MoiPodZStoka.Odnovo()

        MoiPodZStoka_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

        lblImeKupO.Text = ""
        lblImeKupS.Text = ""

    End Sub
    ''' <summary>
    ''' Copies every stored property into its control and clears the lot description. The object
    ''' list is emptied first and rebuilt only for a non-blank customer code. Because ZemiListaObj
    ''' writes SifObjOdg back, a customer whose list has no code other than "0" ends with SifObjOdg
    ''' set to "".
    ''' </summary>
    Private Sub MoiPodZStoka_DodeliOdObj() Handles MoiPodZStoka.DodeliOdObj
        With MoiPodZStoka
            txtSifra.Text = .Sifra
            lblOpisZS.Text = ""
            txtDatumIzd.Value = .DatumIzd
            txtDatumRag.Value = .DatumRagj
            txtPol.Text = .Pol
            txtRasa.Text = .Rasa
            txtBrMarkMajka.Text = .BrMarkMajka
            txtSifraKupO.Text = .SifKupOdg
            lstObj.BrisiCelaLista()
            If .SifKupOdg.Trim <> "" Then
                ZemiListaObj(.SifKupOdg, .SifObjOdg, False)
            End If
            txtBrSertif.Text = .BrSertifZdr
            txtSifraKupS.Text = .SifKupSert
            txtDatumSert.Value = .DatumSert
            txtDatumKol.Value = .DatumKol
            txtRodenoVo.Text = .RodenoVo
            txtOdgledanoVo.Text = .OdgledanoVo
            txtZaklanoVo.Text = .ZaklanoVo
            txtRasecenoVo.Text = .RasecenoVo
            txtDat_Rasekuv.Value = .Dat_Rasekuv
            txtUvoznik.Text = .Uvoznik
        End With
    End Sub
    ''' <summary>
    ''' Each Validated handler from here down copies its control's value into the matching property,
    ''' so the object sees an edit only once validation has passed and focus has left the control.
    ''' </summary>
    Private Sub txtDatumIzd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumIzd.Validated
        MoiPodZStoka.DatumIzd = txtDatumIzd.Value
    End Sub
    Private Sub txtDatumRag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumRag.Validated
        MoiPodZStoka.DatumRagj = txtDatumRag.Value
    End Sub
    Private Sub txtPol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPol.Validated
        MoiPodZStoka.Pol = txtPol.Text
    End Sub
    Private Sub txtRasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRasa.Validated
        MoiPodZStoka.Rasa = txtRasa.Text
    End Sub
    Private Sub txtBrMarkMajka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrMarkMajka.Validated
        MoiPodZStoka.BrMarkMajka = txtBrMarkMajka.Text
    End Sub
    ''' <summary>
    ''' Shows the list and its label on entry so the list can be tabbed to next, and records the
    ''' code before any edit.
    ''' </summary>
    Private Sub txtSifraKupO_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKupO.Enter
        lblSifra_Obj.Visible = True
        lstObj.Visible = True
        bBeseSifraKup = txtSifraKupO.Text.Trim
    End Sub
    ''' <summary>
    ''' The trimmed code is stored first, so ZemiListaObj reads the new SifKupOdg. A blank code
    ''' skips the reload and leaves the list and its visibility as they were. DrugKomint is False
    ''' only when the code is unchanged since txtSifraKupO_Enter.
    ''' </summary>
    Private Sub txtSifraKupO_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKupO.Validated
        MoiPodZStoka.SifKupOdg = txtSifraKupO.Text.Trim
        Dim SifKupOdg As String = txtSifraKupO.Text.Trim
        If SifKupOdg <> "" Then
            Dim DrugKomint As Boolean = True
            If SifKupOdg = bBeseSifraKup Then
                DrugKomint = False
            End If
            ZemiListaObj(MoiPodZStoka.SifKupOdg, MoiPodZStoka.SifObjOdg, DrugKomint)
        End If
    End Sub
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglPodZStoka("G")
    End Sub
    ''' <summary>
    ''' Stores whatever code the list has selected when focus leaves it.
    ''' </summary>
    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        MoiPodZStoka.SifObjOdg = lstObj.SelektiranaSifra
    End Sub
    Private Sub txtBrSertif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrSertif.Validated
        MoiPodZStoka.BrSertifZdr = txtBrSertif.Text
    End Sub
    ''' <summary>
    ''' Stored untrimmed, unlike SifKupOdg.
    ''' </summary>
    Private Sub txtSifraKupS_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraKupS.Validated
        MoiPodZStoka.SifKupSert = txtSifraKupS.Text
    End Sub
    Private Sub txtDatumSert_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumSert.Validated
        MoiPodZStoka.DatumSert = txtDatumSert.Value
    End Sub
    Private Sub txtDatumKol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumKol.Validated
        MoiPodZStoka.DatumKol = txtDatumKol.Value
    End Sub
    ''' <summary>
    ''' Upper-cased in the box before it is stored, so the control and the object hold the same
    ''' text.
    ''' </summary>
    Private Sub txtRodenoVo_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRodenoVo.Validated
        txtRodenoVo.Text = txtRodenoVo.Text.ToUpper
        MoiPodZStoka.RodenoVo = txtRodenoVo.Text
    End Sub
    Private Sub txtOdgledanoVo_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOdgledanoVo.Validated
        txtOdgledanoVo.Text = txtOdgledanoVo.Text.ToUpper
        MoiPodZStoka.OdgledanoVo = txtOdgledanoVo.Text
    End Sub
    Private Sub txtZaklanoVo_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtZaklanoVo.Validated
        MoiPodZStoka.ZaklanoVo = txtZaklanoVo.Text
    End Sub
    Private Sub txtRasecenoVo_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRasecenoVo.Validated
        MoiPodZStoka.RasecenoVo = txtRasecenoVo.Text
    End Sub
    Private Sub txtDat_Rasekuv_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDat_Rasekuv.Validated
        MoiPodZStoka.Dat_Rasekuv = txtDat_Rasekuv.Value
    End Sub
    Private Sub txtUvoznik_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUvoznik.Validated
        MoiPodZStoka.Uvoznik = txtUvoznik.Text
    End Sub
    ''' <summary>
    ''' Rebuilds the object list for customer SifKup. The customer is loaded first, and only an
    ''' ImaObj of "D" leads to the stored procedure. broj counts the returned codes other than "0"
    ''' and decides the outcome. For example, rows "0" and "15" give broj 1, so the list is shown
    ''' and its selection is stored. A lone "0" row gives broj 0, so the list is hidden and
    ''' SifObjOdg becomes "".
    ''' </summary>
    Protected Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String, ByVal DrugKomint As Boolean)
        Dim ImaObj As String
        Dim KtoKup As BazaKomint = New BazaKomint
        Dim G As Greski
        Dim broj As Integer = 0
        lstObj.BrisiCelaLista()
        ' A customer that cannot be loaded is treated as having no objects, so the list stays
        ' empty.
        If KtoKup.Podigni(SifKup, PodigniOpcii.Postoecki, G) Then
            With KtoKup
                ImaObj = .ImaObj
            End With
        Else
            ImaObj = "N"
        End If
        If ImaObj = "D" Then
            Dim SqlKom As New SqlClient.SqlCommand
            Dim cmdSpecKol As SqlClient.SqlCommand
            Dim sName As String
            Dim rkomint As SqlClient.SqlDataReader
            Dim SifKom, ImeObj As String
            Dim other As Boolean
            sName = "SP_PregledKObjekti"
            Try
                cmdSpecKol = SqlKom
                With cmdSpecKol
                    .CommandType = 4   ' CommandType.StoredProcedure !!!
                    .CommandText = sName
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    rkomint = .ExecuteReader(CommandBehavior.Default)
                    Do While rkomint.Read
                        SifKom = rkomint("Sifra_Obj").ToString
                        ImeObj = rkomint("ImeObj").ToString
                        lstObj.Dodaj(SifKom, ImeObj)
                        ' A "0" row is still added to the list, but only other codes count toward
                        ' showing it.
                        If SifKom <> "0" Then
                            broj += 1
                        End If
                    Loop
                    rkomint.Close()
                    ' A return value of 0 means the rows may be kept. Any other value leaves the
                    ' list empty, so it ends up hidden. It is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        other = True
                    Else
                        other = False
                    End If
                    If other = True Then
                        ' Tries to preselect the code passed in, such as the stored SifObjOdg when
                        ' the record is refilled.
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        broj = 0
                    End If
                End With
            Catch ex As Exception
                ' Rows read before the failure stay in the list and in broj, so the visibility
                ' check below still applies to them.
                other = False
                MessageBox.Show(ex.GetBaseException().ToString & " " & ex.Message)
                If Not rkomint Is Nothing Then
                    If Not rkomint.IsClosed Then rkomint.Close()
                End If
            End Try
        End If

        ' With at least one real code, the selection is written to the object at once, so it is
        ' kept even if the user never visits the list.
        If broj > 0 Then
            MoiPodZStoka.SifObjOdg = lstObj.SelektiranaSifra
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MoiPodZStoka.SifObjOdg = ""
            ' Focus is moved on with a Tab before the list is hidden, so it does not stay on a
            ' control that is about to become invisible.
            If Me.ActiveControl Is lstObj Then
                SendKeys.Send(vbTab)
            End If
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Checks that the typed key exists as a lot. A found lot shows its article code and name in
    ''' lblOpisZS. A missing one shows a message and blanks both the key and the description. An
    ''' empty key skips the check.
    ''' </summary>
    Private Sub txtSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated
        Dim CmdKom As SqlClient.SqlCommand
        Dim objLot As SqlClient.SqlDataReader
        If txtSifra.Text <> "" Then
            CmdKom = New SqlClient.SqlCommand
            Try
                With CmdKom
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Dali_Postoi_Lot_ZivaStoka"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@LotBr", txtSifra.Text))
                    objLot = .ExecuteReader()
                End With
                If objLot.Read Then
                    lblOpisZS.Text = Konv.ObjVoStr(objLot("Sifra_Art")) & " " & Konv.ObjVoStr(objLot("ImeArt"))
                Else
                    Msg.Por("NePostoiLot")
                    lblOpisZS.Text = ""
                    txtSifra.Text = ""
                End If
                objLot.Close()
            Catch ex As Exception
                ' objLot is Nothing if ExecuteReader itself threw. The inner Try swallows the
                ' error that closing it would then raise, so the original message still shows.
                Try
                    objLot.Close()
                Catch ex2 As Exception
                End Try
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' F11 asks for an article code and exits if the choice is cancelled. It then configures, but
    ''' does not run, a stored-procedure command and hands it to frmSelektWHMLot together with the
    ''' current key. The key box takes whatever OdbranLotBr holds once the dialog closes.
    ''' </summary>
    Private Sub txtSifra_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifra.KeyUp
        If e.KeyCode = Keys.F11 Then
            Dim CmdKom As SqlClient.SqlCommand = New SqlClient.SqlCommand
            Dim sErr As Boolean = False
            Dim srFakt As Decimal = 1
            Dim SifArt As String = ""

            If Not Izbor.Opcii("pregled", "pregl-lot-za-art", SifArt, "KatArt", 6) Then Exit Sub

            Try
                With CmdKom
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_zal_art_od_WhmSost"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", OrgEdZstoka))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifArt))
                    .Parameters.Add(New SqlClient.SqlParameter("@SamoDozvIsporaka", "D"))
                End With
                Using vLotovi As New frmSelektWHMLot(CmdKom, txtSifra.Text, "1", "", SostDataObj.DefiniranNov, srFakt, "D", "I", 1)
                    vLotovi.ShowDialog()
                    Dim LotodbBr As String = vLotovi.OdbranLotBr
                    txtSifra.Text = LotodbBr
                    vLotovi.Close()
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Sub cmdPrevzLot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzLot.Click
        Dim CmdKom As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim sErr As Boolean = False
        Dim SifLot As String = ""

        ' Asks for the lot to copy from and does nothing if the choice is cancelled.
        If Not Izbor.Opcii("pregled", "prevz-od-lot", SifLot, 10) Then Exit Sub

        Try
            Dim PodZS As BazaPodZStoka = New BazaPodZStoka
            With PodZS
                Dim G As Greski
                ' Sixteen properties are copied from the loaded lot. Sifra and Pol are not among
                ' them, so the key and that field keep their current values.
                If PodZS.Podigni(SifLot, PodigniOpcii.Postoecki, G) Then
                    With MoiPodZStoka
                        .BrMarkMajka = PodZS.BrMarkMajka
                        .BrSertifZdr = PodZS.BrSertifZdr
                        .Dat_Rasekuv = PodZS.Dat_Rasekuv
                        .DatumIzd = PodZS.DatumIzd
                        .DatumKol = PodZS.DatumKol
                        .DatumRagj = PodZS.DatumRagj
                        .DatumSert = PodZS.DatumSert
                        .OdgledanoVo = PodZS.OdgledanoVo
                        .Rasa = PodZS.Rasa
                        .RasecenoVo = PodZS.RasecenoVo
                        .RodenoVo = PodZS.RodenoVo
                        .SifKupOdg = PodZS.SifKupOdg
                        .SifKupSert = PodZS.SifKupSert
                        .SifObjOdg = PodZS.SifObjOdg
                        .Uvoznik = PodZS.Uvoznik
                        .ZaklanoVo = PodZS.ZaklanoVo
                    End With
                    ' The copies above go straight to the object and bypass the controls, so the
                    ' form is refilled from it here.
                    MoiPodZStoka_DodeliOdObj()
                Else
                    Msg.Por("NePostoiLot")
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
