' Builds a two-panel report request screen, sets its defaults and, on request, passes the screen's
' values to IzvDM5.AnalizaAkcii. NacrtajEkran lays out the fields through the base-class layout
' helpers. DrugoLoad then fills defaults and hides every output choice except the screen.
' IzvrsiPrikaz reads the fields together with the article filter held by PU, which the btnArt
' dialog edits. Event handlers keep the state consistent: the two organisational fields exclude
' each other, any date change clears chSite, and chOrgKoloni can only be on while chPrikPoObj is
' on.
Partial Public Class PodgSMAkciskaProd

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        '
        'This call is required by the Windows Form Designer.
        '  
        InitializeComponent()
    End Sub

#Region " crtaj ekran: novContainer,novGroup,dodPole,... "

    Protected Overrides Sub NacrtajEkran()
  
        GreskaProv.ContainerControl = Me  'zosto ova ne go napravi forma

        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTek(0.01)
        ' These two code fields exclude each other: each one's Validated handler clears the other
        ' and its name label, so normally only one reaches AnalizaAkcii non-empty.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("prazen", 15, lblPrikPoObj, chPrikPoObj)
        chPrikPoObj.Text = resTek.GetStrRob("p-po_orged")

        chPrikPoObj.Width = chPrikPoObj.Width + 50

        ' chOrgKoloni is placed on screen only when bPrikCTAB starts with "D", yet IzvrsiPrikaz
        ' reads its Checked state in every case.
        If bPrikCTAB.StartsWith("D") Then
            DodPoleMe("prazen", 18, lblOrgKoloni, chOrgKoloni)
            chOrgKoloni.Text = resTek.GetStrRob("p-orged_pokol")
        End If

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("akc-cen-id", 7, lblAkcId, txtAkcId)
        txtAkcId.Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)

        NadoluTekMe(0.5)

        DodLabelaMe("prazen", lblbtnArt)
        lblbtnArt.AutoSize = True
        ' The button is positioned 30 pixels below the label's top and is added to the form's own
        ' Controls, not to the current panel container.
        DodajCMDArt(lblbtnArt.Top + 30)
        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(2)

        DodPoleMe("prazen", 18, lblDnevno, chDnevno)
        chDnevno.Text = resTek.GetStrRob("p-po_den")
        chDnevno.Left = chDnevno.Left - 50
        lblDnevno.AutoSize = True

        ZavrsiNovBezGroup()

        PU.Nacrtaj(5, 50)

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chSite.Top = chSite.Top - 10
        chSite.Text = resTek.GetStrRob("p-check")

        ' Setting txtOd fires txtOd_ValueChanged, which unchecks chSite, so chSite must be checked
        ' after this line or the default would be lost.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.CheckState = CheckState.Checked

        txtOrgEd.Text = ""


        btnEkran.Checked = True
        ' Only screen output is left available, and btnEkran is preselected to match.
        btnPreview.Visible = False : btnPrint.Visible = False : btnXLS.Visible = False

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 570
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        'prvo gi zema vrednostite od komponentite i gi stava vo konkretni vr.var
        Dim xFlt As NasPanelPopUpArtikli.AFLTStru
        ' The filter is read when the report runs, so it reflects whatever was last confirmed in
        ' the PU dialog.
        xFlt = PU.DajAFLT()
        IzvDM5.AnalizaAkcii(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text.Trim, chPrikPoObj.Checked, _
                     txtOd.Value, txtDo.Value, chSite.Checked, txtAkcId.Text.Trim, chDnevno.Checked, chOrgKoloni.Checked, xFlt)
    End Sub

#End Region


#Region " validacii"
    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = "" : lblImeOrgEd.Text = ""
        Else
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = "" : lblGImeOrgEd.Text = ""
        Else
            lblImeOrgEd.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Any date change, including one made in code, turns chSite off so the chosen range is used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        Me.chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        Me.chSite.Checked = False
    End Sub

#End Region

#Region "   Vo Meni-to    "
    ''' <summary>
    ''' Slot 0 is deliberately an empty entry, followed by seven menu keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Meni(7) As String
        Meni(0) = ""
        Meni(1) = "a-pregorg"
        Meni(2) = "a-pregart"
        Meni(3) = "a-tekzal"
        Meni(4) = "a-pregtipdok"
        Meni(5) = "a-analmatdok"
        Meni(6) = "a-ispfakt"
        Meni(7) = "a-kalk"
        Return Meni
    End Function

#End Region

#Region "   Vo Meni-to    "
    Private Sub DodajCMDArt(ByVal wYKoor As Integer)
        With btnArt
            .Size = New System.Drawing.Size(200, 40)
            .Location = New System.Drawing.Point(40, wYKoor)
            .Text = resTek.GetStrRob("dod-filt-art") ' "dodatni filteri za artikli"
        End With
        Me.Controls.Add(btnArt)
    End Sub
    Private Sub btnArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArt.Click
        Me.PU.ShowDialog()
        SrediImeBtn(Me.PU.ImaNekojFilter)
    End Sub

    ''' <summary>
    ''' Strips every asterisk and leading blank, then re-adds "*  " only when a filter exists, so
    ''' repeated calls never stack markers; e.g. "*  Abc" becomes "Abc" and then "*  Abc" again.
    ''' </summary>
    Private Sub SrediImeBtn(ByVal wImaNekojFilter As Boolean)
        Dim wZbor As String = btnArt.Text.Replace("*", "").TrimStart()
        If wImaNekojFilter Then
            wZbor = "*  " & wZbor
        End If

        btnArt.Text = wZbor
    End Sub

#End Region

#Region "Proverki za poso-orged i orged-pokol"

    ''' <summary>
    ''' Unchecking chPrikPoObj forces chOrgKoloni off, and checking chOrgKoloni forces chPrikPoObj
    ''' on; neither assignment triggers the other handler's action, so there is no loop.
    ''' </summary>
    Private Sub chPrikPoObj_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikPoObj.CheckedChanged
        If Not chPrikPoObj.Checked Then
            chOrgKoloni.Checked = False
        End If
    End Sub

    Private Sub chOrgKoloni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chOrgKoloni.CheckedChanged
        If chOrgKoloni.Checked Then
            chPrikPoObj.Checked = True
        End If
    End Sub

#End Region

End Class
