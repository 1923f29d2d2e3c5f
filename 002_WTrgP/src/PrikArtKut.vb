' Shows an array of ArtKut box/quantity pairs in a two-column NasLstEd list and closes on Escape
' or Enter. The constructor stores the array before calling NacrtajEkran. NacrtajEkran sets up the
' columns and then calls PopolniOdTabela, which clears the list and loads one row per element,
' followed by an argument-less DodajRedica call.
Imports System.Data.DataSet

Public Class PrikArtKut

    Private WithEvents lstStavki As NasLstEd

    ''' <summary>
    ''' These fields are Shared, so every instance opens at the same spot; NajdiLocation adds 10 to
    ''' each, which places the form at (210, 80).
    ''' </summary>
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Dim XOffPocetokGrid As Integer = 10
    Dim YOffPocetokGrid As Integer = 10
    Dim XOffDesnoPoGrid As Integer = 40
    Dim VisinaGrid As Integer = 250

    Dim txtOpst(0) As OpstTextBox
    Dim txtStKutija As New OpstTextBox
    Dim txtStKolic As New NumTextBox

    Public Structure ArtKut
        Dim Kolicina As Decimal
        Dim Kutija As String
    End Structure

    Dim bAcPodat() As ArtKut
    Public Sub New(ByVal wacPodat() As ArtKut)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        bAcPodat = wacPodat
        NacrtajEkran()

    End Sub

#Region "Formi so tabeli"
    Private Sub NacrtajEkran()
        ' KeyPreview lets the form's KeyUp handler see Escape and Enter even while a cell editor
        ' has focus.
        Me.KeyPreview = True

        NajdiLocation()
        Me.Size = New Size(550, 450)
        Me.Text = resTek.GetStrRob("prik-kutii-za-art")
        Dim fontNum As New Font(TekProm.fontTekNum, 14)
        Dim fontTxt As New Font(TekProm.fontTek, 14)

        lstStavki = New NasLstEd("sost", 10, 30, 340, 290, Nothing, False, fontNum, fontTxt)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("kutija", resTek.GetStrRob("kutija-br"), txtStKutija, 150)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtStKolic, 110)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtStKutija, txtStKolic})
        PopolniOdTabela()

    End Sub

    Private Sub PopolniOdTabela()
        Dim ii As Integer
        Dim Red() As String
        Dim Vk As Integer = 0
        ' A Nothing array leaves Vk at 0, so only the trailing DodajRedica call runs.
        If Not bAcPodat Is Nothing Then
            Vk = bAcPodat.Length
        End If

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        For ii = 0 To Vk - 1
            ' The format 0.### keeps at most three decimals and drops trailing zeros, so 2.500
            ' shows as 2.5 and 3 shows as 3.
            Red = New String() {bAcPodat(ii).Kutija, bAcPodat(ii).Kolicina.ToString("0.###")}
            lstStavki.DodajRedica(Red)
        Next
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.Pocni()

    End Sub
#End Region

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        ElseIf e.KeyCode = Keys.Enter Then
            Me.Close()
        End If
    End Sub

    Private Sub NajdiLocation()
        Dim offX As Integer = 10
        Dim offY As Integer = 10

        Me.Location = New System.Drawing.Point(KonfPocX + offX, KonfPocY + offY)
    End Sub

End Class
