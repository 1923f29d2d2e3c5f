' Defines two report parameter forms built on PodgOpst. PodgMaloProd collects a unit, a date
' range, an operator and a per-article flag. It locks the unit field when a unit restriction is
' configured and passes everything, plus two fiscal flags, to IzvMater.DnIzvMaloprod. PodgLokOrg
' adds no input fields and only calls IzvMatic.PreglLokOrg with the output target.
Imports System.Windows.Forms.ErrorProvider
Public Class PodgMaloProd
    Inherits WTrgP.PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    ''''''NAC NA POCETNO NACRTUVANJE NA EKRANOT ''''''''''''''''''
    Protected Overrides Sub NacrtajEkran()
        Me.OpstiPodatociForma("p-pr_dev_kalk", 550, TekProm.fontTekNum, 9, 880)

        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.1F)
        Me.DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        Me.DodPoleMe("m-datdok", 8, Me.lblOd, Me.txtOd)
        ' The "to" date reuses lblOd and sits right of the "from" date, forming one range row.
        Me.DodPoleMeDesnoTxt(1, 8, Me.lblOd, Me.txtDo)
        Me.DodPoleMe("p-operator", 8, Me.lblOperator, Me.txtOperator)
        Me.DodPoleMe("prazen", 10, Me.lblArtikli, Me.chArtikli)

        Me.ZavrsiNovBezGroup()


        ' The right panel is opened and closed by DefContainer without any fields added to it.
        Me.NovContainer(Me.pnlDesen)

        Me.DefContainer()

    End Sub

    ''' <summary>
    ''' obicni WinForm (glavno okno) se sostoi od Control-i raspredeleni vo ControlBox, pnlLev-a, pnlDesen-a
    ''' ako ima neoficerjalna rabota so UserControl-ovite (ovde) stoi da gi stavime licnata rabota
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub DrugoLoad()
        Me.chSite.Text = resTek.GetStrRob("p-check")
        ' A non-empty Zemi.OgraniciSamoNaOrgedIzv fixes the unit to that value and makes the field
        ' read-only. Focus then skips to the start date. Otherwise the user starts on the unit
        ' field.
        If Not Zemi.OgraniciSamoNaOrgedIzv = "" Then
            Me.txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            Me.txtOrgEd.ReadOnly = True
            Me.ActiveControl = Me.txtOd
        Else
            Me.ActiveControl = Me.txtOrgEd
        End If
        Me.chArtikli.Text = resTek.GetStrRob("p-po_art")
        ' Per-article output is on by default.
        Me.chArtikli.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Same lock-and-focus logic as DrugoLoad, so the restriction and focus are reapplied
        ' whenever this hook runs.
        If Not Zemi.OgraniciSamoNaOrgedIzv = "" Then
            Me.txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            Me.txtOrgEd.ReadOnly = True
            Me.ActiveControl = Me.txtOd
        Else
            Me.ActiveControl = Me.txtOrgEd
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim cdo As String, cdod As String
        Dim arti As DaNe = DaNe.Ne
        ''''' MORA DA SE LUTKA SO OVOJ CHECK
        If Not Me.chSite.Checked Then
            cdod = Convert.ToString(Me.txtOd.Value)
            cdo = Convert.ToString(Me.txtDo.Value)
        End If
        If Me.chArtikli.Checked Then arti = DaNe.Da
        Dim fisk, tipfisk As Integer
        Dim orgdil As String = Me.txtOrgEd.Text.Trim
        ' Both flags default to 0. For example, FiscTrs "M" with unit "101" gives fisk 1 and
        ' tipfisk 6. FiscTrs "M" with unit "102" leaves both at 0.
        fisk = 0 : tipfisk = 0
        If TekParam.FiscTrs = "M" AndAlso orgdil = "101" Then
            fisk = 1 : tipfisk = 6
        End If
        ' Unit and operator are trimmed, so surrounding spaces typed by the user do not reach the
        ' report.
        IzvMater.DnIzvMaloprod(KadeIzv, orgdil, cdod, cdo, arti, Me.txtOperator.Text.Trim, fisk, tipfisk)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either date clears chSite so the entered range takes effect.
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-malopr", "a-prod", "a-nacplak"}
    End Function

End Class

''' <summary>
''' A parameter form with no input fields; its display step only forwards the output target to
''' IzvMatic.PreglLokOrg.
''' </summary>
Public Class PodgLokOrg
    Inherits WTrgP.PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = DirectCast(Me, System.Windows.Forms.ContainerControl)
        Me.OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        Me.ZavrsiNovBezGroup()
        Me.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.btnEkran.Checked = True
    End Sub


    ''' <summary>
    ''' Returns a fixed 400, not a value from ZgolemenaVisina as PodgMaloProd does.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    ''' <summary>
    ''' Left empty, so nothing is reset here, unlike PodgMaloProd, which reapplies the unit lock and
    ''' focus.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        IzvMatic.PreglLokOrg(KadeIzv)
    End Sub

End Class
