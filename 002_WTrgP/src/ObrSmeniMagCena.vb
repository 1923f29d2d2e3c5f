''' <summary>
''' Calls the sp_SmeniMagCena stored procedure once per day across a date range, with an optional
''' unit filter and an optional article range. IzvrsiObrabotka drives the loop. The outcome of the
''' whole run is written as a single line in TekstPoraki.
''' </summary>
Public Class ObrSmeniMagCena

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "PROMENA NA MAG. CENI ZA IZLEZNI DOK. VO PERIOD"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim nbrcf As Integer = TekParam.CeniFixKolku
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.7)
        ' Blank unit and article fields are sent as DBNull, so filling them is optional.
        DodPoleOpisMe("m-oe", 3, lblSifOE, txtSifOE, lblImeOE, 20)
        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)
        DodPoleOpisMe("p-art_od", 8, lblArtOd, txtArtOd, lblImeArtOd, 20)
        DodPoleOpisMe("p-art_do", 8, lblArtDo, txtArtDo, lblImeArtDo, 20)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        ' Walks from txtDatOd to txtDatDo inclusive, one call per day. For example, if the end
        ' date is two days after the start date, the procedure runs three times. If the start date
        ' is later than the end date, there are no calls and the success text still appears.
        Dim i As DateTime = txtDatOd.Value
        Dim cmd As New SqlClient.SqlCommand

        Try
            While (i.CompareTo(txtDatDo.Value) <= 0)


                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_SmeniMagCena"
                    .Parameters.Clear()
                    ' Every empty filter field becomes DBNull instead of an empty string.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", _
                        IIf(txtSifOE.Text = "", DBNull.Value, txtSifOE.Text)))
                    ' Document type and number are always sent as null. Only the date and the
                    ' filters vary between calls.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", _
                        DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", _
                        DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", _
                        i))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", _
                        IIf(txtArtOd.Text = "", DBNull.Value, txtArtOd.Text)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", _
                        IIf(txtArtDo.Text = "", DBNull.Value, txtArtDo.Text)))
                    ' Each call runs on its own without a transaction. An exception ends the loop
                    ' at that day, and calls for earlier days have already executed.
                    .ExecuteNonQuery()
                End With
                i = i.AddDays(1)
            End While

            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            ' Replaces the message text instead of appending to it, so only this run's outcome is
            ' shown.
            TekstPoraki.Text = "Greska " & ex.Message

        End Try
        Me.ActiveControl = txtSifOE
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifOE
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-kartart", "a-tekzal"}
    End Function
End Class
