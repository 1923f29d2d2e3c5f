' Windows Forms dialog that lets the user edit a list of BazaKatSerKlas.KatSerKlasStru records in
' an editable grid and returns the edited list to its caller. The constructor stores the incoming
' array and the mode strings, builds the grid and buttons in OtvoriLista, then loads the rows
' through NapolniGrid. Cell-exit callbacks look records up through BazaKatSerKlas, copy them into
' the current row, and can number the following rows of the same article. Confirm, back and
' free-entry actions (buttons, function keys, Alt+A) store a KakoPopolniPotvrda value and close
' the form, and only confirming runs ProveriPodatoci first. However the form closes, the Closed
' handler rebuilds bacStaSer from the grid and sets ImaRezultat, so callers should read
' acStaSerDaj, KakoPotvrda and PecatiDali after the form has closed.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Math

Imports WTrgP.Konv
Imports WTrgP.TextTabela


#Const CRYST_REP = True

Public Class NorrelorKatSerBrKlas

    ''' <summary>
    ''' acStaSer fills the grid and is also the starting result; wKakovVnes ("V" or other) chooses
    ''' between free and bound entry, wVlIzl ("I" or "V") controls the free-entry button and the
    ''' auto-numbering option, and wSifOe is kept for PredloziSerBr.
    ''' </summary>
    Public Sub New(ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru, _
        ByVal wKakovVnes As String, ByVal wVlIzl As String, ByVal wSifOe As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        bacStaSer = acStaSer
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(30, 30)
        ' KeyPreview lets the form's KeyDown and KeyUp handlers see Alt+A and the function keys
        ' before the focused editor box does.
        Me.KeyPreview = True

        Me.Text = resTek.GetStrRob("evid-ser-br")

        ' The mode strings must be stored before OtvoriLista runs, because it reads bKakovVnes and
        ' bVlIzl to label and show cmdSlobVnes and the auto-numbering box.
        bKakovVnes = wKakovVnes
        bVlIzl = wVlIzl
        bTekOe = wSifOe

        ' OtvoriLista creates lstStavki, so it has to run before NapolniGrid fills it.
        OtvoriLista(pnlStavki)

        NapolniGrid(acStaSer)
        ' Editing starts in the extension box, whose exit callback drives the record lookups and
        ' the auto-numbering.
        Me.ActiveControl = txtKontrSerExt

    End Sub

#Region " Laicknip "
    ''' <summary>
    ''' Holds the incoming records until the form closes, and after that the rows rebuilt from the
    ''' grid by PotvrdiStavki; acStaSerDaj returns it.
    ''' </summary>
    Private bacStaSer() As BazaKatSerKlas.KatSerKlasStru
    Private Const SirinaForma As Integer = 1200
    ''' <summary>
    ''' Panel size in pixels; VisinaForma is also used as the X position of lblPopolniSerBr.
    ''' </summary>
    Private Const VisinaForma As Integer = 600
    Private resMat As ResN = ResNasi.ResMatDaj
    Private bGridAktiven As Boolean = True

    ''' <summary>
    ''' Set to True in Me_Closed on every close, whatever button or key was used.
    ''' </summary>
    Private bImaRezultat As Boolean = False
    ''' <summary>
    ''' Stays Nisto if the window is closed without one of the confirm, back or free-entry actions.
    ''' </summary>
    Private bKakoPotvrda As KakoPopolniPotvrda = KakoPopolniPotvrda.Nisto
    ''' <summary>
    ''' Set only through CistoPotvrdiPec, which is reached from btnPotvrdiPec or F3.
    ''' </summary>
    Private bPecatiDali As Boolean = False
    ''' <summary>
    ''' Compared with "V" in four places: the free-entry branch of txtKontrSerExt_Izlez, the refusal
    ''' in PredloziSerBr, the cmdSlobVnes label, and the result chosen by CistoSlobVnes.
    ''' </summary>
    Private bKakovVnes As String
    ''' <summary>
    ''' "I" adds cmdSlobVnes, enables CistoSlobVnes and hides the auto-number option; "V" allows
    ''' auto-numbering in txtKontrSerExt_Izlez.
    ''' </summary>
    Private bVlIzl As String
    ''' <summary>
    ''' Passed to PredloziSerBr as the first query argument; "1" and "91" each choose the other
    ''' value as the second argument.
    ''' </summary>
    Private bTekOe As String
    ''' <summary>
    ''' Article of the last auto-numbered block, so later rows of the same article do not trigger
    ''' the numbering again.
    ''' </summary>
    Private bTekArt As String

    ''' <summary>
    ''' Dialog result read through KakoPotvrda. PotvrdaCelDok comes from F8, F3 and the confirm
    ''' buttons. PotvrdaNazadNaDok comes from F2, Alt+A and btnPotv_OdiNazad. BaraSlobodenVnes or
    ''' BaraVrzanVnes comes from F5 or cmdSlobVnes, depending on bKakovVnes.
    ''' </summary>
    Enum KakoPopolniPotvrda As Integer
        Nisto
        PotvrdaCelDok
        PotvrdaNazadNaDok
        BaraSlobodenVnes
        BaraVrzanVnes
    End Enum
#End Region

#Region " OtvoriLista "
    ''' <summary>
    ''' Builds the grid columns with their editor boxes and callbacks, then places the grid, buttons
    ''' and auto-number controls on VoPanel. The column order here must match the 12-element row
    ''' array built in NapolniGrid.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Const FontVelicinaLs As Integer = 10
        Dim FontTekNumLs As New Font(TekProm.fontTekNum, FontVelicinaLs)
        Dim FontTekLs As New Font(TekProm.fontTek, FontVelicinaLs)
        Dim FontTekNumKolonaLs As New Font(TekProm.fontTekNum, FontVelicinaLs)
        Dim OpisPlus As String = ""

        Dim bBezKontrolniPosebno As Boolean = False
        ' With MDSamoSerBr = "D", the altkontrser, boja, imeboja, masa and sila columns get width
        ' 0 and the same True flag as the leading columns, and opis widens from 50 to 250.
        If TekParam.MDSamoSerBr = "D" Then bBezKontrolniPosebno = True

        txtKontrSer.Font = FontTekNumKolonaLs
        txtKontrSerExt.Font = FontTekNumKolonaLs
        txtAltKontrSer.Font = FontTekNumKolonaLs
        txtOpis.Font = FontTekLs
        txtGodProiz.Font = FontTekNumKolonaLs
        txtDrugo3.Font = FontTekNumKolonaLs
        txtImeDr3.Font = FontTekLs
        txtMasa_Kgr.Font = FontTekNumKolonaLs
        txtSila_KW.Font = FontTekNumKolonaLs

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 1190, 550, _
            Nothing, True, _
            FontTekNumLs, FontTekLs)
        lstStavki.MozeBrisenjeRed = False

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The fifth argument is True for the four leading columns and False for the columns
            ' the user fills in; the last argument, where given, is the callback tied to that
            ' column's editor box.
            .DodajKolona("dalinov", resMat.GetStrRob("dalinov"), txtDaliNov, _
                          50, True, Nothing)

            .DodajKolona("sifra_art", resMat.GetStrRob("m-art"), _
                txtSifra_Art, 70, True, Nothing)
            .DodajKolona("imeart", resMat.GetStrRob("m-imeart"), _
                    txtImeArt, 200, True, Nothing)

            .DodajKolona("kontrser", resMat.GetStrRob("serbr"), txtKontrSer, _
                131, True, Nothing)

            ' The heading key for this column changes with MDSamoSerBr, while the messages in
            ' ProveriPodatoci always use m-brsasia.
            OpisPlus = "m-brsasia"
            If TekParam.MDSamoSerBr = "D" Then OpisPlus = "m-fabrbr"
            .DodajKolona("kontrserext", resMat.GetStrRob(OpisPlus), _
                txtKontrSerExt, 185, False, AddressOf txtKontrSerExt_Izlez)

            .DodajKolona("altkontrser", resMat.GetStrRob("m-brmotor"), txtAltKontrSer, _
                ObjVoInt(IIf(bBezKontrolniPosebno, 0, 140)), bBezKontrolniPosebno, _
                AddressOf txtAltKontrSer_Izlez)

            .DodajKolona("godproiz", resMat.GetStrRob("m-godproiz"), txtGodProiz, _
                80, False, AddressOf txtGodProiz_Izlez)
            .DodajKolona("boja", resTek.GetStrRob("boja"), txtDrugo3, _
                ObjVoInt(IIf(bBezKontrolniPosebno, 0, 40)), bBezKontrolniPosebno, Nothing)
            .DodajKolona("imeboja", resTek.GetStrRob("m-bojakaroser"), txtImeDr3, _
                ObjVoInt(IIf(bBezKontrolniPosebno, 0, 70)), bBezKontrolniPosebno, Nothing)

            .DodajKolona("masa", resMat.GetStrRob("masa_kgr"), txtMasa_Kgr, _
                ObjVoInt(IIf(bBezKontrolniPosebno, 0, 70)), bBezKontrolniPosebno, Nothing)
            .DodajKolona("sila", resMat.GetStrRob("sila_kw"), txtSila_KW, _
                ObjVoInt(IIf(bBezKontrolniPosebno, 0, 70)), bBezKontrolniPosebno, Nothing)

            .DodajKolona("opis", resMat.GetStrRob("m-opis"), txtOpis, _
                ObjVoInt(IIf(bBezKontrolniPosebno, 250, 50)), False, _
                AddressOf txtOpis_Izlez)

            ' NapolniGrid clears and refills the rows right after construction, so this row only
            ' exists until then.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed returns True for every row number.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .Pocni()
        End With ' lstStavki 


        Me.Controls.Add(VoPanel)
        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifra_Art, txtImeArt, txtKontrSer, _
            txtKontrSerExt, txtAltKontrSer, txtGodProiz, txtOpis, txtDaliNov, _
            txtDrugo3, txtImeDr3, txtMasa_Kgr, txtSila_KW})
        VoPanel.Location = New Point(0, 0)
        VoPanel.Size = New Size(SirinaForma, VisinaForma)


        ' The action buttons sit in one row at y 560, each starting 150 pixels to the right of the
        ' previous one.
        With btnPotvrdi
            .Location = New Point(20, 560)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-potv-dok")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With ' btnPotvrdi
        VoPanel.Controls.Add(btnPotvrdi)

        With btnPotvrdiPec
            .Location = New Point(170, 560)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-potv-pec-dok")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With ' btnPotvrdiPec

        With btnPotv_OdiNazad
            .Location = New Point(320, 560)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-poni")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With ' btnPotv_OdiNazad
        VoPanel.Controls.Add(btnPotv_OdiNazad)

        ' The label follows bKakovVnes, and " (F5)" is appended because Preview_KeyUp maps F5 to
        ' the same CistoSlobVnes.
        With cmdSlobVnes
            .Location = New Point(470, 560)
            .Size = New System.Drawing.Size(120, 35)
            If bKakovVnes = "V" Then
                .Text = resTek.GetStrRob("cmd-slob-vnes")
            Else
                .Text = resTek.GetStrRob("cmd-def-vnes")
            End If
            .Text = .Text & " (F5)"
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With ' cmdSlobVnes
        ' Added only in mode "I", which matches the guard in CistoSlobVnes that also ignores F5 in
        ' other modes.
        If bVlIzl = "I" Then
            VoPanel.Controls.Add(cmdSlobVnes)
        End If

        With lblPopolniSerBr
            .Location = New Point(VisinaForma, 560)
            .Size = New System.Drawing.Size(152 + 4, 22)
            .Text = resTek.GetStrRob("poplni_so_serbr")
            .TabStop = False
        End With ' lblPopolniSerBr
        VoPanel.Controls.Add(lblPopolniSerBr)

        With txtPopolniSerBr
            ' Each control starts 3 pixels right of the previous one's right edge: 600 + 156 + 3 =
            ' 759 for the box, and 759 + 30 + 3 = 792 for the second label.
            .Location = New Point(lblPopolniSerBr.Left + lblPopolniSerBr.Width + 3, 560)
            .Size = New System.Drawing.Size(30, 22)
            .TabStop = False
        End With ' txtPopolniSerBr
        VoPanel.Controls.Add(txtPopolniSerBr)

        With lblOpisPopolniSerBr
            .Location = New Point(txtPopolniSerBr.Left + txtPopolniSerBr.Width + 3, 560)
            .Size = New System.Drawing.Size(70, 22)
            .Text = resTek.GetStrRob("m-dod-dane")
            .TabStop = False
        End With ' lblOpisPopolniSerBr
        VoPanel.Controls.Add(lblOpisPopolniSerBr)

        ' txtPopolniSerBr holds "D" or "N". In mode "I" it is hidden and forced to "N"; otherwise
        ' its starting value comes from the DaliPredlogSerBr parameter and the user may change it.
        If bVlIzl = "I" Then
            lblPopolniSerBr.Visible = False
            txtPopolniSerBr.Visible = False
            lblOpisPopolniSerBr.Visible = False

            txtPopolniSerBr.Text = "N"
        Else
            lblPopolniSerBr.Visible = True
            txtPopolniSerBr.Visible = True
            lblOpisPopolniSerBr.Visible = True

            ' zemi od parametar dali pocetno e daden predlog za popolnuvanje na sleden serbr
            If TekParam.ZemiStr("DaliPredlogSerBr") = "D" Then
                txtPopolniSerBr.Text = "D"
            Else
                txtPopolniSerBr.Text = "N"
            End If
        End If

    End Sub 'OtvoriLista
#End Region

#Region " OdiVoNovRed/NajdiDodPolinja "

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True

    End Function 'OdiVoNovRed

    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) _
        Handles lstStavki.BaraAktiviranjePole

        If KlucRedica = "so_gamb" Then
        End If

    End Sub 'MojList_BaraAktiviranjePole

    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)


    End Sub 'NajdiDodPolinja
#End Region

#Region " PotvrdiStavki "
    ''' <summary>
    ''' Rebuilds bacStaSer from the grid, keeping only rows that have both an article and a serial,
    ''' packed from index 0 in grid order. Grid rows are 1-based, hence i + 1. Example: three rows
    ''' where row 2 has no serial give a two-element array holding rows 1 and 3. Always returns
    ''' True.
    ''' </summary>
    Private Function PotvrdiStavki() As Boolean
        Dim i As Integer

        Dim j As Integer
        Dim wPoz As Integer = -1

        Dim BrojRedici As Integer = lstStavki.BrojNaRedici

        ' Starts from a zero-length array, which is the result when the grid has no rows.
        ReDim bacStaSer(-1)

        If BrojRedici <= 0 Then Return True
        ' One slot per grid row plus one; the ReDim Preserve below cuts off the slots left unused.
        ReDim bacStaSer(BrojRedici)


        For i = 0 To BrojRedici - 1

            Dim wKontrSer As String = lstStavki.Pole("kontrser", i + 1).Trim
            Dim wSifArt As String = lstStavki.Pole("sifra_art", i + 1).Trim

            If wSifArt <> "" AndAlso wKontrSer <> "" Then

                wPoz = wPoz + 1
                j = wPoz

                bacStaSer(j).Sifra_Art = wSifArt
                bacStaSer(j).ImeArt = lstStavki.Pole("imeart", i + 1).Trim
                bacStaSer(j).KontrSer = wKontrSer
                bacStaSer(j).KontrSerExt = lstStavki.Pole("kontrserext", i + 1).Trim
                ' treba da virve i altkontrser
                bacStaSer(j).AltKontrSer = lstStavki.Pole("altkontrser", i + 1).Trim
                ' Year, mass and power are converted from cell text with TxtVoInt and TxtVoDec;
                ' the other fields are copied as trimmed text.
                bacStaSer(j).GodProiz = TxtVoInt(lstStavki.Pole("godproiz", i + 1))
                bacStaSer(j).Opis = lstStavki.Pole("opis", i + 1).Trim
                bacStaSer(j).DaliNov = lstStavki.Pole("dalinov", i + 1).Trim
                bacStaSer(j).Sifra_Boja = lstStavki.Pole("boja", i + 1).Trim
                bacStaSer(j).ImeBoja = lstStavki.Pole("imeboja", i + 1).Trim

                bacStaSer(j).Masa_Kgr = TxtVoDec(lstStavki.Pole("masa", i + 1))
                bacStaSer(j).Sila_KW = TxtVoDec(lstStavki.Pole("sila", i + 1))
            End If


        Next i

        ' wPoz is the last filled index, so the array shrinks to wPoz + 1 elements. If no row
        ' qualifies, wPoz stays -1 and the array ends empty.
        ReDim Preserve bacStaSer(wPoz)

        Return True
    End Function 'PotvrdiStavki
#End Region

#Region " txtAltKontrSer_Izlez "
    Private Function txtAltKontrSer_Izlez() As Boolean
        Return True
    End Function 'txtAltKontrSer_Izlez
#End Region

#Region " txtKontrSerExt_Izlez "
    ''' <summary>
    ''' Exit callback of the extension column; it looks the record up by the current article and the
    ''' typed extension. If the found record has a serial, or entry is bound, its fields are copied
    ''' into the editor boxes and committed to the current row. With free entry and no serial, it
    ''' may instead number the rows below. Always returns True.
    ''' </summary>
    Private Function txtKontrSerExt_Izlez() As Boolean
        Dim wKontrSerExt As String = txtKontrSerExt.Text.Trim
        Dim wSifArt As String = txtSifra_Art.Text
        Dim wEx As BazaKatSerKlas.KatSerKlasStru

        ' When the lookup returns False, the typed value is left as it is and nothing else
        ' changes.
        If BazaKatSerKlas.PodigniSporedKontrSerExt(txtSifra_Art.Text, wKontrSerExt, wEx) = False Then Return True

        If wEx.KontrSer = "" AndAlso bKakovVnes = "V" Then
            ' slobodnn vnes

            If bVlIzl = "V" AndAlso txtPopolniSerBr.Text = "D" Then

                ' On row 1 numbering always runs; on later rows it runs only when the article
                ' differs from bTekArt. Example: row 1 of article A starts a block, row 2 of A
                ' does nothing, and row 5 of B starts a new block.
                If lstStavki.TekovnaRedica = 1 Then
                    bTekArt = txtSifra_Art.Text
                    PopolniSledniSerBr(lstStavki.TekovnaRedica, wKontrSerExt)
                Else
                    If txtSifra_Art.Text <> bTekArt Then
                        bTekArt = txtSifra_Art.Text
                        PopolniSledniSerBr(lstStavki.TekovnaRedica, wKontrSerExt)
                    End If
                End If

            End If ' bVlIzl="V" AndAlso txtPopolniSerBr="D"
        Else
            txtKontrSer.Text = wEx.KontrSer
            txtAltKontrSer.Text = wEx.AltKontrSer

            txtOpis.Text = wEx.Opis
            txtGodProiz.Text = wEx.GodProiz.ToString
            ' A record taken from the lookup is marked "N" in the dalinov column.
            txtDaliNov.Text = "N"
            txtDrugo3.Text = wEx.Sifra_Boja
            txtImeDr3.Text = wEx.ImeBoja

            ' Format "0.###" drops trailing zeros and keeps at most three decimals, so 12.500
            ' shows as 12.5 and 3 shows as 3.
            txtMasa_Kgr.Text = wEx.Masa_Kgr.ToString("0.###")
            txtSila_KW.Text = wEx.Sila_KW.ToString("0.###")

            lstStavki.SmestiVoKeliiTekovenRed()
        End If

        Return True
    End Function 'txtKontrSerExt_Izlez

    ''' <summary>
    ''' Splits wSegaExt into a prefix and a trailing three-character number, then gives each later
    ''' row with the same article the next number, overwriting what those rows held. Example:
    ''' "AB123" from row 2, with rows 3 to 5 holding A, B, A, gives the counter 124 on row 3 and 125
    ''' on row 5. Each number is formatted by TekProm.SrediSifra with length 3 and appended to "AB";
    ''' row 4 is untouched.
    ''' </summary>
    Private Sub PopolniSledniSerBr(ByVal wRed As Integer, ByVal wSegaExt As String)
        Dim i As Integer
        Dim j As Integer = lstStavki.BrojNaRedici
        Dim wOpsto As String
        Dim wBrojka As Integer
        Dim wNovExt As String
        Dim wSifraArt As String
        Dim wSifraArtRed As String

        ' trudniot del
        wSifraArt = txtSifra_Art.Text.Trim
        wSifraArtRed = wSifraArt

        Try
            ' A value shorter than three characters makes Substring throw. The counter then starts
            ' from 0 and wOpsto stays unassigned, which VB concatenation treats as empty, so the
            ' rows get only the formatted number.
            wBrojka = TxtVoInt(wSegaExt.Substring(wSegaExt.Length - 3, 3))
            wOpsto = wSegaExt.Substring(0, wSegaExt.Length - 3)
        Catch
            wBrojka = 0
        End Try

        ' Any exception inside the loop is swallowed; rows written before it keep their new
        ' values.
        Try

            ' Runs from the row after wRed to the last grid row, and rows of other articles do not
            ' use up a number.
            For i = wRed + 1 To j
                wSifraArtRed = lstStavki.Pole("sifra_art", i)
                If wSifraArtRed <> "" Then
                    If wSifraArtRed = wSifraArt Then
                        wBrojka = wBrojka + 1
                        wNovExt = wOpsto & TekProm.SrediSifra(wBrojka.ToString, 3)

                        lstStavki.Stavi("kontrserext", i, wNovExt)

                    End If ' wSifraArtRed = wSifraArt
                End If ' wSifraArtRed <> ""
            Next i

        Catch
        End Try

    End Sub ' PopolniSledniSerBr 
#End Region

#Region " txtOpis_Izlez "
    Private Function txtOpis_Izlez() As Boolean
        Return True
    End Function ' txtOpis_Izlez
#End Region

#Region " txtGodProiz_Izlez "
    Private Function txtGodProiz_Izlez() As Boolean
        Return True
    End Function ' txtGodProiz_Izlez
#End Region

#Region " lstStavki_VoNovaRedica "
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
    End Sub ' lstStavki_VoNovaRedica
#End Region

#Region " lstStavki_KeyDown "
    ''' <summary>
    ''' Alt+A takes the back path without validation. F12 opens the serial picker only while the
    ''' kontrserext or altkontrser editor box has focus.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Alt = True AndAlso e.KeyCode = Keys.A Then ' alt-a
            e.Handled = True
            CistoPotvrdi_Nazad()
        ElseIf e.KeyCode = Keys.F12 Then
            If Me.ActiveControl Is txtKontrSerExt OrElse Me.ActiveControl Is txtAltKontrSer Then
                e.Handled = True
                PredloziSerBr()
            End If

        End If
    End Sub ' lstStavki_KeyDown
#End Region

#Region " ImaRezultat "
    ''' <summary>
    ''' True once the form has closed by any route.
    ''' </summary>
    Public ReadOnly Property ImaRezultat() As Boolean
        Get
            Return bImaRezultat
        End Get
    End Property ' ImaRezultat
#End Region

#Region " KakoPotvrda "
    Public ReadOnly Property KakoPotvrda() As KakoPopolniPotvrda
        Get
            Return bKakoPotvrda
        End Get
    End Property ' KakoPotvrda
#End Region

#Region " acStaSerDaj "
    ''' <summary>
    ''' Rebuilt in Me_Closed, so read it only after the form has closed.
    ''' </summary>
    Public ReadOnly Property acStaSerDaj() As BazaKatSerKlas.KatSerKlasStru()
        Get
            Return bacStaSer
        End Get
    End Property ' acStaSerDaj
#End Region

#Region " Me_Closed "
    ''' <summary>
    ''' Runs on every close, including back, free entry and the window's own close button, so the
    ''' returned array always mirrors the grid at closing time.
    ''' </summary>
    Private Sub Me_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        PotvrdiStavki()
        bImaRezultat = True
    End Sub ' Me_Closed
#End Region

#Region " btnPotvrdi_Click/btnPotvrdiPec_Click "
    Private Sub btnPotvrdi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPotvrdi.Click
        CistoPotvrdi()
    End Sub ' btnPotvrdi_Click

    Private Sub btnPotvrdiPec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPotvrdiPec.Click
        CistoPotvrdiPec()
    End Sub ' btnPotvrdiPec_Click

    ''' <summary>
    ''' Sets the print flag and then follows the normal confirm path.
    ''' </summary>
    Private Sub CistoPotvrdiPec()
        bPecatiDali = True
        CistoPotvrdi()
    End Sub ' CistoPotvrdiPec

    ''' <summary>
    ''' Closes only when ProveriPodatoci accepts the grid; otherwise its message has been shown and
    ''' the form stays open for correction.
    ''' </summary>
    Private Sub CistoPotvrdi()
        If Not ProveriPodatoci() Then Exit Sub

        bKakoPotvrda = KakoPopolniPotvrda.PotvrdaCelDok
        Me.Close()
    End Sub ' CistoPotvrdi

#End Region

#Region " btnPotv_OdiNazad_Click "
    Private Sub btnPotv_OdiNazad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPotv_OdiNazad.Click
        CistoPotvrdi_Nazad()
    End Sub ' btnPotv_OdiNazad_Click

    ''' <summary>
    ''' Back path: no validation runs, but Me_Closed still copies the grid out.
    ''' </summary>
    Private Sub CistoPotvrdi_Nazad()
        bKakoPotvrda = KakoPopolniPotvrda.PotvrdaNazadNaDok
        Me.Close()
    End Sub ' CistoPotvrdi_Nazad
#End Region

#Region " Preview_KeyUp "
    ''' <summary>
    ''' Function keys act on key release: F8 confirms, F3 confirms and prints, F2 goes back, and F5
    ''' asks for free or bound entry. Any exception from these steps is shown in a message box
    ''' instead of being propagated.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim KontrolaEEdit As Boolean = False
        Try

            Dim vn As String = Me.ActiveControl.GetType.Name

            If vn = "TextBox" _
            OrElse vn = "NumTextBox" _
            OrElse vn = "TugaSifra" _
            OrElse vn = "StrTextBox" _
            OrElse vn = "Kluc" _
            OrElse vn = "OpstTextBox" _
            OrElse vn = "DatumTextBox" _
            OrElse vn = "BarTextBox" Then KontrolaEEdit = True

            If e.KeyCode = Keys.F8 Then
                e.Handled = True
                CistoPotvrdi()
                Exit Sub
            End If

            If e.KeyCode = Keys.F3 Then
                e.Handled = True
                CistoPotvrdiPec()
                Exit Sub
            End If

            If e.KeyCode = Keys.F2 Then
                e.Handled = True
                CistoPotvrdi_Nazad()
                Exit Sub
            End If

            If e.KeyCode = Keys.F5 Then
                e.Handled = True
                CistoSlobVnes()
                Exit Sub
            End If

        Catch ex As Exception

            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

    End Sub ' Preview_KeyUp
#End Region

#Region " NapolniGrid "
    ''' <summary>
    ''' Clears the grid and adds one row per element of acStaSer, in the 12-column order declared in
    ''' OtvoriLista, then adds a blank row at the end. Nothing or an empty array (UBound -1) leaves
    ''' only the blank row.
    ''' </summary>
    Private Sub NapolniGrid(ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru)
        Dim i As Integer

        Dim BrojRedici As Integer
        If acStaSer Is Nothing Then
            BrojRedici = -1
        Else
            BrojRedici = UBound(acStaSer)
        End If

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        For i = 0 To BrojRedici
            Dim maxi As Integer = i
            Dim wIzvestaj(11) As String

            wIzvestaj(0) = acStaSer(maxi).DaliNov
            wIzvestaj(1) = acStaSer(maxi).Sifra_Art
            wIzvestaj(2) = acStaSer(maxi).ImeArt
            wIzvestaj(3) = acStaSer(maxi).KontrSer
            wIzvestaj(4) = acStaSer(maxi).KontrSerExt
            wIzvestaj(5) = acStaSer(maxi).AltKontrSer
            ' Format "0" writes a whole number, so a record without a year shows 0 rather than a
            ' blank cell.
            wIzvestaj(6) = acStaSer(maxi).GodProiz.ToString("0")
            wIzvestaj(7) = ObjVoStr(acStaSer(maxi).Sifra_Boja)
            wIzvestaj(8) = ObjVoStr(acStaSer(maxi).ImeBoja)
            wIzvestaj(9) = acStaSer(maxi).Masa_Kgr.ToString("0.###")
            wIzvestaj(10) = acStaSer(maxi).Sila_KW.ToString("0.###")

            wIzvestaj(11) = acStaSer(maxi).Opis

            lstStavki.DodajRedica(wIzvestaj)

        Next i

        ' The blank row is for typing new items; PotvrdiStavki and ProveriPodatoci skip it while
        ' its article stays empty.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.Pocni()
    End Sub ' NapolniGrid
#End Region

#Region " PecatiDali "
    Public ReadOnly Property PecatiDali() As Boolean
        Get
            Return bPecatiDali
        End Get
    End Property ' PecatiDali
#End Region

#Region " cmdSlobVnes_Click "
    Private Sub cmdSlobVnes_Click(ByVal sender As Object, _
           ByVal e As System.EventArgs) Handles cmdSlobVnes.Click

        CistoSlobVnes()

    End Sub ' cmdSlobVnes_Click

    ''' <summary>
    ''' Does nothing unless bVlIzl is "I". Otherwise "V" asks for free entry and any other
    ''' bKakovVnes asks for bound entry, and the form closes without validation.
    ''' </summary>
    Private Sub CistoSlobVnes()
        If bVlIzl <> "I" Then Exit Sub

        If bKakovVnes = "V" Then
            bKakoPotvrda = KakoPopolniPotvrda.BaraSlobodenVnes
        Else
            bKakoPotvrda = KakoPopolniPotvrda.BaraVrzanVnes
        End If

        Me.Close()
    End Sub ' CistoSlobVnes
#End Region

#Region " ProveriPodatoci "
    ''' <summary>
    ''' Shows a message and returns False at the first problem. A row with an article must have both
    ''' a serial and an extension, and no two rows may share article plus serial or article plus
    ''' extension. Rows without an article are not checked, and missing values are reported before
    ''' duplicates.
    ''' </summary>
    Private Function ProveriPodatoci() As Boolean
        Dim i As Integer

        Dim BrojRedici As Integer = lstStavki.BrojNaRedici

        If BrojRedici > 0 Then

            ' Replaces the current contents of bacStaSer; Me_Closed rebuilds it from the grid when
            ' the form closes.
            ReDim bacStaSer(BrojRedici)

            For i = 0 To BrojRedici - 1

                Dim wSifra_Art As String
                Dim wKontrSer As String
                Dim wKontrSerExt As String
                wSifra_Art = lstStavki.Pole("sifra_art", i + 1).Trim

                wKontrSer = lstStavki.Pole("kontrser", i + 1).Trim
                wKontrSerExt = lstStavki.Pole("kontrserext", i + 1).Trim

                If wSifra_Art <> "" Then

                    If wKontrSer = "" Then
                        MsgBox("Ne e vnesen " & resMat.GetStrRob("mt-serbr") _
                                & " za artikl " & wSifra_Art)
                        Return False
                    End If
                    If wKontrSerExt = "" Then
                        MsgBox("Ne e vnesen " & resMat.GetStrRob("m-brsasia") _
                                & " za artikl " & wSifra_Art)
                        Return False
                    End If


                End If


            Next i

            ' proveri duplikati kontr.ser / sifarml
            If ProvIstiKontrSer() = False Then Return False

            ' proveri duplikati kontr.ser. ext / sifarml
            If ProvIstiKontrSerExt() = False Then Return False

        End If 'If BrojRedici > 0

        Return True
    End Function 'ProveriPodatoci

    ''' <summary>
    ''' Compares every pair of rows i &lt; j whose first row has an article, so n rows mean up to
    ''' n(n-1)/2 comparisons. Example: rows 2 and 5 both holding A / S100 trigger the message and
    ''' return False.
    ''' </summary>
    Private Function ProvIstiKontrSer() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim wSifra_Art As String
        Dim wKontrSer As String

        With lstStavki

            For i = 1 To .BrojNaRedici
                wSifra_Art = .Pole("sifra_art", i).Trim
                wKontrSer = .Pole("kontrser", i).Trim

                If wSifra_Art <> "" Then
                    For j = i + 1 To .BrojNaRedici
                        If .Pole("sifra_art", j).Trim = wSifra_Art _
                        AndAlso .Pole("kontrser", j).Trim = wKontrSer Then
                            MsgBox("Ima isti artikl / " & resMat.GetStrRob("mt-serbr") & ": " & wSifra_Art _
                                        & " / " & wKontrSer)

                            Return False
                        End If
                    Next j
                End If
            Next i

        End With

        Return True
    End Function 'ProvIstiKontrSer

    ''' <summary>
    ''' Same pairwise check as ProvIstiKontrSer, applied to the extension column.
    ''' </summary>
    Private Function ProvIstiKontrSerExt() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim wSifra_Art As String
        Dim wKontrSerExt As String

        With lstStavki

            For i = 1 To .BrojNaRedici
                wSifra_Art = .Pole("sifra_art", i).Trim
                wKontrSerExt = .Pole("kontrserext", i).Trim

                If wSifra_Art <> "" Then
                    For j = i + 1 To .BrojNaRedici
                        If .Pole("sifra_art", j).Trim = wSifra_Art _
                        AndAlso .Pole("kontrserext", j).Trim = wKontrSerExt Then
                            MsgBox("Ima isti artikl / " & resMat.GetStrRob("m-brsasia") & ": " & wSifra_Art _
                                        & " / " & wKontrSerExt)

                            Return False
                        End If
                    Next j
                End If
            Next i

        End With

        Return True
    End Function 'ProvIstiKontrSerExt
#End Region

#Region " PredloziSerBr "
    ''' <summary>
    ''' F12 helper: opens a frmMatic picker over the query from SpremiKomandaSerBrOdZaliha for the
    ''' current article. It copies the chosen record into the current row's editor boxes and moves
    ''' to the next row. With bKakovVnes "V", any choice is refused with a message.
    ''' </summary>
    Private Sub PredloziSerBr()
        Dim prebtr As New SqlClient.SqlCommand
        Dim wSegaExt As String

        Dim fISPRASKAT As frmMatic
        Dim wBrSasia As String
        Dim wBrRow As String
        Dim wNapred As String

        ' bTekOe "1" pairs with "91" and "91" with "1"; any other value leaves the second argument
        ' empty.
        wNapred = bTekOe
        wSegaExt = ""
        If wNapred = "1" Then
            wSegaExt = "91"
        ElseIf wNapred = "91" Then
            wSegaExt = "1"
        End If

        wBrSasia = txtSifra_Art.Text

        BazaKatSerKlas.SpremiKomandaSerBrOdZaliha(prebtr, wNapred, wSegaExt, wBrSasia, 10000)

        fISPRASKAT = New frmMatic("KATSERKLAS", prebtr)
        fISPRASKAT.ShowDialog()
        ' If the picker reports a follow-up form, that form becomes oForm's active control.
        If Not fISPRASKAT.NarednaForma Is Nothing Then
            oForm.ActiveControl = fISPRASKAT.NarednaForma
        End If

        wBrRow = fISPRASKAT.Sifra
        ' An empty Sifra means nothing was picked, and the editor boxes stay unchanged.
        If wBrRow <> "" Then
            If bKakovVnes = "V" Then
                MsgBox("Izborot e dozvolen samo pri sloboden vnes")
            Else
                Dim wEx As BazaKatSerKlas.KatSerKlasStru
                If BazaKatSerKlas.PodigniSporedKontrSer(wBrSasia, wBrRow, wEx) = True Then
                    txtKontrSer.Text = wEx.KontrSer
                    txtKontrSerExt.Text = wEx.KontrSerExt
                    txtAltKontrSer.Text = wEx.AltKontrSer
                    txtGodProiz.Text = wEx.GodProiz.ToString
                    txtOpis.Text = wEx.Opis
                    txtDrugo3.Text = wEx.Sifra_Boja
                    txtImeDr3.Text = wEx.ImeBoja
                    txtMasa_Kgr.Text = wEx.Masa_Kgr.ToString("0.###")
                    txtSila_KW.Text = wEx.Sila_KW.ToString("0.###")


                    lstStavki.OdiVoNarednaRedica()
                End If ' PodigniSporedKontrSer

            End If ' bKakovVnes = "V"

        End If ' wBrRow <> ""

        ' The picker is closed here, after ShowDialog has returned and its Sifra has been read.
        fISPRASKAT.Close()
    End Sub ' PredloziSerBr
#End Region

#Region " OdberiSerBr "
    ''' <summary>
    ''' Shared: lets a caller pick a serial for wSifArt from the SpremiKomandaSerBrOdBiloKade query
    ''' without opening this form. OdbrKontrSer receives the chosen code, or "" if none.
    ''' Odbr_SerBrojExt receives that record's extension only when the follow-up lookup succeeds,
    ''' and "" otherwise.
    ''' </summary>
    Public Shared Sub OdberiSerBr(ByVal wSifArt As String, _
       ByRef OdbrKontrSer As String, _
       ByRef Odbr_SerBrojExt As String)
        Dim prebtr As New SqlClient.SqlCommand
        Dim fISPRASKAT As frmMatic

        BazaKatSerKlas.SpremiKomandaSerBrOdBiloKade(prebtr, wSifArt, 10000)

        fISPRASKAT = New frmMatic("KATSERKLAS", prebtr)
        fISPRASKAT.ShowDialog()
        If Not fISPRASKAT.NarednaForma Is Nothing Then
            oForm.ActiveControl = fISPRASKAT.NarednaForma
        End If
        OdbrKontrSer = ObjVoStr(fISPRASKAT.Sifra)
        Odbr_SerBrojExt = ""

        If OdbrKontrSer <> "" Then


            Dim wEx As BazaKatSerKlas.KatSerKlasStru
            If BazaKatSerKlas.PodigniSporedKontrSer(wSifArt, OdbrKontrSer, wEx) = True Then
                Odbr_SerBrojExt = wEx.KontrSerExt
            End If
        End If

        fISPRASKAT.Close()
    End Sub ' OdberiSerBr
#End Region

#Region " OdberiSerBr_i_Art "
    ''' <summary>
    ''' Works like OdberiSerBr but over all articles, looking the record up by serial alone.
    ''' Odbr_SifArt and Odbr_SerBrojExt stay "" when nothing is picked or the lookup fails;
    ''' OdbrKontrSer is "" only when nothing is picked.
    ''' </summary>
    Public Shared Sub OdberiSerBr_i_Art(ByRef Odbr_SifArt As String, _
      ByRef OdbrKontrSer As String, _
      ByRef Odbr_SerBrojExt As String)
        Dim prebtr As New SqlClient.SqlCommand
        Dim fISPRASKAT As frmMatic

        BazaKatSerKlas.SpremiKomandaSerBrOdBiloKadeBiloKojArt(prebtr, 10000)

        fISPRASKAT = New frmMatic("KATSERKLAS", prebtr)
        fISPRASKAT.ShowDialog()
        If Not fISPRASKAT.NarednaForma Is Nothing Then
            oForm.ActiveControl = fISPRASKAT.NarednaForma
        End If
        OdbrKontrSer = ObjVoStr(fISPRASKAT.Sifra)
        Odbr_SerBrojExt = ""
        Odbr_SifArt = ""

        If OdbrKontrSer <> "" Then

            Dim wEx As BazaKatSerKlas.KatSerKlasStru
            If BazaKatSerKlas.PodigniSporedKontrSer_SiteArt(OdbrKontrSer, wEx) = True Then
                Odbr_SerBrojExt = wEx.KontrSerExt
                Odbr_SifArt = wEx.Sifra_Art
            End If
        End If

        fISPRASKAT.Close()
    End Sub ' OdberiSerBr_i_Art
#End Region

End Class 'NorrelorKatSerBrKlas
