''' <summary>
''' Builds a filter form with a unit code, a date range and unit and document-type checklists, then
''' passes the chosen values to IzvMater.IzvProdKomLorraTro. NacrtajEkran lays out both panels and
''' fills the lists, DrugoLoad preselects screen output, and IzvrsiPrikaz gathers the selections.
''' </summary>
Public Class PodgProdKomLorraTro
    Inherits WTrgP.PodgOpst
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits to the right of txtOd and shares lblOd, so one label covers both ends of the
        ' range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("m-oe", 15, lbllstOrgEd, lstOrgEd)
        NadoluTekMe(1.5)
        ZavrsiNovBezGroup()
        NovContainer(Me.pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-TipDok", 15, lbllstTipDok, lstTipDok)
        NadoluTekMe(1.5)
        ZavrsiNovBezGroup()
        DefContainer()
        lstOrgEd.PopolniLista("OrgEd")
        lstTipDok.PopolniLista("TipDok")
        ' Heights are set after the lists are filled, so both stay 100 high.
        Me.lstOrgEd.Height = 100
        Me.lstTipDok.Height = 100
    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        btnEkran.Checked = True
    End Sub

    Protected Overloads Overrides Function ImaCrystal() As Boolean
        Return False
    End Function
    Protected Overloads Overrides Sub IzvrsiPrikaz()
        ' Each checklist gives back its checked items as one string.
        Dim IDOrgEdRE As String = lstOrgEd.DajCekiraniPoNovo
        Dim IDTipDokRE As String = lstTipDok.DajCekiraniPoNovo
        IzvMater.IzvProdKomLorraTro(KadeIzv, txtOrgEd.Text, txtOd.Value, txtDo.Value, IDOrgEdRE, IDTipDokRE)
    End Sub
End Class
