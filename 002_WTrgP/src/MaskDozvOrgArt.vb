''' <summary>
''' Edits the list of entries that belong to the group code typed in txtSifGrOrg, using a NasLstEd
''' grid whose visible key columns depend on TekParam.Tip_DozvOrgArt, which is read once into
''' bTip_DozvOrgArt. NacrtajEkran always builds the same twelve columns and gives zero width to the
''' ones that do not match the mode. MojDozvOrgArt_DodeliOdObj copies the object's StavkiSifri into
''' Stavki and writes one grid row per entry, in that same column order. On accept, ProveriStavki
''' checks "artod"/"artdo" order in SIF mode, then writes back to StavkiSifri only the rows whose
''' "dozv" is "D". bGridAktiven records whether focus last entered a grid editor or the group field,
''' and MozePreviewNavig reads it.
''' </summary>
Public Class MaskDozvOrgArt

    ''' <summary>
    ''' Pole_Enter1 sets this to True when any grid editor gets focus, and Pole_Enter sets it to
    ''' False when txtSifGrOrg does; MozePreviewNavig is the only reader.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifGrOrg As New Label, lblImeGrOrg As New Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv)
    ''' <summary>
    ''' Stavki is the working copy between object and grid: on load it is a copy of StavkiSifri, and
    ''' ProveriStavki rebuilds it from the grid before assigning it back.
    ''' </summary>
    Private grboxOsn As New GroupBox, Stavki As BazaDozvOrgArt.KoiVred()
    ''' <summary>
    ''' All key editors except txtSifArtDo write their looked-up name into this one box, which is
    ''' also the editor of the "ime" column.
    ''' </summary>
    Private lblIme As New OpstTextBox
    Private WithEvents txtSifPodg As New TugaSifra("Podgrupi", 6, lblIme, GreskaProv)
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblIme, GreskaProv)
    Private WithEvents txtSifDrg1 As New TugaSifra("Drugo1", 3, lblIme, GreskaProv)
    Private WithEvents txtSifDrg2 As New TugaSifra("Drugo2", 3, lblIme, GreskaProv)
    Private WithEvents txtSifDrg3 As New TugaSifra("Drugo3", 3, lblIme, GreskaProv)
    Private WithEvents txtSifDrg4 As New TugaSifra("Drugo4", 3, lblIme, GreskaProv)
    Private WithEvents txtSifDrg5 As New TugaSifra("Drugo5", 3, lblIme, GreskaProv)
    Private WithEvents txtSifArtOd As New TugaSifra("KatArt", 6, lblIme, GreskaProv)
    Private txtImeDo As New OpstTextBox
    ''' <summary>
    ''' The end of a SIF range gets its own name box, txtImeDo, so the "imedo" column can differ
    ''' from "ime".
    ''' </summary>
    Private WithEvents txtSifArtDo As New TugaSifra("KatArt", 6, txtImeDo, GreskaProv)
    Private WithEvents txtDozv As New StrTextBox(1, "ND", False, GreskaProv)
    ''' <summary>
    ''' The mode is captured once, when the form instance is created, so every later branch in this
    ''' class uses the same value even if TekParam changes.
    ''' </summary>
    Private sPoraka As String = "", bTip_DozvOrgArt As String = TekParam.Tip_DozvOrgArt

    Private WithEvents MojDozvOrgArt As BazaDozvOrgArt
    Private WithEvents lstDozvOrgArt As NasLstEd

    ''' <summary>
    ''' The object is kept in a WithEvents field so that its DodeliOdObj event reaches
    ''' MojDozvOrgArt_DodeliOdObj.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDozvOrgArt, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        MojDozvOrgArt = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim FontNum As New Font(TekProm.fontTekNum, 10)
        Dim FontTxt As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)

        ZavrsiGroup(624)

        NovBezGroup()
        Dim w As Integer = 450
        ' SIF mode shows three more columns (artod 80, artdo 90, imedo 180), so the grid is made
        ' 150 wider.
        If bTip_DozvOrgArt = "SIF" Then w = 600

        lstDozvOrgArt = New NasLstEd("dozvart", 10, 90, w, 350, Nothing, True, FontNum, FontTxt)


        With lstDozvOrgArt
            .PocniCrtanje()

            ' Every key column is added in every mode, with width 0 when it does not match,
            ' because DodeliOdObj fills rows by position and ProveriStavki reads cells by column
            ' name; the order podg, gr, drg1-drg5, artod, ime, artdo, imedo, dozv must match
            ' Zapisi.
            If bTip_DozvOrgArt = "PODG" Then
                .DodajKolona("podg", resTek.GetStrRob("Podgrupa"), txtSifPodg, 80, False, Nothing)
            Else
                .DodajKolona("podg", "", txtSifPodg, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "GR" Then
                .DodajKolona("gr", resTek.GetStrRob("Grupa"), txtSifGr, 60, False, Nothing)
            Else
                .DodajKolona("gr", "", txtSifGr, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "DR1" Then
                .DodajKolona("drg1", resTek.GetStrRob("podelba1"), txtSifDrg1, 60, False, Nothing)
            Else
                .DodajKolona("drg1", "", txtSifDrg1, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "DR2" Then
                .DodajKolona("drg2", resTek.GetStrRob("podelba2"), txtSifDrg2, 60, False, Nothing)
            Else
                .DodajKolona("drg2", "", txtSifDrg2, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "DR3" Then
                .DodajKolona("drg3", resTek.GetStrRob("podelba3"), txtSifDrg3, 60, False, Nothing)
            Else
                .DodajKolona("drg3", "", txtSifDrg3, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "DR4" Then
                .DodajKolona("drg4", resTek.GetStrRob("podelba4"), txtSifDrg4, 60, False, Nothing)
            Else
                .DodajKolona("drg4", "", txtSifDrg4, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "DR5" Then
                .DodajKolona("drg5", resTek.GetStrRob("podelba5"), txtSifDrg5, 65, False, Nothing)
            Else
                .DodajKolona("drg5", "", txtSifDrg5, 0, True, Nothing)
            End If
            If bTip_DozvOrgArt = "SIF" Then
                .DodajKolona("artod", resTek.GetStrRob("p-art_od"), txtSifArtOd, 80, False, Nothing)
            Else
                .DodajKolona("artod", "", txtSifArtOd, 0, True, Nothing)
            End If

            ' The "ime" column is visible in every mode and uses the same flag as the hidden
            ' columns.
            .DodajKolona("ime", resTek.GetStrRob("Ime"), lblIme, 210, True, Nothing)

            If bTip_DozvOrgArt = "SIF" Then
                .DodajKolona("artdo", resTek.GetStrRob("p-art_do"), txtSifArtDo, 90, False, Nothing)
                .DodajKolona("imedo", resTek.GetStrRob("Ime"), txtImeDo, 180, True, Nothing)
            Else
                .DodajKolona("artdo", "", txtSifArtDo, 0, True, Nothing)
                .DodajKolona("imedo", "", txtImeDo, 0, True, Nothing)
            End If

            ' Only rows whose value in this column trims to "D" are saved by ProveriStavki.
            .DodajKolona("dozv", resTek.GetStrRob("m-dozv"), txtDozv, 80, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            ' Before the grid moves to another row it calls OdiVoNovRed, which calls ForsCepnat on
            ' the object and always allows the move.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()

            .Pocni()
        End With
        ' The editors are added to the form's own Controls next to the grid they serve.
        Controls.AddRange(New Control() {lstDozvOrgArt, txtSifPodg, txtSifGr, txtSifDrg1, txtSifDrg2, _
                                         txtSifDrg3, txtSifDrg4, txtSifDrg5, txtSifArtOd, lblIme, txtSifArtDo, txtImeDo, txtDozv})
        txtSifGrOrg.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifPodg.Enter, AddressOf Pole_Enter1
        AddHandler txtSifGr.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDrg1.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDrg2.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDrg3.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDrg4.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDrg5.Enter, AddressOf Pole_Enter1
        AddHandler txtSifArtOd.Enter, AddressOf Pole_Enter1
        AddHandler txtSifArtDo.Enter, AddressOf Pole_Enter1
        AddHandler txtDozv.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' OdRed is not used; the result is always True, so no row change is refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojDozvOrgArt.ForsCepnat()
        Return True

    End Function

    Protected Overrides Sub DrugoLoad()
        ' Lets the user delete grid rows; a deleted row is simply absent when ProveriStavki
        ' rebuilds Stavki.
        lstDozvOrgArt.MozeBrisenjeRed = True
        If bTip_DozvOrgArt = "SIF" Then
            ' Form and group box grow together by 40 to fit the wider SIF grid.
            grboxOsn.Width += 40
            Me.Width += 40
        End If
        Me.ActiveControl = txtSifGrOrg
    End Sub

    Protected Overrides Sub OdPocetok()
        ' After Odnovo the handler is called directly, so the screen is refilled from the object's
        ' current values.
        MojDozvOrgArt.Odnovo()
        MojDozvOrgArt_DodeliOdObj()
        If txtSifGrOrg.Visible And txtSifGrOrg.Enabled Then Me.ActiveControl = txtSifGrOrg
    End Sub

    Private Sub MojDozvOrgArt_DodeliOdObj() Handles MojDozvOrgArt.DodeliOdObj
        Dim usStavki As Integer
        With MojDozvOrgArt
            txtSifGrOrg.Text = .Sif_GrOrg

            ' With no entries, usStavki stays -1, the loop below does not run, and the grid gets
            ' only its trailing blank row.
            If .StavkiSifri Is Nothing Then
                usStavki = -1
                Stavki = Nothing
            Else
                ' UBound gives the last index, so for entries 0..2 it is 2 and three elements are
                ' copied.
                usStavki = UBound(.StavkiSifri)
                ReDim Stavki(usStavki)
                System.Array.Copy(.StavkiSifri, Stavki, usStavki + 1)
            End If
        End With
        Dim ред As Integer
        With lstDozvOrgArt
            .PocniCrtanje()
            .BrisiLista()
            Dim Podg As String, Gr As String, _
                DrgS1 As String, DrgS2 As String, DrgS3 As String, _
                DrgS4 As String, DrgS5 As String, _
                ArtOd As String, ArtDo As String, ImeDo As String, _
                Zapisi(11) As String

            ' Each row fills only the key field for the current mode; the other key cells stay
            ' empty strings.
            For ред = 0 To usStavki
                Podg = "" : Gr = "" : DrgS1 = "" : DrgS2 = "" : DrgS3 = "" : DrgS4 = "" : DrgS5 = ""
                ArtOd = "" : ArtDo = "" : ImeDo = ""

                If bTip_DozvOrgArt = "PODG" Then
                    Podg = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "GR" Then
                    Gr = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "DR1" Then
                    DrgS1 = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "DR2" Then
                    DrgS2 = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "DR3" Then
                    DrgS3 = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "DR4" Then
                    DrgS4 = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "DR5" Then
                    DrgS5 = Stavki(ред).Sifra
                ElseIf bTip_DozvOrgArt = "SIF" Then
                    ArtOd = Stavki(ред).Sifra_Od : ArtDo = Stavki(ред).Sifra_Do : ImeDo = Stavki(ред).ImeDo
                End If
                ' Twelve values in the column order set up in NacrtajEkran; Ime and Dozv are taken
                ' in every mode.
                Zapisi = New String() {Podg, Gr, DrgS1, DrgS2, DrgS3, DrgS4, DrgS5, _
                                       ArtOd, Stavki(ред).Ime, _
                                       ArtDo, ImeDo, Stavki(ред).Dozv}
                .DodajRedica(Zapisi)
            Next
            ' A row with no values is added after the data, as when the grid was first drawn.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    Private Function ProveriStavki() As Boolean
        Dim ред As Integer, BrojRedovi As Integer
        Dim brojst As Integer

        With lstDozvOrgArt
            BrojRedovi = .BrojNaRedici
            ' Clears an earlier error mark on the grid and the status text before checking again.
            GreskaProv.SetError(lstDozvOrgArt, "")
            oForm.staPrv.Panels(0).Text = ""

            If bTip_DozvOrgArt = "SIF" Then
                ' Grid rows are 1-based. The first row where "artod" compares greater than "artdo"
                ' shows a message with that row number (row 3 gives "  -- Red 3") and returns
                ' False, so accept stops and Stavki is left as it was.
                For ред = 1 To BrojRedovi
                    If .Pole("artod", ред) > .Pole("artdo", ред) Then
                        Msg.Por("ArtOdDo", "  -- Red " & ред.ToString)
                        Return False
                    End If
                Next

            End If
        End With
        ' If the grid has no rows, Stavki ends up empty and StavkiSifri is not assigned.
        ReDim Stavki(-1)
        If BrojRedovi > 0 Then
            ' One slot per row plus one spare; ReDim Preserve below trims it. Example: 5 rows with
            ' 2 of them "D" leaves brojst at 1 and two elements; with none marked, brojst stays -1
            ' and an empty array is assigned.
            ReDim Stavki(BrojRedovi)
            brojst = -1
            ' The loop index is 0-based while Pole uses 1-based rows, hence ред + 1.
            For ред = 0 To BrojRedovi - 1
                If lstDozvOrgArt.Pole("dozv", ред + 1).Trim = "D" Then
                    brojst += 1

                    If bTip_DozvOrgArt = "PODG" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("podg", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "GR" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("gr", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "DR1" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("drg1", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "DR2" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("drg2", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "DR3" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("drg3", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "DR4" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("drg4", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "DR5" Then
                        Stavki(brojst).Sifra = lstDozvOrgArt.Pole("drg5", ред + 1).Trim
                    ElseIf bTip_DozvOrgArt = "SIF" Then
                        ' SIF range codes are stored as read, without the Trim used for the other
                        ' modes, and Ime is not copied back.
                        Stavki(brojst).Sifra_Od = lstDozvOrgArt.Pole("artod", ред + 1)
                        Stavki(brojst).Sifra_Do = lstDozvOrgArt.Pole("artdo", ред + 1)
                    End If
                    ' The "dozv" value is stored untrimmed.
                    Stavki(brojst).Dozv = lstDozvOrgArt.Pole("dozv", ред + 1)
                End If
            Next
            ReDim Preserve Stavki(brojst)
            MojDozvOrgArt.StavkiSifri = Stavki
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
        ' Preview navigation is refused while focus was last inside the grid.
        If bGridAktiven Then Return False Else Return True
    End Function

    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifGrOrg.Validated
        ' Keeps the object's group code in step with the field after each successful validation.
        MojDozvOrgArt.Sif_GrOrg = Me.txtSifGrOrg.Text
    End Sub

    Private Function ProvEdinstvena() As Boolean
        Dim lok As New BazaGrOrg
        With lok
            Dim sGr As Greski
            ' Loads the group with PodigniOpcii.Postoecki. Only a loaded group whose Edinstvena is
            ' not "D" shows GrOrgZaedCeni and returns False; if the load fails, the result is
            ' True.
            If .Podigni(txtSifGrOrg.Text, PodigniOpcii.Postoecki, sGr) Then
                If .Edinstvena <> "D" Then
                    Msg.Por("GrOrgZaedCeni")
                    Return False

                End If
            End If
        End With
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        ' Codes of the menu entries offered on the left side for this form.
        Return New String() {"a-grorg", "a-grupi", "a-podgr", "a-katart"}
    End Function


End Class
