''' <summary>
''' Filter na artikli za izvestaite (grupa, podgrupa, asortiman, oblast, artikli od-do, dobavuvac,
''' brend, lokacija, layout, Drugo1-7, lista na sifri, patnici). Podgotovkata so a* gi isklucuva
''' polinjata sto gi ima sama, pa go crta so Nacrtaj i go pokazuva so ShowDialog; DajAFLT go vrakja
''' izbranoto.
''' </summary>
Public Class NasPanelPopUpArtikli
    Inherits EkranOpst

    ''' <summary>
    ''' A snapshot of every filter value as trimmed text; a field the panel was told to leave out
    ''' always holds "". Being a structure, the copy DajAFLT returns does not follow later edits in
    ''' the panel.
    ''' </summary>
    Public Structure AFLTStru
        Dim Grupa As String
        Dim Podgrupa As String
        Dim Asortiman As String
        Dim Oblast As String
        Dim PodOblast As String
        Dim ArtOd As String
        Dim ArtDo As String
        Dim Dobavuvac As String
        Dim Brand As String
        Dim ZBrand As String
        Dim Lokacija As String
        Dim LayOutUnit As String
        Dim Drugo1 As String
        Dim Drugo2 As String
        Dim Drugo3 As String
        Dim Drugo4 As String
        Dim Drugo5 As String
        Dim Drugo6 As String
        Dim Drugo7 As String
        Dim ListaSifArt As String
        Dim PatMan As String
        Dim PatRef As String
    End Structure

    ''' <summary>
    ''' Only these six fields can be left out, and all default to included. Nacrtaj reads them when
    ''' it adds fields, so they must be set through the a* properties before Nacrtaj. The value
    ''' properties read them on every get.
    ''' </summary>
    Private bArtOd As Boolean = True
    Private bArtDo As Boolean = True
    Private bDobavuvac As Boolean = True
    Private bLayOutUnit As Boolean = True
    Private bPatMan As Boolean = True
    Private bPatRef As Boolean = True

    Private lblGrupa As New Label, lblImeGrupa As New Label
    ''' <summary>
    ''' The numeric argument matches the length that Nacrtaj passes to DodPoleOpisMe for the same
    ''' field (3 here). The label is the description label drawn beside the code.
    ''' </summary>
    Private txtGrupa As New TugaSifra("Grupi", 3, lblImeGrupa, Nothing, True)
    Private lblPodgrupa As New Label, lblImePodgrupa As New Label
    Private txtPodgrupa As New TugaSifra("Podgrupi", 6, lblImePodgrupa, Nothing, True)
    Private lblAsortiman As New Label, lblImeAsortiman As New Label
    Private txtAsortiman As New TugaSifra("Asortiman", 10, lblImeAsortiman, Nothing, True)
    Private lblOblast As New Label, lblImeOblast As New Label
    Private txtOblast As New TugaSifra("Oblast", 10, lblImeOblast, Nothing, True)
    Private lblPodOblast As New Label, lblImePodOblast As New Label
    Private txtPodOblast As New TugaSifra("PodOblast", 10, lblImePodOblast, Nothing, True)
    Private lblArtOd As New Label, lblImeArtOd As New Label
    ''' <summary>
    ''' ArtOd and ArtDo both look up KatArt and together give a from-to range of articles.
    ''' </summary>
    Private txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing, True)
    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing, True)
    Private lblDobavuvac As New Label, lblImeDobavuvac As New Label
    Private txtDobavuvac As New TugaSifra("Komint", 6, lblImeDobavuvac, Nothing, True)
    Private lblBrand As New Label, lblImeBrand As New Label
    Private txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblZBrand As New Label, lblImeZBrand As New Label
    Private txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)
    Private lblLokacija As New Label
    Private txtLokacija As New OpstTextBox
    Private lblLayOutUnit As New Label, lblImeLayOutUnit As New Label
    Private txtLayOutUnit As New TugaSifra("LayOutUnit", 4, lblImeLayOutUnit, Nothing, True)
    ''' <summary>
    ''' Index i here belongs to Drugo(i+1), and so does the same index in lblImeDrugo and txtDrugo.
    ''' </summary>
    Private lblDrugo() As Label = {New Label, New Label, New Label, New Label, New Label, New Label, New Label}
    Private lblImeDrugo() As Label = {New Label, New Label, New Label, New Label, New Label, New Label, New Label}
    ''' <summary>
    ''' Filled in the constructor and not in the declaration, because each box needs its own
    ''' lblImeDrugo(i) and a name built from i.
    ''' </summary>
    Private txtDrugo() As TugaSifra
    Private lblListaSifArt As New Label
    Private txtListaSifArt As New OpstTextBox
    Private lblPatMan As New Label, lblImePatMan As New Label
    Private txtPatMan As New TugaSifra("Patnici", 4, lblImePatMan, Nothing, True)
    Private lblPatRef As New Label, lblImePatRef As New Label
    Private txtPatRef As New TugaSifra("Patnici", 4, lblImePatRef, Nothing, True)

    ''' <summary>
    ''' WithEvents is needed for the Handles clause on cmdIscisti_Click.
    ''' </summary>
    Private WithEvents cmdPotvrdi As New Button
    Private WithEvents cmdIscisti As New Button

    Public Sub New()
        MyBase.New("qwe")
        ' ReDim to 6 gives seven slots, 0 to 6; the loop names them "Drugo1" through "Drugo7".
        ReDim txtDrugo(6)
        For i As Integer = 0 To 6
            txtDrugo(i) = New TugaSifra("Drugo" & (i + 1).ToString, 4, lblImeDrugo(i), Nothing, True)
        Next
        Font = New Font(TekProm.fontTekNum, 9)
        KeyPreview = True
        Text = resTek.GetStrRob("p-filter")
    End Sub

    ''' <summary>
    ''' Gi crta polinjata sto se vkluceni (a* ne e False) i go postavuva prozorecot na xKoor, yKoor.
    ''' </summary>
    Public Sub Nacrtaj(ByVal xKoor As Integer, ByVal yKoor As Integer)
        ' Location is only honoured on show when StartPosition is Manual.
        StartPosition = FormStartPosition.Manual
        Location = New Point(xKoor, yKoor)
        ' The size is fixed here, before the buttons are placed, because their positions are
        ' computed from ClientSize.
        Size = New Size(620, 720)

        ' Every field is added between NovBezGroup and ZavrsiNovBezGroup, in the order written.
        NovBezGroup()
        DodPoleOpisMe("Grupa", 3, lblGrupa, txtGrupa, lblImeGrupa, 20)
        DodPoleOpisMe("Podgrupa", 6, lblPodgrupa, txtPodgrupa, lblImePodgrupa, 20)
        DodPoleOpisMe("p-asortiman", 10, lblAsortiman, txtAsortiman, lblImeAsortiman, 15)
        DodPoleOpisMe("p-oblast", 10, lblOblast, txtOblast, lblImeOblast, 15)
        DodPoleOpisMe("p-podoblast", 10, lblPodOblast, txtPodOblast, lblImePodOblast, 15)
        ' A left-out field's controls still exist but are never added, so the user cannot fill
        ' them.
        If bArtOd Then DodPoleOpisMe("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 20)
        If bArtDo Then DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 20)
        If bDobavuvac Then DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-dobavuvac"), 6, lblDobavuvac, txtDobavuvac, lblImeDobavuvac, 20)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 15)
        DodPoleOpisMe("zbbrand", 4, lblZBrand, txtZBrand, lblImeZBrand, 15)
        DodPoleMe("Lokacija", 10, lblLokacija, txtLokacija)
        If bLayOutUnit Then DodPoleOpisMe(AltIm.NajdiOpcImeMaska("layout-unit"), 4, lblLayOutUnit, txtLayOutUnit, lblImeLayOutUnit, 15)
        ' The label keys run "p-pod_art1" to "p-pod_art7" for txtDrugo(0) to txtDrugo(6).
        For i As Integer = 0 To 6
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art" & (i + 1).ToString), 4, lblDrugo(i), txtDrugo(i), lblImeDrugo(i), 15)
        Next
        DodPoleMe("p-lista-sifri", 30, lblListaSifArt, txtListaSifArt)
        If bPatMan Then DodPoleOpisMe(AltIm.NajdiOpcImeMaska("man-art"), 4, lblPatMan, txtPatMan, lblImePatMan, 15)
        If bPatRef Then DodPoleOpisMe(AltIm.NajdiOpcImeMaska("ref-art"), 4, lblPatRef, txtPatRef, lblImePatRef, 15)
        ZavrsiNovBezGroup()

        cmdPotvrdi.Text = resTek.GetStrRob("cmd-potv")
        cmdPotvrdi.Size = New Size(90, 30)
        ' A 30-pixel button at ClientSize.Height - 45 leaves 15 pixels below it. The bottom anchor
        ' keeps that gap when the form is resized.
        cmdPotvrdi.Location = New Point(16, ClientSize.Height - 45)
        cmdPotvrdi.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        ' With ShowDialog, a click here closes the form and returns OK. cmdIscisti has no
        ' DialogResult, so clearing keeps the dialog open.
        cmdPotvrdi.DialogResult = DialogResult.OK
        cmdIscisti.Text = resTek.GetStrRob("cmd-poni")
        cmdIscisti.Size = New Size(90, 30)
        cmdIscisti.Location = New Point(126, ClientSize.Height - 45)
        cmdIscisti.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        Controls.Add(cmdPotvrdi)
        Controls.Add(cmdIscisti)
        ' Enter in a field presses cmdPotvrdi and so also confirms the dialog.
        AcceptButton = cmdPotvrdi
    End Sub

    ''' <summary>
    ''' Clears every box and its description, including boxes left out of the panel, so no hidden
    ''' value survives. Lokacija and ListaSifArt have no description label to clear.
    ''' </summary>
    Private Sub cmdIscisti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIscisti.Click
        For Each Pole As Control In New Control() {txtGrupa, txtPodgrupa, txtAsortiman, txtOblast, txtPodOblast, txtArtOd, txtArtDo, _
                txtDobavuvac, txtBrand, txtZBrand, txtLokacija, txtLayOutUnit, txtListaSifArt, txtPatMan, txtPatRef}
            Pole.Text = ""
        Next
        For Each Opis As Label In New Label() {lblImeGrupa, lblImePodgrupa, lblImeAsortiman, lblImeOblast, lblImePodOblast, lblImeArtOd, _
                lblImeArtDo, lblImeDobavuvac, lblImeBrand, lblImeZBrand, lblImeLayOutUnit, lblImePatMan, lblImePatRef}
            Opis.Text = ""
        Next
        For i As Integer = 0 To 6
            txtDrugo(i).Text = ""
            lblImeDrugo(i).Text = ""
        Next
    End Sub

    ''' <summary>
    ''' Tekovnoto pole e prvoto pole na filterot, za vnesot da pocne od gore.
    ''' </summary>
    Protected Sub PrvoPoleAktivno()
        ' txtGrupa is the first field Nacrtaj adds.
        ActiveControl = txtGrupa
    End Sub

    ''' <summary>
    ''' Goes through DajAFLT, so left-out fields count as empty and text made only of spaces trims
    ''' to "". For example, Lokacija "  A1 " alone gives "A1", and the result is True on the first
    ''' non-empty value.
    ''' </summary>
    Public Function ImaNekojFilter() As Boolean
        With DajAFLT()
            For Each Vred As String In New String() {.Grupa, .Podgrupa, .Asortiman, .Oblast, .PodOblast, .ArtOd, .ArtDo, .Dobavuvac, _
                    .Brand, .ZBrand, .Lokacija, .LayOutUnit, .Drugo1, .Drugo2, .Drugo3, .Drugo4, .Drugo5, .Drugo6, .Drugo7, _
                    .ListaSifArt, .PatMan, .PatRef}
                If Vred <> "" Then Return True
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Every member of the local structure is assigned from the value properties, so each member
    ''' follows the same trimming and inclusion rule as its property.
    ''' </summary>
    Public Function DajAFLT() As AFLTStru
        Dim aFLT As AFLTStru
        aFLT.Grupa = Grupa
        aFLT.Podgrupa = Podgrupa
        aFLT.Asortiman = Asortiman
        aFLT.Oblast = Oblast
        aFLT.PodOblast = PodOblast
        aFLT.ArtOd = ArtOd
        aFLT.ArtDo = ArtDo
        aFLT.Dobavuvac = Dobavuvac
        aFLT.Brand = Brand
        aFLT.ZBrand = ZBrand
        aFLT.Lokacija = Lokacija
        aFLT.LayOutUnit = LayOutUnit
        aFLT.Drugo1 = Drugo1
        aFLT.Drugo2 = Drugo2
        aFLT.Drugo3 = Drugo3
        aFLT.Drugo4 = Drugo4
        aFLT.Drugo5 = Drugo5
        aFLT.Drugo6 = Drugo6
        aFLT.Drugo7 = Drugo7
        aFLT.ListaSifArt = ListaSifArt
        ' PatMan and PatRef take their values from the Sifra_Pat_Man and Sifra_Pat_Ref properties.
        aFLT.PatMan = Sifra_Pat_Man
        aFLT.PatRef = Sifra_Pat_Ref
        Return aFLT
    End Function

#Region "Koi polinja gi ima panelot"
    ''' <summary>
    ''' Write-only. Setting it after Nacrtaj does not add or remove the field on screen, but it does
    ''' change what ArtOd returns from then on.
    ''' </summary>
    Public WriteOnly Property aArtOd() As Boolean
        Set(ByVal Value As Boolean)
            bArtOd = Value
        End Set
    End Property

    Public WriteOnly Property aArtDo() As Boolean
        Set(ByVal Value As Boolean)
            bArtDo = Value
        End Set
    End Property

    Public WriteOnly Property aDobavuvac() As Boolean
        Set(ByVal Value As Boolean)
            bDobavuvac = Value
        End Set
    End Property

    Public WriteOnly Property aLayOutUnit() As Boolean
        Set(ByVal Value As Boolean)
            bLayOutUnit = Value
        End Set
    End Property

    Public WriteOnly Property aPatMan() As Boolean
        Set(ByVal Value As Boolean)
            bPatMan = Value
        End Set
    End Property

    Public WriteOnly Property aPatRef() As Boolean
        Set(ByVal Value As Boolean)
            bPatRef = Value
        End Set
    End Property
#End Region

#Region "Vrednosti na filterot"
    ''' <summary>
    ''' Vrednost od pole sto e vo panelot; iskluceno pole dava "".
    ''' </summary>
    Private Shared Function Vrednost(ByVal Pole As Control, ByVal Vklucen As Boolean) As String
        ' A left-out field yields "" whatever its box holds; otherwise the text is trimmed, so "
        ' 12 " becomes "12".
        If Not Vklucen Then Return ""
        Return Pole.Text.Trim
    End Function

    ''' <summary>
    ''' Passing True means this field is always read, because Nacrtaj always adds it.
    ''' </summary>
    Public ReadOnly Property Grupa() As String
        Get
            Return Vrednost(txtGrupa, True)
        End Get
    End Property

    Public ReadOnly Property Podgrupa() As String
        Get
            Return Vrednost(txtPodgrupa, True)
        End Get
    End Property

    Public ReadOnly Property Asortiman() As String
        Get
            Return Vrednost(txtAsortiman, True)
        End Get
    End Property

    Public ReadOnly Property Oblast() As String
        Get
            Return Vrednost(txtOblast, True)
        End Get
    End Property

    Public ReadOnly Property PodOblast() As String
        Get
            Return Vrednost(txtPodOblast, True)
        End Get
    End Property

    ''' <summary>
    ''' Gated by bArtOd, so this is "" whenever the panel was told to leave the field out.
    ''' </summary>
    Public ReadOnly Property ArtOd() As String
        Get
            Return Vrednost(txtArtOd, bArtOd)
        End Get
    End Property

    Public ReadOnly Property ArtDo() As String
        Get
            Return Vrednost(txtArtDo, bArtDo)
        End Get
    End Property

    Public ReadOnly Property Dobavuvac() As String
        Get
            Return Vrednost(txtDobavuvac, bDobavuvac)
        End Get
    End Property

    Public ReadOnly Property Brand() As String
        Get
            Return Vrednost(txtBrand, True)
        End Get
    End Property

    Public ReadOnly Property ZBrand() As String
        Get
            Return Vrednost(txtZBrand, True)
        End Get
    End Property

    Public ReadOnly Property Lokacija() As String
        Get
            Return Vrednost(txtLokacija, True)
        End Get
    End Property

    Public ReadOnly Property LayOutUnit() As String
        Get
            Return Vrednost(txtLayOutUnit, bLayOutUnit)
        End Get
    End Property

    ''' <summary>
    ''' Drugo1 reads slot 0; each DrugoN reads slot N-1.
    ''' </summary>
    Public ReadOnly Property Drugo1() As String
        Get
            Return Vrednost(txtDrugo(0), True)
        End Get
    End Property

    Public ReadOnly Property Drugo2() As String
        Get
            Return Vrednost(txtDrugo(1), True)
        End Get
    End Property

    Public ReadOnly Property Drugo3() As String
        Get
            Return Vrednost(txtDrugo(2), True)
        End Get
    End Property

    Public ReadOnly Property Drugo4() As String
        Get
            Return Vrednost(txtDrugo(3), True)
        End Get
    End Property

    Public ReadOnly Property Drugo5() As String
        Get
            Return Vrednost(txtDrugo(4), True)
        End Get
    End Property

    Public ReadOnly Property Drugo6() As String
        Get
            Return Vrednost(txtDrugo(5), True)
        End Get
    End Property

    Public ReadOnly Property Drugo7() As String
        Get
            Return Vrednost(txtDrugo(6), True)
        End Get
    End Property

    Public ReadOnly Property ListaSifArt() As String
        Get
            Return Vrednost(txtListaSifArt, True)
        End Get
    End Property

    ''' <summary>
    ''' Gated by bPatMan, and DajAFLT stores it as PatMan.
    ''' </summary>
    Public ReadOnly Property Sifra_Pat_Man() As String
        Get
            Return Vrednost(txtPatMan, bPatMan)
        End Get
    End Property

    Public ReadOnly Property Sifra_Pat_Ref() As String
        Get
            Return Vrednost(txtPatRef, bPatRef)
        End Get
    End Property
#End Region

End Class
