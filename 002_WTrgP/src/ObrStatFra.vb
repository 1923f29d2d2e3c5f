' Shows invoices returned by a stored procedure and, depending on a one-letter mode passed to the
' constructor, confirms them, reopens them or only displays them. NacrtajEkran builds a filter
' group and a grid, and the suggest button fills the grid through PopolniGrid. The user marks rows
' with "+" in the first column. IzvrsiObrabotka copies the marked rows into a Fakturi array, and
' DokZaSpremanje then runs two stored procedures per document to set its status and its carrier. A
' shared flag records whether focus is in the grid or in the filter fields; that flag governs
' preview navigation and F4 printing.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Drawing
Public Class ObrStatFra
    Inherits ObrOpst

#Region " Konstruktor "
    ''' <summary>
    ''' True while focus is in one of the grid's editor controls and False while it is in a filter
    ''' field; the Enter handlers wired in DodajHandleri set it.
    ''' </summary>
    Private bGridAktiven As Boolean
    ''' <summary>
    ''' Holds only the marked rows collected by IzvrsiObrabotka, trimmed so the upper bound equals
    ''' the number of marked rows minus one.
    ''' </summary>
    Private DokZaPopravka() As ObrStatFra.Fakturi

    ''' <summary>
    ''' The status letter is stored after the base constructor runs and before InitializeComponent;
    ''' "Z", "P" and "O" are the modes the rest of the class tests.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal Status As String)
        MyBase.New("", AktMoznost)
        bStatus = Status
        InitializeComponent()

    End Sub
#End Region
#Region " Simboli "
    ''' <summary>
    ''' Mode letter: "Z" confirms, "P" only views and "O" reopens, as the titles in ImeObrabotka
    ''' show.
    ''' </summary>
    Private bStatus As String = ""
    Protected Overrides Function ImeObrabotka() As String
        If bStatus = "Z" Then
            Return "POTVRDUVAWE NA ISPORA^ANI FAKTURI"
        ElseIf bStatus = "P" Then
            Return "PREGLED NA FAKTURI"
        ElseIf bStatus = "O" Then
            Return "OTVARAWE NA POTVRDENI FAKTURI"
        End If
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Grid column order here must match the order of the values in strRed in PopolniGrid, because
    ''' rows are added positionally.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim FontPon As New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)


        NovGroup(grBoxOsn)
        DodPoleOpis("m-region", 12, lblRegion, txtRegion, lblImeRegion, 15)
        DodPoleOpis("prevoznik", 6, lblPrevoznik, txtPrevoznik, lblImePrevoznik, 20)
        ' The carrier-to-apply field exists only in confirm mode; txtOk_KeyPress copies it into
        ' each row marked there.
        If bStatus = "Z" Then
            DodPoleDesnoOpis("stavi-prevoznik", 6, lblStaviPrevoznik, txtStaviPrevoznik, lblStaviImePrevoznik, 20)
        End If
        DodPoleOpis("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOe, 30)
        DodPoleOpis("m-SifDok", 3, lblSifra_Dok, txtSifra_Dok, lblImeDok, 30)


        DodPole("datum", 8, lblDatOd, txtDatOd)
        ' The end date is placed to the right of the start date's label, so both dates share one
        ' row.
        DodPoleDesnoBezLbl(8, txtDatDo, lblDatOd, 25)

        DodPole("prevoznik", 22, lblRaspredeleni, chRaspredeleni)
        DodPole("prazen", 22, lblNeraspredeleni, chNeraspredeleni)

        DodPole("prazen", 10, lblPredlozi, cmdPredlozi)
        cmdPredlozi.Text = resTek.GetStrRob("cmd-predlozi")
        DodPoleDesnoBezLbl(14, lblPrikDok, lblPredlozi, 35)
        lblPrikDok.Text = resTek.GetStrRob("F4-prikdok")

        ZavrsiGroup(624)


        ' The carrier lookup is created here, bound to the name box, so that the grid column added
        ' below can use it as its editor.
        Me.txtSifPrev = New WTrgP.TugaSifra("Prevoznik", 6, txtImePrev, Nothing)
        Dim EditFra As Boolean
        ' In view mode the list is built with the edit flag off, matching txtOk_KeyPress, which
        ' ignores keys in that mode.
        If bStatus = "P" Then
            EditFra = False
        Else
            EditFra = True
        End If
        lstFra = New NasLstEd("fra", 5, 188, 360, 200, Nothing, EditFra, FontPon, FontPon)
        With lstFra
            .PocniCrtanje()

            .DodajKolona("oklst", "+", txtOk, 20, False, Nothing)
            .DodajKolona("celbrlst", resTek.GetStrRob("broj"), txtCelBr, 100, True, Nothing)
            .DodajKolona("datdoklst", resTek.GetStrRob("m-datdok"), txtDatDok, 80, True, Nothing)
            .DodajKolona("kuplst", resTek.GetStrRob("m-komint"), txtKomint, 60, True, Nothing)
            .DodajKolona("imekuplst", resTek.GetStrRob("Ime"), txtImeKup, 200, True, Nothing)
            .DodajKolona("mestolst", resTek.GetStrRob("m-mesto"), txtMesto, 80, True, Nothing)
            .DodajKolona("iznoslst", resTek.GetStrRob("m-iznos"), txtIznos, 90, True, Nothing)
            Dim EditColPrev As Boolean
            ' In confirm mode the carrier column gets False, the same flag as the "+" column; in
            ' the other modes it gets True, like the display columns.
            If bStatus = "Z" Then
                EditColPrev = False
            Else
                EditColPrev = True
            End If
            .DodajKolona("prevlst", resTek.GetStrRob("prevoznik"), txtSifPrev, 60, EditColPrev, Nothing)
            .DodajKolona("previmelst", resTek.GetStrRob("Ime"), txtImePrev, 120, True, Nothing)
            'Hidden.
            .DodajKolona("oelst", resTek.GetStrRob("m-oe"), txtSifOe, 0, True, Nothing)
            .DodajKolona("doklst", resTek.GetStrRob("m-TipDok"), txtSifDok, 0, True, Nothing)
            .DodajKolona("brdoklst", resTek.GetStrRob("m-brdok"), txtBrDok, 0, True, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstFra, txtOk, txtSifOe, txtSifDok, txtBrDok, txtDatDok, txtKomint, txtIznos, txtSifPrev, txtImePrev})

        ' The mark column holds a single character, either "+" or a space.
        txtOk.MaxLength = 1
        DodajHandleri()

        NovContainer(Me.pnlDesen)
        DefContainer()


    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.Width += 330

        txtDatOd.Value = Date.Today
        txtDatDo.Value = Date.Today
        chRaspredeleni.Text = " " & resTek.GetStrRob("raspredelen")
        chRaspredeleni.Checked = True

        chNeraspredeleni.Text = " " & resTek.GetStrRob("neraspredelen")
        chNeraspredeleni.Checked = True

        With grBoxOsn
            .Width += 140
        End With
        With lstFra
            .Top += 65
            .Left += 10
        End With
        With TekstPoraki
            .Top += 305
            .Height = .Height - 100
        End With
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOk
        ' Focus ends on the region field, the first filter.
        Me.ActiveControl = txtRegion

    End Sub
#End Region

    ''' <summary>
    ''' Builds the sp_DajFakturi call from the filter fields, rebuilds the grid from the returned
    ''' rows and appends one empty row.
    ''' </summary>
    Private Sub PopolniGrid()
        Dim cmdIF As New SqlCommand
        Dim Pom As SqlDataReader
        With cmdIF
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajFakturi"

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_Oe", _
            IIf(txtSifra_Oe.Text.Trim = "", DBNull.Value, txtSifra_Oe.Text.Trim)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", _
            IIf(txtSifra_Dok.Text.Trim = "", DBNull.Value, txtSifra_Dok.Text.Trim)))
            .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
            .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
            ' Confirm mode lists status "R" and reopen mode lists "K", while view mode sends no
            ' status; DokZaSpremanje moves "Z" documents to "K" and "O" documents to "R", so each
            ' mode lists what the other produces.
            If bStatus = "Z" Then
                .Parameters.Add(New SqlParameter("@Dokr_Stat", "R"))
            ElseIf bStatus = "O" Then
                .Parameters.Add(New SqlParameter("@Dokr_Stat", "K"))
            End If

            ' An empty region or carrier omits the parameter entirely, unlike the unit and document
            ' type, which are sent as NULL.
            If txtRegion.Text.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Reg", txtRegion.Text.Trim))
            End If
            If txtPrevoznik.Text.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", txtPrevoznik.Text.Trim))
            End If
            'Raspreden

            If chRaspredeleni.Checked = True And chNeraspredeleni.Checked = False Then
                .Parameters.Add(New SqlParameter("@Raspredeleni", "D"))
            ElseIf chRaspredeleni.Checked = False And chNeraspredeleni.Checked = True Then
                .Parameters.Add(New SqlParameter("@Raspredeleni", "N"))
            End If
            Pom = .ExecuteReader()
        End With
        Dim TipDok As String
        Dim BrPart As String, Broj_Dok As String
        Dim strRed() As String
        Dim IznosDec As Decimal
        Dim PeOe As String
        With lstFra
            .PocniCrtanje()
            .BrisiLista()
            While Pom.Read()
                PeOe = Convert.ToString(Pom("Sifra_Oe"))
                TipDok = Convert.ToString(Pom("Sifra_Dok"))
                BrPart = Convert.ToString(Pom("Broj_Dok"))
                ' The displayed number is composed by UnvFormat.OeDokBroj; the raw parts are kept
                ' separately in the hidden columns.
                Broj_Dok = UnvFormat.OeDokBroj(PeOe, TipDok, BrPart)

                Dim ImeZadDepo As String = Konv.ObjVoStr(Pom("ImeKup")).Trim
                'AKO FAKTURI-TE SE  ZA DEPO AFTER CONTROL
                Dim ObjZadForma As String = Konv.ObjVoStr(Pom("ImeObj")).Trim

                ' When an object name is present the customer column shows it first, e.g. object
                ' "A" and customer "B" give "A//B".
                If ObjZadForma <> "" Then
                    ImeZadDepo = ObjZadForma & "//" & ImeZadDepo
                End If
                IznosDec = Konv.ObjVoDec(Pom("Iznos"))

                Dim ImePrevoznik As String = Konv.ObjVoStr(Pom("ImePrev")).Trim
                Dim ZaOZnachi As String = ""
                ' In view mode rows already at status "K" are pre-marked with "+" as an indicator
                ' only, since IzvrsiObrabotka saves nothing in that mode.
                If bStatus = "P" Then
                    If Konv.ObjVoStr(Pom("Dokr_Stat")) = "K" Then
                        ZaOZnachi = "+"
                    End If
                End If
                ' Twelve values in the same order as the twelve DodajKolona calls.
                strRed = New String() {ZaOZnachi, _
                  Broj_Dok, _
                  Format(Convert.ToDateTime(Pom("Datum_Dok")), "dd/MM/yyyy"), _
                  Convert.ToString(Pom("Sifra_Kup")), _
                  ImeZadDepo, _
                  Konv.ObjVoStr(Pom("ImeGrad")).Trim, _
                  Format(IznosDec, "###,###,###.00"), _
                  Konv.ObjVoStr(Pom("Sifra_Prev")), ImePrevoznik, PeOe, TipDok, BrPart}
                lstFra.DodajRedica(strRed)
            End While
            Pom.Close()
            'Isprazen red
            lstFra.DodajRedica()
            lstFra.ZavrsiCrtanjeBezFokus()
            lstFra.PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Filter fields clear bGridAktiven and grid editors set it. txtSifPrev and txtImePrev are not
    ''' wired, so entering them leaves the flag as it was.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtSifra_Oe.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Dok.Enter, AddressOf Pole_Enter
        AddHandler txtDatOd.Enter, AddressOf Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter
        AddHandler txtRegion.Enter, AddressOf Pole_Enter
        AddHandler txtPrevoznik.Enter, AddressOf Pole_Enter
        AddHandler txtStaviPrevoznik.Enter, AddressOf Pole_Enter
        AddHandler chRaspredeleni.Enter, AddressOf Pole_Enter
        AddHandler chNeraspredeleni.Enter, AddressOf Pole_Enter

        AddHandler txtOk.Enter, AddressOf Pole_Enter1
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter1
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter1
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter1
        AddHandler txtKomint.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Returns the inverse of bGridAktiven, so navigation is allowed only while focus is outside
    ''' the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' The same height is passed to OpstiPodatociForma when the form is drawn.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 630
    End Function

    Private Sub cmdPredlozi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPredlozi.Click
        PopolniGrid()
        ' Moving focus to the mark column fires Pole_Enter1, which sets bGridAktiven.
        Me.ActiveControl = txtOk
    End Sub


    ''' <summary>
    ''' View mode only shows a note and clears the grid. Otherwise the array is sized to BrRedici+1
    ''' slots, enough for rows 1 to BrRedici, and Broj tracks the last filled index. Example: with
    ''' five rows where rows 2 and 4 are marked, Broj ends at 1 and Preserve trims the array to two
    ''' entries. With nothing marked Broj stays -1 and the "no documents" message is shown. The grid
    ''' is cleared in every case, so a new suggestion is needed before the next run.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        If bStatus = "P" Then
            TekstPoraki.Text = "(samo pregled)"
            IzbrisiGrid()
            Exit Sub
        End If
        Dim i As Int32, Broj As Int32
        Dim BrRedici As Int32 = lstFra.BrojNaRedici
        ReDim DokZaPopravka(BrRedici)
        Broj = -1
        For i = 1 To BrRedici
            ' Grid rows are addressed from 1.
            If (lstFra.Pole("oklst", i) = "+") Then
                Broj += 1
                DokZaPopravka(Broj).Sifra_Oe = lstFra.Pole("oelst", i)
                DokZaPopravka(Broj).Sifra_Dok = lstFra.Pole("doklst", i)
                DokZaPopravka(Broj).Broj_Dok = lstFra.Pole("brdoklst", i)
                DokZaPopravka(Broj).Sifra_Prev = lstFra.Pole("prevlst", i)
            End If
        Next
        ReDim Preserve DokZaPopravka(Broj)
        Dim Poraki As String
        If Broj >= 0 Then
            Poraki = ""
            If DokZaSpremanje(DokZaPopravka, bStatus, Poraki) Then
                TekstPoraki.Text = Poraki & vbNewLine & resTek.GetStrRob("uspesno")
            Else
                TekstPoraki.Text = Poraki & vbNewLine & resTek.GetStrRob("neuspesno")
            End If
        Else
            TekstPoraki.Text = "NEMA DOKUMENTI ZA ZATVARAWE "
        End If
        IzbrisiGrid()
    End Sub

    Private Structure Fakturi
        Public Sifra_Oe As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
        Public Sifra_Prev As String
    End Structure

    ''' <summary>
    ''' One command object is reused for every document: first sp_Stavi_StatusDok sets the new
    ''' status, then sp_Stavi_Prevoznik stores the carrier, with a blank carrier sent as NULL. An
    ''' exception stops the loop and appends its message, and the function returns False; documents
    ''' already updated before the failure are not reverted here.
    ''' </summary>
    Private Shared Function DokZaSpremanje(ByVal DokZaPopravka() As ObrStatFra.Fakturi, ByVal bStatDok As String, ByRef Poraki As String) As Boolean
        Dim BrDok As Int32 = UBound(DokZaPopravka)
        Dim cmdIF As New SqlCommand
        Try
            Dim i As Int32
            For i = 0 To BrDok
                With cmdIF
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Stavi_StatusDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DokZaPopravka(i).Sifra_Oe))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", DokZaPopravka(i).Sifra_Dok))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", DokZaPopravka(i).Broj_Dok))
                    ' Confirm mode moves a document to "K" and reopen mode moves it back to "R".
                    If bStatDok = "Z" Then
                        .Parameters.Add(New SqlParameter("@Dokr_Stat", "K"))
                    ElseIf bStatDok = "O" Then
                        .Parameters.Add(New SqlParameter("@Dokr_Stat", "R"))
                    End If

                    .ExecuteNonQuery()
                    '''SOCUVAJ I PREVOZNIK
                    .CommandText = "sp_Stavi_Prevoznik"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DokZaPopravka(i).Sifra_Oe))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", DokZaPopravka(i).Sifra_Dok))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", DokZaPopravka(i).Broj_Dok))
                    If DokZaPopravka(i).Sifra_Prev.Trim = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Prev", DokZaPopravka(i).Sifra_Prev.Trim))
                    End If
                    .ExecuteNonQuery()
                End With
            Next
        Catch e As Exception
            Poraki = Poraki & " " & e.Message
            Return False
        End Try
        ' The success text starts on a new line when earlier text is present.
        If Poraki <> "" Then
            Poraki = Poraki & vbNewLine
        End If
        Poraki = Poraki & resTek.GetStrRob("vneseno")
        Return True
    End Function
        
    ''' <summary>
    ''' Always allows the grid to move to another row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean

        Return True
    End Function


    ''' <summary>
    ''' "+" or "." marks the row and "-" unmarks it, and both move to the next row; any other key is
    ''' left unhandled. In confirm mode marking also copies the carrier-to-apply code and name into
    ''' the row, but only when that field is filled, so otherwise the row keeps its existing
    ''' carrier.
    ''' </summary>
    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOk.KeyPress
        If bStatus = "P" Then
            Exit Sub
        End If
        Dim Znak As String = CStr(e.KeyChar)
        Select Case Znak
            Case "+", "."
                txtOk.Text = "+"
                ''Pocetna vrednost.
                If bStatus = "Z" Then
                    If txtStaviPrevoznik.Text.Trim <> "" Then
                        txtSifPrev.Text = txtStaviPrevoznik.Text
                        txtImePrev.Text = lblStaviImePrevoznik.Text
                    End If
                End If
                e.Handled = True
                lstFra.OdiVoNarednaRedica()
            Case "-"
                txtOk.Text = " "
                e.Handled = True
                lstFra.OdiVoNarednaRedica()


        End Select


    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        ' Clears the previous run's messages once the unit code is validated.
        Me.TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' Ten menu entries; index 0 is left empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Meni(9) As String
        Meni(0) = ""

        Meni(1) = "a-obrspremnar"
        Meni(2) = "a-preglnar"
        Meni(3) = "a-obrotspremnar"

        Meni(4) = "a-obrzatvfri"
        Meni(5) = "a-preglfri"
        Meni(6) = "a-obrotvfri"

        Meni(7) = "a-blok-komint"

        Meni(8) = "a-prevoznik"
        Meni(9) = "a-komint"
        Return Meni
    End Function

    ''' <summary>
    ''' Leaves a single empty row without moving focus.
    ''' </summary>
    Private Sub IzbrisiGrid()
        With lstFra
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
        End With
    End Sub

    Private Sub Forma_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F4 prints only while the grid is active, but it is marked handled even when focus is
        ' elsewhere.
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then
                PrikFra()
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub lblPrikDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrikDok.Click
        ' Unlike F4, clicking the label prints regardless of where focus is.
        PrikFra()
    End Sub
    ''' <summary>
    ''' Reads the key parts from the current row's hidden columns. A row index of zero or less, or
    ''' an empty unit code such as on the trailing blank row, shows a message instead of printing.
    ''' An ArithmeticException triggers the identical call once more, and an exception from that
    ''' second call leaves this method.
    ''' </summary>
    Private Sub PrikFra()
        Dim TipDok As String, BrPart As String
        If Me.lstFra.TekovnaRedica <= 0 Then
            MsgBox("Nema selektiran dokument")
            Exit Sub
        End If
        Dim peOe As String = lstFra.Pole("oelst").Trim
        TipDok = lstFra.Pole("doklst").Trim
        BrPart = lstFra.Pole("brdoklst").Trim
        ''Proverka na prazni stavki.
        If peOe = "" Then

            MsgBox("Nema selektiran dokument")
            Exit Sub
        End If
        Try
            IzvMater.FakturaKalkulacija("E", peOe, TipDok, BrPart, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
        Catch mb As ArithmeticException
            IzvMater.FakturaKalkulacija("E", peOe, TipDok, BrPart, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
        End Try
    End Sub

End Class
