' Edits one article group held in a BazaGrArt object: its code, name and active flag, the
' divisions it belongs to, and a grid of member articles with code and name. The constructor keeps
' the object and builds the navigating code field. NacrtajEkran and NacrtajArt lay out the fields
' and the article grid, and DrugoLoad fills the division list. When the object raises DodeliOdObj,
' its values are copied into the controls and the grid is refilled, while Validated handlers write
' the name, active flag and divisions back one field at a time. Grid rows reach the object only
' through ProveriArt, and a flag set by the Enter handlers blocks record navigation while a grid
' editor has focus.
Imports WTrgP.TekProm
Imports WTrgP.modPrv

Public Class MaskGrArt
    Inherits WTrgP.MaskOpst

    Public Sub New(ByVal LokObj As BazaGrArt, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)


        Me.InitializeComponent()
        MojGrArt = LokObj
        ' The code field is rebuilt as a Kluc bound to MojGrArt and given the four navigation
        ' buttons, so this must follow both InitializeComponent and the assignment of MojGrArt.
        txtSifra = New Kluc("GrArt", 6, MojGrArt, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    ''' <summary>
    ''' True while txtSifArt or txtImeArt has focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private WithEvents MojGrArt As BazaGrArt

    Private sPoraka As String = ""
    ''' <summary>
    ''' Working copy of the division codes, filled from the object in DodeliOdObj and from the
    ''' checked list in lstDiviz_Validated.
    ''' </summary>
    Private sDiviz() As String
    Private TrebaArtSurov As String = TekParam.ZemiStr("Art_Surov")


    Protected Overrides Sub NacrtajEkran()
        Dim fontNum10 As New Font(fontTekNum, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-gr_Diviz", 550, fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-grart", 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-aktiven", 2, lblAktivna, txtAktivna, lblDaNe1, "m-dod-dane")

        ZavrsiGroup(624)
        NovBezGroup()
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("p-diviz", 15, lblImeArt, lstDiviz)
        NacrtajArt()

    End Sub
    Private Sub NacrtajArt()
        Dim FontSif As Font, FontIme As Font, iStorl As Integer = 12
        FontSif = New Font(fontTekNum, iStorl)
        FontIme = New Font(fontTek, iStorl)
        txtSifArt.Font = FontSif
        txtImeArt.Font = FontIme


        ' The two grid columns are edited through txtSifArt and txtImeArt, which get the same
        ' fonts as their columns; DodajRedica with no values adds the empty entry row.
        lstArt = New NasLstEd("Art", 12, 240, 570, 240, Nothing, True, FontSif, FontIme)
        With lstArt
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sif", resTek.GetStrRob("Sifra"), txtSifArt, 90, False, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 330, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
        End With
        DodajHandleri()
        lstArt.MozeBrisenjeRed = True
        lstArt.Pocni()

        Me.Controls.AddRange(New Control() {lstArt, txtSifArt, txtImeArt})
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra

        lstDiviz.Height = 100
        lstDiviz.Width += 100
        lstDiviz.PopolniLista("Divizii")
        chSite.Text = resTek.GetStrRob("p-site")
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtAktivna.Enter, AddressOf Pole_Enter

        AddHandler chSite.Enter, AddressOf Pole_Enter
        AddHandler lstDiviz.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1

    End Sub
    Protected Overrides Sub OdPocetok()
        MojGrArt.Odnovo()
        MojGrArt_DodeliOdObj()
        ' Focus returns to the code field only when it can take it.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    Private Sub MojGrArt_DodeliOdObj() Handles MojGrArt.DodeliOdObj
        With MojGrArt
            Dim iLimit As Integer
            ' UBound gives the last index, so ReDim and copying iLimit + 1 elements take every
            ' division; three divisions give iLimit 2 and three copied codes.
            iLimit = UBound(.Divizii)
            ReDim sDiviz(iLimit)
            txtSifra.Text = .Sif_GrArt
            txtIme.Text = .ImeGrArt
            txtAktivna.Text = .Aktivna
            Array.Copy(.Divizii, sDiviz, iLimit + 1)
        End With
        ' Divisions are checked only after sDiviz is filled; the article grid is then rebuilt from
        ' the object.
        lstDiviz.CekirajOdLista(sDiviz)
        NapolniArt()
    End Sub
    Private Sub NapolniArt()

        Dim da As Integer, ga As Integer
        Dim nizServ() As String
        Dim edServis() As BazaGrArt.ArtSta
        With MojGrArt
            edServis = .StavkiArt
            ' A group with no articles gives ga = -1, so the loop adds nothing and only the
            ' trailing empty row remains.
            If edServis Is Nothing Then
                ga = -1
            Else
                ga = UBound(edServis)
            End If
            lstArt.PocniCrtanje()
            lstArt.BrisiLista()
            For da = 0 To ga
                nizServ = New String() {edServis(da).Sifra_Art, edServis(da).ImeArt}
                lstArt.DodajRedica(nizServ)
            Next
            ' Trailing blank row for entering a new article.
            lstArt.DodajRedica()
            lstArt.ZavrsiCrtanjeBezFokus()
            lstArt.PocniBezFokus()

            .StavkiArt = edServis
            ' Duplicate codes are marked right after a refill; the result is not used here.
            ProveriDupliArt()
        End With
    End Sub

    Private Function ProveriArt() As Boolean
        Dim br As Integer, i As Integer
        Dim garange As Integer
        Dim edServis() As BazaGrArt.ArtSta
        br = lstArt.BrojNaRedici
        ' Starts empty so that a grid without rows still gives the object an array.
        edServis = New BazaGrArt.ArtSta() {}
        garange = -1
        If br > 0 Then
            ReDim edServis(br)
            For i = 0 To br - 1
                ' Rows are read with 1-based indexes into Pole; a row whose trimmed code is blank
                ' is dropped together with its name.
                If lstArt.Pole("sif", i + 1).Trim() <> "" Then
                    garange += 1
                    edServis(garange).Sifra_Art = lstArt.Pole("sif", i + 1).Trim()
                    edServis(garange).ImeArt = lstArt.Pole("imeart", i + 1).Trim()
                End If
            Next

        End If
        ' Shrinks the array to the rows kept: codes "A", "", "B" fill slots 0 and 1, garange ends
        ' at 1 and two entries remain; with no codes, garange -1 leaves none.
        ReDim Preserve edServis(garange)
        MojGrArt.StavkiArt = edServis
        Return True
    End Function

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrArt.ImeGrArt = txtIme.Text
    End Sub

    Private Sub lstDiviz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDiviz.Validated
        ReDim sDiviz(0)
        ' The checked codes replace the object's whole division array.
        sDiviz = lstDiviz.DajListaCekirani()
        MojGrArt.Divizii = sDiviz
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bDvigenje As Boolean
        ' The grid is copied into the object here; this check always returns True whatever
        ' ProveriArt gives.
        bDvigenje = ProveriArt()
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Moving to another record is refused while a grid editor has focus.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub txtAktivna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktivna.Validated
        MojGrArt.Aktivna = txtAktivna.Text
    End Sub
    Private Sub chSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSite.CheckedChanged
        ' Unchecking leaves the division checks as they are.
        If chSite.Checked = True Then
            lstDiviz.CekirajSve()
        End If
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub


    Private Sub lstArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstArt.Validated

    End Sub
    Private Function ProveriDupliArt() As Boolean
        Dim da As Integer, i As Integer, br As Integer
        Dim garange As Integer
        Dim edServis() As BazaGrArt.ArtSta
        Dim SifraTP As String, SifraTK As String
        br = lstArt.BrojNaRedici
        edServis = New BazaGrArt.ArtSta() {}
        garange = -1
        If br > 0 Then
            ReDim edServis(br)
            ' Each non-blank code is compared with every later row; codes "10", "20", "10" match
            ' at rows 0 and 2, both turn red, a message appears and checking stops at that first
            ' pair.
            For da = 0 To br - 1
                If lstArt.Pole("sif", da + 1).Trim() <> "" Then
                    SifraTP = Konv.ObjVoStr(lstArt.Pole("sif", da + 1).Trim())
                    For i = da + 1 To br - 1
                        SifraTK = Konv.ObjVoStr(lstArt.Pole("sif", i + 1).Trim())
                        If SifraTP = SifraTK AndAlso SifraTP <> "" AndAlso SifraTK <> "" Then
                            lstArt.Items(da).BackColor = Color.Red
                            lstArt.Items(i).BackColor = Color.Red
                            MsgBox("Isti vrednosti!")
                            Return False
                        End If
                    Next
                End If
            Next

        End If


    End Function
    Protected Overrides Sub CistPregled()
        Dim Vidlivo As String = "N", Od_Sif As String, Do_Sif As String
        ' Passes "G", the two range strings, which hold no value here, with Do_Sif before Od_Sif,
        ' and visibility "N".
        IzvMatic.PregGrArt("G", Do_Sif, Od_Sif, Vidlivo)
    End Sub
End Class
