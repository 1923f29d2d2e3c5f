''' <summary>
''' Shows the rows returned by a caller-supplied SQL command in a grid, lets the user pick one and
''' exposes the picked row's values through read-only properties. The constructor lays out the form
''' and remembers the incoming keys. PopolniOdTabela then defines six columns, PopolniOdDobienCmd
''' reads every row of the command into the grid, and LocirajVlezenRabnal moves the grid's current
''' row to the one matching the incoming Sifra_OERab and Broj_RabN. When the grid raises Prifateno,
''' the current row's values are copied into the sOdbran fields and the form closes; Escape closes
''' it without copying, so the properties stay empty. A counter shared by all instances staggers
''' where each new window opens.
''' </summary>
Public Class frmSelektRabNalGen

    Public Sub New(ByVal GotovCmd As SqlClient.SqlCommand, ByVal wVlezenOe As String, ByVal wVlezenBroj As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
        bVlezenOe = wVlezenOe
        bVlezenBroj = wVlezenBroj
        ' Runs after InitializeComponent and NacrtajEkran, because it adds the grid and text boxes
        ' to the form those calls have set up.
        PopolniOdTabela(GotovCmd, wVlezenOe, wVlezenBroj)

    End Sub

    Private WithEvents lsvMatic As NasLstEd
    ''' <summary>
    ''' Shared by every instance of this class, it counts opened windows from 1 to
    ''' KonfMaxSledniFormi and drives the staggering in NajdiLocation.
    ''' </summary>
    Private Shared KojPoRed As Integer = 0
    '###### Konfiguracija za polozba na nova forma ! #########
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Private Shared KonfOffSlednaFormaX As Integer = 40
    Private Shared KonfOffSlednaFormaY As Integer = 40
    Private Shared KonfOffSlednaFormaXMin As Integer = 5
    Private Shared KonfOffSlednaFormaYMin As Integer = 5
    Private Shared KonfMaxSledniFormiNadolu As Integer = 5
    Private Shared KonfMaxSledniFormi As Integer = 10

    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private sOdbranOe As String = ""
    Private sOdbranBroj As String = ""
    Private sOdbranRabNalId As String = ""
    Private sOdbranSifProces As String = ""
    Private bVlezenOe As String
    Private bVlezenBroj As String

    Private txtOe As New OpstTextBox
    Private txtBroj As New OpstTextBox
    Private txtDatumOtv As New OpstTextBox
    Private txtOpis As New OpstTextBox
    Private txtRabNalId As New OpstTextBox
    Private txtSifProces As New OpstTextBox

    Private sPolinja() As String
    Private sImeNsl() As String
    Private sVred() As String

    Sub NacrtajEkran()

        ' KeyPreview lets the form's KeyUp handler see Escape even when the grid or a text box has
        ' focus.
        KeyPreview = True
        NajdiLocation()
        Me.Size = New System.Drawing.Size(450, 450)
        Me.Text = ""
        GreskaProv.ContainerControl = Me

    End Sub

    Private Sub PopolniOdTabela(ByVal selCmd As SqlClient.SqlCommand, ByVal wVlezenOe As String, ByVal wVlezenBroj As String)

        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 400, VisinaGrid, Nothing, False, New Font(TekProm.fontTekLat, 11), New Font(TekProm.fontTekLat, 11))
        lsvMatic.TabIndex = 0

        Dim RsMat As SqlClient.SqlDataReader
        Dim iPosP As Integer

        With lsvMatic
            .GridLines = True
        End With

        Try

            iPosP = 5
            ' Indexes 0 to 5 give one slot per grid column: sPolinja holds the field names the
            ' grid is looked up by, and sImeNsl holds the headings taken from resTek.
            ReDim Preserve sPolinja(iPosP), sImeNsl(iPosP)

            sPolinja(0) = "Sifra_OERab"
            sImeNsl(0) = resTek.GetStrRob("m-oe")
            sPolinja(1) = "Broj_RabN"
            sImeNsl(1) = resTek.GetStrRob("brrabn")
            sPolinja(2) = "cDatum_Otv"
            sImeNsl(2) = resTek.GetStrRob("datotv")
            sPolinja(3) = "Opis"
            sImeNsl(3) = resTek.GetStrRob("m-opis")
            sPolinja(4) = "RabNalId"
            ' The id column gets an empty heading; it is added with width 0 and is still read back
            ' when a row is accepted.
            sImeNsl(4) = ""
            sPolinja(5) = "Sifra_PProces"
            sImeNsl(5) = resTek.GetStrRob("p-proces")

            ' Columns must exist and rows must be loaded before LocirajVlezenRabnal searches them.
            PopolniOdDobienCmd(selCmd)
            LocirajVlezenRabnal(wVlezenOe, wVlezenBroj)

            Me.Controls.Add(lsvMatic)
            Me.Controls.Add(Me.txtOe)
            Me.Controls.Add(Me.txtBroj)
            Me.Controls.Add(Me.txtDatumOtv)
            Me.Controls.Add(Me.txtOpis)
            Me.Controls.Add(Me.txtRabNalId)
            Me.Controls.Add(Me.txtSifProces)

            lsvMatic.Anchor = (AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom)

            ' The form's width follows the grid: SirinaPoKoloni plus the 10 left offset and the 40
            ' right margin.
            Me.Width = lsvMatic.SirinaPoKoloni + XOffPocetokGrid + XOffDesnoPoGrid

            Me.ActiveControl = Me.txtBroj

        Catch ex As Exception
            ' A failure while building is only reported, and the form still opens with whatever
            ' was added before the exception.
            MessageBox.Show(ex.GetBaseException.ToString() + " " + ex.Message)
            If Not RsMat Is Nothing AndAlso Not RsMat.IsClosed Then
                RsMat.Close()
            End If
        End Try
    End Sub

    Private Sub LocirajVlezenRabnal(ByVal wVlezenOe As String, ByVal wVlezenBroj As String)

        Dim i As Integer

        wVlezenOe = wVlezenOe.Trim
        wVlezenBroj = wVlezenBroj.Trim

        ' Pole takes a row number counted from 1 while TekRed counts from 0, hence i - 1; the
        ' first match wins, and if none matches TekRed keeps its previous value.
        For i = 1 To lsvMatic.BrojNaRedici
            If lsvMatic.Pole("Sifra_OERab", i).Trim = wVlezenOe AndAlso lsvMatic.Pole("Broj_RabN", i).Trim = wVlezenBroj Then
                lsvMatic.TekRed = i - 1
                Exit For
            End If
        Next
        lsvMatic.OsveziOdLista()

        txtBroj.SelectAll()

    End Sub

    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlClient.SqlCommand)

        Dim RsMat As SqlClient.SqlDataReader
        Dim iPosP As Integer
        Dim PostoimaPrv As Boolean = False

        iPosP = UBound(sImeNsl, 1)

        With lsvMatic
            .PocniCrtanje()
            ' Columns are added in sPolinja order with fixed widths; the last two pass True as an
            ' extra argument, and RabNalId gets width 0.
            .DodajKolona(sPolinja(0), sImeNsl(0), txtOe, 70)
            .DodajKolona(sPolinja(1), sImeNsl(1), txtBroj, 75)
            .DodajKolona(sPolinja(2), sImeNsl(2), txtDatumOtv, 95)
            .DodajKolona(sPolinja(3), sImeNsl(3), txtOpis, 240)
            .DodajKolona(sPolinja(4), sImeNsl(4), txtRabNalId, 0, True)
            .DodajKolona(sPolinja(5), sImeNsl(5), txtSifProces, 50, True)
        End With

        ' The caller's command must already have an open connection; the reader is closed in
        ' Finally even if a read or conversion throws.
        RsMat = selCmd.ExecuteReader()
        Try

        PostoimaPrv = False
        ' One six-slot buffer is refilled for every row and handed to DodajRedica.
        ReDim sVred(5) 'azuriraj 5


        While RsMat.Read()
            PostoimaPrv = True

            sVred(0) = Konv.ObjVoStr(RsMat("Sifra_OERab")).Trim
            sVred(1) = Konv.ObjVoStr(RsMat("Broj_RabN")).Trim
            ' The date becomes a short date string in the current culture, so the grid holds text
            ' rather than a date value.
            sVred(2) = Konv.ObjVoDate(RsMat("Datum_Otv")).ToShortDateString.Trim
            sVred(3) = Konv.ObjVoStr(RsMat("Opis")).ToString
            sVred(4) = Konv.ObjVoStr(RsMat("RabNalId")).ToString
            sVred(5) = Konv.ObjVoStr(RsMat("Sifra_PPRoces")).ToString

            lsvMatic.DodajRedica(sVred)

        End While

        Finally
            RsMat.Close()
        End Try
        RsMat = Nothing
        ' ZavrsiCrtanje closes the bracket opened by PocniCrtanje before the columns were added.
        lsvMatic.ZavrsiCrtanje()
        lsvMatic.Pocni()

    End Sub


    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno

        ' Pole without a row number reads the grid's current row; values are trimmed before the
        ' caller sees them.
        sOdbranOe = lsvMatic.Pole(sPolinja(0)).Trim
        sOdbranBroj = lsvMatic.Pole(sPolinja(1)).Trim
        sOdbranRabNalId = lsvMatic.Pole(sPolinja(4)).Trim
        sOdbranSifProces = lsvMatic.Pole(sPolinja(5)).Trim
        Me.Close()

    End Sub

    Public ReadOnly Property OdbranOE() As String
        Get
            OdbranOE = sOdbranOe
        End Get
    End Property
    Public ReadOnly Property OdbranBroj() As String
        Get
            OdbranBroj = sOdbranBroj
        End Get
    End Property
    Public ReadOnly Property OdbranRabNalId() As String
        Get
            OdbranRabNalId = sOdbranRabNalId
        End Get
    End Property
    Public ReadOnly Property OdbranSifProces() As String
        Get
            OdbranSifProces = sOdbranSifProces
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub NajdiLocation()

        Dim NovX As Integer
        Dim NovY As Integer

        ' The counter runs 1 to 10 and wraps back to 1 after the tenth window.
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If
        ' Each step moves the window 40 to the right, while the vertical offset repeats every 5
        ' steps; e.g. KojPoRed 7 gives NovX 6*40 = 240 and NovY (6 Mod 5)*40 = 40, so the form
        ' opens at (440, 110).
        NovX = ((KojPoRed - 1) * KonfOffSlednaFormaX)
        NovY = (((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY)

        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(KonfPocX + NovX, KonfPocY + NovY)

    End Sub

End Class
