Imports System.Data.SqlClient

''' <summary>
''' Forms the basic part of a customer order (menu a-obr-narac-kup): a new order of the customer
''' order type for one customer, holding the articles and quantities the customer bought in the
''' chosen turnover period; the rest is added by hand in the order mask. The unit and order-type
''' fields and their defaults follow ObrZatvNar; sp_NaracKup makes the order and returns its
''' number in @Broj_Nar (0 when the customer bought nothing in the period).
''' </summary>
Public Class ObrNaracKup
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblGrNar, lblImeGrNar As New Label
    Private txtGrNar As New TugaSifra("TipNarac", 3, lblImeGrNar, GreskaProv)
    Private lblKomint, lblImeKomint As New Label
    Private txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblDatNar As New Label
    Private txtDatNar As New DatumTextBox
    Private lblPromOd As New Label
    Private txtPromOd As New DatumTextBox
    Private txtPromDo As New DatumTextBox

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
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.8)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifNar", 3, lblGrNar, txtGrNar, lblImeGrNar, 20)
        DodPoleOpisMe("m-kupuvac", 6, lblKomint, txtKomint, lblImeKomint, 20)
        DodPoleMe("p-dat_naracka", 8, lblDatNar, txtDatNar)
        DodPoleMe("o-datpromet", 8, lblPromOd, txtPromOd)
        DodPoleMeDesnoTxt(1, 8, lblPromOd, txtPromDo)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' The order type comes from fix_nar_kup, else "10", and is fixed when SifAvtoDel is "D", as in
    ''' ObrZatvNar. The turnover period starts one month back.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim GrNar As String = TekParam.ZemiStr("fix_nar_kup")
        If GrNar = "" Then GrNar = "10"
        txtGrNar.Text = GrNar
        If TekParam.SifAvtoDel = "D" Then txtGrNar.Enabled = False
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtPromOd.Value = Today.AddMonths(-1)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function

    ''' <summary>
    ''' Unit, order type and customer are required. After an order is made the customer is cleared
    ''' for the next one.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtOrgEd.Text.Trim = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If txtGrNar.Text.Trim = "" Then Msg.Por("VnTipNar") : Exit Sub
        If txtKomint.Text.Trim = "" Then Msg.Por("VnKomint") : Exit Sub

        Try
            Dim cmd As New SqlCommand
            Dim Broj As Integer
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NaracKup"
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", txtGrNar.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtKomint.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Nar", txtDatNar.Value))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtPromOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtPromDo.Value))
                .Parameters.Add(New SqlParameter("@Broj_Nar", SqlDbType.Int))
                .Parameters("@Broj_Nar").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Broj = Konv.ObjVoInt(.Parameters("@Broj_Nar").Value)
            End With
            If Broj > 0 Then
                TekstPoraki.Text = resTek.GetStrRob("m-obr-zavr") & " " & UnvFormat.OeDokBroj(txtOrgEd.Text, txtGrNar.Text, Broj.ToString)
                txtKomint.Text = ""
                lblImeKomint.Text = ""
            Else
                TekstPoraki.Text = "Nema promet za kupuvacot."
            End If
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKomint
    End Sub

End Class
