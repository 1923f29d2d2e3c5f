' Collects a type code, a date and a group code on a form, then passes them to the stored
' procedure sp_PerCenGrOrg. NacrtajEkran lays out the three fields and DrugoLoad attaches
' Validated handlers to the two code boxes. When processing is requested, IzvrsiObrabotka first
' checks the shared GreskaProv. Only if neither code box carries an error does it call
' PrefrliCeniVoGrOrg, which runs the procedure on the connection cn and appends a message to
' TekstPoraki.
Imports System.Data.SqlClient

Public Class ObrPerCenGrOrg

    ''' <summary>
    ''' Shared error state: txtKontrola_Validated and ValidirajKontroli set errors on it, and
    ''' ValidirajKontroli reads them back to decide whether the procedure runs.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblTipPerCen As New Label
    Private lblImeTipPerCen As New Label
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 6, lblImeTipPerCen, GreskaProv)
    Private grboxSts As New GroupBox
    Private lblVaziZaGrOrg As New Label
    Private lblImeVaziZaGrOrg As New Label
    Private WithEvents txtVaziZaGrOrg As New TugaSifra("GrOrg", 6, lblImeVaziZaGrOrg, True, GreskaProv)
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox

    'var
    Private sqlTrans As SqlTransaction
    Private tekReader As SqlDataReader
    Private iGreska As Integer
    Private sCmdAzur As String

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = True
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = True
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The ErrorProvider needs this form as its container so that its error icons appear next
        ' to the code boxes.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.2F)
        DodPoleOpisMe("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 10)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        DodPoleOpisMe("skr_grorg", 8, lblVaziZaGrOrg, txtVaziZaGrOrg, lblImeVaziZaGrOrg, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' The date box gets no handler, so this form never flags an empty date.
        AddHandler txtTipPerCen.Validated, AddressOf txtKontrola_Validated
        AddHandler txtVaziZaGrOrg.Validated, AddressOf txtKontrola_Validated
        ActiveControl = txtTipPerCen
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 510
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        If ValidirajKontroli() Then
            PrefrliCeniVoGrOrg()
        End If
        ' Focus moves to cmdKraj whether or not validation passed.
        ActiveControl = cmdKraj
    End Sub

    Private Sub PrefrliCeniVoGrOrg()
        Dim sp As New SqlCommand
        With sp
            .Connection = cn
            .CommandText = "sp_PerCenGrOrg"
            .CommandType = CommandType.StoredProcedure
            ' Codes are trimmed, so surrounding spaces never reach the procedure.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", txtTipPerCen.Text.Trim))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatum.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", txtVaziZaGrOrg.Text.Trim))
        End With
        Try
            ' On an exception its message is shown and no completion line is added.
            sp.ExecuteNonQuery()
            TekstPoraki.Text += resTek.GetStrRob("m-obr-zavr") + vbCrLf
        Catch e As Exception
            Msg.Por("", e.Message)
        End Try
    End Sub

    ''---//---//---//---//---//---//---//---//---//---//---//---//---//---//---//---//---//---//--
    Private Function ValidirajKontroli() As Boolean
        ' Errors are only set here, never cleared, so a stale error left by the Validated handler
        ' still blocks processing.
        If txtTipPerCen.Text.Trim = String.Empty Then GreskaProv.SetError(txtTipPerCen, resTek.GetStrRob("mora-da-se-vnese"))
        If txtVaziZaGrOrg.Text.Trim = String.Empty Then GreskaProv.SetError(txtVaziZaGrOrg, resTek.GetStrRob("mora-da-se-vnese"))
        ' The two error texts are joined, so True results only when both are empty; a blank type
        ' code alone gives False.
        ValidirajKontroli = IIf(GreskaProv.GetError(txtTipPerCen) & GreskaProv.GetError(txtVaziZaGrOrg) <> String.Empty, False, True)
    End Function

    Private Sub txtKontrola_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim txt As TugaSifra
        ' The cast holds because this handler is attached only to the two TugaSifra boxes in
        ' DrugoLoad.
        txt = CType(sender, TugaSifra)
        With txt
            If .Text.Trim = String.Empty Then
                GreskaProv.SetError(txt, resTek.GetStrRob("mora-da-se-vnese"))
            Else
                ' Clearing the error here is what lets a corrected field pass ValidirajKontroli.
                GreskaProv.SetError(txt, String.Empty)
            End If
        End With
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-tipnal", "a-nalogotv", "-", "a-nalog", "a-tipdok"}
    End Function
End Class
