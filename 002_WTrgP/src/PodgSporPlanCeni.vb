''' <summary>
''' Runs a planned-price comparison report for one organisational unit or a group of units, over a
''' document-date range and a set of checked document types. When the form loads, DrugoLoad picks
''' the starting unit from a forced restriction or the user's defaults, renames some controls and
''' applies a privilege filter. Before display, IzvrsiPredPrikaz resolves the permitted units into
''' SakamIzvZaOrgEd, and IzvrsiPrikaz then calls IzvMater.SporedbaPlanskiCeni. The Validated
''' handlers keep the unit and group boxes from both holding a value. KojIzv is inserted into the
''' internal name returned by ImeInterno.
''' </summary>
Public Class PodgSporPlanCeni
    Inherits PodgOpst
    ''' <summary>
    ''' Created and applied in PostaviPrivFilt, called from DrugoLoad.
    ''' </summary>
    Dim cPrivFilt As PrivFilt 'objekt za privilegii
    Dim Koment() As String
    Dim sKade As String
    Dim sKoment As String
    Dim sImeRep As String
    Dim sNsl As String
    ''' <summary>
    ''' Starts empty, so unless KojIzv is set, ImeInterno yields ImeNaUserot followed by
    ''' "AnalMatDok".
    ''' </summary>
    Dim sKojIzv As String = ""

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call
    End Sub


    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function ImeInterno() As String
        ' For example, with KojIzv set to "X" the result is ImeNaUserot & "XAnalMatDok".
        Return ImeNaUserot & sKojIzv & "AnalMatDok"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()


        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("m-tipdokskr", 16, lblTipDokProd, lstTipDokProd)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()

        ZavrsiNovBezGroup()
        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        txtOd.Value = PrvDatumGod(Now)

        ' Precedence runs as follows: a forced unit restriction fills the unit and locks both
        ' boxes. Otherwise the default unit is used, then the default group, and finally unit "1".
        If OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            ElseIf TekParam.DefGrOrg <> "" Then
                txtGOrgEd.Text = TekParam.DefGrOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If
        ' The controls are renamed before PostaviPrivFilt hands the form to RazresiPrivil.
        IminjataPostavi()
        PostaviPrivFilt()
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 190
    End Sub
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        ' KoiOrg is built by DajOrgEdPrivil from the unit or group box and stored for the report.
        ' The function always returns True, so display always goes ahead.
        Dim KoiOrg() As String
        DajOrgEdPrivil(KoiOrg, txtOrgEd.Text, txtGOrgEd.Text, "", "", "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = KoiOrg
        Return True
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOrgOd, sOdDat, sPoDat, sImeRep, sOrgEd As String
        Dim KoiZbirni As DaNe = DaNe.Da
        Dim KoiTabs As String
        ' The checked document types arrive as one string in KoiTabs.
        KoiTabs = lstTipDokProd.DajCekiraniPoNovo
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            KoiZbirni = DaNe.Ne ' pocn rest
        Else
            KoiZbirni = DaNe.Da ' pocn rest
        End If

        sOdDat = txtOd.Value
        sPoDat = txtDo.Value

        ' A unit takes priority over a group. For a group, BazaGrOrg is loaded, and sOrgOd gets
        ' its list of units only when Podigni returns vbTrue; otherwise sOrgOd stays Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            sOrgEd = txtOrgEd.Text.Trim
            sOrgOd = ""
            sImeRep = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim cGrm As New BazaGrOrg
            If cGrm.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = vbTrue Then
                sOrgOd = cGrm.DajNizaOrgEd
            End If
            cGrm = Nothing
            sImeRep = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            sOrgEd = ""
        End If

        ' The trimmed box texts are passed directly, alongside the resolved group list in sOrgOd.
        IzvMater.SporedbaPlanskiCeni(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text.Trim, sOrgOd, sOdDat, sPoDat, KoiTabs)

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Filling the group clears the unit; an empty group leaves the unit untouched.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub
    Private Sub PostaviPrivFilt()
        cPrivFilt = New PrivFilt
        ' The filter is resolved against this form and its AktMoznost.
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Protected Overrides Function DefMeniLevo() As String()
        ' New String(11) has upper bound 11, giving twelve slots, which match the twelve literals
        ' listed.
        Return New String(11) {"", "a-ispfakt", "a-kalk", "", "a-anal_devfakt", "a-anal_devkalk", "a-anal_naracki", "", "a-kartart", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
