''' <summary>
''' A data-entry form for one norm record, keyed by an org-unit group code and an article code, and
''' bound to a BazaGSostav object. The header fields write their values into that object as each one
''' is validated. The grid of raw-material rows goes the other way: it is rebuilt from the object
''' whenever the DodeliOdObj event fires, and it is copied back into StavkiSur only in ProveriStavki
''' during the accept check. A button can prefill an empty grid, and the quantity, from the
''' article's existing BazaSostav record. bGridAktiven records whether focus is in a grid editor or
''' a header field, and this decides whether preview navigation is allowed.
''' </summary>
Public Class MaskGSostav

    Private WithEvents lstGSostav As NasLstEd
    Private WithEvents MojGSostav As BazaGSostav

    ''' <summary>
    ''' True while a grid cell editor has focus and False after a header field gains focus;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Read once when the form is created, then passed to every MaskSostav article-kind check on
    ''' this form.
    ''' </summary>
    Dim RestoranPaziVidArt As String = TekParam.ZemiStr("restoranpazividart")
    Dim GreskaProv As New ErrorProvider

    Dim lblSifGrOrg As New Label, lblImeGrOrg As New Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv)
    Dim lblSifArt As New Label, lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Dim lblZa_Kolku As New Label
    Private WithEvents txtZa_Kolku As New NumTextBox
    Dim lblZa_Kolku_Dod As New Label
    Dim grboxOsn As New GroupBox

    Private txtImeSur As New OpstTextBox
    Private WithEvents txtSifSur As New TugaSifra("KatArt", 6, txtImeSur, Nothing)
    Private txtEdMera As New OpstTextBox
    Private txtReden As New NumTextBox("0+"), txtKolicina As New NumTextBox

    Dim sPoraka As String = ""
    Private WithEvents cmdPrevzSostav As New System.Windows.Forms.Button

    ''' <summary>
    ''' The same object goes to the base form and to MojGSostav, so events raised by the object
    ''' reach the handlers here.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaGSostav, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        MojGSostav = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim t1 As Integer = 10
        Dim tFontNum As New Font(TekProm.fontTekNum, t1), tFontTxt As New Font(TekProm.fontTek, t1)

        GreskaProv.ContainerControl = Me

        '-----Osnovni podatoci za formata
        'naslovna linija, reden broj podatok kolonaLabela 
        'sirinaLabela, kolonaControl, sirinaControl
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)

        '-----Podesuvanja kako za grid
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Group 1
        NovGroup(grboxOsn)
        '------------------- Org.ed -------------------------
        DodPoleOpis("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)

        '------------------- Vidart -------------------------
        DodPoleOpis("m-sifart", 6, lblSifArt, txtSifArt, lblImeArt, 30)
        ZavrsiGroup(624)

        ' The quantity field sits outside the group box; DrugoLoad later shifts it and its unit
        ' label 15 pixels right.
        DodPoleOpisMe("m-zakolku", 5, lblZa_Kolku, txtZa_Kolku, lblZa_Kolku_Dod, 6)

        'NOV GRUP-
        NovBezGroup()

        ' The column keys "sur", "kol" and "rbr" are the ones ProveriStavki and
        ' cmdPrevzSostav_Click read back, so renaming them breaks both.
        lstGSostav = New NasLstEd("GSostav", 30, 120, 530, 370, _
            Nothing, True, tFontNum, tFontTxt)
        With lstGSostav
            .PocniCrtanje()
            .DodajKolona("sur", resTek.GetStrRob("p-art"), txtSifSur, 80, False, _
                New NasLstEd.IzlezOdPole(AddressOf txtSifSur_Izlez))
            .DodajKolona("imesur", resTek.GetStrRob("Ime"), txtImeSur, 280, True)
            .DodajKolona("edm", resTek.GetStrRob("edm"), txtEdMera, 50, True)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 70, False)
            .DodajKolona("rbr", resTek.GetStrRob("m-rbr"), txtReden, 60, False)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Every row change calls OdiVoNovRed; the focus handlers are attached right after the
            ' grid is built.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        ' The grid's cell editors are added to the form's own controls as well as being passed to
        ' the grid as column editors.
        Me.Controls.AddRange(New System.Windows.Forms.Control() _
            {lstGSostav, txtSifSur, txtImeSur, txtEdMera, txtKolicina, txtReden})

        With cmdPrevzSostav
            .Location = New System.Drawing.Point(640, 160)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevz-sostav")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            Controls.Add(cmdPrevzSostav)
        End With

        txtSifGrOrg.DelOdKluc = True
        txtSifArt.DelOdKluc = True

    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtZa_Kolku.Enter, AddressOf Pole_Enter
        AddHandler txtSifSur.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtReden.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Calls ForsCepnat on every row change and always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojGSostav.ForsCepnat()
        Return True
    End Function
    ''' <summary>
    ''' When RestoranStd is "D", the group code is prefilled with "NORM" each time the form loads.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifGrOrg

        lblZa_Kolku.Left += 15
        txtZa_Kolku.Left += 15
        lblZa_Kolku_Dod.Left += 15

        If TekParam.RestoranStd = "D" Then
            txtSifGrOrg.Text = "NORM"
        End If
    End Sub
    ''' <summary>
    ''' Resets the object, then calls the fill routine directly so the grid is rebuilt from the
    ''' reset object.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojGSostav.Odnovo()
        MojGSostav_DodeliOdObj("")
        lblZa_Kolku_Dod.Text = ""

        If txtSifGrOrg.Visible = True And txtSifGrOrg.Enabled = True Then
            Me.ActiveControl = txtSifGrOrg
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the grid with one row per StavkiSur item plus one trailing empty row; for example,
    ''' an UBound of 2 gives three filled rows and one blank row.
    ''' </summary>
    Private Sub MojGSostav_DodeliOdObj(ByVal ImeArt As String) Handles MojGSostav.DodeliOdObj
        txtSifArt.Text = MojGSostav.Sifra_Art
        txtZa_Kolku.Text = ObjVoStr(MojGSostav.Za_Kolku)

        Dim StavkiSur() As GSostav, k As Integer, br As Integer
        Dim RedicaNasl() As String

        With MojGSostav
            br = UBound(.StavkiSur)
            ReDim StavkiSur(br)
            Array.Copy(.StavkiSur, StavkiSur, br + 1)
        End With

        With lstGSostav
            .PocniCrtanje()
            .BrisiLista()

            For k = 0 To br
                RedicaNasl = New String() {StavkiSur(k).Sifra_Sur, _
                    StavkiSur(k).ImeSur, _
                    StavkiSur(k).EdMera, _
                    Convert.ToString(StavkiSur(k).Kolicina), _
                    Convert.ToString(StavkiSur(k).Reden)}
                .DodajRedica(RedicaNasl)
            Next

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim b As Boolean
        b = ProveriStavki()
        Return b
    End Function
    ''' <summary>
    ''' Rebuilds StavkiSur from the grid's rows 1 to BrojNaRedici, skipping rows with a blank "sur".
    ''' For example, with four rows where row 2 is blank, PostBr ends at 2 and the array keeps three
    ''' items. It rejects the whole accept if any row uses the article's own code.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim NPoz As Integer, StavKol() As GSostav, iKol As Integer, sTekst As String, go As Integer
        Dim sArtSur As String, PostBr As Integer

        NPoz = lstGSostav.BrojNaRedici
        GreskaProv.SetError(lstGSostav, "")
        oForm.staPrv.Panels(0).Text = ""

        ' With no grid rows, StavkiSur is set to this empty array.
        ReDim StavKol(-1)

        If NPoz > 0 Then
            sArtSur = txtSifArt.Text.Trim
            ' Sized NPoz+1, one slot per row plus a spare, then trimmed once the non-blank rows
            ' have been counted.
            ReDim StavKol(NPoz)
            PostBr = -1

            For iKol = 1 To NPoz
                sTekst = lstGSostav.Pole("sur", iKol).Trim

                If sTekst <> "" Then
                    If sTekst = sArtSur Then
                        Msg.Kazi("ne-moze-art-ist-sur")
                        Return False
                    End If

                    PostBr += 1
                    go = PostBr
                    StavKol(go).Sifra_Sur = sTekst
                    StavKol(go).Kolicina = TxtVoDec(lstGSostav.Pole("kol", iKol))
                    StavKol(go).Reden = TxtVoInt(lstGSostav.Pole("rbr", iKol))
                End If
            Next

            ' If every row was blank, PostBr is still -1 and this produces an empty array.
            ReDim Preserve StavKol(PostBr)
        End If

        MojGSostav.StavkiSur = StavKol

        Return True
    End Function
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is disabled while a grid editor is active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then Return False
        Return True
    End Function
    ''' <summary>
    ''' On a failed check the code is cleared and focus returns to the field, but the now-empty text
    ''' is still stored in the object and the unit label is refreshed.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated

        If MaskSostav.ProvVidArtGotov(txtSifArt.Text.Trim, RestoranPaziVidArt) = False Then
            txtSifArt.Text = ""
            Me.ActiveControl = txtSifArt
        End If
        MojGSostav.Sifra_Art = txtSifArt.Text
        lblZa_Kolku_Dod.Text = UnvMater.EdMeraDaj(MojGSostav.Sifra_Art)
    End Sub

    ''' <summary>
    ''' A quantity of zero or less only gives a warning, and only when an article is entered; the
    ''' value is stored in the object either way.
    ''' </summary>
    Private Sub txtZa_Kolku_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZa_Kolku.Validated
        Dim ZaKol As Decimal = ObjVoDec(txtZa_Kolku.Text.Trim)
        If ZaKol <= 0 AndAlso txtSifArt.Text.Trim <> "" Then
            MsgBox(resTek.GetStrRob("m-zakolku") & " mora da bide pogolemo od 0")
        End If
        MojGSostav.Za_Kolku = ZaKol
    End Sub

    ''' <summary>
    ''' The article code is passed twice, in two adjacent parameter positions.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        IzvMatic.PreglNormGOrgEd("P", txtSifGrOrg.Text, txtSifArt.Text, txtSifArt.Text, "", "", DaNe.Da, "")
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-katart", "a-pregart", "", "a-sostav", "a-pr_sostav", "", "a-gsostav", "a-pregl_norm_gorged"}
    End Function

    ''' <summary>
    ''' When ProvEdinstvena rejects the group code, the code is cleared, focus returns to the field,
    ''' and the blank value is written to the object.
    ''' </summary>
    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrg.Validated
        If ProvEdinstvena() = False Then
            txtSifGrOrg.Text = ""
            Me.ActiveControl = txtSifGrOrg
        End If
        MojGSostav.Sif_GrOrg = txtSifGrOrg.Text
    End Sub

    '----------Proverki pri vnesot 
    Private Function txtSifSur_Izlez() As Boolean
        Dim Sifra As String

        PrikDodPolinja()
        Sifra = txtSifSur.Text.Trim

        If MaskSostav.ProvVidArtSurov(Sifra, RestoranPaziVidArt) = False Then
            Return False
        End If
        Return True
    End Function
    Private Sub txtSifSur_ImamVrednost() Handles txtSifSur.ImamPrivrVrednost
        PrikDodPolinja()
    End Sub
    ''' <summary>
    ''' A blank code leaves the previous unit in txtEdMera unchanged.
    ''' </summary>
    Private Sub PrikDodPolinja()
        Dim Sifra As String

        Sifra = txtSifSur.Text.Trim
        If Sifra <> "" Then
            txtEdMera.Text = UnvMater.EdMeraDaj(Sifra).Trim
        End If
    End Sub

    Private Sub txtSifArt_ImamPrivrVrednost() Handles txtSifArt.ImamPrivrVrednost
        lblZa_Kolku_Dod.Text = UnvMater.EdMeraDaj(txtSifArt.Text)
    End Sub

    ''' <summary>
    ''' Returns False only when the group loads and its GotovPro is not "D"; a group that cannot be
    ''' loaded passes.
    ''' </summary>
    Private Function ProvEdinstvena() As Boolean
        Dim LokGreski As Greski
        Dim trgpogodnost As New BazaGrOrg
        With trgpogodnost
            If .Podigni(txtSifGrOrg.Text, PodigniOpcii.Postoecki, LokGreski) Then
                If .GotovPro <> "D" Then
                    Msg.Por("GrOrgNorm")
                    Return False
                End If
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Fills an empty grid from the article's BazaSostav record. Each row's Reden is set to "1" and
    ''' a blank row is added at the end. The rows reach MojGSostav.StavkiSur only later, through
    ''' ProveriStavki.
    ''' </summary>
    Private Sub cmdPrevzSostav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzSostav.Click

        ' Only the first row is checked, so the grid counts as empty when row 1's "sur" is blank.
        If lstGSostav.Pole("sur", 1).Trim <> "" Then
            MsgBox("Vo normativot veke ima stavki")
            Exit Sub
        End If

        If MojGSostav.SostObj = SostDataObj.Nedefiniran OrElse txtSifArt.Text.Trim = "" Then
            MsgBox("Prvo vnesi ja grupata org.edinici i artiklot")
            Exit Sub
        End If

        Dim LokGreski As Greski
        Dim MaxRed As Integer, a As Integer, x() As String
        Dim LokSostav As New BazaSostav

        With LokSostav

            If .Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, LokGreski) Then

                ' If the record loads without items, the form and grid are left unchanged.
                If Not .StavkiSur Is Nothing Then
                    txtZa_Kolku.Text = ObjVoStr(.Za_Kolku)
                    MojGSostav.Za_Kolku = .Za_Kolku

                    MaxRed = UBound(.StavkiSur)

                    With lstGSostav
                        .PocniCrtanje()
                        .BrisiLista()

                        For a = 0 To MaxRed
                            With LokSostav.StavkiSur(a)
                                x = New String() {.Sifra_Sur, .ImeSur, .EdMeraSur, _
                                    Convert.ToString(.Kolicina), "1"}
                            End With
                            .DodajRedica(x)
                        Next

                        .DodajRedica()
                        .ZavrsiCrtanjeBezFokus()
                        .PocniBezFokus()
                        txtReden.Focus()
                    End With
                End If

            End If

        End With

    End Sub

End Class
