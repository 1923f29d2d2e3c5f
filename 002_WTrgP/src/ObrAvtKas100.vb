Imports System.Data.SqlClient

''' <summary>
''' Makes, without asking, the daily register-sales documents of type "100" (the type ObrRasknKasa
''' books register sales with) for one unit or a unit group and every day of a date range that
''' has register sales and no such document yet. sp_AvtKas100 makes them and returns one row per
''' document (Sifra_OE, Datum_Dok, Broj_Dok).
''' </summary>
Public Class ObrAvtKas100
    Inherits ObrOpst

    Private Const kSifra_Dok As String = "100"

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox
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
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtDatOd.Value = DatVre.PrvDatumMesec(Today)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The unit and the unit group exclude each other, as in ObrAvtomOdjava.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' A unit or a group is required, and document type 100 must exist, as ObrRasknKasa checks
    ''' before it books. Every document made is listed.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Greska As Greski
        Dim Kolku As Integer = 0

        If txtOrgEd.Text.Trim = "" AndAlso txtGOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If
        If Not New BazaTipDok().Podigni(kSifra_Dok, PodigniOpcii.Postoecki, Greska) Then
            TekstPoraki.Text = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & kSifra_Dok
            Exit Sub
        End If

        TekstPoraki.Text = ""
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_AvtKas100"
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text.Trim = "", DBNull.Value, txtOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGOrgEd.Text.Trim = "", DBNull.Value, txtGOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                dr = .ExecuteReader
            End With
            While dr.Read
                Kolku += 1
                TekstPoraki.Text &= UnvFormat.OeDokBroj(Konv.ObjVoStr(dr("Sifra_OE")), kSifra_Dok, Konv.ObjVoStr(dr("Broj_Dok"))) & _
                                    " " & Konv.ObjVoDate(dr("Datum_Dok")).ToString("dd.MM.yyyy") & vbCrLf
            End While
            dr.Close()
            If Kolku = 0 Then
                TekstPoraki.Text = "Nema novi dokumenti."
            Else
                TekstPoraki.Text &= resTek.GetStrRob("m-obr-zavr")
            End If
        Catch ex As Exception
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            TekstPoraki.Text &= "Greska " & ex.Message
        End Try
    End Sub

End Class
