' Shows the records returned by a caller-supplied SqlCommand in a NasLstEd grid and lets the user
' pick one, exposing that record's Sifra_Div, RbrZetva, KolicKapac and KolicPrinos through
' read-only properties. The constructor positions the window, then PopolniOdTabela sets the seven
' field names and captions and calls PopolniOdDobienCmd, which registers the columns, runs the
' command and adds one grid row per record. Accepting a grid row copies its values and closes the
' form, while Escape closes it with the values left empty. A shared counter staggers the start
' positions of successive instances.
Imports System.Data.SqlClient


Public Class frmSelektPlanTrosM
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The grid's Prifateno event is the only place the selected values are taken from a chosen
    ''' row.
    ''' </summary>
    Private WithEvents lsvMatic As NasLstEd
    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' The selected values start as "", so a form closed with Escape reports empty strings. sKolku
    ''' counts the records read from the command.
    ''' </summary>
    Private sOdbranSifra_Div As String = "",
    sOdbranRbrZetva As String = "",
    sOdbranKolicKapac As String = "",
    sOdbranKolicPrinos As String = "",
    sKolku As Integer = 0,
    bVlezenTrosM As String
    ''' <summary>
    ''' Each text box is paired with one grid column in PopolniOdDobienCmd.
    ''' </summary>
    Private txtGodina, txtSifra_TrosM, txtSifra_Div, txtIme_Div As New OpstTextBox, txtRbrZetva, txtKolicKapac, txtKolicPrinos As New OpstTextBox
    Private sPolinja(), sImeNsl(), sVred() As String

    ''' <summary>
    ''' These are shared by every instance. KojPoRed is the cascade slot of the most recently opened
    ''' form and runs from 1 to KonfMaxSledniFormi.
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
    ''' GotovCmd is executed as given, so its connection must already be open when the form is
    ''' constructed.
    ''' </summary>
    Public Sub New(ByVal GotovCmd As SqlCommand, ByVal wSifra_TrosM As String)
        MyBase.New()

        InitializeComponent()
        NacrtajEkran()
        bVlezenTrosM = wSifra_TrosM
        PopolniOdTabela(GotovCmd, wSifra_TrosM)
    End Sub ' New

    Private Sub NacrtajEkran()
        Me.KeyPreview = True
        ' NajdiLocation sets StartPosition to Manual, so the computed Location is the one the form
        ' opens at.
        NajdiLocation()
        Me.Size = New Size(450, 450)
        Me.Text = ""
        GreskaProv.ContainerControl = Me
    End Sub


    Private Sub PopolniOdTabela(ByVal selCmd As SqlCommand, ByVal wSifra_TrosM As String)
        Dim dr As SqlDataReader
        Dim XJMOpt As New Font(fontTekLat, 11), XJMNsl As New Font(fontTekLat, 11)
        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 400, VisinaGrid, Nothing, False, XJMOpt, XJMNsl)
        lsvMatic.TabIndex = 0
        With lsvMatic
            .GridLines = True
        End With

        Try
            ' ReDim takes an upper bound, so 6 gives seven slots (0 to 6), one per column and
            ' matching sVred.
            Dim poeniPolinja As Integer = 6
            ReDim Preserve sPolinja(poeniPolinja)
            ReDim Preserve sImeNsl(poeniPolinja)
            sPolinja(0) = "Godina" : sImeNsl(0) = resTek.GetStrRob("m-godina")
            sPolinja(1) = "Sifra_TrosM" : sImeNsl(1) = resTek.GetStrRob("kat-parcela")
            sPolinja(2) = "Sifra_Div" : sImeNsl(2) = resTek.GetStrRob("Sifra")
            sPolinja(3) = "ImeDiv" : sImeNsl(3) = NajdiOpcImeMaskaCist("p-divizija")
            sPolinja(4) = "RbrZetva" : sImeNsl(4) = resTek.GetStrRob("rbr-zetva")
            sPolinja(5) = "KolicKapac" : sImeNsl(5) = resTek.GetStrRob("kolic-kapac")
            sPolinja(6) = "KolicPrinos" : sImeNsl(6) = resTek.GetStrRob("kolic-prinos")
            ' This must follow the array setup, because the column definitions read sPolinja and
            ' sImeNsl.
            PopolniOdDobienCmd(selCmd)

            Me.Controls.Add(lsvMatic)
            Me.Controls.Add(txtGodina)
            Me.Controls.Add(txtSifra_TrosM)
            Me.Controls.Add(txtSifra_Div)
            Me.Controls.Add(txtIme_Div)
            Me.Controls.Add(txtRbrZetva)
            Me.Controls.Add(txtKolicKapac)
            Me.Controls.Add(txtKolicPrinos)

            lsvMatic.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
            ' The width is the grid's total column width plus 10 on the left and 40 on the right.
            ' Columns of 500 give a width of 550.
            Me.Width = lsvMatic.SirinaPoKoloni + XOffPocetokGrid + XOffDesnoPoGrid
            Me.ActiveControl = txtGodina

        Catch exSQL As Exception
            MessageBox.Show(exSQL.GetBaseException.ToString + " " + exSQL.Message)
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

    End Sub

    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlCommand)

        Dim KolkuPolinja As Integer = UBound(sImeNsl)
        With lsvMatic
            ' PocniCrtanje and ZavrsiCrtanje enclose every column and row addition.
            .PocniCrtanje()
            .DodajKolona(sPolinja(0), sImeNsl(0), txtGodina, 60, False, Nothing)
            .DodajKolona(sPolinja(1), sImeNsl(1), txtSifra_TrosM, 75, False, Nothing)
            .DodajKolona(sPolinja(2), sImeNsl(2), txtSifra_Div, 95, False, Nothing)
            .DodajKolona(sPolinja(3), sImeNsl(3), txtIme_Div, 150, False, Nothing)
            .DodajKolona(sPolinja(4), sImeNsl(4), txtRbrZetva, 65, False, Nothing)
            .DodajKolona(sPolinja(5), sImeNsl(5), txtKolicKapac, 95, True, Nothing)
            .DodajKolona(sPolinja(6), sImeNsl(6), txtKolicPrinos, 0, True, Nothing)
        End With

        Dim dr As SqlDataReader = selCmd.ExecuteReader
        Dim imaRedici As Boolean = False
        ' sVred is reused for every record. After the loop it holds the values last written. If
        ' there are no records, every element stays Nothing.
        ReDim sVred(6)

        Try
        With dr
            While .Read
                imaRedici = True
                sKolku += 1
                sVred(0) = ObjVoStr(dr("Godina")).Trim
                sVred(1) = ObjVoStr(dr("Sifra_TrosM")).Trim
                sVred(2) = ObjVoStr(dr("Sifra_Div")).Trim
                sVred(3) = ObjVoStr(dr("ImeDiv")).Trim
                sVred(4) = ObjVoStr(dr("RbrZetva")).ToString()
                sVred(5) = ObjVoStr(dr("KolicKapac")).ToString()
                sVred(6) = ObjVoStr(dr("KolicPrinos")).ToString()

                lsvMatic.DodajRedica(sVred)
            End While
        End With
        Finally
            dr.Close()
        End Try

        lsvMatic.ZavrsiCrtanje()
        lsvMatic.Pocni()
    End Sub ' PopolniOdDobienCmd

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' The values are read by the same field names the columns were registered under. The
        ' Redica argument is not used.
        sOdbranSifra_Div = lsvMatic.Pole(sPolinja(2)).Trim
        sOdbranRbrZetva = lsvMatic.Pole(sPolinja(4)).Trim
        sOdbranKolicKapac = lsvMatic.Pole(sPolinja(5)).Trim
        sOdbranKolicPrinos = lsvMatic.Pole(sPolinja(6)).Trim
        Me.Close()
    End Sub

    Public ReadOnly Property OdbranaSifra_Div() As String
        Get
            ' This is Nothing only after PrvZapis has copied from a sVred that received no
            ' records. The same holds for the three properties below.
            If sOdbranSifra_Div Is Nothing Then
                Return ""
            Else
                Return sOdbranSifra_Div
            End If
        End Get
    End Property ' OdbranaSifra_Div

    Public ReadOnly Property OdbranaRbrZetva() As String
        Get
            If sOdbranRbrZetva Is Nothing Then
                Return ""
            Else
                Return sOdbranRbrZetva
            End If
        End Get
    End Property ' OdbranaRbrZetva

    Public ReadOnly Property OdbranaKolicKapac() As String
        Get
            If sOdbranKolicKapac Is Nothing Then
                Return ""
            Else
                Return sOdbranKolicKapac
            End If
        End Get
    End Property ' OdbranaKolicKapac

    Public ReadOnly Property OdbranaKolicPrinos() As String
        Get
            If sOdbranKolicPrinos Is Nothing Then
                Return ""
            Else
                Return sOdbranKolicPrinos
            End If
        End Get
    End Property ' OdbranaKolicPrinos
    ''' <summary>
    ''' This is 0 when the command returned nothing. When it is 1, PrvZapis yields that single
    ''' record.
    ''' </summary>
    Public ReadOnly Property Kolku() As Integer
        Get
            Return sKolku
        End Get
    End Property ' Kolku 


    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Closing here keeps the selected values at "".
        If e.KeyCode = Windows.Forms.Keys.Escape Then Me.Close()
    End Sub

    Private Sub NajdiLocation()
        Dim XOffSleden, YOffSleden As Integer
        ' Slots cycle from 1 to 10. The third form gets X = 200 + 2*40 = 280 and Y = 70 + 2*40 =
        ' 150. The sixth form wraps vertically: X = 200 + 5*40 = 400 and Y = 70 + (5 Mod 5)*40 =
        ' 70.
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed += 1
        End If
        XOffSleden = (KojPoRed - 1) * KonfOffSlednaFormaX
        YOffSleden = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(KonfPocX + XOffSleden, KonfPocY + YOffSleden)
    End Sub ' NajdiLocation

    ''' <summary>
    ''' This copies the values the read loop last wrote into sVred, so a caller can take a result
    ''' without the user choosing. If nothing was read, the copied values are Nothing and the
    ''' properties return "".
    ''' </summary>
    Public Sub PrvZapis()
        If sVred Is Nothing Then ReDim sVred(6)
        sOdbranSifra_Div = sVred(2)
        sOdbranRbrZetva = sVred(4)
        sOdbranKolicKapac = sVred(5)
        sOdbranKolicPrinos = sVred(6)
    End Sub

End Class ' frmSelektPlanTrosM
