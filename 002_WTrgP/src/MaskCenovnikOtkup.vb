''' <summary>
''' Edits one BazaCenovnikOtkup record: an article code, a valid-from date, a one-character field
''' built with "DN", and a grid of rows holding four numeric values each. NacrtajEkran builds the
''' header fields and the NasLstEd grid. Whenever the object raises DodeliOdObj, and at OdPocetok
''' after Odnovo, the controls and grid are refilled from the object. Header values go back to the
''' object as each field validates, while grid rows are copied back in one pass by ProveriStavki
''' when the base class calls DrugoProveriAkc. bGridAktiven tracks whether focus last entered a grid
''' editor, and MozePreviewNavig reads it.
''' </summary>
Public Class MaskCenovnikOtkup
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Pole_Enter1 sets this to True when a grid editor gains focus, and Pole_Enter sets it to
    ''' False when a header field does. MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim grboxOsn As New System.Windows.Forms.GroupBox, GreskaProv As New System.Windows.Forms.ErrorProvider, lblSifra_Art As New System.Windows.Forms.Label
    Dim lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, True, Nothing)
    Dim lblVazi_Od As New System.Windows.Forms.Label
    Private WithEvents txtVazi_Od As New DatumTextBox
    Dim lblDanCena As New System.Windows.Forms.Label
    Dim lblOpisDanCena As New System.Windows.Forms.Label
    Private WithEvents txtDanCena As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtCena As New NumTextBox(System.Windows.Forms.HorizontalAlignment.Right, "0+")
    Private WithEvents txtCena2 As New NumTextBox(System.Windows.Forms.HorizontalAlignment.Right, "0+")
    Private WithEvents txtMaslenost As New NumTextBox(System.Windows.Forms.HorizontalAlignment.Right, "0+")
    Private WithEvents txtProteini As New NumTextBox(System.Windows.Forms.HorizontalAlignment.Right, "0+")

    ''' <summary>
    ''' Stavki is the row array shared by MojCenovnikOtkup_DodeliOdObj (object to grid) and
    ''' ProveriStavki (grid to object).
    ''' </summary>
    Dim Stavki() As BazaCenovnikOtkup.CenStavki, sPoraka As String = ""

    Private WithEvents lstCenOtkup As NasLstEd

    Private WithEvents MojCenovnikOtkup As BazaCenovnikOtkup

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal LokObj As BazaCenovnikOtkup, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojCenovnikOtkup = LokObj

    End Sub

#End Region

    Protected Overrides Sub NacrtajEkran()
        Dim po As Integer = 11, fFontObicna As New System.Drawing.Font(TekProm.fontTek, po), fFontNum As New System.Drawing.Font(TekProm.fontTekNum, po), fFontLst As New System.Drawing.Font(TekProm.fontTekNum, po)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-datvaziod", 10, lblVazi_Od, txtVazi_Od)
        DodPoleOpis("p-art", 6, lblSifra_Art, txtSifra_Art, lblImeArt, 30)
        DodPoleOpis("p-cena_so_danok", 2, lblDanCena, txtDanCena, lblOpisDanCena, 15)
        lblOpisDanCena.Text = resTek.GetStrRob("m-dod-dane")

        ZavrsiGroup(624)

        txtMaslenost.Font = fFontNum
        txtCena.Font = fFontObicna
        txtCena2.Font = fFontObicna
        txtProteini.Font = fFontNum

        NovBezGroup()

        ' The four numeric boxes are passed to DodajKolona as column editors. They are also added
        ' to the form's Controls below so they are hosted on the form.
        lstCenOtkup = New NasLstEd("cenpl", 30, 120, 610, 350, Nothing, True, fFontLst, fFontObicna)
        With lstCenOtkup
            .PocniCrtanje()

            .SpecFontKoloni = True
            .MozeBrisenjeRed = True

            ' This column order (maslenost, cena, proteini, cena2) must match the index order of
            ' Red in MojCenovnikOtkup_DodeliOdObj.
            .DodajKolona("maslenost", resTek.GetStrRob("m-maslenost"), txtMaslenost, 90, False, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 90, False, Nothing)
            .DodajKolona("proteini", resTek.GetStrRob("m-proteini"), txtProteini, 90, False, Nothing)
            .DodajKolona("cena2", resTek.GetStrRob("m-cena"), txtCena2, 90, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Handlers are wired after ZavrsiCrtanje and before Pocni, once the editors are
            ' attached to their columns.
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstCenOtkup, txtMaslenost, txtCena, txtProteini, txtCena2})
        ZavrsiNovBezGroup()

        txtSifra_Art.DelOdKluc = True
        txtVazi_Od.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler Me.txtSifra_Art.Enter, AddressOf Pole_Enter
        AddHandler Me.txtVazi_Od.Enter, AddressOf Pole_Enter
        AddHandler Me.txtDanCena.Enter, AddressOf Pole_Enter
        AddHandler Me.txtMaslenost.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtProteini.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtCena.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtCena2.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' The row-change callback always allows moving to a new row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtVazi_Od
        ' Widens the form by 90 pixels once it has loaded.
        Me.Width = Me.Width + 90
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Odnovo is called on the object first, then the controls are refilled explicitly. Focus
        ' goes to the date only if that box is both visible and enabled.
        MojCenovnikOtkup.Odnovo()
        MojCenovnikOtkup_DodeliOdObj()
        If txtVazi_Od.Visible And txtVazi_Od.Enabled Then Me.ActiveControl = txtVazi_Od

    End Sub

    ' Sega od objektniot napolni gi kontrolite
    Private Sub MojCenovnikOtkup_DodeliOdObj() Handles MojCenovnikOtkup.DodeliOdObj
        txtSifra_Art.Text = MojCenovnikOtkup.Sifra_Art
        txtVazi_Od.Value = MojCenovnikOtkup.Vazi_Od

        txtDanCena.Text = MojCenovnikOtkup.DanCena

        Dim i, ubS As Integer, Red() As String
        ubS = -1
        With MojCenovnikOtkup
            ' When StavkiCeni is Nothing, ubS stays -1, so the fill loop below never runs and the
            ' grid receives only the row added after it.
            If .StavkiCeni Is Nothing Then
                Stavki = Nothing
            Else
                ' UBound returns the last index, so ubS + 1 is the element count. For example, 3
                ' price rows give ubS = 2, Stavki(0 To 2), and a 3-element copy.
                ubS = UBound(.StavkiCeni)
                ReDim Stavki(ubS)
                Array.Copy(.StavkiCeni, Stavki, ubS + 1)
            End If
        End With

        lstCenOtkup.PocniCrtanje()
        ' The list is cleared before refilling so rows from a previously shown record do not pile
        ' up.
        lstCenOtkup.BrisiLista()

        For i = 0 To ubS
            ReDim Red(3)
            ' Each numeric value is converted to text, because DodajRedica takes a string per
            ' column.
            Red(0) = Convert.ToString(Stavki(i).Maslenost)
            Red(1) = Convert.ToString(Stavki(i).Cena)
            Red(2) = Convert.ToString(Stavki(i).Proteini)
            Red(3) = Convert.ToString(Stavki(i).Cena2)
            lstCenOtkup.DodajRedica(Red)
        Next i

        ' After the data rows, DodajRedica is called without data, the same call NacrtajEkran
        ' makes when it first builds the grid.
        lstCenOtkup.DodajRedica()
        lstCenOtkup.ZavrsiCrtanjeBezFokus()
        lstCenOtkup.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim ProvStav As Boolean
        ProvStav = ProveriStavki()
        Return ProvStav
    End Function

    Private Function ProveriStavki() As Boolean
        Dim i, j, BroiRedovi As Integer

        ' The grid's Pole is addressed with 1-based row numbers, which is why the loop reads row i
        ' + 1 into index j.
        BroiRedovi = lstCenOtkup.BrojNaRedici
        ' Clears any earlier error mark on the grid and the first status panel before the rows are
        ' read.
        GreskaProv.SetError(lstCenOtkup, "")

        oForm.staPrv.Panels(0).Text = ""

        ' The array is sized to BroiRedovi + 1 slots, and j ends at BroiRedovi - 1. ReDim Preserve
        ' below trims the extra slot. For example, 4 rows give Stavki(0 To 4), which is then
        ' trimmed to Stavki(0 To 3).
        ReDim Stavki(BroiRedovi)

        If (BroiRedovi > 0) Then
            j = -1
            For i = 0 To BroiRedovi - 1
                j += 1
                ' Konv.TxtVoDec converts each cell's text to a decimal for the row structure.
                Stavki(j).Maslenost = Konv.TxtVoDec(lstCenOtkup.Pole("maslenost", i + 1))
                Stavki(j).Cena = Konv.TxtVoDec(lstCenOtkup.Pole("cena", i + 1))
                Stavki(j).Proteini = Konv.TxtVoDec(lstCenOtkup.Pole("proteini", i + 1))
                Stavki(j).Cena2 = Konv.TxtVoDec(lstCenOtkup.Pole("cena2", i + 1))
            Next

            ReDim Preserve Stavki(j)
            MojCenovnikOtkup.StavkiCeni = Stavki
        Else
            ' With zero rows the object gets Nothing rather than an empty array, matching the
            ' Nothing check used on load.
            MojCenovnikOtkup.StavkiCeni = Nothing
        End If

        ' The result is always True, so this check never blocks the base class's acceptance step.
        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is disallowed while focus was last in a grid editor.
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns the keys of the three left-menu entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Moznosti(2) As String
        Moznosti(0) = ""
        Moznosti(1) = "a-ceniplanski"
        Moznosti(2) = "a-pregceniplan"
        Return Moznosti
    End Function

    ''' <summary>
    ''' Each header field writes its value straight into the object on Validated, so the object
    ''' tracks edits before acceptance.
    ''' </summary>
    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojCenovnikOtkup.Sifra_Art = txtSifra_Art.Text
    End Sub

    Private Function txtMaslenost_Izlez() As Boolean
        Return True
    End Function

    Private Sub txtVazi_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVazi_Od.Validated
        With MojCenovnikOtkup
            ' The date box's Value, not its text, is stored in Vazi_Od.
            .Vazi_Od = txtVazi_Od.Value
        End With

    End Sub

    Private Sub txtDanCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanCena.Validated
        With MojCenovnikOtkup
            .DanCena = txtDanCena.Text
        End With
    End Sub

End Class
