' Shows a picker grid of orders for a given list of order codes and records the codes of the row
' the user accepts. The constructor only stores the code list. The caller must then call
' SrediGrid, which positions the form and fills the grid from the sp_List_Naracki stored
' procedure. Accepting a row copies its three hidden code columns into fields exposed by read-only
' properties and closes the form. Closing with Escape leaves those properties as empty strings.
Imports System.Data.SqlClient

Public Class PickListNar
    Private bListaNar As String
    Private bPrva As Boolean = True

    Private bOdbrOe As String = ""
    Private bOdbrNar As String = ""
    Private bOdbrBroj As String = ""

    'Kreiranje nova forma
    Public Sub New(ByVal wListaNar As String)
        MyBase.New()

        InitializeComponent()
        bListaNar = wListaNar
        NacrtajEkran()
    End Sub

    Private Sub NacrtajEkran()
        KeyPreview = True
    End Sub

    ''' <summary>
    ''' Sets position and size, then builds and fills the grid. Calling it again rebuilds the grid
    ''' from scratch and queries the database again.
    ''' </summary>
    Public Sub SrediGrid(ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal wSirinaGrid As Integer, _
ByVal wVisinaGrid As Integer)
        Location = New Point(xKoor, yKoor) : Size = New Size(wSirinaGrid, wVisinaGrid)
        PopolniOdTabela()
    End Sub

    Private Sub PopolniOdTabela()
        Dim FontNaslov As New Font(fontTek, 11)
        Dim FontPodatoci As New Font(fontTek, 11)
        ' A new grid instance is created on each build. Because the field carries a Handles
        ' clause, the Prifateno handler is rebound to the new instance automatically.
        lsvMatic = New NasLstEd("lsvMatic", 0, 0, 580, 350, Nothing, False, FontNaslov, FontPodatoci)
        Try
            With lsvMatic
                .GridLines = True

                .DodajKolonaSirChar("datum", "Datum", txtPlovi1, 12)
                .DodajKolonaSirChar("dok", "Dokument", txtPlovi2, 16)
                .DodajKolonaSirChar("identif", "Opis", txtPlovi3, 16)
                ' These three zero-width columns are not visible but carry the codes that
                ' lsvMatic_Prifateno reads back by key after a row is accepted.
                .DodajKolonaSirChar("sifra_oe", "", txtPlovi4, 0)
                .DodajKolonaSirChar("sifra_nar", "", txtPlovi5, 0)
                .DodajKolonaSirChar("broj_nar", "", txtPlovi6, 0)
                .DodajKolonaSirChar("imekup", "Komintent", txtPlovi7, 20)
                Controls.Add(lsvMatic)
                Controls.AddRange(New System.Windows.Forms.Control() {txtPlovi1, txtPlovi2, txtPlovi3})
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                .PocniCrtanje()
                ' PopolniSoPodatoci catches its own errors and shows only the message. If it fails
                ' partway, the rows added so far still stay in the grid, and drawing finishes
                ' through ZavrsiCrtanje and Pocni.
                PopolniSoPodatoci()
                .ZavrsiCrtanje()
                .Pocni()
                Me.ActiveControl = txtPlovi1
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    Private Sub PopolniSoPodatoci()
        Dim cmdRntPresmetki As New SqlCommand
        Dim ProcName As String = "sp_List_Naracki"
        Dim NaslPodatoci As String = "LISTA NA NARA^KI"
        Dim nRed As Integer
        Dim StrOe As String = "", StrNar As String = "", StrBroj As String = ""
        Dim sRed() As String
        Dim ds As DataSet
        Dim da As SqlDataAdapter
        Dim dtRealizac As DataTable
        Dim nRedici As Integer
        Dim SifraNar As String, SifraOe As String
        Dim StrOeNar As String, StrBrojDok As String, StrDatDok As String
        Dim DatDok As Date, StrPat As String, StrIdentifBroj As String
        Dim dr As DataRow

        Try
            With cmdRntPresmetki
                .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure : .CommandText = ProcName
                ' The stored list is wrapped in parentheses, so "12,15" is sent as "(12,15)".
                .Parameters.Add(New SqlParameter("@Sifra_Nar_List", "(" & bListaNar & ")"))
            End With
            da = New SqlDataAdapter
            da.SelectCommand = cmdRntPresmetki
            ds = New DataSet
            da.Fill(ds, ProcName)
            dtRealizac = ds.Tables(0)
            nRedici = dtRealizac.Rows.Count
            For nRed = 0 To nRedici - 1 Step 1
                dr = dtRealizac.Rows(nRed)
                SifraOe = ObjVoStr(dr.Item("Sifra_Oe"))
                SifraNar = ObjVoStr(dr.Item("Sifra_Nar"))
                StrNar = ObjVoStr(dr.Item("Broj_Nar"))
                StrOeNar = UnvFormat.OeDokBroj(SifraOe, SifraNar, StrNar)
                ' The date is formatted with the current culture's short date pattern before being
                ' placed in the grid.
                DatDok = ObjVoDate(dr.Item("Datum_Nar")) : StrDatDok = DatDok.ToShortDateString
                StrIdentifBroj = ObjVoStr(dr.Item("Identif_Br"))
                StrPat = ObjVoStr(dr.Item("Imekup"))
                ' The array order must match the column order added in PopolniOdTabela, because
                ' each value lands in the column at the same position.
                sRed = New String() {StrDatDok, StrOeNar, StrIdentifBroj, SifraOe, SifraNar, StrNar, StrPat}
                lsvMatic.DodajRedica(sRed)
            Next nRed
        Catch ex As Exception
            MsgBox(ex.Message) : Exit Sub
        End Try
    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    ''' <summary>
    ''' The three codes are read by column key from the grid, trimmed, and kept for the Odbr
    ''' properties; the form then closes.
    ''' </summary>
    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        bOdbrOe = Convert.ToString(lsvMatic.Pole("sifra_oe").Trim)
        bOdbrNar = Convert.ToString(lsvMatic.Pole("sifra_nar").Trim)
        bOdbrBroj = Convert.ToString(lsvMatic.Pole("broj_nar").Trim)
        Me.Close()
    End Sub

    Public ReadOnly Property OdbrSifraOe() As String
        Get
            OdbrSifraOe = bOdbrOe
        End Get
    End Property
    Public ReadOnly Property OdbrSifraNar() As String
        Get
            OdbrSifraNar = bOdbrNar
        End Get
    End Property
    Public ReadOnly Property OdbrBrojNar() As String
        Get
            OdbrBrojNar = bOdbrBroj
        End Get
    End Property
End Class
