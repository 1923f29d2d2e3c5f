Imports System.Data.SqlClient

''' <summary>
''' Makes invoices from payments: every payment document (AnFinDok) of the chosen type, dates and
''' numbers that has no invoice yet gets one invoice of the invoice type, and the invoices are
''' printed. MaskKasStav runs the same work through CistoSprovedi for the one receipt it has just
''' saved (parameter fakt_od_kasa_AM). The screen follows ObrVnesUplatiZaKomint;
''' sp_VnesFaktOdUplati makes the invoices and returns one row per invoice (Sifra_OE, Sifra_Dok,
''' Broj_Dok).
''' </summary>
Public Class ObrVnesFaktOdUplati
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox
    Private txtDatDo As New DatumTextBox
    Private lblBrDokOd As New Label
    Private txtBrDokOd As New NumTextBox(True)
    Private txtBrDokDo As New NumTextBox(True)
    Private lblKomint, lblImeKomint As New Label
    Private txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblSifDokFakt, lblImeDokFakt As New Label
    Private txtSifDokFakt As New TugaSifra("TipDok", 3, lblImeDokFakt, GreskaProv)
    Private lblKopii As New Label
    Private txtKopii As New NumTextBox(True)
    Private lblPregled As New Label
    Private chPregled As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 20)
        NadoluTekMe(0.3)
        DodPoleOpisMe("p-TD", 3, lblSifDokFakt, txtSifDokFakt, lblImeDokFakt, 20)
        DodPoleMe("p-br_kopii", 3, lblKopii, txtKopii)
        DodPoleMe("prazen", 14, lblPregled, chPregled)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        lblDatOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        lblBrDokOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        chPregled.Text = resTek.GetStrRob("preview")
        ' The invoice type MaskKasStav uses, and the two copies it offers.
        txtSifDokFakt.Text = "10"
        txtKopii.Text = "2"
        Me.ActiveControl = txtSifDok
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    ''' <summary>
    ''' The payment type and the invoice type are required. The invoices made are listed.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Brojace As String = ""

        If txtSifDok.Text.Trim = "" OrElse txtSifDokFakt.Text.Trim = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        Try
            CistoSprovedi(txtSifDok.Text.Trim, txtDatOd.Value, txtDatDo.Value, txtBrDokOd.Text, txtBrDokDo.Text, _
                          txtKomint.Text.Trim, Konv.TxtVoInt(txtKopii.Text), Brojace, chPregled.Checked, txtSifDokFakt.Text.Trim)
            If Brojace = "" Then
                TekstPoraki.Text = "Nema uplati bez faktura."
            Else
                TekstPoraki.Text = Brojace.Replace(", ", vbCrLf) & vbCrLf & resTek.GetStrRob("m-obr-zavr")
            End If
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifDok
    End Sub

    ''' <summary>
    ''' Makes the invoices for the payments of type Sifra_Dok dated DatumOd to DatumDo, numbered
    ''' BrojOd to BrojDo (a blank bound is open), of customer Sifra_Kup (blank for all), as
    ''' documents of type Sifra_DokFakt. Each invoice is printed in KolkuPec copies, or shown once on
    ''' the screen when NaEkran is True; with 0 copies and no screen nothing is printed. The
    ''' invoices made are added to Brojace as "OE-Dok/Broj", separated by ", ". An error from the
    ''' procedure reaches the caller.
    ''' </summary>
    Public Shared Sub CistoSprovedi(ByVal Sifra_Dok As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
                                    ByVal BrojOd As String, ByVal BrojDo As String, ByVal Sifra_Kup As String, _
                                    ByVal KolkuPec As Integer, ByRef Brojace As String, ByVal NaEkran As Boolean, _
                                    ByVal Sifra_DokFakt As String)
        Dim Fakturi As New DataTable
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_VnesFaktOdUplati"
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_Dok))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
            .Parameters.Add(New SqlParameter("@Broj_Od", IIf(Konv.TxtVoInt(BrojOd) < 1, DBNull.Value, Konv.TxtVoInt(BrojOd))))
            .Parameters.Add(New SqlParameter("@Broj_Do", IIf(Konv.TxtVoInt(BrojDo) < 1, DBNull.Value, Konv.TxtVoInt(BrojDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Fakt", Sifra_DokFakt))
        End With
        ' The rows are read out first, so no reader stays open on cn while the invoices print.
        Dim da As New SqlDataAdapter(cmd)
        da.Fill(Fakturi)

        For Each Red As DataRow In Fakturi.Rows
            Dim SifOe As String = Konv.ObjVoStr(Red("Sifra_OE"))
            Dim SifDok As String = Konv.ObjVoStr(Red("Sifra_Dok"))
            Dim BrDok As String = Konv.ObjVoStr(Red("Broj_Dok"))
            If Brojace <> "" Then Brojace &= ", "
            Brojace &= UnvFormat.OeDokBroj(SifOe, SifDok, BrDok)
            If NaEkran OrElse KolkuPec > 0 Then
                IzvMater.FakturaKalkulacija(IIf(NaEkran, "E", "P").ToString, SifOe, SifDok, BrDok, "", TipObrazec.Faktura, False, _
                                            DaNe.Ne, IIf(NaEkran, 1, KolkuPec), KojaCena.Osnovna, KojaCena.Osnovna, "X", _
                                            DaNe.Ne, DaNe.Da, DaNe.Ne)
            End If
        Next
    End Sub

End Class
