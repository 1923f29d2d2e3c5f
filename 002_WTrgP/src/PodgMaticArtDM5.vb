''' <summary>
''' A filter form for IzvDM5.MaticArtDM5. It collects two date ranges, each with its own "all"
''' checkbox, one of seven report options and an optional status field, and it takes the article
''' filters from PU, which opens as a dialog. NacrtajEkran lays out the controls and DrugoLoad fills
''' in the defaults. IzvrsiPrikaz then reads the dates, the chosen option and PU's properties and
''' passes them all in one call, after checking the article code list.
''' </summary>
Public Class PodgMaticArtDM5
    Inherits WTrgP.PodgOpst

    'Ja smenav konstrator kako protected => public zosto vo elementidno vo AVP se povikuva
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    ''' <summary>
    ''' This is read once when the form is created, with surrounding spaces trimmed. Only the exact
    ''' value "D" adds the status field in NacrtajEkran.
    ''' </summary>
    Private DaliFiltStatus As String = TekParam.ZemiStr("Filt_Status").Trim() '"D"

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        '1.Tekovni postavki
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'LayOut dugme
        DodajCMDArt()

        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe(AltIm.NajdiOpcImeMaska("dat-art-vlst"), 8, Me.lblOd, Me.txtOd)
        DodPoleMeDesnoTxt(1, 8, Me.lblOd, Me.txtDo)
        DodPoleMe("prazen", 10, Me.lblch, Me.chSite)

        DodPoleMe(AltIm.NajdiOpcImeMaska("dat-art-izlst"), 8, Me.lblOd_Kr, Me.txtOd_Kr)
        DodPoleMeDesnoTxt(1, 8, Me.lblOd_Kr, Me.txtDo_Kr)
        DodPoleMe("prazen", 10, Me.lblch_Kr, Me.chSite_Kr)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        'Optioni
        NovGroupRadio(grboxTek, pnlDesen, "prazen")
        DodPoleRadio("osnoven", optPropisan)
        optPropisan.Checked = True
        DodPoleRadio("logist-pod", optLogistika)
        DodPoleRadio("kontrolen-izv", optKompleten)
        DodPoleRadio("izves-vk", optRez4)
        DodPoleRadio("izves-5", optRez5)
        DodPoleRadio("izves-6", optRez6)
        DodPoleRadio("izves-7", optRez7)
        ZavrsiGroup(250)

        NovBezGroup()
        ' If the parameter is anything other than "D", lblStatusArt and txtStatusArt are never
        ' placed on the form.
        If DaliFiltStatus = "D" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("status"), 2, Me.lblStatusArt, Me.txtStatusArt)
        End If

        NadoluTekMe(2)
        ZavrsiNovBezGroup()

        PU.Nacrtaj(5, 50)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        ' These defaults fire the ValueChanged handlers, which clear chSite and chSite_Kr. That is
        ' why both boxes are checked again only after all four dates are set.
        txtOd.Value = DatVre.NapraviDatumVreme("1/1/2000", "00:00:00")
        txtDo.Value = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        txtOd_Kr.Value = DatVre.NapraviDatumVreme("1/1/2000", "00:00:00")
        txtDo_Kr.Value = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
        chSite_Kr.Text = modPrv.resTek.GetStrRob("p-check")

        ' If this moved above the date assignments, the form would open with both "all" boxes
        ' cleared.
        chSite.Checked = True
        chSite_Kr.Checked = True
        grpKadePrikazi.Visible = False
    End Sub

    Private Sub DodajCMDArt()

        'GrBtn
        btnArt.Size = New System.Drawing.Size(200, 40)
        btnArt.Location = New System.Drawing.Point(40, 200)
        btnArt.Text = modPrv.resTek.GetStrRob("dod-filt-art")

        Me.Controls.Add(btnArt)

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatumOd, DatumDo, DatumKrOd, DatumKrDo As String
        ' When a box is checked, the pair of date strings stays Nothing and goes to MaticArtDM5
        ' unset. The date pickers are ignored in that case.
        If chSite.Checked = False Then
            DatumOd = txtOd.Value.ToString
            DatumDo = txtDo.Value.ToString
        End If

        If chSite_Kr.Checked = False Then
            DatumKrOd = txtOd_Kr.Value.ToString
            DatumKrDo = txtDo_Kr.Value.ToString
        End If


        ' "1" is used when optPropisan is selected. The other options map in order: optLogistika
        ' is "2", and so on up to optRez7, which is "7".
        Dim OpcKla As String = "1"
        If Me.optLogistika.Checked = True Then
            OpcKla = "2"
        ElseIf Me.optKompleten.Checked = True Then
            OpcKla = "3"
        ElseIf Me.optRez4.Checked = True Then
            OpcKla = "4"
        ElseIf Me.optRez5.Checked = True Then
            OpcKla = "5"
        ElseIf Me.optRez6.Checked = True Then
            OpcKla = "6"
        ElseIf Me.optRez7.Checked = True Then
            OpcKla = "7"
        End If

        With Me.PU

            ' An empty code list skips the check. A non-empty list that DozvolenTextLista rejects
            ' shows a message and stops before the report call.
            If Not (.ListaSifArt = "") Then
                If gSqlKom.DozvolenTextLista(.ListaSifArt) = False Then
                    Msg.Kazi("nedozv-tekst-sql")
                    Exit Sub
                End If
            End If

            IzvDM5.MaticArtDM5("G", DatumOd, DatumDo, DatumKrOd, DatumKrDo, .Podgrupa, .Grupa, .Asortiman, .Oblast, .PodOblast, .ArtOd, .ArtDo, _
                      .Dobavuvac, .Brand, .ZBrand, "", .Lokacija, .Drugo1, .Drugo2, .Drugo3, .Drugo4, .Drugo5, .Drugo6, .Drugo7, OpcKla, .LayOutUnit, .ListaSifArt)

        End With

    End Sub

    ''' <summary>
    ''' Any edit to either date in a range clears that range's "all" box, so the edited dates are
    ''' the ones used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub
    Private Sub txtOd_Kr_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd_Kr.ValueChanged, txtDo_Kr.ValueChanged
        chSite_Kr.Checked = False
    End Sub

    ''' <summary>
    ''' The same instance is shown on every button click and read again in IzvrsiPrikaz.
    ''' </summary>
    Dim PU As New NasPanelPopUpArtikli


    Private Sub btnArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArt.Click

        PU.ShowDialog()
        ' The button caption is updated after each time the dialog closes, based on whether any
        ' filter is now set.
        SrediImeBtn(PU.ImaNekojFilter)
    End Sub


    Private Sub SrediImeBtn(ByVal wImaNekojFilter As Boolean)
        Dim wIme As String
        ' The old marker is removed before a new one is added, so it never doubles up. For
        ' example, "*  Articles" becomes "Articles", and becomes "*  Articles" again if a filter
        ' is still set.
        wIme = Me.btnArt.Text.Replace("*", "").TrimStart()
        If wImaNekojFilter Then wIme = "*  " & wIme

        Me.btnArt.Text = wIme
    End Sub
End Class
