' Lists BazaDokr.NemaStavr entries in a six-column NasLstEd list showing article code, name,
' ordered, delivered and undelivered quantity, and a description, and closes on Escape or Enter.
' The array goes from the constructor to NacrtajEkran and then to PopolniOdTabela; the form keeps
' no field reference to it. The undelivered figure is not read from the entry but computed while
' the rows are built.
Imports System.Data.DataSet

Public Class PrikNeispor

    Private WithEvents lstStavki As NasLstEd

    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Dim XOffPocetokGrid As Integer = 10
    Dim YOffPocetokGrid As Integer = 10
    Dim XOffDesnoPoGrid As Integer = 40
    Dim VisinaGrid As Integer = 250

    Dim txtSifArt As New OpstTextBox
    Dim txtImeArt As New OpstTextBox
    Dim txtNarac As New NumTextBox
    Dim txtIsporac As New NumTextBox
    Dim txtNeisporac As New NumTextBox
    Dim txtOpis As New OpstTextBox

    Public Sub New(ByVal acNeispor() As BazaDokr.NemaStavr)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        NacrtajEkran(acNeispor)

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub NacrtajEkran(ByVal acNeIspor() As BazaDokr.NemaStavr)
        Me.KeyPreview = True

        NajdiLocation()
        Me.Size = New Size(820, 500)
        Me.Text = resTek.GetStrRob("p-neisp_art")
        Dim fontNum As New Font(TekProm.fontTekNum, 12)
        Dim fontTxt As New Font(TekProm.fontTek, 12)
        ' Code and quantity editors get the numeric font, while name and description editors get
        ' the text font, matching the fonts passed to the list.
        txtSifArt.Font = fontNum
        txtImeArt.Font = fontTxt
        txtNarac.Font = fontNum
        txtNeisporac.Font = fontNum
        txtIsporac.Font = fontNum
        txtOpis.Font = fontTxt

        lstStavki = New NasLstEd("p-neisp_art", 0, 15, 820, 430, Nothing, False, fontNum, fontTxt)
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Column widths 70+310+90+90+90+130 add up to 780, which fits inside the list's 820
            ' width.
            .DodajKolona("sifart", resTek.GetStrRob("Sifra"), txtSifArt, 70)
            .DodajKolona("imeart", resTek.GetStrRob("p-art"), txtImeArt, 310)
            .DodajKolona("narac", resTek.GetStrRob("m-naracki"), txtNarac, 90)
            .DodajKolona("isporac", resTek.GetStrRob("isporacani"), txtIsporac, 90)
            .DodajKolona("neisporac", resTek.GetStrRob("neisporacani"), txtNeisporac, 90)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 130)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifArt, txtImeArt, txtNarac, txtIsporac, txtNeisporac, txtOpis})
        PopolniOdTabela(acNeIspor)
    End Sub

    Private Sub PopolniOdTabela(ByVal acNeIspor() As BazaDokr.NemaStavr)
        Dim Vk As Integer
        Dim Red() As String
        Dim i As Integer
        ' Vk is the last index, not a count. Nothing gives -1, so the loop body never runs, and a
        ' 3-element array gives 2.
        If acNeIspor Is Nothing Then Vk = -1 Else Vk = UBound(acNeIspor)

        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To Vk
                ' Undelivered is STNarac minus STIsporac, so ordered 10 and delivered 7 shows 3.
                ' The last column takes STImeMat.
                Red = New String() {acNeIspor(i).STSifra_Art.ToString, acNeIspor(i).STImeArt.ToString, acNeIspor(i).STNarac.ToString, acNeIspor(i).STIsporac.ToString, (acNeIspor(i).STNarac - acNeIspor(i).STIsporac).ToString, acNeIspor(i).STImeMat}
                .DodajRedica(Red)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .Pocni()
        End With

    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' KeyPreview, set in NacrtajEkran, lets this close the form even while a list editor has
        ' focus.
        If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.Enter Then Me.Close()
    End Sub

    ''' <summary>
    ''' Places the form at (210, 80): the shared base position plus a 10-pixel offset on each axis.
    ''' </summary>
    Private Sub NajdiLocation()
        Dim offX As Integer = 10
        Dim offY As Integer = 10

        Me.Location = New System.Drawing.Point(KonfPocX + offX, KonfPocY + offY)
    End Sub

End Class
