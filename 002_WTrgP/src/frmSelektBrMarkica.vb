' Lets the user pick one BrMarkica from rows returned by a prepared SqlCommand. The constructor
' positions the window, then PopolniOdTabela sets up the column names and headers and hands the
' command to PopolniOdDobienCmd, which builds the lsvMatic grid from the reader. Accepting a grid
' row stores its trimmed BrMarkica and closes the form, and the caller then reads
' OdbranaBrMarkica. Pressing Escape closes the form with nothing chosen, so the property returns
' an empty string.
Imports System.Data.SqlClient

Public Class frmSelektBrMarkica

    Public Sub New(ByVal GotovCmd As SqlClient.SqlCommand, ByVal wSifra_OE As String, ByVal wSifra_Div As String)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
        bVleznaSifra_OE = wSifra_OE
        bVleznaSifra_Div = wSifra_Div
        PopolniOdTabela(GotovCmd, wSifra_OE, wSifra_Div)

    End Sub

    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Shared, so every instance of this form advances the same counter, and NajdiLocation uses it
    ''' to cascade new windows. frmSelektCena keeps its own separate counter.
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

    Private sOdbranaBrMarkica As String = ""

    Private bVleznaSifra_OE As String
    Private bVleznaSifra_Div As String

    Private sPolinja() As String
    Private sImeNsl() As String
    Private sVred() As String

    Private Sub NacrtajEkran()
        ' KeyPreview lets Preview_KeyUp see Escape even while the grid or a text box has focus.
        KeyPreview = True

        NajdiLocation()
        Size = New Size(450, 450)
        Text = ""
        GreskaProv.ContainerControl = Me
    End Sub

    Private Sub PopolniOdTabela(ByVal selCmd As SqlClient.SqlCommand, ByVal wSifra_OE As String, ByVal wSifra_Div As String)

        lsvMatic = New WTrgP.NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 400, VisinaGrid, Nothing, _
                                        False, New Font(fontTekLat, 11), New Font(fontTekLat, 11))
        lsvMatic.TabIndex = 0
        With lsvMatic
            .GridLines = True
        End With

        Dim selRed As SqlClient.SqlDataReader
        Dim KrajPolinja As Integer

        Try
            KrajPolinja = 6

            ' Sizes both arrays to indices 0 to 6, but only indices 0 to 3 are filled and later
            ' read.
            ReDim Preserve sPolinja(KrajPolinja)
            ReDim Preserve sImeNsl(KrajPolinja)

            sPolinja(0) = "BrMarkica"
            sImeNsl(0) = resTek.GetStrRob("brmark")
            sPolinja(1) = "Sifra_Div"
            sImeNsl(1) = resTek.GetStrRob("Sifra")
            sPolinja(2) = "ImeDiv"
            sImeNsl(2) = AltIm.NajdiOpcImeMaskaCist("p-divizija")
            sPolinja(3) = "Broj"
            sImeNsl(3) = resTek.GetStrRob("p-zaliha")

            ' Must run after sPolinja and sImeNsl are filled, because the columns are built from
            ' them.
            PopolniOdDobienCmd(selCmd)

            Me.Controls.Add(lsvMatic)
            Me.Controls.Add(txtBrMarkica)
            Me.Controls.Add(txtSifra_Div)
            Me.Controls.Add(txtIme_Div)
            Me.Controls.Add(txtBroj)
            lsvMatic.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            ' Fits the window to the grid's columns plus both margins. For example, if
            ' SirinaPoKoloni returns 520 (150+95+200+75), the width becomes 520+10+40 = 570.
            Me.Width = lsvMatic.SirinaPoKoloni + XOffPocetokGrid + XOffDesnoPoGrid
            Me.ActiveControl = txtBrMarkica

        Catch exc As Exception
            ' On failure the error is only shown, and the constructor still finishes, so the form
            ' can open with a partial grid.
            MessageBox.Show(exc.GetBaseException.ToString & " " & exc.Message)

            If selRed IsNot Nothing AndAlso Not selRed.IsClosed Then selRed.Close()
        End Try

    End Sub

    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlClient.SqlCommand)
        Dim KrajImeNsl As Integer
        Dim selRed As SqlClient.SqlDataReader

        KrajImeNsl = UBound(sImeNsl)

        With lsvMatic

            ' PocniCrtanje comes before the columns and rows, and ZavrsiCrtanje after them. Pocni
            ' is called only once the grid is complete.
            .PocniCrtanje()

            .DodajKolona(sPolinja(0), sImeNsl(0), txtBrMarkica, 150, False, Nothing)
            .DodajKolona(sPolinja(1), sImeNsl(1), txtSifra_Div, 95, True, Nothing)
            .DodajKolona(sPolinja(2), sImeNsl(2), txtIme_Div, 200, True, Nothing)
            .DodajKolona(sPolinja(3), sImeNsl(3), txtBroj, 75, True, Nothing)

        End With

        ' ExecuteReader needs the command's connection to be open already. The Finally block
        ' closes the reader even if reading a row throws.
        selRed = selCmd.ExecuteReader
        Dim ima As Boolean = False

        ' The same array is refilled for each row before it is passed to DodajRedica.
        ReDim sVred(6)

        With selRed
            Try
                While .Read

                    ima = True
                    sVred(0) = ObjVoStr(selRed("BrMarkica")).Trim
                    sVred(1) = ObjVoStr(selRed("Sifra_Div")).Trim
                    sVred(2) = ObjVoStr(selRed("ImeDiv")).Trim
                    ' Broj is the one value not trimmed.
                    sVred(3) = ObjVoStr(selRed("Broj")).ToString

                    lsvMatic.DodajRedica(sVred)

                End While
            Finally
                .Close()
            End Try
        End With

        lsvMatic.ZavrsiCrtanje()
        lsvMatic.Pocni()

    End Sub

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' Reads the BrMarkica column of the accepted row through its field name in sPolinja(0).
        sOdbranaBrMarkica = lsvMatic.Pole(sPolinja(0)).Trim
        Close()
    End Sub

    Public ReadOnly Property OdbranaBrMarkica() As String
        Get
            ' Guards against Nothing so callers always get a string. Closing with Escape leaves
            ' the initial empty string.
            If sOdbranaBrMarkica Is Nothing Then
                Return ""
            End If
            Return sOdbranaBrMarkica
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    Private Sub NajdiLocation()

        ' The counter runs from 1 to 10 and then wraps back to 1. For example, on the 7th form
        ' offx = 6*40 = 240 and offy = (6 Mod 5)*40 = 40, so the window opens at (440,110).
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If
        Dim offx As Integer = (KojPoRed - 1) * KonfOffSlednaFormaX
        Dim offy As Integer = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY

        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(KonfPocX + offx, KonfPocY + offy)

    End Sub

End Class
