''' <summary>
''' A form that edits one BazaFKluc object. It has header text boxes, a type selector, a grid of
''' rows (code, name, percent, note) and a read-only total of the percents. When the object raises
''' DodeliOdObj, MojFKluc_DodeliOdObj copies the object's rows into the grid and looks up each row's
''' name through the Baza class that matches its type. Before the form accepts, ProveriStavki
''' rebuilds the object's Stavki from the grid and rejects percent totals other than 0 or 100. Two
''' flags gate behaviour: bGridAktiven controls preview navigation, and MozeRefresh controls whether
''' a type change re-resolves the grid's names.
''' </summary>
Public Class MaskFKluc

    ''' <summary>
    ''' Pole_Enter1 sets this True when a grid editor gets focus, and Pole_Enter sets it False when
    ''' a header field does; MozePreviewNavig returns its negation.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Private WithEvents MojFKluc As WTrgP.BazaFKluc

    Dim sPoraka As String = ""
    ''' <summary>
    ''' True only between Enter and Validated of lstTipPodatok, so type changes made in code
    ''' (DrugoLoad, DodeliOdObj) skip the grid-name refresh.
    ''' </summary>
    Dim MozeRefresh As Boolean = False

    'Potrebni go MaskOpst
    Sub New(ByVal LokObj As BazaFKluc, _
            ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        ' Assigning the WithEvents field is what connects MojFKluc_DodeliOdObj to the object's
        ' DodeliOdObj event; it must precede the Kluc constructor, which receives MojFKluc.
        Me.MojFKluc = LokObj
        txtSifra = New Kluc("FKluc", 6, MojFKluc, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-tar", 350, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Dim fontTek As New Font(TekProm.fontTekNum, 10)
        Dim fontTek1 As New Font(TekProm.fontTek, 10)

        NovGroup(grboxOsn)
        DodPole("m-sif-kluc", 6, lblSifra, txtSifra)
        DodPole("m-ime-kluc", 30, lblIme, txtIme)
        DodPole("m-kto", 10, lblKonto, txtKonto)
        DodPole("m-dpkluc", 3, lblDPKluc, txtDPKluc)
        DodPoleDesno("tip-podatok", 15, lblTipPodatok, lstTipPodatok)
        ZavrsiGroup(650)

        NovBezGroup()
        ' Grid columns are added in the order code, name, percent, note, which is the same order
        ' as redica(0..3) in MojFKluc_DodeliOdObj.
        lstStavki = New NasLstEd("lstMarkPlanOpst", 35, 140, 580, 160, Nothing, True, fontTek, fontTek1)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("Sifra_Podatok", resTek.GetStrRob("Sifra"), txtSifra_PodO, 100, False, Nothing)
            .DodajKolona("ImePodatok", resTek.GetStrRob("Ime"), txtImePodatok, 260, True, Nothing)
            .DodajKolona("Procent_Kluc", resTek.GetStrRob("p-proc"), txtProcent, 60, False, Nothing)
            .DodajKolona("ZabelKluc", resTek.GetStrRob("m-opis"), txtZabelKluc, 160, False, Nothing)
            ' Called without arguments, DodajRedica appends one blank row for entry.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs as the row-change callback, so the total is recomputed whenever the
            ' user moves between rows.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            Call DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() { _
                    lstStavki, txtSifra_PodO, txtImePodatok, _
                        txtProcent, txtZabelKluc})
        ZavrsiNovBezGroup()
        NadoluTekMe(10)

        NovGroup(grboxProc)
        DodPoleDesno("p-proc", 6, lblProcent, txtSumProc)
        ' The percent label and total box are pulled 70 pixels left of the right-hand position
        ' DodPoleDesno gave them.
        With lblProcent
            .Left -= 70
        End With
        With txtSumProc
            .Left -= 70
        End With
        ZavrsiGroup(650)

        txtSifra.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        ' Setting SelectedItem to SEGMENT raises SelectedIndexChanged, which configures
        ' txtSifra_PodO through the PodOblast branch; the grid is not refreshed because
        ' MozeRefresh is still False.
        lstTipPodatok.Font = New Font(TekProm.fontTekNum, 10)
        lstTipPodatok.Items.Add("ORGED")
        lstTipPodatok.Items.Add("REGION")
        lstTipPodatok.Items.Add("GRUPA")
        lstTipPodatok.Items.Add("SEGMENT")
        lstTipPodatok.Items.Add("OBLAST")
        lstTipPodatok.SelectedItem = "SEGMENT"
        ' The total is disabled for input; only PresmSumi and ProveriStavki write to it.
        txtSumProc.Enabled = False
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtKonto.Enter, AddressOf Pole_Enter
        AddHandler txtDPKluc.Enter, AddressOf Pole_Enter

        AddHandler txtSifra_PodO.Enter, AddressOf Pole_Enter1
        AddHandler txtProcent.Enter, AddressOf Pole_Enter1
        AddHandler txtZabelKluc.Enter, AddressOf Pole_Enter1
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            MozePreviewNavig = False
        Else
            MozePreviewNavig = True
        End If
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' The row index is ignored and the move is always allowed; the callback exists only to keep
    ''' the total current.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        PresmSumi()
        OdiVoNovRed = True
    End Function

    Protected Overrides Sub OdPocetok()
        ' Odnovo runs first, and the form is then refilled from the object through the same
        ' routine the DodeliOdObj event uses.
        MojFKluc.Odnovo()
        MojFKluc_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
        txtSumProc.Text = "0"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 440
    End Function

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bResult As Boolean
        bResult = ProveriStavki()
        Return bResult
    End Function

    ''' <summary>
    ''' Sums Procent_Kluc over rows whose code is not blank. Grid rows are addressed from 1, so loop
    ''' index i maps to row i + 1. Example: rows A = 60, B = 40 and a blank-code row with 10 give
    ''' "100". The format shows at most four decimals, so 33.33333 displays as 33.3333.
    ''' </summary>
    Private Sub PresmSumi()
        Dim i As Integer
        Dim MaxRedOsn As Integer = lstStavki.BrojNaRedici
        Dim SumaProcent As Decimal
        Dim Procent As Decimal
        SumaProcent = 0


        For i = 0 To MaxRedOsn - 1
            If lstStavki.Pole("Sifra_Podatok", i + 1).Trim <> "" Then
                Procent = Konv.TxtVoDec(lstStavki.Pole("Procent_Kluc", i + 1))
                SumaProcent += Procent
            End If
        Next
        txtSumProc.Text = SumaProcent.ToString("0.####")

    End Sub

    ''' <summary>
    ''' Returns False only when the non-blank rows sum to something other than 0 or 100, for example
    ''' 99.5. An empty grid passes.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim oStav() As BazaFKluc.StFkluc
        Dim i As Integer
        Dim MaxRedOsn As Integer = lstStavki.BrojNaRedici
        txtSumProc.Text = "0"
        GreskaProv.SetError(lstStavki, "")

        oForm.staPrv.Panels(0).Text = ""
        Dim MaxStavki As Integer
        Dim SumaProc As Decimal
        Dim Procent As Decimal
        SumaProc = 0
        ' Starts the array empty so that it has a defined length even when the grid has no rows.
        ReDim oStav(-1)

        If MaxRedOsn > 0 Then
            ' The array is sized for every grid row plus one, and is trimmed to the rows actually
            ' used after the loop.
            ReDim oStav(MaxRedOsn)
            MaxStavki = -1

            For i = 0 To MaxRedOsn - 1
                If lstStavki.Pole("Sifra_Podatok", i + 1).Trim <> "" Then
                    Procent = Konv.TxtVoDec(lstStavki.Pole("Procent_Kluc", i + 1))
                    SumaProc += Procent
                    MaxStavki += 1
                    ' Every saved row receives the single type currently selected in
                    ' lstTipPodatok, not a type stored per row.
                    oStav(MaxStavki).Tip_Podatok = Konv.ObjVoStr(lstTipPodatok.SelectedItem)
                    oStav(MaxStavki).Sifra_Podatok = Konv.ObjVoStr(lstStavki.Pole("Sifra_Podatok", i + 1))
                    oStav(MaxStavki).Procent_Kluc = Konv.TxtVoDec(lstStavki.Pole("Procent_Kluc", i + 1))
                    oStav(MaxStavki).ZabelKluc = Konv.ObjVoStr(lstStavki.Pole("ZabelKluc", i + 1))
                End If
            Next

            txtSumProc.Text = Konv.ObjVoStr(SumaProc)

            ' If every code is blank, MaxStavki is still -1 and the array becomes empty.
            ReDim Preserve oStav(MaxStavki)
            ' Stavki is replaced before the percent check below, so a rejected total still leaves
            ' the grid rows in the object.
            MojFKluc.Stavki = oStav
        End If

        If SumaProc <> 0 Then
            If SumaProc <> 100 Then
                MsgBox("Sumata na procentite mora da e 100 ili 0")
                ProveriStavki = False
                Exit Function
            End If
        End If

        ProveriStavki = True
    End Function

    ''' <summary>
    ''' Fills the header from the object and rebuilds the grid from a copy of Stavki. A Nothing
    ''' Stavki yields ubStav = -1, so the loop body never runs.
    ''' </summary>
    Private Sub MojFKluc_DodeliOdObj() Handles MojFKluc.DodeliOdObj
        Dim wOsnov As BazaFKluc
        Dim oFk() As BazaFKluc.StFkluc
        ReDim oFk(-1)
        Dim sGresk As Greski
        Dim n, ubStav As Integer
        Dim redica() As String
        Dim TipPodatok As String
        Dim oOrgEd As BazaOrgEd
        Dim oGrOrg As BazaGrOrg
        Dim oGrupi As BazaGrupi
        Dim oPOblast As BazaPodOblast
        Dim oOblast As BazaOblast
        wOsnov = MojFKluc
        With wOsnov
            txtSifra.Text = Convert.ToString(.Sifra_Kluc)
            txtIme.Text = .ImeKluc
            txtKonto.Text = .Kto_Anal
            txtDPKluc.Text = .DPKluc
            If .Stavki Is Nothing Then
                ubStav = -1
            Else
                ubStav = UBound(.Stavki)
            End If
            ReDim oFk(ubStav)
            If .Stavki IsNot Nothing Then Array.Copy(.Stavki, oFk, ubStav + 1)
        End With
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        TipPodatok = ""

        For n = 0 To ubStav
            ' Cleared on each row so that a failed or unmatched lookup leaves the name blank
            ' instead of repeating the previous row's name.
            txtImePodatok.Text = ""
            ' Types outside the five listed ones get no name lookup, and they do not change
            ' TipPodatok.
            If oFk(n).Tip_Podatok = "ORGED" Then
                TipPodatok = oFk(n).Tip_Podatok
                oOrgEd = New BazaOrgEd
                If oOrgEd.Podigni(Konv.ObjVoStr(oFk(n).Sifra_Podatok), PodigniOpcii.Postoecki, sGresk) Then
                    txtImePodatok.Text = oOrgEd.ImeOE
                End If
            ElseIf oFk(n).Tip_Podatok = "REGION" Then
                TipPodatok = oFk(n).Tip_Podatok
                oGrOrg = New BazaGrOrg
                If oGrOrg.Podigni(Konv.ObjVoStr(oFk(n).Sifra_Podatok), PodigniOpcii.Postoecki, sGresk) Then
                    txtImePodatok.Text = oGrOrg.ImeGrOrg
                End If
            ElseIf oFk(n).Tip_Podatok = "GRUPA" Then
                TipPodatok = oFk(n).Tip_Podatok
                oGrupi = New BazaGrupi
                If oGrupi.Podigni(Konv.ObjVoStr(oFk(n).Sifra_Podatok), PodigniOpcii.Postoecki, sGresk) Then
                    txtImePodatok.Text = oGrupi.ImeGrupa
                End If
            ElseIf oFk(n).Tip_Podatok = "SEGMENT" Then
                TipPodatok = oFk(n).Tip_Podatok
                oPOblast = New BazaPodOblast
                If oPOblast.Podigni(Konv.ObjVoStr(oFk(n).Sifra_Podatok), PodigniOpcii.Postoecki, sGresk) Then
                    txtImePodatok.Text = oPOblast.Ime_PodOblast
                End If
            ElseIf oFk(n).Tip_Podatok = "OBLAST" Then
                TipPodatok = oFk(n).Tip_Podatok
                oOblast = New BazaOblast
                If oOblast.Podigni(Konv.ObjVoStr(oFk(n).Sifra_Podatok), PodigniOpcii.Postoecki, sGresk) Then
                    txtImePodatok.Text = oOblast.Ime_Oblast
                End If
            End If

            ReDim redica(3)

            redica(0) = oFk(n).Sifra_Podatok
            redica(1) = txtImePodatok.Text
            redica(2) = Konv.ObjVoStr(oFk(n).Procent_Kluc)
            redica(3) = oFk(n).ZabelKluc

            lstStavki.DodajRedica(redica)
        Next

        ' The selector follows the type of the last row with a recognised type; with no such row
        ' it keeps its current choice.
        If TipPodatok <> "" Then
            lstTipPodatok.SelectedItem = TipPodatok
        End If

        ' A blank row is appended after the loaded rows so that new entries can be typed.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        ' Recomputes the total from the freshly loaded rows.
        PresmSumi()
    End Sub

    ''' <summary>
    ''' The header edits are written back to the object as soon as each box validates, not at accept
    ''' time.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojFKluc.ImeKluc = txtIme.Text
    End Sub
    Private Sub txtKonto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKonto.Validated
        MojFKluc.Kto_Anal = txtKonto.Text
    End Sub
    Private Sub txtDPKluc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDPKluc.Validated
        MojFKluc.DPKluc = txtDPKluc.Text
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglKlucRasp("G")
    End Sub

    ''' <summary>
    ''' Reconfigures the code editor for the chosen type, passing a lookup name, a length and the
    ''' name box. Only REGION passes True as the last argument. SEGMENT, and any other value, falls
    ''' into the PodOblast branch.
    ''' </summary>
    Private Sub lstTipPodatok_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipPodatok.SelectedIndexChanged
        Dim wTipPodatok As String = Konv.ObjVoStr(lstTipPodatok.SelectedItem)
        If wTipPodatok = "ORGED" Then
            txtSifra_PodO.CistNov("OrgEd", 10, txtImePodatok, GreskaProv, False)
        ElseIf wTipPodatok = "GRUPA" Then
            txtSifra_PodO.CistNov("Grupi", 3, txtImePodatok, GreskaProv, False)
        ElseIf wTipPodatok = "OBLAST" Then
            txtSifra_PodO.CistNov("Oblast", 10, txtImePodatok, GreskaProv, False)
        ElseIf wTipPodatok = "REGION" Then
            txtSifra_PodO.CistNov("GrOrg", 6, txtImePodatok, GreskaProv, True)
        Else
            txtSifra_PodO.CistNov("PodOblast", 10, txtImePodatok, GreskaProv, False)
        End If
        PrikaziIminjaVoGrid(wTipPodatok)
    End Sub
    ''' <summary>
    ''' Rewrites the name of every grid row, including blank-code rows, using the lookup class for
    ''' the new type; an unrecognised type blanks the names.
    ''' </summary>
    Private Sub PrikaziIminjaVoGrid(ByVal wTipPodatok As String)
        If Not MozeRefresh Then
            Exit Sub
        End If

        Dim wRedovi As Integer = lstStavki.BrojNaRedici
        Dim i As Integer
        Dim wSifra As String = ""
        Dim wIme As String
        For i = 0 To wRedovi - 1
            wSifra = lstStavki.Pole("Sifra_Podatok", i + 1).Trim
            wIme = ""
            If wTipPodatok = "ORGED" Then
                wIme = BazaOrgEd.ImeDaj(wSifra)
            ElseIf wTipPodatok = "REGION" Then
                wIme = BazaGrOrg.ImeDaj(wSifra)
            ElseIf wTipPodatok = "GRUPA" Then
                wIme = BazaGrupi.ImeDaj(wSifra)
            ElseIf wTipPodatok = "SEGMENT" Then
                wIme = BazaPodOblast.ImeDaj(wSifra)
            ElseIf wTipPodatok = "OBLAST" Then
                wIme = BazaOblast.ImeDaj(wSifra)
            End If
            lstStavki.Stavi("ImePodatok", i + 1, wIme)
        Next
        lstStavki.OsveziOdLista()
    End Sub
    Private Sub lstTipPodatok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipPodatok.Enter
        MozeRefresh = True
    End Sub
    Private Sub lstTipPodatok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipPodatok.Validated
        MozeRefresh = False
    End Sub

End Class
