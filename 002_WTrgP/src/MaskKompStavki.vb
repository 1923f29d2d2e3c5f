' Builds and drives an editable grid of document lines, each with debit and credit amounts, placed
' on a MaskKomp form, with debit, credit and balance totals shown under it. Rows are loaded from a
' BazaKomp's Stavki array (ZemiStavkiOdObj) or from SqlDataReader results (ProcitajKomp, which
' calls DodajVoGrid for each record). They are written back by ZacuvajStavkiVoObj. The shared flag
' bAktiven records whether the grid is in use: entering a cell editor sets it and refreshes the
' totals, while Escape or ProbajNazadStavki clears it. PredloziKomp marks rows with "+" to match
' the smaller side's total, and ProvSaldo checks the totals shown in the labels.
Imports System.data.SqlClient
Public Class MaskKompStavki
    'Formata VoMaskKomp
    Public bGledajStavki As Boolean = False
    ''' <summary>
    ''' Set by NapredStavki and cleared by NazadStavki; F6 in Forma_KeyDown reads it to choose where
    ''' focus goes.
    ''' </summary>
    Public bAktiven As Boolean = False
    Private resMat As ResN = ResNasi.ResMatDaj()

    Private bBeseVoTxt As OpstTextBox = Nothing
    Private WithEvents txtBrojDok, txtOeDokBroj As New OpstTextBox
    Private WithEvents txtDatum As New OpstTextDatum
    Private WithEvents txtOtvIznos As New NumTextBox("+0")
    Private WithEvents txtDP As New OpstTextBox
    ''' <summary>
    ''' Editor for the first, one-character column, which holds "+" for a selected row or a blank;
    ''' it is also where focus lands on start and after PredloziKomp.
    ''' </summary>
    Public WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtDolzi As New NumTextBox("+0")
    Private WithEvents txtPobaruva As New NumTextBox("+0")
    ''' <summary>
    ''' These three back zero-width columns that keep the raw parts OeDokBroj is built from, so
    ''' ZacuvajStavkiVoObj can store them unformatted.
    ''' </summary>
    Private WithEvents txtOe, txtDok, txtBroj As New OpstTextBox
    Private WithEvents MojList As NasLstEd

    ''' <summary>
    ''' Format string used for every amount put into the grid or the total labels, so Konv.TxtVoDec
    ''' later reads back what was written.
    ''' </summary>
    Private bIznosFormat As String
    ''' <summary>
    ''' Declared WithEvents so Forma_KeyDown receives the host form's KeyDown; the form also gets
    ''' KeyPreview set in Privremeno, so those keys arrive before the focused editor sees them.
    ''' </summary>
    Private WithEvents bVoForma As MaskKomp
    Private pnlDodPod As New GroupBox
    Private pnlStavki As New Panel
    Private lblpSaldo, lblpDolzi, lblpPobaruva, lblSaldo, lblDolzi, lblPobaruva As New Label

    Public Sub New(ByVal VoForma As MaskKomp)
        bVoForma = VoForma
        ' Runs after bVoForma is stored, since the key and cell handlers wired during setup refer
        ' to it.
        StavkiInic(VoForma)
    End Sub

    Public Sub StavkiInic(ByVal  VoForma As Form)
        ' Order matters: the flag is reset, the grid is built into pnlStavki, the panel goes onto
        ' the form, amount formats are set, key preview is turned on, and only then can focus move
        ' to txtPlus.
        Call NazadStavki()
        Call OtvoriLista(pnlStavki)
        VoForma.Controls.Add(pnlStavki)
        PostaviNumParam()
        Call Privremeno(VoForma)
        VoForma.ActiveControl = txtPlus
    End Sub

    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim fnt9 As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim fntnum9 As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fntKolona As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim fntnumKolona As New System.Drawing.Font(TekProm.fontTekNum, 9)
        With pnlStavki
            ' The panel sits below the form's own fields at y=266; the totals box is placed inside
            ' it at y=220, under the list, which spans y=5 to 210.
            .Location = New System.Drawing.Point(0, 266)
            .Size = New System.Drawing.Size(890, 325)
            .BringToFront()
        End With
        With pnlDodPod
            .Location = New Point(16, 220)
            .Size = New Size(850, 40)
        End With

        With lblpSaldo
            .Location = New System.Drawing.Point(2, 14)
            .Size = New System.Drawing.Size(95, 17)
            .Text = resMat.GetStrRob("mp-saldo")
        End With
        With lblSaldo
            .Location = New System.Drawing.Point(100, 14)
            .Size = New System.Drawing.Size(120, 17)
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End With
        With lblpDolzi
            .Location = New System.Drawing.Point(242, 14)
            .Size = New System.Drawing.Size(95, 17)
            .Text = resMat.GetStrRob("mp-dolzi")
        End With
        With lblDolzi
            .Location = New System.Drawing.Point(340, 14)
            .Size = New System.Drawing.Size(120, 17)
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End With
        With lblpPobaruva
            .Location = New System.Drawing.Point(482, 14)
            .Size = New System.Drawing.Size(95, 17)
            .Text = resMat.GetStrRob("mp-pobar")
        End With
        With lblPobaruva
            .Location = New System.Drawing.Point(580, 14)
            .Size = New System.Drawing.Size(120, 17)
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End With

        Call pnlDodPod.Controls.AddRange(New Control() {lblpSaldo, lblSaldo, _
                                                        lblpDolzi, lblDolzi, _
                                                        lblpPobaruva, lblPobaruva})

        txtBrojDok.Font = fntnum9
        txtOeDokBroj.Font = fntnum9
        txtDatum.Font = fntnum9
        txtOtvIznos.Font = fntnum9
        txtPlus.Font = fntnum9
        txtDolzi.Font = fntnum9
        txtPobaruva.Font = fntnum9

        ' The order of the DodajKolona calls below fixes the column positions, so the 11-element
        ' arrays built in ZemiStavkiOdObj and DodajVoGrid must list values in this same order.
        MojList = New NasLstEd("Mojlist", 2, 5, 850, 205, Nothing, True, fntKolona, fnt9)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        MojList.DodajKolona("plus", "", txtPlus, 20, False, Nothing)
        MojList.DodajKolona("brojdok", resMat.GetStrRob("mt-brojdok"), txtBrojDok, 120, False, Nothing)
        MojList.DodajKolona("oedokbroj", resMat.GetStrRob("mt-oedokbroj"), txtOeDokBroj, 210, True, Nothing)
        MojList.DodajKolona("otviznos", resMat.GetStrRob("mt-otv-iznos"), txtOtvIznos, 110, True, Nothing)
        ' Holds "D" or "P", which tells txtPlus_KeyPress whether the open amount goes into the
        ' debit or the credit column.
        MojList.DodajKolona("dp", "", txtDP, 20, True, Nothing)
        MojList.DodajKolona("datum", resMat.GetStrRob("mt-datum"), txtDatum, 100, False, Nothing)
        MojList.DodajKolona("dolzi", resMat.GetStrRob("mt-dolzi"), txtDolzi, 110, False, Nothing)
        MojList.DodajKolona("pobaruva", resMat.GetStrRob("mt-pobaruva"), txtPobaruva, 110, False, Nothing)
        ' Width 0 keeps these three columns hidden while their values still travel with each row.
        MojList.DodajKolona("sifra_oe", "", txtOe, 0, True, Nothing)
        MojList.DodajKolona("sifra_dok", "", txtDok, 0, True, Nothing)
        MojList.DodajKolona("broj_dok", "", txtBroj, 0, True, Nothing)

        ' Every load path ends with one empty row like this, so there is always a blank row to
        ' type into.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        ' OdiVoNovRed is called back by the list when it moves rows; it always returns True and
        ' always passes 0 to PostaviBoja, whatever row is given.
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        ' The cell editors are placed on the same panel as the list, next to the totals box.
        Call VoPanel.Controls.AddRange(New Control() {MojList, txtPlus, _
                                                 txtBrojDok, txtOeDokBroj, txtOtvIznos, _
                                                 txtDP, txtDatum, txtDatum.DatumBox, _
                                                 txtDolzi, txtPobaruva, txtOe, txtDok, _
                                                 txtBroj, pnlDodPod})

        Call DodajHandleri()
        MojList.Pocni()

        txtPlus.MaxLength = 1

    End Sub

    ''' <summary>
    ''' Totals are recomputed each time the list enters a new row, so the labels keep up with edits.
    ''' </summary>
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi()
    End Sub

    ''' <summary>
    ''' Adds up the debit and credit cells of every row, then shows both sums and their difference.
    ''' For example, rows with 100/0 and 0/40 give debit 100, credit 40 and balance 60. Rows that
    ''' are zero on both sides add nothing anyway.
    ''' </summary>
    Private Sub PrikSumi()
        Dim iRed As Integer
        Dim UkDolzi As Decimal = 0
        Dim UkPobaruva As Decimal = 0
        Dim UkIznos As Decimal

        ' Rows whose two amounts both read as zero are skipped.
        For iRed = 1 To MojList.BrojNaRedici
            If Konv.TxtVoDec(MojList.Pole("dolzi", iRed)) <> 0 OrElse _
                Konv.TxtVoDec(MojList.Pole("pobaruva", iRed)) <> 0 Then
                UkDolzi += Konv.TxtVoDec(MojList.Pole("dolzi", iRed))
                UkPobaruva += Konv.TxtVoDec(MojList.Pole("pobaruva", iRed))
            End If
        Next
        lblDolzi.Text = UkDolzi.toString(bIznosFormat)
        lblPobaruva.Text = UkPobaruva.ToString(bIznosFormat)
        lblSaldo.Text = (UkDolzi - UkPobaruva).ToString(bIznosFormat)
    End Sub

    Private Sub PostaviNumParam()
        ' Both amount editors get the same format as the labels, so typed and summed values look
        ' alike.
        txtDolzi.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtPobaruva.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim ii As Integer = 0

        MojList.PostaviBoja(ii)
        Return True
    End Function

    Private Sub Privremeno(ByVal VoForma As Form)
        VoForma.KeyPreview = True
    End Sub

    ''' <summary>
    ''' F6 toggles focus between the grid and the form's txtDatum_Komp depending on bAktiven. F4
    ''' opens KartKup and F9 opens KartDob, but only without Alt. Handled stops the key from going
    ''' further.
    ''' </summary>
    Private Sub Forma_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles bVoForma.KeyDown
        If e.KeyCode = Keys.F6 Then
            If bAktiven = False Then
                bVoForma.ActiveControl = txtPlus
            Else
                bVoForma.ActiveControl = bVoForma.txtDatum_Komp
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            e.Handled = True
            bVoForma.KartKup(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F9 AndAlso e.Alt = False Then
            bVoForma.KartDob(Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only the visible editors are hooked; the hidden code columns get no Enter or KeyDown
    ''' handling.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtBrojDok.Enter, AddressOf Pole_Enter
        AddHandler txtOeDokBroj.Enter, AddressOf Pole_Enter
        AddHandler txtPlus.Enter, AddressOf Pole_Enter
        AddHandler txtOtvIznos.Enter, AddressOf Pole_Enter
        AddHandler txtDP.Enter, AddressOf Pole_Enter
        AddHandler txtDatum.Enter, AddressOf Pole_Enter
        AddHandler txtDolzi.Enter, AddressOf Pole_Enter
        AddHandler txtPobaruva.Enter, AddressOf Pole_Enter

        AddHandler txtBrojDok.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtOeDokBroj.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPlus.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtOtvIznos.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDP.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDatum.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDolzi.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPobaruva.KeyDown, AddressOf Pole_KeyDown

    End Sub

    ''' <summary>
    ''' Escape sends the list back to the brojdok cell, switches the grid off if it was on, and
    ''' moves focus to the form's date field.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            MojList.VratiSeVoKelija("brojdok")
            Call ProbajNazadStavki()
            bVoForma.ActiveControl = bVoForma.txtDatum_Komp
        End If
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Remembers which control was active when a cell editor gained focus.
        bBeseVoTxt = CType(bVoForma.ActiveControl, OpstTextBox)
        If bGledajStavki = True AndAlso bAktiven = False Then
            Call NapredStavki()
        End If
    End Sub

    ''' <summary>
    ''' Public so the host form can leave the grid; it does nothing unless bGledajStavki is set and
    ''' the grid is active.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If bGledajStavki = True AndAlso bAktiven = True Then
            Call NazadStavki()
        End If
    End Sub

    Private Sub NapredStavki()
        bAktiven = True
        PrikSumi()
    End Sub

    Private Sub NazadStavki()
        bAktiven = False
    End Sub

    ''' <summary>
    ''' Replaces the grid's contents with one row per item of MojKomp.Stavki. When Stavki is
    ''' Nothing, only the trailing empty row is left. The otviznos and dp cells of these rows stay
    ''' empty.
    ''' </summary>
    Public Sub ZemiStavkiOdObj(ByVal MojKomp As BazaKomp)
        Dim iStavka As Integer
        Dim i As String = ""
        Dim VoGrid() As String

        MojList.PocniCrtanje()
        MojList.BrisiLista()

        If MojKomp.Stavki IsNot Nothing Then
        For iStavka = 0 To MojKomp.Stavki.GetUpperBound(0)
            With MojKomp.Stavki(iStavka)
                ' The combined document reference is left blank when all three code parts are "0",
                ' or when all three are empty; only otherwise is it formatted.
                If .StSifra_Oe = "0" AndAlso .StSifra_dok = "0" AndAlso _
                    .StBroj_dok = "0" Then
                    i = ""
                ElseIf .StSifra_Oe = "" AndAlso .StSifra_dok = "" AndAlso _
                    .StBroj_dok = "" Then
                    i = ""
                Else
                    i = UnvFormat.OeDokBroj(.StSifra_Oe, .StSifra_dok, .StBroj_dok)
                End If
                VoGrid = New String() {"", .StBrojdok, _
                                       i, "", "", .StDatum_dok.ToShortDateString, _
                                       .StDolzi.ToString(bIznosFormat), .StPobaruva.ToString(bIznosFormat), _
                                       .StSifra_Oe, .StSifra_dok, .StBroj_dok}
            End With
            MojList.DodajRedica(VoGrid)
        Next
        End If

        MojList.DodajRedica()
        ' The BezFokus variants finish drawing without moving keyboard focus into the list.
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' With Prv True, the list is cleared and drawing starts, but the method returns before adding
    ''' the empty row or finishing drawing. A later call with Prv False appends its rows and
    ''' completes the list. The reader is closed in both cases.
    ''' </summary>
    Public Sub ProcitajKomp(ByVal KupDob As String, ByVal CitacKonfig As SqlDataReader, _
                            ByVal Prv As Boolean)

        If Prv = True Then
            MojList.PocniCrtanje()
            MojList.BrisiLista()
        End If

        With CitacKonfig
            Do While .Read
                DodajVoGrid(KupDob, CitacKonfig)
            Loop
            .Close()
        End With
        If Prv = True Then
            Return
        End If
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Picks the smaller total as the amount to match. If debit 150 (rows 100 and 50) is more than
    ''' credit 120, debit rows are consumed in order: row 1 is marked and 100 is used, then row 2 is
    ''' cut to 20 and marked. Any later debit rows are set to 0. Rows on the other side are just
    ''' marked with "+". On equal totals the "D" branch is taken.
    ''' </summary>
    Public Sub PredloziKomp()
        Dim iRed As Integer
        Dim iDolzi, iPobaruva, UkPlus, OtvIznos As Decimal
        Dim KupDob As String

        Call PrikSumi()
        If Konv.TxtVoDec(lblDolzi.Text) > Konv.TxtVoDec(lblPobaruva.Text) Then
            ' Here "P" and "D" name the side being cut back; they are separate from the "K"/"D"
            ' codes DodajVoGrid takes.
            KupDob = "P"
            OtvIznos = Konv.TxtVoDec(lblPobaruva.Text)
        Else
            KupDob = "D"
            OtvIznos = Konv.TxtVoDec(lblDolzi.Text)
        End If
        UkPlus = 0

        With MojList
            For iRed = 1 To MojList.BrojNaRedici
                iDolzi = Konv.TxtVoDec(.Pole("dolzi", iRed))
                iPobaruva = Konv.TxtVoDec(.Pole("pobaruva", iRed))

                If KupDob = "D" AndAlso iPobaruva <> 0 Then
                    If UkPlus >= OtvIznos Then
                        .Stavi("pobaruva", iRed, 0.ToString(bIznosFormat))
                    ElseIf UkPlus + iPobaruva <= OtvIznos Then
                        UkPlus = UkPlus + iPobaruva
                        .Stavi("plus", iRed, "+")
                    Else
                        .Stavi("pobaruva", iRed, (OtvIznos - UkPlus).ToString(bIznosFormat))
                        .Stavi("plus", iRed, "+")
                        UkPlus = OtvIznos
                    End If
                ElseIf KupDob = "P" AndAlso iDolzi <> 0 Then
                    If UkPlus >= OtvIznos Then
                        .Stavi("dolzi", iRed, 0.ToString(bIznosFormat))
                    ElseIf UkPlus + iDolzi <= OtvIznos Then
                        UkPlus = UkPlus + iDolzi
                        .Stavi("plus", iRed, "+")
                    Else
                        .Stavi("dolzi", iRed, (OtvIznos - UkPlus).ToString(bIznosFormat))
                        .Stavi("plus", iRed, "+")
                        UkPlus = OtvIznos
                    End If
                ElseIf (KupDob = "P" And iPobaruva <> 0) OrElse (KupDob = "D" AndAlso iDolzi <> 0) Then
                    .Stavi("plus", iRed, "+")
                End If

            Next
        End With

        ' NapredStavki at the end also reruns PrikSumi, so the labels reflect the reduced amounts.
        MojList.OsveziOdLista()
        bVoForma.ActiveControl = txtPlus
        txtPlus.SelectAll()
        Call NapredStavki()
    End Sub

    ''' <summary>
    ''' Adds a row only for what is still open: the amount minus what has been paid. With "K", a
    ''' nonzero open debit becomes a "D" row; with "D", a nonzero open credit becomes a "P" row. Any
    ''' other record adds nothing. For example, debit 500 with 200 paid gives otviznos 300, dp "D",
    ''' debit 300 and credit 0.
    ''' </summary>
    Public Sub DodajVoGrid(ByVal KupDob As String, ByVal CitacKonfig As SqlDataReader)
        Dim IstAdd() As String
        Dim BrojDok, OeDokBroj As String
        Dim DatumDok As Date
        Dim sifra_oe, sifra_dok, broj_dok As String
        Dim dolzi, pobaruva, plateno_dolzi, plateno_pobar, ost_dolzi, ost_pobaruva As Decimal
        Dim sDP As Decimal
        Dim VidDolzi As String
        Dim OtvIznos, UkOtvIznos As Decimal

        dolzi = Konv.ObjVoDec(CitacKonfig("dolzi"))
        pobaruva = Konv.ObjVoDec(CitacKonfig("pobaruva"))
        plateno_dolzi = Konv.ObjVoDec(CitacKonfig("plateno_dolzi"))
        plateno_pobar = Konv.ObjVoDec(CitacKonfig("plateno_pobar"))
        sifra_oe = Konv.ObjVoStr(CitacKonfig("sifra_oe"))
        sifra_dok = Konv.ObjVoStr(CitacKonfig("sifra_dok"))
        broj_dok = Konv.ObjVoStr(CitacKonfig("broj_dok"))
        OeDokBroj = UnvFormat.OeDokBroj(sifra_oe, sifra_dok, broj_dok)
        BrojDok = Konv.ObjVoStr(CitacKonfig("brojdok"))
        DatumDok = Konv.ObjVoDate(CitacKonfig("datum_dok"))
        ost_dolzi = dolzi - plateno_dolzi
        ost_pobaruva = pobaruva - plateno_pobar
        If KupDob = "K" AndAlso ost_dolzi <> 0 Then
            OtvIznos = ost_dolzi
            UkOtvIznos = 0
            VidDolzi = "D"
        ElseIf KupDob = "D" AndAlso ost_pobaruva <> 0 Then
            OtvIznos = 0
            UkOtvIznos = ost_pobaruva
            VidDolzi = "P"
        Else
            Exit Sub
        End If
        ' One of the two is always 0 here, so the sum is just the open amount on the chosen side.
        sDP = (OtvIznos + UkOtvIznos)

        IstAdd = New String() {"", BrojDok, _
                               OeDokBroj, _
                               sDP.ToString(bIznosFormat), VidDolzi, _
                               DatumDok.ToShortDateString, OtvIznos.ToString(bIznosFormat), _
                               UkOtvIznos.ToString(bIznosFormat), _
                               sifra_oe, sifra_dok, broj_dok}
        MojList.DodajRedica(IstAdd)

    End Sub

    ''' <summary>
    ''' Only rows with a nonzero amount are kept, which drops the trailing blank row. Dates and
    ''' amounts are converted from the cell text with CDate and CDec. If no row qualifies, the array
    ''' is left unassigned and Stavki is set to Nothing, which ZemiStavkiOdObj accepts.
    ''' </summary>
    Public Sub ZacuvajStavkiVoObj(ByVal MojKomp As BazaKomp)
        Dim iRed As Integer
        Dim ArrStav() As StaKomp
        Dim iArrStav As Integer = 0

        For iRed = 1 To MojList.BrojNaRedici
            If Konv.TxtVoDec(MojList.Pole("dolzi", iRed)) <> 0 OrElse _
                Konv.TxtVoDec(MojList.Pole("pobaruva", iRed)) <> 0 Then
                iArrStav += 1
                ReDim Preserve ArrStav(iArrStav - 1)
                With ArrStav(iArrStav - 1)
                    .StBrojdok = MojList.Pole("brojdok", iRed)
                    .StSifra_Oe = MojList.Pole("sifra_oe", iRed)
                    .StSifra_dok = MojList.Pole("sifra_dok", iRed)
                    .StBroj_dok = MojList.Pole("broj_dok", iRed)
                    .StDatum_dok = CDate(MojList.Pole("datum", iRed))
                    .StDolzi = CDec(MojList.Pole("dolzi", iRed))
                    .StPobaruva = CDec(MojList.Pole("pobaruva", iRed))
                End With
            End If
        Next
        MojKomp.Stavki = ArrStav
    End Sub

    ''' <summary>
    ''' Resets the grid to a single empty row and, unlike the BezFokus loads, gives it focus, then
    ''' switches the grid off.
    ''' </summary>
    Public Sub StavkiOdPocetok()
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.Pocni()
        Call NazadStavki()
    End Sub

    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress

        ' "+", "." or space marks the row and copies the open amount into the debit cell when dp
        ' is "D", or into the credit cell for any other dp value, including empty. "-" clears the
        ' mark and zeroes both amounts. Both cases move to the next row; other keys are left to
        ' the editor.
        Select Case CStr(e.KeyChar)
            Case "+", ".", " "
                txtPlus.Text = "+"
                If txtDP.Text = "D" Then
                    txtDolzi.Text = txtOtvIznos.Text
                Else
                    txtPobaruva.Text = txtOtvIznos.Text
                End If
                e.Handled = True
                MojList.OdiVoNarednaRedica()
            Case "-"
                txtPlus.Text = " "
                txtDolzi.Text = 0.ToString(bIznosFormat)
                txtPobaruva.Text = 0.ToString(bIznosFormat)
                e.Handled = True
                MojList.OdiVoNarednaRedica()

        End Select
    End Sub

    ''' <summary>
    ''' Uses the label totals from the last PrikSumi. Returns True when they agree; otherwise it
    ''' returns whatever Msg.Norrelor gives for the "ne-e-saldo-0" message.
    ''' </summary>
    Public Function ProvSaldo() As Boolean
        Dim bOK As Boolean = True
        If Konv.TxtVoDec(lblDolzi.Text) <> Konv.TxtVoDec(lblPobaruva.Text) Then
            bOK = Msg.Norrelor("ne-e-saldo-0", DaNe.Ne, True)
        End If
        Return bOK
    End Function

End Class
