Imports System.Data.SqlClient

''' <summary>
''' Takes over (prevzemanje) the prescriptions (recepti) dispensed through the APT5 pharmacy
''' register of one unit in a date range. The APT5 side is reached through the register
''' procedures, as ObrPromCena does with rk_Podatoci_Za_Prenos_EdenArt; rk_PvzApt5Rcp takes the
''' prescriptions over and returns in @Kolku how many it took.
''' </summary>
Public Class ObrPvzApt5Rcp
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox
    Private lblDatDo As New Label
    Private txtDatDo As New DatumTextBox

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
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' The unit is required; it goes as a small integer, as to rk_Podatoci_Za_Prenos_EdenArt.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rk_PvzApt5Rcp"
                .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.TxtVoInt16(txtOrgEd.Text)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                .Parameters.Add(New SqlParameter("@Kolku", SqlDbType.Int))
                .Parameters("@Kolku").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                TekstPoraki.Text = resTek.GetStrRob("m-obr-zavr") & " " & Konv.ObjVoInt(.Parameters("@Kolku").Value).ToString
            End With
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
