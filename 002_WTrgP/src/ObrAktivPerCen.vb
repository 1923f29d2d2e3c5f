Imports System.Data.SqlClient

''' <summary>
''' Puts into force the percentage-tariff prices (PerCenCeni, entered by MaskPerCenCeni) of one
''' price-list type valid from a date, for one unit or, with the unit blank, for every unit the
''' type is valid for. The fields follow ObrPerCenGrOrg; sp_AktivPerCen does the work.
''' </summary>
Public Class ObrAktivPerCen
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblTipPerCen As New Label
    Private lblImeTipPerCen As New Label
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 6, lblImeTipPerCen, GreskaProv)
    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)

    Sub New(ByVal AktMoznost As String)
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
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.2F)
        DodPoleOpisMe("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 10)
        DodPoleMe("vazi-od", 8, lblDatum, txtDatum)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtTipPerCen
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    ''' <summary>
    ''' The price-list type is required, as in ObrPerCenGrOrg; the date is its Datum_Od.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtTipPerCen.Text.Trim = "" Then
            GreskaProv.SetError(txtTipPerCen, resTek.GetStrRob("mora-da-se-vnese"))
            Exit Sub
        End If
        Try
            Dim sp As New SqlCommand
            With sp
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_AktivPerCen"
                .Parameters.Add(New SqlParameter("@Sifra_TipC", txtTipPerCen.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatum.Value))
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text.Trim = "", DBNull.Value, txtOrgEd.Text.Trim)))
                .ExecuteNonQuery()
            End With
            TekstPoraki.Text += resTek.GetStrRob("m-obr-zavr") + vbCrLf
        Catch e As Exception
            Msg.Por("", e.Message)
        End Try
        ActiveControl = cmdKraj
    End Sub

    Private Sub txtTipPerCen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipPerCen.Validated
        If txtTipPerCen.Text.Trim <> String.Empty Then GreskaProv.SetError(txtTipPerCen, String.Empty)
    End Sub

End Class
