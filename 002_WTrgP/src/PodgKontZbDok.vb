''' <summary>
''' Collects a group of organizational units, up to three document types, a document date range and
''' a carrier, then hands them to IzvMater.KontrZbDokr to build the control review of summary
''' documents. The report variant KojIzv is fixed when the form is constructed and passed through
''' unchanged. NacrtajEkran lays out the fields and DrugoLoad fills the defaults. IzvrsiPrikaz
''' checks the input and passes the three type boxes through ObrZbMarkPrev.DodajTipd, which fills a
''' shared three-slot array before the report call.
''' </summary>
Public Class PodgKontZbDok
    Inherits PodgOpst

    ''' <summary>
    ''' Read once from the "dokrzb_defgrorg" parameter when the form is created. DrugoLoad copies it
    ''' into the unit-group box on every load.
    ''' </summary>
    Private DefGrOrg As String = TekParam.ZemiStr("dokrzb_defgrorg")
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    ''' <summary>
    ''' Report variant chosen by the caller. It is only forwarded as the last argument of
    ''' KontrZbDokr.
    ''' </summary>
    Private KojIzv As String

    Public Sub New(ByVal AktMoznost As String, ByVal wKojIzv As String)
        MyBase.New("", AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        KojIzv = wKojIzv
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "KONTROLEN PREGLED NA ZBIRNI DOKUMENTI"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_fin_dok", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.1)

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleOpisMe("p-TD-ispr", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TD-ispr", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)
        DodPoleOpisMe("p-TD-ispr", 6, lblTipDok3, txtTipDok3, lblImeTipDok3, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date goes on the same row, to the right of the start date, and reuses the start
        ' date's label lblOd instead of having its own.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleOpisMe("prevoznik", 6, lblPrev, txtPrev, lblImePrev, 20)

        lblMarkiranOpis.Text = resTek.GetString("m-dod-dane")

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        txtGOrgEd.Text = DefGrOrg
        ' For one specific firm parameter value, the three document-type boxes are preset to fixed
        ' codes. Other firms start with them empty.
        If TekParam.KojaFirma.Trim() = "CALNOREL" Then
            txtTipDok.Text = "1"
            txtTipDok2.Text = "71"
            txtTipDok3.Text = "6"
        End If


        ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)


    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' An empty unit group stops the report before any document types are collected.
        If txtGOrgEd.Text = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' Tp and TekInd are shared by the three DodajTipd calls below, so each call can see what
        ' the earlier calls stored. The index starts at -1, before the first slot.
        Dim Tp As String() = {"", "", ""}
        Dim TekInd As Integer = -1


        ObrZbMarkPrev.DodajTipd(txtTipDok.Text, Tp, TekInd)
        ObrZbMarkPrev.DodajTipd(txtTipDok2.Text, Tp, TekInd)
        ObrZbMarkPrev.DodajTipd(txtTipDok3.Text, Tp, TekInd)

        ' If slot 0 is still empty after all three calls, no usable document type was entered and
        ' the report is refused.
        If Tp(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        IzvMater.KontrZbDokr(KadeIzv, txtGOrgEd.Text, txtOd.Value, txtDo.Value, Tp(0), Tp(1), Tp(2), txtPrev.Text, KojIzv)

    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return {
        "a-zb-mark-prev",
        "a-zb-prev-form",
        "-",
        "a-pregl-zbdok",
        "a-pregl-obicdokr",
        "a-KontrZbDok",
        "a-zatv-den-isp",
        "-",
        "a-otvzbfra"
        }
    End Function

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated


    End Sub

    ''' <summary>
    ''' A hidden checkbox is also unchecked, so an option that is no longer shown cannot stay
    ''' selected.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If

    End Function

End Class
