' Collects parameters for a summary report grouped by preparer or carrier and passes them to
' IzvMater.SumarPoSpremacIPrevoznik. Inputs are a warehouse or warehouse group, a date range or
' "all" box, a carrier code, a preparer code and a sort choice. DrugoLoad fills the two-entry sort
' list and renames some controls. IzvrsiPrikaz maps the selected list index to a Podreduvanje
' value. No handlers keep the warehouse and group fields exclusive, so both are passed as typed.
Imports WTrgP.modPrv
Imports System.Windows.Forms

Public Class PodgSumarSpremac
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    ''' <summary>
    ''' This field, like the group field, gets no error provider.
    ''' </summary>
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, _
                lblImeOrgEd, Nothing)

    Private lblGOrgEd As Label = New Label
    Private lblGImeOrgEd As Label = New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra( _
                "GrOrg", 6, lblGImeOrgEd, True, Nothing)


    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblPrev As New Label
    Private lblImePrev As New Label
    Private WithEvents txtPrev As New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblSpremac As New Label
    Private lblOpisSpremac As New Label
    Private WithEvents txtSpremac As New TugaSifra("Spremac", lblOpisSpremac, Nothing, True)


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The user name is used as a prefix, so each user gets a separate internal name.
        Return ImeNaUserot + "PregSumarSpremac"
    End Function
    Protected Overrides Function ImeIzvestaj() As String

        Return "SUMAREN PREGLED PO SPREMA^I,PREVOZNICI"

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, _
                                      9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()
        Me.NadoluTekMe(0.1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleOpisMe("prevoznik", 6, lblPrev, txtPrev, lblImePrev, 20)
        DodPoleOpisMe("mp-spremil", 6, lblSpremac, txtSpremac, lblOpisSpremac, 10)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Makes the sort list 5 pixels taller before PopolniListi fills it.
        lstPodr.Height += 5
        PopolniListi()
        ' Replaces the Name of three controls with fixed short names, so any lookup by Name must
        ' use these values.
        IminjataPostavi()
        chSite.Text = resTek.GetStrRob("p-check")

    End Sub


    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtPrev.Name = "tPrev"
        lstPodr.Name = "olbPodr"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Private Sub PopolniListi()
        Dim lst As ArrayList
        lst = New ArrayList

        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With lst
            ' Both entries have empty codes, so IzvrsiPrikaz tells them apart only by position:
            ' index 0 is carrier, index 1 is preparer.
            .Add(New ArrListBox(resTek.GetStrRob("prevoznik"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-spremac"), ""))
        End With


        With lstPodr
            .DataSource = lst
            ' Binds the list through ArrListBox's getIme and getKod members.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' These start as empty strings, so ticking "all" sends two empty dates rather than
        ' Nothing.
        Dim OdD As String = ""
        Dim DoD As String = ""
        ' Only index 0 switches the sort to carrier; index 1 or no selection (-1) leaves it by
        ' preparer.
        Dim Podr As Podreduvanje = Podreduvanje.PoSpremac

        If lstPodr.SelectedIndex = 0 Then
            Podr = Podreduvanje.PoPrevoznik
        End If

        If Not chSite.Checked Then
            DoD = Convert.ToString(txtDo.Value)
            OdD = Convert.ToString(txtOd.Value)
        End If

        ' Every code is trimmed. The warehouse and group are both sent even when both are filled.
        IzvMater.SumarPoSpremacIPrevoznik(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text.Trim, _
                                          OdD, DoD, Podr, txtSpremac.Text.Trim, txtPrev.Text.Trim)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Left-menu codes shown beside this form.
        Return New String() {"a-zb-mark-prev", _
                              "a-zb-prev-form", _
                              "a-pregl-zbdok", _
                              "a-pregl-obicdokr", _
                              "a-KontrZbDok"}
    End Function
End Class
