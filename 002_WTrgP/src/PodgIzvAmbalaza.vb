' Collects a date pair, an organisational unit or unit group, packaging and article ranges, two
' further article codes and a client code, and passes them all to IzvMater.IzvZaAmbalaza.
' NacrtajEkran lays out the fields, and DrugoLoad fills the default dates one and two months back.
' The two Validated handlers keep the unit and the unit group from both holding a value.
' IzvrsiPrikaz trims every text field before handing it on.
Imports WTrgP.Izvestai
Public Class PodgIzvAmbalaza

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        'Setiranje na realna velicina na ekran
        OpstiPodatociForma("p-kniganasl", 550, fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1!)


        DodPoleMe("m-datum_prv_popis", 10, lblDatum_Od, txtDatum_Od)
        DodPoleMe("m-datum_vtor_popis", 10, lblDatum_Do, txtDatum_Do)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrg, 15)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 15)

        DodPoleOpisMe("p-amb_od", 5, lblAmbOd, txtAmbOd, lblImeAmbOd, 15)
        DodPoleOpisMe("p-amb_do", 5, lblAmbDo, txtAmbDo, lblImeAmbDo, 15)
        DodPoleOpisMe("p-art_od", 5, lblArtOd, txtArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 5, lblArtDo, txtArtDo, lblImeArtDo, 15)
        ' The captions for these two fields come from AltIm.NajdiOpcImeMaska rather than from a
        ' fixed key like the other fields.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe("p-iskl_komint", 4, lblPod2, txtPod2, lblImePod2, 15)

        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatum_Od
        btnEkran.Checked = True
        ' Both defaults pass AddMonths results to PosledenDatVoMesec; AddMonths clamps to the
        ' length of the target month, so on 31 May its inputs are 31 March and 30 April.
        txtDatum_Od.Value = PosledenDatVoMesec(Today.AddMonths(-2))
        txtDatum_Do.Value = PosledenDatVoMesec(Today.AddMonths(-1))
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtDatum_Od.Name = "tDatum_Od"
        txtDatum_Do.Name = "tDatum_Do"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtAmbOd.Name = "tAmbOd"
        txtAmbDo.Name = "tAmbDo"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtPod2.Name = "tPod2"


    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatum_Od
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Every text value is trimmed, so a field holding only spaces reaches IzvZaAmbalaza as an
        ' empty string; the two dates are passed as values, not as text.
        IzvMater.IzvZaAmbalaza(KadeIzv, txtDatum_Od.Value, txtDatum_Do.Value, txtOrgEd.Text.Trim, txtGOrgEd.Text.Trim, txtAmbOd.Text.Trim, txtAmbDo.Text.Trim, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtDrugo4.Text.Trim, txtDrugo5.Text.Trim, txtPod2.Text.Trim)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Entering a unit clears the group, and the handler below does the reverse, so whichever
        ' of the two was last validated with text is the one that gets sent.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        ' The height here is a fixed 550, matching the size given to OpstiPodatociForma, rather
        ' than being computed from a factor.
        TocnaVisina = 550
    End Function


    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

End Class
