' Edits a BazaKatPakuv record through a form keyed on the article code and a packaging code, with
' a smaller packaging code, a contained quantity and two barcode fields. The controls are filled
' from the object on its DodeliOdObj event and in OdPocetok, which first resets the object with
' Odnovo. Each control writes its value back to the object when it validates. F12 in either
' packaging-code field opens a frmMatic picker for the current article and puts the chosen code
' into that field.
Partial Public Class MaskKatPakuv

    Private WithEvents MojKatPakuv As BazaKatPakuv

    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaKatPakuv, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojKatPakuv = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)
        DodPoleOpis("m-sifart", 6, lblSifra_Art, txtSifra_Art, lblImeArt, 30)
        DodPoleOpis("m-sifkatpak", 3, lblSifra_KatPak, txtSifra_KatPak, lblImeKatPak, 30)
        ZavrsiGroup(624)

        NovGroup(grboxDrPod)
        DodPoleOpis("m-sifkatpakpomalo", 3, lblSifra_KatPak_Pomalo, txtSifra_KatPak_Pomalo, lblImeKatPakPom, 30)
        DodPole("m-sodrzikolic", 6, lblSodrzi_Kolic, txtSodrzi_Kolic)
        DodPole("p-bar", 20, lblNom_Pakuv, txtNom_Pakuv)
        ZavrsiGroup(624)

        NovGroup(grboxPomalo)
        DodPoleOpis("m-sifkatpakpomalo", 3, lblSifra_KatPak_Pomalo, txtSifra_KatPak_Pomalo, lblImeKatPakPom, 30)
        DodPole("m-barkod-pomalo", 20, lblNom_Pakuv_Pomalo, txtNom_Pakuv_Pomalo)
        ZavrsiGroup(624)

        ' Only these two fields get DelOdKluc set; the fields in the other groups do not.
        txtSifra_Art.DelOdKluc = True
        txtSifra_KatPak.DelOdKluc = True
    End Sub


    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra_Art
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520
    End Function

    Protected Overrides Sub OdPocetok()
        MojKatPakuv.Odnovo()
        MojKatPakuv_DodeliOdObj()

        If txtSifra_Art.Visible = True And txtSifra_Art.Enabled = True Then
            ActiveControl = txtSifra_Art
        End If
    End Sub
    Private Sub MojKatPakuv_DodeliOdObj() Handles MojKatPakuv.DodeliOdObj
        With MojKatPakuv
            txtSifra_Art.Text = .Sifra_Art
            txtSifra_KatPak.Text = .Sifra_KatPak
            txtSifra_KatPak_Pomalo.Text = .Sifra_KatPak_Pomalo
            ' The quantity is numeric on the object and is shown with ToString;
            ' txtSodrzi_Kolic_Validated parses it back with Konv.TxtVoDec.
            txtSodrzi_Kolic.Text = .Sodrzi_Kolic.ToString
            txtNom_Pakuv.Text = .Nom_Pakuv
            txtNom_Pakuv_Pomalo.Text = .Nom_Pomalo
        End With
    End Sub
    Private Sub txtSifra_KatPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_KatPak.Validated
        ' The article code is copied again before the packaging code, so the object holds both
        ' parts even if the article field's own Validated has not run.
        MojKatPakuv.Sifra_Art = txtSifra_Art.Text
        txtSifra_KatPak.Text = txtSifra_KatPak.Text
        MojKatPakuv.Sifra_KatPak = txtSifra_KatPak.Text
    End Sub

    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojKatPakuv.Sifra_Art = txtSifra_Art.Text
    End Sub

    Private Sub txtNom_Pakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNom_Pakuv.Validated
        MojKatPakuv.Nom_Pakuv = txtNom_Pakuv.Text
    End Sub


    Private Sub txtSifra_KatPak_Pomalo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_KatPak_Pomalo.Validated
        MojKatPakuv.Sifra_KatPak_Pomalo = txtSifra_KatPak_Pomalo.Text
        ' The code is stored on the object before the check. If ProveriDaliImaPakuv is False,
        ' focus returns to the field with its text selected, while an empty code is never checked.
        If Not (txtSifra_KatPak_Pomalo.Text = "") Then
            If Not MojKatPakuv.ProveriDaliImaPakuv Then
                txtSifra_KatPak_Pomalo.Focus()
                txtSifra_KatPak_Pomalo.SelectAll()
            End If
        End If
    End Sub

    Private Sub txtSodrzi_Kolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSodrzi_Kolic.Validated
        MojKatPakuv.Sodrzi_Kolic = Konv.TxtVoDec(txtSodrzi_Kolic.Text)
    End Sub

    Private Sub TxtSifta_KatPak_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifra_KatPak.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim FRM As New frmMatic("KATPAKUV", txtSifra_Art.Text, "S")
            FRM.ShowDialog()
            Dim F12vrat As String = FRM.Odbrano
            If Not F12vrat = "" Then
                ' Only the text after the first space is kept, so "12 KUT" becomes "KUT". A value
                ' with no space, or with a space at index 0, is kept whole before trimming.
                Dim pOs As Integer = F12vrat.IndexOf(" ")
                If pOs > 0 Then
                    F12vrat = F12vrat.Substring(pOs + 1)
                End If
                txtSifra_KatPak.Text = F12vrat.Trim
                ' This sends Enter as if the user had pressed it after typing the code.
                SendKeys.Send(vbCr)

            End If
        End If

    End Sub
    Private Sub TxtSifta_KatPak_Pomalo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifra_KatPak_Pomalo.KeyDown
        If e.KeyCode = Keys.F12 Then
            ' This uses the same picker logic as the packaging-code field, but the result goes to
            ' the smaller-packaging field.
            Dim FRM As New frmMatic("KATPAKUV", txtSifra_Art.Text, "S")
            FRM.ShowDialog()
            Dim F12vrat As String = FRM.Odbrano
            If Not F12vrat = "" Then
                Dim pOs As Integer = F12vrat.IndexOf(" ")
                If pOs > 0 Then
                    F12vrat = F12vrat.Substring(pOs + 1)
                End If
                txtSifra_KatPak_Pomalo.Text = F12vrat.Trim
                SendKeys.Send(vbCr)

            End If
        End If

    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim M As String()
        ' ReDim to -1 gives an empty array rather than Nothing, so the left menu has zero entries.
        ReDim M(-1)
        Return (M)

    End Function

    Private Sub txtNom_Pakuv_Pomalo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNom_Pakuv_Pomalo.Validated
        ' Only this barcode is trimmed before it is stored; txtNom_Pakuv is stored as typed.
        MojKatPakuv.Nom_Pomalo = txtNom_Pakuv_Pomalo.Text.Trim
    End Sub
End Class
