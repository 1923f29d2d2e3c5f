''' <summary>
''' A form for editing one user group's privilege settings, which are held in a BazaPrivKoncept
''' object. The screen shows the group code, two organizational-unit text fields and a set of check
''' boxes. Values flow both ways. The object's DodeliOdObj event, or a restart through OdPocetok,
''' copies the object's values into the controls. Each control's CheckedChanged or Validated handler
''' writes its value back, as "D" or "N" for check boxes and as plain text for text boxes. Two of
''' the check boxes are put on the screen only when matching TekParam flags are "D".
''' </summary>
Public Class MaskPrivKoncept

    Private WithEvents MoiGrupi As BazaPrivKoncept

    Public Sub New(ByVal LokObj As BazaPrivKoncept, _
                   ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        ' Assigning the WithEvents field is what subscribes this form to LokObj's DodeliOdObj
        ' event, so the object can push its values into the controls.
        MoiGrupi = LokObj
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-priv-koncept", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPoleOpis("priv-grupa-korisnik", 17, lblGrupa, txtGrupa, lblImeGrKor, 20)
        txtGrupa.DelOdKluc = True
        DodPole("prazen", 1, lblNisto, txtNisto)
        DodPole("m-nabcena", 1, lblNabavniCeni, chkNabavniCeni)
        DodPole("kat-ceni-zal", 1, lblKatCeniZal, chkKatCeniZal)
        DodPole("p-filt-komerc", 1, lblFiltPatnik, chkFiltPatnik)
        DodPole("p-filt_konto", 1, lblIzborKonto, chkIzborKonto)
        DodPoleOpis("p-gr_orged_izv", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpis("p-gr_orged_F12art", 6, lblGOrgEdF12Art, txtGOrgEdF12Art, lblGImeOrgEdF12Art, 10)

        ' These two fields are added only under their TekParam flags, yet MoiGrupi_DodeliOdObj
        ' still sets their Checked state either way.
        If TekParam.PrivDozvoliDokCenaIzlez = "D" Then
            DodPole("dozv-dok-cena-izl", 1, lblDozvoliDokCenaIzlez, chkDozvoliDokCenaIzlez)
        End If
        If TekParam.ServisIma = "D" Then
            DodPole("dozv-otv-zatv-rabn", 1, lblDozvoliOtvZatvRabN, chkDozvoliOtvZatvRabN)
        End If
        DodPole("m-zabr_tekzal_kasa_oper", 1, lblZabraniPreglTekZal, chkZabraniPreglTekZal)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGrupa
    End Sub

    Protected Overrides Sub OdPocetok()
        ' After Odnovo the controls are refreshed by calling the handler directly, so they show
        ' the reset values.
        MoiGrupi.Odnovo()
        MoiGrupi_DodeliOdObj()
        ' Focus goes back to the group code only when that box can take it.
        If txtGrupa.Visible And txtGrupa.Enabled Then Me.ActiveControl = txtGrupa
    End Sub

    Private Sub MoiGrupi_DodeliOdObj() Handles MoiGrupi.DodeliOdObj
        With MoiGrupi

            txtGrupa.Text = MoiGrupi.Sifra_GrKor
            ' The first four boxes are checked for any stored value other than "N". Setting
            ' Checked also fires the matching CheckedChanged handler whenever the state changes,
            ' which writes "D" or "N" back. So a stored "X" is shown checked, and the object keeps
            ' "X" only until that box's state changes, when it is rewritten as "D" or "N".
            chkNabavniCeni.Checked = IIf(.NabavniCeni = "N", False, True)
            chkKatCeniZal.Checked = IIf(.KatCeniZal = "N", False, True)
            chkFiltPatnik.Checked = IIf(.FiltPatnik = "N", False, True)
            chkIzborKonto.Checked = IIf(.IzborKonto = "N", False, True)
            txtGOrgEd.Text = Konv.ObjVoStr(.GrOrgIzv)
            txtGOrgEdF12Art.Text = Konv.ObjVoStr(.GrOrgF12Art)

            ' These three boxes use the opposite test: only "D" checks them, so "X" shows
            ' unchecked.
            chkDozvoliDokCenaIzlez.Checked = IIf(.DozvoliDokCenaIzlez = "D", True, False)
            chkDozvoliOtvZatvRabN.Checked = IIf(.DozvoliOtvZatvRabN = "D", True, False)
            chkZabraniPreglTekZal.Checked = IIf(.ZabraniPreglTekZal = "D", True, False)

        End With
    End Sub

    Private Sub txtGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa.Validated
        ' The code is written to the object only after the box passes validation, not on every
        ' keystroke.
        MoiGrupi.Sifra_GrKor = txtGrupa.Text
    End Sub

    Private Sub NabavniCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNabavniCeni.CheckedChanged
        ' Each check box maps unchecked to "N" and checked to "D", the same pair that
        ' MoiGrupi_DodeliOdObj reads.
        If chkNabavniCeni.Checked = False Then
            MoiGrupi.NabavniCeni = "N"
        Else
            MoiGrupi.NabavniCeni = "D"
        End If
    End Sub

    Private Sub DozvoliDokCenaIzlez_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDozvoliDokCenaIzlez.CheckedChanged
        If chkDozvoliDokCenaIzlez.Checked = False Then
            MoiGrupi.DozvoliDokCenaIzlez = "N"
        Else
            MoiGrupi.DozvoliDokCenaIzlez = "D"
        End If
    End Sub

    Private Sub DozvoliOtvZatvRabN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDozvoliOtvZatvRabN.CheckedChanged
        If chkDozvoliOtvZatvRabN.Checked = False Then
            MoiGrupi.DozvoliOtvZatvRabN = "N"
        Else
            MoiGrupi.DozvoliOtvZatvRabN = "D"
        End If
    End Sub

    Private Sub KatCeniZal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkKatCeniZal.CheckedChanged
        If chkKatCeniZal.Checked = False Then
            MoiGrupi.KatCeniZal = "N"
        Else
            MoiGrupi.KatCeniZal = "D"
        End If
    End Sub

    Private Sub FiltPatnik_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFiltPatnik.CheckedChanged
        If chkFiltPatnik.Checked = False Then
            MoiGrupi.FiltPatnik = "N"
        Else
            MoiGrupi.FiltPatnik = "D"
        End If
    End Sub

    Private Sub IzborKonto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIzborKonto.CheckedChanged
        If chkIzborKonto.Checked = False Then
            MoiGrupi.IzborKonto = "N"
        Else
            MoiGrupi.IzborKonto = "D"
        End If
    End Sub

    ''' <summary>
    ''' Despite the handler's name, it runs on the text box's Validated event and copies the text as
    ''' entered.
    ''' </summary>
    Private Sub GrOrgIzv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        MoiGrupi.GrOrgIzv = txtGOrgEd.Text
    End Sub

    Private Sub GrOrgF12Art_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEdF12Art.Validated
        ' Same pattern as the previous handler, for the second organizational-unit field.
        MoiGrupi.GrOrgF12Art = txtGOrgEdF12Art.Text
    End Sub

    Private Sub ZabraniPreglTekZal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZabraniPreglTekZal.CheckedChanged
        ' "D" here is stored when the box is checked.
        If chkZabraniPreglTekZal.Checked = False Then
            MoiGrupi.ZabraniPreglTekZal = "N"
        Else
            MoiGrupi.ZabraniPreglTekZal = "D"
        End If
    End Sub

End Class
