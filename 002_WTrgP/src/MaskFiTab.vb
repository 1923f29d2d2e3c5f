''' <summary>
''' Edits one BazaFiTab record on a form with a header, an item grid, and two side grids holding the
''' account entries and sum entries of the selected item. On load the DodeliOdObj handler copies the
''' record's three arrays into working arrays, fills the item grid and shows the side entries of the
''' first item. Each move to another item row refills the side grids for that row's number and
''' source code. Leaving a side-grid row writes the grid back into the working array, and the insert
''' and delete buttons renumber items and shift their linked entries. DrugoProveriAkc rebuilds the
''' items from the grid and hands all three arrays back to the record, so item numbers (RbrFi) must
''' stay in step with the side arrays, which refer to items only by that number.
''' </summary>
Public Class MaskFiTab

    ''' <summary>
    ''' Read once per form instance; only the value "D" makes the siftrosm, imetrosm and siffirsp
    ''' columns of the account grid visible and editable, any other value keeps them at zero width.
    ''' </summary>
    Dim bDaliNorrelorMestoTros As String = TekParam.ZemiStr("Anal_MestoTros").Trim

    ''' <summary>
    ''' Set only at the end of NacrtajEkran; PredLeavePole and lstStavki_VoNovaRedica return at once
    ''' while it is False, so events raised while the grids are still being built do nothing.
    ''' </summary>
    Dim Nacrtan As Boolean = False
    ''' <summary>
    ''' Focus zone set by the Enter handlers: bGridAktiven for item-grid editors, bGridZAktiven for
    ''' account and sum editors, both False for header fields. MozePreviewNavig and the F6 handler
    ''' read them.
    ''' </summary>
    Dim bGridAktiven, bGridZAktiven As Boolean
    ''' <summary>
    ''' Mirrors whether the account-grid editors are enabled; only MozeKonta changes it, and the F6
    ''' handler checks it before moving focus there.
    ''' </summary>
    Dim bMozeKonta As Boolean
    ''' <summary>
    ''' Mirrors whether the sum-grid editors are enabled; only MozeZbir changes it.
    ''' </summary>
    Dim bMozeZbir As Boolean

    ''' <summary>
    ''' Working arrays for items, account entries and sum entries; grid edits land here and reach
    ''' MojaFiTab only in DrugoProveriAkc. Account and sum entries belong to an item through their
    ''' RbrFi.
    ''' </summary>
    Dim TekFiStavki() As FiStavki
    Dim TekFiKonta() As FiKonta
    Dim TekFiZbir() As FiZbir
    ''' <summary>
    ''' Subsets of TekFiKonta and TekFiZbir whose RbrFi equals the selected item's number, rebuilt
    ''' every time a side grid is filled and used only to display it.
    ''' </summary>
    Dim FiKontaUI() As FiKonta
    Dim FiZbirUI() As FiZbir

    ''' <summary>
    ''' Declared WithEvents so MojaFiTab_DodeliOdObj runs whenever the record raises DodeliOdObj.
    ''' </summary>
    Private WithEvents MojaFiTab As BazaFiTab

    Public Sub New(ByVal LokObj As BazaFiTab, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojaFiTab = LokObj
        ' Replaces the ID box with a Kluc field bound to MojaFiTab and to cmdNazad, cmdNapred,
        ' cmdPrv and cmdPosleden; it comes after the designer call, which creates the form's
        ' controls.
        txtFiId = New Kluc("FiTabela", 6, MojaFiTab, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    ''' <summary>
    ''' Every grid is built in the same order: PocniCrtanje, columns, one blank row, ZavrsiCrtanje,
    ''' callbacks, Pocni. The column keys are the names the rest of the class reads and writes
    ''' through Pole and Stavi, and the column order must match the value arrays built in
    ''' DodeliOdObj, PopolniGridKonta and PopolniGridZbir.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Dim FontSize As Integer = 10

        Dim LabelFont, StrTextBoxFont, NumTextboxFont, GridFont As New System.Drawing.Font(TekProm.fontTekNum, FontSize)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-nalozi", 620, TekProm.fontTekNum, 9, 930)
        SetirajParamForma(TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("broj", 6, lblFiID, txtFiId)
        DodPole("m-opis", 37, lblIme1, txtIme)
        DodPole("m-opis", 37, lblIme2, txtIme2)
        DodPoleOpis("m-kto-raspr", 6, lblKto, txtKtoRaspr, lblImeKto, 15)
        DodPoleDesno("p-tocno", 2, lblTocnoKtoRasp, txtTocnoKtoRasp)
        DodLabela("m-odkade", lblOdKadeOpis)
        NadoluTekMe(0.3)
        ZavrsiGroup(624)

        'GRID STAVKI
        NovBezGroup()
        DodPoleMe("meni-anal", 20, lblZaKonta, lblZaZbir)
        ' Item grid; its read-only "rbr" column holds the item number that links the row to its
        ' account and sum entries.
        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavki"), 20, 180, 850, 180, Nothing, True, LabelFont, StrTextBoxFont)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 250, False, Nothing)
            .DodajKolona("sifoe", resTek.GetStrRob("m-oe"), Me.txtSifOE, 50, False, Nothing)
            .DodajKolona("imeoe", resTek.GetStrRob("Ime"), Me.lblImeOe, 100, True, Nothing)
            .DodajKolona("sifgrorg", resTek.GetStrRob("p-gr_orged"), Me.txtSifGrOE, 50, False, Nothing)
            .DodajKolona("imegrorg", resTek.GetStrRob("Ime"), Me.lblImeGrOrg, 100, True, Nothing)
            .DodajKolona("odkade", resTek.GetStrRob("sto"), txtOdKade, 80, False, Nothing)
            .DodajKolona("znak", "+/-", txtZnak, 40, False, Nothing)
            .DodajKolona("sifra", resTek.GetStrRob("m-sifra"), txtSifra, 70, False, Nothing)
            .DodajKolona("rbr", "", txtRbrS, 35, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed checks the source code before the cursor leaves an item row;
            ' PredLeavePole switches the side-grid editors on or off as fields are left.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed, AddressOf Me.PredLeavePole)
            DodajHandleriGlavni()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtOpis, txtSifOE, lblImeOe, txtSifGrOE, lblImeGrOrg, txtOdKade, txtZnak, txtSifra, txtRbrS})

        'GRID KONTA
        lstKonta = New NasLstEd("konta", 10, 395, 540, 140, Nothing, True, LabelFont, StrTextBoxFont)
        With lstKonta
            .PocniCrtanje()
            ' ProvKto runs when the account cell is left, filling the account name and a default
            ' exact flag.
            .DodajKolona("kto", resTek.GetStrRob("m-kto"), txtKto, 70, False, New NasLstEd.IzlezOdPole(AddressOf ProvKto))
            .DodajKolona("imekto", resTek.GetStrRob("Ime"), Me.txtImeKto, 130, True, Nothing)
            .DodajKolona("egzak", resTek.GetStrRob("p-tocno"), txtEgzak, 48, False, Nothing)
            .DodajKolona("tpv", resTek.GetStrRob("m-tekpocvk"), txtTekPocVk, 82, False, Nothing)
            .DodajKolona("dp", resTek.GetStrRob("m-d_p_sd_sp"), txtDP, 50, False, Nothing)
            .DodajKolona("raspr", resTek.GetStrRob("cmd-raspr"), txtRaspr, 50, False, Nothing)
            .DodajKolona("znak", "+/-", txtZnakK, 30, False, Nothing)
            .DodajKolona("sifra_div", resTek.GetStrRob(AltIm.NajdiOpcImeMaska("skr-diviz")), Me.txtSifra_Div, 50, False, Nothing)
            ' When the setting is not "D", the same three columns are still added at zero width
            ' and read-only, so the twelve-value rows from PopolniGridKonta still line up and
            ' OdiVoNovRedKta can still read "siftrosm" and "siffirsp".
            If bDaliNorrelorMestoTros = "D" Then
                .DodajKolona("siftrosm", resTek.GetStrRob(AltIm.NajdiOpcImeMaska("m-imetrosm")), Me.txtSifTrosM, 50, False, Nothing)
                .DodajKolona("imetrosm", resTek.GetStrRob("Ime"), Me.lblImeTrosM, 50, True, Nothing)
                .DodajKolona("siffirsp", resTek.GetStrRob("m-klucrasp"), Me.txtSifFiRsp, 40, False, Nothing)
            Else
                .DodajKolona("siftrosm", AltIm.NajdiOpcImeMaska("m-imetrosm"), Me.txtSifTrosM, 0, True, Nothing)
                .DodajKolona("imetrosm", resTek.GetStrRob("Ime"), Me.lblImeTrosM, 0, True, Nothing)
                .DodajKolona("siffirsp", resTek.GetStrRob("m-klucrasp"), Me.txtSifFiRsp, 0, True, Nothing)
            End If
            .DodajKolona("procent", "%", txtProcent, 35, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRedKta writes the whole account grid back into TekFiKonta whenever one of
            ' its rows is left.
            .PostaviCallBackRutini(AddressOf OdiVoNovRedKta)
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstKonta, txtKto, txtImeKto, txtEgzak, txtTekPocVk, txtDP, txtRaspr, txtZnakK, txtSifra_Div, txtSifTrosM, lblImeTrosM, txtSifFiRsp, txtProcent})

        'GRID ZBIR
        lstZbir = New NasLstEd("zbir", 750, 395, 130, 140, Nothing, True, LabelFont, StrTextBoxFont)
        ' Sum grid: each row names another item by number and the sign with which it is added.
        With lstZbir
            .PocniCrtanje()
            .DodajKolona("odrbrfi", "Rbr", txtOdRbrFi, 40, False, Nothing)
            .DodajKolona("znak", "+/-", txtZnakZ, 35, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRedZbir writes the whole sum grid back into TekFiZbir whenever one of its
            ' rows is left.
            .PostaviCallBackRutini(AddressOf OdiVoNovRedZbir)
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstZbir, txtOdRbrFi, txtZnakZ})

        ZavrsiNovBezGroup()

        ' From here on the grid callbacks do their work.
        Nacrtan = True

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = False
        Me.bGridZAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = True
        Me.bGridZAktiven = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = False
        Me.bGridZAktiven = True
    End Sub
    ''' <summary>
    ''' Sorts the editors into three focus zones. The sum editors txtOdRbrFi and txtZnakZ share
    ''' Pole_Enter2 with the account editors, so F6 from either side grid goes back to txtOpis.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtFiId.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtIme2.Enter, AddressOf Pole_Enter
        AddHandler txtKtoRaspr.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter1
        AddHandler txtSifGrOE.Enter, AddressOf Pole_Enter1
        AddHandler txtOdKade.Enter, AddressOf Pole_Enter1
        AddHandler txtZnak.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra.Enter, AddressOf Pole_Enter1
        AddHandler txtKto.Enter, AddressOf Pole_Enter2
        AddHandler txtImeKto.Enter, AddressOf Pole_Enter2
        AddHandler txtEgzak.Enter, AddressOf Pole_Enter2
        AddHandler txtTekPocVk.Enter, AddressOf Pole_Enter2
        AddHandler txtDP.Enter, AddressOf Pole_Enter2
        AddHandler txtRaspr.Enter, AddressOf Pole_Enter2
        AddHandler txtZnakK.Enter, AddressOf Pole_Enter2
        AddHandler txtOdRbrFi.Enter, AddressOf Pole_Enter2
        AddHandler txtZnakZ.Enter, AddressOf Pole_Enter2
        AddHandler txtSifra_Div.Enter, AddressOf Pole_Enter2
        AddHandler txtSifTrosM.Enter, AddressOf Pole_Enter2
        AddHandler txtSifFiRsp.Enter, AddressOf Pole_Enter2
        AddHandler txtProcent.Enter, AddressOf Pole_Enter2
    End Sub

    ''' <summary>
    ''' Runs after the grids exist, so it can place the captions 28 pixels above the account and sum
    ''' grids and line up lblImeDiv and the three buttons on the caption's top edge.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        lblZaKonta.Left = lstKonta.Left
        lblZaKonta.Top = lstKonta.Top - 28
        ' Narrowed before lblZaZbir copies its width and height, so both captions end up the same
        ' size.
        lblZaKonta.Width -= 100
        With lblZaZbir
            .Left = lstZbir.Left
            .Top = lstZbir.Top - 28
            .Height = lblZaKonta.Height
            .Width = lblZaKonta.Width
            .Text = resTek.GetStrRob("m-zbirovi")
        End With
        lblOdKadeOpis.AutoSize = False
        lblOdKadeOpis.Width = 600
        lblOdKadeOpis.Height += 12
        txtIme.Font = New Font(TekProm.fontTekNum, 9)
        txtIme2.Font = New Font(TekProm.fontTekNum, 9)
        txtOpis.Font = New Font(TekProm.fontTekNum, 9)
        txtSifra_Div.Font = New Font(TekProm.fontTekNum, 9)
        With lblImeDiv
            .Location = New System.Drawing.Point(470, lblZaKonta.Top)
            .Size = New System.Drawing.Size(120, 40)
        End With
        Me.Controls.Add(lblImeDiv)

        With cmdBrisiRed
            .Location = New System.Drawing.Point(70, lblZaKonta.Top)
            .Size = New System.Drawing.Size(120, 22)
            .Text = resTek.GetStrRob("brisi-red")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            .BringToFront()
        End With
        Me.Controls.Add(cmdBrisiRed)
        With cmdVmetniRed
            .Location = New System.Drawing.Point(200, lblZaKonta.Top)
            .Size = New System.Drawing.Size(120, 22)
            .Text = resTek.GetStrRob("cmd-vmetni-red")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdVmetniRed)

        With cmdKopirajIzv
            .Location = New System.Drawing.Point(330, lblZaKonta.Top)
            .Size = New System.Drawing.Size(130, 22)
            .Text = resTek.GetStrRob("m-kopiraj")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdKopirajIzv)
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is refused while any grid editor has focus, judged by the two zone flags.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If Me.bGridAktiven Or Me.bGridZAktiven Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resets the record with Odnovo, then reloads the form by calling the DodeliOdObj handler
    ''' directly; the ID box only gets focus when it is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojaFiTab.Odnovo()
        MojaFiTab_DodeliOdObj()
        If txtFiId.Visible And txtFiId.Enabled Then Me.ActiveControl = txtFiId
    End Sub

    Private Sub MojaFiTab_DodeliOdObj() Handles MojaFiTab.DodeliOdObj

        'GO UREDI I PRIKAZI LISTA STAVKI
        TekFiStavki = Nothing
        ' All working arrays are cleared first, so an array missing from the record ends up
        ' Nothing rather than keeping the previous record's entries.
        TekFiKonta = Nothing
        TekFiZbir = Nothing
        FiKontaUI = Nothing
        FiZbirUI = Nothing

        Dim I, BrFiZbir, BrFiKonta, BrFiStavki As Integer
        BrFiStavki = -1
        BrFiKonta = -1
        BrFiZbir = -1

        Dim TekStavka(), TekOdKade As String
        Dim MinStRbr As Integer

        With MojaFiTab
            txtFiId.Text = .FiID.ToString
            txtIme.Text = .Ime
            txtIme2.Text = .Ime2
            txtKtoRaspr.Text = .Kto_Anal_Raspr
            txtTocnoKtoRasp.Text = .Tocno_KtoRaspr

            ' Each present array is copied into a new working array of the same length; the grid
            ' callbacks resize and rewrite these, and the record's arrays stay as they were until
            ' DrugoProveriAkc.
            If Not .FiStavki Is Nothing Then
                BrFiStavki = UBound(.FiStavki)
                ReDim TekFiStavki(BrFiStavki)
                Array.Copy(.FiStavki, TekFiStavki, BrFiStavki + 1)
            End If
            If Not .FiKonta Is Nothing Then
                BrFiKonta = UBound(.FiKonta)
                ReDim TekFiKonta(BrFiKonta)
                Array.Copy(.FiKonta, TekFiKonta, BrFiKonta + 1)
            End If
            If Not .FiZbir Is Nothing Then
                BrFiZbir = UBound(.FiZbir)
                ReDim TekFiZbir(BrFiZbir)
                Array.Copy(.FiZbir, TekFiZbir, BrFiZbir + 1)
            End If

            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()

            If Not TekFiStavki Is Nothing Then
                For I = 0 To BrFiStavki
                    ' The first item's number and source decide which side entries show at load.
                    ' With no items MinStRbr stays 0 and TekOdKade stays Nothing, which equals
                    ' neither "K", "EXPD" nor "Z", so both side grids show only their blank row.
                    If I = 0 Then
                        MinStRbr = TekFiStavki(I).RbrFi
                        TekOdKade = TekFiStavki(I).OdKade
                    End If
                    ' Nine values in lstStavki column order; the unit and group names are only for
                    ' display and DrugoProveriAkc does not save them.
                    ReDim TekStavka(8)
                    TekStavka(0) = TekFiStavki(I).Opis
                    TekStavka(1) = TekFiStavki(I).Sifra_OE
                    TekStavka(2) = TekFiStavki(I).Ime_OE
                    TekStavka(3) = TekFiStavki(I).Sifra_GrOrg
                    TekStavka(4) = TekFiStavki(I).Ime_GrOrg
                    TekStavka(5) = TekFiStavki(I).OdKade
                    TekStavka(6) = TekFiStavki(I).Znak
                    TekStavka(7) = TekFiStavki(I).Sifra
                    TekStavka(8) = TekFiStavki(I).RbrFi.ToString
                    lstStavki.DodajRedica(TekStavka)
                Next
            End If
            ' The trailing blank row is where a new item is typed; the BezFokus calls redraw
            ' without taking focus.
            lstStavki.DodajRedica()

            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
        End With

        PopolniGridKonta(MinStRbr, TekOdKade)
        PopolniGridZbir(MinStRbr, TekOdKade)
    End Sub

    ''' <summary>
    ''' Only source codes "K" and "EXPD" carry account entries. Example: item 3 with source K and
    ''' entries numbered 1, 3, 3 shows two rows plus the blank row; with source Z the same item
    ''' shows only the blank row.
    ''' </summary>
    Private Sub PopolniGridKonta(ByVal TekRbr As Integer, ByVal TekOdKade As String)

        'GO UREDI I PRIKAZI LISTA KONTA
        If TekOdKade = "K" Or TekOdKade = "EXPD" Then
            NapolniKontaUI(TekRbr)
        Else
            FiKontaUI = Nothing
        End If

        lstKonta.PocniCrtanje()
        lstKonta.BrisiLista()

        If Not FiKontaUI Is Nothing Then
            Dim TekKonta(), TekSifdiv As String

            Dim BrKontaUI As Integer = UBound(FiKontaUI)
            Dim I As Integer
            For I = 0 To BrKontaUI
                ' Switches the account editors on when the item has at least one entry; it never
                ' switches them off, which is left to PredLeavePole.
                If Not bMozeKonta Then MozeKonta(True)
                TekSifdiv = Konv.ObjVoStr(FiKontaUI(I).Sifra_Div)
                ' Division code 0 is shown blank, and OdiVoNovRedKta turns a blank back into a
                ' number through Konv.ObjVoInt.
                If (TekSifdiv = "0") Then TekSifdiv = ""

                ' Twelve values, one for each column, including the zero-width ones.
                ReDim TekKonta(11)
                TekKonta(0) = FiKontaUI(I).Kto_Anal
                TekKonta(1) = "" 'Сега се зема од инвентарна секциика.
                TekKonta(2) = FiKontaUI(I).Egzaktno_Kto
                TekKonta(3) = FiKontaUI(I).TekPocVk
                TekKonta(4) = FiKontaUI(I).D_P_SD_SP
                TekKonta(5) = FiKontaUI(I).Raspredelba
                TekKonta(6) = FiKontaUI(I).Znak

                TekKonta(7) = TekSifdiv
                TekKonta(8) = Konv.ObjVoStr(FiKontaUI(I).Sifra_TrosM)
                TekKonta(9) = Konv.ObjVoStr(FiKontaUI(I).ImeTrosM)
                TekKonta(10) = Konv.ObjVoStr(FiKontaUI(I).Sifra_FiRsp)
                TekKonta(11) = Konv.ObjVoStr(FiKontaUI(I).Procent)

                lstKonta.DodajRedica(TekKonta)
            Next
        End If
        lstKonta.DodajRedica()

        lstKonta.ZavrsiCrtanjeBezFokus()
        lstKonta.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Only source code "Z" carries sum entries, shown as the summed item's number (OdRbrFi) and
    ''' its sign.
    ''' </summary>
    Private Sub PopolniGridZbir(ByVal TekRbr As Integer, ByVal TekOdKade As String)

        If TekOdKade = "Z" Then
            NapolniZbirUI(TekRbr)
        Else
            FiZbirUI = Nothing
        End If

        lstZbir.PocniBezFokus()
        lstZbir.PocniCrtanje()
        lstZbir.BrisiLista()

        If Not FiZbirUI Is Nothing Then
            Dim BrZbirUI As Integer = UBound(FiZbirUI)
            Dim TekRedZbir() As String
            Dim I As Integer
            For I = 0 To BrZbirUI
                If Not bMozeZbir Then MozeZbir(True)
                ReDim TekRedZbir(1)
                TekRedZbir(0) = FiZbirUI(I).OdRbrFi.ToString
                TekRedZbir(1) = FiZbirUI(I).Znak

                lstZbir.DodajRedica(TekRedZbir)
            Next
        End If
        lstZbir.DodajRedica()
        lstZbir.ZavrsiCrtanjeBezFokus()
        lstZbir.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Sizes the result to the whole array, copies matching entries to the front, then trims. With
    ''' no match J stays -1, and the trim to -1 leaves an empty array rather than Nothing, so the
    ''' display loop runs zero times. Example: RbrFi 1, 3, 3, 5 with ZaRbr 3 gives two entries.
    ''' </summary>
    Private Sub NapolniKontaUI(ByVal ZaRbr As Integer)
        Dim MaxRbr, I, J As Integer

        If TekFiKonta Is Nothing Then
            FiKontaUI = Nothing
        Else
            MaxRbr = UBound(TekFiKonta)
            ReDim FiKontaUI(MaxRbr)
            J = -1
            For I = 0 To MaxRbr
                If TekFiKonta(I).RbrFi = ZaRbr Then
                    J += 1
                    FiKontaUI(J) = TekFiKonta(I)
                End If
            Next
            ReDim Preserve FiKontaUI(J)
        End If
    End Sub

    ''' <summary>
    ''' Same filter as NapolniKontaUI, applied to the sum entries.
    ''' </summary>
    Private Sub NapolniZbirUI(ByVal ZaRbr As Integer)
        Dim MaxRbr, I, J As Integer

        If TekFiZbir Is Nothing Then
            FiZbirUI = Nothing
        Else
            MaxRbr = UBound(TekFiZbir)
            ReDim FiZbirUI(MaxRbr)
            J = -1
            For I = 0 To MaxRbr
                If TekFiZbir(I).RbrFi = ZaRbr Then
                    J += 1
                    FiZbirUI(J) = TekFiZbir(I)
                End If
            Next
            ReDim Preserve FiZbirUI(J)
        End If
    End Sub

    ''' <summary>
    ''' Replaces every account entry of the selected item, identified by the "rbr" of lstStavki's
    ''' current row, with the non-blank rows of the account grid. Other items' entries keep their
    ''' order at the front and the grid rows are appended after them. It always returns True, so
    ''' leaving an account row is never blocked.
    ''' </summary>
    Private Function OdiVoNovRedKta(ByVal OdRed As Integer) As Boolean
        If lstStavki Is Nothing Then Return True
        Dim MaxRbr, I, J As Integer
        Dim NovaTekFiKonta() As FiKonta

        Dim ZaRbr As Integer = Konv.TxtVoInt(lstStavki.Pole("rbr"))

        Dim TekStrVred As String
        Dim LastInd As Integer

        If Not TekFiKonta Is Nothing Then
            ' J ends as the last kept index and LastInd starts at 0, so the first new entry lands
            ' at J + 1. Example: five entries, two of them for item 3, give J = 2; with four grid
            ' rows, three filled, the array grows to index 6, rows go to 3, 4 and 5, and the trim
            ' leaves six entries.
            J = -1
            MaxRbr = UBound(TekFiKonta)
            ReDim NovaTekFiKonta(MaxRbr)
            For I = 0 To MaxRbr
                If TekFiKonta(I).RbrFi <> ZaRbr Then
                    J += 1
                    NovaTekFiKonta(J) = TekFiKonta(I)
                End If
            Next
            ReDim Preserve NovaTekFiKonta(J)
            ReDim TekFiKonta(J)
            TekFiKonta = NovaTekFiKonta
            LastInd = 0
        Else
            ' With no array yet, J = 0 and LastInd = -1 put the first row at index 0; with no
            ' filled rows the trim to -1 leaves an empty array.
            J = 0
            LastInd = -1
        End If

        MaxRbr = lstKonta.BrojNaRedici

        ' Room for every grid row; unused slots are cut by the final ReDim Preserve.
        ReDim Preserve TekFiKonta(J + MaxRbr)

        For I = 1 To MaxRbr
            ' Rows with a blank account, including the trailing blank row, are not stored.
            If lstKonta.Pole("kto", I).Trim <> "" Then
                LastInd += 1
                TekFiKonta(J + LastInd).Kto_Anal = lstKonta.Pole("kto", I)

                TekFiKonta(J + LastInd).RbrFi = ZaRbr

                ' Blank cells get fixed defaults: exact "N", tpv "V", dp "SD", raspr "N", sign
                ' "+", percent "0".
                TekStrVred = lstKonta.Pole("egzak", I).Trim
                If TekStrVred = "" Then TekStrVred = "N"
                TekFiKonta(J + LastInd).Egzaktno_Kto = TekStrVred

                TekStrVred = lstKonta.Pole("tpv", I).Trim
                If TekStrVred = "" Then TekStrVred = "V"
                TekFiKonta(J + LastInd).TekPocVk = TekStrVred

                TekStrVred = lstKonta.Pole("dp", I).Trim
                If TekStrVred = "" Then TekStrVred = "SD"
                TekFiKonta(J + LastInd).D_P_SD_SP = TekStrVred

                TekStrVred = lstKonta.Pole("raspr", I).Trim
                If TekStrVred = "" Then TekStrVred = "N"
                TekFiKonta(J + LastInd).Raspredelba = TekStrVred

                TekStrVred = lstKonta.Pole("znak", I).Trim
                If TekStrVred = "" Then TekStrVred = "+"
                TekFiKonta(J + LastInd).Znak = TekStrVred

                TekStrVred = lstKonta.Pole("sifra_div", I).Trim
                TekFiKonta(J + LastInd).Sifra_Div = Konv.ObjVoInt(TekStrVred)

                TekFiKonta(J + LastInd).Sifra_TrosM = lstKonta.Pole("siftrosm", I).Trim
                TekFiKonta(J + LastInd).Sifra_FiRsp = lstKonta.Pole("siffirsp", I).Trim
                TekStrVred = lstKonta.Pole("procent", I).Trim
                If TekStrVred = "" Then TekStrVred = "0"
                TekFiKonta(J + LastInd).Procent = TekStrVred
            End If
        Next
        ReDim Preserve TekFiKonta(J + LastInd)

        Return True

    End Function

    ''' <summary>
    ''' Same replace-by-item approach as OdiVoNovRedKta, for the sum grid, keyed on the selected
    ''' item's "rbr"; it always returns True.
    ''' </summary>
    Private Function OdiVoNovRedZbir(ByVal OdRed As Integer) As Boolean
        If lstStavki Is Nothing Then Return True
        Dim MaxRbr, I, J As Integer
        Dim NovaTekFiZbir() As FiZbir

        Dim ZaRbr As Integer = Konv.TxtVoInt(lstStavki.Pole("rbr"))

        Dim TekStrVred As String
        Dim LastInd As Integer

        If Not TekFiZbir Is Nothing Then
            J = -1
            MaxRbr = UBound(TekFiZbir)
            ReDim NovaTekFiZbir(MaxRbr)
            For I = 0 To MaxRbr
                If TekFiZbir(I).RbrFi <> ZaRbr Then
                    J += 1
                    NovaTekFiZbir(J) = TekFiZbir(I)
                End If
            Next
            ReDim Preserve NovaTekFiZbir(J)
            ReDim TekFiZbir(J)
            TekFiZbir = NovaTekFiZbir
            LastInd = 0
        Else
            J = 0
            LastInd = -1
        End If

        MaxRbr = lstZbir.BrojNaRedici
        ReDim Preserve TekFiZbir(J + MaxRbr)

        For I = 1 To MaxRbr
            If lstZbir.Pole("odrbrfi", I).Trim <> "" Then
                LastInd += 1

                ' OdRbrFi is the number of the item being added into the selected item; a blank
                ' sign is stored as "+".
                TekFiZbir(J + LastInd).OdRbrFi = Convert.ToInt32(lstZbir.Pole("odrbrfi", I))
                TekFiZbir(J + LastInd).RbrFi = ZaRbr
                TekStrVred = lstZbir.Pole("znak", I).Trim
                If TekStrVred = "" Then TekStrVred = "+"
                TekFiZbir(J + LastInd).Znak = TekStrVred
            End If
        Next
        ReDim Preserve TekFiZbir(J + LastInd)
        Return True
    End Function

    ''' <summary>
    ''' Runs before the cursor leaves an item row; a source code outside the accepted set shows the
    ''' "NedozvVred" message and returns False, which keeps the row. A blank code passes and is
    ''' saved as "F" by DrugoProveriAkc.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        'GO ZEMI I SNIMI PODATOCI OD SREDISNI I DESEN GRID
        Dim TekOdKade As String = UCase(lstStavki.Pole("odkade").Trim)
        If TekOdKade <> "" Then
            ' A one-character code is written back in upper case; longer codes are compared
            ' upper-cased but the cell keeps the text as typed.
            If TekOdKade.Length = 1 Then
                lstStavki.Stavi("odkade", TekOdKade)
            End If

            ' Any code starting with "C" is accepted, besides the listed ones.
            If TekOdKade <> "K" And TekOdKade <> "Z" And TekOdKade <> "P" And TekOdKade <> "F" And TekOdKade <> "S" And _
                    TekOdKade <> "BRSMETKI" And _
                TekOdKade <> "BRVRAB" And TekOdKade <> "ZALIHA" And _
                TekOdKade <> "PROD" And _
                TekOdKade <> "NABAV" And _
                TekOdKade <> "RAZLCENA" And _
                TekOdKade <> "VRVLEZ" And _
                TekOdKade <> "VRIZLEZ" And _
                TekOdKade <> "PRODPG" And _
                TekOdKade <> "RAZLCENAPG" And _
                TekOdKade <> "PROSEK" And _
                TekOdKade <> "SPECKP" And _
                Not TekOdKade.StartsWith("C") And _
                TekOdKade <> "REC" And _
                TekOdKade <> "ARTP" And _
                TekOdKade <> "QTY" And _
                TekOdKade <> "EXPD" And _
                TekOdKade <> "P1" And _
                TekOdKade <> "P2" And _
                TekOdKade <> "P3" And _
                TekOdKade <> "P4" Then
                Msg.Por("NedozvVred")
                Return False
            End If
        End If
        Return True


    End Function

    ''' <summary>
    ''' Each time a field is left, switches both side grids off and then on again by the source code
    ''' in txtOdKade: "K" or "EXPD" enables the account editors, "Z" the sum editors, anything else
    ''' neither. It returns True, so it never blocks the move.
    ''' </summary>
    Private Function PredLeavePole(ByVal OdRed As Integer, ByVal txtPole As OpstTextBox, ByVal PredLeave As Boolean) As Boolean
        If Not Nacrtan Then Return True

        MozeKonta(False)
        MozeZbir(False)
        If UCase(txtOdKade.Text) = "K" Or UCase(txtOdKade.Text) = "EXPD" Then
            MozeKonta(True)
        ElseIf UCase(txtOdKade.Text) = "Z" Then
            MozeZbir(True)
        End If
        Return True
    End Function

    ''' <summary>
    ''' txtImeKto is left out because its column is read-only and filled by ProvKto.
    ''' </summary>
    Private Sub MozeKonta(ByVal Moze As Boolean)
        bMozeKonta = Moze
        txtKto.Enabled = Moze
        txtEgzak.Enabled = Moze
        txtTekPocVk.Enabled = Moze
        txtDP.Enabled = Moze
        txtRaspr.Enabled = Moze
        txtZnakK.Enabled = Moze
        txtSifra_Div.Enabled = Moze
        txtSifTrosM.Enabled = Moze
        txtSifFiRsp.Enabled = Moze
        txtProcent.Enabled = Moze
    End Sub

    Private Sub MozeZbir(ByVal Moze As Boolean)
        bMozeZbir = Moze
        txtOdRbrFi.Enabled = Moze
        txtZnakZ.Enabled = Moze
    End Sub

    ''' <summary>
    ''' After the cursor lands on an item row, refills both side grids from that row's editors, then
    ''' numbers the row if it has none. Example: arriving at row 5 with row 4 numbered 4 gives it 5;
    ''' row 1 gets 1; if the row above reads 0, NovRbr is 1 and nothing is written.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        If Not Nacrtan Then Return

        PopolniGridKonta(Konv.TxtVoInt(txtRbrS.Text), txtOdKade.Text)
        PopolniGridZbir(Konv.TxtVoInt(txtRbrS.Text), txtOdKade.Text)

        If KojaRedica > 0 Then
            Dim TekRbr As Integer = Konv.TxtVoInt(lstStavki.Pole("rbr", KojaRedica))
            If TekRbr < 1 Then
                If KojaRedica > 1 Then
                    Dim NovRbr As Integer = Konv.TxtVoInt(lstStavki.Pole("rbr", KojaRedica - 1)) + 1
                    If NovRbr <> 1 Then lstStavki.Stavi("rbr", KojaRedica, NovRbr.ToString)
                Else
                    lstStavki.Stavi("rbr", KojaRedica, "1")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Header fields go to the record as soon as each is validated, unlike the grids, which reach
    ''' it only in DrugoProveriAkc.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojaFiTab.Ime = txtIme.Text
    End Sub


    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
        MojaFiTab.Ime2 = txtIme2.Text
    End Sub

    Private Sub txtKtoRaspr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoRaspr.Validated
        MojaFiTab.Kto_Anal_Raspr = txtKtoRaspr.Text
    End Sub

    Private Sub txtTocnoKtoRasp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTocnoKtoRasp.Validated
        MojaFiTab.Tocno_KtoRaspr = txtTocnoKtoRasp.Text
    End Sub

    ''' <summary>
    ''' Inserts a blank row at the current position; the new row takes the number of the row it
    ''' pushes down, every later numbered row moves up by one, and linked entries follow. Example:
    ''' inserting at item 3 of 1 to 4 gives new 3, old 3 and 4 become 4 and 5, and account entries
    ''' of items 3 and 4 become 4 and 5.
    ''' </summary>
    Private Sub cmdVmetniRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVmetniRed.Click
        Dim TrebaObrabotka As Boolean
        Dim MaxRbr, MyRbr, NovRbr As Integer
        Dim I As Integer

        Dim KLRbrFi As Integer = lstStavki.TekovnaRedica

        lstStavki.InsertRedica(KLRbrFi)
        lstStavki.OsveziOdLista()

        TrebaObrabotka = True

        MaxRbr = lstStavki.BrojNaRedici
        ' Only the first pass takes the number of the pushed-down row; if that row has no number,
        ' NovRbr stays 0 and the NovRbr > 0 guards leave all entries unchanged.
        For I = KLRbrFi + 1 To MaxRbr
            MyRbr = Konv.TxtVoInt(lstStavki.Pole("rbr", I)) 'rbrfi
            If TrebaObrabotka Then
                NovRbr = MyRbr
                lstStavki.Stavi("rbr", KLRbrFi, NovRbr.ToString)
                ' txtRbrS is the editor of the new current row, and lstStavki_VoNovaRedica reads
                ' it when it refills the side grids.
                txtRbrS.Text = NovRbr.ToString
                TrebaObrabotka = False
            End If
            If MyRbr > 0 Then
                MyRbr += 1
                lstStavki.Stavi("rbr", I, MyRbr.ToString) 'rbrfi
            End If
        Next I

        If Not TekFiKonta Is Nothing Then
            MaxRbr = UBound(TekFiKonta)
            For I = 0 To MaxRbr
                If NovRbr > 0 And TekFiKonta(I).RbrFi >= NovRbr Then TekFiKonta(I).RbrFi += 1
            Next
        End If
        If Not TekFiZbir Is Nothing Then
            MaxRbr = UBound(TekFiZbir)
            For I = 0 To MaxRbr
                If NovRbr > 0 And TekFiZbir(I).RbrFi >= NovRbr Then TekFiZbir(I).RbrFi += 1
                ' Sum entries shift on both ends, so a reference to an item at or after the
                ' inserted number still points at the same item.
                If NovRbr > 0 And TekFiZbir(I).OdRbrFi >= NovRbr Then TekFiZbir(I).OdRbrFi += 1
            Next
        End If


        Me.ActiveControl = txtOpis
    End Sub


    ''' <summary>
    ''' Deletes the current row and closes the gap in the numbering. The deleted number is read
    ''' from the row before it goes, and later numbers move down by one, so it relies on consecutive
    ''' numbers. Example: deleting row 4 leaves row 5 in its slot, so NovRbr = 4 and 5 becomes 4.
    ''' An unnumbered row, such as the trailing blank one, has no entries, so none are dropped or moved.
    ''' </summary>
    Private Sub cmdBrisiiRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrisiRed.Click
        Dim TrebaObrabotka As Boolean
        Dim MaxRbr, MyRbr, NovRbr, NasRbrFi, KlRbrFi As Integer
        Dim I, K As Integer

        KlRbrFi = lstStavki.TekovnaRedica
        NovRbr = Konv.TxtVoInt(lstStavki.Pole("rbr", KlRbrFi))
        ' Integer.MaxValue puts every entry into the "less than" branch below, which keeps it
        ' unchanged.
        If NovRbr < 1 Then NovRbr = Integer.MaxValue

        lstStavki.BrisiTekRedica()
        lstStavki.OsveziOdLista()

        TrebaObrabotka = True

        'Podredi gi ridovite vo gridot
        MaxRbr = lstStavki.BrojNaRedici

        For I = KlRbrFi To MaxRbr
            MyRbr = Konv.TxtVoInt(lstStavki.Pole("rbr", I))

            If TrebaObrabotka Then
                TrebaObrabotka = False
                ' txtRbrS gets the number the row now in the deleted slot will carry after the
                ' shift.
                txtRbrS.Text = If(MyRbr > 0, MyRbr - 1, MyRbr).ToString
            End If
            If MyRbr > 0 Then
                MyRbr -= 1
                lstStavki.Stavi("rbr", I, MyRbr.ToString)
            End If
        Next I

        If Not TekFiKonta Is Nothing Then
            MaxRbr = UBound(TekFiKonta)
            ' Works from a snapshot and rebuilds the array in place; entries whose RbrFi equals
            ' the deleted number match neither branch and are dropped.
            Dim TekSrchFiKonta(MaxRbr) As FiKonta
            Array.Copy(TekFiKonta, TekSrchFiKonta, MaxRbr + 1)
            ReDim TekFiKonta(MaxRbr)
            NasRbrFi = -1 : K = 0

            For I = K To MaxRbr
                If TekSrchFiKonta(I).RbrFi < NovRbr Then
                    NasRbrFi = NasRbrFi + 1
                    TekFiKonta(NasRbrFi) = TekSrchFiKonta(I)
                ElseIf TekSrchFiKonta(I).RbrFi > NovRbr Then
                    NasRbrFi = NasRbrFi + 1
                    TekFiKonta(NasRbrFi) = TekSrchFiKonta(I)
                    TekFiKonta(NasRbrFi).RbrFi -= 1
                End If
            Next
            ReDim Preserve TekFiKonta(NasRbrFi)
        End If

        If Not TekFiZbir Is Nothing Then
            MaxRbr = UBound(TekFiZbir)
            Dim TekSrchZbirFi(MaxRbr) As FiZbir
            Array.Copy(TekFiZbir, TekSrchZbirFi, MaxRbr + 1)
            ReDim TekFiZbir(MaxRbr)

            NasRbrFi = -1 : K = 0
            For I = K To MaxRbr
                If TekSrchZbirFi(I).RbrFi < NovRbr Then
                    NasRbrFi = NasRbrFi + 1
                    TekFiZbir(NasRbrFi) = TekSrchZbirFi(I)
                    ' In both kept branches a reference above the deleted number moves down with
                    ' the item it names.
                    If TekFiZbir(NasRbrFi).OdRbrFi > NovRbr Then TekFiZbir(NasRbrFi).OdRbrFi -= 1
                ElseIf TekSrchZbirFi(I).RbrFi > NovRbr Then
                    NasRbrFi = NasRbrFi + 1
                    TekFiZbir(NasRbrFi) = TekSrchZbirFi(I)
                    TekFiZbir(NasRbrFi).RbrFi -= 1
                    If TekFiZbir(NasRbrFi).OdRbrFi > NovRbr Then TekFiZbir(NasRbrFi).OdRbrFi -= 1
                End If
            Next
            ReDim Preserve TekFiZbir(NasRbrFi)

            'sredi go RbrFi i OdRbrFi od Fizbir
        End If


        Me.ActiveControl = txtOpis
    End Sub

    ''' <summary>
    ''' Rebuilds the items in grid order from rows numbered above 0, so blank rows are skipped, and
    ''' a blank source code is saved as "F". With no numbered rows the item array becomes Nothing.
    ''' The side arrays are handed over as the grid callbacks last left them.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim FiId As Integer = Convert.ToInt32(txtFiId.Text)
        Dim I, J As Integer
        Dim LastInd As Integer = -1
        Dim TekRbr As Integer
        Dim TekOdkade As String

        J = lstStavki.BrojNaRedici

        ' Rows run from 1 to J, so this leaves one spare slot that the final trim removes.
        ReDim TekFiStavki(J)
        For I = 1 To J
            TekRbr = Konv.TxtVoInt(lstStavki.Pole("rbr", I))
            TekOdkade = UCase(lstStavki.Pole("odkade", I).Trim)
            If TekRbr > 0 Then
                If TekOdkade = "" Then TekOdkade = "F"
                LastInd += 1
                TekFiStavki(LastInd).FiID = FiId
                TekFiStavki(LastInd).RbrFi = TekRbr
                TekFiStavki(LastInd).Opis = lstStavki.Pole("opis", I)
                TekFiStavki(LastInd).OdKade = TekOdkade
                TekFiStavki(LastInd).Sifra_OE = lstStavki.Pole("sifoe", I)
                TekFiStavki(LastInd).Sifra_GrOrg = lstStavki.Pole("sifgrorg", I)
                TekFiStavki(LastInd).Znak = lstStavki.Pole("znak", I)
                TekFiStavki(LastInd).Sifra = lstStavki.Pole("sifra", I)
            End If
        Next
        If LastInd > -1 Then
            ReDim Preserve TekFiStavki(LastInd)
        Else
            TekFiStavki = Nothing
        End If
        MojaFiTab.FiStavki = TekFiStavki
        MojaFiTab.FiKonta = TekFiKonta
        MojaFiTab.FiZbir = TekFiZbir

        Return True
    End Function

    ''' <summary>
    ''' Loads the typed account through BazaAnal.Podigni with the Postoecki option; when it
    ''' succeeds, fills the name and sets a blank exact flag to "D", where a blank would otherwise
    ''' be saved as "N". It returns True either way, so an unknown account is not rejected here.
    ''' </summary>
    Private Function ProvKto() As Boolean
        If txtKto.Text.Trim <> "" Then
            Dim LokAnal As New BazaAnal
            Dim Greski As Greski
            With LokAnal
                If .Podigni(txtKto.Text.Trim, PodigniOpcii.Postoecki, Greski) Then
                    txtImeKto.Text = .ImeAnal
                    If txtEgzak.Text = "" Then txtEgzak.Text = "D"
                End If
            End With

        End If
        Return True
    End Function

    ''' <summary>
    ''' F6 switches between the item grid and the active side grid: from a side editor back to
    ''' txtOpis, otherwise to the account editor if enabled, else to the sum editor, and nowhere if
    ''' neither is enabled.
    ''' </summary>
    Private Sub MaskFiTab_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            If Not bGridZAktiven Then
                If bMozeKonta Then
                    Me.ActiveControl = txtKto
                ElseIf bMozeZbir Then
                    Me.ActiveControl = txtOdRbrFi
                End If
            Else
                Me.ActiveControl = txtOpis
            End If
        End If
    End Sub

    Private Sub cmdKopirajizv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKopirajIzv.Click
        wPopUpKopiraj.Aktiviraj()
    End Sub

    Private Sub wPopUpKopiraj_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKopiraj.VratiPodatoci

    End Sub
End Class
