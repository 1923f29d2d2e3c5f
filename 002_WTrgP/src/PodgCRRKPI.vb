' Collects the parameters for the CRRKPI report and hands them to IzvKomerc.CRRKPI. NacrtajEkran
' lays out a dense left panel with group, order-type list, organisational unit,
' output-document-type list, a date range and a checkbox. DrugoLoad then fills the two lists and
' sets the defaults. IzvrsiPrikaz reads the checked list items and sends the dates only when the
' checkbox is cleared. Editing either date clears the checkbox, so picking a date switches the
' report to a date range.
#If Almahahaha Then
#Else
#End If

Partial Public Class PodgCRRKPI : Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)

        DodPoleMe("p-tipnar", 10, lblLstTipNar, lstTipNar)

        NadoluTekMe(2.2)

        DodPoleOpisMe("p-orged_storno", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd) '200918: TipDokProd promeneto vo Izlez - tak e navistina vo baza

        NadoluTekMe(2.2)

        DodPoleMe("datum", 8, lblOd, txtOd)
        ' Reuses lblOd, so the end date sits on the same row as the start date under one label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 12, lblch, chSite)

        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtGrPat
        txtOd.Value = DatVre.PrvDatumGod(Now)

        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        chSite.Checked = True

        lstTipDokProd.Height = 80
        lstTipDokProd.Width = 200 'pomalo da bide pada u oci
        ' Fills the list from stored procedure sp_PodigniMatTipDok, using column "sifra_za" and
        ' argument "1".
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        lstTipNar.Height = 80
        lstTipNar.Width = 200
        lstTipNar.PopolniLista("TipNarac")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        'set to right button navigiranje
        Me.ActiveControl = txtGrPat
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    '020408 Tuka dodadeno so pole Izlez (TipDokProd) - vo revizija na izveshtajot
    '220418 vo izveshtajot dodadeni uslovi za TipNar 
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd As String
        Dim sDo As String
        ' Both lists return their checked items as one string each, passed on unchanged.
        Dim sTipDokProd As String = lstTipDokProd.DajCekiraniPoNovo
        Dim sTipNar As String = lstTipNar.DajCekiraniPoNovo

        ' When chSite is checked, sOd and sDo stay Nothing, so no date range reaches the report.
        If chSite.CheckState = CheckState.Unchecked Then
            sOd = Convert.ToString(txtOd.Value)
            sDo = Convert.ToString(txtDo.Value)

        End If

        IzvKomerc.CRRKPI(KadeIzv, txtOrgEd.Text, txtGrPat.Text, sOd, sDo, sTipNar, sTipDokProd)

    End Sub

    ''' <summary>
    ''' Handles both pickers, so changing either date clears chSite.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
End Class

#If Almahahaha Then
#Else
#End If
