' Edits one BazaProdMest record on a MaskOpst-based form. NacrtajEkran lays out the labelled
' controls, and each control's Validated handler writes its value back into MoiProdMest. Data
' flows the other way through MoiProdMest_DodeliOdObj, which runs on the record's DodeliOdObj
' event and from OdPocetok and refills the controls from the record. ZemiListaObj fills the object
' list for the record's Sifra_Kup from the SP_PregledKObjekti stored procedure and hides the list
' when it has no real entries. DrugoProveriAkc checks the entered BrMotor and BarKod through
' shared BazaProdMest functions.
Imports System.Data.SqlClient

Partial Public Class MaskProdMest
    Inherits MaskOpst

    ''' <summary>
    ''' Several text boxes and code fields report through this one provider; NacrtajEkran sets its
    ''' container to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtOpis As New StrTextBox(50, "", True, GreskaProv)
    Private WithEvents txtOpis2 As New StrTextBox(50, "", True, GreskaProv)
    Private lblSifra As New Label
    Private lblImeObj As New Label
    Private lblSifra_Obj As New Label
    Private lblImeKup, lblSifra_Kup As New Label
    Private lblPosrednik As New Label
    Private lblImePosrednik As New Label
    Private lblOpis As New Label
    Private LblOpis2 As New Label
    ''' <summary>
    ''' A Label, not a text box, so Sifra_Kup can be shown but not typed here; only
    ''' MoiProdMest_DodeliOdObj writes it.
    ''' </summary>
    Private WithEvents lbltxtSifra_Kup As New Label
    Private WithEvents txtPosrednik As New TugaSifra("Komint", 6, lblImePosrednik, GreskaProv)

    ''' <summary>
    ''' Filled only by ZemiListaObj, which also switches it and its label between visible and
    ''' hidden.
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

    Private lblBarKod As New Label, lbllitri As New Label, lblBrMotor As New Label
    Private WithEvents txtLitri As New NumTextBox()
    Private WithEvents txtBarKod As New StrTextBox(50, "", True)
    Private WithEvents txtBrMotor As New StrTextBox(50, "", True)

    Private lblTipProdM As New Label
    Private WithEvents lstTipProdM As New OpstTugaComboBox("TIPPRODMESTO", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblFrizGolemina As New Label
    Private WithEvents lstFrizGolemina As New OpstTugaComboBox("FRIZGOLEMINA", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)


    Private lblProiz As New Label
    Private lblImeProiz As New Label
    Private WithEvents txtProiz As New TugaSifra("Komint", 6, lblImeProiz)

    Private lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox("+0")

    Private lblDimenzii As New Label
    Private WithEvents txtDimenzii As New OpstTextBox()

    Private lblLed As New Label
    Private lblOpisLed As New Label
    Private WithEvents txtLed As New StrTextBox(1, "DN", False, GreskaProv)

    Private lblZabel As New Label
    Private WithEvents txtZabeleska As New OpstTextMultBox("N")

    Private lblPatnici As New Label
    Private lblImePatnici As New Label
    Private WithEvents txtPatnici As New TugaSifra("Patnici", 3, lblImePatnici, GreskaProv, True)

    Private grboxOsn As New GroupBox

    Private lblPatZal As New Label

    ''' <summary>
    ''' Has no initializer because it needs the record passed to the constructor, so New creates it.
    ''' </summary>
    Private WithEvents txtSifra As Kluc
    Private WithEvents MoiProdMest As BazaProdMest

    Private bBeseSifraKup, bBeseSifraObj As String

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaProdMest, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        Me.InitializeComponent()
        MoiProdMest = LokObj
        MoiProdMest.ImeTugaSifra = True
        ' Kluc gets the record and the four navigation buttons.
        Me.txtSifra = New Kluc("ProdMest", 6, MoiProdMest, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Call OpstiPodatociForma("meni-podgr", 550, fontTekNum, 9)
        Call SetirajParamForma(TipoviMaski.Gusta)
        Call NovGroup(grboxOsn)
        Call DodPole("m-sifra", 6, lblSifra, txtSifra)
        Call DodPoleDesnoTxt(1, 15, lblSifra, lblPatZal)

        Call DodPole("Ime", 30, lblOpis, txtOpis)
        Call DodPole("m-opis", 30, LblOpis2, txtOpis2)

        Call DodPole("m-litri", 6, lbllitri, txtLitri)

        Call DodPole(AltIm.NajdiOpcImeMaska("p-serbr"), 20, lblBrMotor, txtBrMotor)

        Call DodPole("m-barkod", 20, lblBarKod, txtBarKod)

        Call DodPole(AltIm.NajdiOpcImeMaska("m-imetipprodm"), 30, lblTipProdM, lstTipProdM)

        Call DodPoleOpis("m-komint", 6, lblSifra_Kup, lbltxtSifra_Kup, lblImeKup, 20)

        Call DodPole("m-obj", 30, lblSifra_Obj, lstObj)
        Call DodPoleOpis("m-dobavuvac", 6, lblPosrednik, txtPosrednik, lblImePosrednik, 20)


        Call DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 3, lblPatnici, txtPatnici, lblImePatnici, 9)
        Call DodPole(AltIm.NajdiOpcImeMaska("m-sifravelic"), 30, lblFrizGolemina, lstFrizGolemina)

        Call NadoluTekMe()
        Call DodPoleOpis("p-proizv", 6, lblProiz, txtProiz, lblImeProiz)
        Call DodPole("m-godina", 4, lblGodina, txtGodina)

        Call DodPole(AltIm.NajdiOpcImeMaska("dimenzii"), 15, lblDimenzii, txtDimenzii)

        Call DodPole("leddioda", 2, lblLed, txtLed, lblOpisLed, "m-dod-dane")

        Call DodPole("p-zabel", 30, lblZabel, txtZabeleska)

        Call NadoluTekMe()
        Call ZavrsiGroup(624)

    End Sub

    ''' <summary>
    ''' Runs after the layout: it makes the object list taller, adds 20 to the notes box height,
    ''' sets the fonts, and lets lblPatZal grow to fit the code plus name written into it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()


        lstObj.Height = 400
        Me.ActiveControl = txtSifra
        txtZabeleska.Height = txtZabeleska.Height + 20
        txtZabeleska.Font = New Font(fontTekNum, 9)
        txtDimenzii.Font = New Font(fontTekNum, 9)

        lblPatZal.AutoSize = True

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 625
    End Function

    ''' <summary>
    ''' lblPatZal is cleared first because MoiProdMest_DodeliOdObj writes it only when
    ''' Sifra_Pat_Zaliha is non-empty and its lookup succeeds. Otherwise the old text would stay.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiProdMest.Odnovo()
        lblPatZal.Text = ""
        Call MoiProdMest_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub

    ''' <summary>
    ''' Copies every record field into its control. The record is not changed here, so the Validated
    ''' handlers below are what carry edits back.
    ''' </summary>
    Private Sub MoiProdMest_DodeliOdObj() Handles MoiProdMest.DodeliOdObj
        Dim BrPoznato As String = ""


        With MoiProdMest

            txtSifra.Text = .Sifra

            txtOpis.Text = .Opis
            txtOpis2.Text = .Opis2

            txtBrMotor.Text = .BrMotor
            txtBarKod.Text = .BarKod

            ' Litri passes through ObjVoInt on the way in and on the way out in
            ' txtLitri_Validated.
            txtLitri.Text = ObjVoInt(.Litri)

            txtPosrednik.Text = .Posrednik
            lblImePosrednik.Text = UnvKomObj.KomDajIme(.Posrednik)

            lbltxtSifra_Kup.Text = .Sifra_Kup
            lblImeKup.Text = UnvKomObj.KomDajIme(.Sifra_Kup)

            ' Cleared before the reload so that a record with a blank Sifra_Kup does not keep the
            ' previous record's objects.
            lstObj.BrisiCelaLista()
            If .Sifra_Kup.Trim <> "" Then
                Call ZemiListaObj(.Sifra_Kup, .Sifra_Obj)
            End If

            lstTipProdM.NajdiPrikazi(.Sif_TipProdM, .ImeTipProdM)
            lstFrizGolemina.NajdiPrikazi(.Sifra_Golemina, .ImeGolemina)

            txtProiz.Text = .Proizv
            txtGodina.Text = .Godina

            txtDimenzii.Text = .Dimenzii

            txtLed.Text = .Led

            txtZabeleska.Text = .Zabel

            txtPatnici.Text = Convert.ToString(.Sifra_pat)

            ' A non-empty code is looked up in BazaPatnici, and the label shows the code, two
            ' spaces, then the trimmed name. If the lookup fails, the label is left as it was.
            BrPoznato = ObjVoStr(.Sifra_Pat_Zaliha)

            If BrPoznato <> "" Then
                Dim SifPat As New BazaPatnici
                Dim G As Greski
                If SifPat.Podigni(BrPoznato, PodigniOpcii.Postoecki, G) = True Then
                    lblPatZal.Text = BrPoznato & "  " & SifPat.Ime.Trim
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control back into the same-named record property. A field
    ''' the user never leaves keeps its loaded value.
    ''' </summary>
    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MoiProdMest.Opis = txtOpis.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis2.Validated
        MoiProdMest.Opis2 = txtOpis2.Text
    End Sub

    Private Sub txtBarKod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBarKod.Validated
        MoiProdMest.BarKod = txtBarKod.Text
    End Sub

    Private Sub txtBrMotor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrMotor.Validated
        MoiProdMest.BrMotor = txtBrMotor.Text
    End Sub

    Private Sub txtLitri_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLitri.Validated
        MoiProdMest.Litri = ObjVoInt(txtLitri.Text)
    End Sub

    ''' <summary>
    ''' Keeps the record's Sifra_Obj as it was when the list gained focus.
    ''' </summary>
    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
        bBeseSifraObj = MoiProdMest.Sifra_Obj
    End Sub

    Protected Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        MoiProdMest.Sifra_Obj = lstObj.SelektiranaSifra()
    End Sub

    ''' <summary>
    ''' Rebuilds lstObj for customer SifKup, reselects SifObj, and then sets MoiProdMest.Sifra_Obj
    ''' and the list's visibility from how many real objects were read.
    ''' </summary>
    Protected Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String, Optional ByVal DrugKomint As Boolean = False)
        Dim BrObj As Integer = 0
        Dim VoTAbelaOBJ As String

        Dim KomintEntry As New BazaKomint, G As Greski

        Dim ImeObj As String
        Dim SifObjSQL As String
        Dim IspravnoSql As Boolean

        Dim SqlKomanda As SqlCommand
        Dim SqlPar As SqlParameter
        Dim SqlReader As SqlDataReader = Nothing

        lstObj.BrisiCelaLista()

        ' If the customer cannot be loaded, the flag falls back to "N", so no query runs and the
        ' list ends up hidden.
        If KomintEntry.Podigni(SifKup, PodigniOpcii.Postoecki, G) = True Then
            VoTAbelaOBJ = KomintEntry.ImaObj
        Else
            VoTAbelaOBJ = "N"
        End If

        If VoTAbelaOBJ = "D" Then

            SqlKomanda = New SqlCommand

            Try
                With SqlKomanda
                    .CommandType = System.Data.CommandType.StoredProcedure
                    .CommandText = "SP_PregledKObjekti"
                    .Connection = cn

                    .Parameters.Clear()
                    ' @Greska is the procedure's return value, read after the loop; zero means the
                    ' rows are kept.
                    SqlPar = .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                    SqlPar = .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    SqlPar.Direction = ParameterDirection.ReturnValue

                    SqlReader = .ExecuteReader

                    Do While SqlReader.Read()
                        SifObjSQL = SqlReader("Sifra_Obj").ToString
                        ImeObj = SqlReader("ImeObj").ToString

                        lstObj.Dodaj(SifObjSQL, ImeObj)
                        ' Every row is added, but a row whose code is "0" is not counted: rows
                        ' "0", "12" and "15" give BrObj = 2.
                        If SifObjSQL <> "0" Then BrObj = BrObj + 1
                    Loop

                    SqlReader.Close()

                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        IspravnoSql = True
                    Else
                        IspravnoSql = False
                    End If


                    If IspravnoSql = True Then

                        ' Reselects the stored object only after all rows are in the list.
                        lstObj.OdberiZapis(SifObj)

                    Else
                        ' A non-zero return value throws away any rows already added, and the
                        ' count goes back to zero.
                        lstObj.BrisiCelaLista()
                        BrObj = 0
                    End If

                End With

            Catch ExpSql As Exception
                IspravnoSql = False
                ' Failures are only shown to the user; the reader is closed here because the
                ' normal Close is skipped when the loop throws.
                MessageBox.Show(ExpSql.GetBaseException.ToString & " " & ExpSql.Message)
                If Not SqlReader Is Nothing AndAlso Not SqlReader.IsClosed Then SqlReader.Close()
            End Try

        End If

        ' With BrObj = 2 the list stays visible and the record takes the selected code. With BrObj
        ' = 0, whether from no rows, only a "0" row, a flag other than "D" or a failed call, the
        ' record's Sifra_Obj becomes "".
        If BrObj > 0 Then
            MoiProdMest.Sifra_Obj = lstObj.SelektiranaSifra
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MoiProdMest.Sifra_Obj = ""
            If Me.ActiveControl Is lstObj Then
                ' Focus is moved on with Tab before the list is hidden, so it does not stay on a
                ' control that is about to be hidden.
                SendKeys.Send(vbTab)
            End If
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Checks the trimmed BrMotor and BarKod against the current key txtSifra.Text. A blank field
    ''' skips its check.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim ProdStr As String
        Dim IspravnoProducer As Boolean = True

        ProdStr = ""

        If txtBrMotor.Text.Trim <> "" Then

            IspravnoProducer = BazaProdMest.ProveriBrMotor(txtBrMotor.Text.Trim, txtSifra.Text, ProdStr)

            If ProdStr <> "" Then
                ' The message appears whenever the check leaves ProdStr non-empty, even when it
                ' passes.
                Msg.Por("istbroj-zasifr", ProdStr)
            End If

            ' A failed BrMotor check returns at once, so BarKod is not checked and its message is
            ' not shown.
            If IspravnoProducer = False Then
                Return False
            End If

        End If

        If txtBarKod.Text.Trim <> "" Then

            ProdStr = ""

            IspravnoProducer = BazaProdMest.ProveriBarKod(txtBarKod.Text.Trim, txtSifra.Text, ProdStr)

            If ProdStr <> "" Then
                Msg.Por("istbarkod-zasifr", ProdStr)
            End If

        End If

        ' This is the BarKod result, or True when BarKod is blank, because reaching this point
        ' means the BrMotor check passed.
        Return IspravnoProducer


    End Function

    Private Sub txtPosrednik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosrednik.Validated
        MoiProdMest.Posrednik = txtPosrednik.Text
    End Sub

    Private Sub lstTipProdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipProdM.Validated
        ' The type and size codes are trimmed before storing; the plain text fields above are
        ' stored untrimmed.
        MoiProdMest.Sif_TipProdM = lstTipProdM.SelektiranaSifra.Trim
    End Sub

    Private Sub lstFrizGolemina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFrizGolemina.Validated
        MoiProdMest.Sifra_Golemina = lstFrizGolemina.SelektiranaSifra.Trim
    End Sub

    Private Sub txtProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProiz.Validated
        MoiProdMest.Proizv = txtProiz.Text
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        MoiProdMest.Godina = txtGodina.Text
    End Sub

    Private Sub txtLed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLed.Validated
        MoiProdMest.Led = txtLed.Text
    End Sub

    Private Sub txtZabeleska_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabeleska.Validated
        MoiProdMest.Zabel = txtZabeleska.Text.Trim
    End Sub


    Private Sub txtDimenzii_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDimenzii.Validated
        MoiProdMest.Dimenzii = txtDimenzii.Text.Trim
    End Sub

    Private Sub txtPatnici_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnici.Validated
        ' The passenger code is stored as trimmed text. The load side fills the box with
        ' Convert.ToString of the record value.
        MoiProdMest.Sifra_pat = txtPatnici.Text.Trim
    End Sub

    ''' <summary>
    ''' Menu keys for the left-hand menu, starting with an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-tipprodmesto", "a-prodmest", "a-vnes_prodmest", "a-kart_prodmest", "a-pecdok_prodmest", "a-preg_prodmest", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
