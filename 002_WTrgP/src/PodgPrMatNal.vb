''' <summary>
''' Builds a report-preparation form whose layout, defaults, title, menu and report call all depend
''' on the mode string held in sKojPregl and set through KojPregled. In mode "M" it lays out type,
''' number, org unit, receiving org unit, VlIz, two check boxes and an ordering radio group, then
''' passes all of them to IzvNal.MatNalog. "PCENI" and any other value show only org unit and number
''' and call IzvFin.PreglRazlProd or IzvFin.PreglFinRazl. Because every override branches on
''' sKojPregl, the value it holds when they run decides the screen; an unset mode behaves like the
''' non-"M", non-"PCENI" case.
''' </summary>
Public Class PodgPrMatNal
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region ' Windows Form Designer generated code
    ''' <summary>
    ''' Read and trimmed once when the form is created; DrugoLoad preselects ordering by number only
    ''' when it equals "B", otherwise by date.
    ''' </summary>
    Dim PodrMatNal As String = TekParam.ZemiStr("PodrMatNal").Trim

    Protected Overrides Function ImeIzvestaj() As String
        ' "M" yields an empty title, while any value other than "PCENI" (including "FR" and "")
        ' gets the last title.
        If sKojPregl = "M" Then Return ""
        If sKojPregl = "PCENI" Then
            Return "PREGLED NA ZAPISNIK PO PLANSKI CENI"
        End If
        Return "PREGLED NA DOKUMENT ZA FINANSISKI RAZLIKI"

    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-Nal", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1F)
        If sKojPregl = "M" Then
            ' In mode "M" the type and number fields come first, before the org unit.
            DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
            DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        End If

        DodPoleOpisMe("meni-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        If sKojPregl = "FR" OrElse sKojPregl = "PCENI" Then
            ' The same lblBrNal/txtBrNal pair is placed after the org unit under a different
            ' resource key; a mode that is neither "M", "FR" nor "PCENI" never lays it out.
            DodPoleMe("broj", 6, lblBrNal, txtBrNal)
        End If

        If sKojPregl = "M" Then
            DodPoleOpisMe("p-org_ed_prim", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)
            DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
            DodPoleMe("prazen", 11, lblRabat, chRabat)
            DodPoleMe("prazen", 17, lblStavki, chStavki)
        End If

        ZavrsiNovBezGroup()
        If sKojPregl = "M" Then
            NovGroupRadio(grboxPodr, pnlLev, "p-podr")
            DodPoleRadio("p-po_datdok", optPoDat)
            DodPoleRadio("p-po_brdok", optPoBroj)

            ZavrsiGroupRadio(190)

        End If
        DefContainer()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.0F)
    End Function
    Protected Overrides Sub DrugoLoad()
        If sKojPregl = "M" Then
            ActiveControl = txtTipNal
            ' txtVlIz starts as "V", so chRabat stays hidden until the user enters "I".
            txtVlIz.Text = "V"
            lblOpisVlIz.Text = resTek.GetStrRob("p-lblVI")
            chRabat.Text = resTek.GetStrRob("p-odob_rabat")
            chRabat.Visible = False
            chStavki.Text = resTek.GetStrRob("p-stavki")
            chStavki.Checked = True
            If PodrMatNal = "B" Then
                optPoBroj.Checked = True
            Else
                optPoDat.Checked = True
            End If
        Else
            ActiveControl = txtOrgEd
        End If
    End Sub
    Protected Overrides Sub NaknPoPotv()
        If sKojPregl = "M" Then
            ActiveControl = txtTipNal
        Else
            ActiveControl = txtOrgEd
        End If
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        ' Defaults are Ne, Da and PoDatDok; each checked control flips one. For example, chRabat
        ' checked, chStavki cleared and optPoBroj selected give Da, Ne and PoSifra.
        Dim bRab As DaNe = DaNe.Ne, bStavki As DaNe = DaNe.Da, sPodr As Podreduvanje = Podreduvanje.PoDatDok
        If chRabat.Checked = True Then bRab = DaNe.Da
        If Not chStavki.Checked Then bStavki = DaNe.Ne
        If optPoBroj.Checked = True Then sPodr = Podreduvanje.PoSifra
        If sKojPregl = "M" Then
            ' txtVlIz.Text is passed untrimmed because its Validating handler has already trimmed
            ' it.
            IzvNal.MatNalog(KadeIzv, txtTipNal.Text.Trim, txtBrNal.Text.Trim, txtOrgEd.Text.Trim, _
     txtPrOrgEd.Text.Trim, txtVlIz.Text, bRab, bStavki, sPodr, "")
        ElseIf sKojPregl = "PCENI" Then
            ' Only the org unit and number reach the non-"M" reports; the option values computed
            ' above are ignored there.
            IzvFin.PreglRazlProd(KadeIzv, txtOrgEd.Text.Trim, txtBrNal.Text.Trim)
        Else
            IzvFin.PreglFinRazl(KadeIzv, txtOrgEd.Text.Trim, txtBrNal.Text.Trim)
        End If
    End Sub

    Private Sub txtTipNal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTipNal.Validating
        txtTipNal.Text = Trim(txtTipNal.Text)

    End Sub
    Private Sub txtOrgEd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
        txtOrgEd.Text = Trim(txtOrgEd.Text)
    End Sub
    Private Sub txtPrOrgEd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPrOrgEd.Validating
        txtPrOrgEd.Text = Trim(txtPrOrgEd.Text)
    End Sub
    Private Sub txtBrNal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrNal.Validating
        txtBrNal.Text = Trim(txtBrNal.Text)
    End Sub
    Private Sub txtVLIz_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVlIz.Validating
        txtVlIz.Text = txtVlIz.Text.Trim

    End Sub
    Private Sub txtVlIz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIz.Validated
        ' Validated runs after the trimming Validating handler. Any value but "I" also unchecks
        ' chRabat, so a hidden box never sends Da to IzvrsiPrikaz.
        If txtVlIz.Text.Trim = "I" Then
            chRabat.Visible = True
        Else
            chRabat.CheckState = False
            chRabat.Visible = False

        End If

    End Sub
    ''' <summary>
    ''' Starts empty; setting KojPregled selects the mode that every override reads.
    ''' </summary>
    Private sKojPregl As String = ""
    Public Property KojPregled() As String
        Get
            Return sKojPregl
        End Get
        Set(ByVal Value As String)
            sKojPregl = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' Each mode returns its own list of left-menu keys.
        If sKojPregl = "M" Then
            Return New String() {"", "a-ispfakt", "a-kalk", "a-pregtipnal", "a-pregkomint", _
            "a-pregart", "a-pregtipdok", "h-F8p", "h-F11", "h-F12"}

        ElseIf sKojPregl = "PCENI" Then

            Return New String() {"", "a-vnes_razlprod", "a-vnes_razlprod_fin", _
           "a-anal_razlprod"}

        Else

            Return New String() {"", "a-vnes_finrazl", "a-upr_kart", _
           "a-anal_finrazl"}

        End If

    End Function

End Class
