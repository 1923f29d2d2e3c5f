' Lays out a form for unit, invoice type, turnover period, invoice date and an optional customer,
' and runs sp_ZbMakFaktOdProm once on the shared connection cn. DrugoLoad presets the period start
' from today. IzvrsiObrabotka checks the unit and type first, then sends all fields as parameters.
' It lists one line for each row the procedure returns. NaknPoPotv returns focus to the unit field
' for the next run.
Imports System.Data.SqlClient

''' <summary>
''' Makes collective invoices (zbirni fakturi) from the turnover of one unit in a period: one
''' invoice of the chosen type and date per customer, or only for the chosen customer. It stands
''' beside ObrZbFaktForm, which collects chosen delivery notes instead; sp_ZbMakFaktOdProm makes
''' the invoices and returns one row per invoice (Sifra_OE, Sifra_Dok, Broj_Dok, ImeKup).
''' </summary>
Public Class ObrZbMakFaktOdProm
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox
    Private txtDatDo As New DatumTextBox
    Private lblDatFakt As New Label
    Private txtDatFakt As New DatumTextBox
    Private lblKomint, lblImeKomint As New Label
    Private txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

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
        ' TocnaVisina is passed as the form height, so both use the same 520.
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        ' The period end is placed beside the start and shares lblDatOd, so one label covers both
        ' dates.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodPoleMe("mp-Datum_dok", 8, lblDatFakt, txtDatFakt)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 20)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtDatOd.Value = DatVre.PrvDatumMesec(Today)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520
    End Function

    ''' <summary>
    ''' Unit and invoice type are required; a blank customer invoices every customer with turnover.
    ''' Every invoice made is listed.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ' Counts the returned rows. Zero means no invoice was made and selects the "Nema promet"
        ' message.
        Dim Kolku As Integer = 0

        If txtOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If txtSifDok.Text.Trim = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        TekstPoraki.Text = ""
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Try
            With cmd
                .Connection = cn
                ' One call can invoice every customer of the period, so the long TekOpc timeout is
                ' used instead of the default.
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZbMakFaktOdProm"
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatFakt.Value))
                ' A blank customer is sent as DBNull rather than an empty string.
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(txtKomint.Text.Trim = "", DBNull.Value, txtKomint.Text.Trim)))
                dr = .ExecuteReader
            End With
            While dr.Read
                Kolku += 1
                ' Each row adds one line: the unit, type and number joined by UnvFormat.OeDokBroj,
                ' then the trimmed customer name.
                TekstPoraki.Text &= UnvFormat.OeDokBroj(Konv.ObjVoStr(dr("Sifra_OE")), Konv.ObjVoStr(dr("Sifra_Dok")), Konv.ObjVoStr(dr("Broj_Dok"))) & _
                                    " " & Konv.ObjVoStr(dr("ImeKup")).Trim & vbCrLf
            End While
            ' Without MARS, a SqlConnection allows only one open reader, so the reader is closed
            ' before cn is used again.
            dr.Close()
            If Kolku = 0 Then
                ' This replaces the text, which was cleared before the call and got no lines.
                TekstPoraki.Text = "Nema promet za fakturiranje."
            Else
                TekstPoraki.Text &= resTek.GetStrRob("m-obr-zavr")
            End If
        Catch ex As Exception
            ' dr is still Nothing when ExecuteReader itself failed. The error is appended, so
            ' invoices listed before the failure stay visible.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            TekstPoraki.Text &= "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
