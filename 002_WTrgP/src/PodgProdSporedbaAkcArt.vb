''' <summary>
''' A parameter form built on PodgOpst: it collects two date ranges, filters for organisation,
''' article range, supplier, group, subgroup, brand, location and division, a checked list of
''' document types and seven further fields, then hands them all to IzvMater.ProdSporedbaAkcArt.
''' PodgOpst calls the overridden hooks: NacrtajEkran lays out the controls, DrugoLoad fills and
''' sets them once they exist, and IzvrsiPrikaz reads them when the report runs.
''' </summary>
Public Class PodgProdSporedbaAkcArt
    Inherits PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Kreiranje na Ekranot"

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA PROIZ. FAZI PO RABOTEN NALOG"
    End Function

    ''' <summary>
    ''' Each panel is opened with NovContainer and NovBezGroup and closed with ZavrsiNovBezGroup
    ''' before the next one starts. DefContainer comes after the last panel.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("m-oe", 3, lblOrged, txtOrged, lblImeOrged, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrged, txtGrOrged, lblImeGrOrged, 10)

        ' The first period and the second period, placed just below it, become the first and
        ' second date pairs that IzvrsiPrikaz passes to the report.
        DodPoleMe("per-vaz-akc", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDo, txtDatDo)
        NadoluTekMe(0.1)
        DodPoleMe("per-sporedba-akc", 8, lblDatOd2, txtDatOd2)
        DodPoleMeDesnoTxt(1, 8, lblDatDo2, txtDatDo2)

        DodPoleOpisMe("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblSifDob, txtSifDob, lblImeDob, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe("Podgrupa", 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe("brand", 6, lblBrend, txtBrend, lblImeBrend, 10)
        DodPoleMe("Lokacija", 8, lblLokac, txtLokac)
        '==========================================================
        ' Divizija
        '==========================================================
        DodPoleOpisMe("p-divizija", 6, lblSifDiv, txtSifDiv, lblImeDiv, 10)
        DodPoleMe("prazen", 15, lblZbPoOE, chZbPoOE)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

        NadoluTekMe(5)

        ' These labels come from AltIm.NajdiOpcImeMaska lookups rather than from fixed keys. The
        ' order of txtDrugo1 to txtDrugo7 must match their order in the report call.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' The document-type list is filled from the stored procedure sp_PodigniMatTipDok, with
    ''' "sifra_za" and "1" as arguments. Screen output is preselected.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrged

        chZbPoOE.Text = resTek.GetStrRob("p-samozb_poorged")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        btnEkran.Checked = True
    End Sub

    ''' <summary>
    ''' Returning False tells the base form that this report has no Crystal output.
    ''' </summary>
    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        ' The form asks for 2.3 as its enlarged height.
        Return ZgolemenaVisina(2.3)
    End Function

#End Region

#Region "Izvrsuvanje na izvestajot"

    ''' <summary>
    ''' Focus goes back to the first field, as it does on load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrged
    End Sub

    ''' <summary>
    ''' The checkbox becomes a DaNe flag, for example checked gives DaNe.Da. Text filters are
    ''' trimmed, date pickers pass their Value, and the list passes whatever DajCekiraniPoNovo
    ''' returns.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim ZbirOe As DaNe = DaNe.Ne
        If chZbPoOE.Checked = True Then
            ZbirOe = DaNe.Da
        End If
        IzvMater.ProdSporedbaAkcArt(KadeIzv, txtOrged.Text.Trim, txtGrOrged.Text.Trim, txtDatOd.Value, txtDatDo.Value, txtDatOd2.Value, txtDatDo2.Value, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtSifDob.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtBrend.Text.Trim, txtLokac.Text.Trim, lstTipDokProd.DajCekiraniPoNovo, txtDrugo1.Text.Trim, txtDrugo2.Text.Trim, txtDrugo3.Text.Trim, txtDrugo4.Text.Trim, txtDrugo5.Text.Trim, txtDrugo6.Text.Trim, txtDrugo7.Text.Trim, txtSifDiv.Text.Trim, ZbirOe)
    End Sub

#End Region

End Class
