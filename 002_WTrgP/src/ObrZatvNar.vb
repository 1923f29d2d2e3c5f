''' <summary>
''' Closes outstanding orders. It fetches them through stored procedure sp_NeRealNarac, filtered by
''' organizational unit, order type, number range and date range. All rows go into an array of
''' OeDokBroj, and the reader is closed before any change is made. For each order it then asks for
''' confirmation with No as the default. On Yes it calls UnvMater.StaviNaracReal and, if that
''' succeeds, UnvMater.NaracKontraStav. Every order is reported as closed or not closed. The base
''' form drives the flow through NacrtajEkran, DrugoLoad and IzvrsiObrabotka.
''' </summary>
Public Class ObrZatvNar

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
        txtGrNar = New TugaSifra("TipNarac", 3, lblImeGrNar, GreskaProv)
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)
        txtDatOd = New DatumTextBox()
        txtDatDo = New DatumTextBox()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "ZATVORAWE NARA^KI"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.8)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifNar", 3, lblGrNar, txtGrNar, lblImeGrNar, 20)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Dim GrNar As String
        ' The order type defaults to the "fix_nar_kup" parameter. When that parameter is empty it
        ' falls back to "10".
        GrNar = TekParam.ZemiStr("fix_nar_kup")
        If Not GrNar = "" Then
            Me.txtGrNar.Text = GrNar
        Else
            Me.txtGrNar.Text = "10"
        End If
        ' When SifAvtoDel is "D" the type field is locked, so the default above is always used.
        If TekParam.SifAvtoDel = "D" Then
            txtGrNar.Enabled = False
        End If
        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.lblBrDokOd.Text += " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        Me.lblDatOd.Text += " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        ' Only the start date gets a default (January 1 of the current year). The end date keeps
        ' the control's own initial value.
        txtDatOd.Value = System.Convert.ToDateTime("01/01/" & System.Convert.ToString(Year(Today)))
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        CistoKnizi()
        Me.ActiveControl = cmdKraj
    End Sub

    Private Sub CistoKnizi()

        Dim Csl As New System.Data.SqlClient.SqlCommand
        Dim CslView As System.Data.SqlClient.SqlDataReader
        Dim i As System.Int32
        Dim uspesno As Boolean
        Dim aryNarac() As OeDokBroj
        ' -1 means no row has been read yet. Because the value is raised before each ReDim, it
        ' always holds the index of the last stored order.
        Dim ArrLen As Int32 = -1

        If txtGrNar.Text = "" Then
            TekstPoraki.Text = "VNESETE TIP NA NAR."
            Exit Sub
        End If
        TekstPoraki.Text = ""
        With Csl
            .Connection = cn
            ' Uses the long TimeOutOgromen timeout for this query.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NeRealNarac"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nar", txtGrNar.Text))
            ' Numbers below 1 are sent as DBNull; any other value is sent as the raw text. For
            ' example, "0" gives DBNull and "25" gives "25".
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Nar_Od", IIf(Konv.TxtVoInt(txtBrDokOd.Text) < 1, DBNull.Value, txtBrDokOd.Text)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Nar_Do", IIf(Konv.TxtVoInt(txtBrDokDo.Text) < 1, DBNull.Value, txtBrDokDo.Text)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", txtDatOd.Value))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
            CslView = .ExecuteReader
        End With

        With CslView
            While .Read
                ArrLen += 1
                ' The array grows by one element for each row, and ReDim Preserve copies it every
                ' time.
                ReDim Preserve aryNarac(ArrLen)
                With aryNarac(ArrLen)
                    .Sifra_Oe = CslView("Sifra_oe").ToString()
                    .Sifra_Dok = CslView("Sifra_nar").ToString()
                    .Broj_Dok = CslView("Broj_nar").ToString()
                End With
            End While
            .Close()
        End With

        If ArrLen < 0 Then
            TekstPoraki.Text = "Nema takvi naracki"
            Exit Sub

        End If

        For i = 0 To ArrLen
            With aryNarac(i)
                ' uspesno is reset for each order. It becomes True only when the user confirms and
                ' StaviNaracReal returns True, so the result of NaracKontraStav does not affect
                ' the report.
                uspesno = False
                If Msg.Norrelor("zatv-nar", UnvFormat.OeDokBroj(.Sifra_Oe, .Sifra_Dok, .Broj_Dok), DaNe.Ne) Then
                    If UnvMater.StaviNaracReal(.Sifra_Oe, .Sifra_Dok, .Broj_Dok, Nothing) Then
                        UnvMater.NaracKontraStav(.Sifra_Oe, .Sifra_Dok, .Broj_Dok, Nothing, 0)
                        TekstPoraki.Text &= vbCrLf & "Zatvorena " & UnvFormat.OeDokBroj(.Sifra_Oe, .Sifra_Dok, .Broj_Dok)
                        uspesno = True
                    End If
                End If
                ' A declined prompt and a failed update both produce the same "NE e zatvorena"
                ' line.
                If Not uspesno Then
                    TekstPoraki.Text &= vbCrLf & "NE e zatvorena " & UnvFormat.OeDokBroj(.Sifra_Oe, .Sifra_Dok, .Broj_Dok)
                End If
            End With

        Next

    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function

    ''' <summary>
    ''' Holds one order's unit, type and number as strings, copied from the reader columns.
    ''' </summary>
    Private Structure OeDokBroj
        Public Sifra_Oe As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
    End Structure

    ''' <summary>
    ''' When the start number is positive and the end number is below 1, the end number is copied
    ''' from the start. For example, start 120 with an empty end gives the range 120 to 120.
    ''' </summary>
    Private Sub txtBrDokOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokOd.Validated
        If Konv.TxtVoInt(txtBrDokDo.Text) < 1 AndAlso Konv.TxtVoInt(txtBrDokOd.Text) > 0 Then
            txtBrDokDo.Text = txtBrDokOd.Text
        End If
    End Sub
End Class
