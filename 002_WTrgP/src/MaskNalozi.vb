' Edits one BazaNalozi object through four input boxes laid out in a single group. Values move in
' both directions. The object's DodeliOdObj event copies every field into the controls, and each
' box's Validated handler writes its own value back. OdPocetok resets the object and then
' refreshes the controls directly. The navigation and preview buttons are switched off for this
' form.
Option Strict Off
Option Explicit On

Public Class MaskNalozi

    Private sPoraka As String = ""

    Private WithEvents MoiNalozi As BazaNalozi

    Public Sub New(ByVal LokObj As BazaNalozi, ByVal AktMoznost As String)
        ' The base constructor gets the object before InitializeComponent runs. Events from
        ' MoiNalozi are only handled after the assignment two lines below.
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MoiNalozi = LokObj
    End Sub

#Region "nacrt "
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-nalozi", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPole("m-brnal", 7, lblBrNal, txtBrNal)
        DodPole("m-datnal", 8, lblDatum, txtDatum)
        DodPole("m-DFin", 2, lblVlVoRekap, txtVleguvaVoRekap, lblOVlVoRekap, "m-dod-dane")
        ZavrsiGroup(624)

        ' These flags are set only after NacrtajEkran has created the group, so they apply to the
        ' boxes that layout just added.
        Me.txtSifNal.DelOdKluc = True
        Me.txtBrNal.DelOdKluc = True

    End Sub
#End Region

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifNal
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiNalozi.Odnovo()
        ' The handler is called directly after Odnovo, so the boxes show the reset values without
        ' waiting for an event to arrive.
        MoiNalozi_DodeliOdObj()
        ' Focus moves to the code box only when it is both visible and enabled.
        If txtSifNal.Visible = True And txtSifNal.Enabled = True Then
            Me.ActiveControl = txtSifNal
        End If
    End Sub

    Private Sub MoiNalozi_DodeliOdObj() Handles MoiNalozi.DodeliOdObj
        With MoiNalozi
            txtSifNal.Text = Convert.ToString(.Sifra_Nal)
            txtBrNal.Text = Convert.ToString(.Broj_Nal)
            txtDatum.Value = .Datum_Nal
            txtVleguvaVoRekap.Text = .VleguvaVoRekap
        End With
    End Sub

    Private Sub txtDatum_Validated(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MoiNalozi.Datum_Nal = txtDatum.Value
    End Sub

    Private Sub txtBrNal_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        ' A number below 1 is replaced by SledenBrojqwe when the box gets focus. Empty or "0" is
        ' replaced, while "15" is kept. An order already numbered therefore keeps its number.
        If TxtVoInt(txtBrNal.Text) < 1 Then
            txtBrNal.Text = MoiNalozi.SledenBrojqwe
        End If
    End Sub

    Private Sub txtBrNal_Validated(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        ' TxtVoInt is used here as on Enter, so empty or non-numeric text does not throw.
        MoiNalozi.Broj_Nal = TxtVoInt(txtBrNal.Text)
        ' Validating the number or the code re-enables the date box.
        txtDatum.Enabled = True

    End Sub

    Private Sub txtSifNal_Validated(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        MoiNalozi.Sifra_Nal = txtSifNal.Text
        txtDatum.Enabled = True

    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        ' The upper bound of 4 gives five menu entries, indices 0 to 4.
        Dim AMeni(4) As String

        AMeni(0) = "a-tipnal"
        AMeni(1) = "a-zatvnal"
        AMeni(2) = "-"
        AMeni(3) = "a-nalog"
        AMeni(4) = "a-tipdok"

        Return AMeni

    End Function

    Private Sub txtVleguvaVoRekap_Validated(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles txtVleguvaVoRekap.Validated
        MoiNalozi.VleguvaVoRekap = txtVleguvaVoRekap.Text
    End Sub

End Class
