' A form that shows a highlighted heading, project and org-unit fields prefilled from the
' constructor, and a group of radio buttons with one button per GrDokStru record loaded for
' "Proekti". The constructor stores the three values in fields. NacrtajEkran uses the heading
' while building the layout, and DrugoLoad copies the two codes into their boxes and looks up
' their names. DokNarIzbran hands the caller the record attached to whichever radio button is
' checked.
Imports WTrgP.BazaTenokGrDok

Public Class NorrelorProektPodatoci

    Public Sub New(ByVal AktMoznost As String, ByVal wBrProekt As String, ByVal wSifOe As String, ByVal wNaslovPoraka As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        bBrProekt = wBrProekt
        bSifOe = wSifOe
        bNaslovPoraka = wNaslovPoraka

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

#Region "Nacrtaj"
    Dim GreskaProv As New ErrorProvider
    Protected Overrides Sub NacrtajEkran()

        'Ova treba da ja namesti greskata
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        ' Adds 200 to KonfSirinaLevPanel before the left container is opened.
        KonfSirinaLevPanel += 200

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodLabelaMe(PrefixNeKod & bNaslovPoraka, lblNaslovPoraka)
        With lblNaslovPoraka
            .Font = New Font(.Font.FontFamily.Name, 15)
            .BackColor = Color.LightPink
        End With

        NadoluTekMe(1)

        DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)
        DodPoleOpisMe("p-OE", 7, lblSifOe, txtSifOe, lblImeOe, 15)

        ZavrsiNovBezGroup()

        NovGroup(grboxOsn)

        ' The radio buttons go inside grboxOsn, which is the container TekSelektiranaOpcija scans.
        NacrtajMozniDokumenti("Proekti")

        ZavrsiGroup(500)

        NovContainer(pnlDesen)
        DefContainer()

    End Sub 'NacrtajEkran

    Protected Overloads Overrides Sub DrugoLoad()

        txtProekt.Text = bBrProekt
        lblImeBrProekt.Text = BazaProekt.ImeDaj(bBrProekt)

        txtSifOe.Text = bSifOe
        lblImeOe.Text = BazaOrgEd.ImeDaj(bSifOe)

        Me.ActiveControl = txtProekt

    End Sub 'DrugoLoad

#End Region

    Public ReadOnly Property DokNarIzbran() As GrDokStru
        Get
            Dim rb As OpstRadioButton = TekSelektiranaOpcija()
            ' When nothing is checked, for instance because no records loaded, the caller gets an
            ' empty GrDokStru with ImaPodatok False instead of Nothing, so it must test that flag.
            If rb Is Nothing Then
                Dim Ret As New GrDokStru()
                Ret.ImaPodatok = False
                Return Ret
            Else
                Return CType(rb.Tag, GrDokStru)
            End If
        End Get
    End Property

    Private Sub NacrtajMozniDokumenti(ByVal wGrDok As String)
        Dim DokNar As GrDokStru()

        ' A failed load and a Nothing array both leave the group empty, which makes DokNarIzbran
        ' report ImaPodatok False.
        If Not BazaTenokGrDok.DajSGrDok(wGrDok, DokNar) Then Exit Sub
        If DokNar Is Nothing Then Exit Sub
        Dim maxI As Integer = DokNar.Length

        For i As Integer = 0 To maxI - 1
            ' j always equals i, so the caption and the Tag come from the same record.
            Dim j As Integer = i
            Dim rb As New OpstRadioButton()
            Dim strNaslov As String = UnvMakKodnaStr.CistoKonv(DokNar(j).NaslovDokNar)
            DodPoleRadio(PrefixNeKod & strNaslov, rb)
            ' Storing the record in Tag lets DokNarIzbran return it without a second lookup.
            rb.Tag = DokNar(i)
            ' Checking the first option guarantees a selection whenever at least one record
            ' loaded; the other buttons in the same group are unchecked automatically.
            If i = 0 Then rb.Checked = True
        Next
    End Sub

    Private Function TekSelektiranaOpcija() As OpstRadioButton
        ' Only direct children of grboxOsn are examined, and the first checked radio button found
        ' is returned.
        For Each wContr As Control In Me.grboxOsn.Controls
            If TypeOf (wContr) Is OpstRadioButton AndAlso CType(wContr, OpstRadioButton).Checked = True Then
                Return wContr
            End If
        Next
        Return Nothing
    End Function

    Private bBrProekt As String = ""
    Private bNaslovPoraka As String
    Private bSifOe As String = ""

End Class 'NorrelorProektPodatoci
