''' <summary>
''' frmBrzArt runs a SQL command, loads each returned row's Sifra_Art, ImeArt, Cena, Sostojba and
''' SostojbaPoNar into a five-column NasLstEd grid, and closes when the grid raises Prifateno,
''' keeping the accepted row's Sifra_Art. The constructor fixes the order: screen setup and
''' position, then column names and headers, then columns and rows. Callers read Odbrano and
''' OdbranoIma after the form closes; closing with Escape leaves them empty and False. A shared
''' counter staggers the start position of successive instances. frmBiraj is a small fixed tool
''' window that hands its window handle and a connection name to a Biraj object.
''' </summary>
Public Class frmBrzArt

    ''' <summary>
    ''' Declared WithEvents so lsvMatic_Prifateno is bound when PopolniOdTabela assigns the grid.
    ''' </summary>
    Private WithEvents lsvMatic As NasLstEd
    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    ''' <summary>
    ''' Right margin added to the grid's column width when the form width is set at the end of
    ''' PopolniOdTabela.
    ''' </summary>
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Set only by lsvMatic_Prifateno, so both stay empty and False unless a row was accepted.
    ''' </summary>
    Private sOdbrano As String = ""
    Private sOdbranoIma As Boolean
    ''' <summary>
    ''' One editor per grid column, handed to DodajKolona in column order.
    ''' </summary>
    Private txtSifArt As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtCena As New NumTextBox
    Private txtZaliha As New NumTextBox
    Private txtZalihaPoNar As New NumTextBox

    Public Sub New(ByVal GotovCmd As SqlClient.SqlCommand, ByVal PodTip As String, ByVal PrikCena As String)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' NacrtajEkran runs first so the staggered position and the error provider exist before
        ' the grid is built.
        NacrtajEkran()
        Me.bPodTip = PodTip
        PopolniOdTabela(GotovCmd, PodTip, PrikCena)
    End Sub

    Private Sub NacrtajEkran()
        ' KeyPreview lets Preview_KeyUp see Escape even while the grid has focus.
        Me.KeyPreview = True

        Call NajdiLocation()
        Me.Size = New System.Drawing.Size(450, 450)
        Me.Text = ""

        GreskaProv.ContainerControl = Me
    End Sub

    Private Sub PopolniOdTabela(ByVal selCmd As SqlClient.SqlCommand, _
                                    ByVal PodTip As String, _
                                    ByVal PrikCena As String)
        Dim fntRedica As New System.Drawing.Font(TekProm.fontTek, 14)
        Dim hdrFont As New System.Drawing.Font(TekProm.fontTek, 14)
        Dim bw As Integer

        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 550, Me.VisinaGrid, Nothing, False, fntRedica, hdrFont)
        lsvMatic.TabIndex = 0

        Dim tRed As String()
        Dim r As SqlClient.SqlDataReader
        With lsvMatic
            .GridLines = True
        End With

        Try
            'tred pretpostavka
            bw = 4
            ' Sizes both arrays to five entries, 0 to 4: sPolinja holds the reader field names and
            ' sImeNsl the column headers.
            ReDim Preserve sPolinja(bw)
            ReDim Preserve sImeNsl(bw)

            sPolinja(0) = "Sifra_Art"
            sImeNsl(0) = "[ifra"
            sPolinja(1) = "ImeArt"
            sImeNsl(1) = "Ime"
            sPolinja(2) = "Cena"
            sImeNsl(2) = "Cena"
            sPolinja(3) = "Sostojba"
            sImeNsl(3) = "Zaliha"
            sPolinja(4) = "SostojbaPoNar"
            sImeNsl(4) = "Zal-Nar"

            ' Must follow the array setup, since PopolniOdDobienCmd takes its bound from
            ' UBound(sImeNsl) and reads both arrays.
            PopolniOdDobienCmd(selCmd, PrikCena)

            Me.Controls.Add(Me.lsvMatic)

            Me.Controls.Add(Me.txtSifArt)
            Me.Controls.Add(Me.txtImeArt)
            Me.Controls.Add(Me.txtCena)
            Me.Controls.Add(Me.txtZaliha)
            Me.Controls.Add(Me.txtZalihaPoNar)

            Me.lsvMatic.Anchor = (AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right)

            ' If the grid reports a column width of 700, the form becomes 700 + 10 + 40 = 750
            ' wide.
            Me.Width = lsvMatic.SirinaPoKoloni + Me.XOffPocetokGrid + Me.XOffDesnoPoGrid

        Catch myexc As Exception
            MessageBox.Show(myexc.GetBaseException.ToString & " " & myexc.Message)
            If r IsNot Nothing AndAlso r.IsClosed = False Then
                r.Close()
            End If
        End Try


    End Sub


    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlClient.SqlCommand, ByVal PrikCena As String)
        Dim myReader As SqlClient.SqlDataReader
        ' Four after PopolniOdTabela, so sVred gets five slots matching the five columns.
        Dim bw As Integer = UBound(Me.sImeNsl)
        Dim ProdZalSporNar As String = TekParam.ZemiStr("ProdZalSporedNarac")
        Dim CenaW As Integer

        With lsvMatic
            .PocniCrtanje()
            ' The price column is 90 wide unless PrikCena is "N", which gives it width 0.
            CenaW = 90
            If PrikCena = "N" Then
                CenaW = 0
            End If
            .DodajKolona(sPolinja(0), sImeNsl(0), Me.txtSifArt, 80, False, Nothing)
            .DodajKolona(sPolinja(1), sImeNsl(1), Me.txtImeArt, 450, False, Nothing)
            .DodajKolona(sPolinja(2), sImeNsl(2), Me.txtCena, CenaW, False, Nothing)
            .DodajKolona(sPolinja(3), sImeNsl(3), Me.txtZaliha, 90, False, Nothing)
            ' All five columns are always added so sVred indices line up; the parameter only
            ' decides whether the last one gets width 100 or 0.
            If ProdZalSporNar = "D" Then
                .DodajKolona(sPolinja(4), sImeNsl(4), Me.txtZalihaPoNar, 100, False, Nothing)
            Else
                .DodajKolona(sPolinja(4), sImeNsl(4), Me.txtZalihaPoNar, 0, False, Nothing)
            End If
        End With

        Try
            myReader = selCmd.ExecuteReader()
            Dim sovpadna As Boolean = False
            ReDim sVred(bw)

            With myReader
                While .Read()
                    sOvpadna = True
                    sVred(0) = Konv.ObjVoStr(.Item("Sifra_Art"))
                    sVred(1) = Konv.ObjVoStr(.Item("ImeArt"))
                    ' Numeric fields go through ObjVoDec and then ToString, so the grid holds
                    ' their string form.
                    sVred(2) = Konv.ObjVoDec(.Item("Cena")).ToString
                    sVred(3) = Konv.ObjVoDec(.Item("Sostojba")).ToString
                    sVred(4) = Konv.ObjVoDec(.Item("SostojbaPoNar")).ToString
                    Call Me.lsvMatic.DodajRedica(sVred)
                End While

                .Close()
            End With
            ' Closes the PocniCrtanje call above; it is reached only when every row was read
            ' without an exception.
            Me.lsvMatic.ZavrsiCrtanje()
            Me.lsvMatic.Pocni()

        Catch myexc As Exception
            MsgBox(myexc.Message)
            ' Errors from closing are ignored, including when ExecuteReader failed and myReader
            ' was never set.
            Try
                myReader.Close()
            Catch
            End Try

        End Try


    End Sub


    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' Convert.ToString turns a Nothing field value into an empty string before trimming.
        Me.sOdbrano = Convert.ToString(Me.lsvMatic.Pole(Me.sPolinja(0))).Trim
        Me.sOdbranoIma = True
        Me.Close()
    End Sub

    Public ReadOnly Property Odbrano() As String
        Get
            Return Me.sOdbrano
        End Get
    End Property

    Public ReadOnly Property OdbranoIma() As Boolean
        Get
            Return Me.sOdbranoIma
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Shared by every instance, so each new form continues the cycle where the previous one left
    ''' it.
    ''' </summary>
    Private Shared KojPoRed As Integer = 0
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Private Shared KonfOffSlednaFormaX As Integer = 40
    Private Shared KonfOffSlednaFormaY As Integer = 40
    Private Shared KonfOffSlednaFormaXMin As Integer = 5
    Private Shared KonfOffSlednaFormaYMin As Integer = 5
    Private Shared KonfMaxSledniFormiNadolu As Integer = 5
    Private Shared KonfMaxSledniFormi As Integer = 10


    ''' <summary>
    ''' With KojPoRed reaching 7, X is 200 + 6 * 40 = 440 and Y is 70 + (6 Mod 5) * 40 = 110; after
    ''' the tenth form the count restarts at 1, placing the next form at 200, 70.
    ''' </summary>
    Private Sub NajdiLocation()
        Dim Xw As Integer
        Dim Yw As Integer
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If
        Xw = ((KojPoRed - 1) * KonfOffSlednaFormaX)
        ' The vertical offset wraps every five forms while the horizontal one keeps growing.
        Yw = (((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY)
        Me.Location = New System.Drawing.Point(KonfPocX + Xw, KonfPocY + Yw)
    End Sub

    Dim sPolinja() As String
    Dim sImeNsl() As String
    Dim sVred() As String
    Dim bPodTip As String
End Class


Public Class frmBiraj
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal TekBiraj As Biraj, ByVal ImeNaKonekcija As String)
        bTekBiraj = TekBiraj
        NacrtajEkran()
        ' Reading Handle creates the window handle if none exists yet, so this follows
        ' NacrtajEkran's size and border settings.
        Dim Konek As Biraj.KonekcijaStatus = TekBiraj.Zavrti(Me.Handle.ToInt32, ImeNaKonekcija)
    End Sub

    Private Sub NacrtajEkran()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(294, 128)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    Private bTekBiraj As Biraj
End Class
