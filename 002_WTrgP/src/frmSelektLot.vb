' Shows a cascaded dialog that lists lots and their stock from a ready SQL command, so the user
' can pick one lot. The constructor lays out the form, stores the document context, then builds a
' two-column grid, fills it from the command and puts the cursor on the lot passed in. Accepting a
' grid row stores that lot number, may warn about insufficient stock and closes the form. The
' caller reads OdbranLotBr afterwards, and it stays empty when the form is closed with Escape.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Data.SqlClient
Public Class frmSelektLot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lot grid; its Prifateno event is what records the choice and closes the form.
    ''' </summary>
    Private WithEvents lsvMatic As NasLstEd

    ''' <summary>
    ''' Pixel margins and grid height used both to place the grid and to derive the form width after
    ''' the columns are added.
    ''' </summary>
    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350

    Private GreskaProv As New ErrorProvider

    'Zapamentiga ID - vo nedostig ima BaseError
    Private sOdbranLotBr As String = ""
    Private sOdbranoRok As Date
    Private sOdbranoRokIma As Boolean

    'Labeli
    Private txtLotBr As New OpstTextBox
    Private txtZaliha As New OpstTextBox

    Private sPolinja() As String, sImeNsl() As String, sVred() As String

    ''' <summary>
    ''' Caller context kept for the accept handler: the quantity being moved, the warning mode, the
    ''' direction code and the sign option decide whether the stock warning is shown.
    ''' </summary>
    Private bSostDok As SostDataObj
    Private bTekKolic As Decimal
    Private bPreduprNeg As String
    Private bVlIzl As String
    Private bOpcZnak As Integer

    ''' <summary>
    ''' GotovCmd must already have an open connection, because PopolniOdTabela executes it directly
    ''' while the form is being constructed.
    ''' </summary>
    Public Sub New(ByVal GotovCmd As SqlClient.SqlCommand, ByVal wVlezenKontrBr As String, ByVal SostDok As SostDataObj, ByVal wTekKolic As Decimal, _
                    ByVal wPreduprNeg As String, ByVal wVlIzl As String, ByVal wOpcZnak As Integer)
        MyBase.New()

        InitializeComponent()
        ' Position and size are fixed before any grid content exists; the grid is created only in
        ' PopolniOdTabela.
        Call NacrtajEkran()

        'Dodaj Constructor kod posle InitializeComponent(Me) repa
        bSostDok = SostDok
        bTekKolic = wTekKolic
        bPreduprNeg = wPreduprNeg
        bVlIzl = wVlIzl
        bOpcZnak = wOpcZnak

        Call PopolniOdTabela(GotovCmd, wVlezenKontrBr, SostDok)
    End Sub

    Private Sub NacrtajEkran()

        ' KeyPreview lets the form's KeyUp handler see Escape even while the grid or an editor box
        ' has focus.
        Me.KeyPreview = True

        Call NajdiLocation()

        Me.Size = New System.Drawing.Size(450, 450)
        Me.Text = ""

        GreskaProv.ContainerControl = Me

    End Sub

    Private Sub PopolniOdTabela(ByVal selCmd As SqlClient.SqlCommand, ByVal wVlezenKontrBr As String, ByVal SostDok As SostDataObj)

        Dim fontNaslov As New Font(TekProm.fontTek, 11)
        Dim fontPodatok = New Font(TekProm.fontTek, 11)

        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 400, VisinaGrid, Nothing, False, fontNaslov, fontPodatok)
        lsvMatic.TabIndex = 0
        Dim reader As SqlClient.SqlDataReader
        With lsvMatic
            .GridLines = True
        End With

        Dim wKolku As Integer

        Try

            'Definiranje na polinja i naslovni polinja na gridot

            wKolku = 2
            ' Three slots are reserved (indexes 0 to 2); only the first two describe grid columns.
            ReDim Preserve sPolinja(wKolku)
            ReDim Preserve sImeNsl(wKolku)
            sPolinja(0) = "LotBr"
            sImeNsl(0) = "Lot" 'resource
            sPolinja(1) = "Zaliha"
            sImeNsl(1) = "Sostojba" 'Resource

            ' Rows must be loaded before LocirajVlezenKontrBr searches them for the incoming lot
            ' number.
            Call PopolniOdDobienCmd(selCmd, SostDok)

            Call LocirajVlezenKontrBr(wVlezenKontrBr)

            'Namesti gi propertijata na grid kontrolata
            Me.Controls.Add(lsvMatic)
            Me.Controls.Add(txtLotBr)
            Me.Controls.Add(txtZaliha)
            lsvMatic.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            ' The window is made just wide enough for the grid columns plus the left offset of 10
            ' and a right margin of 40.
            Me.Width = lsvMatic.SirinaPoKoloni() + XOffPocetokGrid + XOffDesnoPoGrid
            Me.ActiveControl = txtLotBr
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not reader Is Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
            End If
        End Try

    End Sub
    Private Sub LocirajVlezenKontrBr(ByVal wVlezenKontrBr As String)
        Dim i As Integer
        ' Grid rows are read with 1-based indexes here while TekRed is set 0-based, hence i - 1;
        ' if no lot matches, the current row stays where the grid put it.
        For i = 1 To lsvMatic.BrojNaRedici
            If lsvMatic.Pole("LotBr", i).Trim = wVlezenKontrBr.Trim Then
                lsvMatic.TekRed = i - 1
                Exit For
            End If
        Next i
        lsvMatic.OsveziOdLista()
        txtLotBr.SelectAll()
    End Sub

    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlClient.SqlCommand, ByVal SostDok As SostDataObj)
        Dim reader As SqlClient.SqlDataReader
        Dim bIma As Boolean
        Dim wKolku As Integer = UBound(sImeNsl)

        With lsvMatic

            .PocniCrtanje()

            .DodajKolona(sPolinja(0), sImeNsl(0), txtLotBr, 180, False, Nothing)
            .DodajKolona(sPolinja(1), sImeNsl(1), txtZaliha, 90, False, Nothing)

        End With

        reader = selCmd.ExecuteReader()

        bIma = False
        ReDim sVred(1)
        Try
        With reader
            Do While .Read
                bIma = True
                sVred(0) = Konv.ObjVoStr(.Item("LotBr")).Trim
                ' Stock is kept as text in the row buffer and parsed back to a decimal for the
                ' filter below.
                sVred(1) = Konv.ObjVoDec(.Item("Sostojba")).ToString
                ' For a newly defined document only lots with positive stock are listed, so a lot
                ' with 0 or -2 is hidden; for any other document state every lot is shown.
                If SostDok <> SostDataObj.DefiniranNov OrElse Konv.TxtVoDec(sVred(1)) > 0 Then
                    lsvMatic.DodajRedica(sVred)
                End If
            Loop
            .Close()
        End With
        Finally
            If Not reader.IsClosed Then
                reader.Close()
            End If
        End Try

        lsvMatic.ZavrsiCrtanje()

        'Zapocni vnesuvanje
        lsvMatic.Pocni()

    End Sub

    ''' <summary>
    ''' Reads the lot and stock of the current row through the single-argument Pole overload.
    ''' </summary>
    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        Dim Sostojba As Decimal

        sOdbranLotBr = System.Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim
        Sostojba = Konv.TxtVoDec(lsvMatic.Pole(sPolinja(1)))
        ' Only direction "I" can reach the warning: with stock 3, quantity 5 and warning mode "D"
        ' or "Z" the message is shown, but the lot is still accepted.
        If bVlIzl <> "V" OrElse bOpcZnak < 0 Then
            If bVlIzl = "I" AndAlso Sostojba < bTekKolic AndAlso (bPreduprNeg = "D" OrElse bPreduprNeg = "Z") Then
                Call Msg.Kazi("nedovolna-zaliha", " po lotovi")
            End If
        End If

        ' The form closes after every accepted row, whether or not a warning was shown.
        Me.Close()
    End Sub

    Public ReadOnly Property OdbranLotBr() As String
        Get
            OdbranLotBr = sOdbranLotBr
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Escape Then
            ' Escape closes without touching sOdbranLotBr, so the caller gets an empty lot number.
            Me.Close()
        End If
    End Sub

    'Vo sekoj nov grid se poziciuva vo posleen red
    Private Shared KojPoRed As Integer = 0

    'posledno pozicionirana forma na grid od constructor-ot
    'Od nea se formira pocetna LOCATION na noviot dole-desno
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70

    'Rastojanija na novata forma vo odnos na prethodnata damka
    Private Shared KonfOffSlednaFormaX As Integer = 40
    Private Shared KonfOffSlednaFormaY As Integer = 40

    'MINIMALNO Rastojanija na novata forma vo odnos na prethodnata damka
    Private Shared KonfOffSlednaFormaXMin As Integer = 5
    Private Shared KonfOffSlednaFormaYMin As Integer = 5

    'Maksimalen broj formi vo eden green dole-desno
    Private Shared KonfMaxSledniFormiNadolu As Integer = 5

    Private Shared KonfMaxSledniFormi As Integer = 10

    Private Sub NajdiLocation()

        ' KojPoRed is shared by all instances and cycles from 1 to KonfMaxSledniFormi, restarting
        ' at 1 after the tenth form.
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If

        Dim sPomesteno As Integer = (KojPoRed - 1) * KonfOffSlednaFormaX
        ' The horizontal offset grows with every form, while the vertical one wraps every five;
        ' the seventh form gets X = 200 + 6*40 = 440 and Y = 70 + (6 Mod 5)*40 = 110.
        Dim sOdgornaPoRed As Integer = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(KonfPocX + sPomesteno, KonfPocY + sOdgornaPoRed)

    End Sub

End Class
