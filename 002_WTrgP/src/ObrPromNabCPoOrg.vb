Imports System.Data.SqlClient

''' <summary>
''' Sets a new purchase price of one article for one unit or for every unit of a unit group, from
''' a date on. The fields follow ObrPromCena; sp_PromNabCPoOrg stores the price, as
''' sp_PostaviNabCKat does for the catalogue price.
''' </summary>
Public Class ObrPromNabCPoOrg
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblSifArt, lblImeArt As New Label
    Private txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblNabCena As New Label
    Private txtNabCena As New NumTextBox("+0")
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
        DodPoleOpisMe("p-art", 10, lblSifArt, txtSifArt, lblImeArt, 20)
        DodPoleMe("m-nabcena", 8, lblNabCena, txtNabCena)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    ''' <summary>
    ''' The unit and the unit group exclude each other, as in ObrAvtomOdjava, so only one of them
    ''' reaches the procedure.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' A unit or group and an article are required, and the price must be above 0, as in
    ''' ObrPromCena.PostaviNabC. The price goes rounded to 4 decimals. After a save the article and
    ''' price are cleared for the next one; the unit stays.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim NabCena As Decimal = Konv.TxtVoDec(txtNabCena.Text)

        If txtOrgEd.Text.Trim = "" AndAlso txtGOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If
        If txtSifArt.Text.Trim = "" Then
            Msg.Por("VnArt")
            Exit Sub
        End If
        If NabCena <= 0 Then
            Msg.Por("VnNabC")
            Exit Sub
        End If

        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromNabCPoOrg"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text.Trim = "", DBNull.Value, txtOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGOrgEd.Text.Trim = "", DBNull.Value, txtGOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text.Trim))
                .Parameters.Add(New SqlParameter("@NabCena", Math.Round(NabCena, 4)))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                .ExecuteNonQuery()
            End With
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
            txtSifArt.Text = ""
            lblImeArt.Text = ""
            txtNabCena.Text = ""
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArt
    End Sub

End Class
