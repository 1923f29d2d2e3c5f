' Builds a parameter form on the ObrOpst hooks and runs one stored-procedure call from it.
' NacrtajEkran lays out the unit, group, article-filter, percentage and date fields;
' IzvrsiObrabotka reads them, stops at the first failed check, then sends each field as one
' parameter to sp_PromCenaProc. The outcome goes only to TekstPoraki and no field is cleared, so a
' run can be adjusted and repeated.
Imports System.Data.SqlClient

''' <summary>
''' Changes the selling prices of every article that passes the filters by one percentage, from a
''' date on (menu "Promena na ceni - procenti"). The filters and the work follow
''' ObrPromCenaSemaMarza; sp_PromCenaProc does the change.
''' </summary>
Public Class ObrPromCenaProc
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Unit-group code field; unlike ObrPromNabCPoOrg, nothing here clears the unit when a group is
    ''' entered or the reverse, so both can be filled and both reach the procedure.
    ''' </summary>
    Private txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblSifPodgr, lblImePodgr As New Label
    Private txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblSifGr, lblImeGr As New Label
    Private txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblKto, lblImeKto As New Label
    Private txtKto As New TugaSifra("Komint", 6, lblImeKto, Nothing)
    Private lblSifArtOd, lblImeArtOd As New Label
    Private txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblSifArtDo, lblImeArtDo As New Label
    Private txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblProcent As New Label
    Private txtProcent As New NumTextBox
    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpisMe("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 20)
        DodPoleOpisMe("m-dobavuvac", 6, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 15)
        NadoluTekMe(0.5)
        DodPoleMe("procent", 6, lblProcent, txtProcent)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    ''' <summary>
    ''' A unit or a unit group is required, and, as in ObrPromCenaSemaMarza, at least one article
    ''' filter, so a run never reprices every article by mistake. Blank filters go as DBNull. A
    ''' percentage of 0 changes nothing and is refused; a negative one lowers the prices.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ' Read before the checks for the zero test below; since the unit check comes first, a
        ' blank unit with a zero percentage shows the unit message.
        Dim Procent As Decimal = Konv.TxtVoDec(txtProcent.Text)

        ' Example: a blank unit with group 000012 passes; both blank stops here.
        If txtOrgEd.Text.Trim = "" AndAlso txtGOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If
        ' These fields are tested untrimmed, unlike the unit fields above, and go to the procedure
        ' exactly as typed. Filling only the Grupa field, for example 05, is enough to pass.
        If txtSifPodgr.Text = "" AndAlso txtSifGr.Text = "" AndAlso txtKto.Text = "" _
        AndAlso txtSifArtOd.Text = "" AndAlso txtSifArtDo.Text = "" Then
            MessageBox.Show("Vnesete nekoj filter - izbrana opcija za promena na ceni na site artikli")
            Exit Sub
        End If
        ' Only exactly 0 stops the run; -5 passes and goes to @Procent as -5.
        If Procent = 0 Then
            TekstPoraki.Text = "Nema promena."
            Exit Sub
        End If

        Try
            Dim cmd As New SqlCommand
            With cmd
                ' ExecuteNonQuery needs this connection already open; the command neither opens
                ' nor closes it.
                .Connection = modPrv.cn
                ' The timeout comes from TekOpc.TimeOutOgromen instead of the SqlCommand default
                ' of 30 seconds.
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromCenaProc"
                .Parameters.Clear()
                ' IIf returns Object, so the SqlParameter(String, Object) overload is used and
                ' each parameter's type is inferred from the value, text or DBNull.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text.Trim = "", DBNull.Value, txtOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGOrgEd.Text.Trim = "", DBNull.Value, txtGOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(txtSifPodgr.Text = "", DBNull.Value, txtSifPodgr.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(txtSifGr.Text = "", DBNull.Value, txtSifGr.Text)))
                .Parameters.Add(New SqlParameter("@Kto", IIf(txtKto.Text = "", DBNull.Value, txtKto.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(txtSifArtOd.Text = "", DBNull.Value, txtSifArtOd.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(txtSifArtDo.Text = "", DBNull.Value, txtSifArtDo.Text)))
                .Parameters.Add(New SqlParameter("@Procent", Procent))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                .ExecuteNonQuery()
            End With
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            ' Any exception, including one raised inside the procedure, replaces the status text;
            ' the fields keep their values for another try.
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
