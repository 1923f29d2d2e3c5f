''' <summary>
''' Shows one article's stock across organizational units. Validating the unit, unit-group or
''' article field calls PrikSostUslovno, which requeries only when one of the three trimmed values
''' has changed. PrikSost then reads every unit's movement for the article from a stored procedure,
''' filters the rows on the client and fills lstStavki, ending with a total row. Focus handlers keep
''' bGridAktiven in step with where the user is, and that flag blocks preview navigation while a
''' grid cell has focus. The purchase-price privilege decides both whether the price columns are
''' visible and whether direct printing is offered.
''' </summary>
Public Class PodgSostArt
    Private WithEvents lstStavki As NasLstEd

    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private cPrivFilt As PrivFilt

    ''' <summary>
    ''' When this parameter is "D", DrugoLoad neither presets nor locks the unit and group fields.
    ''' </summary>
    Private bSostArtSiteProdMoze As String = TekParam.ZemiStr("SostArtSiteProdMoze")

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing)
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)

    'Na ekran info polinja
    Private txtStOe As New OpstTextBox
    Private txtStImeOE As New OpstTextBox
    Private txtStKolic As New NumTextBox
    Private txtStCena As New NumTextBox
    Private txtStVred As New NumTextBox
    Private txtStOpisCena As New OpstTextBox

    ''' <summary>
    ''' These hold the trimmed unit, group and article values of the last query, so an unchanged
    ''' validation does not reload the list.
    ''' </summary>
    Private pBeseOrgEd As String = ""
    Private pBeseGrOrgEd As String = ""
    Private pBeseSifArt As String = ""
    Private KakvaCena As String

    Private lblImeLokac As New Label
    Private lblLokac As New Label

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Call InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaDirPecati() As Boolean
        ' Without the purchase-price privilege, direct printing is not offered, which matches the
        ' price columns being hidden in NacrtajEkran.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 15)

        DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
        DodPoleMeDesno("Lokacija", 6, lblImeLokac, lblLokac)

        Dim newFontBold As New Font(TekProm.fontTekNum, 10)
        Dim newFontStand As New Font(TekProm.fontTek, 10)
        ' The list sits 30 px below the article field, so it must be created after DodPoleOpisMe
        ' has placed that field.
        lstStavki = New NasLstEd("sost", 10, txtSifArt.Top + 30, 100, 330, Nothing, False, newFontBold, newFontStand)

        With lstStavki
            .PocniCrtanje()
            .DodajKolona("orged", "OE", txtStOe, 33, False, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtStKolic, 69, False, Nothing)
            ' Without the privilege, the price, tax-description and value columns get width 0.
            ' They are hidden but still present, so PrikSost can fill rows by position in the
            ' order OE, quantity, price, tax description, value, name.
            If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                .DodajKolona("cena", resTek.GetStrRob("tekcena"), txtStCena, 0, False, Nothing)
                .DodajKolona("opisc", resTek.GetStrRob("mp-So_danok"), txtStOpisCena, 0, False, Nothing)
                .DodajKolona("vred", resTek.GetStrRob("sto"), txtStVred, 0, False, Nothing)
            Else
                .DodajKolona("cena", resTek.GetStrRob("tekcena"), txtStCena, 94, False, Nothing)
                .DodajKolona("opisc", resTek.GetStrRob("mp-So_danok"), txtStOpisCena, 69, False, Nothing)
                .DodajKolona("vred", resTek.GetStrRob("sto"), txtStVred, 83, False, Nothing)
            End If
            .DodajKolona("imeoe", resTek.GetStrRob("m-ImeOE"), txtStImeOE, 190, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With

        With Me.Controls
            ' The cell editors are added to the form itself, not to the list.
            .AddRange(New Control() {lstStavki, txtStOe, txtStKolic, txtStCena, txtStOpisCena, txtStVred, txtStImeOE})
        End With

        NovContainer(pnlDesen)
        DefContainer()

        ' Anchoring all four sides lets the list grow with the form, which DrugoLoad widens by 200
        ' px.
        lstStavki.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top

        Call DodajHandleri()
    End Sub

    ''' <summary>
    ''' Header fields and buttons clear bGridAktiven and the grid editors set it. txtStImeOE is not
    ''' hooked, so entering it leaves the flag unchanged.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Me.Pole_Enter
        AddHandler txtGrOrgEd.Enter, AddressOf Me.Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Me.Pole_Enter

        AddHandler cmdPrikazi.Enter, AddressOf Me.Pole_Enter
        AddHandler cmdKraj.Enter, AddressOf Me.Pole_Enter
        AddHandler cmdDodatni.Enter, AddressOf Me.Pole_Enter

        AddHandler txtStOe.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtStKolic.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtStCena.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtStVred.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtStOpisCena.Enter, AddressOf Me.Pole_Enter1

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 200

        ' With TabStop off, tabbing through the header fields and buttons skips the grid editors.
        txtStOe.TabStop = False
        txtStKolic.TabStop = False
        txtStCena.TabStop = False
        txtStOpisCena.TabStop = False
        txtStVred.TabStop = False

        Me.ActiveControl = txtOrgEd
        grpKadePrikazi.Visible = False

        ' Order of precedence: a configured group restriction presets the group and locks both
        ' fields; otherwise a single-unit restriction presets the unit and locks both; otherwise
        ' the editable unit field gets DefOrg, or the group gets DefGrOrg, or the unit falls back
        ' to "1".
        If bSostArtSiteProdMoze <> "D" Then
            If Zemi.ZemiKonfig("OgrSostArtGrOrg").Trim() <> "" Then
                txtOrgEd.ReadOnly = True
                txtGrOrgEd.Text = Zemi.ZemiKonfig("OgrSostArtGrOrg").Trim
                txtGrOrgEd.ReadOnly = True
            ElseIf Zemi.OgraniciSamoNaOrgedIzv <> "" Then
                txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
                txtOrgEd.ReadOnly = True
                txtGrOrgEd.ReadOnly = True
            Else
                If TekParam.DefOrg <> "" Then
                    txtOrgEd.Text = TekParam.DefOrg
                ElseIf TekParam.DefGrOrg <> "" Then
                    txtGrOrgEd.Text = TekParam.DefGrOrg
                Else
                    txtOrgEd.Text = "1"
                End If
            End If
        End If

        ' The privilege filter is attached to the article field during load, before the user can
        ' type a code.
        Call PostaviPrivFilt()
        txtSifArt.VoForma = Me

        'Na ekran info polinja
        lblLokac.BorderStyle = BorderStyle.FixedSingle
        ' The location caption is moved 100 px right, and the bordered value label is placed 5 px
        ' after it.
        lblImeLokac.Left += 100
        lblImeLokac.Width = 70
        lblLokac.Left = lblImeLokac.Left + lblImeLokac.Width + 5
        lblLokac.Width += 20
        lblLokac.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while focus is in a grid editor.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the article field for the next lookup.
        Me.ActiveControl = txtSifArt
    End Sub


    Protected Overrides Sub IzvrsiPrikaz()
        Call PrikSostUslovno(False)
    End Sub

    Protected Overrides Sub IzvrsiDirPec()
        Call DirektnoPecati()
    End Sub

#Region " Kalkulaciji "

    Private Sub PrikSostUslovno(ByVal DaliJaviPoraka As Boolean)
        ' An empty article clears the list and resets only pBeseSifArt, so entering the same code
        ' again reloads the list.
        If txtSifArt.Text.Trim() = "" Then
            Call BlanPolinja()
            pBeseSifArt = ""
            Exit Sub
        End If

        ' For example, leaving the unit field without changing it after a lookup returns here and
        ' does not query the database.
        If txtOrgEd.Text.Trim() = pBeseOrgEd And txtGrOrgEd.Text.Trim() = pBeseGrOrgEd And txtSifArt.Text.Trim() = pBeseSifArt Then
            Exit Sub
        End If
        pBeseOrgEd = txtOrgEd.Text.Trim()
        pBeseGrOrgEd = txtGrOrgEd.Text.Trim()
        pBeseSifArt = txtSifArt.Text.Trim()
        ' The wait message is pumped with DoEvents so it paints before the blocking query runs.
        If DaliJaviPoraka = True Then
            PorakaCekaj.Javi()
            Application.DoEvents()
        End If
        Call PrikSost()
        If DaliJaviPoraka = True Then
            PorakaCekaj.Brisi()
        End If
    End Sub

    Private Sub PrikSost()
        Dim cm As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim a As String()
        Dim vlez As Decimal
        Dim izlez As Decimal
        Dim cena As Decimal
        Dim IsklOe As Boolean
        Dim OeFiltri() As String = Nothing
        Dim BrFiltri As Integer
        Dim Lokac As String
        Dim g As Greski

        Dim VkInfo As Decimal = 0

        ' If the group cannot be loaded, OeFiltri stays Nothing, so a unit entered alongside it
        ' becomes the only filter.
        If txtGrOrgEd.Text <> "" Then
            Dim bgo As New BazaGrOrg
            With bgo
                If .Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, g) Then
                    OeFiltri = .OrgEdinici
                End If
            End With
        End If

        ' The single unit is appended after the group's units. For example, with three group units
        ' (indices 0 to 2), BrFiltri is 3, the array is extended to 0..3 and the unit goes in
        ' index 3. With no group, the array becomes one element at index 0.
        If txtOrgEd.Text <> "" Then
            If OeFiltri Is Nothing Then
                BrFiltri = 0
            Else
                BrFiltri = UBound(OeFiltri) + 1
            End If
            ReDim Preserve OeFiltri(BrFiltri)
            OeFiltri(BrFiltri) = txtOrgEd.Text
        End If

        ' From here on, BrFiltri is the upper bound for the matching loop, not the element count.
        If Not OeFiltri Is Nothing Then
            BrFiltri = UBound(OeFiltri)
        End If

        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            ' Only the article code is sent; all filtering by unit happens in the reading loop
            ' below.
            .CommandText = "sp_lanvenex_site_oe"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", txtSifArt.Text))
            dr = .ExecuteReader()
        End With

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        With dr
            Do While .Read()
                IsklOe = False
                ' With neither a group nor a unit set, every returned unit is included.
                If OeFiltri Is Nothing Then
                    IsklOe = True
                Else
                    Lokac = Convert.ToString(.Item("Sifra_oe"))
                    ' Each Sifra_oe is compared as read against every filter entry, stopping at
                    ' the first match.
                    For I As Integer = 0 To BrFiltri
                        If OeFiltri(I) = Lokac Then
                            IsklOe = True
                            Exit For
                        End If
                    Next
                End If
                If IsklOe Then
                    vlez = Convert.ToDecimal(.Item("vlez"))
                    izlez = Convert.ToDecimal(.Item("izlez"))
                    cena = Convert.ToDecimal(.Item("cena"))

                    ' The total includes every row that passed the filter, even the unit skipped
                    ' below. For example, rows with 10 in and 4 out and with 5 in and 5 out give
                    ' 6.
                    VkInfo += vlez - izlez

                    Dim vred1 As String
                    Dim vred2 As String
                    ' When KrijNabc is "D", price and value are left blank even for users who can
                    ' see those columns.
                    If TekParam.KrijNabc = "D" Then
                        vred1 = ""
                        vred2 = ""
                    Else
                        vred1 = Convert.ToString(cena)
                        ' Value is net quantity times price, for example 6 × 12.50 = 75.00.
                        vred2 = Convert.ToString((vlez - izlez) * cena)
                    End If

                    Dim info As String
                    info = Convert.ToString(.Item("Sifra_oe")).Trim()
                    ' The unit equal to IsklOrgEdSostArt gets no row of its own, but its quantity
                    ' is already in the total.
                    If info <> TekParam.IsklOrgEdSostArt Then
                        a = New String() {info, Convert.ToString(vlez - izlez), _
                        vred1, .Item("DanCena").ToString, vred2, Convert.ToString(.Item("ImeOrg"))}
                        lstStavki.DodajRedica(a)
                    End If

                End If
            Loop
            .Close()
        End With

        ' The "Vk" total row carries only the net quantity. F4 skips it because "Vk" is not
        ' numeric.
        a = New String() {"Vk", Convert.ToString(VkInfo), "", "", "", ""}
        lstStavki.DodajRedica(a)

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        ' Leaving the article code selected with focus on it lets the next code be typed straight
        ' over it.
        txtSifArt.SelectAll()
        Me.ActiveControl = txtSifArt
    End Sub
#End Region


    Private Sub BlanPolinja()
        lstStavki.BrisiListaImaPrazenRed()
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        PrikSostUslovno(True)
    End Sub

    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        ' The list is refreshed first, then the article's location is loaded into lblLokac. If the
        ' article is not found, the label keeps its previous text.
        PrikSostUslovno(True)
        Dim g As Greski
        Dim b As New BazaArtikl
        If b.Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, g) Then
            lblLokac.Text = b.Lokacija
        End If
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt", "a-kalk", "h-MF4"}
    End Function

    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        PrikSostUslovno(True)
    End Sub

    Private Sub PodgSostArt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F7 opens the all-units stock dialog. F4 opens the article card for the unit in txtStOe,
        ' which holds the current grid row's OE value.
        Const Bul As Boolean = True
        Select Case e.KeyCode
            Case Keys.F7
                PrikSiteOeZaliha(sender, Nothing)
                e.Handled = True
            Case Keys.F4
                Dim Lokac As String = Zemi.PocDatKartEkr
                Dim Agg As String = "E"
                ' The card mode is "G" when EkranDef is "D" or the default card mask is "E";
                ' otherwise it is "E".
                If TekParam.EkranDef = "D" OrElse Zemi.DefKartEkrMaska = "E" Then Agg = "G"

                Dim Orged As String = txtStOe.Text()
                ' Only a numeric unit code opens the card, so empty rows and the "Vk" total row
                ' are ignored.
                If IsNumeric(Orged) = Bul Then
                    Call IzvMater.KarticaArt(Agg, Orged, txtSifArt.Text, "", Lokac, "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
                End If
                e.Handled = True
        End Select
    End Sub

    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As EventArgs)
        Dim SifArt As String = txtSifArt.Text.Trim
        ' With no article code there is nothing to show, so the method only beeps.
        If SifArt = "" Then
            Beep()
            Exit Sub
        End If
        Dim ImeArt As String = lblImeArt.Text.Trim

        Dim frm As New PrikZalSiteOe(SifArt, ImeArt)

        ' The dialog is modal and is disposed as soon as it closes.
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub DirektnoPecati()
        ' Printing uses the article code as typed and ignores the unit and group filters.
        IzvMater.SostArt("E", txtSifArt.Text.Trim)
    End Sub

#Region " Privil "
    ''' <summary>
    ''' The filter resolves privileges for this form and AktMoznost, then it is attached to the
    ''' article field so lookups there respect it.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtSifArt.PrivFiltIme = PrivFilt.IminjaPrivil.Artikl
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
        txtSifArt.PrivFiltObjekt = cPrivFilt
    End Sub
#End Region

End Class
