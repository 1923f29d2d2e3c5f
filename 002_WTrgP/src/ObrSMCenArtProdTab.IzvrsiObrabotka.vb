' Maintains records for one article code on the header panel and sends work on the other tabs to
' their own routines. Validating txtArt fills lstCenDob through PodigniCenGlava. Selecting a row
' loads that record into the header through PodigniCenGlava_1. The mode in bTekOperac (Nedef,
' Browse, Nov, Izmena) decides through SetDaliMozeEditOperac which header controls can be edited.
' Saving goes through ProverkiPredAz and then one SQL transaction that can first close an
' overlapping record and then inserts or updates. The Enter handlers set three grid-focus flags,
' and MozePreviewNavig reads them.
Partial Public Class ObrSMCenArtProdTab
    Inherits ObrOpst

#Region " Forma "

    ''' <summary>
    ''' Aligns the three group boxes with lstCenDob and lifts the tab control. It then finishes in
    ''' Nedef mode with txtArt editable and focused, because AktivirajArt runs after the W tab is
    ''' prepared.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = 1080
        grboxOsn.Left = lstCenDob.Left
        grboxTek.Left = lstCenDob.Left
        grboxUslovi.Left = lstCenDob.Left
        EscapeZatvoriForma = False
        TekstPoraki.Visible = False
        With MojTabCel
            .Top = .Top - 10
        End With
        GolemoImeVidlivo(False)
        CistoPrikaziArt_W()
        AktivirajArt(True)
        CistoFokus_Art_W()
    End Sub

    ''' <summary>
    ''' Fixed form height that overrides the base class value.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

#End Region

#Region " Events "


    ''' <summary>
    ''' An empty code only clears lblImeArt and leaves the list as it is. Otherwise the list is
    ''' refilled, the mode becomes Browse, and the first row is loaded into the header.
    ''' </summary>
    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated
        Dim wSifArt As String

        wSifArt = txtArt.Text.Trim

        If wSifArt = "" Then
            lblImeArt.Text = ""
            Exit Sub
        End If
        txtArt.ReadOnly = False

        ProbajPopolniCen(wSifArt)

        bTekOperac = TekOperac.Browse
        SetDaliMozeEditOperac()

        ' Row 1 is the first row PrikaziVoVert accepts. If it has no positive cendobid, the header
        ' stays at the defaults set by OdnovoGlava.
        PrikaziVoVert(1)

    End Sub

    Private Sub txtVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziOd.Validated
        Dim wDatumOs As DateTime

        ' A start date earlier than bDenesNaServerot is pushed up to it. The next handler applies
        ' the same clamp to the end date.
        If txtVaziOd.Value < bDenesNaServerot Then
            wDatumOs = bDenesNaServerot
            txtVaziOd.Value = wDatumOs
        End If


    End Sub

    Private Sub txtVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziDo.Validated
        Dim wDatumOs As DateTime

        If txtVaziDo.Value < bDenesNaServerot Then
            wDatumOs = bDenesNaServerot
            txtVaziDo.Value = wDatumOs
        End If
    End Sub

    ''' <summary>
    ''' Rows are loaded only while browsing, so moving through the list during Nov or Izmena leaves
    ''' the header alone. PrikaziVoVert accepts 1 to BrojNaRedici, so event index 0 shows row 1.
    ''' </summary>
    Private Sub lstCenDob_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstCenDob.VoNovaRedica
        If bTekOperac = TekOperac.Browse Then
            PrikaziVoVert(Kojaredica + 1)
        End If
    End Sub

    Private Sub cmdNovCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNovCen.Click
        ' A pending new or changed record is offered for saving first, before the header is
        ' cleared.
        PrasajSrediPotvrda()

        OdnovoGlava()
        ' With an article code the cleared header becomes a new record in Nov mode. Without one,
        ' the whole panel is reset.
        If txtArt.Text.Trim <> "" Then

            txtImeCen.Focus()
            bTekOperac = TekOperac.Nov
            SetDaliMozeEditOperac()
        Else
            OdnovoArt()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the current row so that bDaliMozeEdit comes from VidiDaliMozeEdit for that record,
    ''' and not from the previous mode.
    ''' </summary>
    Private Sub cmdEditCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditCen.Click
        PrasajSrediPotvrda()

        If txtArt.Text.Trim <> "" Then
            PrikaziVoVert(lstCenDob.TekovnaRedica)
            ' A positive id means PodigniCenGlava_1 succeeded, because OdnovoGlava cleared
            ' txtIDCen beforehand. Rows without a record fall back to browsing.
            If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                ' A record whose end date is before the server date cannot enter Izmena.
                If bDaliMozeEdit = False Then
                    'akcijata e odzemena
                    Msg.Kazi("vnes-pod-nedozvolen")
                    CistoBrowse()
                    Exit Sub
                End If

                txtImeCen.Focus()
                bTekOperac = TekOperac.Izmena
                SetDaliMozeEditOperac()
            Else
                Call CistoBrowse()
            End If

        Else
            OdnovoArt()
        End If
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        ' Offers to save a pending edit, then returns to Browse on the current row.
        PrasajSrediPotvrda()
        Call CistoBrowse()
    End Sub
#End Region

#Region " TabVoDetali "

    ''' <summary>
    ''' Each Enter handler sets at most one of the three grid flags, and this one clears all three.
    ''' MozePreviewNavig reads the flags.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktivenX = False
        bGridAktivenY = False
        bGridAktivenCenDob = False
    End Sub

    Private Sub Pole_EnterCenDob(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktivenX = False
        bGridAktivenY = False
        bGridAktivenCenDob = True
    End Sub

    Private Sub Pole_EnterY(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktivenX = False
        bGridAktivenY = True
        bGridAktivenCenDob = False
    End Sub

    Private Sub Pole_EnterX(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktivenX = True
        bGridAktivenY = False
        bGridAktivenCenDob = False
    End Sub

    ''' <summary>
    ''' Returns True whatever OdRed is.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Private Function OdiVoNovRedCenDob(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is refused while focus is inside the X, Y or CenDob grid fields, and
    ''' allowed from every other field.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktivenY OrElse bGridAktivenX Then Return False
        If bGridAktivenCenDob Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Every field has to be registered here for focus to update the grid flags. Grid fields use
    ''' their group's handler and all others use Pole_Enter. A new field left out here keeps
    ''' whatever flags the last focused field set.
    ''' </summary>
    Private Sub DodajHandleri()
        '-- Tab Akcii Stavki Za Popolnuvanje
        AddHandler txtWArt.Enter, AddressOf Pole_Enter

        AddHandler txtWVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtWVaziDo.Enter, AddressOf Pole_Enter
        AddHandler txtWNovaCenaProd.Enter, AddressOf Pole_Enter
        AddHandler txtWNovaMarzaProc.Enter, AddressOf Pole_Enter

        '---- Tab Cenovnik Detali Browse
        AddHandler txtYVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtYVaziDo.Enter, AddressOf Pole_Enter
        AddHandler txtYDefDatNabC.Enter, AddressOf Pole_Enter

        AddHandler txtYImeArt.Enter, AddressOf Pole_EnterY
        AddHandler txtYNamalProc.Enter, AddressOf Pole_EnterY
        AddHandler txtYNovaCena.Enter, AddressOf Pole_EnterY


        '-- Tab Formiraj Akciska Tabela
        AddHandler txtSifArtTocenX.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_LayOutX.Enter, AddressOf Pole_Enter
        AddHandler lstSifPodgX.Enter, AddressOf Pole_Enter
        AddHandler txtSetZgolX.Enter, AddressOf Pole_Enter
        AddHandler txtSetMarzaX.Enter, AddressOf Pole_Enter
        AddHandler cmdPrik2X.Enter, AddressOf Pole_Enter
        AddHandler cmdSetMarzaX.Enter, AddressOf Pole_Enter
        AddHandler cmdSetZgolX.Enter, AddressOf Pole_Enter
        AddHandler optAnalizaX.Enter, AddressOf Pole_Enter
        AddHandler optRedovenX.Enter, AddressOf Pole_Enter
        AddHandler optAkciskiX.Enter, AddressOf Pole_Enter
        AddHandler txtXIdAkcCen.Enter, AddressOf Pole_Enter
        AddHandler txtXImeAkcCen.Enter, AddressOf Pole_Enter
        AddHandler txtXVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtXVaziDo.Enter, AddressOf Pole_Enter

        '-- Tab Otvoranje/Zatvaranje Akciska Tabela
        AddHandler txtVaziOd_OTV.Enter, AddressOf Pole_Enter
        AddHandler txtVaziDo_OTV.Enter, AddressOf Pole_Enter
        AddHandler txtImeAkcCen_OTV.Enter, AddressOf Pole_Enter

        '---- Tab Cenovnici Grid Prv
        AddHandler txtZgolProcX.Enter, AddressOf Pole_EnterX

        AddHandler txtNabRX.Enter, AddressOf Pole_EnterX
        AddHandler txtMarzaX.Enter, AddressOf Pole_EnterX
        AddHandler txtCenaRX.Enter, AddressOf Pole_EnterX

        '---- Tab 1  Osnovno 
        AddHandler txtArt.Enter, AddressOf Pole_Enter

        AddHandler txtImeCen.Enter, AddressOf Pole_Enter

        AddHandler txtVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtVaziDo.Enter, AddressOf Pole_Enter
        AddHandler chkAktiven.Enter, AddressOf Pole_Enter ' checbox


        AddHandler optRedoven.Enter, AddressOf Pole_Enter
        AddHandler optAkciski.Enter, AddressOf Pole_Enter

        AddHandler txtCenaProd.Enter, AddressOf Pole_Enter
        AddHandler txtCenID.Enter, AddressOf Pole_Enter


        'Tab Cenovnici Grid Vtor
        AddHandler txtId1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtIme1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtCenaProd1.Enter, AddressOf Pole_EnterCenDob

        AddHandler txtVaziOd1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziDo1.Enter, AddressOf Pole_EnterCenDob

        AddHandler txtCenId1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRedAkc1.Enter, AddressOf Pole_EnterCenDob

        AddHandler txtAktiven1.Enter, AddressOf Pole_EnterCenDob


    End Sub

    ''' <summary>
    ''' Tabs 0, 1 and 3 always use their own routines, and tab 2 does too when SmProdGrupna = "D".
    ''' Tab 2 with any other SmProdGrupna value, and any other index, fall through to saving the
    ''' header.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim W_Tab As Integer

        W_Tab = MojTabCel.SelectedIndex


        Select Case W_Tab
            Case 1 'tabCenovnici
                Obraboti_Y()
                Exit Sub
            Case 0 'PolnCen
                Obraboti_W()
                Exit Sub
            Case 2
                If SmProdGrupna = "D" Then
                    Obraboti_X()
                    Exit Sub
                End If
            Case 3
                Obraboti_OTV()
                Exit Sub
        End Select

        ' Without an article code there is nothing to save, and the fields are left as they are.
        If txtArt.Text.Trim = "" Then Exit Sub


        ' Only Nov and Izmena have something to save. Browse and Nedef show a message and reset
        ' the panel.
        If bTekOperac = TekOperac.Browse OrElse bTekOperac = TekOperac.Nedef Then
            Msg.Kazi("nema-promeni")
            BlanPolinja()
            Exit Sub
        End If

        ' The button is disabled while CistaObrab runs so the save cannot be started a second
        ' time.
        cmdObrabotka.Enabled = False
        Call CistaObrab()
        cmdObrabotka.Enabled = True


        ' Resets list, header and mode whatever the outcome of the save, so the article has to be
        ' validated again to see the result.
        BlanPolinja()
    End Sub

    ''' <summary>
    ''' Copies the header controls into an SMCenArtProdGlava: optAkciski maps to "A" or "R",
    ''' chkAktiven maps to "D" or "N", and DatumNabC is today. It runs ProverkiPredAz and then
    ''' writes inside one transaction on cn.
    ''' </summary>
    Private Sub CistaObrab()
        If bDaliMozeEdit = False Then
            Msg.Kazi("vnes-pod-nedozvolen")
            Exit Sub
        End If

        Dim wGlava As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim wTrans As System.Data.SqlClient.SqlTransaction
        Dim wCenZatvori As Integer
        Dim wPoraka As String = ""

        ' A positive id later leads to IzmeniCenGlava. Any other value leads to ZacuvajCenGlava.
        wGlava.SmCenArtProdId = Konv.TxtVoInt(txtIDCen.Text)
        wGlava.Sifra_Art = txtArt.Text.Trim
        wGlava.SmCenArtProd_Ime = txtImeCen.Text.Trim
        wGlava.Vazi_Od = txtVaziOd.Value
        wGlava.Vazi_Do = txtVaziDo.Value
        If optAkciski.Checked Then
            wGlava.TipRedAkc = "A"
        Else
            wGlava.TipRedAkc = "R"
        End If
        If chkAktiven.Checked Then
            wGlava.Aktiven = "D"
        Else
            wGlava.Aktiven = "N"
        End If
        wGlava.CenaProd = Konv.TxtVoDec(txtCenaProd.Text)
        wGlava.SMCenArtProdGrupenId = Konv.TxtVoInt(txtCenID.Text)
        wGlava.DatumNabC = Today

        ' Margin and net price are passed as zero. The "nema-nab-cena" confirmation is therefore
        ' always asked on this path, and DozvolenaMarza is judged for 0.
        If ProverkiPredAz(wGlava, bTekOperac, wCenZatvori, 0D, 0D) = False Then Exit Sub

        Try
            wTrans = cn.BeginTransaction()
            Dim wOk As Boolean = True
            ' An overlapping record found by ProverkiPredAz is closed the day before the new
            ' start. For example, a new Vazi_Od on day 10 closes record wCenZatvori on day 9.
            ' Closing and writing share wTrans, so a failed write also undoes the close.
            If wCenZatvori > 0 Then
                wOk = BazaTenokSMCenArtProd.ZatvoriCenDoDatum(wCenZatvori, wGlava.Sifra_Art, wGlava.Vazi_Od.AddDays(-1), wTrans, wPoraka)
            End If
            If wOk Then
                If wGlava.SmCenArtProdId > 0 Then
                    wOk = BazaTenokSMCenArtProd.IzmeniCenGlava(wGlava, wTrans, wPoraka)
                Else
                    wOk = BazaTenokSMCenArtProd.ZacuvajCenGlava(wGlava, wTrans, wPoraka)
                End If
            End If
            ' On failure everything is rolled back, and the dialog appears only when the data
            ' layer supplied wPoraka.
            If Not wOk Then
                wTrans.Rollback()
                If wPoraka <> "" Then
                    MsgBox(wPoraka)
                    Exit Sub
                End If
            Else
                ' The follow-up check on the article runs only after a successful commit.
                wTrans.Commit()
                ProveriPopolnetost(wGlava.Sifra_Art)
            End If
        Catch ex As Exception
            Try
                ' The rollback is nested so that its own failure, including the case where
                ' BeginTransaction threw and wTrans is Nothing, does not hide ex.Message.
                wTrans.Rollback()
            Catch ex2 As Exception
            End Try
            If wPoraka <> "" Then
                MsgBox(wPoraka)
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets only the current tab. Tab 0 also clears txtWArt and lblWImeArt before Odnovo_W. Tab 2
    ''' without SmProdGrupna = "D", and any unknown index, reset the header panel.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        Dim W_Tab As Integer

        W_Tab = MojTabCel.SelectedIndex
        Select Case W_Tab

            Case 0
                '----Tab Dodavanje Nov Cen Vo Site Artikli
                txtWArt.Text = ""
                lblWImeArt.Text = ""
                Call Odnovo_W(True)
            Case 1
                Call Odnovo_Y(True)
            Case 2
                If SmProdGrupna = "D" Then
                    Call Odnovo_X(True)
                Else
                    BlanPolinja()

                End If
            Case 3
                Call Odnovo_OTV(True)
            Case Else
                BlanPolinja()

        End Select
    End Sub

    ''' <summary>
    ''' Leaves the list with one blank row and the header at its defaults. It ends in Nedef with
    ''' txtArt editable and focused.
    ''' </summary>
    Private Sub BlanPolinja()


        Call ListiOdnovo()
        Call OdnovoGlava()

        Call AktivirajArt(False)

    End Sub

    ''' <summary>
    ''' Defaults for a new record are Redoven, active, and valid from today until MaxDatCen.
    ''' Clearing bImaPromena and bBeseGlava.OdBaza marks that nothing loaded from the database is
    ''' shown.
    ''' </summary>
    Private Sub OdnovoGlava()

        txtIDCen.Text = ""
        txtImeCen.Text = ""

        optRedoven.Checked = True
        chkAktiven.Checked = True

        txtVaziOd.Value = Today

        txtVaziDo.Value = MaxDatCen()
        txtCenaProd.Text = ""
        txtCenID.Text = ""

        bImaPromena = False
        bBeseGlava.OdBaza = False


    End Sub

    ''' <summary>
    ''' The list is redrawn between PocniCrtanje and ZavrsiCrtanjeBezFokus and keeps one empty row.
    ''' </summary>
    Private Sub ListiOdnovo()

        With lstCenDob
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With


    End Sub

    ''' <summary>
    ''' After the base confirmation, the form returns to Nedef with txtArt focused.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Call AktivirajArt(False)
    End Sub

    ''' <summary>
    ''' Fixed end date used as the default txtVaziDo for a new record.
    ''' </summary>
    Private Function MaxDatCen() As Date
        MaxDatCen = DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")

    End Function

#End Region

#Region " TabVoCenovnik "


    ''' <summary>
    ''' Rebuilds lstCenDob from every record PodigniCenGlava returns for the article. Each row has
    ''' nine columns: a blank column, then id, name, price, start, end, type, active flag and group
    ''' id. This order has to match the list's column layout.
    ''' </summary>
    Private Sub ProbajPopolniCen(ByVal wSifArt As String)
        Dim ArCen() As BazaTenokSMCenArtProd.SMCenArtProdGlava

        Dim i, n As Integer
        Dim lin() As String

        Dim wPoraka As String
        Dim wOk As Boolean

        With lstCenDob
            .PocniCrtanje()
            .BrisiLista()

            wPoraka = ""
            wOk = False

            ' If the load fails or returns no array, the list keeps only the trailing blank row,
            ' and wPoraka is not shown.
            If BazaTenokSMCenArtProd.PodigniCenGlava(wSifArt, ArCen, wPoraka) = True Then


                If Not ArCen Is Nothing Then
                    n = ArCen.Length - 1
                    For i = 0 To n
                        Dim val(8) As String
                        val(0) = ""
                        val(1) = ArCen(i).SmCenArtProdId.ToString("0")

                        val(2) = ArCen(i).SmCenArtProd_Ime
                        ' Prices show two to four decimals. For example, 12.5 becomes "12.50" and
                        ' 12.34567 becomes "12.3457".
                        val(3) = ArCen(i).CenaProd.ToString("0.00##")
                        val(4) = ArCen(i).Vazi_Od.ToShortDateString
                        val(5) = ArCen(i).Vazi_Do.ToShortDateString
                        val(6) = ArCen(i).TipRedAkc
                        val(7) = ArCen(i).Aktiven
                        val(8) = ArCen(i).SMCenArtProdGrupenId.ToString("0")

                        lin = val 'DodajVoDole
                        lstCenDob.DodajRedica(lin)

                    Next
                End If
            End If
            ' A blank row is always appended after the data rows.
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With


    End Sub

    ''' <summary>
    ''' Loads list row wRedica (1-based) into the header. Row numbers outside 1 to BrojNaRedici are
    ''' ignored and leave the header untouched.
    ''' </summary>
    Private Sub PrikaziVoVert(ByVal wRedica As Integer)
        Dim wCenovnikID As Integer

        Dim wPoraka As String
        Dim wCenGlava As BazaTenokSMCenArtProd.SMCenArtProdGlava

        If wRedica <= 0 Then Exit Sub
        If wRedica > lstCenDob.BrojNaRedici Then Exit Sub


        bImaPromena = False
        bBeseGlava.OdBaza = False

        wCenovnikID = Konv.TxtVoInt(lstCenDob.Pole("cendobid", wRedica))

        ' The header is cleared before the id checks, so a blank row or an article code that
        ' converts to 0 or less leaves an empty header.
        Call OdnovoGlava()
        If wCenovnikID <= 0 Then Exit Sub
        If Konv.TxtVoInt(txtArt.Text) <= 0 Then Exit Sub
        With wCenGlava

            wPoraka = ""
            ' Copies the single record into the controls, turning "A" into optAkciski and "D" into
            ' a checked chkAktiven.
            If BazaTenokSMCenArtProd.PodigniCenGlava_1(txtArt.Text.Trim, wCenovnikID, wCenGlava, wPoraka) = True Then
                txtIDCen.Text = wCenGlava.SmCenArtProdId.ToString()
                txtImeCen.Text = wCenGlava.SmCenArtProd_Ime

                If wCenGlava.TipRedAkc = "A" Then
                    optAkciski.Checked = True
                Else
                    optRedoven.Checked = True
                End If
                If wCenGlava.Aktiven = "D" Then
                    chkAktiven.Checked = True
                Else
                    chkAktiven.Checked = False
                End If

                txtVaziOd.Value = wCenGlava.Vazi_Od
                txtVaziDo.Value = wCenGlava.Vazi_Do
                txtCenaProd.Text = wCenGlava.CenaProd.ToString("0.00##")
                txtCenID.Text = wCenGlava.SMCenArtProdGrupenId.ToString("0")
                ' Keeps the loaded record in bBeseGlava, marked as coming from the database, and
                ' then decides whether it may be edited.
                bBeseGlava = wCenGlava
                bBeseGlava.OdBaza = True
                Call VidiDaliMozeEdit()
            End If
        End With


    End Sub

    ''' <summary>
    ''' Tries the current row first and then row 1. If neither holds a record, the panel is reset.
    ''' Otherwise the mode becomes Browse with the header read-only.
    ''' </summary>
    Private Sub CistoBrowse()
        Call OdnovoGlava()
        If txtArt.Text.Trim <> "" Then
            PrikaziVoVert(lstCenDob.TekovnaRedica)
            If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                txtImeCen.Focus()
                bTekOperac = TekOperac.Browse
                SetDaliMozeEditOperac()
            Else
                PrikaziVoVert(1)
                If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                    txtImeCen.Focus()
                    bTekOperac = TekOperac.Browse
                    SetDaliMozeEditOperac()
                Else
                    OdnovoArt()
                End If

            End If
        Else
            OdnovoArt()
        End If

    End Sub


    Private Sub OdnovoArt()
        BlanPolinja()

    End Sub

    ''' <summary>
    ''' Always ends in Nedef, which makes the header read-only, while txtArt stays editable and
    ''' focused.
    ''' </summary>
    Private Sub AktivirajArt(ByVal wOdVlezVoMaska As Boolean)
        bTekOperac = TekOperac.Nedef
        SetDaliMozeEditOperac()

        txtArt.ReadOnly = False
        txtArt.Focus()

    End Sub

    ''' <summary>
    ''' Tabs 3 and 1 use their own routines. On the other tabs the option chosen in wNorrelorPosl
    ''' decides the IzvSMR call. The question is asked before the tab is checked, so tabs other than
    ''' 0 and 2 get "opc-neakt-panel" only after the choice.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikazOdKlasa()
        Dim sr As Integer
        Dim val1() As String
        Dim wCenart, wIdCen As String

        Dim wNorrelorPosl As Integer

        sr = MojTabCel.SelectedIndex
        If sr = 3 Then
            IzvrsiPrikaz_Otv()
            Exit Sub
        ElseIf sr = 1 Then
            IzvrsiPrikaz_Y()
            Exit Sub
        End If
        wNorrelorPosl = 1

        ReDim val1(2)
        val1(0) = resTek.GetStrRob("site-cen-art")
        val1(1) = resTek.GetStrRob("izbran-cen")
        val1(2) = resTek.GetStrRob("cen-site-art")

        ' wNorrelorPosl stays 1 (all lists of the article) when OpciiGrp returns False, and 0 means
        ' the choice was cancelled.
        If Izbor.OpciiGrp("p-pecati", val1, wNorrelorPosl) = True Then
            If wNorrelorPosl = 0 Then Exit Sub
        End If

        wCenart = ""
        If sr = 0 Then
            wCenart = txtWArt.Text.Trim
            wIdCen = lbltxtWIDCen.Text.Trim
        ElseIf sr = 2 Then
            wCenart = txtArt.Text.Trim
            wIdCen = txtIDCen.Text.Trim
        Else
            Msg.Kazi("opc-neakt-panel")
            Exit Sub
        End If

        ' Option 3 calls SMCenArtProdIndex without an article. Option 1 passes id 0 for the
        ' article. Any other nonzero option needs the selected id.
        If wNorrelorPosl = 3 Then
            Call IzvSMR.SMCenArtProdIndex("G", "")
        ElseIf wNorrelorPosl = 1 Then
            Call IzvSMR.SMCenArtProd("G", wCenart, 0)
        Else
            If wIdCen <> "" Then
                Call IzvSMR.SMCenArtProd("G", wCenart, Konv.TxtVoInt(wIdCen))
            Else
                Msg.Kazi("nedef-param-izv")
            End If
        End If

    End Sub

#End Region

#Region " Proverki Pred Az "


    ''' <summary>
    ''' Runs the checks in order, and the first one that fails returns False after its message.
    ''' Cen_ID_Zatvori is an output: it stays 0 unless an overlapping record can be closed.
    ''' </summary>
    Private Shared Function ProverkiPredAz(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava, _
                    ByVal wTekOperac As TekOperac, ByRef Cen_ID_Zatvori As Integer, _
                    ByVal wMarzaProc As Decimal, _
                    ByVal wNetoNabCena As Decimal) As Boolean
        Dim wVaziOd As Date
        Dim wImaPreklop As Integer
        Dim wImaZatvora As Integer
        Cen_ID_Zatvori = 0  'Ako n` zatvora nov = 0, inaku > 0
        With cGlavaDok
            ' A record that starts and ends on the same day is allowed.
            If .Vazi_Do < .Vazi_Od Then
                Msg.Kazi("vaznost-od-do-opseg")
                Return False
            End If

            If .CenaProd <= 0 Then
                Msg.Kazi("art-nema-prod-cena")
                Return False
            End If

            ' Msg.Norrelor asks for confirmation with Ne as the default. Answering no stops the
            ' save.
            If wNetoNabCena <= 0 Then
                If Msg.Norrelor("nema-nab-cena", DaNe.Ne, True) = False Then
                    Return False
                End If
            End If
            If DozvolenaMarza(wMarzaProc) = False Then
                '-----nevalidna MarzaPRoc
                If Msg.Norrelor("marza-von-opseg", DaNe.Ne, True) = False Then
                    Return False
                End If
            End If

            wVaziOd = DatVre.DatumNaServerot(True)

            ' The dates are compared with the server date. A new record may not end or start
            ' before it. A changed record only needs an end on or after it, so a start already in
            ' the past is kept.
            If wTekOperac = TekOperac.Nov Then
                '--- Ovoj zapis propusnat - opis vo zabeleski 11.077 ---
                If .Vazi_Do < wVaziOd Then
                    Msg.Kazi("nema-vns-star-datum")
                    Return False
                End If

                If .Vazi_Od < wVaziOd Then
                    Msg.Kazi("nema-vns-star-datum")
                    Return False
                End If

            ElseIf wTekOperac = TekOperac.Izmena Then
                If .Vazi_Do < wVaziOd Then
                    Msg.Kazi("nema-izm-star-datum")
                    Return False
                End If
            End If

            wImaPreklop = 0
            wImaZatvora = 0
            ' Overlaps block the save unless exactly one record is reported closable and
            ' MozeDaSeZatvoriCenDat returns its positive id. A failed ImaPreklopuvanje with no
            ' overlaps still ends in the message with ". 0".
            If BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, wImaPreklop, wImaZatvora) = False OrElse wImaPreklop > 0 Then
                If wImaPreklop > 0 AndAlso wImaZatvora = 1 Then 'znaci moze da se zatvori cenata so ednakov datum
                    Call BazaTenokSMCenArtProd.MozeDaSeZatvoriCenDat(cGlavaDok, wImaPreklop, Cen_ID_Zatvori)
                End If

                If Cen_ID_Zatvori <= 0 Then
                    Msg.Kazi("preklop-so-cenovnik", ". " + wImaPreklop.ToString)
                    Return False
                End If

            End If
            '---Proverki vo odnos na akcijata
            Dim Akc_K_rezultat As String
            Dim Akc_D_rezultat As String
            '---- A) Ako e akcijata proveri ------------!!!!
            If .TipRedAkc = "A" Then ' znaci e akcijata
                'a1) Ako se dodava cenovnik proveri (od baza) dali art vec se nao|a vo akcijata...
                If wTekOperac = TekOperac.Nov Then
                    If BazaTenokSMCenArtProd.Art_Dali_Veke_Vo_Akcijata(.Sifra_Art, .SMCenArtProdGrupenId, Akc_K_rezultat) = True Then
                        If Akc_K_rezultat = "D" Then

                            Msg.Kazi("art-veke-vo-akcijata")
                            Return False

                        End If
                    End If
                End If

                'a4) Proveri ja vaznosta podesi i edna vaznost za preostanati artikli(stavki)
                If BazaTenokSMCenArtProd.Obezbedi_Ista_Vaznost_Akcija(.SMCenArtProdGrupenId, .Vazi_Od, .Vazi_Do, Akc_D_rezultat) = True Then
                    If Akc_D_rezultat = "N" Then


                        Msg.Kazi("akc-nekoj-smenil-vaznost")
                        Return False
                    End If
                End If


            End If
        End With
        ' Reached only when every check passed or was confirmed.
        Return True
    End Function

#End Region

#Region " Provera ovjladuvac Da Ne "

    ''' <summary>
    ''' Editable only while the end date is on or after the server date. An end earlier than it,
    ''' even by one day, makes the record read-only.
    ''' </summary>
    Private Sub VidiDaliMozeEdit()
        bDaliMozeEdit = True
        If txtVaziDo.Value < DatVre.DatumNaServerot(True) Then
            bDaliMozeEdit = False

        End If
    End Sub


    ''' <summary>
    ''' Izmena and Nov make the header editable and Browse makes it read-only, each with its own
    ''' lblTekOperac text. Any other mode makes it read-only with an empty label.
    ''' </summary>
    Private Sub SetDaliMozeEditOperac()
        If bTekOperac = TekOperac.Izmena Then
            SetDaliMozeEdit(True)
            lblTekOperac.Text = resTek.GetStrRob("akc-odbaza")

        ElseIf bTekOperac = TekOperac.Nov Then
            SetDaliMozeEdit(True)
            lblTekOperac.Text = resTek.GetStrRob("akc-nov")

        ElseIf bTekOperac = TekOperac.Browse Then
            SetDaliMozeEdit(False)
            lblTekOperac.Text = resTek.GetStrRob("akc-listanje")


        Else
            SetDaliMozeEdit(False)
            lblTekOperac.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' This also overwrites bDaliMozeEdit, so Browse sets it False until PrikaziVoVert recomputes
    ''' it.
    ''' </summary>
    Private Sub SetDaliMozeEdit(ByVal wMozeEdit As Boolean)

        bDaliMozeEdit = wMozeEdit

        PostaviReadOnlyGlava(Not bDaliMozeEdit)


    End Sub

    ''' <summary>
    ''' Start and end dates earlier than bDenesNaServerot stay disabled even in edit mode. Both
    ''' group boxes and their labels and buttons take the edit or background colour.
    ''' </summary>
    Private Sub PostaviReadOnlyGlava(ByVal wReadOnly As Boolean)


        txtImeCen.ReadOnly = wReadOnly
        optRedoven.Enabled = Not wReadOnly
        optAkciski.Enabled = Not wReadOnly
        chkAktiven.Enabled = Not wReadOnly
        If txtVaziOd.Value < bDenesNaServerot Then
            txtVaziOd.Enabled = False
        Else
            txtVaziOd.Enabled = Not wReadOnly
        End If

        If txtVaziDo.Value < bDenesNaServerot Then

            txtVaziDo.Enabled = False
        Else
            txtVaziDo.Enabled = Not wReadOnly

        End If


        If wReadOnly Then
            grboxTek.BackColor = BojaPozadina
        Else

            grboxTek.BackColor = BojaEdit
        End If

        GeneralnoOboiLbl(Me.grboxTek, grboxTek.BackColor)


        txtCenaProd.ReadOnly = wReadOnly '-- Cena

        txtCenID.ReadOnly = wReadOnly ' Cenovnik id


        grboxUslovi.BackColor = grboxTek.BackColor
        GeneralnoOboiLbl(Me.grboxUslovi, grboxTek.BackColor)

    End Sub


    ''' <summary>
    ''' Only Nov and Izmena have a pending record to offer for saving. Saving goes through
    ''' IzvrsiObrabotka, so it dispatches on the selected tab.
    ''' </summary>
    Private Sub PrasajSrediPotvrda()
        If bTekOperac = TekOperac.Izmena Then
            PrasajPriIzm()
        ElseIf bTekOperac = TekOperac.Nov Then
            PrasajPriNov()
        End If
    End Sub

    Private Sub PrasajPriNov()

        ' An empty name is treated as nothing entered, and no question is asked.
        If txtImeCen.Text.Trim = "" Then Exit Sub

        If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) Then
            Me.IzvrsiObrabotka()
        End If
    End Sub


    Private Sub PrasajPriIzm()
        ' A record that cannot be edited is not offered for saving.
        If bDaliMozeEdit = False Then Exit Sub
        If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) Then
            Me.IzvrsiObrabotka()
        End If
    End Sub


    'Extenzija od osnovnata: 
    'za da se ojde vo edit mode sekogas se zema ovaa boja,
    ' ... ja zema default vo slucaj da ne sme vo edit mode (nema konflikt)

    Protected Overrides Function BojaPozadinaAktuelna() As System.Drawing.Color
        ' The edit colour applies on tab 2 while bTekOperac is Nov or Izmena, and on tab 3 while
        ' bTekOperac_OTV is. Every other case uses BojaPozadinaObr.
        If bTekOperac = TekOperac.Izmena OrElse bTekOperac = TekOperac.Nov Then
            If MojTabCel.SelectedIndex = 2 Then
                Return BojaEdit
            End If
        End If
        If bTekOperac_OTV = TekOperac.Izmena OrElse bTekOperac_OTV = TekOperac.Nov Then
            If MojTabCel.SelectedIndex = 3 Then
                Return BojaEdit
            End If
        End If

        Return BojaPozadinaObr
    End Function

    ''' <summary>
    ''' Descends into nested GroupBox controls and colours only Label and Button controls. The check
    ''' compares exact type names, so subclasses of these controls keep their colour.
    ''' </summary>
    Private Sub GeneralnoOboiLbl(ByVal MojContainer As Control, ByVal wBoja As Color)
        Dim ctrl As Control
        Dim klasa As String

        For Each ctrl In MojContainer.Controls

            klasa = ctrl.GetType.Name

            If klasa = "GroupBox" Then
                GeneralnoOboiLbl(ctrl, wBoja)

            ElseIf klasa = "Label" OrElse klasa = "Button" Then
                ctrl.BackColor = wBoja
            End If


        Next
    End Sub

    ''' <summary>
    ''' Refused whenever bSifraOdnadvor holds a code.
    ''' </summary>
    Protected Overrides Function DaliMozePak() As Boolean

        If bSifraOdnadvor <> "" Then
            Return False
        End If

        Return True

    End Function

#End Region


End Class
