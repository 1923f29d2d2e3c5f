''' <summary>
''' Edits per-unit stock limits (allowed flag, min, max, optimal, MustStock) for one article in an
''' editable grid. DodeliOdObj fills the grid from BazaOptZalOe.OptZalOE1Art, and ProveriStavki
''' copies the grid back into that array. Choosing a unit group adds blank rows for the group's
''' units that the article does not have yet. The Enter handlers keep bGridAktiven up to date, which
''' decides whether preview navigation is offered.
''' </summary>
Public Class MaskOptZalOe
    Private WithEvents MojOptZalOE As BazaOptZalOe
    Private WithEvents lstOptZalOE As WTrgP.NasLstEd

    ''' <summary>
    ''' This is True while focus is in one of the grid's editor controls and False in the header
    ''' fields. MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim GreskaProv As New ErrorProvider
    Dim lblSifArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Dim lblSifGrOrg As New Label
    Dim lblImeGrOrg As New Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)
    Dim grboxOsn As New GroupBox
    ''' <summary>
    ''' Stavki is the working copy of the rows, rebuilt on every load and every check.
    ''' </summary>
    Dim Stavki() As BazaOptZalOe.OptZalOE
    Dim txtImeOE As New OpstTextBox
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, txtImeOE, Nothing)
    Dim txtMaxZal As New NumTextBox
    Dim txtMinZal As New NumTextBox
    Dim txtOptZal As New NumTextBox
    Dim txtMustStock As New NumTextBox
    Dim txtDozvoleno As New StrTextBox(1, "DN ", True, GreskaProv)
    Dim sPoraka As String = ""
    ''' <summary>
    ''' These are the unit codes of the selected group. The value is Nothing when no group applies.
    ''' </summary>
    Private SiteOrgOdGrupa() As String


    Sub New(ByVal LokObj As BazaOptZalOe, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()
        MojOptZalOE = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim rdFont As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim rdFontOpis As New System.Drawing.Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-optzaloe", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-sifart", 6, lblSifArt, txtSifArt, lblImeArt, 30)
        ZavrsiGroup(624)
        DodPoleOpisMe("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)
        NovBezGroup()

        ' The column keys oe, dozv, min, max, opt and MustStock are read back by Pole in
        ' ProveriStavki, so a renamed key must be changed in both places.
        lstOptZalOE = New NasLstEd("OptZalOE", 30, 120, 530, 370, Nothing, True, rdFont, rdFontOpis)

        With lstOptZalOE
            .PocniCrtanje()
            .DodajKolona("oe", resTek.GetStrRob("m-oe"), txtSifOE, 80, False, Nothing)
            .DodajKolona("ImeOE", resTek.GetStrRob("Ime"), txtImeOE, 280, True, Nothing)
            .DodajKolona("dozv", resTek.GetStrRob("m-dozv"), txtDozvoleno, 90, False, Nothing)
            .DodajKolona("min", resTek.GetStrRob("p-min"), txtMinZal, 70, False, Nothing)
            .DodajKolona("max", resTek.GetStrRob("p-max"), txtMaxZal, 70, False, Nothing)
            .DodajKolona("opt", resTek.GetStrRob("p-opt"), txtOptZal, 70, False, Nothing)
            .DodajKolona("MustStock", resTek.GetStrRob("p-zadolzitelna"), txtMustStock, 70, False, Nothing)

            .DodajRedica()    'vo slucav nema nista insertirana!
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()
            .MozeBrisenjeRed = True

            .Pocni()
        End With
        ' The grid's editor boxes are added to the form's controls.
        Me.Controls.AddRange(New Control() {lstOptZalOE, txtSifOE, txtImeOE, txtDozvoleno, txtMinZal, txtMaxZal, txtOptZal, txtMustStock})

        txtSifArt.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter1
        AddHandler txtDozvoleno.Enter, AddressOf Pole_Enter1
        AddHandler txtMinZal.Enter, AddressOf Pole_Enter1
        AddHandler txtMaxZal.Enter, AddressOf Pole_Enter1
        AddHandler txtOptZal.Enter, AddressOf Pole_Enter1
        AddHandler txtMustStock.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Each move to a new row calls ForsCepnat on the object, and the move is always allowed.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojOptZalOE.ForsCepnat()
        Return True
    End Function


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifArt

        ' Clearing the group on load means DodeliOdObj adds no group rows until a group is
        ' entered.
        SiteOrgOdGrupa = Nothing
        Me.Width += 50
    End Sub


    Protected Overrides Sub OdPocetok()
        ' The object is reset first, then the grid is redrawn from it.
        MojOptZalOE.Odnovo()
        MojOptZalOE_DodeliOdObj()

        If txtSifArt.Visible And txtSifArt.Enabled Then
            Me.ActiveControl = txtSifArt
        End If
    End Sub

    Private Sub MojOptZalOE_DodeliOdObj() Handles MojOptZalOE.DodeliOdObj
        Dim bSiteUslovi() As Boolean
        Dim i, j, iGornaGranica As Integer

        ' Each flag starts True and marks a group unit that has no row yet. For example, with
        ' group {A,B,C} and rows A and C, only B stays True, so one blank B row is appended.
        If SiteOrgOdGrupa Is Nothing = False Then
            ReDim bSiteUslovi(UBound(SiteOrgOdGrupa))
            For i = 0 To UBound(bSiteUslovi)
                bSiteUslovi(i) = True
            Next
        End If


        txtSifArt.Text = MojOptZalOE.Sifra_Art

        With MojOptZalOE
            ' If OptZalOE1Art is empty, the upper bound is -1, Stavki becomes empty and no rows
            ' are added.
            iGornaGranica = UBound(.OptZalOE1Art)

            ReDim Stavki(iGornaGranica)
            Array.Copy(.OptZalOE1Art, Stavki, iGornaGranica + 1)
        End With

        lstOptZalOE.PocniCrtanje()
        lstOptZalOE.BrisiLista()

        Dim BrOE() As String
        Dim UredNiz() As String
        For i = 0 To iGornaGranica
            ' A new array is allocated for each row, so a later row never overwrites one already
            ' handed to the grid.
            ReDim BrOE(6)
            BrOE(0) = Stavki(i).Sifra_OE
            BrOE(1) = Stavki(i).ImeOE
            BrOE(2) = Stavki(i).Dozvoleno
            BrOE(3) = Convert.ToString(Stavki(i).Minimalna)
            BrOE(4) = Convert.ToString(Stavki(i).Maximalna)
            BrOE(5) = Convert.ToString(Stavki(i).Optimalna)
            BrOE(6) = Convert.ToString(Stavki(i).MustStock)
            UredNiz = BrOE

            lstOptZalOE.DodajRedica(UredNiz)

            If SiteOrgOdGrupa Is Nothing = False Then
                For j = 0 To UBound(SiteOrgOdGrupa)
                    ' Only the row code is trimmed; the group codes are compared exactly as
                    ' stored.
                    If Stavki(i).Sifra_OE.Trim = SiteOrgOdGrupa(j) Then
                        bSiteUslovi(j) = False
                        Exit For
                    End If
                Next
            End If
        Next

        If SiteOrgOdGrupa Is Nothing = False Then
            For j = 0 To UBound(bSiteUslovi)
                If bSiteUslovi(j) Then
                    ReDim BrOE(6)
                    BrOE(0) = SiteOrgOdGrupa(j)
                    BrOE(1) = ""
                    BrOE(2) = ""
                    BrOE(3) = ""
                    BrOE(4) = ""
                    BrOE(5) = ""
                    BrOE(6) = ""
                    UredNiz = BrOE
                    lstOptZalOE.DodajRedica(UredNiz)
                End If
            Next
        End If

        ' An empty trailing row is kept for new input, just as in NacrtajEkran.
        lstOptZalOE.DodajRedica()
        lstOptZalOE.ZavrsiCrtanjeBezFokus()
        lstOptZalOE.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bOK As Boolean

        bOK = ProveriStavki()

        Return bOK
    End Function

    ''' <summary>
    ''' Rows are read from 1 to BrojNaRedici, and rows with a blank oe are skipped. Stavki is sized
    ''' for all rows and then trimmed to the kept ones. For example, 3 rows with the second blank
    ''' leaves j=1, so 2 entries. If every row is blank, j stays -1 and the array ends up empty. The
    ''' function always returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim i As Integer
        Dim j As Integer = -1
        Dim LokStaveki As Integer

        LokStaveki = lstOptZalOE.BrojNaRedici

        ' The previous grid error and the status text are cleared before the rebuild.
        GreskaProv.SetError(lstOptZalOE, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)

        If LokStaveki > 0 Then
            ReDim Stavki(LokStaveki)

            For i = 1 To LokStaveki
                If lstOptZalOE.Pole("oe", i).Trim <> "" Then
                    j = j + 1
                    With Stavki(j)
                        .Sifra_OE = lstOptZalOE.Pole("oe", i).Trim
                        .Dozvoleno = lstOptZalOE.Pole("dozv", i)
                        .Minimalna = TxtVoDec(lstOptZalOE.Pole("min", i))
                        .Maximalna = TxtVoDec(lstOptZalOE.Pole("max", i))
                        .Optimalna = TxtVoDec(lstOptZalOE.Pole("opt", i))
                        .MustStock = TxtVoDec(lstOptZalOE.Pole("MustStock", i))
                    End With
                End If
            Next
            ReDim Preserve Stavki(j)
        End If
        ' The checked rows replace the object's array, even when it is empty.
        MojOptZalOE.OptZalOE1Art = Stavki

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is turned off while a grid editor has focus.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        MojOptZalOE.Sifra_Art = txtSifArt.Text
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo() As String

        ReDim MeniLevo(4)
        MeniLevo(0) = "a-pregoptzal_oe"
        MeniLevo(1) = "a-zal_mmo"
        MeniLevo(2) = "a-katart"
        MeniLevo(3) = "a-pregart"
        MeniLevo(4) = "a-orged"

        Return MeniLevo
    End Function

    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrg.Validated
        ' The group is reset first, so a cleared code or a failed lookup leaves no group rows on
        ' the next redraw.
        SiteOrgOdGrupa = Nothing
        If txtSifGrOrg.Text <> "" Then
            Dim LokBaza As New BazaGrOrg
            Dim LokGreski As Greski
            Dim bOK As Boolean

            bOK = LokBaza.Podigni(txtSifGrOrg.Text, PodigniOpcii.Postoecki, LokGreski)

            If bOK Then
                ReDim SiteOrgOdGrupa(UBound(LokBaza.OrgEdinici))

                SiteOrgOdGrupa = LokBaza.OrgEdinici
                ' Current grid edits are saved into the object before the redraw, otherwise
                ' rebuilding the grid with the group rows would discard them.
                ProveriStavki()
                MojOptZalOE_DodeliOdObj()
            End If
            ' Once a group code has been entered, the field is dropped from tab order.
            txtSifGrOrg.TabStop = False
        End If
    End Sub


End Class
