''' <summary>
''' Edits one group record held in a BazaGrupi object. The form shows a code key with navigation, a
''' name, and, depending on TekParam flags, a sub-area picker and an account field. NacrtajEkran
''' places only the fields that the flags allow. MoiGrupi_DodeliOdObj still fills every field,
''' looking up display names through BazaPodOblast.ImeDaj and BazaAnal.ImeDaj. The name, sub-area
''' and account are each written back to the object as their control is validated. The left menu
''' also changes with the flags.
''' </summary>
Public Class MaskGrupi

    Private WithEvents MoiGrupi As BazaGrupi

    Public Sub New(ByVal LokObj As BazaGrupi, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MoiGrupi = LokObj
        txtSifra = New Kluc("Grupi", 3, MoiGrupi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        ' The code field's label comes from AltIm.NajdiOpcImeMaska rather than a fixed key.
        DodPole(AltIm.NajdiOpcImeMaska("m-SifGr"), 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)

        NadoluTek(1)

        ' The sub-area picker is placed when any one of the three settings holds. Those same
        ' settings also switch the name box to the Unicode font.
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt OrElse TekParam.HierAsortKolku > 2 Then
            txtIme.Font = TekProm.FontMaskiUnicode
            DodPole(AltIm.NajdiOpcImeMaska("p-podoblast"), 30, lblSifra_PodOblast, lstSifra_PodOblast)
            lstSifra_PodOblast.Font = TekProm.FontMaskiUnicode
        End If

        If TekParam.LanbeLor = "D" Then
            DodPoleOpis("mp-Kto", 8, lblKto, txtKto, lblImeKto, 20)
        End If

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        If TekParam.P_KirLatGrupi = "L" Then
            txtIme.Font = _
            New System.Drawing.Font(TekProm.fontTekNum, txtIme.Font.Size)
        End If

        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()

        MoiGrupi.Odnovo()
        MoiGrupi_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub

    Private Sub MoiGrupi_DodeliOdObj() Handles MoiGrupi.DodeliOdObj

        With MoiGrupi
            txtSifra.Text = .Sifra_Grupa
            txtIme.Text = .ImeGrupa

            Dim ImePodOb As String
            ' The picker is given both the code and its looked-up name, so it can show the current
            ' entry.
            ImePodOb = BazaPodOblast.ImeDaj(.Sifra_PodOblast)
            lstSifra_PodOblast.NajdiPrikazi(.Sifra_PodOblast, ImePodOb)

            txtKto.Text = .Kto_Anal_Grp
            lblImeKto.Text = BazaAnal.ImeDaj(.Kto_Anal_Grp)
        End With

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiGrupi.ImeGrupa = txtIme.Text
    End Sub

    Private Sub lstSifra_PodOblast_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifra_PodOblast.Validated
        ' The selected code is trimmed before it is stored on the object.
        MoiGrupi.Sifra_PodOblast = lstSifra_PodOblast.SelektiranaSifra().Trim()
    End Sub

    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        MoiGrupi.Kto_Anal_Grp = txtKto.Text
    End Sub


#Region "Meni"

    Protected Overrides Function DefMeniLevo() As String()
        Dim DefMen() As String = {"a-preggr", _
            "a-podgr", "a-pregpgr"}
        ' Only DM5 = "D" or UpMalArt replace the menu. A large HierAsortKolku on its own adds the
        ' sub-area field but keeps the short menu.
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            DefMen = New String() {"a-podgr", "a-grupi", _
            "a-podoblast", "a-oblast", "a-asortiman", "-", "a-drgpodel", "a-drgpodel1", "-", _
            "a-layoutunit"}
        End If
        Return DefMen
    End Function

#End Region

End Class
