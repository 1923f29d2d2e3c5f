' Builds a query form on the ObrOpst hooks and shows the procedure's rows as text. IzvrsiObrabotka
' checks the unit, calls sp_ProvSostCena with the unit, date and optional article bounds, turns
' every returned row into one line of a buffer, and only then writes the buffer or a no-difference
' message to TekstPoraki. The reader is closed whenever it was opened, and after a run focus
' returns to the unit field.
Imports System.Data.SqlClient

''' <summary>
''' Checks, for one unit on a date, that the price the stock is kept at matches the unit's current
''' selling price, and lists every article where they differ. The form follows ObrSmeniMagCena;
''' sp_ProvSostCena returns one row per difference (Sifra_Art, ImeArt, CenaSost, Cena).
''' </summary>
Public Class ObrProvSostCena
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifOE, lblImeOE As New Label
    Private txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox
    Private lblArtOd, lblImeArtOd As New Label
    Private txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo, lblImeArtDo As New Label
    Private txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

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
        NadoluTekMe(0.7)
        DodPoleOpisMe("m-oe", 3, lblSifOE, txtSifOE, lblImeOE, 20)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        DodPoleOpisMe("p-art_od", 8, lblArtOd, txtArtOd, lblImeArtOd, 20)
        DodPoleOpisMe("p-art_do", 8, lblArtDo, txtArtDo, lblImeArtDo, 20)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520
    End Function

    ''' <summary>
    ''' The unit is required; blank article bounds go as DBNull. Each difference becomes one line,
    ''' for example "000123 MLEKO 45.00 / 48.00".
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Kolku As Integer = 0

        If txtSifOE.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' Cleared first so the results of an earlier run never mix with this one.
        TekstPoraki.Text = ""
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProvSostCena"
                ' The unit goes as trimmed text, and the date is sent as the field holds it, with
                ' no check here.
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOE.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(txtArtOd.Text = "", DBNull.Value, txtArtOd.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(txtArtDo.Text = "", DBNull.Value, txtArtDo.Text)))
                dr = .ExecuteReader
            End With
            ' Lines are built here and shown only after the last row, so an error during reading
            ' shows the error alone, not a partial list.
            Dim sb As New System.Text.StringBuilder
            While dr.Read
                Kolku += 1
                ' ToString("0.00") rounds to two decimals with the current culture's separator: 45
                ' becomes 45.00 and 48.456 becomes 48.46.
                sb.Append(Konv.ObjVoStr(dr("Sifra_Art")).Trim & " " & Konv.ObjVoStr(dr("ImeArt")).Trim & " " & _
                          Konv.ObjVoDec(dr("CenaSost")).ToString("0.00") & " / " & Konv.ObjVoDec(dr("Cena")).ToString("0.00") & vbCrLf)
            End While
            ' The reader must be closed because an open reader blocks any other command on the
            ' same connection unless multiple active result sets are enabled.
            dr.Close()
            If Kolku = 0 Then
                TekstPoraki.Text = "Nema razliki vo cenite."
            Else
                TekstPoraki.Text = sb.ToString
            End If
        Catch ex As Exception
            ' dr stays Nothing if ExecuteReader itself failed, hence the null test before closing.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
        ' Reached after success or error, but not after the blank-unit exit above.
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifOE
    End Sub

End Class
