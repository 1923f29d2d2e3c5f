' Lets the user pick a card entry, with its date, card code, name and amount, from rows returned
' by the stored procedure sp_PodigniKartProm_ZaUpl. After the constructor, SrediGrid must be
' called: it places and sizes the form and then builds and fills the grid using five filter values
' that go straight to the procedure. Accepting a row stores its card code, name and date and
' closes the form. The _Prv properties and BrojNaRediciVoGrid read the grid directly without a
' selection, so they fail while lsvMatic is still Nothing, before SrediGrid runs.
Imports System.Data.SqlClient
Public Class PickListKartProm
    Private WithEvents txtPlovi1 As New OpstTextDatum
    Private WithEvents txtPlovi2 As New OpstTextBox
    Private WithEvents txtPlovi3 As New OpstTextBox
    Private WithEvents txtPlovi4 As New OpstTextBox
    Private WithEvents lsvMatic As NasLstEd
    ''' <summary>
    ''' Results of an accepted row; they keep these defaults, empty strings and today's date, when
    ''' the form closes without one.
    ''' </summary>
    Private bOdbrKor As String = ""
    Private bOdbrImeKor As String = ""
    Private bOdbrDatum As Date = Date.Today

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
    End Sub

    Private Sub NacrtajEkran()
        Me.KeyPreview = True
    End Sub
    Public Sub SrediGrid(ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal wSirinaGrid As Integer, ByVal wVisinaGrid As Integer, ByVal wSifOe As String, ByVal wSifMark As String, ByVal wSifNac As String, ByVal wFraUpl As String, ByVal wBrojSka As String)
        Me.Location = New Point(xKoor, yKoor)
        Me.Size = New Size(wSirinaGrid, wVisinaGrid)
        PopolniOdTabela(wSifOe, wSifMark, wSifNac, wFraUpl, wBrojSka)
    End Sub
    Private Sub PopolniOdTabela(ByVal wSifOe As String, ByVal wSifMark As String, ByVal wSifNac As String, ByVal wFraUpl As String, ByVal wBrojSka As String)
        Dim font11 As New Font(TekProm.fontTek, 11)
        Dim bestelil As New Font(TekProm.fontTek, 11)

        ' The grid has a fixed 580 by 350 size regardless of the size SrediGrid gave the form, and
        ' the anchor then stretches it as the form is resized.
        lsvMatic = New NasLstEd("lsvMatic", 0, 0, 580, 350, Nothing, False, font11, bestelil)
        Try
            With lsvMatic
                .GridLines = True
                ' The date column uses a date text box for searching, while the other three
                ' columns use plain text boxes.
                .DodajKolonaSirChar("Datum_Ska", "Datum", txtPlovi1, 10, False, Nothing)
                .DodajKolonaSirChar("Sifra_Kor", "Karti~ka", txtPlovi2, 8, False, Nothing)
                .DodajKolonaSirChar("ImeKor", "Ime", txtPlovi3, 25, False, Nothing)
                .DodajKolonaSirChar("Iznos", "Iznos", txtPlovi4, 9, False, Nothing)
                Me.Controls.Add(lsvMatic)
                Me.Controls.AddRange(New System.Windows.Forms.Control() {txtPlovi1, txtPlovi2, txtPlovi3, txtPlovi4})
                .Anchor = AnchorStyles.Top Or _
                          AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .PocniCrtanje()
                PopolniSoPodatoci(wSifOe, wSifMark, wSifNac, wFraUpl, wBrojSka)
                .ZavrsiCrtanje()
                .Pocni()
                Me.ActiveControl = txtPlovi1
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Errors here are caught and shown by this method's own Try, so they never reach the message
    ''' box in PopolniOdTabela.
    ''' </summary>
    Private Sub PopolniSoPodatoci(ByVal wSifOe As String, ByVal wSifMark As String, ByVal wSifNac As String, ByVal wFraUpl As String, ByVal wBrojSka As String)
        Dim komanda As New SqlClient.SqlCommand
        Dim TabelaName As String = "sp_PodigniKartProm_ZaUpl"
        Dim sqlQueryId As String = "UPLATI"
        Dim sCriteria As String = ""
        Dim sOrder As String = ""
        Try
            With komanda
                ' The command uses the shared connection modPrv.cn; SqlDataAdapter.Fill opens it
                ' if it is closed and closes it again afterwards.
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = TabelaName

                ' Each filter value is passed as a typed parameter with the same name as the
                ' procedure's argument, so the order of these Add calls does not matter.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mark", wSifMark))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", wSifNac))
                .Parameters.Add(New SqlClient.SqlParameter("@FraUpl", wFraUpl))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Ska", wBrojSka))
            End With
            Dim komandaAdapter As New SqlClient.SqlDataAdapter
            Dim dsDataSet As DataSet
            komandaAdapter.SelectCommand = komanda
            dsDataSet = New DataSet
            komandaAdapter.Fill(dsDataSet, TabelaName)
            Dim dtIzlezna As DataTable
            ' Only the first result set is read; if the procedure returns none, Tables(0) throws
            ' and the error is shown by the Catch.
            dtIzlezna = dsDataSet.Tables(0)
            Dim brojac As Integer
            Dim brojRedici As Integer
            brojRedici = dtIzlezna.Rows.Count
            For brojac = 0 To brojRedici - 1
                Dim OneRow As DataRow = dtIzlezna.Rows(brojac)
                Dim Artikl As String
                Dim ImeKor As String
                Dim tDatum As Date
                Dim bIznos As Decimal
                ' Pobaruva fills the Iznos column, and Sifra_Kor fills the card column even though
                ' the local is named Artikl.
                With OneRow
                    Artikl = Konv.ObjVoStr(!Sifra_Kor)
                    ImeKor = Konv.ObjVoStr(!ImeKor)
                    tDatum = Konv.ObjVoDate(!Datum_Ska)
                    bIznos = Konv.ObjVoDec(!Pobaruva)
                End With 'OneRow
                Dim RedicaZaDodavanje(3) As String
                ' The date is converted to text in the current culture after the time part is
                ' dropped, and the amount likewise through Decimal.ToString.
                RedicaZaDodavanje(0) = tDatum.Date.ToString
                RedicaZaDodavanje(1) = Artikl
                RedicaZaDodavanje(2) = ImeKor
                RedicaZaDodavanje(3) = bIznos.ToString
                lsvMatic.DodajRedica(RedicaZaDodavanje)
            Next brojac
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' Code and name are trimmed, and the date is converted back from the grid's text through
        ' Konv.ObjVoDate.
        bOdbrKor = Convert.ToString(lsvMatic.Pole("Sifra_Kor").Trim)
        bOdbrImeKor = Convert.ToString(lsvMatic.Pole("ImeKor").Trim)
        bOdbrDatum = Konv.ObjVoDate(lsvMatic.Pole("Datum_Ska"))
        Me.Close()
    End Sub

    Public ReadOnly Property OdbrDatum() As Date
        Get
            Return bOdbrDatum
        End Get
    End Property
    Public ReadOnly Property OdbrSifraKor() As String
        Get
            Return bOdbrKor
        End Get
    End Property
    Public ReadOnly Property OdbrImeKor() As String
        Get
            Return bOdbrImeKor
        End Get
    End Property
    ''' <summary>
    ''' Reads row 1 as Pole numbers it whenever the grid has any rows, and falls back to today's
    ''' date when it is empty.
    ''' </summary>
    Public ReadOnly Property OdbrDatum_Prv() As Date
        Get
            If lsvMatic.BrojNaRedici >= 1 Then
                Return Konv.TxtVoDate(lsvMatic.Pole("Datum_Ska", 1))
            Else
                Return Date.Today
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same rule as OdbrDatum_Prv, with an empty string when the grid has no rows.
    ''' </summary>
    Public ReadOnly Property OdbrSifraKor_Prv() As String
        Get
            If lsvMatic.BrojNaRedici >= 1 Then
                Return lsvMatic.Pole("Sifra_Kor", 1)
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property OdbrImeKor_Prv() As String
        Get
            If lsvMatic.BrojNaRedici >= 1 Then
                Return lsvMatic.Pole("ImeKor", 1)
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Lets the caller check for an empty result, for example before relying on the _Prv values.
    ''' </summary>
    Public ReadOnly Property BrojNaRediciVoGrid() As Integer
        Get
            Return lsvMatic.BrojNaRedici
        End Get
    End Property

End Class
