' Edits one BazaCenovnikDog object through two parts: a header of fields such as Sifra_Kup,
' TipKup, DogBr and the dates, and an editable grid of article rows, with totals shown under the
' grid. The base form drives the cycle. NacrtajEkran builds the controls and DrugoLoad adjusts
' them. The object's DodeliOdObj event copies object values into the controls, and each header
' control's Validated handler writes its value back. DrugoProveriAkc gathers the grid rows into
' the object's StavkiCen before an action is accepted, and the bGridAktiven flag, kept by Enter
' handlers, tells F6 and preview navigation whether focus is in the grid.
Imports System.Data.SqlClient

Public Class MaskCenovnikDog

    ''' <summary>
    ''' True while focus is in one of the grid editors and False while it is in a header field.
    ''' Pole_Enter and Pole_Enter1 set it, and Me_KeyDown and MozePreviewNavig read it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Holds a grid row number to jump to the next time txtCena gets focus; 0 means no jump is
    ''' pending. txtArt_Izlez sets it, VidiOdisNaLin uses it, and every row change clears it.
    ''' </summary>
    Dim bImaDaOdisNaLin As Integer = 0
    ''' <summary>
    ''' Bound to this form in NacrtajEkran; ProveriStavki clears its message on the grid before each
    ''' check.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is created. Only the value "D" adds the cmdPromGrPgr and
    ''' cmdOdKatalog buttons to the header.
    ''' </summary>
    Dim PromGrPgrAvic As String = TekParam.ZemiStr("Prom_CenDog_GrPgr_Avic").Trim
    ''' <summary>
    ''' Declared WithEvents so that MojCenovnikDog_DodeliOdObj runs whenever this object raises
    ''' DodeliOdObj.
    ''' </summary>
    Private WithEvents MojCenovnikDog As BazaCenovnikDog
    ''' <summary>
    ''' Mirrors whether txtOpisDok is in its enlarged layout; SlobTekstLok keeps it in step.
    ''' </summary>
    Public SlobTekstRasiren As Boolean
    ''' <summary>
    ''' Only "D" adds the txtIznosDog field to the header.
    ''' </summary>
    Dim bDaliCenDogIznos As String = TekParam.ZemiStr("DaliCenDogIznos")

    Public Sub New(ByVal LokObj As BazaCenovnikDog, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Assigning the WithEvents field hooks the DodeliOdObj handler to the same object the base
        ' class was given.
        MojCenovnikDog = LokObj

    End Sub

    ''' <summary>
    ''' Builds the whole layout: a header group whose fields depend on TekParam switches, then the
    ''' grid with one editor textbox per column, then three yellow total labels just below the grid.
    ''' The column order set here must match the 11-element row arrays built in
    ''' MojCenovnikDog_DodeliOdObj and DodajVoGridOdCen, because those rows are added by position.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontNum10 As New Font(TekProm.fontTekNum, 10)
        Dim fontReg10 As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.Width = Me.Width + 100
        txtArt.Font = fontNum10
        txtImeArt.Font = fontReg10
        txtKatBr.Font = fontNum10
        txtCena.Font = fontNum10
        txtDanCena.Font = fontReg10
        txtUces.Font = fontNum10
        txtKolic.Font = fontNum10
        txtAktivenS.Font = fontReg10
        txtOpis.Font = fontReg10
        txtEdMera.Font = fontNum10
        txtProcOsn.Font = fontNum10

        ' When TekParam.P_KirLatImeArt is "L", the name column also uses the numeric font.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = fontNum10
        End If


        NovGroup(grboxOsn)
        DodPole("p-dog_br", 10, lblDogBr, txtDogBr)

        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)
        ' txtTipKup is laid out only when TekParam.DaliAvic is not "D", yet DodajHandleri still
        ' wires its Enter event.
        If TekParam.DaliAvic <> "D" Then
            DodPoleOpis("m-tipkup", 11, lblTipKup, txtTipKup, lblImeTipKup, 30)
        End If
        NadoluTekMe(0.5)
        DodPole("tip_cenovnik", 2, lblTip_Cenovnik, txtTip_Cenovnik, lblDodTip_Cenovnik, "p-lblVI")

        DodPoleDesno("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-neda")
        DodPoleDesno("prazen", 10, lblOdKomint, cmdOdKomint)
        With cmdOdKomint
            .Left = lblDodAktiven.Left + 50
            .Size = New Size(100, 40)
            .Text = resTek.GetStrRob("prevz_od_dog")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        DodPole("datum", 8, lblPocDatum, txtPocDatum)
        DodPoleDesnoTxt(1, 8, lblPocDatum, txtKrajDatum)
        ' The next two buttons are stacked under cmdOdKomint and take its size, so cmdOdKatalog
        ' relies on cmdPromGrPgr having been placed first. Both buttons exist only when
        ' PromGrPgrAvic is "D".
        If PromGrPgrAvic = "D" Then
            DodPoleDesno("prazen", 10, lblPromGrPgr, cmdPromGrPgr)
            With cmdPromGrPgr
                .Left = cmdOdKomint.Left
                .Top = cmdOdKomint.Top + cmdOdKomint.Height
                .Size = cmdOdKomint.Size
                .Text = resTek.GetStrRob("grupna-promena-c")
                .TabStop = False
                .BackColor = Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
            End With
        End If
        DodPole("mp-Rok", 5, lblRok_Dosp, txtRok_Dosp)
        If PromGrPgrAvic = "D" Then
            DodPoleDesno("prazen", 10, lblOdKatalog, cmdOdKatalog)
            With cmdOdKatalog
                .Left = cmdOdKomint.Left
                .Top = cmdPromGrPgr.Top + cmdPromGrPgr.Height
                .Size = cmdOdKomint.Size
                .Text = resTek.GetStrRob("vmetni-od-sifrarnik")
                .TabStop = False
                .BackColor = Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
            End With
        End If
        ' The priority field is left out when TekParam.KatalBrSys is "D".
        If TekParam.KatalBrSys <> "D" Then
            DodPoleDesno("m-prioritet", 5, lblPrioritet, txtPrioritet)
        End If

        DodPole("p-naslov", 20, lblNaslovDok, txtNaslovDok)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 3, lblPat, txtPat, lblImePat, 9)
        If bDaliCenDogIznos = "D" Then
            DodPoleDesno("m-iznos", 8, lblIznosDog, txtIznosDog)
        End If
        ZavrsiGroup(660)

        NovBezGroup()
        ' Grid of article rows with row deletion allowed. Throughout this form, Pole and Stavi
        ' address its rows from 1.
        lstStavki = New NasLstEd("sostav", 10, 240, 840, 230, Nothing, True, fontNum10, fontReg10)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            Dim wLargArtSir As Integer

            txtArt.MozePageUpDown = False
            ' Width of the art column, taken from the first switch that matches. For example,
            ' SifAvtoDel other than "D" with ArtSir 12 gives 120, and ArtSir 8 with AlfaKatNad8
            ' not "D" gives 90. Only the second layout below uses this width; the KatalBrSys
            ' layout fixes it at 100.
            If TekParam.SifAvtoDel = "D" Then
                wLargArtSir = 160
            ElseIf TekParam.ArtSir > 14 Then
                wLargArtSir = 150
            ElseIf TekParam.ArtSir > 10 Then
                wLargArtSir = 120
            ElseIf TekParam.AlfaKatNad8 = "D" Then
                wLargArtSir = 105
            ElseIf TekParam.ArtSir > 7 OrElse TekParam.AlfaKatartPoc = "68" Then
                wLargArtSir = 90
            ElseIf TekParam.ArtSir > 6 Then
                wLargArtSir = 80
            Else
                wLargArtSir = 70
            End If

            ' Two layouts of the same eleven columns. With KatalBrSys "D", katbr, edmera and
            ' procosn get widths while dancena, uces, aktiven and opis get width 0; otherwise the
            ' widths are the other way round. Only the art column has an exit callback,
            ' txtArt_Izlez.
            If TekParam.KatalBrSys = "D" Then
                .DodajKolona("art", resTek.GetStrRob("p-art"), txtArt, 100, False, AddressOf txtArt_Izlez)
                .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 320, True, Nothing)
                .DodajKolona("katbr", resTek.GetStrRob("katbr"), txtKatBr, 120, True, Nothing)
                .DodajKolona("edmera", resTek.GetStrRob("m-edmskr"), txtEdMera, 60, True, Nothing)
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 80, False, Nothing)
                .DodajKolona("dancena", resTek.GetStrRob("DDV"), txtDanCena, 0, True, Nothing)
                .DodajKolona("uces", resTek.GetStrRob("mp-Uces"), txtUces, 0, True, Nothing)
                .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, False, Nothing)
                .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktivenS, 0, True, Nothing)
                .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 0, True, Nothing)
                .DodajKolona("procosn", "ddv%", txtProcOsn, 50, True, Nothing)
            Else
                .DodajKolona("art", resTek.GetStrRob("p-art"), txtArt, wLargArtSir, False, AddressOf txtArt_Izlez)
                .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 260, True, Nothing)
                .DodajKolona("katbr", resTek.GetStrRob("katbr"), txtKatBr, 0, True, Nothing)
                .DodajKolona("edmera", resTek.GetStrRob("m-edmskr"), txtEdMera, 0, True, Nothing)
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 80, False, Nothing)
                .DodajKolona("dancena", resTek.GetStrRob("DDV"), txtDanCena, 40, False, Nothing)

                .DodajKolona("uces", resTek.GetStrRob("mp-Uces"), txtUces, 60, False, Nothing)
                ' With CenDogVr "D" the kolic column carries a value caption, and PrikSumi then
                ' takes it as the row amount instead of multiplying it by cena.
                If TekParam.CenDogVr = "D" Then
                    .DodajKolona("kolic", resTek.GetStrRob("p-vrednost"), txtKolic, 80, False, Nothing)
                Else
                    .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, False, Nothing)
                End If

                .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktivenS, 50, False, Nothing)
                .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 160, False, Nothing)
                .DodajKolona("procosn", "ddv%", txtProcOsn, 0, True, Nothing)
            End If
            ' The trailing empty row gives a line for typing a new article.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed becomes the grid's row-change callback, and the Enter handlers are wired
            ' before Pocni starts the grid.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtArt, txtImeArt, txtKatBr, txtEdMera, txtCena, txtDanCena, txtUces, _
                                                         txtKolic, txtAktivenS, txtOpis, txtProcOsn})
        ' The total labels sit 2 pixels below the bottom edge of the grid, and their left offsets
        ' pair each caption with its yellow value box.
        Dim KoorY As Integer = lstStavki.Top + lstStavki.Height + 2
        With lblpNetoVr
            .Text = resTek.GetStrRob("p-bez_ddv")
            .Location = New Point(15, KoorY)
            .AutoSize = True
        End With
        With lblNetoVr
            .Location = New Point(110, KoorY)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.Yellow
            .Font = fontNum10
        End With
        With lblpDanokVr
            .Text = resTek.GetStrRob("DDV")
            .Location = New Point(260, KoorY)
            .AutoSize = True
        End With
        With lblDanokVr
            .Location = New Point(310, KoorY)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.Yellow
            .Font = fontNum10
        End With
        With lblpMagVr
            .Text = resTek.GetStrRob("mp-So_danok")
            .Location = New Point(440, KoorY)
            .AutoSize = True
        End With
        With lblMagVr
            .Location = New Point(510, KoorY)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.Yellow
            .Font = fontNum10
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblpNetoVr, lblNetoVr, lblpDanokVr, lblDanokVr, lblpMagVr, lblMagVr})

        txtKom.DelOdKluc = True
        txtTipKup.DelOdKluc = True
        txtDogBr.DelOdKluc = True
        txtDogBr.MaxLength = 20
    End Sub

    ''' <summary>
    ''' Enter on a header field clears bGridAktiven, and Enter on a grid editor sets it. txtOpis is
    ''' wired to both handlers; they run in the order they were added, so entering txtOpis leaves
    ''' the flag True.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtKom.Enter, AddressOf Pole_Enter
        AddHandler txtTipKup.Enter, AddressOf Pole_Enter
        AddHandler txtAktiven.Enter, AddressOf Pole_Enter

        AddHandler txtDogBr.Enter, AddressOf Pole_Enter
        AddHandler txtTip_Cenovnik.Enter, AddressOf Pole_Enter
        AddHandler txtPocDatum.Enter, AddressOf Pole_Enter
        AddHandler txtKrajDatum.Enter, AddressOf Pole_Enter
        AddHandler txtRok_Dosp.Enter, AddressOf Pole_Enter
        AddHandler txtPrioritet.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtNaslovDok.Enter, AddressOf Pole_Enter
        AddHandler txtPat.Enter, AddressOf Pole_Enter
        AddHandler txtIznosDog.Enter, AddressOf Pole_Enter

        AddHandler txtArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtDanCena.Enter, AddressOf Pole_Enter1
        AddHandler txtUces.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtAktivenS.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtKatBr.Enter, AddressOf Pole_Enter1
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter1
        AddHandler txtProcOsn.Enter, AddressOf Pole_Enter1
    End Sub


    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Row-change callback handed to the grid. It calls ForsCepnat on the object and always returns
    ''' True, so every row change goes ahead.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojCenovnikDog.ForsCepnat()
        Return True

    End Function

    ''' <summary>
    ''' Runs after layout. It focuses txtDogBr, shifts and narrows four labels, raises the header
    ''' group by 25 pixels, and adds txtOpisDok in its collapsed position. SlobTekstLok(False) runs
    ''' before Controls.Add, so the box is already sized when it is added.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDogBr
        With lblOpisDok
            .Left = .Left + 80
            .Width = .Width - 75
        End With
        With lblAktiven
            .Left = .Left + 60
            .Width = .Width - 55
        End With
        With lblPrioritet
            .Left = .Left + 50
            .Width = .Width - 45
        End With
        With lblIznosDog
            .Left = .Left + 70
            .Width = .Width - 65
        End With
        With grboxOsn
            .Top = .Top - 25
            .Left = .Left - 5
        End With
        SlobTekstLok(False)
        Me.Controls.Add(txtOpisDok)
        With txtOpisDok
            .Font = New Font(TekProm.fontTekNum, 10)
        End With


    End Sub
    ''' <summary>
    ''' Resets the object with Odnovo and refills every control from it, then returns focus to
    ''' txtDogBr if that field is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojCenovnikDog.Odnovo()
        MojCenovnikDog_DodeliOdObj()
        If txtDogBr.Visible And txtDogBr.Enabled Then Me.ActiveControl = txtDogBr
    End Sub

    ''' <summary>
    ''' Copies the object into the controls. For a DefiniranNov object it first requires exactly one
    ''' of Sifra_Kup or TipKup, where "999000" or empty counts as no Sifra_Kup and "ALL" or empty
    ''' counts as no TipKup. It also requires DogBr. On any failure it shows a message, calls
    ''' Ponisti_Akc(True) and fills nothing.
    ''' </summary>
    Private Sub MojCenovnikDog_DodeliOdObj() Handles MojCenovnikDog.DodeliOdObj

        If MojCenovnikDog.SostObj = SostDataObj.DefiniranNov Then
            ' Both set at once, for example Sifra_Kup "123" with TipKup "A", is rejected here.
            If MojCenovnikDog.TipKup <> "ALL" AndAlso MojCenovnikDog.TipKup <> "" _
                AndAlso MojCenovnikDog.Sifra_Kup <> "999000" AndAlso MojCenovnikDog.Sifra_Kup <> "" Then
                MsgBox("Vnesi ili KOMINTENT ili TIP NA KOMINTENT")
                Ponisti_Akc(True)
                Exit Sub
            End If
            If MojCenovnikDog.DogBr = "" Then
                MsgBox("Mora da se vnese BROJ NA DOGOVOR")
                Ponisti_Akc(True)
                Exit Sub
            End If
            If MojCenovnikDog.TipKup = "ALL" OrElse MojCenovnikDog.TipKup = "" Then
                If MojCenovnikDog.Sifra_Kup = "999000" OrElse MojCenovnikDog.Sifra_Kup = "" Then
                    MsgBox("Ne e vnesen KOMINTENT ili TIP NA KOMINTENT")
                    Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
        End If

        ' The "999000" and "ALL" markers are not shown; in those cases the text boxes are left
        ' untouched.
        If MojCenovnikDog.Sifra_Kup <> "999000" Then
            txtKom.Text = MojCenovnikDog.Sifra_Kup
            lblImeKom.Text = UnvKomObj.KomDajIme(txtKom.Text)
        End If

        If MojCenovnikDog.TipKup <> "ALL" Then
            txtTipKup.Text = MojCenovnikDog.TipKup
            lblImeTipKup.Text = BazaGTipKup.ImeDaj(txtTipKup.Text)
        End If

        txtPocDatum.Value = MojCenovnikDog.PocDatum
        txtKrajDatum.Value = MojCenovnikDog.KrajDatum

        txtAktiven.Text = MojCenovnikDog.Aktiven
        txtRok_Dosp.Text = ObjVoStr(MojCenovnikDog.Rok_Dosp)

        txtPrioritet.Text = ObjVoStr(MojCenovnikDog.Prioritet)

        txtNaslovDok.Text = MojCenovnikDog.NaslovDok
        txtOpisDok.Text = MojCenovnikDog.OpisDog
        ' A zero Sifra_Pat is shown as an empty field, and lblImePat is then filled by
        ' BazaPatnici.ImeDaj from that empty text.
        If MojCenovnikDog.Sifra_Pat = 0 Then
            txtPat.Text = ""
        Else
            txtPat.Text = ObjVoStr(MojCenovnikDog.Sifra_Pat)
        End If
        lblImePat.Text = BazaPatnici.ImeDaj(txtPat.Text)

        txtTip_Cenovnik.Text = ObjVoStr(MojCenovnikDog.Tip_Cenovnik)
        If MojCenovnikDog.IznosDog = 0 Then
            txtIznosDog.Text = ""
        Else
            txtIznosDog.Text = ObjVoStr(MojCenovnikDog.IznosDog)
        End If


        ' Rebuilds the grid from StavkiCen. Each row is an 11-element array in the column order
        ' from NacrtajEkran: art, imeart, katbr, edmera, cena, dancena, uces, kolic, aktiven,
        ' opis, procosn. A null StavkiCen leaves only the trailing empty row.
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            Dim i As Integer

            If Not MojCenovnikDog.StavkiCen Is Nothing Then

                With MojCenovnikDog
                    For i = 0 To UBound(.StavkiCen)
                        With .StavkiCen(i)
                            Dim AvrRed(10) As String
                            AvrRed(0) = .Sifra_Art
                            AvrRed(1) = .ImeArt
                            AvrRed(2) = ObjVoStr(.KatBr)
                            AvrRed(3) = ObjVoStr(.EdMera)
                            AvrRed(4) = .Cena.ToString
                            AvrRed(5) = .DanCena
                            AvrRed(6) = .Uces.ToString
                            AvrRed(7) = .Kolic_Dog.ToString
                            AvrRed(8) = .AktivenSta
                            AvrRed(9) = .Opis_Cena
                            AvrRed(10) = ObjVoStr(.ProcOsn)
                            lstStavki.DodajRedica(AvrRed)
                        End With
                    Next
                End With
            End If
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
        ' Totals are recomputed from the freshly loaded grid.
        PrikSumi()
    End Sub

    ''' <summary>
    ''' An action is accepted only when ProveriStavki finds no repeated article code.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim provok As Boolean = ProveriStavki()

        Return provok
    End Function

    ''' <summary>
    ''' Checks the grid for repeated article codes and, if there are none, rebuilds
    ''' MojCenovnikDog.StavkiCen from the non-empty rows. Rows are read with 1-based indexes, while
    ''' Rbr counts from 0 over kept rows only, so blank rows leave no gaps in Rbr.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer, p As Integer, p1 As Integer

        Dim KoiPom As Integer
        Dim PomBroj As Integer = lstStavki.BrojNaRedici
        Dim Prov As Boolean = True
        Dim NovStavki() As BazaCenovnikDog.StCenovnikDog
        Dim Kolbrao As Decimal = 0
        Dim poms As String
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Compares trimmed codes pair by pair. The first repeat shows a message and returns False
        ' before StavkiCen is touched; blank codes are never compared.
        For p = 1 To PomBroj
            poms = lstStavki.Pole("art", p).ToString.Trim
            If poms <> "" Then
                For p1 = p + 1 To PomBroj
                    If poms = lstStavki.Pole("art", p1).ToString.Trim Then
                        MsgBox("Ima dva isti artikli " & poms)
                        Return False
                    End If
                Next
            End If
        Next
        ReDim NovStavki(-1)
        ' The array is sized one past the row count and then cut to KoiPom. With rows 1 and 3
        ' filled and row 2 blank, KoiPom ends at 1 and StavkiCen gets two items with Rbr 0 and 1.
        ' If every row is blank, KoiPom stays -1 and StavkiCen becomes empty. A grid with no rows
        ' leaves StavkiCen unchanged.
        If PomBroj > 0 Then
            ReDim NovStavki(PomBroj)
            KoiPom = -1
            For i = 0 To PomBroj - 1
                If lstStavki.Pole("art", i + 1).Trim <> "" Then
                    KoiPom += 1
                    With NovStavki(KoiPom)
                        .Rbr = KoiPom
                        .Sifra_Art = lstStavki.Pole("art", i + 1).Trim
                        .ImeArt = lstStavki.Pole("imeart", i + 1).Trim
                        .EdMera = lstStavki.Pole("edmera", i + 1).Trim
                        .KatBr = lstStavki.Pole("katbr", i + 1).Trim
                        .Cena = TxtVoDec(lstStavki.Pole("cena", i + 1))
                        .Kolic_Dog = TxtVoDec(lstStavki.Pole("kolic", i + 1))
                        .ProcOsn = TxtVoDec(lstStavki.Pole("procosn", i + 1))
                        ' In the KatalBrSys "D" layout the width-0 columns are not read, and fixed
                        ' values are stored in their place.
                        If TekParam.KatalBrSys = "D" Then
                            .DanCena = "N"
                            .Uces = 0
                            .AktivenSta = "D"
                            .Opis_Cena = ""
                        Else
                            .DanCena = lstStavki.Pole("dancena", i + 1).Trim
                            .Uces = TxtVoDec(lstStavki.Pole("uces", i + 1).Trim)
                            .AktivenSta = lstStavki.Pole("aktiven", i + 1)
                            .Opis_Cena = lstStavki.Pole("opis", i + 1).Trim
                        End If

                    End With
                End If
            Next
            ReDim Preserve NovStavki(KoiPom)
            MojCenovnikDog.StavkiCen = NovStavki

        End If

        Return Prov
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while focus is in the header, not in a grid editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The copy count starts at 1 and is passed to Izbor.Opcii; printing runs only if that call
    ''' returns True. Application.DoEvents processes pending window messages before the print call.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim koibrkop As Integer = 1
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", koibrkop) Then
            Application.DoEvents()
            ' The DogBr used for printing is read from the current text of txtDogBr, while
            ' Sifra_Kup and TipKup come from the object.
            IzvMater.PecCenDog("P", MojCenovnikDog.Sifra_Kup, MojCenovnikDog.TipKup, txtDogBr.Text.Trim, koibrkop)
        End If
    End Sub

    ''' <summary>
    ''' Each Validated handler below copies one header control into MojCenovnikDog as focus leaves
    ''' it; this is how header edits reach the object in this form.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        MojCenovnikDog.Sifra_Kup = txtKom.Text
        If MojCenovnikDog.Sifra_Kup = "" Then lblImeKom.Text = ""
    End Sub
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        MojCenovnikDog.TipKup = txtTipKup.Text
        If MojCenovnikDog.TipKup = "" Then lblImeTipKup.Text = ""
    End Sub
    ''' <summary>
    ''' DogBr is stored trimmed, so a field holding only spaces counts as empty in the DefiniranNov
    ''' check.
    ''' </summary>
    Private Sub txtDogBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogBr.Validated
        MojCenovnikDog.DogBr = txtDogBr.Text.Trim
    End Sub
    Private Sub txtTip_Cenovnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip_Cenovnik.Validated
        MojCenovnikDog.Tip_Cenovnik = txtTip_Cenovnik.Text

    End Sub

    Private Sub txtPocDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPocDatum.Validated
        MojCenovnikDog.PocDatum = txtPocDatum.Value
    End Sub

    Private Sub txtKrajDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrajDatum.Validated
        MojCenovnikDog.KrajDatum = txtKrajDatum.Value
    End Sub

    ''' <summary>
    ''' Rok_Dosp and Prioritet are converted with ObjVoInt before they are stored.
    ''' </summary>
    Private Sub txtRok_Dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok_Dosp.Validated
        MojCenovnikDog.Rok_Dosp = ObjVoInt(txtRok_Dosp.Text)
    End Sub

    Private Sub txtPrioritet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrioritet.Validated
        MojCenovnikDog.Prioritet = ObjVoInt(txtPrioritet.Text)
    End Sub
    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MojCenovnikDog.Aktiven = txtAktiven.Text
    End Sub

    Private Sub txtNaslovDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslovDok.Validated
        MojCenovnikDog.NaslovDok = txtNaslovDok.Text.Trim
    End Sub

    Private Sub txtOpisDog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisDok.Validated
        MojCenovnikDog.OpisDog = txtOpisDok.Text.Trim
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        MojCenovnikDog.Sifra_Pat = ObjVoInt(txtPat.Text)
        If MojCenovnikDog.Sifra_Pat = 0 Then
            lblImePat.Text = ""
        End If

    End Sub
    ''' <summary>
    ''' A zero amount is written back as an empty field, the same way MojCenovnikDog_DodeliOdObj
    ''' displays it.
    ''' </summary>
    Private Sub txtIznosDog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznosDog.Validated
        MojCenovnikDog.IznosDog = ObjVoDec(txtIznosDog.Text)
        If MojCenovnikDog.IznosDog = 0 Then
            txtIznosDog.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' On every move to another grid row, the totals are recomputed and any pending jump from
    ''' txtArt_Izlez is dropped.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        PrikSumi()
        bImaDaOdisNaLin = 0
    End Sub

    ''' <summary>
    ''' Totals every row that has an article code. Per row, Bruto is kolic times cena, or kolic
    ''' alone when CenDogVr is "D", and the tax is Bruto times procosn over 100. KolicKs collects
    ''' Bruto, NetoVr collects the tax and DanokVr collects Bruto plus tax; they are shown in
    ''' lblNetoVr, lblDanokVr and lblMagVr in that order. Example: kolic 2, cena 10 and procosn 18
    ''' give 20.00, 3.60 and 23.60.
    ''' </summary>
    Private Sub PrikSumi()
        Dim iRed As Integer
        Dim OpisPrikaz As String
        Dim pomDanok As Decimal, Bruto As Decimal, NetoVr As Decimal, DanokVr As Decimal, MagVr As Decimal
        Dim KolicKs As Decimal : KolicKs = 0
        NetoVr = 0 : DanokVr = 0

        With lstStavki
            For iRed = 1 To .BrojNaRedici
                If .Pole("art", iRed).Trim <> "" Then

                    If TekParam.CenDogVr = "D" Then
                        Bruto = TxtVoDec(.Pole("kolic", iRed))
                    Else
                        Bruto = TxtVoDec(.Pole("kolic", iRed)) * TxtVoDec(.Pole("cena", iRed))
                    End If

                    pomDanok = (Bruto * TxtVoDec(.Pole("procosn", iRed))) / 100
                    MagVr = Bruto + pomDanok
                    KolicKs += Bruto
                    NetoVr = NetoVr + pomDanok
                    DanokVr = DanokVr + MagVr

                End If

            Next
        End With

        OpisPrikaz = "0.00"

        lblNetoVr.Text = KolicKs.ToString(OpisPrikaz)
        lblDanokVr.Text = NetoVr.ToString(OpisPrikaz)
        lblMagVr.Text = DanokVr.ToString(OpisPrikaz)

    End Sub

    ''' <summary>
    ''' Exit callback of the art column. It first fills edmera, katbr and procosn for the code, then
    ''' looks for the same code on another row. If one is found and Msg.Norrelor returns True, that
    ''' row number goes into bImaDaOdisNaLin so the next entry into txtCena jumps there. Returning
    ''' True lets the cursor leave the cell even when the code is repeated.
    ''' </summary>
    Private Function txtArt_Izlez() As Boolean
        Dim posled As Integer

        NajdiDodPolinja(txtArt.Text, txtArt.ImaPromena, False)

        Dim wSifArt As String = txtArt.Text.Trim
        If ProvIstiArt(wSifArt, lstStavki.TekovnaRedica, posled) Then
            If Msg.Norrelor("art-poveke-stv", wSifArt & ": Linija " & posled.ToString _
                , DaNe.Ne, True, "odi-na-stavkata", "") Then
                bImaDaOdisNaLin = posled
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True and sets KadeDupla to the first other row whose art cell equals wSifArt; the
    ''' row NaKojaRedica itself is skipped. An empty code returns False at once. The cell text is
    ''' compared as stored, without trimming, against the given code.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim p As Integer

        If wSifArt = "" Then
            Return False
        End If

        Dim wTek As String
        With lstStavki
            For p = 1 To .BrojNaRedici
                wTek = .Pole("art", p)
                If wTek = wSifArt AndAlso p <> NaKojaRedica Then
                    KadeDupla = p
                    Return True
                End If

            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Moves the grid to the cena column of the remembered row, then clears the marker so later
    ''' entries into txtCena do not jump again.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "cena")
            bImaDaOdisNaLin = 0
        End If
    End Sub
    Private Sub txtCena_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Enter
        VidiOdisNaLin()
    End Sub


    ''' <summary>
    ''' F6 switches between header and grid: from a header field it goes to txtArt, and from a grid
    ''' editor it goes to txtAktiven. Setting Handled stops further processing of the key.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            If Not bGridAktiven Then
                ActiveControl = txtArt
            Else
                ActiveControl = txtAktiven
            End If
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Enlarges txtOpisDok over the form and brings it to the front while it has focus, then
    ''' shrinks it back behind the other controls when focus leaves. SlobTekstRasiren follows the
    ''' current state.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            With txtOpisDok
                .Location = New Point(16, 130)
                .Size = New Size(765, 205)
                .BringToFront()
                .SelectionLength = 0
            End With
            SlobTekstRasiren = True
        Else
            With txtOpisDok
                .Location = New Point(670, 85)
                .Size = New Size(200, 85)
                .SendToBack()
            End With
            SlobTekstRasiren = False
        End If
    End Sub

    Private Sub txtOpisDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisDok.Enter
        SlobTekstLok(True)
    End Sub

    Private Sub txtOpisDok_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisDok.Leave
        SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' Looks up the article through UnvMater.DajEdmKatBr. On success it writes edmera, katbr and
    ''' procosn into both the current grid row and their editor boxes, with the tax percent
    ''' formatted "0.#", so 18 shows as "18" and 18.5 as "18.5". A blank code does nothing, and a
    ''' failed lookup leaves the cells as they were.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal ForsirajCena As Boolean, Optional ByVal OdPgUpDn As Boolean = False)
        If wSifArt.Trim = "" Then
            Exit Sub
        End If
        Dim wEdMera, wKatBr As String, wProcOsn As Decimal

        If UnvMater.DajEdmKatBr(wSifArt, wEdMera, wKatBr, wProcOsn) Then
            lstStavki.Stavi("edmera", wEdMera)
            txtEdMera.Text = wEdMera

            lstStavki.Stavi("katbr", wKatBr)
            txtKatBr.Text = wKatBr

            lstStavki.Stavi("procosn", wProcOsn.ToString("0.#"))
            txtProcOsn.Text = wProcOsn.ToString("0.#")

        End If
    End Sub

    ''' <summary>
    ''' Runs the same lookup when txtArt raises ImamPrivrVrednost, so the extra columns fill on that
    ''' event as well as on exit.
    ''' </summary>
    Private Sub txtArt_ImamVrednost() Handles txtArt.ImamPrivrVrednost
        NajdiDodPolinja(txtArt.Text, txtArt.ImaPromena, True)
    End Sub

    ''' <summary>
    ''' Returns the four menu keys for the left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Odg(3) As String
        Odg(0) = "a-vnes_cenpokomint_dog"
        Odg(1) = "a-preg_cenpokomint_dog"
        Odg(2) = "a-spec_cenpokomint_dog"
        Odg(3) = "a-pec_cenpokomint_dog"
        Return Odg
    End Function

    ''' <summary>
    ''' Appends rows from another record. It requires a defined current object and a non-empty
    ''' txtKom, then takes a code and number from the NorrelorKojKomint dialog and sets them on a
    ''' new BazaCenovnikDog. That object's StavkiCen is added only when it then reports
    ''' DefiniranOdBaza; an empty code from the dialog adds nothing.
    ''' </summary>
    Private Sub cmdOdKomint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdKomint.Click
        If MojCenovnikDog.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent-dog")
            Exit Sub
        End If
        If txtKom.Text <> "" Then
            Dim MojNorrelor As New NorrelorKojKomint("a-qwe", "", "")
            MojNorrelor.ShowDialog()
            Dim NovObjZaCDD As New BazaCenovnikDog
            With NovObjZaCDD
                .Sifra_Kup = MojNorrelor.txtKomint.Text.Trim
                .DogBr = MojNorrelor.txtDogBr.Text.Trim
                If .Sifra_Kup <> "" AndAlso .SostObj = SostDataObj.DefiniranOdBaza Then
                    DodajVoGridOdCen(NovObjZaCDD.StavkiCen)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Appends new items after the existing ones and redraws the grid. ProveriStavki runs first so
    ''' StavkiCen holds what is currently typed. If it finds a repeated code, it returns before
    ''' rewriting StavkiCen, and the merge then starts from the object's earlier items. Null or
    ''' empty input does nothing.
    ''' </summary>
    Private Sub DodajVoGridOdCen(ByVal acStavkiNovi() As BazaCenovnikDog.StCenovnikDog)
        If Not acStavkiNovi Is Nothing Then
            If acStavkiNovi.Length <= 0 Then Exit Sub
            ProveriStavki()

            Dim sviStav() As BazaCenovnikDog.StCenovnikDog
            Dim kStav As Integer = 0
            ' ReDim Preserve builds a new array, so MojCenovnikDog.StavkiCen itself is not
            ' extended; the merged set lives only in the grid until ProveriStavki reads it again.
            If Not MojCenovnikDog.StavkiCen Is Nothing Then

                sviStav = MojCenovnikDog.StavkiCen
                kStav = sviStav.Length

            Else
                ReDim sviStav(-1)
            End If

            Dim kStavNovi As Integer = acStavkiNovi.Length

            ' The upper bound is kStav - 1 + kStavNovi. With 3 existing and 2 new items it is 4,
            ' giving five slots, and the new items fill indexes 3 and 4. With no existing items
            ' kStav is 0, so only the new items remain.
            ReDim Preserve sviStav(kStav - 1 + kStavNovi)
            Dim iNovSt As Integer
            For iNovSt = 0 To kStavNovi - 1
                sviStav(kStav + iNovSt) = acStavkiNovi(iNovSt)
            Next

            ' Items appended here are not checked against codes already in the grid; a repeat is
            ' caught by ProveriStavki when the action is confirmed.
            With lstStavki
                .PocniCrtanje()
                .BrisiLista()
                Dim p As Integer


                For p = 0 To UBound(sviStav)
                    With sviStav(p)
                        Dim AvrRed(10) As String
                        AvrRed(0) = .Sifra_Art
                        AvrRed(1) = .ImeArt
                        AvrRed(2) = ObjVoStr(.KatBr)
                        AvrRed(3) = ObjVoStr(.EdMera)
                        AvrRed(4) = .Cena.ToString
                        AvrRed(5) = .DanCena
                        AvrRed(6) = .Uces.ToString
                        AvrRed(7) = .Kolic_Dog.ToString
                        AvrRed(8) = .AktivenSta
                        AvrRed(9) = .Opis_Cena
                        AvrRed(10) = ObjVoStr(.ProcOsn)
                        lstStavki.DodajRedica(AvrRed)
                    End With
                Next
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With

        End If
    End Sub


    ''' <summary>
    ''' Changes cena on matching grid rows. The NorrelorPromCenAv dialog supplies a percent, a
    ''' decimal count, a fixed price and optional group and subgroup filters. Exactly one of a
    ''' non-zero percent or a positive fixed price must be given. Only the grid changes, and
    ''' OsveziOdLista then refreshes it.
    ''' </summary>
    Private Sub cmdPromGrPgr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPromGrPgr.Click
        If MojCenovnikDog.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent-dog")
            Exit Sub
        End If
        Dim p As Integer, x As Boolean, NovaCena As Decimal
        Dim TekGr As String, TekPgr As String
        Dim ProcProm As Decimal, BrDec As Integer, FiksnaCena As Decimal

        Dim TekSifArt As String
        Dim CistoPGr2 As String

        Dim PgrImeSt As String
        Dim IstGr As Boolean
        Dim IstPGr As Boolean
        Dim bImaPgr As Boolean

        Dim MojNorrelor As New NorrelorPromCenAv("")
        With MojNorrelor
            .ShowDialog()
            If .Izbra Then 'eden kriterium izbran
                ProcProm = ObjVoDec(.txtZgolemiNamali.Text)
                BrDec = ObjVoInt(.txtBrDec.Text)
                FiksnaCena = ObjVoDec(.txtFiksnaCena.Text)
                TekGr = ObjVoStr(.txtTekGr.Text).Trim
                TekPgr = ObjVoStr(.txtTekPGr.Text).Trim
                ' A percent and a fixed price given together are refused, and a zero percent with
                ' a fixed price of zero or less is also refused. A negative fixed price with a
                ' non-zero percent passes, and the percent is then used.
                If ProcProm <> 0 AndAlso FiksnaCena <> 0 Then
                    Msg.Kazi("ili-nova-cena-ili-proc")
                    Exit Sub

                End If
                If ProcProm = 0 AndAlso FiksnaCena <= 0 Then
                    Msg.Kazi("vnesi-nova-cena-ili-proc")
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End With

        IstPGr = False
        If TekPgr <> "" Then
            IstPGr = True
        End If
        IstGr = False
        If TekGr <> "" Then
            IstGr = True
        End If
        ' A row qualifies when it has an article code and passes every filter that was given. Its
        ' subgroup code comes from UnvMater.NajdiPodgrCisto. The group filter compares TekGr with
        ' the text BazaPodgrupi.ImeDaj returns for that code, and the subgroup filter compares
        ' TekPgr with the code itself. With a group filter set and no subgroup code, PgrImeSt
        ' stays empty and the row is skipped.
        For p = 1 To lstStavki.BrojNaRedici
            TekSifArt = lstStavki.Pole("art", p).Trim
            x = False
            If TekSifArt <> "" Then
                x = True
                If IstGr OrElse IstPGr Then
                    CistoPGr2 = UnvMater.NajdiPodgrCisto(TekSifArt, bImaPgr)
                    PgrImeSt = ""
                    If IstGr AndAlso CistoPGr2 <> "" Then
                        BazaPodgrupi.ImeDaj(CistoPGr2, PgrImeSt)
                    End If


                    If (IstGr AndAlso PgrImeSt <> TekGr) Then
                        x = False 'ova so x = false Zosto ne e ista pgr grupa
                    ElseIf (IstPGr AndAlso CistoPGr2 <> TekPgr) Then
                        x = False 'ova so x = false Zosto ne e ista pod grupa
                    End If

                End If
            End If
            If x Then

                ' A positive fixed price replaces cena outright. Otherwise cena is scaled by 1 +
                ' ProcProm/100 and passed to UnvZaokr.Zaokr with BrDec: cena 100 with ProcProm 10
                ' gives 110, and with ProcProm -5 gives 95.
                If FiksnaCena > 0 Then
                    NovaCena = FiksnaCena
                Else
                    NovaCena = UnvZaokr.Zaokr(TxtVoDec(lstStavki.Pole("cena", p)) * (1 + (ProcProm / 100)), BrDec)
                End If
                lstStavki.Stavi("cena", p, NovaCena.ToString)
            End If
        Next
        lstStavki.OsveziOdLista()

    End Sub


    ''' <summary>
    ''' Adds articles chosen by group, subgroup and code range in the NorrelorInsCenAv dialog, and
    ''' at least one of these must be filled. DajListaArt returns the matching articles, and
    ''' DodajOdTbl appends them.
    ''' </summary>
    Private Sub cmdOdKatalog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdKatalog.Click
        If MojCenovnikDog.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent-dog")
            Exit Sub
        End If
        Dim TekGr As String, TekPgr As String, OdArt, DoArt As String

        Dim MojNorrelor As New NorrelorInsCenAv("")
        With MojNorrelor
            .ShowDialog()
            If .Izbra Then 'eden kriterium izbran
                TekGr = ObjVoStr(.txtTekGr.Text).Trim
                TekPgr = ObjVoStr(.txtTekPGr.Text).Trim
                OdArt = ObjVoStr(.txtArt.Text).Trim
                DoArt = ObjVoStr(.txtArtDo.Text).Trim

                If TekGr = "" AndAlso TekPgr = "" AndAlso OdArt = "" AndAlso DoArt = "" Then
                    Msg.Kazi("vnesi-barem-eden-krit")
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End With

        Dim wTbl As DataTable
        If DajListaArt(TekGr, TekPgr, OdArt, DoArt, wTbl) Then
            DodajOdTbl(wTbl)
        End If

    End Sub

    ''' <summary>
    ''' Turns each query row into an item with zero price, discount and quantity, AktivenSta "D" and
    ''' DanCena "N"; KatBr is taken from the Alt_Ime2 column. An empty table gives an empty array,
    ''' which DodajVoGridOdCen ignores.
    ''' </summary>
    Private Sub DodajOdTbl(ByVal tblArt As DataTable)
        If tblArt Is Nothing OrElse tblArt.Rows Is Nothing Then Exit Sub

        Dim BrRed As Integer = tblArt.Rows.Count
        Dim Stavki() As BazaCenovnikDog.StCenovnikDog
        ReDim Stavki(BrRed - 1)

        Dim p As Integer
        For p = 0 To BrRed - 1
            Dim row As DataRow = tblArt.Rows(p)
            With Stavki(p)
                .Sifra_Art = ObjVoStr(row.Item("Sifra_Art"))
                .ImeArt = ObjVoStr(row.Item("ImeArt"))
                .EdMera = ObjVoStr(row.Item("EdMera"))
                .KatBr = ObjVoStr(row.Item("Alt_Ime2"))
                .ProcOsn = ObjVoDec(row.Item("ProcOsn"))
                .Cena = 0
                .Uces = 0
                .Kolic_Dog = 0
                .AktivenSta = "D"
                .DanCena = "N"
                .Opis_Cena = ""
            End With

        Next
        DodajVoGridOdCen(Stavki)

    End Sub

    ''' <summary>
    ''' Runs the stored procedure sp_Katart_Pregled on the shared connection cn, adding only the
    ''' parameters whose values are non-empty, and fills tblArt with the result. Any exception is
    ''' shown in a message box and returns False, so the caller adds no rows.
    ''' </summary>
    Private Function DajListaArt(ByVal wGrupa As String, ByVal wPodgrupa As String, ByVal wSifArtOd As String, ByVal wSifArtDo As String, _
                ByRef tblArt As DataTable) As Boolean

        Dim cmd As New System.Data.SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Katart_Pregled"
                .Parameters.Clear()

                If wSifArtOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Od", wSifArtOd))
                End If
                If wSifArtDo <> "" Then
                    .Parameters.Add(New SqlParameter("@Do", wSifArtDo))
                End If
                If wPodgrupa <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", wPodgrupa))
                End If
                If wGrupa <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", wGrupa))
                End If
                Dim Ad As New SqlDataAdapter
                tblArt = New DataTable
                Ad.SelectCommand = cmd
                Ad.Fill(tblArt)
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True

    End Function


End Class
