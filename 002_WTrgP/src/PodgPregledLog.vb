' Event-log review form. The user picks a log name, taken from the distinct ImeLog values in
' OpstLog, and a date range, then runs the report directly or presses search to fill a two-column
' grid through the stored procedure sp_Pregl_DistLog. The source of the report's values depends on
' where focus last entered: the filter fields clear bGridAktiven and the grid's edit boxes set it.
' IzvrsiPrikaz then reads either the filters or the current grid row. The detail button switches
' sKojRep to Detalen for one run, after which it returns to Standarden.
Imports System.Windows.Forms
Imports System.data.sqlclient
Public Class PodgPregledLog
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' True while focus was last in the grid's edit boxes; while true, MozePreviewNavig returns
    ''' False.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Report kind for the next IzvrsiPrikaz call; it is reset to Standarden after every run.
    ''' </summary>
    Private sKojRep As KakovReport = KakovReport.Standarden
    Private GreskaProv As New ErrorProvider

    Protected Overrides Function ImeIzvestaj() As String
        Return ("PREGLED NA NASTANI")
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me

        '=======Opsti podatoci========
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 750)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        Controls.Add(cmdDetalen)


        NovContainer(pnlLev)

        DodPoleMe("Ime", 20, lblImeLog, cboImeLog)
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 8, lblLog, cmdLog)
        DodPoleMeDesnoTxt(1, 8, lblLog, cmdDetalen)
        Dim f1 As New Font(TekProm.fontTekNum, 10), f2 As New Font(TekProm.fontTekNum, 10)
        ' The grid sits 50 pixels below the search button and edits through txtILog and txtVLog,
        ' which are added to the form alongside it.
        lstStavki = New NasLstEd("dok", 10, cmdLog.Top + 50, 240, 240, Nothing, False, f1, f2)

        With lstStavki
            .PocniCrtanje()
            .DodajKolona("Ime", resTek.GetStrRob("Ime"), txtILog, 90, False, Nothing)
            .DodajKolona("Datum", resTek.GetStrRob("datum"), txtVLog, 150, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        Controls.AddRange(New Control() {lstStavki, txtILog, txtVLog})
        NovContainer(pnlDesen)
        DefContainer()
        ' Anchoring all four sides lets the grid resize with the form, including the 100 pixels
        ' DrugoLoad adds to the width.
        lstStavki.Anchor = AnchorStyles.Bottom + AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top

        DodajHandleri()

    End Sub


    Private Sub DodajHandleri()

        AddHandler cboImeLog.Enter, AddressOf Me.Pole_Enter
        AddHandler txtOd.Enter, AddressOf Me.Pole_Enter
        AddHandler txtDo.Enter, AddressOf Me.Pole_Enter
        AddHandler txtILog.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtVLog.Enter, AddressOf Me.Pole_Enter1

    End Sub

    Protected Overrides Sub DrugoLoad()
         grpKadePrikazi.Visible = False
        Me.ActiveControl = cboImeLog
        Me.Width = Me.Width + 100
        txtOd.Value = DatVre.PrvDatumGod(Now)


        With cmdLog
            .Height += 20
            .Text = resTek.GetStrRob("p-baraj")
            cboImeLog.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
            ' The empty first entry lets the name filter be left blank, which PrikDok then sends
            ' as DBNull.
            cboImeLog.Dodaj("", "")
            With CType(cmdDetalen, Button)
                .Text = resTek.GetStrRob("p-cmd_det")
                .TabIndex = 102
                .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
                .FlatStyle = System.Windows.Forms.FlatStyle.Popup
                .Top = cmdKraj.Top
                .Left = cmdKraj.Left + cmdKraj.Width + 20
                .Height = 40
                .Width = 80
                .ImageAlign = System.Drawing.ContentAlignment.BottomRight
                .TextAlign = System.Drawing.ContentAlignment.BottomLeft
                .Anchor = AnchorStyles.Bottom + AnchorStyles.Left
            End With
            .Text = resTek.GetStrRob("p-baraj")
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Height = 40
            .Width = 80
        End With
        PopolniCombo()
    End Sub

    Private Sub PopolniCombo()
        Dim cmdPrv As New SqlCommand
        With cmdPrv
            ' Uses the shared connection cn, which must already be open; the reader is closed
            ' after the loop so the connection can run later commands.
            .Connection = cn
            .CommandText = "Select distinct ImeLog from OpstLog"
        End With
        Dim Znam As SqlDataReader = cmdPrv.ExecuteReader()
        Dim s As String
        With Znam
            While .Read
                s = Convert.ToString(.Item("ImeLog"))
                cboImeLog.Dodaj("", s)
            End While
            .Close()
        End With
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cboImeLog
        cboImeLog.DroppedDown = False
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        cboImeLog.DroppedDown = False
        Dim Od As String, Iminja As String, Dotuk As String
        ' A standard run reads the filters, or, when the grid was last entered, the current row's
        ' name plus its date as the end bound with an empty start; a detailed run always uses the
        ' filters.
        If sKojRep = KakovReport.Standarden Then
            If bGridAktiven = False Then
                Iminja = cboImeLog.Text.Trim
                Od = Convert.ToString(txtOd.Value)
                Dotuk = Convert.ToString(txtDo.Value)
            Else
                Iminja = lstStavki.Pole("Ime").Trim
                Dotuk = lstStavki.Pole("Datum")
                Od = ""
            End If
        Else
            Iminja = cboImeLog.Text.Trim
            Od = Convert.ToString(txtOd.Value)
            Dotuk = Convert.ToString(txtDo.Value)
        End If
        ' For example, after focus enters txtILog on a row with Ime X and Datum D, a standard
        ' report gets Iminja X, Od empty and Dotuk D.
        IzvMatic.PregledLog(KadeIzv, Iminja, Od, Dotuk, sKojRep)
        ' Resetting here makes Detalen last for only the single call from cmdDetalen_Click.
        sKojRep = KakovReport.Standarden
    End Sub

    Private Sub PrikDok()
        Dim cmdPrv As New SqlCommand
        With cmdPrv
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Pregl_DistLog"
            .Parameters.Clear()
            ' A blank name sends DBNull rather than an empty string.
            If cboImeLog.Text.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@ImeLog", CObj(cboImeLog.Text.Trim)))
            Else
                .Parameters.Add(New SqlParameter("@ImeLog", CObj(System.DBNull.Value)))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Od", CObj(txtOd.Value)))
            .Parameters.Add(New SqlParameter("@Datum_Do", CObj(txtDo.Value)))


        End With
        Dim Znam As SqlDataReader = cmdPrv.ExecuteReader()
        Dim sRedica() As String
        With Znam
            ' The list is cleared inside the drawing block and refilled with one row per result.
            ' Focus then moves to txtILog, which fires Pole_Enter1 and sets bGridAktiven.
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            While .Read
                sRedica = New String() {Convert.ToString(.Item("ImeLog")), Convert.ToString(.Item("Koga"))}
                lstStavki.DodajRedica(sRedica)
            End While
            .Close()
        End With
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        Me.ActiveControl = txtILog


    End Sub

    Private Sub BlanPolinja()
        lstStavki.BrisiListaImaPrazenRed()
    End Sub

    ''' <summary>
    ''' Wired in DodajHandleri; whichever handler fired last decides the data source in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-matdok", "a-findok", "a-kartkup", "a-kartdob"}
    End Function

    ''' <summary>
    ''' Clears the grid, then reloads it from the current name and date filters.
    ''' </summary>
    Private Sub cmdLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLog.Click
        BlanPolinja()
        PrikDok()
    End Sub

    Private Sub cmdDetalen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetalen.Click
        sKojRep = KakovReport.Detalen
        IzvrsiPrikaz()
    End Sub
End Class
