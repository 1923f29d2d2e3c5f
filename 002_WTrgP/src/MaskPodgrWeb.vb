' Shows and edits a BazaPodgrWeb object: a code, a name and a parent web-group chosen from a list.
' The constructor sets ImeTugaSifra on the object before building the key control around it.
' DodeliOdObj copies object values into the controls, and the Validated handlers copy them back.
' DrugoLoad switches the name and list fonts when P_KirLatGrupi is "L". The left menu has no
' entries.
Partial Public Class MaskPodgrWeb
    Private WithEvents MojaPodgrWeb As BazaPodgrWeb

    Sub New(ByVal LokObj As BazaPodgrWeb, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojaPodgrWeb = LokObj
        ' Set before the Kluc control is created from this object.
        MojaPodgrWeb.ImeTugaSifra = True
        ' Unlike MaskPodOblast, no False argument is passed, and the key length is 6.
        txtSifra = New Kluc("PodgrWeb", 6, MojaPodgrWeb, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-podgr", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-sif_podgrweb", 6, lblSifra, txtSifra)
        DodPole("m-ime_podgrweb", 30, lblIme, txtIme)
        DodPole("m-sif_grweb", 30, lblSifGrWeb, lstSifGrWeb)
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        If TekParam.P_KirLatGrupi = "L" Then
            ' Each new font keeps the control's current size. With any other setting, the designer
            ' fonts stay.
            txtIme.Font = New Font(fontTekNum, txtIme.Font.Size)
            lstSifGrWeb.Font = New Font(fontTekNum, lstSifGrWeb.Font.Size)
        End If
        ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function
    Protected Overrides Sub OdPocetok()
        With MojaPodgrWeb
            .Odnovo()
            MojaPodgrWeb_DodeliOdObj()
            If txtSifra.Visible And txtSifra.Enabled Then
                Me.ActiveControl = txtSifra
            End If
        End With
    End Sub
    Private Sub MojaPodgrWeb_DodeliOdObj() Handles MojaPodgrWeb.DodeliOdObj
        With MojaPodgrWeb
            txtSifra.Text = .Sifra_PodgrWeb
            txtIme.Text = .Ime_PodgrWeb
            lstSifGrWeb.NajdiPrikazi(.Sifra_GrWeb, .ImeGrupaWeb)
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojaPodgrWeb.Ime_PodgrWeb = txtIme.Text
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' An empty array, so no left-menu entries are offered.
        Dim strMas() As String = {}
        Return strMas
    End Function
    Private Sub lstSifGrWeb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifGrWeb.Validated
        ' The selected code is stored as returned, without the Trim used in MaskPodOblast.
        MojaPodgrWeb.Sifra_GrWeb = lstSifGrWeb.SelektiranaSifra
    End Sub

End Class
