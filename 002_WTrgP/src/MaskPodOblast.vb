' Shows and edits the fields of a BazaPodOblast object on a small form built by the inherited
' layout helpers. Values flow from the object to the controls in MojaPodOblast_DodeliOdObj, which
' runs on the object's DodeliOdObj event and is also called directly. Values flow back from the
' controls to the object through the Validated handlers, one per editable control. OdPocetok
' resets the object with Odnovo, refills the controls and puts focus on the code field.
Partial Public Class MaskPodOblast
    Private WithEvents MojaPodOblast As BazaPodOblast

    Sub New(ByVal LokObj As BazaPodOblast, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojaPodOblast = LokObj
        ' The key control is built only after MojaPodOblast is assigned, because it receives that
        ' object, which is Nothing before the assignment; it is also given the four navigation
        ' buttons.
        txtSifra = New Kluc("PodOblast", 10, MojaPodOblast, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gr", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)

        DodPole(NajdiOpcImeMaska("p-sifra_podoblast"), 8, lblSifra, txtSifra)
        DodPole(NajdiOpcImeMaska("p-ime_podoblast"), 30, lblIme, txtIme)
        ' The Unicode font is set after DodPole, so it overrides whatever font the layout step
        ' applied to the control.
        txtIme.Font = fontMaskiUnicode
        DodPole(NajdiOpcImeMaska("p-oblast"), 30, lblSifra_Oblast, lstSifra_Oblast)
        lstSifra_Oblast.Font = fontMaskiUnicode
        ZavrsiGroup(624)

    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function
    Protected Overrides Sub OdPocetok()
        With MojaPodOblast
            .Odnovo()
            ' Called directly so the controls show the values the object holds right after Odnovo.
            MojaPodOblast_DodeliOdObj()
            ' Focus moves only when the code box can take it; `And` evaluates both tests, which is
            ' harmless here.
            If txtSifra.Visible And txtSifra.Enabled Then
                Me.ActiveControl = txtSifra
            End If
        End With
    End Sub


    Private Sub MojaPodOblast_DodeliOdObj() Handles MojaPodOblast.DodeliOdObj
        With MojaPodOblast
            txtSifra.Text = .Sifra_PodOblast
            txtIme.Text = .Ime_PodOblast
            lstSifra_Oblast.NajdiPrikazi(.Sifra_Oblast, .Ime_Oblast)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' The trimmed name reaches the object only when the box passes validation as focus leaves
        ' it.
        MojaPodOblast.Ime_PodOblast = txtIme.Text.Trim
    End Sub


    Private Sub lstSifra_Oblast_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifra_Oblast.Validated
        MojaPodOblast.Sifra_Oblast = lstSifra_Oblast.SelektiranaSifra.Trim
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PregPodOblasti("G")
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim strMas() As String = {"a-preggr", "a-podgr", "a-pregpgr"}
        ' The default menu has three entries; when DM5 is "D" it is replaced by a ten-entry list
        ' that includes two "-" items.
        If TekParam.DM5 = "D" Then
            Dim strDrg() As String = {"a-podgr", "a-grupi", "a-podoblast", "a-oblast", "a-asortiman", _
                                   "-", "a-drgpodel", "a-drgpodel1", "-", "a-layoutunit"}
            strMas = strDrg
        End If
        Return strMas
    End Function
End Class
