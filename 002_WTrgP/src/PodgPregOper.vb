' Builds a filter dialog for the operator listing with four inputs: an org-unit code, an
' operator-group code, a one-character active flag and a three-way grouping choice. The
' constructor creates the controls before InitializeComponent runs. NacrtajEkran places the
' controls on the left panel. DrugoLoad sets focus and fills the grouping list. IzvrsiPrikaz turns
' the chosen list position into a GrupirajPo value and hands all filters to
' IzvMatic.PregOperatori.
Imports System.Drawing.Printing
Imports System.Drawing.Printing.PrinterSettings

Public Class PodgPregOper
    Inherits PodgOpst

    ''' <summary>
    ''' txtOrgEd and txtAktiven share this provider for input errors; NacrtajEkran binds it to this
    ''' form before the layout is built.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    Public Sub New( _
ByVal AktMoznost As String _
)
        MyBase.New("", AktMoznost, False)

        txtOrgEd = _
        New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
        lblDaNe = New System.Windows.Forms.Label
        lblAktiven = New System.Windows.Forms.Label
        txtAktiven = New StrTextBox(1, "DN ", False, GreskaProv)
        lblGrOper = New System.Windows.Forms.Label
        lblImeGrOper = New System.Windows.Forms.Label
        txtSifra_GrOper = _
 New TugaSifra("GrupiOper", 20, lblImeGrOper, True, Nothing, True)
        lblPodr = New System.Windows.Forms.Label
        lstPodr = New OpstListBox()

        'kraj na inic. kontroli

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpisMe("m-groper", 10, lblGrOper, txtSifra_GrOper, lblImeGrOper, 30)


        DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblDaNe, "m-dod-dane")

        DodPoleMe("p-grp_po", 15, lblPodr, lstPodr)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        DefContainer()



    End Sub
    Protected Overloads Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd
        lstPodr.Height += 5
        PopolniListi()

    End Sub

    ''' <summary>
    ''' All three entries carry an empty code, so IzvrsiPrikaz chooses the grouping by list position
    ''' rather than by SelectedValue; the order here (0, 1, 2) must stay in step with that mapping.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lst As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With lst
            .Add(New ArrListBox(resTek.GetStrRob("p-ne"), ""))

            .Add(New ArrListBox(resTek.GetStrRob("p-OE"), ""))

            .Add(New ArrListBox(resTek.GetStrRob("m-groper"), ""))

        End With
        With lstPodr
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"

        End With
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim Grupiraj As GrupirajPo = GrupirajPo.PoNisto

        Dim ps As Integer = lstPodr.SelectedIndex
        ' With no selection, the topmost visible entry is used and also selected; for example, an
        ' untouched list gives index 0, so the grouping stays PoNisto.
        If ps < 0 Then ps = lstPodr.TopIndex
        lstPodr.SetSelected(ps, True)

        If ps = 1 Then
            Grupiraj = GrupirajPo.PoLokacija

        ElseIf ps = 2 Then
            Grupiraj = GrupirajPo.PoGrupa

        End If

        ' The active flag is trimmed, so a blank entry is sent as an empty string, while both
        ' codes go as typed.
        IzvMatic.PregOperatori(KadeIzv, txtOrgEd.Text, txtSifra_GrOper.Text, txtAktiven.Text.Trim, Grupiraj)

    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"operatori"}
    End Function

End Class
