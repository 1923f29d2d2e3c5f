''' <summary>
''' Lets the user pick an article from three parallel arrays of code, name and barcode. The
''' constructor only stores the arrays and turns on key preview. SrediGrid must be called next: it
''' places and sizes the form and builds the NasLstEd grid, and until then lsvMatic is Nothing. When
''' a row is accepted, the grid raises Prifateno, which copies that row's trimmed code into sOdbrano
''' and closes the form. Odbrano stays an empty string if the form is closed with Escape.
''' </summary>
Public Class PickListArtikl
    Private WithEvents txtPlovi1 As New OpstTextBox
    Private WithEvents txtPlovi2 As New OpstTextBox
    Private WithEvents txtPlovi3 As New OpstTextBox
    Private WithEvents lsvMatic As NasLstEd
    Private sPole1() As String
    Private sPole2() As String
    Private sPole3() As String
    Private bPrva As Boolean = True
    ''' <summary>
    ''' The selected code; it stays empty unless a row is accepted.
    ''' </summary>
    Private sOdbrano As String = ""

    Public Sub New(ByVal wPole1() As String, ByVal wPole2() As String, ByVal wPole3() As String)
        MyBase.New()

        sPole1 = wPole1 : sPole2 = wPole2 : sPole3 = wPole3

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
    End Sub

    Private Sub NacrtajEkran()
        Me.KeyPreview = True
    End Sub
    Public Sub SrediGrid(ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal wSirinaGrid As Integer, ByVal wVisinaGrid As Integer)
        Me.Location = New Point(xKoor, yKoor)
        Me.Size = New Size(wSirinaGrid, wVisinaGrid)
        PopolniOdTabela()
    End Sub
    Private Sub PopolniOdTabela()
        Dim font11 As New Font(TekProm.fontTek, 11)
        Dim bestelil As New Font(TekProm.fontTek, 11)
        ' The grid is sized to the form minus 2 pixels each way and anchored on all sides, so it
        ' follows later resizes.
        lsvMatic = New NasLstEd("lsvMatic", 0, 0, Me.Width - 2, Me.Height - 2, Nothing, False, font11, bestelil)
        Try
            With lsvMatic
                .GridLines = True
                ' Each column is tied to its own search box; widths are in characters, 10, 30 and
                ' 15.
                .DodajKolonaSirChar("sifra", modPrv.resTek.GetStrRob("m-sifra"), txtPlovi1, 10, False, Nothing)
                .DodajKolonaSirChar("ime", modPrv.resTek.GetStrRob("Ime"), txtPlovi2, 30, False, Nothing)
                .DodajKolonaSirChar("barkod", modPrv.resTek.GetStrRob("m-barkod"), txtPlovi3, 15, False, Nothing)

                Me.Controls.Add(lsvMatic)
                Me.Controls.AddRange(New System.Windows.Forms.Control() {txtPlovi1, txtPlovi2, txtPlovi3})
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                ' Rows are added between PocniCrtanje and ZavrsiCrtanje, and Pocni runs only once
                ' the grid is filled.
                .PocniCrtanje()
                PopolniSoPodatoci()
                .ZavrsiCrtanje()
                .Pocni()
                Me.ActiveControl = txtPlovi1
            End With

        Catch ex As Exception
            ' Any failure while building or filling the grid, including one from
            ' PopolniSoPodatoci, ends up in this message box.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub
    Private Sub PopolniSoPodatoci()
        Dim Redica123() As String
        Dim i As Integer
        ' sPole1 sets the row count, so sPole2 and sPole3 need at least as many items; an empty
        ' sPole1 (UBound -1) adds no rows.
        For i = 0 To UBound(sPole1)
            ' Declared inside the loop, so each pass gets a new three-item array and rows never
            ' share one.
            Dim Redica(2) As String
            Redica(0) = sPole1(i)
            Redica(1) = sPole2(i)
            Redica(2) = sPole3(i)
            Redica123 = Redica
            lsvMatic.DodajRedica(Redica123)
        Next
    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' The value comes from the "sifra" column, trimmed.
        sOdbrano = Convert.ToString(lsvMatic.Pole("sifra").Trim())
        Me.Close()
    End Sub
    Public ReadOnly Property Odbrano() As String
        Get
            Odbrano = sOdbrano
        End Get
    End Property

End Class
