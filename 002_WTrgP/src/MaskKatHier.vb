' Binds an edit form to a BazaKatHier record: the controls are filled from the object whenever it
' raises DodeliOdObj, and each edited field is written back to the object when its control
' validates. OdPocetok resets the object with Odnovo and then calls that same handler directly to
' repaint the controls. The code field is a Kluc built in the constructor and tied to the same
' object and to the four navigation buttons.
Partial Public Class MaskKatHier

    Private WithEvents MojaKatHier As BazaKatHier

    Public Sub New(ByVal LokObj As BazaKatHier, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojaKatHier = LokObj
        MojaKatHier.ImeTugaSifra = True
        ' This replaces the designer's txtSifra, so it must come after InitializeComponent and
        ' after MojaKatHier is assigned, so that the Kluc receives the object rather than Nothing.
        txtSifra = New Kluc("KatHier", 20, MojaKatHier, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-SifKatHier", 6, lblSifra, txtSifra)
        DodPole("m-ImeKatHier", 35, lblIme, txtIme)
        DodPole("p-alt_ime", 35, lblAltIme, txtAltIme)
        DodPole("m-grup-vo", 35, lblSifGru, lstSifGru)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        txtAltIme.Font = New Font(TekProm.fontTekNum, txtAltIme.Font.Size)
        ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Protected Overrides Sub OdPocetok()
        MojaKatHier.Odnovo()
        MojaKatHier_DodeliOdObj()

        ' Focus goes to the code field only when it is both visible and enabled.
        If txtSifra.Visible = True And txtSifra.Enabled = True Then
            ActiveControl = txtSifra
        End If
    End Sub
    Private Sub MojaKatHier_DodeliOdObj() Handles MojaKatHier.DodeliOdObj
        With MojaKatHier
            txtSifra.Text = .Sifra_KatHier
            txtIme.Text = .ImeKatHier
            txtAltIme.Text = .AltImeKatHier
            ' The parent group is selected by looking up its code and name in the list, not by
            ' setting text.
            lstSifGru.NajdiPrikazi(.Sifra_KatHier_Hier, .ImeHier_Hier)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojaKatHier.ImeKatHier = txtIme.Text
    End Sub

    Private Sub txtAltIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltIme.Validated
        MojaKatHier.AltImeKatHier = txtAltIme.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim M(1) As String
        M(0) = "a-kathier"
        M(1) = "a-pregkathier"
        Return (M)

    End Function

    Private Sub lstSifGru_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifGru.Validated
        ' Only the selected group code is written back; the group name on the object is not
        ' updated here.
        MojaKatHier.Sifra_KatHier_Hier = lstSifGru.SelektiranaSifra
    End Sub
End Class
