' Moves a quantity of one article lot from its current stock location and status to a new location
' and status, and records the move as a single stock document. The user enters an org unit and an
' article, and validating the article opens a selection dialog that fills in the source location,
' status, lot, expiry and available quantity. Quantities go into a one-column grid, typed in or
' taken from a scale, and the running total is checked against the available quantity. When
' processing runs, each nonzero row becomes a positive line at the new location and status, and
' one negative line takes the full total out of the source location and status. The header and all
' lines are saved through stored procedures inside one transaction on the shared connection cn,
' and the form resets only after a commit.
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrPromLokacStsVaga
    ''' <summary>
    ''' Grid of quantity rows with the single column "kolic". PresmSumaKolic and IzvrsiObrabotka
    ''' read it by 1-based row index.
    ''' </summary>
    Private WithEvents lstKolicStavki As NasLstEd
    ''' <summary>
    ''' Shared by the article and both status fields. Its ContainerControl is set at the start of
    ''' NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private grbox2 As New GroupBox
    Private lblImeOe As New Label, lblSifOe As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private lblSifArt As New Label, lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblStatus As New Label, lblImeStatus As New Label
    Private WithEvents txtStatus As New TugaSifra("KatStatus", 3, lblImeStatus, GreskaProv, False)
    Private lblImeLokac As New Label
    ''' <summary>
    ''' The source location is never typed. PrikWHMSostojbiPoLotovi fills it from the selection
    ''' dialog, and IzvrsiObrabotka requires it before saving.
    ''' </summary>
    Private WithEvents lblLokac As New System.Windows.Forms.Label
    Private lblVkKolic As New Label, lblImeVkKolic As New Label
    Private lblRok As New Label, lblImeRok As New Label
    Private lblLot As New Label, lblImeLot As New Label
    Private lblIzmKolic As New Label, lblImeIzmKolic As New Label
    Private lblNovStatus As New Label, lblNovImeStatus As New Label
    Private WithEvents txtNovStatus As New TugaSifra("KatStatus", 3, lblNovImeStatus, GreskaProv, False)
    Private lblNovLokac As New Label
    Private WithEvents txtNovLokac As New OpstTextBox
    Private WithEvents cmdOdVaga As New System.Windows.Forms.Button
    ''' <summary>
    ''' True while the grid's quantity editor last had focus, false after any header field got
    ''' focus. MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private resMat As ResN = ResNasi.ResMatDaj()
    ''' <summary>
    ''' Cell editor for the "kolic" column. The scale routines in cmdOdVaga_Click and the
    ''' Stabilizirano handler also write into it.
    ''' </summary>
    Private WithEvents txtKolic As New NumTextBox
    ''' <summary>
    ''' Sum of all grid quantities, recomputed from scratch by PresmSumaKolic each time it runs.
    ''' </summary>
    Private wSumaIzmKolic As Decimal = 0
    ''' <summary>
    ''' Quantity available in the selected lot and location. It is the upper bound for wSumaIzmKolic
    ''' and is reset to 0 at the start of each article selection.
    ''' </summary>
    Private wVkKolic As Decimal = 0
    Private WithEvents chAvtPecEtik As New OpstCheckBox
    Private lblAvtPecEtik As New Label
    ''' <summary>
    ''' Created once with a parameter value and reused for every scale reading. Its Stabilizirano
    ''' event is handled near the end of the class.
    ''' </summary>
    Private WithEvents frmOdVagaZV As New NorrelorOdVagaZV(TekParam.ZemiStr("MagOgrPakZaKG"))
    ''' <summary>
    ''' Comma-separated list of org unit codes, read and trimmed once when the form is built.
    ''' PrikWHMSostojbiPoLotovi matches txtSifOe against it.
    ''' </summary>
    Private PrepakSamoStsN_Ispor As String = TekParam.ZemiStr("PrepakSamoStsN_Ispor").Trim()

    ''' <summary>
    ''' One stock line handed to DodajMagStavr. IzvrsiObrabotka fills the fields it needs, and the
    ''' database line number is taken from the array position rather than from Rbr.
    ''' </summary>
    Public Structure ZaMagStavr
        Public Sifra_Art As String
        Public SpecOzn As String 'WHM SerBr
        Public Kolicina As Decimal
        Public Lot As String
        Public Paketi As Decimal
        Public Lokacija As String
        Public Sifra_KatPak As String
        Public Sifra_KatStatus As String
        Public RokRed As String
        Public Rbr As Integer
        Public VlIzl As String
        Public ImeArt As String
        Public Sifra_Oe_Whm As String
        Public AltSerBr As String
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The order of the Dod... calls sets the top-to-bottom layout inside grbox2. The group is
    ''' closed before the grid is drawn, and the summed-quantity field goes below the grid.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promlok", 700, fontTekNum, 9, 1500)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Header-Kolona zad levata noga
        NovContainer(pnlLev)

        NovGroup(grbox2)

        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        DodPoleOpis("p-art", 10, lblSifArt, txtSifArt, lblImeArt, 20)
        'multistage 
        DodPole("Lokacija", 6, lblImeLokac, lblLokac)
        DodPoleOpis("status", 4, lblStatus, txtStatus, lblImeStatus, 20)
        DodPole("p-kolicina", 7, lblImeVkKolic, lblVkKolic)
        DodPoleDesno("m-rok-glk", 4, lblImeRok, lblRok)
        DodPole("p-lot", 4, lblImeLot, lblLot)
        'ostanati
        DodPole("lok-nova", 6, lblNovLokac, txtNovLokac)
        DodPoleOpis("m-novstatus", 4, lblNovStatus, txtNovStatus, lblNovImeStatus, 20)

        ' The button's final position is set again in DrugoLoad, next to the new location field.
        DodButton("p-odvaga", 10, cmdOdVaga)


        NadoluTek(-1)
        ZavrsiGroup(640)

        NacrtajGrid()
        NadoluTekME(9) '- gridot ne moze a bude ovde
        DodPoleME("m-izmkolic", 7, lblImeIzmKolic, lblIzmKolic)
    End Sub

    ''' <summary>
    ''' Builds the quantity grid with 12-point fonts: one editable column 195 wide, edited through
    ''' txtKolic, and one empty starting row. The row-change callback and the focus handlers are
    ''' attached before Pocni starts the grid.
    ''' </summary>
    Private Sub NacrtajGrid()
        Dim vF As Integer = 12
        Dim fnt As Font = New Font(fontTek, vF)
        Dim fntKolic As Font = New Font(fontTek, vF)
        txtKolic.Font = fntKolic

        lstKolicStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 15, 260, 630, 200, Nothing, True, fnt, fntKolic)
        ' Row deletion is allowed. A deleted quantity leaves the total only at the next
        ' PresmSumaKolic call, on a row change or in IzvrsiObrabotka.
        lstKolicStavki.MozeBrisenjeRed = True
        With lstKolicStavki
            .PocniCrtanje()
            .SpecFontKoloni = False
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 195, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' The grid's callback result is whatever PresmSumaKolic returns, so entering a new row
            ' carries the over-quantity check.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        ' txtKolic is added to the form next to the grid so it can act as the floating cell
        ' editor.
        Me.Controls.AddRange(New Control() {lstKolicStavki, txtKolic})
    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven when they get focus and the quantity editor sets it.
    ''' Together they tell MozePreviewNavig where the user is working.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtStatus.Enter, AddressOf Pole_Enter
        AddHandler txtNovStatus.Enter, AddressOf Pole_Enter
        AddHandler txtNovLokac.Enter, AddressOf Pole_Enter
        AddHandler txtKolic.Enter, AddressOf Pole_Enter2
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Turns preview navigation off while the grid editor is active, so keys stay with the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return PresmSumaKolic()
    End Function

    ''' <summary>
    ''' Adds up the "kolic" column over rows 1 to BrojNaRedici, shows the total with at most two
    ''' decimals and fails when it exceeds wVkKolic. Example: available 10, rows 4 and 7.5 give
    ''' 11.5, the message is shown and the result is False. A total of exactly 10 passes, and
    ''' negative entries lower the total.
    ''' </summary>
    Private Function PresmSumaKolic() As Boolean
        Dim i As Integer
        wSumaIzmKolic = 0
        For i = 1 To lstKolicStavki.BrojNaRedici
            wSumaIzmKolic += Konv.ObjVoDec(lstKolicStavki.Pole("kolic", i))
        Next
        lblIzmKolic.Text = wSumaIzmKolic.ToString("0.##")
        If wSumaIzmKolic > wVkKolic Then
            Msg.Por("nadmina-kolic-lokac")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs after the layout. It moves the scale button under the expiry column on the new location
    ''' row and puts the auto-print label and checkbox on the new status row, both inside grbox2 so
    ''' they move with the group.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Visible = False

        Me.Width = 700

        cmdOdVaga.Top = txtNovLokac.Top
        cmdOdVaga.Left = lblRok.Left
        ' The button and the checkbox are taken out of the tab order, so Tab moves only between
        ' data fields.
        cmdOdVaga.TabStop = False

        With lblAvtPecEtik
            .Top = txtNovStatus.Top
            .Left = cmdOdVaga.Left + 10
            .AutoSize = True
            .BringToFront()
            .Text = resTek.GetStrRob("p-avtpecetik")
        End With
        grbox2.Controls.Add(lblAvtPecEtik)

        With chAvtPecEtik
            .Top = lblAvtPecEtik.Top
            .Left = cmdOdVaga.Left
            .BringToFront()
            .TabStop = False
        End With
        grbox2.Controls.Add(chAvtPecEtik)

        lblVkKolic.Width = 75
        lblRok.Width = 75
        lblLot.Width = 75
        lblIzmKolic.BackColor = Color.LightGoldenrodYellow

        ' The source status comes only from the selection dialog, so the user cannot type it.
        txtStatus.ReadOnly = True
        Me.ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Cancelling clears the whole form in the same way as a successful save.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        PocniOdnovo()
    End Sub

    ''' <summary>
    ''' Opens the stock selection each time a non-blank article code validates. The org unit should
    ''' already be entered, because the query is built from it.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        If txtSifArt.Text.Trim() <> "" Then
            PrikWHMSostojbiPoLotovi()
        End If
    End Sub

    ''' <summary>
    ''' F12 in the new location field opens the location lookup for the entered org unit. Only the
    ''' text before the first space of the chosen entry is kept, for example "A01 Shelf" becomes
    ''' "A01". A choice that starts with a space is not split and is only trimmed.
    ''' </summary>
    Private Sub txtNovaLokac_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNovLokac.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim wOdbranaLokac As String
            Dim wOe As String = txtSifOe.Text.Trim
            If wOe.Trim <> "" Then
                Dim ffo As New frmMatic("WHMLOKACIJA", wOe, "S")
                ffo.ShowDialog()
                wOdbranaLokac = ffo.Odbrano
                If wOdbranaLokac <> "" Then
                    Dim wIndex As Integer = wOdbranaLokac.IndexOf(" ")
                    If wIndex > 0 Then wOdbranaLokac = wOdbranaLokac.Split(" "c)(0)
                    txtNovLokac.Text = wOdbranaLokac.Trim()
                    ' Sends Enter so the chosen location is confirmed as if typed and focus moves
                    ' on.
                    SendKeys.Send(vbCr)
                End If
            Else
                ' Without an org unit the lookup cannot be limited to it, so only a message is
                ' shown.
                Msg.Por("nevnorgprim")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the required fields in a fixed order and stops at the first blank one. It then
    ''' rechecks the quantity total and requires a changed status before building the lines and
    ''' saving.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        If txtSifOe.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Org.Ed.")
            txtSifOe.Focus()
            Exit Sub
        End If
        If txtSifArt.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Artikal")
            txtSifArt.Focus()
            Exit Sub
        End If
        If lblLokac.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Lokacija")
            txtSifArt.Focus()
            Exit Sub
        End If
        If txtStatus.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Status")
            txtSifArt.Focus()
            Exit Sub
        End If

        If txtNovLokac.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete NOVA Lokacija")
            txtSifArt.Focus()
            Exit Sub
        End If
        If txtNovStatus.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete NOV Status")
            txtSifArt.Focus()
            Exit Sub
        End If
        ' Recomputes the total here because a quantity edited without leaving its row has not yet
        ' gone through the row-change callback.
        If Not PresmSumaKolic() Then Exit Sub
        Dim i, j As Integer
        Dim wKolic, SumaKolic As Decimal
        Dim wMaxBr As Integer
        SumaKolic = 0
        wMaxBr = lstKolicStavki.BrojNaRedici
        ' j counts filled elements from -1. The first ReDim Preserve shrinks the two-element
        ' declaration to one element, so the final array holds exactly the nonzero rows plus one.
        j = -1
        Dim wZaMagStavrStavki(1) As ZaMagStavr
        i = 0

        ' Only the status is compared, so a move must change the status even when the location
        ' also changes.
        If txtStatus.Text.Trim = txtNovStatus.Text.Trim Then
            Msg.Kazi("", "Vnesete Nov Status")
            txtNovStatus.Focus()
            Exit Sub
        End If
        ' Rows with 0 are skipped but still added to SumaKolic, which changes nothing. Example:
        ' rows 3, 0, 2 give lines +3 and +2 at the new location and status, Rbr 1 and 2.
        For i = 1 To wMaxBr
            wKolic = Konv.TxtVoDec(lstKolicStavki.Pole("kolic", i))
            SumaKolic += wKolic
            If wKolic <> 0 Then

                j += 1
                ReDim Preserve wZaMagStavrStavki(j)
                wZaMagStavrStavki(j).Rbr = j + 1
                wZaMagStavrStavki(j).VlIzl = "V"  'sekogas negativiranje kolic zarad pravilna entitetsko promena
                wZaMagStavrStavki(j).Sifra_Art = txtSifArt.Text.Trim
                wZaMagStavrStavki(j).SpecOzn = ""
                wZaMagStavrStavki(j).Kolicina = wKolic
                wZaMagStavrStavki(j).Lot = lblLot.Text
                wZaMagStavrStavki(j).Paketi = 0
                wZaMagStavrStavki(j).Sifra_KatPak = "0"
                wZaMagStavrStavki(j).RokRed = lblRok.Text
                wZaMagStavrStavki(j).Lokacija = txtNovLokac.Text.Trim
                wZaMagStavrStavki(j).Sifra_KatStatus = txtNovStatus.Text.Trim
                wZaMagStavrStavki(j).Sifra_Oe_Whm = txtSifOe.Text.Trim
            End If
        Next

        j += 1
        ReDim Preserve wZaMagStavrStavki(j)
        wZaMagStavrStavki(j).Rbr = j + 1
        wZaMagStavrStavki(j).VlIzl = "V"  'sekogas negativiranje kolic zarad pravilna entitetsko promena
        wZaMagStavrStavki(j).Sifra_Art = txtSifArt.Text.Trim
        wZaMagStavrStavki(j).SpecOzn = ""
        wZaMagStavrStavki(j).Kolicina = (SumaKolic * -1)
        wZaMagStavrStavki(j).Lot = lblLot.Text
        wZaMagStavrStavki(j).Paketi = 0
        wZaMagStavrStavki(j).Sifra_KatPak = "0"
        wZaMagStavrStavki(j).RokRed = lblRok.Text
        wZaMagStavrStavki(j).Lokacija = lblLokac.Text.Trim
        wZaMagStavrStavki(j).Sifra_KatStatus = txtStatus.Text.Trim
        wZaMagStavrStavki(j).Sifra_Oe_Whm = txtSifOe.Text.Trim

        ' On failure nothing is cleared, so the user can correct the input and process again.
        If AzurirajPromStatus(wZaMagStavrStavki) Then
            PocniOdnovo()
        End If
    End Sub

    ''' <summary>
    ''' Clears every header field and marks the selection-filled labels pink again until a new
    ''' selection fills them. It then empties the grid to one blank row and returns focus to the org
    ''' unit.
    ''' </summary>
    Private Sub PocniOdnovo()
        txtSifOe.Text = "" 'pocni od pocetok
        lblImeOe.Text = ""
        txtSifArt.Text = ""
        lblImeArt.Text = ""
        txtStatus.Text = ""
        lblImeStatus.Text = ""

        lblLokac.Text = ""
        lblLokac.BackColor = Color.LightPink

        txtNovStatus.Text = ""
        lblNovImeStatus.Text = ""

        txtNovLokac.Text = ""

        lblLot.Text = ""
        lblRok.Text = ""
        lblVkKolic.Text = ""

        lblLot.BackColor = Color.LightPink
        lblRok.BackColor = Color.LightPink
        lblVkKolic.BackColor = Color.LightPink

        IzbrisiGrid()

        txtSifOe.Focus()
        ' Lets the cleared controls repaint before control returns to the caller.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Uses the same begin/end drawing sequence as NacrtajGrid, leaving a single empty row.
    ''' </summary>
    Private Sub IzbrisiGrid()
        With lstKolicStavki
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifOe
    End Sub


    ''' <summary>
    ''' Saves one document of type 850. NajdiTipDok overwrites VlIzl, wSifra_Za and wTipNal with the
    ''' values from TipDok, and NajdiBrDok proposes the next number. Only after both reads succeed
    ''' does a transaction start, and the header and the lines are written inside it. Either step
    ''' failing rolls everything back and returns False.
    ''' </summary>
    Private Function AzurirajPromStatus(ByVal WacMagStavr() As ZaMagStavr) As Boolean
        Dim wDokrID As Integer = 0, wGreska As Integer = 0
        Dim SoobrakjDMag As Boolean
        Dim wSifra_Dok As Integer = 850, wSifra_Za As String = "2"
        Dim MojCmd As New SqlCommand()
        Dim Uspesno As Boolean = False

        Dim VlIzl As String = "I", wTipNal As String = ""

        SoobrakjDMag = NajdiTipDok(VlIzl, wSifra_Dok, wSifra_Za, wTipNal)
        If Not SoobrakjDMag Then
            Return False
        End If

        ' The next number comes back through the ByRef wGreska. It is read outside the
        ' transaction, and the stored procedure returns the number it actually used through
        ' @Broj_Dok, which DodajDokr writes back into wBrojDok.
        SoobrakjDMag = NajdiBrDok(wSifra_Dok, wGreska, txtSifOe.Text.Trim)
        If Not SoobrakjDMag Then
            Return False
        End If

        ' The transaction and MojCmd are shared by DodajDokr and DodajMagStavr. Each clears the
        ' parameters before reuse, so the header and the lines commit or roll back together.
        Dim sqltr As SqlTransaction = cn.BeginTransaction
        Dim wBrojDok As String = Konv.ObjVoStr(wGreska)

        Uspesno = DodajDokr(txtSifOe.Text.Trim, wSifra_Dok, wBrojDok, wDokrID, _
                                cn, sqltr, MojCmd, wTipNal, 0, 0, 0, 0, 0, _
                                "0", "", txtSifOe.Text.Trim, VlIzl, wSifra_Za, Date.Now, ImeNaUserot)

        If Uspesno Then
            ' Passing "N" skips the quantity check, so the problem table argument, here Nothing,
            ' is never touched.
            Uspesno = DodajMagStavr(txtSifOe.Text.Trim, wDokrID, cn, sqltr, MojCmd, WacMagStavr, VlIzl, "N", Nothing) 'D- prov.kolic
        End If
        If Uspesno Then
            sqltr.Commit()
            ' The message shows org unit, document type and the number the database returned, for
            ' example 3-850/42.
            Msg.Kazi("", "Formiran e Dokument " & txtSifOe.Text.Trim & "-" & wSifra_Dok & "/" & wBrojDok)
        Else
            ' A failing rollback is swallowed so the method still returns False instead of
            ' throwing.
            Try
                sqltr.Rollback()
            Catch
            End Try
        End If
        Return Uspesno
    End Function

    ''' <summary>
    ''' Reads the first TipDok row for the document type. Any Vl_Izl other than "V", including an
    ''' empty one, becomes "I". When no row exists it returns False without a message. An exception
    ''' shows a message, closes the reader if it was opened and returns False.
    ''' </summary>
    Private Shared Function NajdiTipDok(ByRef VlIzl As String, ByVal wSifra_Dok As Integer, ByRef wSifra_Za As String, ByRef wTipNal As String) As Boolean
        Dim readTemp As SqlDataReader
        Dim Uspesno As Boolean = False
        Dim MojCmd As New SqlCommand()

        Try
            With MojCmd
                .CommandType = CommandType.Text
                .CommandText = "Select Sifra_Za, Vl_Izl, Sifra_Za, Sifra_Nal from TipDok Where Sifra_Dok= " & wSifra_Dok
                .Connection = cn

                readTemp = .ExecuteReader()
                If readTemp.Read() Then
                    VlIzl = Konv.ObjVoStr(readTemp.Item("Vl_Izl"))
                    If VlIzl <> "V" Then VlIzl = "I"
                    wSifra_Za = Konv.ObjVoStr(readTemp.Item("Sifra_Za"))
                    wTipNal = Konv.ObjVoStr(readTemp.Item("Sifra_Nal"))
                    Uspesno = True
                Else
                    Uspesno = False
                End If
                readTemp.Close()
            End With
        Catch ex As Exception
            MsgBox("Greska -- Najdi tip dok.od naracki" & ex.Message)
            Try
                If Not readTemp Is Nothing Then
                    readTemp.Close()
                End If
            Catch ex2 As Exception
            End Try
            Uspesno = False
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Returns the last stored number for the org unit and document type plus one, or 1 when no row
    ''' exists. Example: a stored Broj_Dok of 41 gives 42. Only an exception makes it return False.
    ''' </summary>
    Private Shared Function NajdiBrDok(ByVal wTipDok As Integer, ByRef wBrojDok As Integer, ByVal bSifra_OE As String) As Boolean
        Dim readTemp As SqlDataReader
        Dim Uspesno As Boolean = False
        Dim MojCmd As New SqlCommand()

        Try
            With MojCmd
                .CommandType = CommandType.Text
                .CommandText = "Select Broj_Dok from BrDok where Sifra_Oe = @Sifra_Oe and Sifra_Dok = " & wTipDok.ToString
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_OE))
                readTemp = .ExecuteReader()

                If readTemp.Read() Then
                    wBrojDok = Konv.ObjVoInt(readTemp.Item("Broj_dok")) + 1
                Else
                    wBrojDok = 1
                End If
                Uspesno = True
                readTemp.Close()
            End With
        Catch ex As Exception
            MsgBox("Greska -- NajdiNarBrDok " & ex.Message)
            Try
                If Not readTemp Is Nothing Then
                    readTemp.Close()
                End If
            Catch ex2 As Exception
            End Try
            Uspesno = False
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Writes the document header through sp_ZacuvajDokr on the caller's connection and
    ''' transaction. Imadodatna is set only when Sifra_Za is "3": "D" for direction "I" and "P" for
    ''' the other direction. The new document id, the final number and the procedure's return code
    ''' come back through output, input-output and return-value parameters.
    ''' </summary>
    Private Shared Function DodajDokr(ByVal Sifra_OE As String, ByVal Sifra_Dok As Integer, ByRef wBrojDok As String, ByRef wDokrID As Integer, _
            ByVal cnTemp As SqlConnection, ByVal sqlTrans As SqlTransaction, ByVal MojCmd As SqlCommand, ByVal wTipNal As String, _
            ByVal Toc200 As Decimal, ByVal MagVr As Decimal, ByVal MagVrDan As Decimal, ByVal wDanok1 As Decimal, ByVal wDanok2 As Decimal, _
            ByVal BrKopii As String, ByVal wSpecFormaPec As String, ByVal Sifra_Prim As String, _
            ByVal VlIzl As String, ByVal Sifra_Za As String, ByVal DatSoVreme As DateTime, _
            ByVal OperatorOpc As String) As Boolean
        Dim wGreska As Integer
        Dim Imadodatna As String = "", Ispratnica As String = ""
        Dim Uspesno As Boolean = False
        Dim Kasa As Decimal = 0, Kurs As Decimal = 1, Pec_Dok As Integer = 1000

        If Sifra_Za = "3" Then
            If VlIzl = "I" Then
                Imadodatna = "D"
            Else
                Imadodatna = "P"
            End If
        End If

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajDokr"
                .Connection = cnTemp
                .Transaction = sqlTrans
                .Parameters.Clear()
                ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric codes, which sends
                ' control to the Catch block with no procedure result read.
                .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(Sifra_OE)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Sifra_Dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(wBrojDok)))
                ' Empty optional strings are sent as DBNull rather than as empty text.
                .Parameters.Add(New SqlParameter("@Sifra_Prim", IIf(Sifra_Prim = "", System.DBNull.Value, Sifra_Prim)))
                .Parameters.Add(New SqlParameter("@Imadodatna", IIf(Imadodatna = "", System.DBNull.Value, Imadodatna)))
                .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
                .Parameters.Add(New SqlParameter("@Sifra_Za", Sifra_Za))
                .Parameters.Add(New SqlParameter("@Sifra_nal", wTipNal))
                .Parameters.Add(New SqlParameter("@Broj_nal", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@identif_br", "Pak."))
                .Parameters.Add(New SqlParameter("@Ispratnica", Ispratnica))
                .Parameters.Add(New SqlParameter("@Opis", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_obj", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_mest", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_dok", DatSoVreme.Date))
                .Parameters.Add(New SqlParameter("@Uces", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlParameter("@Kasa", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlParameter("@KasaPoDDV", Kasa))
                .Parameters.Add(New SqlParameter("@rok", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@SerBr", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@KojaSmetka", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@kto", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Kurs", Kurs))
                .Parameters.Add(New SqlParameter("@KojaVal", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Toc200", Toc200))
                .Parameters.Add(New SqlParameter("@Marza", Kasa)) 'dec
                .Parameters.Add(New SqlParameter("@Magvr", MagVr)) 'dec
                .Parameters.Add(New SqlParameter("@Magvrdan", MagVrDan)) 'dec
                .Parameters.Add(New SqlParameter("@Danok1", wDanok1)) 'dec
                .Parameters.Add(New SqlParameter("@Danok2", wDanok2)) 'dec
                .Parameters.Add(New SqlParameter("@Pdanok1", wDanok1)) 'dec
                .Parameters.Add(New SqlParameter("@Pdanok2", wDanok2)) 'dec
                .Parameters.Add(New SqlParameter("@PTrosok", Kasa)) 'dec
                .Parameters.Add(New SqlParameter("@Dandokcena", "D"))
                .Parameters.Add(New SqlParameter("@DanMagCena", "D"))
                .Parameters.Add(New SqlParameter("@CenaIznos", ""))
                .Parameters.Add(New SqlParameter("@ProcMarza", Kasa)) 'dec
                .Parameters.Add(New SqlParameter("@tekstposle", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Kod_danok", ""))
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Blokiran", "D"))
                .Parameters.Add(New SqlParameter("@Sifra_OeNar", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Broj_Nar", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Izrab_Nar", ImeNaUserot))
                .Parameters.Add(New SqlParameter("@Spremil", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Usluzna", "N"))
                .Parameters.Add(New SqlParameter("@TekstPred", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Pec_Dok", Pec_Dok))
                ' "0" from the caller becomes the integer 0, and only a blank value is sent as
                ' DBNull.
                .Parameters.Add(New SqlParameter("@Br_Kopii", IIf(BrKopii.Trim().Trim() = "", System.DBNull.Value, Konv.TxtVoInt(BrKopii))))
                .Parameters.Add(New SqlParameter("@Spec_Forma_Pec", IIf(wSpecFormaPec = "", System.DBNull.Value, wSpecFormaPec)))
                .Parameters.Add(New SqlParameter("@Sifra_Prev", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@DodadenNa", DatSoVreme))
                .Parameters.Add(New SqlParameter("@OperatorOpc", IIf(OperatorOpc = "", System.DBNull.Value, OperatorOpc)))

                .Parameters.Add(New SqlParameter("@dokrid", SqlDbType.Int))
                .Parameters("@dokrid").Direction = ParameterDirection.Output
                .Parameters("@Broj_Dok").Direction = ParameterDirection.InputOutput
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' ReturnValue receives the stored procedure's RETURN code, not a result column.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                wGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                wDokrID = Convert.ToInt32(.Parameters("@dokrid").Value)
                wBrojDok = Convert.ToString(.Parameters("@Broj_dok").Value)
            End With
            Uspesno = True
        Catch ex As Exception
            ' After an exception the return code may still be readable. If reading it fails,
            ' wGreska keeps its default of 0.
            Try
                wGreska = Convert.ToInt32(MojCmd.Parameters("@Greska").Value)
            Catch ex1 As Exception
            End Try
            ' A return code equal to BazaOpstObj.GreskaPovekeObidiSepakUspesno counts as success,
            ' and the outputs are read as in the normal path.
            If wGreska = BazaOpstObj.GreskaPovekeObidiSepakUspesno Then
                wDokrID = Convert.ToInt32(MojCmd.Parameters("@dokrid").Value)
                wBrojDok = Convert.ToString(MojCmd.Parameters("@Broj_dok").Value)
                Uspesno = True
            Else
                MsgBox("Greska -- Zacuvaj DOKR " & ex.Message)
                Uspesno = False
            End If
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Calls sp_ZacuvajMagStavr once per array element on the shared command and transaction,
    ''' numbering the lines z + 1 from 1. Only SqlException is caught, and it turns into a message
    ''' and False.
    ''' </summary>
    Private Shared Function DodajMagStavr(ByVal Sifra_Oe As String, ByVal wDokrID As Integer, _
                                     ByVal cnTemp As SqlConnection, ByVal sqlTrans As SqlTransaction, ByVal MojCmd As SqlCommand, _
                                     ByVal wStavki() As ZaMagStavr, ByVal VlIzl As String, ByVal ProvKolic As String, _
                                     ByRef tblProblMag As DataTable) As Boolean
        Dim z As Integer
        Dim wKolic As Decimal = 0
        Dim ZapisanaVl As String, ZapisanaKolic As Decimal, RowTabla As DataRow
        Try
            For z = 0 To UBound(wStavki)
                With MojCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajMagStavr"
                    .Connection = cnTemp
                    .Transaction = sqlTrans
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrID", wDokrID))
                    .Parameters.Add(New SqlParameter("@Rbr", z + 1))
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_Oe))
                    .Parameters.Add(New SqlParameter("@Sifra_art", wStavki(z).Sifra_Art))
                    .Parameters.Add(New SqlParameter("@Kolic", wStavki(z).Kolicina))
                    .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
                    .Parameters.Add(New SqlParameter("@SpecOzn", wStavki(z).SpecOzn))
                    .Parameters.Add(New SqlParameter("@LotBr", wStavki(z).Lot))
                    .Parameters.Add(New SqlParameter("@Paketi", wStavki(z).Paketi)) 'dec
                    .Parameters.Add(New SqlParameter("@Sifra_KatPak", 2))
                    .Parameters.Add(New SqlParameter("@Sifra_KatStatus", wStavki(z).Sifra_KatStatus))
                    .Parameters.Add(New SqlParameter("@RokRed", wStavki(z).RokRed))
                    .Parameters.Add(New SqlParameter("@Lokacija", wStavki(z).Lokacija))
                    .Parameters.Add(New SqlParameter("@AltSerBr", wStavki(z).AltSerBr))
                    .Parameters.Add(New SqlParameter("@WHMSys", "D"))
                    ' The WHM org code is sent only when it converts to a positive integer.
                    ' Otherwise the parameter is omitted and the procedure's default applies.
                    If Konv.ObjVoInt(wStavki(z).Sifra_Oe_Whm) > 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_oe_Whm", wStavki(z).Sifra_Oe_Whm))
                    End If

                    ' With "D" the procedure also reports whether the line was written and how
                    ' much. A result of "N" or "P" adds a row with the shortfall to tblProblMag,
                    ' for example requested 10 and recorded 6 gives 4.
                    If ProvKolic = "D" Then
                        .Parameters.Add(New SqlParameter("@ProvKolic", "D"))
                        .Parameters.Add(New SqlParameter("@Zapisav", SqlDbType.Char, 1))
                        .Parameters("@Zapisav").Direction = ParameterDirection.Output
                        .Parameters.Add(New SqlParameter("@Zapis_Kolic", SqlDbType.Decimal))
                        .Parameters("@Zapis_Kolic").Scale = 4  'params zapis decimal 18 .4
                        .Parameters("@Zapis_Kolic").Direction = ParameterDirection.Output
                    End If
                    .ExecuteNonQuery()

                    If ProvKolic = "D" Then
                        ZapisanaVl = Konv.ObjVoStr(.Parameters("@Zapisav").Value)
                        ZapisanaKolic = Konv.ObjVoDec(.Parameters("@Zapis_Kolic").Value)

                        If ZapisanaVl = "N" OrElse ZapisanaVl = "P" Then
                            RowTabla = tblProblMag.NewRow
                            With RowTabla
                                .Item("Sifra_Art") = wStavki(z).Sifra_Art
                                .Item("ImeArt") = wStavki(z).ImeArt
                                .Item("RokRed") = wStavki(z).RokRed
                                .Item("NeMozeKolic") = wStavki(z).Kolicina - ZapisanaKolic
                            End With
                            tblProblMag.Rows.Add(RowTabla)
                        End If
                    End If

                End With
            Next z
        Catch ex As SqlException
            MsgBox("Greska -- Zacuvaj MagStavr " & ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Builds the stock query for the entered article and shows the lot selection dialog. The
    ''' selected location, status, lot, expiry and quantity then fill the source fields, and the
    ''' quantity becomes the bound for the grid total.
    ''' </summary>
    Private Sub PrikWHMSostojbiPoLotovi()
        Dim wSeldbSost As New SqlCommand()
        Dim wRokRedKoriComp As Boolean = False
        Dim Kurs As Decimal = 1

        ' Zeroed first, so if the dialog fails no grid total above 0 can pass PresmSumaKolic.
        wVkKolic = 0
        Dim wImaWhmOe As Boolean
        Dim wSifOe As Integer = 0
        wImaWhmOe = False
        Dim wSamoDozvIsporaka As String = "X"
        Dim wArtIzborMag As frmSelektWHMLot = Nothing
        Dim wGreski As Greski
        Dim wWHmOE As BazaOrgEd

        Try
            ' "N" is sent only when the entered org code matches an entry in the list exactly as
            ' written. For example, the list "3,12" matches "12" but not "012", and spaces after
            ' the commas become part of the entries.
            If PrepakSamoStsN_Ispor <> "" Then
                Dim wOE() As String = PrepakSamoStsN_Ispor.Split(","c)
                If Array.IndexOf(wOE, txtSifOe.Text) >= 0 Then wSamoDozvIsporaka = "N"
            End If

            wSifOe = Konv.ObjVoInt(txtSifOe.Text)
            wWHmOE = New BazaOrgEd
            ' When the org unit loads and has a positive WHM org code, that code replaces the
            ' entered one in the query.
            If wWHmOE.Podigni(txtSifOe.Text, PodigniOpcii.Postoecki, wGreski) Then
                If wWHmOE.Sifra_Oe_Whm > 0 Then
                    wSifOe = wWHmOE.Sifra_Oe_Whm
                    wImaWhmOe = True
                Else
                    wImaWhmOe = False
                End If
            End If

            With wSeldbSost
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zal_art_od_WhmSost"
                .Parameters.Clear()
                ' Without a WHM org code, a configured default that is neither blank nor "S"
                ' overrides the entered org code.
                If TekParam.WHM_Def_Org.Trim() <> "S" AndAlso TekParam.WHM_Def_Org.Trim <> "" AndAlso Not wImaWhmOe Then
                    wSifOe = Konv.ObjVoInt(TekParam.WHM_Def_Org)
                End If

                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text.Trim))
                .Parameters.Add(New SqlParameter("@SamoDozvIsporaka", wSamoDozvIsporaka))
            End With
            ' The dialog runs the prepared command itself, and its Odbran... properties carry the
            ' user's choice back.
            wArtIzborMag = New frmSelektWHMLot(wSeldbSost, "", "1", "", SostDataObj.DefiniranNov, Kurs, "D", "I", 1)
            wArtIzborMag.ShowDialog()

            Dim VL_MagL_GlkrStavID As String = wArtIzborMag.OdbranLotBr
            lblLokac.Text = wArtIzborMag.OdbranaLok
            lblLokac.BackColor = Color.LightGoldenrodYellow
            txtStatus.Text = wArtIzborMag.OdbranSts

            lblLot.Text = VL_MagL_GlkrStavID
            lblLot.BackColor = Color.LightGoldenrodYellow

            lblRok.Text = wArtIzborMag.OdbranRok
            lblRok.BackColor = Color.LightGoldenrodYellow

            ' From here on PresmSumaKolic compares the grid total with this quantity.
            wVkKolic = wArtIzborMag.OdbranaKolic
            lblVkKolic.Text = wVkKolic.ToString()
            lblVkKolic.BackColor = Color.LightGoldenrodYellow

            wArtIzborMag.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' The dialog and the command are disposed whether the selection succeeded or threw.
            If wArtIzborMag IsNot Nothing Then wArtIzborMag.Dispose()
            wSeldbSost.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Starts a scale reading for the current article, lot and expiry, targeting the "kolic" column
    ''' of the grid. The reusable scale form is passed in, and its Stabilizirano event later hands
    ''' the reading back.
    ''' </summary>
    Private Sub cmdOdVaga_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdVaga.Click

        Dim RedBr As Integer = lstKolicStavki.TekRed + 1
        UnvVaga.VagaZV(lstKolicStavki, "kolic", txtSifArt.Text.Trim, lblImeArt.Text.Trim, _
                        lblLot.Text.Trim, lblRok.Text, Date.Today, frmOdVagaZV, _
                        txtSifOe.Text, "", "V", 1, True, True)


    End Sub

    ''' <summary>
    ''' Passes the stable reading to UnvVaga together with txtKolic, the grid and the auto-print
    ''' checkbox state.
    ''' </summary>
    Private Sub frmOdVagaZv_Stabilizirano() Handles frmOdVagaZV.Stabilizirano
        UnvVaga.frmOdVagaZVStabilizirano(frmOdVagaZV, Nothing, Nothing, txtKolic, Nothing, _
               Nothing, Nothing, Nothing, lblStatus.Text.Trim(), Nothing, _
                chAvtPecEtik.Checked, lstKolicStavki, "")
    End Sub

    ''' <summary>
    ''' F5 in the grid takes the scale reading on demand with auto-print forced on. Marking the key
    ''' handled keeps the grid from processing it further.
    ''' </summary>
    Private Sub lstKolicStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstKolicStavki.KeyDown
        If e.KeyCode = Keys.F5 Then
            UnvVaga.frmOdVagaZVStabilizirano(frmOdVagaZV, Nothing, Nothing, txtKolic, Nothing, _
               Nothing, Nothing, Nothing, lblStatus.Text.Trim(), Nothing, _
                True, lstKolicStavki, "")
            e.Handled = True
        End If
    End Sub

End Class
