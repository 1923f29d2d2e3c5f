' Collects a unit, a document type, a partner and a date, and calls sp_FormFaktNegZal once. The
' document number comes back through the output parameter @Broj_Dok and is reported in the message
' box. The base class ObrOpst lays out the form around NacrtajEkran, fills defaults in DrugoLoad,
' runs IzvrsiObrabotka from the Obrabotka button or F8, and afterwards calls NaknPoPotv, which
' returns focus to the unit field.
Imports System.Data.SqlClient

''' <summary>
''' Forms one document of the chosen type, for the chosen partner, that covers every article
''' whose stock in the unit is negative on the date, so the stock comes back to zero. It stands
''' beside ObrFormDNPDok and takes its unit and date fields; sp_FormFaktNegZal makes the document
''' and returns its number in @Broj_Dok (0 when no article is negative).
''' </summary>
Public Class ObrFormFaktNegZal
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblKomint, lblImeKomint As New Label
    Private txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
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
        ' The base layout later sets the form height from TocnaVisina as well, after NacrtajEkran
        ' has run.
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 20)
        DodPoleMe("m-datdok", 8, lblDatum, txtDatum)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' The unit starts as "1" on every load, so the unit check passes unless the user clears
        ' the field.
        txtOrgEd.Text = "1"
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    ''' <summary>
    ''' Unit, type and partner are all required.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ' The checks stop at the first missing field with its own message; the date is not checked
        ' and is sent as txtDatum.Value holds it.
        If txtOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If txtSifDok.Text.Trim = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If txtKomint.Text.Trim = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If

        ' No reader is used here, so Catch has nothing to close before writing the error.
        Try
            Dim cmd As New SqlCommand
            Dim Broj As Integer
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FormFaktNegZal"
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtKomint.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                ' The parameter has no input value; its direction must be Output before the call
                ' for the value the procedure sets to come back in Value.
                .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Broj = Konv.ObjVoInt(.Parameters("@Broj_Dok").Value)
            End With
            ' Any value not above zero, including 0, gives the no-negative-stock notice; for
            ' example Broj = 157 with unit "1" and type "20" shows the completion text followed by
            ' OeDokBroj("1", "20", "157").
            If Broj > 0 Then
                TekstPoraki.Text = resTek.GetStrRob("m-obr-zavr") & " " & UnvFormat.OeDokBroj(txtOrgEd.Text, txtSifDok.Text, Broj.ToString)
            Else
                TekstPoraki.Text = "Nema negativni zalihi."
            End If
        Catch ex As Exception
            ' The error text replaces the message rather than being appended, since nothing was
            ' listed before it.
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The base calls this only while the form is still open, after the Obrabotka button has been
    ''' re-enabled.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
