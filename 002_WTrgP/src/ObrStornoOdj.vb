Imports System.Data.SqlClient

''' <summary>
''' Cancels one consignment check-out (odjava) document, chosen by consignor unit, type and number,
''' with a cancellation dated on the chosen day. The items go back to the consignor's stock and
''' show as cancelled ("odjaveni-storn") in PodgKonsigIzvCD. The form follows ObrStorno;
''' sp_StornoOdjKons does the work and returns 0 when done and 1 when the document is already
''' cancelled.
''' </summary>
Public Class ObrStornoOdj
    Inherits ObrOpst

    ''' <summary>
    ''' Check-out documents have type "18", as in ObrUplKons.
    ''' </summary>
    Private bTipDokOdjava As String = "18"

    Private GreskaProv As New ErrorProvider
    Private lblSifOe, lblImeOe As New Label
    Private txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private txtBrDok As New NumTextBox(True)
    Private lblNovDatum As New Label
    Private txtNovDatum As New DatumTextBox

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
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("konsignator", 3, lblSifOe, txtSifOe, lblImeOe, 30)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleMe("m-brdok", 8, lblBrDok, txtBrDok)
        DodPoleMe("datum-storno", 8, lblNovDatum, txtNovDatum)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtSifDok.Text = bTipDokOdjava
        Me.ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    ''' <summary>
    ''' Unit, type and number are required, and the user confirms with No as the default, as in
    ''' ObrStorno. The number is cleared after a cancellation so the same document is not sent
    ''' twice.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtSifOe.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If txtSifDok.Text.Trim = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If Konv.TxtVoInt(txtBrDok.Text) < 1 Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        If Not Msg.Norrelor("kreir-storno-dok", DaNe.Ne, True) Then Exit Sub

        Dim OeDokBr As String = UnvFormat.OeDokBroj(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text)
        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_StornoOdjKons"
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOe.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(txtBrDok.Text)))
                .Parameters.Add(New SqlParameter("@Datum", txtNovDatum.Value))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Select Case Konv.ObjVoInt(.Parameters("@Greska").Value)
                    Case 0
                        TekstPoraki.Text = resTek.GetStrRob("Storniranje") & " " & OeDokBr
                        txtBrDok.Text = ""
                    Case 1
                        Msg.Por("dok-e-storniran", OeDokBr)
                    Case Else
                        TekstPoraki.Text = "NE e storniran " & OeDokBr
                End Select
            End With
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtBrDok
    End Sub

End Class
