Public Class MaskSostavKontr
    ''' <summary>
    ''' True while focus is in a grid editor box and False in a header field; kept by Pole_Enter1
    ''' and Pole_Enter.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Working copy of the component rows. It is filled from the object on refresh and rebuilt from
    ''' the grid by ProveriStavki.
    ''' </summary>
    Private Stavki() As Sostav
    Private WithEvents MojSostavKontr As BazaSostavKontr
    Private sPoraka As String = ""

    ''' <summary>
    ''' LokObj is kept in the WithEvents field so that its DodeliOdObj event reaches
    ''' MojSostavKontr_DodeliOdObj.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaSostavKontr, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojSostavKontr = LokObj

    End Sub
    Protected Overrides Sub NacrtajEkran()
        Dim iLenTxtSif As Integer = 6

        Dim iLenFont As Integer = 12

        Dim FontNum As Font = New Font(TekProm.fontTekNum, iLenFont)
        Dim Font As Font = New Font(TekProm.fontTek, iLenFont)

        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(Me.grboxOsn)

        DodPoleOpis("m-sifart", iLenTxtSif, Me.lblSifArt, Me.txtSifArt, Me.lblImeArt, 30)
        DodPole("m-receptura", 14, Me.lblKontrSer, Me.txtKontrSer)
        ZavrsiGroup(624)

        DodPoleOpisMe("m-zakolku", 5, Me.lblZa_Kolku, Me.txtZa_Kolku, Me.lblZa_Kolku_Dod, 6)
        DodPoleMe("m-dat-rec", 10, Me.lblDatSostav, Me.txtDatSostav)
        DodPoleMeDesno("m-zbirstav", 8, Me.lblZbirOp, Me.lblZbir)

        NovBezGroup()
        Me.lstSostav = New NasLstEd("sostav", 30, 150, 550, 340, Nothing, True, FontNum, Font)
        With Me.lstSostav
            .PocniCrtanje()
            ' Only the code column gets an exit callback; txtSifSur_Izlez fills in the unit after
            ' the code is left.
            .DodajKolona("sur", resTek.GetStrRob("p-art"), Me.txtSifSur, 80, False, AddressOf Me.txtSifSur_Izlez)
            .DodajKolona("imesur", resTek.GetStrRob("Ime"), Me.txtImeSur, 280, True, Nothing)
            .DodajKolona("edmerasur", resTek.GetStrRob("edm"), Me.txtEdMeraSur, 50, True, Nothing)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), Me.txtKolicina, 90, False, Nothing)
            .DodajKolona("nosecki", resTek.GetStrRob("nosecki"), Me.txtVodeckiArtikl, 80, False, Nothing)

            ' Adds one empty row so entry can begin in a fresh grid.
            .DodajRedica()

            .ZavrsiCrtanje()

            ' OdiVoNovRed runs on row changes and keeps lblZbir in step with the grid.
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)

            DodajHandleri()

            .MozeBrisenjeRed = True

            .Pocni()

        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstSostav, Me.txtSifSur, Me.txtImeSur, Me.txtEdMeraSur, Me.txtKolicina, Me.txtVodeckiArtikl})
        txtSifArt.DelOdKluc = True
        txtKontrSer.DelOdKluc = True

    End Sub
    ''' <summary>
    ''' Header boxes go to Pole_Enter and grid editors to Pole_Enter1. A new editor column needs a
    ''' line here, or bGridAktiven keeps its previous value while that column has focus.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtKontrSer.Enter, AddressOf Pole_Enter
        AddHandler txtZa_Kolku.Enter, AddressOf Pole_Enter
        AddHandler txtDatSostav.Enter, AddressOf Pole_Enter
        AddHandler txtSifSur.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtVodeckiArtikl.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Calls ForsCepnat first, then sums the "kol" column over rows 1 to BrojNaRedici. Example:
    ''' quantities "2" and "1.5" give 3.5. It always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojSostavKontr.ForsCepnat()

        Dim i As Integer

        Dim DecZbir As Decimal = 0
        Dim BrRed As Integer = lstSostav.BrojNaRedici
        For i = 1 To BrRed
            DecZbir += Konv.TxtVoDec(lstSostav.Pole("kol", i))
        Next
        lblZbir.Text = DecZbir.ToString
        Return True

    End Function

    ''' <summary>
    ''' F12 opens the frmMatic picker only when an article code is filled in. If the chosen text has
    ''' a space after its first character, the second space-separated token is kept, so "A12 X7"
    ''' becomes "X7". The Enter key is then sent to the form.
    ''' </summary>
    Private Sub txtKontrSer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtKontrSer.KeyDown
        If e.KeyCode = Keys.F12 Then
            If Not txtSifArt.Text = "" Then
                Dim LokMatic As New frmMatic("SOSTAVKONTR", txtSifArt.Text, "S")
                LokMatic.ShowDialog()
                Dim od As String = LokMatic.Odbrano
                If Not od = "" Then
                    Dim i As Integer = od.IndexOf(" ")
                    If i > 0 Then
                        od = od.Split(New Char() {" "c})(1)
                    End If
                    txtKontrSer.Text = od.Trim
                    SendKeys.Send(vbCr)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves some header controls 15 pixels right and right-aligns the total label in a larger
    ''' font.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifArt

        Me.lblZa_Kolku.Left += 15
        Me.txtZa_Kolku.Left += 15
        Me.lblZa_Kolku_Dod.Left += 15

        Me.lblZbir.Font = New Font(TekProm.fontTekLat, 12)
        Me.lblZbir.TextAlign = ContentAlignment.MiddleRight

        Me.lblDatSostav.Left += 15
        Me.txtDatSostav.Left += 15


    End Sub


    ''' <summary>
    ''' Resets the object and refreshes the form without an article name. lblZbir is cleared after
    ''' the refresh, which replaces the total that DodeliOdObj just wrote.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojSostavKontr.Odnovo()
        MojSostavKontr_DodeliOdObj("")  'vo ovoj slucaj ne ni treba imeto na objektot (MojSostav.Naziv)

        Me.lblZa_Kolku_Dod.Text = ""
        Me.lblZbir.Text = ""

        If txtSifArt.Visible And txtSifArt.Enabled Then
            Me.ActiveControl = txtSifArt
        End If

    End Sub


    Private Sub MojSostavKontr_DodeliOdObj(ByVal ImeArt As String) Handles MojSostavKontr.DodeliOdObj
        Dim i As Integer
        Dim str() As String
        With MojSostavKontr

            txtZa_Kolku.Text = Konv.ObjVoStr(MojSostavKontr.Za_Kolku)
            txtDatSostav.Value = MojSostavKontr.Datum_Sostav

            ' When StavkiSur is empty and UBound is -1, Stavki becomes an empty array, zero
            ' elements are copied, the loop is skipped and the total is 0.
            Dim ubStavki As Integer = UBound(.StavkiSur)
            ReDim Stavki(ubStavki)
            Array.Copy(.StavkiSur, Stavki, ubStavki + 1)

            Dim DecZbir As Decimal = 0
            With Me.lstSostav
                .PocniCrtanje()
                .BrisiLista()
                For i = 0 To ubStavki
                    ' The index order must match the DodajKolona order in NacrtajEkran.
                    Dim StrTemp(4) As String
                    StrTemp(0) = Stavki(i).Sifra_Sur
                    StrTemp(1) = Stavki(i).ImeSur
                    StrTemp(2) = Stavki(i).EdMeraSur
                    StrTemp(3) = Stavki(i).Kolicina
                    StrTemp(4) = Stavki(i).VodeckiArtikl
                    str = StrTemp
                    .DodajRedica(str)
                    ' The total comes from the stored quantities, not from re-reading the grid
                    ' text.
                    DecZbir += Stavki(i).Kolicina
                Next

                ' A trailing blank row is added, and the BezFokus calls redraw the grid without
                ' moving focus into it.
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()

                Me.lblZbir.Text = DecZbir.ToString


            End With
        End With

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        If Not ProveriStavki() Then
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' The first pass rejects bad rows and stops at the first error. The second pass runs only if
    ''' all rows pass and rebuilds StavkiSur.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim sSur As String
        Dim dKol As Decimal

        Dim BrojStavki As Integer = lstSostav.BrojNaRedici
        ' Clears any error from an earlier check before rows are checked again.
        GreskaProv.SetError(Me.lstSostav, "")

        oForm.staPrv.Panels(0).Text = ""
        Dim i As Integer
        Dim sArt As String = txtSifArt.Text.Trim

        If BrojStavki > 0 Then
            For i = 1 To BrojStavki
                sSur = lstSostav.Pole("sur", i).Trim
                dKol = Konv.TxtVoDec(lstSostav.Pole("kol", i))

                ' A component row whose code equals the article's own code is rejected.
                If Not sSur = "" AndAlso sSur = sArt Then
                    Msg.Kazi("ne-moze-art-ist-sur")
                    Return False
                End If

                ' A row with a quantity but no code is flagged. The message starts with the
                ' 1-based row number, for example "3: ", and is shown on the grid and in the
                ' status bar.
                If sSur = "" And Not dKol = 0 Then
                    Me.ActiveControl = Me.lstSostav
                    sPoraka = i.ToString & ": " & resTek.GetStrRob("m-sifart") & " ?!"
                    GreskaProv.SetError(Me.lstSostav, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If
                ' Only negative quantities fail; zero is allowed.
                If dKol < 0 Then
                    Me.ActiveControl = Me.lstSostav
                    sPoraka = i.ToString & ": " & resTek.GetStrRob("p-kolicina") & " ?!"
                    GreskaProv.SetError(Me.lstSostav, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If

            Next
        End If

        Dim j As Integer
        ReDim Stavki(-1)

        If BrojStavki > 0 Then
            ReDim Stavki(BrojStavki)

            j = -1

            For i = 1 To BrojStavki
                If Not lstSostav.Pole("sur", i).Trim = "" Then
                    j += 1
                    Stavki(j).Sifra_Sur = lstSostav.Pole("sur", i).Trim
                    Stavki(j).Kolicina = Konv.TxtVoDec(lstSostav.Pole("kol", i))
                    Stavki(j).VodeckiArtikl = lstSostav.Pole("nosecki", i).Trim

                End If
            Next
            ReDim Preserve Stavki(j)
        End If

        ' The object receives the rebuilt array only after every row has passed.
        MojSostavKontr.StavkiSur = Stavki
        Return True

    End Function
    ''' <summary>
    ''' These two hooks always return False.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns False while a grid editor has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Stores the trimmed article code and shows that article's unit beside the quantity-basis
    ''' field.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        MojSostavKontr.Sifra_Art = txtSifArt.Text.Trim
        Me.lblZa_Kolku_Dod.Text = UnvMater.EdMeraDaj(MojSostavKontr.Sifra_Art)
    End Sub

    ''' <summary>
    ''' A value of zero or less shows a warning only when an article is entered, and the value is
    ''' stored either way.
    ''' </summary>
    Private Sub txtZa_Kolku_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZa_Kolku.Validated
        Dim Decl As Decimal = Konv.ObjVoDec(txtZa_Kolku.Text.Trim)
        If Decl <= 0 AndAlso Not txtSifArt.Text.Trim = "" Then
            MsgBox(resTek.GetStrRob("m-zakolku") & " mora da bide pogolemo od 0")
        End If
        MojSostavKontr.Za_Kolku = Decl

    End Sub
    Protected Overrides Sub PecatiTekObjekt()
        ' Prints using the current article code and the trimmed serial.
        IzvProizvodstvo.PreglSostavGR("P", txtSifArt.Text, "", "", txtKontrSer.Text.Trim, KojaCena.Kataloska, DaNe.Da, "", "")
    End Sub
    ''' <summary>
    ''' Returns the menu keys, starting with an empty entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Pom() As String = {"", _
                               "a-recepturi", _
                               "a-plan-pro-tre", _
                               "a-rand_GR", _
                               "a-rand_plan_GR", _
                               "a-pec_treb_GR", _
                               "a-preg_sost_GR", _
                               "h-F8p", _
                               "h-F11", _
                               "h-F12"}
        Return Pom

    End Function

    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Private Function txtSifSur_Izlez() As Boolean
        PrikDodPolinja()
        Return True

    End Function

    ''' <summary>
    ''' A value arriving here also refreshes the unit column.
    ''' </summary>
    Private Sub txtSifSur_ImamVrednost() Handles txtSifSur.ImamPrivrVrednost
        PrikDodPolinja()
    End Sub
    ''' <summary>
    ''' An empty code leaves the earlier unit text unchanged.
    ''' </summary>
    Private Sub PrikDodPolinja()
        Dim sifSur As String = txtSifSur.Text.Trim
        If Not sifSur = "" Then
            Me.txtEdMeraSur.Text = UnvMater.EdMeraDaj(sifSur).Trim
        End If
    End Sub

    Private Sub txtSifArt_ImamPrivrVrednost() Handles txtSifArt.ImamPrivrVrednost
        Me.lblZa_Kolku_Dod.Text = UnvMater.EdMeraDaj(txtSifArt.Text)
    End Sub


    ''' <summary>
    ''' Uppercases the text in the box before it is stored in the object.
    ''' </summary>
    Private Sub txtKontrSer_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKontrSer.Validated
        txtKontrSer.Text = UCase(txtKontrSer.Text)
        MojSostavKontr.KontrSer = txtKontrSer.Text
    End Sub

    Private Sub txtDatSostav_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatSostav.Validated
        MojSostavKontr.Datum_Sostav = txtDatSostav.Value
    End Sub


End Class
