' Shows each order type's current order number and date from the BrNal table in an editable grid
' and writes edited rows back. On load the grid is filled from the database, and every row is
' flagged "N" in the hidden imaprom column. Editing a number runs ProvBrNal, which accepts only an
' existing order, copies its date and sets the flag to "D". IzvrsiObrabotka then updates only rows
' flagged "D" and reports failures and a total in TekstPoraki. The stBrNal field holds the cell's
' last accepted number, so validation runs only on a real change.
Imports System.Data.SqlClient

Public Class ObrPromBrNal : Inherits ObrOpst

#Region "Privatni promenlivi"
    Private WithEvents MojList As NasLstEd
#End Region

#Region "Konstruktori"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
#End Region

#Region "Nasledeni BS rutini"
    Protected Overrides Function ImeObrabotka() As String
        Return "TEKOVNI BROEVI NA NALOZI"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()
        Dim fontZaKoloni As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim fontECB As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fontGridKol As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fontZaLab As New Font(TekProm.fontTekNum, 9)
        txtBrNal.Font = fontECB
        txtSifNal.Font = fontECB
        txtDatNal.Font = fontECB


        ' The three text boxes act as cell editors for the grid columns below, so their fonts must
        ' be set before the columns are added.
        MojList = New NasLstEd("Mojlist", 20, 35, 310, 260, Nothing, True, fontGridKol, fontZaKoloni)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = False
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True

        MojList.DodajKolona("sifnal", resTek.GetStrRob("p-TN"), txtSifNal, 100, True, Nothing)
        ' Only the number column has a validator; ProvBrNal returning False rejects the edit.
        MojList.DodajKolona("brnal", resTek.GetStrRob("m-brnal"), txtBrNal, 100, False, AddressOf ProvBrNal)
        MojList.DodajKolona("datnal", resTek.GetStrRob("datum"), txtDatNal, 100, True, Nothing)
        ' Zero-width column that stores the change flag, "N" when loaded and "D" after a validated
        ' edit, and is read back by IzvrsiObrabotka.
        MojList.DodajKolona("imaprom", "", txtImaProm, 0, True, Nothing)
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        Controls.AddRange(New Control() {MojList, txtSifNal, txtBrNal, txtDatNal, txtImaProm})

        ZavrsiNovBezGroup()

        DodajHandleri()
        MojList.Pocni()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Moves the message box down 50 while shrinking it by 50, so its bottom edge stays put.
        TekstPoraki.Top += 50
        TekstPoraki.Height -= 50
        DodeliOdBaza()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 530
    End Function


    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function
#End Region

#Region " Public Methods "
    Private Sub DodajHandleri()
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter1
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter1
        AddHandler txtDatNal.Enter, AddressOf Pole_Enter1
        AddHandler txtSifNal.Leave, AddressOf Pole_Enter
        AddHandler txtBrNal.Leave, AddressOf Pole_Enter
        AddHandler txtDatNal.Leave, AddressOf Pole_Enter
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' While an editor text box has focus, preview navigation is refused, presumably so navigation
    ''' keys stay with the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Privatni rutini"
    ''' <summary>
    ''' Clears the grid and reloads it, one row per BrNal record in Sifra_Nal order, ending with an
    ''' empty row as the initial setup does.
    ''' </summary>
    Private Sub DodeliOdBaza()
        Dim dr As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand()
        Dim vo As String()

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        With cmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT * FROM BrNal ORDER BY Sifra_Nal"
            dr = .ExecuteReader()
        End With

        With dr
            While .Read()
                ' Four elements, one per column in the order they were added, with the change flag
                ' last.
                ReDim vo(3)
                vo(0) = Convert.ToString(dr("Sifra_Nal"))
                vo(1) = Convert.ToString(dr("Broj_Nal"))
                ' The date is shown as day/month/year, the same text that IzvrsiObrabotka later
                ' converts back with Convert.ToDateTime.
                vo(2) = Format(Convert.ToDateTime(dr("Datum_Nal")), "dd/MM/yyyy")
                vo(3) = "N"
                MojList.DodajRedica(vo)
            End While
            .Close()
        End With
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
    End Sub

    Private Sub MojList_VoNovaRedica(ByVal KojaRedica As Integer) Handles MojList.VoNovaRedica
        ' Remembers the number in the newly entered row as the baseline for ProvBrNal.
        stBrNal = txtBrNal.Text
    End Sub
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    Protected Overrides Function DefMeniLevo() As String()
        Dim vo(1) As String
        vo(0) = "a-nalogotv"
        vo(1) = "a-azurdok"
        Return vo
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        Dim cmd As New SqlClient.SqlCommand()
        Dim Brojac As Integer
        Dim BrVneseni As Integer = 0
        Dim StBroj As String
        Dim StTipN As String
        Dim DatTemp As Date
        Dim BrRedici As Integer = MojList.BrojNaRedici

        ' Walks rows 1 through BrojNaRedici and skips every row whose flag is not "D". For
        ' example, if two rows are flagged and one UPDATE throws, there is one failure line, then
        ' "Vkupno vneseni promeni 1".
        For Brojac = 1 To BrRedici
            If MojList.Pole("imaprom", Brojac) = "D" Then
                StBroj = MojList.Pole("brnal", Brojac)
                StTipN = MojList.Pole("sifnal", Brojac)
                DatTemp = Convert.ToDateTime(MojList.Pole("datnal", Brojac))

                Try
                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandText = "UPDATE BrNal SET Broj_Nal = @broj" + _
                                       ", Datum_Nal = @datum" + _
                            " WHERE Sifra_Nal = @sifra"
                        ' The same command object is reused for every row, so the previous row's
                        ' parameters must be cleared or the names would be added twice.
                        .Parameters.Clear()
                        .Parameters.AddWithValue("@broj", StBroj)
                        .Parameters.AddWithValue("@datum", VoSqlDat(DatTemp))
                        .Parameters.AddWithValue("@sifra", StTipN)
                        .ExecuteNonQuery()
                        BrVneseni += 1

                    End With
                Catch ex As Exception
                    TekstPoraki.Text += "Ne e vneseno za Tip na nalog " + StTipN + vbCrLf
                End Try
            End If
        Next
        TekstPoraki.Text += "Vkupno vneseni promeni " + BrVneseni.ToString + vbCrLf
    End Sub

    Private Sub txtBrNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        ' Stores the trimmed number when the cell is entered, which is what ProvBrNal compares the
        ' edited text against.
        stBrNal = txtBrNal.Text.Trim
    End Sub

    Private Function ProvBrNal() As Boolean
        Dim BrNalOb As BazaNalozi
        ' An unchanged number passes without a database lookup.
        If txtBrNal.Text <> stBrNal Then
            BrNalOb = New BazaNalozi()
            BrNalOb.Sifra_Nal = txtSifNal.Text
            BrNalOb.Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
            ' The typed number must match an order that already exists for this order type. Its
            ' stored date then replaces the cell date and the row is marked for saving.
            If (BrNalOb.SostObj = SostDataObj.DefiniranOdBaza) Then
                txtDatNal.DatumBox.Value = Convert.ToDateTime(BrNalOb.Datum_Nal)
                txtImaProm.Text = "D"
                stBrNal = txtBrNal.Text
            Else
                MsgBox("OVOJ NALOG NE POSTOI - PRVO TREBA DA SE VNESE")
                ' Restores the previous number so that a rejected value never reaches the grid.
                txtBrNal.Text = stBrNal
                Return False
            End If
        End If
        Return True
    End Function

#End Region
    ''' <summary>
    ''' True while one of the editor text boxes has focus. It is set by their Enter handler and
    ''' cleared by their Leave handler.
    ''' </summary>
    Private bGridAktiven As Boolean = False

#Region "Prekinati promenlivi"
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New GroupBox
    Private txtSifNal As New OpstTextBox
    Private WithEvents txtBrNal As New OpstTextBox
    Private WithEvents txtDatNal As New OpstTextDatum
    Private txtImaProm As New OpstTextBox
    Private stBrNal As String
#End Region


End Class
