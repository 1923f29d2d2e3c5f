' Edits one group's rows, each holding a base article code and name, a dezen, and a mapped article
' code and name, bound to a BazaEkvivDezen object. NacrtajEkran builds the group field and a
' five-column grid whose cells are edited through the form's text boxes. When the object raises
' DodeliOdObj, StavkiArt is copied into the grid. Before accepting, DrugoProveriAkc runs
' ProveriStavki, which rejects duplicate code-and-dezen pairs and writes the non-blank rows back
' into StavkiArt. bGridAktiven records whether focus last entered the group field or a grid
' editor, and MozePreviewNavig uses it to block preview navigation.
Partial Public Class MaskEkvivDezen
    Inherits MaskOpst

    ''' <summary>
    ''' Only txtDezen, txtSifra_Art_Osn and txtSifra_Art_Map set this to True. The two name boxes
    ''' have no Enter handler, so entering them leaves the flag as it was.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private WithEvents MojEkvivDezen As BazaEkvivDezen

    Public Sub New(ByVal LokObj As BazaEkvivDezen, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MojEkvivDezen = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontNum As New Font(TekProm.fontTekNum, 12)
        Dim fontTxt As New Font(TekProm.fontTek, 12)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 950)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-grpekviv", 10, lblGrpEkviv, txtGrpEkviv)
        txtGrpEkviv.CharacterCasing = CharacterCasing.Upper

        ZavrsiGroup(624)

        txtSifra_Art_Osn.Font = fontNum
        txtSifra_Art_Map.Font = fontNum
        txtImeArt.Font = fontNum
        txtImeArtMap.Font = fontNum

        txtDezen.Font = fontNum

        ' ProveriStavki reads cells by the column keys given here ("sifartosn", "dezen",
        ' "sifartmap"), so a renamed key must be renamed there too.
        lstStavki = New NasLstEd("dezen", 10, 70, 900, 340, Nothing, True, fontNum, fontTxt)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()

            .SpecFontKoloni = True

            .DodajKolona("sifartosn", resTek.GetStrRob("m-osnsif"), txtSifra_Art_Osn, 140, False, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("m-osnrep"), txtImeArt, 240, True, Nothing)
            .DodajKolona("dezen", resTek.GetStrRob("dezen"), txtDezen, 80, False, Nothing)
            .DodajKolona("sifartmap", resTek.GetStrRob("m-sifart"), txtSifra_Art_Map, 150, False, Nothing)
            .DodajKolona("imeartmap", resTek.GetStrRob("m-mapvo"), txtImeArtMap, 240, True, Nothing)

            ' A trailing empty row is added so the user has a row to type into.
            ' MojEkvivDezen_DodeliOdObj adds the same row after refilling the grid.
            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Focus handlers are attached after ZavrsiCrtanje and before Pocni starts the grid.
            DodajHandleri()
            .Pocni()
        End With


        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifra_Art_Osn, txtImeArt, txtDezen, txtSifra_Art_Map, txtImeArtMap})

        txtGrpEkviv.DelOdKluc = True

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtGrpEkviv.Enter, AddressOf Pole_Enter
        AddHandler txtDezen.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Art_Osn.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Art_Map.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' The row index is ignored. Every call runs ForsCepnat on the object and returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojEkvivDezen.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGrpEkviv
    End Sub


    Protected Overrides Sub OdPocetok()
        ' The object is reset first and the refresh handler is then called directly, so the grid
        ' shows the reset items without waiting for the event.
        MojEkvivDezen.Odnovo()
        MojEkvivDezen_DodeliOdObj()
        If txtGrpEkviv.Visible And txtGrpEkviv.Enabled Then Me.ActiveControl = txtGrpEkviv
    End Sub

    ''' <summary>
    ''' The grid is cleared and then gets one row per StavkiArt element, followed by one empty row.
    ''' When StavkiArt is Nothing, only the empty row remains.
    ''' </summary>
    Private Sub MojEkvivDezen_DodeliOdObj() Handles MojEkvivDezen.DodeliOdObj
        Dim Polinja() As String

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        If Not MojEkvivDezen.StavkiArt Is Nothing Then
            For i As Integer = 0 To UBound(MojEkvivDezen.StavkiArt)
                With MojEkvivDezen.StavkiArt(i)
                    ' The field order must match the column order given to DodajKolona.
                    Polinja = New String() {.Sifra_Art_Osn, .ImeArtOsn, .Dezen, .Sifra_Art_Map, .ImeArtMap}
                    lstStavki.DodajRedica(Polinja)
                End With
            Next i
        End If
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        'vo slucaj da ima aktivno pole spored izborot
        lstStavki.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim br As Boolean = ProveriStavki()

        Return br
    End Function

    Private Function ProveriStavki() As Boolean
        Dim Raz As Integer
        Dim i, j As Integer
        Dim PomStr1, PomStr2 As String
        Dim BrStav As Integer = lstStavki.BrojNaRedici
        Dim StArt() As BazaEkvivDezen.StArtikli
        'iskoristen da momentalno ne mora da se proveruva neshto
        Dim opstKol As Decimal = 0

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        '21.10.2003 izmeneto od 0 vo 1
        For i = 1 To BrStav
            PomStr1 = lstStavki.Pole("sifartosn", i).ToString.Trim
            PomStr2 = lstStavki.Pole("dezen", i).ToString.Trim
            If PomStr1 <> "" Then
                For j = i + 1 To BrStav
                    If PomStr1 = lstStavki.Pole("sifartosn", j).ToString.Trim AndAlso PomStr2 = lstStavki.Pole("dezen", j).ToString.Trim Then
                        MsgBox("Ima dva isti artikli + dezen " & PomStr1 & " " & PomStr2)
                        Return False
                    End If
                Next j
            End If
        Next i
        ' When BrStav is 0, nothing is assigned below, so StavkiArt keeps its previous contents.
        ReDim StArt(-1)
        If BrStav > 0 Then
            ' BrStav + 1 slots are allocated and Raz counts the ones filled. For example, with 4
            ' rows where row 3 has a blank base code, Raz ends at 2, the array is trimmed to 3
            ' items, and Rbr is 1, 2, 3 for rows 1, 2 and 4.
            ReDim StArt(BrStav)

            Raz = -1
            For i = 0 To BrStav - 1
                If lstStavki.Pole("sifartosn", i + 1).Trim <> "" Then
                    Raz = Raz + 1
                    With StArt(Raz)

                        .Sifra_Art_Osn = lstStavki.Pole("sifartosn", i + 1).Trim
                        .Rbr = Raz + 1
                        ' The dezen is stored as entered, without Trim, although the duplicate
                        ' check compared trimmed values.
                        .Dezen = lstStavki.Pole("dezen", i + 1)
                        .Sifra_Art_Map = lstStavki.Pole("sifartmap", i + 1).Trim
                    End With
                End If
            Next i


            ' If every row had a blank base code, Raz is still -1 and this leaves an empty array.
            ReDim Preserve StArt(Raz)
            MojEkvivDezen.StavkiArt = StArt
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
        If bGridAktiven Then Return False

        Return True
    End Function


    Private Sub txtGrpEkviv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpEkviv.Validated
        ' The group text reaches the object only when the field passes validation on losing focus.
        MojEkvivDezen.GrupaEkviv = txtGrpEkviv.Text
    End Sub

    Protected Overrides Sub CistPregled()
        izvEdnost.PregEkvivDezen("G")
    End Sub

End Class
