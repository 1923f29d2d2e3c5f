' Edits one group's privileges over three lists held in MoiPriv.SitePrivil: the main tab and two
' further tabs. Each entry appears as a row of six checkboxes for Gener_Moze, Gener_NeMoze, Vnes,
' Izmena, Brisenje and Pregled. NacrtajEkran builds the rows through DodajPanel and stamps each
' checkbox with its list index and row. That lets the shared CheckedChanged handlers find the
' entry again, keep the two general boxes exclusive of the specific ones, and write every change
' back as "D"/"N" through PovratnoZapisi. Data flows the other way through PostaviTekCheck.
' DrugoProveriAkc normalises each list before the form accepts.
Partial Public Class MaskPrivOrgTip
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event reaches MoiPriv_DodeliOdObj; every
    ''' handler below reads and writes privileges through this reference.
    ''' </summary>
    Private WithEvents MoiPriv As BazaPrivOrgTip

    Dim sPoraka As String = ""

    ''' <summary>
    ''' Keeps the passed object in MoiPriv and calls PolniPrivilegii on it after the designer setup.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPrivOrgTip, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MoiPriv = LokObj

        MoiPriv.PolniPrivilegii()
    End Sub

    ''' <summary>
    ''' Overrides read by the base form: navigation is off for this mask (False here), while the
    ''' preview button is on (True in MozeKopcePregled).
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The same panel height and vertical offset are passed to all three DodajPanel calls, so
        ' the three tabs lay out their rows alike.
        Dim VisinaPanel As Integer = 420, OffsetPanelY As Integer = 60
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-privil", 600, fontTek, 9, 830)
        SetirajParamForma(TipoviMaski.Sredna)

        ForsirajNajlevo()

        NovTabCelAnchorGore(MojTabCel, 495)

        '============================ Glaven tab
        NovTabEden(PrefixNeKod + "Org.Edinici", MojTabGlaven, MojTabCel)
        NovContainer(MojTabGlaven)
        NovBezGroup()

        ' The group field is the only editable header field; it is marked as part of the key and
        ' its text is copied into MoiPriv.Grupa on validation.
        DodPoleOpisMe("priv-grupa-korisnik", 17, lblGrupa, txtGrupa, lblImeGrKor, 20)
        txtGrupa.DelOdKluc = True
        NadoluTekMe(-0.5)
        DodPoleMe("prazen", 1, lblNisto, txtNisto)

        ZavrsiNovBezGroup()
        '============================ Glaven tab

        DodajPanel(MojTabGlaven, MoiPriv.SitePrivil(0), VisinaPanel, OffsetPanelY, 0, "")
        ' With Nothing as the tab, DodajPanel opens a new tab titled from the last argument; the
        ' fifth argument becomes the list index stored in every checkbox of that tab.
        DodajPanel(Nothing, MoiPriv.SitePrivil(1), VisinaPanel, OffsetPanelY, 1, "Tipovi Dokumenti")
        DodajPanel(Nothing, MoiPriv.SitePrivil(2), VisinaPanel, OffsetPanelY, 2, "Tipovi nalozi")

        DefContainer()
    End Sub

    ''' <summary>
    ''' Builds one list's block: a header row of six column labels, then a panel with one row per
    ''' entry. The row's six checkboxes are wired to the shared handlers and tagged with XPole =
    ''' KadeX and YPole = row. Passing a tab reuses it, as the main tab does; passing Nothing
    ''' creates a new tab.
    ''' </summary>
    Private Sub DodajPanel(ByVal wPrethTab As OpstEdenTabPage, _
                           ByVal acPole() As BazaPrivOrgTip.PrivOrgTip, _
                           ByVal VisinaPanel As Integer, ByVal OffsetPanelY As Integer, ByVal KadeX As Integer, _
                           ByVal ImePodmeni As String)
        Dim Joj As Integer

        Dim MyPanel As New Panel
        Dim CheckLabel3 As New Label, CheckLabel4 As New Label
        Dim CheckLabel5 As New Label, CheckLabel6 As New Label
        Dim CheckLabel7 As New Label, CheckLabel8 As New Label
        Dim CheckLabel9 As New Label
        Dim MyFont As New System.Drawing.Font(fontTek, 9)

        Dim MyTab As OpstEdenTabPage, wRazl As Single
        ' Reusing the existing tab places the headers slightly upward (-0.6); a fresh tab pushes
        ' them down by 0.7 instead.
        If Not wPrethTab Is Nothing Then
            MyTab = wPrethTab
            wRazl = -0.6
        Else
            MyTab = New OpstEdenTabPage("")
            NovTabEden(PrefixNeKod + ImePodmeni, MyTab, MojTabCel)
            NovContainer(MyTab)
            wRazl = 0.7
        End If

        NovBezGroup()
        NadoluTekMe(wRazl)

        ' Header labels go in the same column order as the row checkboxes (Gener_Moze,
        ' Gener_NeMoze, Vnes, Izmena, Brisenje, Pregled), which is also the index order of
        ' NaEkranPrez.
        DodLabelaMeDesno(0, 5, CheckLabel3, resTek.GetStrRob("priv-gener-moze"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(1, 5, CheckLabel4, resTek.GetStrRob("priv-gener-nemoze"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(2, 5, CheckLabel7, resTek.GetStrRob("priv-vnes"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(3, 5, CheckLabel5, resTek.GetStrRob("priv-izmena"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(4, 5, CheckLabel6, resTek.GetStrRob("priv-brisenje"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(5, 5, CheckLabel8, resTek.GetStrRob("pregled"), KonfOffXDesnoChkVoNiza)

        ZavrsiNovBezGroup()

        NovPanel(MyPanel, VisinaPanel, OffsetPanelY)
        NovContainer(MyPanel)
        NovBezGroup()

        ' UBound of an empty array is -1, so an empty list produces headers and an empty panel.
        For Joj = 0 To UBound(acPole)
            Dim MyLabel As New Label, CheckBox3 As New OpstCheckBox, CheckBox4 As New OpstCheckBox, CheckBox5 As New OpstCheckBox, CheckBox6 As New OpstCheckBox, CheckBox7 As New OpstCheckBox, CheckBox8 As New OpstCheckBox
            ' The first checkbox sits beside the row label, which shows the code in parentheses
            ' and then the description; the other five are placed to its right in columns 2 to 6.
            DodPoleMe(PrefixNeKod + "(" + acPole(Joj).Sifra + ") " + acPole(Joj).Opis, 1, MyLabel, CheckBox3, KonfSirinaLabelaTockiSiroka, KonfOffXSirokaLbl)
            MyLabel.Font = MyFont

            DodPoleMeDesnoTxt(2, 4, MyLabel, CheckBox4, KonfOffXDesnoChkVoNiza)
            DodPoleMeDesnoTxt(3, 4, MyLabel, CheckBox7, KonfOffXDesnoChkVoNiza)
            DodPoleMeDesnoTxt(4, 4, MyLabel, CheckBox5, KonfOffXDesnoChkVoNiza)
            DodPoleMeDesnoTxt(5, 4, MyLabel, CheckBox6, KonfOffXDesnoChkVoNiza)
            DodPoleMeDesnoTxt(6, 4, MyLabel, CheckBox8, KonfOffXDesnoChkVoNiza)

            ' Only rows 1 and 2 carry a button, placed 20 pixels right of the Pregled box. Row 1
            ' sets the whole list to allow and row 2 to deny, so a list with fewer than three rows
            ' lacks one or both buttons.
            If Joj = 1 Then
                Dim MyBut As New Button
                DodPoleMeDesnoTxt(6, 9, MyLabel, MyBut, KonfOffXDesnoChkVoNiza)
                MyBut.Text = resTek.GetStrRob("site") + " " + resTek.GetStrRob("priv-gener-moze")
                MyBut.Location = New Point(CheckBox8.Location.X + 20, MyBut.Location.Y)
                ' The handler is picked by list: a reused tab means list 0, KadeX = 2 means list
                ' 2, and any other new tab gets the list 1 handler.
                If Not wPrethTab Is Nothing Then
                    AddHandler MyBut.Click, AddressOf SiteMoze0_Click
                Else
                    If KadeX = 2 Then
                        AddHandler MyBut.Click, AddressOf SiteMoze2_Click
                    Else
                        AddHandler MyBut.Click, AddressOf SiteMoze1_Click
                    End If
                End If
                MyBut.BringToFront()
            ElseIf Joj = 2 Then
                Dim MyBut As New Button
                DodPoleMeDesnoTxt(6, 9, MyLabel, MyBut, KonfOffXDesnoChkVoNiza)
                MyBut.Text = resTek.GetStrRob("site") + " " + resTek.GetStrRob("priv-gener-nemoze")
                MyBut.Location = New Point(CheckBox8.Location.X + 20, MyBut.Location.Y)
                If Not wPrethTab Is Nothing Then
                    AddHandler MyBut.Click, AddressOf SiteNeMoze0_Click
                Else
                    If KadeX = 2 Then
                        AddHandler MyBut.Click, AddressOf SiteNeMoze2_Click
                    Else
                        AddHandler MyBut.Click, AddressOf SiteNeMoze1_Click
                    End If
                End If
                MyBut.BringToFront()
            End If

            ' The handlers are attached before PostaviTekCheck runs below, so setting the initial
            ' states already raises them and writes the states back to the entry.
            AddHandler CheckBox3.CheckedChanged, AddressOf GenerMoze_CheckedChanged
            AddHandler CheckBox4.CheckedChanged, AddressOf GenerNeMoze_CheckedChanged
            AddHandler CheckBox7.CheckedChanged, AddressOf Vnes_CheckedChanged
            AddHandler CheckBox5.CheckedChanged, AddressOf Izmena_CheckedChanged
            AddHandler CheckBox6.CheckedChanged, AddressOf Brisenje_CheckedChanged
            AddHandler CheckBox8.CheckedChanged, AddressOf Pregled_CheckedChanged

            ' These coordinates are how each handler finds its entry again:
            ' SitePrivil(XPole)(YPole).
            CheckBox3.XPole = KadeX
            CheckBox3.YPole = Joj
            CheckBox4.XPole = KadeX
            CheckBox4.YPole = Joj
            CheckBox7.XPole = KadeX
            CheckBox7.YPole = Joj
            CheckBox5.XPole = KadeX
            CheckBox5.YPole = Joj
            CheckBox6.XPole = KadeX
            CheckBox6.YPole = Joj
            CheckBox8.XPole = KadeX
            CheckBox8.YPole = Joj

            ' Header labels are lined up with the checkbox X positions of row 1; with only one row
            ' they keep the position DodLabelaMeDesno gave them.
            If Joj = 1 Then
                CheckLabel3.Location = New Point(CheckBox3.Location.X, CheckLabel3.Location.Y)
                CheckLabel4.Location = New Point(CheckBox4.Location.X, CheckLabel4.Location.Y)
                CheckLabel7.Location = New Point(CheckBox7.Location.X, CheckLabel7.Location.Y)
                CheckLabel5.Location = New Point(CheckBox5.Location.X, CheckLabel5.Location.Y)
                CheckLabel6.Location = New Point(CheckBox6.Location.X, CheckLabel6.Location.Y)
                CheckLabel8.Location = New Point(CheckBox8.Location.X, CheckLabel8.Location.Y)
            End If

            ' Ties the entry to its on-screen checkboxes, in the order PostaviTekCheck,
            ' PovratnoZapisi and the handlers index them.
            acPole(Joj).NaEkranPrez = New OpstCheckBox() {CheckBox3, CheckBox4, CheckBox7, CheckBox5, CheckBox6, CheckBox8}
            PostaviTekCheck(acPole(Joj))
        Next

        ZavrsiNovBezGroup()

    End Sub

    ''' <summary>
    ''' Maps each "D" flag to a checked box and any other value to unchecked. Setting Checked raises
    ''' CheckedChanged only when the state changes, and those handlers write the boxes back to the
    ''' entry.
    ''' </summary>
    Private Sub PostaviTekCheck(ByVal Privil As BazaPrivOrgTip.PrivOrgTip)
        Dim w1 As String = Privil.Gener_Moze
        Dim w2 As String = Privil.Gener_NeMoze

        Privil.NaEkranPrez(0).Checked = CType(IIf(Privil.Gener_Moze = "D", True, False), Boolean)
        Privil.NaEkranPrez(1).Checked = CType(IIf(Privil.Gener_NeMoze = "D", True, False), Boolean)
        Privil.NaEkranPrez(2).Checked = CType(IIf(Privil.Vnes = "D", True, False), Boolean)
        Privil.NaEkranPrez(3).Checked = CType(IIf(Privil.Izmena = "D", True, False), Boolean)
        Privil.NaEkranPrez(4).Checked = CType(IIf(Privil.Brisenje = "D", True, False), Boolean)
        Privil.NaEkranPrez(5).Checked = CType(IIf(Privil.Pregled = "D", True, False), Boolean)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGrupa
    End Sub

    ''' <summary>
    ''' Calls Odnovo on the object, refreshes the display from it, and focuses the group field only
    ''' when that field is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiPriv.Odnovo()
        MoiPriv_DodeliOdObj()
        If txtGrupa.Visible And txtGrupa.Enabled Then
            Me.ActiveControl = txtGrupa
        End If
    End Sub

    ''' <summary>
    ''' Runs on the object's DodeliOdObj event and from OdPocetok; it copies the group text and then
    ''' redraws all three lists' checkboxes.
    ''' </summary>
    Private Sub MoiPriv_DodeliOdObj() Handles MoiPriv.DodeliOdObj
        txtGrupa.Text = MoiPriv.Grupa
        DodeliPrivilegii()
    End Sub

    Private Sub DodeliPrivilegii()
        Dodeli_1_Privilegii(MoiPriv.SitePrivil(0), MojTabCel.TabPages(0))
        Dodeli_1_Privilegii(MoiPriv.SitePrivil(1), MojTabCel.TabPages(1))
        Dodeli_1_Privilegii(MoiPriv.SitePrivil(2), MojTabCel.TabPages(2))
    End Sub

    ''' <summary>
    ''' A list that is Nothing is skipped; otherwise each entry's boxes are set from its flags.
    ''' </summary>
    Private Sub Dodeli_1_Privilegii(ByVal acPriv() As BazaPrivOrgTip.PrivOrgTip, ByVal EdenTab As TabPage)
        If acPriv Is Nothing Then Exit Sub

        Dim Joj As Integer
        For Joj = 0 To UBound(acPriv)
            PostaviTekCheck(acPriv(Joj))
        Next Joj
    End Sub

    ''' <summary>
    ''' Toa(-1) is a zero-length array, so no left-menu items are offered.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Toa(-1) As String
        Return Toa
    End Function

    ' ===================================================================================
    ' ========== Prifativ izmeni vo Prezemanje od Site, a zapisuvanje vo Grupa (Org.Ed) ==
    ' ===================================================================================
    Private Sub PovratnoZapisi(ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal InternaPrez() As OpstCheckBox)
        ' Writes all six flags of one entry from its checkbox array, index 0..5 in the NaEkranPrez
        ' order, with checked giving "D" and unchecked giving "N".
        With MoiPriv.SitePrivil(xKoor)(yKoor)

            .Gener_Moze = CStr(IIf(InternaPrez(0).Checked, "D", "N"))
            .Gener_NeMoze = CStr(IIf(InternaPrez(1).Checked, "D", "N"))
            .Vnes = CStr(IIf(InternaPrez(2).Checked, "D", "N"))
            .Izmena = CStr(IIf(InternaPrez(3).Checked, "D", "N"))
            .Brisenje = CStr(IIf(InternaPrez(4).Checked, "D", "N"))
            .Pregled = CStr(IIf(InternaPrez(5).Checked, "D", "N"))

        End With
    End Sub


    ''' <summary>
    ''' General allow clears the other five boxes when checked. Example: a row with Vnes and Izmena
    ''' checked becomes D,N,N,N,N,N. Each box cleared here raises its own handler, which also writes
    ''' back.
    ''' </summary>
    Private Sub GenerMoze_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyCheckBox As OpstCheckBox = sender
        Dim Prez() As OpstCheckBox
        Dim Koor1 As Integer = MyCheckBox.XPole, Koor2 As Integer = MyCheckBox.YPole
        Prez = MoiPriv.SitePrivil(Koor1)(Koor2).NaEkranPrez
        Prez(0).Checked = MyCheckBox.Checked
        If MyCheckBox.Checked Then
            Prez(1).Checked = False
            Prez(2).Checked = False
            Prez(3).Checked = False
            Prez(4).Checked = False
            Prez(5).Checked = False
        End If
        PovratnoZapisi(Koor1, Koor2, Prez)
        ' Lets pending window messages run so the cascade of box changes repaints before the
        ' handler returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Mirror of the general-allow handler: checking general deny clears the other five boxes,
    ''' leaving N,D,N,N,N,N.
    ''' </summary>
    Private Sub GenerNeMoze_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyCheckBox As OpstCheckBox = sender
        Dim Prez() As OpstCheckBox
        Dim Koor1 As Integer = MyCheckBox.XPole, Koor2 As Integer = MyCheckBox.YPole
        Prez = MoiPriv.SitePrivil(Koor1)(Koor2).NaEkranPrez
        Prez(1).Checked = MyCheckBox.Checked
        If MyCheckBox.Checked Then
            Prez(0).Checked = False
            Prez(2).Checked = False
            Prez(3).Checked = False
            Prez(4).Checked = False
            Prez(5).Checked = False
        End If
        PovratnoZapisi(Koor1, Koor2, Prez)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Checking any specific right (Vnes here, and likewise Izmena, Brisenje and Pregled below)
    ''' clears both general boxes. Unchecking it leaves them alone. Example: D,N,N,N,N,N then
    ''' checking Vnes gives N,N,D,N,N,N.
    ''' </summary>
    Private Sub Vnes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyCheckBox As OpstCheckBox = sender
        Dim Prez() As OpstCheckBox
        Dim Koor1 As Integer = MyCheckBox.XPole, Koor2 As Integer = MyCheckBox.YPole
        Prez = MoiPriv.SitePrivil(Koor1)(Koor2).NaEkranPrez
        If MyCheckBox.Checked Then
            Prez(0).Checked = False
            Prez(1).Checked = False
        End If
        Prez(2).Checked = MyCheckBox.Checked
        PovratnoZapisi(Koor1, Koor2, Prez)
        Application.DoEvents()
    End Sub

    Private Sub Izmena_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyCheckBox As OpstCheckBox = sender
        Dim Prez() As OpstCheckBox
        Dim Koor1 As Integer = MyCheckBox.XPole, Koor2 As Integer = MyCheckBox.YPole
        Prez = MoiPriv.SitePrivil(Koor1)(Koor2).NaEkranPrez
        If MyCheckBox.Checked Then
            Prez(0).Checked = False
            Prez(1).Checked = False
        End If
        Prez(3).Checked = MyCheckBox.Checked
        PovratnoZapisi(Koor1, Koor2, Prez)
        Application.DoEvents()
    End Sub

    Private Sub Brisenje_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyCheckBox As OpstCheckBox = sender
        Dim Prez() As OpstCheckBox
        Dim Koor1 As Integer = MyCheckBox.XPole, Koor2 As Integer = MyCheckBox.YPole
        Prez = MoiPriv.SitePrivil(Koor1)(Koor2).NaEkranPrez
        If MyCheckBox.Checked Then
            Prez(0).Checked = False
            Prez(1).Checked = False
        End If
        Prez(4).Checked = MyCheckBox.Checked
        PovratnoZapisi(Koor1, Koor2, Prez)
        Application.DoEvents()
    End Sub

    Private Sub Pregled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyCheckBox As OpstCheckBox = sender
        Dim Prez() As OpstCheckBox
        Dim Koor1 As Integer = MyCheckBox.XPole, Koor2 As Integer = MyCheckBox.YPole
        Prez = MoiPriv.SitePrivil(Koor1)(Koor2).NaEkranPrez
        If MyCheckBox.Checked Then
            Prez(0).Checked = False
            Prez(1).Checked = False
        End If
        Prez(5).Checked = MyCheckBox.Checked
        PovratnoZapisi(Koor1, Koor2, Prez)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Copies the group text into the object only after the field validates, so edits not yet
    ''' validated are not in MoiPriv.Grupa.
    ''' </summary>
    Private Sub txtGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa.Validated
        MoiPriv.Grupa = txtGrupa.Text
    End Sub

    ''' <summary>
    ''' Normalises all three lists before accepting. It always returns True, so this check never
    ''' rejects the form.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Sredi_1_Site(MoiPriv.SitePrivil(0), "Org.Ed")
        Sredi_1_Site(MoiPriv.SitePrivil(1), "Tipovi dok")
        Sredi_1_Site(MoiPriv.SitePrivil(2), "Tipovi nal")
        Return True
    End Function

    ''' <summary>
    ''' Sets w1 only if every entry has Gener_Moze = "D", and w2 only if every entry has
    ''' Gener_NeMoze = "D". Either case resets all entries to Gener_Moze "N", Gener_NeMoze "D" and
    ''' shows the message. Example: three rows all with Gener_Moze D become N/D each; D,D,N leaves
    ''' both flags False and nothing changes. An empty but non-Nothing array keeps both flags True,
    ''' so only the message shows.
    ''' </summary>
    Private Sub Sredi_1_Site(ByVal acPriv() As BazaPrivOrgTip.PrivOrgTip, ByVal wImeTab As String)
        Dim Joj As Integer, w1 As Boolean = True, w2 As Boolean = True
        If acPriv Is Nothing Then Exit Sub

        For Joj = 0 To UBound(acPriv)
            With acPriv(Joj)
                If .Gener_Moze <> "D" Then w1 = False
                If .Gener_NeMoze <> "D" Then w2 = False
            End With
        Next Joj

        ' Only the two general flags are rewritten here, and the checkboxes are not refreshed by
        ' this method.
        If w1 = True OrElse w2 = True Then
            For Joj = 0 To UBound(acPriv)
                With acPriv(Joj)
                    .Gener_Moze = "N"
                    .Gener_NeMoze = "D"
                End With
            Next Joj
            Msg.Por("priv-se-dozv", wImeTab)
        End If
    End Sub

    ''' <summary>
    ''' Each button handler passes one fixed list to Site_Moze_NeMoze: "D","N" sets allow for all
    ''' rows, and "N","D" sets deny for all rows.
    ''' </summary>
    Private Sub SiteMoze0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Site_Moze_NeMoze(MoiPriv.SitePrivil(0), "D", "N")
    End Sub

    Private Sub SiteNeMoze0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Site_Moze_NeMoze(MoiPriv.SitePrivil(0), "N", "D")
    End Sub

    Private Sub SiteMoze1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Site_Moze_NeMoze(MoiPriv.SitePrivil(1), "D", "N")
    End Sub

    Private Sub SiteNeMoze1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Site_Moze_NeMoze(MoiPriv.SitePrivil(1), "N", "D")
    End Sub

    Private Sub SiteMoze2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Site_Moze_NeMoze(MoiPriv.SitePrivil(2), "D", "N")
    End Sub

    Private Sub SiteNeMoze2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Site_Moze_NeMoze(MoiPriv.SitePrivil(2), "N", "D")
    End Sub

    ''' <summary>
    ''' Sets every entry in the list to the given general pair and clears all four specific rights.
    ''' It then redraws the boxes from the data; the handlers those changes raise write the same
    ''' values back.
    ''' </summary>
    Private Sub Site_Moze_NeMoze(ByVal acPriv() As BazaPrivOrgTip.PrivOrgTip, ByVal wMoze As String, ByVal wNeMoze As String)
        Dim Joj As Integer

        If acPriv Is Nothing Then Exit Sub

        For Joj = 0 To UBound(acPriv)
            With acPriv(Joj)
                .Gener_Moze = wMoze
                .Gener_NeMoze = wNeMoze
                .Vnes = "N"
                .Izmena = "N"
                .Brisenje = "N"
                .Pregled = "N"
            End With
        Next
        DodeliPrivilegii()
    End Sub

    ''' <summary>
    ''' Calls the preview routine on IzvEdnost with the argument "G".
    ''' </summary>
    Protected Overrides Sub CistPregled()
        IzvEdnost.PregledPrivilOrgTip("G")
    End Sub

End Class
