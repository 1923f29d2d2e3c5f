''' <summary>
''' Form that edits the rows held in a BazaAltSifArt object through a grid plus one header field,
''' txtKom, whose validated text goes into Sifra_Kup. OdPocetok resets the object and refills the
''' grid. The same refill runs whenever the object raises DodeliOdObj. On acceptance,
''' DrugoProveriAkc copies every grid row with a non-blank article back into StavkiSifArt. The
''' bGridAktiven flag records whether focus was last in a grid editor or in the header field, and
''' MozePreviewNavig reads it. The grid's new-row callback calls ForsCepnat on the object.
''' </summary>
Public Class MaskAltSifArt

    ''' <summary>
    ''' Set True when a grid editor textbox gets focus and False when txtKom does, so it reflects
    ''' the last of those fields entered.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Public Sub New(ByVal LokObj As BazaAltSifArt, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojAltSifr = LokObj

    End Sub
    Private WithEvents MojAltSifr As BazaAltSifArt
    Private sPoraka As String = ""

    Protected Overrides Sub NacrtajEkran()
        Dim fntGrid As New Font(TekProm.fontTekNum, 10)
        Dim fntRedica As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 680)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.NovGroup(grboxOsn)
        Me.DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)

        ZavrsiGroup(580)

        NovBezGroup()
        ' The editor textboxes passed to DodajKolona are added to the form's Controls together
        ' with the grid further down.
        lstStavki = New NasLstEd("sostav", 10, 80, 580, 400, Nothing, True, fntGrid, fntRedica)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .DodajKolona("art", modPrv.resTek.GetStrRob("p-art"), txtArt, 80, False, Nothing)
            .DodajKolona("imeart", modPrv.resTek.GetStrRob("Ime"), txtImeArt, 230, True, Nothing)
            .DodajKolona("altsif", modPrv.resTek.GetStrRob("altsifra"), txtAltSif, 120, False, Nothing)
            .DodajKolona("prik", modPrv.resTek.GetStrRob("p-prik"), txtPrikazi, 60, False, Nothing)

            ' Appends a row without values, the same call the refill routine makes after the
            ' loaded rows.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' The Enter handlers are attached after the columns are built and before the grid is
            ' started.
            DodajHandleri()

            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtArt, Me.txtImeArt, txtAltSif, txtPrikazi})

        txtKom.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtKom.Enter, AddressOf Me.Pole_Enter

        AddHandler txtArt.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtAltSif.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtPrikazi.Enter, AddressOf Me.Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Called by the grid with a row index, which is ignored. It always returns True after calling
    ''' ForsCepnat.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojAltSifr.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom
        'Do stuff after form first loads
        txtPrikazi.MaxLength = 1
        txtAltSif.MaxLength = 20
    End Sub

    Protected Overrides Sub OdPocetok()
        'Clear stuff and set mask to RDBData Object
        MojAltSifr.Odnovo()

        MojAltSifr_DodeliOdObj()
        If txtKom.Visible And txtKom.Enabled Then Me.ActiveControl = Me.txtKom
    End Sub

    ''' <summary>
    ''' When StavkiSifArt is Nothing, only the trailing empty row is added. With three items, UBound
    ''' is 2, so rows 0 to 2 are added, then the empty row, giving four rows.
    ''' </summary>
    Private Sub MojAltSifr_DodeliOdObj() Handles MojAltSifr.DodeliOdObj
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            If Not MojAltSifr.StavkiSifArt Is Nothing Then
                Dim iBrR As Integer
                For iBrR = 0 To UBound(MojAltSifr.StavkiSifArt)
                    ' AltSifra and Prikazi go through Konv.ObjVoStr, while SifArt and ImeArt are
                    ' used as they are.
                    Dim S As String() = New String() {MojAltSifr.StavkiSifArt(iBrR).SifArt, MojAltSifr.StavkiSifArt(iBrR).ImeArt, Konv.ObjVoStr(MojAltSifr.StavkiSifArt(iBrR).AltSifra), Konv.ObjVoStr(MojAltSifr.StavkiSifArt(iBrR).Prikazi)}
                    .DodajRedica(S)
                Next
            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
    End Function

    ''' <summary>
    ''' Grid rows are read with a one-based index (redica + 1). The array gets BrRedici + 1 slots
    ''' and is trimmed to the rows whose art is non-blank. For example, four rows with a blank art
    ''' in the last give iValidStavki 2 and a three-element array. With no valid rows, ReDim
    ''' Preserve to -1 yields an empty array. With zero rows, StavkiSifArt is left untouched. The
    ''' result is always True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrRedici As Integer = lstStavki.BrojNaRedici
        Dim redica As Integer
        Dim iBroj As Integer
        Dim iValidStavki As Integer
        Dim Stavki() As BazaAltSifArt.StAltSifri
        Dim decSuma As Decimal = 0

        ' Clears any earlier error mark on the grid and the first status panel text before the
        ' rows are read.
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)
        If BrRedici > 0 Then
            ReDim Stavki(BrRedici)
            iValidStavki = -1
            For redica = 0 To BrRedici - 1
                If lstStavki.Pole("art", redica + 1).Trim() <> "" Then
                    iValidStavki += 1
                    iBroj = iValidStavki
                    Stavki(iBroj).SifArt = lstStavki.Pole("art", redica + 1).Trim
                    Stavki(iBroj).ImeArt = lstStavki.Pole("imeart", redica + 1).Trim
                    Stavki(iBroj).AltSifra = Konv.ObjVoStr(lstStavki.Pole("altsif", redica + 1))
                    Stavki(iBroj).Prikazi = Konv.ObjVoStr(lstStavki.Pole("prik", redica + 1))
                End If
            Next redica
            ReDim Preserve Stavki(iValidStavki)
            MojAltSifr.StavkiSifArt = Stavki
        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Returns False while focus was last in a grid editor, and True otherwise.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        MojAltSifr.Sifra_Kup = txtKom.Text
    End Sub

    ''' <summary>
    ''' Four entries, the first of them empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-preg_komart", "a-katart", "a-pregart"}
    End Function
End Class
