''' <summary>
''' A parameter form gathers a unit, a cut-off date, an article range and one check box, and then
''' hands them to IzvMater.SporZalMatLot. It follows the same base-class lifecycle: NacrtajEkran
''' builds the layout, DrugoLoad sets focus, the check box text and the control names, and
''' IzvrsiPrikaz builds the call. No defaults are read from settings, so the unit, date and article
''' fields start with whatever the controls start with.
''' </summary>
Public Class PodgSporZalMatLot

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + "SporZalMatLot"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        ' The report title is an empty string, unlike the other report forms that return a
        ' caption.
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)
        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        DodPoleMe("prazen", 10, lblSamoRazl, chSamoRazl)
        NadoluTekMe(1)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSamoRazl.Text = resTek.GetStrRob("p-samo_razl")
        ' The check box starts checked, which yields DaNe.Da in IzvrsiPrikaz unless the user
        ' clears it.
        chSamoRazl.Checked = True
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' txtDatDo is not renamed and keeps its designer name.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        chSamoRazl.Name = "cSamoRazl"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()

        ' The flag starts as Da and turns to Ne only when the box is unchecked, so it always
        ' mirrors the check box.
        Dim SamoRazl As DaNe = DaNe.Da

        If Not chSamoRazl.Checked Then
            SamoRazl = DaNe.Ne
        End If

        ' The date goes through the value's own ToString rather than through Konv.ObjVoStr, and
        ' the text fields are passed as entered.
        IzvMater.SporZalMatLot(KadeIzv, txtOrgEd.Text, txtDatDo.Value.ToString, txtArtOd.Text, txtArtDo.Text, SamoRazl)

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-magstavr", "a-magzapprerab", "a-pec_klist", _
 "a-kartart_kontrbr", "a-kart_nalot", "a-zalart_kontrbr", "a-mag_sporedba", _
 "a-spor_zal_lot_mat", "a-pecetik_kontrlist", "a-popis-whm"}
    End Function
End Class
