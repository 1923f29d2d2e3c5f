''' <summary>
''' Builds a comparison-report form on the PodgOpst base. It has a date range, a radio group of
''' report kinds that also holds the txtOrgEd field, and a nested radio group of Poeni kinds.
''' optVredn_CheckedChanged keeps field visibility in step with the chosen report kind. IzvrsiPrikaz
''' turns the selections into a one-letter code and a Poeni value and calls IzvPOS.SporedbaMargento
''' with the dates, the trimmed unit code and KadeIzv.
''' </summary>
Public Class PodgIzvMargentTrans
    Inherits PodgOpst
    ''' <summary>
    ''' Selects which kind of points the top list covers. The value is passed straight through to
    ''' SporedbaMargento.
    ''' </summary>
    Enum Poeni
        Iskoristi
        Sobiranje
        Storno
    End Enum
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA NA MARGENTO TRANSAKCII"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim fontNum As Font = New Font(TekProm.fontTekNum, 10)
        Dim fontTekst As Font = New Font(TekProm.fontTek, 10)
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        ''datum
        NovBezGroup()
        NovGroup(grboxOsn)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datumdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.1)
        ZavrsiGroup(390)

        ' txtOrgEd is added before ZavrsiGroupRadio, so the unit field sits inside the report-kind
        ' group.
        NovGroupRadio(grboxIzvestaj, pnlLev, "p-prik")
        DodPoleRadio("a-razl-imp", optBanka)
        DodPoleRadio("a-razliki-kaj-nas", optKajNas)
        DodPoleRadio("a-slozeni", optSlozeni)
        DodPoleRadio("p-razl-sobr-poeni", optRazlPoeni)
        DodPoleRadio("a-top-list-kor", optTopLista)

        NadoluTek(0.3)

        ''org ed

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        NadoluTek(0.5)

        ZavrsiGroupRadio(390)

        ''top list cust
        NovGroupRadio(grboxTopLista, pnlLev, "a-top-list-kor")
        DodPoleRadio("m-isplpoeni", optIskoristeni)
        DodPoleRadio("sobiranje-poeni", optSobrani)
        DodPoleRadio("Storniranje", optStorno)

        NadoluTek(0.5)

        ZavrsiGroupRadio(390)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatumOd
        optBanka.Checked = True
        btnEkran.Checked = True
        txtDatumOd.Value = PrvDatumMesec(Date.Today)
        optIskoristeni.Checked = True
        ' This hides the top-list group even when setting optBanka above raised no CheckedChanged
        ' event, for example because optBanka was already checked.
        grboxTopLista.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Returns a fixed height, unlike the base-relative ZgolemenaVisina used by the sibling
        ' forms.
        Return 580
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Prik As String
        ' Options are tested in this order and the first checked one wins. For example,
        ' optRazlPoeni checked gives "P".
        If optBanka.Checked Then
            Prik = "B"
        ElseIf optKajNas.Checked Then
            Prik = "N"
        ElseIf optSlozeni.Checked Then
            Prik = "O"
        ElseIf optZbirno.Checked Then
            Prik = "S"
        ElseIf optRazlPoeni.Checked Then
            Prik = "P"
        ElseIf optTopLista.Checked Then
            Prik = "T"
        End If

        Dim Pon As Poeni
        ' Pon is computed for every report kind. With the defaults, Poeni.Iskoristi is sent even
        ' when the top-list group is hidden.
        If optIskoristeni.Checked Then
            Pon = Poeni.Iskoristi
        ElseIf optSobrani.Checked Then
            Pon = Poeni.Sobiranje
        ElseIf optStorno.Checked Then
            Pon = Poeni.Storno
        End If

        ' When the bank or "kaj nas" report is chosen, txtOrgEd has been cleared by HideOrgEd, so
        ' an empty unit code is passed.
        Call IzvPOS.SporedbaMargento(KadeIzv, txtDatumOd.Value, txtDatumDo.Value, Prik, txtOrgEd.Text.Trim, Pon)
    End Sub


    ''' <summary>
    ''' Supplies a single empty key for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Lista() As String = {""}
        Return Lista
    End Function

#Region " Objekti "

    ''' <summary>
    ''' A single handler serves all five report-kind options and rebuilds visibility from the
    ''' current checked states, not from the sender.
    ''' </summary>
    Private Sub optVredn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSlozeni.CheckedChanged, optKajNas.CheckedChanged, optBanka.CheckedChanged, optRazlPoeni.CheckedChanged, optTopLista.CheckedChanged
        If optTopLista.Checked Then
            grboxTopLista.Visible = True
        Else
            grboxTopLista.Visible = False
        End If
        ' The first two report kinds run without a unit filter. Every other kind shows the unit
        ' field again.
        If optBanka.Checked OrElse optKajNas.Checked Then
            HideOrgEd(True)

        Else
            HideOrgEd(False)
        End If
    End Sub
    ''' <summary>
    ''' Hiding also clears the code and its name label, so a code entered earlier is not sent with a
    ''' report that hides the field. Showing does not restore the cleared values.
    ''' </summary>
    Private Sub HideOrgEd(ByVal Hide As Boolean)
        If Hide Then
            lblOrgEd.Visible = False
            txtOrgEd.Visible = False
            lblImeOrgEd.Visible = False
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        Else
            lblOrgEd.Visible = True
            txtOrgEd.Visible = True
            lblImeOrgEd.Visible = True
        End If
    End Sub

#End Region ' Objekti


End Class
