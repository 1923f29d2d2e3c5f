Imports System.Data.SqlClient

''' <summary>
''' Enters the invoice for cards (k/p) bought by a customer: the cards of the given range are
''' given to the customer and one invoice of the card-invoice type (parameter TipDokFkKart) is
''' made for them. The invoices show in "Pregled na kupeni fakturi" (PodgKorisnici "PF") and the
''' cards in "Pregled na k/p od fakturi" (PodgKorisnici "PK"), whose fields and defaults this
''' screen takes; sp_VnesFaktZaKom makes the invoice and returns its number in @Broj_Dok.
''' </summary>
Public Class ObrVnesFaktZaKom
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblTipDok, lblImeTipDok As New Label
    Private txtTipDok As New TugaSifra("TipDok", 3, lblImeTipDok, GreskaProv)
    Private lblKomint, lblImeKomint As New Label
    Private txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblKor, lblImeKor As New Label
    Private txtKor As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor, Nothing)
    Private lblKorDo, lblImeKorDo As New Label
    Private txtKorDo As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKorDo, Nothing)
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
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        NadoluTekMe(0.3)
        DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKor, txtKor, lblImeKor, 10)
        DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKorDo, txtKorDo, lblImeKorDo, 10)
        ' Both card fields share one label key, so "od" and "do" tell them apart, as in
        ' PodgKorisnici.
        lblKor.Text &= " " & resTek.GetStrRob("od")
        lblKorDo.Text &= " " & resTek.GetStrRob("do")
        NadoluTekMe(0.3)
        DodPoleMe("m-datdok", 8, lblDatum, txtDatum)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' The same defaults as PodgKorisnici "PF".
        txtOrgEd.Text = "1"
        txtTipDok.Text = TekParam.ZemiStr("TipDokFkKart")
        Me.ActiveControl = txtKomint
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520
    End Function

    ''' <summary>
    ''' Unit, invoice type, customer and the first card are required; with no last card only the
    ''' first one is invoiced. The card fields are cleared after an invoice, the customer stays.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtOrgEd.Text.Trim = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If txtTipDok.Text.Trim = "" Then Msg.Por("VnTipDok") : Exit Sub
        If txtKomint.Text.Trim = "" Then Msg.Por("VnKomint") : Exit Sub
        If txtKor.Text.Trim = "" Then Msg.Por("VnKor") : Exit Sub
        If txtKorDo.Text.Trim = "" Then txtKorDo.Text = txtKor.Text

        Try
            Dim cmd As New SqlCommand
            Dim Broj As Integer
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_VnesFaktZaKom"
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtTipDok.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtKomint.Text.Trim))
                .Parameters.Add(New SqlParameter("@Kor_Od", txtKor.Text.Trim))
                .Parameters.Add(New SqlParameter("@Kor_Do", txtKorDo.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatum.Value))
                .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Broj = Konv.ObjVoInt(.Parameters("@Broj_Dok").Value)
            End With
            TekstPoraki.Text = resTek.GetStrRob("m-obr-zavr") & " " & UnvFormat.OeDokBroj(txtOrgEd.Text, txtTipDok.Text, Broj.ToString)
            txtKor.Text = ""
            lblImeKor.Text = ""
            txtKorDo.Text = ""
            lblImeKorDo.Text = ""
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKor
    End Sub

End Class
