''' <summary>
''' Parameter form for an article comparison report, offering a store-or-restaurant choice, an
''' organizational unit or a unit group, and a date range. When run, it maps the choice to P or R
''' and sends a fixed "G", that letter, the trimmed unit and group codes, and both dates as strings
''' to IzvMater.SporedbaArtPOsn. The two Validated handlers clear one filter field whenever the
''' other is filled.
''' </summary>
Public Class PodgSporedbaArtPOsn

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function
    Protected Overrides Function ImeInterno() As String

    End Function
    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovGroupRadio(grboxKade, pnlLev, "p-art_vo")
        DodPoleRadio("prodavnica", rbProdavnica)
        DodPoleRadio("restoran", rbKafana)
        ZavrsiGroupRadio(200)

        NovGroup(grboxFiltri)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrg, 20)
        DodPoleOpis("p-gr_orged", 6, lblGrOrg, txtGrOrg, lblImeGrOrg, 20)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        ZavrsiGroup(400)


        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        SamoEkran_i_Def()

        Me.ActiveControl = txtOrgEd

        rbProdavnica.Checked = True
        ' The start date defaults to the first day of the current month; the end date keeps the
        ' control's own default.
        txtDatumOd.Value = DatVre.PrvDatumMesec(Today)

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatOd, DatDo, Pritis As String


        ' P covers the store option and is the default; it switches to R only when the restaurant
        ' button is checked.
        Pritis = "P"

        DatOd = ObjVoStr(txtDatumOd.Value)
        DatDo = ObjVoStr(txtDatumDo.Value)

        If rbKafana.Checked Then
            Pritis = "R"
        End If

        IzvMater.SporedbaArtPOsn("G", Pritis, txtOrgEd.Text.Trim, txtGrOrg.Text.Trim, DatOd, DatDo)

    End Sub

    ''' <summary>
    ''' A non-blank unit clears the group, and the group handler below does the reverse, so after
    ''' validation at most one of the two holds a value; blank input clears nothing.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGrOrg.Text = ""
    End Sub


    Private Sub txtGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrg.Validated
        If txtGrOrg.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
End Class
