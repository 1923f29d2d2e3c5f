''' <summary>
''' Lets the user change the stored selling prices of one article at a time. Entering an article
''' code loads its prices into editable boxes and also into hidden labels, so each price slot
''' carries its old and new value side by side. Each price edit recomputes and shows the percentage
''' of every price over a base price. Running the processing writes each configured slot whose value
''' changed through a stored procedure, optionally passes the new price to linked organisational
''' units, and clears the form for the next article. The TekParam settings that decide which slots
''' exist are read both in the layout and in the execution, so those two places must stay in step.
''' </summary>
Public Class ObrPromProdCena
    Inherits WTrgP.ObrOpst

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim bPodgr As String = ""
    ''' <summary>
    ''' Percentages read once, when the form instance is created. DefSpecMarza copies the first two
    ''' into the margin boxes and PredlCena5 uses the third, so a changed parameter only takes
    ''' effect in a newly opened form.
    ''' </summary>
    Dim Proc2C As Double = TekParam.ZemiDouble("proc_2c")
    Dim Proc4C As Double = TekParam.ZemiDouble("proc_4c")
    Dim Proc5C As Double = TekParam.ZemiDouble("proc_5c")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Call InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "PROMENA NA PRODA@NI CENI"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

#Region "Kreiranje eden objekt"
    Dim lblSifArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblCena1 As New Label
    Dim lblCena2 As New Label
    Dim lblCena3 As New Label
    Dim lblStCena1 As New Label
    Dim lblStCena2 As New Label
    Dim lblStCena3 As New Label
    Dim lblCena4 As New Label
    Dim lblCena5 As New Label
    Dim lblCena6 As New Label
    Dim lblStCena4 As New Label
    Dim lblStCena5 As New Label
    Dim lblStCena6 As New Label
    Dim lblSpeCena As New Label    'posebna cena 16lipa2007
    Dim lblStSpeCena As New Label
    Private WithEvents txtCena1 As New NumTextBox
    Private WithEvents txtCena2 As New NumTextBox
    Private WithEvents txtCena3 As New NumTextBox
    Private WithEvents txtCena4 As New NumTextBox
    Private WithEvents txtCena5 As New NumTextBox
    Private WithEvents txtCena6 As New NumTextBox
    Private WithEvents txtSpeCena As New NumTextBox
    Dim lblMarza2 As New Label
    Dim lblMarza3 As New Label
    Dim lblMarza4 As New Label
    Dim lblMarza5 As New Label
    Dim lblMarza6 As New Label
    Dim lblSpecMarza2 As New Label
    Dim lblSpecMarza4 As New Label
    Private WithEvents txtSpecMarza2 As New NumTextBox
    Private WithEvents txtSpecMarza4 As New NumTextBox
    Dim lblOpisPrazen As New Label
    Dim lblOpisCena As New Label
    Dim lblOpisMarza As New Label
    Dim lblOpisVnesSpecMarza As New Label
    Dim lblOpisSpecMarza As New Label
    Dim lblKopcePredlozi As New Label
    Private WithEvents btnKopcePredlozi As New System.Windows.Forms.Button

    ''' <summary>
    ''' Builds the left panel row by row. Price 1 is always drawn. Prices 2 and 3 are drawn when
    ''' CeniFixKolku is above 1 and 2, prices 4 to 6 when CeniFixDod is above 0, 1 and 2, and the
    ''' special price when SpeCenaSifrovnik is "D". For example, CeniFixKolku = 2 and CeniFixDod = 1
    ''' gives rows 1, 2 and 4.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim KolPosCeni As Integer = TekParam.CeniFixKolku

        GreskaProv.ContainerControl = Me
        'pocetok na prozorec:
        Call OpstiPodatociForma("meni-promcena", 380, fontTekNum, 9, 880)
        Call SetirajParamForma(TipoviMaski.Gusta)
        Call NovContainer(pnlLev)
        Call NovBezGroup()
        Call NadoluTekMe(0.7)
        Call DodPoleOpisMe("p-art", 8, lblSifArt, txtSifArt, lblImeArt, 20)
        Call NadoluTekMe(1)
        Call DodPoleMe("prazen", 8, lblOpisPrazen, lblOpisCena)
        lblOpisCena.Text = resTek.GetStrRob("m-cena")
        ' Header row: column 1 holds the percentage over price 1. Columns 2 and 3 exist only for
        ' the one firm value tested below, and hold the entered special margin and its computed
        ' result.
        Call DodPoleMeDesnoTxt(1, 10, lblCena2, lblOpisMarza)
        lblOpisMarza.Text = resTek.GetStrRob("proc-prva-cena")

        If TekParam.KojaFirma = "CALNOREL" Then
            Call DodPoleMeDesnoTxt(2, 10, lblCena2, lblOpisVnesSpecMarza)
            lblOpisVnesSpecMarza.Text = resTek.GetStrRob("proc-spec-vnes")
            Call DodPoleMeDesnoTxt(3, 10, lblCena2, lblOpisSpecMarza)
            lblOpisSpecMarza.Text = resTek.GetStrRob("proc-spec")
        End If
        ' The slot after each price box receives a lblSt label. DrugoLoad hides these labels, and
        ' they keep the old price that IzvrsiObrabotka compares against.
        Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslov1, 8, lblCena1, txtCena1, lblStCena1, 10)

        If KolPosCeni > 1 Then
            Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslov2, 8, lblCena2, txtCena2, lblStCena2, 10)
            Call DodPoleMeDesnoTxt(1, 10, lblCena2, lblMarza2)
            If TekParam.KojaFirma = "CALNOREL" Then
                Call DodPoleMeDesnoTxt(2, 10, lblCena2, txtSpecMarza2)
                Call DodPoleMeDesnoTxt(3, 10, lblCena2, lblSpecMarza2)
                ' Taken out of the tab order, so tabbing moves from price to price without
                ' stopping on the margin boxes.
                txtSpecMarza2.TabStop = False
            End If
        End If

        If KolPosCeni > 2 Then
            Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslov3, 8, lblCena3, txtCena3, lblStCena3, 10)
            Call DodPoleMeDesnoTxt(1, 10, lblCena3, lblMarza3)
        End If
        Dim KolPosDodCeni As Integer = TekParam.CeniFixDod
        If KolPosDodCeni > 0 Then
            Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslov4, 8, lblCena4, txtCena4, lblStCena4, 10)
            Call DodPoleMeDesnoTxt(1, 10, lblCena4, lblMarza4)
            If TekParam.KojaFirma = "CALNOREL" Then
                Call DodPoleMeDesnoTxt(2, 10, lblCena4, txtSpecMarza4)
                Call DodPoleMeDesnoTxt(3, 10, lblCena4, lblSpecMarza4)
                txtSpecMarza4.TabStop = False
            End If
        End If
        If KolPosDodCeni > 1 Then
            Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslov5, 8, lblCena5, txtCena5, lblStCena5, 10)
            Call DodPoleMeDesnoTxt(1, 10, lblCena5, lblMarza5)
        End If
        If KolPosDodCeni > 2 Then
            Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslov6, 8, lblCena6, txtCena6, lblStCena6, 10)
            Call DodPoleMeDesnoTxt(1, 10, lblCena6, lblMarza6)
        End If

        If TekParam.SpeCenaSifrovnik = "D" Then
            Call DodPoleOpisMe(PrefixNeKod & TekParam.CenaNaslovSpe, 8, lblSpeCena, txtSpeCena, lblStSpeCena, 10)
        End If

        If TekParam.KojaFirma = "CALNOREL" Then
            Call DodPoleMe("prazen", 27, lblKopcePredlozi, btnKopcePredlozi)
            btnKopcePredlozi.Text = resTek.GetStrRob("predl-cena-2-4")
            btnKopcePredlozi.TabStop = False
        End If

        Call ZavrsiNovBezGroup()
        Call NovContainer(pnlDesen)
        Call DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after the layout is built. It hides the old-price labels, doubles the left panel width
    ''' so the extra margin columns fit, presets the special margins and puts focus on the article
    ''' code.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        lblCena1.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblCena2.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblCena3.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblCena4.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblCena5.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblCena6.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblSpeCena.Font = New Drawing.Font(fontTek, KonfDefTockiFont + 1)
        lblStCena1.Visible = False
        lblStCena2.Visible = False
        lblStCena3.Visible = False
        lblStCena4.Visible = False
        lblStCena5.Visible = False
        lblStCena6.Visible = False
        lblStSpeCena.Visible = False
        pnlLev.Width *= 2
        RasiriForma()
        Call DefSpecMarza()
        Me.ActiveControl = txtSifArt
    End Sub

    Private Sub DefSpecMarza()
        txtSpecMarza2.Text() = Proc2C.ToString
        txtSpecMarza4.Text() = Proc4C.ToString
    End Sub

#End Region

#Region "Izvrs eden objekt"
    Protected Overrides Sub IzvrsiObrabotka()
        ' Old values come from the hidden labels filled when the article loaded, and new values
        ' from the boxes. A slot the user did not touch therefore compares equal and is skipped in
        ' SmeniCena.
        Dim StC1 As Decimal = TxtVoDec(lblStCena1.Text)
        Dim C1 As Decimal = TxtVoDec(txtCena1.Text)
        Dim StC2 As Decimal = TxtVoDec(lblStCena2.Text)
        Dim C2 As Decimal = TxtVoDec(txtCena2.Text)
        Dim StC3 As Decimal = TxtVoDec(lblStCena3.Text)
        Dim C3 As Decimal = TxtVoDec(txtCena3.Text)

        Dim StC4 As Decimal = TxtVoDec(lblStCena4.Text)
        Dim C4 As Decimal = TxtVoDec(txtCena4.Text)
        Dim StC5 As Decimal = TxtVoDec(lblStCena5.Text)
        Dim C5 As Decimal = TxtVoDec(txtCena5.Text)
        Dim StC6 As Decimal = TxtVoDec(lblStCena6.Text)
        Dim C6 As Decimal = TxtVoDec(txtCena6.Text)
        Dim StaraSpeCena As Decimal = TxtVoDec(lblStSpeCena.Text)
        Dim SpeNovaCena As Decimal = TxtVoDec(txtSpeCena.Text)

        TekstPoraki.Text = ""
        Try
            ' The slot conditions repeat those in NacrtajEkran, so a price box that was never
            ' drawn is never written. If any call throws, the catch below only appends the
            ' message, and this method does not undo the slots already written.
            Call SmeniCena(StC1, C1, "1")
            If TekParam.CeniFixKolku > 1 Then Call SmeniCena(StC2, C2, "2")
            If TekParam.CeniFixKolku > 2 Then Call SmeniCena(StC3, C3, "3")
            If TekParam.CeniFixDod > 0 Then Call SmeniCena(StC4, C4, "4")
            If TekParam.CeniFixDod > 1 Then Call SmeniCena(StC5, C5, "5")
            If TekParam.CeniFixDod > 2 Then Call SmeniCena(StC6, C6, "6")
            If TekParam.SpeCenaSifrovnik = "D" Then Call SmeniCena(StaraSpeCena, SpeNovaCena, "7")

            ' Price 1 is sent to the configured organisational unit whether or not it changed. The
            ' message is added only when the call reports success.
            If TekParam.VrziDogcOrg <> "" Then
                If UnvMater.SmeniCenaVoSoa(TekParam.VrziDogcOrg, txtSifArt.Text, C1, TekParam.Cena1SoDanok, Date.Today) Then _
                    TekstPoraki.Text &= "Smeneta tekovna cena vo org.ed. " & TekParam.VrziDogcOrg & vbCrLf
            End If

            Dim KodC As String
            Dim NovaC As Decimal
            ' Copies one chosen price (1 to 3) to an organisational group, but only when that
            ' price changed. Any other setting value clears NeTriSmr, so nothing is sent. KodC is
            ' assigned only on the branches that leave NeTriSmr True, and it is read only then.
            If TekParam.VrziNekojaCGrupaKojaCena > 0 Then
                Dim NeTriSmr As Boolean = True
                If TekParam.VrziNekojaCGrupaKojaCena = 1 Then
                    If C1 <> StC1 Then NovaC = C1 : KodC = TekParam.Cena1SoDanok Else NeTriSmr = False
                ElseIf TekParam.VrziNekojaCGrupaKojaCena = 2 Then
                    If C2 <> StC2 Then NovaC = C2 : KodC = TekParam.Cena2SoDanok Else NeTriSmr = False
                ElseIf TekParam.VrziNekojaCGrupaKojaCena = 3 Then
                    If C3 <> StC3 Then NovaC = C3 : KodC = TekParam.Cena3SoDanok Else NeTriSmr = False
                Else
                    'MessageBox :"Za slucaj vo leto 2005, ne treba da ima vrednosti pogolemi od 3 ??"
                    NeTriSmr = False
                End If
                If NeTriSmr Then UnvMater.SmeniCenaVoSoaGrOrg(TekParam.VrziNekojaCGrupa, txtSifArt.Text, NovaC, KodC, Date.Today)
            End If
        Catch errs As Exception
            TekstPoraki.Text &= "Greska " & errs.Message
        End Try
        ' Clears the whole form, article code included, and restores the configured special
        ' margins, ready for the next article.
        Call BlanPolinja(True)
        Call DefSpecMarza()
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' Writes one price slot. KojaCenaBaza is the slot code "1" to "7", where "7" is the special
    ''' price. Equal values only log "nema promena" and touch no data. Otherwise the procedure
    ''' receives the article code, today's date, old and new value and the flag "D", runs on the
    ''' shared connection cn, and any exception propagates to IzvrsiObrabotka.
    ''' </summary>
    Private Sub SmeniCena(ByVal StaraCena As Decimal, ByVal NovaCena As Decimal, ByVal KojaCenaBaza As String)
        If StaraCena = NovaCena Then
            TekstPoraki.Text &= KojaCenaBaza & ":nema promena" & vbCrLf
            Exit Sub
        End If
        Dim Cmd1 As New SqlClient.SqlCommand
        Cmd1.Connection = cn
        Cmd1.CommandType = CommandType.StoredProcedure
        Cmd1.CommandText = "sp_PromRazlFixArt"
        Call Cmd1.Parameters.Clear()
        Call Cmd1.Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", txtSifArt.Text))
        Call Cmd1.Parameters.Add(New SqlClient.SqlParameter("@Datum_VaziOd", Date.Today))
        Call Cmd1.Parameters.Add(New SqlClient.SqlParameter("@StaraCena", StaraCena))
        Call Cmd1.Parameters.Add(New SqlClient.SqlParameter("@NovaCena", NovaCena))
        Call Cmd1.Parameters.Add(New SqlClient.SqlParameter("@KojaCena", KojaCenaBaza))
        Call Cmd1.Parameters.Add(New SqlClient.SqlParameter("@SmeniTekCena", "D"))
        Call Cmd1.ExecuteNonQuery()
        TekstPoraki.Text &= KojaCenaBaza & ":" & NovaCena.ToString & " e postavena" & vbCrLf
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to the article code after confirmation, so the next article can be typed
        ' straight away.
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' IArtikal False keeps the typed article code. That is how txtSifArt_Validated clears the
    ''' previous article's prices without erasing the code being loaded.
    ''' </summary>
    Private Sub BlanPolinja(ByVal IArtikal As Boolean)
        If IArtikal Then txtSifArt.Text = ""
        txtCena1.Text = "" : lblStCena1.Text = ""
        txtCena2.Text = "" : lblStCena2.Text = ""
        txtCena3.Text = "" : lblStCena3.Text = ""
        txtCena4.Text = "" : lblStCena4.Text = ""
        txtCena5.Text = "" : lblStCena5.Text = ""
        txtCena6.Text = "" : lblStCena6.Text = ""
        lblStSpeCena.Text = "" : txtSpeCena.Text = ""
        Call BlanMarza()
    End Sub

    Private Sub BlanMarza()
        lblMarza2.Text = ""
        lblMarza3.Text = ""
        lblMarza4.Text = ""
        lblMarza5.Text = ""
        lblMarza6.Text = ""
        lblSpecMarza2.Text = ""
        lblSpecMarza4.Text = ""
    End Sub

    ''' <summary>
    ''' Menu keys for the left-side menu of this form, in display order.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", _
                             "a-izv_prom_ceni", _
                             "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt", "a-kalk"}
    End Function

#End Region

    Private Sub txtSifArt_Validated(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) Handles txtSifArt.Validated
        ' Fires whenever the code box loses focus after validation. Old prices are cleared first,
        ' so an unknown code leaves all fields empty.
        Dim bArt As New BazaArtikl
        Dim RezG As Greski
        Call BlanPolinja(False)

        If bArt.Podigni(txtSifArt.Text, PodigniOpcii.Postoecki, RezG) Then
            txtCena1.Text = bArt.Dogcena().ToString
            ' Each label receives the same text as its box, so an unedited price converts to the
            ' same Decimal on both sides and counts as unchanged.
            lblStCena1.Text = txtCena1.Text
            txtCena2.Text = bArt.Malcena().ToString
            lblStCena2.Text = txtCena2.Text
            txtCena3.Text = bArt.Gotcena().ToString
            lblStCena3.Text = txtCena3.Text
            txtCena4.Text = bArt.PCena4.ToString
            lblStCena4.Text = txtCena4.Text
            txtCena5.Text = bArt.PCena5.ToString
            lblStCena5.Text = txtCena5.Text
            txtCena6.Text = bArt.PCena6.ToString
            lblStCena6.Text = txtCena6.Text
            txtSpeCena.Text = bArt.Specena().ToString 'posebna cena 16lipa2007
            lblStSpeCena.Text = txtSpeCena.Text
            bPodgr = bArt.Sifra_podg
        End If
        ' Runs even when loading failed. With price 1 empty, Cena1 is 0, and PresmMarza only
        ' blanks the margin labels.
        Call PresmMarza()
    End Sub

    ''' <summary>
    ''' Every margin is expressed against price 1. A price 1 of zero or below clears all margin
    ''' labels rather than showing a meaningless ratio.
    ''' </summary>
    Private Sub PresmMarza()
        Dim Cena1 As Decimal = TxtVoDec(txtCena1.Text)
        If Cena1 <= 0 Then Call BlanMarza() : Exit Sub
        Call PrikMarza(Cena1, txtCena2, lblMarza2)
        Call PrikMarza(Cena1, txtCena3, lblMarza3)
        Call PrikMarza(Cena1, txtCena4, lblMarza4)
        Call PrikMarza(Cena1, txtCena5, lblMarza5)
        Call PrikMarza(Cena1, txtCena6, lblMarza6)
        Call PresmSpecMarza()
    End Sub

    ''' <summary>
    ''' The special columns use different bases: price 2 against price 1, and price 4 against price
    ''' 3. With price 3 at 0 or below, PrikMarza shows "---" for price 4.
    ''' </summary>
    Private Sub PresmSpecMarza()
        Dim Cena1 As Decimal = TxtVoDec(txtCena1.Text)
        Call PrikMarza(Cena1, txtCena2, lblSpecMarza2)
        Dim Cena3 As Decimal = TxtVoDec(txtCena3.Text)
        Call PrikMarza(Cena3, txtCena4, lblSpecMarza4)
    End Sub

    ''' <summary>
    ''' Shows the percentage by which a price exceeds its base, rounded to 4 decimals. For example,
    ''' base 80 and price 100 give (100/80 - 1) * 100 = 25. A non-positive base shows "---" and
    ''' avoids division by zero.
    ''' </summary>
    Private Sub PrikMarza(ByVal wOsnCena As Decimal, ByVal wtxtCena As System.Windows.Forms.TextBox, ByVal wlblMarza As System.Windows.Forms.Label)
        Dim NovCena As Decimal = TxtVoDec(wtxtCena.Text)
        If wOsnCena <= 0 Then wlblMarza.Text = "---" : Exit Sub
        wlblMarza.Text = Math.Round((NovCena / wOsnCena - 1) * 100, 4).ToString
    End Sub

    ''' <summary>
    ''' Price boxes 1 to 6 share this handler, so any price edit refreshes all margins. The special
    ''' price takes no part in margins and is not handled here.
    ''' </summary>
    Private Sub txtCena_Validated(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
                            Handles txtCena1.Validated, txtCena2.Validated, txtCena3.Validated, txtCena4.Validated, txtCena5.Validated, txtCena6.Validated
        Call PresmMarza()
    End Sub

    Private Sub btnKopcePredlozi_Click(ByVal sender As Object, _
                                       ByVal e As System.EventArgs) Handles btnKopcePredlozi.Click
        ' Fills price 2 from price 1 and price 5 from price 3 as suggestions, then refreshes the
        ' margins. Nothing reaches the database until the processing is run.
        Call PredlCena2()
        Call PredlCena4()
        Call PredlCena5()
        Call PresmMarza()
    End Sub

    Private Sub PredlCena2()
        ' New price 2 = price 1 raised by the entered special margin, rounded to Cena2Zaokr
        ' decimals. For example, 100 with margin 20 gives 100 * 1.2 = 120.
        txtCena2.Text = Math.Round(TxtVoDec(txtCena1.Text) * (1 + TxtVoDec(txtSpecMarza2.Text) / 100), TekParam.Cena2Zaokr).ToString
    End Sub

    Private Sub PredlCena4()
    End Sub

    Private Sub PredlCena5()
        ' Computed in Double because Proc5C is a Double, and rounded to Cena4Zaokr decimals. For
        ' example, price 3 of 200 with Proc5C 10 gives 220.
        txtCena5.Text = Math.Round(Convert.ToDouble(TxtVoDec(txtCena3.Text)) * (1 + Proc5C / 100), TekParam.Cena4Zaokr).ToString
    End Sub


    Private Sub txtSpecMarza2_Validated(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles txtSpecMarza2.Validated
        ' Editing the special margin for price 2 immediately overwrites price 2 with the suggested
        ' value, then refreshes every margin label.
        Call PredlCena2()
        Call PresmMarza()
    End Sub

    Private Sub txtSpecMarza4_Validated(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtSpecMarza4.Validated
        Call PredlCena4()
        Call PresmMarza()
    End Sub

End Class
