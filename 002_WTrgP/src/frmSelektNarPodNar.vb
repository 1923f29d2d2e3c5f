' Lists orders from a ready SQL command in an eleven-column grid so the user can mark several of
' them and return their IDs. NacrtajEkran, an override called through ObrOpst, builds the panel
' and the grid, registers the column definitions in sPolinja, sets the amount format, loads the
' rows and attaches the focus handlers, in that order. In the plus column, "+" marks a row, "-"
' clears it and "*" opens a preview of the current order. IzvrsiObrabotka collects the marked IDs
' into OdbraniNaracki and sets DaliIzbral. An empty result shows a message and closes the form
' through a one-shot timer.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows.Forms
Public Class frmSelektNarPodNar
    Inherits ObrOpst

    Private WithEvents lsvMatic As NasLstEd
    Private WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtIznos As New NumTextBox

    ''' <summary>
    ''' Set once any editor box in the panel gets focus; while true, MozePreviewNavig reports False
    ''' to the base form. Nothing in this class sets it back.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider

    Protected PorakaPregled As JaviPor

    ''' <summary>
    ''' Selected order IDs; after processing the array is one element longer than the number of
    ''' selections, and its last element is left at 0.
    ''' </summary>
    Private sOdbraniNarID() As Integer
    Private wKolkuOdbrani As Integer = 0
    Private bDaliIzbral As Boolean = False

    ''' <summary>
    ''' Format string for the amount column; it is handed to txtIznos.PostaviFormat and then used
    ''' when the Toc200 values are formatted.
    ''' </summary>
    Private fTxtIznos As String = ""

    'Labeli
    Private txtNarID As New OpstTextBox
    Private txtNaracka As New OpstTextBox
    Private txtStavki As New OpstTextBox
    Private txtOpis As New OpstTextBox
    Private txtTipPodNar As New OpstTextBox
    Private txtRealiziran As New OpstTextBox
    Private txtSifraOe, txtSiraNar, txtBrojNar As New OpstTextBox

    ''' <summary>
    ''' One grid column definition, collected by LstPoleDodaj and later passed to
    ''' NasLstEd.DodajKolona.
    ''' </summary>
    Private Structure LstPole
        Dim ImePole As String
        Dim NaslovPole As String
        Dim Sirina As Integer
        Dim txtPlovi As OpstTextBox
        Dim SkokajGo As Boolean
        Dim RutinaVlez As NasLstEd.VlezVoPole
        Dim RutinaIzlez As NasLstEd.IzlezOdPole
    End Structure
    Private sPolinja() As LstPole
    Private wKolkuPolinja As Integer
    Private wKoePole As Integer = 0

    'Podatoci za SEL komanda
    Private bGotovCmd As SqlClient.SqlCommand
    Private pnlStavki As New Panel
    Private lblLegenda As New Label

    Private bSakamClose As Boolean = False

    Public Sub New(ByVal GotovCmd As SqlClient.SqlCommand)
        MyBase.New("NarPodNar", "-")

        InitializeComponent()
        Me.bGotovCmd = GotovCmd

        ' wKolkuPolinja sizes both sPolinja and the row buffer and must match the eleven
        ' LstPoleDodaj calls in NapolniPolinja.
        wKolkuPolinja = 11
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontNaslov As New Font(TekProm.fontTekLat, 11)
        Dim fontPodatok = New Font(TekProm.fontTekLat, 11)

        Call OpstiPodatociForma("", 350, TekProm.fontTekNum, 9, 600)

        Call SetirajParamForma(TekProm.TipoviMaski.Gusta)

        GreskaProv.ContainerControl = Me

        Call NovBezGroup()

        Me.Controls.Add(lblLegenda)

        With pnlStavki
            .Location = New Point(5, 60)
            .Size = New System.Drawing.Size(850, 350)
            ' The grid is placed inside pnlStavki, so its coordinates are relative to the panel
            ' rather than the form.
            lsvMatic = New NasLstEd("lsvMatic", 1, 5, 830, 340, Nothing, True, fontNaslov, fontPodatok)
            With lsvMatic
                .TabIndex = 0
                .GridLines = True
                .MozeBrisenjeRed = False
            End With
            ' Column definitions must exist before PopolniOdTabela, because PopolniOdDobienCmd
            ' turns each sPolinja entry into a grid column.
            Call NapolniPolinja()
            .Controls.Add(lsvMatic)
            Me.Controls.Add(pnlStavki)
        End With

        ' Runs before the rows are loaded so the amounts are formatted with fTxtIznos.
        Call PostaviNumFormat() 'Postavuva format na broevi i ih provereva

        Call PopolniOdTabela(bGotovCmd)
        Call ZavrsiNovBezGroup()

        'handleri
        Call DodajHandleri()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = 950
        PorakaPregled = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Prekin)

        lblLegenda.Text = "(+) Izberi nar. (*) Pregled nar."
        lblLegenda.Font = New Font(TekProm.fontTekLat, 11)
        lblLegenda.Location = New Point(lsvMatic.Left, 40)
        lblLegenda.AutoSize = True
        ' The plus column holds at most one character, either "+" or empty.
        txtPlus.MaxLength = 1
    End Sub

    Private WithEvents bTimerClose As New Timer
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerClose.Tick
        ' Disabling the timer first makes the tick fire only once; any exception from Close is
        ' ignored.
        bTimerClose.Enabled = False
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DodajHandleri()
        Dim contr As Control
        ' Only OpstTextBox controls placed directly in pnlStavki get the Enter handler.
        For Each contr In Me.pnlStavki.Controls
            If TypeOf contr Is OpstTextBox Then
                AddHandler contr.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Sub PostaviNumFormat()
        Call txtIznos.PostaviFormat(2, 2, 10000000, fTxtIznos)
    End Sub

    Private Sub PopolniOdTabela(ByVal selCmd As SqlClient.SqlCommand)
        Try
            Call PopolniOdDobienCmd(selCmd)
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    Private Sub LocirajVlezenNar(ByVal VlezenNar As Integer)
        Dim i As Integer
        ' Rows are addressed from 1 while TekRed is set to i - 1; with no matching ID the current
        ' row is left unchanged.
        For i = 1 To lsvMatic.BrojNaRedici
            If lsvMatic.Pole("narid", i).Trim = VlezenNar.ToString.Trim Then
                lsvMatic.TekRed = i - 1
                Exit For
            End If
        Next i
        lsvMatic.OsveziOdLista()
    End Sub

    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlClient.SqlCommand)
        Dim i As Integer
        Dim vlStavki As String

        With lsvMatic
            .PocniCrtanje()
            ' Columns are added in definition order, so the column indexes match the sVred indexes
            ' filled below.
            For i = 0 To wKolkuPolinja - 1 'Vo lokalna rutina slobodno pristapuvaj so Me.
                .DodajKolona(sPolinja(i).ImePole, sPolinja(i).NaslovPole, sPolinja(i).txtPlovi, sPolinja(i).Sirina, _
                        sPolinja(i).SkokajGo, sPolinja(i).RutinaIzlez, sPolinja(i).RutinaVlez)
            Next
        End With

        Dim reader As SqlClient.SqlDataReader = selCmd.ExecuteReader
        ' The buffer has indexes 0 to 11. Indexes 0 to 10 are overwritten for every row, so no
        ' value carries over from the previous row.
        Dim sVred(wKolkuPolinja) As String

        vlStavki = ""
        Dim bIma As Boolean = False
        Try
        With reader
            Do While .Read
                bIma = True

                ' Every row starts unmarked in the plus column.
                sVred(0) = ""
                sVred(1) = Konv.ObjVoStr(.Item("NarID")).Trim
                sVred(3) = Konv.ObjVoDec(.Item("Toc200")).ToString(fTxtIznos)

                sVred(4) = Konv.ObjVoStr(.Item("Stavki")).ToString

                sVred(5) = Konv.ObjVoStr(.Item("Opis")).ToString
                sVred(6) = Konv.ObjVoStr(.Item("Sifra_Oe")).Trim
                sVred(7) = Konv.ObjVoStr(.Item("Sifra_Nar")).Trim
                sVred(8) = Konv.ObjVoStr(.Item("Broj_Nar")).Trim
                ' The visible order number is composed from the three hidden key parts read just
                ' above, so those must be filled first.
                sVred(2) = UnvFormat.OeDokBroj(sVred(6), sVred(7), sVred(8))
                vlStavki = Konv.ObjVoStr(.Item("TipPodNar")).Trim
                sVred(10) = Konv.ObjVoStr(.Item("Realiziran")).Trim
                ' The sub-order type code is shown as resource text: "D", "P" and "O" each map to
                ' their own text, and any other code shows a single space.
                If vlStavki.Trim = "D" Then
                    sVred(9) = resTek.GetStrRob("n-dopolna")
                ElseIf vlStavki.Trim = "P" Then
                    sVred(9) = resTek.GetStrRob("podelba")
                ElseIf vlStavki.Trim = "O" Then
                    sVred(9) = resTek.GetStrRob("n-orginal")
                Else
                    sVred(9) = " "
                End If
                lsvMatic.DodajRedica(sVred)

            Loop
            .Close()
        End With
        Finally
            reader.Close()
        End Try

        lsvMatic.ZavrsiCrtanje()

        ' With no rows the form cannot be closed while it is still being built, so the close is
        ' deferred to bTimerClose 300 ms later; otherwise input starts in the grid.
        If bIma = False Then
            Msg.Por("nar-nema")
            bSakamClose = True
            bTimerClose.Interval = 300
            bTimerClose.Enabled = True
        Else
            lsvMatic.Pocni()
        End If

    End Sub

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim i As Integer
        Dim vlizna As String

        wKolkuOdbrani = 0
        ' Two marked rows with IDs 15 and 22 give an array of three elements, {15, 22, 0}, and
        ' DaliIzbral becomes True; rows with an ID of 0 or less are skipped even when marked.
        For i = 1 To lsvMatic.BrojNaRedici
            vlizna = lsvMatic.Pole("plus", i)
            If vlizna.Trim = "+" AndAlso Konv.ObjVoInt(lsvMatic.Pole("narid", i)) > 0 Then
                ReDim Preserve sOdbraniNarID(wKolkuOdbrani + 1)
                sOdbraniNarID(wKolkuOdbrani) = Konv.ObjVoInt(lsvMatic.Pole("narid", i))
                wKolkuOdbrani = wKolkuOdbrani + 1
            End If
        Next

        If wKolkuOdbrani > 0 Then bDaliIzbral = True

        Close()
    End Sub

    Public ReadOnly Property OdbraniNaracki() As Integer()
        Get
            OdbraniNaracki = sOdbraniNarID
        End Get
    End Property

    Public ReadOnly Property DaliIzbral() As Boolean
        Get
            DaliIzbral = bDaliIzbral
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Escape Then
            ' Escape leaves a one-element array holding 0 and does not change DaliIzbral.
            ReDim sOdbraniNarID(0)
            Close()
        End If
    End Sub

    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Select Case e.KeyChar
            Case "+", ".":
                ' Handled suppresses the typed key, so "." is stored as "+" and the cursor moves
                ' to the next row.
                e.Handled = True
                txtPlus.Text = "+"
                Call lsvMatic.OdiVoNarednaRedica()
            Case "-":
                e.Handled = True
                txtPlus.Text = ""
                Call lsvMatic.OdiVoNarednaRedica()
            Case "*":
                e.Handled = True
                ' The notice is pumped onto the screen with DoEvents before the preview call, and
                ' it is removed when that call returns.
                PorakaPregled.Javi()
                Application.DoEvents()
                ' The order key is taken from the editor boxes registered for the hidden orged,
                ' sifranar and brojnar columns.
                Call IzvMater.Naracka("E", txtSifraOe.Text, txtSiraNar.Text, txtBrojNar.Text, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                PorakaPregled.Brisi()
            Case Else
        End Select
    End Sub

    Private Sub LstPoleDodaj(ByVal ImePole As String, ByVal naslovPole As String, ByVal sirina As Integer, ByVal txtPlovi As OpstTextBox, ByVal skokajGo As Boolean, _
                ByVal rutinaVlez As NasLstEd.VlezVoPole, ByVal rutinaIzlez As NasLstEd.IzlezOdPole)
        ' Calls beyond wKolkuPolinja are ignored, so a twelfth definition would never become a
        ' column.
        If wKoePole < wKolkuPolinja Then
            sPolinja(wKoePole).ImePole = ImePole
            sPolinja(wKoePole).NaslovPole = naslovPole
            sPolinja(wKoePole).Sirina = sirina
            sPolinja(wKoePole).txtPlovi = txtPlovi
            sPolinja(wKoePole).SkokajGo = skokajGo
            sPolinja(wKoePole).RutinaVlez = rutinaVlez
            sPolinja(wKoePole).RutinaIzlez = rutinaIzlez
            pnlStavki.Controls.Add(txtPlovi)

            wKoePole = wKoePole + 1
        End If
    End Sub

    Private Sub NapolniPolinja()
        ' Creates slots 0 to 11, and Preserve keeps any entries that already exist.
        ReDim Preserve sPolinja(wKolkuPolinja)

        wKoePole = 0

        Call LstPoleDodaj("plus", resTek.GetStrRob("m-izberi"), 90, txtPlus, False, Nothing, Nothing)
        ' Columns with width 0 (narid and the three order key parts) carry data for selection and
        ' preview without being visible.
        Call LstPoleDodaj("narid", "", 0, txtNarID, True, Nothing, Nothing)
        Call LstPoleDodaj("naracka", resTek.GetStrRob("naracka"), 90, txtNaracka, True, Nothing, Nothing)
        Call LstPoleDodaj("iznos", resTek.GetStrRob("sto"), 90, txtIznos, True, Nothing, Nothing)
        Call LstPoleDodaj("stavki", resTek.GetStrRob("meni-art"), 80, txtStavki, True, Nothing, Nothing)
        Call LstPoleDodaj("opis", resTek.GetStrRob("m-opis"), 200, txtOpis, True, Nothing, Nothing)
        Call LstPoleDodaj("orged", "", 0, txtSifraOe, True, Nothing, Nothing)
        Call LstPoleDodaj("sifranar", "", 0, txtSiraNar, True, Nothing, Nothing)
        Call LstPoleDodaj("brojnar", "", 0, txtBrojNar, True, Nothing, Nothing)
        Call LstPoleDodaj("tippodnar", resTek.GetStrRob("n-tipPodnar"), 100, txtTipPodNar, True, Nothing, Nothing)
        Call LstPoleDodaj("realiziran", resTek.GetStrRob("p-realiz"), 100, txtRealiziran, True, Nothing, Nothing)

    End Sub
End Class
