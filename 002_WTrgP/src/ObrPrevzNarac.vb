Imports System.Data.SqlClient

''' <summary>
''' Takes over (prevzemanje) the open orders of one unit and order type dated in a range into
''' documents of the chosen type and date, one document per order, as the order masks do one order
''' at a time ("prvo-prevzemi-naracka"). The order fields and defaults follow ObrZatvNar;
''' sp_PrevzNarac does the work and returns one row per document made (Sifra_OE, Sifra_Dok,
''' Broj_Dok, Broj_Nar).
''' </summary>
Public Class ObrPrevzNarac
    Inherits ObrOpst

    ''' <summary>
    ''' Which take-over this screen runs, as the menu launcher gives it; it goes unchanged to the
    ''' procedure as @KojEkr.
    ''' </summary>
    Private bKojEkr As String

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblGrNar, lblImeGrNar As New Label
    Private txtGrNar As New TugaSifra("TipNarac", 3, lblImeGrNar, GreskaProv)
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox
    Private txtDatDo As New DatumTextBox
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblDatDok As New Label
    Private txtDatDok As New DatumTextBox

    Public Sub New(ByVal AktMoznost As String, ByVal KojEkr As String)
        MyBase.New("", AktMoznost)
        bKojEkr = KojEkr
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
        NadoluTekMe(0.8)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifNar", 3, lblGrNar, txtGrNar, lblImeGrNar, 20)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        NadoluTekMe(0.3)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("m-datdok", 8, lblDatDok, txtDatDok)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' The order type comes from fix_nar_kup, else "10", as in ObrZatvNar.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim GrNar As String = TekParam.ZemiStr("fix_nar_kup")
        If GrNar = "" Then GrNar = "10"
        txtGrNar.Text = GrNar
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        lblDatOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        txtDatOd.Value = DatVre.PrvDatumMesec(Today)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function

    ''' <summary>
    ''' The order type and the document type are required; a blank unit takes every unit. Every
    ''' document made is listed with its order.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Kolku As Integer = 0

        If txtGrNar.Text.Trim = "" Then Msg.Por("VnTipNar") : Exit Sub
        If txtSifDok.Text.Trim = "" Then Msg.Por("VnTipDok") : Exit Sub

        TekstPoraki.Text = ""
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PrevzNarac"
                .Parameters.Add(New SqlParameter("@KojEkr", bKojEkr))
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text.Trim = "", DBNull.Value, txtOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", txtGrNar.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatDok.Value))
                dr = .ExecuteReader
            End With
            While dr.Read
                Kolku += 1
                TekstPoraki.Text &= UnvFormat.OeDokBroj(Konv.ObjVoStr(dr("Sifra_OE")), Konv.ObjVoStr(dr("Sifra_Dok")), Konv.ObjVoStr(dr("Broj_Dok"))) & _
                                    " <- " & UnvFormat.OeDokBroj(Konv.ObjVoStr(dr("Sifra_OE")), txtGrNar.Text, Konv.ObjVoStr(dr("Broj_Nar"))) & vbCrLf
            End While
            dr.Close()
            If Kolku = 0 Then
                TekstPoraki.Text = "Nema takvi naracki"
            Else
                TekstPoraki.Text &= resTek.GetStrRob("m-obr-zavr")
            End If
        Catch ex As Exception
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            TekstPoraki.Text &= "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
