' Maintains one article's sale-price headers and routes the shared save, cancel and print actions
' to the handler for the selected tab. Validating txtArt loads every header of that article into
' lstCenDob through ProbajPopolniCen, and PrikaziVoVert copies one list row into the edit mask.
' The new, edit and browse buttons set bTekOperac, and SetDaliMozeEditOperac turns that value into
' bDaliMozeEdit and the mask's read-only state. A save runs IzvrsiObrabotka, then CistaObrab,
' which checks the header with ProverkiPredAz and writes it in one SqlTransaction, first closing
' an overlapping header when that is allowed. The Enter handlers keep three bGridAktiven flags,
' which MozePreviewNavig reads to block list navigation while a grid cell editor has focus.
Imports System.Data.SqlClient

Partial Public Class ObrSMCenArtProdGen
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Sets the form's layout at load, lining the three group boxes up with lstCenDob, and then
    ''' calls AktivirajArt, so the form opens in the Nedef operation with a read-only mask and the
    ''' focus on the article field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = 1080
        grboxOsn.Left = lstCenDob.Left
        grboxTek.Left = lstCenDob.Left
        grboxUslovi.Left = lstCenDob.Left

        EscapeZatvoriForma = False
        TekstPoraki.Visible = False
        MojTabCel.Top = MojTabCel.Top - 10

        GolemoImeVidlivo(False)

        CistoPrikaziArt_W()
        AktivirajArt(True)
        CistoFokus_Art_W()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Clears all three grid flags, so that MozePreviewNavig allows navigation while an ordinary
    ''' field has the focus; DodajHandleri attaches this handler to most controls.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktivenX = False
        bGridAktivenY = False
        bGridAktivenCenDob = False

    End Sub

    ''' <summary>
    ''' Each of these three Enter handlers sets exactly one grid flag and clears the other two, so
    ''' the flags record which list's cell editor was entered last.
    ''' </summary>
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

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Private Function OdiVoNovRedCenDob(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns False while any bGridAktiven flag is set, which happens after the focus enters a
    ''' cell editor of the X, Y or CenDob list, and returns True once an ordinary field clears the
    ''' flags.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktivenY = True Or bGridAktivenX = True Or bGridAktivenCenDob = True Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Attaches Pole_Enter to plain fields, buttons and options, and attaches the grid-specific
    ''' handlers to the cell editors of each list, so every focus change keeps the grid flags
    ''' current.
    ''' </summary>
    Private Sub DodajHandleri()

        '-------------------W tab (odnos art, jazik cena) --------------------------
        AddHandler txtWArt.Enter, AddressOf Pole_Enter

        '-----------------GLAVA-------------------
        AddHandler txtWVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtWVaziDo.Enter, AddressOf Pole_Enter

        AddHandler txtWNovaCenaProd.Enter, AddressOf Pole_Enter
        AddHandler txtWNovaMarzaProc.Enter, AddressOf Pole_Enter

        '-----------------------------------------------------------------------------

        '-------------------Y tab (Izbor na cenovnici za vreme) --------------------------
        AddHandler txtYVaziOd.Enter, AddressOf Pole_Enter

        AddHandler txtYVaziDo.Enter, AddressOf Pole_Enter

        AddHandler txtYDefDatNabC.Enter, AddressOf Pole_Enter

        '-----------------LISTA-------------------
        AddHandler txtYImeArt.Enter, AddressOf Pole_EnterY
        AddHandler txtYNamalProc.Enter, AddressOf Pole_EnterY
        AddHandler txtYNovaCena.Enter, AddressOf Pole_EnterY
        '-----------------------------------------------------------------------------

        '-------------------X tab (Tip cenovnik) --------------------------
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

        AddHandler txtVaziOd_OTV.Enter, AddressOf Pole_Enter

        AddHandler txtVaziDo_OTV.Enter, AddressOf Pole_Enter

        AddHandler txtImeAkcCen_OTV.Enter, AddressOf Pole_Enter

        '-----------------------------------------------------------------------------

        '-----------------LISTA-------------------
        AddHandler txtZgolProcX.Enter, AddressOf Pole_EnterX

        ' Like txtZgolProcX, these X list cell editors mark the X grid as active.
        AddHandler txtNabRX.Enter, AddressOf Pole_EnterX

        AddHandler txtMarzaX.Enter, AddressOf Pole_EnterX

        AddHandler txtCenaRX.Enter, AddressOf Pole_EnterX
        '-----------------------------------------------------------------------------


        '-------------------Gore, edit maska za evidencija na cenovnik --------------------------
        AddHandler txtArt.Enter, AddressOf Pole_Enter
        AddHandler txtImeCen.Enter, AddressOf Pole_Enter

        AddHandler txtVaziOd.Enter, AddressOf Pole_Enter

        AddHandler txtVaziDo.Enter, AddressOf Pole_Enter

        AddHandler chkAktiven.Enter, AddressOf Pole_Enter

        AddHandler optRedoven.Enter, AddressOf Pole_Enter

        AddHandler optAkciski.Enter, AddressOf Pole_Enter

        AddHandler txtCenaProd.Enter, AddressOf Pole_Enter

        AddHandler txtCenID.Enter, AddressOf Pole_Enter

        'cen dob
        AddHandler txtId1.Enter, AddressOf Pole_EnterCenDob
        ' These and txtId1 are the cell editors of lstCenDob, so entering any of them marks the
        ' CenDob grid as active.
        AddHandler txtIme1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtCenaProd1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziOd1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziDo1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtCenId1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRedAkc1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtAktiven1.Enter, AddressOf Pole_EnterCenDob

    End Sub

    ''' <summary>
    ''' Tabs 0, 1 and 3 hand the save to their own routines. Tab 2 does so only when SmProdGrupna is
    ''' "D". In every other case, for example tab 2 with SmProdGrupna "N", control falls through to
    ''' the save of the header mask below.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Select Case MojTabCel.SelectedIndex
            Case 1
                Call Obraboti_Y()
                Exit Sub
            Case 0
                Call Obraboti_W()
                Exit Sub
            Case 2 'X tab * grupna promeniva mnogu art
                If SmProdGrupna = "D" Then
                    Call Obraboti_X()
                    Exit Sub
                End If

            Case 3 'OTVORENA AKCIJA
                Call Obraboti_OTV()
                Exit Sub
        End Select

        If txtArt.Text.Trim = "" Then Exit Sub 'ako nema, nema sto da se obraboti

        ' In Browse or Nedef nothing is being entered, so the user gets a message and the mask and
        ' list are reset.
        If Me.bTekOperac = TekOperac.Browse OrElse Me.bTekOperac = TekOperac.Nedef Then
            Call Msg.Kazi("nema-promeni")
            Call BlanPolinja()
            Exit Sub
        End If

        ' The button stays disabled while CistaObrab runs. BlanPolinja then runs whatever
        ' CistaObrab's outcome, so after a save the form always returns to the article field.
        Me.cmdObrabotka.Enabled = False
        Call CistaObrab()
        Me.cmdObrabotka.Enabled = True

        Me.BlanPolinja()

    End Sub

    ''' <summary>
    ''' Builds a header record from the mask, checks it, and inside one transaction closes any
    ''' overlapping header before it inserts or updates this one. The close and the write therefore
    ''' commit or roll back together.
    ''' </summary>
    Private Sub CistaObrab()
        Dim CenSO As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim TransObr As SqlTransaction
        Dim Cen_ID_Zatvori As Integer
        Dim strError As String = ""

        ' bDaliMozeEdit comes from SetDaliMozeEdit or VidiDaliMozeEdit and is False in Browse, in
        ' Nedef, and for a loaded header whose Vazi_Do is before the server date.
        If bDaliMozeEdit = False Then
            Msg.Kazi("vnes-pod-nedozvolen")
            Exit Sub
        End If

        With CenSO
            ' An id above zero later selects IzmeniCenGlava (update) rather than ZacuvajCenGlava
            ' (insert).
            .SmCenArtProdId = Konv.TxtVoInt(txtIDCen.Text)
            .Sifra_Art = txtArt.Text.Trim
            .SmCenArtProd_Ime = txtImeCen.Text.Trim
            .Vazi_Od = txtVaziOd.Value
            .Vazi_Do = txtVaziDo.Value

            ' The option buttons and check box are stored as single-letter flags: "A" or "R" for
            ' the type and "D" or "N" for active.
            If optAkciski.Checked = True Then
                .TipRedAkc = "A"
            Else
                .TipRedAkc = "R"
            End If

            If chkAktiven.Checked = True Then
                .Aktiven = "D"
            Else
                .Aktiven = "N"
            End If

            .CenaProd = Konv.TxtVoDec(txtCenaProd.Text)
            .SMCenArtProdGrupenId = Konv.TxtVoInt(txtCenID.Text)

            .DatumNabC = Date.Today 'datumot go stavame pri zacuvuvanje

        End With

        ' The margin and net purchase price are passed as 0, so ProverkiPredAz always asks the
        ' nema-nab-cena question for this mask. Cen_ID_Zatvori comes back above zero only when an
        ' overlapping header may be closed.
        If ProverkiPredAz(CenSO, Me.bTekOperac, Cen_ID_Zatvori, 0, 0) = False Then Exit Sub

        Try
            TransObr = cn.BeginTransaction

            'Zatvori go postoeckiot cenovnik na den pred novata vaznost
            Dim bSucc As Boolean = True
            ' The overlapping header is ended on the day before the new start. For example, a new
            ' Vazi_Od of the 10th closes the old header on the 9th, so the two periods touch
            ' without overlapping.
            If Cen_ID_Zatvori > 0 Then
                bSucc = BazaTenokSMCenArtProd.ZatvoriCenDoDatum(Cen_ID_Zatvori, CenSO.Sifra_Art, CenSO.Vazi_Od.AddDays(-1), TransObr, strError)
            End If

            If bSucc = True Then
                If CenSO.SmCenArtProdId > 0 Then
                    bSucc = BazaTenokSMCenArtProd.IzmeniCenGlava(CenSO, TransObr, strError)
                Else
                    bSucc = BazaTenokSMCenArtProd.ZacuvajCenGlava(CenSO, TransObr, strError)
                End If
            End If


            ' After a rollback a message appears only when the data layer filled strError, and
            ' ProveriPopolnetost is not called.
            If bSucc = False Then
                TransObr.Rollback()

                If strError <> "" Then
                    MsgBox(strError)
                    Exit Sub
                End If
            Else
                ' ProveriPopolnetost runs only after the commit, so it sees the saved header.
                TransObr.Commit()
                Call ProveriPopolnetost(CenSO.Sifra_Art)
            End If

        Catch ex As Exception
            ' The rollback sits in its own Try, so a failing rollback, for example on a
            ' transaction that never began, does not hide the original exception message shown
            ' below.
            Try
                TransObr.Rollback()
            Catch ex2 As Exception

            End Try

            If strError <> "" Then
                MsgBox(strError)
            End If

            MsgBox(ex.Message)
            Exit Sub


        End Try

    End Sub


    ''' <summary>
    ''' Cancels the current entry of the selected tab. Tab 0 also clears the W article code and name
    ''' before Odnovo_W, and tab 2 resets this mask unless grouped editing (SmProdGrupna "D") is on.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        'prasanje dali da se ponisti promenata
        Select Case Me.MojTabCel.SelectedIndex
            Case 0
                txtWArt.Text = ""
                lblWImeArt.Text = ""
                Call Odnovo_W(True)
            Case 1
                Call Odnovo_Y(True)
            Case 2 'X tab * Grupna promenva mnogu art
                If SmProdGrupna = "D" Then
                    Call Odnovo_X(True)
                Else
                    Call BlanPolinja()
                End If
            Case 3
                Call Odnovo_OTV(True)
            Case Else
                Call BlanPolinja()
        End Select
    End Sub


    ''' <summary>
    ''' Returns the header part of the form to its starting state: a list with one blank row, an
    ''' empty mask with default values, and the Nedef operation with the focus on txtArt.
    ''' </summary>
    Private Sub BlanPolinja()

        Call ListiOdnovo()
        Call OdnovoGlava()
        Call AktivirajArt(False)

    End Sub

    ''' <summary>
    ''' Defaults for a new header are a regular, active price valid from today to MaxDatCen.
    ''' Clearing bImaPromena and bBeseGlava.OdBaza marks the mask as unchanged and not loaded from
    ''' the database.
    ''' </summary>
    Private Sub OdnovoGlava()

        txtIDCen.Text = ""
        txtImeCen.Text = ""
        optRedoven.Checked = True
        chkAktiven.Checked = True
        txtVaziOd.Value = Date.Today
        txtVaziDo.Value = MaxDatCen()
        txtCenaProd.Text = ""

        txtCenID.Text = ""

        bImaPromena = False
        bBeseGlava.OdBaza = False


    End Sub

    ''' <summary>
    ''' Empties lstCenDob and leaves a single blank row, with the redraw wrapped in PocniCrtanje and
    ''' ZavrsiCrtanjeBezFokus so the list does not take the focus.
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
    ''' After a confirmed save the form goes back to article entry in the Nedef operation.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        'po zacuvuvanje aktiviraj Art
        Call AktivirajArt(False)
    End Sub


    ''' <summary>
    ''' Gives the default open-ended Vazi_Do used for new headers.
    ''' </summary>
    Private Function MaxDatCen() As Date
        Return DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
    End Function

    ''' <summary>
    ''' A non-empty article code loads its headers, switches to Browse and shows the first list row.
    ''' An empty code only clears the article name.
    ''' </summary>
    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtArt.Validated

        Dim wSifArt As String = txtArt.Text.Trim

        If wSifArt = "" Then
            lblImeArt.Text = ""
            Exit Sub
        Else
            txtArt.ReadOnly = False
        End If

        Call ProbajPopolniCen(wSifArt)


        bTekOperac = TekOperac.Browse
        Call SetDaliMozeEditOperac()
        Call PrikaziVoVert(1)
    End Sub

    ''' <summary>
    ''' Both date handlers move a date before the server's today forward to today, so a start typed
    ''' as yesterday becomes today.
    ''' </summary>
    Private Sub txtVaziOd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtVaziOd.Validated
        If txtVaziOd.Value < bDenesNaServerot Then txtVaziOd.Value = bDenesNaServerot
    End Sub

    Private Sub txtVaziDo_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtVaziDo.Validated
        If txtVaziDo.Value < bDenesNaServerot Then txtVaziDo.Value = bDenesNaServerot
    End Sub


    ''' <summary>
    ''' Fills lstCenDob with one row for each header of the article, in nine columns: column 0
    ''' blank, then id, name, price, dates, type, active flag and group id. A blank row is always
    ''' appended at the end, so a failed load or an article with no headers leaves just that row.
    ''' </summary>
    Private Sub ProbajPopolniCen(ByVal wSifArt As String)

        Dim KojGlava() As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim Bro As Integer
        Dim I As Integer
        Dim WNizaVred() As String

        Dim StrError As String
        Dim bFok As Boolean


        With lstCenDob
            .PocniCrtanje()
            .BrisiLista()

            StrError = ""
            bFok = False

            If BazaTenokSMCenArtProd.PodigniCenGlava(wSifArt, KojGlava, StrError) = True Then
                If Not KojGlava Is Nothing Then
                    Bro = KojGlava.Length - 1
                    For I = 0 To Bro
                        ReDim WNizaVred(8)
                        WNizaVred(0) = ""
                        WNizaVred(1) = (KojGlava(I).SmCenArtProdId.ToString("0"))
                        WNizaVred(2) = KojGlava(I).SmCenArtProd_Ime
                        ' "0.00##" keeps two to four decimals, so 12.5 shows as "12.50" and
                        ' 12.34567 as "12.3457".
                        WNizaVred(3) = KojGlava(I).CenaProd.ToString("0.00##")
                        WNizaVred(4) = KojGlava(I).Vazi_Od.ToShortDateString
                        WNizaVred(5) = KojGlava(I).Vazi_Do.ToShortDateString
                        WNizaVred(6) = KojGlava(I).TipRedAkc
                        WNizaVred(7) = KojGlava(I).Aktiven

                        WNizaVred(8) = KojGlava(I).SMCenArtProdGrupenId.ToString("0")

                        .DodajRedica(WNizaVred)
                    Next
                End If
            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

    End Sub

    ''' <summary>
    ''' wRedica is 1-based and must lie from 1 to BrojNaRedici, or the mask is left untouched. The
    ''' mask is cleared first and then filled only when the row's cendobid is above zero and txtArt
    ''' converts to a positive integer, so the trailing blank row leaves an empty mask.
    ''' </summary>
    Private Sub PrikaziVoVert(ByVal wRedica As Integer)

        'Data od lista prakja vo maskata

        Dim wCenIDNaRedica As Integer

        If wRedica <= 0 OrElse wRedica > lstCenDob.BrojNaRedici Then
            Exit Sub
        End If
        bImaPromena = False
        bBeseGlava.OdBaza = False

        wCenIDNaRedica = Konv.TxtVoInt(lstCenDob.Pole("cendobid", wRedica))

        Call OdnovoGlava()

        If (wCenIDNaRedica > 0) AndAlso (Konv.TxtVoInt(txtArt.Text) > 0) Then
            Dim GlSO As BazaTenokSMCenArtProd.SMCenArtProdGlava
            Dim StrError As String

            StrError = ""
            If BazaTenokSMCenArtProd.PodigniCenGlava_1(txtArt.Text.Trim, wCenIDNaRedica, GlSO, StrError) = True Then

                txtIDCen.Text = GlSO.SmCenArtProdId.ToString

                txtImeCen.Text = GlSO.SmCenArtProd_Ime

                If GlSO.TipRedAkc = "A" Then
                    optAkciski.Checked = True
                Else
                    optRedoven.Checked = True
                End If

                If GlSO.Aktiven = "D" Then
                    chkAktiven.Checked = True
                Else
                    chkAktiven.Checked = False
                End If

                txtVaziOd.Value = GlSO.Vazi_Od
                txtVaziDo.Value = GlSO.Vazi_Do

                txtCenaProd.Text = GlSO.CenaProd.ToString("0.00##")
                txtCenID.Text = GlSO.SMCenArtProdGrupenId.ToString("0")

                ' bBeseGlava keeps the header as loaded, with OdBaza True marking that it came
                ' from the database.
                bBeseGlava = GlSO
                bBeseGlava.OdBaza = True

                ' Only a header loaded from the database gets its editability recomputed here;
                ' otherwise bDaliMozeEdit keeps its previous value.
                Call VidiDaliMozeEdit()

            End If

        End If

    End Sub


    ''' <summary>
    ''' The list reports a 0-based row, hence the +1 for PrikaziVoVert. Rows follow the cursor only
    ''' in Browse, so a header being entered or edited is not overwritten by moving through the
    ''' list.
    ''' </summary>
    Private Sub lstCenDob_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstCenDob.VoNovaRedica

        If bTekOperac = TekOperac.Browse Then
            Call PrikaziVoVert(Kojaredica + 1)
        End If


    End Sub

    ''' <summary>
    ''' Offers to save any pending entry, clears the mask and enters the Nov operation when an
    ''' article is selected; without an article the form resets.
    ''' </summary>
    Private Sub cmdNovCen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNovCen.Click

        Call PrasajSrediPotvrda()

        Call OdnovoGlava()

        If txtArt.Text.Trim <> "" Then
            txtImeCen.Focus()

            bTekOperac = TekOperac.Nov
            Call SetDaliMozeEditOperac()
        Else
            Call OdnovoArt()
        End If

    End Sub


    ''' <summary>
    ''' Loads the current list row and enters Izmena only for an existing header. The bDaliMozeEdit
    ''' check must come before SetDaliMozeEditOperac, which sets it back to True for Izmena; this
    ''' check is what blocks editing of a header that has already expired.
    ''' </summary>
    Private Sub cmdEditCen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditCen.Click
        Call PrasajSrediPotvrda() 'prasanje dali da se sredi
        If txtArt.Text.Trim <> "" Then
            Call PrikaziVoVert(lstCenDob.TekovnaRedica) 'Tekovniot zapis od listata, ja aktivira edit maskata
            If Konv.TxtVoInt(txtIDCen.Text) > 0 Then

                If bDaliMozeEdit = False Then
                    Call Msg.Kazi("vnes-pod-nedozvolen")
                    Call CistoBrowse()
                    Exit Sub
                End If

                txtImeCen.Focus()
                bTekOperac = TekOperac.Izmena

                Call SetDaliMozeEditOperac()
            Else
                Call CistoBrowse()
            End If
        Else
            Call OdnovoArt()
        End If

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Call PrasajSrediPotvrda() 'prasanje dali da se sredi
        Call CistoBrowse()
    End Sub

    ''' <summary>
    ''' Shows the current list row in Browse. If that row holds no header, for example the trailing
    ''' blank row, it falls back to row 1, and if that is empty too the form resets to article
    ''' entry.
    ''' </summary>
    Private Sub CistoBrowse()
        '1-Gi cistam labelite maska + lista
        Call OdnovoGlava()

        If txtArt.Text.Trim <> "" Then

            Call PrikaziVoVert(lstCenDob.TekovnaRedica)

            If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                txtImeCen.Focus()
                bTekOperac = TekOperac.Browse

                Call SetDaliMozeEditOperac()
            Else
                Call PrikaziVoVert(1)
                If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                    txtImeCen.Focus()
                    bTekOperac = TekOperac.Browse

                    Call SetDaliMozeEditOperac()
                Else
                    Call OdnovoArt()
                End If

            End If
        Else
            Call OdnovoArt()
        End If


    End Sub

    Private Sub OdnovoArt()
        Call BlanPolinja()
    End Sub

    ''' <summary>
    ''' Sets the operation to Nedef, which makes the mask read-only through SetDaliMozeEditOperac,
    ''' and reopens the article field for input.
    ''' </summary>
    Private Sub AktivirajArt(ByVal wOdVlezVoMaska As Boolean)

        bTekOperac = TekOperac.Nedef
        Call SetDaliMozeEditOperac()

        txtArt.ReadOnly = False
        txtArt.Focus()

    End Sub


    ''' <summary>
    ''' Tabs 3 and 1 print through their own routines. For the other tabs the user picks one of
    ''' three reports first, and only then is the tab checked, so tab 2 with no selected article
    ''' still reaches the report call with an empty code.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikazOdKlasa()

        Select Case Me.MojTabCel.SelectedIndex

            Case 3
                Call IzvrsiPrikaz_Otv()
                Exit Sub

            Case 1
                Call IzvrsiPrikaz_Y()
                Exit Sub

        End Select

        Dim TekArt As String
        Dim sIzbranaCen As String

        Dim brOpc As Integer = 1
        Dim opcStr() As String = New String() {resTek.GetStrRob("site-cen-art"), _
                                                resTek.GetStrRob("izbran-cen"), _
                                                resTek.GetStrRob("cen-site-art")}

        ' When OpciiGrp returns True with brOpc 0, nothing is printed.
        If Izbor.OpciiGrp("p-pecati", opcStr, brOpc) = True AndAlso brOpc = 0 Then Exit Sub


        TekArt = ""


        If Me.MojTabCel.SelectedIndex = 0 Then
            TekArt = txtWArt.Text.Trim
            sIzbranaCen = lbltxtWIDCen.Text.Trim
        ElseIf Me.MojTabCel.SelectedIndex = 2 Then
            TekArt = txtArt.Text.Trim
            sIzbranaCen = txtIDCen.Text.Trim
        Else
            Msg.Kazi("opc-neakt-panel")
            Exit Sub
        End If

        ' Option 3 prints the index over all articles, option 1 prints every header of TekArt (id
        ' 0), and any other choice needs a selected header id.
        If brOpc = 3 Then
            Call IzvSMR.SMCenArtProdIndex("G", "")
        ElseIf brOpc = 1 Then
            Call IzvSMR.SMCenArtProd("G", TekArt, 0)
        Else
            If (sIzbranaCen <> "") Then
                Call IzvSMR.SMCenArtProd("G", TekArt, Konv.TxtVoInt(sIzbranaCen))
            Else
                Call Msg.Kazi("nedef-param-izv")
                Exit Sub
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs the checks in order, and each hard failure shows a message and returns False. The
    ''' Norrelor questions let the user continue past a missing purchase price or an out-of-range
    ''' margin. Cen_ID_Zatvori is reset to 0 and set only in the overlap branch.
    ''' </summary>
    Private Shared Function ProverkiPredAz(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava, ByVal wTekOperac As TekOperac, ByRef Cen_ID_Zatvori As Integer, ByVal wMarzaProc As Decimal, ByVal wNetoNabCena As Decimal) As Boolean
        Dim pCenID As Integer
        Dim pPostoiPreklop As Integer

        Cen_ID_Zatvori = 0

        ' Equal dates pass, so a header may be valid for a single day.
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If

        If cGlavaDok.CenaProd <= 0 Then
            Msg.Kazi("art-nema-prod-cena")
            Return False
        End If

        If wNetoNabCena <= 0 AndAlso Msg.Norrelor("nema-nab-cena", DaNe.Ne, True) = False Then
            Return False
        End If

        If DozvolenaMarza(wMarzaProc) = False AndAlso Msg.Norrelor("marza-von-opseg", DaNe.Ne, True) = False Then
            Return False
        End If

        Dim wDatum As Date


        wDatum = DatVre.DatumNaServerot(True)


        ' A new header must start and end on or after the server date, while an edit only needs
        ' Vazi_Do on or after it. For example, with today the 10th, editing a header valid from
        ' the 1st to the 20th passes, but one valid from the 1st to the 5th fails.
        If wTekOperac = TekOperac.Nov Then
            If cGlavaDok.Vazi_Do < wDatum OrElse cGlavaDok.Vazi_Od < wDatum Then
                Msg.Kazi("nema-vns-star-datum")
                Return False
            End If

        ElseIf wTekOperac = TekOperac.Izmena Then
            If cGlavaDok.Vazi_Do < wDatum Then
                Msg.Kazi("nema-izm-star-datum")
                Return False
            End If
        End If

        pCenID = 0
        pPostoiPreklop = 0

        ' A False result from ImaPreklopuvanje, or a conflicting header id, counts as an overlap.
        ' Only when pPostoiPreklop is 1 is MozeDaSeZatvoriCenDat asked for a header to close. If
        ' none is returned, the save is refused and the conflicting id is shown.
        If BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, pCenID, pPostoiPreklop) = False OrElse pCenID > 0 Then

            If pCenID > 0 AndAlso pPostoiPreklop = 1 Then
                Call BazaTenokSMCenArtProd.MozeDaSeZatvoriCenDat(cGlavaDok, pCenID, Cen_ID_Zatvori)
            End If

            If Cen_ID_Zatvori <= 0 Then
                Msg.Kazi("preklop-so-cenovnik", ". " & pCenID.ToString)
                Return False
            End If

        End If

        Dim wArtPostoiVoAkcija As String
        Dim StrElPorAkcPost As String

        ' For a promotional header, a new entry is refused when the article is already in the
        ' group. Any save is refused when the group's validity no longer matches. Either check
        ' rejects only on its "D" or "N" answer, so a lookup that returns False lets the save
        ' continue.
        If cGlavaDok.TipRedAkc = "A" Then

            If wTekOperac = TekOperac.Nov Then

                'dali e ova veke vo akcijata

                If BazaTenokSMCenArtProd.Art_Dali_Veke_Vo_Akcijata(cGlavaDok.Sifra_Art, cGlavaDok.SMCenArtProdGrupenId, wArtPostoiVoAkcija) = True Then
                    If wArtPostoiVoAkcija = "D" Then
                        Msg.Kazi("art-veke-vo-akcijata")
                        Return False
                    End If
                End If
            End If

            'dali nekoj vo grupa ja smenil vaznosta za akcija
            If BazaTenokSMCenArtProd.Obezbedi_Ista_Vaznost_Akcija(cGlavaDok.SMCenArtProdGrupenId, cGlavaDok.Vazi_Od, _
                cGlavaDok.Vazi_Do, StrElPorAkcPost) Then

                If StrElPorAkcPost = "N" Then
                    Msg.Kazi("akc-nekoj-smenil-vaznost")
                    Return False
                End If

            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' A loaded header stays editable while its Vazi_Do is not before the server date.
    ''' </summary>
    Private Sub VidiDaliMozeEdit()

        bDaliMozeEdit = True

        If txtVaziDo.Value < DatVre.DatumNaServerot(True) Then
            bDaliMozeEdit = False
        End If

    End Sub

    ''' <summary>
    ''' Maps the operation to editability and its label: Izmena and Nov make the mask editable,
    ''' while Browse and any other value make it read-only, and any other value also leaves the
    ''' label empty.
    ''' </summary>
    Private Sub SetDaliMozeEditOperac()

        If bTekOperac = TekOperac.Izmena Then
            Call SetDaliMozeEdit(True)
            lblTekOperac.Text = resTek.GetStrRob("akc-odbaza")

        ElseIf bTekOperac = TekOperac.Nov Then
            Call SetDaliMozeEdit(True)
            lblTekOperac.Text = resTek.GetStrRob("akc-nov")

        ElseIf bTekOperac = TekOperac.Browse Then
            Call SetDaliMozeEdit(False)
            lblTekOperac.Text = resTek.GetStrRob("akc-listanje")
        Else
            Call SetDaliMozeEdit(False)
            lblTekOperac.Text = ""
        End If

    End Sub

    Private Sub SetDaliMozeEdit(ByVal wMozeEdit As Boolean)

        bDaliMozeEdit = wMozeEdit
        Call PostaviReadOnlyGlava(Not bDaliMozeEdit)

    End Sub


    ''' <summary>
    ''' A date with a value before the server's today stays disabled even in edit mode, so the past
    ''' start of a running header cannot be moved. The background color of grboxTek is also copied
    ''' to grboxUslovi and to the labels and buttons inside both.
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

        If wReadOnly = True Then
            grboxTek.BackColor = BojaPozadina()
        Else
            grboxTek.BackColor = BojaEdit
        End If

        Call GeneralnoOboiLbl(grboxTek, grboxTek.BackColor)

        txtCenaProd.ReadOnly = wReadOnly
        txtCenID.ReadOnly = wReadOnly

        grboxUslovi.BackColor = grboxTek.BackColor
        Call GeneralnoOboiLbl(grboxUslovi, grboxTek.BackColor)

    End Sub

    ''' <summary>
    ''' Before the user switches operation, a pending new entry or edit can be saved. The save goes
    ''' through IzvrsiObrabotka, so the selected tab decides which data is saved.
    ''' </summary>
    Private Sub PrasajSrediPotvrda()


        If BTekOperac = TekOperac.Izmena Then
            'prasanje dali da se sredi
            Call PrasajPriIzm()
        ElseIf BTekOperac = TekOperac.Nov Then
            'prasanje dali da se sredi
            Call PrasajPriNov()

        End If

    End Sub

    ''' <summary>
    ''' The question is asked only when a name has been typed, so an untouched new mask is dropped
    ''' silently.
    ''' </summary>
    Private Sub PrasajPriNov()

        If txtImeCen.Text.Trim <> "" Then
            If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) = True Then
                Call IzvrsiObrabotka()
            End If
        End If

    End Sub

    ''' <summary>
    ''' An edit that is not allowed is dropped without asking.
    ''' </summary>
    Private Sub PrasajPriIzm()
        'prasanje dali da se sredi
        If bDaliMozeEdit = False Then Exit Sub

        If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) = True Then
            Call IzvrsiObrabotka()
        End If
    End Sub

    ''' <summary>
    ''' The edit color is returned for tab 2 while the header operation is Nov or Izmena, and for
    ''' tab 3 while bTekOperac_OTV is; every other case uses BojaPozadinaObr.
    ''' </summary>
    Protected Overrides Function BojaPozadinaAktuelna() As System.Drawing.Color

        'BojaPozadina vo zavisnost od operacija / TabIndex

        If BTekOperac = TekOperac.Izmena OrElse BTekOperac = TekOperac.Nov Then
            Select Case Me.MojTabCel.SelectedIndex
                Case 2 'Gi osvezuva samo boite na edit kontrolite
                    Return BojaEdit
            End Select
        End If
            If bTekOperac_OTV = TekOperac.Izmena OrElse bTekOperac_OTV = TekOperac.Nov Then
                Select Case Me.MojTabCel.SelectedIndex
                    Case 3
                        Return BojaEdit
                End Select
            End If

        Return BojaPozadinaObr

    End Function

    ''' <summary>
    ''' Recurses into nested GroupBox containers and recolors only controls whose runtime type name
    ''' is exactly Label or Button, so a control of a derived class with another name keeps its own
    ''' color.
    ''' </summary>
    Private Sub GeneralnoOboiLbl(ByVal MojContainer As Control, ByVal wBoja As Color)

        'da gi obojuva Label kontrolite na ist kolor

        For Each Ctrl As Control In MojContainer.Controls

            Select Case Ctrl.GetType.Name
                Case "GroupBox"
                    Call GeneralnoOboiLbl(Ctrl, wBoja)
                Case "Label", "Button"
                    Ctrl.BackColor = wBoja
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Returns False whenever bSifraOdnadvor holds an article code, and True otherwise.
    ''' </summary>
    Protected Overrides Function DaliMozePak() As Boolean
        If bSifraOdnadvor <> "" Then Return False
        Return True
    End Function



End Class
