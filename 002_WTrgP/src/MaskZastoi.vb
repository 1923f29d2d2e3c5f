''' <summary>
''' Vnes na zastoi vrz BazaZastoi: vo glavata sektor (org. edinica), datum, smena, rabotnik i
''' raboten nalog (klucot na zapisot); vo listata masina, operacija, pricina za zastoj, linija,
''' casovi i komentar. Po MaskPlanRabPoOper i MaskDefNormi.
''' </summary>
Public Class MaskZastoi
    Inherits MaskOpst

    ''' <summary>
    ''' Data object passed to the constructor. Because it is declared WithEvents, its DodeliOdObj
    ''' event refreshes the whole screen through MojZastoi_DodeliOdObj, and the Validated handlers
    ''' below write the header fields back into it one by one.
    ''' </summary>
    Private WithEvents MojZastoi As BazaZastoi

    ''' <summary>
    ''' Tracks where the focus is: Pole_Enter1 sets it when a grid editor is entered, and Pole_Enter
    ''' clears it when a header field is entered. MozePreviewNavig reads it, and it starts False.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Only txtOrgEd is given this error provider; the other lookup fields pass Nothing.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox

    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrgEd, GreskaProv)
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblSmena As New Label, lblImeSmena As New Label
    Private WithEvents txtSmena As New TugaSifra("Smeni", 3, lblImeSmena, Nothing)
    Private lblRab As New Label, lblImeRab As New Label
    Private WithEvents txtRab As New TugaSifra("Rabotnik", 6, lblImeRab, Nothing)
    Private lblBrRabNal As New Label
    Private WithEvents txtBrRabNal As New NumTextBox(True)

    ''' <summary>
    ''' Each code editor below is paired with the name box declared just before it, and NacrtajEkran
    ''' turns every pair into two adjacent grid columns.
    ''' </summary>
    Private txtImeMas As New OpstTextBox
    Private WithEvents txtMas As New TugaSifra("Masini", 15, txtImeMas, True, Nothing)
    Private txtImeOp As New OpstTextBox
    Private WithEvents txtOp As New TugaSifra("OperaciiNaMasini", 20, txtImeOp, True, Nothing)
    Private txtImePZ As New OpstTextBox
    Private WithEvents txtPZ As New TugaSifra("PriciniZaZastoj", 20, txtImePZ, True, Nothing)
    Private txtImeLinija As New OpstTextBox
    Private WithEvents txtLinija As New TugaSifra("Linii", 15, txtImeLinija, True, Nothing)
    Private WithEvents txtCasovi As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtKomentar As New OpstTextBox

    Private WithEvents lst As NasLstEd

    ''' <summary>
    ''' Working copy of the rows. MojZastoi_DodeliOdObj fills it from the object, and ProveriStavki
    ''' rebuilds it from the grid before handing it back to the object.
    ''' </summary>
    Private Stavki() As BazaZastoi.StaZastoi

    Public Sub New(ByVal LokObj As BazaZastoi, ByVal AktMoznost As String)
        ' The data object reaches the base class here, and MojZastoi is set only after
        ' InitializeComponent.
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojZastoi = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim lFont As New Font(TekProm.fontTekNum, 10)
        Dim lFont2 As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-zastoi", 570, TekProm.fontTekNum, 9, 1000)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("Сектор", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 20)
        DodPole("datum", 8, lblDatum, txtDatum)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-sifSmena"), 3, lblSmena, txtSmena, lblImeSmena, 20)
        DodPoleOpis("m-sifrab", 6, lblRab, txtRab, lblImeRab, 20)
        DodPole("nalog", 6, lblBrRabNal, txtBrRabNal)
        ZavrsiGroup(700)

        ' The grid's top is computed from the group box's Top and Height plus 20, so ZavrsiGroup
        ' must have sized the box first. Otherwise the grid would overlap the header fields.
        lst = New NasLstEd("zastoi", 12, grboxOsn.Top + grboxOsn.Height + 20, 930, 300, Nothing, True, lFont, lFont2)
        With lst
            .PocniCrtanje()
            ' The first argument of each column is the key that ProveriStavki uses with lst.Pole.
            ' Renaming a column here means changing the matching read there.
            .DodajKolona("Sifra_Mas", resTek.GetStrRob("p-mas"), txtMas, 70, False, Nothing)
            .DodajKolona("ImeMas", resTek.GetStrRob("p-ime-m"), txtImeMas, 120, True, Nothing)
            .DodajKolona("Sifra_Op", resTek.GetStrRob("p-op"), txtOp, 70, False, Nothing)
            .DodajKolona("ImeOp", resTek.GetStrRob("p-ime-op"), txtImeOp, 120, True, Nothing)
            .DodajKolona("Sifra_PZ", resTek.GetStrRob("p-pricina"), txtPZ, 70, False, Nothing)
            .DodajKolona("ImePZ", resTek.GetStrRob("m-ime"), txtImePZ, 120, True, Nothing)
            .DodajKolona("Sifra_Linija", resTek.GetStrRob("p-linija"), txtLinija, 70, False, Nothing)
            .DodajKolona("ImeLinija", resTek.GetStrRob("m-ime"), txtImeLinija, 100, True, Nothing)
            .DodajKolona("Casovi", resTek.GetStrRob("p-casovi"), txtCasovi, 60, False, Nothing)
            .DodajKolona("Komentar", resTek.GetStrRob("m-opis"), txtKomentar, 150, False, Nothing)
            ' The grid starts with one empty row, just as MojZastoi_DodeliOdObj leaves one after
            ' the loaded rows.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed returns True for every row number, so this callback imposes no
            ' condition.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Wires the Enter handlers that keep bGridAktiven current.
            DodajHandleri()
            .Pocni()
            ' Rows deleted from the grid simply do not appear in the array that ProveriStavki
            ' rebuilds.
            .MozeBrisenjeRed = True
        End With

        Me.Controls.AddRange(New Control() {lst, txtMas, txtImeMas, txtOp, txtImeOp, txtPZ, txtImePZ, _
                                            txtLinija, txtImeLinija, txtCasovi, txtKomentar})

        ' These five header fields are the ones the class summary names as the record key.
        txtOrgEd.DelOdKluc = True
        txtDatum.DelOdKluc = True
        txtSmena.DelOdKluc = True
        txtRab.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtDatum.Enter, AddressOf Pole_Enter
        AddHandler txtSmena.Enter, AddressOf Pole_Enter
        AddHandler txtRab.Enter, AddressOf Pole_Enter
        AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter

        AddHandler txtMas.Enter, AddressOf Pole_Enter1
        AddHandler txtOp.Enter, AddressOf Pole_Enter1
        AddHandler txtPZ.Enter, AddressOf Pole_Enter1
        AddHandler txtLinija.Enter, AddressOf Pole_Enter1
        AddHandler txtCasovi.Enter, AddressOf Pole_Enter1
        AddHandler txtKomentar.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns True whatever row number it receives.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns False only while a grid editor holds focus. With focus in a header field, or before
    ''' any field has been entered, it returns True.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        If txtOrgEd.Visible And txtOrgEd.Enabled Then Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object, then calls the refresh handler directly so the screen shows the reset
        ' values.
        MojZastoi.Odnovo()
        MojZastoi_DodeliOdObj()

        If txtOrgEd.Visible And txtOrgEd.Enabled Then Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Klucot i stavkite od objektot; stavkite po redot na kolonite, na krajot prazen red.
    ''' </summary>
    Private Sub MojZastoi_DodeliOdObj() Handles MojZastoi.DodeliOdObj
        ' MaxStav starts at -1, so the fill loop runs zero times when the object has no rows.
        Dim j, MaxStav As Integer

        With MojZastoi
            txtOrgEd.Text = Konv.IntVoStr(.Sifra_OE)
            txtDatum.Value = .Datum_Vreme
            txtSmena.Text = Konv.IntVoStr(.Sifra_Smena)
            txtRab.Text = Konv.IntVoStr(.Sifra_Rab)
            txtBrRabNal.Text = Konv.IntVoStr(.Br_RabNal)

            MaxStav = -1
            Stavki = Nothing
            If Not .Stavki Is Nothing Then
                ' Example: with three rows, UBound gives 2, ReDim creates three slots and
                ' Array.Copy copies 2 + 1 = 3 items.
                MaxStav = UBound(.Stavki)
                ReDim Stavki(MaxStav)
                Array.Copy(.Stavki, Stavki, MaxStav + 1)
            End If
        End With

        With lst
            .PocniCrtanje()
            .BrisiLista()
            For j = 0 To MaxStav
                ' The values follow the column order from NacrtajEkran, with Casovi converted to
                ' text.
                .DodajRedica(New String() {Stavki(j).Sifra_Mas, Stavki(j).ImeMas, Stavki(j).Sifra_Op, Stavki(j).ImeOp, _
                                           Stavki(j).Sifra_PZ, Stavki(j).ImePZ, Stavki(j).Sifra_Linija, Stavki(j).ImeLinija, _
                                           Stavki(j).Casovi.ToString, Stavki(j).Komentar})
            Next j
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Acceptance depends only on ProveriStavki, which always returns True, so the rows never block
    ''' acceptance.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Gi prefrla redovite so masina vo MojZastoi.Stavki. BazaZastoi zapisuva samo redovi so
    ''' masina, operacija i pricina.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        ' Grid rows are read from 1 to this count.
        Dim GridBrRed As Integer = lst.BrojNaRedici
        Dim i, BrStav As Integer

        ' Clears any earlier error mark on the grid and the first status panel.
        GreskaProv.SetError(lst, "")
        oForm.staPrv.Panels(0).Text = ""
        ' When the grid reports no rows, MojZastoi.Stavki is left unchanged.
        If GridBrRed > 0 Then
            ' This gives GridBrRed + 1 slots, which is more than the number of rows that can pass
            ' the machine check, so BrStav never runs past the end.
            ReDim Stavki(GridBrRed)
            BrStav = -1
            For i = 1 To GridBrRed
                ' A row with a blank machine code is skipped whole, even if its other columns are
                ' filled. Example: five rows with machines in rows 1, 2 and 4 leave BrStav at 2.
                If lst.Pole("Sifra_Mas", i).Trim <> "" Then
                    BrStav += 1
                    Stavki(BrStav).Sifra_Mas = lst.Pole("Sifra_Mas", i).Trim
                    Stavki(BrStav).ImeMas = lst.Pole("ImeMas", i)
                    Stavki(BrStav).Sifra_Op = lst.Pole("Sifra_Op", i).Trim
                    Stavki(BrStav).ImeOp = lst.Pole("ImeOp", i)
                    Stavki(BrStav).Sifra_PZ = lst.Pole("Sifra_PZ", i).Trim
                    Stavki(BrStav).ImePZ = lst.Pole("ImePZ", i)
                    Stavki(BrStav).Sifra_Linija = lst.Pole("Sifra_Linija", i).Trim
                    Stavki(BrStav).ImeLinija = lst.Pole("ImeLinija", i)
                    ' Codes and the comment are trimmed, names are kept as shown, and hours are
                    ' converted from the grid text.
                    Stavki(BrStav).Casovi = Konv.TxtVoDec(lst.Pole("Casovi", i))
                    Stavki(BrStav).Komentar = lst.Pole("Komentar", i).Trim
                End If
            Next i
            ' Trims the array to the rows kept. If no row had a machine, BrStav is -1 and this
            ' produces an empty array, not Nothing.
            ReDim Preserve Stavki(BrStav)
            MojZastoi.Stavki = Stavki
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each header handler converts its field and stores it on the object as soon as the field
    ''' validates, so the object holds the key before the rows are accepted.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojZastoi.Sifra_OE = Konv.TxtVoInt(txtOrgEd.Text)
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojZastoi.Datum_Vreme = txtDatum.Value
    End Sub

    Private Sub txtSmena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSmena.Validated
        MojZastoi.Sifra_Smena = Konv.TxtVoInt(txtSmena.Text)
    End Sub

    Private Sub txtRab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRab.Validated
        MojZastoi.Sifra_Rab = Konv.TxtVoInt(txtRab.Text)
    End Sub

    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        MojZastoi.Br_RabNal = Konv.TxtVoInt(txtBrRabNal.Text)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", _
                            "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function

End Class
