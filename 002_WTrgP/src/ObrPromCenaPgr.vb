' Lets the user set one new price for either a single article or a whole subgroup, reading and
' writing prices through stored procedures on the shared connection cn. NacrtajEkran lays out the
' fields, and DrugoLoad fills and checks the radio option. Leaving either code field clears the
' other field and calls ProveriPrikaziCeni, which reads the current prices through DajCeniPgr and
' shows the first one. IzvrsiObrabotka checks the entered price, runs the update inside a
' transaction, reports the outcome in TekstPoraki and then blanks every field through BlanPolinja.
' A subgroup is accepted only if it is listed in TekParam.PodgrIstiCeni.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Partial Public Class ObrPromCenaPgr
    Inherits WTrgP.ObrOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Function ImeObrabotka() As String
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '=========================================================
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.7)

        NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")

        ' The radio option is added only when the caption is not blank, but DrugoLoad still sets
        ' its text and checks it in every case.
        If TekParam.CenaNaslov1.ToString.Trim <> "" Then
            DodPoleRadio("prazen", optCenaNsl1)
        End If

        ZavrsiGroupRadio(280)

        DodPoleOpisMe("p-art", 10, lblSifArt, txtSifArt, lblImeArt, 20)
        txtSifArt.FontLatinSet()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        txtPodg.FontLatinSet()

        NadoluTekMe(1)

        DodPoleMe("tekcena", 8, lblTekCena, lbltxtTekCena)
        lbltxtTekCena.BorderStyle = BorderStyle.FixedSingle
        lbltxtTekCena.TextAlign = ContentAlignment.MiddleRight

        DodPoleMe("novacena", 8, lblNovaCena, txtNovaCena)
        txtNovaCena.FontLatinSet()

        ' The current-price label takes the input's font, so the old and new prices look alike.
        lbltxtTekCena.Font = txtNovaCena.Font

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

        '=========================================================
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        optCenaNsl1.Font = New Font(TekProm.fontTek, 10)
        optCenaNsl1.Text = TekParam.CenaNaslov1
        optCenaNsl1.Checked = True
        Me.ActiveControl = txtSifArt
        TekstPoraki.Height = 50

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
        Me.ActiveControl = txtSifArt
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        ' At least one code is required. The Validated handlers clear the other field whenever one
        ' is filled, so normally only one key reaches the procedure.
        If txtSifArt.Text.Trim = "" AndAlso txtPodg.Text.Trim = "" Then
            MsgBox("Mora da se vnese artikl ili podgrupa")
            Exit Sub
        End If
        Dim Cmd As SqlClient.SqlCommand
        Dim NovaCena As Decimal, StaraCena As Decimal
        Dim trans As System.Data.SqlClient.SqlTransaction
        ' The old price is read back from the label that ProveriPrikaziCeni filled, which holds
        ' the first price returned.
        StaraCena = Konv.TxtVoDec(lbltxtTekCena.Text)
        NovaCena = Konv.TxtVoDec(txtNovaCena.Text)
        ' A price of zero or below, such as "0" or "-5", is rejected before any database work.
        If NovaCena <= 0 Then
            MsgBox("Neprifatliva nova cena")
            Exit Sub
        End If
        ' When the price is unchanged, the user is asked to confirm, with No as the default. The
        ' update continues only if Msg.Norrelor returns True.
        If StaraCena = NovaCena Then
            If Not Msg.Norrelor("nema-promena-vo-cenata", DaNe.Ne, True) Then
                Exit Sub
            End If
        End If
        Cmd = New SqlClient.SqlCommand
        Try
            ' The procedure runs inside a transaction on cn, so its changes are either committed
            ' or rolled back together.
            trans = cn.BeginTransaction()
            With Cmd
                .Connection = cn
                .Transaction = trans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Promeni_Ceni_Pgr"
                .Parameters.Clear()
                ' An empty code is sent as DBNull, so the procedure receives NULL for the key that
                ' is not in use. The test uses the untrimmed text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", CObj(IIf(txtSifArt.Text = "", DBNull.Value, txtSifArt.Text))))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", CObj(IIf(txtPodg.Text = "", DBNull.Value, txtPodg.Text))))
                .Parameters.Add(New SqlClient.SqlParameter("@PostaviCena", CObj(NovaCena)))
                .ExecuteNonQuery()
            End With
            trans.Commit()

            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            ' The rollback has its own Try, so a rollback failure, or a missing transaction when
            ' BeginTransaction itself threw, cannot replace the original error shown next.
            Try
                trans.Rollback()
            Catch ex2 As Exception
            End Try
            TekstPoraki.Text = "Greska " & ex.Message
        End Try

        ' The fields are cleared after both success and failure.
        BlanPolinja()

        Me.ActiveControl = txtSifArt

    End Sub

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtSifArt
    End Sub

    Private Sub BlanPolinja()
        txtSifArt.Text = ""
        lblImeArt.Text = ""
        txtPodg.Text = ""
        lblImePodg.Text = ""
        lbltxtTekCena.Text = ""
        txtNovaCena.Text = ""
    End Sub

    ''' <summary>
    ''' Fills the caller's array ByRef with the CenaFix value of each returned row, growing it by
    ''' one element per row. It returns False after showing the error, and closes the reader on both
    ''' paths.
    ''' </summary>
    Private Function DajCeniPgr(ByRef acCeni() As Decimal) As Boolean
        Dim Cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Cmd = New SqlClient.SqlCommand
        ' Starting at -1 makes ReDim create a zero-length array, so a query with no rows leaves
        ' Length at 0.
        Dim brCeni As Integer = -1
        ReDim acCeni(brCeni)

        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_Ceni_Pgr"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", CObj(IIf(txtSifArt.Text = "", DBNull.Value, txtSifArt.Text))))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", CObj(IIf(txtPodg.Text = "", DBNull.Value, txtPodg.Text))))
                dr = .ExecuteReader
            End With
            With dr
                Do While .Read
                    brCeni += 1
                    ReDim Preserve acCeni(brCeni)
                    acCeni(brCeni) = Konv.ObjVoDec(dr("CenaFix"))
                Loop
                .Close()
            End With

        Catch ex As Exception
            Try
                dr.Close()
            Catch ex2 As Exception
            End Try
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text.Trim = "" Then Exit Sub
        txtSifArt.Text = ""
        lblImeArt.Text = ""
        ' The subgroup must exactly match one entry of the comma-separated list. For example, the
        ' list "10,20" accepts "20" but rejects "30".
        If Array.IndexOf(TekParam.PodgrIstiCeni.Split(","c), txtPodg.Text) < 0 Then
            MsgBox("Nedozvolena grupna promena na cena za podgrupa")
            txtPodg.Text = ""
            lblImePodg.Text = ""
            Exit Sub
        End If

        ProveriPrikaziCeni()
    End Sub
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated

        If txtSifArt.Text.Trim = "" Then Exit Sub
        txtPodg.Text = ""
        lblImePodg.Text = ""

        ProveriPrikaziCeni()
    End Sub

    ''' <summary>
    ''' Clears the label first, so a failed or empty lookup leaves no old price showing.
    ''' </summary>
    Private Sub ProveriPrikaziCeni()
        Dim acCeni() As Decimal
        lbltxtTekCena.Text = ""
        If Not DajCeniPgr(acCeni) Then Exit Sub
        If acCeni Is Nothing Then Exit Sub
        Dim brCeni As Integer = acCeni.Length
        If brCeni <= 0 Then Exit Sub
        Dim i As Integer
        Dim TekCena As Decimal = acCeni(0)
        ' The "0.###" format drops trailing zeros and keeps at most three decimals. For example,
        ' 12.50 shows as "12.5" and 12.3456 as "12.346".
        lbltxtTekCena.Text = TekCena.ToString("0.###")
        If brCeni = 1 Then
            Exit Sub
        Else
            Dim Cenas As String = ""
            ' With prices 10 and 12.5, the label shows 10 and the message lists "10; 12.5".
            For i = 0 To brCeni - 1
                If Cenas <> "" Then Cenas &= "; "
                Cenas &= acCeni(i).ToString("0.###")
            Next
            MsgBox("Podgrupata ima razlicni ceni: " & Cenas)
        End If

    End Sub
End Class
